' Stand-in for the control vendor's UltraNumericEditorBase (Infragistics.Win.UltraWinEditors), which is not in the
' code base. The base of UltraNumericEditor and UltraCurrencyEditor: a masked editor control that keeps a numeric
' value (editorValue), shows and edits it through its EditorWithMask under its number mask, and takes the typed
' value back when the editor's value changes. Written from the callers in Infragistics.
Imports System.ComponentModel
Imports System.Globalization
Imports Infragistics.Win.UltraWinMaskedEdit

Namespace Infragistics.Win.UltraWinEditors

    Public MustInherit Class UltraNumericEditorBase
        Inherits UltraWinEditorMaskedControlBase
        Implements IProvidesEmbeddableEditor

        Protected Friend editorValue As Object
        Protected Friend isProcessingEditorValueChanged As Boolean
        Protected Friend embeddableOwner As NumericEditorOwnerBase
        Protected mainElement As ControlUIElementBase
        Private _editor As EditorWithMask
        Private _providedEditor As EditorWithMask
        Private _maskInput As String
        Private _formatString As String
        Private _formatProvider As IFormatProvider
        Private _promptChar As Char = "_"c
        Private _maskDataMode As MaskMode = MaskMode.Raw
        Private _maskDisplayMode As MaskMode = MaskMode.IncludeLiterals
        Private _maskClipMode As MaskMode = MaskMode.Raw
        Private _displayStyle As EmbeddableElementDisplayStyle = EmbeddableElementDisplayStyle.Standard
        Private _borderStyle As UIElementBorderStyle = UIElementBorderStyle.Default
        Private _buttonStyle As UIElementButtonStyle = UIElementButtonStyle.Default
        Private _appearance As AppearanceBase
        Private _buttonAppearance As AppearanceBase

        Public Event ValueChanged As EventHandler

        Protected Sub New()
            MyBase.New()
            Me.SetStyle(ControlStyles.Selectable, True)
            Me.mainElement = New UltraNumericEditorUIElement(Me)
        End Sub

