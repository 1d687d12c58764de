' Draws one tab of a tab strip and handles its mouse input, asking the TabManager it was built
' with for nearly every decision. Layout members read the manager's resolved style and orientation
' to choose borders, clipping, a shaped hit-test region and the content rectangle.
' PositionChildElements copies the tab's resolved appearance, image and text onto the inherited
' image-and-text layout before the base class positions the children. The mouse overrides pass
' enter, leave, down, up, move, hover, click and double-click on to the manager, mostly only when
' a tab item is set and the manager is not disposed. Entering starts a one-shot auto-select timer;
' leaving, mouse down, the tick itself and disposal stop it.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports Infragistics.Win
Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinTabs

    ''' <summary>
    ''' ImageAndTextUIElementEx for displaying information for a particular tab.
    ''' </summary>
    Public Class TabItemUIElement
        Inherits ImageAndTextUIElementEx

        ''' <summary>
        ''' The tab this element shows. It is written only through the TabItem setter, which keeps
        ''' PrimaryContext and the child layout in step with it.
        ''' </summary>
        Private m_tabItem As ITabItem = Nothing
        ''' <summary>
        ''' Assigned only in the constructor and exposed read-only through TabManager. Most members
        ''' below read it without a null check.
        ''' </summary>
        Private m_tabManager As TabManager = Nothing

        ''' <summary>
        ''' The item is assigned through the TabItem property rather than the field, so
        ''' PrimaryContext is set and the children are dirtied as part of construction.
        ''' </summary>
        Public Sub New(ByVal parent As UIElement, ByVal tab As ITabItem, ByVal tabManager As TabManager)
            MyBase.New(parent)
            Me.TabItem = tab
            Me.m_tabManager = tabManager
        End Sub

        ''' <summary>
        ''' The ITabItem that this element is representing.
        ''' </summary>
        Public Property TabItem As ITabItem
            Get
                Return Me.m_tabItem
            End Get
            Set(ByVal value As ITabItem)
                ' Reassigning the same instance returns early, so PrimaryContext is not reset and
                ' no needless re-layout is queued.
                If Me.m_tabItem Is value Then
                    Return
                End If

                Me.m_tabItem = value

                ' PrimaryContext is kept equal to the tab item, so the element's context always
                ' identifies the tab it currently shows, including Nothing.
                Me.PrimaryContext = value

                ' Children are marked dirty only outside a paint pass. The next positioning then
                ' picks up the new item's text, image and appearance through
                ' PositionChildElements.
                If Not Me.IsDrawing Then
                    Me.DirtyChildElements()
                End If
            End Set
        End Property

        Public ReadOnly Property TabManager As TabManager
            Get
                Return m_tabManager
            End Get
        End Property

        Public Overrides Property BorderStyle As UIElementBorderStyle
            Get
                ' With no manager the tab reports a solid border. Otherwise the manager's
                ' BaseBorderStyle applies to every tab.
                Dim manager As TabManager = Me.TabManager

                If manager Is Nothing Then
                    Return UIElementBorderStyle.Solid
                End If

                Return manager.BaseBorderStyle
            End Get
            Set(ByVal value As UIElementBorderStyle)
                ' The value is stored on the base element, but the getter above never reads the
                ' base value back.
                MyBase.BorderStyle = value
            End Set
        End Property

        Public Overrides ReadOnly Property CancelCaptureOnEscape As Boolean
            Get
                ' If we don't return false here, we end up aborting the mouse down of a tab each time you hit escape.
                '
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Opting in to hover notification is what makes OnMouseHover run, and OnMouseHover is
        ''' where the tooltip decision is made.
        ''' </summary>
        Protected Overrides ReadOnly Property WantsMouseHoverNotification As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides Property Enabled As Boolean
            Get
                ' The tab counts as enabled only when the base element is enabled and the item
                ' exists and is itself enabled. For example, base True with item.Enabled False
                ' gives False, and a null item always gives False.
                If MyBase.Enabled Then
                    Dim item As ITabItem = TabItem
                    If item IsNot Nothing Then
                        Return item.Enabled
                    End If
                End If

                Return False
            End Get
            Set(ByVal value As Boolean)
                MyBase.Enabled = value
            End Set
        End Property

        Public Overrides ReadOnly Property BorderSides As System.Windows.Forms.Border3DSide
            Get
                ' Border sides are taken from the manager, so every tab of the same manager uses
                ' the same sides.
                Return m_tabManager.TabBorderSides
            End Get
        End Property

        Protected Overrides ReadOnly Property DrawsFocusRect As Boolean
            Get
                ' A focus rectangle is drawn only when the provider has ShowFocus on and the tab's
                ' state includes the Active flag. The test masks the state with Active and
                ' compares, so other flags set alongside it do not matter.
                If Not Me.m_tabManager.TabProvider.ShowFocus OrElse (Me.m_tabManager.GetTabItemState(Me.m_tabItem) And TabState.Active) <> TabState.Active Then
                    Return False
                End If

                Return True
            End Get
        End Property

        Private ReadOnly Property IsSelectedTab As Boolean
            Get
                Return (Me.m_tabItem Is Me.m_tabManager.SelectedTabItem)
            End Get
        End Property

        Protected Overrides ReadOnly Property ClipSelf As Boolean
            Get
                Dim manager As TabManager = Me.TabManager

                If manager IsNot Nothing Then
                    ' These six styles are exactly the ones for which Region below builds a shaped
                    ' region. Returning True makes Contains hit-test against that shape instead of
                    ' the plain rectangle. Every other style defers to the base.
                    Select Case manager.StyleResolved
                        Case TabStyle.PropertyPage, TabStyle.PropertyPageSelected, TabStyle.Excel, TabStyle.PropertyPageFlat, TabStyle.PropertyPage2003, TabStyle.VisualStudio2005
                            Return True
                    End Select
                End If

                Return MyBase.ClipSelf
            End Get
        End Property

        Public Overrides ReadOnly Property Region As System.Drawing.Region
            Get
                Dim manager As TabManager = Me.TabManager

                If manager IsNot Nothing Then
                    Select Case manager.StyleResolved
                        ' For Excel tabs, a triangle at each end of the tab is carved from the
                        ' base region, giving slanted sides. Worked example for a top tab (Case
                        ' Else) with X=10, Right=70, Top=0, Bottom=20: the triangles
                        ' (9,20),(17,0),(10,0) and (62,0),(70,0),(70,20) are removed. The top edge
                        ' then runs roughly from 17 to 62, while the bottom edge keeps the full
                        ' width.
                        Case TabStyle.Excel
                            ' We need to take care that our Region here does not overlap the
                            ' top of the next window
                            Dim r As System.Drawing.Region = MyBase.Region
                            ' The path is disposed by the Using block, but the region r is
                            ' returned to the caller, and Contains disposes the region it gets
                            ' from here.
                            Using clearTabArea As New GraphicsPath()
                                Dim tabRect As Rectangle = Me.Rect

                                Select Case manager.TabOrientationResolved
                                    Case TabOrientation.BottomLeft, TabOrientation.BottomRight
                                        ' Exclude anything under the tab from the clipping region
                                        '
                                        clearTabArea.AddLines(New Point() {New Point(tabRect.X - 1, tabRect.Top), New Point(tabRect.X + 7, tabRect.Bottom), New Point(tabRect.X, tabRect.Bottom)})
                                        clearTabArea.CloseFigure()
                                        r.Exclude(clearTabArea)

                                        ' The first triangle was already excluded, so Reset clears
                                        ' the path for the second figure. That second triangle is
                                        ' excluded once, after the Select, for whichever
                                        ' orientation ran.
                                        clearTabArea.Reset()
                                        clearTabArea.AddLines(New Point() {New Point(tabRect.Right - 8, tabRect.Bottom), New Point(tabRect.Right, tabRect.Top), New Point(tabRect.Right, tabRect.Bottom)})
                                        clearTabArea.CloseFigure()
                                    Case TabOrientation.LeftTop, TabOrientation.LeftBottom
                                        ' Exclude anything under the tab from the clipping region
                                        '
                                        clearTabArea.AddLines(New Point() {New Point(tabRect.Left, tabRect.Top - 1), New Point(tabRect.Right, tabRect.Top - 1), New Point(tabRect.Left, tabRect.Top + 7)})
                                        clearTabArea.CloseFigure()
                                        r.Exclude(clearTabArea)

                                        clearTabArea.Reset()
                                        clearTabArea.AddLines(New Point() {New Point(tabRect.Left, tabRect.Bottom - 8), New Point(tabRect.Left, tabRect.Bottom), New Point(tabRect.Right, tabRect.Bottom)})
                                        clearTabArea.CloseFigure()
                                    Case TabOrientation.RightTop, TabOrientation.RightBottom
                                        ' Exclude anything under the tab from the clipping region
                                        '
                                        clearTabArea.AddLines(New Point() {New Point(tabRect.Right, tabRect.Top - 1), New Point(tabRect.Left, tabRect.Top - 1), New Point(tabRect.Right, tabRect.Top + 7)})
                                        clearTabArea.CloseFigure()
                                        r.Exclude(clearTabArea)

                                        clearTabArea.Reset()
                                        clearTabArea.AddLines(New Point() {New Point(tabRect.Right, tabRect.Bottom - 8), New Point(tabRect.Right, tabRect.Bottom), New Point(tabRect.Left, tabRect.Bottom)})
                                        clearTabArea.CloseFigure()
                                    Case Else
                                        ' Exclude anything under the tab from the clipping region
                                        '
                                        clearTabArea.AddLines(New Point() {New Point(tabRect.X - 1, tabRect.Bottom), New Point(tabRect.X + 7, tabRect.Top), New Point(tabRect.X, tabRect.Top)})
                                        clearTabArea.CloseFigure()
                                        r.Exclude(clearTabArea)

                                        clearTabArea.Reset()
                                        clearTabArea.AddLines(New Point() {New Point(tabRect.Right - 8, tabRect.Top), New Point(tabRect.Right, tabRect.Top), New Point(tabRect.Right, tabRect.Bottom)})
                                        clearTabArea.CloseFigure()
                                End Select

                                r.Exclude(clearTabArea)
                            End Using

                            Return r
                        ' For these styles only small corner triangles are cut from the base
                        ' region, on the corners the ASCII sketches mark. Top and side tabs lose
                        ' two-pixel notches at their outer corners. Bottom tabs lose three-pixel
                        ' notches at their bottom corners.
                        Case TabStyle.PropertyPage, TabStyle.PropertyPageSelected, TabStyle.VisualStudio2005
                            Dim r As System.Drawing.Region = MyBase.Region
                            Using clipPath As New GraphicsPath()
                                Dim rect As Rectangle = Me.Rect

                                Select Case manager.TabOrientationResolved
                                    Case TabOrientation.BottomLeft, TabOrientation.BottomRight
                                        ' +-------+
                                        ' |.      |
                                        ' |.      |
                                        ' +-------+
                                        ' 
                                        clipPath.AddPolygon(New Point() {
                                            New Point(rect.Left, rect.Bottom - 3),
                                            New Point(rect.Left, rect.Bottom),
                                            New Point(rect.Left + 2, rect.Bottom)
                                        })
                                        ' Each corner is closed as its own figure, so the single
                                        ' Exclude at the end removes every triangle added to the
                                        ' path.
                                        clipPath.CloseFigure()

                                        ' +-------+
                                        ' |      .|
                                        ' |      .|
                                        ' +-------+
                                        ' 
                                        clipPath.AddPolygon(New Point() {
                                            New Point(rect.Right - 3, rect.Bottom),
                                            New Point(rect.Right, rect.Bottom - 3),
                                            New Point(rect.Right, rect.Bottom)
                                        })
                                        clipPath.CloseFigure()
                                    Case TabOrientation.LeftTop, TabOrientation.LeftBottom
                                        ' +------------+
                                        ' |.           |
                                        ' |.           |
                                        ' +------------+
                                        ' 
                                        clipPath.AddPolygon(New Point() {
                                            New Point(rect.Left, rect.Top),
                                            New Point(rect.Left + 2, rect.Top),
                                            New Point(rect.Left, rect.Top + 2)
                                        })
                                        clipPath.CloseFigure()
                                        clipPath.AddPolygon(New Point() {
                                            New Point(rect.Left, rect.Bottom - 3),
                                            New Point(rect.Left, rect.Bottom),
                                            New Point(rect.Left + 2, rect.Bottom)
                                        })
                                        clipPath.CloseFigure()
                                    Case TabOrientation.RightTop, TabOrientation.RightBottom
                                        ' +------------+
                                        ' |           .|
                                        ' |           .|
                                        ' +------------+
                                        ' 
                                        clipPath.AddPolygon(New Point() {
                                            New Point(rect.Right - 2, rect.Top),
                                            New Point(rect.Right, rect.Top),
                                            New Point(rect.Right, rect.Top + 2)
                                        })
                                        clipPath.CloseFigure()
                                        clipPath.AddPolygon(New Point() {
                                            New Point(rect.Right - 3, rect.Bottom),
                                            New Point(rect.Right, rect.Bottom - 3),
                                            New Point(rect.Right, rect.Bottom)
                                        })
                                        clipPath.CloseFigure()
                                    Case Else
                                        ' +-------+
                                        ' |.     .|
                                        ' |       |
                                        ' +-------+
                                        ' 
                                        clipPath.AddPolygon(New Point() {
                                            New Point(rect.Left, rect.Top),
                                            New Point(rect.Left + 2, rect.Top),
                                            New Point(rect.Left, rect.Top + 2)
                                        })
                                        clipPath.CloseFigure()
                                        clipPath.AddPolygon(New Point() {
                                            New Point(rect.Right - 2, rect.Top),
                                            New Point(rect.Right, rect.Top),
                                            New Point(rect.Right, rect.Top + 2)
                                        })
                                        clipPath.CloseFigure()
                                End Select

                                r.Exclude(clipPath)
                            End Using
                            Return r
                        ' Flat property-page tabs replace the base region entirely with a rounded
                        ' rectangle. Only the two corners on the outer side of the strip are
                        ' rounded, for example Corners.Top for top tabs.
                        Case TabStyle.PropertyPageFlat
                            Dim tabRect As Rectangle = Me.Rect
                            Dim outerPath As GraphicsPath

                            Select Case manager.TabOrientationResolved
                                Case TabOrientation.BottomLeft, TabOrientation.BottomRight
                                    outerPath = DrawUtility.GetRoundedRectPath(tabRect, 5, Corners.Bottom)
                                Case TabOrientation.LeftTop, TabOrientation.LeftBottom
                                    outerPath = DrawUtility.GetRoundedRectPath(tabRect, 5, Corners.Left)
                                Case TabOrientation.RightTop, TabOrientation.RightBottom
                                    outerPath = DrawUtility.GetRoundedRectPath(tabRect, 5, Corners.Right)
                                Case Else
                                    outerPath = DrawUtility.GetRoundedRectPath(tabRect, 5, Corners.Top)
                            End Select

                            ' The Region is built from the path before the Using block disposes
                            ' the path.
                            Using outerPath
                                Return New System.Drawing.Region(outerPath)
                            End Using
                        Case TabStyle.PropertyPage2003
                            Dim tabRect As Rectangle = Me.Rect

                            ' The slope depends on the tab's extent across the strip: its width
                            ' when tabs are vertical and its height otherwise. The calculated
                            ' slope is truncated to whole pixels before the path is built.
                            Dim tabLength As Integer = If(manager.IsVerticalTab, tabRect.Width, tabRect.Height)
                            Dim slopeExtent As Integer = CInt(Math.Truncate(TabUtilities.CalculatePropertyPage2003SlopeExtent(tabLength)))

                            Using outerPath As GraphicsPath = TabUtilities.GetPropertyPage2003Path(manager.TabOrientationResolved, tabRect, slopeExtent)
                                ' The Region needs to match the complete path,
                                ' otherwise some stray pixels will not be erased and the tab can look corrupted
                                Dim r As New System.Drawing.Region(outerPath)

                                ' While the manager is starting a drag, the outline is widened
                                ' twice with the pen. Each widened outline is unioned into the
                                ' region, so the region covers more than the plain fill path.
                                If manager.IsInitiatingDrag Then
                                    Using pen As New Pen(Color.Black, -1.0F)
                                        pen.Alignment = System.Drawing.Drawing2D.PenAlignment.Center

                                        outerPath.Widen(pen)
                                        r.Union(outerPath)
                                        outerPath.Widen(pen)
                                        r.Union(outerPath)
                                    End Using
                                End If

                                Return r
                            End Using
                    End Select
                End If

                ' Reached when there is no manager or when the style needs no special shape.
                Return MyBase.Region
            End Get
        End Property

        Protected Overrides ReadOnly Property ChildElementRect As Rectangle
            Get
                ' Shrinks the content area of the selected tab by SelectTabHeightIncrease, plus
                ' the internal tab line height when the client edge is shown. The cut is made on
                ' the side facing the tab client area. Example: top tabs with increase 2 and line
                ' height 1 give restrict 3, so Height drops by 3 and the bottom edge moves up.
                ' Bottom tabs also add 3 to Y, so the top edge moves down instead.
                Dim rect As Rectangle = MyBase.ChildElementRect
                Dim manager As TabManager = Me.TabManager
                If manager IsNot Nothing Then
                    ' Selection here is read from the tab provider's state. Most other members ask
                    ' the manager's GetTabItemState instead.
                    Dim tp As Infragistics.Win.UltraWinTabs.ITabProvider = Me.m_tabManager.TabProvider

                    ' ensure that this is the selected tab
                    Dim isSelectedTab As Boolean = (TabState.Selected = (tp.GetTabItemState(Me.TabItem) And TabState.Selected))
                    If isSelectedTab Then
                        Dim increase As Integer = Me.TabManager.SelectTabHeightIncrease
                        Dim heightOffset As Integer = 0

                        If Me.TabManager.DisplayTabClientEdge AndAlso
                            Me.TabManager.InternalTabLineHeight > 0 Then
                            heightOffset = Me.TabManager.InternalTabLineHeight
                        End If
                        Dim restrict As Integer = heightOffset + increase
                        ' A restrict of zero or less leaves the rectangle untouched. This covers
                        ' unselected tabs as well as a negative increase.
                        If restrict > 0 Then
                            ' for a selected tab, we make the rect a little shorter so
                            ' that we can adjust the location of the text
                            Select Case Me.TabManager.TabOrientationResolved
                                Case TabOrientation.BottomLeft, TabOrientation.BottomRight
                                    rect.Height -= restrict
                                    rect.Y += restrict
                                Case TabOrientation.LeftTop, TabOrientation.LeftBottom
                                    ' Left tabs lose width from their right side, and right tabs
                                    ' move X so that the width comes off their left side.
                                    rect.Width -= restrict
                                Case TabOrientation.RightTop, TabOrientation.RightBottom
                                    rect.Width -= restrict
                                    rect.X += restrict
                                Case Else
                                    rect.Height -= restrict
                            End Select
                        End If
                    End If
                End If

                Return rect
            End Get
        End Property

        Protected Overrides Sub DrawFocus(ByRef drawParams As UIElementDrawParams)
            ' The focus rectangle sits two pixels inside the borders on every side. An 80x20 inner
            ' rectangle becomes 76x16.
            Dim r As Rectangle = Me.RectInsideBorders
            r.Inflate(New Size(-2, -2))
            drawParams.DrawFocusRectangle(r)
        End Sub

        ''' <summary>
        ''' The style and sides arguments are ignored, so every tab of one manager reports the same
        ''' border widths.
        ''' </summary>
        Public Overrides Function GetBorderWidths(ByVal style As UIElementBorderStyle, ByVal sides As System.Windows.Forms.Border3DSide) As UIElementBorderWidths
            ' The base BorderWidths for the tab are on the TabManager.
            '
            Return Me.m_tabManager.TabBorderWidths
        End Function

        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Dim tabItem As ITabItem = Me.TabItem

            If tabItem IsNot Nothing Then
                ' The item resolves its appearance first, for its current state, so its values
                ' take priority. The base call at the end only fills properties still left in
                ' requestedProps.
                Dim state As TabState = Me.m_tabManager.GetTabItemState(tabItem)

                tabItem.ResolveAppearance(state, appearance, requestedProps)

                ' This dimming applies only to unselected tabs in a multi-row style whose
                ' selection style is HighlightTab, and only when the tab is not hot or the
                ' provider has hot tracking off.
                If (state And TabState.Selected) = 0 Then
                    If Me.m_tabManager.IsMultiRowTabStyle AndAlso
                        Me.m_tabManager.MultiRowSelectionStyleResolved = MultiRowSelectionStyle.HighlightTab Then
                        If (TabState.Hot And state) = 0 OrElse
                            Not Me.m_tabManager.TabProvider.HotTrack Then
                            ' If it's not hot, but it is supposed to be highlighted, then we want to 
                            ' make it look less highlighted, via the AlphaLevel
                            ' Add the appropriate level of transparency to it
                            '
                            If (requestedProps And AppearancePropFlags.AlphaLevel) <> 0 Then
                                ' An AlphaLevel the item has already set is left alone. The fixed
                                ' level is applied only when the caller asked for AlphaLevel and
                                ' nothing has resolved it yet.
                                If False = appearance.HasPropertyBeenSet(AppearancePropFlags.AlphaLevel) Then
                                    appearance.AlphaLevel = 127

                                    ' Clearing the flag marks AlphaLevel as resolved, so the base
                                    ' InitAppearance below does not overwrite it.
                                    requestedProps = requestedProps And Not AppearancePropFlags.AlphaLevel
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            MyBase.InitAppearance(appearance, requestedProps)
        End Sub

        Protected Overrides Sub OnMouseEnter()
            MyBase.OnMouseEnter()
            ' StartTimer arms auto-select after the provider's delay. The manager is told about
            ' the enter after that.
            Me.StartTimer()
            Me.m_tabManager.InternalMouseEnterTab(Me.TabItem)

            ' if the tab provider is using hottrack, rerender the children of this element
            If Me.m_tabManager.TabProvider.HotTrack AndAlso Not Me.IsDrawing Then
                Me.DirtyChildElements()
            End If
        End Sub

        Protected Overrides Sub OnMouseLeave()
            MyBase.OnMouseLeave()
            ' Leaving cancels any pending auto-select, so a tab is never auto-selected after the
            ' pointer has moved off it.
            Me.StopTimer()
            Me.m_tabManager.InternalMouseLeaveTab(Me.TabItem)

            ' if the tab provider is using hottrack, rerender the children of this element
            If Me.m_tabManager.TabProvider.HotTrack AndAlso Not Me.IsDrawing Then
                Me.DirtyChildElements()
            End If
        End Sub

        Protected Overrides Function OnMouseDown(ByVal e As MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
            ' Whether the left button took part is captured once and used below to decide whether
            ' this press counts as a tab click.
            Dim leftDown As Boolean = ((MouseButtons.Left And e.Button) <> 0)

            ' Any pending auto-select is cancelled, so a press is not followed by a late timer
            ' selection.
            StopTimer()

            ' A disposed manager means the press is not handled at all; the base handler is not
            ' called either.
            If Me.m_tabManager.Disposed Then
                Return False
            End If

            Dim tabItem As ITabItem = Me.TabItem

            If tabItem IsNot Nothing Then
                If tabItem.Visible Then
                    ' The manager sees the press first, but only for visible tabs. If it returns
                    ' True, no click is reported and the base handler is skipped.
                    If Me.m_tabManager.InternalMouseDownTab(Me, tabItem, e) Then
                        Return True
                    End If
                End If

                ' A left press on an enabled tab is reported as a tab click, whether or not the
                ' tab is visible.
                If leftDown AndAlso Me.Enabled Then
                    Me.m_tabManager.InternalTabClick(tabItem)
                End If

                If tabItem.Visible Then
                    ' After the click, the manager gets a second chance to consume the press. If
                    ' neither handler returns True, the base handler runs and may capture the
                    ' mouse.
                    If Me.m_tabManager.InternalAfterMouseDownTab(Me, tabItem, e) Then
                        Return True
                    End If
                End If
            End If

            Return MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)
        End Function

        Protected Overrides Sub DrawBorders(ByRef drawParams As UIElementDrawParams)
            ' The manager may paint the tab's borders itself and return True. Otherwise the base
            ' class draws the standard borders.
            If Me.m_tabManager.DrawTabBorders(Me.TabItem, drawParams) Then
                Return
            End If

            MyBase.DrawBorders(drawParams)
        End Sub

        ''' <summary>
        ''' Holds at most one auto-select timer. It is created on each mouse enter and disposed,
        ''' then cleared, by StopTimer.
        ''' </summary>
        Private timer As System.Windows.Forms.Timer = Nothing

        Private Sub StartTimer()
            ' Stopping first means that entering again never leaves an earlier timer or its Tick
            ' handler behind.
            Me.StopTimer()
            If Me.TabItem Is Nothing OrElse Me.m_tabManager.Disposed Then
                Return
            End If
            If Not Me.m_tabManager.TabProvider.AutoSelect Then
                Return
            End If
            ' No timer is started while the manager reports a drag in progress, so dragging across
            ' tabs does not auto-select them.
            If Me.m_tabManager.IsDragging Then
                Return
            End If

            Me.timer = Utilities.CreateTimer()
            AddHandler Me.timer.Tick, AddressOf Me.OnTimerTick

            Dim delay As Integer = Me.m_tabManager.TabProvider.AutoSelectDelay
            ' A Windows Forms timer rejects an interval below 1, so the delay is clamped. An
            ' AutoSelectDelay of 0 becomes a 1 ms interval.
            If delay < 1 Then
                delay = 1
            End If

            Me.timer.Interval = delay
            Me.timer.Start()
        End Sub

        Private Sub OnTimerTick(ByVal sender As Object, ByVal e As EventArgs)
            ' The timer fires only once: it is torn down before any other work, whatever the
            ' checks below decide.
            Me.StopTimer()
            ' The control and manager may have been disposed during the delay, so they are checked
            ' again before the tab is selected.
            If Me.Control Is Nothing OrElse Me.Control.IsDisposed OrElse Me.m_tabManager.Disposed Then
                Return
            End If

            Dim manager As TabManager = Me.m_tabManager
            ' A drag may have begun after the timer started, so auto-select is skipped if one is
            ' now in progress.
            If manager Is Nothing OrElse manager.IsDragging Then
                Return
            End If

            manager.InternalAutoSelectTab(Me.TabItem)
        End Sub

        Private Sub StopTimer()
            ' The handler is detached before disposal and the field is cleared, so a later
            ' StopTimer call does nothing and a later StartTimer builds a fresh timer.
            If Me.timer IsNot Nothing Then
                Me.timer.Stop()
                RemoveHandler Me.timer.Tick, AddressOf Me.OnTimerTick
                Me.timer.Dispose()
                Me.timer = Nothing
            End If
        End Sub

        Protected Overrides Sub OnDispose()
            ' Stopping here ensures that no tick can reach a disposed element.
            Me.StopTimer()
            MyBase.OnDispose()
        End Sub

        Protected Overrides Sub OnMouseHover()
            Dim tabItem As ITabItem = Me.TabItem

            If tabItem Is Nothing OrElse Me.m_tabManager.Disposed Then
                Return
            End If

            Dim tabMgr As TabManager = Me.m_tabManager
            ' A tooltip is requested when the text is non-null and fewer or more characters were
            ' drawn than it holds, which happens when the text is truncated. Example: "Properties"
            ' has 10 characters; if 6 were rendered, requiresToolTip is True. The count exists
            ' because PositionChildElements sets TrackCharactersRendered.
            Dim requiresToolTip As Boolean = tabItem.Text IsNot Nothing AndAlso tabItem.Text.Length <> Me.TextElement.CharactersRendered

            tabMgr.InternalMouseHoverTab(Me, tabItem, requiresToolTip)
        End Sub

        Protected Overrides Sub OnClick()
            ' The base click handling runs before the manager hears of the click, and the manager
            ' is skipped when there is no item or it is disposed.
            MyBase.OnClick()
            Dim tabItem As ITabItem = Me.TabItem

            If tabItem Is Nothing OrElse Me.m_tabManager.Disposed Then
                Return
            End If

            Me.m_tabManager.ClickTab(Me, tabItem)
        End Sub

        Protected Overrides Sub OnDoubleClick(ByVal adjustableArea As Boolean)
            ' The base handler runs first, and the manager is notified only when an item exists
            ' and the manager is not disposed.
            MyBase.OnDoubleClick(adjustableArea)

            Dim tabItem As ITabItem = Me.TabItem

            If tabItem Is Nothing OrElse Me.m_tabManager.Disposed Then
                Return
            End If

            ' Notify the tabmanager so it can fire the DoubleClickTab event.
            '
            Me.m_tabManager.InternalDoubleClickTab(Me, tabItem)
        End Sub

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            ' The base handler always runs, and the manager receives the move only under the same
            ' item and disposal checks.
            MyBase.OnMouseMove(e)

            Dim tabItem As ITabItem = Me.TabItem

            If tabItem Is Nothing OrElse Me.m_tabManager.Disposed Then
                Return
            End If

            Me.m_tabManager.MouseMoveTab(Me, tabItem, e)
        End Sub

        Protected Overrides Function OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean
            ' The base result is kept and returned unless the manager's MouseUpTab reports that it
            ' handled the release, in which case True is returned.
            Dim retVal As Boolean = MyBase.OnMouseUp(e)

            Dim tabItem As ITabItem = Me.TabItem

            If tabItem Is Nothing OrElse Me.m_tabManager.Disposed Then
                Return retVal
            End If

            If Me.m_tabManager.MouseUpTab(Me, tabItem, e) Then
                Return True
            End If

            Return retVal
        End Function

        Protected Overrides Function DrawTheme(ByRef drawParams As UIElementDrawParams) As Boolean
            Dim style As TabStyle = Me.TabManager.StyleResolved

            ' Theme drawing is used only for the two property-page styles. Returning False tells
            ' the caller nothing was themed, so the normal drawing runs.
            If style <> TabStyle.PropertyPage AndAlso
                style <> TabStyle.PropertyPageSelected Then
                Return False
            End If

            Dim tabState As TabState = Me.TabManager.GetTabItemState(Me.TabItem)

            Dim buttonState As UIElementButtonState = If(Me.Enabled, CType(0, UIElementButtonState), CType(4, UIElementButtonState))
            ' Hot tabs get the MouseOver state except on a control that is sited in design mode. A
            ' control with no site counts as not in design mode.
            If (tabState And TabState.Hot) = TabState.Hot Then
                Dim ctrl As System.Windows.Forms.Control = drawParams.ControlElement.Control
                If ctrl Is Nothing OrElse
                    ctrl.Site Is Nothing OrElse
                    Not ctrl.Site.DesignMode Then
                    buttonState = buttonState Or UIElementButtonState.MouseOver
                End If
            Else
                ' In PropertyPageSelected style, a tab that is neither hot nor selected returns
                ' True without drawing, so only the selected tab and hot tabs get a themed
                ' background.
                If style = TabStyle.PropertyPageSelected Then
                    If Me.TabManager.SelectedTabItem IsNot Me.TabItem Then
                        Return True
                    End If
                End If
            End If
            Dim isFirstTab As Boolean = False
            Dim isLastTab As Boolean = False

            Dim tabRect As Rectangle = Me.Rect
            Dim parentRect As Rectangle = Me.Parent.Rect

            Dim location As TabLocation

            ' A tab counts as first or last when its edge along the strip lines up with the
            ' parent's edge. Example: for top tabs, a parent with Left 0 and a tab with Left 0
            ' make isFirstTab True.
            Select Case Me.TabManager.TabOrientationResolved
                Case TabOrientation.BottomLeft, TabOrientation.BottomRight
                    isFirstTab = (tabRect.Left = parentRect.Left)
                    isLastTab = (tabRect.Right = parentRect.Right)

                    location = TabLocation.Bottom

                Case TabOrientation.LeftTop, TabOrientation.LeftBottom
                    isFirstTab = (tabRect.Top = parentRect.Top)
                    isLastTab = (tabRect.Bottom = parentRect.Bottom)

                    location = TabLocation.Left

                Case TabOrientation.RightTop, TabOrientation.RightBottom
                    isFirstTab = (tabRect.Top = parentRect.Top)
                    isLastTab = (tabRect.Bottom = parentRect.Bottom)

                    location = TabLocation.Right

                Case Else
                    isFirstTab = (tabRect.Left = parentRect.Left)
                    isLastTab = (tabRect.Right = parentRect.Right)

                    location = TabLocation.Top
            End Select

            Return XPThemes.Tab.DrawTabItem(
                isFirstTab,
                isLastTab,
                False,
                (tabState And TabState.Selected) <> 0,
                buttonState,
                drawParams,
                Me.Rect,
                drawParams.InvalidRect,
                location)
        End Function

        Public Overrides Function Contains(ByVal point As System.Drawing.Point, ByVal ignoreClipping As Boolean) As Boolean
            ' For shaped styles, the plain rectangle test runs first as a quick reject, and then
            ' the exact Region decides. A point inside the rectangle but in a carved Excel corner,
            ' such as (10,0) in the Region example, returns False.
            If Me.ClipSelf Then
                If False = MyBase.Contains(point, ignoreClipping) Then
                    Return False
                End If

                ' Region builds a region the caller owns, so it is disposed after the single
                ' IsVisible test.
                Using clipRegion As System.Drawing.Region = Me.Region
                    Return clipRegion.IsVisible(point)
                End Using
            End If

            Return MyBase.Contains(point, ignoreClipping)
        End Function

        ' We need to invalidate the border area around the tab.
        ' 
        Public Overrides Sub Invalidate(ByVal update As Boolean)
            ' Property-page tabs invalidate the control directly, using the element's rectangle
            ' grown by one pixel on each side. A 60x20 tab at (10,0) invalidates 62x22 at (9,-1).
            ' This is skipped when there is no control, when an UltraControlBase is mid-update, or
            ' when the rectangle is empty.
            Dim tabMgr As TabManager = Me.TabManager

            If tabMgr IsNot Nothing Then
                Select Case tabMgr.StyleResolved
                    Case TabStyle.PropertyPage, TabStyle.PropertyPageSelected
                        Dim ctrl As System.Windows.Forms.Control = Me.Control
                        Dim uc As UltraControlBase = TryCast(ctrl, UltraControlBase)
                        If ctrl Is Nothing OrElse (uc IsNot Nothing AndAlso uc.IsUpdating) Then
                            Return
                        End If

                        Dim rc As Rectangle = Me.Rect
                        If rc.Size.IsEmpty Then
                            Return
                        End If

                        rc.Inflate(1, 1)

                        ctrl.Invalidate(rc)

                        ' Update forces an immediate repaint of the invalidated area. The base
                        ' Invalidate is not called on this path.
                        If update Then
                            ctrl.Update()
                        End If

                        Return
                End Select
            End If

            MyBase.Invalidate(update)
        End Sub

        Protected Overrides Sub PositionChildElements()
            Dim manager As TabManager = Me.TabManager
            Dim iTab As ITabItem = Me.TabItem
            ' Without an item or a manager there is nothing to copy, so only the base layout runs.
            If iTab Is Nothing OrElse manager Is Nothing Then
                MyBase.PositionChildElements()
                Return
            End If

            Dim item As ImageAndTextUIElementEx = Me

            If item IsNot Nothing Then
                Dim tp As ITabProvider = manager.TabProvider

                Dim vertical As Boolean = manager.IsVerticalText
                Dim rotated As Boolean = manager.IsRotatedText
                Dim omitText As Boolean = (manager.TabProvider.TabLayoutStyle = TabLayoutStyle.SingleRowCompressed)
                Dim state As TabState = manager.GetTabItemState(iTab)
                Dim isSelected As Boolean = (TabState.Selected And state) <> 0

                ' A fresh appearance is resolved with AllRender on each layout. It is separate
                ' from the one InitAppearance fills for painting.
                Dim appearance As New AppearanceData()
                Dim requestedProperties As AppearancePropFlags = AppearancePropFlags.AllRender

                iTab.ResolveAppearance(state, appearance, requestedProperties)

                Dim thAlign As Infragistics.Win.HAlign = appearance.TextHAlign
                Dim vAlign As Infragistics.Win.VAlign = appearance.TextVAlign

                Dim imageHAlign As HAlign = appearance.ImageHAlign
                Dim imageVAlign As VAlign = appearance.ImageVAlign

                ' Text and image alignments both go through the same vertical and rotated text
                ' translation before they are assigned below.
                Infragistics.Win.UltraWinTabs.TabManager.TranslateAlignment(thAlign, vAlign, vertical, rotated)

                Infragistics.Win.UltraWinTabs.TabManager.TranslateAlignment(imageHAlign, imageVAlign, vertical, rotated)

                AppearanceData.ContentAlignmentFromHVAlign(imageHAlign, imageVAlign)

                ' The image comes from the image list the manager supplies for this tab, and the
                ' color maps are looked up for the resolved image.
                Dim imageList As System.Windows.Forms.ImageList = manager.InternalGetImageList(iTab)

                item.Image = appearance.GetImage(imageList)
                item.ImageElement.ColorMaps = manager.InternalGetImageColorMapTable(iTab, appearance.Image)

                item.Padding = tp.TabPadding
                item.ScaledImageSize = tp.ImageSize
                item.ScaleImage = tp.ScaleImages

                ' Dont use the appearance since the text that should 
                ' be painted should fill the TabItemUIElement.
                '
                item.UseTextPlacement = False

                ' In the SingleRowCompressed layout only the selected tab shows its text; every
                ' other tab shows just its image.
                If omitText AndAlso Not isSelected Then
                    item.Text = Nothing
                Else
                    item.Text = iTab.Text
                End If

                item.TextHAlign = thAlign
                item.TextVAlign = vAlign

                item.ImageHAlign = imageHAlign
                item.ImageVAlign = imageVAlign

                item.DrawsBackColor = True

                item.DrawsImageBackground = True

                ' Tracking rendered characters is what gives OnMouseHover a count to compare with
                ' the text length when deciding on a tooltip.
                item.TextElement.TrackCharactersRendered = True
                item.TextElement.FocusableMouseButtons = MouseButtons.Left
                item.RotateText = rotated
                item.Vertical = vertical
                item.HotkeyPrefix = tp.HotkeyPrefix
            End If

            ' The base positions the text and image children using the values assigned above.
            MyBase.PositionChildElements()
        End Sub

        Protected Overrides Sub OnCaptureAborted()
            MyBase.OnCaptureAborted()

            ' The manager is told that this element lost mouse capture, so it can respond. The
            ' null check guards this call only.
            If Me.m_tabManager IsNot Nothing Then
                Me.m_tabManager.ElementCaptureAborted(Me)
            End If
        End Sub
    End Class
End Namespace
