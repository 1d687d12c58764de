Imports Infragistics.Win.UltraWinTabs
Imports Infragistics.Win.UltraWinTabbedMdi
Imports Infragistics.Shared
Imports System.Drawing.Design

Namespace Infragistics.Win.UltraWinDock

#Region "PaneCaptionTextAreaUIElement Class"

    Public Class PaneCaptionTextAreaUIElement
        Inherits ImageAndTextUIElementEx

#Region "Constructor"

        Public Sub New(ByVal parent As PaneCaptionUIElement)
            MyBase.New(parent)

            ' This keeps CharactersRendered up to date. OnMouseHover compares that count with the
            ' text length to tell whether the caption is cut off.
            Me.TextElement.TrackCharactersRendered = True
        End Sub

#End Region ' Constructor

#Region "Properties"

#Region "DockManager"
        Private ReadOnly Property DockManager() As UltraDockManager
            Get

                ' This returns Nothing when the owning control is not an UltraDockManager, and
                ' every caller here checks for that.
                Return TryCast(Me.ControlElement.UltraControl, UltraDockManager)
            End Get
        End Property
#End Region

#Region "WantsMouseHoverNotification"

        ''' <summary>
        ''' OnMouseHover below relies on this returning True.
        ''' </summary>
        Protected Overrides ReadOnly Property WantsMouseHoverNotification() As Boolean
            Get
                Return True
            End Get
        End Property

#End Region ' WantsMouseHoverNotification

#Region "Pane"
        Private ReadOnly Property Pane() As DockablePaneBase
            Get

                Return TryCast(Me.GetContext(GetType(DockablePaneBase), True), DockablePaneBase)
            End Get
        End Property
#End Region ' Pane

#End Region ' Properties

#Region "Methods"

#Region "OnMouseHover"

        Protected Overrides Sub OnMouseHover()

            Dim mgr As UltraDockManager = Me.DockManager
            Dim currentPane As DockablePaneBase = Me.Pane

            If Not Nothing Is mgr AndAlso Not Nothing Is currentPane Then
                ' A non-empty ToolTipCaption always takes precedence over the caption text.
                Dim toolTipText As String = currentPane.ToolTipCaption

                ' if the tooltip text is missing try to use the
                ' text in the text element if it is larger than 
                ' what will be displayed
                If Nothing Is toolTipText OrElse toolTipText.Length = 0 Then
                    Dim textElem As TextUIElementBase = Me.TextElement

                    ' The full caption text is used only when it is cut off, that is, when fewer
                    ' characters were rendered than the text holds. For a 17-character caption
                    ' with 10 rendered, the tooltip shows all 17. When the whole caption fits, the
                    ' tooltip text stays empty.
                    If Not Nothing Is textElem.Text AndAlso textElem.Text.Length > textElem.CharactersRendered Then
                        toolTipText = textElem.Text
                    End If
                End If

                ' This is called even when no tooltip text was found, and it passes the empty or
                ' Nothing value through.
                mgr.ShowToolTip(Me, toolTipText, True)
            End If

            MyBase.OnMouseHover()
        End Sub

#End Region ' OnMouseHover

#Region "OnMouseLeave"

        Protected Overrides Sub OnMouseLeave()
            Dim mgr As UltraDockManager = Me.DockManager

            If Not Nothing Is mgr Then
                mgr.HideToolTip()
            End If

            MyBase.OnMouseLeave()
        End Sub

#End Region ' OnMouseLeave

#Region "DrawChildElements"

        Protected Overrides Sub DrawChildElements(ByRef drawParams As Infragistics.Win.UIElementDrawParams)

            Dim mgr As UltraDockManager = Me.DockManager

            ' With no dock manager, the base drawing always runs.
            If Not Nothing Is mgr Then
                Dim currentPane As DockablePaneBase = Me.Pane

                ' Call DrawCaptionImageAndText
                ' If DrawCaption... returns false, then it was handled by the 
                ' notification and the standard drawing should not occur.
                If Not mgr.DrawCaptionImageAndText(currentPane) Then
                    Return
                End If

            End If

            MyBase.DrawChildElements(drawParams)
        End Sub

#End Region ' DrawChildElements

#End Region ' Methods
    End Class

#End Region ' PaneCaptionTextAreaUIElement Class

#Region "PaneCaptionGrabHandleUIElement Class"

    Public Class PaneCaptionGrabHandleUIElement
        Inherits UIElement

#Region "Constructor"

        Public Sub New(ByVal parent As UIElement, ByVal pane As DockablePaneBase)
            MyBase.New(parent)
            Me.Initialize(pane)
        End Sub

#End Region ' Constructor

#Region "Methods"

#Region "Initialize"
        Public Sub Initialize(ByVal pane As DockablePaneBase)
            If Nothing Is pane Then
                ' Rejecting Nothing here keeps pane set for Cursor, which reads it without a
                ' check. The constructor calls this method, so a constructed element always has a
                ' pane.
                Throw New ArgumentNullException()
            End If

            Me.pane = pane

            ' determine if the grab handle is for a grab handle
            ' displayed in vertical mode
            Dim loc As Location = pane.CaptionLocation

            ' The handle counts as vertical only when the caption sits on the left or right edge.
            Me.isVertical = loc = Location.Left OrElse loc = Location.Right
        End Sub
#End Region ' Initialize

#End Region ' Methods

#Region "Properties"

#Region "Cursor Override"

        Public Overrides ReadOnly Property Cursor() As System.Windows.Forms.Cursor
            Get
                ' Only a resolved False turns off the move cursor; any other resolved value shows
                ' SizeAll.
                If pane.SettingsResolved.AllowDragging = DefaultableBoolean.False Then
                    Return MyBase.Cursor
                Else
                    Return System.Windows.Forms.Cursors.SizeAll
                End If
            End Get
        End Property

#End Region ' Cursor Override

#End Region ' Properties

#Region "Drawing"

        Protected Overrides Sub DrawForeground(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
            Me.DrawGrabHandleStyleOffice2003(drawParams)
        End Sub

        Protected Overrides Sub DrawImageBackground(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
            ' since we override DrawForeground, we don't explicitly need to override
            ' this but we should in case one of the other classes draws in the DrawBackground
            ' method.
        End Sub

        Protected Overrides Sub InitAppearance(ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags)
            ' initialize the back color to transparent so we don't draw an 
            ' opaque background.
            appearance.BackColor = Color.Transparent
            ' clearing the corresponding flag of the AppearancePropFlags 
            ' enumeration indicates the property was resolved in code and 
            ' therefore when we call the base implementation it won't try 
            ' to retrieve the BackColor from the control's appearance
            requestedProps = requestedProps And Not AppearancePropFlags.BackColor

            ' we want to draw the handles with the control dark color for 
            ' commonality with vs.net dialogs
            appearance.ForeColor = SystemColors.ControlDark

            requestedProps = requestedProps And Not AppearancePropFlags.ForeColor

        End Sub

        Private Sub DrawGrabHandleStyleOffice2003(ByVal drawParams As Infragistics.Win.UIElementDrawParams)
            Dim rect As Rectangle = Me.RectInsideBorders
            Dim brDark As Brush = Infragistics.Win.Utilities.CreateSolidBrush(Office2003ColorTable.Colors.GrabHandleDarkSquare)
            ' This is the shared system brush, so it must not be disposed. Only the dark brush
            ' created above is disposed at the end.
            Dim brLight As Brush = Brushes.White

            Dim inset As Integer = PREFERRED_WIDTH \ 3
            Dim x As Integer = rect.X, y As Integer = rect.Y

            ' In vertical mode the row of dots runs along X, starting 4 pixels in and 3 pixels
            ' (PREFERRED_WIDTH \ 3) down. The other mode swaps the two axes.
            If isVertical Then
                y = y + inset
                x = x + 4

                ' Each dot is a 2x2 dark square drawn over a white square shifted by 1,1, which
                ' leaves a white edge at its lower right. Dots repeat every 4 pixels, and the body
                ' runs at least once even in a tiny rect. For example, a rect 20 wide at X 0 gets
                ' dots at 4, 8 and 12, because 16 is past Right - 5 = 15.
                Do
                    drawParams.Graphics.FillRectangle(brLight, x + 1, _
                        y + 1, 2, 2)
                    drawParams.Graphics.FillRectangle(brDark, x, _
                        y, 2, 2)
                    x = x + 4
                Loop While x <= rect.Right - 5
            Else
                x = x + inset
                y = y + 4

                Do
                    drawParams.Graphics.FillRectangle(brLight, x + 1, _
                        y + 1, 2, 2)
                    drawParams.Graphics.FillRectangle(brDark, x, _
                        y, 2, 2)
                    y = y + 4
                Loop While y <= rect.Bottom - 5
            End If

            brDark.Dispose()
        End Sub

#End Region ' Drawing

        ''' <summary>
        ''' The drawing code uses this width for the inset: 9 \ 3 = 3.
        ''' </summary>
        Friend Shared ReadOnly PREFERRED_WIDTH As Integer = 9

