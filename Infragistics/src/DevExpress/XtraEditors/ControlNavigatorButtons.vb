Imports System.ComponentModel
Imports System.Windows.Forms

Namespace DevExpress.XtraEditors
	''' <summary>
	''' Lets the property grid expand Buttons into the individual buttons.
	''' </summary>
	<TypeConverter("System.ComponentModel.ExpandableObjectConverter, System")> _
	Public Class ControlNavigatorButtons
		Inherits NavigatorButtonsBase
		Public Sub New(ByVal owner As INavigatorOwner)
			MyBase.New(owner)
		End Sub
		<Browsable(False)> _
		Public ReadOnly Property Control() As INavigatableControl
			Get
				' This is Nothing unless the owner implements IGetNavigatableControl, as
				' ControlNavigator does.
				If TypeOf Owner Is IGetNavigatableControl Then
					Return (CType(Owner, IGetNavigatableControl).Control)
				End If
				Return Nothing
			End Get
		End Property
		''' <summary>
		''' Supplies the control-specific helpers instead of the base set.
		''' </summary>
		Protected Overrides Function CreateNavigatorButtonCollection() As NavigatorButtonCollectionBase
			Return New ControlNavigatorButtonCollection(Me)
		End Function
		''' <summary>
		''' The designer finds ShouldSerializeXxx methods by name, even when they are private, to
		''' decide whether the matching property is written to designer code. Each one defers to its
		''' own button's ShouldSerialize.
		''' </summary>
		Private Function ShouldSerializeFirst() As Boolean
			Return First.ShouldSerialize
		End Function
		''' <summary>
		''' Gets the button used to set the current record to the first record in a data source.
		''' 
		''' </summary>
		''' <returns>
		''' A NavigatorButton object that represents the associated button.
    '''  
		''' </returns>
		<Description("Gets the button used to set the current record to the first record in a data source."), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
		Public ReadOnly Property First() As NavigatorButton
			Get
				' Each button property looks its button up by type. The buttons that exist are the
				' ones created in ControlNavigatorButtonCollection.CreateButtons.
				Return ButtonByButtonType(NavigatorButtonType.First)
			End Get
		End Property
		Private Function ShouldSerializePrevPage() As Boolean
			Return PrevPage.ShouldSerialize
		End Function
		''' <summary>
		''' Gets the button used to decrement the current record position in a data
		'''         source by the number of visible records.
		''' 
		''' </summary>
		''' <returns>
		''' A NavigatorButton object that represents the associated button.
    '''  
		''' </returns>
		<Description("Gets the button used to decrement the current record position in a data source by the number of visible records."), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
		Public ReadOnly Property PrevPage() As NavigatorButton
			Get
				Return ButtonByButtonType(NavigatorButtonType.PrevPage)
			End Get
		End Property
		Private Function ShouldSerializePrev() As Boolean
			Return Prev.ShouldSerialize
		End Function
		''' <summary>
		''' Gets the button used to set the current record as the data source's previous record.
		''' 
		''' </summary>
		''' <returns>
		''' A NavigatorButton object that represents the associated button.
    '''  
		''' </returns>
		<Description("Gets the button used to set the current record as the data source's previous record."), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
		Public ReadOnly Property Prev() As NavigatorButton
			Get
				Return ButtonByButtonType(NavigatorButtonType.Prev)
			End Get
		End Property
		Private Function ShouldSerializeNext() As Boolean
			' The brackets are required because Next is a Visual Basic keyword.
			Return [Next].ShouldSerialize
		End Function
		''' <summary>
		''' Gets the button used to set the current record to the next record in a data
		'''         source.
		''' 
		''' </summary>
		''' <returns>
		''' A NavigatorButton object that represents the associated button.
    '''  
		''' </returns>
		<Description("Gets the button used to set the current record to the next record in a data source."), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
		Public ReadOnly Property [Next]() As NavigatorButton
			Get
				Return ButtonByButtonType(NavigatorButtonType.Next)
			End Get
		End Property
		Private Function ShouldSerializeNextPage() As Boolean
			Return NextPage.ShouldSerialize
		End Function
		''' <summary>
		''' Gets the button used to increment the current record position in a data source
		'''         by the number of visible records.
		''' 
		''' </summary>
		''' <returns>
		''' A NavigatorButton object that represents the associated button.
    '''  
		''' </returns>
		<Description("Gets the button used to increment the current record position in a data source by the number of visible records."), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
		Public ReadOnly Property NextPage() As NavigatorButton
			Get
				Return ButtonByButtonType(NavigatorButtonType.NextPage)
			End Get
		End Property
		Private Function ShouldSerializeLast() As Boolean
			Return Last.ShouldSerialize
		End Function
		''' <summary>
		''' Gets the button used to set the current record to the last record in a data
		'''         source.
		''' 
		''' </summary>
		''' <returns>
		''' A NavigatorButton object that represents the associated button.
    '''  
		''' </returns>
		<Description("Gets the button used to set the current record to the last record in a data source."), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
		Public ReadOnly Property Last() As NavigatorButton
			Get
				Return ButtonByButtonType(NavigatorButtonType.Last)
			End Get
		End Property
		Private Function ShouldSerializeAppend() As Boolean
			Return Append.ShouldSerialize
		End Function
		''' <summary>
		''' Gets the button used to append a new record.
		''' 
		''' </summary>
		''' <returns>
		''' A NavigatorButton object that represents the associated button.
    '''  
		''' </returns>
		<Description("Gets the button used to append a new record."), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
		Public ReadOnly Property Append() As NavigatorButton
			Get
				Return ButtonByButtonType(NavigatorButtonType.Append)
			End Get
		End Property
		Private Function ShouldSerializeRemove() As Boolean
			Return Remove.ShouldSerialize
		End Function
		''' <summary>
		''' Gets the button used to delete the current record.
		''' 
		''' </summary>
		''' <returns>
		''' A NavigatorButton object that represents the associated button.
    '''  
		''' </returns>
		<Description("Gets the button used to delete the current record."), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
		Public ReadOnly Property Remove() As NavigatorButton
			Get
				Return ButtonByButtonType(NavigatorButtonType.Remove)
			End Get
		End Property
		Private Function ShouldSerializeEdit() As Boolean
			Return Edit.ShouldSerialize
		End Function
		''' <summary>
		'  Gets the button used to set the dataset to the edit state.
		''' </summary>
		''' <returns>
		''' A NavigatorButton object that represents the associated button.
    '''  
		''' </returns>
		<Description("Gets the button used to set the dataset to the edit state."), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
		Public ReadOnly Property Edit() As NavigatorButton
			Get
				Return ButtonByButtonType(NavigatorButtonType.Edit)
			End Get
		End Property
		Private Function ShouldSerializeEndEdit() As Boolean
			Return EndEdit.ShouldSerialize
		End Function
		''' <summary>
		''' Gets the button used to post the edited record value to the associated data
		'''         source.
		''' 
		''' </summary>
		''' <returns>
		''' A NavigatorButton object that represents the associated button.
    '''  
		''' </returns>
		<Description("Gets the button used to post the edited record value to the associated data source."), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
		Public ReadOnly Property EndEdit() As NavigatorButton
			Get
				Return ButtonByButtonType(NavigatorButtonType.EndEdit)
			End Get
		End Property
		Private Function ShouldSerializeCancelEdit() As Boolean
			Return CancelEdit.ShouldSerialize
		End Function
		''' <summary>
		''' Gets the button used to cancel editing the current record.
		''' 
		''' </summary>
		''' <returns>
		''' A NavigatorButton object that represents the associated button.
    '''  
		''' </returns>
		<Description("Gets the button used to cancel editing the current record."), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
		Public ReadOnly Property CancelEdit() As NavigatorButton
			Get
				Return ButtonByButtonType(NavigatorButtonType.CancelEdit)
			End Get
		End Property
	End Class
End Namespace
