#Region "Imports statements"

Imports Infragistics.Shared
Imports Infra = Infragistics.Win
Imports System.Windows.Forms
Imports System.Drawing
#End Region

Namespace Infragistics.Win.UltraWinSchedule.DayView

''' <summary>
''' Top-left corner above the time slot descriptors. It resolves its appearance through
''' ResolveTimeSlotDescriptorAppearance and skips its own borders and image background, so it
''' matches that area. Its children are an optional image and up to two time zone labels.
''' </summary>
Public Class TopLeftAreaUIElement
    Inherits UIElement

#Region "Constructor"

    Public Sub New(ByVal parent As UIElement)
        MyBase.New(parent)
    End Sub
#End Region

#Region "Overrides of UIElement"

    Protected Overrides Sub DrawImageBackground(ByRef drawParams As UIElementDrawParams)
        'do nothing because we want the time slot descriptor area and the column headers 
        'area to be drawned similarly 
    End Sub

    Protected Overrides Sub DrawBorders(ByRef drawParams As UIElementDrawParams)
        'do nothing because we want the time slot descriptor area and the column headers 
        'area to be drawned similarly
    End Sub

    Protected Overrides Sub InitAppearance(ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags)
        Me.DayView.ResolveTimeSlotDescriptorAppearance(appearance, requestedProps)
    End Sub

#End Region

#Region " Properties"

    Friend ReadOnly Property DayView() As UltraDayView
        Get
            Return CType(Me.Control, UltraDayView)
        End Get
    End Property

#End Region ' Properties 

#Region " Methods"

    Protected Overrides Sub PositionChildElements()

        Dim dayView As UltraDayView = Me.DayView

        ' Children are rebuilt on each layout. The old collection is kept so existing
        ' TimeZoneLabelUIElements can be reused; the image element is always created anew.
        Dim earlierChildElements As UIElementsCollection = Me.childElementsCollection
        Me.childElementsCollection = Nothing

        Dim rect As Rectangle

        Dim uiElementAppearance As New AppearanceData


        ' Get the appearance for the TopLeftAreaUIElement
        '
        Dim requestedProps As AppearancePropFlags = AppearancePropFlags.TextHAlign Or AppearancePropFlags.TextVAlign _
        Or AppearancePropFlags.ImageHAlign Or AppearancePropFlags.ImageVAlign Or AppearancePropFlags.Image _
        Or AppearancePropFlags.TextTrimming

        ' Only alignment, image and trimming properties are requested, since nothing else is
        ' needed for placement.
        Me.InitAppearance(uiElementAppearance, requestedProps)


        ' draw the image if there is one
        ' DrawImage first so that the text can go above the image if necessary
        '
        If Not uiElementAppearance.Image Is Nothing AndAlso TypeOf uiElementAppearance.Image Is Image Then

            Dim image As Image = CType(uiElementAppearance.Image, Image)
            Dim hAlign As HAlign = HAlign.Default
            Dim vAlign As VAlign = VAlign.Default

            ' Create an ImageUIElement
            Dim imageUIElement As ImageUIElement = New ImageUIElement(Me, image)

            ' Datermine HAlign...
            '
            If uiElementAppearance.ImageHAlign = HAlign.Default Then
                hAlign = HAlign.Center
            Else
                hAlign = uiElementAppearance.ImageHAlign
            End If

            ' Datermine VAlign...
            '
            If uiElementAppearance.ImageVAlign = VAlign.Default Then
                vAlign = VAlign.Middle
            Else
                vAlign = uiElementAppearance.ImageVAlign
            End If

            ' The image area is inset 2 pixels on every side, so a 100 × 40 area becomes 96 × 36
            ' at (2, 2). An image larger than the area keeps the full inset size.
            rect = Me.RectInsideBorders
            rect.X += 2
            rect.Width -= 2
            rect.Width -= 2
            rect.Y += 2
            rect.Height -= 2
            rect.Height -= 2

            ' Now that we are inside the react, calculate the position of the image
            '
            Select Case hAlign
                Case HAlign.Default, HAlign.Left
                    ' Align Left
                    '
                    If image.Width < rect.Width Then
                        rect.Width = image.Width
                    End If
                Case HAlign.Center
                    ' Align Center
                    '
                    If image.Width < rect.Width Then
                        ' Centering a 32-pixel image in 96 pixels moves X by 32 and sets the width
                        ' to 32.
                        rect.X += ((rect.Width - image.Width) \ 2)
                        rect.Width = image.Width
                    End If
                Case HAlign.Right
                    ' Align Right
                    '
                    If image.Width < rect.Width Then
                        rect.X = rect.Right - image.Width
                        rect.Width = image.Width
                    End If
            End Select

            Select Case vAlign

                Case VAlign.Top
                    ' Align Top
                    '
                    If image.Height < rect.Height Then
                        rect.Height = image.Height
                    End If

                Case VAlign.Default, VAlign.Middle
                    ' Align Middle
                    '
                    If image.Height < rect.Height Then
                        rect.Y += ((rect.Height - image.Height) \ 2)
                        rect.Height = image.Height
                    End If

                Case VAlign.Bottom
                    ' Align Bottom
                    '
                    If image.Height < rect.Height Then
                        rect.Y = rect.Bottom - image.Height
                        rect.Height = image.Height
                    End If
            End Select

            imageUIElement.Rect = rect

            Me.ChildElements.Add(imageUIElement)

        End If

        ' get the label to display for the current time zone from the TimeView object
        '
        Dim currentTimeZoneLabel As String = dayView.CurrentTimeZoneLabel

        rect = Me.RectInsideBorders
        Dim textOffset As Integer = 2

        ' if the time view should display an additional time zone then
        ' create the text element for the additional time zone
        '
        If dayView.AdditionalTimeZoneVisible Then

            ' get the label to display for the additional time zone from the TimeView object
            '
            Dim additionalTimeZoneLabel As String = dayView.AdditionalTimeZoneLabel


            If Not additionalTimeZoneLabel Is Nothing Then

                If additionalTimeZoneLabel.Length > 0 Then
                    ' Both labels are the same type, so the element reused here can be either
                    ' earlier label. Its text is always reset to avoid showing the wrong zone.
                    Dim topLeftAreaLabelUIElement As TimeZoneLabelUIElement = TryCast(UIElement.ExtractExistingElement(earlierChildElements, GetType(TimeZoneLabelUIElement), True), TimeZoneLabelUIElement)

                    If topLeftAreaLabelUIElement Is Nothing Then
                        topLeftAreaLabelUIElement = New TimeZoneLabelUIElement(Me, additionalTimeZoneLabel)

                    Else

                        ' make sure we update the text on the element we pulled from the earlierChildElements
                        '
                        topLeftAreaLabelUIElement.Text = additionalTimeZoneLabel
                    End If

                    Dim newRect As Rectangle = rect
                    newRect.X = rect.X + textOffset
                    ' With an inner width of 100, this label starts at X + 2 and is 50 wide.
                    newRect.Width = rect.Width \ 2

                    topLeftAreaLabelUIElement.Rect = newRect
                    Me.ChildElements.Add(topLeftAreaLabelUIElement)
                End If
            End If

        End If

        ' if the current time zone label is available then
        ' create the text element for the current time zone
        '
        If Not currentTimeZoneLabel Is Nothing Then

            ' A label that is Nothing or empty gets no element. Any earlier label not reused is
            ' dropped with the old collection.
            If currentTimeZoneLabel.Length > 0 Then

                Dim topLeftAreaLabelUIElement As TimeZoneLabelUIElement = TryCast(UIElement.ExtractExistingElement(earlierChildElements, GetType(TimeZoneLabelUIElement), True), TimeZoneLabelUIElement)

                If topLeftAreaLabelUIElement Is Nothing Then
                    topLeftAreaLabelUIElement = New TimeZoneLabelUIElement(Me, currentTimeZoneLabel)

                Else

                    ' make sure we update the text on the element we pulled from the earlierChildElements
                    '
                    topLeftAreaLabelUIElement.Text = currentTimeZoneLabel
                End If


                Dim newRect As Rectangle = rect
                ' Whenever the additional zone is visible, this label takes the right half, even
                ' if no additional label was created. With a width of 100 it starts at X + 50 and
                ' is 50 wide.
                If dayView.AdditionalTimeZoneVisible Then
                    newRect.X = rect.X + (rect.Width \ 2)
                    newRect.Width = rect.Width \ 2
                Else
                    newRect.X = rect.X + textOffset
                End If

                topLeftAreaLabelUIElement.Rect = newRect
                Me.ChildElements.Add(topLeftAreaLabelUIElement)
            End If
        End If
    End Sub
#End Region

End Class

''' <summary>
''' Text element whose appearance comes entirely from the view's
''' ResolveTimeZoneLabelElementAppearance.
''' </summary>
Public Class TimeZoneLabelUIElement
    Inherits TextUIElement

#Region " Constructor"

    Public Sub New(ByVal parent As UIElement, ByVal text As String)
        MyBase.new(parent, text)
    End Sub
#End Region

#Region " Overrides of UIElement"

    Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)

        Dim dayView As UltraDayView = Me.DayView
        dayView.ResolveTimeZoneLabelElementAppearance(appearance, requestedProps)
    End Sub

#End Region ' Overrides of UIElement

#Region " Properties"

    Friend ReadOnly Property DayView() As UltraDayView
        Get
            Return CType(Me.Control, UltraDayView)
        End Get
    End Property

#End Region

End Class ' TimeZoneLabelUIElement

End Namespace
