Option Strict On

Imports System.Drawing
Imports System.Windows.Forms
Imports Infragistics.Win.UltraWinSchedule
Imports Infragistics.Win.UltraWinSchedule.MonthViewSingle

Namespace Infragistics.Win.UltraWinSchedule.MonthViewSingle

    ''' <summary>
    ''' Subject area of a single-day appointment. It holds an optional image, the embeddable editor
    ''' element for the appointment and optional symbol characters. Its parent must be a
    ''' SingleDayAppointmentUIElement.
    ''' </summary>
    Public Class SingleDayAppointmentSubjectUIElement
        Inherits Infragistics.Win.UIElement

#Region "Constructor"

        Public Sub New(parent As Infragistics.Win.UIElement)
            MyBase.New(parent)
        End Sub


#End Region

#Region "DrawBackColor"
        ''' <summary>
        ''' Left empty so this element paints no background of its own.
        ''' </summary>
        Protected Overrides Sub DrawBackColor(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
            ' do nothing
        End Sub

#End Region

#Region "BorderStyle"
        Public Overrides ReadOnly Property BorderStyle() As Infragistics.Win.UIElementBorderStyle
            Get
                Return UIElementBorderStyle.None
            End Get
        End Property

#End Region 'BorderStyle

#Region "ClipChildren"
        ''' <summary>
        ''' Children are clipped to this element's rectangle.
        ''' </summary>
        Protected Overrides ReadOnly Property ClipChildren() As Boolean
            Get
                Return True
            End Get
        End Property

#End Region 'ClipChildren

#Region "PositionChildElements"
        ''' <summary>
        ''' Positions child elements.
        ''' </summary>
        Protected Overrides Sub PositionChildElements()
            ' The old collection is kept so the editor element can be reused. The image and symbol
            ' elements are always created new.
            Dim oldElements As UIElementsCollection = Me.ChildElements

            If Not (Me.childElementsCollection Is Nothing) Then
                Me.childElementsCollection = Nothing
            End If

            Me.AddChildUIElements(oldElements)
        End Sub

#End Region 'PositionChildElements

#Region "OnMouseEnter"
        Protected Overrides Sub OnMouseEnter()

            ' The Finally block ensures the base OnMouseEnter runs even when one of the checks
            ' returns early.
            Try

                ' if a mouse button is pressed, then don't show the tooltip. This covers
                ' the case when the user drags a window over the control. In that case, the focus does
                ' not change, but we should not show the tooltip
                If System.Windows.Forms.Control.MouseButtons <> MouseButtons.None Then
                    Return
                End If

                Dim monthCtrl As UltraMonthViewSingleBase = CType(Control, UltraMonthViewSingleBase)

                ' return if ctrl is in edit mode
                If monthCtrl.IsInEditMode Then
                    Return
                End If

                ' If the embeddable element is fully visible then we have no 
                ' reason to display the tooltip.
                Dim editor As EmbeddableUIElementBase = TryCast(Me.GetDescendant(GetType(EmbeddableUIElementBase)), EmbeddableUIElementBase)
                If Not (editor Is Nothing) AndAlso editor.IsDataFullyVisible Then
                    Return
                End If

                ' Don't display the tooltip for the all day appointments.
                Dim singleDayAptUIElem As SingleDayAppointmentUIElement = CType(Me.Parent, SingleDayAppointmentUIElement)
                If singleDayAptUIElem.Appointment.AllDayEvent Then
                    Return
                End If

                Dim form As Form = monthCtrl.FindForm

                ' if the form control is being displayed too, then ensure that the form
                ' is active before displaying the tooltips. If we're dragging, we should
                ' return immediately.
                If (Not form Is Nothing AndAlso Not form Is System.Windows.Forms.Form.ActiveForm) _
                    OrElse monthCtrl.isDraggingActivity OrElse Not monthCtrl.ShouldDisplayAppointmentTooltips Then
                    Return
                End If

                monthCtrl.toolTip.ToolTipText = UltraScheduleControlBase.GetAppointmentToolTipText(singleDayAptUIElem.Appointment)
                ' The tooltip is placed at the parent's top-left in screen coordinates. It has the
                ' parent's height and a fixed minimum activity tooltip width.
                Dim pt As Point = monthCtrl.PointToScreen(New Point(Me.Parent.Rect.X, Me.Parent.Rect.Y))
                Dim screenRect As Rectangle = Me.Parent.Rect
                screenRect.Width = UltraScheduleControlBase.MINIMUM_ACTIVITY_TOOLTIP_WIDTH
                screenRect.X = pt.X
                screenRect.Y = pt.Y
                monthCtrl.toolTip.Show(screenRect)
            Finally
                MyBase.OnMouseEnter()
            End Try
        End Sub

#End Region 'OnMouseEnter

#Region "OnMouseLeave"
        Protected Overrides Sub OnMouseLeave()
            Dim monthCtrl As UltraMonthViewSingleBase = CType(Control, UltraMonthViewSingleBase)

            ' The tooltip is hidden on every leave, whether or not it was shown.
            monthCtrl.toolTip.Hide()
            MyBase.OnMouseLeave()
        End Sub

#End Region 'OnMouseLeave

#Region "AddChildUIElements"
        ' Adds the image, the embeddable editor element and the symbol characters
        ' element of the appointment to the child elements collection.
        Private Sub AddChildUIElements(oldElements As UIElementsCollection)
            Dim ultraMonthCtrl As UltraMonthViewSingleBase = CType(Control, UltraMonthViewSingleBase)
            Dim datedElem As SingleDayAppointmentUIElement = CType(Parent, SingleDayAppointmentUIElement)
            Dim locationText As String = ""

            If (datedElem.Appointment.Location.Length > 0) Then
                locationText = " (" + UltraScheduleControlBase.GetFirstLineOfString(datedElem.Appointment.Location) + ")"
            End If

            Dim combinedText As String = String.Concat(UltraScheduleControlBase.GetFirstLineOfString(datedElem.Appointment.Subject), locationText)

            Dim appearance As AppearanceData = New AppearanceData()
            Dim appearanceFlags As AppearancePropFlags = CType(0, AppearancePropFlags)

            appearanceFlags = AppearancePropFlags.AllRender

            ' AllRender requests every rendering property, including the image and alignment used
            ' below.
            ultraMonthCtrl.ResolveAppointmentAppearance(datedElem.Appointment, appearance, appearanceFlags)

            Dim image As ImageUIElement = Nothing
            Dim imagetext As System.Drawing.Image

            ' We cannot use appointmentInfo for getting the image 
            ' this info is directly stored in the appearance Object.
            If appearance.HasPropertyBeenSet(AppearancePropFlags.Image) Then

                imagetext = CType(appearance.Image, System.Drawing.Image)

                If Not (imagetext Is Nothing) Then
                    image = New ImageUIElement(Me, imagetext)
                End If

                ' This is needed whether we create it or not
                Me.ChildElements.Add(image)
                ultraMonthCtrl.AlignImageUIElement(image, ultraMonthCtrl.ConvertHAlignVAlignToContentAlignment(appearance.ImageHAlign, appearance.ImageVAlign))

            End If

            Dim datedElemFont As Font = ultraMonthCtrl.Font
            Dim adjustedFont As Font = Nothing

            If (appearance.HasFontData) Then
                ' CreateFont returns a font that this method owns. It is disposed at the end of
                ' the method.
                adjustedFont = appearance.CreateFont(datedElemFont)
                If Not (adjustedFont Is Nothing) Then
                    datedElemFont = adjustedFont
                End If
            End If

            ' We need to add the associated data to the editor.
            Dim appointment As Appointment = datedElem.Appointment
            Dim editable As IEditableActivity = appointment
            Dim addActivityEditor As EmbeddableEditorBase = ultraMonthCtrl.EditorInfoProvider.GetEditor(editable)
            ' Reuses an old element of the exact type this editor creates, so the editor can
            ' update it instead of building a new one.
            Dim addActivityEditorElement As EmbeddableUIElementBase = CType(UIElement.ExtractExistingElement(oldElements, addActivityEditor.GetEmbeddableElementType(), True), EmbeddableUIElementBase)
            ' Adding months/days to an appointment doesn't restructure elements,
            ' so the element is always passed to the editor to update its value.
            Dim includeEditElements As Boolean = ultraMonthCtrl.ShouldIncludeEditElements(appointment)
            ' Whether edit elements are included is decided per appointment by the control.
            addActivityEditorElement = ultraMonthCtrl.EditorInfoProvider.GetEditor(appointment).GetEmbeddableElement(Me, ultraMonthCtrl.EmbeddableEditorOwner, _
                        appointment, includeEditElements, False, False, False, addActivityEditorElement)

            Dim inRect As Rectangle = Me.RectInsideBorders
            Dim x, y, w, h As Integer

            If image Is Nothing Then
                addActivityEditorElement.Rect = inRect
            Else
                x = inRect.Left
                y = inRect.Top
                w = inRect.Width
                h = inRect.Height

                ' A left-aligned image pushes the editor right, and a right-aligned image narrows
                ' it. Any other alignment leaves the full rectangle, which the image shares. For
                ' example, with a 100 px rectangle and a 16 px image on the left, the editor
                ' starts 16 px in and is 84 px wide.
                If appearance.ImageHAlign = HAlign.Left Then
                    x += image.Rect.Width
                    w -= image.Rect.Width
                ElseIf appearance.ImageHAlign = HAlign.Right Then
                    w -= image.Rect.Width
                End If

                addActivityEditorElement.Rect = New Rectangle(x, y, w, h)
            End If

            ' add some gap between the date and the text
            addActivityEditorElement.Rect = New Rectangle(addActivityEditorElement.Rect.Left, addActivityEditorElement.Rect.Top + 1, addActivityEditorElement.Rect.Width, addActivityEditorElement.Rect.Height - 2)

            ' If this item has previously been rendered in an element, it will have cached this
            ' state. We need to dirty it so that its elements will be positioned.
            '
            addActivityEditorElement.DirtyChildElements(True)

            ' Positions the editor's children now, after they were marked dirty above.
            addActivityEditorElement.VerifyChildElements(True)
            Me.ChildElements.Add(addActivityEditorElement)

            ' Create the absence of info indicator and adjust the rectangle
            '
            If ultraMonthCtrl.ShowSymbolCharacters Then
                Dim elem As SymbolCharactersUIElement = New SymbolCharactersUIElement(Me, appointment)

                Dim size As Size = elem.GetSize()

                If Not size.IsEmpty Then
                    ' The symbols are centered vertically. For example, with a 20 px rectangle and
                    ' 12 px symbols, the top is Top + 10 - 6 = Top + 4.
                    Dim top As Integer = inRect.Top + (inRect.Height \ 2) - (size.Height \ 2)

                    elem.Rect = New Rectangle(inRect.Left, top, size.Width, size.Height)
                    Me.ChildElements.Add(elem)
                End If

                ' The editor is shifted right by the symbol width. When the size is empty, the
                ' width is 0 and the editor rectangle is unchanged.
                addActivityEditorElement.Rect = New Rectangle(addActivityEditorElement.Rect.Left + size.Width, addActivityEditorElement.Rect.Top, addActivityEditorElement.Rect.Width - size.Width, addActivityEditorElement.Rect.Height)
            End If

            ' don't forget to dispose off the custom font if it was created. Otherwise,
            ' we will leak this data.
            '
            If Not (adjustedFont Is Nothing) Then
                adjustedFont.Dispose()
            End If
        End Sub

#End Region 'AddChildUIElements

    End Class

End Namespace
