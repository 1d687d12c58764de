#Region "Imports"

Imports System
Imports System.ComponentModel
Imports System.ComponentModel.Design.Serialization
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Globalization
Imports System.Reflection
Imports System.Windows.Forms

#End Region ' Imports

Namespace Infragistics.Win.UltraWinSchedule

	''' <summary>
	''' TimeTypeConverter is used for converting a date/time value into a short time string and back.
	''' </summary>
    ''' <seealso cref="TimeUIEditorNone"/>
	''' <seealso cref="TimeUIEditorDropdown"/>
	Public Class TimeTypeConverter
		Inherits TypeConverter

#Region "CanConvertFrom"

		''' <summary>
		''' Returns whether this converter can convert an object of the given type to the
		''' type of this converter.
		''' </summary>
		''' <param name="context">An ITypeDescriptorContext that provides a format context.</param>
		''' <param name="sourceType">A Type that represents the type you want to convert from.</param>
		''' <returns>true if this converter can perform the conversion; otherwise, false. </returns>
        ''' <seealso cref="System.ComponentModel.TypeConverter.CanConvertFrom"/>
		Public Overloads Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As Type) As Boolean
			If sourceType Is GetType(System.String) Then
				Return True
			End If

			If sourceType Is GetType(System.DateTime) Then
				Return True
			End If

			Return MyBase.CanConvertFrom(context, sourceType)
		End Function

#End Region 'CanConvertFrom	

#Region "CanConvertTo"

		''' <summary>
		''' Returns whether this converter can convert the object to the specified type.
		''' </summary>
		''' <param name="context">An ITypeDescriptorContext that provides a format context.</param>
		''' <param name="destinationType">A Type that represents the type you want to convert to.</param>
		''' <returns>true if this converter can perform the conversion; otherwise, false. </returns>
        ''' <seealso cref="System.ComponentModel.TypeConverter.CanConvertTo"/>
		Public Overloads Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean
			If destinationType Is GetType(System.ComponentModel.TypeDescriptor) Then
				Return True
			End If

			If destinationType Is GetType(System.String) Then
				Return True
			End If

			If destinationType Is GetType(DateTime) Then
				Return True
			End If

			Return MyBase.CanConvertTo(context, destinationType)
		End Function

#End Region 'CanConvertTo	

#Region "ConvertFrom"

		''' <summary>
		''' Converts a given object to the type of this converter.
		''' </summary>
		''' <param name="context">An ITypeDescriptorContext that provides a format context.</param>
		''' <param name="culture">A CultureInfo object. If a null reference is passed, the current culture is assumed.</param>
		''' <param name="value">The Object to convert.</param>
		''' <returns>An Object that represents the converted value.</returns>
        ''' <seealso cref="System.ComponentModel.TypeConverter.ConvertFrom"/>
		Public Overloads Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object) As Object

			' The culture argument is not used: Parse uses the current culture. Text that cannot
			' be parsed yields Nothing instead of an error, and other failures are wrapped with
			' the value and its type.
			If TypeOf value Is System.String Then

				Try

					Dim dateValue As System.DateTime
					Try
						dateValue = System.DateTime.Parse(CType(value, String))
					Catch fmt As System.FormatException
						Return Nothing
					End Try
					Return dateValue
				Catch ex As Exception
					Throw New Exception(SR.GetString("LER_Exception_380", value, value.GetType()), ex)
				End Try
			Else
				' A DateTime comes back as its short-time text in the current culture, for example
				' "2:30 PM" under en-US.
				If TypeOf value Is System.DateTime Then
					Return CType(value, System.DateTime).ToString("t")
				End If

				Return MyBase.ConvertFrom(context, culture, value)
			End If
		End Function

#End Region 'ConvertFrom	

