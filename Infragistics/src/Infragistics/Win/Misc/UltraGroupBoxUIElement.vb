Imports System.Drawing
Imports System.Text

Namespace Infragistics.Win.Misc

    ''' <summary>
    ''' Root layout element of an UltraGroupBox. It splits the client area into a content area and a
    ''' header, and sizes each around the caption, image, expansion indicator, borders and spacing.
    ''' </summary>
    Public Class UltraGroupBoxUIElement
        Inherits ControlUIElementBase

#Region "Private Members"
        ''' <summary>
        ''' Created lazily and reused on every layout pass. PositionChildElements clears and re-adds
        ''' it each time.
        ''' </summary>
        Private headerUIElement As GroupBoxHeaderUIElement = Nothing
        Private contentAreaUIElement As GroupBoxContentAreaUIElement = Nothing
        ''' <summary>
        ''' Written only by GetSizeOfCaption, so CaptionSize returns the caption size from the most
        ''' recent layout pass.
        ''' </summary>
        Private cachedCaptionSize As Size = System.Drawing.Size.Empty
#End Region

#Region "Constructor"
        Public Sub New(ByVal groupBoxControl As UltraControlBase)
            MyBase.New(groupBoxControl, groupBoxControl)
        End Sub
#End Region

#Region "Properties"

#Region "Public Properties"
        Public ReadOnly Property GroupBox() As UltraGroupBox
            Get
                Return TryCast(MyBase.Control, UltraGroupBox)
            End Get
        End Property
#End Region

#Region "Friend Properties"

        Friend ReadOnly Property CaptionSize() As Size
            Get
                Return Me.cachedCaptionSize
            End Get
        End Property


        Friend ReadOnly Property ContentArea() As GroupBoxContentAreaUIElement
            Get
                If Me.contentAreaUIElement Is Nothing Then
                    Me.contentAreaUIElement = New GroupBoxContentAreaUIElement(Me)
                End If

                Return Me.contentAreaUIElement
            End Get
        End Property

        Friend ReadOnly Property Header() As GroupBoxHeaderUIElement
            Get
                If Me.headerUIElement Is Nothing Then
                    Me.headerUIElement = New GroupBoxHeaderUIElement(Me)
                End If

                Return Me.headerUIElement
            End Get
        End Property

#End Region

#End Region

#Region "Methods"

