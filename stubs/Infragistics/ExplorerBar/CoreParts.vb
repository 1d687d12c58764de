' Stand-in parts of the control vendor's core classes (Infragistics.Win, Infragistics.Shared; the rest is in
' stubs/Infragistics/*.vb and Common/) that only the explorer bar calls. Written from the callers in
' UltraWinExplorerBar; the theme renderer draws nothing (XPThemes), so its colours are the system's.
Imports System.Drawing.Imaging

Namespace Infragistics.Win

    Partial Public NotInheritable Class DrawUtility

        ''' <summary>Draws part of an image, with an alpha level from 0 to 255.</summary>
        Public Shared Sub DrawImage(ByVal graphics As Graphics, ByVal image As Image, ByVal alphaLevel As Short, ByVal destRect As Rectangle, ByVal srcRect As Rectangle, ByVal clipRect As Rectangle, ByVal attributes As ImageAttributes, ByVal scaled As Boolean)
            If graphics Is Nothing OrElse image Is Nothing Then Return
            Dim attr As ImageAttributes = attributes
            If attr Is Nothing AndAlso alphaLevel < 255 Then
                Dim matrix As New ColorMatrix()
                matrix.Matrix33 = Math.Max(0, CInt(alphaLevel)) / 255.0F
                attr = New ImageAttributes()
                attr.SetColorMatrix(matrix)
            End If
            graphics.DrawImage(image, destRect, srcRect.X, srcRect.Y, srcRect.Width, srcRect.Height, GraphicsUnit.Pixel, attr)
        End Sub

        Public Shared Sub DrawImageBackground(ByVal graphics As Graphics, ByVal appearance As AppearanceData, ByVal alphaBlendMode As AlphaBlendMode, ByVal rect As Rectangle, ByVal element As UIElement, ByVal attributes As ImageAttributes)
            Dim control As Control = Nothing
            If element IsNot Nothing Then control = element.Control
            DrawImageBackground(graphics, appearance, alphaBlendMode, rect, control, rect, Nothing)
        End Sub
    End Class

    Partial Public Structure UIElementDrawParams

        ''' <summary>The opacity of the phase being drawn (1: opaque); the explorer bar's animation draws whole phases.</summary>
        Public ReadOnly Property DrawPhaseAlphaLevel() As Single
            Get
                Return 1.0F
            End Get
        End Property

        ''' <summary>Draws the borders of the element being drawn, in its border style.</summary>
        Public Sub DrawBorders()
            If Me.Element Is Nothing Then Return
            Me.DrawBorders(Me.Element.BorderStyle, Me.Element.BorderSides, Me.Element.Rect)
        End Sub
    End Structure

    Partial Public NotInheritable Class Utilities

        ''' <summary>The control of the given name among the container's controls, at any depth.</summary>
        Public Shared Function FindContainedControlByName(ByVal container As Control, ByVal name As String) As Control
            If container Is Nothing OrElse String.IsNullOrEmpty(name) Then Return Nothing
            Dim found As Control() = container.Controls.Find(name, True)
            If found.Length = 0 Then Return Nothing
            Return found(0)
        End Function
    End Class

    Partial Public NotInheritable Class XPThemes

        Partial Public NotInheritable Class Explorer

            Public Shared Function DrawBackground(ByVal type As ThemedExplorer.BackgroundType, ByRef drawParams As UIElementDrawParams, ByVal rect As Rectangle, ByVal clipRect As Rectangle) As Boolean
                Return False
            End Function

            Public Shared ReadOnly Property ActiveGroupHeaderColor() As Color
                Get
                    Return SystemColors.HotTrack
                End Get
            End Property

            Public Shared ReadOnly Property ActiveSpecialGroupHeaderColor() As Color
                Get
                    Return SystemColors.HighlightText
                End Get
            End Property

            Public Shared ReadOnly Property BackgroundGradient() As Color
                Get
                    Return SystemColors.InactiveCaption
                End Get
            End Property

            Public Shared ReadOnly Property BackgroundGradient2() As Color
                Get
                    Return SystemColors.ActiveCaption
                End Get
            End Property

            Public Shared ReadOnly Property GroupBorderColor() As Color
                Get
                    Return SystemColors.Window
                End Get
            End Property

            Public Shared ReadOnly Property GroupFillColor() As Color
                Get
                    Return SystemColors.Control
                End Get
            End Property

            Public Shared ReadOnly Property GroupHeaderColor() As Color
                Get
                    Return SystemColors.ControlText
                End Get
            End Property

            Public Shared ReadOnly Property SpecialGroupHeaderColor() As Color
                Get
                    Return SystemColors.HighlightText
                End Get
            End Property
        End Class
    End Class

    Partial Public NotInheritable Class VisualStudio2005ColorTable

        Partial Public NotInheritable Class VisualStudio2005Colors

            Public ReadOnly Property ToolboxItemAreaGradientLight() As Color
                Get
                    Return Color.FromArgb(247, 246, 239)
                End Get
            End Property

            Public ReadOnly Property ToolboxItemAreaGradientDark() As Color
                Get
                    Return Color.FromArgb(226, 223, 206)
                End Get
            End Property
        End Class
    End Class

    Partial Public NotInheritable Class ThemedExplorer

        Public Enum BackgroundType
            NormalGroup
            SpecialGroup
        End Enum
    End Class

    ''' <summary>The Office 2003 navigation pane colours, read as shared members.</summary>
    Partial Public NotInheritable Class Office2003Colors
        Private Sub New()
        End Sub

        Public Shared ReadOnly Property OutlookNavPaneBorder() As Color
            Get
                Return Office2003ColorTable.Colors.OutlookNavPaneBorder
            End Get
        End Property

        Public Shared ReadOnly Property OutlookNavPaneGroupHeaderGradientLight() As Color
            Get
                Return Office2003ColorTable.Colors.OutlookNavPaneGroupHeaderGradientLight
            End Get
        End Property

        Public Shared ReadOnly Property OutlookNavPaneGroupHeaderGradientDark() As Color
            Get
                Return Office2003ColorTable.Colors.OutlookNavPaneGroupHeaderGradientDark
            End Get
        End Property

        Public Shared ReadOnly Property OutlookNavPaneSplitterGradientLight() As Color
            Get
                Return Office2003ColorTable.Colors.OutlookNavPaneGroupHeaderGradientLight
            End Get
        End Property

        Public Shared ReadOnly Property OutlookNavPaneSplitterGradientDark() As Color
            Get
                Return Office2003ColorTable.Colors.OutlookNavPaneGroupHeaderGradientDark
            End Get
        End Property
    End Class

    Partial Public Class Margins

        Private _forceSerialization As Boolean

        ''' <summary>Serialize the margins even when they hold their defaults (an inherited, read-only control).</summary>
        Friend Property ForceSerialization() As Boolean
            Get
                Return Me._forceSerialization
            End Get
            Set(ByVal value As Boolean)
                Me._forceSerialization = value
            End Set
        End Property
    End Class

    Partial Public Class ToolTipInfo

        Private _location As Point
        Private _maxWidth As Integer

        Public Property Location() As Point
            Get
                Return Me._location
            End Get
            Set(ByVal value As Point)
                Me._location = value
            End Set
        End Property

        Public Property MaxWidth() As Integer
            Get
                Return Me._maxWidth
            End Get
            Set(ByVal value As Integer)
                Me._maxWidth = value
            End Set
        End Property
    End Class

    Partial Public MustInherit Class EmbeddableUIElementBase

        ''' <summary>Whether the editor's value shows whole in the element (its text fits the width).</summary>
        Public Overridable ReadOnly Property IsDataFullyVisible() As Boolean
            Get
                Return True
            End Get
        End Property
    End Class

    Partial Public MustInherit Class ControlUIElementBase

        ''' <summary>Paints the control's elements into graphics (a bitmap of the control's size).</summary>
        Public Sub Draw(ByVal graphics As Graphics, ByVal invalidRectangle As Rectangle, ByVal doubleBuffer As Boolean, ByVal alphaBlendMode As AlphaBlendMode, ByVal elementSize As Size)
            Me.Draw(graphics, invalidRectangle, doubleBuffer, alphaBlendMode)
        End Sub
    End Class


End Namespace

Namespace Infragistics.Shared

    Partial Public MustInherit Class KeyedSubObjectsCollectionBase

        Protected Sub InternalRemoveAt(ByVal index As Integer)
            Me.InternalRemove(index)
        End Sub
    End Class


End Namespace
