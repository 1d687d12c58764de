' Stand-in part of the control vendor's ImageAndTextUIElement (Infragistics.Win; the rest is
' stubs/Infragistics/Elements.vb): whether the alignments turn with vertical text. Written from the callers in Infragistics.
Namespace Infragistics.Win

    Partial Public Class ImageAndTextUIElement

        Private _translateAlignments As Boolean

        ''' <summary>True when, for vertical text, the horizontal and vertical alignments are swapped.</summary>
        Public Property TranslateAlignments() As Boolean
            Get
                Return Me._translateAlignments
            End Get
            Set(ByVal value As Boolean)
                Me._translateAlignments = value
            End Set
        End Property
    End Class

End Namespace
