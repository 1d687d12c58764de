' Stand-in for the control vendor's mask engine (Infragistics.Win.UltraWinMaskedEdit), which is not in the code
' base: parses an input mask and holds what has been typed into it. Written from what the callers in Infragistics ask of
' a masked editor: the mask characters they use (# 9 A a & C L ? > < \, n for numbers with , and ., the date and
' time letters mm dd yy yyyy hh ss tt, and the {date} {time} {double:i.f} {currency:i.f} {LOC} tokens), text in
' each MaskMode, and typed input that the mask accepts or refuses.
Imports System.Globalization
Imports System.Text

Namespace Infragistics.Win.UltraWinMaskedEdit

    Friend Class MaskInfo

        Friend Enum CharKind
            Literal
            Digit
            OptionalDigit
            Letter
            OptionalLetter
            AlphaNumeric
            OptionalAlphaNumeric
            AnyChar
            OptionalAnyChar
            AmPm
        End Enum

        Friend Class Position
            Public Kind As CharKind
            Public Literal As Char
            Public Value As Char = ControlChars.NullChar
            Public Casing As Integer
            Public Section As Integer
        End Class

        Private ReadOnly _mask As String
        Private ReadOnly _culture As CultureInfo
        Private ReadOnly _positions As New List(Of Position)()
        Private _numeric As Boolean
        Private _allowNegative As Boolean
        Private _intDigits As Integer
        Private _fracDigits As Integer
        Private _groupSizes As New List(Of Integer)()
        Private _prefix As String = String.Empty
        Private _suffix As String = String.Empty
        Private _negative As Boolean
        Private _int As String = String.Empty
        Private _frac As String = String.Empty
        Private _inFraction As Boolean
        Private _dateFormat As String
        Public PromptChar As Char = "_"c
        Public PadChar As Char = " "c

        Public Sub New(ByVal mask As String, ByVal culture As CultureInfo)
            Me._mask = If(mask, String.Empty)
            Me._culture = If(culture, CultureInfo.CurrentCulture)
            Me.Parse(ExpandTokens(Me._mask, Me._culture))
        End Sub

        Public ReadOnly Property Mask() As String
            Get
                Return Me._mask
            End Get
        End Property

        Public ReadOnly Property IsNumeric() As Boolean
            Get
                Return Me._numeric
            End Get
        End Property

        Public ReadOnly Property FractionDigits() As Integer
            Get
                Return Me._fracDigits
            End Get
        End Property

        Public ReadOnly Property IntegerDigits() As Integer
            Get
                Return Me._intDigits
            End Get
        End Property

        Public ReadOnly Property AllowsNegative() As Boolean
            Get
                Return Me._allowNegative
            End Get
        End Property

        ''' <summary>The .NET date format the mask stands for, or Nothing when it is no date/time mask.</summary>
        Public ReadOnly Property DateFormat() As String
            Get
                Return Me._dateFormat
            End Get
        End Property

        Public ReadOnly Property Positions() As List(Of Position)
            Get
                Return Me._positions
            End Get
        End Property

#Region "Parsing"

        Friend Shared Function DefaultDateMask(ByVal culture As CultureInfo) As String
            Dim pattern As String = culture.DateTimeFormat.ShortDatePattern
            Dim sb As New StringBuilder()
            Dim i As Integer = 0
            While i < pattern.Length
                Dim c As Char = pattern(i)
                Dim j As Integer = i
                While j < pattern.Length AndAlso pattern(j) = c
                    j += 1
                End While
                Select Case Char.ToLowerInvariant(c)
                    Case "m"c
                        sb.Append("mm")
                    Case "d"c
                        sb.Append("dd")
                    Case "y"c
                        sb.Append("yyyy")
                    Case Else
                        If c = "/"c Then sb.Append(culture.DateTimeFormat.DateSeparator) Else sb.Append(pattern, i, j - i)
                End Select
                i = j
            End While
            Return sb.ToString()
        End Function

        Friend Shared Function DefaultTimeMask(ByVal culture As CultureInfo) As String
            Dim hasAmPm As Boolean = culture.DateTimeFormat.ShortTimePattern.Contains("t") AndAlso culture.DateTimeFormat.AMDesignator.Length > 0
            Dim sep As String = culture.DateTimeFormat.TimeSeparator
            If hasAmPm Then Return "hh" & sep & "mm tt"
            Return "hh" & sep & "mm"
        End Function

        Private Shared Function NumberMask(ByVal spec As String, ByVal prefix As String) As String
            ' spec is [-]i.f : i integer digits, f fraction digits.
            Dim negative As Boolean = spec.StartsWith("-")
            If negative Then spec = spec.Substring(1)
            Dim parts As String() = spec.Split("."c)
            Dim intDigits As Integer = 9
            Dim fracDigits As Integer = 0
            Integer.TryParse(parts(0), intDigits)
            If parts.Length > 1 Then Integer.TryParse(parts(1), fracDigits)
            Dim sb As New StringBuilder()
            If negative Then sb.Append("-"c)
            sb.Append(prefix)
            For i As Integer = intDigits To 1 Step -1
                sb.Append("n"c)
                If i > 1 AndAlso (i - 1) Mod 3 = 0 Then sb.Append(","c)
            Next
            If fracDigits > 0 Then
                sb.Append("."c)
                sb.Append("n"c, fracDigits)
            End If
            Return sb.ToString()
        End Function

        Private Shared Function ExpandTokens(ByVal mask As String, ByVal culture As CultureInfo) As String
            Dim result As String = mask.Replace("{LOC}", String.Empty)
            Dim start As Integer = result.IndexOf("{"c)
            While start >= 0
                Dim finish As Integer = result.IndexOf("}"c, start)
                If finish < 0 Then Exit While
                Dim token As String = result.Substring(start + 1, finish - start - 1)
                Dim lower As String = token.ToLowerInvariant()
                Dim replacement As String = Nothing
                If lower = "date" Then
                    replacement = DefaultDateMask(culture)
                ElseIf lower = "time" OrElse lower = "longtime" Then
                    replacement = DefaultTimeMask(culture)
                ElseIf lower.StartsWith("double:") OrElse lower.StartsWith("number:") Then
                    replacement = NumberMask(token.Substring(token.IndexOf(":"c) + 1), String.Empty)
                ElseIf lower.StartsWith("currency:") Then
                    replacement = NumberMask(token.Substring(token.IndexOf(":"c) + 1), "\" & culture.NumberFormat.CurrencySymbol)
                ElseIf lower = "double" Then
                    replacement = NumberMask("-9.2", String.Empty)
                ElseIf lower = "currency" Then
                    replacement = NumberMask("-9." & culture.NumberFormat.CurrencyDecimalDigits, "\" & culture.NumberFormat.CurrencySymbol)
                End If
                If replacement Is Nothing Then
                    start = result.IndexOf("{"c, finish)
                Else
                    result = result.Substring(0, start) & replacement & result.Substring(finish + 1)
                    start = result.IndexOf("{"c, start + replacement.Length)
                End If
            End While
            Return result
        End Function

        Private Sub Parse(ByVal mask As String)
            If mask.IndexOf("n"c) >= 0 AndAlso Not mask.Contains("\n") Then
                Me.ParseNumeric(mask)
                Return
            End If
            Dim casing As Integer = 0
            Dim section As Integer = 0
            Dim lastEditable As Boolean = False
            Dim hasDate As Boolean = False
            Dim format As New StringBuilder()
            Dim seenHour As Boolean = False
            Dim hasAmPm As Boolean = mask.Contains("tt")
            Dim i As Integer = 0
            While i < mask.Length
                Dim c As Char = mask(i)
                Dim kind As CharKind = CharKind.Literal
                Dim literal As Char = c
                Dim run As Integer = 1
                Select Case c
                    Case "\"c
                        If i + 1 < mask.Length Then
                            i += 1
                            literal = mask(i)
                        End If
                    Case ">"c
                        casing = 1
                        i += 1
                        Continue While
                    Case "<"c
                        casing = 2
                        i += 1
                        Continue While
                    Case "|"c
                        casing = 0
                        i += 1
                        Continue While
                    Case "#"c
                        kind = CharKind.Digit
                    Case "9"c
                        kind = CharKind.OptionalDigit
                    Case "L"c
                        kind = CharKind.Letter
                    Case "?"c
                        kind = CharKind.OptionalLetter
                    Case "A"c
                        kind = CharKind.AlphaNumeric
                    Case "a"c
                        kind = CharKind.OptionalAlphaNumeric
                    Case "&"c
                        kind = CharKind.AnyChar
                    Case "C"c
                        kind = CharKind.OptionalAnyChar
                    Case "m"c, "d"c, "y"c, "h"c, "s"c
                        kind = CharKind.Digit
                        hasDate = True
                        While i + run < mask.Length AndAlso mask(i + run) = c
                            run += 1
                        End While
                        Select Case c
                            Case "m"c
                                format.Append(If(seenHour, "mm", "MM"))
                            Case "h"c
                                seenHour = True
                                format.Append(If(hasAmPm, "hh", "HH"))
                            Case "y"c
                                format.Append(New String("y"c, run))
                            Case Else
                                format.Append(c, 2)
                        End Select
                    Case "t"c
                        kind = CharKind.AmPm
                        hasDate = True
                        While i + run < mask.Length AndAlso mask(i + run) = c
                            run += 1
                        End While
                        format.Append("tt")
                    Case "/"c
                        literal = Me._culture.DateTimeFormat.DateSeparator(0)
                    Case ":"c
                        literal = Me._culture.DateTimeFormat.TimeSeparator(0)
                End Select
                If kind = CharKind.Literal Then
                    If lastEditable Then section += 1
                    lastEditable = False
                    format.Append("\"c).Append(literal)
                Else
                    lastEditable = True
                End If
                For k As Integer = 1 To run
                    Dim p As New Position()
                    p.Kind = kind
                    p.Literal = literal
                    p.Casing = casing
                    p.Section = section
                    Me._positions.Add(p)
                Next
                i += run
            End While
            If hasDate Then Me._dateFormat = format.ToString()
        End Sub

        Private Sub ParseNumeric(ByVal mask As String)
            Me._numeric = True
            Dim i As Integer = 0
            Dim prefix As New StringBuilder()
            While i < mask.Length AndAlso mask(i) <> "n"c
                If mask(i) = "-"c Then
                    Me._allowNegative = True
                ElseIf mask(i) = "\"c AndAlso i + 1 < mask.Length Then
                    i += 1
                    prefix.Append(mask(i))
                Else
                    prefix.Append(mask(i))
                End If
                i += 1
            End While
            Me._prefix = prefix.ToString()
            Dim group As Integer = 0
            While i < mask.Length AndAlso (mask(i) = "n"c OrElse mask(i) = ","c)
                If mask(i) = "n"c Then
                    Me._intDigits += 1
                    group += 1
                Else
                    Me._groupSizes.Add(group)
                    group = 0
                End If
                i += 1
            End While
            If Me._groupSizes.Count > 0 Then Me._groupSizes.Add(group)
            If i < mask.Length AndAlso mask(i) = "."c Then
                i += 1
                While i < mask.Length AndAlso mask(i) = "n"c
                    Me._fracDigits += 1
                    i += 1
                End While
            End If
            Me._suffix = mask.Substring(i).Replace("\", String.Empty)
        End Sub

#End Region

#Region "Input"

        Public ReadOnly Property IsEmpty() As Boolean
            Get
                If Me._numeric Then Return Me._int.Length = 0 AndAlso Me._frac.Length = 0
                For Each p As Position In Me._positions
                    If p.Kind <> CharKind.Literal AndAlso p.Value <> ControlChars.NullChar Then Return False
                Next
                Return True
            End Get
        End Property

        ''' <summary>True when every required position has input.</summary>
        Public ReadOnly Property IsComplete() As Boolean
            Get
                If Me._numeric Then Return True
                For Each p As Position In Me._positions
                    Select Case p.Kind
                        Case CharKind.Digit, CharKind.Letter, CharKind.AlphaNumeric, CharKind.AnyChar, CharKind.AmPm
                            If p.Value = ControlChars.NullChar Then Return False
                    End Select
                Next
                Return True
            End Get
        End Property

        Public Sub Clear()
            Me._negative = False
            Me._int = String.Empty
            Me._frac = String.Empty
            Me._inFraction = False
            For Each p As Position In Me._positions
                p.Value = ControlChars.NullChar
            Next
        End Sub

        Private Shared Function Accepts(ByVal kind As CharKind, ByVal c As Char) As Boolean
            Select Case kind
                Case CharKind.Digit, CharKind.OptionalDigit
                    Return Char.IsDigit(c)
                Case CharKind.Letter, CharKind.OptionalLetter
                    Return Char.IsLetter(c)
                Case CharKind.AlphaNumeric, CharKind.OptionalAlphaNumeric
                    Return Char.IsLetterOrDigit(c)
                Case CharKind.AnyChar, CharKind.OptionalAnyChar
                    Return Not Char.IsControl(c)
                Case CharKind.AmPm
                    Return "aApP".IndexOf(c) >= 0 OrElse c = "m"c OrElse c = "M"c
            End Select
            Return False
        End Function

        ''' <summary>Types c at display position caret (character masks) or at the end (numbers). Returns the
        ''' caret after it, or -1 when the mask refuses c.</summary>
        Public Function InputChar(ByVal c As Char, ByVal caret As Integer) As Integer
            If Me._numeric Then Return If(Me.InputNumericChar(c), Me.DisplayLength, -1)
            Dim index As Integer = Math.Max(0, caret)
            ' A typed literal moves past the same literal.
            If index < Me._positions.Count AndAlso Me._positions(index).Kind = CharKind.Literal AndAlso Me._positions(index).Literal = c Then
                Return index + 1
            End If
            While index < Me._positions.Count AndAlso Me._positions(index).Kind = CharKind.Literal
                index += 1
            End While
            If index >= Me._positions.Count Then Return -1
            Dim p As Position = Me._positions(index)
            If Not Accepts(p.Kind, c) Then
                ' A typed literal that the place does not take moves on past the next such literal.
                For k As Integer = index + 1 To Me._positions.Count - 1
                    If Me._positions(k).Kind = CharKind.Literal AndAlso Me._positions(k).Literal = c Then Return k + 1
                Next
                Return -1
            End If
            If p.Casing = 1 OrElse p.Kind = CharKind.AmPm Then c = Char.ToUpper(c, Me._culture)
            If p.Casing = 2 Then c = Char.ToLower(c, Me._culture)
            p.Value = c
            index += 1
            While index < Me._positions.Count AndAlso Me._positions(index).Kind = CharKind.Literal
                index += 1
            End While
            Return index
        End Function

        Private Function InputNumericChar(ByVal c As Char) As Boolean
            Dim decimalSeparator As String = Me._culture.NumberFormat.NumberDecimalSeparator
            If Char.IsDigit(c) Then
                If Me._inFraction Then
                    If Me._frac.Length >= Me._fracDigits Then Return False
                    Me._frac &= c
                Else
                    If Me._int.Length >= Me._intDigits Then Return False
                    If Me._int = "0" Then Me._int = String.Empty
                    Me._int &= c
                End If
                Return True
            End If
            If (c = "."c OrElse decimalSeparator.IndexOf(c) >= 0) AndAlso Me._fracDigits > 0 Then
                If Me._inFraction Then Return False
                Me._inFraction = True
                Return True
            End If
            If c = "-"c Then
                If Not Me._allowNegative Then Return False
                Me._negative = Not Me._negative
                Return True
            End If
            If c = "+"c Then
                Me._negative = False
                Return True
            End If
            Return False
        End Function

        ''' <summary>Removes the input before caret (backspace) or at caret (delete). Returns the new caret.</summary>
        Public Function DeleteChar(ByVal caret As Integer, ByVal backspace As Boolean) As Integer
            If Me._numeric Then
                If Me._inFraction AndAlso Me._frac.Length > 0 Then
                    Me._frac = Me._frac.Substring(0, Me._frac.Length - 1)
                ElseIf Me._inFraction Then
                    Me._inFraction = False
                ElseIf Me._int.Length > 0 Then
                    Me._int = Me._int.Substring(0, Me._int.Length - 1)
                Else
                    Me._negative = False
                End If
                Return Me.DisplayLength
            End If
            Dim index As Integer = If(backspace, caret - 1, caret)
            While index >= 0 AndAlso index < Me._positions.Count AndAlso Me._positions(index).Kind = CharKind.Literal
                index += If(backspace, -1, 1)
            End While
            If index < 0 OrElse index >= Me._positions.Count Then Return caret
            Me._positions(index).Value = ControlChars.NullChar
            Return If(backspace, index, caret)
        End Function

        ''' <summary>Types text as typed characters from the start; literals in text that match the mask are passed
        ''' over. Returns False when a character was refused.</summary>
        Public Function SetText(ByVal text As String) As Boolean
            Me.Clear()
            If String.IsNullOrEmpty(text) Then Return True
            Dim ok As Boolean = True
            If Me._numeric Then
                Dim t As String = text.Trim()
                If Me._prefix.Length > 0 Then t = t.Replace(Me._prefix.Trim(), String.Empty)
                If Me._suffix.Length > 0 Then t = t.Replace(Me._suffix.Trim(), String.Empty)
                t = t.Replace(Me._culture.NumberFormat.NumberGroupSeparator, String.Empty).Replace(Me._culture.NumberFormat.CurrencyGroupSeparator, String.Empty)
                For Each c As Char In t
                    If c = Me.PromptChar OrElse c = " "c Then Continue For
                    If Not Me.InputNumericChar(c) Then ok = False
                Next
                Return ok
            End If
            Dim caret As Integer = 0
            For Each c As Char In text
                If c = Me.PromptChar OrElse (c = Me.PadChar AndAlso caret < Me._positions.Count AndAlso Me._positions(caret).Kind <> CharKind.Literal) Then
                    caret += 1
                    Continue For
                End If
                Dim nextCaret As Integer = Me.InputChar(c, caret)
                If nextCaret < 0 Then
                    ok = False
                Else
                    caret = nextCaret
                End If
            Next
            Return ok
        End Function

#End Region

#Region "Text"

        Public ReadOnly Property DisplayLength() As Integer
            Get
                Return Me.GetText(MaskMode.IncludeBoth).Length
            End Get
        End Property

        Public Function GetText(ByVal mode As MaskMode) As String
            Dim literals As Boolean = mode = MaskMode.IncludeLiterals OrElse mode = MaskMode.IncludeBoth OrElse mode = MaskMode.IncludeLiteralsWithPadding
            Dim prompts As Boolean = mode = MaskMode.IncludePromptChars OrElse mode = MaskMode.IncludeBoth
            If Me._numeric Then Return Me.GetNumericText(literals, prompts)
            Dim sb As New StringBuilder()
            For Each p As Position In Me._positions
                If p.Kind = CharKind.Literal Then
                    If literals Then sb.Append(p.Literal)
                ElseIf p.Value <> ControlChars.NullChar Then
                    sb.Append(p.Value)
                ElseIf prompts Then
                    sb.Append(Me.PromptChar)
                ElseIf literals OrElse mode = MaskMode.IncludeLiteralsWithPadding Then
                    sb.Append(Me.PadChar)
                End If
            Next
            If Not literals AndAlso Not prompts Then Return sb.ToString().Trim(Me.PadChar)
            Return sb.ToString()
        End Function

        Private Function GetNumericText(ByVal literals As Boolean, ByVal prompts As Boolean) As String
            Dim decimalSeparator As String = If(literals, Me._culture.NumberFormat.NumberDecimalSeparator, ".")
            Dim sb As New StringBuilder()
            If literals Then sb.Append(Me._prefix)
            If Me._negative Then sb.Append("-"c)
            Dim intText As String = Me._int
            If literals AndAlso Me._groupSizes.Count > 0 Then
                intText = Me.Group(intText, If(prompts, Me.PromptChar, ControlChars.NullChar))
            ElseIf prompts Then
                intText = New String(Me.PromptChar, Math.Max(0, Me._intDigits - intText.Length)) & intText
            End If
            sb.Append(intText)
            If Me._fracDigits > 0 AndAlso (prompts OrElse Me._inFraction OrElse Me._frac.Length > 0) Then
                sb.Append(decimalSeparator)
                sb.Append(Me._frac)
                If prompts Then sb.Append(Me.PromptChar, Me._fracDigits - Me._frac.Length)
            End If
            If literals Then sb.Append(Me._suffix)
            Return sb.ToString()
        End Function

        ''' <summary>The integer digits with the mask's group separators; with a prompt character, the empty
        ''' places of the mask shown too.</summary>
        Private Function Group(ByVal digits As String, ByVal prompt As Char) As String
            Dim separator As String = Me._culture.NumberFormat.NumberGroupSeparator
            Dim total As Integer = If(prompt = ControlChars.NullChar, digits.Length, Me._intDigits)
            Dim padded As String = New String(If(prompt = ControlChars.NullChar, " "c, prompt), Math.Max(0, total - digits.Length)) & digits
            Dim sb As New StringBuilder()
            Dim groupIndex As Integer = Me._groupSizes.Count - 1
            Dim inGroup As Integer = 0
            For i As Integer = padded.Length - 1 To 0 Step -1
                If inGroup = Me._groupSizes(Math.Max(0, groupIndex)) AndAlso groupIndex > 0 Then
                    Dim isPrompt As Boolean = i < padded.Length - digits.Length
                    sb.Insert(0, If(isPrompt, New String(prompt, 1), separator))
                    groupIndex -= 1
                    inGroup = 0
                End If
                sb.Insert(0, padded(i))
                inGroup += 1
            Next
            Return sb.ToString()
        End Function

#End Region

#Region "Values"

        ''' <summary>The value the input stands for, as dataType; Nothing when nothing is typed. Throws
        ''' FormatException when the input is incomplete or no value of dataType.</summary>
        Public Function GetValue(ByVal dataType As Type) As Object
            Return Me.GetValue(dataType, MaskMode.Raw)
        End Function

        ''' <summary>As GetValue; text values hold the input in dataMode.</summary>
        Public Function GetValue(ByVal dataType As Type, ByVal dataMode As MaskMode) As Object
            If Me.IsEmpty Then Return Nothing
            If dataType Is Nothing Then dataType = GetType(String)
            If Me._numeric Then
                Dim raw As String = Me.GetText(MaskMode.Raw)
                If raw = "-" OrElse raw.Length = 0 Then raw = "0"
                If raw.EndsWith(".") Then raw = raw.Substring(0, raw.Length - 1)
                Dim number As Decimal = Decimal.Parse(raw, NumberStyles.AllowLeadingSign Or NumberStyles.AllowDecimalPoint, CultureInfo.InvariantCulture)
                If dataType Is GetType(String) Then Return Me.GetText(MaskMode.IncludeLiterals)
                Return Convert.ChangeType(number, If(Nullable.GetUnderlyingType(dataType), dataType), CultureInfo.InvariantCulture)
            End If
            If Me._dateFormat IsNot Nothing AndAlso (dataType Is GetType(DateTime) OrElse dataType Is GetType(Object)) Then
                If Not Me.IsComplete Then Throw New FormatException("The date is incomplete.")
                Return DateTime.ParseExact(Me.GetText(MaskMode.IncludeLiterals), Me._dateFormat, Me._culture)
            End If
            If Not Me.IsComplete Then Throw New FormatException("Required input is missing.")
            Dim text As String = Me.GetText(dataMode)
            If dataType Is GetType(String) OrElse dataType Is GetType(Object) Then Return text
            text = Me.GetText(MaskMode.Raw)
            Return Convert.ChangeType(text, If(Nullable.GetUnderlyingType(dataType), dataType), Me._culture)
        End Function

        ''' <summary>Fills the input from value (Nothing or DBNull clears it).</summary>
        Public Sub SetValue(ByVal value As Object)
            Me.Clear()
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return
            If Me._numeric AndAlso Not TypeOf value Is String Then
                Dim number As Decimal = Convert.ToDecimal(value, CultureInfo.InvariantCulture)
                number = Math.Round(number, Me._fracDigits, MidpointRounding.AwayFromZero)
                Me._negative = number < 0 AndAlso Me._allowNegative
                ' The value fills the fraction digits of the mask (12.5 in nnn.nn is 12.50).
                Dim text As String = Math.Abs(number).ToString(If(Me._fracDigits > 0, "0." & New String("0"c, Me._fracDigits), "0"), CultureInfo.InvariantCulture)
                Dim parts As String() = text.Split("."c)
                Me._int = If(parts(0) = "0" AndAlso parts.Length > 1, "0", parts(0))
                If Me._int.Length > Me._intDigits Then Me._int = Me._int.Substring(Me._int.Length - Me._intDigits)
                If parts.Length > 1 AndAlso Me._fracDigits > 0 Then
                    Me._frac = parts(1)
                    Me._inFraction = True
                End If
                Return
            End If
            If Me._dateFormat IsNot Nothing AndAlso TypeOf value Is DateTime Then
                Me.SetText(DirectCast(value, DateTime).ToString(Me._dateFormat, Me._culture))
                Return
            End If
            Dim formattable As IFormattable = TryCast(value, IFormattable)
            If formattable IsNot Nothing Then
                Me.SetText(formattable.ToString(Nothing, Me._culture))
            Else
                Me.SetText(value.ToString())
            End If
        End Sub

#End Region

    End Class

End Namespace
