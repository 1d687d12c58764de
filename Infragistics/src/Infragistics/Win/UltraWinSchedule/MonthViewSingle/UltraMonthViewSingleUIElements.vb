' Builds the elements that draw and lay out parts of a single-month schedule view: note cells,
' owner headers, and the scroll buttons inside owner headers. Each element reaches its host by
' casting Control to UltraMonthViewSingleBase, and asks that control to resolve appearances,
' editors, scroll positions and owner swaps. NoteUIElement places an optional image and an
' embeddable editor element, and shows a shortened tooltip on hover when the text does not fit.
' OwnerHeaderUIElement places scroll buttons, an image, the owner name and a dropdown button,
' reusing old child elements where it can. As the value-list owner, it swaps owners when a
' dropdown choice is committed, while OwnerHeaderScrollButtonUIElement shifts the visible owners
' by one position. The accessible objects report bounds, state and navigation for screen readers.
#Region "Imports"
Imports System.Drawing
Imports System.Windows.Forms

Imports Infragistics.Win

Imports System.Data
#End Region

Namespace Infragistics.Win.UltraWinSchedule.MonthViewSingle

#Region "NoteUIElement"

	''' <summary>
	''' UIElement for an activity's layout.
	''' </summary>
	Public Class NoteUIElement
		Inherits UIElement

        ''' <summary>
        ''' Created on the first read of AccessibilityInstance and then reused, so callers always
        ''' get the same accessible object for this element.
        ''' </summary>
        Private accessibleObject As AccessibleObject = Nothing

		''' <summary>
		''' Does not assign PrimaryContext, so Note returns Nothing until a context is set.
		''' OnMouseEnter, InitAppearance and AddChildUIElements all dereference Note.
		''' </summary>
		Public Sub New(ByVal parent As UIElement)
			MyBase.New(parent)
		End Sub 'New

		Public Sub New(ByVal parent As UIElement, _
			ByVal note As Note)
			MyBase.New(parent)
			' The note is kept as the element's primary context. The Note and SelectableItem
			' properties read it back from there.
			PrimaryContext = note
		End Sub 'New

		''' <summary>
		''' Selecting this element selects the underlying note itself.
		''' </summary>
		Public Overrides ReadOnly Property SelectableItem() As Infragistics.Shared.ISelectableItem
			Get
				Return Note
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
		''' The current children are set aside and the field is cleared, so layout starts from an
		''' empty collection. The old set is handed to AddChildUIElements, which can reuse a
		''' matching embeddable element instead of creating a new one.
		''' </summary>
		Protected Overrides Sub PositionChildElements()
			Dim oldElements As UIElementsCollection = Me.ChildElements

			If Not Me.childElementsCollection Is Nothing Then
				Me.childElementsCollection = Nothing
			End If

			Me.AddChildUIElements(oldElements)
		End Sub

		''' <summary>
		''' A tooltip appears only when the note's content is not fully shown. The Finally block
		''' makes sure the base handler runs on every early Return as well.
		''' </summary>
		Protected Overrides Sub OnMouseEnter()
			Try
				Dim ctl As UltraMonthViewSingleBase = CType(Me.Control, UltraMonthViewSingleBase)

				If ctl.EditorInfoProvider.IsInEditMode Then
					Return
				End If

				' Starts by assuming the text is fully visible. If there is no embeddable
				' descendant, only a multiline description can lead to a tooltip.
				Dim isDataFullyVisible As Boolean = True
				Dim embeddableUIElementBase As Infragistics.Win.EmbeddableUIElementBase = TryCast(GetDescendant(GetType(EmbeddableUIElementBase)), EmbeddableUIElementBase)
				If Not embeddableUIElementBase Is Nothing Then
					isDataFullyVisible = embeddableUIElementBase.IsDataFullyVisible
				End If
				' A multiline description takes the tooltip path even when the embedded element
				' reports that its data is fully visible.
				If Me.Note.IsDescriptionMultiline Then
					isDataFullyVisible = False
				End If
				If isDataFullyVisible Then
					Return
				End If

				' If a form is found but it is not the active form, no tooltip is shown. If the
				' control has no form, this condition does not block the tooltip.
				Dim form As Form = ctl.FindForm()
				' - Don't show note tooltips if the control is in edit mode,
				' if the form is not active or if we are dragging something.
				If _
					ctl.EditorInfoProvider.IsInEditMode _
					OrElse (Not form Is Nothing AndAlso form IsNot Form.ActiveForm) _
					OrElse ctl.isDraggingActivity _
					OrElse Not ctl.ShouldDisplayNoteTooltips Then
					Return
				End If

				' Show our tooltip
				Dim noteDescrip As String = ""

				' Long descriptions are cut to MAX_TOOLTIPTEXT_LENGTH characters with "..."
				' appended. A description one character over the limit becomes limit characters
				' plus three dots. A description exactly at the limit is shown in full.
				If Me.Note.Description.Length > Note.MAX_TOOLTIPTEXT_LENGTH Then
					noteDescrip = Me.Note.Description.Substring(0, Note.MAX_TOOLTIPTEXT_LENGTH) & "..."
				Else
					noteDescrip = Me.Note.Description
				End If

				ctl.toolTip.ToolTipText = noteDescrip

				' Convert it to screen coordinates.
				Dim controlPt As Point = ctl.PointToScreen(New Point(Me.Rect.X, Me.Rect.Y))

				' Pass the rect in screen coords so Windows will 
				' know which screen to display the tooltip on.
				Dim rc As Rectangle = Me.Rect
				' The tooltip rectangle takes the minimum activity tooltip width no matter how
				' wide the note is. Its height stays the element's height, and its origin moves to
				' the element's top-left corner in screen coordinates.
				rc.Width = UltraScheduleControlBase.MINIMUM_ACTIVITY_TOOLTIP_WIDTH
				rc.X = controlPt.X
				rc.Y = controlPt.Y

				ctl.toolTip.Show(rc)

			Finally
				MyBase.OnMouseEnter()
			End Try
		End Sub

		''' <summary>
		''' Hides the control's shared tooltip on every leave, even if OnMouseEnter returned before
		''' showing it.
		''' </summary>
		Protected Overrides Sub OnMouseLeave()
			Dim ctl As UltraMonthViewSingleBase = CType(Me.Control, UltraMonthViewSingleBase)
			ctl.toolTip.Hide()

			MyBase.OnMouseLeave()
		End Sub

		''' <summary>
		''' Note appearance rules live in the control, so drawing and layout (see
		''' AddChildUIElements) resolve the same values for the same note.
		''' </summary>
		Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, _
			ByRef requestedProps As AppearancePropFlags)
			Dim ctl As UltraMonthViewSingleBase = CType(Me.Control, UltraMonthViewSingleBase)

			ctl.ResolveNoteAppearance(Me.Note, appearance, requestedProps)
		End Sub

		Public ReadOnly Property Note() As Note
			Get
				' CType returns Nothing when no context was set, and throws InvalidCastException
				' if the context is something other than a Note.
				Return CType(MyBase.PrimaryContext, Note)
			End Get
		End Property

		''' <summary>
		''' Lays out the children from the fully resolved note appearance: an optional image aligned
		''' by the control, then one embeddable editor element sized around that image. In edit mode
		''' the editor element can be enlarged.
		''' </summary>
		Private Sub AddChildUIElements(ByVal oldElements As UIElementsCollection)
			Dim ctl As UltraMonthViewSingleBase = CType(Me.Control, UltraMonthViewSingleBase)
			Dim appData As New AppearanceData
			Dim flags As AppearancePropFlags = 0
			' Requests every render-related appearance property, so the image, its alignment and
			' the font data are all resolved in one call.
			flags = AppearancePropFlags.AllRender
			ctl.ResolveNoteAppearance(Me.Note, appData, flags)

			' Add any image.
			Dim imageElem As ImageUIElement = Nothing

			' The image element is added only when the appearance sets an image and that value is
			' an Image. The control places it using the image horizontal and vertical alignment.
			If appData.HasPropertyBeenSet(AppearancePropFlags.Image) Then
				Dim img As Image = CType(appData.Image, Image)

				If Not img Is Nothing Then
					imageElem = New ImageUIElement(Me, img)

					Me.ChildElements.Add(imageElem)

					ctl.AlignImageUIElement(imageElem, _
						ctl.ConvertHAlignVAlignToContentAlignment(appData.ImageHAlign, _
							appData.ImageVAlign))
				End If
			End If

			' Starts from the control's font and switches to a font built from the appearance when
			' one exists. That created font is disposed at the end of this method.
			Dim font As Font = ctl.Font
			Dim appFont As Font = Nothing

			If appData.HasFontData Then
				appFont = appData.CreateFont(font)
				If Not appFont Is Nothing Then
					font = appFont
				End If
			End If

			' Add the 'edit' elements.
			Dim item As Note = Me.Note
			Dim activity As IEditableActivity = item
			' The editor is chosen per activity. The old element is taken from the saved children
			' by the editor's element type and by this note as context, so it is reused only for
			' the same note.
			Dim embEditor As EmbeddableEditorBase = ctl.EditorInfoProvider.GetEditor(activity)
			Dim oldElement As EmbeddableUIElementBase = TryCast(Infragistics.Win.UIElement.ExtractExistingElement(oldElements, embEditor.GetEmbeddableElementType(), True, item), EmbeddableUIElementBase)

			' Whether edit elements are included is decided by the control for this note and
			' passed to GetEmbeddableElement.
			Dim includeEdit As Boolean = ctl.ShouldIncludeEditElements(item)
			Dim embElem As EmbeddableUIElementBase = ctl.EditorInfoProvider.GetEditor(item).GetEmbeddableElement(Me, ctl.EmbeddableEditorOwner, item, includeEdit, False, False, False, oldElement)
			Dim parentBounds As Rectangle = Me.RectInsideBorders
			' With no image, the editor fills the inner rectangle. A left image moves it right and
			' narrows it; a right image only narrows it; any other alignment leaves the full
			' width. For example, inner X=10, Width=100 and a 16-pixel image give X=26, Width=84
			' for Left, or X=10, Width=84 for Right.
			If imageElem Is Nothing Then
				embElem.Rect = Me.RectInsideBorders
			Else
				Dim x As Integer = parentBounds.Left
				Dim y As Integer = parentBounds.Top
				Dim width As Integer = parentBounds.Width
				Dim height As Integer = parentBounds.Height

				If appData.ImageHAlign = HAlign.Left Then
					x += imageElem.Rect.Width
					width -= imageElem.Rect.Width
				ElseIf appData.ImageHAlign = HAlign.Right Then
					width -= imageElem.Rect.Width
				End If

				embElem.Rect = New Rectangle(x, y, width, height)
			End If

			' When the default editor is editing this note, the rectangle grows to at least
			' EDIT_MODE_RECT_WIDTH by EDIT_MODE_RECT_HEIGHT. The top-left corner stays fixed, so
			' the editor can extend past the element's inner rectangle.
			If ctl.IsDefaultEditorInUse(item) AndAlso ctl.EditorInfoProvider.IsActivityInEditMode(item) Then
				Dim rect As Rectangle = embElem.Rect
				Dim width As Integer = System.Math.Max(rect.Width, Note.EDIT_MODE_RECT_WIDTH)
				Dim height As Integer = System.Math.Max(rect.Height, Note.EDIT_MODE_RECT_HEIGHT)
				embElem.Rect = New Rectangle(rect.Left, rect.Top, width, height)
				Dim textBox As EditorWithText = TryCast(embElem.Editor, EditorWithText)
				If Not textBox Is Nothing Then
					' Lets Enter insert a line break in the text editor instead of ending the
					' edit, which allows multiline descriptions to be typed.
					textBox.AcceptsReturn = True
				End If
			End If
			Me.ChildElements.Add(embElem)

			' Only a font created from appearance data is disposed. The control's own Font is
			' never disposed here.
			If Not appFont Is Nothing Then
				CType(appFont, IDisposable).Dispose()
			End If

		End Sub 'AddChildUIElements

        ''' <summary>
        ''' Overriden. Indicates if the element can be considered accessible. Always returns true.
        ''' </summary>
        Public Overrides ReadOnly Property IsAccessibleElement() As Boolean
            Get
                Return True
            End Get
        End Property


        ''' <summary>
        ''' Returns the AccessibleObject instance for this element
        ''' </summary>
        Public Overrides ReadOnly Property AccessibilityInstance() As System.Windows.Forms.AccessibleObject
            Get
                ' Uses the control's factory when the host is an UltraMonthViewSingle; otherwise
                ' it wraps a new NoteAccessibleObject. Either result is cached in the field.
                If Me.accessibleObject Is Nothing Then
                    Dim calendar As UltraMonthViewSingle = TryCast(Me.Control, UltraMonthViewSingle)
                    If calendar IsNot Nothing Then
                        Me.accessibleObject = calendar.CreateAccessibilityInstance(Me)
                    Else
                        Me.accessibleObject = New NoteAccessibleObject(Me).AccessibleObject
                    End If
                End If
                Return Me.accessibleObject
            End Get
        End Property

        ''' <summary>
        ''' Supports functionality for the NoteUIElement.AccessibilityInstance property.
        ''' </summary>
        Public Class NoteAccessibleObject
            Inherits AccessibleObjectWrapper

            ''' <summary>
            ''' The element whose note, bounds and state this accessible object reports.
            ''' </summary>
            Private noteUIElement As NoteUIElement

            Public Sub New(ByVal noteUIElement As NoteUIElement)
                ' A null element is rejected up front, because every member dereferences it.
                If noteUIElement Is Nothing Then Throw New ArgumentNullException("noteUIElement")
                Me.noteUIElement = noteUIElement
            End Sub

            ''' <summary>
            ''' Returns an empty rectangle while there is no control or its handle is not yet
            ''' created. Otherwise it converts the visible clip rectangle to screen coordinates.
            ''' State treats an empty result as offscreen.
            ''' </summary>
            Public Overrides ReadOnly Property Bounds() As System.Drawing.Rectangle
                Get
                    Dim control As Control = noteUIElement.Control
                    If control Is Nothing OrElse Not control.IsHandleCreated Then
                        Return Rectangle.Empty
                    Else
                        Return control.RectangleToScreen(noteUIElement.ClipRect)
                    End If
                End Get
            End Property

            Public Overrides Function GetChild(ByVal index As Integer) As System.Windows.Forms.AccessibleObject
                Return Nothing
            End Function

            Public Overrides Function GetChildCount() As Integer
                Return 0
            End Function

            Protected Overrides Function GetMarshallingControl() As System.Windows.Forms.Control
                Return Me.noteUIElement.Control
            End Function

            ''' <summary>
            ''' Returns the wrapped accessible object only when State includes Selected; otherwise
            ''' it returns Nothing.
            ''' </summary>
            Public Overrides Function GetSelected() As System.Windows.Forms.AccessibleObject
                If (Me.State And AccessibleStates.Selected) <> AccessibleStates.Selected Then Return Nothing
                Return Me.AccessibleObject
            End Function

            ''' <summary>
            ''' An explicitly set name takes priority. Otherwise the name is built as "Note: ", then
            ''' the description, a line break, and the note's date in long date format.
            ''' </summary>
            Public Overrides Property Name() As String
                Get
                    Dim textName As String = MyBase.Name
                    If textName IsNot Nothing AndAlso textName.Length > 0 Then Return textName

                    Dim stringBuilder As New System.Text.StringBuilder
                    stringBuilder.Append("Note: ")
                    stringBuilder.Append(Me.noteUIElement.Note.Description)
                    stringBuilder.Append(System.Environment.NewLine)
                    stringBuilder.Append(Me.noteUIElement.Note.Date.ToLongDateString())

                    Return stringBuilder.ToString()
                End Get
                Set(ByVal Value As String)
                    MyBase.Name = Value
                End Set
            End Property

            ''' <summary>
            ''' Navigation among activities is handled by the containing day element. Base
            ''' navigation is used when the day returns Nothing. Outside any day element, nothing is
            ''' returned.
            ''' </summary>
            Public Overrides Function Navigate(ByVal navdir As System.Windows.Forms.AccessibleNavigation) As System.Windows.Forms.AccessibleObject
                Dim dayUIElement As DayUIElement = TryCast(noteUIElement.GetAncestor(GetType(DayUIElement)), DayUIElement)
                If dayUIElement Is Nothing Then Return Nothing

                Dim navigatedObject As AccessibleObject = dayUIElement.NavigateActivities(noteUIElement, navdir)
                If navigatedObject IsNot Nothing Then Return navigatedObject

                Return MyBase.Navigate(navdir)
            End Function

            Public Overrides ReadOnly Property Parent() As System.Windows.Forms.AccessibleObject
                Get
                    ' We have to add a MonthAreaUIElement because the SingleMonth may not 
                    ' necessarily have a UltraMonthViewSingleUIElement parent
                    Dim monthAreaUIElement As MonthAreaUIElement = TryCast(noteUIElement.GetAncestor(GetType(MonthAreaUIElement)), MonthAreaUIElement)
                    ' With no month area above this element, the note has no accessible parent.
                    If monthAreaUIElement Is Nothing Then Return Nothing

                    ' Get the DayUIElement
                    Dim parentDayUIElement As DayUIElement = TryCast(monthAreaUIElement.GetDescendant(GetType(DayUIElement), noteUIElement.Note.Date), DayUIElement)
                    ' The parent is the day element inside the month area whose context is the
                    ' note's date, not necessarily the direct UI parent.
                    If parentDayUIElement Is Nothing Then Return Nothing

                    Return parentDayUIElement.AccessibilityInstance
                End Get
            End Property

            Public Overrides ReadOnly Property Role() As System.Windows.Forms.AccessibleRole
                Get
                    Return AccessibleRole.Text
                End Get
            End Property

            Public Overrides Sub [Select](ByVal flags As System.Windows.Forms.AccessibleSelection)
                Dim selectionManager As ISelectionManager = TryCast(Me.noteUIElement.Control, ISelectionManager)
                If selectionManager Is Nothing Then Return
            End Sub

            ''' <summary>
            ''' Checks in order: a disabled control gives only Unavailable; a hidden control or note
            ''' gives Invisible; otherwise the note is Selectable, and also Selected when the note
            ''' is selected. Offscreen is added on its own when Bounds is empty. For example, a
            ''' selected visible note before the handle exists reports Selectable, Selected and
            ''' Offscreen.
            ''' </summary>
            Public Overrides ReadOnly Property State() As System.Windows.Forms.AccessibleStates
                Get
                    Dim note As Note = noteUIElement.Note
                    Dim accessibleState As AccessibleStates = 0

                    Dim monthViewSingle As UltraMonthViewSingleBase = TryCast(Me.noteUIElement.Control, UltraMonthViewSingleBase)
                    If monthViewSingle Is Nothing Then Return accessibleState

                    If Not monthViewSingle.Enabled Then
                        accessibleState = accessibleState Or AccessibleStates.Unavailable
                    ElseIf Not monthViewSingle.Visible OrElse Not note.Visible Then
                        accessibleState = accessibleState Or AccessibleStates.Invisible
                    Else
                        accessibleState = accessibleState Or AccessibleStates.Selectable
                        If note.Selected Then
                            accessibleState = accessibleState Or AccessibleStates.Selected
                        End If
                    End If

                    If Bounds.IsEmpty Then
                        accessibleState = accessibleState Or AccessibleStates.Offscreen
                    End If

                    Return accessibleState
                End Get
            End Property

            ''' <summary>
            ''' Reads and writes the note's Description directly, so setting Value through
            ''' accessibility changes the note itself.
            ''' </summary>
            Public Overrides Property Value() As String
                Get
                    Return noteUIElement.Note.Description
                End Get
                Set(ByVal Value As String)
                    noteUIElement.Note.Description = Value
                End Set
            End Property
        End Class

    End Class 'NoteUIElement
