' Stand-in for the control vendor's ParsedMask (Infragistics.Win.UltraWinMaskedEdit), which is not in the code base.
' Written from the callers in Infragistics: an input mask parsed once, which applies itself to a text (on the mask engine of MaskInfo.vb).
Namespace Infragistics.Win.UltraWinMaskedEdit

    Public Class ParsedMask
        Private ReadOnly _mask As String

        Public Sub New(ByVal mask As String)
            Me._mask = mask
        End Sub

        Public ReadOnly Property Mask() As String
            Get
                Return Me._mask
            End Get
        End Property

        ''' <summary>The text put through the mask, in the given mode; numCharsApplied is how many of its
        ''' characters the mask took.</summary>
        Public Function ApplyMask(ByVal text As String, ByVal maskMode As MaskMode, ByVal promptChar As Char, ByVal padChar As Char, ByRef numCharsApplied As Integer) As String
            Dim info As New MaskInfo(Me._mask, Nothing)
            info.PromptChar = promptChar
            info.PadChar = padChar
            numCharsApplied = 0
            If text IsNot Nothing Then
                Dim caret As Integer = 0
                For Each c As Char In text
                    Dim nextCaret As Integer = info.InputChar(c, caret)
                    If nextCaret >= 0 Then
                        numCharsApplied += 1
                        caret = nextCaret
                    End If
                Next
            End If
            Return info.GetText(maskMode)
        End Function
    End Class

End Namespace
