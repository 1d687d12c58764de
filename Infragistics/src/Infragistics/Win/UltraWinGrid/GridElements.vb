Option Strict On

Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging

Imports Infragistics.Win
Imports Infragistics.Win.Layout

Imports Infragistics.Win.UltraWinGrid

Namespace Infragistics.Win.UltraWinGrid
#Region "UI Elements"
    Public Class PageFooterUIElement
        Inherits Infragistics.Win.UIElement

        Private m_leftTextElement As TextUIElement = Nothing
        Private m_rightTextElement As TextUIElement = Nothing
        Private m_centerTextElement As TextUIElement = Nothing

#Region "Constructor"

        Public Sub New(ByVal parent As Infragistics.Win.UIElement)
            MyBase.New(parent)
        End Sub
#End Region

#Region "BorderStyle()"
        Public Overrides ReadOnly Property BorderStyle As Infragistics.Win.UIElementBorderStyle
            Get
                ' This reads the page currently being printed. The element's Control must be an
                ' UltraGrid.
                Return CType(Me.Control, UltraGrid).PrintManager.CurrentPrintingLogicalPageInfo.LogicalPageLayoutInfo.PageFooterBorderStyle
            End Get
        End Property
#End Region

#Region "InitAppearance"
        Protected Overrides Sub InitAppearance(ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags)
            If Me.Grid IsNot Nothing AndAlso Grid.PrintManager IsNot Nothing Then
                Me.Grid.PrintManager.InternalResolveFooterAppearance(appearance, requestedProps)
            End If
        End Sub
#End Region


#Region "Grid"

        Friend ReadOnly Property Grid() As UltraGrid
            Get
                ' The parent must be an UltraGridUIElement or CType throws. TryCast yields Nothing
                ' when its Grid is not an UltraGrid.
                Return TryCast(CType(Me.Parent, UltraGridUIElement).Grid, UltraGrid)
            End Get
        End Property

#End Region

#Region "PositionChildElement"
        Protected Overrides Sub PositionChildElements()
            ' Children are rebuilt on every layout, but the cached text elements are reused. When
            ' the footer text is Nothing, the footer has no children. An empty string still adds
            ' an empty left element.
            Me.ChildElements.Clear()

            If Me.Grid Is Nothing Then
                Return
            End If

            Dim text As String = Me.Grid.PrintManager.CurrentPrintingLogicalPageInfo.LogicalPageLayoutInfo.PageFooter
            Dim pagenoText As String = Me.Grid.PrintManager.CurrentPrintingPageNumber.ToString()
            If text IsNot Nothing Then

                ' Get the rectangle we can draw in.
                Dim textRect As Rectangle = Me.RectInsideBorders

                ' Replace the <#> with the current No.
                text = text.Replace("<#>", pagenoText)

                ' Left text
                Dim splitText As String() = text.Split(New Char() {ControlChars.Tab})

                ' OK, all set, now, see how many <tab> we have
                Dim numOfTab As Integer = splitText.Length

                ' Set the new text
                If splitText IsNot Nothing Then
                    ' The getter creates the left element on first use. The direct field access on
                    ' m_leftTextElement below relies on this call coming first.
                    Me.LeftTextElement.Text = splitText(0)
                    ' All three text elements get the same rect, so only their alignment separates
                    ' the left, centre and right text.
                    Me.LeftTextElement.Rect = textRect
                    ' Now depends on the number of child elements, draw different element
                    ' I am ok to call the text element
                    Select Case numOfTab
                        ' numOfTab is the number of parts, not tabs: no tab gives 1, one tab gives
                        ' 2. Parts after the third are never drawn. In this case the left element
                        ' keeps whatever alignment it already had.
                        Case 1

                        Case 2
                            Me.m_leftTextElement.TextHAlign = HAlign.Left


                            ' The getter must run before m_centerTextElement is used directly in
                            ' the next lines.
                            Me.CenterTextElement.Text = splitText(1)
                            Me.CenterTextElement.Rect = textRect
                            Me.m_centerTextElement.TextHAlign = HAlign.Center
                            Me.ChildElements.Add(Me.m_centerTextElement)


                        Case Else
                            Me.m_leftTextElement.TextHAlign = HAlign.Left


                            Me.CenterTextElement.Text = splitText(1)
                            Me.CenterTextElement.Rect = textRect
                            Me.m_centerTextElement.TextHAlign = HAlign.Center

                            Me.RightTextElement.Text = splitText(2)
                            Me.RightTextElement.Rect = textRect
                            Me.m_rightTextElement.TextHAlign = HAlign.Right
                            Me.ChildElements.Add(Me.m_rightTextElement)
                            Me.ChildElements.Add(Me.m_centerTextElement)
                    End Select
                    Me.ChildElements.Add(Me.m_leftTextElement)
                End If

            End If

        End Sub
        ''' <summary>
        ''' Each text element is created once with this element as parent and kept across layouts.
        ''' MultiLine lets line breaks in the footer text show as separate lines.
        ''' </summary>
        Private ReadOnly Property LeftTextElement() As TextUIElement
            Get

                If Me.m_leftTextElement Is Nothing Then
                    Me.m_leftTextElement = New TextUIElement(Me, String.Empty)

                    Me.m_leftTextElement.MultiLine = True
                End If

                Return m_leftTextElement
            End Get
        End Property


        Private ReadOnly Property RightTextElement() As TextUIElement
            Get

                If Me.m_rightTextElement Is Nothing Then
                    Me.m_rightTextElement = New TextUIElement(Me, String.Empty)

                    Me.m_rightTextElement.MultiLine = True
                End If

                Return m_rightTextElement
            End Get
        End Property


        Private ReadOnly Property CenterTextElement() As TextUIElement
            Get

                If Me.m_centerTextElement Is Nothing Then
                    Me.m_centerTextElement = New TextUIElement(Me, String.Empty)


                    Me.m_centerTextElement.MultiLine = True
                End If

                Return m_centerTextElement
            End Get
        End Property
