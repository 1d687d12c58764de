' Configures and drives a date editor with a dropdown calendar, split between a repository item
' that holds the settings and a control that exposes them. Typed or bound values reach a date
' through ConvertToObject, which parses or recovers according to DateOnError; ConvertToDateTime,
' IsNullValue and the control's DateTime property all build on it. The item appends two styles,
' for the calendar header and body, to the base style defaults and captures them by index as they
' are created. Day-cell drawing handlers are stored only on the repository item, and the control
' forwards subscriptions to it. Assign copies every one of these settings and handlers between
' items inside a single update.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization
Imports DevExpress.XtraEditors.Popup
Imports DevExpress.XtraEditors.ViewInfo

Namespace DevExpress.XtraEditors.Repository
	''' <summary>
	''' Represents the operations and properties that enable to access the RepositoryItemDateEdit editor.
	''' </summary>
	Public Class RepositoryItemDateEdit
		Inherits RepositoryItemPopupBase

#Region "Obsolete 14.1"
		<Obsolete("You should remove the 'Properties.' string from the call!"), Browsable(False), EditorBrowsable(EditorBrowsableState.Never), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Overloads ReadOnly Property Properties() As RepositoryItemDateEdit
			Get
				' Returns the item itself, so code still written as item.Properties.Member keeps
				' compiling and refers to the same object.
				Return Me
			End Get
		End Property
#End Region ' Obsolete 14.1

		''' <summary>
		''' Default indexes of the two appended styles; they must equal the positions where
		''' GetStyleDefaults puts the header and calendar entries, or OnStyleCreate will leave the
		''' style fields unset.
		''' </summary>
		Const constPopupHeaderStyle As Integer = 3
		Const constPopupCalendarStyle As Integer = 4
		Public Sub New()
			' Both formats start as DateTime; with the "d" format string, IsDateTimeFormat keeps
			' them out of designer serialization.
			DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
			EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
		End Sub
		''' <summary>
		''' Nine navigation and commit keys that InitializePopupKeys adds to the popup's needed
		''' keys.
		''' </summary>
		Protected Friend Shared DateEditKeys() As Keys = New Keys() {Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.Home, Keys.PageDown, Keys.PageUp, Keys.End, Keys.Enter}

		<Browsable(False)> _
		Public Overrides ReadOnly Property EditorTypeName() As String
			Get
				Return "DateEdit"
			End Get
		End Property

		Private _showToday As Boolean = True
		<DefaultValue(True), Description("Gets or sets whether to display the Today button within the dropdown calendar.")> _
		Public Overridable Property ShowToday() As Boolean
			Get
				Return _showToday
			End Get
			Set(ByVal value As Boolean)
				If ShowToday = value Then
					Return
				End If
				_showToday = value
				OnPropertiesChanged()
			End Set
		End Property

		Private _showClear As Boolean = True
		<DefaultValue(True), Description("Gets or sets a value indicating whether the dropdown calendar contains the Clear button.")> _
		Public Overridable Property ShowClear() As Boolean
			Get
				Return _showClear
			End Get
			Set(ByVal value As Boolean)
				If ShowClear = value Then
					Return
				End If
				_showClear = value
				OnPropertiesChanged()
			End Set
		End Property

		Private fShowWeekNumbers As Boolean = False
		<DefaultValue(False), Description("Gets or sets whether to display week numbers in the dropdown window.")> _
		Public Overridable Property ShowWeekNumbers() As Boolean
			Get
				Return fShowWeekNumbers
			End Get
			Set(ByVal value As Boolean)
				If ShowWeekNumbers = value Then
					Return
				End If
				fShowWeekNumbers = value
				OnPropertiesChanged()
			End Set
		End Property

		Private _nullDate As Object = Nothing
		<DefaultValue(CStr(Nothing)), Description("Gets or sets a value representing the null date."), _
		Editor("DevExpress.Utils.Editors.UIObjectEditor, DevExpress.Utils", GetType(UITypeEditor)), _
		TypeConverter(GetType(DevExpress.Utils.Editors.ObjectEditorTypeConverter))> _
		Public Overridable Property NullDate() As Object
			Get
				Return _nullDate
			End Get
			Set(ByVal value As Object)
				' The comparison is by reference, so a boxed date that is equal to the current one
				' but is a different object still counts as a change.
				If NullDate Is value Then
					Return
				End If
				_nullDate = value
				OnPropertiesChanged()
			End Set
		End Property

		''' <summary>
		''' Undo is the default, so ConvertToObject falls back to the previous value when input
		''' cannot be parsed.
		''' </summary>
		Private _dateOnError As DevExpress.XtraEditors.Controls.DateOnError = DevExpress.XtraEditors.Controls.DateOnError.Undo
		<DefaultValue(DevExpress.XtraEditors.Controls.DateOnError.Undo), Description("Provides the response of DateEdit to an invalid date value.")> _
		Public Overridable Property DateOnError() As DevExpress.XtraEditors.Controls.DateOnError
			Get
				Return _dateOnError
			End Get
			Set(ByVal value As DevExpress.XtraEditors.Controls.DateOnError)
				If DateOnError = value Then
					Return
				End If
				_dateOnError = value
				OnPropertiesChanged()
			End Set
		End Property


		''' <summary>
		''' Copies settings from another item inside BeginUpdate/EndUpdate so that listeners see one
		''' change, not one per property.
		''' </summary>
		Public Overrides Sub Assign(ByVal item As RepositoryItem)
			Dim source As RepositoryItemDateEdit = TryCast(item, RepositoryItemDateEdit)
			BeginUpdate()
			Try
				MyBase.Assign(item)
				' A Return inside Try still runs EndUpdate, and it also skips the handler copy
				' below, so source is never Nothing when the handler copy runs.
				If source Is Nothing Then
					Return
				End If
				' Backing fields are written directly, bypassing the setters, so none of them
				' calls OnPropertiesChanged individually.
				_dateOnError = source.DateOnError
				_nullDate = source.NullDate
				_showClear = source.ShowClear
				_showToday = source.ShowToday
				fShowWeekNumbers = source.ShowWeekNumbers

				PopupHeaderStyle.Assign(source.PopupHeaderStyle)
				PopupCalendarStyle.Assign(source.PopupCalendarStyle)
			Finally
				EndUpdate()
			End Try

			' Adds the source's whole delegate list for day-cell drawing to this item's, on top of
			' any handlers already attached here.
			Me.Events.AddHandler(customDrawDayNumberCellKey, source.Events(customDrawDayNumberCellKey))
		End Sub

		Protected Friend Overrides ReadOnly Property CancelPopupInputOnButtonClose() As Boolean
			Get
				Return True
			End Get
		End Property
		Protected Friend Overrides ReadOnly Property AllowInputOnOpenPopup() As Boolean
			Get
				Return False
			End Get
		End Property
		''' <summary>
		''' Returns True only for the exact pair of DateTime type and "d" format string; any other
		''' string counts as customized.
		''' </summary>
		Private Function IsDateTimeFormat(ByVal info As DevExpress.Utils.FormatInfo) As Boolean
			If info.FormatType = DevExpress.Utils.FormatType.DateTime AndAlso info.FormatString = "d" Then
				Return True
			End If
			Return False
		End Function
		''' <summary>
		''' Designer-serialization convention: the format is written only when it differs from the
		''' default short-date setup.
		''' </summary>
		Private Function ShouldSerializeDisplayFormat() As Boolean
			Return Not IsDateTimeFormat(DisplayFormat)
		End Function
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Content), Description("Gets the format settings applied to the editor when it is not focused.")> _
		Public Overrides ReadOnly Property DisplayFormat() As DevExpress.Utils.FormatInfo
			Get
				Return MyBase.DisplayFormat
			End Get
		End Property
		Private Function ShouldSerializeEditFormat() As Boolean
			Return Not IsDateTimeFormat(EditFormat)
		End Function
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Content), Description("Gets the formatting applied to the editor when it has focus.")> _
		Public Overrides ReadOnly Property EditFormat() As DevExpress.Utils.FormatInfo
			Get
				Return MyBase.EditFormat
			End Get
		End Property

		''' <summary>
		''' The base keys are registered first, and then each DateEditKeys entry is added, keyed by
		''' itself.
		''' </summary>
		Protected Overrides Sub InitializePopupKeys()
			Call MyBase.InitializePopupKeys()

			For i As Integer = 0 To DateEditKeys.Length - 1
				NeededKeys(DateEditKeys(i)) = DateEditKeys(i)
			Next i
		End Sub
		#Region "Styles"
		Protected Overrides Function GetStyleDefaults() As DevExpress.Utils.StyleDefaults()
			Dim defaults As DevExpress.Utils.StyleDefaults() = MyBase.GetStyleDefaults()
			' In VB an array bound is the upper index, so this holds Length + 2 slots; with 3 base
			' defaults there are 5, and the two new entries go at 3 and 4.
			Dim newDefaults As DevExpress.Utils.StyleDefaults() = New DevExpress.Utils.StyleDefaults(defaults.Length + 1) {}
			Array.Copy(defaults, newDefaults, defaults.Length)
			newDefaults(defaults.Length) = New DevExpress.Utils.StyleDefaults("PopupHeaderStyle", SystemColors.ControlText, SystemColors.Control, DevExpress.Utils.HorzAlignment.Center, DevExpress.Utils.VertAlignment.Center, DevExpress.Utils.ViewStyle.DefaultStyleOptions, False, False, True, String.Empty)
			newDefaults(defaults.Length + 1) = New DevExpress.Utils.StyleDefaults("PopupCalendarStyle", SystemColors.WindowText, SystemColors.Window, DevExpress.Utils.HorzAlignment.Center, DevExpress.Utils.VertAlignment.Center, DevExpress.Utils.ViewStyle.DefaultStyleOptions, False, False, True, String.Empty)
			Return newDefaults
		End Function
		Protected Overrides Sub DestroyStyles()
			MyBase.DestroyStyles()
			DestroyStyle(PopupHeaderStyle)
			DestroyStyle(PopupCalendarStyle)
		End Sub
		''' <summary>
		''' The base creates each style from its default entry; the two appended indexes are
		''' captured here into the fields read by PopupHeaderStyle and PopupCalendarStyle.
		''' </summary>
		Protected Overrides Sub OnStyleCreate(ByVal style As DevExpress.Utils.ViewStyle, ByVal defaultIndex As Integer)
			MyBase.OnStyleCreate(style, defaultIndex)
			Select Case defaultIndex
				Case constPopupHeaderStyle
					_popupHeaderStyle = style
				Case constPopupCalendarStyle
					_popupCalendarStyle = style
			End Select
		End Sub

		Private _popupHeaderStyle As DevExpress.Utils.ViewStyle
		''' <summary>
		''' Serializes the style only if its fields differ from a style freshly built from its
		''' default entry.
		''' </summary>
		Private Function ShouldSerializePopupHeaderStyle() As Boolean
			Return Not CreateStyleFromDefault(constPopupHeaderStyle).IsFieldsEqualTo(Me.PopupHeaderStyle)
		End Function
		<TypeConverter(GetType(ExpandableObjectConverter)), Description("Gets or sets style settings for the header panel in the dropdown calendar. "), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Overridable Property PopupHeaderStyle() As DevExpress.Utils.ViewStyle
			Get
				Return _popupHeaderStyle
			End Get
			Set(ByVal value As DevExpress.Utils.ViewStyle)
				' Nothing is ignored, so the style can be replaced but never cleared.
				If value Is Nothing Then
					Return
				End If
				If PopupHeaderStyle Is value Then
					Return
				End If
				' The Changed handler is moved from the old style to the new one, so edits to a
				' detached style no longer notify this item.
				RemoveHandler PopupHeaderStyle.Changed, AddressOf OnStyleChanged
				_popupHeaderStyle = value
				AddHandler PopupHeaderStyle.Changed, AddressOf OnStyleChanged
				OnStyleChanged(Me, EventArgs.Empty)
			End Set
		End Property

		Private _popupCalendarStyle As DevExpress.Utils.ViewStyle
		Private Function ShouldSerializePopupCalendarStyle() As Boolean
			Return Not CreateStyleFromDefault(constPopupCalendarStyle).IsFieldsEqualTo(Me.PopupCalendarStyle)
		End Function
		<TypeConverter(GetType(ExpandableObjectConverter)), Description("Gets or sets style settings for drawing the popup calendar."), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Overridable Property PopupCalendarStyle() As DevExpress.Utils.ViewStyle
			Get
				Return _popupCalendarStyle
			End Get
			Set(ByVal value As DevExpress.Utils.ViewStyle)
				If value Is Nothing Then
					Return
				End If
				If PopupCalendarStyle Is value Then
					Return
				End If
				RemoveHandler PopupCalendarStyle.Changed, AddressOf OnStyleChanged
				_popupCalendarStyle = value
				AddHandler PopupCalendarStyle.Changed, AddressOf OnStyleChanged
				OnStyleChanged(Me, EventArgs.Empty)
			End Set
		End Property