#End Region

#Region "OwnerHeaderUIElement"


	''' <summary>
	''' UIElement for an owner header in an UltraMonthViewSingle.
	''' </summary>
	Public Class OwnerHeaderUIElement
        Inherits UIElement
        Implements IValueListOwner

        ''' <summary>
        ''' The owner this header shows. Every layout and swap operation reads it.
        ''' </summary>
        Private _owner As Owner = Nothing
        ''' <summary>
        ''' The header's index among visible headers, or -1 before initialization. The value 0 marks
        ''' the first header, and VisibleOwnerCountResolved - 1 marks the last one.
        ''' </summary>
        Private _visiblePosition As Integer = -1

        ''' <summary>
        ''' The host control, resolved on first use by the UltraMonthViewSingleBase property.
        ''' </summary>
        Private _ultraMonthViewSingleBase As UltraMonthViewSingleBase = Nothing


#Region "Constructor/Initializer"

        ''' <summary>
        ''' Assignment goes through Initialize, so the same owner and position can be set again on
        ''' an existing instance without creating a new element.
        ''' </summary>
        Public Sub New(ByVal parent As UIElement,
                       ByVal owner As Owner,
                       ByVal visiblePosition As Integer)
            MyBase.New(parent)

            Me.Initialize(owner, visiblePosition)
        End Sub

        Public Sub Initialize(ByVal owner As Owner,
                             ByVal visiblePosition As Integer)
            Me._owner = owner
            Me._visiblePosition = visiblePosition
        End Sub

#End Region 'Constructor/Initializer

#Region "Base Class Overrides"

        Protected Overrides ReadOnly Property ClipChildren() As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                Return UIElementBorderStyle.RaisedSoft
            End Get
        End Property

        ''' <summary>
        ''' Lays out the content from both edges inward. leftContentLength and rightContentLength
        ''' track the space already used at each edge, so the image and text are shifted past the
        ''' scroll buttons and past each other.
        ''' </summary>
        Protected Overrides Sub PositionChildElements()
            Dim oldElements As UIElementsCollection = Me.childElementsCollection
            Me.childElementsCollection = Nothing

            Dim rect As Rectangle = Me.RectInsideBorders

            ' Get some information about the owner header.
            '
            Dim appData As New AppearanceData
            ' Only alignment and image properties are requested, because the layout needs nothing
            ' else from the appearance.
            Dim flags As AppearancePropFlags = (AppearancePropFlags.TextHAlign Or AppearancePropFlags.TextVAlign Or _
             AppearancePropFlags.ImageHAlign Or AppearancePropFlags.ImageVAlign Or AppearancePropFlags.Image)
            Me.InitAppearance(appData, flags)

            ' Initialize some variables.
            '
            Dim displayLeftScroll As Boolean = Me.ShouldDisplayLeftScrollButton
            Dim displayRightScroll As Boolean = Me.ShouldDisplayRightScrollButton

            Dim leftContentLength As Integer = 0
            Dim rightContentLength As Integer = 0

			If displayLeftScroll OrElse displayRightScroll Then

				' Buttons are 16 pixels square but shrink to height minus 2 when the header is
				' shorter than 18. For a height of 14: side 12, scrollTop 7-6=1. For a height of
				' 30: side 16, scrollTop 15-8=7. scrollTop is an offset from rect.Top.
				Dim scrollSide As Integer = 16
				If rect.Height < scrollSide + 2 Then
					scrollSide = rect.Height - 2
				End If

				' Set top of left scroll button.
				Dim scrollTop As Integer = (rect.Height \ 2) - (scrollSide \ 2)

				' Add left scroll button, as needed.
				If displayLeftScroll Then
					' A reused button is re-initialized with its direction, because an element
					' taken from the old children may have served as the other side's button.
					Dim leftScroll As OwnerHeaderScrollButtonUIElement = TryCast(Infragistics.Win.UIElement.ExtractExistingElement(oldElements, GetType(OwnerHeaderScrollButtonUIElement), True), OwnerHeaderScrollButtonUIElement)

					If leftScroll Is Nothing Then
						leftScroll = New OwnerHeaderScrollButtonUIElement(Me, ScrollButton.Left)
					Else
						leftScroll.Initialize(ScrollButton.Left)
					End If

					' Inset 1 pixel from the left edge. leftContentLength becomes the button width
					' plus a 4-pixel gap, for example 20 for a 16-pixel button.
					leftScroll.Rect = New Rectangle(rect.Left + 1, rect.Top + scrollTop, scrollSide, scrollSide)
					Me.ChildElements.Add(leftScroll)

					' Checked right after placement, so the button is shown disabled when the
					' scroll position is already at its minimum.
					leftScroll.VerifyEnabledState()
					leftContentLength = leftScroll.Rect.Width + 4
				End If

				' Add right scroll button, as needed.
				If displayRightScroll Then
					Dim rightScroll As OwnerHeaderScrollButtonUIElement = TryCast(Infragistics.Win.UIElement.ExtractExistingElement(oldElements, GetType(OwnerHeaderScrollButtonUIElement), True), OwnerHeaderScrollButtonUIElement)

					If rightScroll Is Nothing Then
						rightScroll = New OwnerHeaderScrollButtonUIElement(Me, ScrollButton.Right)
					Else
						rightScroll.Initialize(ScrollButton.Right)
					End If

					' Inset 2 pixels from the right edge. For example, rect.Right=200 and side 16
					' give X=182, and rightContentLength becomes 20.
					rightScroll.Rect = New Rectangle(rect.Right - scrollSide - 1 - 1, rect.Top + scrollTop, scrollSide, scrollSide)
					Me.ChildElements.Add(rightScroll)

					rightScroll.VerifyEnabledState()
					rightContentLength = rightScroll.Rect.Width + 4
				End If
			End If

            ' Add any owner image to the rect and the child elements collection.
            '
            Dim ownerImage As ImageUIElement = Nothing

            ' An image is used only when the appearance holds an actual Image instance.
            If Not appData.Image Is Nothing AndAlso TypeOf appData.Image Is Image Then
                Dim image As Image = TryCast(appData.Image, Image)
                ownerImage = TryCast(Infragistics.Win.UIElement.ExtractExistingElement(oldElements, GetType(ImageUIElement), True), ImageUIElement)

                If ownerImage Is Nothing Then
                    ownerImage = New ImageUIElement(Me, image)
                Else
                    ownerImage.Image = image
                End If

                Dim size As New Size(image.Width, image.Height)
                Dim imageRect As Rectangle = Infragistics.Win.UltraWinSchedule.UltraMonthViewSingleBase.GetAlignedRectangle(size, _
                    AppearanceData.ContentAlignmentFromHVAlign(appData.ImageHAlign, appData.ImageVAlign), rect)

                ' The image is first aligned inside the rectangle, then shifted. A left image
                ' moves past the left button and adds its width to leftContentLength. A right
                ' image moves left by 2 plus rightContentLength; with a 16-pixel image and a
                ' 16-pixel right button, it moves 22 pixels and rightContentLength becomes 36.
                If appData.ImageHAlign = HAlign.Left Then
                    imageRect.X += leftContentLength
                    leftContentLength += imageRect.Width
                ElseIf appData.ImageHAlign = HAlign.Right Then
                    imageRect.X -= 2
                    imageRect.X -= rightContentLength
                    rightContentLength += imageRect.Width
                End If

                ownerImage.Rect = imageRect
                Me.ChildElements.Add(ownerImage)
            End If

            ' Add text.
            '
            Dim text As TextUIElement = Nothing
            ' An empty resolved name means there is no text element and, because the dropdown code
            ' is nested here, no dropdown button either.
            Dim ownerText As String = _owner.NameResolved

            If ownerText.Length > 0 Then
                text = TryCast(Infragistics.Win.UIElement.ExtractExistingElement(oldElements, GetType(TextUIElement), True), TextUIElement)

                If text Is Nothing Then
                    text = New TextUIElement(Me, ownerText)
                Else
                    text.Text = ownerText
                End If

                ' Measured by the control in the context of this element, so the resolved font is
                ' used for sizing.
                Dim textSize As Size = Me.UltraMonthViewSingleBase.MeasureString(ownerText, Me)
                Dim alignedRect As Rectangle = Infragistics.Win.UltraWinSchedule.UltraMonthViewSingleBase.GetAlignedRectangle(textSize, _
                 AppearanceData.ContentAlignmentFromHVAlign(appData.TextHAlign, appData.TextVAlign), rect)

                ' Left text moves past everything at the left edge, including a left image. Right
                ' text moves left by 4 pixels of padding plus the right-edge content. Centered
                ' text next to a centered image is handled in the branch below.
                If appData.TextHAlign = HAlign.Left Then
                    alignedRect.X += leftContentLength
                ElseIf appData.TextHAlign = HAlign.Right Then
                    ' Padding
                    alignedRect.X -= 4
                    alignedRect.X -= rightContentLength
                ElseIf Not ownerImage Is Nothing AndAlso appData.ImageHAlign = HAlign.Center Then
                    ' Centers the image and text as one group. For example, rect.Left=0 and
                    ' Width=200 give a center of 100; a 16-pixel image plus 60-pixel text gives
                    ' 76; the image goes to X=100-38-2=60 and the text to X=76+2=78.
                    Dim imageLeft As Integer = (rect.Left + rect.Width \ 2)

                    ' Reposition the image element and text rect.
                    Dim totalContentSize As Integer = ownerImage.Rect.Width + alignedRect.Width

                    ownerImage.Rect = New Rectangle(imageLeft - (totalContentSize \ 2) - 2, _
                        ownerImage.Rect.Top, _
                        ownerImage.Rect.Width, _
                        ownerImage.Rect.Height)

                    ' Adjust the text accordingly.
                    alignedRect = New Rectangle(ownerImage.Rect.Right + 2, alignedRect.Top, _
                        alignedRect.Width, alignedRect.Height)
                End If

                ' Determine whether to include a dropdown.
				If Me.ShouldDisplayDropDownButton Then
					' A saved dropdown element is reused when one exists; otherwise a new one is
					' created for this header.
					Dim dropDown As OwnerHeaderDropDownButtonUIElement = TryCast(Infragistics.Win.UIElement.ExtractExistingElement(oldElements, GetType(OwnerHeaderDropDownButtonUIElement), True), OwnerHeaderDropDownButtonUIElement)

					If dropDown Is Nothing Then
						dropDown = New OwnerHeaderDropDownButtonUIElement(Me)
					End If

					' Sized like the scroll buttons: 16 pixels square, or height minus 2 in short
					' headers, and vertically centered.
					Dim ddSide As Integer = 16
					If rect.Height < ddSide + 2 Then
						ddSide = rect.Height - 2
					End If

					Dim ddTop As Integer = (rect.Height \ 2) - (ddSide \ 2)

					' Right-aligned text is pushed further left by the button side plus 4, which
					' leaves room for the button 2 pixels after the text's right edge.
					If appData.TextHAlign = HAlign.Right Then
						alignedRect.X -= ddSide + 4
					End If

					Dim ddRect As New Rectangle(alignedRect.Right + 2, _
						rect.Top + ddTop, _
						ddSide, _
						ddSide)

					dropDown.Rect = ddRect
					Me.ChildElements.Add(dropDown)
				End If

                ' The text rectangle is assigned only after the dropdown is placed, because right
                ' alignment may have moved alignedRect again. Wrapping and multiline are off, so
                ' the name stays on one line.
                text.Rect = alignedRect
                text.WrapText = False
                text.MultiLine = False
                Me.ChildElements.Add(text)
            End If
        End Sub

        ''' <summary>
        ''' Owner header appearance is resolved by the control for this header's owner.
        ''' </summary>
        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Me.UltraMonthViewSingleBase.ResolveOwnerHeaderAppearance(Me.Owner, appearance, requestedProps)
        End Sub

#End Region 'Base Class Overrides

#Region "IValueListOwner Implementation"

        ''' <summary>
        ''' Runs when the swap list closes. It returns the dropdown button to Hot or Normal
        ''' depending on whether the cursor is still over it, deactivates the list for this owner,
        ''' and returns focus to the control.
        ''' </summary>
        Private Sub IValueListOwner_OnCloseUp() Implements IValueListOwner.OnCloseUp
            Dim dropDown As DropDownButtonUIElement = TryCast(Me.GetDescendant(GetType(DropDownButtonUIElement)), DropDownButtonUIElement)

            If Not dropDown Is Nothing Then
                ' The cursor is converted to client coordinates, because element rectangles are in
                ' the control's client coordinates.
                Dim point As Point = Me.UltraMonthViewSingleBase.PointToClient(Cursor.Position)
                Dim hovering As Boolean = dropDown.Rect.Contains(point)

                ' Set the state of the dropdown.
                dropDown.ButtonState = If(hovering, UIElementButtonState.Hot, UIElementButtonState.Normal)
                dropDown.Invalidate(True)
            End If

			Dim dropControl As ValueList = Me.UltraMonthViewSingleBase.SwapDropDownList
			Dim dropControlAsIValueList As IValueList = dropControl

			If Not dropControlAsIValueList Is Nothing Then

				dropControlAsIValueList.DeActivate(Me)
			End If
			' Bring back the focus (if it wasn't taken away by something
			' that is not a MonthCalendar)
			Me.UltraMonthViewSingleBase.Focus()

        End Sub

        ''' <summary>
        ''' When the committed item's DataValue is a different Owner, the two owners trade places in
        ''' the calendar's Owners collection, and the chosen owner becomes active. Choosing the same
        ''' owner, or an item whose value is not an Owner, changes nothing.
        ''' </summary>
        Private Sub IValueListOwner_OnSelectionChangeCommitted() Implements IValueListOwner.OnSelectionChangeCommitted
            Dim dropper As ValueList = Me.UltraMonthViewSingleBase.SwapDropDownList
            Dim litem As ValueListItem = TryCast(dropper.SelectedItem, ValueListItem)

            If Not litem Is Nothing Then

                Dim newOwner As Owner = TryCast(litem.DataValue, Owner)

                If Not newOwner Is Nothing AndAlso Not newOwner Is Me.Owner Then

                    Dim swapWith As Owner = Me.Owner

                    If Not swapWith Is Nothing Then
                        Dim ci As UltraCalendarInfo = Me.UltraMonthViewSingleBase.CalendarInfo

                        ci.Owners.SwapOwners(newOwner, swapWith)

                        ' ActiveOwner is assigned only when it differs, so choosing the
                        ' already-active owner does not set it again.
                        If Me.UltraMonthViewSingleBase.ActiveOwner IsNot newOwner Then
                            Me.UltraMonthViewSingleBase.ActiveOwner = newOwner
                        End If
                    End If
                End If
            End If
        End Sub

        Private Sub IValueListOwner_ResolveValueListAppearance(ByRef appData As AppearanceData, _
            ByVal requestedProps As AppearancePropFlags) Implements IValueListOwner.ResolveValueListAppearance

            ' Fills in window colors only for properties that were requested and not yet set, then
            ' clears those bits from requestedProps.
            If (requestedProps And AppearancePropFlags.BackColor) = AppearancePropFlags.BackColor AndAlso _
                Not appData.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
                appData.BackColor = SystemColors.Window
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            End If

            If (requestedProps And AppearancePropFlags.ForeColor) = AppearancePropFlags.ForeColor AndAlso _
                Not appData.HasPropertyBeenSet(AppearancePropFlags.ForeColor) Then
                appData.ForeColor = SystemColors.WindowText
                requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
            End If
        End Sub


        Private ReadOnly Property IValueListOwner_Control() As System.Windows.Forms.Control Implements IValueListOwner.Control
            Get
                Return Me.UltraMonthViewSingleBase
            End Get
        End Property

        Private ReadOnly Property IValueListOwner_SizeOfImages() As System.Drawing.Size Implements IValueListOwner.SizeOfImages
            Get
                ' Since images for swap dropdown list are not resized
                ' just return a default value
                Return New Size(16, 16)
            End Get
        End Property

        Private ReadOnly Property IValueListOwner_IsDropDownList() As Boolean Implements IValueListOwner.IsDropDownList
            Get
                ' Since ComboBoxStyle is not exposed return True as we only 
                ' support Dropdown list
                Return True
            End Get
        End Property

        Private Sub IValueListOwner_OnListGotFocus() Implements IValueListOwner.OnListGotFocus
            ' Since focus does not go to the list when using keyboard 
            ' this event does not really need to be implemented
        End Sub

        Private Sub IValueListOwner_OnSelectedItemChanged() Implements IValueListOwner.OnSelectedItemChanged
            ' Currently selection changes are not allowed and hence 
            ' this is noop
        End Sub

        Private ReadOnly Property IValueListOwner_ImageList() As System.Windows.Forms.ImageList Implements IValueListOwner.ImageList
            Get
                ' Return Nothing since we are not using imagelists for owners.
                Return Nothing
            End Get
        End Property

        Private ReadOnly Property IValueListOwner_ValueLists() As ValueListsCollection Implements IValueListOwner.ValueLists
            Get
                ' Since not necessary Nothing/Empty collection is returned
                Return Nothing
            End Get
        End Property

        Private ReadOnly Property IValueListOwner_EditControl() As System.Windows.Forms.Control Implements IValueListOwner.EditControl
            Get
                ' LocalControl is not available for MonthViewSingle. Hence return Nothing
                Return Nothing
            End Get
        End Property

#End Region 'IValueListOwner Implementation

        ''' <summary>
        ''' Does nothing when there is no swap list or it is already open. Otherwise the list is
        ''' verified, activated with this header as its owner, and dropped from the header's screen
        ''' rectangle with the current owner name.
        ''' </summary>
        Friend Sub DoDropDown(ByVal dropdownButtonRect As Rectangle)
            ' Show the dropdown.
            Dim value As ValueList = Me.UltraMonthViewSingleBase.SwapDropDownList
            Dim dropDown As IValueList = value

            If Not dropDown Is Nothing AndAlso Not dropDown.IsDroppedDown Then
                Me.UltraMonthViewSingleBase.VerifySwapDropDownList()

                ' Initialize the dropdown
                dropDown.Activate(Me)
                Dim dropDownRect As Rectangle = Me.Rect
                dropDownRect = Me.UltraMonthViewSingleBase.RectangleToScreen(dropDownRect)

                ' Show the dropdown.
                value.DropDownListWidth = -1
                ' The list is at least as wide as the span from the header's left edge to the
                ' dropdown button's right edge. For example, a header Left of 50 and a button
                ' Right of 170 give a minimum of 120.
                value.DropDownListMinWidth = dropdownButtonRect.Right - Me.Rect.Left
                dropDown.DropDown(dropDownRect, -1, Me.Owner.NameResolved)
            End If
        End Sub