#Region "Member Variables"

        Private pane As DockablePaneBase = Nothing

        Private isVertical As Boolean = False

#End Region ' Member Variables
    End Class

#End Region ' PaneCaptionGrabHandleUIElement Class

#Region "PaneControlAreaUIElement Class"

    Public Class PaneControlAreaUIElement
        Inherits Infragistics.Win.UIElement

#Region "Constructor"

        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub

#End Region ' Constructor

#Region "Properties"

#Region "Pane"
        Private ReadOnly Property Pane() As DockablePaneBase
            Get

                Return TryCast(Me.GetContext(GetType(DockablePaneBase), True), DockablePaneBase)
            End Get
        End Property
#End Region ' Pane

#End Region ' Properties

#Region "BorderStyle Override"

        Public Overrides ReadOnly Property BorderStyle() As Infragistics.Win.UIElementBorderStyle
            Get

                Dim currentPane As DockablePaneBase = Me.Pane

                If Not Nothing Is currentPane Then
                    Return currentPane.SettingsResolved.BorderStylePane
                End If

                ' With no pane in context, the control area has no border.
                Return UIElementBorderStyle.None
            End Get
        End Property

#End Region ' BorderStyle Override

#Region "Methods"

#Region "InitAppearance"

        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Dim currentPane As DockablePaneBase = Me.Pane

            If Not Nothing Is currentPane Then
                ' resolve the appropriate appearance for the pane 
                ' based on whether it is active or not and if there is a 
                ' matching appearance defined
                currentPane.SettingsResolved.ResolvePaneAppearance(appearance, requestedProps, currentPane.IsActive)
            End If

            ' The pane's appearance is resolved first. The base then fills only the requested
            ' properties that the pane left unset.
            MyBase.InitAppearance(appearance, requestedProps)
        End Sub