#Region "ConvertTo"

		''' <summary>
		''' Converts the given object to another type. The most common types to convert
		''' are to and from a string object.  The default implementation will make a call
		''' to ToString on the object if the object is valid and if the destination
		''' type is string.  If this cannot convert to the desitnation type, this will
		''' throw a NotSupportedException.
		''' </summary>
		''' <param name="context">An ITypeDescriptorContext that provides a format context.</param>
		''' <param name="culture">A CultureInfo object. If a null reference is passed, the current culture is assumed.</param>
		''' <param name="value">The Object to convert.</param>
		''' <param name="destinationType">The Type to convert the value parameter to.</param>
		''' <returns>An Object that represents the converted value.</returns>
        ''' <seealso cref="System.ComponentModel.TypeConverter.ConvertTo"/>
		Public Overloads Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object

			If destinationType Is Nothing Then
				Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_28"))
			End If

			' The designer emits a DateTime(Long) constructor call with the tick count, so the
			' stored value does not depend on culture. The DateTimeKind is not carried over.
			If destinationType Is GetType(InstanceDescriptor) Then
				If TypeOf value Is DateTime Then
					Dim dateValue As DateTime = DirectCast(value, DateTime)

					Dim t As Type = value.GetType()
					Dim c As ConstructorInfo = t.GetConstructor(New Type() {GetType(Long)})
					Dim args(0) As Object
					args(0) = dateValue.Ticks
					Return New InstanceDescriptor(c, args)
				ElseIf TypeOf value Is String Then
					Dim stringValue As String = DirectCast(value, String)

					Dim dateValue As DateTime
					Try
						dateValue = System.DateTime.Parse(stringValue)
					Catch fmt As System.FormatException
						Return Nothing
					End Try
					Dim t As Type = dateValue.GetType()
					Dim c As ConstructorInfo = t.GetConstructor(New Type() {GetType(Long)})
					Dim args(0) As Object
					args(0) = dateValue.Ticks
					Return New InstanceDescriptor(c, args)
				End If

			ElseIf destinationType Is GetType(DateTime) Then
				' Text that cannot be parsed gives Nothing. The editors treat that as having no
				' value.
				If TypeOf value Is String Then
					Try
						Dim stringValue As String = DirectCast(value, String)
						Dim dateValue As DateTime = System.DateTime.Parse(stringValue)
						Return dateValue
					Catch fmt As System.FormatException
						Return Nothing
					End Try
				End If

			ElseIf destinationType Is GetType(String) Then
				If TypeOf value Is DateTime Then
					Dim dateValue As DateTime = DirectCast(value, DateTime)

					Return dateValue.ToString("t")
				End If
			End If

			' Any other value and destination pair falls through to the base converter.
			Return MyBase.ConvertTo(context, culture, value, destinationType)
		End Function

#End Region 'ConvertTo	

	End Class 'TimeTypeConverter

	''' <summary>
	''' TimeUIEditorNone is a type editor that is used for editing datetime values as times 
	''' without providing any form UI.
	''' </summary>
	Public Class TimeUIEditorNone
		Inherits System.Drawing.Design.UITypeEditor

#Region "GetEditStyle"

        ''' <summary>
        ''' Gets the editing style of the UITypeEditor
        ''' </summary>
        ''' <param name="context">ITypeDescriptorContext indicating context information.</param>
        ''' <returns>Enumeration with the editing style of the UITypeEditor</returns>
        ''' <seealso cref="System.Drawing.Design.UITypeEditor.GetEditStyle"/>
        Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
            Return System.Drawing.Design.UITypeEditorEditStyle.None
        End Function

#End Region 'GetEditStyle	

#Region "EditValue"

        ''' <summary>
        ''' Edits the specified value using the editor style provided by GetEditStyle.
        ''' </summary>
        ''' <param name="context">ITypeDescriptorContext indicating context information.</param>
        ''' <param name="provider">IServiceProvider used to allow the editor to communicate with the environment.</param>
        ''' <param name="value">Object indicating the value to edit.</param>
        ''' <returns>Object containing the new value</returns>
        ''' <seealso cref="System.Drawing.Design.UITypeEditor.EditValue"/>
        Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object

            ' Without a design-time context, an instance or a service provider, the value is
            ' returned unchanged.
            If context Is Nothing OrElse context.Instance Is Nothing OrElse provider Is Nothing Then
                Return value
            End If

            ' Get a reference to the TimeTypeConverter instance providing
            ' the type conversions we require.
            '
            Dim converter As TimeTypeConverter = TryCast(context.PropertyDescriptor.Converter, TimeTypeConverter)

            ' The TimeTypeConverter will convert objects into the type necessary
            '
            If Not converter Is Nothing Then
                ' A string becomes a DateTime, and a DateTime becomes its short-time text. If the
                ' property uses a different converter, the value passes through as it is.
                value = converter.ConvertFrom(value)
            End If

            Return value

		End Function

#End Region 'EditValue

	End Class 'TimeUIEditorNone

    ''' <summary>
    ''' TimeUIEditorDropdown is a type editor for time values that drops down a list box of times
	''' in 30 minute increments.
	''' </summary>
    ''' <seealso cref="TimeUIEditorNone"/>
	Public Class TimeUIEditorDropdown
		Inherits System.Drawing.Design.UITypeEditor

