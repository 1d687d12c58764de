Imports System.Windows.Forms
Imports System.Drawing
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinDock


    ''' <summary>
    ''' A UIElement that we instantiate to handle drawing and resizing panes
    ''' </summary>
    Public Class PaneSplitterUIElement
        Inherits PaneSplitterUIElementBase

        #Region "Member Variables"
        Private m_paneBefore As DockablePaneBase = Nothing
        Private m_paneAfter As DockablePaneBase = Nothing

        #End Region

        #Region "Constructor"
        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <param name="parent">The parent element.</param>
        ''' <param name="verticalSplit">Whether the splitter is vertical.</param>
        ''' <param name="paneBefore">The pane before the splitter.</param>
        ''' <param name="paneAfter">The pane after the splitter.</param>
        Public Sub New( parent As UIElement, verticalSplit As Boolean, paneBefore As DockablePaneBase, paneAfter As DockablePaneBase )
			MyBase.New( parent, verticalSplit )

			Me.Initialize( paneBefore, paneAfter )
        End Sub
        #End Region

        #Region "Properties"
        '  Using named properties makes the code work a little more
        '  easily to read when using the code (and certainly more
        '   obvious than paneList( 0 ) is the one before)
        '
        Public ReadOnly Property PaneBefore() As DockablePaneBase
            Get
                Return Me.m_paneBefore
            End Get
        End Property

        ' Describes the Pane After this UIElement
        '  WHether it is to the Right or Down or whatever...
        ' But it is easier to think of it as "after" as it is
        '  asociated with paneBefore UIElement
        '
        Public ReadOnly Property PaneAfter() As DockablePaneBase
            Get
                Return Me.m_paneAfter
            End Get
        End Property

        ''' <summary>
        ''' The group pane that owns this splitter.
        ''' </summary>
        '''<remarks><p class="body">
        '''This property is read-only at RunTime.
        ''' </p></remarks>
        Public ReadOnly Property GroupPane() As DockableGroupPane
            Get
                Return TryCast(Me.GetContext(GetType(DockableGroupPane)), DockableGroupPane)
            End Get
        End Property

        #End Region

        #Region "Protected Overrides Properties"
        Protected Overrides ReadOnly Property Panes() As DockablePaneBase()
            Get
                ' Order is fixed: index 0 is the pane before the splitter, and index 1 is the pane
                ' after it.
                Return New DockablePaneBase() {Me.PaneBefore, Me.PaneAfter}
            End Get
        End Property
        #End Region

        #Region "Initialize"
        Friend Sub Initialize( paneBefore As DockablePaneBase, paneAfter As DockablePaneBase )
            ' Rules: both panes must be given, they must be different instances, and they must
            ' share the same Parent. Otherwise nothing is stored.
            If ( paneBefore Is Nothing OrElse paneAfter Is Nothing ) Then
                Throw New ArgumentNullException(SR.GetString("LE_V2_Exception_39") )
            End If

            If paneBefore Is paneAfter Then
                Throw New ArgumentException( SR.GetString("LE_V2_Exception_40"))
            End If

            If Not paneBefore.Parent Is paneAfter.Parent Then
                Throw New NotSupportedException( SR.GetString("LE_V2_Exception_41"))
            End If

            ' save the pane before and pane after
            '
            Me.m_paneAfter = paneAfter
			Me.m_paneBefore = paneBefore
        End Sub
        #End Region

        ' This will calculate the range so that the area is resizeable and gives
        '  enough room for other UIElements to exist
        Public Overrides Sub GetAdjustmentRange( point As Point, ByRef range As UIElementAdjustmentRangeParams )
            ' Base values are filled first. Only the bar size and the deltas along the split
            ' direction are then overwritten.
            MyBase.GetAdjustmentRange( point, range )

            ' This is UIElement , so its Rect is know and can be used
            '  to determine the range
            '
            Dim splitterRect as Rectangle = Me.Rect

            ' Determine if it is moving Left-Right or Up-Down
            '  equate paneList( 0 ) with "before" paneList( 1 ) with "after"
            '
            Dim maxDeltaBefore as Integer
            Dim maxDeltaAfter as Integer

            ' Ask the DockableGroupPane for what limits resize amount
            '  both before and after the spliitter should be
            '  The Dockable Group Pane needed because this determination
            '  involves the particular Direction of the 2 panes
            '  See "GetSplitterRange" in DockableGroupPane.vb
            '
            Dim dock As DockableGroupPane = Me.GroupPane
            ' GroupPane is used without a Nothing check here, unlike ApplyAdjustment and
            ' Adjustable.
            dock.GetSplitterRange( m_paneBefore, m_paneAfter, _
                maxDeltaBefore, maxDeltaAfter )

            ' Append proper adjustment to a range
            '
            If MyBase.IsVerticalSplitterBar Then
                range.leftRightAdjustmentBar.Width = Me.Rect.Width
                range.maxDeltaLeft = maxDeltaBefore
                range.maxDeltaRight = maxDeltaAfter
            Else
                range.upDownAdjustmentBar.Height = Me.Rect.Height
                range.maxDeltaUp = maxDeltaBefore
                range.maxDeltaDown = maxDeltaAfter
            End If
        End Sub

        ' A UIElement receives ApplyAdjustment when a user
        '  reacts to GetAdjustmentRange by dragging one of 
        '  the movable bars
        '
        Public Overrides Sub ApplyAdjustment(delta As Point)
            Dim ownerGroupPane as DockableGroupPane = Me.GroupPane

            If ownerGroupPane Is Nothing Then
                Return
            End If

            ' This applies the delta to  the spot between
            '  the PaneBefore and the Control Element
            '  and the corresponding spot  between the PaneAfter
            '  and the Control Element
            '
			ownerGroupPane.SplitterBarMoved(Me.PaneBefore, Me.PaneAfter, delta)

            'Carry the splitter to the child elements. When moving from horizontal to vertical
            'splitter (by dragging the docking control somewhere), GroupPane could potentially
            'be the one docked at one of the corners. In that case, the control element will 
            'change which would dirty and reset the child elements. This will automatically cause 
            'everything to get recreated and positioned. Now that the adjustment is all done
            'we dirty the child elements again so that they can be created safely.
            '
            If Me.ControlElement IsNot Nothing Then
                Me.ControlElement.DirtyChildElements()
            End If


            ' Pane control elements are checked again after the child elements were dirtied above.
            Me.UltraDockManager.VerifyPaneControlElements(Me.Control)

            ' The base is called last, after the panes and layout already reflect the new
            ' position.
            MyBase.ApplyAdjustment(delta)
        End Sub

        Public Overrides ReadOnly Property Adjustable() As Boolean
            Get
                Dim ownerGroupPane As DockableGroupPane = Me.GroupPane

                ' Not adjustable if either pane is minimized or maximized,
                '  or if either pane may not be resized
                '
                If ownerGroupPane Is Nothing Then Return False
                If Me.PaneAfter.MinimizedResolved _
                    OrElse Me.PaneAfter.MaximizedResolved _
                    OrElse Me.PaneBefore.MinimizedResolved _
                    OrElse Me.PaneBefore.MaximizedResolved Then Return False

                ' Only an explicit False blocks resizing. A Default resolved value falls through
                ' to the base result.
                If Me.PaneBefore.SettingsResolved.AllowResize = DefaultableBoolean.False _
                    OrElse Me.PaneAfter.SettingsResolved.AllowResize = DefaultableBoolean.False Then Return False
                Return MyBase.Adjustable
            End Get
        End Property

		Protected Overrides Sub OnDoubleClick(adjustableArea As Boolean)
			Dim ownerGroupPane As DockableGroupPane = Me.GroupPane

			If Not ownerGroupPane Is Nothing AndAlso Not ownerGroupPane.Manager Is Nothing Then
                ' The event arguments list the pane before first and the pane after second,
                ' matching Panes.
                Dim eventArgs As PanesEventArgs = New PanesEventArgs( New DockablePaneBase() {Me.PaneBefore, Me.PaneAfter} )

				' Fired only when both the group pane and its manager exist. The base double-click
				' runs either way.
				ownerGroupPane.Manager.FireEvent( DockManagerEventIds.DoubleClickSplitterBar, eventArgs )
			End If

			MyBase.OnDoubleClick(adjustableArea)
		End Sub

    End Class

End Namespace
