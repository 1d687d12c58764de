' Stand-in for the control vendor's UltraGridBase (Infragistics.Win.UltraWinGrid), which is not in the code base: the
' base control of the grid, the combo and the drop down. It owns the display layout, binds it to its data source
' (through the form's BindingContext: the layout builds its bands, columns and rows from the binding manager), keeps
' the active row and cell and the active scroll regions, and fires the events common to the grid controls. Written
' from the callers in Infragistics' UltraWinGrid folder; only the members they use.
Imports System.ComponentModel
Imports Infragistics.Shared
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinGrid

    Public MustInherit Class UltraGridBase
        Inherits Infragistics.Win.UltraControlBase
        Implements Infragistics.Win.UltraWinGrid.Design.IGridDesignInfo

        Private _displayLayout As UltraGridLayout
        Private _dataSource As Object
        Private _dataMember As String = String.Empty
        Private _bindingManager As BindingManagerBase
        Private _activeRow As UltraGridRow
        Private _activeCell As UltraGridCell
        Private _activeRowScrollRegion As RowScrollRegion
        Private _activeColScrollRegion As ColScrollRegion
        Private _imageList As ImageList
        Private _element As UltraGridUIElement
        Private _initializing As Boolean
        Private _initializeLayoutFired As Boolean
        Private _inInitializeLayout As Boolean
        Private _inSetListManager As Boolean
        Private _firstDraw As Boolean = True
        Private _rowSynchronizationSuspended As Boolean
        Private ReadOnly _eventsInProgress As New Dictionary(Of [Enum], Integer)()
        Friend TempActiveRow As UltraGridRow

        Protected Sub New()
            Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint Or ControlStyles.ResizeRedraw, True)
        End Sub