#Region "Public Methods"
        ''' <summary>
        ''' The group box's own appearance is resolved before the base call. requestedProps is
        ''' ByRef, so the base call sees only the properties that are still requested.
        ''' </summary>
        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If Me.GroupBox IsNot Nothing Then
                Me.GroupBox.ResolveAppearance(appearance, requestedProps)
            End If

            MyBase.InitAppearance(appearance, requestedProps)
        End Sub

        ''' <summary>
        ''' The steps must run in this order. The header size depends on the content area's
        ''' undeflated RectInsideBorders. The content area is then shrunk by the header size. The
        ''' header is placed last, using the final content area.
        ''' </summary>
        Protected Overrides Sub PositionChildElements()
            ' Clear the collection of unused child elements
            Me.ChildElements.Clear()
            Dim groupBoxControl As UltraGroupBox = Me.GroupBox
            Dim headerElement As GroupBoxHeaderUIElement = Me.Header
            Dim contentAreaElement As GroupBoxContentAreaUIElement = Me.ContentArea

            ' Validate that we have all the objects that we need
            If groupBoxControl Is Nothing OrElse headerElement Is Nothing OrElse contentAreaElement Is Nothing Then
                Return
            End If

            ' Set up the content area
            Me.ConfigureContentArea(groupBoxControl, contentAreaElement)

            ' Determine the size of the header
            Me.DetermineHeaderSize(groupBoxControl, contentAreaElement, headerElement)

            ' Adjust the content area based on the size of the header
            Me.AdjustContentAreaSizeAndLocation(groupBoxControl, contentAreaElement, headerElement)

            ' Moves the header to the proper location
            Me.AdjustHeaderLocation(groupBoxControl, contentAreaElement, headerElement)

            ' Add the child elements to the collection.
            Me.ChildElements.Add(contentAreaElement)
            Me.ChildElements.Add(headerElement)
        End Sub

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' Starts from the full client rectangle. AdjustContentAreaSizeAndLocation shrinks it later
        ''' unless the header is inside the border.
        ''' </summary>
        Private Sub ConfigureContentArea(ByVal groupBoxControl As UltraGroupBox, ByVal contentAreaElement As GroupBoxContentAreaUIElement)
            contentAreaElement.Rect = groupBoxControl.ClientRectangle
        End Sub

        ''' <summary>
        ''' The header appearance is resolved before the group box appearance, so header-specific
        ''' values are set first and the group box fills only what the header left unset.
        ''' </summary>
        Private Sub DetermineHeaderSize(ByVal groupBoxControl As UltraGroupBox, ByVal contentAreaElement As GroupBoxContentAreaUIElement, ByVal headerElement As GroupBoxHeaderUIElement)
            ' First find the size of the caption. For this, we need to resolve
            ' the appearance
            Dim appData As AppearanceData = New AppearanceData()
            Dim requestedProps As AppearancePropFlags = AppearancePropFlags.AllRender

            groupBoxControl.ResolveHeaderAppearance(appData, requestedProps)
            groupBoxControl.ResolveAppearance(appData, requestedProps)

            ' Stays empty when there is no image, so the image subtracts nothing from the space
            ' for the caption.
            Dim imageSize As Size = System.Drawing.Size.Empty
            Dim headerImage As System.Drawing.Image = TryCast(appData.Image, System.Drawing.Image)
            If headerImage IsNot Nothing Then
                imageSize = headerImage.Size
            End If

            If groupBoxControl.HeaderIsHorizontal Then
                Me.DetermineHorizontalHeaderSize(groupBoxControl, contentAreaElement, headerElement, imageSize, appData)
            Else
                Me.DetermineVerticalHeaderSize(groupBoxControl, contentAreaElement, headerElement, imageSize, appData)
            End If
        End Sub

        ''' <summary>
        ''' Only the width is narrowed, because a horizontal caption is constrained by width alone.
        ''' The height passes through unchanged. Example: inside width 200, indicator 2+3+10,
        ''' spacing 4 per side, image 16, padding 2 per side, header border 1 per side gives
        ''' 200-15-8-16-4-2 = 155 for the caption.
        ''' </summary>
        Private Sub DetermineHorizontalHeaderSize(ByVal groupBoxControl As UltraGroupBox, ByVal contentAreaElement As GroupBoxContentAreaUIElement, ByVal headerElement As GroupBoxHeaderUIElement, ByVal imageSize As Size, ByRef appData As AppearanceData)

            ' We will deflate the contentArea from the total size of the groupbox
            ' to figure out how much space is available for the caption.
            Dim availableSpace As Size = contentAreaElement.RectInsideBorders.Size

            ' If there is an expansion indicator, then reduce the available space
            ' accordingly.
            Dim hasExpansionIndicator As Boolean = groupBoxControl.HasExpansionIndicator
            If hasExpansionIndicator Then
                availableSpace.Width -= (groupBoxControl.ExpansionIndicatorOffsetFromBorder + groupBoxControl.ExpansionIndicatorOffsetFromCaption + groupBoxControl.ExpansionIndicatorSize.Width)
            End If

            ' Reduce the size of the available space by the outside header spacing.
            availableSpace.Width -= (groupBoxControl.OutsideHeaderSpacing * 2)
            If groupBoxControl.HeaderIsInsideBorder Then
                availableSpace.Width -= (groupBoxControl.BorderWidth * 2)
            End If

            ' Take the image size into account.
            availableSpace.Width -= imageSize.Width
            ' These 2 pixels match the 2 taken off the header width below and the 1-pixel shift in
            ' AdjustHorizontalHeaderLocation, so the spanning header leaves 1 pixel on each side.
            If groupBoxControl.HeaderSpansEntireContentArea Then
                availableSpace.Width -= 2
            End If

            ' Leave room for the padding on both sides of the caption.
            availableSpace.Width -= (groupBoxControl.InsideHeaderCaptionPadding * 2)

            Dim headerBorderWidths As UIElementBorderWidths = DrawUtility.CalculateBorderWidths(groupBoxControl.HeaderBorderStyleResolved)

            availableSpace.Width -= (headerBorderWidths.Left + headerBorderWidths.Right)

            ' At this point, we have figured out what we can allot for the caption
            ' so we need to calculate the size of the caption and use that to 
            ' determine the size of the header.
            Dim measuredCaptionSize As Size = Me.GetSizeOfCaption(groupBoxControl, appData, availableSpace, False)

            ' Now we need to determine the actual height of the header
            Dim headerRect As Rectangle = New Rectangle(New Point(0, 0), contentAreaElement.RectInsideBorders.Size)
            headerRect.Height = Math.Max(imageSize.Height, measuredCaptionSize.Height)
            If hasExpansionIndicator Then
                headerRect.Height = Math.Max(headerRect.Height, groupBoxControl.ExpansionIndicatorSize.Height)
            End If

            ' The height of the header takes precedence over the
            ' overlapping header spacing so we only reduce the width
            ' of the header by this amount and never the height
            headerRect.Width -= (groupBoxControl.OutsideHeaderSpacing * 2)
            If groupBoxControl.HeaderSpansEntireContentArea Then
                headerRect.Width -= 2
            End If

            ' Make room for the separator line. This is an extra number of pixels
            ' that is drawn at the bottom of the header in this overload
            headerRect.Height += 2

            ' Add the borders of the header element.
            Dim borderWidths As UIElementBorderWidths = headerElement.GetBorderWidths(headerElement.BorderStyle, headerElement.BorderSides)
            headerRect.Height += (borderWidths.Top + borderWidths.Bottom)

            headerElement.Rect = headerRect
        End Sub

        ''' <summary>
        ''' Mirror of DetermineHorizontalHeaderSize with width and height swapped. The caption is
        ''' measured as vertical text, and only the available height is narrowed.
        ''' </summary>
        Private Sub DetermineVerticalHeaderSize(ByVal groupBoxControl As UltraGroupBox, ByVal contentAreaElement As GroupBoxContentAreaUIElement, ByVal headerElement As GroupBoxHeaderUIElement, ByVal imageSize As Size, ByRef appData As AppearanceData)
            ' We will deflate the contentArea from the total size of the groupbox
            ' to figure out how much space is available for the caption.
            Dim availableSpace As Size = contentAreaElement.RectInsideBorders.Size

            ' If there is an expansion indicator, then reduce the available space
            ' accordingly.
            Dim hasExpansionIndicator As Boolean = groupBoxControl.HasExpansionIndicator
            If hasExpansionIndicator Then
                availableSpace.Height -= (groupBoxControl.ExpansionIndicatorOffsetFromBorder + groupBoxControl.ExpansionIndicatorOffsetFromCaption + groupBoxControl.ExpansionIndicatorSize.Height)
            End If

            ' Reduce the size of the available space by the outside header spacing.
            availableSpace.Height -= (groupBoxControl.OutsideHeaderSpacing * 2)
            If groupBoxControl.HeaderIsInsideBorder Then
                availableSpace.Height -= (groupBoxControl.BorderWidth * 2)
            End If

            ' Take the image size into account.
            availableSpace.Height -= imageSize.Height
            If groupBoxControl.HeaderSpansEntireContentArea Then
                availableSpace.Height -= 2
            End If

            ' Leave room for the padding on both sides of the caption.
            availableSpace.Height -= (groupBoxControl.InsideHeaderCaptionPadding * 2)

            Dim headerBorderWidths As UIElementBorderWidths = DrawUtility.CalculateBorderWidths(groupBoxControl.HeaderBorderStyleResolved)

            availableSpace.Height -= (headerBorderWidths.Top + headerBorderWidths.Bottom)

            ' At this point, we have figured out what we can allot for the caption
            ' so we need to calculate the size of the caption and use that to 
            ' determine the size of the header.
            Dim measuredCaptionSize As Size = Me.GetSizeOfCaption(groupBoxControl, appData, availableSpace, True)

            ' Now we need to determine the actual width of the header
            Dim headerRect As Rectangle = New Rectangle(New Point(0, 0), contentAreaElement.RectInsideBorders.Size)
            headerRect.Width = Math.Max(imageSize.Width, measuredCaptionSize.Width)
            If groupBoxControl.HasExpansionIndicator Then
                headerRect.Width = Math.Max(headerRect.Width, groupBoxControl.ExpansionIndicatorSize.Width)
            End If

            ' The width of the header takes precedence over the
            ' overlapping header spacing so we only reduce the height
            ' of the header by this amount and never the width
            headerRect.Height -= (groupBoxControl.OutsideHeaderSpacing * 2)
            If groupBoxControl.HeaderSpansEntireContentArea Then
                headerRect.Height -= 2
            End If

            ' Make room for the separator line. This is an extra number of pixels
            ' that is drawn beside the header in this overload
            headerRect.Width += 2

            ' Add the borders of the header element.
            Dim borderWidths As UIElementBorderWidths = headerElement.GetBorderWidths(headerElement.BorderStyle, headerElement.BorderSides)
            headerRect.Width += (borderWidths.Left + borderWidths.Right)

            headerElement.Rect = headerRect
        End Sub

        ''' <summary>
        ''' Side effect: stores the result in cachedCaptionSize, which CaptionSize exposes. With
        ''' WrapText the text is measured within availableSpace so it wraps to that width. Otherwise
        ''' it is measured unbounded on one line.
        ''' </summary>
        Private Function GetSizeOfCaption(ByVal groupBoxControl As UltraGroupBox, ByRef appData As AppearanceData, ByVal availableSpace As Size, ByVal textIsVertical As Boolean) As Size
            Using g As Graphics = groupBoxControl.CreateGraphics()
                Dim currentFont As Font = Nothing
                Try
                    ' A font created from the appearance belongs to this method and is disposed in
                    ' the Finally block. The control's own font is never disposed here.
                    currentFont = If(appData.HasFontData, appData.CreateFont(groupBoxControl.Font), groupBoxControl.Font)

                    If currentFont Is Nothing Then
                        currentFont = groupBoxControl.Font
                    End If

                    Using format As StringFormat = New StringFormat()
                    If groupBoxControl.WrapText = False Then
                        format.FormatFlags = format.FormatFlags Or StringFormatFlags.NoWrap
                    End If

                    If textIsVertical Then
                        format.FormatFlags = format.FormatFlags Or StringFormatFlags.DirectionVertical
                    End If

                    ' With mnemonics on, the ampersands are stripped so the measured width matches
                    ' the displayed text rather than the raw Text.
                    Dim captionText As String = If(groupBoxControl.UseMnemonic, Me.CaptionTextWithAmpersandsRemoved, groupBoxControl.Text)

                    If groupBoxControl.WrapText Then
                        ' Ceiling rounds fractional measurements up, for example 57.3 x 13.8
                        ' becomes 58 x 14, so the caption is never clipped by rounding down.
                        Me.cachedCaptionSize = System.Drawing.Size.Ceiling(DrawUtility.MeasureString(g, captionText, currentFont, availableSpace, format))
                    Else
                        Me.cachedCaptionSize = System.Drawing.Size.Ceiling(DrawUtility.MeasureString(g, captionText, currentFont, PointF.Empty, format))
                    End If
                    End Using
                Finally
                    If currentFont IsNot groupBoxControl.Font Then
                        currentFont.Dispose()
                    End If
                End Try
            End Using

            Return Me.cachedCaptionSize
        End Function

        ''' <summary>
        ''' A header inside the border overlaps the content area, so only the other placements
        ''' shrink it.
        ''' </summary>
        Private Sub AdjustContentAreaSizeAndLocation(ByVal groupBoxControl As UltraGroupBox, ByVal contentAreaElement As GroupBoxContentAreaUIElement, ByVal headerElement As GroupBoxHeaderUIElement)
            ' Unless we are truly an "in-the-border" type caption, we will want to compress the
            ' content area to make room for the header
            If Not groupBoxControl.HeaderIsInsideBorder Then
                Dim sizeToDeflateContentArea As Size = Me.CalculateDeflationSizeForContentArea(groupBoxControl, headerElement.Rect.Size)
                Dim contentAreaRect As Rectangle = contentAreaElement.Rect

                contentAreaRect.Width -= sizeToDeflateContentArea.Width
                contentAreaRect.Height -= sizeToDeflateContentArea.Height

                ' The content area is never shrunk below BorderWidth + 1. The deflation is reduced
                ' by the same amount so the offset below stays consistent. Example: height 12,
                ' deflation 15, bw 2 gives height -3, so the deflation becomes 15-5 = 10 and the
                ' height 2.
                Dim bw As Integer = groupBoxControl.BorderWidth + 1
                If contentAreaRect.Height < bw Then
                    sizeToDeflateContentArea.Height -= bw - contentAreaRect.Height
                    contentAreaRect.Height = bw
                ElseIf contentAreaRect.Width < bw Then
                    sizeToDeflateContentArea.Width -= bw - contentAreaRect.Width
                    contentAreaRect.Width = bw
                End If

                ' A header on the top or left pushes the content away from the origin. A header on
                ' the bottom or right only shrinks it, keeping its location.
                If groupBoxControl.HeaderIsOnTop OrElse groupBoxControl.HeaderIsOnLeft Then
                    contentAreaRect.Offset(sizeToDeflateContentArea.Width, sizeToDeflateContentArea.Height)
                End If

                contentAreaElement.Rect = contentAreaRect
            End If
        End Sub

        ''' <summary>
        ''' Only one dimension is non-zero: height for a horizontal header, width for a vertical
        ''' one. On the border, half the header is taken (a 20-pixel header costs 10), so the border
        ''' line runs through the header's middle. Off the border, the whole header plus
        ''' HeaderOutsideBorderOffset is taken.
        ''' </summary>
        Private Function CalculateDeflationSizeForContentArea(ByVal groupBoxControl As UltraGroupBox, ByVal headerSize As Size) As Size
            Dim sizeToDeflateContentArea As Size = System.Drawing.Size.Empty

            If groupBoxControl.HeaderIsHorizontal Then
                If groupBoxControl.HeaderIsOnBorder Then
                    sizeToDeflateContentArea.Height = headerSize.Height \ 2
                Else
                    sizeToDeflateContentArea.Height = headerSize.Height + groupBoxControl.HeaderOutsideBorderOffset
                End If
            Else
                If groupBoxControl.HeaderIsOnBorder Then
                    sizeToDeflateContentArea.Width = headerSize.Width \ 2
                Else
                    sizeToDeflateContentArea.Width = headerSize.Width + groupBoxControl.HeaderOutsideBorderOffset
                End If
            End If
            Return sizeToDeflateContentArea
        End Function


        ''' <summary>
        ''' The inside-border adjustment is applied on top of the position set by the horizontal or
        ''' vertical step.
        ''' </summary>
        Private Sub AdjustHeaderLocation(ByVal groupBoxControl As UltraGroupBox, ByVal contentAreaElement As GroupBoxContentAreaUIElement, ByVal headerElement As GroupBoxHeaderUIElement)
            If groupBoxControl.HeaderIsHorizontal Then
                Me.AdjustHorizontalHeaderLocation(groupBoxControl, contentAreaElement, headerElement)
            Else
                Me.AdjustVerticalHeaderLocation(groupBoxControl, contentAreaElement, headerElement)
            End If

            If groupBoxControl.HeaderIsInsideBorder Then
                Me.AdjustHeaderLocationWhenInsideBorder(groupBoxControl, contentAreaElement, headerElement)
            End If
        End Sub

        Private Sub AdjustHorizontalHeaderLocation(ByVal groupBoxControl As UltraGroupBox, ByVal contentAreaElement As GroupBoxContentAreaUIElement, ByVal headerElement As GroupBoxHeaderUIElement)
            If Not groupBoxControl.HeaderSpansEntireContentArea Then
                ' Unless the caption spans the entire width of the group box
                ' we should have an indent from the left for the caption when it 
                ' is on the top or bottom
                headerElement.Offset(GroupBoxUtil.CaptionOffset, 0)
            Else
                ' Even when the caption spans the entire width, we want to move
                ' it one pixel to the right so that it does not overlap the left border
                headerElement.Offset(1, 0)
            End If

            ' Adjust for caption on bottom
            If groupBoxControl.HeaderIsOnBottom Then
                ' The header rect still starts at the top from DetermineHeaderSize, so this moves
                ' it until its bottom meets the client bottom.
                Dim targetTop As Integer = groupBoxControl.ClientRectangle.Bottom - headerElement.Rect.Height
                Dim yOffset As Integer = targetTop - headerElement.Rect.Top
                headerElement.Offset(0, yOffset)
            End If
        End Sub
        ''' <summary>
        ''' Pulls the header in from the border it sits against by BorderWidth +
        ''' HeaderInsideBorderOffset. Example: BorderWidth 1 and offset 2 move a top header down 3
        ''' pixels.
        ''' </summary>
        Private Sub AdjustHeaderLocationWhenInsideBorder(ByVal groupBoxControl As UltraGroupBox, ByVal contentAreaElement As GroupBoxContentAreaUIElement, ByVal headerElement As GroupBoxHeaderUIElement)
            Dim headerElementRect As Rectangle = headerElement.Rect

            ' These view styles with rounded borders keep the header where the previous steps
            ' placed it.
            If groupBoxControl.ViewStyle = GroupBoxViewStyle.Office2003 OrElse groupBoxControl.ViewStyle = GroupBoxViewStyle.VisualStudio2005 Then
                If groupBoxControl.BorderStyleResolved = GroupBoxBorderStyle.Rounded Then
                    Return
                End If
            End If

            ' Add the offset from the groupBoxBorder
            If groupBoxControl.BordersAreRectangular Then
                If groupBoxControl.HeaderIsHorizontal Then
                    headerElementRect.Inflate(-groupBoxControl.BorderWidth, 0)
                Else
                    headerElementRect.Inflate(0, -groupBoxControl.BorderWidth)
                End If
            End If

            If groupBoxControl.HeaderIsHorizontal Then
                If groupBoxControl.HeaderIsOnTop Then
                    headerElementRect.Offset(0, (groupBoxControl.BorderWidth + groupBoxControl.HeaderInsideBorderOffset))
                Else
                    headerElementRect.Offset(0, -groupBoxControl.BorderWidth - groupBoxControl.HeaderInsideBorderOffset)
                End If
            Else
                If groupBoxControl.HeaderIsOnLeft Then
                    headerElementRect.Offset(groupBoxControl.BorderWidth + groupBoxControl.HeaderInsideBorderOffset, 0)
                Else
                    headerElementRect.Offset((-groupBoxControl.BorderWidth - groupBoxControl.HeaderInsideBorderOffset), 0)
                End If
            End If

            headerElement.Rect = headerElementRect
        End Sub

        Private Sub AdjustVerticalHeaderLocation(ByVal groupBoxControl As UltraGroupBox, ByVal contentAreaElement As GroupBoxContentAreaUIElement, ByVal headerElement As GroupBoxHeaderUIElement)
            If Not groupBoxControl.HeaderSpansEntireContentArea Then
                headerElement.Offset(0, GroupBoxUtil.CaptionOffset)
            Else
                headerElement.Offset(0, 1)
            End If

            If groupBoxControl.HeaderIsOnRight Then
                ' Moves the header until its right edge meets the client right edge.
                Dim xTarget As Integer = groupBoxControl.ClientRectangle.Right - headerElement.Rect.Width
                Dim xAdjust As Integer = xTarget - headerElement.Rect.Left
                headerElement.Offset(xAdjust, 0)
                headerElement.Rect = New Rectangle(headerElement.Rect.X, headerElement.Rect.Y, headerElement.Rect.Width, headerElement.Rect.Height)
            End If
        End Sub

        ''' <summary>
        ''' Walks backwards so that removing a character never shifts the indexes still to be
        ''' visited. A single ampersand is removed and a doubled one collapses to one: "&amp;File"
        ''' gives "File", "A&amp;&amp;B" gives "A&amp;B", "&amp;&amp;&amp;x" gives "&amp;x".
        ''' </summary>
        Private ReadOnly Property CaptionTextWithAmpersandsRemoved() As String
            Get
                Dim sb As StringBuilder = New StringBuilder(GroupBox.Text)

                ' We want to keep consecutive ampersands
                ' We remove an ampersand if and only if it occur before a non-ampersand char.
                Dim firstLoop As Boolean = True
                Dim shouldSkipNext As Boolean = False
                For i As Integer = sb.Length - 1 To 0 Step -1
                    ' the test can be true if the previous char was an odd-numbered ampersand
                    If sb.Length = 0 Then
                        Exit For
                    End If

                    If sb.Chars(i) = "&"c Then
                        If firstLoop Then
                            sb.Remove(i, 1)
                        Else
                            shouldSkipNext = True
                        End If
                        ' After an ampersand is removed, the next ampersand to the left is kept as
                        ' the literal half of a pair. The one after that can be removed again.
                        firstLoop = shouldSkipNext
                        If shouldSkipNext Then
                            shouldSkipNext = False
                        End If
                    Else
                        firstLoop = True
                    End If
                Next i

                Return sb.ToString()
            End Get
        End Property
#End Region

#End Region

    End Class

End Namespace
