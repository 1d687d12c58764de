' Keeps six on/off flags that say which appearance values are to be applied: fore color, back
' color, border color, font, image and text options. Each property setter ignores a write of the
' same value. Otherwise it stores the flag and reports the property name with the old and new
' values through OnChanged. GetOptionValue reads a flag by that same name string. Assign copies
' every flag from another instance inside a BeginUpdate/EndUpdate pair. ResetOptions and Assign
' write the fields directly, so they raise no per-flag change notifications.
Namespace DevExpress.Utils
	Public Class AppearanceOptions
		Inherits DevExpress.Utils.Controls.BaseOptions
		Private _useForeColor As Boolean = False, _useBackColor As Boolean = False, _useImage As Boolean = False, _useFont As Boolean = False, _useBorderColor As Boolean = False, _useTextOptions As Boolean = False
		Public Sub New()
			ResetOptions()
		End Sub
		''' <summary>
		''' Runs from the constructor; because it is overridable, a derived class's override runs
		''' there as well.
		''' </summary>
		Protected Friend Overridable Sub ResetOptions()
			_useTextOptions = False
			_useBorderColor = False
			_useForeColor = False
			_useBackColor = False
			_useImage = False
			_useFont = False
		End Sub
		''' <summary>
		''' Reads through the properties rather than the fields, so overrides in a derived class are
		''' honored. The names match the strings the setters pass to OnChanged; for example,
		''' "UseFont" returns UseFont.
		''' </summary>
		Protected Friend Overridable Function GetOptionValue(ByVal name As String) As Boolean
			Select Case name
				Case "UseTextOptions"
					Return UseTextOptions
				Case "UseForeColor"
					Return UseForeColor
				Case "UseBorderColor"
					Return UseBorderColor
				Case "UseBackColor"
					Return UseBackColor
				Case "UseImage"
					Return UseImage
				Case "UseFont"
					Return UseFont
			End Select
			' Any name not listed above, including Nothing, ends here, and the name is passed as
			' the exception's parameter-name argument.
			Throw New ArgumentException("Wrong option name", name)
		End Function
		<System.ComponentModel.DefaultValue(False), DevExpress.Utils.Serializing.XtraSerializableProperty(), System.ComponentModel.Description("")> _
		Public Overridable Property UseForeColor() As Boolean
			Get
				Return _useForeColor
			End Get
			Set(ByVal value As Boolean)
				' The early return keeps repeated writes of the same value from raising a change
				' notification.
				If UseForeColor = value Then
					Return
				End If
				' oldValue is captured before the field changes so the event carries both states;
				' switching from False to True reports old False and new True.
				Dim oldValue As Boolean = UseForeColor
				_useForeColor = value
				OnChanged(New Controls.BaseOptionChangedEventArgs("UseForeColor", oldValue, UseForeColor))
			End Set
		End Property
		<System.ComponentModel.DefaultValue(False), DevExpress.Utils.Serializing.XtraSerializableProperty(), System.ComponentModel.Description("")> _
		Public Overridable Property UseTextOptions() As Boolean
			Get
				Return _useTextOptions
			End Get
			Set(ByVal value As Boolean)
				If UseTextOptions = value Then
					Return
				End If
				Dim oldValue As Boolean = UseTextOptions
				_useTextOptions = value
				OnChanged(New Controls.BaseOptionChangedEventArgs("UseTextOptions", oldValue, UseTextOptions))
			End Set
		End Property
		<DevExpress.Utils.Serializing.XtraSerializableProperty(), System.ComponentModel.DefaultValue(False), System.ComponentModel.Description("")> _
		Public Overridable Property UseBorderColor() As Boolean
			Get
				Return _useBorderColor
			End Get
			Set(ByVal value As Boolean)
				If UseBorderColor = value Then
					Return
				End If
				Dim oldValue As Boolean = UseBorderColor
				_useBorderColor = value
				OnChanged(New Controls.BaseOptionChangedEventArgs("UseBorderColor", oldValue, UseBorderColor))
			End Set
		End Property
		<DevExpress.Utils.Serializing.XtraSerializableProperty(), System.ComponentModel.DefaultValue(False), System.ComponentModel.Description("")> _
		Public Overridable Property UseBackColor() As Boolean
			Get
				Return _useBackColor
			End Get
			Set(ByVal value As Boolean)
				If UseBackColor = value Then
					Return
				End If
				Dim oldValue As Boolean = UseBackColor
				_useBackColor = value
				OnChanged(New Controls.BaseOptionChangedEventArgs("UseBackColor", oldValue, UseBackColor))
			End Set
		End Property
		<DevExpress.Utils.Serializing.XtraSerializableProperty(), System.ComponentModel.DefaultValue(False), System.ComponentModel.Description("")> _
		Public Overridable Property UseImage() As Boolean
			Get
				Return _useImage
			End Get
			Set(ByVal value As Boolean)
				If UseImage = value Then
					Return
				End If
				Dim oldValue As Boolean = UseImage
				_useImage = value
				OnChanged(New Controls.BaseOptionChangedEventArgs("UseImage", oldValue, UseImage))
			End Set
		End Property
		<DevExpress.Utils.Serializing.XtraSerializableProperty(), System.ComponentModel.DefaultValue(False), System.ComponentModel.Description("")> _
		Public Overridable Property UseFont() As Boolean
			Get
				Return _useFont
			End Get
			Set(ByVal value As Boolean)
				If UseFont = value Then
					Return
				End If
				Dim oldValue As Boolean = UseFont
				_useFont = value
				OnChanged(New Controls.BaseOptionChangedEventArgs("UseFont", oldValue, UseFont))
			End Set
		End Property
		''' <summary>
		''' Base options are assigned first. When the source is not an AppearanceOptions, the method
		''' returns after that and leaves the six flags untouched, and Finally still runs EndUpdate
		''' so the Begin and End calls stay paired.
		''' </summary>
		Public Overrides Sub Assign(ByVal options As Controls.BaseOptions)
			BeginUpdate()
			Try
				MyBase.Assign(options)
				Dim opt As AppearanceOptions = TryCast(options, AppearanceOptions)
				If opt Is Nothing Then
					Return
				End If
				Me._useForeColor = opt.UseForeColor
				Me._useBackColor = opt.UseBackColor
				Me._useTextOptions = opt.UseTextOptions
				Me._useFont = opt.UseFont
				Me._useImage = opt.UseImage
				Me._useBorderColor = opt.UseBorderColor
			Finally
				EndUpdate()
			End Try
		End Sub
	End Class
End Namespace