#Region "Layout and data"

        ''' <summary>The layout of the grid: its bands, columns, rows, appearances and overrides.</summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property DisplayLayout() As UltraGridLayout
            Get
                If Me._displayLayout Is Nothing Then
                    Me._displayLayout = New UltraGridLayout()
                    Me._displayLayout.InitGrid(Me)
                End If
                Return Me._displayLayout
            End Get
        End Property

        ''' <summary>The top level rows.</summary>
        <Browsable(False)> _
        Public ReadOnly Property Rows() As RowsCollection
            Get
                Return Me.DisplayLayout.Rows
            End Get
        End Property

        <DefaultValue(CType(Nothing, Object)), AttributeProvider(GetType(IListSource))> _
        Public Property DataSource() As Object
            Get
                Return Me._dataSource
            End Get
            Set(ByVal value As Object)
                If value IsNot Me._dataSource Then Me.SetDataBinding(value, Me._dataMember)
            End Set
        End Property

        <DefaultValue("")> _
        Public Property DataMember() As String
            Get
                Return Me._dataMember
            End Get
            Set(ByVal value As String)
                If Not String.Equals(value, Me._dataMember) Then Me.SetDataBinding(Me._dataSource, value)
            End Set
        End Property

        ''' <summary>Binds the grid to the data source's list (at the data member).</summary>
        Public Sub SetDataBinding(ByVal dataSource As Object, ByVal dataMember As String)
            Me._dataSource = dataSource
            Me._dataMember = If(dataMember, String.Empty)
            Me.Set_ListManager()
        End Sub

        ''' <summary>The binding manager of the data source's list, Nothing when unbound.</summary>
        <Browsable(False)> _
        Public ReadOnly Property BindingManager() As BindingManagerBase
            Get
                Return Me._bindingManager
            End Get
        End Property

        Friend ReadOnly Property InternalInSet_ListManager() As Boolean
            Get
                Return Me._inSetListManager
            End Get
        End Property

        Private Sub Set_ListManager()
            If Me._inSetListManager OrElse Me._initializing Then Return
            Me._inSetListManager = True
            Try
                Me._bindingManager = Nothing
                If Me._dataSource IsNot Nothing Then
                    Dim context As BindingContext = Me.BindingContext
                    If context Is Nothing Then context = New BindingContext()
                    Me._bindingManager = context(Me._dataSource, Me._dataMember)
                End If
                Me.ClearActiveRow()
                Me.DisplayLayout.ListManagerUpdated()
                Me.DisplayLayout.Rows.DirtyRows()
            Finally
                Me._inSetListManager = False
            End Try
            Me.DirtyGridElement()
        End Sub

        ''' <summary>Binds again when the data source is set but the binding manager is not made yet.</summary>
        Friend Sub VerifyDataSourceAttached()
            If Me._dataSource IsNot Nothing AndAlso Me._bindingManager Is Nothing Then Me.Set_ListManager()
        End Sub

        Protected Overrides Sub OnBindingContextChanged(ByVal e As EventArgs)
            MyBase.OnBindingContextChanged(e)
            If Me._dataSource IsNot Nothing Then Me.Set_ListManager()
        End Sub

        Friend ReadOnly Property RowSynchronizationSuspended() As Boolean
            Get
                Return Me._rowSynchronizationSuspended
            End Get
        End Property

        <DefaultValue(CType(Nothing, Object))> _
        Public Property ImageList() As ImageList
            Get
                Return Me._imageList
            End Get
            Set(ByVal value As ImageList)
                Me._imageList = value
                Me.DirtyGridElement()
            End Set
        End Property

#End Region

#Region "Initialization"

        ''' <summary>True while the grid is in a designer.</summary>
        <Browsable(False)> _
        Public Shadows ReadOnly Property DesignMode() As Boolean Implements Infragistics.Win.UltraWinGrid.Design.IGridDesignInfo.DesignMode
            Get
                Return MyBase.DesignMode
            End Get
        End Property

        Public Sub BeginInit()
            Me._initializing = True
        End Sub

        Public Sub EndInit()
            Me._initializing = False
            If Me._dataSource IsNot Nothing Then Me.Set_ListManager()
        End Sub

        Friend ReadOnly Property Initializing() As Boolean
            Get
                Return Me._initializing
            End Get
        End Property

        Friend ReadOnly Property InitializeLayoutFired() As Boolean
            Get
                Return Me._initializeLayoutFired
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property InInitializeLayout() As Boolean
            Get
                Return Me._inInitializeLayout
            End Get
        End Property

        Friend ReadOnly Property IsSerializing() As Boolean
            Get
                Return False
            End Get
        End Property

        Friend Property FirstDraw() As Boolean
            Get
                Return Me._firstDraw
            End Get
            Set(ByVal value As Boolean)
                Me._firstDraw = value
            End Set
        End Property

        ''' <summary>The grid has been drawn: from now on layout changes dirty its elements.</summary>
        Friend Sub ResetFirstDrawFlag()
            Me._firstDraw = False
        End Sub

        Protected Overrides Sub OnPaint(ByVal pe As PaintEventArgs)
            Me.ResetFirstDrawFlag()
            MyBase.OnPaint(pe)
        End Sub

#End Region

#Region "Active row and cell"

        <Browsable(False)> _
        Public Property ActiveRow() As UltraGridRow
            Get
                Return Me._activeRow
            End Get
            Set(ByVal value As UltraGridRow)
                If value IsNot Me._activeRow Then Me.OnActiveRowChange(value, True)
            End Set
        End Property

        Friend ReadOnly Property ActiveRowInternal() As UltraGridRow
            Get
                Return Me._activeRow
            End Get
        End Property

        <Browsable(False)> _
        Public Property ActiveCell() As UltraGridCell
            Get
                Return Me._activeCell
            End Get
            Set(ByVal value As UltraGridCell)
                If value Is Me._activeCell Then Return
                Dim old As UltraGridCell = Me._activeCell
                If old IsNot Nothing AndAlso old.IsInEditMode AndAlso Not old.ExitEditMode() Then Return
                Me._activeCell = value
                If old IsNot Nothing Then old.OnActiveStateChanged(False)
                If value IsNot Nothing Then
                    If value.Row IsNot Me._activeRow Then Me.OnActiveRowChange(value.Row, True)
                    value.OnActiveStateChanged(True)
                End If
            End Set
        End Property

        ''' <summary>Makes the row the active row; False when it could not be made active.</summary>
        Protected Friend Overridable Function OnActiveRowChange(ByVal newActiveRow As UltraGridRow, ByVal scrollIntoView As Boolean) As Boolean
            Dim old As UltraGridRow = Me._activeRow
            If old IsNot Nothing AndAlso old IsNot newActiveRow Then
                If Me._activeCell IsNot Nothing AndAlso Me._activeCell.Row Is old Then Me.ActiveCell = Nothing
                old.Update()
            End If
            Me._activeRow = newActiveRow
            If old IsNot Nothing Then old.OnActiveStateChanged(False)
            If newActiveRow IsNot Nothing Then
                newActiveRow.OnActiveStateChanged(True)
                Dim cm As CurrencyManager = TryCast(newActiveRow.Band.BindingManager, CurrencyManager)
                If cm IsNot Nothing AndAlso newActiveRow.ListIndex >= 0 AndAlso newActiveRow.ListIndex < cm.Count Then cm.Position = newActiveRow.ListIndex
            End If
            Me.DirtyGridElement()
            Return True
        End Function

        ''' <summary>Clears the active row (updating it first when update); False when it could not be cleared.</summary>
        Protected Friend Overridable Function OnActiveRowCleared(ByVal update As Boolean) As Boolean
            If Me._activeRow IsNot Nothing AndAlso update Then Me._activeRow.Update()
            Me._activeCell = Nothing
            Me._activeRow = Nothing
            Return True
        End Function

        Friend Sub ClearActiveRow()
            Me.OnActiveRowCleared(False)
        End Sub

        ''' <summary>The first or last row of the grid's top level.</summary>
        Friend Function GetRow(ByVal child As ChildRow) As UltraGridRow
            Return If(child = ChildRow.First, Me.Rows.GetFirstVisibleRow(), Me.Rows.GetLastVisibleRow())
        End Function

