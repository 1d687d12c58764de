' Displays the day number inside a week view day header and chooses how it is highlighted. On each
' layout pass PositionChildElements hands the previous children to AddChildUIElements. That method
' adds an image if the resolved appearance has one, works out the text area, and then adds either
' a CurrentDayNumberSelectionAreaUIElement or a plain TextUIElement, reusing an existing one where
' possible. The selection area is used only for today when the day is selected in the Office2003
' or VisualStudio2005 styles and this element's owner is active. InitAppearance mixes day header
' and selected day header appearances to match that choice.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports Infragistics.Win.UltraWinSchedule.MonthViewSingle


Namespace Infragistics.Win.UltraWinSchedule.WeekView


    Public Class DayNumberUIElement
        Inherits Infragistics.Win.UIElement

        ''' <summary>
        ''' Text given to the child text or selection element; AddChildUIElements reads it each time
        ''' the children are positioned.
        ''' </summary>
        Private displayString As String = ""

        Public Sub New(ByVal parent As UIElement, ByVal displayString As String)
            MyBase.New(parent)
            Me.displayString = displayString
        End Sub

        ''' <summary>
        ''' Lets a reused element take new text without being recreated; the children pick it up on
        ''' the next PositionChildElements.
        ''' </summary>
        Friend Sub ReInitializeElement(ByVal displayString As String)
            Me.displayString = displayString
        End Sub

#Region "DrawImageBackground - N/A an empty implementation"
        '
        ' Since the day number element overlaps the area of a day header element(s), 
        ' we won't draw the background. If we drew the background of the day number
        ' element, the day number would obscure part of the text in the day header.
        '
        Protected Overrides Sub DrawImageBackground(ByRef drawParams As UIElementDrawParams)
            '
            ' Do nothing. We simply don't want to draw the background.
            '
        End Sub

#End Region 'DrawImageBackground - N/A an empty implementation

#Region "DrawForeground - overridden to provide line drawing"
        ''' <summary>
        ''' Draws nothing in the Standard view style or when the day header border style is anything
        ''' but Default. Otherwise it draws a one-pixel line along the bottom row in the day header
        ''' border color. For example, with Left=10 and Right=60, today's line runs from x=10 to 59,
        ''' and other days run from 12 to 57.
        ''' </summary>
        Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)

            Dim ultraControl As UltraWeekView = TryCast(Control, UltraWeekView)
            If ultraControl.CalendarLook.ViewStyle = ViewStyle.Standard Then Return
            If ultraControl.BorderStyleDayHeader <> UIElementBorderStyle.Default Then Exit Sub

            Dim parentDayElement As DayUIElement = TryCast(GetAncestor(GetType(DayUIElement)), DayUIElement)
            ' Compares only the date parts, so the time of day on the element's date does not
            ' matter.
            Dim dayIsCurrent As Boolean = parentDayElement.Date.Date = DateTime.Today()

            Dim dayHeaderAppearance As New AppearanceData()
            ' Only BorderColor is requested because the pen color is the only value this method
            ' needs.
            Dim dayHeaderPropFlags As AppearancePropFlags = AppearancePropFlags.BorderColor
            ultraControl.ResolveDayHeaderAppearance(parentDayElement.Date, dayHeaderAppearance, dayHeaderPropFlags)

            Dim rect As Rectangle = Me.RectInsideBorders
            Dim borderPen As Pen = Infragistics.Win.Utilities.CreatePen(dayHeaderAppearance.BorderColor)

            If dayIsCurrent = True Then
                'draw bottom line with no indents
                drawParams.Graphics.DrawLine(borderPen, New Point(rect.Left, rect.Bottom - 1), New Point(rect.Right - 1, rect.Bottom - 1))
            Else
                'draw bottom line with day header indents
                drawParams.Graphics.DrawLine(borderPen, New Point(rect.Left + 2, rect.Bottom - 1), New Point(rect.Right - 3, rect.Bottom - 1))

            End If
            ' A new pen is created on each paint and released here.
            borderPen.Dispose()

        End Sub ''DrawForeground()
#End Region 'DrawForeground - overridden to provide line drawing

