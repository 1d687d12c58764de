' Builds the designer property page that lists an UltraDockManager's panes in tree views and edits
' the selected pane or control in a property grid. The constructor fills one shared image list: a
' blank image, normal and faded strips of pane-type and dock-area icons, and later
' per-control-type toolbox icons added on demand. InitializeControl must be called with the
' manager before anything else: it binds the grid, builds the docked and floating trees, and
' subscribes to the manager's property changes. Each tree node is a PaneTreeNode that refreshes
' its own text when its pane reports a sub-object change. Selecting a node pushes its Tag into the
' property grid.
Imports System.Drawing
Imports System.Windows.Forms
Imports Infragistics.Shared
Imports System.Drawing.Design

Imports System
Imports System.ComponentModel
Imports System.ComponentModel.Design

Namespace Infragistics.Win.UltraWinDock.Design

    Partial Public Class DockablePanesPropertyPage

        ''' <summary>
        ''' Start and end indexes record where each strip landed in imageListImages, so icon lookups
        ''' can add fixed offsets to a base index.
        ''' </summary>
        Private PaneTypeImageStartIndex As Integer
        Private PaneTypeImageEndIndex As Integer
        Private WindowTypeImageStartIndex As Integer
        Private WindowTypeImageEndIndex As Integer
        ''' <summary>
        ''' Number of icons in one dock-area segment, one per WindowTypeImage value (five), set in
        ''' the constructor.
        ''' </summary>
        Private WindowTypeSegmentSize As Integer
        Private DitheredPaneTypeImageStartIndex As Integer
        Private DitheredPaneTypeImageEndIndex As Integer
        Private DitheredWindowTypeImageStartIndex As Integer
        Private DitheredWindowTypeImageEndIndex As Integer

        ''' <summary>
        ''' Offsets of icons within the pane-type strip; DockableWindow (0) is also the fallback for
        ''' panes that are not groups.
        ''' </summary>
        Private Enum PaneTypeImage As Integer
            DockableWindow = 0
            HorizontalSplit
            VerticalSplit
            TabGroup
            SlidingGroup
            TaskPane
        End Enum

        ''' <summary>
        ''' Offsets of the dock-location icons within one segment of the window-type strip.
        ''' </summary>
        Private Enum WindowTypeImage As Integer
            Left = 0
            Right
            Bottom
            Top
            Floating
        End Enum

        ''' <summary>
        ''' Segment numbers within the window-type strip; the icon index is the segment times
        ''' WindowTypeSegmentSize, plus the location offset.
        ''' </summary>
        Private Enum WindowTypeImageSegment As Integer
            Horizontal = 0
            Vertical
            SlidingGroup
            TabGroup
            TaskPane
            Unspecified
        End Enum

        ''' <summary>
        ''' Appends the pane-type strip and then the window-type strip to the image list, recording
        ''' the start and end index of each. When dithered is True, each strip is first copied and
        ''' overlaid with a 50% hatch of the window colour, so it looks faded.
        ''' </summary>
        Private Sub LoadResourceImages(ByVal dithered As Boolean)

            ' The current count is the index the first piece of the strip will receive.
            If dithered Then
                DitheredPaneTypeImageStartIndex = Me.imageListImages.Images.Count
            Else
                PaneTypeImageStartIndex = Me.imageListImages.Images.Count
            End If

            Dim imagePaneType As Image = Me.GetImage("PaneType.bmp")
            If dithered Then
                ' Copying to a new Bitmap leaves the loaded resource image untouched and gives a
                ' surface Graphics can draw on.
                Dim theBMP = New Bitmap(imagePaneType)
                Dim g As Graphics = Graphics.FromImage(theBMP)
                ' Percent50 with a transparent foreground paints the window colour on every other
                ' pixel, which washes the icon out toward the background.
                Dim purpleBrush As New Drawing2D.HatchBrush(Drawing2D.HatchStyle.Percent50, Color.Transparent, SystemColors.Window)
                g.FillRectangle(purpleBrush, 0, 0, imagePaneType.Width, imagePaneType.Height)
                g.Dispose()
                purpleBrush.Dispose()

                ' AddStrip cuts the bitmap into pieces as wide as ImageSize (16 pixels), so a
                ' strip 80 pixels wide yields five images.
                Me.imageListImages.Images.AddStrip(theBMP)
            Else
                Me.imageListImages.Images.AddStrip(imagePaneType)
            End If

            If dithered Then
                ' Count - 1 is the index of the last piece just added.
                DitheredPaneTypeImageEndIndex = Me.imageListImages.Images.Count - 1
            Else
                PaneTypeImageEndIndex = Me.imageListImages.Images.Count - 1
            End If

            If dithered Then
                DitheredWindowTypeImageStartIndex = imageListImages.Images.Count
            Else
                WindowTypeImageStartIndex = imageListImages.Images.Count
            End If


            Dim imageWindowType As Image = Me.GetImage("WindowType.bmp")
            If dithered Then
                Dim theBMP = New Bitmap(imageWindowType)
                Dim g As Graphics = Graphics.FromImage(theBMP)
                Dim purpleBrush As New Drawing2D.HatchBrush(Drawing2D.HatchStyle.Percent50, Color.Transparent, SystemColors.Window)
                g.FillRectangle(purpleBrush, 0, 0, imageWindowType.Width, imageWindowType.Height)
                g.Dispose()
                purpleBrush.Dispose()
                Me.imageListImages.Images.AddStrip(theBMP)
            Else
                Me.imageListImages.Images.AddStrip(imageWindowType)
            End If

            If dithered Then
                DitheredWindowTypeImageEndIndex = Me.imageListImages.Images.Count - 1
            Else
                WindowTypeImageEndIndex = Me.imageListImages.Images.Count - 1
            End If

        End Sub

        ''' <summary>
        ''' Builds the shared image list in a fixed order. The blank image comes first, at index 0,
        ''' then the normal strips, then the faded strips.
        ''' </summary>
        Public Sub New()
            ' This call is required by the Windows Form Designer.
            Me.InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.
            Me.imageListImages.ImageSize = New Size(16, 16)
            ' Magenta pixels in the strip bitmaps are drawn transparent.
            Me.imageListImages.TransparentColor = Color.Magenta
            Me.treeViewDockedPanes.ImageList = imageListImages
            Me.treeViewFloatingPanes.ImageList = imageListImages
            Me.treeViewUndocked.ImageList = imageListImages

            ' Index 0 is a blank 16x16 image; GetControlImageIndex returns 0 when a control type
            ' has no toolbox bitmap.
            Dim blankBMP = New Bitmap(16, 16)
            Me.imageListImages.Images.Add(blankBMP)

            ' The normal strips must be loaded before the faded ones because each call records
            ' indexes from the current image count.
            LoadResourceImages(False)
            LoadResourceImages(True)

            ' Counts the enum's values (5), the segment width used by GetDockAreaImageIndex.
            WindowTypeSegmentSize = [Enum].GetValues(GetType(WindowTypeImage)).Length

            Me.propertyGridMain.CommandsVisibleIfAvailable = False
            ' Keeps the selected node highlighted while focus is in the property grid.
            treeViewDockedPanes.HideSelection = False
            treeViewFloatingPanes.HideSelection = False
            treeViewUndocked.HideSelection = False

            ' LOCALIZATION
            Me.InitializeLocalizedCaptions()
            ' END LOCALIZATION
        End Sub

        ''' <summary>
        ''' Fills the three labels and their tooltips from the localized string resources.
        ''' </summary>
        Private Sub InitializeLocalizedCaptions()
            Me.labelDocked.Text = SR.GetString("PanePropPageDockedPanesText")
            Me.toolTipPropPage.SetToolTip(Me.labelDocked, SR.GetString("PanePropPageDockedPanesToolTip"))
            Me.labelFloating.Text = SR.GetString("PanePropPageFloatingPanesText")
            Me.toolTipPropPage.SetToolTip(Me.labelFloating, SR.GetString("PanePropPageFloatingPanesToolTip"))
            Me.labelUndocked.Text = SR.GetString("PanePropPageUndockedPanesText")
            Me.toolTipPropPage.SetToolTip(Me.labelUndocked, SR.GetString("PanePropPageUndockedPanesTooltip"))
        End Sub

        ''' <summary>
        ''' Reads an embedded bitmap from UltraDockManager's assembly. The resource name is scoped
        ''' by the namespace of AssemblyRef.ResourcesType.
        ''' </summary>
        Private Function GetImage(ByVal resourceName As String) As Image
            Dim stream As System.IO.Stream = GetType(UltraDockManager).Module.Assembly.GetManifestResourceStream(AssemblyRef.ResourcesType, resourceName)
            Dim loadedImage As Image = Image.FromStream(stream)
            Return loadedImage
        End Function

#Region "Initialization"
        ''' <summary>
        ''' The manager being edited; it stays Nothing until InitializeControl runs, and most
        ''' members below depend on it.
        ''' </summary>
        Private manager As UltraDockManager = Nothing
        ''' <summary>
        ''' Caches image-list indexes per control Type, so each toolbox icon is added once; the
        ''' faded variants are cached separately in the second table.
        ''' </summary>
        Private controlImageCollection As New Hashtable(4)
        Private ditheredControlImageCollection As New Hashtable(4)

        ''' <summary>
        ''' Rejects anything other than an UltraDockManager with NotSupportedException, then builds
        ''' both trees and hooks change notification. Trees are built before StoreCurrentState and
        ''' HookPropertyChanged.
        ''' </summary>
        Public Overrides Sub InitializeControl(ByVal baseObject As Object)
            If Not TypeOf baseObject Is UltraDockManager Then
                Throw New NotSupportedException(SR.GetString("LE_V2_Exception_0"))
            End If
            manager = DirectCast(baseObject, UltraDockManager)

            propertyGridMain.Initialize(Me.manager)

            PopulateDockedNodes(True, treeViewDockedPanes)
            PopulateDockedNodes(False, treeViewFloatingPanes)

            StoreCurrentState()
            HookPropertyChanged()
        End Sub

        ''' <summary>
        ''' Lists only the dock areas matching the requested state: docked=True skips floating areas
        ''' and docked=False skips docked ones. Control panes parented elsewhere are included too,
        ''' shown faded.
        ''' </summary>
        Private Sub PopulateDockedNodes(ByVal docked As Boolean, ByVal tree As TreeView)
            tree.Nodes.Clear()
            For Each pane As DockAreaPane In Me.manager.DockAreas
                If docked AndAlso pane.DockedState = DockedState.Floating Then
                    Continue For
                End If
                If Not docked AndAlso pane.DockedState = DockedState.Docked Then
                    Continue For
                End If
                Me.AddPaneNode(tree.Nodes, pane, True, False)
            Next
        End Sub

        ''' <summary>
        ''' Lists every dock area regardless of state without the extra faded control panes, then
        ''' expands the whole tree.
        ''' </summary>
        Private Sub PopulateDockedNodes(ByVal tree As TreeView)
            tree.Nodes.Clear()
            For Each pane As DockAreaPane In Me.manager.DockAreas
                Me.AddPaneNode(tree.Nodes, pane, False, False)
            Next
            tree.ExpandAll()
        End Sub


        ''' <summary>
        ''' Picks an icon by pane kind. Dock areas use the location-and-style grid, and groups use
        ''' the pane-type strip by child style. Any other pane gets the DockableWindow icon at
        ''' offset 0; a group style with no Case also falls back to offset 0.
        ''' </summary>
        Private Function GetPaneImageIndex(ByVal pane As DockablePaneBase, ByVal dithered As Boolean) As Integer
            If TypeOf pane Is DockAreaPane Then
                Dim areaPane As DockAreaPane = CType(pane, DockAreaPane)
                Return Me.GetDockAreaImageIndex(areaPane.DockedLocation, areaPane.ChildPaneStyle, dithered)
            ElseIf TypeOf pane Is DockableGroupPane Then
                Dim style As ChildPaneStyle = DirectCast(pane, DockableGroupPane).ChildPaneStyle
                Dim imageIndex As Integer = If(dithered, DitheredPaneTypeImageStartIndex, PaneTypeImageStartIndex)
                Select Case style
                    Case ChildPaneStyle.HorizontalSplit
                        imageIndex += PaneTypeImage.HorizontalSplit
                    Case ChildPaneStyle.VerticalSplit
                        imageIndex += PaneTypeImage.VerticalSplit
                    Case ChildPaneStyle.TabGroup
                        imageIndex += PaneTypeImage.TabGroup
                    Case ChildPaneStyle.SlidingGroup
                        imageIndex += PaneTypeImage.SlidingGroup
                    Case Else
                End Select
                Return imageIndex
            Else
                Return If(dithered, DitheredPaneTypeImageStartIndex, PaneTypeImageStartIndex)
            End If
        End Function

        ''' <summary>
        ''' Combines a style segment with a location offset. Example: VerticalSplit at Bottom gives
        ''' start + 1*5 + 2 = start + 7. Unmatched styles stay in the horizontal segment, and
        ''' unmatched locations add 0 (Left).
        ''' </summary>
        Private Function GetDockAreaImageIndex(ByVal location As DockedLocation, ByVal style As ChildPaneStyle, ByVal dithered As Boolean) As Integer
            Dim imageIndex As Integer = If(dithered, DitheredWindowTypeImageStartIndex, WindowTypeImageStartIndex)
            Select Case style
                Case ChildPaneStyle.HorizontalSplit
                    imageIndex += 0
                Case ChildPaneStyle.VerticalSplit
                    imageIndex += WindowTypeImageSegment.Vertical * Me.WindowTypeSegmentSize
                Case ChildPaneStyle.TabGroup
                    imageIndex += WindowTypeImageSegment.TabGroup * Me.WindowTypeSegmentSize
                Case ChildPaneStyle.SlidingGroup
                    imageIndex += WindowTypeImageSegment.SlidingGroup * Me.WindowTypeSegmentSize
                Case Else
            End Select
            Select Case location
                Case DockedLocation.DockedLeft
                    imageIndex += CInt(WindowTypeImage.Left)
                Case DockedLocation.DockedRight
                    imageIndex += CInt(WindowTypeImage.Right)
                Case DockedLocation.DockedTop
                    imageIndex += CInt(WindowTypeImage.Top)
                Case DockedLocation.DockedBottom
                    imageIndex += CInt(WindowTypeImage.Bottom)
                Case DockedLocation.Floating
                    imageIndex += CInt(WindowTypeImage.Floating)
                Case Else
            End Select
            Return imageIndex
        End Function


        ''' <summary>
        ''' Recursively builds the node for a pane and its subtree, and adds it to nodes only after
        ''' all its children exist. A group with no child control pane (HasChildControlPane(True))
        ''' is forced faded. Children are called with dither False, so fading does not pass down
        ''' except through that group check.
        ''' </summary>
        Private Sub AddPaneNode(ByVal nodes As TreeNodeCollection, ByVal pane As DockablePaneBase, ByVal includeAllControlPanes As Boolean, ByVal dither As Boolean)
            If TypeOf pane Is DockableGroupPane AndAlso Not DirectCast(pane, DockableGroupPane).HasChildControlPane(True) Then
                dither = True
            End If
            Dim imageIndex As Integer = Me.GetPaneImageIndex(pane, dither)
            Dim node As TreeNode = New PaneTreeNode(pane, pane.ToString(), imageIndex)
            ' Tag holds what the property grid edits when this node is selected.
            node.Tag = pane
            If dither Then
                node.ForeColor = SystemColors.GrayText
            End If
            If TypeOf pane Is DockableGroupPane Then
                Dim groupPane As DockableGroupPane = CType(pane, DockableGroupPane)
                For Each childPane As DockablePaneBase In groupPane.Panes
                    Me.AddPaneNode(node.Nodes, childPane, includeAllControlPanes, False)
                Next
                ' Control panes currently in the opposite docked state still remember this group
                ' as their floating or docked parent. They are listed under it as faded nodes,
                ' showing where they would return.
                If includeAllControlPanes Then
                    For Each pane2 As DockableControlPane In manager.ControlPanes
                        If pane.DockedState <> pane2.DockedState Then
                            If pane.DockedState = DockedState.Floating AndAlso pane2.ParentFloating Is pane Then
                                Me.AddPaneNode(node.Nodes, pane2, includeAllControlPanes, True)
                            ElseIf pane.DockedState = DockedState.Docked AndAlso pane2.ParentDocked Is pane Then
                                Me.AddPaneNode(node.Nodes, pane2, includeAllControlPanes, True)
                            End If
                        End If
                    Next
                End If
                node.Expand()
            ElseIf TypeOf pane Is DockableControlPane Then
                Me.AddControlNode(node.Nodes, CType(pane, DockableControlPane), dither)
            End If
            nodes.Add(node)
        End Sub

        ''' <summary>
        ''' Adds no node when the pane hosts no control. The node's Tag is the control, so selecting
        ''' it edits the control rather than the pane.
        ''' </summary>
        Private Sub AddControlNode(ByVal nodes As TreeNodeCollection, ByVal pane As DockableControlPane, ByVal dither As Boolean)
            If pane.Control Is Nothing Then
                Return
            End If
            Dim imageIndex As Integer = Me.GetControlImageIndex(pane.Control, dither)
            Dim node As TreeNode = New PaneTreeNode(pane, pane.Control.Name, imageIndex)
            node.Tag = pane.Control
            If dither Then
                node.ForeColor = SystemColors.GrayText
            End If
            nodes.Add(node)
        End Sub

        ''' <summary>
        ''' Returns a cached index when this control type was already added with the same fading.
        ''' Otherwise it loads the toolbox bitmap, optionally fades it, appends it, and caches the
        ''' new last index. A type without any bitmap gets 0, the blank image, which is not cached.
        ''' </summary>
        Private Function GetControlImageIndex(ByVal paneControl As Control, ByVal dither As Boolean) As Integer
            Dim controlType As Type = paneControl.GetType()
            If Not dither AndAlso Me.controlImageCollection.Contains(controlType) Then
                Return CInt(Me.controlImageCollection(controlType))
            End If
            If dither AndAlso Me.ditheredControlImageCollection.Contains(controlType) Then
                Return CInt(Me.ditheredControlImageCollection(controlType))
            End If
            Dim toolboxImage As Image = Me.GetToolboxBitmap(controlType)
            If toolboxImage Is Nothing Then
                Return 0
            End If
            If TypeOf toolboxImage Is Bitmap Then
                ' MakeTransparent with no argument treats the colour of the bottom-left pixel as
                ' the background.
                CType(toolboxImage, Bitmap).MakeTransparent()
            End If
            If dither Then
                Dim g As Graphics = Graphics.FromImage(toolboxImage)
                Dim purpleBrush As New Drawing2D.HatchBrush(Drawing2D.HatchStyle.Percent50, Color.Transparent, SystemColors.Window)
                g.FillRectangle(purpleBrush, 0, 0, toolboxImage.Width, toolboxImage.Height)
                purpleBrush.Dispose()
                g.Dispose()
            End If
            Me.imageListImages.Images.Add(toolboxImage)
            Dim index As Integer = Me.imageListImages.Images.Count - 1
            If dither Then
                Me.ditheredControlImageCollection.Add(controlType, index)
            Else
                Me.controlImageCollection.Add(controlType, index)
            End If
            Return index
        End Function

        ''' <summary>
        ''' Looks first at ToolboxBitmapAttribute, including inherited ones, returning the first
        ''' image an attribute yields. If none yields an image, it looks for an embedded resource
        ''' named after the type's full name plus ".bmp". If that is also absent, it returns
        ''' Nothing.
        ''' </summary>
        Private Function GetToolboxBitmap(ByVal componentType As Type) As Image
            Dim attributes As Object() = componentType.GetCustomAttributes(GetType(ToolboxBitmapAttribute), True)
            If (Not attributes Is Nothing) AndAlso (attributes.Length > 0) Then
                For i As Integer = 0 To attributes.Length - 1
                    Dim tbAttribute As ToolboxBitmapAttribute = CType(attributes(i), ToolboxBitmapAttribute)
                    Dim attributeImage As Image = tbAttribute.GetImage(componentType)
                    If Not attributeImage Is Nothing Then
                        Return attributeImage
                    End If
                Next
            End If
            Dim resourceName As String = componentType.FullName & ".bmp"
            Dim imgStream As System.IO.Stream = componentType.Assembly.GetManifestResourceStream(AssemblyRef.ResourcesType, resourceName)
            If imgStream Is Nothing Then
                Return Nothing
            End If
            Return Image.FromStream(imgStream)
        End Function
