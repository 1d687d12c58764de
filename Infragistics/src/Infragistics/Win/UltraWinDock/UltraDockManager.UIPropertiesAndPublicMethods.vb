#Region "Using directives"

Imports System.IO
Imports System.Drawing
Imports System.Drawing.Design
Imports System.Windows.Forms
Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports Infragistics.Shared

Imports Infragistics.Win
Imports Infragistics.Win.UltraWinDock
Imports Infragistics.Win.UltraWinDock.Serialization
Imports Infragistics.Win.UltraWinTabs
Imports Infragistics.Win.UltraWinToolTip
Imports Infragistics.Win.UltraWinPopupControlContainer
Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinMdi
Imports Infragistics.Win.UltraWinDock.Design

#End Region

Namespace Infragistics.Win.UltraWinDock

    Partial Public Class UltraDockManager
        Inherits UltraComponentControlManagerBase

#Region "Public Properties"

#Region "UI Properties"

#Region "ShowDisabledButtons"
        ''' <summary>
        ''' Determines whether or not to show disabled buttons on the caption of docked and floating windows. Default is true.
        ''' </summary>
        <LocalizedCategory("LC_Appearance")> _
        <LocalizedDescription("LD_UltraDockManager_P_ShowDisabledButtons")> _
        <DefaultValue(True)> _
        Public Property ShowDisabledButtons() As Boolean
            Get
                Return Me._showDisabledButtons
            End Get
            Set(ByVal value As Boolean)
                If _showDisabledButtons <> value Then
                    _showDisabledButtons = value

                    DirtyChildElements()

                    NotifyPropChange(PropertyIds.ShowDisabledButtons)
                End If
            End Set
        End Property
#End Region 'ShowDisabledButtons

#End Region ' UI Properties

        <Browsable(False)> _
        Public ReadOnly Property IsLayoutSuspended() As Boolean
            Get
                Return Me.layoutSuspendCount > 0
            End Get
        End Property

        ''' <summary>
        ''' Gets the last <b>UIElement</b> entered.
        ''' </summary>
        ''' <remarks>
        ''' Assigned during the UIElement.OnMouseEnter process.
        ''' </remarks>
        ''' <value>A <b>UIElement</b></value>
        <Browsable(False)> _
        Public ReadOnly Property LastEnteredElement() As UIElement
            Get
                Return Me._lastEnteredElement
            End Get
        End Property 'LastEnteredElement

#Region "Animation"
        ''' <summary>
        ''' Determines the speed of Flyout, Minimize, and Maximize animations.
        ''' </summary>
        <LocalizedCategory("LC_Behavior")> _
        <LocalizedDescription("LD_UltraDockManager_P_AnimationSpeed")> _
        <DefaultValue(AnimationSpeed.StandardSpeed)> _
        Public Property AnimationSpeed() As AnimationSpeed
            Get
                Return Me._animationSpeed
            End Get
            Set(ByVal Value As AnimationSpeed)
                If Me._animationSpeed <> Value Then
                    If Not System.Enum.IsDefined(GetType(AnimationSpeed), Value) Then
                        Throw New InvalidEnumArgumentException("value", CInt(Value), GetType(AnimationSpeed))
                    End If

                    Me._animationSpeed = Value

                    ' 8/23/03 UWT495
                    ' Notify property change so it serializes the property.
                    ' 
                    Me.NotifyPropChange(PropertyIds.AnimationSpeed)
                End If
            End Set
        End Property
        ''' <summary>
        ''' Determines whether or not the Flyout, Minimize, and Maximize animations are turned on.
        ''' </summary>
        <LocalizedCategory("LC_Behavior")> _
        <LocalizedDescription("LD_UltraDockManager_P_AnimationEnabled")> _
        <DefaultValue(True)> _
        Public Property AnimationEnabled() As Boolean
            Get
                Return Me._animationEnabled
            End Get
            Set(ByVal Value As Boolean)
                If Me._animationEnabled <> Value Then
                    Me._animationEnabled = Value

                    ' 8/23/03 UWT495
                    ' Notify property change so it serializes the property.
                    ' 
                    Me.NotifyPropChange(PropertyIds.AnimationEnabled)
                End If
            End Set
        End Property
#End Region

        ' 1/4/04 UWM161
        ' Added a way to tell the floating windows that we are loading from stream 
        ' otherwise they show up as small windows for a second.
        '
        Friend ReadOnly Property IsLoadingFromStream() As Boolean
            Get
                Return Me._isLoadingFromStream
            End Get
        End Property

