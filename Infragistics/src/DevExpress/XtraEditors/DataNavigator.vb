' Links a navigator to an IList or IListSource data source by getting a CurrencyManager from the
' control's BindingContext for the current DataSource and DataMember pair. Setting DataSource,
' setting DataMember and changing the binding context all lead into UpdateCurrencyManager, which
' swaps the manager and asks for a new layout. The navigator listens to the manager's ItemChanged
' and PositionChanged events and, when the source is itself an IBindingList, to its ListChanged
' event; each of these refreshes the button states. Record count and the one-based current index
' are read from the manager and fall back to zero when none is bound.
Imports System.Collections
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing
Imports Garviria.Utils

Namespace DevExpress.XtraEditors

	'
	' Summary:
	'     A specialized Navigator that extends your application's functionality by providing
	'     the ability to navigate and manipulate data sources.
	<ToolboxItem(True)> _
	Public Class DataNavigator
		Inherits NavigatorBase
		Implements IDataNavigatorOwner
#Region "Fields"
		' Summary:
		'     The data source for this DataNavigator.
		Private _dataSource As Object = Nothing
		' Summary:
		'     The String that identifies the DataMember.
		Private _dataMember As String = String.Empty
		' Summary:
		'     The CurrencyManager of this DataNavigator.
		Private _currencyManager As CurrencyManager = Nothing
		''' <summary>
		''' Initializes a new instance of the <see cref="DataNavigator"/> class.
		''' </summary>
		Public Sub New()
		End Sub
		''' <summary>
		''' The ListChanged handler is attached to the data source rather than the manager, so it
		''' must be removed here separately from the manager's handlers.
		''' </summary>
		Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing Then
				' Going through the property setter unhooks the manager's events and also tells
				' the buttons that the manager is gone.
				CurrencyManager = Nothing
				If GetBindingList(DataSource) IsNot Nothing Then
					RemoveHandler GetBindingList(DataSource).ListChanged, AddressOf OnBindingList_ListChanged
				End If
			End If
			MyBase.Dispose(disposing)
		End Sub
#End Region
		' Summary:
		'     Gets the data navigator's buttons.
		'
		' Returns:
		'     A DataNavigatorButtons object that represents the DataNavigator's buttons.
		<Description("Gets the data navigator's buttons."), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
		Public Shadows ReadOnly Property Buttons() As DataNavigatorButtons
			Get
				Return TryCast(ButtonsCore, DataNavigatorButtons)
			End Get
		End Property
		''' <summary>
		'  Gets or sets a data source for the <see cref="DataNavigator"/> control.
		''' </summary>
		''' <value>The data source.</value>
		<TypeConverter("System.Windows.Forms.Design.DataSourceConverter, System.Design"), DefaultValue(CStr(Nothing)), Description("Gets or sets a data source for the DataNavigator control.")> _
		Public Property DataSource() As Object
			Get
				Return _dataSource
			End Get
			Set(ByVal value As Object)
				' A reference check runs first, then Equals, so an equal but distinct object does
				' not cause a rebind.
				If value Is Me.DataSource Then
					Return
				End If
				If value IsNot Nothing AndAlso Me.DataSource IsNot Nothing AndAlso Me.DataSource.Equals(value) Then
					Return
				End If
				' An unsupported type is ignored without any error, and the previous source stays
				' bound.
				If IsValidDataSource(value) Then
					' This must run before _dataSource is replaced, because InitBindingList reads
					' Me.DataSource to unhook the old list before hooking the new one.
					InitDataSource(value)
					_dataSource = value
					UpdateCurrencyManager()
				End If
			End Set
		End Property
		''' <summary>
		'  Gets or sets the data source member whose data is manipulated by the DataNavigator control.
		''' </summary>
		''' <value>The name of a DataMember.</value>
		<Editor("System.Windows.Forms.Design.DataMemberListEditor, System.Design", GetType(System.Drawing.Design.UITypeEditor)), DefaultValue(""), Description("Gets or sets the data source member whose data is manipulated by the DataNavigator control.")> _
		Public Property DataMember() As String
			Get
				Return _dataMember
			End Get
			Set(ByVal value As String)
				If Me.DataMember = value Then
					Return
				End If
				_dataMember = value
				' BindingContext gives back a manager per source and member pair, so a new member
				' needs a new lookup.
				UpdateCurrencyManager()
			End Set
		End Property
		Protected Overrides Function CreateButtons() As NavigatorButtonsBase
			Return New DataNavigatorButtons(Me)
		End Function
		Protected Overrides ReadOnly Property RecordCount() As Integer
			Get
				If CurrencyManager Is Nothing Then
					Return 0
				End If
				Return CurrencyManager.Count
			End Get
		End Property
		Protected Overrides ReadOnly Property CurrentRecordIndex() As Integer
			Get
				If CurrencyManager Is Nothing OrElse RecordCount <= 0 Then
					Return 0
				End If
				' Position is zero-based. For example, Position 2 in 5 records shows as 3, and an
				' empty list shows 0 through the guard above.
				Return CurrencyManager.Position + 1
			End Get
		End Property
		Protected Property CurrencyManager() As CurrencyManager
			Get
				Return Me._currencyManager
			End Get
			Set(ByVal value As CurrencyManager)
				If Me.CurrencyManager Is value Then
					Return
				End If
				' The old manager is unhooked first so that a replaced manager can no longer
				' refresh the buttons.
				If Me.CurrencyManager IsNot Nothing Then
					RemoveHandler Me.CurrencyManager.ItemChanged, AddressOf CurrencyManagerItemChanged
					RemoveHandler Me.CurrencyManager.PositionChanged, AddressOf CurrencyManagerPositionChanged
				End If
				_currencyManager = value
				If value IsNot Nothing Then
					AddHandler value.ItemChanged, AddressOf CurrencyManagerItemChanged
					AddHandler value.PositionChanged, AddressOf CurrencyManagerPositionChanged
				End If
				' This also runs when the new value is Nothing, so the buttons see that they have
				' been unbound.
				Buttons.CurrencyManagerChanged()
			End Set
		End Property
		Protected Overrides Sub OnBindingContextChanged(ByVal e As EventArgs)
			' The manager comes from BindingContext, so it is looked up again before the base
			' class raises the event.
			UpdateCurrencyManager()
			MyBase.OnBindingContextChanged(e)
		End Sub
		Private ReadOnly Property IDataNavigatorOwner_CurrencyManager() As CurrencyManager Implements IDataNavigatorOwner.CurrencyManager
			Get
				Return Me.CurrencyManager
			End Get
		End Property
		Private Sub CurrencyManagerItemChanged(ByVal sender As Object, ByVal e As ItemChangedEventArgs)
			Buttons.UpdateButtonsState()
		End Sub
		Private Sub CurrencyManagerPositionChanged(ByVal sender As Object, ByVal e As EventArgs)
			Buttons.UpdateButtonsState()
		End Sub
		Private Function IsValidDataSource(ByVal dataSource As Object) As Boolean
			' Nothing is accepted so that assigning it clears the binding.
			If dataSource Is Nothing Then
				Return True
			End If
			If TypeOf dataSource Is IList Then
				Return True
			End If
			If TypeOf dataSource Is IListSource Then
				Return True
			End If
			Return False
		End Function
		Private Sub UpdateCurrencyManager()
			If DataSource IsNot Nothing AndAlso BindingContext IsNot Nothing Then
				' TryCast gives Nothing when the context returns a PropertyManager instead, which
				' leaves the navigator unbound.
				CurrencyManager = TryCast(BindingContext(Me.DataSource, Me.DataMember), CurrencyManager)
			Else
				' Without a source or a binding context there is nothing to navigate, so the
				' record count drops to zero.
				CurrencyManager = Nothing
			End If
			LayoutChanged()
		End Sub
		Private Sub InitDataSource(ByVal dataSource As Object)
			InitBindingList(dataSource)
		End Sub
		Private Sub InitBindingList(ByVal dataSource As Object)
			If GetBindingList(Me.DataSource) IsNot Nothing Then
				RemoveHandler GetBindingList(Me.DataSource).ListChanged, AddressOf OnBindingList_ListChanged
			End If
			If GetBindingList(dataSource) IsNot Nothing Then
				AddHandler GetBindingList(dataSource).ListChanged, AddressOf OnBindingList_ListChanged
			End If
		End Sub
		Private Function GetBindingList(ByVal dataSource As Object) As IBindingList
			' Only a source that is directly an IBindingList is watched; an IListSource is not
			' unwrapped here.
			If dataSource Is Nothing OrElse (Not TypeOf dataSource Is IBindingList) Then
				Return Nothing
			End If
			Return TryCast(dataSource, IBindingList)
		End Function
		Private Sub OnBindingList_ListChanged(ByVal sender As Object, ByVal e As ListChangedEventArgs)
			Buttons.UpdateButtonsState()
		End Sub
	End Class
End Namespace
