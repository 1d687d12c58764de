' Stand-in for the other vendor's calculator popup that Infragistics' CalcEdit.vb, RepositoryItemCalcEdit.vb,
' PopupCalcEditFormViewInfo.vb and the Popup calculator buttons belong to (DevExpress.XtraEditors.Popup:
' PopupCalcEditForm, a calculator of digit, operator and memory buttons working on the editor's decimal value,
' and CustomBlobPopupFormViewInfo; CalcStatus and CalcButtonType; Controls.ConvertEditValueEventArgs with the
' repository item's ParseEditValue event). Written from the callers in Infragistics' DevExpress folder.
Imports System.ComponentModel
Imports System.Globalization
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraEditors.Controls

    ''' <summary>A value being converted; a handler that converts it sets Handled.</summary>
    Public Class ConvertEditValueEventArgs
        Inherits EventArgs
        Private _value As Object
        Private _handled As Boolean

        Public Sub New(ByVal value As Object)
            _value = value
        End Sub

        Public Property Value() As Object
            Get
                Return _value
            End Get
            Set(ByVal value As Object)
                _value = value
            End Set
        End Property

        Public Property Handled() As Boolean
            Get
                Return _handled
            End Get
            Set(ByVal value As Boolean)
                _handled = value
            End Set
        End Property
    End Class

    Public Delegate Sub ConvertEditValueEventHandler(ByVal sender As Object, ByVal e As ConvertEditValueEventArgs)

End Namespace

Namespace DevExpress.XtraEditors.Repository

    Partial Public Class RepositoryItem

        Public Event ParseEditValue As ConvertEditValueEventHandler
        Public Event FormatEditValue As ConvertEditValueEventHandler

        ''' <summary>The value's alignment when the style sets none.</summary>
        Public Overridable ReadOnly Property DefaultAlignment() As HorzAlignment
            Get
                Return HorzAlignment.Near
            End Get
        End Property

        ''' <summary>Lets ParseEditValue handlers turn an entered value into the edit value.</summary>
        Protected Friend Function DoParseEditValue(ByVal value As Object) As ConvertEditValueEventArgs
            Dim e As New ConvertEditValueEventArgs(value)
            RaiseEvent ParseEditValue(OwnerEdit, e)
            Return e
        End Function

        ''' <summary>Lets FormatEditValue handlers turn the edit value into the value shown.</summary>
        Protected Friend Function DoFormatEditValue(ByVal value As Object) As ConvertEditValueEventArgs
            Dim e As New ConvertEditValueEventArgs(value)
            RaiseEvent FormatEditValue(OwnerEdit, e)
            Return e
        End Function
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Popup

    Public Enum CalcStatus
        Ok = 0
        [Error] = 1
    End Enum

    Public Enum CalcButtonType
        None = 0
        Digit
        DecimalPoint
        Sign
        Add
        Subtract
        Multiply
        Divide
        Equal
        Percent
        Sqrt
        Reciprocal
        Back
        ClearEntry
        Clear
        MemoryClear
        MemoryRead
        MemoryStore
        MemoryAdd
    End Enum

    ''' <summary>The view info of a popup with OK/close buttons under its content.</summary>
    Public Class CustomBlobPopupFormViewInfo
        Inherits PopupBaseSizeableFormViewInfo

        Public Sub New(ByVal form As PopupBaseForm)
            MyBase.New(form)
        End Sub

        Protected Overrides Function CalcSizeBarContentHeight() As Integer
            Return 22
        End Function
    End Class

    ''' <summary>The calculator editor's popup: a display line over digit, operator and memory buttons.
    ''' Operators act as entered, each on the result so far (12 + 3 * 2 = 30).</summary>
    Public Class PopupCalcEditForm
        Inherits CustomBlobPopupForm
        Private _display As String = "0"
        Private _accumulator As Decimal
        Private _pending As CalcButtonType = CalcButtonType.None
        Private _newEntry As Boolean = True
        Private _memory As Decimal
        Private _status As CalcStatus = CalcStatus.Ok
        Private _buttons As New List(Of DevExpress.XtraEditors.Popup.CalculatorButton)()

        Public Sub New(ByVal ownerEdit As CalcEdit)
            MyBase.New(ownerEdit)
            AllowSizing = False
            For Each row As String() In New String()() { _
                New String() {"MC", "7", "8", "9", "/", "sqrt"}, _
                New String() {"MR", "4", "5", "6", "*", "%"}, _
                New String() {"MS", "1", "2", "3", "-", "1/x"}, _
                New String() {"M+", "0", "+/-", CalcEdit.DecimalSeparator, "+", "="}, _
                New String() {"", "", "", "Back", "CE", "C"}}
                For Each caption As String In row
                    Dim button As New DevExpress.XtraEditors.Popup.CalculatorButton()
                    button.Text = caption
                    button.ButtonType = TypeOfCaption(caption)
                    button.Visible = caption.Length > 0
                    Dim current As DevExpress.XtraEditors.Popup.CalculatorButton = button
                    AddHandler button.Click, Sub(s, e) ProcessButton(current.ButtonType, current.Text)
                    _buttons.Add(button)
                    Controls.Add(button)
                Next
            Next
        End Sub

        Private Shared Function TypeOfCaption(ByVal caption As String) As CalcButtonType
            Select Case caption
                Case "" : Return CalcButtonType.None
                Case "MC" : Return CalcButtonType.MemoryClear
                Case "MR" : Return CalcButtonType.MemoryRead
                Case "MS" : Return CalcButtonType.MemoryStore
                Case "M+" : Return CalcButtonType.MemoryAdd
                Case "/" : Return CalcButtonType.Divide
                Case "*" : Return CalcButtonType.Multiply
                Case "-" : Return CalcButtonType.Subtract
                Case "+" : Return CalcButtonType.Add
                Case "=" : Return CalcButtonType.Equal
                Case "%" : Return CalcButtonType.Percent
                Case "sqrt" : Return CalcButtonType.Sqrt
                Case "1/x" : Return CalcButtonType.Reciprocal
                Case "+/-" : Return CalcButtonType.Sign
                Case "Back" : Return CalcButtonType.Back
                Case "CE" : Return CalcButtonType.ClearEntry
                Case "C" : Return CalcButtonType.Clear
            End Select
            If caption = CalcEdit.DecimalSeparator Then Return CalcButtonType.DecimalPoint
            Return CalcButtonType.Digit
        End Function

        Public Shadows ReadOnly Property OwnerEdit() As CalcEdit
            Get
                Return TryCast(MyBase.OwnerEdit, CalcEdit)
            End Get
        End Property

        Public Shadows ReadOnly Property Properties() As RepositoryItemCalcEdit
            Get
                Return OwnerEdit.Properties
            End Get
        End Property

        Protected Overrides Function CreateViewInfo() As PopupBaseFormViewInfo
            Return New PopupCalcEditFormViewInfo(Me)
        End Function

        Protected Overrides Function CreatePainter() As PopupBaseFormPainter
            Return New PopupCalcEditFormPainter()
        End Function

        Protected Overrides Sub SetupButtons()
            fShowOkButton = False
            fCloseButtonStyle = BlobCloseButtonStyle.None
        End Sub

        Public ReadOnly Property Status() As CalcStatus
            Get
                Return _status
            End Get
        End Property

        ''' <summary>The number being entered or the last result, as shown.</summary>
        Public ReadOnly Property DisplayText() As String
            Get
                Return _display
            End Get
        End Property

        Public ReadOnly Property Value() As Decimal
            Get
                If _status = CalcStatus.Error Then Return 0D
                Return CalcEdit.ToDecimal(_display)
            End Get
        End Property

        ''' <summary>The result: a pending operation is carried out first.</summary>
        Public Overrides ReadOnly Property ResultValue() As Object
            Get
                If _pending <> CalcButtonType.None AndAlso _status = CalcStatus.Ok Then ProcessButton(CalcButtonType.Equal, "=")
                If _status = CalcStatus.Error Then Return OwnerEdit.EditValue
                Return Properties.CheckMaxFractionLength(Value)
            End Get
        End Property

        Public Overrides Sub ShowPopupForm()
            ClearAll()
            SetDisplay(OwnerEdit.Value)
            MyBase.ShowPopupForm()
        End Sub

        Public Overrides Function CalcFormSize() As Size
            Return CalcFormSize(New Size(6 * 34 + 6, 5 * 26 + 6))
        End Function

        Protected Overrides Sub OnLayout(ByVal e As LayoutEventArgs)
            MyBase.OnLayout(e)
            If _buttons Is Nothing OrElse ViewInfo Is Nothing Then Return
            ViewInfo.CalcViewInfo(Nothing, ClientRectangle)
            Dim area As Rectangle = Rectangle.Inflate(ViewInfo.ContentRect, -3, -3)
            Dim w As Integer = Math.Max(10, area.Width \ 6)
            Dim h As Integer = Math.Max(10, area.Height \ 5)
            For i As Integer = 0 To _buttons.Count - 1
                _buttons(i).Bounds = New Rectangle(area.X + (i Mod 6) * w, area.Y + (i \ 6) * h, w - 2, h - 2)
            Next
        End Sub

        Public Overrides Sub ProcessKeyPress(ByVal e As KeyPressEventArgs)
            Dim c As Char = e.KeyChar
            If Char.IsDigit(c) Then
                ProcessButton(CalcButtonType.Digit, c.ToString())
            ElseIf c = "."c OrElse c = ","c OrElse c.ToString() = CalcEdit.DecimalSeparator Then
                ProcessButton(CalcButtonType.DecimalPoint, CalcEdit.DecimalSeparator)
            Else
                Select Case c
                    Case "+"c : ProcessButton(CalcButtonType.Add, "+")
                    Case "-"c : ProcessButton(CalcButtonType.Subtract, "-")
                    Case "*"c : ProcessButton(CalcButtonType.Multiply, "*")
                    Case "/"c : ProcessButton(CalcButtonType.Divide, "/")
                    Case "="c : ProcessButton(CalcButtonType.Equal, "=")
                    Case "%"c : ProcessButton(CalcButtonType.Percent, "%")
                    Case "@"c : ProcessButton(CalcButtonType.Sqrt, "sqrt")
                    Case "r"c, "R"c : ProcessButton(CalcButtonType.Reciprocal, "1/x")
                    Case ControlChars.Back : ProcessButton(CalcButtonType.Back, "Back")
                End Select
            End If
            e.Handled = True
        End Sub

        Public Overrides Sub ProcessKeyDown(ByVal e As KeyEventArgs)
            Select Case e.KeyCode
                Case Keys.Delete
                    ProcessButton(CalcButtonType.ClearEntry, "CE")
                    e.Handled = True
                Case Keys.F9
                    ProcessButton(CalcButtonType.Sign, "+/-")
                    e.Handled = True
            End Select
        End Sub

        Private Sub ClearAll()
            _display = "0"
            _accumulator = 0D
            _pending = CalcButtonType.None
            _newEntry = True
            _status = CalcStatus.Ok
        End Sub

        Private Sub SetDisplay(ByVal value As Decimal)
            _display = Properties.CheckMaxFractionLength(value).ToString("G29", CultureInfo.CurrentCulture)
        End Sub

        Private Sub SetError()
            _status = CalcStatus.Error
            _display = Localizer.Active.GetLocalizedString(StringId.CalcError)
            _pending = CalcButtonType.None
            _newEntry = True
        End Sub

        ''' <summary>The pending operation applied to the result so far and the current number.</summary>
        Private Function Apply(ByVal op As CalcButtonType, ByVal left As Decimal, ByVal right As Decimal, ByRef result As Decimal) As Boolean
            Try
                Select Case op
                    Case CalcButtonType.Add : result = left + right
                    Case CalcButtonType.Subtract : result = left - right
                    Case CalcButtonType.Multiply : result = left * right
                    Case CalcButtonType.Divide
                        If right = 0D Then Return False
                        result = left / right
                    Case Else : result = right
                End Select
                Return True
            Catch ex As OverflowException
                Return False
            End Try
        End Function

        ''' <summary>Carries out one calculator button, then shows the result in the editor.</summary>
        Public Sub ProcessButton(ByVal type As CalcButtonType, ByVal text As String)
            If _status = CalcStatus.Error AndAlso type <> CalcButtonType.Clear AndAlso type <> CalcButtonType.ClearEntry AndAlso type <> CalcButtonType.Digit Then Return
            If _status = CalcStatus.Error Then ClearAll()
            Dim current As Decimal = Value
            Select Case type
                Case CalcButtonType.Digit
                    If _newEntry OrElse _display = "0" Then _display = text Else _display &= text
                    _newEntry = False
                Case CalcButtonType.DecimalPoint
                    If _newEntry Then
                        _display = "0" & CalcEdit.DecimalSeparator
                    ElseIf _display.IndexOf(CalcEdit.DecimalSeparator) < 0 Then
                        _display &= CalcEdit.DecimalSeparator
                    End If
                    _newEntry = False
                Case CalcButtonType.Back
                    If Not _newEntry Then
                        _display = _display.Substring(0, _display.Length - 1)
                        If _display.Length = 0 OrElse _display = "-" Then _display = "0"
                    End If
                Case CalcButtonType.Sign
                    SetDisplay(-current)
                Case CalcButtonType.Add, CalcButtonType.Subtract, CalcButtonType.Multiply, CalcButtonType.Divide
                    If _pending <> CalcButtonType.None AndAlso Not _newEntry Then
                        Dim result As Decimal
                        If Not Apply(_pending, _accumulator, current, result) Then
                            SetError()
                            Exit Select
                        End If
                        SetDisplay(result)
                        current = result
                    End If
                    _accumulator = current
                    _pending = type
                    _newEntry = True
                Case CalcButtonType.Equal
                    If _pending <> CalcButtonType.None Then
                        Dim result As Decimal
                        If Not Apply(_pending, _accumulator, current, result) Then
                            SetError()
                            Exit Select
                        End If
                        SetDisplay(result)
                        _pending = CalcButtonType.None
                    End If
                    _newEntry = True
                Case CalcButtonType.Percent
                    SetDisplay(If(_pending = CalcButtonType.None, current / 100D, _accumulator * current / 100D))
                    _newEntry = True
                Case CalcButtonType.Sqrt
                    If current < 0D Then
                        SetError()
                    Else
                        SetDisplay(CDec(Math.Sqrt(CDbl(current))))
                        _newEntry = True
                    End If
                Case CalcButtonType.Reciprocal
                    If current = 0D Then
                        SetError()
                    Else
                        SetDisplay(1D / current)
                        _newEntry = True
                    End If
                Case CalcButtonType.ClearEntry
                    _display = "0"
                    _newEntry = True
                Case CalcButtonType.Clear
                    ClearAll()
                Case CalcButtonType.MemoryClear
                    _memory = 0D
                Case CalcButtonType.MemoryRead
                    SetDisplay(_memory)
                    _newEntry = True
                Case CalcButtonType.MemoryStore
                    _memory = current
                    _newEntry = True
                Case CalcButtonType.MemoryAdd
                    _memory += current
                    _newEntry = True
            End Select
            OwnerEdit.RefreshDisplayText()
        End Sub
    End Class

End Namespace
