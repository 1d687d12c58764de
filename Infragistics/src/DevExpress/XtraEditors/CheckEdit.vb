' A check box editor control that can also act as a radio button. It stores its state in the base
' editor's EditValue and maps that value to and from a CheckState through the Properties
' repository item. The Checked and CheckState setters both write EditValue. The EditValue setter
' compares the state before and after the change to raise CheckedChanged and CheckStateChanged
' through Properties, and in radio mode it unchecks the other buttons in the group. The Space key,
' a mouse click in the edit area, keyboard focus entry in radio mode and a mnemonic all lead to
' Toggle, while the pressed look is kept in ViewInfo and redrawn by UpdateViewInfoState.
Imports Microsoft.VisualBasic
Imports System
Imports System.Windows.Forms
Imports System.Drawing
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.XtraEditors.Drawing
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Frames
Imports Microsoft.Win32

Namespace DevExpress.XtraEditors
	<ToolboxItem(True), DefaultEvent("CheckedChanged")> _
	Public Class CheckEdit
		Inherits BaseEdit
		''' <summary>
		''' Initializes a new instance of the <see cref="CheckEdit"></see> class.
		''' </summary>
		Public Sub New()
			' Lets BackColor be Color.Transparent, which AllowPaintBackground below handles as a
			' special case.
			SetStyle(ControlStyles.SupportsTransparentBackColor, True)
		End Sub
		''' <summary>
		''' Set to 1 when this control sees a key down and back to 0 on key up, so OnEditorKeyUp
		''' ignores a key release with no matching key down, such as a key already held when focus
		''' arrived.
		''' </summary>
		Private _keyDownCounter As Integer = 0

		Protected Overrides ReadOnly Property AllowPaintBackground() As Boolean
			Get
				' A transparent background always asks for background painting, whatever the base
				' rule says.
				If Me.BackColor = Color.Transparent Then
					Return True
				End If
				Return MyBase.AllowPaintBackground
			End Get
		End Property

		Protected Overrides Sub InitializeDefault()
			MyBase.InitializeDefault()
			' The old and current values both start as Boolean False, so the first comparison in
			' the EditValue setter starts from an unchecked value.
			fOldEditValue = False
            fEditValue = False
		End Sub
        Protected Overrides Sub InitializeDefaultProperties()
            MyBase.InitializeDefaultProperties()
            Properties.GlyphAlignment = Me.DefaultGlyphAlignment
        End Sub
        Protected Friend ReadOnly Property DefaultGlyphAlignment() As HorzAlignment
            Get
                    Return HorzAlignment.Near
            End Get
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
        Category("Properties"), Description("Gets an object containing properties, methods and events specific to a check editor.")> _
        Public Overloads ReadOnly Property Properties() As RepositoryItemCheckEdit
            Get
                ' Returns Nothing if the base repository item is not a RepositoryItemCheckEdit,
                ' and the members here assume that it is one.
                Return TryCast(MyBase.Properties, RepositoryItemCheckEdit)
            End Get
        End Property
		Protected Friend Overloads ReadOnly Property ViewInfo() As CheckEditViewInfo
			Get
				Return TryCast(MyBase.ViewInfo, CheckEditViewInfo)
			End Get
		End Property
        <Bindable(False), Browsable(True), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        Description("Gets or sets the text label associated with a check editor.")> _
        Public Overrides Property Text() As String
            Get
                ' Text is only a view of Properties.Caption and is hidden from serialization, so
                ' the caption is saved once, through Properties.
                Return Me.Properties.Caption
            End Get
            Set(ByVal value As String)
                Me.Properties.Caption = value
            End Set
        End Property

        <RefreshProperties(RefreshProperties.All), _
            DefaultValue(BorderStyles.NoBorder), _
            Description("Gets or sets the style used to draw the check editor's border."), _
            DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Overrides Property BorderStyle() As BorderStyles
            Get
                Return MyBase.BorderStyle
            End Get
            Set(ByVal value As BorderStyles)
                MyBase.BorderStyle = value
            End Set
        End Property

        <DefaultValue(False), Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Overrides Property EditValue() As Object
            Get
                Return MyBase.EditValue
            End Get
            Set(ByVal value As Object)
                ' Both snapshots are taken before the base setter runs so that changes can be
                ' detected after it; both come from EditValue through the Properties mapping.
                Dim isChecked As Boolean = Checked
                Dim curState As CheckState = CheckState
                MyBase.EditValue = value
                ' While the control is loading, no events are raised and no radio siblings are
                ' cleared.
                If IsLoading Then Return
                If isChecked <> Checked Then
                    ' When a radio button becomes checked, the rest of its group is cleared before
                    ' CheckedChanged is raised, so handlers already see the group updated; the
                    ' events of those siblings fire first.
                    If Checked AndAlso Properties.IsRadioButton Then ClearRadioCheck()
                    Properties.RaiseCheckedChanged(EventArgs.Empty)
                End If
                ' CheckState can change without Checked changing. For example, going from Checked
                ' to Indeterminate keeps Checked True, so only CheckStateChanged fires.
                If curState <> CheckState Then
                    Properties.RaiseCheckStateChanged(EventArgs.Empty)
                End If
            End Set
        End Property

        <RefreshProperties(RefreshProperties.All), _
         Description("Gets or sets the state of the check editor."), _
         Category("Appearance"), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
         DefaultValue(CheckState.Unchecked)> _
        Public Overridable Property CheckState() As CheckState
            Get
                ' Properties maps the value to a state, and handlers of QueryCheckStateByValue can
                ' take part in that mapping.
                Return Properties.GetStateByValue(EditValue)
            End Get
            Set(ByVal value As CheckState)
                ' Writing through EditValue makes the change detection and event logic in its
                ' setter run.
                Me.EditValue = Properties.GetValueByState(value)
            End Set
        End Property
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
           Description("Gets or sets a value indicating whether a check editor is checked."), _
           Category("Appearance"), _
           RefreshProperties(RefreshProperties.All), DefaultValue(False)> _
        Public Overridable Property Checked() As Boolean
            Get
                ' Indeterminate counts as checked, so only Unchecked gives False.
                Return CheckState <> CheckState.Unchecked
            End Get
            Set(ByVal value As Boolean)
                Me.CheckState = If(value, CheckState.Checked, CheckState.Unchecked)
            End Set
        End Property

        Protected Overridable Sub ClearRadioCheck()
            If Me.Parent Is Nothing Then Return
            If Not Properties.IsRadioButton Then Return
            ' The group is every CheckEdit under the same Parent with the same RadioGroupIndex;
            ' editors in other containers are not touched.
            For Each ctrl As Control In Parent.Controls
                Dim edit As CheckEdit = TryCast(ctrl, CheckEdit)
                If edit IsNot Nothing AndAlso edit.Properties.RadioGroupIndex = Properties.RadioGroupIndex Then
                    ' Only the checked member keeps TabStop, so Tab enters the group once, at its
                    ' checked button.
                    edit.TabStop = edit Is Me
                    ' Each sibling is unchecked through its own EditValue setter, which raises its
                    ' events but does not call ClearRadioCheck again, because that sibling is
                    ' becoming unchecked.
                    If edit IsNot Me Then edit.Checked = False
                End If
            Next ctrl
        End Sub


        Protected Overrides Sub OnEnter(ByVal e As EventArgs)
            ' No mouse button is down, so focus came from the keyboard and checks the radio
            ' button; a mouse click is left to OnMouseUp.
            If Control.MouseButtons = Windows.Forms.MouseButtons.None AndAlso Properties.IsRadioButton Then
                Toggle()
            End If
            MyBase.OnEnter(e)
        End Sub
        Protected Overrides Sub OnChangeUICues(ByVal e As UICuesEventArgs)
            ' A change in focus or keyboard cues can change what is drawn, so the layout is
            ' recalculated.
            Me.LayoutChanged()
            MyBase.OnChangeUICues(e)
        End Sub
        Protected Overrides Sub OnEditorKeyDown(ByVal e As KeyEventArgs)
            If _keyDownCounter = 0 Then
                _keyDownCounter = 1
            End If
            MyBase.OnEditorKeyDown(e)
            If e.Handled OrElse Properties.ReadOnly Then
                Return
            End If
            ' Space only shows the pressed look here, and toggling waits for the key up. KeyData
            ' must equal Space exactly, so Shift+Space does not match.
            If e.KeyData = Windows.Forms.Keys.Space Then
                Me.ViewInfo.CheckPressed = True
                UpdateViewInfoState()
            End If
        End Sub
        Protected Overrides Sub OnEditorKeyUp(ByVal e As KeyEventArgs)
            MyBase.OnEditorKeyUp(e)
            If _keyDownCounter = 0 Then
                Return
            End If
            _keyDownCounter = 0
            If Properties.ReadOnly Then
                Return
            End If
            ' The pressed look is cleared before Handled is checked, so it cannot stay stuck when
            ' a handler consumed the key.
            Me.ViewInfo.CheckPressed = False
            UpdateViewInfoState()
            If e.Handled Then
                Return
            End If
            ' The toggle happens on release, matching the pressed look shown on key down.
            If e.KeyData = Windows.Forms.Keys.Space Then
                Toggle()
            End If
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            ' The wrapped arguments let base handlers set Handled, which this method then reads.
            Dim ee As DXMouseEventArgs = DXMouseEventArgs.GetMouseArgs(e)
            MyBase.OnMouseDown(ee)
            If ee.Handled Then
                Return
            End If

            If ee.Button = System.Windows.Forms.MouseButtons.Left Then
                If Not Properties.ReadOnly Then
                    ' Only a press inside the edit area is saved in PressedInfo; OnMouseUp needs
                    ' it to decide whether to toggle.
                    Dim cHi As EditHitInfo = ViewInfo.CalcHitInfo(New Point(e.X, e.Y))
                    If cHi.IsInEdit Then
                        ViewInfo.PressedInfo = cHi
                    End If
                End If
            End If
            ' Runs for any button so that the hot and pressed appearance stays current.
            UpdateViewInfoState()
        End Sub
        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            Dim ee As DXMouseEventArgs = DXMouseEventArgs.GetMouseArgs(e)
            If ee.Handled Then
                MyBase.OnMouseUp(ee)
                Return
            End If
            If ee.Button <> System.Windows.Forms.MouseButtons.Left Then
                UpdateViewInfoState()
                MyBase.OnMouseUp(ee)
                Return
            End If
            ' A toggle needs both the press and the release inside the edit area, so pressing,
            ' dragging out and releasing cancels it.
            Dim cHi As EditHitInfo = Me.ViewInfo.CalcHitInfo(New Point(e.X, e.Y))
            Dim pressedInEdit As Boolean = Me.ViewInfo.PressedInfo.IsInEdit
            ' PressedInfo is reset before toggling so a later release cannot reuse an old press.
            Me.ViewInfo.PressedInfo = EditHitInfo.Empty
            If pressedInEdit AndAlso cHi.IsInEdit AndAlso (Not Properties.ReadOnly) Then
                Toggle()
            End If
            UpdateViewInfoState()
            ' The base is called last, so MouseUp handlers already see the new state.
            MyBase.OnMouseUp(ee)
        End Sub
        
        Protected Overrides Sub ClearHotPressed()
            ' Also clears the pressed look set by the Space key whenever the base clears hot and
            ' pressed states.
            Me.ViewInfo.CheckPressed = False
            MyBase.ClearHotPressed()
        End Sub
        
        Public Overridable Sub Toggle()
            If Properties.ReadOnly Then
                Return
            End If
            ' Toggling can only check a radio button; it becomes unchecked only through
            ' ClearRadioCheck on another group member.
            If Properties.IsRadioButton Then
                Me.Checked = True
                Return
            End If
            ' Cycle: Unchecked to Checked, Checked to Indeterminate when AllowGrayed is set, and
            ' Checked to Unchecked otherwise; Indeterminate always goes to Unchecked.
            If Me.CheckState = Windows.Forms.CheckState.Unchecked Then
                Me.CheckState = Windows.Forms.CheckState.Checked
            Else
                If Me.CheckState = Windows.Forms.CheckState.Checked AndAlso _
                    Properties.AllowGrayed Then

                    Me.CheckState = Windows.Forms.CheckState.Indeterminate
                Else
                    Me.CheckState = Windows.Forms.CheckState.Unchecked
                End If
            End If

        End Sub
        Protected Overrides Sub OnParentBackColorChanged(ByVal e As EventArgs)
            ' Only a standalone editor follows its parent's color; in-place editors ignore this.
            If MyBase.InplaceType <> InplaceType.Standalone Then
                Return
            End If
            If Me.Parent Is Nothing Then
                Return
            End If
            ' Only a BackColor still at SystemColors.Control takes the parent's color, so a color
            ' set on purpose is kept.
            If Me.BackColor = SystemColors.Control Then
                Me.BackColor = Me.Parent.BackColor
            End If
        End Sub

        Protected Overrides Function ProcessMnemonic(ByVal charCode As Char) As Boolean
            ' The mnemonic is the ampersand-marked character in Text, which is the caption.
            If Control.IsMnemonic(charCode, Me.Text) AndAlso MyBase.CanSelect Then
                ' Focus is taken only when this control's form is active or is the active MDI
                ' child; otherwise Toggle below runs only if the control already has focus.
                If Form.ActiveForm Is FindForm() OrElse Form.ActiveForm IsNot Nothing AndAlso Form.ActiveForm.ActiveMdiChild Is FindForm() Then
                    Me.Select()
                End If
                If Focused Then
                    Toggle()
                End If
                ' Returns True whenever the mnemonic matches, even without a toggle, so the key
                ' counts as handled.
                Return True
            End If
            Return False
        End Function

        <Category("Events"), Description("Enables you to provide a custom conversion of the CheckEdit.EditValue property value to the appropriate check state.")> _
        Public Custom Event QueryCheckStateByValue As QueryCheckStateByValueEventHandler
            AddHandler(ByVal value As QueryCheckStateByValueEventHandler)
                ' This event and the three below it are stored on Properties, and their empty
                ' RaiseEvent blocks mean they are raised only by Properties, for example through
                ' RaiseCheckedChanged.
                AddHandler Properties.QueryCheckStateByValue, value
            End AddHandler

            RemoveHandler(ByVal value As QueryCheckStateByValueEventHandler)
                RemoveHandler Properties.QueryCheckStateByValue, value
            End RemoveHandler

            RaiseEvent(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.QueryCheckStateByValueEventArgs)
            End RaiseEvent
        End Event
        <Description("Enables you to provide custom conversion of the current check state to the appropriate CheckEdit.EditValue property value ."), Category("Events")> _
        Public Custom Event QueryValueByCheckState As QueryValueByCheckStateEventHandler
            AddHandler(ByVal value As QueryValueByCheckStateEventHandler)
                AddHandler Properties.QueryValueByCheckState, value
            End AddHandler

            RemoveHandler(ByVal value As QueryValueByCheckStateEventHandler)
                RemoveHandler Properties.QueryValueByCheckState, value
            End RemoveHandler

            RaiseEvent(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.QueryValueByCheckStateEventArgs)
            End RaiseEvent
        End Event
        <Description("Occurs when the CheckEdit.Checked property value has been changed."), Category("Events")> _
        Public Custom Event CheckedChanged As EventHandler
            AddHandler(ByVal value As EventHandler)
                AddHandler Properties.CheckedChanged, value
            End AddHandler

            RemoveHandler(ByVal value As EventHandler)
                RemoveHandler Properties.CheckedChanged, value
            End RemoveHandler

            RaiseEvent(ByVal sender As Object, ByVal e As System.EventArgs)
            End RaiseEvent
        End Event
        <Description("Occurs after the CheckEdit.CheckState property value was changed."), Category("Events")> _
        Public Custom Event CheckStateChanged As EventHandler
            AddHandler(ByVal value As EventHandler)
                AddHandler Properties.CheckStateChanged, value
            End AddHandler

            RemoveHandler(ByVal value As EventHandler)
                RemoveHandler Properties.CheckStateChanged, value
            End RemoveHandler

            RaiseEvent(ByVal sender As Object, ByVal e As System.EventArgs)
            End RaiseEvent
        End Event

        <Description("Gets the editor's class name.")> _
        Public Overrides ReadOnly Property EditorTypeName() As String
            Get
                ' Fixed type name reported for this editor.
                Return "CheckEdit"
            End Get
        End Property
    End Class

End Namespace
