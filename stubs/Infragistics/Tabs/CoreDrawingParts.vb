' Stand-in parts of core classes of the control vendor (Infragistics.Win, Infragistics.Win.IGControls; the rest is in
' stubs/Infragistics/*.vb and Common/) that the Tabs family calls: colours, the rounded tab path, margins'
' serialization, the appearance data's set properties, the context menu's image list, and the drawing params' border
' drawing with a 3D base colour. Written from the callers in Infragistics (UltraWinTabs, UltraWinTabbedMdi).

Imports System.Drawing.Drawing2D

Namespace Infragistics.Win

    Partial Public NotInheritable Class DrawUtility

        Public Shared Function DarkDark(ByVal color As Color) As Color
            Return ControlPaint.DarkDark(color)
        End Function

        ''' <summary>The outline of the rectangle with the given corners rounded by the radius.</summary>
        Public Shared Function GetRoundedRectPath(ByVal rect As Rectangle, ByVal radius As Integer, ByVal roundedCorners As Corners) As GraphicsPath
            Dim path As New GraphicsPath()
            Dim d As Integer = Math.Max(1, Math.Min(radius * 2, Math.Min(rect.Width, rect.Height)))
            If (roundedCorners And Corners.TopLeft) <> 0 Then path.AddArc(rect.X, rect.Y, d, d, 180, 90) Else path.AddLine(rect.X, rect.Y, rect.X, rect.Y)
            If (roundedCorners And Corners.TopRight) <> 0 Then path.AddArc(rect.Right - d, rect.Y, d, d, 270, 90) Else path.AddLine(rect.Right, rect.Y, rect.Right, rect.Y)
            If (roundedCorners And Corners.BottomRight) <> 0 Then path.AddArc(rect.Right - d, rect.Bottom - d, d, d, 0, 90) Else path.AddLine(rect.Right, rect.Bottom, rect.Right, rect.Bottom)
            If (roundedCorners And Corners.BottomLeft) <> 0 Then path.AddArc(rect.X, rect.Bottom - d, d, d, 90, 90) Else path.AddLine(rect.X, rect.Bottom, rect.X, rect.Bottom)
            path.CloseFigure()
            Return path
        End Function
    End Class

    Partial Public Structure AppearanceData
        ''' <summary>True when any of the given properties is set.</summary>
        Public Function HavePropertiesBeenSet(ByVal props As AppearancePropFlags) As Boolean
            Return (Me.GetSetFlags() And props) <> 0
        End Function
    End Structure

    Partial Public Structure UIElementDrawParams
        ''' <summary>Draws the borders in the border colour (the 3D base colour is not used by the plain renderer).</summary>
        Public Sub DrawBorders(ByVal borderStyle As UIElementBorderStyle, ByVal sides As Border3DSide, ByVal borderColor As Color, ByVal borderColor3DBase As Color, ByVal rect As Rectangle, ByVal invalidRect As Rectangle)
            Me.DrawBorders(borderStyle, sides, borderColor, rect, invalidRect)
        End Sub
    End Structure

    Partial Public Class Margins
        Public Function ShouldSerializeLeft() As Boolean
            Return Me.Left <> 0
        End Function

        Public Function ShouldSerializeTop() As Boolean
            Return Me.Top <> 0
        End Function

        Public Function ShouldSerializeRight() As Boolean
            Return Me.Right <> 0
        End Function

        Public Function ShouldSerializeBottom() As Boolean
            Return Me.Bottom <> 0
        End Function

        Public Function Clone() As Object
            Return New Margins(Me.Left, Me.Top, Me.Right, Me.Bottom, False)
        End Function
    End Class

    Partial Public NotInheritable Class VisualStudio2005ColorTable

        Partial Public NotInheritable Class VisualStudio2005Colors

            Public ReadOnly Property TabBorderColor() As Color
                Get
                    Return Color.FromArgb(172, 168, 153)
                End Get
            End Property

            Public ReadOnly Property TabSelectedBorderColor() As Color
                Get
                    Return Color.FromArgb(127, 157, 185)
                End Get
            End Property

            Public ReadOnly Property TabGradientLight() As Color
                Get
                    Return Color.FromArgb(252, 252, 254)
                End Get
            End Property

            Public ReadOnly Property TabGradientDark() As Color
                Get
                    Return Color.FromArgb(236, 233, 216)
                End Get
            End Property
        End Class
    End Class

End Namespace

Namespace Infragistics.Win.IGControls

    Partial Public Class IGContextMenu
        Private _imageList As ImageList

        ''' <summary>The images of the menu's items.</summary>
        Public Property ImageList() As ImageList
            Get
                Return Me._imageList
            End Get
            Set(ByVal value As ImageList)
                Me._imageList = value
            End Set
        End Property
    End Class

