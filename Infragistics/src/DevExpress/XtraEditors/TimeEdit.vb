' Implements a spin editor for time-of-day values in which the user edits one hour, minute, second
' or AM/PM segment of a masked text at a time. TimeEdit turns keys, mouse clicks and spin steps
' into moves of a TimeCursorInfo (a segment plus a high or low digit) that is held by
' TimeEditViewInfo. TimeMask moves that cursor and maps it to and from a character position, and
' CheckSelection then selects that one character in the mask box. Edits either step the selected
' segment's value or splice a typed digit into the text and reparse it. Both paths end in
' SetEditTime, which locks the view info so the value change does not send the cursor back to the
' hour. TimeEditPainter draws the character at the view info's selection position in highlight
' colors.
#Region "Usings"
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Design
Imports System.Runtime.Serialization.Formatters.Soap
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.Utils.Design
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Drawing
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.Controls
#End Region

Namespace DevExpress.XtraEditors
	<ToolboxItem(True)> _
	Public Class TimeEdit
		Inherits BaseSpinEdit
		#Region "Ctors"
		''' <summary>
		''' Starts at midnight of the current date, and sets the old value to the same date so both
		''' begin equal.
		''' </summary>
		Public Sub New()
			fEditValue = New DateTime(DateTime.Today.Year, DateTime.Today.Month, DateTime.Today.Day)
			fOldEditValue = fEditValue
		End Sub
		#End Region
		<Description("Gets the editor's class name.")> _
		Public Overrides ReadOnly Property EditorTypeName() As String
			Get
				Return "TimeEdit"
			End Get
		End Property
		<Category("Properties"), Description("Gets an object containing properties, methods and events specific to the time editor."), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
		Public Shadows ReadOnly Property Properties() As RepositoryItemTimeEdit
			Get
				Return TryCast(MyBase.Properties, RepositoryItemTimeEdit)
			End Get
		End Property
		''' <summary>
		''' Returning True makes the designer always write EditValue, whatever its value.
		''' </summary>
		Private Function ShouldSerializeEditValue() As Boolean
			Return True
		End Function
		<Description("Gets or sets the editor's value."), DefaultValue(-1)> _
		Public Overrides Property EditValue() As Object
			Get
				Return MyBase.EditValue
			End Get
			Set
				MyBase.EditValue = Value
			End Set
		End Property
		#Region "Internal implementation"
		''' <summary>
		''' The setter is empty, so assigning Text has no effect; the shown text comes from
		''' EditValue through the base getter.
		''' </summary>
		<Browsable(False)> _
		Public Overrides Property Text() As String
			Get
				Return MyBase.Text
			End Get
			Set
			End Set
		End Property
		''' <summary>
		''' The getter converts whatever EditValue holds through the repository item's
		''' ConvertToTime; the setter stores the DateTime directly as EditValue.
		''' </summary>
		<Description("Gets or sets the currently edited time value."), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Property Time() As DateTime
			Get
				Return Properties.ConvertToTime(EditValue, Nothing)
			End Get
			Set
				Me.EditValue = Value
			End Set
		End Property
		Protected Friend Shadows ReadOnly Property ViewInfo() As TimeEditViewInfo
			Get
				Return TryCast(MyBase.ViewInfo, TimeEditViewInfo)
			End Get
		End Property
		''' <summary>
		''' Reconverts only when the user has modified the value, passing the old value as the
		''' second argument to the conversion.
		''' </summary>
		Protected Overrides Sub ParseEditorValue()
			If IsModified Then
				EditValue = Properties.ConvertToObject(EditValue, OldEditValue)
			End If
		End Sub
		Protected Overrides Sub UpdateMaskBoxDisplayText()
			If MaskBox IsNot Nothing Then
				MaskBox.SetEditValue(EditValue, Properties.GetDisplayText(EditValue), Properties.IsUseDisplayFormat)
			End If
		End Sub
		#End Region
		#Region "OnChar processing..."
		#Region "IsNeededKey"
		''' <summary>
		''' For an in-place editor with a segment selected, returning False on Left or Right means
		''' the editor does not claim the key at the edge of the mask. For example, Left at the
		''' hour's high digit is not claimed, while Left at the hour's low digit is claimed because
		''' MoveLeft can still move to the high digit.
		''' </summary>
		Public Overrides Function IsNeededKey(ByVal e As System.Windows.Forms.KeyEventArgs) As Boolean
			' A standalone editor, or a selection type whose numeric value is zero, falls back to
			' the base rule for every key.
			If InplaceType = InplaceType.Standalone OrElse CInt(Me.ViewInfo.CursorInfo.SelectionType) = 0 Then
				Return MyBase.IsNeededKey(e)
			End If
			' When the whole mask text is selected, neither arrow is claimed.
			Dim selectAll As Boolean = IsMaskBoxAvailable AndAlso SelectionStart = 0 AndAlso SelectionLength = [MaskBox].Text.Length
			If e.KeyCode = Keys.Left Then
				If selectAll Then
					Return False
				End If
				Return Me.ViewInfo.CursorInfo.SelectionType <> TimeSelectionType.Hour OrElse (Me.ViewInfo.CursorInfo.LowOrder)
			ElseIf e.KeyCode = Keys.Right Then
				If selectAll Then
					Return False
				End If
				' In 24-hour format, Right is released only at the low digit of the last numeric
				' segment; in 12-hour format it is released only on the AM/PM segment, which
				' MoveRight never leaves.
				If Properties.TimeMask.Is24HourFormat Then
					Return (Me.ViewInfo.CursorInfo.SelectionType <> Properties.TimeMask.LastType) OrElse Not (Me.ViewInfo.CursorInfo.LowOrder)
				Else
					Return Me.ViewInfo.CursorInfo.SelectionType <> TimeSelectionType.HourDesignator
				End If
			Else
				Return MyBase.IsNeededKey(e)
			End If
		End Function
		#End Region
		''' <summary>
		''' Navigation and deletion keys are applied after the base handler. The key is marked
		''' handled only when a mask box exists and a segment is selected, so otherwise it passes
		''' on. The segment's character is reselected in either case.
		''' </summary>
		Protected Overrides Sub OnEditorKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
			MyBase.OnEditorKeyDown(e)
			If e.Handled Then
				Return
			End If
			If IsNavigationKey(e.KeyCode) OrElse IsDeletionKey(e.KeyCode) Then
				If IsNavigationKey(e.KeyCode) Then
					DoNavigation(e.KeyCode)
				Else
					DoDeletion(e.KeyCode)
				End If
				e.Handled = IsMaskBoxAvailable AndAlso (Me.ViewInfo.CursorInfo.SelectionType <> TimeSelectionType.None)
				CheckSelection()
			End If
		End Sub
		''' <summary>
		''' Home moves only when a segment is already selected, because MoveBegin sets the hour
		''' unconditionally and would otherwise create a selection.
		''' </summary>
		Protected Overridable Sub DoNavigation(ByVal key As Keys)
			Select Case key
				Case Keys.Left
					Properties.TimeMask.MoveLeft(Me.ViewInfo.CursorInfo)
				Case Keys.Right
					Properties.TimeMask.MoveRight(Me.ViewInfo.CursorInfo)
				Case Keys.[End]
					Properties.TimeMask.MoveEnd(Me.ViewInfo.CursorInfo)
				Case Keys.Home
					If Me.ViewInfo.CursorInfo.SelectionType <> TimeSelectionType.None Then
						Properties.TimeMask.MoveBegin(Me.ViewInfo.CursorInfo)
					End If
			End Select
		End Sub
		''' <summary>
		''' Zeroes the digits inside the current text selection and reparses the result. With
		''' "12:34" and the minute's low digit selected, Delete gives "12:30". Backspace first moves
		''' to position 3 and reselects, giving "12:04".
		''' </summary>
		Protected Overridable Sub DoDeletion(ByVal key As Keys)
			If Not IsMaskBoxAvailable OrElse Properties.ReadOnly OrElse CInt(Me.ViewInfo.CursorInfo.SelectionType) = 0 OrElse SelectionStart = -1 Then
				Return
			End If
			If key = Keys.Back Then
				' Backspace at the first character does nothing.
				If SelectionStart = 0 Then
					Return
				End If
				Properties.TimeMask.MoveLeft(Me.ViewInfo.CursorInfo)
				CheckSelection()
			End If
			Dim str As String = String.Empty
			For i As Integer = 0 To [MaskBox].Text.Length - 1
				Dim ch As Char = [MaskBox].Text.Chars(i)
				If i >= SelectionStart AndAlso i < SelectionStart + SelectionLength AndAlso Char.IsDigit(ch) Then
					ch = "0"c
				End If
				str = str & ch
			Next i
			' SetEditTime swallows any exception thrown while the rebuilt time is applied.
			SetEditTime(Properties.ConvertToTime(str, Nothing))
		End Sub
		''' <summary>
		''' A digit replaces the single character at the selection position and the text is
		''' reparsed. With "09:15" and the hour's low digit at position 1, typing 3 gives "03:15",
		''' and the cursor moves on to the minute's high digit.
		''' </summary>
		Protected Overrides Sub OnEditorKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
			MyBase.OnEditorKeyPress(e)
			If e.Handled Then
				Return
			End If
			If Not IsMaskBoxAvailable OrElse Not (TypeOf Me.ViewInfo.EditValue Is DateTime) OrElse Properties.ReadOnly Then
				Return
			End If
			If Char.IsDigit(e.KeyChar) AndAlso Me.ViewInfo.CursorInfo.IsDigitSelected Then
				Dim newMaskString As String = [String].Concat(([MaskBox].Text.Substring(0, Me.ViewInfo.SelectionPos)), e.KeyChar.ToString(), ([MaskBox].Text.Substring(Me.ViewInfo.SelectionPos + 1)))
				Dim parsedTime As Object = Properties.ConvertToObject(newMaskString, Nothing)
				' If the spliced text does not parse to a DateTime, the key is consumed with no
				' change.
				If TypeOf parsedTime Is DateTime Then
					Properties.TimeMask.MoveRight(Me.ViewInfo.CursorInfo)
					SetEditTime(CDate(parsedTime))
				End If
			ElseIf Me.ViewInfo.CursorInfo.SelectionType = TimeSelectionType.HourDesignator Then
				Dim c As String = Char.ToLower(e.KeyChar).ToString()
				If Properties.TimeFormatInfo.AMDesignator.ToLower().StartsWith(c) Then
					ChangeTime(-1)
				ElseIf Properties.TimeFormatInfo.PMDesignator.ToLower().StartsWith(c) Then
					ChangeTime(1)
				End If
			End If
			' Every key press that reaches this point is consumed, including letters that match
			' nothing, so none of them reach the text box.
			e.Handled = True
		End Sub
		#End Region
		#Region "OnMouse processing..."
		''' <summary>
		''' A left click with an empty or one-character selection maps the caret to a segment, while
		''' drag selections are left as they are. A position that maps to no segment keeps the
		''' current cursor, and the segment's character is then selected again.
		''' </summary>
		Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
			MyBase.OnMouseDown(e)
			If Not IsMaskBoxAvailable OrElse (CInt((e.Button)) And CInt((MouseButtons.Left))) = 0 OrElse CInt(Me.ViewInfo.CursorInfo.SelectionType) = 0 Then
				Return
			End If
			If SelectionLength > 1 Then
				Return
			End If
			Dim info As TimeCursorInfo = Properties.TimeMask.GetTimeCursorInfoByPos(SelectionStart)
			If CInt(info.SelectionType) <> 0 Then
				Me.ViewInfo.CursorInfo.SelectionType = info.SelectionType
				Me.ViewInfo.CursorInfo.LowOrder = info.LowOrder
			End If
			CheckSelection()
		End Sub
		Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
			MyBase.OnGotFocus(e)
			CheckSelection()
		End Sub
		#End Region
		#Region "OnMouseWheel processing..."
		''' <summary>
		''' Spin buttons and the mouse wheel step the selected segment up or down by one unit.
		''' </summary>
		Protected Overrides Sub OnIncrement()
			ChangeTime(1)
		End Sub
		Protected Overrides Sub OnDecrement()
			ChangeTime(-1)
		End Sub
		''' <summary>
		''' CheckScrollPos runs first so that the selection after the step lands on the low digit of
		''' a numeric segment. A step that changes the day of the month is dropped: 23:30 plus one
		''' hour would give 00:30, so the value stays 23:30.
		''' </summary>
		Protected Overridable Sub ChangeTime(ByVal [step] As Integer)
			If Not (TypeOf Me.ViewInfo.EditValue Is DateTime) Then
				Return
			End If
			CheckScrollPos()
			Dim newTime As DateTime = PerformStep([step])
			If (CDate(Me.ViewInfo.EditValue)).Day <> newTime.Day Then
				Return
			End If
			SetEditTime(newTime)
		End Sub
		#End Region
		''' <summary>
		''' The lock counter stops OnEditValueChanged from moving the cursor back to the hour while
		''' the new value is stored. Errors from the assignment are swallowed, and Finally keeps the
		''' counter balanced.
		''' </summary>
		Protected Overridable Sub SetEditTime(ByVal newTime As DateTime)
			Me.ViewInfo.LockChangeSelectionType()
			Try
				Try
					Me.Time = newTime
					CheckSelection()
				Catch
				End Try
			Finally
				Me.ViewInfo.UnlockChangeSelectionType()
			End Try
		End Sub
		''' <summary>
		''' Adds the step to the selected unit. On the AM/PM segment it moves twelve hours only in
		''' the direction that stays within the day: 09:00 with +1 becomes 21:00, while 21:00 with
		''' +1 stays. A result outside the DateTime range throws, which is caught so the current
		''' value is returned.
		''' </summary>
		Private Function PerformStep(ByVal [step] As Integer) As DateTime
			Dim current As DateTime = CDate(Me.ViewInfo.EditValue)
			Try
				If Me.ViewInfo.CursorInfo.SelectionType = TimeSelectionType.Sec Then
					Return current.AddSeconds([step])
				ElseIf Me.ViewInfo.CursorInfo.SelectionType = TimeSelectionType.Min Then
					Return current.AddMinutes([step])
				ElseIf Me.ViewInfo.CursorInfo.SelectionType = TimeSelectionType.Hour Then
					Return current.AddHours([step])
				ElseIf Me.ViewInfo.CursorInfo.SelectionType = TimeSelectionType.HourDesignator Then
					If [step] > 0 AndAlso current.Hour < 12 Then
						Return current.AddHours(12)
					End If
					If [step] < 0 AndAlso current.Hour > 11 Then
						Return current.AddHours(-12)
					End If
				End If
			Catch
			End Try
			Return current
		End Function
		Private Function IsNavigationKey(ByVal key As Keys) As Boolean
			Select Case key
				Case Keys.Left, Keys.Right, Keys.Home, Keys.[End]
					Return True
				Case Else
					Return False
			End Select
		End Function
		Private Function IsDeletionKey(ByVal key As Keys) As Boolean
			Return key = Keys.Delete OrElse key = Keys.Back
		End Function
		''' <summary>
		''' Sets the low digit for numeric segments and the high digit for AM/PM, then recomputes
		''' the character position.
		''' </summary>
		Protected Overridable Sub CheckScrollPos()
			Me.ViewInfo.CursorInfo.LowOrder = Me.ViewInfo.CursorInfo.SelectionType <> TimeSelectionType.HourDesignator
			Me.ViewInfo.UpdateSelectionPos()
		End Sub
		''' <summary>
		''' A position of -1 clears the selection length; any other position selects exactly one
		''' character there.
		''' </summary>
		Private Sub CheckSelection()
			If Not IsMaskBoxAvailable Then
				Return
			End If
			Me.ViewInfo.UpdateSelectionPos()
			If Me.ViewInfo.SelectionPos = -1 Then
				SelectionLength = 0
				Return
			End If
			CType([MaskBox], TextBoxBase).[Select](Me.ViewInfo.SelectionPos, 1)
		End Sub
	End Class
