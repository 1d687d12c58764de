' Draws and handles input for one day column of the day view's all-day event strip. The parent
' area either builds it through the constructor or reuses it through Initialize; both set the day
' index, owner, first/last flags and PrimaryContext. DisplayAsSelected decides its look: selected
' days get a resolved back color, and other days are transparent. A left-button double-click opens
' the appointment dialog for that day and owner. OnMouseDown records the button that OnDoubleClick
' later checks.
Imports System

Imports System.Windows.Forms
Imports System.Drawing

Imports Infragistics.Win
Imports System.Drawing.Drawing2D
Imports System.ComponentModel

Imports Infragistics.Win.UltraWinSchedule


Namespace Infragistics.Win.UltraWinSchedule.DayView
	Public Class AllDayEventAreaDayUIElement
		Inherits UIElement
		
		#Region "Constructor"

		Public Sub New(ByVal parent As UIElement, ByVal visibleDayIndex As Integer, ByVal owner As Owner, ByVal isFirstVisibleDay As Boolean, ByVal isLastVisibleDay As Boolean)
			MyBase.New(parent)

			Me.isFirstVisibleDay = isFirstVisibleDay
			Me.isLastVisibleDay = isLastVisibleDay
			Me.dayIndex = visibleDayIndex

			' DayView reads MyBase.Control, so the parent must already belong to an UltraDayView
			' before this line runs.
			Me.PrimaryContext = Me.DayView.VisibleDays(visibleDayIndex)

			Me.dayOwner = owner
		End Sub

		#End Region ' Constructor

		#Region "Non-serialized Member Variables"

		Private dayIndex As Integer
		Private dayOwner As Owner
		Private isFirstVisibleDay As Boolean
		Private isLastVisibleDay As Boolean
		''' <summary>
		''' Starts as None, so a double-click arriving before any recorded mouse down never opens
		''' the dialog.
		''' </summary>
		Private lastMouseDownButton As MouseButtons = MouseButtons.None

		#End Region ' Non-serialized Member Variables

		#Region "Properties"

		#Region "Public Properties"

        '''<exclude/>
        Public Overrides ReadOnly Property BorderSides() As Border3DSide
			Get
				' Left is always included and Right only for the last day. A middle day gets Left,
				' and the last day gets Left Or Right.
				Dim borders As Border3DSide = Border3DSide.Left

				If Me.isLastVisibleDay Then
					borders = borders Or Border3DSide.Right
				End If

				Return borders
			End Get
		End Property

        '''<exclude/>
        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
			Get
				Return UIElementBorderStyle.Solid
			End Get
		End Property

		#End Region ' Public Properties

		#Region "Internal Properties"

        '''<exclude/>
        Friend ReadOnly Property DayView() As UltraDayView
			Get
				Return CType(MyBase.Control, UltraDayView)
			End Get
		End Property

        '''<exclude/>
        Friend ReadOnly Property DisplayAsSelected() As Boolean
			Get
				Dim view As UltraDayView = Me.DayView

				If view.HideSelection Then
					Return False
				End If

				' When days are grouped, only the active owner's column shows as selected. With
				' GroupingStyle None the owner is ignored.
				If view.GroupingStyle <> DayViewGroupingStyle.None AndAlso view.ActiveOwner IsNot Me.dayOwner Then
					Return False
				End If

				' This guards the index before VisibleDays is indexed and the day is cast to
				' ISelectableItem. Out-of-range days never show as selected.
				If Me.dayIndex < 0 OrElse Me.dayIndex >= view.VisibleDays.Count Then
					Return False
				End If

				Return CType(view.VisibleDays(Me.dayIndex), Infragistics.Shared.ISelectableItem).IsSelected
			End Get
		End Property

        '''<exclude/>
        Friend ReadOnly Property VisibleDayIndex() As Integer
			Get
				Return Me.dayIndex
			End Get
		End Property

		#End Region ' Internal Properties

		#End Region ' Properties

		#Region "Base class overrides"

        '''<exclude/>
        Protected Overrides Sub DrawBackColor(ByRef drawParams As Infragistics.Win.UIElementDrawParams)

			' Unselected days paint no background, which matches the Transparent back color set in
			' InitAppearance.
			If Me.DisplayAsSelected Then
				drawParams.DrawBackColor(Me.RectInsideBorders)
			End If
		End Sub

        '''<exclude/>
        Protected Overrides Sub DrawBorders(ByRef drawParams As Infragistics.Win.UIElementDrawParams)

			Dim bounds As Rectangle = Me.Rect
			Dim borderPen As Pen = drawParams.GetPen(Infragistics.Win.DrawCache.PenType.Solid, drawParams.AppearanceData.BorderColor)

			' Every day except the first draws a one-pixel divider at its left x, running from Top
			' to Bottom-1 because Bottom is exclusive.
			If Not Me.isFirstVisibleDay Then
				drawParams.Graphics.DrawLine(borderPen, New Point(bounds.Left, bounds.Top), New Point(bounds.Left, bounds.Bottom - 1))
			End If

			' The last visible day closes the strip at its right edge.
			If Me.isLastVisibleDay Then
				' Right is exclusive, so Right-1 is the element's last pixel column.
				drawParams.Graphics.DrawLine(borderPen, New Point(bounds.Right - 1, bounds.Top), New Point(bounds.Right - 1, bounds.Bottom - 1))
			End If
		End Sub

		''' <summary>
		''' Empty on purpose: a day cell draws no foreground content of its own.
		''' </summary>
		Protected Overrides Sub DrawForeground(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
		End Sub

		Public Overrides Function GetContext(ByVal type As System.Type, ByVal checkParentElementContexts As Boolean) As Object
			' Owner requests get this column's owner, which comes before any ancestor's context.
			' Other types, or a Nothing owner, fall back to the base lookup.
			If GetType(Owner).IsAssignableFrom(type) AndAlso Not Me.dayOwner Is Nothing Then
				Return Me.dayOwner
			End If

			Return MyBase.GetContext(type, checkParentElementContexts)
		End Function

		Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)

			Dim view As UltraDayView = Me.DayView

			' Merge order sets priority. SelectedVisibleDayAppearance is applied first, then the
			' white and no-gradient defaults fill whatever is still unset. Each flag removed from
			' requestedProps stops the later view.Appearance merge from overriding that property.
			If Me.DisplayAsSelected Then
				If view.HasSelectedVisibleDayAppearance Then
					view.SelectedVisibleDayAppearance.MergeData(appearance, requestedProps)
				End If

				If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
					appearance.BackColor = System.Drawing.Color.White
					requestedProps = requestedProps And Not AppearancePropFlags.BackColor
				End If

				If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackGradientStyle) Then
					appearance.BackGradientStyle = GradientStyle.None
					requestedProps = requestedProps And Not AppearancePropFlags.BackGradientStyle
				End If

				' Clearing this flag means no merge below can give a selected day a background
				' image.
				If (requestedProps And AppearancePropFlags.ImageBackground) <> 0 Then
					requestedProps = requestedProps And Not AppearancePropFlags.ImageBackground
				End If

				' Resolve the appearance for the visible day if it is selected
				If view.HasAppearance Then
					view.Appearance.MergeData(appearance, requestedProps)
				End If
			Else
				' The BackColor flag is removed so no later resolution replaces the transparent
				' color.
				appearance.BackColor = Color.Transparent
				requestedProps = requestedProps And Not AppearancePropFlags.BackColor
			End If
		End Sub

		Protected Overrides Sub OnDoubleClick(ByVal adjustableArea As Boolean)
			MyBase.OnDoubleClick(adjustableArea)

			' Only a double-click whose last mouse down used the left button, as recorded by
			' OnMouseDown, opens the dialog.
			If Me.DayView.AutoAppointmentDialog AndAlso Me.lastMouseDownButton = System.Windows.Forms.MouseButtons.Left Then
				If Not Me.dayOwner Is Nothing AndAlso Me.dayOwner.Locked Then
					Return
				End If

				Me.DayView.InPlaceApptEditManager.EndCurrentEdit(True)
				' For a day whose Date is D, the dialog gets D to D plus 30 minutes, True, and
				' this column's owner.
				Me.DayView.CalendarInfo.DisplayAppointmentDialog(Me.DayView.VisibleDays(Me.VisibleDayIndex).Date, Me.DayView.VisibleDays(Me.VisibleDayIndex).Date.AddMinutes(30), True, Me.dayOwner)
			End If
		End Sub

		Protected Overrides Function OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As Infragistics.Win.UIElement) As Boolean

			' The base handler runs first and its result is returned unchanged. This override only
			' records the button.
			Dim baseRet As Boolean = MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)
			Me.lastMouseDownButton = e.Button
			Return baseRet
		End Function

		#End Region ' Base class overrides

		#Region "Methods"

        '''<exclude/>
        Friend Sub Initialize(ByVal visibleDayIndex As Integer, ByVal owner As Owner, ByVal isFirstVisibleDay As Boolean, ByVal isLastVisibleDay As Boolean)
			' Resets a reused element with the same steps as the constructor, so its flags, index,
			' owner and PrimaryContext match its new column before layout assigns Rect.
			Me.isFirstVisibleDay = isFirstVisibleDay
			Me.isLastVisibleDay = isLastVisibleDay
			Me.dayIndex = visibleDayIndex

			Me.PrimaryContext = Me.DayView.VisibleDays(visibleDayIndex)

			Me.dayOwner = owner
		End Sub

		#End Region ' Methods
	End Class
End Namespace
