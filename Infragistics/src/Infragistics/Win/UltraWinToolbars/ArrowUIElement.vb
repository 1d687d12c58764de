' Draws an arrow bitmap supplied by the toolbars manager for a given orientation and size,
' recoloured to the element's fore colour. The constructor stores the manager, orientation and
' size, and Initialize lets an existing element switch orientation and size. The Image getter
' fetches the bitmap from these fields on each read, so a change takes effect on the next paint,
' while setting Image throws. GetImageAttributes maps magenta pixels to the fore colour.
#Region "Imports"

Imports System
Imports System.Drawing

Imports Infragistics.Win
Imports Infragistics.Shared
Imports Infragistics.Win.UltraWinToolbars
Imports System.Windows.Forms


#End Region ' Imports

Namespace Infragistics.Win.UltraWinToolbars
    
#Region "ArrowUIElement"

    Public Class ArrowUIElement
        Inherits Infragistics.Win.ImageUIElementBase

        Private orientation As ArrowOrientation
        Private size As ArrowSize
        Private toolbarsManager As UltraToolbarsManager = Nothing

        Public Sub New(ByVal parentElement As UIElement, ByVal toolbarsManager As UltraToolbarsManager, ByVal orientation As ArrowOrientation, ByVal size As ArrowSize)
            MyBase.New(parentElement)

            Me.toolbarsManager = toolbarsManager
            Me.orientation = orientation
            Me.size = size
        End Sub

        ''' <summary>
        ''' Lets a reused element point at a different arrow without being rebuilt; Image reads
        ''' these fields when it is next asked.
        ''' </summary>
        Protected Friend Sub Initialize(ByVal orientation As ArrowOrientation, ByVal size As ArrowSize)
            Me.orientation = orientation
            Me.size = size
        End Sub

        Public Overrides Property Image() As System.Drawing.Image
            Get
                Return Me.toolbarsManager.GetArrowBitmap(orientation, size)
            End Get
            Set(ByVal value As System.Drawing.Image)
                Throw New NotSupportedException(SR.GetString("LE_V2_Exception_0"))
            End Set
        End Property

        Protected Overrides Function GetImageAttributes(ByRef drawParams As UIElementDrawParams) As System.Drawing.Imaging.ImageAttributes
            ' If the fore color is changed then the arrow color is not updated. Overrode this method
            ' and updated the image attributes so arrows look like how are they suppossed to.
            '
            Dim ia As System.Drawing.Imaging.ImageAttributes = MyBase.GetImageAttributes(drawParams)

            Dim fc As Color = drawParams.AppearanceData.ForeColor
            ' Magenta in the bitmap is the colour that gets replaced. For example, with ForeColor
            ' Black, every magenta pixel is drawn black. If the fore colour is itself magenta, the
            ' base attributes are returned unchanged.
            If fc <> Color.Magenta Then
                ' An upper bound of 0 gives a single-entry remap table.
                Dim cms() As System.Drawing.Imaging.ColorMap = New System.Drawing.Imaging.ColorMap(0) {}
                cms(0) = New System.Drawing.Imaging.ColorMap()
                cms(0).NewColor = fc
                cms(0).OldColor = Color.Magenta

                ia.SetRemapTable(cms)
            End If

            Return ia
        End Function

        ''' <summary>
        ''' The declared order is not by size: Small is 0, Medium 1, ExtraLarge 2 and Large 3.
        ''' </summary>
        Public Enum ArrowSize
            Small
            Medium
            ExtraLarge
            Large
        End Enum

        Public Enum ArrowOrientation
            Down
            Up
            Right
            Left
        End Enum

    End Class
#End Region

End Namespace
