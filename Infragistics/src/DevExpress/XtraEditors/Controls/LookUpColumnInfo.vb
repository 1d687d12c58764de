' Describes the columns shown in a lookup list and the collection that holds them, plus the event
' argument types, an exception and a keystroke helper used with them. LookUpColumnInfo keeps field
' name, caption, width, visibility, alignment and a FormatInfo behind FormatType and FormatString;
' SetFormatInfo derives format and alignment from a field's data type. LookUpColumnInfoCollection
' raises CollectionChanged for each add, remove or clear, except between BeginUpdate and the
' matching EndUpdate, where all changes become one Refresh. KeyPressHelper replays a typed
' character or backspace against a text, caret and selection without needing a real text box.
Imports System.ComponentModel
Imports DevExpress.Utils
Namespace DevExpress.XtraEditors.Controls

    <TypeConverter("DevExpress.XtraEditors.Design.LookUpColumnInfoTypeConverter, DevExpress.XtraEditors.Design")> _
    Public Class LookUpColumnInfo
        ''' <summary>
        ''' Protected and created once per column; FormatType and FormatString read and write
        ''' through it, and Assign copies into it rather than replacing the object.
        ''' </summary>
        Protected fFormat As FormatInfo = New FormatInfo()
        Private fWidth As Integer
        Private fFieldName As String
        Private fCaption As String
        Private fAlignment As HorzAlignment
        Private fVisible As Boolean

        ''' <summary>
        ''' Defaults reached through the chain: empty field name and caption, width 20, FormatType
        ''' None, empty format string, visible, alignment Default.
        ''' </summary>
        Public Sub New()
            Me.New(String.Empty)
        End Sub
        Public Sub New(<Localizable(True)> ByVal fieldName As String)
            Me.New(fieldName, 20)
        End Sub
        Public Sub New(<Localizable(True)> ByVal fieldName As String, ByVal width As Integer)
            Me.New(fieldName, String.Empty, width)
        End Sub
        ''' <summary>
        ''' Same as the (fieldName, caption, width) overload; only the argument order differs.
        ''' </summary>
        Public Sub New(<Localizable(True)> ByVal fieldName As String, ByVal width As Integer, ByVal caption As String)
            Me.New(fieldName, caption, width)
        End Sub
        Public Sub New(<Localizable(True)> ByVal fieldName As String, ByVal caption As String, ByVal width As Integer)
            Me.New(fieldName, caption, width, DevExpress.Utils.FormatType.None, String.Empty, True, HorzAlignment.Default)
        End Sub
        ''' <summary>
        ''' Fields are written directly, so neither the Width minimum of 5 nor the Nothing-to-empty
        ''' rule of Caption and FieldName applies here; a width of 2 is kept as 2.
        ''' </summary>
        Public Sub New(<Localizable(True)> ByVal fieldName As String, ByVal caption As String, ByVal width As Integer, ByVal formatType As DevExpress.Utils.FormatType, ByVal formatString As String, ByVal visible As Boolean, ByVal alignment As HorzAlignment)
            Me.fFormat.FormatType = formatType
            Me.fFormat.FormatString = formatString
            Me.fFieldName = fieldName
            Me.fWidth = width
            Me.fCaption = caption
            Me.fVisible = visible
            Me.fAlignment = alignment
        End Sub

        ''' <summary>
        ''' Copies every setting from source into this instance, with the format copied through
        ''' FormatInfo.Assign so this column keeps its own FormatInfo object. A Nothing source
        ''' throws.
        ''' </summary>
        Public Overridable Sub Assign(ByVal source As LookUpColumnInfo)
            Me.fFormat.Assign(source.fFormat)
            Me.fWidth = source.Width
            Me.fFieldName = source.FieldName
            Me.fCaption = source.Caption
            Me.fAlignment = source.Alignment
            Me.fVisible = source.Visible
        End Sub

        ''' <summary>
        ''' Derives format and alignment from a field's data type. All three values are reset first,
        ''' so a type matched by neither case ends with FormatType None, an empty pattern and Near
        ''' alignment.
        ''' </summary>
        Protected Friend Overridable Sub SetFormatInfo(ByVal aType As Type)
            Me.FormatType = DevExpress.Utils.FormatType.None
            Me.FormatString = String.Empty
            Me.Alignment = DevExpress.Utils.HorzAlignment.Near
            ' A Nothing type gives TypeCode.Empty and keeps the defaults; String, Char and Boolean
            ' keep them too.
            Select Case Type.GetTypeCode(aType)
                Case TypeCode.DateTime
                    Me.FormatType = DevExpress.Utils.FormatType.DateTime
                    ' Example: under a culture whose short date pattern is d/M/yyyy, a DateTime
                    ' field gets FormatType DateTime with that pattern and stays Near-aligned.
                    Me.FormatString = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern

                ' Every integral and floating-point code, such as Int32 or Decimal, becomes
                ' Numeric with an empty pattern and Far alignment.
                Case TypeCode.Byte, TypeCode.SByte, TypeCode.Int16, TypeCode.Int32, TypeCode.Int64, TypeCode.Single, TypeCode.Double, TypeCode.Decimal, TypeCode.UInt32, TypeCode.UInt64, TypeCode.UInt16
                    Me.FormatType = DevExpress.Utils.FormatType.Numeric
                    Me.Alignment = HorzAlignment.Far
                    Me.FormatString = String.Empty
            End Select

        End Sub
        <Description("Gets or sets the width of the current column.")> _
        Public Property Width() As Integer
            Get
                Return Me.fWidth
            End Get
            Set(ByVal value As Integer)
                ' Clamps to MinColumnWidth: setting 2 or -10 stores 5, setting 30 stores 30.
                Me.fWidth = Math.Max(MinColumnWidth, value)
            End Set
        End Property
        <Description("Gets or sets the type of formatting applied when displaying column values.")> _
        Public Property FormatType() As FormatType
            Get
                Return Me.fFormat.FormatType
            End Get
            Set(ByVal value As FormatType)
                Me.fFormat.FormatType = value
            End Set
        End Property
        <Description("Specifies the pattern used to format column values when the LookUpColumnInfo.FormatType is not set to FormatType.None."), _
        Localizable(True)> _
        Public Property FormatString() As String
            Get
                Return Me.fFormat.FormatString
            End Get
            Set(ByVal value As String)
                Me.fFormat.FormatString = value
            End Set
        End Property
        <Description("Gets or sets the horizontal alignment of column values within the current column.")> _
        Public Property Alignment() As HorzAlignment
            Get
                Return Me.fAlignment
            End Get
            Set(ByVal value As HorzAlignment)
                Me.fAlignment = value
            End Set
        End Property
        <Description("Gets or sets the visibility of the current column.")> _
        Public Property Visible() As Boolean
            Get
                Return Me.fVisible
            End Get
            Set(ByVal value As Boolean)
                Me.fVisible = value
            End Set
        End Property
        ''' <summary>
        ''' Lower bound enforced by the Width setter.
        ''' </summary>
        Friend Shared ReadOnly Property MinColumnWidth() As Integer
            Get
                Return 5
            End Get
        End Property
        <Localizable(True), Description("Gets or sets the column's caption.")> _
        Public Property Caption() As String
            Get
                Return Me.fCaption
            End Get
            Set(ByVal value As String)
                ' Nothing is normalized to an empty string, so after a set through this property
                ' the getter never returns Nothing.
                If value Is Nothing Then value = String.Empty
                Me.fCaption = value
            End Set
        End Property
        <TypeConverter("DevExpress.XtraEditors.Design.LookUpColumnDataMemberTypeConverter, DevExpress.XtraEditors.Design"), _
        Description("Gets or sets the field name whose values are displayed in the column."), _
        Localizable(True)> _
        Public Property FieldName() As String
            Get
                Return Me.fFieldName
            End Get
            Set(ByVal value As String)
                If value Is Nothing Then value = String.Empty
                Me.fFieldName = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' Ordered list of LookUpColumnInfo built on CollectionBase; inserts, removals and clears reach
    ''' CollectionChanged through the CollectionBase completion hooks below.
    ''' </summary>
    <Editor("DevExpress.XtraEditors.Design.LookUpColumnInfoCollectionEditor, DevExpress.XtraEditors.Design", "System.Drawing.Design.UITypeEditor, System.Drawing"), _
    ListBindable(False)> _
    Public Class LookUpColumnInfoCollection
        Inherits CollectionBase
        ''' <summary>
        ''' Nesting depth of BeginUpdate calls; while above zero, OnCollectionChanged drops every
        ''' notification.
        ''' </summary>
        Private lockUpdate As Integer = 0
        Public Event CollectionChanged As CollectionChangeEventHandler
        Public Sub New()
            MyBase.New()
        End Sub

        <Description("Gets a column at the specified position.")> _
        Default Public ReadOnly Property Item(ByVal index As Integer) As LookUpColumnInfo
            Get
                ' Throws for an index outside 0 to Count - 1; returns Nothing if the stored entry
                ' is not a LookUpColumnInfo.
                Return TryCast(Me.List(index), LookUpColumnInfo)
            End Get
        End Property
        <Description("Gets a column at the specified position.")> _
        Default Public ReadOnly Property Item(ByVal fieldName As String) As LookUpColumnInfo
            Get
                ' Linear search returning the first column whose FieldName equals fieldName, or
                ' Nothing when none does; with duplicate field names, later columns are never
                ' returned.
                For i As Integer = 0 To Count - 1
                    If Me.Item(i).FieldName = fieldName Then
                        Return Me.Item(i)
                    End If
                Next i
                Return Nothing
            End Get
        End Property

        Protected Overridable Sub BeginUpdate()
            Me.lockUpdate += 1
        End Sub
        ''' <summary>
        ''' Only the call that brings the depth back to zero raises a single Refresh with no
        ''' element, so nested Begin/End pairs notify once. Each EndUpdate has to match a
        ''' BeginUpdate.
        ''' </summary>
        Protected Overridable Sub EndUpdate()
            Me.lockUpdate -= 1
            If Me.lockUpdate = 0 Then OnCollectionChanged(New System.ComponentModel.CollectionChangeEventArgs(System.ComponentModel.CollectionChangeAction.Refresh, Nothing))
        End Sub
        ''' <summary>
        ''' Replaces the contents with copies: each column is a new LookUpColumnInfo, so the two
        ''' collections share no column objects. Clear and each Add are silenced by the update lock,
        ''' and EndUpdate in Finally raises one Refresh even if copying throws.
        ''' </summary>
        Public Overridable Sub Assign(ByVal columns As LookUpColumnInfoCollection)
            Me.BeginUpdate()
            Try
                Clear()
                For i As Integer = 0 To columns.Count - 1
                    Dim srcColumn As LookUpColumnInfo = columns(i)
                    Dim destColumn As LookUpColumnInfo = New LookUpColumnInfo()
                    destColumn.Assign(srcColumn)
                    ' Goes through the overridable Add, so a subclass override of Add sees each
                    ' copied column.
                    Me.Add(destColumn)
                Next i
            Finally
                EndUpdate()
            End Try
        End Sub
        ''' <summary>
        ''' Adds the given instances themselves, not copies, and raises one Refresh at the end
        ''' instead of one Add per column. It calls List.Add directly, bypassing the overridable
        ''' Add.
        ''' </summary>
        Public Overridable Sub AddRange(ByVal columns As LookUpColumnInfo())
            Me.BeginUpdate()
            Try
                For Each column As LookUpColumnInfo In columns
                    List.Add(column)
                Next
            Finally
                EndUpdate()
            End Try
        End Sub
        Public Overridable Function Add(ByVal column As LookUpColumnInfo) As Integer
            Return List.Add(column)
        End Function
        Public Function IndexOf(ByVal column As LookUpColumnInfo) As Integer
            Return List.IndexOf(column)
        End Function
        ''' <summary>
        ''' Returns the position of column counted among visible columns only, or -1 if it is
        ''' Nothing, hidden or not in the collection. Example: A visible, B hidden, C visible; for C
        ''' the counter goes from -1 to 0 at A, stays 0 at B and becomes 1 at C, so 1 is returned.
        ''' </summary>
        Public Function VisibleIndexOf(ByVal column As LookUpColumnInfo) As Integer
            If column Is Nothing OrElse Not column.Visible Then Return -1
            Dim result As Integer = -1
            For Each c As LookUpColumnInfo In Me
                If c.Visible Then result = result + 1
                ' Identity comparison, so a different instance with equal settings is not found.
                If c Is column Then Return result
            Next
            Return -1
        End Function
        Public Sub Remove(ByVal column As LookUpColumnInfo)
            List.Remove(column)
        End Sub

        ''' <summary>
        ''' Single insertions report Add with the inserted column; under the update lock this is
        ''' dropped.
        ''' </summary>
        Protected Overrides Sub OnInsertComplete(ByVal index As Integer, ByVal item As Object)
            OnCollectionChanged(New CollectionChangeEventArgs(CollectionChangeAction.Add, item))
        End Sub

        Protected Overrides Sub OnRemoveComplete(ByVal index As Integer, ByVal item As Object)
            OnCollectionChanged(New System.ComponentModel.CollectionChangeEventArgs(System.ComponentModel.CollectionChangeAction.Remove, item))
        End Sub

        ''' <summary>
        ''' Clear reports Refresh with no element rather than one Remove per column.
        ''' </summary>
        Protected Overrides Sub OnClearComplete()
            OnCollectionChanged(New System.ComponentModel.CollectionChangeEventArgs(System.ComponentModel.CollectionChangeAction.Refresh, Nothing))
        End Sub

        ''' <summary>
        ''' Gate for all notifications: returns silently while any BeginUpdate is outstanding, so
        ''' suppressed changes are covered only by the Refresh from the final EndUpdate.
        ''' </summary>
        Protected Overridable Sub OnCollectionChanged(ByVal e As System.ComponentModel.CollectionChangeEventArgs)
            If Me.lockUpdate <> 0 Then Return
            RaiseEvent CollectionChanged(Me, e)
        End Sub
    End Class
    ''' <summary>
    ''' Carries a field name and record index to handlers; Value starts as Nothing and whatever a
    ''' handler leaves there is read back by the caller.
    ''' </summary>
    Public Class GetNotInListValueEventArgs
        Inherits EventArgs
        Private fFieldName As String
        Private fRecordIndex As Integer
        Private fValue As Object

        Public Sub New(ByVal fieldName As String, ByVal recordIndex As Integer)
            Me.fFieldName = fieldName
            Me.fRecordIndex = recordIndex
            fValue = Nothing
        End Sub
        Public ReadOnly Property FieldName() As String
            Get
                Return Me.fFieldName
            End Get
        End Property
        Public ReadOnly Property RecordIndex() As Integer
            Get
                Return Me.fRecordIndex
            End Get
        End Property
        Public Property Value() As Object
            Get
                Return Me.fValue
            End Get
            Set(ByVal Value As Object)
                Me.fValue = Value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' Carries a display value to a handler, which may replace it and set Handled; Handled starts
    ''' False.
    ''' </summary>
    Public Class ProcessNewValueEventArgs
        Inherits EventArgs
        Private fDisplayValue As Object
        Private fHandled As Boolean

        Public Sub New(ByVal displayValue As Object)
            Me.fDisplayValue = displayValue
            Me.fHandled = False
        End Sub
        Public Property DisplayValue() As Object
            Get
                Return Me.fDisplayValue
            End Get
            Set(ByVal Value As Object)
                Me.fDisplayValue = Value
            End Set
        End Property
        Public Property Handled() As Boolean
            Get
                Return Me.fHandled
            End Get
            Set(ByVal Value As Boolean)
                Me.fHandled = Value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' Exception with a localized message that records an edit value type and a value member type
    ''' for whoever catches it.
    ''' </summary>
    Public Class InvalidLookUpEditValueTypeException
        Inherits Exception
        Private fEditValueType As Type
        Private fValueMemberType As Type

        Public Sub New(ByVal editValueType As Type, ByVal valueMemberType As Type)
            MyBase.New(Localizer.Active.GetLocalizedString(StringId.LookUpInvalidEditValueType))
            Me.fEditValueType = editValueType
            Me.fValueMemberType = valueMemberType
        End Sub
        Public ReadOnly Property EditValueType() As Type
            Get
                Return fEditValueType
            End Get
        End Property
        Public ReadOnly Property ValueMemberType() As Type
            Get
                Return fValueMemberType
            End Get
        End Property
    End Class
    ''' <summary>
    ''' Applies keystrokes to a copy of a text with caret and selection, so callers can predict the
    ''' resulting text, caret and selection; a maxLength of 0 or less means no limit.
    ''' </summary>
    Public Class KeyPressHelper
        Private Const backSpaceChar As Char = ChrW(8)
        Private fText As String
        Private fSelectionStart As Integer
        Private fSelectionLength As Integer
        Private maxLength As Integer

        Public Sub New(ByVal text As String, ByVal maxLength As Integer)
            ' Caret at the end of the text, or 0 for Nothing, with no selection.
            Me.New(text, If(text Is Nothing, 0, text.Length), 0, maxLength)
        End Sub
        Public Sub New(ByVal text As String, ByVal selectionStart As Integer, ByVal selectionLength As Integer, ByVal maxLength As Integer)
            ' Nothing becomes an empty string; the selection values are stored as given and have
            ' to lie within the text, or the Substring and Remove calls below throw.
            Me.fText = If(text Is Nothing, String.Empty, text)
            Me.fSelectionStart = selectionStart
            Me.fSelectionLength = selectionLength
            Me.maxLength = maxLength
        End Sub

        Public Sub ProcessChar(ByVal charCode As Char)
            ' Backspace removes the selection plus the character before it and moves the caret one
            ' left; at position 0 only the selection is removed. Example: text abc, caret 3, no
            ' selection: the caret becomes 2 and one character is removed, giving ab.
            If charCode = backSpaceChar Then
                Dim removeCount As Integer = fSelectionLength
                If fSelectionStart > 0 Then
                    fSelectionStart = fSelectionStart - 1
                    removeCount = removeCount + 1
                End If
                fText = fText.Remove(fSelectionStart, Math.Min(fText.Length, removeCount))
                fSelectionLength = 0
                Return
            End If
            ' Insertion happens when there is no limit or the current length, measured before any
            ' selection is replaced, is below maxLength; otherwise the character is ignored.
            If maxLength <= 0 OrElse fText.Length < maxLength Then
                ' Replaces the selection with the character. Example: abcd, start 1, length 2, key
                ' x: a + x + d gives axd, caret 2, no selection.
                fText = fText.Substring(0, fSelectionStart) & charCode.ToString() & fText.Substring(fSelectionStart + fSelectionLength, fText.Length - (fSelectionStart + fSelectionLength))
                fSelectionStart = fSelectionStart + 1
                fSelectionLength = 0
            End If
        End Sub
        ''' <summary>
        ''' Truncates the text to maxLength when a limit is set, so limit 3 turns abcde into abc;
        ''' caret and selection are left unchanged.
        ''' </summary>
        Public Sub ProcessText()
            If maxLength > 0 AndAlso fText.Length > maxLength Then fText = fText.Substring(0, maxLength)
        End Sub
        Public ReadOnly Property Text() As String
            Get
                Return Me.fText
            End Get
        End Property
        Public ReadOnly Property SelectionStart() As Integer
            Get
                Return Me.fSelectionStart
            End Get
        End Property
        Public ReadOnly Property SelectionLength() As Integer
            Get
                Return Me.fSelectionLength
            End Get
        End Property

    End Class
End Namespace
