' Design-time support for the plain and the expandable groupbox. The groupbox designer places new
' children at the display rectangle's corner and cuts the header and content border out of the
' clip before adornments paint. The expandable designer accepts only its inner panel as a child
' and limits resize handles while collapsed. It hooks component removal in Initialize so its own
' panel cannot be deleted, and Dispose removes that stored handler.
Imports Infragistics.Win
Imports System.ComponentModel.Design
Imports System.Windows.Forms.Design
Imports System.Drawing

Namespace Infragistics.Win.Misc.Design

	Public Class UltraGroupBoxDesigner
		Inherits UltraParentControlDesigner

		Protected Overrides ReadOnly Property DefaultControlLocation() As Point
			Get
				Dim uggb As UltraGroupBox = TryCast(Me.Control, UltraGroupBox)
				' Non-groupbox controls keep the base placement; groupboxes use the
				' DisplayRectangle's top-left corner.
				If uggb Is Nothing Then
					Return MyBase.DefaultControlLocation
				End If

				Return uggb.DisplayRectangle.Location
			End Get
		End Property


		' Excludes the header and the content area's border from the clipping
		' region so the designer's selection adorners painted on top of them
		' are not obscured.
		'
		Protected Overrides Sub OnPaintAdornments(ByVal pe As System.Windows.Forms.PaintEventArgs)
			Dim uggb As UltraGroupBox = TryCast(Me.Control, UltraGroupBox)

			' If any link of the element chain is missing, the clip is left as it is and only the
			' base adornments run.
			If Not uggb Is Nothing AndAlso Not uggb.UIElement Is Nothing AndAlso Not uggb.UIElement.Header Is Nothing Then
				Dim headerElem As GroupBoxHeaderUIElement = uggb.UIElement.Header
				Using oldRegion As Region = pe.Graphics.Clip
					oldRegion.Exclude(headerElem.Rect)

					' Exclude the content area border element's region from the clipping region so the 
					' designer adorners are not obscured when the control is in 'selected' state.
					'
					If Not uggb.UIElement.ContentArea Is Nothing AndAlso Not uggb.UIElement.ContentArea.BorderElem Is Nothing Then
						Using borderRegion As Region = uggb.UIElement.ContentArea.BorderElem.Region
							' Subtracting the display rectangle leaves just the border ring. For
							' example, a border region of 0,0,200,100 minus a display rectangle of
							' 5,20,190,75 leaves only the frame strips, so the child area stays in
							' the clip.
							borderRegion.Exclude(uggb.DisplayRectangle)
							oldRegion.Exclude(borderRegion)
						End Using
					End If

					' The clip is assigned back before the base call, so MyBase.OnPaintAdornments
					' draws with the header and border excluded.
					pe.Graphics.Clip = oldRegion
				End Using
			End If

			MyBase.OnPaintAdornments(pe)
		End Sub

	End Class


	Public Class UltraExpandableGroupBoxDesigner
		Inherits UltraGroupBoxDesigner

		Public Overrides Function CanParent(ByVal control As System.Windows.Forms.Control) As Boolean
			Return TypeOf control Is UltraExpandableGroupBoxPanel
		End Function

		Protected Overrides ReadOnly Property DefaultControlLocation() As System.Drawing.Point
			Get
				Dim uggb As UltraExpandableGroupBox = TryCast(Me.Control, UltraExpandableGroupBox)
				If uggb Is Nothing OrElse uggb.Panel Is Nothing Then
					Return MyBase.DefaultControlLocation
				End If

				Return uggb.Panel.DisplayRectangle.Location
			End Get
		End Property

		Public Overrides Sub Initialize(ByVal component As System.ComponentModel.IComponent)
			Me.componentChangeService = TryCast(component.Site.GetService(GetType(IComponentChangeService)), IComponentChangeService)
			' Without the change service, the method returns before MyBase.Initialize, so neither
			' the removal hook nor the base setup happens.
			If Me.componentChangeService Is Nothing Then
				Return
			End If

			componentRemovingHandler = New System.ComponentModel.Design.ComponentEventHandler(AddressOf Me.OnComponentRemoving)
			AddHandler Me.componentChangeService.ComponentRemoving, Me.componentRemovingHandler

			MyBase.Initialize(component)
		End Sub

		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing AndAlso Not Me.componentChangeService Is Nothing AndAlso Not Me.componentRemovingHandler Is Nothing Then
				RemoveHandler Me.componentChangeService.ComponentRemoving, Me.componentRemovingHandler
			End If

			MyBase.Dispose(disposing)
		End Sub

		Public Overrides ReadOnly Property SelectionRules() As System.Windows.Forms.Design.SelectionRules
			Get
				Dim ueb As UltraExpandableGroupBox = TryCast(Me.Control, UltraExpandableGroupBox)
				If ueb Is Nothing OrElse ueb.Expanded Then
					Return MyBase.SelectionRules
				End If

				Dim selectionRuleValue As System.Windows.Forms.Design.SelectionRules = System.Windows.Forms.Design.SelectionRules.Moveable Or System.Windows.Forms.Design.SelectionRules.Visible

				' While collapsed, only the two edges matching the header direction get handles.
				' With a horizontal header the result is Moveable, Visible, LeftSizeable and
				' RightSizeable, so only the width can be dragged.
				If ueb.HeaderIsHorizontal Then
					selectionRuleValue = selectionRuleValue Or System.Windows.Forms.Design.SelectionRules.LeftSizeable Or System.Windows.Forms.Design.SelectionRules.RightSizeable
				Else
					selectionRuleValue = selectionRuleValue Or System.Windows.Forms.Design.SelectionRules.TopSizeable Or System.Windows.Forms.Design.SelectionRules.BottomSizeable
				End If

				Return selectionRuleValue
			End Get

		End Property

		Private Sub OnComponentRemoving(ByVal sender As Object, ByVal e As System.ComponentModel.Design.ComponentEventArgs)
			If Not TypeOf e.Component Is UltraExpandableGroupBoxPanel Then
				Return
			End If

			' Removals during the groupbox's own disposal pass through, so tearing down the
			' groupbox is not blocked.
			If Me.Control Is Nothing OrElse Me.Control.IsDisposed OrElse Me.Control.Disposing Then
				Return
			End If

			' Throwing from the ComponentRemoving handler keeps the groupbox's own panel from
			' being deleted by itself.
			If e.Component Is CType(Me.Control, UltraExpandableGroupBox).Panel Then
				Throw New System.Exception(SR.GetString("LE_UltraExpandableGroupBox_1"))
			End If
		End Sub

		Private componentChangeService As System.ComponentModel.Design.IComponentChangeService = Nothing
		Private componentRemovingHandler As System.ComponentModel.Design.ComponentEventHandler = Nothing

	End Class

End Namespace
