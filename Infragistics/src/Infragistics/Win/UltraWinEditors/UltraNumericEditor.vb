#If Not TRIAL_COMPILE Then

Imports System
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing
Imports System.Drawing.Design
Imports System.Text
Imports System.Collections

Imports Infragistics.Shared
Imports Infragistics.Win.UltraWinMaskedEdit

Namespace Infragistics.Win.UltraWinEditors

	''' <summary>
	''' Control for entering a numeric value. 
	''' </summary>
	<DefaultProperty("Value"), _
	  ToolboxItem(True), DefaultEvent("ValueChanged"), _
	  Designer(GetType(UltraNumericEditorDesigner), GetType(IDesigner)), _
	  ToolboxBitmap(GetType(UltraNumericEditor))> _
	Public Class UltraNumericEditor
		Inherits UltraNumericEditorBase
		Implements Infragistics.Shared.IUltraLicensedComponent, IEditType

#Region "Member Variables"

		Private Const defaultNumericType As NumericType = Win.UltraWinEditors.NumericType.Integer
		Private Const defaultMinValue As Integer = -2147483648
		Private Const defaultMaxValue As Integer = 2147483647
		Private Const defaultValue As Integer = 0
		Private Const defaultNullable As Boolean = False

		Private license As UltraLicense = Nothing

		Private _numericType As NumericType = Win.UltraWinEditors.NumericType.Integer
		Protected controlMinValue As Object = defaultMinValue
		Protected controlMaxValue As Object = defaultMaxValue

		Private _nullable As Boolean = defaultNullable
		Private _nullText As String = String.Empty

#End Region	' Member Variables

#Region "Constructor"

		''' <summary>
		''' Creates and initializes an instance of the UltraNumericEditor class.
		''' </summary>
		''' <remarks>
		''' <para class="body">The UltraNumericEditor class is used to enter or edit numeric data and 
		''' automatically formats it as it is entered in the UltraNumericEditor.</para>
		''' </remarks>
		Public Sub New()

			Try

				' Only a FileNotFoundException is caught, and it leaves the license as Nothing;
				' any other validation exception still stops construction.
				Me.license = TryCast(LicenseManager.Validate(GetType(UltraNumericEditor), Me), UltraLicense)

			Catch ex As System.IO.FileNotFoundException
				' ignore the exception so the control at least
				' get created, the exception is most likely being 
				' thrown as a result of the data file not being
				' deployed with the runtime
			End Try

		End Sub

#End Region	' Constructor