#End Region

#Region "Image"

        Protected Overrides Sub DrawImage(ByRef drawParams As UIElementDrawParams)
            ' Only the image properties are requested. The fresh AppearanceData holds only what
            ' InitAppearance resolves from the print manager.
            Dim requestedPageHeaderProps As AppearancePropFlags = AppearancePropFlags.ImageHAlign Or AppearancePropFlags.ImageVAlign Or AppearancePropFlags.Image Or AppearancePropFlags.ImageAlpha



            ' Use default ctor so that an unitialized appdata object is returned
            ' We use the default prop values from the grid the setting are not set
            ' for this element.
            Dim mergedAppData As New AppearanceData()


            ' Get the Appearance object, and the requsted properties.
            Me.InitAppearance(mergedAppData, requestedPageHeaderProps)

            PageHeaderUIElement.DrawImageHelper(Me, drawParams, mergedAppData, Me.Grid)
        End Sub


        Protected Overrides Sub DrawImageBackground(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
            ' Origins other than Form, Container and Client are left to the base drawing.
            If Infragistics.Win.ImageBackgroundOrigin.Form <> drawParams.AppearanceData.ImageBackgroundOrigin AndAlso _
                        Infragistics.Win.ImageBackgroundOrigin.Container <> drawParams.AppearanceData.ImageBackgroundOrigin AndAlso _
                        Infragistics.Win.ImageBackgroundOrigin.Client <> drawParams.AppearanceData.ImageBackgroundOrigin Then
                MyBase.DrawImageBackground(drawParams)
            Else
                If drawParams.AppearanceData.ImageBackground Is Nothing Then
                    Return
                End If
                Dim drawRect As Rectangle = Me.RectInsideBorders
                If Not drawRect.IntersectsWith(drawParams.InvalidRect) Then
                    Return
                End If


                Dim clipRect As Rectangle = drawRect
                Dim originRect As New Rectangle(0, 0, 0, 0)

                ' Only the three container origins reach this branch, so this case always matches.
                ' The image is laid out against the grid element's inner rect but clipped to this
                ' element. When no UltraGridUIElement ancestor exists, it falls back to this
                ' element's own rect.
                Select Case drawParams.AppearanceData.ImageBackgroundOrigin

                    Case ImageBackgroundOrigin.Form, ImageBackgroundOrigin.Container, ImageBackgroundOrigin.Client
                        originRect = drawRect
                        Dim mainElement As UIElement = Me.GetAncestor(GetType(UltraGridUIElement))
                        If mainElement IsNot Nothing Then
                            originRect = mainElement.RectInsideBorders
                        End If

                End Select


                '
                ' Save the original clip in a variable so we can restore it later.
                '
                Dim oldClip As Region = drawParams.Graphics.Clip
                '
                ' Clip to the rect calculated above
                '
                Dim clipRegion As Region = New Region(clipRect)
                drawParams.Graphics.IntersectClip(clipRegion)
                ' The region is only needed for the IntersectClip call.
                clipRegion.Dispose()
                '
                ' Apply the style logic
                '
                Select Case drawParams.AppearanceData.ImageBackgroundStyle
                    Case ImageBackgroundStyle.Tiled
                        Dim oneTilePreRect As New Rectangle(0, 0, drawParams.AppearanceData.ImageBackground.Width, drawParams.AppearanceData.ImageBackground.Height)
                        ' Tiles start at the origin's top-left corner and step by the image size.
                        ' Rows wholly above the clip are skipped. For example, with a tile height
                        ' of 20 and clip top 50, rows at y 0 and 20 end before 50, and the row at
                        ' y 40 is the first drawn.
                        Dim y As Integer = originRect.Top
                        Do While y < originRect.Bottom
                            If y > clipRect.Bottom Then
                                ' In addition to skipping if it is past the bottom
                                ' we should break out. There is no reason to process
                                ' the x-loop if the y has already gone past the clip rect.
                                Exit Do
                            End If
                            ' if this time we are going to render something 
                            If y + oneTilePreRect.Height >= clipRect.Top Then
                                Dim x As Integer = originRect.Left
                                Do While x < originRect.Right
                                    If x > clipRect.Right Then
                                        Exit Do
                                    End If
                                    ' if this time we are going to render something
                                    If x + oneTilePreRect.Width >= clipRect.Left Then
                                        drawParams.Graphics.DrawImage(drawParams.AppearanceData.ImageBackground, x, y, oneTilePreRect.Width, oneTilePreRect.Height)
                                    End If
                                    x += oneTilePreRect.Width
                                Loop
                            End If
                            y += oneTilePreRect.Height
                        Loop
                    Case ImageBackgroundStyle.Centered
                        Dim oneTilePreRect As New Rectangle(0, 0, drawParams.AppearanceData.ImageBackground.Width, drawParams.AppearanceData.ImageBackground.Height)
                        ' The image keeps its natural size, centred in the origin rect. For
                        ' example, a 50x20 image in a 200x100 origin lands 75 right and 40 down.
                        ' It is drawn only if it touches the invalid rect.
                        DrawUtility.AdjustHAlign(Infragistics.Win.HAlign.Center, oneTilePreRect, originRect)
                        DrawUtility.AdjustVAlign(Infragistics.Win.VAlign.Middle, oneTilePreRect, originRect)
                        If oneTilePreRect.IntersectsWith(drawParams.InvalidRect) Then
                            drawParams.Graphics.DrawImage(drawParams.AppearanceData.ImageBackground, oneTilePreRect)
                        End If
                    Case ImageBackgroundStyle.Stretched

                        ' The image is stretched to the whole origin rect. Only the clip set above
                        ' limits what reaches this element.
                        drawParams.Graphics.DrawImage(drawParams.AppearanceData.ImageBackground, originRect)
                    Case Else ' Default

                        drawParams.Graphics.DrawImage(drawParams.AppearanceData.ImageBackground, originRect)
                End Select

                ' And restore the old clip
                '
                If Not oldClip Is Nothing Then
                    drawParams.Graphics.Clip = oldClip
                    oldClip.Dispose()
                End If
            End If
        End Sub

#End Region 'Image

    End Class 'PageFooterUIElement
    Public Class PageHeaderUIElement
        Inherits Infragistics.Win.UIElement

        Private m_leftTextElement As TextUIElement = Nothing
        Private m_rightTextElement As TextUIElement = Nothing
        Private m_centerTextElement As TextUIElement = Nothing

#Region "Public ctor"
        Public Sub New(ByVal parent As Infragistics.Win.UIElement)
            MyBase.New(parent)
        End Sub
#End Region 'Constructors

#Region "BorderStyle()"
        Public Overrides ReadOnly Property BorderStyle As Infragistics.Win.UIElementBorderStyle
            Get
                ' This reads the header border style of the page currently being printed.
                Return Grid.PrintManager.CurrentPrintingLogicalPageInfo.LogicalPageLayoutInfo.PageHeaderBorderStyle
            End Get
        End Property
#End Region

#Region "Grid"

        Friend ReadOnly Property Grid() As UltraGrid
            Get
                Return TryCast(CType(Me.Parent, UltraGridUIElement).Grid, UltraGrid)
            End Get
        End Property

#End Region

#Region "InitAppearance"
        Protected Overrides Sub InitAppearance(ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags)
            If Grid.PrintManager IsNot Nothing Then
                Me.Grid.PrintManager.InternalResolveHeaderAppearance(appearance, requestedProps)
            End If
        End Sub
#End Region ' InitAppearance

#Region "PositionChildElements"
        ''' <summary>
        ''' This follows the same rules as the footer: "&lt;#&gt;" becomes the page number, and up
        ''' to three tab-separated parts are placed left, centre and right over one shared rect.
        ''' </summary>
        Protected Overrides Sub PositionChildElements()
            Me.ChildElements.Clear()

            If Me.Grid Is Nothing Then
                Return
            End If

            Dim text As String = Me.Grid.PrintManager.CurrentPrintingLogicalPageInfo.LogicalPageLayoutInfo.PageHeader
            Dim pagenoText As String = Me.Grid.PrintManager.CurrentPrintingPageNumber.ToString()

            If text IsNot Nothing Then
                ' Get the rectangle we can draw in.
                Dim textRect As Rectangle = Me.RectInsideBorders

                ' Replace the <#> with the current No.
                text = text.Replace("<#>", pagenoText)


                ' Left text
                Dim splitText As String() = text.Split(New Char() {ControlChars.Tab})

                ' OK, all set, now, see how many <tab> we have
                Dim numOfTab As Integer = splitText.Length

                ' Set the new text
                If splitText IsNot Nothing Then
                    ' The getter creates the element, which the direct field access below relies
                    ' on.
                    Me.LeftTextElement.Text = splitText(0)
                    Me.LeftTextElement.Rect = textRect

                    ' Now depends on the number of child elements, draw different element
                    ' I am ok to call the text element
                    Select Case numOfTab
                        Case 1

                        Case 2
                            Me.m_leftTextElement.TextHAlign = HAlign.Left


                            Me.CenterTextElement.Text = splitText(1)
                            Me.CenterTextElement.Rect = textRect
                            Me.m_centerTextElement.TextHAlign = HAlign.Center
                            Me.ChildElements.Add(Me.m_centerTextElement)


                        Case Else
                            Me.m_leftTextElement.TextHAlign = HAlign.Left


                            Me.CenterTextElement.Text = splitText(1)
                            Me.CenterTextElement.Rect = textRect
                            Me.m_centerTextElement.TextHAlign = HAlign.Center

                            Me.RightTextElement.Text = splitText(2)
                            Me.RightTextElement.Rect = textRect
                            Me.m_rightTextElement.TextHAlign = HAlign.Right
                            Me.ChildElements.Add(Me.m_rightTextElement)
                            Me.ChildElements.Add(Me.m_centerTextElement)
                    End Select
                    Me.ChildElements.Add(Me.m_leftTextElement)
                End If
            End If


        End Sub


        Private ReadOnly Property LeftTextElement() As TextUIElement
            Get


                If Me.m_leftTextElement Is Nothing Then
                    Me.m_leftTextElement = New TextUIElement(Me, String.Empty)

                    Me.m_leftTextElement.MultiLine = True
                End If

                Return m_leftTextElement
            End Get
        End Property


        Private ReadOnly Property RightTextElement() As TextUIElement
            Get


                If Me.m_rightTextElement Is Nothing Then
                    Me.m_rightTextElement = New TextUIElement(Me, String.Empty)

                    Me.m_rightTextElement.MultiLine = True
                End If

                Return m_rightTextElement
            End Get
        End Property


        Private ReadOnly Property CenterTextElement() As TextUIElement
            Get


                If Me.m_centerTextElement Is Nothing Then
                    Me.m_centerTextElement = New TextUIElement(Me, String.Empty)


                    Me.m_centerTextElement.MultiLine = True
                End If

                Return m_centerTextElement
            End Get
        End Property
#End Region ' PositionChildElements

#Region "Image"

        ' Draws the image of the print header or footer element, scaled to fit inside its borders.
        Friend Shared Sub DrawImageHelper(ByVal elem As UIElement, ByRef drawParams As UIElementDrawParams, ByRef appData As AppearanceData, ByVal grid As UltraGrid)
            Dim img As Image = Nothing

            ' With an ImageList, the appearance image is resolved through it. Without one, only an
            ' actual Image instance is used, and any other value leaves img Nothing, so nothing is
            ' drawn.
            If appData.Image IsNot Nothing AndAlso grid IsNot Nothing AndAlso grid.ImageList IsNot Nothing Then
                img = appData.GetImage(grid.ImageList)
            Else
                img = TryCast(appData.Image, Image)
            End If


            If img Is Nothing Then
                Return
            End If


            ' Zero or negative sizes return here, before the scale is divided by them.
            If img.Size.Width <= 0 Then
                Return
            End If

            If img.Size.Height <= 0 Then
                Return
            End If


            ' get the size of the image
            Dim imageSize As Size = img.Size

            ' now scale that so it fits in the available area ( this will ignore the need
            ' for scrollbars )
            Dim bounds As Rectangle = elem.RectInsideBorders

            ' check the scale of the width and the height and use the smaller scale factor
            ' so the image will definitely fit in the available space
            Dim scale As Single = Math.Min((CType(bounds.Width, Single) / CType(imageSize.Width, Single)), (CType(bounds.Height, Single) / CType(imageSize.Height, Single)))
            ' Math.Min stops the image from being enlarged. A 50x20 image in a 400x400 area gives
            ' a scale of 8 but stays 50x20. Fix truncates toward zero.
            bounds.Width = Math.Min(imageSize.Width, CInt(Fix(imageSize.Width * scale)))
            bounds.Height = Math.Min(imageSize.Height, CInt(Fix(imageSize.Height * scale)))

            ' Alignment is applied within the full inner rect, using the resolved ImageHAlign and
            ' ImageVAlign.
            DrawUtility.AdjustHAlign(appData.ImageHAlign, bounds, elem.RectInsideBorders)
            DrawUtility.AdjustVAlign(appData.ImageVAlign, bounds, elem.RectInsideBorders)

            drawParams.DrawImage(img, bounds, True, Nothing)

        End Sub


        Protected Overrides Sub DrawImage(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
            ' ONLY draw the image for the
            Dim requestedPageHeaderProps As Infragistics.Win.AppearancePropFlags = AppearancePropFlags.ImageHAlign Or _
                                                AppearancePropFlags.ImageVAlign Or _
                                                AppearancePropFlags.Image Or AppearancePropFlags.ImageAlpha

            ' Use default ctor so that an unitialized appdata object is returned
            ' We use the default prop values from the grid the setting are not set
            ' for this element.
            Dim mergedAppData As New AppearanceData()


            ' Get the Appearance object, and the requsted properties.
            Me.InitAppearance(mergedAppData, requestedPageHeaderProps)

            PageHeaderUIElement.DrawImageHelper(Me, drawParams, mergedAppData, Me.Grid)
        End Sub


        Protected Overrides Sub DrawImageBackground(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
            If Infragistics.Win.ImageBackgroundOrigin.Form <> drawParams.AppearanceData.ImageBackgroundOrigin AndAlso _
                    Infragistics.Win.ImageBackgroundOrigin.Container <> drawParams.AppearanceData.ImageBackgroundOrigin AndAlso _
                    Infragistics.Win.ImageBackgroundOrigin.Client <> drawParams.AppearanceData.ImageBackgroundOrigin Then
                MyBase.DrawImageBackground(drawParams)
            Else
                If drawParams.AppearanceData.ImageBackground Is Nothing Then
                    Return
                End If
                Dim drawRect As Rectangle = Me.RectInsideBorders
                If Not drawRect.IntersectsWith(drawParams.InvalidRect) Then
                    Return
                End If


                Dim clipRect As Rectangle = drawRect
                Dim originRect As New Rectangle(0, 0, 0, 0)

                ' This always matches here. The grid element's inner rect is the origin, with this
                ' element's own rect as the fallback.
                Select Case drawParams.AppearanceData.ImageBackgroundOrigin

                    Case ImageBackgroundOrigin.Form, ImageBackgroundOrigin.Container, ImageBackgroundOrigin.Client
                        originRect = drawRect
                        Dim mainElement As UIElement = Me.GetAncestor(GetType(UltraGridUIElement))
                        If mainElement IsNot Nothing Then
                            originRect = mainElement.RectInsideBorders
                        End If

                End Select


                '
                ' Save the original clip in a variable so we can restore it later.
                '
                Dim oldClip As Region = drawParams.Graphics.Clip
                '
                ' Clip to the rect calculated above
                '
                Dim clipRegion As Region = New Region(clipRect)
                drawParams.Graphics.IntersectClip(clipRegion)
                clipRegion.Dispose()
                '
                ' Apply the style logic
                '
                Select Case drawParams.AppearanceData.ImageBackgroundStyle
                    Case ImageBackgroundStyle.Tiled
                        Dim oneTilePreRect As New Rectangle(0, 0, drawParams.AppearanceData.ImageBackground.Width, drawParams.AppearanceData.ImageBackground.Height)
                        ' This uses the same tiling as the footer: it steps by the image size from
                        ' the origin and skips rows and columns outside the clip.
                        Dim y As Integer = originRect.Top
                        Do While y < originRect.Bottom
                            If y > clipRect.Bottom Then
                                ' In addition to skipping if it is past the bottom
                                ' we should break out. There is no reason to process
                                ' the x-loop if the y has already gone past the clip rect.
                                Exit Do
                            End If
                            ' if this time we are going to render something 
                            If y + oneTilePreRect.Height >= clipRect.Top Then
                                Dim x As Integer = originRect.Left
                                Do While x < originRect.Right
                                    If x > clipRect.Right Then
                                        Exit Do
                                    End If
                                    ' if this time we are going to render something
                                    If x + oneTilePreRect.Width >= clipRect.Left Then
                                        drawParams.Graphics.DrawImage(drawParams.AppearanceData.ImageBackground, x, y, oneTilePreRect.Width, oneTilePreRect.Height)
                                    End If
                                    x += oneTilePreRect.Width
                                Loop
                            End If
                            y += oneTilePreRect.Height
                        Loop
                    Case ImageBackgroundStyle.Centered
                        Dim oneTilePreRect As New Rectangle(0, 0, drawParams.AppearanceData.ImageBackground.Width, drawParams.AppearanceData.ImageBackground.Height)
                        DrawUtility.AdjustHAlign(Infragistics.Win.HAlign.Center, oneTilePreRect, originRect)
                        DrawUtility.AdjustVAlign(Infragistics.Win.VAlign.Middle, oneTilePreRect, originRect)
                        If oneTilePreRect.IntersectsWith(drawParams.InvalidRect) Then
                            drawParams.Graphics.DrawImage(drawParams.AppearanceData.ImageBackground, oneTilePreRect)
                        End If
                    Case ImageBackgroundStyle.Stretched

                        drawParams.Graphics.DrawImage(drawParams.AppearanceData.ImageBackground, originRect)
                    Case Else ' Default

                        drawParams.Graphics.DrawImage(drawParams.AppearanceData.ImageBackground, originRect)
                End Select

                ' And restore the old clip
                '
                If Not oldClip Is Nothing Then
                    drawParams.Graphics.Clip = oldClip
                    oldClip.Dispose()
                End If
            End If

        End Sub

#End Region 'Image

    End Class 'PageHeaderUIElement

    ''' <summary>
    ''' A UIElement representing the area between the rows on which exapnsion/collapsed button appear.
    ''' </summary>
    Public Class PreRowAreaUIElement
        Inherits UIElement

#Region "Constructor"

        ''' <summary>
        ''' PreRowAreaUIElement constructor
        ''' </summary>
        ''' <param name="parent"></param>
        Public Sub New(ByVal parent As UIElement)


            MyBase.New(parent)
        End Sub

#End Region ' Constructor

#Region "Initialize"

        ''' <summary>
        ''' Setting the row as the primary context is what lets Row resolve it through GetContext.
        ''' </summary>
        Public Sub Initialize(ByVal row As UltraGridRow)
            ' Set the row as the primary context instead of the gridrow.
            '
            Me.PrimaryContext = row
        End Sub

#End Region ' Initialize

#Region "InitAppearance"

        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            ' The 3D base takes the same colour, so 3D connector styles use the single
            ' RowConnectorColor.
            appearance.BorderColor = Me.Row.Layout.RowConnectorColor
            appearance.BorderColor3DBase = appearance.BorderColor
        End Sub

#End Region ' InitAppearance

#Region "Row"

        Public ReadOnly Property Row() As UltraGridRow
            Get


                Return CType(Me.GetContext(GetType(UltraGridRow)), _
                    UltraGridRow)
            End Get
        End Property

#End Region ' Row

#Region "SelectableItem"

        ''' <summary>
        ''' Rerurns Nothing. Prevents the row from selected when one clicks on this element.
        ''' </summary>
        Public Overrides ReadOnly Property SelectableItem() As Infragistics.Shared.ISelectableItem
            Get
                Return Nothing
            End Get
        End Property

#End Region ' SelectableItem

#Region "PositionChildElements"

        Protected Overrides Sub PositionChildElements()
            ' If there is not expansion indicator, then there is no need for a expansion indicator
            ' element
            '
            If Not Me.Row.HasExpansionIndicator Then
                If Me.childElementsCollection IsNot Nothing AndAlso Me.childElementsCollection.Count > 0 Then
                    Me.childElementsCollection.Clear()
                End If
                Return
            End If

            Dim expansionIndicatorElem As ExpansionIndicatorUIElement = Nothing

            ' Check the existing elements collection for an element.
            '
            ' If we have already been positioned before, then we may already
            ' have a element
            If Not (Me.childElementsCollection Is Nothing) AndAlso _
               Me.childElementsCollection.Count > 0 Then
                ' An element found here is reused and not added again. Only a newly created one is
                ' added.
                expansionIndicatorElem = CType(UIElement.ExtractExistingElement(Me.childElementsCollection, GetType(ExpansionIndicatorUIElement), False), ExpansionIndicatorUIElement)
            End If

            If expansionIndicatorElem Is Nothing Then
                expansionIndicatorElem = New ExpansionIndicatorUIElement(Me)
                Me.ChildElements.Add(expansionIndicatorElem)
            End If


            ' The button is centred on the middle of the pre-row-selector width. Vertically it
            ' sits one pixel below centre. Integer division truncates both halves.
            expansionIndicatorElem.Rect = New Rectangle(Me.Rect.Left + UltraGridBand.PRE_ROW_SELECTOR_WIDTH \ 2 - UltraGridBand.EXPANSION_INDICATOR_WIDTH \ 2, _
                Me.Rect.Top + 1 + (Me.Rect.Height - UltraGridBand.EXPANSION_INDICATOR_WIDTH) \ 2, UltraGridBand.EXPANSION_INDICATOR_WIDTH, UltraGridBand.EXPANSION_INDICATOR_WIDTH)

        End Sub

#End Region ' PositionChildElements

#Region "DrawBackColor"
        Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
            ' do nothing since we may only have a border
        End Sub
#End Region ' DrawBackColor

#Region "DrawImageBackground"
        Protected Overrides Sub DrawImageBackground(ByRef drawParams As UIElementDrawParams)
            ' do nothing since we may only have a border

        End Sub
#End Region ' DrawImageBackground

#Region "DrawForeground"

        ''' <summary>
        ''' This draws only the horizontal connector line to the row. The element itself has no
        ''' border or fill.
        ''' </summary>
        Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)

            Dim currentRow As UltraGridRow = Me.Row

            ' check if his is the only group by row that doesn't have a child band.
            ' Suppose we have two filtered out immediate child rows. In this case
            ' there won't be any expansion indicators unless the user has explicitly
            ' set the expansion indicators to always.
            ' OR the user may have explicitly clicked on the rowsep and set its
            ' expansion state to expanded in which case we need to show the expansin
            ' indicator.
            '
            If TypeOf currentRow.ParentRow Is UltraGridGroupByRow AndAlso _
                Not currentRow.HasExpansionIndicator Then
                ' We want to show the expansion indicator in some cases 
                ' even if the row doesn't have a child band.
                ' So, if the band has at least one sibling in the group
                ' by row, show the expansion indicator. Otherwise, if the 
                ' band doesn't have any siblings, then don't show the
                ' expansion indicator.
                '
                If ShowExpansionIndicator.Never = currentRow.Band.ExpansionIndicatorResolved OrElse _
                    Not currentRow.HasNextSibling(False, True, IncludeRowTypes.SpecialRows) AndAlso _
                    Not currentRow.HasPrevSibling(False, True, IncludeRowTypes.SpecialRows) Then
                    ' VB's AndAlso binds tighter than OrElse, so this returns when the band
                    ' resolves to Never, or when the row has no sibling on either side. A lone
                    ' child under a group-by row without its own indicator gets no connector.
                    Return
                End If
            End If


            If Not drawParams.InvalidRect.IntersectsWith(MyBase.rectValue) Then
                Return
            End If

            Dim connectorRect As Rectangle = MyBase.rectValue

            Dim rowConnectorX As Integer, rowConnectorY As Integer
            ' Vertical alignment taking into consideration rowconnoectorstyle thickness
            rowConnectorY = (connectorRect.Top + connectorRect.Bottom + 1) \ 2

            '
            ' Show the connector lines if the band has sibling bands.
            Dim band As UltraGridBand = currentRow.BandInternal
            ' A multi-band view or an Always indicator setting turns connectors on. The checks
            ' below can still turn them off.
            Dim showConnector As Boolean = band.Layout.ViewStyleImpl.IsMultiBandDisplay
            If Not showConnector AndAlso band.ExpansionIndicatorResolved = ShowExpansionIndicator.Always Then
                showConnector = True
            End If

            ' Connectors are only drawn when the layout belongs to an UltraGrid. Any other owner
            ' turns them off whatever the settings above say.
            If TypeOf band.Layout.Grid IsNot UltraGrid Then
                showConnector = False
            End If

            ' A root band with no child bands shows a connector only when its indicator setting
            ' resolves to Always. Otherwise nothing hangs off it.
            If showConnector AndAlso Nothing Is band.ParentBand AndAlso _
                Not band.HasChildBands Then
                If band.ExpansionIndicatorResolved = ShowExpansionIndicator.Never OrElse band.ExpansionIndicatorResolved = ShowExpansionIndicator.Default Then
                    showConnector = False
                End If
            End If

            If Not showConnector Then
                Return
            End If


            ' With multi-row tiers, a child row with no earlier sibling in its own band or in the
            ' previous sibling band starts its line at the element's left edge. Other rows start
            ' from the centre column further down.
            If band.Layout.ViewStyleImpl.HasMultiRowTiers AndAlso Not (currentRow.ParentRow Is Nothing) AndAlso _
                Not currentRow.HasPrevSibling(False, True, IncludeRowTypes.SpecialRows) AndAlso _
                Not currentRow.HasSiblingInPrevSiblingBand(True) Then
                rowConnectorX = connectorRect.Left
            Else
                ' The line is drawn from the centre column if the row has a parent, any sibling in
                ' its own or a neighbouring band, or a child. A root row with none of these draws
                ' nothing.
                If Not currentRow.ParentRow Is Nothing OrElse _
                    currentRow.HasNextSibling(False, True, IncludeRowTypes.SpecialRows) OrElse _
                    currentRow.HasPrevSibling(False, True, IncludeRowTypes.SpecialRows) OrElse _
                    currentRow.HasSiblingInNextSiblingBand(True) OrElse _
                    currentRow.HasSiblingInPrevSiblingBand(True) OrElse _
                    currentRow.HasChild(True, IncludeRowTypes.SpecialRows) Then

                    rowConnectorX = connectorRect.Left + UltraGridBand.PRE_ROW_SELECTOR_WIDTH \ 2 + 1
                Else
                    Return
                End If
            End If

            ' Rows inside a group-by collection never get a connector line. The X position
            ' computed above is then unused.
            If currentRow.ParentCollection.IsGroupByRows Then
                Return
            End If

            If currentRow.HasExpansionIndicator Then
                If 0 = currentRow.Layout.ViewStyleBand Then
                    ' When ViewStyleBand is 0, a row with an expansion button starts its line half
                    ' a button width right of the centre column, at about the button's right edge,
                    ' so the line does not run through the button.
                    connectorRect.X = rowConnectorX + UltraGridBand.EXPANSION_INDICATOR_WIDTH \ 2

                Else
                    connectorRect.X = rowConnectorX
                End If
            Else
                connectorRect.X = rowConnectorX
            End If

            ' The width reaches the element's right edge inclusively. For example, X 25 and Right
            ' 50 give 1 + 50 - 25 = 26 pixels.
            connectorRect.Width = 1 + Me.Rect.Right - connectorRect.Left

            connectorRect.Y = rowConnectorY
            connectorRect.Height = 1

            Dim connectorSides As Border3DSide = Border3DSide.Top
            Dim connectorBorderStyle As UIElementBorderStyle = band.Layout.RowConnectorBorderStyle

            Dim penOffset As Integer

            Select Case connectorBorderStyle
                Case UIElementBorderStyle.Dotted, UIElementBorderStyle.Dashed
                    ' The parent must carry a ColScrollRegion context. The start moves right by
                    ' the size of its PenOrigin and the width shrinks by the same amount, so the
                    ' right end stays where it was.
                    penOffset = Math.Abs(CType(Me.Parent.GetContext(GetType(ColScrollRegion)), ColScrollRegion).PenOrigin)
                    connectorRect.X += penOffset
                    connectorRect.Width -= penOffset
                Case UIElementBorderStyle.InsetSoft
                    ' InsetSoft draws a second pixel row below the first, so the connector is two
                    ' pixels high from the midpoint down.
                    connectorRect.Height += 1
                    connectorSides = connectorSides Or Border3DSide.Bottom
                Case UIElementBorderStyle.RaisedSoft
                    ' RaisedSoft also draws two pixel rows, but moved up one so they sit from the
                    ' pixel above the midpoint.
                    connectorRect.Y -= 1
                    connectorRect.Height += 1
                    connectorSides = connectorSides Or Border3DSide.Bottom
            End Select

            drawParams.DrawBorders(connectorBorderStyle, connectorSides, drawParams.AppearanceData.BorderColor, connectorRect, drawParams.InvalidRect)

        End Sub

#End Region ' DrawForeground

#Region "BorderStyle"
        ''' <summary>
        ''' Overrides the <b>BorderStyle</b> property
        ''' </summary>
        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                ' No border is drawn around the element. Its only line is drawn in DrawForeground.
                Return UIElementBorderStyle.None
            End Get
        End Property
#End Region ' BorderStyle

#Region "BorderSides"
        ''' <summary>
        ''' Overrides the <b>BorderSides</b> property
        ''' </summary>
        Public Overrides ReadOnly Property BorderSides() As System.Windows.Forms.Border3DSide
            Get
                Return CType(0, System.Windows.Forms.Border3DSide)
            End Get
        End Property
#End Region ' BorderSides

    End Class 'PreRowAreaUIElement

#End Region ' End of UI Elements

End Namespace
