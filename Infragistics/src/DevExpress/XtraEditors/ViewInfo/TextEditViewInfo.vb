' Computes layout, hit testing, display text and tooltip decisions for a text editor's view.
' CalcContentRect derives the mask box rectangle from the content rectangle and the measured text
' height. That rectangle then decides tooltip eligibility and the hint check. Assign, Reset and
' Offset keep it in step with the base layout state. Display text is either hidden behind the
' item's password character or re-cased before it is shown or used in tooltips.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraEditors.ViewInfo

    Public Class TextEditViewInfo
        Inherits BaseEditViewInfo

        Protected fMaskBoxRect As Rectangle

        Public Sub New(ByVal repositoryItem As RepositoryItem)
            MyBase.New(repositoryItem)
        End Sub

        ''' <summary>
        ''' Copies the mask box rectangle only when the source is also a TextEditViewInfo; other
        ''' sources get just the base state.
        ''' </summary>
        Protected Overrides Sub Assign(ByVal info As BaseControlViewInfo)
            MyBase.Assign(info)
            Dim calc As TextEditViewInfo = TryCast(info, TextEditViewInfo)
            If calc Is Nothing Then Return
            fMaskBoxRect = calc.fMaskBoxRect
        End Sub

        Public Overridable ReadOnly Property MaskBoxRect() As Rectangle
            Get
                Return fMaskBoxRect
            End Get
        End Property

        Public Shadows ReadOnly Property Item() As RepositoryItemTextEdit
            Get
                Return TryCast(MyBase.Item, RepositoryItemTextEdit)
            End Get
        End Property

        Public Overrides Sub Reset()
            fMaskBoxRect = Rectangle.Empty
            MyBase.Reset()
        End Sub

        Public Overridable ReadOnly Property AllowMaskBox() As Boolean
            Get
                ' With field bindings shown, the mask box is allowed only when there is no binding
                ' text.
                If Not ShowFieldBindings Then Return True
                Return String.Equals(GetDataBindingText(), "")
            End Get
        End Property

        Public Overridable ReadOnly Property AllowDrawText() As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property DefaultAllowDrawFocusRect() As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property AllowDrawContent() As Boolean
            Get
                ' The view info paints the content itself when there is no owning TextEdit, or
                ' when the mask box is not in use.
                Return OwnerEdit Is Nothing OrElse Not AllowMaskBox
            End Get
        End Property

        Public Shadows ReadOnly Property OwnerEdit() As TextEdit
            Get
                Return TryCast(MyBase.OwnerEdit, TextEdit)
            End Get
        End Property

        ''' <summary>
        ''' The mask box spans the content width but is shrunk to the text height and aligned
        ''' vertically. For example, with content Y=10, Height=30 and text height 14, centering
        ''' gives Y=10+(30-14)\2=18, bottom alignment gives Y=40-14=26, and top alignment keeps
        ''' Y=10, all with Height=14.
        ''' </summary>
        Protected Overrides Sub CalcContentRect(ByVal bounds As Rectangle)
            MyBase.CalcContentRect(bounds)
            fMaskBoxRect = ContentRect
            ' If the text is at least as tall as the content area, the mask box keeps the whole
            ' content rectangle.
            If TextSize.Height >= ContentRect.Height Then Return
            Dim hdiff As Integer = TextSize.Height
            Select Case PaintStyle.VAlignment
                Case VertAlignment.Bottom
                    fMaskBoxRect.Y = ContentRect.Bottom - hdiff
                Case VertAlignment.Top
                Case Else
                    fMaskBoxRect.Y = ContentRect.Y + (ContentRect.Height - hdiff) \ 2
            End Select
            fMaskBoxRect.Height = hdiff
        End Sub

        Public Overrides ReadOnly Property IsSupportIncrementalSearch() As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides Function CalcHitInfo(ByVal p As Point) As EditHitInfo
            Dim info As EditHitInfo = MyBase.CalcHitInfo(p)
            If Bounds.Contains(p) Then
                If ContentRect.Contains(p) Then
                    info.SetHitTest(EditHitTest.MaskBox)
                End If
            End If
            Return info
        End Function

        Public Overrides Sub Offset(ByVal x As Integer, ByVal y As Integer)
            MyBase.Offset(x, y)
            ' An empty rectangle is left as is, since offsetting it would make IsEmpty false and
            ' defeat the check in CalcShowHint.
            If Not fMaskBoxRect.IsEmpty Then
                fMaskBoxRect.Offset(x, y)
            End If
        End Sub

        Protected Overrides Function CalcMinHeightCore(ByVal g As System.Drawing.Graphics) As Integer
            Dim minHeight As Integer = 0
            ' Measures a fixed sample text instead of the current text, so the minimum height does
            ' not depend on the content. Finally restores the real text even if measuring throws.
            Dim oldText As String = fDisplayText
            fDisplayText = "Wg"
            Try
                minHeight = MyBase.CalcMinHeightCore(g)
            Finally
                fDisplayText = oldText
            End Try
            Return minHeight
        End Function

        Protected Overrides Function GetDisplayText() As String
            Dim res As String = MyBase.GetDisplayText()
            If res Is Nothing Then Return res
            ' A password character replaces every character one for one, so an 8-character value
            ' shows 8 masks, and casing is not applied.
            If Item.PasswordChar <> ChrW(0) Then Return New String(Item.PasswordChar, res.Length)
            Select Case Item.CharacterCasing
                Case CharacterCasing.Lower
                    Return res.ToLower()
                Case CharacterCasing.Upper
                    Return res.ToUpper()
                Case Else
                    Return res
            End Select
        End Function

        Protected Overridable Function IsTextToolTipPoint(ByVal point As Point) As Boolean
            Return MaskBoxRect.Contains(point)
        End Function

        Protected Overrides Function CalcTextToolTipInfo(ByVal point As Point) As ToolTipControlInfo
            ' No text tooltip is given outside the mask box, for empty text, or when a password
            ' character is set.
            If Not IsTextToolTipPoint(point) OrElse DisplayText Is Nothing OrElse DisplayText.Length = 0 OrElse Item.PasswordChar <> ChrW(0) Then Return Nothing
            Return New ToolTipControlInfo("Text", DisplayText)
        End Function

        Protected Overridable Function GetToolTipText() As String
            ' Caps the text at 500 characters, so an 800-character value yields its first 500.
            If DisplayText.Length <= 500 Then Return DisplayText
            Return DisplayText.Substring(0, 500)
        End Function

        Protected Overridable Function GetTextToolTipWidth() As Integer
            Return 0
        End Function

        Protected Overrides Sub CalcShowHint()
            ' Marked as calculated before the early return, so an empty mask box still counts as
            ' calculated, with no tooltip.
            toolTipInfoCalculated = True
            ShowTextToolTip = False
            If MaskBoxRect.IsEmpty Then Return
            Dim sz As Size = CalcTextSizeCore(Nothing, DisplayText, GetTextToolTipWidth())
            ' Shows the hint when the text fills or overflows the mask box; for example, a width
            ' of 100 against a measured width of 100 already counts.
            ShowTextToolTip = MaskBoxRect.Width <= sz.Width OrElse MaskBoxRect.Height < sz.Height
        End Sub
    End Class
End Namespace
