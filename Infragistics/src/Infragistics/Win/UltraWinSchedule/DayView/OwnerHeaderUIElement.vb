' Renders the header of one owner column in the day view, showing the owner's resolved name and an
' optional image taken from the resolved appearance. PositionChildElements rebuilds the children
' on each layout. It reserves room for group scroll buttons on the outermost headers, then places
' left- or right-aligned images, then measures and aligns the text, and finally places a centered
' image next to the text. The owner and date are set by the constructor or by Initialize when an
' element is reused. The date maps a non-group header to its visible day for selection, and a
' mouse press makes the owner active.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Design

Namespace Infragistics.Win.UltraWinSchedule.DayView
    Public Class OwnerHeaderUIElement
        Inherits GroupColumnHeaderUIElementBase

#Region "Member Variables"

        ''' <summary>
        ''' The owner whose name and appearance the header shows; it is also stored as
        ''' PrimaryContext.
        ''' </summary>
        Private m_owner As Owner
        ''' <summary>
        ''' The date of this column; it is read only when the header is not a group header, to pick
        ''' the selectable visible day.
        ''' </summary>
        Private m_date As Date

#End Region

#Region "Constructor"
        Public Sub New(ByVal parent As UIElement, ByVal owner As Owner, ByVal isGroupHeader As Boolean, ByVal isFirstVisibleHeader As Boolean, ByVal isLastVisibleHeader As Boolean, ByVal [date] As Date)
            MyBase.New(parent, isGroupHeader, isFirstVisibleHeader, isLastVisibleHeader)

            Me.m_owner = owner
            Me.PrimaryContext = owner
            Me.m_date = [date]


        End Sub
#End Region

#Region "OwnerHeaderUIElement Overrides"

#Region "SelectableItem"
        ''' <summary>
        ''' A plain column header selects the visible day for its date, while a group header keeps
        ''' the base selectable item.
        ''' </summary>
        Public Overrides ReadOnly Property SelectableItem() As Infragistics.Shared.ISelectableItem
            Get
                Dim view As UltraDayView = Me.DayView

                If Not view Is Nothing AndAlso Not Me.IsGroupHeader Then
                    Return view.VisibleDays(Me.m_date)
                Else
                    Return MyBase.SelectableItem
                End If
            End Get
        End Property
#End Region

#Region "InitAppearance"
        Protected Overrides Sub InitAppearance(ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags)
            Dim view As UltraDayView = Me.DayView

            ' Owner-specific resolution runs first, and the base class then fills in whatever
            ' requested properties remain.
            view.ResolveOwnerHeaderAppearance(Me.m_owner, appearance, requestedProps)

            MyBase.InitAppearance(appearance, requestedProps)
        End Sub
#End Region

#Region "OnMouseDown"
        ' NAS 5.2 Vertical Header
        ' Added captureMouseForElement parameter
        Protected Overrides Function OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
            ' The base press handling runs first; the owner then becomes active whatever the base
            ' returned.
            Dim retVal As Boolean = MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)

            Me.DayView.ActiveOwner = Me.m_owner

            Return retVal
        End Function
#End Region

