' Designer for the panel inside an expandable groupbox. It accepts only an UltraExpandableGroupBox
' as parent and removes the move and sizing handles, so the panel cannot be dragged or resized in
' the designer.
Imports Infragistics.Win
Imports All = System.Windows.Forms.Design.SelectionRules
Imports System.Windows.Forms.Design
Imports Infragistics.Win.Misc


Namespace Infragistics.Win.Misc.Design
	''' <summary>
	''' Designer of the expandable groupbox panel
	''' </summary>
	Public Class UltraExpandableGroupBoxPanelDesigner
		Inherits UltraParentControlDesigner

		Public Overrides Function CanBeParentedTo(ByVal parentDesigner As System.ComponentModel.Design.IDesigner) As Boolean
			If parentDesigner Is Nothing OrElse Not TypeOf parentDesigner.Component Is UltraExpandableGroupBox Then
				Return False
			Else
				Return True
			End If
		End Function

		Public Overrides ReadOnly Property SelectionRules() As System.Windows.Forms.Design.SelectionRules
			Get
				' Not binds tighter than And, so this clears the AllSizeable and Moveable bits and
				' keeps the rest of the base rules, such as Visible.
				Return MyBase.SelectionRules And Not All.AllSizeable And Not All.Moveable
			End Get
		End Property
	End Class
End Namespace