End Namespace

#Region "TimeEditViewInfo"
Namespace DevExpress.XtraEditors.ViewInfo
	''' <summary>
	''' Holds the editor's segment cursor, the character position derived from it, and a lock
	''' counter that TimeEdit raises around its own value changes.
	''' </summary>
	Public Class TimeEditViewInfo
		Inherits BaseSpinEditViewInfo
		Private cursorInfo_Renamed As TimeCursorInfo
		Private selectionPos_Renamed As Integer
		''' <summary>
		''' A nonzero value means edit value changes do not reset the cursor; calls to lock and
		''' unlock are expected to come in pairs.
		''' </summary>
		Private lockChangeSelectionType_Renamed As Integer = 0
		Public Sub New(ByVal item As RepositoryItem)
			MyBase.New(item)
			cursorInfo_Renamed = New TimeCursorInfo()
			lockChangeSelectionType_Renamed = 0
		End Sub
		''' <summary>
		''' A position of -1 makes the painter fall back to plain text until the position is updated
		''' again.
		''' </summary>
		Public Overrides Sub Clear()
			MyBase.Clear()
			selectionPos_Renamed = -1
		End Sub
		Public Overridable Sub UpdateSelectionPos()
			selectionPos_Renamed = GetSelectionPos()
		End Sub
		''' <summary>
		''' A null or DBNull owner value is shown as the repository item's NullTime instead.
		''' </summary>
		Protected Overrides Sub UpdateEditValue()
			If OwnerEdit IsNot Nothing AndAlso (OwnerEdit.EditValue Is Nothing OrElse OwnerEdit.EditValue Is DBNull.Value) Then
				EditValue = Item.NullTime
			Else
				MyBase.UpdateEditValue()
			End If
		End Sub
		''' <summary>
		''' Unless locked, a value change from outside puts the cursor on the hour's high digit for
		''' a DateTime value and clears the segment for any other value.
		''' </summary>
		Protected Overrides Sub OnEditValueChanged()
			MyBase.OnEditValueChanged()
			If Not IsSelectionTypeLocked Then
				If TypeOf EditValue Is DateTime Then
					Item.TimeMask.MoveBegin(CursorInfo)
				Else
					CursorInfo.SelectionType = TimeSelectionType.None
				End If
			End If
		End Sub
		''' <summary>
		''' CheckValid first adapts the cursor to the current format, then the position is
		''' recomputed from it.
		''' </summary>
		Protected Overrides Sub CalcConstants()
			MyBase.CalcConstants()
			TimeMask.CheckValid(CursorInfo)
			UpdateSelectionPos()
		End Sub
		''' <summary>
		''' Returns -1 when no segment is selected, the value is not a DateTime, or the editor is
		''' unfocused or disabled.
		''' </summary>
		Protected Overridable Function GetSelectionPos() As Integer
			If CInt(CursorInfo.SelectionType) = 0 OrElse Not (TypeOf EditValue Is DateTime) OrElse (Not Focused) OrElse (Not Enabled) Then
				Return -1
			End If
			Return TimeMask.GetPosByTimeCursorInfo(CursorInfo)
		End Function
		Protected Friend Overridable Sub LockChangeSelectionType()
			lockChangeSelectionType_Renamed += 1
		End Sub
		Protected Friend Overridable Sub UnlockChangeSelectionType()
			lockChangeSelectionType_Renamed -= 1
		End Sub
		Protected Friend Overridable ReadOnly Property IsSelectionTypeLocked() As Boolean
			Get
				Return lockChangeSelectionType_Renamed <> 0
			End Get
		End Property
		Public ReadOnly Property CursorInfo() As TimeCursorInfo
			Get
				Return cursorInfo_Renamed
			End Get
		End Property
		Public ReadOnly Property SelectionPos() As Integer
			Get
				Return selectionPos_Renamed
			End Get
		End Property
		Public Shadows ReadOnly Property Item() As DevExpress.XtraEditors.Repository.RepositoryItemTimeEdit
			Get
				Return TryCast(MyBase.Item, RepositoryItemTimeEdit)
			End Get
		End Property
		Public ReadOnly Property TimeMask() As TimeMask
			Get
				Return Item.TimeMask
			End Get
		End Property
	End Class
End Namespace
#End Region

#Region "MaskStuff"
Namespace DevExpress.XtraEditors.Controls
	''' <summary>
	''' Derives the format string from the repository item's hour and time formats. It treats every
	''' numeric field as two characters, and converts between caret positions and segments.
	''' </summary>
	Public Class TimeMask
		Private item As RepositoryItemTimeEdit
		Public Sub New(ByVal item As RepositoryItemTimeEdit)
			Me.item = item
		End Sub
		Public Overridable Function ConvertToString(ByVal value As DateTime) As String
			Return value.ToString(FormatString, item.TimeFormatInfo)
		End Function
		''' <summary>
		''' The ranges are tested from widest to narrowest, so each later match overwrites the
		''' earlier one. With ":" in "hh:mm:ss tt", positions 0 to 2 map to the hour (only 0 is the
		''' high digit), 3 to 5 to minutes, 6 to 8 to seconds, and 9 or more to AM/PM. In 24-hour
		''' format, a position above 8 maps to no segment.
		''' </summary>
		Public Overridable Function GetTimeCursorInfoByPos(ByVal pos As Integer) As TimeCursorInfo
			Dim info As New TimeCursorInfo()
			If pos = -1 Then
				Return info
			End If
			If (Not Is24HourFormat) AndAlso pos > FormatString.Length - FormatPostfix.Length Then
				info.SelectionType = TimeSelectionType.HourDesignator
				info.LowOrder = False
				Return info
			End If
			If pos <= 6 + 2 * item.TimeFormatInfo.TimeSeparator.Length Then
				info.SelectionType = TimeSelectionType.Sec
				info.LowOrder = pos >= 5 + 2 * item.TimeFormatInfo.TimeSeparator.Length
			End If
			If pos < 4 + 2 * item.TimeFormatInfo.TimeSeparator.Length Then
				info.SelectionType = TimeSelectionType.Min
				info.LowOrder = pos >= 3 + (item.TimeFormatInfo.TimeSeparator.Length)
			End If
			If pos <= 2 Then
				info.SelectionType = TimeSelectionType.Hour
				info.LowOrder = pos > 0
			End If
			Return info
		End Function
		''' <summary>
		''' The inverse mapping. With ":" in "hh:mm:ss tt", the minute's high digit is at 3, the
		''' second's low digit at 7, and the AM/PM high character at 11-3+1=9, skipping the space.
		''' </summary>
		Public Overridable Function GetPosByTimeCursorInfo(ByVal cursorInfo As TimeCursorInfo) As Integer
			If CInt(cursorInfo.SelectionType) = 0 Then
				Return -1
			End If
			If cursorInfo.SelectionType = TimeSelectionType.Hour Then
				If Not (cursorInfo.LowOrder) Then
					Return 0
				End If
				Return 1
			ElseIf cursorInfo.SelectionType = TimeSelectionType.Min Then
				Return 2 + (item.TimeFormatInfo.TimeSeparator.Length) + (If(cursorInfo.LowOrder, 1, 0))
			ElseIf cursorInfo.SelectionType = TimeSelectionType.Sec Then
				Return 4 + 2 * item.TimeFormatInfo.TimeSeparator.Length + (If(cursorInfo.LowOrder, 1, 0))
			ElseIf cursorInfo.SelectionType = TimeSelectionType.HourDesignator Then
				Return FormatString.Length - FormatPostfix.Length + 1 + (If(cursorInfo.LowOrder, 1, 0))
			End If
			Return -1
		End Function
		''' <summary>
		''' Moves from a low digit to the high digit of the same segment, and from a high digit to
		''' the low digit of the previous segment. The hour's high digit is the left stop, and AM/PM
		''' moves back to the last numeric segment in the format.
		''' </summary>
		Public Overridable Sub MoveLeft(ByVal cursorInfo As TimeCursorInfo)
			If CInt(cursorInfo.SelectionType) = 0 Then
				Return
			End If
			If cursorInfo.LowOrder Then
				cursorInfo.LowOrder = False
				Return
			End If
			If cursorInfo.SelectionType = TimeSelectionType.Hour Then
				Return
			End If
			If cursorInfo.SelectionType = TimeSelectionType.Min Then
				cursorInfo.SelectionType = TimeSelectionType.Hour
			ElseIf cursorInfo.SelectionType = TimeSelectionType.Sec Then
				cursorInfo.SelectionType = TimeSelectionType.Min
			ElseIf cursorInfo.SelectionType = TimeSelectionType.HourDesignator Then
				If IsSecs Then
					cursorInfo.SelectionType = TimeSelectionType.Sec
				ElseIf IsMins Then
					cursorInfo.SelectionType = TimeSelectionType.Min
				Else
					cursorInfo.SelectionType = TimeSelectionType.Hour
				End If
			End If
			cursorInfo.LowOrder = True
		End Sub
		''' <summary>
		''' AM/PM is the right stop. In 24-hour format, the last numeric segment only moves to its
		''' low digit. Otherwise a high digit moves to the low digit, and a low digit moves to the
		''' high digit of the next segment in the format.
		''' </summary>
		Public Overridable Sub MoveRight(ByVal cursorInfo As TimeCursorInfo)
			If CInt(cursorInfo.SelectionType) = 0 OrElse cursorInfo.SelectionType = TimeSelectionType.HourDesignator Then
				Return
			End If
			If Is24HourFormat AndAlso cursorInfo.SelectionType = LastType Then
				cursorInfo.LowOrder = True
				Return
			End If
			If Not cursorInfo.LowOrder Then
				cursorInfo.LowOrder = True
				Return
			End If
			If cursorInfo.SelectionType = TimeSelectionType.Hour Then
				If IsMins Then
					cursorInfo.SelectionType = TimeSelectionType.Min
				ElseIf Not Is24HourFormat Then
					cursorInfo.SelectionType = TimeSelectionType.HourDesignator
				End If
			ElseIf cursorInfo.SelectionType = TimeSelectionType.Min Then
				If IsSecs Then
					cursorInfo.SelectionType = TimeSelectionType.Sec
				ElseIf Not Is24HourFormat Then
					cursorInfo.SelectionType = TimeSelectionType.HourDesignator
				End If
			ElseIf cursorInfo.SelectionType = TimeSelectionType.Sec Then
				If Not Is24HourFormat Then
					cursorInfo.SelectionType = TimeSelectionType.HourDesignator
				End If
			End If
			cursorInfo.LowOrder = False
		End Sub
		''' <summary>
		''' Goes to the low digit of the last numeric segment, even in 12-hour format, where AM/PM
		''' lies further right.
		''' </summary>
		Public Overridable Sub MoveEnd(ByVal cursorInfo As TimeCursorInfo)
			If CInt(cursorInfo.SelectionType) = 0 Then
				Return
			End If
			cursorInfo.SelectionType = LastType
			cursorInfo.LowOrder = True
		End Sub
		''' <summary>
		''' Unlike the other moves, this sets the hour even when no segment was selected.
		''' </summary>
		Public Overridable Sub MoveBegin(ByVal cursorInfo As TimeCursorInfo)
			cursorInfo.SelectionType = TimeSelectionType.Hour
			cursorInfo.LowOrder = False
		End Sub
		''' <summary>
		''' The checks cascade, each ending on a low digit. For example, AM/PM in a 24-hour,
		''' hour-only format falls to seconds, then minutes, and finally to the hour's low digit.
		''' </summary>
		Public Overridable Sub CheckValid(ByVal cursorInfo As TimeCursorInfo)
			If Is24HourFormat AndAlso cursorInfo.SelectionType = TimeSelectionType.HourDesignator Then
				cursorInfo.SelectionType = TimeSelectionType.Sec
				cursorInfo.LowOrder = True
			End If
			If cursorInfo.SelectionType = TimeSelectionType.Sec AndAlso (Not IsSecs) Then
				cursorInfo.SelectionType = TimeSelectionType.Min
				cursorInfo.LowOrder = True
			End If
			If cursorInfo.SelectionType = TimeSelectionType.Min AndAlso (Not IsMins) Then
				cursorInfo.SelectionType = TimeSelectionType.Hour
				cursorInfo.LowOrder = True
			End If
		End Sub
		''' <summary>
		''' For example, a 12-hour format with seconds and ":" gives "hh:mm:ss tt", while a 24-hour,
		''' hour-only format gives "HH".
		''' </summary>
		Public Overridable ReadOnly Property FormatString() As String
			Get
				Dim result As String = If(Is24HourFormat, "HH", "hh")
				If IsMins Then
					result &= item.TimeFormatInfo.TimeSeparator & "mm"
				End If
				If IsSecs Then
					result &= item.TimeFormatInfo.TimeSeparator & "ss"
				End If
				result &= FormatPostfix
				Return result
			End Get
		End Property
		Protected Overridable ReadOnly Property FormatPostfix() As String
			Get
				Return If(Not Is24HourFormat, " tt", String.Empty)
			End Get
		End Property
		''' <summary>
		''' An explicit hour format wins; otherwise the format is 24-hour when the culture's short
		''' time pattern contains no "tt", compared case-insensitively.
		''' </summary>
		Public ReadOnly Property Is24HourFormat() As Boolean
			Get
				If item.HourFormat = HourFormat.Hour12 Then
					Return False
				End If
				If item.HourFormat = HourFormat.Hour24 Then
					Return True
				End If
				Return item.TimeFormatInfo.ShortTimePattern.ToLower().IndexOf("tt") = -1
			End Get
		End Property
		''' <summary>
		''' Minutes are shown for every time format except hour-only, and seconds only for
		''' HourMinSec.
		''' </summary>
		Private ReadOnly Property IsMins() As Boolean
			Get
				Return item.TimeFormat <> TimeFormat.Hour
			End Get
		End Property
		Private ReadOnly Property IsSecs() As Boolean
			Get
				Return item.TimeFormat = TimeFormat.HourMinSec
			End Get
		End Property
		Public ReadOnly Property LastType() As TimeSelectionType
			Get
				If IsSecs Then
					Return TimeSelectionType.Sec
				End If
				If IsMins Then
					Return TimeSelectionType.Min
				End If
				Return TimeSelectionType.Hour
			End Get
		End Property
	End Class
	''' <summary>
	''' A new cursor starts with no segment and its low-digit flag set.
	''' </summary>
	Public Class TimeCursorInfo
		Public Sub New()
		End Sub
		Private selectionType_Renamed As TimeSelectionType = TimeSelectionType.None
		Public Property SelectionType() As TimeSelectionType
			Get
				Return selectionType_Renamed
			End Get
			Set
				selectionType_Renamed = Value
			End Set
		End Property
		Private lowOrder_Renamed As Boolean = True
		Public Property LowOrder() As Boolean
			Get
				Return lowOrder_Renamed
			End Get
			Set
				lowOrder_Renamed = Value
			End Set
		End Property
		''' <summary>
		''' True for any selected segment other than AM/PM, so only then does a typed digit replace
		''' a character.
		''' </summary>
		Public ReadOnly Property IsDigitSelected() As Boolean
			Get
				Return CInt(SelectionType) <> 0 AndAlso SelectionType <> TimeSelectionType.HourDesignator
			End Get
		End Property
	End Class
End Namespace
#End Region

#Region "TimeEditPainter"
Namespace DevExpress.XtraEditors.Drawing
	''' <summary>
	''' When the view info has a selection position, the text is drawn in up to three color ranges,
	''' with the selected character in the system highlight colors.
	''' </summary>
	Public Class TimeEditPainter
		Inherits ButtonEditPainter
		#Region "DrawText"
		Protected Overrides Sub DrawText(ByVal info As ControlGraphicsInfoArgs)
			Dim vi As DevExpress.XtraEditors.ViewInfo.TimeEditViewInfo = TryCast(info.ViewInfo, DevExpress.XtraEditors.ViewInfo.TimeEditViewInfo)
			If vi.SelectionPos = -1 Then
				MyBase.DrawText(info)
				Return
			End If
			DrawTimeString(info.Cache, vi)
		End Sub
		Protected Overridable Sub DrawTimeString(ByVal cache As GraphicsCache, ByVal vi As DevExpress.XtraEditors.ViewInfo.TimeEditViewInfo)
			Dim param As New DevExpress.Utils.Paint.MultiColorDrawStringParams()
			param.Font = vi.PaintStyle.Font
			param.Text = vi.DisplayText
			param.Bounds = vi.MaskBoxRect
			param.BackBrush = vi.Style.BackBrush
			param.Format = vi.Style.StrFormat
			' At position 0 there is no unselected text before the selection, so only two ranges
			' are built. At position 3 of "09:15", the ranges are characters 0 to 2 in normal
			' colors, 3 highlighted, and 4 in normal colors.
			If vi.SelectionPos = 0 Then
				param.Ranges = New DevExpress.Utils.Paint.CharacterRangeWithFormat() { New DevExpress.Utils.Paint.CharacterRangeWithFormat(vi.SelectionPos, 1, SystemBrushes.HighlightText, SystemBrushes.Highlight), New DevExpress.Utils.Paint.CharacterRangeWithFormat(vi.SelectionPos + 1, vi.DisplayText.Length - (vi.SelectionPos + 1), vi.Style.ForeBrush, vi.Style.BackBrush) }
			Else
				param.Ranges = New DevExpress.Utils.Paint.CharacterRangeWithFormat() { New DevExpress.Utils.Paint.CharacterRangeWithFormat(0, vi.SelectionPos, vi.Style.ForeBrush, vi.Style.BackBrush), New DevExpress.Utils.Paint.CharacterRangeWithFormat(vi.SelectionPos, 1, SystemBrushes.HighlightText, SystemBrushes.Highlight), New DevExpress.Utils.Paint.CharacterRangeWithFormat(vi.SelectionPos + 1, vi.DisplayText.Length - (vi.SelectionPos + 1), vi.Style.ForeBrush, vi.Style.BackBrush) }
			End If
			DevExpress.Utils.Paint.XPaint.Graphics.MultiColorDrawString(cache.Graphics, param)
		End Sub
		#End Region
		Public Sub New()
		End Sub
	End Class
End Namespace
#End Region
