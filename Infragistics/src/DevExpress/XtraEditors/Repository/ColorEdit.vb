' Holds the settings of the color editor and converts its values between the Color and
' ARGB-integer forms. RepositoryItemColorEdit stores alignment, display text kind, 16 custom
' colours and the storage mode, and raises OnPropertiesChanged when one of them changes. ColorEdit
' passes every value assigned to EditValue through ConvertToEditValue, so the stored type follows
' StoreColorAsInteger, while its Color property converts back through ConvertToColor. Typing in
' the edit box is kept disabled, and the colour is picked in a PopupColorEditForm.
Option Strict On
Option Explicit On 

Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Security.Permissions
Imports System.Windows.Forms

Imports DevExpress.Utils
Imports DevExpress.Utils.Calendar
Imports DevExpress.Utils.Drawing
Imports DevExpress.Utils.Drawing.Helpers
Imports DevExpress.Utils.ToolTip
Imports DevExpress.Utils.Serializing
Imports DevExpress.Utils.Text
Imports DevExpress.Utils.Win
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Calendar
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Popup
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.XtraEditors.Drawing
Imports DevExpress.XtraEditors.Registrator
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraEditors.Repository

    ''' <summary>
    ''' A repository item which represents the Color editor.
    ''' </summary>
    Public Class RepositoryItemColorEdit
        Inherits RepositoryItemPopupBase

        Private fColorAlignment As HorzAlignment
        Private fColorText As ColorText
        Private fCustomColors() As System.Drawing.Color
        Private fStoreColorAsInteger As Boolean = False
        Private fShowColorDialog As Boolean = True

        Public Sub New()
            fTextEditStyle = TextEditStyles.DisableTextEditor
            fColorAlignment = HorzAlignment.Near
            Me.fColorText = DevExpress.XtraEditors.Controls.ColorText.Native
            ' Sixteen slots, all Color.Empty, which is the state ShouldSerializeCustomColors
            ' treats as the default.
            fCustomColors = New System.Drawing.Color(15) {}
            For i As Integer = 0 To 15
                Me.fCustomColors(i) = System.Drawing.Color.Empty
            Next
        End Sub

        <EditorBrowsable(EditorBrowsableState.Never), Browsable(False), Obsolete("You should remove the 'Properties.' string from the call!"), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Overloads ReadOnly Property Properties() As RepositoryItemColorEdit
            Get
                ' Returns the item itself, so older code written as item.Properties.X still
                ' compiles, with an obsolete warning.
                Return Me
            End Get
        End Property

        <Browsable(False)> _
        Public Overrides ReadOnly Property EditorTypeName() As String
            Get
                Return "ColorEdit"
            End Get
        End Property

        <DefaultValue(TextEditStyles.DisableTextEditor), Description("Gets or sets the style in which text is displayed in the control's edit box.")> _
        Public Overrides Property TextEditStyle() As TextEditStyles
            Get
                Return MyBase.TextEditStyle
            End Get
            Set(ByVal value As TextEditStyles)
                ' Standard is coerced to DisableTextEditor, so setting it can never turn on free
                ' text entry.
                If value = TextEditStyles.Standard Then value = TextEditStyles.DisableTextEditor
                MyBase.TextEditStyle = value
            End Set
        End Property


        Protected Overridable Function ShouldSerializeCustomColors() As Boolean
            For i As Integer = 0 To CustomColors.Length - 1
                ' Serialized only if at least one slot holds a colour; an all-empty array is left
                ' out of designer code.
                If CustomColors(i) <> System.Drawing.Color.Empty Then Return True
            Next

            Return False
        End Function


        ''' <summary>
        ''' Gets or sets an array of user-defined colors to display in the Custom panel of the dropdown window.
        ''' </summary>
        <Description("Gets or sets an array of user-defined colors to display in the Custom panel of the dropdown window."), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public Property CustomColors() As System.Drawing.Color()
            Get
                Return Me.fCustomColors
            End Get
            Set(ByVal Value As System.Drawing.Color())
                ' Any array that is not exactly 16 long, including Nothing, is ignored without an
                ' error. The array is kept by reference, so later writes to it by the caller
                ' change the item without raising OnPropertiesChanged.
                If Value Is Nothing OrElse Value.Length <> 16 Then Exit Property
                If Me.CustomColors Is Value Then Exit Property
                Me.fCustomColors = Value
                OnPropertiesChanged()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets a value specifying the type of value returned by the ColorEdit.EditValue property.
        ''' </summary>
        <Description("Gets or sets a value specifying the type of value returned by the ColorEdit.EditValue property."), DefaultValue(False)> Public Overridable Property StoreColorAsInteger() As Boolean
            Get
                Return fStoreColorAsInteger
            End Get
            Set(ByVal Value As Boolean)
                ' This and the following setters skip OnPropertiesChanged when the value does not
                ' change.
                If Me.StoreColorAsInteger = Value Then Exit Property
                fStoreColorAsInteger = Value
                OnPropertiesChanged()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets whether the standard color dialog is displayed when an end user right-clicks on a custom color box within the dropdown window.
        ''' </summary>
        <Description("Gets or sets whether the standard color dialog is displayed when an end user right-clicks on a custom color box within the dropdown window."), DefaultValue(True)> _
         Public Overridable Property ShowColorDialog() As Boolean
            Get
                Return fShowColorDialog
            End Get
            Set(ByVal Value As Boolean)
                If Me.ShowColorDialog = Value Then Exit Property
                fShowColorDialog = Value
                OnPropertiesChanged()
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the value indicating the type of display text describing the selected color.
        ''' </summary>
        <DefaultValue(DevExpress.XtraEditors.Controls.ColorText.Native), Description("Gets or sets the value indicating the type of display text describing the selected color.")> _
        Public Property ColorText() As ColorText
            Get
                Return fColorText
            End Get
            Set(ByVal value As ColorText)
                If ColorText = value Then Exit Property
                fColorText = value
                OnPropertiesChanged()
            End Set
        End Property


        ''' <summary>
        ''' Specifies the alignment of the preview color box within the control's edit region.
        ''' </summary>
        <Description("Specifies the alignment of the preview color box within the control's edit region."), DefaultValue(HorzAlignment.Near)> Public Property ColorAlignment() As HorzAlignment
            Get
                Return Me.fColorAlignment
            End Get
            Set(ByVal Value As HorzAlignment)
                If Me.ColorAlignment = Value Then Exit Property
                Me.fColorAlignment = Value
                OnPropertiesChanged()
            End Set
        End Property

        <Browsable(False)> _
        Public Overrides ReadOnly Property DefaultAlignment() As HorzAlignment
            Get
                Return HorzAlignment.[Near]
            End Get
        End Property

        Protected Friend Overridable Function ConvertToColor(ByVal editValue As Object) As System.Drawing.Color
            ' An Integer is read as a packed ARGB value; any other type, including Nothing, DBNull
            ' and strings, becomes Color.Empty.
            If TypeOf editValue Is System.Drawing.Color Then Return CType(editValue, System.Drawing.Color)
            If TypeOf editValue Is Integer Then Return System.Drawing.Color.FromArgb(CType(editValue, Integer))
            Return System.Drawing.Color.Empty
        End Function

        Protected Friend Overridable Function ConvertToEditValue(ByVal val As Object) As Object
            ' In integer mode, integers pass through, colours are packed with ToArgb, and anything
            ' else becomes the packed form of Color.Empty. Otherwise every value becomes a Color.
            If StoreColorAsInteger Then
                If TypeOf val Is Integer Then Return val
                If TypeOf val Is System.Drawing.Color Then Return (CType(val, System.Drawing.Color)).ToArgb()
                Return System.Drawing.Color.Empty.ToArgb()
            End If
            Return ConvertToColor(val)
        End Function

        Public Overrides Sub Assign(ByVal item As RepositoryItem)
            Dim rItem As RepositoryItemColorEdit = TryCast(item, RepositoryItemColorEdit)
            ' BeginUpdate batches the change notifications; EndUpdate is in Finally so it still
            ' runs on the early exit when the source is not a color item.
            BeginUpdate()
            Try
                MyBase.Assign(item)
                If rItem Is Nothing Then Exit Sub
                fColorAlignment = rItem.ColorAlignment
                fColorText = rItem.ColorText
                ' Custom colours go through the property setter, so its length check applies and
                ' the source's array object is shared rather than copied.
                Me.CustomColors = rItem.CustomColors
                fStoreColorAsInteger = rItem.StoreColorAsInteger
                fShowColorDialog = rItem.ShowColorDialog
            Finally
                EndUpdate()
            End Try
        End Sub

        Protected Overrides Sub InitializePopupKeys()
            MyBase.InitializePopupKeys()
            ' Arrow keys, Enter, Tab and Ctrl+Tab are added to NeededKeys on top of the base popup
            ' keys.
            Me.NeededKeys(Keys.Left) = Keys.Left
            Me.NeededKeys(Keys.Right) = Keys.Right
            Me.NeededKeys(Keys.Up) = Keys.Up
            Me.NeededKeys(Keys.Down) = Keys.Down
            Me.NeededKeys(Keys.Enter) = Keys.Enter
            Me.NeededKeys(Keys.Tab) = Keys.Tab
            Me.NeededKeys(Keys.Control Or Keys.Tab) = Keys.Control Or Keys.Tab
        End Sub

        ''' <summary>
        ''' Returns a string that represents the specified color.
        ''' </summary>
        ''' <param name="format">Format information that defines, how the input value should be formatted.</param>
        ''' <param name="editValue">An object (typically Color) that should be represented as string.</param>
        ''' <returns>A string that represents the specified value.</returns>
        Protected Friend Overrides Function GetDisplayText(ByVal format As DevExpress.Utils.FormatInfo, ByVal editValue As Object) As String
            Dim e As ConvertEditValueEventArgs = DoFormatEditValue(editValue)

            ' A value that is not a Color after formatting is shown as text only if a handler
            ' marked it handled; Nothing and DBNull then give an empty string.
            If Not (TypeOf (e.Value) Is System.Drawing.Color) Then
                If e.Handled Then
                    If TypeOf e.Value Is String Then
                        Return CStr(e.Value)
                    ElseIf e.Value Is Nothing OrElse e.Value Is DBNull.Value Then
                        Return String.Empty
                    Else
                        Return e.Value.ToString()
                    End If
                Else
                    Return String.Empty
                End If
            End If

            Dim c As System.Drawing.Color = CType(e.Value, System.Drawing.Color)
            ' Native shows the packed ARGB integer in decimal; any other ColorText uses
            ' Color.ToString, which gives a name for named colours and the component values
            ' otherwise.
            If Me.ColorText = DevExpress.XtraEditors.Controls.ColorText.Native Then Return c.ToArgb().ToString()
            Return c.ToString()
        End Function

        Protected Overrides ReadOnly Property AllowFormatEditValue() As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Overrides ReadOnly Property AllowParseEditValue() As Boolean
            Get
                Return False
            End Get
        End Property
    End Class