#End Region ' Initialization

#Region "ApplyChanges/CancelChanges"

        ''' <summary>
        ''' Applying only calls Clean; the manager is edited directly through the grid, so nothing
        ''' is copied back here.
        ''' </summary>
        Public Overrides Sub ApplyChanges()
            Me.Clean()
        End Sub

        Public Overrides Sub CancelChanges()
            MyBase.CancelChanges()
        End Sub

#End Region ' ApplyChanges/CancelChanges

#Region "Save Restore State"
        Private Sub StoreCurrentState()
        End Sub


#End Region ' Save Restore State

#Region "Hook PropertyChanged"
        Private hookedManager As UltraDockManager
        ''' <summary>
        ''' Safe to call repeatedly. If the manager has changed, it unsubscribes from the previously
        ''' hooked one, subscribes to the current one, and records it, so only one manager is hooked
        ''' at a time.
        ''' </summary>
        Private Sub HookPropertyChanged()
            If Me.hookedManager Is Me.manager Then
                Return
            End If
            If Not Me.hookedManager Is Nothing Then
                RemoveHandler Me.hookedManager.PropertyChanged, AddressOf Me.OnManagerPropertyChanged
            End If
            If Not Me.manager Is Nothing Then
                AddHandler Me.manager.PropertyChanged, AddressOf Me.OnManagerPropertyChanged
            End If
            Me.hookedManager = Me.manager
        End Sub

        Private Sub OnManagerPropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
        End Sub

#End Region ' Hook PropertyChanged

        ''' <summary>
        ''' Gets the designer host from the manager's site; when the manager is not sited, the
        ''' result is Nothing.
        ''' </summary>
        Private ReadOnly Property DesignerHost() As System.ComponentModel.Design.IDesignerHost
            Get
                Dim managerSite As ISite = Me.manager.Site
                If Not managerSite Is Nothing Then
                    Return TryCast(managerSite.GetService(GetType(System.ComponentModel.Design.IDesignerHost)), System.ComponentModel.Design.IDesignerHost)
                End If
                Return Nothing
            End Get
        End Property

        Private Sub OnDragTreeNode(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs)

        End Sub

        ''' <summary>
        ''' Shows the node's Tag in the grid; nodes without a Tag leave the grid unchanged. The grid
        ''' is disabled for inherited panes, but stays enabled when the Tag is a control, so hosted
        ''' controls of inherited panes can still be edited.
        ''' </summary>
        Private Sub OnSelectTreeNode(ByVal sender As [Object], ByVal e As TreeViewEventArgs)
            Dim node As TreeNode = e.Node
            If Not node Is Nothing AndAlso Not node.Tag Is Nothing Then
                If TypeOf node Is PaneTreeNode AndAlso DirectCast(node, PaneTreeNode).IsReadOnly AndAlso (Not TypeOf node.Tag Is Control) Then
                    Me.propertyGridMain.Enabled = False
                Else
                    Me.propertyGridMain.Enabled = True
                End If
                Me.propertyGridMain.SelectedObject = node.Tag
            End If
        End Sub

        ''' <summary>
        ''' A tree node bound to one pane. It subscribes to the pane's SubObjectPropChanged in its
        ''' constructor and re-reads its text and its descendants' text on each change.
        ''' </summary>
        Private Class PaneTreeNode
            Inherits TreeNode

            Private m_pane As DockablePaneBase
            Friend Sub New(ByVal pane As DockablePaneBase, ByVal text As String, ByVal imageIndex As Integer)
                MyBase.New(text, imageIndex, imageIndex)
                Me.m_pane = pane
                AddHandler Me.m_pane.SubObjectPropChanged, New SubObjectPropChangeEventHandler(AddressOf Me.OnSubObjectPropChange)
            End Sub

            Private Sub OnSubObjectPropChange(ByVal propChangeInfo As PropChangeInfo)
                Me.Reinitialize()
            End Sub

            Friend ReadOnly Property Pane() As DockablePaneBase
                Get
                    Return Me.m_pane
                End Get
            End Property

            ''' <summary>
            ''' True only for a group pane that is not visible. Every other path returns False.
            ''' </summary>
            Friend ReadOnly Property Dither() As Boolean
                Get
                    If TypeOf Me.m_pane Is DockableGroupPane AndAlso Not DirectCast(Me.m_pane, DockableGroupPane).IsVisible Then
                        Return True
                    End If
                    If TypeOf Me.m_pane Is DockableControlPane Then
                        Dim parentPaneTreeNode As PaneTreeNode = TryCast(Me.Parent, PaneTreeNode)
                        If Not parentPaneTreeNode Is Nothing AndAlso parentPaneTreeNode.Pane IsNot Me.m_pane.Parent Then
                            Return False
                        End If
                    End If
                    Return False
                End Get
            End Property

            ''' <summary>
            ''' Text comes from the control's Name when the Tag is a control, otherwise from the
            ''' pane's ToString. It then recurses into child PaneTreeNodes, so one change refreshes
            ''' the whole subtree.
            ''' </summary>
            Protected Sub Reinitialize()
                If TypeOf Me.Tag Is Control Then
                    Me.Text = DirectCast(Me.Tag, Control).Name
                Else
                    Me.Text = Me.m_pane.ToString()
                End If
                For Each node As TreeNode In Me.Nodes
                    If TypeOf node Is PaneTreeNode Then
                        Dim node2 As PaneTreeNode = CType(node, PaneTreeNode)
                        node2.Reinitialize()
                    End If
                Next
            End Sub

            ''' <summary>
            ''' A pane counts as read-only when its manager reports it as inherited;
            ''' OnSelectTreeNode uses this to disable the grid.
            ''' </summary>
            Friend ReadOnly Property IsReadOnly() As Boolean
                Get
                    Return Me.m_pane.Manager.IsInheritedPane(Me.m_pane)
                End Get
            End Property
        End Class
    End Class

End Namespace