#End Region ' InitAppearance

#Region "PositionChildElements"

        Protected Overrides Sub PositionChildElements()
            ' Retrieve a reference to the child elements collection as the old collection.
            ' We will use this to potentially reuse existing child elements to 
            ' eliminate calls to the LayoutUIElements method for style changes 
            ' which do not effect positioning and likewise dont involve a change
            ' to the selected tab in a tab group.
            '
            Dim oldElements As Infragistics.Win.UIElementsCollection = MyBase.ChildElements

            ' Clear out the child elements so that we can repopulate this collection.
            '
            Me.childElementsCollection = Nothing

            ' Get the pane for which to retrieve the child elements.
            '
            Dim currentPane As DockablePaneBase = Me.Pane

            If Nothing Is currentPane OrElse Nothing Is currentPane.Manager Then
                ' Returning here leaves the element with no children, because the old collection
                ' has already been cleared away.
                Return
            End If

            ' Get the workRect for positioning the child panes/control.
            '
            Dim workRect As Rectangle = Me.RectInsideBorders

            ' cache off the padding
            Dim settings As PaneSettingsResolved = currentPane.SettingsResolved

            Dim paddingLeft As Integer = settings.PaddingLeft
            Dim paddingRight As Integer = settings.PaddingRight
            Dim paddingBottom As Integer = settings.PaddingBottom
            Dim paddingTop As Integer = settings.PaddingTop

            ' The padding is taken from each side. For example, a 200x100 rect with padding of 2
            ' left, 3 right, 4 top and 5 bottom becomes 195x91 at X+2, Y+4. Padding larger than
            ' the rect gives zero or negative sizes, which the tab, split and sliding layouts
            ' treat as no room.
            workRect.Width = workRect.Width - (paddingLeft + paddingRight)
            workRect.Height = workRect.Height - (paddingTop + paddingBottom)

            workRect.X += paddingLeft
            workRect.Y += paddingTop

            ' If we have a group pane we will need to position the child panes, and if we have a 
            ' control pane we will need to position its placeholder.
            '
            If TypeOf currentPane Is DockableGroupPane Then
                PositionChildPanes(workRect, DirectCast(currentPane, DockableGroupPane), oldElements)
            ElseIf TypeOf currentPane Is DockableControlPane Then
                Me.PositionChildControl(workRect, DirectCast(currentPane, DockableControlPane))
            End If
        End Sub