#Region "Properties"

        Public ReadOnly Property Owner() As Owner
            Get
                Return Me._owner
            End Get
        End Property

        ''' <summary>
        ''' Position 0 is the first visible header. This controls whether the left scroll button
        ''' appears.
        ''' </summary>
        Public ReadOnly Property IsFirstVisibleHeader() As Boolean
            Get
                Return Me._visiblePosition = 0
            End Get
        End Property

        ''' <summary>
        ''' For 3 visible owners, position 2 is last. With a single visible owner, position 0 is
        ''' both first and last, so that header gets both scroll buttons.
        ''' </summary>
        Public ReadOnly Property IsLastVisibleHeader() As Boolean
            Get
                Return Me._visiblePosition = Me.UltraMonthViewSingleBase.VisibleOwnerCountResolved - 1
            End Get
        End Property

        Public ReadOnly Property UltraMonthViewSingleBase() As UltraMonthViewSingleBase
            Get
                ' Cached after the first cast. It stays Nothing when the host is another kind of
                ' control, and members that use it then throw NullReferenceException.
                If Me._ultraMonthViewSingleBase Is Nothing Then
                    Me._ultraMonthViewSingleBase = TryCast(Me.Control, UltraMonthViewSingleBase)
                End If

                Return Me._ultraMonthViewSingleBase
            End Get
        End Property

        Public ReadOnly Property VisiblePosition() As Integer
            Get
                Return Me._visiblePosition
            End Get
        End Property