End Namespace

Namespace Infragistics.Win

    Partial Public MustInherit Class ControlUIElementBase
        ''' <summary>The main element of an ultra control (the flag asks for the control's own drawing; the plain
        ''' renderer draws it the same way).</summary>
        Protected Sub New(ByVal control As Control, ByVal ultraControl As IUltraControl, ByVal ownsDrawing As Boolean)
            Me.New(control, ultraControl)
        End Sub
    End Class

    Partial Public NotInheritable Class XPThemes
        ''' <summary>The tab theme part: no themes are to be had here, so nothing is drawn (False) and the tab draws
        ''' itself plainly.</summary>
        Public NotInheritable Class Tab
            Private Sub New()
            End Sub

            Public Shared Function DrawTabItem(ByVal isFirst As Boolean, ByVal isLast As Boolean, ByVal isBodyTab As Boolean, ByVal isSelected As Boolean, ByVal buttonState As UIElementButtonState, ByRef drawParams As UIElementDrawParams, ByVal rect As Rectangle, ByVal invalidRect As Rectangle, ByVal location As Infragistics.Win.UltraWinTabs.TabLocation) As Boolean
                Return False
            End Function
        End Class
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinTabs

    ''' <summary>The property page 2003 style's tab outline: a slope on the leading side.</summary>
    Friend NotInheritable Class TabUtilities
        Private Sub New()
        End Sub

        ''' <summary>How far the slope runs along the strip for a tab of the given thickness.</summary>
        Friend Shared Function CalculatePropertyPage2003SlopeExtent(ByVal tabLength As Integer) As Double
            Return tabLength * 0.75
        End Function

        ''' <summary>The tab's outline with the slope on its leading side, for the tab orientation.</summary>
        Friend Shared Function GetPropertyPage2003Path(ByVal orientation As TabOrientation, ByVal rect As Rectangle, ByVal slopeExtent As Integer) As GraphicsPath
            Dim path As New GraphicsPath()
            Select Case orientation
                Case TabOrientation.BottomLeft, TabOrientation.BottomRight
                    path.AddPolygon(New Point() {New Point(rect.X, rect.Y), New Point(rect.Right, rect.Y), New Point(rect.Right, rect.Bottom), New Point(rect.X + slopeExtent, rect.Bottom)})
                Case TabOrientation.LeftTop, TabOrientation.LeftBottom
                    path.AddPolygon(New Point() {New Point(rect.X, rect.Y + slopeExtent), New Point(rect.Right, rect.Y), New Point(rect.Right, rect.Bottom), New Point(rect.X, rect.Bottom)})
                Case TabOrientation.RightTop, TabOrientation.RightBottom
                    path.AddPolygon(New Point() {New Point(rect.X, rect.Y), New Point(rect.Right, rect.Y + slopeExtent), New Point(rect.Right, rect.Bottom), New Point(rect.X, rect.Bottom)})
                Case Else
                    path.AddPolygon(New Point() {New Point(rect.X + slopeExtent, rect.Y), New Point(rect.Right, rect.Y), New Point(rect.Right, rect.Bottom), New Point(rect.X, rect.Bottom)})
            End Select
            Return path
        End Function
    End Class

End Namespace