End Namespace

Namespace DevExpress.XtraEditors
    ''' <summary>
    ''' Represents the Color Editor.
    ''' </summary>
    Public Class ColorEdit
        Inherits PopupBaseEdit

        Public Sub New()
            ' The editor starts with Color.Empty, and the old value matches it, so a new editor is
            ' not counted as changed.
            fEditValue = System.Drawing.Color.Empty
            fOldEditValue = fEditValue
        End Sub

        <Description("Gets the class name of the current editor.")> _
        Public Overrides ReadOnly Property EditorTypeName() As String
            Get
                Return "ColorEdit"
            End Get
        End Property

        <Category("Properties"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content), Description("Gets settings specific to the color editor.")> Public Shadows ReadOnly Property Properties() As RepositoryItemColorEdit
            Get
                Return TryCast(MyBase.Properties, RepositoryItemColorEdit)
            End Get
        End Property

        <BindableAttribute(False), Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Overrides Property Text() As String
            Get
                Return MyBase.Text
            End Get
            Set(ByVal Value As String)
                MyBase.Text = Value
            End Set
        End Property

        Private Function ShouldSerializeEditValue() As Boolean
            ' Values that are not a Color, such as the integer form, are always serialized; a
            ' Color is serialized only when it is not Empty.
            If Not (TypeOf EditValue Is System.Drawing.Color) Then Return True
            Return Me.Color <> System.Drawing.Color.Empty
        End Function

        <Browsable(False)> _
        Public Overrides Property EditValue() As Object
            Get
                Return MyBase.EditValue
            End Get
            Set(ByVal Value As Object)
                ' Every assignment is normalised, so with StoreColorAsInteger on, setting a Color
                ' stores its ARGB integer, and with it off, an integer becomes a Color.
                MyBase.EditValue = Properties.ConvertToEditValue(Value)
            End Set
        End Property

        <Description("Gets or sets the currently selected color."), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public Shadows Property Color() As System.Drawing.Color
            Get
                ' Works for either stored form, because ConvertToColor accepts both Color and
                ' Integer.
                Return Properties.ConvertToColor(EditValue)
            End Get
            Set(ByVal Value As System.Drawing.Color)
                EditValue = Value
            End Set
        End Property

        Protected Overrides Function CreatePopupForm() As PopupBaseForm
            Return New PopupColorEditForm(Me)
        End Function

        Protected Overrides Sub ParseEditorValue()
            ' Runs only after an edit; the parse handler's result is turned into a Color, and the
            ' EditValue setter then converts it to the configured storage type.
            If Not IsModified Then Exit Sub
            Dim e As ConvertEditValueEventArgs = Properties.DoParseEditValue(EditValue)
            EditValue = Properties.ConvertToColor(e.Value)
        End Sub

        Protected Friend Overrides ReadOnly Property AllowPopupTabOut() As Boolean
            Get
                ' False keeps Tab inside the open popup, matching the Tab keys registered in
                ' InitializePopupKeys.
                Return False
            End Get
        End Property

    End Class

End Namespace