#Region "Private Variables"

		''' <summary>
		''' Kept in a field so OnListClick can close the drop-down. It is replaced on each EditValue
		''' call.
		''' </summary>
		Private edSvc As System.Windows.Forms.Design.IWindowsFormsEditorService = Nothing

#End Region 'Private Variables

#Region "GetEditStyle"

        ''' <summary>
        ''' Gets the editing style of the UITypeEditor.
        ''' </summary>
        ''' <param name="context">ITypeDescriptorContext indicating context information.</param>
        ''' <returns>Enumeration with the editing style of the UITypeEditor</returns>
        ''' <seealso cref="System.Drawing.Design.UITypeEditor.GetEditStyle"/>
        Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
            Return System.Drawing.Design.UITypeEditorEditStyle.DropDown
        End Function

#End Region 'GetEditStyle	

#Region "EditValue"

        ''' <summary>
        ''' Edits the specified value using the editor style provided by GetEditStyle.
        ''' </summary>
        ''' <param name="context">ITypeDescriptorContext indicating context information.</param>
        ''' <param name="provider">IServiceProvider used to allow the editor to communicate with the environment.</param>
        ''' <param name="value">Object indicating the value to edit.</param>
        ''' <returns>Object containing the new value</returns>
        ''' <seealso cref="System.Drawing.Design.UITypeEditor.EditValue"/>
        Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object
			If context Is Nothing OrElse context.Instance Is Nothing OrElse provider Is Nothing Then
				Return value
			End If
            edSvc = CType(provider.GetService(GetType(System.Windows.Forms.Design.IWindowsFormsEditorService)), System.Windows.Forms.Design.IWindowsFormsEditorService)

            ' Get a reference to the TimeTypeConverter instance providing
            ' the type conversions we require.
            '
            Dim converter As TimeTypeConverter = TryCast(context.PropertyDescriptor.Converter, TimeTypeConverter)

            If Not edSvc Is Nothing Then

                ' If the value is not a datetime make it into one
                '
                If Not TypeOf value Is DateTime Then
                    ' A string that cannot be parsed becomes Nothing here, and the check below
                    ' then returns Nothing.
                    value = converter.ConvertTo(value, GetType(System.DateTime))
                End If

                ' If we still don't have a value, get outta here
                '
                If value Is Nothing Then
                    Return Nothing
                End If

                ' Create a listbox (with starting selection set)
                '
                Dim lb As TimeEditorListBox = CreateListBox(context, DirectCast(value, DateTime))

                ' Display the dropdown list
                '
                edSvc.DropDownControl(lb)

                ' DropDownControl returns once the list closes. The new time is taken only after a
                ' click or Enter, so dismissing the drop-down keeps the old value. The chosen text
                ' is parsed again, so the date part is whatever Parse gives for a time-only
                ' string.
                If Not lb.SelectedItem Is Nothing AndAlso lb.WasItemClicked Then
                    value = converter.ConvertFrom(lb.SelectedItem.ToString)
                End If
            End If
            Return value
        End Function

#End Region 'EditValue

