' Shows a holiday inside a month view day as a bordered element holding an optional image and the
' first line of the holiday's name. The element stores the holiday as its primary context, and
' appearance, image, font and alignment all come from the owning control's holiday appearance
' resolution. Each layout pass clears and rebuilds the children, adding the image first so its
' placed rect can narrow the text rect. Accessibility is created on demand and cached, either
' through the month view control or through the nested wrapper, which reports name, state, bounds
' and navigation from the holiday and its element.
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinSchedule
Imports Infragistics.Shared
Imports Infragistics.Win.UltraWinSchedule.WeekView

Namespace Infragistics.Win.UltraWinSchedule.MonthViewSingle
Public Class SingleDayHolidayUIElement
    Inherits UIElement

    ' Accessibility
    Private accessibleInstance As AccessibleObject = Nothing

    ''' <summary>
    ''' The holiday is stored as the primary context, and the Holiday property reads it back from
    ''' there.
    ''' </summary>
    Public Sub New(ByVal parent As UIElement, ByVal holiday As Holiday)
        MyBase.new(parent)

        MyBase.PrimaryContext = holiday
    End Sub

    ''' <summary>
    ''' Returns the Holiday which owns this ui element
    ''' </summary>
    Public ReadOnly Property Holiday() As Holiday
        Get
            ' The context must be a Holiday; any other type throws an InvalidCastException here.
            Return CType(MyBase.PrimaryContext, Holiday)
        End Get
    End Property

    ''' <summary>
    ''' Selection works on the holiday object itself, not on this element.
    ''' </summary>
    Public Overrides ReadOnly Property SelectableItem() As ISelectableItem
        Get
            Return Me.Holiday
        End Get
    End Property

    Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
        Get
            Return UIElementBorderStyle.Solid
        End Get
    End Property

    Protected Overrides ReadOnly Property ClipChildren() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' The children are cleared and recreated on every layout pass, so no child state survives a
    ''' pass.
    ''' </summary>
    Protected Overrides Sub PositionChildElements()
        If Not Me.childElementsCollection Is Nothing Then
            Me.childElementsCollection.Clear()
        End If
        Me.AddChildUIElements()
    End Sub

    ''' <summary>
    ''' The element's own drawing appearance is resolved by the control from the holiday.
    ''' </summary>
    Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
        Dim ms As UltraMonthViewSingleBase = DirectCast(MyBase.Control, UltraMonthViewSingleBase)
        ms.ResolveHolidayAppearance(Me.Holiday, appearance, requestedProps)
    End Sub

    Private Sub AddChildUIElements()

        Dim ms As UltraMonthViewSingleBase = DirectCast(MyBase.Control, UltraMonthViewSingleBase)

        ' Resolve the UIElement's appearance
        Dim appData As New AppearanceData()
        Dim flags As New AppearancePropFlags()
        flags = AppearancePropFlags.AllRender
        ' A separate full appearance is resolved here, because its image, font and alignment
        ' values decide which children exist and where they go.
        ms.ResolveHolidayAppearance(Me.Holiday, appData, flags)

        ' Add the image element
        Dim imageElem As ImageUIElement = Nothing
        ' An image element is created only when the Image property was set and holds a non-null
        ' Image; a non-Image value would make the DirectCast throw.
        If appData.HasPropertyBeenSet(AppearancePropFlags.Image) Then

            Dim img As Image = DirectCast(appData.Image, Image)
            If Not img Is Nothing Then
                imageElem = New ImageUIElement(Me, img)
                Me.ChildElements.Add(imageElem)
                ' The image is placed before the text rect is computed, because the text layout
                ' below reads the image's rect.
                ms.AlignImageUIElement(imageElem, ms.ConvertHAlignVAlignToContentAlignment(appData.ImageHAlign, appData.ImageVAlign))
            End If

        End If

        ' Get the font to use
        Dim fontToUse As Font = ms.Font
        Dim dummyFont As Font = Nothing
        If appData.HasFontData Then
            ' The created font is only used while laying out and is disposed at the end of the
            ' method.
            dummyFont = appData.CreateFont(fontToUse)
            If dummyFont IsNot Nothing Then
                fontToUse = dummyFont
            End If
        End If

        ' Add text UIElement
        Dim textElem As New TextUIElement(Me, UltraScheduleControlBase.GetFirstLineOfString(Me.Holiday.Name))

        ' Align the child TextUIElements within the DayHolidayUIElement: 
        Dim szText As Size = ms.MeasureString(Me.Holiday.Name, Me.Holiday)

        ' The full name is measured against the element width minus padding on both sides; with a
        ' width of 100 and padding of 3, a text 94 pixels or wider sets left alignment in appData.
        If szText.Width >= Me.Rect.Width - ms.HolidayPadding * 2 Then
            ' huge text should left aligned
            appData.TextHAlign = HAlign.Left
        End If

        ' Assign the rect to the textElem
        Dim insideRect As Rectangle = Me.RectInsideBorders
        ' Without an image the text fills the whole inner area.
        If imageElem Is Nothing Then
            textElem.Rect = insideRect
        Else
            Dim x As Integer = insideRect.Left
            Dim y As Integer = insideRect.Top
            Dim width_ As Integer = insideRect.Width
            Dim height_ As Integer = insideRect.Height

            ' A left image moves the text start right and shrinks its width; with an inner left of
            ' 2, a width of 80 and an image of 16, the text rect starts at 18 with a width of 64.
            ' A right image shrinks only the width, and any other alignment leaves the full rect.
            If appData.ImageHAlign = HAlign.Left Then
                x += imageElem.Rect.Width
                width_ -= imageElem.Rect.Width
            ElseIf appData.ImageHAlign = HAlign.Right Then
                width_ -= imageElem.Rect.Width
            End If

            textElem.Rect = New Rectangle(x, y, width_, height_)
        End If

        ' The text is added after the image.
        Me.ChildElements.Add(textElem)

        If Not dummyFont Is Nothing Then
            dummyFont.Dispose()

        End If

    End Sub

    ' Accessibility
    ''' <summary>
    ''' IsAccessibleElement accessor
    ''' </summary>
    Public Overrides ReadOnly Property IsAccessibleElement() As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' AccessibleInstance accessor
    ''' </summary>
    Public Overrides ReadOnly Property AccessibilityInstance() As System.Windows.Forms.AccessibleObject
        Get
            ' The accessible object is created once, on first request, and then reused.
            If Me.accessibleInstance Is Nothing Then
                Dim monthView As UltraMonthViewSingle = TryCast(Me.Control, UltraMonthViewSingle)

                If Not monthView Is Nothing Then
                    ' Month view controls supply their own accessible object; other controls get
                    ' the nested wrapper.
                    Me.accessibleInstance = monthView.CreateAccessibilityInstance(DirectCast(Me, Object))
                Else
                    Me.accessibleInstance = (New SingleDayHolidayAccessibleObject(Me)).AccessibleObject
                End If
            End If
            Return Me.accessibleInstance
        End Get
    End Property

#Region "Nested Type: SingleDayHolidayAccessibleObject"

    ' Accessibility
    ''' <summary>
    ''' AccessibleObject implementation for Infragistics.Win.UltraWinSchedule.MonthViewSingle.SingleDayHolidayUIElement
    ''' </summary>
    Public Class SingleDayHolidayAccessibleObject
        Inherits AccessibleObjectWrapper

        ''' <summary>
        ''' The element this wrapper reports on; it is never null after construction.
        ''' </summary>
        Private holidayElement As SingleDayHolidayUIElement

        ''' <summary>
        ''' SingleDayHolidayAccessibleObject constructor
        ''' </summary>
        ''' <param name="singleDayHolidayUIElement"></param>
        Public Sub New(ByVal singleDayHolidayUIElement As SingleDayHolidayUIElement)
            If singleDayHolidayUIElement Is Nothing Then
                Throw New ArgumentNullException("singleDayHolidayUIElement")
            End If

            Me.holidayElement = singleDayHolidayUIElement
        End Sub

        ''' <summary>
        ''' Bounds accessor
        ''' </summary>
        Public Overrides ReadOnly Property Bounds() As Rectangle
            Get
                Dim c As Control = Me.holidayElement.Control
                ' Empty bounds are returned when there is no control or no window handle, and
                ' State then reports the element as Offscreen.
                If c Is Nothing OrElse Not c.IsHandleCreated Then
                    Return Rectangle.Empty
                End If

                ' The clipped, visible part of the element is converted to screen coordinates.
                Return c.RectangleToScreen(Me.holidayElement.ClipRect)
            End Get
        End Property

        ''' <summary>
        ''' Returns null
        ''' </summary>
        Public Overrides Function GetChild(ByVal index As Integer) As AccessibleObject
            ' A holiday element exposes no accessible children.
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns 0
        ''' </summary>
        Public Overrides Function GetChildCount() As Integer
            Return 0
        End Function
        Protected Overrides Function GetMarshallingControl() As Control
            Return Me.holidayElement.Control
        End Function
        Public Overrides Function GetSelected() As AccessibleObject
            ' This object is returned only when its own State includes Selected; otherwise null.
            If (Me.State And AccessibleStates.Selected) <> AccessibleStates.Selected Then
                Return Nothing
            End If

            Return MyBase.AccessibleObject
        End Function

        Public Overrides Property Name() As String
            Get
                ' An explicitly set name wins; otherwise the name is "Holiday: ", the holiday
                ' name, a new line, and the start date in long date form.
                Dim baseName As String = MyBase.Name
                If Not baseName Is Nothing AndAlso baseName.Length > 0 Then
                    Return baseName
                End If
                Dim builder As New System.Text.StringBuilder
                builder.Append("Holiday: ")
                builder.Append(Me.holidayElement.Holiday.Name)
                builder.Append(Environment.NewLine)
                builder.Append(Me.holidayElement.Holiday.StartDate.ToLongDateString())

                Return builder.ToString()
            End Get
            Set(ByVal value As String)
                MyBase.Name = value
            End Set
        End Property

        Public Overrides Function Navigate(ByVal navdir As AccessibleNavigation) As AccessibleObject
            ' Navigation is delegated to the enclosing DayUIElement, and null is returned when
            ' there is none.
            Dim dayElement As DayUIElement = TryCast(Me.holidayElement.GetAncestor(GetType(DayUIElement)), DayUIElement)
            If dayElement Is Nothing Then
                Return Nothing
            End If

            'Process left and right
            Dim accObject As AccessibleObject = dayElement.NavigateActivities(Me.holidayElement, navdir)
            If Not accObject Is Nothing Then
                Return accObject
            End If

            ' The base navigation is used when the day element returns nothing for this direction.
            Return MyBase.Navigate(navdir)
        End Function

        Public Overrides ReadOnly Property Parent() As AccessibleObject
            Get
                ' The accessible parent is the accessible object of the parent element, or null
                ' for a detached element.
                If Me.holidayElement.parentElement Is Nothing Then
                    Return Nothing
                End If
                Return Me.holidayElement.parentElement.AccessibilityInstance
            End Get
        End Property
        Public Overrides ReadOnly Property Role() As AccessibleRole
            Get
                Return AccessibleRole.StaticText
            End Get
        End Property
        Public Overrides Sub [Select](ByVal flags As AccessibleSelection)
            Dim selectionManager As ISelectionManager = TryCast(Me.holidayElement.Control, ISelectionManager)
            If selectionManager Is Nothing Then
                Return
            End If
        End Sub


        Public Overrides ReadOnly Property State() As AccessibleStates
            Get
                Dim hol As Holiday = Me.holidayElement.Holiday
                Dim state_ As AccessibleStates = AccessibleStates.None

                Dim mvs As UltraMonthViewSingleBase = TryCast(Me.holidayElement.Control, UltraMonthViewSingleBase)

                If mvs Is Nothing Then
                    Return state_
                End If

                ' The checks are exclusive: a disabled control gives only Unavailable, a hidden
                ' control or holiday gives Invisible, and otherwise the holiday is Selectable and
                ' also Selected when selected.
                If Not mvs.Enabled Then
                    state_ = state_ Or System.Windows.Forms.AccessibleStates.Unavailable
                ElseIf Not mvs.Visible OrElse Not hol.Visible Then
                    state_ = state_ Or System.Windows.Forms.AccessibleStates.Invisible
                Else
                    state_ = state_ Or System.Windows.Forms.AccessibleStates.Selectable

                    'If the month is in edit mode and this is the holiday in the edit mode
                    'thn set the state.
                    If hol.Selected Then
                        state_ = state_ Or System.Windows.Forms.AccessibleStates.Selected
                    End If
                End If

                ' Offscreen is added on top of any of the earlier states whenever Bounds is empty.
                If Me.Bounds.IsEmpty Then
                    state_ = state_ Or System.Windows.Forms.AccessibleStates.Offscreen
                End If

                Return state_
            End Get

        End Property

    End Class
#End Region

End Class
End Namespace
