' Shows a control-container tool as a popup menu item that draws no border. It keeps the menu item
' as its primary context and reports zero border sides with no border style.
#Region "Infragistics Namespace Imports"

Imports Infragistics


#End Region

Namespace Infragistics.Win.UltraWinToolbars

	Public Class ControlContainerToolMenuItemUIElement
		Inherits Infragistics.Win.UltraWinToolbars.PopupMenuItemUIElement

#Region "ControlContainerToolMenuItemUIElement"

		Friend Sub New(ByVal parent As UIElement, ByVal menuItem As Infragistics.Win.UltraWinToolbars.MenuItemBase)
			MyBase.New(parent, menuItem)

			Me.PrimaryContext = menuItem
		End Sub

#End Region 'ControlContainerToolMenuItemUIElement

#Region "BorderSides"

		Public Overrides ReadOnly Property BorderSides() As System.Windows.Forms.Border3DSide
			Get
				' Casting zero to the Border3DSide flags enum selects no sides.
				Return CType(0, System.Windows.Forms.Border3DSide)
			End Get
		End Property


#End Region 'BorderSides

#Region "BorderStyle"

		Public Overrides ReadOnly Property BorderStyle() As Infragistics.Win.UIElementBorderStyle
			Get
				Return Infragistics.Win.UIElementBorderStyle.None
			End Get
		End Property


#End Region 'BorderStyle

#Region "IsAdjacentToolRecentlyUsed"

		''' <summary>
		''' Returns False for either search direction.
		''' </summary>
		Private Function IsAdjacentToolRecentlyUsed(ByVal searchBackwards As Boolean) As Boolean
			Return False
		End Function

#End Region 'IsAdjacentToolRecentlyUsed

	End Class

End Namespace