#Region "WindowStyle"
        ''' <summary>
        ''' Determines the predefined visual appearance of the ultraDockManager control.
        ''' </summary>
        <LocalizedCategory("LC_Appearance")> _
        <LocalizedDescription("LD_UltraDockManager_P_WindowStyle")> _
        <DefaultValue(WindowStyle.VSNet)> _
        Public Property WindowStyle() As WindowStyle
            Get
                Return Me._windowStyle
            End Get
            Set(ByVal Value As WindowStyle)
                If _windowStyle = Value Then
                    Return
                End If

                _windowStyle = Value

                If Not Me.IsInitializing Then
                    InvalidatePaneControls(True, False, True)
                    DirtyTabManagers(Utilities.GetTabChangeType(PropertyIds.WindowStyle))
                End If

                NotifyPropChange(PropertyIds.WindowStyle)
            End Set
        End Property 'WindowStyle
#End Region

#Region "CaptionStyle"
        ''' <summary>
        ''' Determines the predefined caption style for windows docked in the dock manager.
        ''' </summary>
        <LocalizedCategory("LC_Appearance")> _
        <LocalizedDescription("LD_UltraDockManager_P_CaptionStyle")> _
        <DefaultValue(CaptionStyle.Default)> _
        Public Property CaptionStyle() As CaptionStyle
            Get
                Return Me._captionStyle
            End Get
            Set(ByVal Value As CaptionStyle)
                If _captionStyle = Value Then
                    Return
                End If

                _captionStyle = Value

                If Not Me.IsInitializing Then
                    InvalidatePaneControls(True, False, True)
                    DirtyTabManagers(Utilities.GetTabChangeType(PropertyIds.CaptionStyle))
                End If

                NotifyPropChange(PropertyIds.CaptionStyle)
            End Set
        End Property 'CaptionStyle

        ''' <summary>
        ''' Gets resolved CaptionStyle of the dock manager.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property CaptionStyleResolved() As CaptionStyle
            Get
                If Me._captionStyle <> CaptionStyle.Default Then
                    Return Me._captionStyle
                End If

                Select Case Me.WindowStyle
                    Case WindowStyle.VSNet
                        Return CaptionStyle.VSNet
                    Case WindowStyle.VC6
                        Return CaptionStyle.VC6
                    Case WindowStyle.Windows
                        Return CaptionStyle.Windows
                    Case WindowStyle.Office2003
                        Return CaptionStyle.Office2003
                    Case WindowStyle.VisualStudio2005
                        Return CaptionStyle.VisualStudio2005
                End Select

                Return CaptionStyle.VSNet
            End Get
        End Property
        Friend ReadOnly Property IsVCStyleCaption() As Boolean
            Get
                Dim ss As CaptionStyle = Me.CaptionStyleResolved

                Return CaptionStyle.VC6 = ss

            End Get
        End Property ' IsVCStyleCaption
#End Region 'CaptionStyle

#Region "ImageTransparentColor"
        ''' <summary>
        ''' Determines the color that is treated as transparent in images.
        ''' </summary>
        <LocalizedCategory("LC_Appearance")> _
        <LocalizedDescription("LD_UltraDockManager_P_ImageTransparentColor")> _
        Public Property ImageTransparentColor() As Color
            Get
                Return Me._imageTransparentColor
            End Get
            Set(ByVal Value As Color)
                If _imageTransparentColor = Value Then
                    Return
                End If

                _imageTransparentColor = Value
                DirtyChildElements()

                NotifyPropChange(PropertyIds.ImageTransparentColor)
            End Set
        End Property 'ImageTransparentColor
        Protected Function ShouldSerializeImageTransparentColor() As Boolean
            Return Me.ImageTransparentColor <> Color.Transparent
        End Function 'ShouldSerializeImageTransparentColor
        Public Sub ResetImageTransparentColor()
            Me.ImageTransparentColor = Color.Transparent
        End Sub

#End Region 'ImageTransparentColor

#Region "DragDrop-Related Properties"
        ''' <summary>
        ''' Determines whether dragged panes can be dropped into the docking manager.
        ''' </summary>
        <LocalizedCategory("LC_DragDrop")> _
        <LocalizedDescription("LD_UltraDockManager_P_AllowDrop")> _
        <DefaultValue(True)> _
        Public Property AllowDrop() As Boolean
            Get
                Return Me._allowDrop
            End Get
            Set(ByVal Value As Boolean)
                If _allowDrop = Value Then
                    Return
                End If

                _allowDrop = Value

                Me.InitializeAllowDrop(Value)

                NotifyPropChange(PropertyIds.AllowDrop)
            End Set
        End Property 'AllowDrop
#End Region 'DragDrop-Related Properties

#Region "CanCreateMdiChildForms"

        ''' <summary>
        ''' Returns true if the docking manager's HostControl is a System.Windows.Forms.Form and has its IsMdiContainer property set to true. 
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property CanCreateMdiChildForms() As Boolean
            Get
                Return TypeOf Me.HostControl Is Form AndAlso CType(Me.HostControl, Form).IsMdiContainer
            End Get
        End Property

#End Region 'CanCreateMdiChildForms

#Region "CompressUnpinnedTabs"
        ''' <summary>
        ''' Determines whether tabs on the unpinned tab areas are compressed (shown side by side) or fully expanded. Default is true.
        ''' </summary>
        <LocalizedCategory("LC_Appearance")> _
        <LocalizedDescription("LD_UltraDockManager_P_CompressUnpinnedTabs")> _
        <DefaultValue(True)> _
        Public Property CompressUnpinnedTabs() As Boolean
            Get
                Return Me._compressUnpinnedTabs
            End Get
            Set(ByVal Value As Boolean)
                If Me._compressUnpinnedTabs <> Value Then
                    Me._compressUnpinnedTabs = Value

                    If Not Me.IsInitializing Then
                        Me.DirtyUnpinnedTabManagers(Utilities.GetTabChangeType(PropertyIds.CompressUnpinnedTabs))
                        Me.InvalidateUnpinnedTabAreas(True, True)
                    End If

                    Me.NotifyPropChange(PropertyIds.CompressUnpinnedTabs)
                End If
            End Set
        End Property
#End Region 'CompressUnpinnedTabs

#Region "UnpinnedTabStyle"
        ''' <summary>
        ''' Gets or sets the style of the unpinned tabs.
        ''' </summary>
        <DefaultValue(TabStyle.Default)> _
        <LocalizedCategory("LC_Appearance")> _
        <LocalizedDescription("LD_UltraDockManager_P_UnpinnedTabStyle")> _
        Public Property UnpinnedTabStyle() As TabStyle
            Get
                Return Me._unpinnedTabStyle
            End Get
            Set(ByVal Value As TabStyle)
                If Me._unpinnedTabStyle <> Value Then
                    If Not System.Enum.IsDefined(GetType(TabStyle), Value) Then
                        Throw New InvalidEnumArgumentException("value", CInt(Value), GetType(TabStyle))
                    End If

                    Me._unpinnedTabStyle = Value

                    If Not Me.IsInitializing Then
                        Me.DirtyUnpinnedTabManagers(Utilities.GetTabChangeType(PropertyIds.UnpinnedTabStyle))
                        Me.InvalidateUnpinnedTabAreas(True, True)
                    End If

                    Me.NotifyPropChange(PropertyIds.UnpinnedTabStyle)
                End If
            End Set
        End Property 'UnpinnedTabStyle

        ''' <summary>
        ''' Returns the resolved unpinned tab style.
        ''' </summary>
        <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
        <Browsable(False)> _
        Public ReadOnly Property UnpinnedTabStyleResolved() As TabStyle
            Get
                Dim ts As TabStyle = Me._unpinnedTabStyle

                Return If(ts = TabStyle.Default, TabStyle.Flat, ts)
            End Get
        End Property
#End Region 'UnpinnedTabStyle

#Region "UnpinnedTabHoverAction"
        ''' <summary>
        ''' Determines what action results when the mouse hovers over an unpinned tab.
        ''' </summary>
        <LocalizedCategory("LC_Behavior")> _
        <LocalizedDescription("LD_UltraDockManager_P_UnpinnedTabHoverAction")> _
        <DefaultValue(UnpinnedTabHoverAction.Flyout)> _
        Public Property UnpinnedTabHoverAction() As UnpinnedTabHoverAction
            Get
                Return Me._unpinnedTabHoverAction
            End Get
            Set(ByVal Value As UnpinnedTabHoverAction)
                If Me._unpinnedTabHoverAction <> Value Then
                    If Not System.Enum.IsDefined(GetType(UnpinnedTabHoverAction), Value) Then
                        Throw New InvalidEnumArgumentException("value", CInt(Value), GetType(UnpinnedTabHoverAction))
                    End If

                    Me._unpinnedTabHoverAction = Value

                    Me.NotifyPropChange(PropertyIds.UnpinnedTabHoverAction)
                End If
            End Set
        End Property
