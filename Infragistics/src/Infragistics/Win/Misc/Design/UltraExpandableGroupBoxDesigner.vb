Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Windows.Forms.Design

Namespace Infragistics.Win.Misc.Design

#Region "UltraExpandableGroupBoxDesigner class"

	''' <summary>
	''' Control designer for the <see cref="UltraExpandableGroupBox"/>
	''' </summary>
	''' <remarks>
	''' <p class="body">This class provides design time capabilities for the <b>UltraExpandableGroupBox</b> control including:
	''' <UL>
	''' <LI>Default action toggles <see cref="UltraExpandableGroupBox.Expanded"/></LI>
	''' </UL>
	''' </p>
	''' </remarks>
	Public Class UltraExpandableGroupBoxDesigner
		Inherits GroupBoxDesigner

#Region "Constructor"


		''' <summary>
		''' Initializes a new instance of <see cref="UltraExpandableGroupBoxDesigner"/> class.
		''' </summary>
		Public Sub New()
			' Set before Initialize runs, so it is in place when the base designer attaches to the
			' control.
			Me.GlyphSelectActionList = Win.Misc.GlyphSelectActionList.CompoundGlyph
		End Sub

#End Region

#Region "Base Class Overrides"

#Region "Initialize"

		Public Overrides Sub Initialize(ByVal control As IComponent)
			' There is no extra setup. The base GroupBoxDesigner does all of the work.
			MyBase.Initialize(control)
		End Sub

#End Region

#End Region

#Region "Methods"

#Region "DefaultActionToggleExpanded"
		''' <summary>
		''' Toggles through the Expanded setter, so an ExpandedStateChanging handler can still
		''' cancel it.
		''' </summary>
		Friend Sub DefaultActionToggleExpanded()
			If Me.Control IsNot Nothing Then

				' Does nothing when the designed component is not an UltraExpandableGroupBox.
				Dim expandableGroupBoxContainer = TryCast(Me.Control, UltraExpandableGroupBox)

				If expandableGroupBoxContainer IsNot Nothing Then
					expandableGroupBoxContainer.Expanded = Not expandableGroupBoxContainer.Expanded
				End If
			End If
		End Sub
#End Region

#End Region


	End Class
#End Region
End Namespace