#Region "Properties"

		''' <summary>
		''' Gets/sets a value that determines the upper and lower bounds to which a double or integer value should be rounded.
		''' </summary>
		''' <remarks>
		''' <para class="body">Determines whether the data is maintained at full double or integer precision or rounded, 
		''' based on the UltraNumericEditor mask. For example, if the mask is set to pn.nn, setting the NumericType to 
		''' Double and assigning a value of 10.15499 to the UltraNumericEditor causes the value displayed in the 
		''' UltraNumericEditor to be 10.15. However, the actual value of ten and 15499/100,000 is unchanged until you click outside 
		''' the UltraNumericEditor, at which time the value is reinterpreted based on the display mask.</para>
		''' </remarks>
		<LocalizedCategory("LC_Behavior"), _
		 LocalizedDescription("LD_UltraNumericEditor_P_NumericType"), _
		 RefreshProperties(RefreshProperties.All)> _
		Public Property NumericType() As NumericType
			Get
				Return Me._numericType
			End Get

			Set(ByVal Value As NumericType)
				If Me._numericType <> Value Then
					If Not Me.IsInitializing Then
						If (Not Me.MaskInput Is Nothing) AndAlso Me.MaskInput.Length > 0 Then
							Dim type As System.Type = GetType(Integer)
							If Value = Win.UltraWinEditors.NumericType.[Double] Then
								type = GetType(Double)
							End If
							' The new type is checked against the current mask before it is
							' stored, so a throw here leaves NumericType unchanged. During
							' initialization the check is skipped because the mask and the type
							' may be loaded in either order.
							If (Not EditorWithMask.IsMaskValidForDataType(type, Me.MaskInput, TryCast(Me.FormatProvider, System.Globalization.CultureInfo))) Then
								Throw New ArgumentException(SR.GetString("LER_UltraNumericEditor_NumericType_Exception"))
							End If
						End If
					End If
					Me._numericType = Value

					Me.mainElement.DirtyChildElements()
					Me.NotifyPropChange(PropertyID.NumericType)
				End If
			End Set
		End Property

		<LocalizedCategory("LC_Behavior"), _
		 LocalizedDescription("LD_UltraNumericEditorBase_P_MaskInput"), _
		 TypeConverter(GetType(MaskTypeConverter)), _
		 Editor(GetType(MaskUITypeEditor), GetType(Drawing.Design.UITypeEditor))> _
		 Public Overrides Property MaskInput() As String
			Get
				Return MyBase.MaskInput
			End Get
			Set(ByVal value As String)
				If value Is Nothing OrElse value.Length = 0 Then
					Me.ResetMaskInput()
				Else
					If (Not Me.IsInitializing) Then
						Dim type As System.Type = GetType(Integer)
						If Me.NumericType = Win.UltraWinEditors.NumericType.[Double] Then
							type = GetType(Double)
						End If
						If (Not EditorWithMask.IsMaskValidForDataType(type, value, TryCast(Me.FormatProvider, System.Globalization.CultureInfo))) Then
							Throw New ArgumentException(SR.GetString("LER_UltraNumericEditor_MaskInput_Exception"))
						End If
					End If
					MyBase.MaskInput = value
				End If
			End Set
		End Property

		''' <summary>
		''' Gets/sets the actual value of the UltraNumericEditor. The value can be a number or a null object.
		''' </summary>
		<LocalizedCategory("LC_Data"), _
		 LocalizedDescription("LD_UltraNumericEditor_P_Value"), _
		 TypeConverter(GetType(System.ComponentModel.StringConverter)), System.ComponentModel.Bindable(BindableSupport.Yes)> _
		Public Shadows Property Value() As System.Object
			Get
				If Not Me.EditorWithMask.IsInEditMode AndAlso Not Me.editorValue Is Nothing Then
					Try
						' Outside edit mode the stored value is converted to match NumericType;
						' e.g. 7 comes back as 7.0 for Double, and 2.5 comes back as 2 for Integer
						' because Convert.ToInt32 rounds half to even. A failed conversion is
						' swallowed and the raw value is returned.
						If NumericType = Win.UltraWinEditors.NumericType.Double AndAlso Me.editorValue.GetType() Is GetType(Integer) Then
							Return Convert.ToDouble(Me.editorValue)
						End If

						If NumericType = Win.UltraWinEditors.NumericType.Integer AndAlso Me.editorValue.GetType() Is GetType(Double) Then
							Return Convert.ToInt32(Me.editorValue)
						End If
					Catch
					End Try
				End If

				Return Me.editorValue
			End Get

			Set(ByVal Value As System.Object)
				' if our editor is in edit mode (currently being used),
				' then we can't set it to null until its in normal display mode
				'
				If Me.Editor.IsInEditMode Then
					' prevent an infinite loop
					'
					If (Not Me.isProcessingEditorValueChanged) Then
						Me.Editor.Value = Value
					End If

					Me.editorValue = Value
				Else
					' Only a real change is processed; assigning a value equal to the current one
					' raises no ValueChanged and no property notification.
					If (Value Is Nothing AndAlso Not Me.editorValue Is Nothing) OrElse _
						  (Not Value Is Nothing AndAlso Not Value.Equals(Me.editorValue)) Then

						' In the past we would automatically fix up the value and clamp it
						' within the min/max but that behavior has been long confusing so now
						' we will throw on a drop.
						If TypeOf Value Is String Then
							' An empty string becomes null only when Nullable is set; otherwise it
							' goes to the parser below.
							If DirectCast(Value, String) = String.Empty AndAlso Me.Nullable Then
								Value = Nothing
							Else
								Dim intVal As Object

								' Strings are parsed according to the current NumericType, so
								' "3.5" stores 4 for Integer but 3.5 for Double.
								If Me.ConvertStringToNumericValue(TryCast(Value, String), intVal) Then
									Value = intVal
								Else
									Throw New InvalidCastException(SR.GetString("LER_Exception_1", Value.GetType().ToString()))
								End If
							End If
						End If
						' The range check runs before editorValue is assigned, so a rejected value
						' leaves the previous value in place.
						If Not Me.IsValueWithinMinMaxRange(Value) Then
							Throw New System.Exception(SR.GetString("LE_V2_Exception_4"))
						End If

						' Too many portions of the code rely on this being assigned and we dont want
						' to use isProcessing guards for this. What we will do is let it be processed
						' then resynch w/ the editor afterwards if necessary.
						'
						Me.editorValue = Value

						' Edit mode is checked again after the assignment. If the editor is
						' active, it is resynchronized instead of ValueChanged being raised here.
						If Not Me.Editor.IsInEditMode Then
							Me.FireValueChanged(New EventArgs())
						Else
							' prevent an infinite loop
							'
							If (Not Me.isProcessingEditorValueChanged) Then
								Me.Editor.Value = Me.editorValue
							End If
						End If

						' Dirty and verify any child elements
						'
						If Not Me.UIElement Is Nothing Then
							Me.UIElement.DirtyChildElements(True)
							Me.UIElement.VerifyChildElements(True)
						End If

						Me.NotifyPropChange(PropertyID.Value)
					End If
				End If
			End Set
		End Property


		''' <summary>
		''' Gets/sets the lowest value that can be entered in the UltraNumericEditor.
		''' </summary>
		<LocalizedCategory("LC_Behavior"), _
		 LocalizedDescription("LD_UltraNumericEditor_P_MinValue"), _
		 TypeConverter(GetType(StringConverter))> _
		Public Property MinValue() As Object
			Get
				Return Me.controlMinValue
			End Get

			Set(ByVal Value As Object)
				' This is a reference comparison, so a boxed number equal to the current bound is
				' still treated as a change and raises the notification.
				If Not Value Is Me.controlMinValue Then
					If TypeOf Value Is String Then
						Dim intVal As Object
						' The bound is converted using the NumericType in effect now. A later
						' change of NumericType does not reconvert a bound that is already stored.
						If Me.ConvertStringToNumericValue(TryCast(Value, String), intVal) Then
							Value = intVal
						Else
							Throw New InvalidCastException(SR.GetString("LER_Exception_2", Value.GetType().ToString()))
						End If
					End If
					Me.controlMinValue = Value
					Me.NotifyPropChange(PropertyID.MinValue)
				End If
			End Set
		End Property

		''' <summary>
		''' Gets/sets the highest value that can be entered in the UltraNumericEditor.
		''' </summary>
		<LocalizedCategory("LC_Behavior"), _
		 LocalizedDescription("LD_UltraNumericEditor_P_MaxValue"), _
		 TypeConverter(GetType(StringConverter))> _
		 Public Property MaxValue() As Object
			Get
				Return Me.controlMaxValue
			End Get

			Set(ByVal Value As Object)
				' This is a reference comparison, as in MinValue, so an equal boxed number still
				' notifies.
				If Not Value Is Me.controlMaxValue Then
					If TypeOf Value Is String Then
						Dim intVal As Object
						' As with MinValue, the parse follows the current NumericType.
						If Me.ConvertStringToNumericValue(TryCast(Value, String), intVal) Then
							Value = intVal
						Else
							Throw New InvalidCastException(SR.GetString("LER_Exception_3", Value.GetType().ToString()))
						End If
					End If

					Me.controlMaxValue = Value
					Me.NotifyPropChange(PropertyID.MaxValue)
				End If
			End Set
		End Property

		''' <summary>
		''' Allows the value of the UltraNumericEditor to be set to the DBNull value.
		''' </summary>
		<LocalizedCategory("LC_Behavior"), _
		 LocalizedDescription("LD_UltraNumericEditor_P_Nullable"), _
		 RefreshProperties(RefreshProperties.Repaint)> _
		Public Property Nullable() As Boolean
			Get
				Return Me._nullable
			End Get

			Set(ByVal Value As Boolean)
				If Value <> Me._nullable Then
					Me._nullable = Value

					If Me._nullable = False Then
						' if fixing the control to not allow null values,
						' and the control currently has a null value assigned
						' then initialize the control
						If Me.editorValue Is Nothing OrElse Me.editorValue Is System.DBNull.Value Then

							If Me.IsValueWithinMinMaxRange(0) Then
								' This goes through the Value setter, so the range check and
								' ValueChanged both apply.
								Me.Value = 0
							Else
								Me.Value = Me.MinValue
							End If
						End If
					End If

					Me.mainElement.DirtyChildElements(True)

					Me.NotifyPropChange(PropertyID.Nullable)
				End If
			End Set
		End Property

		''' <summary>
		''' Gets/sets the text to display in the UltraNumericEditor when the Value is set to null.
		''' </summary>
		<LocalizedCategory("LC_Appearance"), _
		 LocalizedDescription("LD_UltraNumericEditor_P_NullText")> _
		Public Property NullText() As String
			Get
				Return _nullText
			End Get
			Set(ByVal Value As String)
				If Not String.Equals(Value, Me._nullText) Then
					Me._nullText = Value
					Me.NotifyPropChange(PropertyID.NullText)
				End If
			End Set
		End Property

		''' <summary>
		''' Resets the NumericType property to its default value.
		''' </summary>
		<EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
		Public Sub ResetNumericType()
			' The field is written directly, so no mask validation and no property-change
			' notification take place.
			Me._numericType = NumericType.Integer
			Me.mainElement.DirtyChildElements()
		End Sub

		''' <summary>
		''' Resets the Value property to its default value.
		''' </summary>
		<EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
		Public Sub ResetValue()

			' Setting the field directly skips the range check and does not raise ValueChanged.
			Me.editorValue = 0

			Me.mainElement.DirtyChildElements()

		End Sub

		''' <summary>
		''' Resets the MinValue property to its default value.
		''' </summary>
		''' <remarks>
		''' <para>Resets the MinValue property to its default value (Int32.MinValue).</para>
		''' </remarks>
		<EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
		Public Sub ResetMinValue()
			Me.controlMinValue = defaultMinValue
			Me.mainElement.DirtyChildElements()
		End Sub

		''' <summary>
		''' Resets the MaxValue property to its default value.
		''' </summary>
		''' <remarks>
		''' <para>Resets the MaxValue property to its default value (Int32.MaxValue).</para>
		''' </remarks>
		<EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
		Public Sub ResetMaxValue()
			Me.controlMaxValue = defaultMaxValue
			Me.mainElement.DirtyChildElements()
		End Sub

		''' <summary>
		''' Resets the Nullable property to its default value.
		''' </summary>
		<EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
		Public Sub ResetNullable()
			Me._nullable = False
			Me.mainElement.DirtyChildElements()
		End Sub

		''' <summary>
		''' Resets the NullText property to its default value.
		''' </summary>
		''' <remarks>
		''' <para class="body">Resets the NullText property to its default value (string.Empty).</para>
		''' </remarks>
		<EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
		Public Sub ResetNullText()
			Me._nullText = String.Empty
			Me.mainElement.DirtyChildElements()
		End Sub

		''' <summary>
		''' Indicates whether the NumericType property should be persisted.
		''' </summary>
		''' <returns>A boolean indicating whether the property value has changed from its default.</returns>
		Protected Function ShouldSerializeNumericType() As Boolean
			Return Me._numericType <> NumericType.Integer
		End Function

		''' <summary>
		''' Indicates whether the Value property should be persisted.
		''' </summary>
		''' <returns>A boolean indicating whether the property value has changed from its default.</returns>
		Protected Function ShouldSerializeValue() As Boolean
			' A null value is always persisted, because the default value is 0 and not null.
			If Me.editorValue Is Nothing OrElse Me.editorValue Is DBNull.Value Then
				Return True
			End If

			Dim val1 As Double = System.Convert.ToDouble(Me.editorValue, Me.FormatProvider)
			If Me.NumericType = Win.UltraWinEditors.NumericType.Integer Then
				Return System.Convert.ToInt32(val1) <> 0
			ElseIf Me.NumericType = Win.UltraWinEditors.NumericType.[Double] Then
				Dim val2 As Double = System.Convert.ToDouble(0, Me.FormatProvider)
				Return val1 <> val2
			Else
				Return True
			End If
		End Function

		''' <summary>
		''' Indicates whether the MinValue property should be persisted.
		''' </summary>
		''' <returns>A boolean indicating whether the property value has changed from its default.</returns>
		Protected Function ShouldSerializeMinValue() As Boolean
			Dim val1 As Double = System.Convert.ToDouble(Me.controlMinValue, Me.FormatProvider)
			If Me.NumericType = Win.UltraWinEditors.NumericType.Integer Then
				Return System.Convert.ToInt32(val1) <> defaultMinValue
			ElseIf Me.NumericType = Win.UltraWinEditors.NumericType.[Double] Then
				Dim val2 As Double = System.Convert.ToDouble(defaultMinValue, Me.FormatProvider)
				Return val1 <> val2
			Else
				Return True
			End If
		End Function

		''' <summary>
		''' Indicates whether the MaxValue property should be persisted.
		''' </summary>
		''' <returns>A boolean indicating whether the property value has changed from its default.</returns>
		Protected Function ShouldSerializeMaxValue() As Boolean
			Dim val1 As Double = System.Convert.ToDouble(Me.controlMaxValue, Me.FormatProvider)
			If Me.NumericType = Win.UltraWinEditors.NumericType.Integer Then
				Return System.Convert.ToInt32(val1) <> defaultMaxValue
			ElseIf Me.NumericType = Win.UltraWinEditors.NumericType.[Double] Then
				Dim val2 As Double = System.Convert.ToDouble(defaultMaxValue, Me.FormatProvider)
				Return val1 <> val2
			Else
				Return True
			End If
		End Function

		''' <summary>
		''' Indicates whether the NullText property should be persisted.
		''' </summary>
		''' <returns>A boolean indicating whether the property value has changed from its default.</returns>
		Protected Function ShouldSerializeNullText() As Boolean
			Return Not String.Equals(Me._nullText, String.Empty)
		End Function

		Protected Friend Overrides Function ConvertStringToNumericValue(ByVal stringVal As String, ByRef objectValue As Object) As Boolean

			Dim convertedVal As Object

			If Not Me.FormatProvider Is Nothing Then
				' Double.Parse throws on text it cannot parse, so bad input leaves this method by
				' exception rather than by a False return.
				convertedVal = Double.Parse(stringVal, Me.FormatProvider)
			Else
				convertedVal = Double.Parse(stringVal)
			End If

			If convertedVal Is Nothing Then
				Return False
			End If

			' For Integer, ChangeType rounds half to even, e.g. "2.5" gives 2 and "3.5" gives 4. A
			' number outside the Int32 range throws OverflowException.
			If Me.NumericType = Win.UltraWinEditors.NumericType.Integer Then
				convertedVal = System.Convert.ChangeType(convertedVal, GetType(Integer))
			End If

			If convertedVal Is Nothing Then
				Return False
			End If

			objectValue = convertedVal

			Return True
		End Function

		Protected Friend Overrides Function IsValueWithinMinMaxRange(ByVal val As Object) As Boolean
			' Null and DBNull always count as in range, so Nullable must be checked separately.
			If val Is Nothing OrElse val Is DBNull.Value Then
				Return True
			End If
			' When a DataFilter is set, values that are not Integer or Double skip the range check
			' entirely.
			If Not Me.DataFilter Is Nothing AndAlso (val.GetType() IsNot GetType(Integer) AndAlso val.GetType() IsNot GetType(Double)) Then
				Return True
			End If

			Dim dMinVal As Double = System.Convert.ToDouble(Me.InternalMinValue, Me.FormatProvider)
			Dim dMaxVal As Double = System.Convert.ToDouble(Me.InternalMaxValue, Me.FormatProvider)
			Dim dVal As Double = System.Convert.ToDouble(val, Me.FormatProvider)

			Dim d1 As System.IComparable = dMinVal
			Dim d2 As System.IComparable = dMaxVal
			Dim d3 As System.IComparable = dVal

			If d1 Is Nothing AndAlso d2 Is Nothing Then
				Return True
			Else
				' Both bounds are inclusive; e.g. with a range of 0..10, the value 10 passes and
				' 10.5 fails.
				If d3.CompareTo(d1) >= 0 AndAlso d3.CompareTo(d2) <= 0 Then
					Return True
				Else
					Return False
				End If
			End If
		End Function

		Protected Friend Overrides Sub CreateEmbeddableEditorOwner()
			Me.embeddableOwner = New NumericEditorOwner(Me)
		End Sub


		Friend Function CompareValues(ByVal arg1 As Object, ByVal arg2 As Object) As Integer

			' If either argument is not IComparable, the function returns Nothing, which converts
			' to 0 for an Integer result, so the pair reports as equal.
			Dim c1 As System.IComparable = TryCast(arg1, System.IComparable)
			Dim c2 As System.IComparable = TryCast(arg2, System.IComparable)
			If c1 Is Nothing OrElse c2 Is Nothing Then
				Return Nothing
			End If

			Return c1.CompareTo(c2)

		End Function

		Protected Friend Overrides ReadOnly Property Owner() As NumericEditorOwnerBase
			Get
				' The owner is created on first use if CreateEmbeddableEditorOwner has not run
				' yet.
				If Me.embeddableOwner Is Nothing Then
					Me.embeddableOwner = New NumericEditorOwner(Me)
				End If

				Return Me.embeddableOwner
			End Get
		End Property

		Protected Friend Overrides Property InternalValue() As Object
			Get
				' This routes through the public Value property, so the type conversion and range
				' rules above apply to the base class as well.
				Return Me.Value
			End Get
			Set(ByVal value As Object)
				Me.Value = value
			End Set
		End Property

		Protected Friend Overrides ReadOnly Property InternalMinValue() As Object
			Get
				Return Me.MinValue
			End Get
		End Property

		Protected Friend Overrides ReadOnly Property InternalMaxValue() As Object
			Get
				Return Me.MaxValue
			End Get
		End Property

#End Region	' Properties

#Region "Hidden Properties"

		''' <summary>
		''' Hidden. Allows the user to display an About Box that gives information about the 
		''' control. 
		''' </summary>
		''' <remarks><para>The About property displays information about the control in a dialog 
		''' box.</para></remarks>
		<LocalizedCategory("LC_Design"), _
		 DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
		 DesignOnly(True), EditorBrowsable(EditorBrowsableState.Never), _
		 Editor(GetType(AboutDialogEditor), GetType(System.Drawing.Design.UITypeEditor)), _
		 ParenthesizePropertyName(True), _
		 LocalizedDescription("LD_UltraNumericEditor_P_About")> _
		Public ReadOnly Property About() As Object
			Get
				Return Nothing
			End Get
		End Property

#End Region	  ' Hidden Properties

#Region "IUltraLicensedComponent Implementation"

		''' <summary>
		''' This is Nothing when license validation hit a FileNotFoundException in the constructor.
		''' </summary>
		Private ReadOnly Property InfragisticsShared_IUltraLicensedComponent_License() As Infragistics.Shared.UltraLicense Implements Infragistics.Shared.IUltraLicensedComponent.License
			Get
				Return Me.license
			End Get
		End Property

#End Region	  ' IUltraLicensedComponent Implementation

#Region "EditorWithMask abstract method overrides"

		' Now overridden in the ultra classes
		'
		Protected Friend Overrides Function GetNullable() As Boolean
			Return Me.Nullable
		End Function

		' Now overridden in the ultra classes
		'
		Protected Friend Overrides Function GetNullText() As String
			Return Me.NullText
		End Function

		' Now overridden in the ultra classes
		'
		Protected Friend Overrides Function GetValue() As Object
			Return Me.Value
		End Function

#End Region	 ' EditorWithMask abstract method overrides

#Region "IEditType Interface"

		Private ReadOnly Property EditType() As System.Type Implements IEditType.EditType
			Get
				' Every NumericType other than Double maps to Integer.
				If Me.NumericType = NumericType.Double Then
					Return GetType(Double)
				Else
					Return GetType(Integer)
				End If
			End Get
		End Property

#End Region  ' IEditType Interface

	End Class

#Region "NumericEditorOwner object"

	Public Class NumericEditorOwner
		Inherits NumericEditorOwnerBase

		Public Sub New(ByVal control As UltraNumericEditor)
			' The base constructor has to be called first, so the null check can only run after
			' MyBase.New has received the argument.
			MyBase.New(control)

			If control Is Nothing Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_3"))
			End If
			Me.control = control
		End Sub

		Public Overrides Function GetDataType(ByVal ownerContext As Object) As System.Type
			Dim numericEditor As UltraNumericEditor = TryCast(Me.control, UltraNumericEditor)

			' Any NumericType other than Integer or Double falls back to Integer, which matches
			' EditType on the control.
			If numericEditor.NumericType = Win.UltraWinEditors.NumericType.Integer Then
				Return GetType(Integer)
			ElseIf numericEditor.NumericType = Win.UltraWinEditors.NumericType.Double Then
				Return GetType(Double)
			Else
				Return GetType(Integer)
			End If
		End Function

		Public Overrides Function GetImageList(ByVal ownerContext As Object) As System.Windows.Forms.ImageList
			Return Me.control.ImageList
		End Function

		Public Overrides Function IsNullable(ByVal ownerContext As Object) As Boolean
			Dim numericEditor As UltraNumericEditor = TryCast(Me.control, UltraNumericEditor)

			' A control that is not an UltraNumericEditor falls back to the base behavior.
			If numericEditor Is Nothing Then
				Return MyBase.IsNullable(ownerContext)
			End If

			Return numericEditor.Nullable
		End Function

		Public Overrides Function GetNullText(ByVal ownerContext As Object, ByRef nullText As String) As Boolean
			Dim numericEditor As UltraNumericEditor = TryCast(Me.control, UltraNumericEditor)

			If numericEditor Is Nothing Then
				Return MyBase.GetNullText(ownerContext, nullText)
			End If

			nullText = numericEditor.NullText

			' Returning True tells the caller that nullText was supplied, even when it is an empty
			' string.
			Return True
		End Function

	End Class

#End Region	' NumericEditorOwner object

#Region "UltraNumericEditorUIElement Class"

	''' <summary>
	''' Main UI element of the numeric editor controls.
	''' </summary>
	Public Class UltraNumericEditorUIElement
		Inherits ControlUIElementBase

		Private mouseOver As Boolean = False

		Public Sub New(ByVal ultraNumericEditor As UltraNumericEditorBase)
			MyBase.New(ultraNumericEditor, CType(ultraNumericEditor, IUltraControl))
		End Sub

		Protected Overrides Sub PositionChildElements()
			Dim numericEditor As UltraNumericEditorBase = TryCast(Me.Control, UltraNumericEditorBase)

			' The spin button display style is reset before the editor element is built, so the
			' new element uses the current style.
			numericEditor.ResetEditorSpinButtonDisplayStyle()

			' The old children are detached, and the existing editor element is pulled out of them
			' so that GetEmbeddableElement can reuse it instead of creating a new one.
			Dim oldElements As UIElementsCollection = Me.childElementsCollection
			If Not Me.childElementsCollection Is Nothing Then
				Me.childElementsCollection = Nothing
			End If

			Dim existingElement As EditorWithMaskEmbeddableUIElement = CType(UIElement.ExtractExistingElement(oldElements, GetType(EditorWithMaskEmbeddableUIElement), True), EditorWithMaskEmbeddableUIElement)

			Dim editorElement As EditorWithMaskEmbeddableUIElement = TryCast(numericEditor.Editor.GetEmbeddableElement(Me, numericEditor.Owner, numericEditor, True, False, True, existingElement), EditorWithMaskEmbeddableUIElement)

			' The editor element is the only child and fills the whole area inside the borders.
			editorElement.Rect = Me.RectInsideBorders
			Me.ChildElements.Add(editorElement)
		End Sub

		Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			Dim numericEditor As UltraNumericEditorBase = CType(Me.Control, UltraNumericEditorBase)

			numericEditor.ResolveAppearance(appearance, requestedProps)
		End Sub

		Protected Overrides Function OnPreMouseDown(ByRef msgInfo As MouseMessageInfo) As Boolean
			Dim editorElement As EditorWithMaskEmbeddableUIElement = TryCast(Me.GetDescendant(GetType(EditorWithMaskEmbeddableUIElement)), EditorWithMaskEmbeddableUIElement)

			' A mouse down on a control that is not yet editing puts the editor into edit mode and
			' tells the owner.
			If Not editorElement Is Nothing AndAlso Not editorElement.Editor.IsInEditMode Then
				editorElement.Editor.EnterEditMode(editorElement)
				editorElement.Owner.OnEnterEditor(editorElement.Editor)
			End If

			' Returning False lets the normal mouse-down processing go on after edit mode has been
			' entered.
			Return False
		End Function

		Protected Overrides Sub OnMouseEnter()
			Dim numericEditor As UltraNumericEditorBase = TryCast(Me.Control, UltraNumericEditorBase)

			Me.mouseOver = True

			' Child elements are rebuilt on hover only when spin buttons depend on hover, or when
			' the control is always in edit mode.
			If numericEditor.SpinButtonDisplayStyle = ButtonDisplayStyle.OnMouseEnter OrElse numericEditor.AlwaysInEditMode Then
				Me.DirtyChildElements()
			End If

			MyBase.OnMouseEnter()
		End Sub

		Protected Overrides Sub OnMouseLeave()
			Dim numericEditor As UltraNumericEditorBase = TryCast(Me.Control, UltraNumericEditorBase)

			Me.mouseOver = False

			If numericEditor.SpinButtonDisplayStyle = ButtonDisplayStyle.OnMouseEnter OrElse numericEditor.AlwaysInEditMode Then
				Me.DirtyChildElements()
			End If

			MyBase.OnMouseLeave()
		End Sub

		Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
			Get
				Return UIElementBorderStyle.None
			End Get
		End Property

		Public Overrides ReadOnly Property BorderSides() As System.Windows.Forms.Border3DSide
			Get
				Return System.Windows.Forms.Border3DSide.All
			End Get
		End Property

		Friend ReadOnly Property IsMouseOverElement() As Boolean
			Get
				Dim isHotTracking As Boolean = False

				If Not Me.EmbeddableElement Is Nothing Then
					isHotTracking = Me.EmbeddableElement.IsHotTracking
				End If

				' The element counts as hovered if the mouse is over it or if the embedded editor
				' element reports hot tracking.
				Return Me.mouseOver OrElse isHotTracking
			End Get
		End Property

		Friend ReadOnly Property EmbeddableElement() As EmbeddableUIElementBase
			Get
				Return TryCast(Me.GetDescendant(GetType(EmbeddableUIElementBase)), EmbeddableUIElementBase)
			End Get
		End Property

	End Class

#End Region	' UltraNumericEditorUIElement Class

#Region "UltraNumericEditorDesigner Class"

	''' <summary>
	''' Designer for the numeric editor controls.
	''' </summary>
	Public Class UltraNumericEditorDesigner
		Inherits UltraControlDesigner

		''' <summary>
		''' Returns the SelectionRules for the associated control
		''' </summary>
		Public Overrides ReadOnly Property SelectionRules() As System.Windows.Forms.Design.SelectionRules
			Get
				Dim updn As UltraNumericEditorBase = TryCast(Me.Control, UltraNumericEditorBase)

				' With AutoSize on, the control sets its own height, so only horizontal resizing
				' is offered in the designer.
				If Not updn Is Nothing AndAlso updn.AutoSize Then
					Return MyBase.SelectionRules And Not System.Windows.Forms.Design.SelectionRules.TopSizeable And Not System.Windows.Forms.Design.SelectionRules.BottomSizeable
				End If

				Return MyBase.SelectionRules
			End Get
		End Property

	End Class

#End Region	' UltraNumericEditorDesigner Class

End Namespace

#End If
