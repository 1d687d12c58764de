#Region "Imports"

Imports System
Imports System.Windows.Forms
Imports Infragistics.Win.UltraWinTabs
Imports Infragistics.Win.UltraWinTabbedMdi
Imports System.Drawing
Imports System.Drawing.Imaging
Imports Infragistics.Win.Utilities
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

#End Region ' Imports

Namespace Infragistics.Win.UltraWinTabbedMdi

#Region "Utilities Class"

    ''' <summary>
    ''' Shared helper methods only. The private constructor blocks instantiation.
    ''' </summary>
    Friend Class Utilities

#Region "Constructor"

        Private Sub New()
            ' all static methods, no instance creation needed

        End Sub 'New

#End Region ' Constructor

#Region "Methods"

#Region "Public"

#End Region ' Public

#Region "Internal"

#Region "ToTabScrollButtons"

        Friend Shared Function ToTabScrollButtons(ByVal buttons As DefaultableTabScrollButtons) As TabScrollButtons
            Select Case buttons
                Case DefaultableTabScrollButtons.None
                    Return TabScrollButtons.None
                Case DefaultableTabScrollButtons.Always
                    Return TabScrollButtons.Always
                ' Every value other than None and Always maps to Automatic, including any default
                ' or unlisted value.
                Case Else
                    Return TabScrollButtons.Automatic
            End Select
        End Function 'ToTabScrollButtons

#End Region ' ToTabScrollButtons

#Region "ShouldSetAppearanceProperty"

        ''' <summary>
        ''' A property this appearance already has is never set again. Otherwise every bit of
        ''' appearanceProperty must be requested, so a flag that combines several bits needs all of
        ''' them in requestedProps.
        ''' </summary>
        Friend Shared Function ShouldSetAppearanceProperty(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal appearanceProperty As AppearancePropFlags) As Boolean
            ' have we already processed this value for this appearance?
            ' If so, don't set it again
            ' 
            If (appearance.HasPropertyBeenSet(appearanceProperty)) Then
                Return False
            End If

            Return ((requestedProps And appearanceProperty) = appearanceProperty)
        End Function 'ShouldSetAppearanceProperty

#End Region ' ShouldSetAppearanceProperty