#End Region ' Styles

		''' <summary>
		''' Shared key object under which day-cell drawing handlers are kept in the Events list;
		''' Assign also uses it to copy handlers.
		''' </summary>
		Private Shared customDrawDayNumberCellKey As New Object()
		''' <summary>
		''' Registers an event handler to be invoked when the CustomDrawDayNumber event is raised.
		''' </summary>
		<Category("Events"), Description("Occurs when drawing day cells in the dropdown calendar. ")> _
		Public Custom Event CustomDrawDayNumberCell As DevExpress.XtraEditors.Calendar.CustomDrawDayNumberCellEventHandler
			AddHandler(ByVal value As DevExpress.XtraEditors.Calendar.CustomDrawDayNumberCellEventHandler)
				Me.Events.AddHandler(customDrawDayNumberCellKey, value)
			End AddHandler
			RemoveHandler(ByVal value As DevExpress.XtraEditors.Calendar.CustomDrawDayNumberCellEventHandler)
				Me.Events.RemoveHandler(customDrawDayNumberCellKey, value)
			End RemoveHandler
			RaiseEvent(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Calendar.CustomDrawDayNumberCellEventArgs)
				Dim handler As DevExpress.XtraEditors.Calendar.CustomDrawDayNumberCellEventHandler = TryCast((Me.Events(customDrawDayNumberCellKey)), DevExpress.XtraEditors.Calendar.CustomDrawDayNumberCellEventHandler)
				If handler IsNot Nothing Then
					' Handlers receive GetEventSender() as sender, not the sender argument passed
					' to RaiseEvent.
					handler.Invoke(GetEventSender(), e)
				End If
			End RaiseEvent
		End Event

		''' <summary>
		''' Raises the CustomDrawDayNumber event.
		''' </summary>
		''' <param name="e">A CustomDrawDayNumberCellEventArgs that contains the event data.</param>
		Protected Friend Overridable Sub RaiseCustomDrawDayNumberCell(ByVal e As DevExpress.XtraEditors.Calendar.CustomDrawDayNumberCellEventArgs)
			Dim handler As DevExpress.XtraEditors.Calendar.CustomDrawDayNumberCellEventHandler = CType(Me.Events(customDrawDayNumberCellKey), DevExpress.XtraEditors.Calendar.CustomDrawDayNumberCellEventHandler)
			If handler IsNot Nothing Then
				handler.Invoke(GetEventSender(), e)
			End If
		End Sub
		''' <summary>
		''' The base null check runs first; otherwise the value is converted with NullDate as its
		''' fallback and compared with NullDate. Example: with NullDate set to a boxed DateTime, an
		''' empty string converts to NullDate and counts as null. With NullDate Nothing,
		''' DateTime.Equals(Nothing) is False, so this second check never matches.
		''' </summary>
		Protected Friend Overrides Function IsNullValue(ByVal editValue As Object) As Boolean
			If MyBase.IsNullValue(editValue) Then
				Return True
			End If
			Return ConvertToDateTime(editValue, NullDate).Equals(NullDate)
		End Function
		''' <summary>
		''' Null values are shown through EditFormat, not as a fixed placeholder text.
		''' </summary>
		Protected Overrides Function GetNullEditText(ByVal editValue As Object) As String
			Return EditFormat.GetDisplayText(editValue)
		End Function

		''' <summary>
		''' Turns an edit value into a DateTime, Nothing or DBNull, with DoParseEditValue able to
		''' claim the value first; oldDate is the value to restore when DateOnError is Undo.
		''' </summary>
		Protected Friend Overridable Function ConvertToObject(ByVal val As Object, ByVal oldDate As Object) As Object
			Dim args As DevExpress.XtraEditors.Controls.ConvertEditValueEventArgs = DoParseEditValue(val)
			val = args.Value
			If args.Handled Then
				Return args.Value
			End If
			If TypeOf val Is DateTime Then
				Return val
			End If
			If val Is Nothing OrElse TypeOf val Is DBNull Then
				Return val
			End If
			' Parses with the current culture; a failure falls through to the recovery rules
			' below.
			Try
				Return DateTime.Parse(val.ToString())
			Catch
			End Try
			' Reached only after parsing fails, so an empty string maps to NullDate instead of
			' taking DateOnError recovery.
			If TypeOf val Is String AndAlso val.ToString().Length = 0 Then
				Return NullDate
			End If
			' Today and NullDate replace the fallback; any other setting, Undo included, keeps the
			' oldDate passed in.
			If DateOnError = DevExpress.XtraEditors.Controls.DateOnError.Today Then
				oldDate = DateTime.Today
			End If
			If DateOnError = DevExpress.XtraEditors.Controls.DateOnError.NullDate Then
				oldDate = NullDate
			End If
			' The fallback goes through the parse hook as well. Example: "abc" with Undo and a
			' previous DateTime returns that DateTime; a fallback of any other type yields today.
			args = DoParseEditValue(oldDate)
			oldDate = args.Value
			If args.Handled Then
				Return oldDate
			End If
			If oldDate Is Nothing OrElse TypeOf oldDate Is DBNull OrElse TypeOf oldDate Is DateTime Then
				Return oldDate
			End If
			Return DateTime.Today
		End Function

		''' <summary>
		''' Takes the converted result if it is a DateTime; otherwise it asks DoFormatEditValue,
		''' then falls back to DateTime.MinValue, for example for DBNull that no hook turns into a
		''' date.
		''' </summary>
		Protected Friend Overridable Function ConvertToDateTime(ByVal val As Object, ByVal oldDate As Object) As DateTime
			Dim date_ As Object = ConvertToObject(val, oldDate)
			If TypeOf date_ Is DateTime Then
				Return CType(date_, DateTime)
			End If
			Dim args As DevExpress.XtraEditors.Controls.ConvertEditValueEventArgs = DoFormatEditValue(date_)
			If TypeOf args.Value Is DateTime Then
				Return CType(args.Value, DateTime)
			End If
			Return DateTime.MinValue
		End Function


		<Browsable(False)> _
		Public Overrides ReadOnly Property DefaultAlignment() As DevExpress.Utils.HorzAlignment
			Get
				' Dates are aligned to the near edge by default.
				Return DevExpress.Utils.HorzAlignment.Near
			End Get
		End Property
	End Class
End Namespace

Namespace DevExpress.XtraEditors
	''' <summary>
	''' Represents the date/time editor.
	''' </summary>
	Public Class DateEdit
		Inherits PopupBaseEdit

		Public Sub New()
			' A new editor starts on today's date, with the old value equal to it.
			fEditValue = System.DateTime.Today
			fOldEditValue = fEditValue
		End Sub
		''' <summary>
		''' Gets the class name of the current editor.
		''' </summary>
		<Description("Gets the class name of the current editor.")> _
		Public Overrides ReadOnly Property EditorTypeName() As String
			Get
				Return "DateEdit"
			End Get
		End Property
		''' <summary>
		''' Gets settings specific to the date editor.
		''' </summary>
		<Category("Properties"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content), Description("Gets settings specific to the date editor.")> _
		Public Shadows ReadOnly Property Properties() As Repository.RepositoryItemDateEdit
			Get
				' TryCast yields Nothing if the underlying item is not a RepositoryItemDateEdit.
				Return TryCast(MyBase.Properties, Repository.RepositoryItemDateEdit)
			End Get
		End Property
		Protected Overrides Function CreatePopupForm() As PopupBaseForm
			Return New PopupDateEditForm(Me)
		End Function
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Description("Gets or sets the date/time value edited within the control.")> _
		Public Property DateTime() As DateTime
			Get
				' Nothing is passed as the old date, so unparseable input under Undo converts to
				' Nothing and ends in ConvertToDateTime's format hook or MinValue.
				Return Properties.ConvertToDateTime(EditValue, Nothing)
			End Get
			Set(ByVal value As DateTime)
				EditValue = value
			End Set
		End Property

		''' <summary>
		''' The edit value is always written by the designer, whatever DefaultValue says.
		''' </summary>
		Private Overloads Function ShouldSerializeEditValue() As Boolean
			Return True
		End Function
		<DefaultValue(-1), Description("Gets or sets the editor's value.")> _
		Public Overrides Property EditValue() As Object
			Get
				Return MyBase.EditValue
			End Get
			Set(ByVal value As Object)
				MyBase.EditValue = value
			End Set
		End Property
		<Browsable(False)> _
		Public Shadows ReadOnly Property Text() As String
			Get
				Return MyBase.Text
			End Get
		End Property
		Protected Overrides ReadOnly Property ResetSelectionOnTextChange() As Boolean
			Get
				Return False
			End Get
		End Property
		Protected Overrides Sub ParseEditorValue()
			' Only changed input is converted; OldEditValue supplies the value that Undo restores
			' on bad input.
			If IsModified Then
				EditValue = Properties.ConvertToObject(Me.EditValue, OldEditValue)
			End If
		End Sub


		''' <summary>
		''' Occurs when drawing day cells in the dropdown calendar.
		''' </summary>
		<Category("Events"), Description("Occurs when drawing day cells in the dropdown calendar.")> _
		Public Shadows Custom Event CustomDrawDayNumberCell As DevExpress.XtraEditors.Calendar.CustomDrawDayNumberCellEventHandler
			AddHandler(ByVal value As DevExpress.XtraEditors.Calendar.CustomDrawDayNumberCellEventHandler)
				' Subscriptions are forwarded to the repository item, which stores the handlers
				' and raises the event through RaiseCustomDrawDayNumberCell.
				AddHandler Properties.CustomDrawDayNumberCell, value
			End AddHandler
			RemoveHandler(ByVal value As DevExpress.XtraEditors.Calendar.CustomDrawDayNumberCellEventHandler)
				RemoveHandler Properties.CustomDrawDayNumberCell, value
			End RemoveHandler
			RaiseEvent(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Calendar.CustomDrawDayNumberCellEventArgs)
			End RaiseEvent
		End Event
	End Class

End Namespace
