' Implements a clickable button control on top of a styled base control, with drawing and layout
' handed to a BaseButtonPainter and a BaseButtonViewInfo created by the factory overrides. The
' mouse and keyboard handlers keep the pressed state in the view info and refresh the visual state
' after each change. IsPressed tracks the left mouse button and IsKeyPressed tracks Space. This
' code raises Click itself in three cases: a left mouse release inside the bounds after a matching
' press, a Space release after a Space press, and PerformClick once container validation passes.
' OnClick copies DialogResult to the owning form before the Click event runs.
Imports System.ComponentModel
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.XtraEditors.Drawing
Imports DevExpress.XtraEditors.Controls


Namespace DevExpress.XtraEditors
    <ToolboxItem(False)> _
    Public Class BaseButton
        Inherits BaseStyleControl
        Implements IButtonControl

        ''' <summary>
        ''' Backs IsDefault, which changes through NotifyDefault or the IsDefault setter.
        ''' </summary>
        Private _isDefault As Boolean
        Private _dialogResult As DialogResult
        ''' <summary>
        ''' True only between a left mouse down on this button and the next left mouse up or capture
        ''' loss. OnMouseUp checks it, so a press that started elsewhere does not click.
        ''' </summary>
        Private _mouseDown As Boolean = False

        Public Sub New()
            MyBase.New()
            ' With StandardClick off, the base Control does not raise Click by itself. OnMouseUp,
            ' OnKeyUp and PerformClick raise it instead, so every click passes through this
            ' class's OnClick.
            SetStyle(ControlStyles.StandardClick, False)
            _dialogResult = DialogResult.None
            _isDefault = False
        End Sub

        ''' <summary>
        ''' When a derived class returns True, UpdatePressedState treats every request as pressed,
        ''' including the releases on mouse up and on focus loss.
        ''' </summary>
        Protected Friend Overridable ReadOnly Property DownCore() As Boolean
            Get
                Return False
            End Get
        End Property

        <DefaultValue(DialogResult.None), Category("Behavior"), _
        Description("Gets or sets a value that is returned to the parent form when the button is clicked.")> _
        Public Property DialogResult() As DialogResult Implements IButtonControl.DialogResult
            Get
                Return _dialogResult
            End Get
            Set(ByVal value As DialogResult)
                ' An equal value returns early, so OnPropertiesChanged runs only on a real change.
                If DialogResult = value Then
                    Return
                End If
                _dialogResult = value
                OnPropertiesChanged()
            End Set
        End Property

        ''' <summary>
        ''' WinForms calls this when the button becomes or stops being the form's default button.
        ''' The IsDefault setter then raises OnPropertiesChanged.
        ''' </summary>
        Public Sub NotifyDefault(ByVal value As Boolean) Implements IButtonControl.NotifyDefault
            If IsDefault = value Then
                Return
            End If
            IsDefault = value
        End Sub

        Public Sub PerformClick() Implements IButtonControl.PerformClick
            ' A button that cannot be selected, for example a disabled or hidden one, ignores
            ' PerformClick entirely.
            If CanSelect Then
                Dim v As Boolean = True
                Dim container As ContainerControl = TryCast(GetContainerControl(), ContainerControl)
                If container IsNot Nothing Then
                    ' Climbs to outer containers while the current one has no active control. It
                    ' stops when there is no parent or the parent has no container control, and
                    ' the container reached is the one that gets validated.
                    Do While container.ActiveControl Is Nothing
                        Dim parent As Control = container.Parent
                        If parent Is Nothing Then
                            Exit Do
                        End If
                        Dim container2 As ContainerControl = TryCast(parent.GetContainerControl(), ContainerControl)
                        If container2 Is Nothing Then
                            Exit Do
                        End If
                        container = container2
                    Loop
                    ' If validation of the focused control fails, v becomes False and no click is
                    ' raised.
                    v = container.Validate()
                End If
                If v Then
                    OnClick(EventArgs.Empty)
                End If
            End If
        End Sub

        Protected Friend Overridable Property IsDefault() As Boolean
            Get
                Return _isDefault
            End Get
            Set(ByVal value As Boolean)
                If IsDefault = value Then
                    Return
                End If
                _isDefault = value
                OnPropertiesChanged()
            End Set
        End Property

        Protected Friend ReadOnly Property ViewInfo() As BaseButtonViewInfo
            Get
                Return TryCast(MyBase.ViewInfo, BaseButtonViewInfo)
            End Get
        End Property

        Protected Overrides Function CreatePainter() As BaseControlPainter
            Return New BaseButtonPainter()
        End Function

        Protected Overrides Function CreateViewInfo() As BaseStyleControlViewInfo
            Return New BaseButtonViewInfo(Me)
        End Function

        ''' <summary>
        ''' Hidden from the designer and from serialization; ButtonStyle exposes the same value
        ''' under its own name.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Overrides Property BorderStyle() As BorderStyles
            Set(ByVal value As BorderStyles)
                MyBase.BorderStyle = value
            End Set
            Get
                Return MyBase.BorderStyle
            End Get
        End Property

        <DefaultValue(BorderStyles.Default), Category("Appearance"), _
        Description("Gets or sets the style of the button control.")> _
        Public Overridable Property ButtonStyle() As BorderStyles
            Get
                Return BorderStyle
            End Get
            Set(ByVal Value As BorderStyles)
                BorderStyle = Value
            End Set
        End Property

        Protected Overrides ReadOnly Property DefaultSize() As Size
            Get
                Return New Size(75, 23)
            End Get
        End Property

        Public Overridable Function CalcBestFit(ByVal g As Graphics) As Size
            ' The view info computes the best-fit size entirely, using the Graphics passed in.
            Return ViewInfo.CalcBestFit(g)
        End Function

        Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
            MyBase.OnLostFocus(e)
            ' Losing focus cancels any pending Space press and mouse press, so releasing the key
            ' or mouse button afterwards does not click. Mouse capture is released last.
            ViewInfo.IsKeyPressed = False
            UpdatePressedState(False)
            UpdateViewInfoState()
            Me.Capture = False
        End Sub

        Protected Overrides Sub OnParentVisibleChanged(ByVal e As EventArgs)
            UpdateViewInfoState(False)
            MyBase.OnParentVisibleChanged(e)
        End Sub

        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            MyBase.OnGotFocus(e)
            UpdateViewInfoState()
        End Sub

        ''' <summary>
        ''' Left empty, so the base class background painting does not run.
        ''' </summary>
        Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
        End Sub

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            UpdateViewInfoState()
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            ' Only the left button presses the button; other buttons just go through the base
            ' handler.
            If e.Button = MouseButtons.Left Then
                ' When FocusOnMouseDown is False, as in CalculatorButton, the button can be
                ' pressed without taking focus.
                If FocusOnMouseDown Then
                    Me.Select()
                End If
                _mouseDown = True
                UpdatePressedState(True)
            End If
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            If e.Button = MouseButtons.Left Then
                ' The pressed look is cleared before any click is raised.
                UpdatePressedState(False)
                If _mouseDown Then
                    ' Releasing outside the client area ends the press without a click. For
                    ' example, on a 75 by 23 button, pressing at (5,5), dragging out and releasing
                    ' at (-3,10) raises no Click.
                    If ClientRectangle.Contains(New Point(e.X, e.Y)) Then
                        OnClick(EventArgs.Empty)
                    End If
                End If
                _mouseDown = False
            End If
            ' The base MouseUp runs after the click, so MouseUp listeners see the click already
            ' raised.
            MyBase.OnMouseUp(e)
        End Sub

        Protected Overridable Sub UpdatePressedState(ByVal setPressed As Boolean)
            If DownCore Then
                setPressed = True
            End If
            ViewInfo.IsPressed = setPressed
            UpdateViewInfoState()
        End Sub

        Protected Overrides Sub OnLostCapture()
            ' Losing capture clears the pending press, so a later MouseUp on the control does not
            ' click.
            _mouseDown = False
            If ViewInfo.IsPressed Then
                UpdatePressedState(False)
            End If
            MyBase.OnLostCapture()
        End Sub

        Protected Overrides Sub OnDoubleClick(ByVal e As EventArgs)
            ' This path goes straight to the base OnClick, so a double click raises Click without
            ' copying DialogResult to the form.
            MyBase.OnClick(e)
            MyBase.OnDoubleClick(e)
        End Sub

        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            ' If an earlier handler marked the key handled, the Space press is suppressed.
            If e.Handled Then
                Return
            End If
            ' KeyData must be exactly Space, so Shift+Space or Ctrl+Space does not press the
            ' button.
            If e.KeyData = Keys.Space Then
                ViewInfo.IsKeyPressed = True
                UpdateViewInfoState()
            End If
        End Sub

        Protected Overrides Sub OnKeyUp(ByVal e As KeyEventArgs)
            MyBase.OnKeyUp(e)
            If e.Handled Then
                Return
            End If
            If e.KeyData = Keys.Space Then
                ' Only a release that follows a recorded Space press clicks. A press cancelled by
                ' focus loss leaves IsKeyPressed False.
                Dim wasKeyPressed As Boolean = ViewInfo.IsKeyPressed
                ViewInfo.IsKeyPressed = False
                UpdateViewInfoState()
                If wasKeyPressed Then
                    OnClick(EventArgs.Empty)
                End If
            End If
        End Sub

        Protected Overrides Sub OnClick(ByVal e As EventArgs)
            Dim parentForm As Form = FindForm()
            If Not parentForm Is Nothing Then
                ' The form's DialogResult is set before Click fires. On a modal form, any value
                ' other than None closes it after the click is handled.
                parentForm.DialogResult = DialogResult
            End If
            MyBase.OnClick(e)
        End Sub

        Protected Overrides Sub OnEnabledChanged(ByVal e As EventArgs)
            MyBase.OnEnabledChanged(e)
            ' A change to Enabled triggers a relayout, so the view info recomputes its state.
            LayoutChanged()
        End Sub

    End Class
End Namespace