#End Region ' PositionChildElements

#Region "PositionChildControl"
        Private Sub PositionChildControl(ByVal workRect As Rectangle, ByVal controlPane As DockableControlPane)

            If Nothing Is controlPane.Control Then
                Return
            End If

            ' If the control is not parented here, re-parent it.
            '
            If Not Me.Control.Contains(controlPane.Control) OrElse controlPane.Manager.GetParent(controlPane.Control) IsNot Me.Control Then
                ' re-parent the control back into the manager
                controlPane.Manager.ReparentControl(controlPane.Control, Me.Control)
            End If

            ' Bounds are set only on a live control that has a created handle and is neither
            ' disposed nor disposing.
            If controlPane.Control.IsHandleCreated AndAlso _
                Not controlPane.Control.IsDisposed AndAlso _
                Not controlPane.Control.Disposing AndAlso _
                controlPane.Control.Created Then
                Try
                    controlPane.Control.Bounds = workRect

                    controlPane.Manager.DelayInvalidateOverlayControl()
                Catch
                End Try
            End If

        End Sub
#End Region ' PositionChildControl

#Region "PositionChildPanes"
        Private Sub PositionChildPanes(ByVal workRect As Rectangle, ByVal group As DockableGroupPane, ByVal oldElements As UIElementsCollection)

            Select Case group.ChildPaneStyle
                Case ChildPaneStyle.HorizontalSplit
                    Me.PositionSplitPanes(workRect, group, False, oldElements)
                    Exit Select
                Case ChildPaneStyle.VerticalSplit
                    Me.PositionSplitPanes(workRect, group, True, oldElements)
                    Exit Select
                Case ChildPaneStyle.TabGroup
                    Me.PositionTabPanes(workRect, group, oldElements)
                    Exit Select
                Case ChildPaneStyle.SlidingGroup
                    Me.PositionSlidingGroupPanes(workRect, group, oldElements)
                    Exit Select
                Case Else
                    ' The assert fires only in debug builds. Otherwise an unknown style leaves the
                    ' area with no children.
                    Debug.Assert(False, "Unknown is PaneSetting.ChildPaneStyle")

            End Select
        End Sub
#End Region ' PositionChildPanes

#Region "GetTabLocation"
        Private Function GetTabLocation(ByVal paneLocation As Location) As TabLocation
            Select Case paneLocation
                Case Location.Left
                    Return TabLocation.Left
                Case Location.Right
                    Return TabLocation.Right
                Case Location.Top
                    Return TabLocation.Top

            End Select

            Return TabLocation.Bottom
        End Function
