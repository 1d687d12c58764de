' Stand-in for the other vendor's mask engine that Infragistics' MaskBox (DevExpress.XtraEditors.Mask) edits through:
' DevExpress.XtraEditors.Controls.MaskData (the edit mask and its options) with ChangeEventArgs, and
' DevExpress.XtraEditors.Mask.MaskCharsManager, which parses the mask into MaskBox.vb's own LiteralChar,
' MatchedChar and ManagedChar positions and fits text into them. Written from MaskBox.vb's calls.
'
' The edit mask is a run of one-character patterns: a character class "[...]", a class escape (\d \D \w \W \s
' \S), "." (any character), or a literal (any other character; "\" makes the next character literal). A
' pattern may be followed by a count: "{n}" (exactly n), "{n,m}", "?" (0-1), "*" (0-32) or "+" (1-32); a
' variable count becomes a group of positions that grows as it fills. ">" upper-cases and "<" lower-cases the
' patterns after it, "!" ends either.
Imports System.ComponentModel
Imports System.Text
Imports System.Text.RegularExpressions
Imports DevExpress.XtraEditors.Controls

Namespace DevExpress.XtraEditors.Controls

    Public Enum MaskType
        None = 0
        Simple = 1
    End Enum

    ''' <summary>Which property of an object changed.</summary>
    Public Class ChangeEventArgs
        Inherits EventArgs
        Private _name As String

        Public Sub New(ByVal name As String)
            _name = name
        End Sub

        Public ReadOnly Property Name() As String
            Get
                Return _name
            End Get
        End Property

        Public Function NameEquals(ByVal name As String) As Boolean
            Return String.Equals(_name, name, StringComparison.Ordinal)
        End Function

        Public Function NameEquals(ByVal names As String()) As Boolean
            For Each name As String In names
                If NameEquals(name) Then Return True
            Next
            Return False
        End Function
    End Class

    Public Delegate Sub ChangeEventHandler(ByVal sender As Object, ByVal e As ChangeEventArgs)

    ''' <summary>An editor's edit mask and its options; AfterChange names each property set.</summary>
    <TypeConverter(GetType(ExpandableObjectConverter))> _
    Public Class MaskData
        Implements ICloneable
        Private _editMask As String = String.Empty
        Private _maskType As MaskType = MaskType.None
        Private _blank As String = "_"
        Private _beepOnError As Boolean
        Private _ignoreMaskBlank As Boolean = True
        Private _saveLiteral As Boolean = True

        Public Event AfterChange As ChangeEventHandler

        Public Property EditMask() As String
            Get
                Return _editMask
            End Get
            Set(ByVal value As String)
                If value Is Nothing Then value = String.Empty
                If _editMask = value Then Return
                _editMask = value
                OnChanged("EditMask")
            End Set
        End Property

        Public Property MaskType() As MaskType
            Get
                Return _maskType
            End Get
            Set(ByVal value As MaskType)
                If _maskType = value Then Return
                _maskType = value
                OnChanged("MaskType")
            End Set
        End Property

        ''' <summary>The character shown in an empty position.</summary>
        Public Property Blank() As String
            Get
                Return _blank
            End Get
            Set(ByVal value As String)
                If String.IsNullOrEmpty(value) Then value = " "
                value = value.Substring(0, 1)
                If _blank = value Then Return
                _blank = value
                OnChanged("Blank")
            End Set
        End Property

        Public Property BeepOnError() As Boolean
            Get
                Return _beepOnError
            End Get
            Set(ByVal value As Boolean)
                If _beepOnError = value Then Return
                _beepOnError = value
                OnChanged("BeepOnError")
            End Set
        End Property

        ''' <summary>Whether an incomplete value may be left (no check on validating).</summary>
        Public Property IgnoreMaskBlank() As Boolean
            Get
                Return _ignoreMaskBlank
            End Get
            Set(ByVal value As Boolean)
                If _ignoreMaskBlank = value Then Return
                _ignoreMaskBlank = value
                OnChanged("IgnoreMaskBlank")
            End Set
        End Property

        ''' <summary>Whether the edit value keeps the mask's literal characters.</summary>
        Public Property SaveLiteral() As Boolean
            Get
                Return _saveLiteral
            End Get
            Set(ByVal value As Boolean)
                If _saveLiteral = value Then Return
                _saveLiteral = value
                OnChanged("SaveLiteral")
            End Set
        End Property

        Public Sub Assign(ByVal source As MaskData)
            If source Is Nothing Then Return
            _editMask = source._editMask
            _maskType = source._maskType
            _blank = source._blank
            _beepOnError = source._beepOnError
            _ignoreMaskBlank = source._ignoreMaskBlank
            _saveLiteral = source._saveLiteral
            OnChanged("EditMask")
        End Sub

        Public Function Clone() As Object Implements ICloneable.Clone
            Dim copy As New MaskData()
            copy._editMask = _editMask
            copy._maskType = _maskType
            copy._blank = _blank
            copy._beepOnError = _beepOnError
            copy._ignoreMaskBlank = _ignoreMaskBlank
            copy._saveLiteral = _saveLiteral
            Return copy
        End Function

        Protected Overridable Sub OnChanged(ByVal name As String)
            RaiseEvent AfterChange(Me, New ChangeEventArgs(name))
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Mask

    ''' <summary>Case directives of a mask position (flags: 2 lower-case, 4 upper-case).</summary>
    <Flags()> _
    Public Enum MaskDirectives
        None = 0
        Lower = 2
        Upper = 4
    End Enum

    ''' <summary>Asks whether a character typed into an unmasked box is to be refused (set Cancel).</summary>
    Public Delegate Sub CheckInputCharEventHandler(ByVal e As CheckInputCharEventArgs)

    Public Enum ItemState
        Unchanged = 0
        Added = 1
        Deleted = 2
    End Enum

    ''' <summary>The positions of an edit mask, one per character of the shown text.</summary>
    Public Class MaskCharsManager
        Inherits MaskCharCollection
        Private _maskData As MaskData
        Private _groups As New List(Of CharsManager)()
        Private _groupMins As New Dictionary(Of CharsManager, Integer)()

        Public Sub New()
            Me.MaskData = New MaskData()
        End Sub

        Public Property MaskData() As MaskData
            Get
                Return _maskData
            End Get
            Set(ByVal value As MaskData)
                If value Is Nothing Then value = New MaskData()
                If _maskData IsNot Nothing Then RemoveHandler _maskData.AfterChange, AddressOf OnMaskDataChanged
                _maskData = value
                AddHandler _maskData.AfterChange, AddressOf OnMaskDataChanged
                Reset()
            End Set
        End Property

        Private Sub OnMaskDataChanged(ByVal sender As Object, ByVal e As ChangeEventArgs)
            If e.NameEquals(New String() {"EditMask", "MaskType"}) Then Reset()
        End Sub

        ''' <summary>Rebuilds the positions from the mask, all empty.</summary>
        Public Sub Reset()
            Clear()
            _groups.Clear()
            _groupMins.Clear()
            If _maskData.MaskType = MaskType.None Then Return
            Dim mask As String = _maskData.EditMask
            Dim directives As MaskDirectives = MaskDirectives.None
            Dim i As Integer = 0
            While i < mask.Length
                Dim c As Char = mask(i)
                If c = ">"c Then
                    directives = MaskDirectives.Upper
                    i += 1
                    Continue While
                ElseIf c = "<"c Then
                    directives = MaskDirectives.Lower
                    i += 1
                    Continue While
                ElseIf c = "!"c Then
                    directives = MaskDirectives.None
                    i += 1
                    Continue While
                End If
                Dim pattern As String
                Dim literal As Boolean = False
                If c = "["c Then
                    Dim close As Integer = mask.IndexOf("]"c, i + 1)
                    If close < 0 Then close = mask.Length - 1
                    pattern = mask.Substring(i, close - i + 1)
                    i = close + 1
                ElseIf c = "\"c AndAlso i + 1 < mask.Length Then
                    pattern = mask.Substring(i, 2)
                    literal = "dDwWsS".IndexOf(mask(i + 1)) < 0
                    i += 2
                ElseIf c = "."c Then
                    pattern = "."
                    i += 1
                Else
                    pattern = c.ToString()
                    literal = True
                    i += 1
                End If
                Dim min As Integer = 1
                Dim max As Integer = 1
                i = ReadCount(mask, i, min, max)
                For n As Integer = 1 To If(min = max, min, 0)
                    If literal Then
                        Add(New LiteralChar(pattern, Me))
                    Else
                        Add(New MatchedChar(pattern, directives, Me))
                    End If
                Next
                If min <> max Then
                    ' A literal with a variable count is matched as the character itself.
                    Dim charPattern As String = If(literal, Regex.Escape(New LiteralChar(pattern, Me).EditValue), pattern)
                    Dim group As New CharsManager(min, max)
                    For n As Integer = 1 To Math.Max(1, min)
                        Dim managed As New ManagedChar(charPattern, directives, Me, group)
                        Add(managed)
                        group.Add(managed)
                    Next
                    _groups.Add(group)
                    _groupMins(group) = min
                End If
            End While
        End Sub

        Private Shared Function ReadCount(ByVal mask As String, ByVal i As Integer, ByRef min As Integer, ByRef max As Integer) As Integer
            If i >= mask.Length Then Return i
            Select Case mask(i)
                Case "?"c
                    min = 0 : max = 1
                    Return i + 1
                Case "*"c
                    min = 0 : max = 32
                    Return i + 1
                Case "+"c
                    min = 1 : max = 32
                    Return i + 1
                Case "{"c
                    Dim close As Integer = mask.IndexOf("}"c, i)
                    If close < 0 Then Return i
                    Dim parts As String() = mask.Substring(i + 1, close - i - 1).Split(","c)
                    Dim a, b As Integer
                    If Not Integer.TryParse(parts(0), a) Then Return i
                    b = a
                    If parts.Length > 1 AndAlso Not Integer.TryParse(parts(1), b) Then b = 32
                    min = Math.Max(0, a)
                    max = Math.Max(min, b)
                    Return close + 1
            End Select
            Return i
        End Function

        ''' <summary>The shown text: each position's value, empty positions as Blank.</summary>
        Public ReadOnly Property Text() As String
            Get
                Dim sb As New StringBuilder()
                For Each c As MaskedChar In Me
                    sb.Append(c.EditValue)
                Next
                Return sb.ToString()
            End Get
        End Property

        ''' <summary>The edit value: the typed characters, with the literals when SaveLiteral.</summary>
        Public ReadOnly Property SaveLiteralText() As String
            Get
                Dim sb As New StringBuilder()
                For Each c As MaskedChar In Me
                    If TypeOf c Is LiteralChar Then
                        If _maskData.SaveLiteral Then sb.Append(c.EditValue)
                    ElseIf Not c.IsEmpty Then
                        sb.Append(c.EditValue)
                    End If
                Next
                Return sb.ToString()
            End Get
        End Property

        ''' <summary>The shown text without the empty positions of variable-length groups (and, with
        ''' withLiterals False, without the literals).</summary>
        Public Function GetSmartText(ByVal withLiterals As Boolean) As String
            Dim sb As New StringBuilder()
            For Each c As MaskedChar In Me
                If TypeOf c Is ManagedChar AndAlso c.IsEmpty Then Continue For
                If TypeOf c Is LiteralChar AndAlso Not withLiterals Then Continue For
                sb.Append(c.EditValue)
            Next
            Return sb.ToString()
        End Function

        ''' <summary>The first position that still needs a character, or -1 when the value is complete.</summary>
        Public Function GetMatchedIndex() As Integer
            For i As Integer = 0 To Count - 1
                Dim c As MaskedChar = Me(i)
                If TypeOf c Is ManagedChar Then
                    Dim group As CharsManager = CType(c, ManagedChar).Manager
                    Dim filled As Integer = 0
                    For Each m As MaskedChar In group
                        If Not m.IsEmpty Then filled += 1
                    Next
                    If c.IsEmpty AndAlso filled < GroupMin(group) Then Return i
                ElseIf TypeOf c Is MatchedChar AndAlso (c.IsEmpty OrElse Not c.IsValueMatch) Then
                    Return i
                End If
            Next
            Return -1
        End Function

        Private Function GroupMin(ByVal group As CharsManager) As Integer
            Dim min As Integer = 0
            _groupMins.TryGetValue(group, min)
            Return min
        End Function

        ''' <summary>Puts text into the positions from the first one (SetItems(text, 0)).</summary>
        Public Sub SetItems(ByVal text As String)
            SetItems(text, 0)
        End Sub

        ''' <summary>Puts text into the positions from start on: a literal of the mask takes its own character
        ''' (or is passed over), each other position the next character it accepts; the rest are left.</summary>
        Public Sub SetItems(ByVal text As String, ByVal start As Integer)
            If text Is Nothing Then Return
            Dim pos As Integer = Math.Max(0, start)
            For Each ch As Char In text
                While pos < Count AndAlso TypeOf Me(pos) Is LiteralChar
                    If Me(pos).EditValue = ch.ToString() Then Exit While
                    pos += 1
                End While
                If pos >= Count Then Exit For
                If TypeOf Me(pos) Is LiteralChar Then
                    pos += 1
                    Continue For
                End If
                If ch.ToString() = _maskData.Blank Then
                    Me(pos).SetValue(String.Empty)
                    pos += 1
                ElseIf Me(pos).SetValue(ch) Then
                    pos += 1
                End If
            Next
        End Sub

        ''' <summary>Re-fits shown text: with asShown, text that lines up with the positions is taken
        ''' position by position (Blank clears one); other text is put in from the first position.</summary>
        Public Sub SetItems(ByVal text As String, ByVal asShown As Boolean)
            If text Is Nothing Then text = String.Empty
            If asShown AndAlso text.Length = Count Then
                Dim snapshot As New ArrayList(Me)
                For i As Integer = 0 To snapshot.Count - 1
                    Dim c As MaskedChar = CType(snapshot(i), MaskedChar)
                    If TypeOf c Is LiteralChar Then Continue For
                    Dim s As String = text(i).ToString()
                    If s = _maskData.Blank Then
                        c.SetValue(String.Empty)
                    ElseIf Not c.SetValue(s) Then
                        c.SetValue(String.Empty)
                    End If
                Next
                Return
            End If
            For Each c As MaskedChar In New ArrayList(Me)
                If Not TypeOf c Is LiteralChar Then c.SetValue(String.Empty)
            Next
            SetItems(text, 0)
        End Sub

        ''' <summary>Sets count positions from index on to value (String.Empty clears them).</summary>
        Public Sub SetItemsValue(ByVal value As String, ByVal index As Integer, ByVal count As Integer)
            Dim targets As New ArrayList()
            For i As Integer = Math.Max(0, index) To Math.Min(Me.Count, index + count) - 1
                targets.Add(Me(i))
            Next
            For Each c As MaskedChar In targets
                If Not TypeOf c Is LiteralChar Then c.SetValue(value)
            Next
        End Sub
    End Class

End Namespace