#End Region 'Properties

#Region "Private Properties"

        Private ReadOnly Property ShouldDisplayLeftScrollButton() As Boolean
            Get
                ' In scroll-button navigation, only the first visible header carries the left
                ' button.
                Return Me.UltraMonthViewSingleBase.OwnerNavigationStyle = OwnerNavigationStyle.ScrollButtons AndAlso Me.IsFirstVisibleHeader
            End Get
        End Property

        Private ReadOnly Property ShouldDisplayRightScrollButton() As Boolean
            Get
                ' In scroll-button navigation, only the last visible header carries the right
                ' button.
                Return Me.UltraMonthViewSingleBase.OwnerNavigationStyle = OwnerNavigationStyle.ScrollButtons AndAlso Me.IsLastVisibleHeader
            End Get
        End Property

        Private ReadOnly Property ShouldDisplayDropDownButton() As Boolean
            Get
                ' A dropdown button appears in the DropDown and DropDownAndScrollbar navigation
                ' styles, and only when the owner name is not empty.
                Return Me.UltraMonthViewSingleBase.OwnerNavigationStyle = OwnerNavigationStyle.DropDown OrElse _
                    Me.UltraMonthViewSingleBase.OwnerNavigationStyle = OwnerNavigationStyle.DropDownAndScrollbar
            End Get
        End Property

#End Region 'Private Properties

    End Class

#End Region 'OwnerHeaderUIElement

#Region "OwnerHeaderScrollButtonUIElement"
	''' <summary>
	''' Represents a UIElement for a schedule owner header scroll button.
	''' </summary>
	Public Class OwnerHeaderScrollButtonUIElement
        Inherits ScrollButtonUIElement

#Region "Constants"

        <Obsolete("This member is no longer used internally and will be removed in the next major release.")>
        Friend Const PADDING As Integer = 1
        Friend Const MAX_HEIGHT As Integer = 16

#End Region 'Constants

#Region "Constructor / Initializer"

        ''' <summary>
        ''' The host control, cast once on first use and then reused.
        ''' </summary>
        Private _ultraMonthViewSingleBase As UltraMonthViewSingleBase = Nothing
        ''' <summary>
        ''' Filled on the first read of AccessibilityInstance and then returned unchanged.
        ''' </summary>
        Private accessibleObject As AccessibleObject = Nothing

        Public Sub New(ByVal parent As UIElement,
                     ByVal scrollButtonType As ScrollButton)
            MyBase.New(parent, scrollButtonType)
        End Sub

        ''' <summary>
        ''' Changes the direction of a button that is being reused, so it can serve as either the
        ''' left or the right scroll button.
        ''' </summary>
        Public Sub Initialize(ByVal scrollButtonType As ScrollButton)
            Me.ScrollButtonType = scrollButtonType
        End Sub

        Public ReadOnly Property UltraMonthViewSingleBase() As UltraMonthViewSingleBase
            Get
                If Me._ultraMonthViewSingleBase Is Nothing Then
                    Me._ultraMonthViewSingleBase = TryCast(Me.Control, UltraMonthViewSingleBase)
                End If
                Return Me._ultraMonthViewSingleBase
            End Get
        End Property

#End Region 'Constructor / Initializer

#Region "Methods"

#Region "Internal"

        ''' <summary>
        ''' The left button is disabled at the minimum horizontal scroll position, and the right
        ''' button at the maximum. Buttons of any other type are left unchanged.
        ''' </summary>
        Friend Sub VerifyEnabledState()
            If Me.ScrollButtonType = ScrollButton.Left Then
                If _
                    Me.UltraMonthViewSingleBase.HorizontalScrollPos = Me.UltraMonthViewSingleBase.MinHorzScrollPos Then

                    Me.Enabled = False
                Else
                    Me.Enabled = True
                End If
            End If

            If Me.ScrollButtonType = ScrollButton.Right Then
                If _
                    Me.UltraMonthViewSingleBase.HorizontalScrollPos = Me.UltraMonthViewSingleBase.MaxHorzScrollPos Then

                    Me.Enabled = False
                Else
                    Me.Enabled = True
                End If
            End If
        End Sub

#End Region 'Internal

#Region "Protected"

        ''' <summary>
        ''' Returning False reports that no themed drawing was done here.
        ''' </summary>
        Protected Overrides Function DrawTheme(ByRef drawParams As UIElementDrawParams) As Boolean
            Return False
        End Function

        ''' <summary>
        ''' Mouse clicks and the accessible default action both go through InvokeClick, so they
        ''' behave the same.
        ''' </summary>
        Protected Overrides Sub OnClick()
            Me.InvokeClick()
        End Sub

        Public Overrides ReadOnly Property ButtonStyle() As Infragistics.Win.UIElementButtonStyle
            Get
                Return Infragistics.Win.UIElementButtonStyle.PopupSoftBorderless
            End Get
        End Property


        ''' <summary>
        ''' Overriden. Indicates if the element can be considered accessible. Always returns true.
        ''' </summary>
        Public Overrides ReadOnly Property IsAccessibleElement() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Returns the AccessibleObject instance for this element
        ''' </summary>
        Public Overrides ReadOnly Property AccessibilityInstance() As System.Windows.Forms.AccessibleObject
            Get
                ' Uses the control's factory when the host is an UltraMonthViewSingle; otherwise
                ' it wraps a new OwnerHeaderScrollButtonAccessibleObject. The result is cached.
                If Me.accessibleObject Is Nothing Then
                    Dim calendar As UltraMonthViewSingle = TryCast(Me.Control, UltraMonthViewSingle)
                    If calendar IsNot Nothing Then
                        Me.accessibleObject = calendar.CreateAccessibilityInstance(Me)
                    Else
                        Me.accessibleObject = New OwnerHeaderScrollButtonAccessibleObject(Me).AccessibleObject
                    End If
                End If
                Return Me.accessibleObject
            End Get
        End Property

#End Region 'Protected

#Region "Friend"

        ''' <summary>
        ''' Runs the base click first, then scrolls owners by -1 for the left button, +1 for the
        ''' right, or 0 otherwise. Enabled state is checked again afterwards, so a button that has
        ''' just reached its limit turns disabled.
        ''' </summary>
        Friend Sub InvokeClick()
            MyBase.OnClick()

            ' Honor the left and/or right scroll buttons
            Dim delta As Integer = 0

            If Me.ScrollButtonType = ScrollButton.Left Then
                delta = -1
            ElseIf Me.ScrollButtonType = ScrollButton.Right Then
                delta = 1
            End If

            Me.UltraMonthViewSingleBase.DoOwnerScroll(delta)
            Me.VerifyEnabledState()
        End Sub

        ''' <summary>
        ''' Supports functionality for the OwnerHeaderScrollButtonUIElement.AccessibilityInstance property.
        ''' </summary>
        Public Class OwnerHeaderScrollButtonAccessibleObject
            Inherits UIElementAccessibleObject

            Private ownerHeaderScrollButtonUIElement As OwnerHeaderScrollButtonUIElement

            Public Sub New(ByVal ownerHeaderScrollButtonUIElement As OwnerHeaderScrollButtonUIElement)
                MyBase.New(ownerHeaderScrollButtonUIElement, AccessibleRole.PushButton)
                If ownerHeaderScrollButtonUIElement Is Nothing Then Throw New ArgumentNullException("ownerHeaderScrollButtonUIElement")
                ' Kept so the members below can read the button type and call InvokeClick.
                Me.ownerHeaderScrollButtonUIElement = ownerHeaderScrollButtonUIElement
            End Sub

            ''' <summary>
            ''' The left button reports the localized scroll-previous action. Every other button
            ''' type reports scroll-next.
            ''' </summary>
            Public Overrides ReadOnly Property DefaultAction() As String
                Get
                    If ownerHeaderScrollButtonUIElement.ScrollButtonType = ScrollButton.Left Then
                        Return SR.GetString("Accessible_DefaultAction_ScrollPrevious")
                    Else
                        Return SR.GetString("Accessible_DefaultAction_ScrollNext")
                    End If
                End Get
            End Property

            Public Overrides Sub DoDefaultAction()
                ownerHeaderScrollButtonUIElement.InvokeClick()
            End Sub

            ''' <summary>
            ''' An explicit name takes priority. Otherwise "Previous" is used for left, "Next" for
            ''' right, and an empty string for any other type.
            ''' </summary>
            Public Overrides Property Name() As String
                Get
                    Dim textName As String = MyBase.Name
                    If textName IsNot Nothing AndAlso textName.Length > 0 Then Return textName

                    Select Case ownerHeaderScrollButtonUIElement.ScrollButtonType
                        Case ScrollButton.Left : Return "Previous"
                        Case ScrollButton.Right : Return "Next"
                        Case Else : Return String.Empty
                    End Select

                End Get
                Set(ByVal Value As String)
                    MyBase.Name = Value
                End Set
            End Property

            Public Overrides Function Navigate(ByVal navdir As System.Windows.Forms.AccessibleNavigation) As System.Windows.Forms.AccessibleObject
                ' The left button leads right or next to the other scroll button, and down to the
                ' first visible owner. The right button leads left or previous back to the left
                ' button, next to the first visible owner, and down to the last visible owner.
                ' Moves off the control's edge return Nothing. Other directions use base
                ' navigation.
                Dim navigationLeft As Boolean = (ownerHeaderScrollButtonUIElement.ScrollButtonType = ScrollButton.Left)

                If navigationLeft Then
                    Select Case navdir
                        Case AccessibleNavigation.Up, _
                             AccessibleNavigation.Left, _
                             AccessibleNavigation.Previous
                            ' Return nothing when trying to navigate beyond the control
                            Return Nothing

                        Case AccessibleNavigation.Right, _
                             AccessibleNavigation.Next
                            ' Passing False asks the control for the button that is not the
                            ' previous one.
                            Return GetOwnerHeaderScrollButtonAccessibleObject(False)

                        Case AccessibleNavigation.Down
                            Return GetFirstVisibleOwnerAccessibleObject()
                    End Select
                Else
                    Select Case navdir
                        Case AccessibleNavigation.Left, _
                             AccessibleNavigation.Previous
                            Return GetOwnerHeaderScrollButtonAccessibleObject(True)

                        Case AccessibleNavigation.Up, _
                             AccessibleNavigation.Right
                            ' Return nothing when trying to navigate beyond the control
                            Return Nothing

                        Case AccessibleNavigation.Next
                            Return GetFirstVisibleOwnerAccessibleObject()

                        Case AccessibleNavigation.Down
                            Return GetLastVisibleOwnerAccessibleObject()
                    End Select
                End If

                Return MyBase.Navigate(navdir)
            End Function

            Public Overrides ReadOnly Property Parent() As System.Windows.Forms.AccessibleObject
                Get
                    ' The accessible parent is the month view element above the button, not the
                    ' owner header that directly contains it.
                    Dim uiElement As UIElement = ownerHeaderScrollButtonUIElement.GetAncestor(GetType(UltraMonthViewSingleUIElement))
                    If uiElement Is Nothing Then Return Nothing

                    Return uiElement.AccessibilityInstance
                End Get
            End Property

            Public Overrides ReadOnly Property State() As System.Windows.Forms.AccessibleStates
                Get
                    ' A disabled control gives only Unavailable. Otherwise a disabled button adds
                    ' Unavailable, for example the left button at the minimum scroll position, and
                    ' a hidden control adds Invisible. Offscreen is added on its own when Bounds
                    ' is empty.
                    Dim accessibleState As AccessibleStates = 0

                    Dim calendar As UltraMonthViewSingleBase = TryCast(Me.ownerHeaderScrollButtonUIElement.Control, UltraMonthViewSingleBase)
                    If calendar Is Nothing Then Return accessibleState

                    If Not calendar.Enabled Then
                        accessibleState = accessibleState Or AccessibleStates.Unavailable
                    Else
                        If Not ownerHeaderScrollButtonUIElement.Enabled Then
                            accessibleState = accessibleState Or AccessibleStates.Unavailable
                        End If

                        If Not calendar.Visible Then
                            accessibleState = accessibleState Or AccessibleStates.Invisible
                        End If
                    End If

                    If Bounds.IsEmpty Then
                        accessibleState = accessibleState Or AccessibleStates.Offscreen
                    End If

                    Return accessibleState
                End Get
            End Property

            ''' <summary>
            ''' Each of these helpers returns Nothing when the host is not an UltraMonthViewSingle.
            ''' Otherwise it forwards the lookup to the control.
            ''' </summary>
            Private Function GetOwnerHeaderScrollButtonAccessibleObject(ByVal previous As Boolean) As AccessibleObject
                Dim calendar As UltraMonthViewSingle = TryCast(Me.ownerHeaderScrollButtonUIElement.Control, UltraMonthViewSingle)
                If calendar Is Nothing Then Return Nothing
                Return calendar.GetOwnerHeaderScrollButtonAccessibleObject(previous)
            End Function

            Private Function GetFirstVisibleOwnerAccessibleObject() As AccessibleObject
                Dim calendar As UltraMonthViewSingle = TryCast(Me.ownerHeaderScrollButtonUIElement.Control, UltraMonthViewSingle)
                If calendar Is Nothing Then Return Nothing
                Return calendar.GetFirstVisibleOwnerAccessibleObject()
            End Function

            Private Function GetLastVisibleOwnerAccessibleObject() As AccessibleObject
                Dim calendar As UltraMonthViewSingle = TryCast(Me.ownerHeaderScrollButtonUIElement.Control, UltraMonthViewSingle)
                If calendar Is Nothing Then Return Nothing
                Return calendar.GetLastVisibleOwnerAccessibleObject()
            End Function

        End Class

#End Region 'Friend

#End Region 'Methods

    End Class

#End Region 'OwnerHeaderScrollButtonUIElement


End Namespace