#Region "DrawsFocusRect - overriden to indicate whether selected"
        ''' <summary>
        ''' True only when CalendarInfo returns a Day for this date, that day is activated, and
        ''' ShouldDrawSelection allows selection for this owner.
        ''' </summary>
        Protected Overrides ReadOnly Property DrawsFocusRect() As Boolean
            Get
                Dim ultraControl As UltraWeekView = DirectCast(Control, UltraWeekView)
                ' Unlike the other members, which search ancestors, this cast needs the direct
                ' parent to be a DayUIElement; any other parent makes DirectCast throw
                ' InvalidCastException.
                Dim dayElement As DayUIElement = DirectCast(Parent, DayUIElement)
                Dim currentDay As Day = Nothing
                currentDay = ultraControl.CalendarInfo.GetDay(dayElement.Date, False)

                If Not (currentDay Is Nothing) Then
                    If currentDay.Activated AndAlso ShouldDrawSelection = True Then
                        Return True
                    End If
                End If

                Return False
            End Get

        End Property ''DrawsFocusRect()

#End Region 'DrawsFocusRect - overriden to indicate whether selected


#Region "BorderStyle - overridden to get the border style from control"

        ''' <summary>
        ''' Taken from the control's resolved day header style; BorderSides depends on this value.
        ''' </summary>
        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                Dim ultraControl As UltraWeekView = DirectCast(Control, UltraWeekView)
                Return ultraControl.GetResolvedBorderStyleDayHeader()
            End Get
        End Property

#End Region 'BorderStyle - overridden to get the border style from control

#Region "ClipChildren - always overridden to return true"
        ''' <summary>
        ''' Keeps the image, text and selection area children from painting outside this element's
        ''' bounds.
        ''' </summary>
        Protected Overrides ReadOnly Property ClipChildren() As Boolean
            Get
                Return True
            End Get
        End Property
#End Region 'ClipChildren - always overridden to return true


#Region "PositionChildElements - override to update child elements"
        Protected Overrides Sub PositionChildElements()
            Dim oldElements As Infragistics.Win.UIElementsCollection = MyBase.ChildElements
            ' Setting the collection to Nothing makes ChildElements rebuild from empty; the
            ' detached old children are passed on so their text or selection elements can be
            ' extracted and reused.
            Me.childElementsCollection = Nothing
            Me.AddChildUIElements(oldElements)
        End Sub

#End Region 'PositionChildElements - override to update child elements


#Region "private methods and properties"

#Region "ShouldAddCurrentDayNumberSelectionAreaElement - a bool prop indicating if CurrentDayNumberSelectionAreaElement should be added"
        ''' <summary>
        ''' True only in the Office2003 or VisualStudio2005 styles, when the parent day is today and
        ''' selected, and ShouldDrawSelection holds; in every other case the plain text element is
        ''' used instead.
        ''' </summary>
        Private ReadOnly Property ShouldAddCurrentDayNumberSelectionAreaElement() As Boolean
            Get
                Dim ultraControl As UltraWeekView = TryCast(Control, UltraWeekView)
                Dim parentDayElement As DayUIElement = TryCast(GetAncestor(GetType(DayUIElement)), DayUIElement)

                If ultraControl.CalendarLook.ViewStyle = ViewStyle.Office2003 OrElse ultraControl.CalendarLook.ViewStyle = ViewStyle.VisualStudio2005 Then
                    If parentDayElement.Date.Date = DateTime.Today AndAlso ultraControl.IsDaySelected(parentDayElement.Date) Then
                        Return Me.ShouldDrawSelection
                    End If
                End If

                Return False
            End Get
        End Property

#End Region 'ShouldAddCurrentDayNumberSelectionAreaElement - a bool prop indicating if CurrentDayNumberSelectionAreaElement should be added

#Region "ShouldDrawSelection"
        ''' <summary>
        ''' With several owners shown, only elements under the control's ActiveOwner draw selection;
        ''' an element outside any OwnerUIElement always does.
        ''' </summary>
        Friend ReadOnly Property ShouldDrawSelection() As Boolean
            Get
                Dim ultraCalendar As UltraMonthViewSingleBase = TryCast(Me.Control, UltraMonthViewSingleBase)
                If Me.Owner Is Nothing OrElse Me.Owner Is ultraCalendar.ActiveOwner Then
                    Return True
                End If

                Return False
            End Get
        End Property

        ''' <summary>
        ''' Owner of the nearest OwnerUIElement ancestor, or Nothing when there is none.
        ''' </summary>
        Friend ReadOnly Property Owner() As Owner
            Get
                Dim ownerElement As OwnerUIElement = TryCast(Me.GetAncestor(GetType(OwnerUIElement)), OwnerUIElement)

                If ownerElement Is Nothing Then Return Nothing

                Return ownerElement.Owner
            End Get
        End Property
#End Region 'ShouldDrawSelection

#Region "AddChildUIElements - private method to add/update the child elements"

        ''' <summary>
        ''' Builds the children in a fixed order: the optional image first, then the text rectangle,
        ''' which depends on the image width, then either the selection area or the text element.
        ''' </summary>
        Private Sub AddChildUIElements(ByVal oldElements As Infragistics.Win.UIElementsCollection)
            Dim rect As Rectangle = Me.RectInsideBorders
            Dim ultraControl As UltraWeekView = DirectCast(Me.Control, UltraWeekView)
            Dim parentDayElement As DayUIElement = TryCast(GetAncestor(GetType(DayUIElement)), DayUIElement)

#Region "Image element is always added first (if it needs to be) "
            'get resolved appearance
            '
            Dim resolvedAppearance As New AppearanceData()
            Dim resolvedProps As AppearancePropFlags = CType(0, AppearancePropFlags)
            ' All render properties are resolved through this element's own InitAppearance, so
            ' selection state affects the image, font and alignments read below.
            resolvedProps = AppearancePropFlags.AllRender
            Me.InitAppearance(resolvedAppearance, resolvedProps)

            Dim img As Image
            ' now add an immage element if necessary
            Dim newImageElement As ImageUIElement = Nothing
            ' The image element is created new on each pass rather than taken from oldElements,
            ' and it is added only when Image is set and not Nothing.
            If resolvedAppearance.HasPropertyBeenSet(AppearancePropFlags.Image) Then
                img = CType(resolvedAppearance.Image, Image)
                If Not (img Is Nothing) Then
                    newImageElement = New ImageUIElement(Me, img)
                ' add the new image element
                '
                Me.ChildElements.Add(newImageElement)

                ' align the image element
                '
                ultraControl.AlignImageUIElement(newImageElement, _
                    ultraControl.ConvertHAlignVAlignToContentAlignment(resolvedAppearance.ImageHAlign, resolvedAppearance.ImageVAlign))
                End If



            End If
#End Region

#Region "measure text"
            ' The font is used here only to check for bold or italic; a font created from the
            ' appearance is disposed at the end of the method.
            Dim textFont As Font = ultraControl.Font
            Dim resizedFont As Font = Nothing
            If resolvedAppearance.HasFontData Then
                resizedFont = resolvedAppearance.CreateFont(textFont)

                If Not resizedFont Is Nothing Then
                    textFont = resizedFont
                End If
            End If


            Dim oldRect As Rectangle = rect

#Region "take into account overflow property"
            ' Without an image the text uses the whole inner rectangle. When the font is bold or
            ' italic and the text is right-aligned, 5 pixels are taken off the right, so a width
            ' of 40 becomes 35.
            If newImageElement Is Nothing Then
                'only account for the existing imaging area
                oldRect = rect

                If (textFont.Bold = True OrElse textFont.Italic = True) AndAlso resolvedAppearance.TextHAlign = HAlign.Right Then
                    'give the text a little breathing room if it is bold and right justified
                    'otherwise the first letter of the text will be printed over the right border of the button
                    oldRect = New Rectangle(rect.Left, rect.Top, rect.Width - 5, rect.Height)
                End If
            Else
                Dim x As Int32 = rect.Left
                Dim y As Int32 = rect.Top
                Dim width As Int32 = rect.Width
                Dim height As Int32 = rect.Height

                ' A left image pushes the text past it, so with X=0, Width=40 and a 16-pixel image
                ' the text gets X=16, Width=24. A right image only narrows the width, and a
                ' centered image leaves the rectangle unchanged.
                If resolvedAppearance.ImageHAlign = HAlign.Left Then
                    x += newImageElement.Rect.Width
                    width -= newImageElement.Rect.Width
                ElseIf resolvedAppearance.ImageHAlign = HAlign.Right Then
                    width -= newImageElement.Rect.Width
                End If

                oldRect = New Rectangle(x, y, width, height)
            End If
#End Region

#End Region


            If Me.ShouldAddCurrentDayNumberSelectionAreaElement = True Then
                ' The highlight is only as wide as the measured number text, not the full header.
                Dim selectionAreaWidth As Int32 = ultraControl.MeasureString(Me.displayString, parentDayElement).Width
                Dim selectionRect As Rectangle = oldRect
                selectionRect.Width = selectionAreaWidth

                If resolvedAppearance.TextHAlign = HAlign.Center Then
                    ' Centering uses the full inner rectangle rather than oldRect, so X=0,
                    ' Width=40 and text width 14 give X=20-7=13. Left alignment keeps oldRect.X.
                    selectionRect.X = rect.X + rect.Width \ 2 - selectionAreaWidth \ 2
                ElseIf resolvedAppearance.TextHAlign = HAlign.Right Then
                    selectionRect.X = oldRect.Right - selectionAreaWidth
                End If

                ' One pixel off the height stops the highlight above the bottom row, where
                ' DrawForeground draws its line.
                selectionRect.Height -= 1

                ' An existing selection area is reused and given the current text; otherwise a new
                ' one is made.
                Dim selectionAreaElement As CurrentDayNumberSelectionAreaUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(CurrentDayNumberSelectionAreaUIElement), True), CurrentDayNumberSelectionAreaUIElement)

                If selectionAreaElement Is Nothing Then
                    selectionAreaElement = New CurrentDayNumberSelectionAreaUIElement(Me, Me.displayString)
                Else
                    selectionAreaElement.Initialize(Me.displayString)
                End If

                selectionAreaElement.Rect = selectionRect
                Me.ChildElements.Add(selectionAreaElement)

            Else
                ' Same reuse pattern as for the selection area, but the text spans the whole of
                ' oldRect.
                Dim textElement As TextUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(TextUIElement), True), TextUIElement)


                If textElement Is Nothing Then
                    textElement = New TextUIElement(Me, Me.displayString)
                Else
                    textElement.Text = Me.displayString
                End If

                textElement.Rect = oldRect
                Me.ChildElements.Add(textElement)
            End If

            ' Only a font created from the appearance is disposed; the control's own Font is left
            ' alone.
            If Not resizedFont Is Nothing Then
                resizedFont.Dispose()
            End If
        End Sub

#End Region 'AddChildUIElements - private method to add/update the child elements

#Region "InitAppearance - override to resolve appearance for week's header, day number and special days"

        ''' <summary>
        ''' Uses the plain day header appearance when selection is hidden, the day is not selected,
        ''' or this owner is inactive. A selected day without a selection area takes the selected
        ''' day header appearance. When a selection area is used, the colors and gradient come from
        ''' the plain header and everything else from the selected header, so the selection colors
        ''' show only in the child area.
        ''' </summary>
        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags)
            Dim parentDayElement As DayUIElement = TryCast(Me.GetAncestor(GetType(DayUIElement)), DayUIElement)
            Dim ultraControl As UltraWeekView = DirectCast(Me.Control, UltraWeekView)

            If Not ultraControl.HideSelection AndAlso ultraControl.IsDaySelected(parentDayElement.Date) _
                                                            AndAlso Me.ShouldDrawSelection Then
                If Me.ShouldAddCurrentDayNumberSelectionAreaElement = False Then
                    ultraControl.ResolveSelectedDayHeaderAppearance(parentDayElement.Date, appearance, requestedProps)
                Else
                    Dim propsUsedInSelectedDayAppearance As AppearancePropFlags = AppearancePropFlags.BackColor _
                                  Or AppearancePropFlags.ForeColor Or AppearancePropFlags.BackColorAlpha _
                                  Or AppearancePropFlags.BackColor2 Or AppearancePropFlags.BackGradientStyle _
                                  Or AppearancePropFlags.BackHatchStyle Or AppearancePropFlags.BackGradientAlignment

                    Dim existingPropsToBeResolved As AppearancePropFlags = propsUsedInSelectedDayAppearance

                    ' Only flags that were both requested and in the color/gradient set are
                    ' resolved from the plain header.
                    existingPropsToBeResolved = existingPropsToBeResolved And requestedProps
                    ultraControl.ResolveDayHeaderAppearance(parentDayElement.Date, appearance, existingPropsToBeResolved)
                    ' These flags are cleared so the selected header resolve below cannot override
                    ' the plain header colors.
                    requestedProps = requestedProps And Not propsUsedInSelectedDayAppearance

                    ultraControl.ResolveSelectedDayHeaderAppearance(parentDayElement.Date, appearance, requestedProps)
                End If
            Else
                ultraControl.ResolveDayHeaderAppearance(parentDayElement.Date, appearance, requestedProps)
            End If
        End Sub

#End Region  'InitAppearance - override to resolve appearance for week's header, day number and special days

#End Region 'private methods and properties

        Public Overrides ReadOnly Property BorderSides() As System.Windows.Forms.Border3DSide
            Get
                ' Any border style other than None draws only the bottom edge; None returns no
                ' sides.
                If Me.BorderStyle <> UIElementBorderStyle.None Then
                    Return System.Windows.Forms.Border3DSide.Bottom
                End If
                Return CType(0, System.Windows.Forms.Border3DSide)
            End Get
        End Property


    End Class 'DayNumberUIElement

End Namespace