#Region "Editor and owner"

        ''' <summary>The control's own masked editor.</summary>
        <Browsable(False)> _
        Public ReadOnly Property Editor() As EditorWithMask
            Get
                If Me._editor Is Nothing Then
                    Me._editor = New EditorWithMask()
                    AddHandler Me._editor.ValueChanged, AddressOf Me.OnValueChanged
                    AddHandler Me._editor.KeyDown, AddressOf Me.OnEditorKeyDown
                    Me.OnEditorCreated(Me._editor, True)
                End If
                Return Me._editor
            End Get
        End Property

        Protected Friend ReadOnly Property EditorWithMask() As EditorWithMask
            Get
                Return Me.Editor
            End Get
        End Property

        ''' <summary>The copy of the editor lent to other controls.</summary>
        Private ReadOnly Property ProvidedEditor() As EmbeddableEditorBase Implements IProvidesEmbeddableEditor.Editor
            Get
                If Me._providedEditor Is Nothing Then
                    Me._providedEditor = DirectCast(Me.Editor.Clone(Me.Owner), EditorWithMask)
                    Me.OnEditorCreated(Me._providedEditor, False)
                End If
                Return Me._providedEditor
            End Get
        End Property

        Protected Friend MustOverride ReadOnly Property Owner() As NumericEditorOwnerBase
        Protected Friend MustOverride Sub CreateEmbeddableEditorOwner()
        Protected Friend MustOverride ReadOnly Property InternalMinValue() As Object
        Protected Friend MustOverride ReadOnly Property InternalMaxValue() As Object

        ''' <summary>The value the owner shows; derived controls keep it in their own form.</summary>
        Protected Friend Overridable Property InternalValue() As Object
            Get
                Return Me.editorValue
            End Get
            Set(ByVal value As Object)
                Me.editorValue = value
            End Set
        End Property

        Protected Friend Overrides Function GetEditor() As EditorWithMask
            Return Me.Editor
        End Function

        Protected Friend Overrides Function GetOwner() As EmbeddableEditorOwnerBase
            Return Me.Owner
        End Function

        Protected Friend Overrides Function GetUIElement() As UIElement
            Return Me.ControlUIElement
        End Function

        <Browsable(False)> _
        Public ReadOnly Property UIElement() As ControlUIElementBase
            Get
                Return Me.ControlUIElement
            End Get
        End Property

        Protected Overrides ReadOnly Property ControlUIElement() As ControlUIElementBase
            Get
                If Me.mainElement Is Nothing Then Me.mainElement = New UltraNumericEditorUIElement(Me)
                Return Me.mainElement
            End Get
        End Property

        Protected Overrides ReadOnly Property HasInternalEditor() As Boolean
            Get
                Return Me._editor IsNot Nothing
            End Get
        End Property

        Protected Overrides ReadOnly Property ExternalEditor() As EmbeddableEditorButtonBase
            Get
                Return DirectCast(Me.ProvidedEditor, EditorWithMask)
            End Get
        End Property

        Protected Overrides ReadOnly Property HasExternalEditor() As Boolean
            Get
                Return Me._providedEditor IsNot Nothing
            End Get
        End Property

        Private _spinButtonDisplayStyle As ButtonDisplayStyle = ButtonDisplayStyle.Never

        ''' <summary>When the spin buttons show.</summary>
        Public Property SpinButtonDisplayStyle() As ButtonDisplayStyle
            Get
                Return Me._spinButtonDisplayStyle
            End Get
            Set(ByVal value As ButtonDisplayStyle)
                Me._spinButtonDisplayStyle = value
                If Me.mainElement IsNot Nothing Then Me.mainElement.DirtyChildElements()
            End Set
        End Property

        ''' <summary>The editor shows spin buttons unless the control's setting is Never.</summary>
        Friend Sub ResetEditorSpinButtonDisplayStyle()
            Me.Editor.SpinButtonDisplayStyle = If(Me._spinButtonDisplayStyle = ButtonDisplayStyle.Never, Infragistics.Win.SpinButtonDisplayStyle.None, Infragistics.Win.SpinButtonDisplayStyle.OnRight)
        End Sub

#End Region

#Region "Mask and format"

        ''' <summary>The input mask; the default number mask of the value type when none is set.</summary>
        Public Overridable Property MaskInput() As String
            Get
                If Me._maskInput Is Nothing Then
                    ' The default mask of the value type: a currency mask for decimal (currency) values.
                    Dim t As Type = DirectCast(Me, IEditType).EditType
                    If t Is GetType(Decimal) Then Return "{currency:-9.2}"
                    Return Me.Editor.GetMaskForType(t, TryCast(Me._formatProvider, CultureInfo))
                End If
                Return Me._maskInput
            End Get
            Set(ByVal value As String)
                Me._maskInput = value
                If Me.mainElement IsNot Nothing Then Me.mainElement.DirtyChildElements()
            End Set
        End Property

        Public Sub ResetMaskInput()
            Me._maskInput = Nothing
        End Sub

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

        Public Property MaskDataMode() As MaskMode
            Get
                Return Me._maskDataMode
            End Get
            Set(ByVal value As MaskMode)
                Me._maskDataMode = value
            End Set
        End Property

        Public Property MaskDisplayMode() As MaskMode
            Get
                Return Me._maskDisplayMode
            End Get
            Set(ByVal value As MaskMode)
                Me._maskDisplayMode = value
            End Set
        End Property

        Public Property MaskClipMode() As MaskMode
            Get
                Return Me._maskClipMode
            End Get
            Set(ByVal value As MaskMode)
                Me._maskClipMode = value
            End Set
        End Property

        Protected Friend Overrides Function GetMaskDisplayMode() As MaskMode
            Return Me._maskDisplayMode
        End Function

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
                If Me.mainElement IsNot Nothing Then Me.mainElement.DirtyChildElements()
            End Set
        End Property

        Friend ReadOnly Property BorderStyleResolved() As UIElementBorderStyle
            Get
                If Me._borderStyle = UIElementBorderStyle.Default Then Return UIElementBorderStyle.Inset
                Return Me._borderStyle
            End Get
        End Property

        Public Property ButtonStyle() As UIElementButtonStyle
            Get
                Return Me._buttonStyle
            End Get
            Set(ByVal value As UIElementButtonStyle)
                Me._buttonStyle = value
            End Set
        End Property

        Friend ReadOnly Property ButtonStyleResolved() As UIElementButtonStyle
            Get
                Return Me._buttonStyle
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

        Public Property ButtonAppearance() As AppearanceBase
            Get
                If Me._buttonAppearance Is Nothing Then Me._buttonAppearance = New Infragistics.Win.Appearance()
                Return Me._buttonAppearance
            End Get
            Set(ByVal value As AppearanceBase)
                Me._buttonAppearance = value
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
            If Me._buttonAppearance IsNot Nothing Then Me._buttonAppearance.MergeData(appData, requestedProps)
        End Sub

#End Region

