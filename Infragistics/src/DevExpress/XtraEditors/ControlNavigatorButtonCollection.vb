Imports System.Windows.Forms

Namespace DevExpress.XtraEditors
	''' <summary>
	''' The button helpers used by ControlNavigator.
	''' </summary>
	Public Class ControlNavigatorButtonCollection
		Inherits NavigatorButtonCollectionBase
		''' <summary>
		''' The buttons argument goes unchanged to the base constructor, and this class keeps no
		''' state of its own.
		''' </summary>
		Public Sub New(ByVal buttons As NavigatorButtonsBase)
			MyBase.New(buttons)
		End Sub
		''' <summary>
		''' Collection order follows these calls: the navigation buttons first, then Add, Remove,
		''' Edit, EndEdit and CancelEdit.
		''' </summary>
		Protected Overrides Sub CreateButtons(ByVal buttons As NavigatorButtonsBase)
			' Each helper is built around the same buttons argument, so all eleven share one set;
			' moving any of these lines moves that helper's place in the collection.
			AddButton(New NavigatorButtons.ControlNavigatorFirstButtonHelper(buttons))
			AddButton(New NavigatorButtons.ControlNavigatorPrevPageButtonHelper(buttons))
			AddButton(New NavigatorButtons.ControlNavigatorPrevButtonHelper(buttons))
			AddButton(New NavigatorButtons.ControlNavigatorNextButtonHelper(buttons))
			AddButton(New NavigatorButtons.ControlNavigatorNextPageButtonHelper(buttons))
			AddButton(New NavigatorButtons.ControlNavigatorLastButtonHelper(buttons))
            ' These editing helpers follow the six navigation helpers, so each one's position in
            ' the collection depends on how many are added above it.
            AddButton(New NavigatorButtons.ControlNavigatorAddButtonHelper(buttons))
            AddButton(New NavigatorButtons.ControlNavigatorRemoveButtonHelper(buttons))
            AddButton(New NavigatorButtons.ControlNavigatorEditButtonHelper(buttons))
            AddButton(New NavigatorButtons.ControlNavigatorEndEditButtonHelper(buttons))
            AddButton(New NavigatorButtons.ControlNavigatorCancelEditButtonHelper(buttons))
		End Sub
	End Class
End Namespace