#End Region 'UnpinnedTabHoverAction

#Region "LayoutStyle"
        ''' <summary>
        ''' Determines how the child control panes are arranged when they are docked.
        ''' </summary>
        <LocalizedCategory("LC_Layout")> _
        <LocalizedDescription("LD_UltraDockManager_P_LayoutStyle")> _
        <DefaultValue(DockAreaLayoutStyle.Standard)> _
        Public Property LayoutStyle() As DockAreaLayoutStyle
            Get
                Return Me._layoutStyle
            End Get
            Set(ByVal Value As DockAreaLayoutStyle)
                If Me._layoutStyle = Value Then
                    Return
                End If

                If Not System.Enum.IsDefined(GetType(DockAreaLayoutStyle), Value) Then
                    Throw New InvalidEnumArgumentException("value", CInt(Value), GetType(DockAreaLayoutStyle))
                End If

                Me._layoutStyle = Value

                If Not Me.IsInitializing Then
                    ' 9/15/03 UWT552 -UWT628
                    ' Pass in true for ignoreSynchronization parameter.
                    ' 
                    Me.VerifyFillPane(True)
                End If

                Me.NotifyPropChange(PropertyIds.LayoutStyle)
            End Set
        End Property
#End Region 'LayoutStyle

#End Region ' Public Properties

#Region "Internal Properties"

        Friend Shared ReadOnly Property AreLayeredWindowsSupported() As Boolean
            Get
                Return _areLayeredWindowsSupported
            End Get
        End Property

        ' Bug UWT387
        ' Designmode does not update in overridden methods
        '
        Friend ReadOnly Property IsDesignMode() As Boolean
            Get
                Return MyBase.DesignMode
            End Get
        End Property ' IsDesignMode

        ' 9/24/03 UWT667
        ' Use DragManager internal class to do the drag/drop operations.
        '
        Friend ReadOnly Property DragManager() As DragManager
            Get
                If Me._dragManager Is Nothing Then
                    Me._dragManager = New DragManager
                End If

                Return Me._dragManager
            End Get
        End Property

        ' 9/24/03 UWM229
        ' ClearDragData method calls were commented out for now so hideFloatingWindows
        ' flag doesn't ever play any role. Implemented the best we can do is to close
        ' floating windows at design time (but it will still update the layout properties
        ' in the serialization code) when it's set to true.
        '
        Friend Property HideFloatingWindowsAtDesignTime() As Boolean
            Get
                Return Me.hideFloatingWindows
            End Get
            Set(ByVal Value As Boolean)
                If Not Me.IsDesignMode Then
                    Return
                End If

                If Me.hideFloatingWindows = Value Then
                    Return
                End If

                Me.hideFloatingWindows = Value
                Me.ResetFloatingWindowVisibility(Not Value)
            End Set
        End Property

        ' 9/15/03 UWT552 - UWT628
        ' Added IsSerializing flag. We need to be able to tell whether we are in the
        ' process of deserializing the dock man. Panes can be synchronized only if
        ' we are not in the process of deserializing.
        '
        Friend Property IsSerializing() As Boolean
            Get
                Return Me._isSerializing
            End Get
            Set(ByVal Value As Boolean)
                _isSerializing = Value
            End Set
        End Property 'IsSerializing

#Region "MSColors"

        Friend ReadOnly Property MSColors() As MicrosoftColorTable
            Get
                ' Allow them to register a custom table.
                '
                If MicrosoftColorTable.CustomColorTable IsNot Nothing Then
                    Return MicrosoftColorTable.CustomColorTable
                End If

                Select Case Me.WindowStyle
                    Case WindowStyle.Office2003
                        Return Office2003ColorTable.Colors
                    Case WindowStyle.VisualStudio2005
                        Return VisualStudio2005ColorTable.Colors
                    Case Else
                        Return Office2003ColorTable.Colors
                End Select
            End Get
        End Property
#End Region 'MSColors

        ''' <summary>
        ''' The event handler used with this class (and subclasses).
        ''' </summary>
        Protected ReadOnly Property SubObjectPropChangeHandler() As SubObjectPropChangeEventHandler
            Get
                If Me._subObjectPropChangeHandler Is Nothing Then
                    Me._subObjectPropChangeHandler = New SubObjectPropChangeEventHandler(AddressOf Me.OnSubObjectPropChanged)
                End If

                Return Me._subObjectPropChangeHandler
            End Get
        End Property

#End Region 'Internal Properties

#Region "Public Methods"

        ''' <summary>
        ''' Loads the current settings from a binary file.
        ''' </summary>
        ''' <param name="stream"><b>Stream</b> from which to load the layout settings</param>
        Public Sub LoadFromBinary(ByVal stream As Stream)
            Me.Load(stream, False)
        End Sub 'LoadFromBinary

        ''' <summary>
        ''' Loads the current settings from a binary file.
        ''' </summary>
        ''' <param name="filename"><b>String</b> indicating the file from which to load the layout settings</param>
        Public Sub LoadFromBinary(ByVal filename As String)
            Dim stream As New FileStream(filename, FileMode.Open, FileAccess.Read)

            Try
                Me.Load(stream, False)
            Finally
                stream.Close()
            End Try
        End Sub 'LoadFromBinary

        ''' <summary>
        ''' Loads the current settings from an xml file.
        ''' </summary>
        ''' <param name="stream"><b>Stream</b> from which to load the layout settings</param>
        Public Sub LoadFromXML(ByVal stream As Stream)
            Me.Load(stream, True)
        End Sub

        ''' <summary>
        ''' Loads the current settings from an xml file.
        ''' </summary>
        ''' <param name="filename"><b>String</b> indicating the file from which to load the layout settings</param>
        Public Sub LoadFromXML(ByVal filename As String)
            Dim stream As New FileStream(filename, FileMode.Open, FileAccess.Read)

            Try
                Me.Load(stream, True)
            Finally
                stream.Close()
            End Try
        End Sub 'LoadFromXML

        ' 9/15/03 UWT552 - UWT628
        ' Optimized the deserialization process. Moved some code into a Load method
        ' and synchronized the dock areas after loading so when a pane is made visible
        ' it is sized right.
        '
        Private Sub Load(ByVal stream As Stream, ByVal xml As Boolean)
            ' 10/1/03 - UWT540
            ' Close autohide flyout pane if one is currently open.
            If Me.AutoHideControl IsNot Nothing AndAlso _
                Me.AutoHideControl.FlyoutPane IsNot Nothing Then
                Me.AutoHideControl.HideFlyoutPane(False)
            End If

            ' Increment the panes collection version which invalidates all the
            ' gataways to the panes collections.
            Me.IncrementPanesCollectionVersion()

            ' Get the formatter.
            Dim formatter As System.Runtime.Serialization.IFormatter = Me.GetFormatter(xml)

            ' attach our binder to resolve our types from the old assembly name
            formatter.Binder = New Infragistics.Win.UltraWinDock.Serialization.Binder

            ' Deserialize the object.
            Dim deserializedManager As UltraDockManager = _
                TryCast(formatter.Deserialize(stream), UltraDockManager)

            ' 1/2/04 UWM161
            ' Set a flag in the dock manager to indicate that we are loading from
            ' stream. This will allow us to check it in the associated floating window
            ' to determine whether a window is being loaded from stream at design time
            ' in whidbey. It would be hard to a private boolean flag in the floating
            ' window because it will not be de-serialized as the floating window is a
            ' Control in Whidbey and codedom would be creating an instance of it and
            ' calling InitializeComponent which will set the required properties (this
            ' is a Whidbey codedom thing).
            '
            _isLoadingFromStream = True
            ' 5/7/07
            ' BR23000 Optimized repainting of form.
            Dim nativeRedrawDisabled As Boolean = False

            If Not Me.IsDesignMode AndAlso Not Me.HostControl Is Nothing AndAlso Me.HostControl.IsHandleCreated Then
                nativeRedrawDisabled = NativeWindowMethods.SetRedraw(Me.HostControl, False, False)
            End If

            ' 9/15/03 UWT552 - UWT628
            ' Increment the layoutSuspendCount when de-serializing so the dock
            ' areas stop laying themselves out.
            '
            Dim originalLayoutSuspendCount As Integer = Me.layoutSuspendCount
            Me.layoutSuspendCount += 1

            Try
                ' Copy the layout info from the deserialized manager into this one.
                '
                Me.InitializeFrom(deserializedManager)

                ' Invalidate all of the pane controls, which will cause the existing
                ' ones to be recycled.
                '
                If Not Me.HostControl Is Nothing Then
                    Me.InvalidateAutoHideControl(True, False)
                    Me.InvalidateUnpinnedTabAreas(True, False)
                    Me.InvalidatePaneControls(True, False, True)

                    ' 10/14/03 UWT855
                    ' Serialize the unpinned groups and tabs in the right order in the 
                    ' serialization code. So deserialize them here in the exact same
                    ' order.
                    '
                    If Not Me.serializedUnpinnedInfo Is Nothing Then
                        Dim unpinnedAreaInfo As UnpinnedTabAreaInfo
                        For Each unpinnedAreaInfo In Me.serializedUnpinnedInfo
                            If Not unpinnedAreaInfo Is Nothing Then
                                Dim unpinnedTabArea As UnpinnedTabArea = Me.GetTabArea(unpinnedAreaInfo.TabAreaSide)

                                If Not unpinnedTabArea Is Nothing Then
                                    unpinnedTabArea.TabGroups.SortGroupsAndItems(unpinnedAreaInfo)
                                End If
                            End If
                        Next
                        Me.serializedUnpinnedInfo = Nothing
                    End If
                End If

                ' Verify the fill pane if the layout style has change.
                '
                ' 9/15/03 UWT552 - UWT628
                ' Pass in true for ignoreSynchronization parameter.
                ' 
                Me.VerifyFillPane(True)

                ' Initially we disallow dock and auto-hide so the pane that's being dragged
                ' into this instance of the docking manager does not get docked or auto-hidden
                ' into floating windows before being deserialized. If the docking manager 
                ' instance is not meant to be a drop target for the drag operation then
                ' make the pane not dockable or auto-hideable here.
                '
                Me.CheckDragDropAllowed()
                ' 4/25/06 - App Styling
                ' The dock areas were not getting the new styles. Added below code to
                ' invalidate the unpinned tab areas since InvalidatePaneControls will
                ' eventually cull the code to InitializeMaximizeButtons which will
                ' invalidate the unpinned tab areas.
                ' 
                Me.InvalidateUnpinnedTabAreas(True, True)

                ' Sort the panes according to their serialized layout information.
                '
                Me.ControlPanes.SortSerializedControlPanes()
            Finally
                ' 1/2/04 UWM161
                ' No longer loading from stream.
                '
                _isLoadingFromStream = False

                ' 7/22/07 - BR25176
                ' Notify the design environment now that we are done
                ' making changes.
                NotifyDesignEnvironmentOfChange()

                ' 9/15/03 UWT552 - UWT628
                ' Synchronize the docks (recalculate extents and such and really size the
                ' panes) after de-serializing so the the panes are correctly sized when
                ' displayed.
                '
                For Each panesInThisArea As DockAreaPane In Me.DockAreas
                    If panesInThisArea.IsVisible AndAlso Not panesInThisArea.Container Is Nothing Then
                        panesInThisArea.Container.SynchronizePaneDisplaySize()
                    End If
                Next

                ' Decrement the layoutSuspendCount.
                '
                Me.layoutSuspendCount = originalLayoutSuspendCount

                ' 5/7/07
                ' BR23000 Optimized repainting of form.
                If nativeRedrawDisabled Then
                    NativeWindowMethods.SetRedraw(Me.HostControl, True, True)
                End If
            End Try

            ' 3/03/05
            ' Only bring the form to the front if it is active
            If Not Me.IsDesignMode AndAlso Me.isHostFormActive AndAlso Not Me.hookedHostControlForm Is Nothing Then
                If Me.hookedHostControlForm.IsMdiChild Then
                    If Not Me.hookedHostFormParent Is Nothing AndAlso _
                        Me.hookedHostFormParent.ActiveMdiChild Is Me.hookedHostControlForm AndAlso _
                        Me.hookedHostControlForm.CanSelect Then
                        Me.hookedHostFormParent.BringToFront()
                    End If
                ElseIf Me.hookedHostControlForm.CanSelect Then
                    Me.hookedHostControlForm.BringToFront()
                End If
            End If

        End Sub 'Load

        ' 9/15/03 UWT552 - UWT628
        ' Made this a method to reuse.
        '
        Private Function GetFormatter(ByVal xml As Boolean) As IFormatter
            Dim formatter As IFormatter

            ' Create a soap formatter for xml format.
            '
            If xml Then
                Dim sformatter As New System.Runtime.Serialization.Formatters.Soap.SoapFormatter

                sformatter.AssemblyFormat = System.Runtime.Serialization.Formatters.FormatterAssemblyStyle.Simple
                formatter = sformatter
            Else
                Dim bformatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter

                bformatter.AssemblyFormat = System.Runtime.Serialization.Formatters.FormatterAssemblyStyle.Simple
                formatter = bformatter
            End If

            Return formatter
        End Function 'GetFormatter

        Protected Overridable Sub InitializeFrom(ByVal source As UltraDockManager)
            ' Uninitialize the component.
            Me.UninitializeComponent()

            ' Set the initializing flag.
            Me.initializing = True

            ' Set the appearances from the source dock manager.  Do this by
            ' first initializing the appearances and then adding each appearance
            ' individually into this dock.  This will recycle any of the existing
            ' appearances instead of removing and re-adding.
            If Not Me.appearances Is Nothing Then
                RemoveHandler Me.appearances.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            If Not source.appearances Is Nothing Then
                RemoveHandler source.appearances.SubObjectPropChanged, source.SubObjectPropChangeHandler
            End If

            Me.appearances = source.appearances

            If Not Me.appearances Is Nothing Then
                Me.appearances.Initialize(Me)
                AddHandler Me.appearances.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            ' Set the ControlPanes from the source dock manager.
            If Not Me._controlPanes Is Nothing Then
                RemoveHandler Me._controlPanes.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            If Not source._controlPanes Is Nothing Then
                RemoveHandler source._controlPanes.SubObjectPropChanged, source.SubObjectPropChangeHandler
            End If

            Me._controlPanes = source._controlPanes

            If Not Me._controlPanes Is Nothing Then
                AddHandler Me._controlPanes.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            ' 10/13/04 UWT410
            ' Added DefaultPaneSettings and DefaultGroupSettings properties on the ultra dock
            ' manager.
            ' 
            If Me.ShouldSerializeDefaultPaneSettings() OrElse source.ShouldSerializeDefaultPaneSettings() Then
                Me.DefaultPaneSettings.InitializeFrom(source._defaultPaneSettings)
            End If
            If Me.ShouldSerializeDefaultGroupSettings() OrElse source.ShouldSerializeDefaultGroupSettings() Then
                Me.DefaultGroupSettings.InitializeFrom(source._defaultGroupSettings)
            End If

            ' Synchronize the dock areas collection from the source dock manager.
            If Not Me._dockAreas Is Nothing Then
                RemoveHandler Me._dockAreas.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            If Not source._dockAreas Is Nothing Then
                RemoveHandler source._dockAreas.SubObjectPropChanged, source.SubObjectPropChangeHandler
            End If

            Me._dockAreas = source._dockAreas

            If Not Me._dockAreas Is Nothing Then
                AddHandler Me._dockAreas.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If


            If Not Me.splitterBarAppearanceHolder Is Nothing Then
                RemoveHandler Me.splitterBarAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            If Not source.splitterBarAppearanceHolder Is Nothing Then
                RemoveHandler source.splitterBarAppearanceHolder.SubObjectPropChanged, source.SubObjectPropChangeHandler
            End If

            ' Synchronize the splitter bar appearance.
            '
            Me.splitterBarAppearanceHolder = source.splitterBarAppearanceHolder

            If Not Me.splitterBarAppearanceHolder Is Nothing Then
                AddHandler Me.splitterBarAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If


            If Not Me.unpinnedTabAreaAppearanceHolder Is Nothing Then
                RemoveHandler Me.unpinnedTabAreaAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            If Not source.unpinnedTabAreaAppearanceHolder Is Nothing Then
                RemoveHandler source.unpinnedTabAreaAppearanceHolder.SubObjectPropChanged, source.SubObjectPropChangeHandler
            End If

            ' Synchronize the unpinned tab area appearance.
            '
            Me.unpinnedTabAreaAppearanceHolder = source.unpinnedTabAreaAppearanceHolder

            If Not Me.unpinnedTabAreaAppearanceHolder Is Nothing Then
                AddHandler Me.unpinnedTabAreaAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            ' Synchronize other misc properties between the docking managers.
            '
            Me.autoHideDelay = source.autoHideDelay
            Me.borderStyleSplitterBars = source.borderStyleSplitterBars
            Me.borderStyleUnpinnedTabArea = source.borderStyleUnpinnedTabArea
            Me.dragWindowStyle = source.dragWindowStyle
            Me.imageSizeCaption = source.imageSizeCaption
            Me.imageSizeTab = source.imageSizeTab
            Me.scaleImages = source.scaleImages
            Me.showPinButton = source.showPinButton
            Me.showCloseButton = source.showCloseButton
            Me.showMaximizeButton = source.showMaximizeButton
            Me.showMinimizeButton = source.showMinimizeButton
            Me.showFloatingWindows = source.showFloatingWindows
            Me.showToolTips = source.showToolTips
            Me.showUnpinnedTabAreas = source.showUnpinnedTabAreas
            Me.splitterBarWidth = source.splitterBarWidth
            Me.useDefaultContextMenus = source.useDefaultContextMenus

            Me.captionButtonStyle = source.captionButtonStyle
            Me.hotTracking = source.hotTracking
            Me.dragWindowColor = source.dragWindowColor
            Me.dragWindowOpacity = source.dragWindowOpacity
            Me.captionButtonAlignment = source.captionButtonAlignment
            Me._showDisabledButtons = source._showDisabledButtons

            Me._animationEnabled = source._animationEnabled
            Me._animationSpeed = source._animationSpeed

            Me._windowStyle = source._windowStyle
            Me._captionStyle = source._captionStyle
            Me._imageTransparentColor = source._imageTransparentColor
            Me._allowDrop = source._allowDrop

            ' Intialize the container; the initializing flag is set while
            ' the following properties are copied.
            '
            Dim wasInitializing As Boolean = Me.initializing
            Me.initializing = True

            ' Have the container "use theme" or not.
            '
            Me.SupportThemes = source.SupportThemes

            ' Set the Alphablending from the source manager.
            '
            Me.AlphaBlendMode = source.AlphaBlendMode

            ' Set the flat mode from the source dock manager.  Do this by setting
            ' the initializing flag to true.  This avoids the Appearance values that
            ' will be "reapplied" to overwrite existing settings that were copied into
            ' this dock manager with the code above.
            '
            Me.FlatMode = source.FlatMode

            ' Now set the cursor to the source's cursor.  This is to fix "Bug 1976"
            '
            Me.Cursor = source.Cursor

            Me._compressUnpinnedTabs = source._compressUnpinnedTabs
            Me._unpinnedTabStyle = source._unpinnedTabStyle
            Me._unpinnedTabHoverAction = source._unpinnedTabHoverAction ' NAS v8.2 - Unpinned Tabs
            Me._layoutStyle = source._layoutStyle
            Me.serializedUnpinnedInfo = source.serializedUnpinnedInfo

            ' Extension
            Me.showMenuButton = source.showMenuButton

            ' Restore the initializing flag.
            Me.initializing = wasInitializing

            ' Now re-initialize the container.
            Me.InitializeComponent()
        End Sub 'InitializeFrom

        Public Sub SaveAsBinary(ByVal stream As Stream)
            Me.Save(stream, False)
        End Sub 'SaveAsBinary

        Public Sub SaveAsBinary(ByVal filename As String)
            Dim stream As New FileStream(filename, FileMode.Create, FileAccess.Write)

            Try
                Me.Save(stream, False)
            Finally
                stream.Close()
            End Try
        End Sub 'SaveAsBinary

        ' 9/15/03 UWT552 - UWT628
        ' Optimized the serialization process.
        '
        Private Sub Save(ByVal stream As Stream, ByVal xml As Boolean)
            If stream Is Nothing Then
                Throw New ArgumentNullException(SR.GetString("LE_V2_Exception_44"))
            End If

            ' Get the formatter.
            Dim formatter As IFormatter = Me.GetFormatter(xml)

            ' Serialize the object.
            formatter.Serialize(stream, Me)
        End Sub 'Save

        Public Sub SaveAsXML(ByVal stream As Stream)
            Me.Save(stream, True)
        End Sub 'SaveAsXML

        Public Sub SaveAsXML(ByVal filename As String)
            Dim stream As New FileStream(filename, FileMode.Create, FileAccess.Write)

            Try
                Me.Save(stream, True)
            Finally
                stream.Close()
            End Try
        End Sub 'SaveAsXML

        ' 4/24/07 BR22281
        ' Clean up PaneFromControl and PaneFromKey methods a little bit so their logic 
        ' is more clear and on the same line as other such methods in the dock manager.
        ' 
        Public Function PaneFromControl(ByVal control As Control) As DockableControlPane
            For Each pane As DockableControlPane In Me.ControlPanes
                If pane.Control Is control Then
                    Return pane
                End If
            Next

            Return Nothing
        End Function 'PaneFromControl

        ' 4/24/07 BR22281
        ' Clean up PaneFromControl and PaneFromKey methods a little bit so their logic 
        ' is more clear and on the same line as other such methods in the dock manager.
        ' 
        Public Function PaneFromKey(ByVal key As String) As DockablePaneBase
            Return Me.FindPaneWithCriteria(key, AddressOf DoesPaneKeyMatch)
        End Function

        Public Function PaneFromPosition(ByVal x As Integer, ByVal y As Integer, ByVal ignoreFloatingWindows As Boolean) As DockablePaneBase
            Return Me.PaneFromPosition( _
                New Point(x, y), ignoreFloatingWindows)
        End Function

        ' 4/2/04
        ' This method has been overloaded
        Public Function PaneFromPosition(ByVal pt As Point, ByVal ignoreFloatingWindows As Boolean) As DockablePaneBase
            Return Me.PaneFromPosition(pt, ignoreFloatingWindows, False, False)
        End Function

        ' 7/1/05 BR04194
        ' Added PaneFromPosition overload that takes in a WindowDockingArea
        ' as a parameter.
        '
        ' 4/2/04
        ' Added a method to get the FloatingWindowContainer at a Point
        ' ignoreAutoHideControl added for use in the FloatingWindowContainer drag logic.
        Friend Function PaneFromPosition(ByVal pt As Point, ByVal ignoreFloatingWindows As Boolean, ByVal ignoreControlPane As Boolean, ByVal ignoreAutoHideControl As Boolean) As DockablePaneBase
            Return Me.PaneFromPosition(pt, ignoreFloatingWindows, ignoreControlPane, ignoreAutoHideControl, Nothing)
        End Function
        Friend Function PaneFromPosition(ByVal pt As Point, ByVal ignoreFloatingWindows As Boolean, ByVal ignoreControlPane As Boolean, ByVal ignoreAutoHideControl As Boolean, ByVal dockingAreaToIgnore As WindowDockingArea) As DockablePaneBase

            If Not ignoreFloatingWindows Then
                'Check to see if a floating window is showing at that point
                For Each floatWindow As FloatingWindowContainer In Me.FloatingWindows
                    Dim da As WindowDockingArea = floatWindow.DockingArea

                    ' 7/1/05 BR04194
                    ' 
                    If da Is dockingAreaToIgnore Then
                        Continue For
                    End If

                    ' 4/2/04
                    Dim rect As Rectangle = da.RectangleToScreen(da.ClientRectangle)

                    If Not floatWindow.Visible _
                        OrElse Not (rect.Contains(pt)) Then
                        Continue For
                    Else
                        'Find the pane
                        Return Me.PaneFromPosition(pt, da, ignoreControlPane)
                    End If

                Next floatWindow
            End If

            ' 4/2/04
            ' Check for the flyout pane of the auto-hide control
            '
            If Not ignoreAutoHideControl AndAlso _
                (Not Me.AutoHideControl Is Nothing AndAlso Me.AutoHideControl.Visible) Then
                Dim flyoutPane As DockableControlPane = Me.AutoHideControl.FlyoutPane
                If Not flyoutPane Is Nothing Then
                    Dim r As Rectangle = flyoutPane.Container.RectangleToScreen( _
                        flyoutPane.Container.DisplayRectangle)
                    If r.Contains(pt) Then
                        Return flyoutPane
                    End If
                End If
            End If

            'Check for pane in Docking Area
            For Each da As WindowDockingArea In Me.WindowDockingAreas
                If da.Visible AndAlso _
                    da.DockAreaPane.DockedState <> DockedState.Hidden AndAlso _
                    da IsNot dockingAreaToIgnore Then ' 7/1/05 BR04194 Added second condition.
                    Dim isOnDockArea As Rectangle = da.RectangleToScreen(da.ClientRectangle)

                    If isOnDockArea.Contains(pt) Then
                        Return Me.PaneFromPosition(pt, da, ignoreControlPane)
                    End If
                End If
            Next

            'Didn't find one so return nothing
            Return Nothing
        End Function

        ' 7/1/05 BR04194
        ' Moved the code that finds panes from within a container 
        ' into a separate method. Modified the code a bit.
        ' Changed the third parameter of this method to be ignore
        ' child controls because this method doesn't find any pane
        ' in auto hide control. It only searches the container for
        ' child auto-hidden panes. The elements themselves are
        ' passed in from the ElementFromPoint method.
        '
        Private Function PaneFromPosition(ByVal pt As Point, ByVal container As Control, _
            ByVal ignoreChildControls As Boolean) As DockablePaneBase

            'First make sure that container is valid
            If container Is Nothing OrElse _
                container.IsDisposed OrElse _
                container.Disposing Then
                Return Nothing
            End If

            'Convert the point to the space of the container
            Dim containerPoint As Point = container.PointToClient(pt)

            ' 2/9/06 BR09477
            ' Added the child control check because the code below is in charge of finding
            ' panes that are inside of the dock areas that are inside of dock area panes.
            ' Simply walk down the containers and find the child control.
            ' 
            ' still search children controls of the docking area...
            '
            Dim c As Control

            If Not ignoreChildControls Then
                c = container.GetChildAtPoint(containerPoint)

                If TypeOf c Is DockableWindow Then
                    Return CType(c, DockableWindow).ControlPane
                End If
            End If

            If Not TypeOf (container) Is WindowDockingArea Then
                Return Nothing
            End If

            ' Look for any auto hide panes that exist in this area.
            '
            Dim rootElement As ControlUIElementBase = CType(container, IUltraControlElement).MainUIElement
            If Not rootElement Is Nothing Then
                Dim element As UIElement _
                    = rootElement.ElementFromPoint(containerPoint, False)

                If Not element Is Nothing Then
                    Dim pane As DockablePaneBase = _
                        TryCast(element.GetContext(GetType(DockablePaneBase), True), DockablePaneBase)

                    If Not pane Is Nothing Then
                        Return pane
                    End If
                End If
            End If

            Return Nothing
        End Function

        Public Function SuspendLayout() As Boolean
            If Me.isResuming Then
                Return False
            End If

            Dim result As Boolean = Me.IsLayoutSuspended
            Me.layoutSuspendCount += 1

            Return result
        End Function

        Friend ReadOnly Property IsResumingLayout() As Boolean
            Get
                Return Me.isResuming
            End Get
        End Property 'IsResumingLayout

        Public Sub ResumeLayout()
            If Not Me.IsLayoutSuspended OrElse Me.isResuming Then
                Return
            End If

            Me.layoutSuspendCount -= 1

            If Me.IsLayoutSuspended Then
                Return
            End If

            Me.isResuming = True

            Try
                Me.IncrementPanesCollectionVersion()
                Me.UpdatePanesCollection()

                ' 2/1/07 BR19616
                ' 
                Me.RemoveUnreferencedDockAreas()

                For Each dockArea As DockAreaPane In Me.DockAreas
                    dockArea.ResumeLayout()

                    ' 9/15/06 - BR14823
                    ' Call VerifyPaneControlElements to make sure the pane element and
                    ' the developer can see the buttons
                    Me.VerifyPaneControlElements(dockArea.Container)
                Next

                ' 6/25/07 - BR23852
                ' Reset the visibility of the cached form
                ' 
                If Me.HostControl IsNot Nothing AndAlso Not Me.HostControl.Disposing AndAlso Not Me.HostControl.IsDisposed AndAlso Not Me.IsDisposing Then
                    Me.ResetFloatingWindowVisibility(Me.HostControl.Visible)
                End If

            Finally
                Me.isResuming = False
            End Try

        End Sub 'ResumeLayout