#End Region ' GetTabLocation

#Region "PositionTabPanes"

        Private Sub PositionTabPanes(ByVal workRect As Rectangle, ByVal group As DockableGroupPane, ByVal oldElements As UIElementsCollection)

            ' When there is only one visible pane, we should not try to draw the area that
            ' contains the tabs.
            '
            If group.Panes.GetVisibleCount() > 1 Then
                ' Get the tab group element from the old elements and reuse it.
                '
                Dim tabGroupElem As UIElement = TryCast(Me.ExtractExistingElement(oldElements, GetType(Infragistics.Win.UltraWinTabs.TabGroupUIElement), True), UIElement)

                ' Make sure the tab group ui element re-uses belongs to the same tab manager.
                '
                If Nothing Is tabGroupElem OrElse ( _
                        TypeOf tabGroupElem Is Infragistics.Win.UltraWinTabs.TabGroupUIElement AndAlso _
                        Not Object.ReferenceEquals(CType(tabGroupElem, Infragistics.Win.UltraWinTabs.TabGroupUIElement).TabManager, group.TabInfo) _
                        ) Then
                    tabGroupElem = group.TabInfo.CreateTabAreaUIElement(Me)
                End If

                ' cache off the style
                '
                Dim tabAreaLocation As Location = group.GroupSettingsResolved.TabLocation
                Dim isVertical As Boolean = group.GroupSettingsResolved.IsVerticalTab

                ' Set the available size only once before layout since the size does not change and
                ' the property analyzes the entire tabinfo list to find the longest string
                group.TabInfo.AvailableSize = workRect.Size
                ' The tab thickness is the tab area's width for vertical tabs and its height
                ' otherwise, capped by the space available. For example, top tabs 22 high in a
                ' 200x150 rect give a 200x22 strip and leave 200x128 below it.
                Dim tabSize As Integer = If(isVertical, group.TabInfo.TabAreaSize.Width, group.TabInfo.TabAreaSize.Height)
                ' Should use the MIN of the calculated size and the available size
                '
                Dim tabSizeBounds As Size = If(isVertical, New Size(Math.Min(tabSize, workRect.Width), workRect.Height), New Size(workRect.Width, Math.Min(tabSize, workRect.Height)))

                ' position the tab area
                '
                Select Case tabAreaLocation
                    Case Location.Left
                        tabGroupElem.Rect = New Rectangle(workRect.X, workRect.Y, tabSizeBounds.Width, tabSizeBounds.Height)
                        workRect.Width = workRect.Width - tabSizeBounds.Width
                        workRect.X = workRect.X + tabSizeBounds.Width
                        Exit Select
                    Case Location.Top
                        tabGroupElem.Rect = New Rectangle(workRect.X, workRect.Y, tabSizeBounds.Width, tabSizeBounds.Height)
                        workRect.Height = workRect.Height - tabSizeBounds.Height
                        workRect.Y = workRect.Y + tabSizeBounds.Height
                        Exit Select
                    Case Location.Right
                        ' At the right or bottom edge only the size shrinks, and the origin of the
                        ' remaining rect stays where it was.
                        tabGroupElem.Rect = New Rectangle(workRect.Right - tabSizeBounds.Width, workRect.Y, tabSizeBounds.Width, tabSizeBounds.Height)
                        workRect.Width = workRect.Width - tabSizeBounds.Width
                        Exit Select
                    Case Location.Bottom
                        tabGroupElem.Rect = New Rectangle(workRect.X, workRect.Bottom - tabSizeBounds.Height, tabSizeBounds.Width, tabSizeBounds.Height)
                        workRect.Height = workRect.Height - tabSizeBounds.Height
                        Exit Select
                    Case Else
                        Debug.Assert(False, "Unknown Tab Location")
                        Exit Select

                End Select
                MyBase.ChildElements.Add(tabGroupElem)
            End If

            ' bring the selected pane to the front of the child control collection
            ' so it receives paint calls last
            '
            Dim selectedPane As DockablePaneBase = Nothing

            ' When the tabs leave no room, selectedPane stays Nothing, so the loop at the end
            ' hides the controls of every visible pane.
            If workRect.Width > 0 AndAlso workRect.Height > 0 Then
                selectedPane = group.SelectedTabPane

                If Nothing Is selectedPane Then
                    selectedPane = group.FirstVisiblePane
                End If

                If Nothing Is selectedPane Then
                    ' With neither a selected pane nor a visible pane, this returns before any
                    ' pane's controls are hidden.
                    Return
                End If

                If TypeOf selectedPane Is DockableControlPane Then
                    ' Get the element from the old elements and reuse it.
                    '
                    ' ------------------------------------------------------------------------------------
                    Dim placeholderUIElement As DockableWindowPlaceholderUIElement = TryCast(Me.ExtractExistingElement(oldElements, GetType(DockableWindowPlaceholderUIElement), True), DockableWindowPlaceholderUIElement)

                    If Nothing Is placeholderUIElement Then
                        placeholderUIElement = New DockableWindowPlaceholderUIElement(DirectCast(selectedPane, DockableControlPane), Me)
                    Else
                        placeholderUIElement.Initialize(DirectCast(selectedPane, DockableControlPane))
                    End If

                    placeholderUIElement.Rect = workRect
                    MyBase.ChildElements.Add(placeholderUIElement)
                    ' ------------------------------------------------------------------------------------
                Else

                    ' ------------------------------------------------------------------------------------
                    Dim paneElement As PaneUIElement = Nothing

                    If Nothing Is paneElement Then
                        paneElement = New PaneUIElement(Me)
                    End If

                    paneElement.Initialize(selectedPane)

                    paneElement.Rect = workRect
                    MyBase.ChildElements.Add(paneElement)
                    ' ------------------------------------------------------------------------------------
                End If
            End If

            ' hide the contained controls of all the panes in the 
            ' group except the selected pane which will show/size its 
            ' controls
            '
            For Each childPane As DockablePaneBase In group.Panes
                If childPane.IsVisible AndAlso childPane IsNot selectedPane Then
                    childPane.HideControls()
                End If
            Next
        End Sub