#Region "CreateLargestFont"

        ' Returns the largest font in the array of appearances.
        '
        Friend Shared Function CreateLargestFont(ByVal appearances() As AppearanceData, ByVal baseFont As Font) As Font
            ' A missing base font falls back to Control.DefaultFont, so both the measuring and the
            ' Clone calls below always have a font to work on.
            If Nothing Is baseFont Then
                baseFont = Control.DefaultFont
            End If

            If Nothing Is appearances OrElse 0 = appearances.Length Then
                ' The base font is cloned rather than returned. The result is always a font object
                ' that is separate from baseFont.
                Return TryCast(baseFont.Clone(), Font)
            End If

            ' First construct an array which contains distinct non-null fonts 
            ' from the appearance set that has font.
            '
            Dim distinctFonts(appearances.Length - 1) As Font
            Dim distinctFontCount As Integer = 0
            For i As Integer = 0 To appearances.Length - 1
                Dim appearance As AppearanceData = appearances(i)

				If appearance.HavePropertiesBeenSet(AppearancePropFlags.FontData) Then
                    ' Check the appearances that come after this appearance in the list.
                    ' If this font is used again later, then we'll skip it.
                    '
                    Dim isDistintFont As Boolean = False
                    For j As Integer = i + 1 To appearances.Length - 1
                        Dim otherAppearance As AppearanceData = appearances(j)

						' If any later appearance has equal font data, isDistintFont becomes True
						' and this entry is skipped. Only the last appearance with a given font
						' therefore creates a Font.
						If otherAppearance.HavePropertiesBeenSet(AppearancePropFlags.FontData) AndAlso _
                            False = IsFontDataDifferent(appearance.FontData, otherAppearance.FontData) Then

                            isDistintFont = True
                            Exit For
                        End If
                    Next j

                    If Not isDistintFont Then
                        ' Create the font from the last appearance
                        '
                        Dim font As Font = appearance.CreateFont(baseFont)
                        If Nothing IsNot font Then
                            distinctFonts(distinctFontCount) = font
                            distinctFontCount += 1
                        End If
                    End If
                End If
            Next i

            ' None of the appearances produced a font, so the result is a copy of the base font.
            If 0 = distinctFontCount Then Return TryCast(baseFont.Clone(), Font)

            ' Now find the font that is the largest.
            '
            Dim maxFont As Font = baseFont
            Dim g As Graphics = DrawUtility.GetCachedGraphics(Nothing)
            Try
                Dim sampleString As String = "Wj"

                ' First find the area of the sample string (using the base font).
                '
                Dim basefontMeasure As Size = Size.Ceiling(DrawUtility.MeasureString(g, sampleString, baseFont))
                ' Fonts are ranked by the area of the sample string, rounded up to whole pixels.
                ' For example, 20×15 = 300 beats 18×16 = 288 even though the second is taller.
                Dim maxSize As Integer = basefontMeasure.Width * basefontMeasure.Height

                For i As Integer = 0 To distinctFontCount - 1
                    Dim distinctFont As Font = distinctFonts(i)
                    Dim distinctFontMeasure As Size = Size.Ceiling(DrawUtility.MeasureString(g, sampleString, distinctFont))
                    Dim fontSize As Integer = distinctFontMeasure.Height * distinctFontMeasure.Width

                    ' A strict greater-than means ties keep the earlier winner, so the base font
                    ' wins when a candidate measures the same.
                    If fontSize > maxSize Then
                        maxFont = distinctFont
                        maxSize = fontSize
                    End If
                Next i
            Finally
                ' Release the dedicated cached graphics object.
                '
                If g IsNot Nothing Then
                    DrawUtility.ReleaseCachedGraphics(g)
                End If

                ' Dispose of the fonts that aren't the largest.
                '
                For i As Integer = distinctFontCount - 1 To 0 Step -1
                    If distinctFonts(i) IsNot maxFont AndAlso distinctFonts(i) IsNot Nothing Then
                        distinctFonts(i).Dispose()
                    End If
                Next i
            End Try

            ' The base font may be the caller's object, so it is cloned to keep the "caller
            ' disposes the result" rule uniform.
            If baseFont Is maxFont Then
                Return TryCast(baseFont.Clone(), Font)
            End If

            Return maxFont
        End Function 'CreateLargestFont

#End Region ' CreateLargestFont

#Region "IsFontDataDifferent"

        Friend Shared Function IsFontDataDifferent(ByVal font1 As FontData, ByVal font2 As FontData) As Boolean
            ' Two Nothing values count as equal. Exactly one Nothing counts as different.
            If font1 Is Nothing AndAlso font2 Is Nothing Then
                Return False
            End If
            If font1 Is Nothing OrElse font2 Is Nothing Then
                Return True
            End If

            ' Check to see if the default values were used in the fonts
            '
            If font1.NonDefaultSettings <> font2.NonDefaultSettings Then
                Return True
            End If

            ' Check the actual font properties.
            Return font1.Bold <> font2.Bold OrElse font1.Italic <> font2.Italic OrElse _
                font1.SizeInPoints <> font2.SizeInPoints OrElse font1.Strikeout <> font2.Strikeout OrElse _
                font1.Underline <> font2.Underline OrElse font1.Name <> font2.Name

        End Function

#End Region ' IsFontDataDifferent

#Region "IsVerticalTabOrientation"

        Friend Shared Function IsVerticalTabOrientation(ByVal tabOrientation As TabOrientation) As Boolean

            ' Left and right orientations are vertical, and top and bottom orientations are
            ' horizontal.
            Select Case tabOrientation
                Case TabOrientation.TopLeft, TabOrientation.TopRight, TabOrientation.BottomLeft, TabOrientation.BottomRight
                    Return False
                Case TabOrientation.LeftTop, TabOrientation.LeftBottom, TabOrientation.RightTop, TabOrientation.RightBottom
                    Return True
            End Select

            ' Any orientation value not listed above is treated as horizontal.
            Return False
        End Function

#End Region ' IsVerticalTabOrientation


#End Region ' Internal

#Region "Private"

#End Region ' Private

#End Region

    End Class

#End Region ' Utilities Class

End Namespace
