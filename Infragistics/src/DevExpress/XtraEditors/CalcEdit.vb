Imports System.Globalization
Imports System.ComponentModel
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Popup

Namespace DevExpress.XtraEditors
    ''' <summary>
    ''' Edits a Decimal through a calculator popup. Value reads EditValue through ConvertToDecimal
    ''' and writes it through ConvertFromDecimal. ParseEditorValue sends typed text through the same
    ''' pair, so overriding those two changes what type EditValue holds.
    ''' </summary>
    Public Class CalcEdit
        Inherits PopupBaseEdit

        Shared Sub New()
            ' All CalcEdit instances share one DecimalConverter.
            _dConverter = New DecimalConverter()
        End Sub
        Public Sub New()
            MyBase.New()
        End Sub
        <Description("Gets the current editor's class name.")> _
        Public Overrides ReadOnly Property EditorTypeName() As String
            Get
                Return "CalcEdit"
            End Get
        End Property

        ''' <summary>
        ''' Exposes the shared converter that ToDecimal uses for string input.
        ''' </summary>
        Protected Friend Shared ReadOnly Property DConverter() As DecimalConverter
            Get
                Return CalcEdit._dConverter
            End Get
        End Property

        Protected Friend Shared ReadOnly Property DecimalSeparator() As String
            Get
                ' Read from the current culture on every access, so it follows culture changes.
                Return NumberFormatInfo.CurrentInfo.NumberDecimalSeparator
            End Get
        End Property

        <Category("Properties"), Description("Gets a RepositoryItemCalcEdit object containing properties specific to the CalcEdit editor."), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public Shadows ReadOnly Property Properties() As RepositoryItemCalcEdit
            Get
                ' TryCast yields Nothing if the base item is another type. CanShowPopup and
                ' ParseEditorValue use the result without a check.
                Return TryCast(MyBase.Properties, RepositoryItemCalcEdit)
            End Get
        End Property

        ''' <summary>
        ''' Hidden from the designer, serialization and binding. Get and set pass straight to the
        ''' base.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False), Bindable(False)> _
        Public Overrides Property Text() As String
            Get
                Return MyBase.Text
            End Get
            Set(ByVal Value As String)
                MyBase.Text = Value
            End Set
        End Property

        Protected Overrides ReadOnly Property CanShowPopup() As Boolean
            Get
                ' A read-only editor never opens the calculator.
                Return MyBase.CanShowPopup AndAlso Not Properties.ReadOnly
            End Get
        End Property

        Protected Overrides ReadOnly Property IsNeedHideCursorOnPopup() As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Friend Overrides ReadOnly Property AllowPopupTabOut() As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Overrides Sub ParseEditorValue()
            ' Only values the user modified are parsed. The parse result is then normalized
            ' through ConvertToDecimal and ConvertFromDecimal.
            If Not IsModified Then
                Return
            End If
            ' e.Value can be of any type. ConvertToDecimal folds it to a Decimal, with 0 for
            ' anything it cannot convert, and the Value setter writes the result back to EditValue
            ' through ConvertFromDecimal.
            Dim e As ConvertEditValueEventArgs = Properties.DoParseEditValue(EditValue)
            Value = ConvertToDecimal(e.Value)
        End Sub

        ''' <summary>
        ''' Returns its argument unchanged, so EditValue holds a boxed Decimal. An override must
        ''' return something ConvertToDecimal can read back, or Value would not round-trip.
        ''' </summary>
        Protected Overridable Function ConvertFromDecimal(ByVal val As Decimal) As Object
            Return val
        End Function

        ''' <summary>
        ''' Default path into the shared ToDecimal rules.
        ''' </summary>
        Protected Overridable Function ConvertToDecimal(ByVal val As Object) As Decimal
            Return ToDecimal(val)
        End Function

        ''' <summary>
        ''' Nothing, unconvertible input and conversion failures all return 0, so a failure looks
        ''' the same as a real zero. For example, "abc" gives 0.
        ''' </summary>
        Protected Friend Shared Function ToDecimal(ByVal val As Object) As Decimal
            If val Is Nothing Then
                Return New Decimal(0)
            End If
            ' A boxed Decimal is unboxed as is, skipping the converter.
            If TypeOf val Is Decimal Then
                Return CType(val, Decimal)
            End If
            Try
                If TypeOf val Is String Then
                    ' Strings go through the shared DecimalConverter. Other types use
                    ' Convert.ChangeType, and any exception from either is swallowed.
                    Return CType(DConverter.ConvertFrom(val), Decimal)
                End If
                ' Other types convert directly, so the Integer 5 becomes 5. DBNull, or a Double
                ' such as 1E30 that is beyond the Decimal range, throws, and the empty Catch turns
                ' that into 0.
                Return CType(Convert.ChangeType(val, GetType(Decimal)), Decimal)
            Catch
            End Try
            Return New Decimal(0)
        End Function

        Protected Overrides Function CreatePopupForm() As PopupBaseForm
            ' The popup is built with a reference to this editor.
            Return New PopupCalcEditForm(Me)
        End Function

        Protected Friend Shadows ReadOnly Property PopupForm() As PopupCalcEditForm
            Get
                ' Nothing whenever the base popup is not a PopupCalcEditForm.
                Return TryCast(MyBase.PopupForm, PopupCalcEditForm)
            End Get
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Description("Gets or sets the editor's decimal value."), Category("Appearance")> _
        Public Overridable Property Value() As Decimal
            Get
                ' Never throws on a bad EditValue; it returns 0 instead.
                Return ConvertToDecimal(EditValue)
            End Get
            Set(ByVal Value As Decimal)
                ' Setting Value replaces EditValue with ConvertFromDecimal's result, so whatever
                ' type an override returns is stored there.
                EditValue = ConvertFromDecimal(Value)
            End Set
        End Property

        ''' <summary>
        ''' Hidden from the property grid. Value is the typed way to read and write it.
        ''' </summary>
        <Browsable(False)> _
        Public Overrides Property EditValue() As Object
            Get
                Return MyBase.EditValue
            End Get
            Set(ByVal Value As Object)
                MyBase.EditValue = Value
            End Set
        End Property

        ''' <summary>
        ''' Set once in the shared constructor before any instance exists, and never reassigned in
        ''' this class.
        ''' </summary>
        Private Shared _dConverter As DecimalConverter
    End Class
End Namespace