#Region "CreateListBox"
        Private Class TimeEditorListBox
            Inherits ListBox

            ''' <summary>
            ''' Steps of 30 minutes from 0:00 to 23:59 give 48 entries, the last being 23:30.
            ''' </summary>
            Private Shared minuteIncrement As Double = 30
            Private itemWasClicked As Boolean = False

            Public ReadOnly Property WasItemClicked() As Boolean
                Get
                    Return itemWasClicked
                End Get
            End Property

            ' Suppresses click tracking while the list is being populated.
            '
            Private populating As Boolean = False

            Friend Sub New(ByVal startTime As DateTime, ByVal endTime As DateTime, ByVal startValue As DateTime)
                MyBase.BorderStyle = System.Windows.Forms.BorderStyle.None
                MyBase.Visible = True

                Dim currentDateTime As DateTime = startTime
                PopulateTimes(currentDateTime, endTime, startValue)
            End Sub

            Private Sub PopulateTimes(ByVal startTime As DateTime, ByVal endTime As DateTime, ByVal startValue As DateTime)
                populating = True
                Dim currentDateTime As DateTime = startTime
                Dim selIndex As Int32 = -1
                ' Only the time of day is compared: the value is moved onto the list's date
                ' first. A value that falls between two entries selects the earlier one,
                ' for example 9:10 selects 9:00. A value after the last entry leaves the index at
                ' -1, which clears the selection.
                startValue = startTime.Date.Add(startValue.TimeOfDay)
                While currentDateTime <= endTime
                    If selIndex < 0 AndAlso currentDateTime = startValue Then
                        selIndex = Me.Items.Count
                    ElseIf selIndex < 0 AndAlso currentDateTime > startValue Then
                        selIndex = Math.Max(0, Me.Items.Count - 1)
                    End If

                    Me.Items.Add(currentDateTime.ToString("t"))

                    currentDateTime = currentDateTime.AddMinutes(TimeEditorListBox.minuteIncrement)
                End While

                Me.SelectedIndex = selIndex
                populating = False
            End Sub

            ''' <summary>
            ''' Reporting Enter as an input key lets it reach OnKeyDown instead of being handled by
            ''' the drop-down host. It also counts as a choice.
            ''' </summary>
            Protected Overrides Function IsInputKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
                If System.Windows.Forms.Keys.Enter = keyData Then
                    itemWasClicked = True
                    Return True
                Else
                    Return MyBase.IsInputKey(keyData)
                End If
            End Function

            Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
                If e.KeyCode = Keys.Enter Then
                    itemWasClicked = True
                    ' Raising Click through the base method runs OnListClick, which closes the
                    ' drop-down. The flag is already set.
                    MyBase.OnClick(System.EventArgs.Empty)
                Else
                    MyBase.OnKeyDown(e)
                End If
            End Sub

            Protected Overrides Sub OnClick(ByVal e As EventArgs)
                If Not populating Then
                    itemWasClicked = True
                End If

                MyBase.OnClick(e)
            End Sub

        End Class 'TimeEditorListBox

        Private Function CreateListBox(ByVal context As ITypeDescriptorContext, ByVal dateValue As DateTime) As TimeEditorListBox

            Dim lb As TimeEditorListBox = Nothing

            Dim startDateTime As DateTime
            Dim endDateTime As DateTime

            ' The date is fixed and only the time part appears in the list. The end at 23:59 keeps
            ' a midnight entry of the next day out.
            startDateTime = New DateTime(2001, 12, 31, 0, 0, 0)
            endDateTime = New DateTime(2001, 12, 31, 23, 59, 0)

            lb = New TimeEditorListBox(startDateTime, endDateTime, dateValue)

            ' A click or Enter closes the drop-down, and EditValue then reads the selection.
            AddHandler lb.Click, AddressOf OnListClick

            Return lb
        End Function

        Private Sub OnListClick(ByVal sender As Object, ByVal e As System.EventArgs)
            If Not edSvc Is Nothing Then
                edSvc.CloseDropDown()
            End If
        End Sub

#End Region 'CreateListBox
	End Class 'TimeUIEditorDropdown

End Namespace