#Region "Methods Related To Showing/Hiding/Pinning/Unpinning Panes"

        Public Sub ShowAll()
            ' 2/1/07 BR19616
            ' 
            Me.RemoveUnreferencedDockAreas()

            For Each dockingArea As DockAreaPane In Me.DockAreas
                dockingArea.ShowChildPanes()
            Next
        End Sub 'ShowAll

        Public Sub ShowAll(ByVal pinUnpinnedPanes As Boolean)
            ' 2/1/07 BR19616
            ' 
            Me.RemoveUnreferencedDockAreas()

            For Each dockingArea As DockAreaPane In Me.DockAreas
                dockingArea.ShowChildPanes(pinUnpinnedPanes)
            Next
        End Sub 'ShowAll

        Public Sub HideAll()
            ' 2/1/07 BR19616
            ' 
            Me.RemoveUnreferencedDockAreas()

            For Each dockingArea As DockAreaPane In Me.DockAreas
                dockingArea.Close(True)
            Next
        End Sub 'HideAll

        Public Sub PinAll()
            ' 2/1/07 BR19616
            ' 
            Me.RemoveUnreferencedDockAreas()

            For Each dockingArea As DockAreaPane In Me.DockAreas
                If dockingArea.DockedState = DockedState.Hidden Then
                    Continue For
                End If
                dockingArea.Pin()
            Next
        End Sub 'PinAll

        Public Sub UnpinAll()
            ' 2/1/07 BR19616
            ' 
            Me.RemoveUnreferencedDockAreas()

            For Each dockingArea As DockAreaPane In Me.DockAreas
                If dockingArea.DockedState = DockedState.Hidden Then
                    Continue For
                End If
                dockingArea.Unpin()
            Next
        End Sub 'UnpinAll