#Region "PositionChildElements"

        Protected Overrides Sub PositionChildElements()
            Dim view As UltraDayView = Me.DayView

            ' Get the header's rect, inside any borders.
            Dim headerRect As Rectangle = Me.RectInsideBorders
            Dim leftOffset As Integer = 0

            Dim children As UIElementsCollection = Me.ChildElements
            ' The old list is kept in children while the collection is cleared, so existing
            ' elements can be extracted and reused; any element that is not re-added is dropped.
            Me.childElementsCollection = Nothing

            ' Support for scrolling through groups
            ' Group scroll buttons.
            '
            ' --------------------------------------------------------------------------------------
            If Me.IsFirstVisibleHeader OrElse Me.IsLastVisibleHeader Then
                Dim groupElement As GroupUIElement = TryCast(Me.GetAncestor(GetType(GroupUIElement)), GroupUIElement)

                ' Scroll buttons are added only inside a GroupUIElement, with DateWithinOwner
                ' grouping, when the view needs them, and never when printing.
                If Not groupElement Is Nothing AndAlso DayViewGroupingStyle.DateWithinOwner = view.GroupingStyle AndAlso view.NeedGroupScrollButtons AndAlso Not view.IsPrint Then
                    Dim adjWidth As Integer = 0

                    If Me.IsFirstVisibleHeader Then
                        adjWidth = GroupScrollButtonUIElement.AddScrollButton(Me, children, headerRect, True)
                    End If
                    If Me.IsLastVisibleHeader Then
                        adjWidth = Math.Max(adjWidth, GroupScrollButtonUIElement.AddScrollButton(Me, children, headerRect, False))
                    End If

                    ' A negative inflate trims the widest button width from both sides, keeping
                    ' the text centered; for example, a 200-pixel header with adjWidth 16 becomes
                    ' 168 wide and starts 16 pixels in.
                    headerRect.Inflate(-adjWidth, 0)
                End If
            End If
            ' --------------------------------------------------------------------------------------

            Dim appearance As New AppearanceData()
            Dim requestedProps As AppearancePropFlags = AppearancePropFlags.FontName Or _
                AppearancePropFlags.TextHAlign Or AppearancePropFlags.TextVAlign Or _
                AppearancePropFlags.ImageHAlign Or AppearancePropFlags.ImageVAlign Or _
                AppearancePropFlags.Image Or _
                AppearancePropFlags.FontBold Or AppearancePropFlags.FontItalic Or _
                AppearancePropFlags.FontUnderline Or AppearancePropFlags.FontStrikeout Or _
                AppearancePropFlags.FontSize

            ' Only font, alignment and image properties are requested, because the layout needs
            ' nothing else.
            Me.InitAppearance(appearance, requestedProps)

            ' TryCast yields Nothing for a non-Image value, so imageExists and headerImage always
            ' agree.
            Dim imageExists As Boolean = Not appearance.Image Is Nothing AndAlso TypeOf appearance.Image Is Image
            Dim headerImage As Image = TryCast(appearance.Image, Image)

            ' Text label, minus the image area.
            Dim labelWidth As Integer = headerRect.Width
            Dim labelHeight As Integer = headerRect.Height - 1

            If imageExists Then
                ' The label loses the image width plus 4 pixels of padding, and its height is
                ' capped at the image height; labelHeight later becomes the image height.
                labelWidth -= headerImage.Width + 4
                labelHeight = Math.Min(labelHeight, headerImage.Height)
            End If

            ' Create a text label element
            Dim textElement As TextUIElement = CType(UIElement.ExtractExistingElement(children, GetType(TextUIElement), True), TextUIElement)
            If textElement Is Nothing Then
                textElement = New TextUIElement(Me, Me.m_owner.NameResolved)
            Else
                ' A reused text element has its alignment reset to Default so that stale values do
                ' not carry over.
                textElement.TextHAlign = HAlign.Default
                textElement.TextVAlign = VAlign.Default
                textElement.Text = Me.m_owner.NameResolved
            End If

            ' Create an image element
            Dim headerAreaRect As Rectangle = headerRect
            Dim imageTextRect As Rectangle = headerAreaRect
            Dim imageRect As Rectangle
            If imageExists Then
                ' Left and right images are placed before the text is measured, so the text area
                ' already excludes them; centered images are handled after the text.
                If appearance.ImageHAlign = HAlign.Left OrElse appearance.ImageHAlign = HAlign.Right Then
                    Dim imageElement As ImageUIElement = New ImageUIElement(Me, headerImage)
                    imageRect = headerAreaRect
                    If appearance.ImageHAlign = HAlign.Left Then

                        imageRect.X += 2
                        imageRect.Width = headerImage.Width
                        imageRect.Height = labelHeight
                        ' For example, with X 0, width 100 and a 16-pixel image, the image sits at
                        ' X 2 and the text starts at 18 with width 82.
                        imageTextRect.X += imageRect.Width + 2
                        imageTextRect.Width -= imageRect.Width + 2

                    Else

                        ' For example, with Right 100 and a 16-pixel image, X becomes 82, then 80
                        ' in flat mode or 78 otherwise; the text width shrinks by 18.
                        imageRect.X = imageRect.Right - headerImage.Width - 2
                        imageRect.Width = headerImage.Width
                        imageRect.Height = labelHeight

                        leftOffset = If(view.FlatMode, 2, 4)
                        imageRect.X -= leftOffset
                        imageTextRect.Width -= imageRect.Width + 2

                    End If
                    ' UWG2132
                    ' Only end up setting the height if we are re-setting the label's
                    ' y position to allow for valign of the image.
                    '
                    If imageRect.Height < headerAreaRect.Height Then

                        ' The vertical position is adjusted only when the image is shorter than
                        ' the header; for Middle with a 20-pixel header and a 16-pixel image, the
                        ' offset is 2.
                        Select Case appearance.ImageVAlign
                            Case VAlign.Top
                                imageRect.Y += 2
                            Case VAlign.Default, VAlign.Middle
                                imageRect.Y += (headerAreaRect.Height - imageRect.Height) \ 2
                            Case VAlign.Bottom
                                imageRect.Y = headerAreaRect.Bottom - imageRect.Height - 3
                        End Select

                    End If

                    imageElement.Rect = imageRect

                    ' Add it's children
                    Me.ChildElements.Add(imageElement)

                End If
            End If

            ' Store the rect of the label.
            Dim textWidth As Integer = Size.Empty.Width

            ' -------------------------------------------------------------------------------------
            Dim text As String

            text = Me.m_owner.NameResolved
            ' Measured with the resolved font, so the alignment below uses the real text width.
            textWidth = view.MeasureString(appearance, Nothing, text).Width

            ' The width of the text element.
            Dim width As Integer = textWidth
            ' A centered or default image moves with the text, so its width plus 4 pixels counts
            ' toward the block.
            If imageExists AndAlso (appearance.ImageHAlign = HAlign.Center OrElse appearance.ImageHAlign = HAlign.Default) Then
                width += headerImage.Width + 4
            End If

            ' The block is narrowed only when it is not left-aligned and fits; for example,
            ' centering 60 pixels in 100 moves X by 20.
            If appearance.TextHAlign <> HAlign.Left AndAlso width < imageTextRect.Width Then
                Select Case appearance.TextHAlign
                    Case HAlign.Right
                        imageTextRect.X = imageTextRect.Right - width
                        ' Right-aligned text is inset from the edge by the same
                        ' flat-mode-dependent amount used for right images.
                        leftOffset = If(view.FlatMode, 2, 4)
                        imageTextRect.X -= leftOffset
                    Case Else
                        imageTextRect.X += (imageTextRect.Width - width) \ 2
                End Select

                imageTextRect.Width = width
            End If

            If imageExists Then

                ' A centered image sits at the start of the narrowed block, and the text then
                ' shifts right by the image width plus 4 pixels.
                If appearance.ImageHAlign = HAlign.Center OrElse appearance.ImageHAlign = HAlign.Default Then

                    Dim imageElement As New ImageUIElement(Me, headerImage)
                    imageRect = imageTextRect
                    imageRect.X += 2
                    imageRect.Width = headerImage.Width
                    imageRect.Height = labelHeight

                    ' Vertical alignment applies only when the image is at least 2 pixels shorter
                    ' than the text area.
                    If imageRect.Height + 2 < imageTextRect.Height Then
                        Select Case appearance.ImageVAlign
                            Case VAlign.Top
                                imageRect.Y += 2
                            Case VAlign.Default, VAlign.Middle
                                imageRect.Y += (imageTextRect.Height - imageRect.Height) \ 2
                            Case VAlign.Bottom
                                imageRect.Y = imageTextRect.Bottom - imageRect.Height - 3
                        End Select
                    End If

                    imageElement.Rect = imageRect

                    ' Add it's children
                    Me.ChildElements.Add(imageElement)

                    ' Make a place for this image
                    imageTextRect.X += imageRect.Width + 4
                    imageTextRect.Width -= imageRect.Width + 4

                End If

            End If

            ' The text element takes whatever area remains after all image placement.
            textElement.Rect = imageTextRect

            ' Add the text element to the collection
            Me.ChildElements.Add(textElement)
        End Sub