#End Region

#Region "Scroll regions"

        <Browsable(False)> _
        Public Property ActiveRowScrollRegion() As RowScrollRegion
            Get
                If Me._activeRowScrollRegion Is Nothing AndAlso Me.DisplayLayout.RowScrollRegions.Count > 0 Then
                    Me._activeRowScrollRegion = Me.DisplayLayout.RowScrollRegions(0)
                End If
                Return Me._activeRowScrollRegion
            End Get
            Set(ByVal value As RowScrollRegion)
                Me._activeRowScrollRegion = value
            End Set
        End Property

        <Browsable(False)> _
        Public Property ActiveColScrollRegion() As ColScrollRegion
            Get
                If Me._activeColScrollRegion Is Nothing AndAlso Me.DisplayLayout.ColScrollRegions.Count > 0 Then
                    Me._activeColScrollRegion = Me.DisplayLayout.ColScrollRegions(0)
                End If
                Return Me._activeColScrollRegion
            End Get
            Set(ByVal value As ColScrollRegion)
                Me._activeColScrollRegion = value
            End Set
        End Property

        Friend Sub InternalResetActiveRowScrollRegion()
            Me._activeRowScrollRegion = Nothing
        End Sub

        Friend Sub InternalResetActiveColScrollRegion()
            Me._activeColScrollRegion = Nothing
        End Sub

#End Region

#Region "Elements"

        ''' <summary>The control the grid's rows are drawn on (the grid itself; the combo's drop down).</summary>
        Protected Friend Overridable ReadOnly Property ControlForGridDisplay() As Control
            Get
                Return Me
            End Get
        End Property

        Protected Overrides ReadOnly Property ControlUIElement() As ControlUIElementBase
            Get
                Return Me.GridElement
            End Get
        End Property

        ''' <summary>The grid's main element, drawn on ControlForGridDisplay (not through ControlUIElement, which the drop
        ''' downs route back here through the layout).</summary>
        Friend ReadOnly Property GridElement() As UltraGridUIElement
            Get
                If Me._element Is Nothing Then Me._element = New UltraGridUIElement(Me)
                Return Me._element
            End Get
        End Property

        ''' <summary>Lays the grid's elements out again (its row scroll regions find their rows again) and redraws it.</summary>
        Friend Sub DirtyGridElement()
            If Me._displayLayout IsNot Nothing Then Me._displayLayout.RowScrollRegions.DirtyAllVisibleRows()
            If Me._element IsNot Nothing Then Me._element.DirtyChildElements(True)
            If Me.IsHandleCreated Then MyBase.Invalidate()
        End Sub

        Friend ReadOnly Property HeaderClickActionDefault() As HeaderClickAction
            Get
                Return HeaderClickAction.SortSingle
            End Get
        End Property

        Protected Friend Overridable Function GetCurrentState() As Long
            Return 0
        End Function

        Protected Friend Overridable Function GetKeyActionMappings() As KeyActionMappingsBase
            Return Nothing
        End Function

        Protected Friend Overridable Function PerformKeyAction(ByVal actionCode As [Enum], ByVal shiftKeyDown As Boolean, ByVal ctlKeyDown As Boolean) As Boolean
            Return False
        End Function

        Protected Friend Overridable Sub OnSelectingNextControl()
        End Sub

        ''' <summary>The handler the grid hooks to its sub-objects' changes (its layout, appearances).</summary>
        Protected Sub SubObjectPropChangeHandler(ByVal propChange As PropChangeInfo)
            Me.OnBasePropChanged(propChange)
        End Sub

        Protected Overridable Sub OnBasePropChanged(ByVal propChange As PropChangeInfo)
            Me.DirtyGridElement()
        End Sub

        Protected Overridable ReadOnly Property IsReadOnly() As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Friend Overridable Shadows Function CreateAccessibilityInstance(ByVal relatedObject As Object) As AccessibleObject
            If relatedObject Is Me Then Return New UltraGridBaseAccessibleObject(Me)
            Return Nothing
        End Function

        ''' <summary>The accessible object of a grid control.</summary>
        Public Class UltraGridBaseAccessibleObject
            Inherits Control.ControlAccessibleObject

            Public Sub New(ByVal owner As UltraGridBase)
                MyBase.New(owner)
            End Sub
        End Class