#End Region 'Methods Related To Showing/Hiding/Pinning/Unpinning Panes

        Public Function ElementFromPoint(ByVal pt As Point) As UIElement
            Me._elementFromPoint = Nothing

            Me.ElementFromPoint(pt, AddressOf Me.DefaultFindElement)

            Return Me._elementFromPoint
        End Function

        ' 4/24/07 BR22281
        ' 
        Friend Sub ElementFromPoint(ByVal pt As Point, ByVal handler As FindElementHandler)
            ' 2/9/07 BR19567
            ' Floating windows (and FloatingWindowContainer) are always on top of everything 
            ' else including auto-hide control. So look for floating window container before 
            ' auto-hide control.
            '
            For Each floatingWindow As FloatingWindowContainer In Me._floatingWindows
                If InvokeProcessElement(pt, handler, floatingWindow) Then
                    Return
                End If
            Next

            ' 7/1/05 BR04194
            ' Look for elements in the auto hide control.
            '
            If Not Me.AutoHideControl Is Nothing AndAlso _
                InvokeProcessElement(pt, handler, Me.AutoHideControl) Then
                Return
            End If

            ' 2/9/07 BR19567
            ' Look for window docking areas before unpinned tab areas.
            ' 
            For Each windowDockingArea As WindowDockingArea In Me.WindowDockingAreas
                If windowDockingArea.DockAreaPane.DockedState = DockedState.Hidden Then
                    Continue For
                End If

                If InvokeProcessElement(pt, handler, windowDockingArea) Then
                    Return
                End If
            Next

            For Each unpinnedTabArea As UnpinnedTabArea In Me.UnpinnedTabAreas
                If InvokeProcessElement(pt, handler, unpinnedTabArea) Then
                    Return
                End If
            Next
        End Sub

#End Region 'Public Methods

    End Class 'UltraDockManager


End Namespace