#End Region

#End Region

#Region "Base class overrides"

        ''' <summary>
        ''' Re-targets a reused element to another owner and date, matching the constructor's
        ''' assignments.
        ''' </summary>
        Friend Overloads Sub Initialize(ByVal owner As Owner, ByVal isGroupHeader As Boolean, ByVal isFirstVisibleHeader As Boolean, ByVal isLastVisibleHeader As Boolean, ByVal [date] As Date)
            Me.Initialize(isGroupHeader, isFirstVisibleHeader, isLastVisibleHeader)

            Me.m_owner = owner
            Me.PrimaryContext = owner
            Me.m_date = [date]

        End Sub

#End Region

#Region "Properties"

        Public ReadOnly Property Owner() As Owner
            Get
                Return Me.m_owner
            End Get
        End Property

#End Region

#Region "Constants"

        Friend Shared ReadOnly FONT_NAME As String = "Tahoma"
        Friend Shared ReadOnly FONT_SIZE As Integer = 8
        Friend Shared ReadOnly FONT_BOLD As DefaultableBoolean = DefaultableBoolean.False
        Friend Shared ReadOnly FONT_ITALIC As DefaultableBoolean = DefaultableBoolean.False
        Friend Shared ReadOnly FONT_UNDERLINE As DefaultableBoolean = DefaultableBoolean.False
        Friend Shared ReadOnly FONT_STRIKEOUT As DefaultableBoolean = DefaultableBoolean.False

#End Region

    End Class

End Namespace
