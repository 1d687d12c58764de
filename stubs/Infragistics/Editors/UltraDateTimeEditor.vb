' Stand-in for the control vendor's UltraDateTimeEditor (Infragistics.Win.UltraWinEditors), which is not in the code
' base (its owner, element and designer are in Infragistics' UltraDateTimeEditor.vb). A date editor control: a
' DateTimeEditor edits its value under a date mask, between MinDate and MaxDate, with a drop-down calendar.
' Written from the callers in Infragistics.
Imports System.ComponentModel
Imports System.Globalization
Imports Infragistics.Win.UltraWinMaskedEdit

Namespace Infragistics.Win.UltraWinEditors

    <Designer(GetType(UltraDateTimeEditorDesigner))> _
    Public Class UltraDateTimeEditor
        Inherits EditorButtonControlBase

        Private _editor As DateTimeEditor
        Private _owner As DateTimeEditorOwner
        Private _element As UltraDateTimeEditorUIElement
        Private _value As Object = DateTime.Today
        Private _minDate As DateTime = New DateTime(1753, 1, 1)
        Private _maxDate As DateTime = New DateTime(9998, 12, 31)
        Private _nullable As Boolean = True
        Private _nullText As String = String.Empty
        Private _maskInput As String
        Private _formatString As String
        Private _formatProvider As IFormatProvider
        Private _promptChar As Char = "_"c
        Private _alwaysInEditMode As Boolean
        Private _readOnly As Boolean
        Private _displayStyle As EmbeddableElementDisplayStyle = EmbeddableElementDisplayStyle.Standard
        Private _borderStyle As UIElementBorderStyle = UIElementBorderStyle.Default
        Private _appearance As AppearanceBase

        Public Event ValueChanged As EventHandler

        Public Sub New()
            MyBase.New()
            Me.SetStyle(ControlStyles.Selectable, True)
        End Sub

        Public ReadOnly Property DateTimeEditor() As DateTimeEditor
            Get
                If Me._editor Is Nothing Then
                    Me._editor = New DateTimeEditor()
                    AddHandler Me._editor.ValueChanged, AddressOf Me.OnEditorValueChanged
                    Me.OnEditorCreated(Me._editor, True)
                End If
                Return Me._editor
            End Get
        End Property

        Public ReadOnly Property Owner() As DateTimeEditorOwner
            Get
                If Me._owner Is Nothing Then Me._owner = New DateTimeEditorOwner(Me)
                Return Me._owner
            End Get
        End Property

        Protected Overrides ReadOnly Property InternalEditor() As EmbeddableEditorButtonBase
            Get
                Return Me.DateTimeEditor
            End Get
        End Property

        Protected Overrides ReadOnly Property HasInternalEditor() As Boolean
            Get
                Return Me._editor IsNot Nothing
            End Get
        End Property

        Protected Overrides ReadOnly Property ExternalEditor() As EmbeddableEditorButtonBase
            Get
                Return Nothing
            End Get
        End Property

        Protected Overrides ReadOnly Property HasExternalEditor() As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Overrides ReadOnly Property EditorOwner() As EmbeddableEditorOwnerBase
            Get
                Return Me.Owner
            End Get
        End Property

        Protected Overrides ReadOnly Property ControlUIElement() As ControlUIElementBase
            Get
                If Me._element Is Nothing Then Me._element = New UltraDateTimeEditorUIElement(Me)
                Return Me._element
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property UIElement() As UltraDateTimeEditorUIElement
            Get
                Return DirectCast(Me.ControlUIElement, UltraDateTimeEditorUIElement)
            End Get
        End Property

        ''' <summary>The date (Nothing when nullable and empty), kept between MinDate and MaxDate.</summary>
        <Bindable(True)> _
        Public Property Value() As Object
            Get
                Return Me._value
            End Get
            Set(ByVal value As Object)
                If TypeOf value Is DBNull Then value = Nothing
                If value Is Nothing AndAlso Not Me._nullable Then Throw New ArgumentNullException("value")
                If value IsNot Nothing Then
                    Dim d As DateTime = Convert.ToDateTime(value, If(Me._formatProvider, CultureInfo.CurrentCulture))
                    If d < Me._minDate OrElse d > Me._maxDate Then Throw New ArgumentOutOfRangeException("value")
                    value = d
                End If
                If Object.Equals(value, Me._value) Then Return
                Me._value = value
                If Me._editor IsNot Nothing AndAlso Me._editor.IsInEditMode Then Me._editor.Value = value
                Me.ControlUIElement.DirtyChildElements()
                RaiseEvent ValueChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Private Sub OnEditorValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            If Not Me._editor.IsInEditMode OrElse Me._editor.IsEnteringEditMode OrElse Not Me._editor.IsValid Then Return
            Dim v As Object = Me._editor.Value
            If TypeOf v Is DBNull Then v = Nothing
            If v Is Nothing AndAlso Not Me._nullable Then Return
            If v IsNot Nothing AndAlso (CDate(v) < Me._minDate OrElse CDate(v) > Me._maxDate) Then Return
            If Object.Equals(v, Me._value) Then Return
            Me._value = v
            RaiseEvent ValueChanged(Me, EventArgs.Empty)
        End Sub

        Private _dropDownButtonDisplayStyle As ButtonDisplayStyle = ButtonDisplayStyle.Always
        Private _spinButtonDisplayStyle As ButtonDisplayStyle = ButtonDisplayStyle.Never

        Public Property DropDownButtonDisplayStyle() As ButtonDisplayStyle
            Get
                Return Me._dropDownButtonDisplayStyle
            End Get
            Set(ByVal value As ButtonDisplayStyle)
                Me._dropDownButtonDisplayStyle = value
                Me.ControlUIElement.DirtyChildElements()
            End Set
        End Property

        Public Property SpinButtonDisplayStyle() As ButtonDisplayStyle
            Get
                Return Me._spinButtonDisplayStyle
            End Get
            Set(ByVal value As ButtonDisplayStyle)
                Me._spinButtonDisplayStyle = value
            End Set
        End Property

        Friend ReadOnly Property IsDesignMode() As Boolean
            Get
                Return Me.DesignMode
            End Get
        End Property

        Public Property MinDate() As DateTime
            Get
                Return Me._minDate
            End Get
            Set(ByVal value As DateTime)
                Me._minDate = value
            End Set
        End Property

        Public Property MaxDate() As DateTime
            Get
                Return Me._maxDate
            End Get
            Set(ByVal value As DateTime)
                Me._maxDate = value
            End Set
        End Property

        Public Property Nullable() As Boolean
            Get
                Return Me._nullable
            End Get
            Set(ByVal value As Boolean)
                Me._nullable = value
            End Set
        End Property

        Public Property NullText() As String
            Get
                Return Me._nullText
            End Get
            Set(ByVal value As String)
                Me._nullText = If(value, String.Empty)
            End Set
        End Property

        Public Property MaskInput() As String
            Get
                Return Me._maskInput
            End Get
            Set(ByVal value As String)
                Me._maskInput = value
            End Set
        End Property

        Public Property FormatString() As String
            Get
                Return Me._formatString
            End Get
            Set(ByVal value As String)
                Me._formatString = value
            End Set
        End Property

        Public Property FormatProvider() As IFormatProvider
            Get
                Return Me._formatProvider
            End Get
            Set(ByVal value As IFormatProvider)
                Me._formatProvider = value
            End Set
        End Property

        Public Property PromptChar() As Char
            Get
                Return Me._promptChar
            End Get
            Set(ByVal value As Char)
                Me._promptChar = value
            End Set
        End Property

        Public ReadOnly Property MaskDataMode() As MaskMode
            Get
                Return MaskMode.Raw
            End Get
        End Property

        Public ReadOnly Property MaskDisplayMode() As MaskMode
            Get
                Return MaskMode.IncludeLiterals
            End Get
        End Property

        Public ReadOnly Property MaskClipMode() As MaskMode
            Get
                Return MaskMode.Raw
            End Get
        End Property

        Public Property AlwaysInEditMode() As Boolean
            Get
                Return Me._alwaysInEditMode
            End Get
            Set(ByVal value As Boolean)
                Me._alwaysInEditMode = value
            End Set
        End Property

        Public Property [ReadOnly]() As Boolean
            Get
                Return Me._readOnly
            End Get
            Set(ByVal value As Boolean)
                Me._readOnly = value
            End Set
        End Property

        Public Property DisplayStyle() As EmbeddableElementDisplayStyle
            Get
                Return Me._displayStyle
            End Get
            Set(ByVal value As EmbeddableElementDisplayStyle)
                Me._displayStyle = value
            End Set
        End Property

        Public Property BorderStyle() As UIElementBorderStyle
            Get
                Return Me._borderStyle
            End Get
            Set(ByVal value As UIElementBorderStyle)
                Me._borderStyle = value
            End Set
        End Property

        Friend ReadOnly Property BorderStyleResolved() As UIElementBorderStyle
            Get
                If Me._borderStyle = UIElementBorderStyle.Default Then Return UIElementBorderStyle.Inset
                Return Me._borderStyle
            End Get
        End Property

        Friend ReadOnly Property ButtonStyleResolved() As UIElementButtonStyle
            Get
                Return UIElementButtonStyle.Default
            End Get
        End Property

        Public Property Appearance() As AppearanceBase
            Get
                If Me._appearance Is Nothing Then Me._appearance = New Infragistics.Win.Appearance()
                Return Me._appearance
            End Get
            Set(ByVal value As AppearanceBase)
                Me._appearance = value
            End Set
        End Property

        ''' <summary>True when the control's BackColor was set (else the editor shows the window colour).</summary>
        Private Function IsBackColorSet() As Boolean
            Dim prop As PropertyDescriptor = TypeDescriptor.GetProperties(Me)("BackColor")
            Return prop IsNot Nothing AndAlso prop.ShouldSerializeValue(Me)
        End Function

        Friend Sub ResolveAppearance(ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If Me._appearance IsNot Nothing Then Me._appearance.MergeData(appData, requestedProps)
            If (requestedProps And AppearancePropFlags.BackColor) <> 0 AndAlso appData.BackColor.IsEmpty Then
                appData.BackColor = If(Not Me.Enabled, SystemColors.Control, If(Me.IsBackColorSet(), Me.BackColor, SystemColors.Window))
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            End If
            If (requestedProps And AppearancePropFlags.ForeColor) <> 0 AndAlso appData.ForeColor.IsEmpty Then
                appData.ForeColor = If(Me.Enabled, Me.ForeColor, SystemColors.GrayText)
                requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
            End If
        End Sub

        Friend Sub ResolveButtonAppearance(ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)
        End Sub

        Friend Sub ResolveDropDownAppearance(ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)
        End Sub

        Friend Function InternalIsInputKey(ByVal keyData As Keys) As Boolean
            Return Me.IsInputKey(keyData)
        End Function

        Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
            If Me._editor IsNot Nothing AndAlso Me._editor.IsInEditMode AndAlso Me._editor.IsInputKey(keyData) Then Return True
            Return MyBase.IsInputKey(keyData)
        End Function

        Protected Overrides ReadOnly Property DefaultSize() As Size
            Get
                Return New Size(144, 21)
            End Get
        End Property

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso Me._editor IsNot Nothing Then
                If Me._editor.IsInEditMode Then Me._editor.ExitEditMode(True, False)
                Me._editor.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace
