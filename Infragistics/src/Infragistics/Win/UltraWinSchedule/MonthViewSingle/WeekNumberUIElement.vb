Imports System.Drawing
Imports System.Windows.Forms
Imports Infragistics.Win.UltraWinSchedule.MonthViewSingle

Namespace Infragistics.Win.UltraWinSchedule.MonthViewSingle
	''' <summary>
	''' One week-number cell in the week-number column. Its PrimaryContext is the Week, which
	''' GetWeekUIElement uses to find the matching week element.
	''' </summary>
	Public Class WeekNumberUIElement
		Inherits UIElement

#Region "Member Variables"

		Private firstVisibleDayInWeekValue As DateTime
		''' <summary>
		''' These stay -1 when the single-argument constructor is used; position -1 is never treated
		''' as the first row.
		''' </summary>
		Private weekNumberValue As Integer = -1
		Private visiblePosition As Integer = -1
        Private cachedAccessibleObject As System.Windows.Forms.AccessibleObject = Nothing
#End Region	' Member Variables

#Region "Constructors"

		Public Sub New(ByVal parent As UIElement)
			MyBase.New(parent)

		End Sub

		Public Sub New(ByVal parent As UIElement, ByVal weekNumber As Integer, ByVal firstVisibleDayInWeek As Date, ByVal visiblePosition As Integer)
			MyBase.New(parent)

			Me.weekNumberValue = weekNumber
			Me.firstVisibleDayInWeekValue = firstVisibleDayInWeek
			Me.visiblePosition = visiblePosition

			Dim umvs As UltraMonthViewSingle = DirectCast(Me.Control, UltraMonthViewSingle)
			' The week is identified by its number and the year of its first visible day.
			Me.PrimaryContext = umvs.CalendarInfo.GetWeek(Me.weekNumberValue, Me.firstVisibleDayInWeekValue.Year)
		End Sub

#End Region	' Constructors

#Region "Perperties"

#Region "BorderSides"

		''' <summary>
		''' Returns the <see cref="System.Windows.Forms.Border3DSide"></see> values describing which sides of the element will have a border drawn around them.
		''' </summary>
		''' <remarks>
		''' <p class="body">This should include all the sides of the element for which a border will be drawn. The <see cref="System.Windows.Forms.Border3DSide"></see> 
		''' type is simply an enumeration composed of the individual side values and as such can be combined using the bitwise OR | operator to specify more than one side.</p>
		''' <p class="body">...<see cref="System.Windows.Forms.Border3DSide"></see> values for a horizontal scroll area element (attached to the top of a view window) 
		''' may look like this: <b>Border3DSide.Left Or Border3DSide.Right Or Border3DSide.Bottom</b></p>
		''' </remarks>
		Public Overrides ReadOnly Property BorderSides() As System.Windows.Forms.Border3DSide
			Get
                ' With no border style there are no sides to draw.
                If Me.BorderStyle = UIElementBorderStyle.None Then Return CType(0, Border3DSide)
                Return Me.GetBorderSides()
			End Get
		End Property

#End Region   ' BorderSides

#Region "BorderStyle"

		Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
			Get
                Dim umvs As UltraMonthViewSingle = DirectCast(Me.Control, UltraMonthViewSingle)

                Return umvs.BorderStyleWeekNumberResolved

			End Get
		End Property

#End Region  ' BorderStyle

#Region "WeekNumber"

		Public ReadOnly Property WeekNumber() As Integer
			Get
				Return Me.weekNumberValue
			End Get

		End Property

#End Region

#Region "FirstVisibleDayInWeek"

		Friend ReadOnly Property FirstVisibleDayInWeek() As DateTime
			Get
				Return Me.firstVisibleDayInWeekValue
			End Get
		End Property

#End Region	' FirstVisibleDayInWeek

#Region "IsFirstVisibleWeekNumber"

		Private ReadOnly Property IsFirstVisibleWeekNumber() As Boolean
			Get
				Return Me.visiblePosition = 0
			End Get
		End Property

#End Region	' IsFirstVisibleWeekNumber

#Region "IsLastVisibleWeekNumber"

		Private ReadOnly Property IsLastVisibleWeekNumber() As Boolean
			Get
				Dim umvs As UltraMonthViewSingle = TryCast(Me.Control, UltraMonthViewSingle)
				' visiblePosition is zero-based, so the last row is VisibleWeeks - 1.
				Return Me.visiblePosition = umvs.VisibleWeeks - 1
			End Get
		End Property

#End Region	' IsLastVisibleWeekNumber

#End Region	' Perperties

#Region "Methods"

#Region "Private Methods"

#Region "AddChildUIElements"

		Private Sub AddChildUIElements()
			Dim umvs As UltraMonthViewSingle = DirectCast(Me.Control, UltraMonthViewSingle)

			' Resolve the Appearance
			'
			Dim appearance As New AppearanceData
			Dim requestedProps As AppearancePropFlags = CType(0, AppearancePropFlags)
			requestedProps = AppearancePropFlags.AllRender
			umvs.ResolveWeekHeaderAppearance(Me.firstVisibleDayInWeekValue.Date, appearance, requestedProps)


			' Add the image element
			Dim imageElement As ImageUIElement
			' The image child is added only when the appearance sets an image explicitly.
			If appearance.HasPropertyBeenSet(AppearancePropFlags.Image) Then
				imageElement = Nothing
				Dim appearanceImage As Image = DirectCast(appearance.Image, Image)
				If appearanceImage IsNot Nothing Then imageElement = New ImageUIElement(Me, appearanceImage)
				If imageElement IsNot Nothing Then
					Me.ChildElements.Add(imageElement)

					' position and set the alignment of the image element
					'
					umvs.AlignImageUIElement(imageElement, umvs.ConvertHAlignVAlignToContentAlignment(appearance.ImageHAlign, appearance.ImageVAlign))
				End If
			End If

			' Add the text element
			Dim text As String = Me.weekNumberValue.ToString()
			Dim textElementUI As New TextUIElement(Me, text)
			Dim textFont As Font = umvs.Font
			' Only a font created here is disposed; umvs.Font is borrowed and left alone.
			Dim fontCreated As Font = Nothing
			If appearance.HasFontData Then
				fontCreated = appearance.CreateFont(textFont)

				If fontCreated IsNot Nothing Then textFont = fontCreated
			End If

			umvs.AlignTextUIElement(textElementUI, textFont, umvs.ConvertHAlignVAlignToContentAlignment(appearance.TextHAlign, appearance.TextVAlign))
			Me.ChildElements.Add(textElementUI)

			' Dispose of the font we created
			'
			If fontCreated IsNot Nothing Then
				' The created font is disposed once text alignment has used it.
				fontCreated.Dispose()
			End If
		End Sub

#End Region	' AddChildUIElements

#Region "GetBorderSides"

		Private Function GetBorderSides() As Border3DSide
			Dim umvs As UltraMonthViewSingle = DirectCast(Me.Control, UltraMonthViewSingle)

			' The parent must be a PreWeekAreaUIElement, or DirectCast throws.
			Dim preWeekElement As PreWeekAreaUIElement = DirectCast(Me.Parent, PreWeekAreaUIElement)


			Dim sides As Border3DSide = Border3DSide.All
			' Without grouping, borders are merged only when the parent allows it. Under grouping
			' they are always merged.
			If Not umvs.IsAppointmentGroupingInEffect AndAlso Not preWeekElement.CanMergeAdjacentBorders() Then
				Return sides
			End If

			' Set or remove the appropriate border width properties for a merged border
			'
			If Me.visiblePosition = 0 Then ' we are the first element so remove the top border
				' The first row drops its top border.
				sides = sides And Not Border3DSide.Top
			End If

            ' When the control draws its own border, the cell's left edge would double it.
            If umvs.BorderStyle <> UIElementBorderStyle.None Then
                ' remove the left border -- we merge it with the control's border
                sides = sides And Not Border3DSide.Left
            End If

            If Me.IsLastVisibleWeekNumber Then
				' for last element dont paint the bottom border
				sides = sides And Not Border3DSide.Bottom
			End If

			Return sides
		End Function

#End Region	' GetBorderSides

#End Region	' Private Methods

#Region "Protected Methods"

#Region "InitAppearance"

		Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			Dim umvs As UltraMonthViewSingle = DirectCast(Me.Control, UltraMonthViewSingle)
			umvs.ResolveWeekHeaderAppearance(Me.firstVisibleDayInWeekValue, appearance, requestedProps)
		End Sub

#End Region	' InitAppearance

#Region "PositionChildElements"

		Protected Overrides Sub PositionChildElements()
			' Children are rebuilt from scratch on every layout, so appearance changes are picked
			' up.
			If Me.childElementsCollection IsNot Nothing Then Me.childElementsCollection.Clear()
			Me.AddChildUIElements()
		End Sub

#End Region	' PositionChildElements

#End Region	' Protected Methods

#Region "Friend Methods"

#Region "SelectableItem"

		''' <summary>
		''' Gets the selectable week represented by the element.
		''' </summary>
		Public Overrides ReadOnly Property SelectableItem() As Infragistics.Shared.ISelectableItem
			Get
                Dim umvs As UltraMonthViewSingle = DirectCast(Me.Control, UltraMonthViewSingle)
				' The Week is looked up again on each access, by the same number and year as the
				' constructor.
				Dim weekItem As Week = umvs.CalendarInfo.GetWeek(Me.weekNumberValue, Me.firstVisibleDayInWeekValue.Year)

                ' Selection can go through the week's alternate selectable item instead of the
                ' week itself.
                If umvs.UseAlternateSelectedDateRanges Then
                    Return weekItem.AlternateSelectableItem
                Else
				    Return weekItem
                End If
			End Get
        End Property

#End Region	' SelectableItem
#Region "IsAccessibleElement"

        Public Overrides ReadOnly Property IsAccessibleElement() As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property AccessibilityInstance() As System.Windows.Forms.AccessibleObject
            Get
                ' The accessible object is borrowed from the matching WeekUIElement. A failed
                ' lookup is not cached, so it is retried on the next access.
                If Me.cachedAccessibleObject Is Nothing Then
                    Dim weekElement As WeekUIElement = Me.GetWeekUIElement()
                    If weekElement Is Nothing Then
                        Return Nothing
                    Else
                        Me.cachedAccessibleObject = weekElement.AccessibilityInstance
                    End If
                End If

                Return Me.cachedAccessibleObject
            End Get
        End Property

        Private Function GetWeekUIElement() As WeekUIElement
            ' Searching the owner first keeps the match within this cell's owner when grouping.
            ' Without an owner ancestor, the whole control element is searched.
            Dim uiElemParent As UIElement = Me.GetAncestor(GetType(OwnerUIElement))
            If uiElemParent Is Nothing Then
                uiElemParent = Me.GetAncestor(GetType(UltraMonthViewSingleUIElement))
            End If

            If uiElemParent Is Nothing Then
                Return Nothing
            End If

            Dim weekContext As Week = TryCast(Me.GetContext(GetType(Week)), Week)
            If weekContext Is Nothing Then
                Return Nothing
            End If

            ' The week element is matched by the same Week context.
            Dim weekElement As WeekUIElement = TryCast(uiElemParent.GetDescendant(GetType(WeekUIElement), weekContext), WeekUIElement)

            Return weekElement
        End Function

#End Region   ' IsAccessibleElement


#End Region	' Friend Methods

#End Region	' Methods

	End Class
End Namespace