#End Region ' PositionTabPanes

#Region "PositionSlidingGroupPanes"

        Private Sub PositionSlidingGroupPanes(ByVal workRect As Rectangle, ByVal group As DockableGroupPane, ByVal oldElements As UIElementsCollection)
            ' With vertical orientation the panes are laid side by side along X, each taking the
            ' full height. Otherwise they stack along Y, each taking the full width. Along the
            ' stacking axis, each pane gets its DisplaySize, capped by the rect.
            Dim vertical As Boolean = group.GroupSettingsResolved.SlidingGroupOrientation = DefaultableOrientation.Vertical


            For Each childPane As DockablePaneBase In group.Panes
                If childPane.IsVisible Then
                    ' If the work rect is empty, every visible pane has its controls hidden.
                    If workRect.Width <= 0 OrElse workRect.Height <= 0 Then
                        childPane.HideControls()
                    Else
                        Dim paneRect As New Rectangle(workRect.Location, childPane.DisplaySize)

                        If paneRect.Width > workRect.Width OrElse Not vertical Then
                            paneRect.Width = workRect.Width
                        End If

                        If paneRect.Height > workRect.Height OrElse vertical Then
                            paneRect.Height = workRect.Height
                        End If

                        ' When there is only one pane in the sliding group, we don't want to create
                        ' a nested PaneUIElement. We want to create an element for the pane itself.
                        '
                        If TypeOf childPane Is DockableGroupPane Then
                            Dim paneElement As PaneUIElement = TryCast(Me.ExtractExistingElement(oldElements, GetType(PaneUIElement), True), PaneUIElement)

                            If Nothing Is paneElement Then
                                paneElement = New PaneUIElement(Me)
                            End If

                            paneElement.Initialize(childPane)

                            paneElement.Rect = paneRect
                            MyBase.ChildElements.Add(paneElement)
                        ElseIf TypeOf childPane Is DockableControlPane Then
                            Dim placeholderUIElement As DockableWindowPlaceholderUIElement = TryCast(Me.ExtractExistingElement(oldElements, GetType(DockableWindowPlaceholderUIElement), True), DockableWindowPlaceholderUIElement)

                            If Nothing Is placeholderUIElement Then
                                placeholderUIElement = New DockableWindowPlaceholderUIElement(CType(childPane, DockableControlPane), Me)
                            Else
                                placeholderUIElement.Initialize(CType(childPane, DockableControlPane))
                            End If

                            placeholderUIElement.Rect = paneRect
                            MyBase.ChildElements.Add(placeholderUIElement)
                        Else
                            ' A pane of any other type gets no element and does not advance the
                            ' position.
                            Continue For
                        End If

                        If vertical Then
                            workRect.X = workRect.X + paneRect.Width
                            workRect.Width = workRect.Width - paneRect.Width
                        Else
                            workRect.Y = workRect.Y + paneRect.Height
                            workRect.Height = workRect.Height - paneRect.Height
                        End If
                    End If
                End If
            Next
        End Sub