#Region "Value"

        ''' <summary>Text converts to the control's number type; False when it is no number.</summary>
        Protected Friend Overridable Function ConvertStringToNumericValue(ByVal stringVal As String, ByRef objectValue As Object) As Boolean
            Dim d As Decimal
            If Not Decimal.TryParse(stringVal, NumberStyles.Number, If(Me._formatProvider, CultureInfo.CurrentCulture), d) Then Return False
            objectValue = d
            Return True
        End Function

        ''' <summary>True when val lies between the control's minimum and maximum.</summary>
        Protected Friend Overridable Function IsValueWithinMinMaxRange(ByVal val As Object) As Boolean
            If val Is Nothing OrElse TypeOf val Is DBNull Then Return True
            Dim d As Decimal = Convert.ToDecimal(val, If(Me._formatProvider, CultureInfo.CurrentCulture))
            If Me.InternalMinValue IsNot Nothing AndAlso d < Convert.ToDecimal(Me.InternalMinValue, CultureInfo.InvariantCulture) Then Return False
            If Me.InternalMaxValue IsNot Nothing AndAlso d > Convert.ToDecimal(Me.InternalMaxValue, CultureInfo.InvariantCulture) Then Return False
            Return True
        End Function

        ''' <summary>The editor's value changed (typing): a valid value within range becomes the control's value.</summary>
        Protected Overridable Sub OnValueChanged(ByVal sender As Object, ByVal args As EventArgs)
            If Not Me.Editor.IsInEditMode OrElse Me.Editor.IsEnteringEditMode Then Return
            If Not Me.Editor.IsValid Then Return
            Dim value As Object = Me.Editor.Value
            If TypeOf value Is DBNull Then value = Nothing
            If Not Me.IsValueWithinMinMaxRange(value) Then Return
            Me.isProcessingEditorValueChanged = True
            Try
                Me.InternalValue = value
            Finally
                Me.isProcessingEditorValueChanged = False
            End Try
            Me.FireValueChanged(args)
        End Sub

        Protected Overridable Sub OnEditorKeyDown(ByVal sender As Object, ByVal args As KeyEventArgs)
            Me.OnKeyDown(args)
        End Sub

        Protected Friend Sub FireValueChanged(ByVal e As EventArgs)
            RaiseEvent ValueChanged(Me, e)
        End Sub

        Protected Friend Overrides Function GetNullable() As Boolean
            Return True
        End Function

        Protected Friend Overrides Function GetNullText() As String
            Return String.Empty
        End Function

        Protected Friend Overrides Function GetValue() As Object
            Return Me.InternalValue
        End Function

        Protected Friend Overrides Sub SetValue(ByVal newVal As Object)
            Me.InternalValue = newVal
        End Sub

#End Region

#Region "Edit mode and size"

        Friend Overrides Function EnterEditMode() As Boolean
            If Me.Editor.IsInEditMode Then Return True
            If Not Me.Enabled Then Return False
            Dim element As UIElement = Me.ControlUIElement
            element.VerifyChildElements(True)
            Dim editorElement As EmbeddableUIElementBase = TryCast(element.GetDescendant(GetType(EmbeddableUIElementBase)), EmbeddableUIElementBase)
            If editorElement Is Nothing Then Return False
            Return Me.Editor.EnterEditMode(editorElement)
        End Function

        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            MyBase.OnGotFocus(e)
            If Me.EnterEditMode() AndAlso Me.Editor.CanFocus Then Me.Editor.Focus()
        End Sub

        Protected Overrides Sub OnLeave(ByVal e As EventArgs)
            MyBase.OnLeave(e)
            If Me.Editor.IsInEditMode AndAlso Not Me.AlwaysInEditMode Then Me.Editor.ExitEditMode(True, True)
        End Sub

        ''' <summary>With AutoSize, the control is as high as its font needs.</summary>
        Protected Friend Overrides Sub AutoSizeControl()
            If Not Me.AutoSize Then Return
            Dim height As Integer = Me.Font.Height + 8
            If Me.Height <> height Then Me.Height = height
        End Sub

        Protected Overrides ReadOnly Property DefaultSize() As Size
            Get
                Return New Size(100, 21)
            End Get
        End Property

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Me._editor IsNot Nothing Then
                    If Me._editor.IsInEditMode Then Me._editor.ExitEditMode(True, False)
                    Me._editor.Dispose()
                End If
                If Me._providedEditor IsNot Nothing Then Me._providedEditor.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

#End Region

    End Class

End Namespace
