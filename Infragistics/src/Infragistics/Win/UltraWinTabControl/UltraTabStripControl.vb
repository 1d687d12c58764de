' Binds a tab strip's tabs to a list that the control's BindingContext supplies for a data source
' and member, and keeps tabs, list objects and the current position in step. Setting DataSource or
' DataMember goes through SetDataBinding, which unwires the old manager and fetches a new one.
' OnListManagerSet then clears the tab data, may drill into a list-valued property, wires list and
' currency events, and resolves descriptors for the key, text, tooltip and sort members. List
' changes raise a version counter, and SyncListObjects later re-matches tabs to list objects,
' resetting tab order when they diverge. Position flows both ways between the manager and the
' selected tab, with _inPositionChanged stopping the round trip.
#Region "Using directives"

Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.IO

Imports Infragistics.Shared

#End Region ' Using directives

Namespace Infragistics.Win.UltraWinTabControl

	''' <summary>
	''' This control represents a tab strip whose tabs can be bound to a data source.
	''' </summary>
	<ToolboxBitmapAttribute(GetType(UltraTabStripControl))> _
	Public Class UltraTabStripControl
		Inherits UltraTabControlBase

		Implements IUltraLicensedComponent


		#Region "Private Members"

		''' <summary>
		''' Result of license validation in the constructor; disposed and cleared in Dispose.
		''' </summary>
		Private _license As UltraLicense = Nothing

		Private _dataSource As Object = Nothing
		Private _dataMember As String = String.Empty
		''' <summary>
		''' Member names are stored as the text after the last dot (see StripMember), and never as
		''' Nothing through their property setters.
		''' </summary>
		Private _tabKeyMember As String = String.Empty
		Private _tabTextMember As String = String.Empty
		Private _toolTipTextMember As String = String.Empty
		Private _sortMember As String = String.Empty

		''' <summary>
		''' Re-entrancy guard: a SetDataBinding call made while another is running stores the source
		''' and member and returns without rebinding.
		''' </summary>
		Private inSetDataBinding As Boolean = False
		''' <summary>
		''' True while SyncSelectedTabWithPosition changes the selection, so
		''' SyncPositionWithSelectedTab does not push that change back into the manager's position.
		''' </summary>
		Private _inPositionChanged As Boolean = False

		''' <summary>
		''' Raised when the sort direction, the sort member or the list manager changes, or when tab
		''' order is reset while a sort descriptor exists; it only increases here.
		''' </summary>
		Private _sortVersion As Int32 = 0
		''' <summary>
		''' Raised on list adds, moves, deletes, resets and whole-list item changes. SyncListObjects
		''' works only when the synched copy differs, then copies this value. For example, after two
		''' ItemAdded events the version is 3 while the synched value is 1, and a single sync brings
		''' the synched value to 3.
		''' </summary>
		Private _listObjectVersion As Int32 = 1
		Private _listObjectVersionSynched As Int32 = 1
		Private inSyncListObjects As Boolean = False

		''' <summary>
		''' May be any BindingManagerBase; List and BindingList return Nothing unless it is a
		''' CurrencyManager.
		''' </summary>
		Private bindingManager As BindingManagerBase = Nothing

		''' <summary>
		''' Resolved from the member names by InitializePropertyDescriptors; each stays Nothing when
		''' its name matches no item property.
		''' </summary>
		Private _tabKeyMemberDescriptor As PropertyDescriptor = Nothing
		Private _tabTextMemberDescriptor As PropertyDescriptor = Nothing
		Private _toolTipTextMemberDescriptor As PropertyDescriptor = Nothing
		Private _sortMemberDescriptor As PropertyDescriptor = Nothing

		Private _sortDirection As SortDirection = Global.Infragistics.Win.UltraWinTabControl.SortDirection.Ascending

		''' <summary>
		''' Only this tab keeps the add-row flag; InternalSetLastAddedTab clears the flag on the
		''' previous holder.
		''' </summary>
		Private lastAddedTab As UltraTab = Nothing

		#End Region ' Private Members


		#Region "ValuePropertyDescriptor class (Private)"

		''' <summary>
		''' Item property descriptor built through GetItemPropertiesCreator. Writing a value
		''' replaces the whole list entry at the tab's ListIndex rather than a property of that
		''' entry.
		''' </summary>
		Private Class ValuePropertyDescriptor
			Inherits ValuePropertyDescriptorBase

			Private tabStripControl As UltraTabStripControl = Nothing

			Friend Sub New(ByVal propertyType As Type, ByVal tabStripControl As UltraTabStripControl, ByVal name As String)
				MyBase.New(propertyType, name)
				Me.tabStripControl = tabStripControl
			End Sub

			Public Overrides ReadOnly Property IsReadOnly() As Boolean
				Get
					Return False
				End Get
			End Property

			Public Overrides Sub SetValue(ByVal tab As Object, ByVal value As Object)
				Dim tabItem As UltraTab = TryCast(tab, UltraTab)
				' Objects that are not tabs are ignored, and nothing happens while the control has
				' no CurrencyManager list.
				If Not (tabItem Is Nothing) AndAlso Not (Me.tabStripControl.List Is Nothing) Then
					Me.tabStripControl.List(tabItem.ListIndex) = value
					' Reads the entry back after the assignment so the tab holds what the list
					' actually stored at that index.
					tabItem.InternalSetListObject(Me.tabStripControl.List(tabItem.ListIndex))
				End If
			End Sub
		End Class
		#End Region ' ValuePropertyDescriptor class (Private)

		#Region "Constructor"
		''' <summary>
		''' Constructor for the UltraTabStripControl
		''' </summary>
		Public Sub New()
			MyBase.New()

			Try
				' If validation throws FileNotFoundException, the control is still built and
				' _license stays Nothing.
				Me._license = TryCast(LicenseManager.Validate(GetType(UltraTabStripControl), Me), UltraLicense)
			Catch exc As FileNotFoundException
			End Try
		End Sub
		#End Region ' Constructor

		#Region "License Stuff"

		#Region "About editor"
		''' <summary>
		''' Design-only property with no value; its Editor attribute supplies the dialog shown in
		''' the property grid.
		''' </summary>
		<Editor(GetType(AboutDialogEditor), GetType(UITypeEditor)), LocalizedDescription("LD_UltraTabStripControl_P_About"), EditorBrowsable(EditorBrowsableState.Never), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), ParenthesizePropertyName(True), DesignOnly(True), LocalizedCategory("LC_Design")> _
		Public ReadOnly Property About() As Object
			Get
				Return Nothing
			End Get
		End Property
		#End Region ' About editor

		#Region "License (Private)"

		Private ReadOnly Property License() As UltraLicense Implements IUltraLicensedComponent.License
			Get
				Return Me._license
			End Get
		End Property
		#End Region ' License (Private)

		#Region "Dispose"
		Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing Then
				' Detaches the list and manager handlers so the bound list no longer calls into
				' this disposed control.
				Me.UnWireDataSource()

				If TypeOf Me._dataSource Is IComponent Then
					' A new delegate to the same method and target matches the one the DataSource
					' setter added, so removal succeeds.
					RemoveHandler DirectCast(Me._dataSource, IComponent).Disposed, New EventHandler(AddressOf Me.OnDataSourceDisposed)
				End If

				If Not (Me._license Is Nothing) Then
					Me._license.Dispose()
					Me._license = Nothing
				End If
			End If

			MyBase.Dispose(disposing)
		End Sub
		#End Region ' Dispose

		#End Region ' License Stuff

		#Region "Events"

		''' <summary>
		''' Key for this event's entry in the component's Events list.
		''' </summary>
		Private Shared ReadOnly EVENT_TABDATAINITIALIZED As Object = New Object()

		''' <summary>
		''' Event which is raised when a value in a Tab property has been initialized with a value from the bound list object.
		''' </summary>
		<LocalizedDescription("LD_UltraTabStripControl_E_TabDataInitialized")> _
		Public Custom Event TabDataInitialized As TabDataInitializedEventHandler
			AddHandler(ByVal value As TabDataInitializedEventHandler)
				Me.Events.AddHandler(EVENT_TABDATAINITIALIZED, value)
			End AddHandler

			RemoveHandler(ByVal value As TabDataInitializedEventHandler)
				Me.Events.RemoveHandler(EVENT_TABDATAINITIALIZED, value)
			End RemoveHandler

			RaiseEvent(ByVal sender As Object, ByVal e As TabDataInitializedEventArgs)
				' RaiseEvent passes the caller's sender through, whereas OnTabDataInitialized
				' always passes Me.
				Dim handler As TabDataInitializedEventHandler = CType(Me.Events(EVENT_TABDATAINITIALIZED), TabDataInitializedEventHandler)

				If Not (handler Is Nothing) Then
					handler(sender, e)
				End If
			End RaiseEvent
		End Event

		''' <summary>
		''' Event which is raised when a value in a Tab property has been initialized with a value from the bound list object.
		''' </summary>
		''' <param name="e">Event parameters</param>
		Protected Overridable Sub OnTabDataInitialized(ByVal e As TabDataInitializedEventArgs)
			' Missing event args are rejected before any handler runs.
			If (e Is Nothing) Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_3"))
			End If

			Dim handler As TabDataInitializedEventHandler = CType(Me.Events(EVENT_TABDATAINITIALIZED), TabDataInitializedEventHandler)

			If Not (handler Is Nothing) Then
				handler(Me, e)
			End If
		End Sub

		''' <summary>
		''' Entry point for other types in the assembly, routed through the overridable method so
		''' subclasses see every raise.
		''' </summary>
		Friend Sub RaiseTabDataInitialized(ByVal e As TabDataInitializedEventArgs)
			Me.OnTabDataInitialized(e)
		End Sub

		#End Region ' Events

		#Region "Binding-Related Properties and Methods"

		<TypeConverter("System.Windows.Forms.Design.DataSourceConverter, System.Design"), LocalizedCategory("LC_Data"), RefreshProperties(RefreshProperties.All), LocalizedDescription("LD_UltraTabStripControl_P_DataSource"), DefaultValue(CType(Nothing, String))> _
		Public Property DataSource() As Object
			Get
				Return Me._dataSource
			End Get

			Set(ByVal value As Object)
				' Only a non-Nothing current value can short-circuit. Setting Nothing while
				' Nothing is already stored still rebinds.
				If Not (Me._dataSource Is Nothing) AndAlso Me._dataSource.Equals(value) Then
					Return
				End If

				' Stops watching the old component before it is replaced, so its later disposal no
				' longer clears this control's binding.
				If (Not Me._dataSource Is Nothing) AndAlso TypeOf Me._dataSource Is IComponent Then
					RemoveHandler DirectCast(Me._dataSource, IComponent).Disposed, New EventHandler(AddressOf Me.OnDataSourceDisposed)
				End If

				Me._dataSource = value

				' If an IComponent is used as a data source, watch for its Disposed event.
				If TypeOf Me._dataSource Is IComponent Then
					AddHandler DirectCast(Me._dataSource, IComponent).Disposed, New EventHandler(AddressOf Me.OnDataSourceDisposed)
				End If

				' Rebinds with the existing member, so a member that is invalid for the new source
				' is still passed through.
				Me.SetDataBinding(Me._dataSource, Me._dataMember)

				Me.NotifyPropChange(UltraTabControlPropertyId.DataSource)
			End Set
		End Property

		''' <summary>
		''' Clears the member first, so that step rebinds the old source with an empty member;
		''' clearing the source then leaves the control with no manager.
		''' </summary>
		Private Sub OnDataSourceDisposed(ByVal sender As Object, ByVal e As EventArgs)
			Me.DataMember = Nothing
			Me.DataSource = Nothing
		End Sub

		<DefaultValue(""), LocalizedCategory("LC_Data"), Editor("System.Windows.Forms.Design.DataMemberListEditor, System.Design", "System.Drawing.Design.UITypeEditor, System.Drawing"), RefreshProperties(RefreshProperties.All), LocalizedDescription("LD_UltraTabStripControl_P_DataMember")> _
		Public Property DataMember() As String
			Get
				Return Me._dataMember
			End Get

			Set(ByVal value As String)
				If Not (Me._dataMember Is Nothing) AndAlso Me._dataMember.Equals(value) Then
					Return
				End If

				' Nothing is stored as an empty string, keeping the member non-null for later
				' string work.
				Me._dataMember = If(value Is Nothing, String.Empty, value)

				Me.SetDataBinding(Me._dataSource, Me._dataMember)

				Me.NotifyPropChange(UltraTabControlPropertyId.DataMember)
			End Set
		End Property


		<LocalizedDescription("LD_UltraTabStripControl_P_SortDirection"), DefaultValue(Global.Infragistics.Win.UltraWinTabControl.SortDirection.Ascending), LocalizedCategory("LC_Data")> _
		Public Property SortDirection() As SortDirection
			Get
				Return Me._sortDirection
			End Get

			Set(ByVal value As SortDirection)
				If Me._sortDirection <> value Then
					' Values outside the enum, such as a cast integer, throw without changing the
					' direction or the sort version.
					If False = [Enum].IsDefined(GetType(SortDirection), value) Then
						Throw New ArgumentException()
					End If

					Me._sortDirection = value

					Me._sortVersion += 1

					Me.NotifyPropChange(UltraTabControlPropertyId.SortDirection)
				End If
			End Set
		End Property

		<LocalizedDescription("LD_UltraTabStripControl_P_SortMember"), DefaultValue(""), Editor("System.Windows.Forms.Design.DataMemberFieldEditor, System.Design", "System.Drawing.Design.UITypeEditor, System.Drawing"), LocalizedCategory("LC_Data")> _
		Public Property SortMember() As String
			Get
				Return Me._sortMember
			End Get

			Set(ByVal value As String)
				Dim strippedName As String = Me.StripMember(value)

				' Compares the stripped name, so setting "Table.Name" while "Name" is stored
				' changes nothing.
				If Me._sortMember <> strippedName Then
					Me._sortMember = strippedName

					Me._sortVersion += 1

					' Rebuilds all four descriptors at once so the new member takes effect without
					' rebinding.
					Me.InitializePropertyDescriptors()

					Me.NotifyPropChange(UltraTabControlPropertyId.SortMember)
				End If
			End Set
		End Property

		<Editor("System.Windows.Forms.Design.DataMemberFieldEditor, System.Design", "System.Drawing.Design.UITypeEditor, System.Drawing"), LocalizedCategory("LC_Data"), LocalizedDescription("LD_UltraTabStripControl_P_TabKeyMember"), DefaultValue("")> _
		Public Property TabKeyMember() As String
			Get
				Return Me._tabKeyMember
			End Get

			Set(ByVal value As String)
				Dim strippedName As String = Me.StripMember(value)

				If Me._tabKeyMember <> strippedName Then
					Me._tabKeyMember = strippedName

					' As with the sort member, every descriptor is rebuilt, not just this one.
					Me.InitializePropertyDescriptors()

					Me.NotifyPropChange(UltraTabControlPropertyId.TabKeyMember)
				End If
			End Set
		End Property

		<LocalizedCategory("LC_Data"), DefaultValue(""), Editor("System.Windows.Forms.Design.DataMemberFieldEditor, System.Design", "System.Drawing.Design.UITypeEditor, System.Drawing"), LocalizedDescription("LD_UltraTabStripControl_P_TabTextMember")> _
		Public Property TabTextMember() As String
			Get
				Return Me._tabTextMember
			End Get

			Set(ByVal value As String)
				Dim strippedName As String = Me.StripMember(value)

				If Me._tabTextMember <> strippedName Then
					Me._tabTextMember = strippedName

					Me.InitializePropertyDescriptors()

					Me.NotifyPropChange(UltraTabControlPropertyId.TabTextMember)
				End If
			End Set
		End Property

		<Editor("System.Windows.Forms.Design.DataMemberFieldEditor, System.Design", "System.Drawing.Design.UITypeEditor, System.Drawing"), DefaultValue(""), LocalizedDescription("LD_UltraTabStripControl_P_ToolTipTextMember"), LocalizedCategory("LC_Data")> _
		Public Property ToolTipTextMember() As String
			Get
				Return Me._toolTipTextMember
			End Get

			Set(ByVal value As String)
				Dim strippedName As String = Me.StripMember(value)

				If Me._toolTipTextMember <> strippedName Then
					Me._toolTipTextMember = strippedName

					Me.InitializePropertyDescriptors()

					Me.NotifyPropChange(UltraTabControlPropertyId.ToolTipTextMember)
				End If
			End Set
		End Property

		#End Region ' Binding-Related Properties and Methods

		#Region "Friend ReadOnly Properties"

		''' <summary>
		''' Nothing unless the manager is a CurrencyManager whose list implements IBindingList.
		''' </summary>
		Friend ReadOnly Property BindingList() As IBindingList
			Get
				If Not (TypeOf Me.bindingManager Is CurrencyManager) Then
					Return Nothing
				End If

				Return TryCast(DirectCast(Me.bindingManager, CurrencyManager).List, IBindingList)
			End Get
		End Property

		Friend ReadOnly Property InPositionChanged() As Boolean
			Get
				Return Me._inPositionChanged
			End Get
		End Property

		''' <summary>
		''' The list that ListIndex values on tabs refer to; Nothing when the manager is not a
		''' CurrencyManager.
		''' </summary>
		Friend ReadOnly Property List() As IList
			Get
				If Not (TypeOf Me.bindingManager Is CurrencyManager) Then
					Return Nothing
				End If

				Return DirectCast(Me.bindingManager, CurrencyManager).List
			End Get
		End Property

		Friend ReadOnly Property ListObjectVersion() As Int32
			Get
				Return Me._listObjectVersion
			End Get
		End Property

		Friend ReadOnly Property ListObjectVersionSynched() As Int32
			Get
				Return Me._listObjectVersionSynched
			End Get
		End Property

		Friend ReadOnly Property SortMemberDescriptor() As PropertyDescriptor
			Get
				Return Me._sortMemberDescriptor
			End Get
		End Property

		Friend ReadOnly Property TabKeyMemberDescriptor() As PropertyDescriptor
			Get
				Return Me._tabKeyMemberDescriptor
			End Get
		End Property

		Friend ReadOnly Property TabTextMemberDescriptor() As PropertyDescriptor
			Get
				Return Me._tabTextMemberDescriptor
			End Get
		End Property

		Friend ReadOnly Property ToolTipTextMemberDescriptor() As PropertyDescriptor
			Get
				Return Me._toolTipTextMemberDescriptor
			End Get
		End Property


		''' <summary>
		''' Lets callers in the assembly compare against a stored value to see whether the sort
		''' inputs changed.
		''' </summary>
		Friend ReadOnly Property SortVersion() As Int32
			Get
				Return Me._sortVersion
			End Get
		End Property

		#End Region ' Friend ReadOnly Properties


		#Region "Public Methods (TabList Stuff)"

		Public Function GetListIndexFromTab(ByVal tab As UltraTab) As Integer
			If tab Is Nothing Then
				Throw New ArgumentNullException(SR.GetString("LE_V2_Exception_14"))
			End If

			' Returns the index the tab last recorded, without syncing against the current list
			' first.
			Return tab.ListIndex
		End Function

		Public Function GetListObjectFromTab(ByVal tab As UltraTab) As Object
			If tab Is Nothing Then
				Throw New ArgumentNullException(SR.GetString("LE_V2_Exception_14"))
			End If

			Return tab.ListObject
		End Function

		Public Function GetTabFromListIndex(ByVal listIndex As Integer) As UltraTab
			' Checked against the bound list before syncing; with no bound list every index is out
			' of range.
			If listIndex < 0 OrElse Me.List Is Nothing OrElse listIndex >= Me.List.Count Then
				Throw New ArgumentOutOfRangeException(SR.GetString("LE_V2_Exception_15"))
			End If

			' Syncing first makes tab ListIndex values match the current list contents.
			Me.SyncListObjects()

			' Fast path for tabs kept in list order; otherwise a linear scan finds the tab
			' carrying that index, or returns Nothing.
			If Me.Tabs(listIndex).ListIndex = listIndex Then
				Return Me.Tabs(listIndex)
			End If

			For Each currentTab As UltraTab In Me.Tabs
				If currentTab.ListIndex = listIndex Then
					Return currentTab
				End If
			Next

			Return Nothing
		End Function

		Public Function GetTabFromListObject(ByVal listObject As Object) As UltraTab
			Me.SyncListObjects()

			' A tab matches by reference identity with the object, or by identity of the
			' comparison objects the tabs collection derives for each side.
			Dim comparableObj As Object = Me.Tabs.GetObjectForTabComparison(listObject)

			For Each currentTab As UltraTab In Me.Tabs
				If currentTab.ListObject Is listObject Then
					Return currentTab
				ElseIf comparableObj Is Me.Tabs.GetObjectForTabComparison(currentTab.ListObject) Then
					Return currentTab
				End If
			Next

			Return Nothing
		End Function

		#Region "SetDataBinding"
		Public Sub SetDataBinding(ByVal dataSource As Object, ByVal dataMember As String)
			' Stored before the guards so that a deferred or re-entrant call still records the
			' values for a later bind.
			Me._dataSource = dataSource
			Me._dataMember = dataMember

			' During initialization nothing is bound; VerifyBindingManagerInitialized can bind the
			' stored values later.
			If Me.Initializing Then
				Return
			End If

			If Me.inSetDataBinding Then
				Return
			End If

			Me.inSetDataBinding = True

			Try
				' Old handlers must be removed while bindingManager still refers to the old
				' manager, because they are looked up through it.
				Me.UnWireDataSource()

				' A source and a BindingContext are both needed; otherwise the control becomes
				' unbound and its tab data is cleared.
				If Not (Me.DataSource Is Nothing) AndAlso Not (Me.BindingContext Is Nothing) Then
					Me.bindingManager = Me.BindingContext(Me.DataSource, Me.DataMember)
				Else
					Me.bindingManager = Nothing
				End If

				' OnListManagerSet may swap bindingManager for a child-list manager, so the
				' capacity check below reads the final list.
				Me.OnListManagerSet()

				If Not (Me.bindingManager Is Nothing) AndAlso Not (Me.List Is Nothing) AndAlso Me.List.Count > 0 Then
					Me.Tabs.EnsureInternalListCapacity(Me.List.Count)
				End If
			Finally
				Me.inSetDataBinding = False
			End Try
		End Sub
		#End Region ' SetDataBinding

		#End Region ' Public Methods (TabList Stuff)

		#Region "Internal Methods (TabList Stuff)"

		''' <summary>
		''' Passing the current holder does nothing; passing Nothing clears the current holder's
		''' flag and leaves no holder.
		''' </summary>
		Friend Sub InternalSetLastAddedTab(ByVal tab As UltraTab)
			If Not (Me.lastAddedTab Is tab) Then
				If Not (Me.lastAddedTab Is Nothing) Then
					Me.lastAddedTab.InternalSetIsAddRow(False)
				End If

				Me.lastAddedTab = tab
			End If
		End Sub

		Friend Sub SyncPositionWithSelectedTab()
			' Skips when the selection change came from SyncSelectedTabWithPosition, when unbound,
			' and at design time.
			If Me._inPositionChanged OrElse Me.bindingManager Is Nothing OrElse Me.DesignMode Then
				Return
			End If

			Me.SyncListObjects()

			Dim currentSelectedTab As UltraTab = Me.SelectedTab

			' bindingManager is checked again because SyncListObjects runs before this point.
			If currentSelectedTab Is Nothing OrElse Me.bindingManager Is Nothing Then
				Return
			End If

			' Only move the position when the selected tab has a valid list index.
			If (currentSelectedTab.ListIndex >= 0) Then
				' Setting Position can raise PositionChanged, which reaches
				' SyncSelectedTabWithPosition; that method then selects the tab at the same index.
				Me.bindingManager.Position = currentSelectedTab.ListIndex
			End If

		End Sub

		''' <summary>
		''' Opposite direction: selects the tab whose position matches the manager's current
		''' position.
		''' </summary>
		Friend Sub SyncSelectedTabWithPosition()
			If (Me.bindingManager Is Nothing) OrElse Me.DesignMode Then
				Return
			End If


			Me.SyncListObjects()

			' Set before the selection changes so the resulting selection logic does not write the
			' position back.
			Me._inPositionChanged = True

			Try
				Dim position As Integer = Me.bindingManager.Position
				Dim newTab As UltraTab = Nothing

				' A position outside the tab range, such as -1 for an empty list, leaves newTab as
				' Nothing and clears the selection.
				If position >= 0 AndAlso position < Me.Tabs.Count Then
					newTab = Me.Tabs(position)
					' Refreshes that tab's list object from the list before it becomes selected.
					newTab.InternalSetListObject(Me.List(position))
				End If

				Me.TabManager.SelectedTabItem = newTab
			Finally
				Me._inPositionChanged = False
			End Try
		End Sub

		Friend Sub SyncListObjects()
			If Me.inSyncListObjects Then
				Return
			End If

			If Me.bindingManager Is Nothing OrElse Me.DesignMode Then
				Return
			End If

			' Nothing has changed since the last completed sync.
			If Me._listObjectVersionSynched = Me._listObjectVersion Then
				Return
			End If

			Dim listObjs As IList = Me.List

			' Returns before recording the synched version, so an empty list or an empty tab
			' collection is retried on the next call.
			If listObjs Is Nothing OrElse listObjs.Count < 1 Then
				Return
			End If

			Dim tabCollection As UltraTabsCollection = Me.Tabs

			If tabCollection.CountInternal = 0 Then
				Return
			End If

			tabCollection.EnsureInternalListCapacity(listObjs.Count)

			Me.inSyncListObjects = True
			' Recorded before the work, so a failure inside the Try still leaves the versions
			' marked as synched.
			Me._listObjectVersionSynched = Me._listObjectVersion
			' A count mismatch goes straight to a full reorder; for example, 5 tabs against 6 list
			' items skips the per-index check.
			Dim resetTabOrder As Boolean = tabCollection.CountInternal <> listObjs.Count

			Try
				If Not resetTabOrder Then
					For i As Integer = 0 To listObjs.Count - 1
						Dim currentTab As UltraTab = tabCollection(i)

						If Not (currentTab Is Nothing) Then
							' SyncListObjects is called a lot from various locations
							' even if a list change has not occured. Therefore instead
							' of comparing via object equality, cross check the item
							' with the last item that was in that position in the list.
							If tabCollection.GetObjectForTabComparison(currentTab.ListObject) Is tabCollection.GetObjectForTabComparison(listObjs(i)) Then
								' setting the same object will be ignored so we won't
								' dirty things unnecessarily
								currentTab.InternalSetListObject(listObjs(i))
							Else
								' The first mismatch ends the pass; SyncTabOrder then realigns the
								' whole collection.
								resetTabOrder = True
								Exit For
							End If
						End If
					Next
				End If

				If resetTabOrder Then
					tabCollection.SyncTabOrder(listObjs)
					Me.TabManager.Dirty(True, True, False)
					Me.UIElement.DirtyChildElements(True)

					' With a sort descriptor, the tab order is left for sorting driven by the new
					' sort version; without one, list order is restored.
					If Not (Me._sortMemberDescriptor Is Nothing) Then
						Me._sortVersion += 1
					Else
						Me.RestoreTabOrder()
					End If

					' Tab pages are repositioned because the tab order may have changed.
					Me.PositionTabPages(False, True)
				End If


			Finally
				Me.inSyncListObjects = False
			End Try
		End Sub


		''' <summary>
		''' Makes sure that the tab data has been initialized
		''' </summary>
		Friend Sub VerifyBindingManagerInitialized()
			' Binds lazily when a source is stored but no manager exists yet, for example after
			' binding was deferred during initialization.
			If Not (Me.bindingManager Is Nothing) Then
				Return
			End If

			If Not (Me._dataSource Is Nothing) Then
				Me.SetDataBinding(Me._dataSource, Me._dataMember)
			End If

		End Sub


		#End Region ' Internal Methods (TabList Stuff)

		#Region "Private Methods (TabList Stuff)"

		Private Sub InitializePropertyDescriptors()
			' All descriptors are cleared first so that an unbound or uninitialized control ends
			' with none.
			Me._sortMemberDescriptor = Nothing
			Me._tabKeyMemberDescriptor = Nothing
			Me._tabTextMemberDescriptor = Nothing
			Me._toolTipTextMemberDescriptor = Nothing

			If Me._dataSource Is Nothing OrElse Me.bindingManager Is Nothing OrElse Not Me.Initialized Then
				Return
			End If

			' GetItemPropertiesCreator is passed as the factory, so the value descriptors it
			' builds can write back into the list.
			Dim propCollection As PropertyDescriptorCollection = DataBindingUtils.GetItemProperties(Me.bindingManager, New DataBindingUtils.ValuePropertyDescriptorCreator(AddressOf Me.GetItemPropertiesCreator))

			Dim firstProperty As PropertyDescriptor = Nothing

			For Each currentProperty As PropertyDescriptor In propCollection

				' Skips list-valued properties (child lists) but keeps arrays and every non-list
				' property.
				If False = GetType(IList).IsAssignableFrom(currentProperty.PropertyType) OrElse GetType(Array).IsAssignableFrom(currentProperty.PropertyType) Then
					If firstProperty Is Nothing Then
						firstProperty = currentProperty
					End If

					' Each descriptor takes the first property whose name matches exactly,
					' case-sensitively, under the current culture.
					If Not (Me._sortMember Is Nothing) AndAlso Me._sortMemberDescriptor Is Nothing Then
						If String.Compare(Me._sortMember, currentProperty.Name, False, System.Globalization.CultureInfo.CurrentCulture) = 0 Then
							Me._sortMemberDescriptor = currentProperty
						End If
					End If

					If Not (Me._tabKeyMember Is Nothing) AndAlso Me._tabKeyMemberDescriptor Is Nothing Then
						If String.Compare(Me._tabKeyMember, currentProperty.Name, False, System.Globalization.CultureInfo.CurrentCulture) = 0 Then
							Me._tabKeyMemberDescriptor = currentProperty
						End If
					End If

					If Not (Me._tabTextMember Is Nothing) AndAlso Me._tabTextMemberDescriptor Is Nothing Then
						If String.Compare(Me._tabTextMember, currentProperty.Name, False, System.Globalization.CultureInfo.CurrentCulture) = 0 Then
							Me._tabTextMemberDescriptor = currentProperty
						End If
					End If

					If Not (Me._toolTipTextMember Is Nothing) AndAlso Me._toolTipTextMemberDescriptor Is Nothing Then
						If String.Compare(Me._toolTipTextMember, currentProperty.Name, False, System.Globalization.CultureInfo.CurrentCulture) = 0 Then
							Me._toolTipTextMemberDescriptor = currentProperty
						End If
					End If
				End If
			Next

			If Me._tabTextMemberDescriptor Is Nothing Then    ' Set TabText = TabKey
				If Not (Me._tabKeyMemberDescriptor Is Nothing) Then
					' Text falls back to the key, then to the first non-list property; with key
					' "Id" and no text member, tabs show Id.
					Me._tabTextMemberDescriptor = Me._tabKeyMemberDescriptor
				Else
					' Default to the first column in lieu of all else
					Me._tabTextMemberDescriptor = firstProperty
				End If
			End If

			' At design time only the text descriptor is kept.
			If Me.DesignMode Then
				Me._sortMemberDescriptor = Nothing
				Me._tabKeyMemberDescriptor = Nothing
				Me._toolTipTextMemberDescriptor = Nothing
			End If
		End Sub

		Private Function GetItemPropertiesCreator(ByVal propertyType As Type, ByVal name As String) As PropertyDescriptor
			Return New ValuePropertyDescriptor(propertyType, Me, name)
		End Function


		Private Sub OnBindingListChanged(ByVal sender As Object, ByVal e As ListChangedEventArgs)
			Try
				Select Case e.ListChangedType
					Case ListChangedType.ItemMoved
						Me._listObjectVersion += 1

						' Handles only real moves; the tab holding the object now at the new index
						' gets its index and list object reset.
						If e.NewIndex >= 0 AndAlso e.OldIndex >= 0 AndAlso e.NewIndex <> e.OldIndex Then
							Dim movedTab As UltraTab = Me.GetTabFromListObject(Me.List(e.NewIndex))

							If Not (movedTab Is Nothing) Then
								Me.Tabs.ResetTabListInfo(movedTab, e.NewIndex, Me.List(e.NewIndex))
							End If
						End If

					Case ListChangedType.ItemAdded
						' Added items are only recorded; tabs catch up on the next SyncListObjects
						' call.
						Me._listObjectVersion += 1

					Case ListChangedType.ItemDeleted
						' The deleted index is taken from NewIndex, falling back to OldIndex when
						' NewIndex is negative.
						If e.NewIndex >= 0 Then
							Me.Tabs.BoundTabDeleted(e.NewIndex)
						ElseIf e.OldIndex >= 0 Then
							Me.Tabs.BoundTabDeleted(e.OldIndex)
						End If

						Me._listObjectVersion += 1

					Case ListChangedType.PropertyDescriptorAdded, ListChangedType.PropertyDescriptorDeleted, ListChangedType.PropertyDescriptorChanged
						' Schema changes re-resolve the descriptors and dirty the layout without
						' raising the list version.
						Me.InitializePropertyDescriptors()
						Me.TabManager.Dirty(True, False, True)

					Case ListChangedType.Reset ' Just blow out the rows and recreate
						Me._listObjectVersion += 1
						' A reset is synced at once instead of waiting for the next lookup.
						Me.SyncListObjects()
				End Select
			Catch
				' Errors from list notifications are swallowed at run time and rethrown only in
				' design mode.
				If Me.IsDesignMode Then
					Throw
				End If
			End Try

		End Sub

		Private Sub OnBindingsChanged(ByVal sender As Object, ByVal e As CollectionChangeEventArgs)
		End Sub

		Private Sub OnCurrentChanged(ByVal sender As Object, ByVal ea As EventArgs)
		End Sub

		Private Sub OnItemChanged(ByVal sender As Object, ByVal e As ItemChangedEventArgs)
			' A change to one item only dirties its tab; an Index of -1 means the whole list
			' changed, forcing a resync and a full layout dirty.
			If e.Index >= 0 Then
				Dim tab As UltraTab = Me.GetTabFromListIndex(e.Index)

				If Not (tab Is Nothing) Then
					Me.TabManager.DirtyTabItem(tab, True, True, False)
				End If
			Else
				Me._listObjectVersion += 1
				Me.SyncListObjects()

				Me.TabManager.Dirty(True, True, False)
			End If
		End Sub

		Private Sub OnListManagerSet()
			' Before initialization this does nothing; the later setup work runs once the control
			' is initialized.
			If Not Me.Initialized Then
				Return
			End If

			Try
				' Old tab data is cleared even when the new state is unbound.
				Me.Tabs.ClearData()

				If Me.bindingManager Is Nothing Then
					Return
				End If

				If Not (Me.bindingManager Is Nothing) Then
					If Me.DesignMode Then
						Me.InitialSelectedTab = Nothing
					End If

					Dim properties As PropertyDescriptorCollection = Me.bindingManager.GetItemProperties()

					Dim hasNonListProp As Boolean = False
					Dim firstListProp As String = Nothing

					' Scans until the first non-list property. Only when every property is a list
					' does the code rebind to the first list property.
					For Each prop As PropertyDescriptor In properties

						If GetType(IList).IsAssignableFrom(prop.PropertyType) AndAlso Not (GetType(Array).IsAssignableFrom(prop.PropertyType)) Then
							If firstListProp Is Nothing Then
								firstListProp = prop.Name
							End If
						Else
							hasNonListProp = True

							Exit For
						End If
					Next

					If Not hasNonListProp AndAlso Not (firstListProp Is Nothing) Then
						Dim bindingStr As String = Me._dataMember

						' The child list is addressed by a dotted path: member "Customers" and
						' list property "Orders" give "Customers.Orders", and an empty member
						' gives "Orders".
						If bindingStr IsNot Nothing AndAlso bindingStr.Length <> 0 Then
							bindingStr = bindingStr & "." & firstListProp
						Else
							bindingStr = firstListProp
						End If

						Me.bindingManager = Me.BindingContext(Me.DataSource, bindingStr)
					End If

				End If

				' Handlers are attached to the final manager, after any rebinding to a child list.
				Me.WireDataSource()

				If Not (Me.bindingManager Is Nothing) AndAlso Me.DesignMode Then
					' Design-time binding shows placeholder tabs instead of real data.
					Me.Tabs.AddDummyTabs()
				End If
			Finally
				' Runs even after the early Return when unbound, so the descriptors are cleared
				' and the selection is resynced in that case too, provided the UI element exists.
				If Not (Me.UIElement Is Nothing) Then
					Me._sortVersion += 1
					Me.InitializePropertyDescriptors()
					Me.SyncSelectedTabWithPosition()
					Me.UIElement.DirtyChildElements(True)
				End If
			End Try
		End Sub

		Private Sub OnPositionChanged(ByVal sender As Object, ByVal e As EventArgs)
			' Manager position changes select the matching tab.
			Me.SyncSelectedTabWithPosition()
		End Sub


		''' <summary>
		''' Strips any table name off the member name
		''' </summary>
		Private Function StripMember(ByVal text As String) As String
			' Nothing or an empty string gives an empty member name.
			If text Is Nothing OrElse text.Length < 1 Then
				Return String.Empty
			End If

			' Only the last segment is kept: "Table.Column" gives "Column", "A.B.C" gives "C", and
			' text without dots is returned unchanged.
			Dim splitArray As String() = text.Split(New [Char]() {"."c})
			Dim lastIndex As Integer = splitArray.Length - 1
			Return splitArray(lastIndex)
		End Function


		''' <summary>
		''' Mirrors WireDataSource and must run while bindingManager still holds the manager that
		''' was wired.
		''' </summary>
		Friend Sub UnWireDataSource()
			If Not (Me.bindingManager Is Nothing) Then
				Dim manager As CurrencyManager = TryCast(Me.bindingManager, CurrencyManager)

				If Not (manager Is Nothing) Then
					' ListChanged is unhooked only when the list implements IBindingList, matching
					' the condition used when wiring.
					If TypeOf manager.List Is IBindingList Then
						Dim boundList As IBindingList = CType(manager.List, IBindingList)

						If Not (boundList Is Nothing) Then
							RemoveHandler boundList.ListChanged, New ListChangedEventHandler(AddressOf Me.OnBindingListChanged)
						End If
					End If

					RemoveHandler manager.CurrentChanged, New EventHandler(AddressOf Me.OnCurrentChanged)
					RemoveHandler manager.PositionChanged, New EventHandler(AddressOf Me.OnPositionChanged)
					RemoveHandler manager.ItemChanged, New ItemChangedEventHandler(AddressOf Me.OnItemChanged)
				End If

				' The Bindings handler is removed for any manager type, not only for a
				' CurrencyManager.
				RemoveHandler Me.bindingManager.Bindings.CollectionChanged, New CollectionChangeEventHandler(AddressOf Me.OnBindingsChanged)
			End If
		End Sub

		''' <summary>
		''' Called from OnListManagerSet once the final manager is chosen; UnWireDataSource must run
		''' before bindingManager is replaced.
		''' </summary>
		Private Sub WireDataSource()
			If Not (Me.bindingManager Is Nothing) Then
				Dim manager As CurrencyManager = TryCast(Me.bindingManager, CurrencyManager)
				If Not (manager Is Nothing) Then
					If TypeOf manager.List Is IBindingList Then
						Dim boundList As IBindingList = CType(manager.List, IBindingList)

						If Not (boundList Is Nothing) Then
							AddHandler boundList.ListChanged, New ListChangedEventHandler(AddressOf Me.OnBindingListChanged)
						End If
					End If

					AddHandler manager.CurrentChanged, New EventHandler(AddressOf Me.OnCurrentChanged)
					AddHandler manager.PositionChanged, New EventHandler(AddressOf Me.OnPositionChanged)
					AddHandler manager.ItemChanged, New ItemChangedEventHandler(AddressOf Me.OnItemChanged)
				End If

				AddHandler Me.bindingManager.Bindings.CollectionChanged, New CollectionChangeEventHandler(AddressOf Me.OnBindingsChanged)
			End If
		End Sub

		#End Region ' Private Methods (TabList Stuff)

	End Class
End Namespace