#End Region

#Region "Events"

        Protected Friend Overridable Function IsEventInProgress(ByVal eventId As [Enum]) As Boolean
            Dim n As Integer
            Return Me._eventsInProgress.TryGetValue(eventId, n) AndAlso n > 0
        End Function

        ''' <summary>Counts the event in progress while its handlers run (IsEventInProgress).</summary>
        Friend Sub BeginEvent(ByVal eventId As [Enum])
            Dim n As Integer
            Me._eventsInProgress.TryGetValue(eventId, n)
            Me._eventsInProgress(eventId) = n + 1
        End Sub

        Friend Sub EndEvent(ByVal eventId As [Enum])
            Dim n As Integer
            If Me._eventsInProgress.TryGetValue(eventId, n) Then Me._eventsInProgress(eventId) = Math.Max(0, n - 1)
        End Sub

        ''' <summary>Fires an event common to the grid controls; False when it was not fired (checkInProgress and it is
        ''' already in progress).</summary>
        Friend Function FireCommonEvent(ByVal id As CommonEventIds, ByVal e As EventArgs) As Boolean
            Return Me.FireCommonEvent(id, e, True)
        End Function

        Friend Overridable Function FireCommonEvent(ByVal id As CommonEventIds, ByVal e As EventArgs, ByVal checkInProgress As Boolean) As Boolean
            Return Not (checkInProgress AndAlso Me.IsEventInProgress(id))
        End Function

        Public Custom Event InitializeLayout As InitializeLayoutEventHandler
            AddHandler(ByVal value As InitializeLayoutEventHandler)
                Me._initializeLayoutHandlers = CType([Delegate].Combine(Me._initializeLayoutHandlers, value), InitializeLayoutEventHandler)
            End AddHandler
            RemoveHandler(ByVal value As InitializeLayoutEventHandler)
                Me._initializeLayoutHandlers = CType([Delegate].Remove(Me._initializeLayoutHandlers, value), InitializeLayoutEventHandler)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As InitializeLayoutEventArgs)
                If Me._initializeLayoutHandlers IsNot Nothing Then Me._initializeLayoutHandlers(sender, e)
            End RaiseEvent
        End Event
        Private _initializeLayoutHandlers As InitializeLayoutEventHandler

        Public Custom Event InitializeRow As InitializeRowEventHandler
            AddHandler(ByVal value As InitializeRowEventHandler)
                Me._initializeRowHandlers = CType([Delegate].Combine(Me._initializeRowHandlers, value), InitializeRowEventHandler)
            End AddHandler
            RemoveHandler(ByVal value As InitializeRowEventHandler)
                Me._initializeRowHandlers = CType([Delegate].Remove(Me._initializeRowHandlers, value), InitializeRowEventHandler)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As InitializeRowEventArgs)
                If Me._initializeRowHandlers IsNot Nothing Then Me._initializeRowHandlers(sender, e)
            End RaiseEvent
        End Event
        Private _initializeRowHandlers As InitializeRowEventHandler

        ''' <summary>Fires InitializeLayout (once the layout has its bands).</summary>
        Protected Friend Overridable Sub FireInitializeLayout(ByVal e As InitializeLayoutEventArgs)
            Me._initializeLayoutFired = True
            Me._inInitializeLayout = True
            Try
                RaiseEvent InitializeLayout(Me, e)
            Finally
                Me._inInitializeLayout = False
            End Try
        End Sub

        Protected Friend Overridable Sub FireInitializeRow(ByVal e As InitializeRowEventArgs)
            RaiseEvent InitializeRow(Me, e)
        End Sub

#End Region

        Private _filterDropDown As ValueList

        ''' <summary>The value list the row filter drop downs show.</summary>
        Friend ReadOnly Property FilterDropDown() As ValueList
            Get
                If Me._filterDropDown Is Nothing Then Me._filterDropDown = New ValueList()
                Return Me._filterDropDown
            End Get
        End Property

        Friend ReadOnly Property HasFilterDropDown() As Boolean
            Get
                Return Me._filterDropDown IsNot Nothing
            End Get
        End Property

#Region "Formulas"

        ''' <summary>The formula calculation manager of the grid (none is in the code base).</summary>
        Friend ReadOnly Property CalcManager() As Infragistics.Win.CalcEngine.IUltraCalcManager
            Get
                Return Nothing
            End Get
        End Property

        Friend Sub RegisterWithCalcManager()
        End Sub

        Friend Sub UnRegisterFromCalcManager()
        End Sub

#End Region

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso Me._displayLayout IsNot Nothing Then
                Me._displayLayout.Dispose()
                Me._displayLayout = Nothing
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace
