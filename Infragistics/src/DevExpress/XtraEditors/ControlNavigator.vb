Namespace DevExpress.XtraEditors
	''' <summary>
	''' A specialized navigator that is used to navigate and manipulate 
	'''     controls that implement DevExpress.XtraEditors.INavigatableControl.
	''' 
	''' </summary>
	<System.ComponentModel.ToolboxItem(True)> _
	Public Class ControlNavigator
		Inherits NavigatorBase
		Implements IGetNavigatableControl
		''' <summary>
		''' Initializes a new instance of the <see cref="ControlNavigator"/> class.
		''' </summary>
		Public Sub New()
		End Sub
		''' <summary>
		''' A ControlNavigatorButtons object that represents the navigator's buttons.
		''' 
		''' </summary>
		<System.ComponentModel.Description("Gets the navigator's buttons."), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
		Public Shadows ReadOnly Property Buttons() As ControlNavigatorButtons
			Get
				Return TryCast(ButtonsCore, ControlNavigatorButtons)
			End Get
		End Property
		Private _navigatableControl As INavigatableControl = Nothing
		''' <summary>
		''' Gets or sets the control which is navigated by the ControlNavigator.
		''' 
		''' </summary>
		''' <returns>
		''' An INavigatableControl that represents the current control for the ControlNavigator.
		''' </returns>
		<System.ComponentModel.Description("Gets or sets the control which is navigated by the ControlNavigator."), System.ComponentModel.DefaultValue(CStr(Nothing))> _
		Public Overridable Property NavigatableControl() As INavigatableControl
			Get
				Return Me._navigatableControl
			End Get
			Set(ByVal value As INavigatableControl)
				' Assigning the same control again does not register the navigator with it a
				' second time.
				If value Is Me.NavigatableControl Then
					Return
				End If
				' The old control drops this navigator before the field changes, and the new
				' control adds it afterwards. This keeps the navigator registered with at most one
				' control.
				If Me.NavigatableControl IsNot Nothing Then
					Me.NavigatableControl.RemoveNavigator(Me)
				End If
                _navigatableControl = value
				If Me.NavigatableControl IsNot Nothing Then
					Me.NavigatableControl.AddNavigator(Me)
				End If
			End Set
		End Property
		''' <summary>
		''' Creates the default buttons for the current ControlNavigator.
		''' 
		''' </summary>
		''' <returns>
		''' A NavigatorButtonsBase that contains the default buttons for the ControlNavigator.
    '''  
		''' </returns>
		Protected Overrides Function CreateButtons() As NavigatorButtonsBase
			Return New ControlNavigatorButtons(Me)
		End Function
		Protected Overrides ReadOnly Property RecordCount() As Integer
			Get
				If Me.NavigatableControl Is Nothing Then
					Return 0
				End If
				Return Me.NavigatableControl.RecordCount
			End Get
		End Property
		Protected Overrides ReadOnly Property CurrentRecordIndex() As Integer
			Get
				' The index is 1-based, and 0 means there is no control or no records. Example:
				' Position 2 gives 3.
				If Me.NavigatableControl Is Nothing OrElse Me.RecordCount <= 0 Then
					Return 0
				End If
				Return Me.NavigatableControl.Position + 1
			End Get
		End Property
		Private ReadOnly Property IDxGetNavigatableControl_Control() As INavigatableControl Implements IGetNavigatableControl.Control
			Get
				Return Me.NavigatableControl
			End Get
		End Property
	End Class
	''' <summary>
	''' Exception event arguments that also carry the navigator button whose action raised the
	''' exception.
	''' </summary>
	Public Class NavigatorExceptionEventArgs
		Inherits DevExpress.XtraEditors.Controls.ExceptionEventArgs
		Public Sub New(ByVal errorText As String, ByVal exception As System.Exception, ByVal button As NavigatorButton)
			' The short form uses the localized error caption and the DisplayError mode.
			Me.New(errorText, DevExpress.XtraEditors.Controls.Localizer.Active.GetLocalizedString(DevExpress.XtraEditors.Controls.StringId.CaptionError), exception, DevExpress.XtraEditors.Controls.ExceptionMode.DisplayError, button)
		End Sub
		Public Sub New(ByVal errorText As String, ByVal windowCaption As String, ByVal exception As System.Exception, ByVal exceptionMode As DevExpress.XtraEditors.Controls.ExceptionMode, ByVal button As NavigatorButton)
			MyBase.New(errorText, windowCaption, exception, exceptionMode)
			Me._button = button
		End Sub
		Private _button As NavigatorButton
		Public ReadOnly Property Button() As NavigatorButton
			Get
				Return Me._button
			End Get
		End Property
	End Class
End Namespace