#End Region ' PositionSlidingGroupPanes

#Region "PositionSplitPanes"

        Private Sub PositionSplitPanes(ByVal workRect As Rectangle, ByVal group As DockableGroupPane, ByVal verticalSplit As Boolean, ByVal oldElements As UIElementsCollection)

            ' Nothing is laid out while the hosting control has no child controls.
            If Me.Control.Controls.Count = 0 Then
                Return
            End If

            ' Count the number of panes in the group
            Dim countPanes As Integer = group.Panes.GetVisibleCount()

            Dim lastpane As DockablePaneBase = Nothing

            ' Get display size of each pane and try to size all the panes to
            ' their display size, but if we run out of room, size the last pane
            ' to fit the remaining space
            For Each childPane As DockablePaneBase In group.Panes
                If childPane.IsVisible Then
                    ' if there is no room for the child pane, then hide its contents
                    '
                    If (workRect.Height <= 0) OrElse (workRect.Width <= 0) Then
                        childPane.HideControls()
                    Else
                        ' bump the pane counter used to know when we are on the last pane
                        '
                        countPanes = countPanes - 1

                        ' position the splitter bar between the panes if we've processed a pane previously
                        '
                        If Not Nothing Is lastpane Then
                            ' The splitter goes between the previously placed pane and this one,
                            ' and it takes its space first. A splitter can therefore use up the
                            ' rest of the rect and leave this pane hidden by the check below.
                            Me.PositionSplitterBar(workRect, lastpane, childPane, verticalSplit, _
                                oldElements)
                        End If

                        ' if there is no room for the child pane, then hide its contents
                        '
                        If (workRect.Height <= 0) OrElse (workRect.Width <= 0) Then
                            childPane.HideControls()
                        Else
                            Dim paneRect As New Rectangle(workRect.Location, Size.Empty)
                            Dim displaySize As Size = childPane.DisplaySize

                            If verticalSplit Then
                                paneRect.Height = workRect.Height

                                ' A pane wider than the remaining space is cut to that width. The
                                ' other branch does the same with heights.
                                If countPanes = 0 OrElse displaySize.Width > workRect.Width Then
                                    paneRect.Width = workRect.Width
                                Else
                                    paneRect.Width = displaySize.Width
                                End If
                            Else
                                paneRect.Width = workRect.Width

                                If countPanes = 0 OrElse displaySize.Height > workRect.Height Then
                                    paneRect.Height = workRect.Height
                                Else
                                    paneRect.Height = displaySize.Height
                                End If
                            End If

                            ' Get the element from the old elements and reuse it.
                            '
                            ' ----------------------------------------------------------------------------
                            If TypeOf childPane Is DockableControlPane Then
                                Dim placeholderUIElement As DockableWindowPlaceholderUIElement = TryCast(Me.ExtractExistingElement(oldElements, GetType(DockableWindowPlaceholderUIElement), True), DockableWindowPlaceholderUIElement)

                                If Nothing Is placeholderUIElement Then
                                    placeholderUIElement = New DockableWindowPlaceholderUIElement(CType(childPane, DockableControlPane), Me)
                                Else
                                    placeholderUIElement.Initialize(CType(childPane, DockableControlPane))
                                End If

                                placeholderUIElement.Rect = paneRect
                                MyBase.ChildElements.Add(placeholderUIElement)
                            Else
                                Dim paneElement As PaneUIElement = TryCast(Me.ExtractExistingElement(oldElements, GetType(PaneUIElement), True), PaneUIElement)

                                If Nothing Is paneElement Then
                                    paneElement = New PaneUIElement(Me)
                                End If

                                paneElement.Initialize(childPane)

                                paneElement.Rect = paneRect
                                MyBase.ChildElements.Add(paneElement)
                            End If
                            ' ----------------------------------------------------------------------------

                            ' reduce the remaining work area
                            ' based on the area consumed by 
                            ' the pane
                            If verticalSplit Then
                                workRect.X = workRect.X + paneRect.Width
                                workRect.Width = workRect.Width - paneRect.Width
                            Else
                                workRect.Y = workRect.Y + paneRect.Height
                                workRect.Height = workRect.Height - paneRect.Height
                            End If

                            ' Only panes that were actually placed become the pane before the next
                            ' splitter.
                            lastpane = childPane
                        End If
                    End If
                End If
            Next
        End Sub

