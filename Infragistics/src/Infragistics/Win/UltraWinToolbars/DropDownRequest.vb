Imports System.Drawing
Imports System.Windows.Forms

Namespace Infragistics.Win.UltraWinToolbars

	''' <summary>
	''' Carries the arguments of one drop-down request as a single object. The constructor copies
	''' them unchanged, with no validation.
	''' </summary>
	Friend Class DropDownRequest
		''' <summary>
		''' Every field is Friend and writable, so code in the same assembly can change a request
		''' after it is built.
		''' </summary>
		Friend menuAgent As MenuAgentBase
		Friend owningControl As Control
		''' <summary>
		''' Point and Rectangle are structures, so this field and exclusionRect hold copies that
		''' later changes to the caller's values do not reach.
		''' </summary>
		Friend point As Point
		Friend exclusionRect As Rectangle
		Friend dropDownPosition As DropDownPosition
		Friend closeIfAlreadyOpen As Boolean
		Friend alignRight As Boolean
		Friend autocloseDropdown As Boolean

		Friend Sub New(ByVal menuAgent As MenuAgentBase, _
					   ByVal owningControl As Control, _
					   ByVal point As Point, _
					   ByVal exclusionRect As Rectangle, _
					   ByVal dropDownPosition As DropDownPosition, _
					   ByVal closeIfAlreadyOpen As Boolean, _
					   ByVal alignRight As Boolean, _
					   ByVal autocloseDropdown As Boolean)

			' Each parameter has its field's name, so Me is required; without it the parameter
			' would be assigned to itself and the field would keep its default.
			Me.menuAgent = menuAgent
			Me.owningControl = owningControl
			Me.point = point
			Me.exclusionRect = exclusionRect
			Me.dropDownPosition = dropDownPosition
			Me.closeIfAlreadyOpen = closeIfAlreadyOpen
			Me.alignRight = alignRight
			Me.autocloseDropdown = autocloseDropdown
		End Sub

	End Class

End Namespace
