' Stand-in helper for the control vendor's UIElementDrawParams.CreateSolidBrush (Infragistics.Win), written from
' the schedule callers in Infragistics.
Imports System.Drawing

Namespace Infragistics.Win

    ''' <summary>
    ''' A solid brush in a colour, for the draw params. An extension method, so that a family's own instance
    ''' CreateSolidBrush on UIElementDrawParams (the dock family has one) takes precedence when both are built.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> _
    Public Module UIElementDrawParamsBrushExtensions
        <System.Runtime.CompilerServices.Extension()> _
        Public Function CreateSolidBrush(ByVal drawParams As UIElementDrawParams, ByVal color As Color) As Brush
            Return New SolidBrush(color)
        End Function
    End Module

End Namespace