#End Region ' PositionSplitPanes

#Region "PositionSplitterBar"

        Private Sub PositionSplitterBar(ByRef workRect As Rectangle, ByVal paneBefore As DockablePaneBase, ByVal paneAfter As DockablePaneBase, ByVal verticalSplitter As Boolean, ByVal oldElements As UIElementsCollection)
            ' Get the element from the old elements and reuse it.
            '
            ' ------------------------------------------------------------------------------------------
            Dim paneSplitterElem As PaneSplitterUIElement = TryCast(Me.ExtractExistingElement(oldElements, GetType(PaneSplitterUIElement), True), PaneSplitterUIElement)

            ' A reused splitter is replaced when its orientation differs from the one needed here.
            If Nothing Is paneSplitterElem OrElse paneSplitterElem.IsVerticalSplitterBar <> verticalSplitter Then
                paneSplitterElem = New PaneSplitterUIElement(Me, verticalSplitter, paneBefore, paneAfter)
            Else
                paneSplitterElem.Initialize(paneBefore, paneAfter)
            End If
            ' ------------------------------------------------------------------------------------------

            Dim splitterBarWidth As Integer = If(verticalSplitter, paneBefore.Manager.SplitterBarWidth, workRect.Width)

            Dim splitterBarHeight As Integer = If(verticalSplitter, workRect.Height, paneBefore.Manager.SplitterBarWidth)

            Dim splitterBarSize As New Rectangle(workRect.X, workRect.Y, splitterBarWidth, splitterBarHeight)

            ' reduce the remaining workRect
            If verticalSplitter Then
                ' workRect is passed ByRef, so the caller continues laying out past the bar.
                workRect.X = workRect.X + splitterBarSize.Width
                workRect.Width = workRect.Width - splitterBarSize.Width
            Else
                workRect.Y = workRect.Y + splitterBarSize.Height
                workRect.Height = workRect.Height - splitterBarSize.Height
            End If

            ' set the resizer element's bounds
            paneSplitterElem.Rect = splitterBarSize

            ' add the resizer to this element's child elements
            '
            MyBase.ChildElements.Add(paneSplitterElem)

        End Sub

#End Region ' PositionSplitterBar

#End Region ' Methods
    End Class

#End Region ' PaneControlAreaUIElement Class

End Namespace
