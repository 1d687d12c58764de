' A sliding-group button for a dock pane. It finds its pane through the element context, takes its
' button style from the parent group's resolved settings, and takes its appearance from the pane's
' resolved settings. While appearance is resolved, it copies the pane's text into its own. Mouse
' handling records the last button pressed: left and middle clicks select the pane and activate
' control panes. A middle press on a pane that is not unpinned is offered to the dock manager's
' drag manager first, and a left double-click can toggle the docked state. On hover it shows the
' pane's tooltip caption or, when that is empty, the button text if it was cut off.
Imports System.Windows.Forms
Imports Infragistics.Win
Imports System.Drawing

Namespace Infragistics.Win.UltraWinDock

    ''' <summary>
    ''' Button element that represents a pane in a sliding group.
    ''' </summary>
    Public Class PaneSlidingGroupUIElement
        Inherits ImageAndTextButtonUIElement

        #Region "Member Variables"
        ''' <summary>
        ''' Set on every mouse down and read in OnClick, so that middle-button clicks can be treated
        ''' like left-button ones.
        ''' </summary>
        Private lastMouseDownButton As MouseButtons

        #End Region

        #Region "Constructor"
        ''' <summary>
        ''' Reading ImageAndTextElement here makes the base class create the child image-and-text
        ''' element, so TextElement is available right after construction.
        ''' </summary>
        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
            ' Track the characters rendered by the text element so that we know
            ' whether the text was truncated and can show it as the tooltip.
            '
            Me.ImageAndTextElement.TextElement.TrackCharactersRendered = True

        End Sub

        #End Region

        #Region "Protected Overrides Props"
        ''' <summary>
        ''' Returning True opts in to hover notifications, which drive OnMouseHover below.
        ''' </summary>
        Protected Overrides ReadOnly Property WantsMouseHoverNotification() As Boolean
            Get
                Return True
            End Get
        End Property
        #End Region

        #Region "Properties"
        Public ReadOnly Property Pane() As DockablePaneBase
            Get
                Return TryCast(Me.GetContext(GetType(DockablePaneBase), _
                    True), DockablePaneBase)
            End Get
        End Property

        Private ReadOnly Property DockManager() As UltraDockManager
            Get
                Return TryCast(Me.ControlElement.UltraControl, UltraDockManager)
            End Get
        End Property

        ''' <summary>
        ''' Falls back to the base Style when there is no pane or no parent group settings;
        ''' otherwise the group's SlidingGroupButtonStyle is used. VerifyShadowImageSetting and
        ''' InitAppearance in ImageAndTextButtonUIElement test this value.
        ''' </summary>
        Public Overrides ReadOnly Property ButtonStyle() As Infragistics.Win.UIElementButtonStyle
            Get
                Dim currentPane As DockablePaneBase = Me.Pane
                If currentPane Is Nothing Then
                    Return MyBase.ButtonStyle
                End If

                Dim settings As GroupSettingsResolved = currentPane.ParentGroupSettingsResolved
                If settings Is Nothing Then
                    Return MyBase.ButtonStyle
                End If

                Return settings.SlidingGroupButtonStyle
            End Get
        End Property

        #End Region

        #Region "OnMouseHover"
        Protected Overrides Sub OnMouseHover()
            Dim manager As UltraDockManager = Me.DockManager
            Dim currentPane As DockablePaneBase = Me.Pane

            If Not manager Is Nothing AndAlso Not currentPane Is Nothing Then
                Dim toolTip As String = currentPane.ToolTipCaption

                ' Example: a 20-character text with 12 characters rendered was cut off, so the
                ' whole text becomes the tooltip; if all 20 were rendered the tooltip stays empty.
                If toolTip Is Nothing OrElse toolTip.Length = 0 Then
                    'Now see if the text in the corresponding element is truncated
                    '
                    Dim textElement As Infragistics.Win.TextUIElementBase = _
                        Me.ImageAndTextElement.TextElement

                    If (textElement.Text IsNot Nothing) AndAlso _
                        (textElement.Text.Length > textElement.CharactersRendered) Then

                        toolTip = textElement.Text
                    End If

                    ' Mnemonics are stripped only from strings longer than two characters, and
                    ' only in this branch, so a ToolTipCaption is shown as given.
                    If toolTip IsNot Nothing AndAlso toolTip.Length > 2 Then
                        toolTip = Infragistics.Win.Utilities.StripMnemonics(toolTip)
                    End If

                End If

                ' ShowToolTip is called even when no text was found, as long as both the manager
                ' and the pane exist.
                manager.ShowToolTip(Me, toolTip, False)
            End If

            MyBase.OnMouseHover()
        End Sub
        #End Region

        #Region "InitAppearance"
        ''' <summary>
        ''' The pane's text is compared case-sensitively under the current culture and copied only
        ''' when it differs; during drawing the Text setter stores it without invalidating. The
        ''' pane's sliding-group appearance is resolved before the base, which then verifies the
        ''' shadow and, for the OfficeXP style, assigns the highlight back color.
        ''' </summary>
        Protected Overrides Sub InitAppearance(ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags)
            Dim currentPane As DockablePaneBase = Me.Pane

            If Not currentPane Is Nothing Then
                'make sure the text is correct
                '
                If String.Compare(currentPane.Text, Me.Text, False, _
                    System.Globalization.CultureInfo.CurrentCulture) <> 0 Then

                    Me.Text = currentPane.Text
                End If

                currentPane.SettingsResolved.ResolveSlidingGroupAppearance(appearance, requestedProps)
            End If

            MyBase.InitAppearance(appearance, requestedProps)
        End Sub
        #End Region

        #Region "OnClick"
        Protected Overrides Sub OnClick()
            ' Left or middle clicks select the pane, marking it as the selected tab before
            ' activating it if it is a DockableControlPane. The base OnClick afterwards raises the
            ' click event only for left clicks on non-toggle buttons.
            If Me.leftButtonDown OrElse Me.lastMouseDownButton = MouseButtons.Middle Then
                'make sure this pane is 'selected', only do this if
                'this Pane contains controls
                Dim currentPane As DockablePaneBase = Me.Pane

                If Not currentPane Is Nothing Then
                    currentPane.IsSelectedTab = True
                    Dim controlPane As DockableControlPane = TryCast(currentPane, DockableControlPane)
                    If Not controlPane Is Nothing Then
                        controlPane.Activate()
                    End If
                End If
            End If

            MyBase.OnClick()
        End Sub

        Protected Overrides ReadOnly Property CanClickButton() As Boolean
            Get
                Dim currentPane As DockablePaneBase = Me.Pane

                ' Clicks are refused when there is no pane, when the pane has no parent, or when
                ' the parent has no visible panes.
                Return Not (currentPane Is Nothing _
                    OrElse currentPane.Parent Is Nothing _
                    OrElse currentPane.Parent.Panes.GetVisibleCount() <= 0)
            End Get
        End Property
        #End Region

        #Region "OnDoubleClick"
        Protected Overrides Sub OnDoubleClick(ByVal adjustableArea As Boolean)
            ' Base handling runs first; the dock state is then toggled only for a left-button
            ' double-click when the pane's DoubleClickAction is ToggleDockedState.
            MyBase.OnDoubleClick(adjustableArea)

            Dim currentPane As DockablePaneBase = Me.Pane

            If currentPane Is Nothing Then
                Return
            End If


            If Not Me.leftButtonDown Then
                Return
            End If

            If currentPane.SettingsResolved.DoubleClickAction = PaneDoubleClickAction.ToggleDockedState Then
                currentPane.ToggleDockState()
            End If
        End Sub
        #End Region

#Region "OnMouseDown"
        Protected Overrides Function OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As Infragistics.Win.UIElement) As Boolean
            'keep track of what mouse button was pressed; active pane change
            'only occurs when left mouse button is down or middle mb
            '
            Me.lastMouseDownButton = e.Button
            ' Tested with And, so a middle press combined with other buttons still matches. With
            ' no pane, or a pane that is not unpinned, the drag manager gets the press first, and
            ' returning True skips the base handling.
            If (e.Button And System.Windows.Forms.MouseButtons.Middle) = System.Windows.Forms.MouseButtons.Middle Then
                Dim currentPane As DockablePaneBase = Me.Pane
                If currentPane Is Nothing OrElse Not currentPane.IsUnpinned Then
                    If Me.DockManager.DragManager.ProcessMouseDown(Me, e) Then
                        Return True
                    End If
                End If
                
            End If

            Return MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)
        End Function
#End Region

    End Class

End Namespace
