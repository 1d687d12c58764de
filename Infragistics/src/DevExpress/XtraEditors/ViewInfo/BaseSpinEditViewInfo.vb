' Builds per-button display info for a spin editor. The button whose index equals the item's
' SpinButtonIndex gets a SpinButtonObjectInfoArgs with separate up and down parts. That button is
' drawn by a SpinButtonObjectPainter built over EditorButtonPainter, and every other button keeps
' the base behaviour. Hit testing narrows a hit on the spin button to its up or down part, and
' CalcButtonState gives each part Normal, Hot, Pressed or Disabled from the hot and pressed hit
' info. The painter is rebuilt whenever painters update, and Assign shares it from another view
' info.
Imports System
Imports System.Drawing
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Drawing
Imports System.Windows.Forms
Imports DevExpress.XtraEditors.Popup
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.Utils.Win
Imports DevExpress.Utils.Printing
Imports DevExpress.Skins
Imports DevExpress.Utils.Gesture

Namespace DevExpress.XtraEditors.ViewInfo
	Public Class BaseSpinEditViewInfo
		Inherits ButtonEditViewInfo

		''' <summary>
		''' The painter is created here from the current EditorButtonPainter. UpdatePainters
		''' recreates it so that it keeps following that painter.
		''' </summary>
		Public Sub New(ByVal item As RepositoryItem)
			MyBase.New(item)
			Me._spinButtonPainter = Me.CreateSpinButtonPainter()
		End Sub
		Protected Overrides Sub Assign(ByVal info As BaseControlViewInfo)
			MyBase.Assign(info)
			Dim info2 As BaseSpinEditViewInfo = TryCast(info, BaseSpinEditViewInfo)
			If info2 Is Nothing Then
				Return
			End If
			' Shares the other view info's painter instance rather than creating a new one.
			_spinButtonPainter = info2._spinButtonPainter
		End Sub

		''' <summary>
		''' Always False here, whatever the base class would compute.
		''' </summary>
		Protected Overrides ReadOnly Property IsAutoHotSingleButton() As Boolean
			Get
				Return False
			End Get
		End Property

		Private _spinButtonPainter As SpinButtonObjectPainter
		Public ReadOnly Property SpinButtonPainter() As SpinButtonObjectPainter
			Get
				Return Me._spinButtonPainter
			End Get
		End Property

		''' <summary>
		''' Nothing when the item is not a RepositoryItemBaseSpinEdit. CreateButtonInfo reads
		''' SpinButtonIndex from it, so the item must be a spin item.
		''' </summary>
		Public Shadows ReadOnly Property Item() As RepositoryItemBaseSpinEdit
			Get
				Return TryCast(MyBase.Item, RepositoryItemBaseSpinEdit)
			End Get
		End Property

		Protected Overridable Function CreateSpinButtonPainter() As SpinButtonObjectPainter
			Return New SpinButtonObjectPainter(EditorButtonPainter)
		End Function

		Protected Overrides Sub UpdatePainters()
			MyBase.UpdatePainters()
			Me._spinButtonPainter = Me.CreateSpinButtonPainter()
		End Sub
		''' <summary>
		''' The index is matched against SpinButtonIndex. For example, with SpinButtonIndex 0, the
		''' first button gets spin args that carry the paint style and SpinStyle, and buttons 1 and
		''' up get ordinary args.
		''' </summary>
		Protected Overrides Function CreateButtonInfo(ByVal button As EditorButton, ByVal index As Integer) As EditorButtonObjectInfoArgs
			If Item.SpinButtonIndex = index Then
				Return New SpinButtonObjectInfoArgs(button, PaintStyle, Item.SpinStyle)
			End If
			Return MyBase.CreateButtonInfo(button, index)
		End Function
		Public Overrides Function GetButtonPainter(ByVal e As EditorButtonObjectInfoArgs) As DevExpress.Utils.Drawing.ObjectPainter
			If TypeOf e Is SpinButtonObjectInfoArgs Then
				Return Me.SpinButtonPainter
			End If
			Return MyBase.GetButtonPainter(e)
		End Function

		''' <summary>
		''' When the base hit lands on the spin button, a point inside the down part's bounds
		''' returns the down part. Any other point on the spin button returns the up part.
		''' </summary>
		Public Overrides Function ButtonInfoByPoint(ByVal p As Point) As EditorButtonObjectInfoArgs
			Dim res As EditorButtonObjectInfoArgs = MyBase.ButtonInfoByPoint(p)
			If TypeOf res Is SpinButtonObjectInfoArgs Then
				Dim e As SpinButtonObjectInfoArgs = TryCast(res, SpinButtonObjectInfoArgs)
				If e.DownButtonInfo.Bounds.Contains(p) Then
					Return e.DownButtonInfo
				End If
				Return e.UpButtonInfo
			End If
			Return res
		End Function

		''' <summary>
		''' Returns True when either part's state changed, so the caller knows to repaint. If the
		''' button or the whole editor is disabled, both parts and the whole button become Disabled.
		''' Otherwise, everything is reset to Normal. If a button is pressed, the matching part
		''' becomes Pressed, and the whole button gains Hot when the mouse is over that same part.
		''' If nothing is pressed, the part under the mouse becomes Hot.
		''' </summary>
		Protected Overrides Function CalcButtonState(ByVal info As EditorButtonObjectInfoArgs, ByVal index As Integer) As Boolean
			Dim e As SpinButtonObjectInfoArgs = TryCast(info, SpinButtonObjectInfoArgs)
			If e Is Nothing Then
				Return MyBase.CalcButtonState(info, index)
			End If
			Dim state1 As ObjectState = e.UpButtonInfo.State
			Dim state2 As ObjectState = e.DownButtonInfo.State
			If (Not e.Button.Enabled) OrElse State = ObjectState.Disabled Then
				e.UpButtonInfo.State = ObjectState.Disabled
				e.DownButtonInfo.State = ObjectState.Disabled
				e.State = ObjectState.Disabled
				Return (state1 <> e.UpButtonInfo.State) OrElse (state2 <> e.DownButtonInfo.State)
			End If
			e.UpButtonInfo.State = ObjectState.Normal
			e.DownButtonInfo.State = ObjectState.Normal
			e.State = ObjectState.Normal
			Dim hitObject As EditorButtonObjectInfoArgs = TryCast(Me.HotInfo.HitObject, EditorButtonObjectInfoArgs)
			If Me.PressedInfo.HitTest = EditHitTest.Button Then
				Dim pressedObject As EditorButtonObjectInfoArgs = TryCast(Me.PressedInfo.HitObject, EditorButtonObjectInfoArgs)
				Dim pressedButton As EditorButtonObjectInfoArgs = Nothing
				If IsEqualsButtons(pressedObject, e.UpButtonInfo) Then
					pressedButton = e.UpButtonInfo
				End If
				' Checked after the up part, so if both parts match the pressed object, the down
				' part wins.
				If IsEqualsButtons(pressedObject, e.DownButtonInfo) Then
					pressedButton = e.DownButtonInfo
				End If
				If pressedButton IsNot Nothing Then
					pressedButton.State = ObjectState.Pressed
					If IsEqualsButtons(pressedButton, hitObject) Then
						info.State = info.State Or ObjectState.Hot
					End If
				End If
			ElseIf IsEqualsButtons(hitObject, e.UpButtonInfo) Then
				e.UpButtonInfo.State = ObjectState.Hot
			ElseIf IsEqualsButtons(hitObject, e.DownButtonInfo) Then
				e.DownButtonInfo.State = ObjectState.Hot
			End If
			Return (state1 <> e.UpButtonInfo.State) OrElse (state2 <> e.DownButtonInfo.State)
		End Function

		''' <summary>
		''' Buttons are compared only by Button.Kind, which is how the up and down parts are told
		''' apart. Nothing on either side counts as not equal.
		''' </summary>
		Private Function IsEqualsButtons(ByVal b1 As EditorButtonObjectInfoArgs, ByVal b2 As EditorButtonObjectInfoArgs) As Boolean
			If b1 Is Nothing OrElse b2 Is Nothing Then
				Return False
			End If
			Return b1.Button.Kind = b2.Button.Kind
		End Function
	End Class

End Namespace
