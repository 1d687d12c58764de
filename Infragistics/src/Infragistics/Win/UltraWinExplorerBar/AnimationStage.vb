#Region "Using directives"
#End Region

Namespace Infragistics.Win.UltraWinExplorerBar
    ''' <summary>
    ''' Package-level, internal structure which represents an ImageSource and 
    ''' its alphaLevel, destination and source rectangles.
    ''' </summary>
    Friend Class AnimationStage
        ''' <summary>
        ''' The image is fixed for the lifetime of this stage.
        ''' </summary>
        Friend Sub New(ByVal img As System.Drawing.Image)
            Image = img
        End Sub

        ''' <summary>
        ''' Only alpha and rectangles change here, so one stage can be reused for each frame of an
        ''' animation.
        ''' </summary>
        Friend Sub Initialize(ByVal alphaLevel As Short, ByVal source As System.Drawing.Rectangle, ByVal destination As System.Drawing.Rectangle)
            Me.AlphaLevel = alphaLevel
            Me.Source = source
            Me.Destination = destination
        End Sub


        ''' <summary>
        ''' Draws the Source part of the image into Destination at AlphaLevel.
        ''' </summary>
        Friend Sub Draw(ByVal g As System.Drawing.Graphics)
            'no image attributes
            Infragistics.Win.DrawUtility.DrawImage(g, Me.Image, Me.AlphaLevel, Me.Destination, Me.Source, Me.Destination, Nothing, False)
        End Sub

        'private member variables
        Private alphaLevel As Short
        Private image As System.Drawing.Image
        Private destination As System.Drawing.Rectangle
        Private source As System.Drawing.Rectangle

    End Class
End Namespace
