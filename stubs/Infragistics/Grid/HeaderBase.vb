' Stand-in for the control vendor's HeaderBase, ColumnHeader, GroupHeader and HeadersCollection
' (Infragistics.Win.UltraWinGrid), which are not in the code base: the header of a column, a group or a band (BandHeader
' is in the code base), with its caption, its visible position among the band's headers, its origin and extent in
' the band's row, whether it is fixed, and the band's headers in order. Written from the callers in Infragistics'
' UltraWinGrid folder; only the members they use.
Imports System.ComponentModel
Imports Infragistics.Shared
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinGrid

    Public MustInherit Class HeaderBase
        Inherits ActivateableGridItemBase

        Private _visiblePosition As Integer = -1
        Private _caption As String
        Private _origin As Integer
        Private _fixed As Boolean
        Private _selected As Boolean
        Private _exclusiveColScrollRegion As ColScrollRegion
        Private _inBeforePosChanged As Boolean
        Friend visiblePos As Integer = -1
        Friend FirstItem As Boolean
        Friend LastItem As Boolean

#Region "Caption and kind"

        ''' <summary>The text the header shows (its default caption unless set).</summary>
        Public Property Caption() As String
            Get
                Return If(Me._caption, Me.DefaultHeaderCaption)
            End Get
            Set(ByVal value As String)
                If Not String.Equals(value, Me._caption) Then
                    Me._caption = value
                    Me.NotifyPropChange(PropertyIds.Caption)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeCaption() As Boolean
            Return Me._caption IsNot Nothing
        End Function

        Friend Overridable ReadOnly Property DefaultHeaderCaption() As String
            Get
                Return String.Empty
            End Get
        End Property

        ''' <summary>The column of a column header, Nothing for other headers.</summary>
        Public Overridable ReadOnly Property Column() As UltraGridColumn
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>The group of a group header, Nothing for other headers.</summary>
        Public Overridable ReadOnly Property Group() As UltraGridGroup
            Get
                Return Nothing
            End Get
        End Property

        Friend ReadOnly Property IsGroup() As Boolean
            Get
                Return Me.Group IsNot Nothing
            End Get
        End Property

#End Region

#Region "Position"

        ''' <summary>The position of the header among the band's headers (-1: its place in the collection).</summary>
        Public Overridable Property VisiblePosition() As Integer
            Get
                Return Me._visiblePosition
            End Get
            Set(ByVal value As Integer)
                If value <> Me._visiblePosition Then
                    Me._visiblePosition = value
                    Me.visiblePos = value
                    If Me.Band IsNot Nothing Then Me.Band.DirtyOrderedHeaders()
                    Me.NotifyPropChange(PropertyIds.VisiblePosition)
                End If
            End Set
        End Property

        Protected Overridable Function ShouldSerializeVisiblePosition() As Boolean
            Return Me._visiblePosition >= 0
        End Function

        ''' <summary>The visible position as saved (not resolved to the actual position).</summary>
        Friend ReadOnly Property SerializedVisiblePosition() As Integer
            Get
                Return Me._visiblePosition
            End Get
        End Property

        Friend Sub InternalResetVisiblePos()
            Me._visiblePosition = -1
            Me.visiblePos = -1
        End Sub

        ''' <summary>The left of the header in its band's row.</summary>
        Friend ReadOnly Property Origin() As Integer
            Get
                Return Me._origin
            End Get
        End Property

        Friend Sub SetOrigin(ByVal origin As Integer)
            Me._origin = origin
        End Sub

        ''' <summary>The width of the header, with the row selectors left of it when it is the first.</summary>
        Friend Overridable ReadOnly Property Extent() As Integer
            Get
                Return Me.GetActualWidth(False) + Me.RowSelectorExtent
            End Get
        End Property

        Friend Overridable Function GetActualWidth(ByVal ignoreDraggingWidth As Boolean) As Integer
            Return 0
        End Function

        Friend Overridable Sub InternalSetWidth(ByVal newWidth As Integer, ByVal autofit As Boolean)
        End Sub

        Public Overridable ReadOnly Property Height() As Integer
            Get
                Return If(Me.Band Is Nothing, 0, Me.Band.GetColumnHeaderHeight())
            End Get
        End Property

        Public Overridable ReadOnly Property SizeResolved() As Size
            Get
                Return New Size(Me.Extent, Me.Height)
            End Get
        End Property

        ''' <summary>The width of the row selectors left of the first header (0 for the others).</summary>
        Friend ReadOnly Property RowSelectorExtent() As Integer
            Get
                If Not Me.FirstItem OrElse Me.Band Is Nothing Then Return 0
                Return Me.Band.RowSelectorExtent
            End Get
        End Property

        ''' <summary>Whether the header stays in place when the columns scroll.</summary>
        Public Property Fixed() As Boolean
            Get
                Return Me._fixed
            End Get
            Set(ByVal value As Boolean)
                If value <> Me._fixed Then
                    Me._fixed = value
                    Me.NotifyPropChange(PropertyIds.Fixed)
                End If
            End Set
        End Property

        Friend ReadOnly Property FixedResolved() As Boolean
            Get
                Return Me._fixed AndAlso Me.Band IsNot Nothing AndAlso Me.Band.UseFixedHeaders
            End Get
        End Property

        Public Property ExclusiveColScrollRegion() As ColScrollRegion
            Get
                Return Me._exclusiveColScrollRegion
            End Get
            Set(ByVal value As ColScrollRegion)
                Me._exclusiveColScrollRegion = value
            End Set
        End Property

        Friend Sub SetInBeforePosChanged(ByVal value As Boolean)
            Me._inBeforePosChanged = value
        End Sub

        ''' <summary>Column positions are not synchronized between bands here: nothing to set up.</summary>
        Friend Sub InitSynchronization()
        End Sub

        Friend Sub Synchronize()
        End Sub

        Friend Overridable ReadOnly Property Hidden() As Boolean
            Get
                Return False
            End Get
        End Property

#End Region

#Region "Navigation among the band's column headers"

        Private Function VisibleColumnHeaders() As List(Of HeaderBase)
            Dim list As New List(Of HeaderBase)()
            If Me.Band Is Nothing Then Return list
            Dim headers As HeadersCollection = Me.Band.OrderedColumnHeaders
            For i As Integer = 0 To headers.Count - 1
                If Not headers(i).Hidden Then list.Add(headers(i))
            Next
            Return list
        End Function

        Friend Function GetFirstVisibleCol(ByVal includeNonActivateable As Boolean) As UltraGridColumn
            Dim list As List(Of HeaderBase) = Me.VisibleColumnHeaders()
            Return If(list.Count = 0, Nothing, list(0).Column)
        End Function

        Friend Function GetLastVisibleCol(ByVal includeNonActivateable As Boolean) As UltraGridColumn
            Dim list As List(Of HeaderBase) = Me.VisibleColumnHeaders()
            Return If(list.Count = 0, Nothing, list(list.Count - 1).Column)
        End Function

        Friend Function GetNextVisibleCol(ByVal column As UltraGridColumn, ByVal includeNonActivateable As Boolean) As UltraGridColumn
            Dim list As List(Of HeaderBase) = Me.VisibleColumnHeaders()
            For i As Integer = 0 To list.Count - 2
                If list(i).Column Is column Then Return list(i + 1).Column
            Next
            Return Nothing
        End Function

        Friend Function GetPrevVisibleCol(ByVal column As UltraGridColumn, ByVal includeNonActivateable As Boolean) As UltraGridColumn
            Dim list As List(Of HeaderBase) = Me.VisibleColumnHeaders()
            For i As Integer = 1 To list.Count - 1
                If list(i).Column Is column Then Return list(i - 1).Column
            Next
            Return Nothing
        End Function

        Friend Overridable Function GetRelatedVisibleCol(ByVal column As UltraGridColumn, ByVal navType As NavigateType, ByVal includeNonActivateable As Boolean) As UltraGridColumn
            Select Case navType
                Case NavigateType.First
                    Return Me.GetFirstVisibleCol(includeNonActivateable)
                Case NavigateType.Last
                    Return Me.GetLastVisibleCol(includeNonActivateable)
                Case NavigateType.Next
                    Return Me.GetNextVisibleCol(column, includeNonActivateable)
                Case NavigateType.Prev
                    Return Me.GetPrevVisibleCol(column, includeNonActivateable)
            End Select
            Return Nothing
        End Function

        Friend Overridable Function IsValidDropArea(ByVal dropLocationInfo As DropLocationInfo, ByVal point As Point) As Boolean
            Return False
        End Function

        ''' <summary>The widths the header may be sized to: from its minimum to no limit.</summary>
        Friend Sub GetResizeRange(ByRef minWidth As Integer, ByRef maxWidth As Integer)
            minWidth = If(Me.Column Is Nothing, 8, Math.Max(8, Me.Column.MinWidth))
            maxWidth = Integer.MaxValue
        End Sub

        Friend Sub OnFixedHeaderIndicatorClicked(ByVal csr As ColScrollRegion)
            Me.OnFixedHeaderIndicatorClicked()
        End Sub

        Friend Sub OnFixedHeaderIndicatorClicked()
            Me.Fixed = Not Me._fixed
        End Sub

        Friend Sub OnClickFilterDropDown(ByVal headerElement As UIElement, ByVal altKeyDown As Boolean)
        End Sub

        Friend Sub OnClickFilterDropDown()
        End Sub

#End Region

#Region "Appearance, state and serialization"

        Private _appearanceHolder As AppearanceHolder
        Private _enabled As Boolean = True

        ''' <summary>The header's own appearance.</summary>
        Public ReadOnly Property Appearance() As AppearanceBase
            Get
                If Me._appearanceHolder Is Nothing Then Me.InitAppearanceHolder()
                Return Me._appearanceHolder.Appearance
            End Get
        End Property

        Friend Sub InitAppearanceHolder()
            If Me._appearanceHolder Is Nothing Then Me._appearanceHolder = New AppearanceHolder()
            If Me.Band IsNot Nothing AndAlso Me.Band.Layout IsNot Nothing Then Me._appearanceHolder.Collection = Me.Band.Layout.Appearances
        End Sub

        ''' <summary>Resolves the header's appearance: its own, then the overrides' header appearance.</summary>
        Friend Overridable Sub ResolveAppearance(ByRef appData As AppearanceData, ByRef flags As AppearancePropFlags)
            If Me._appearanceHolder IsNot Nothing AndAlso Me._appearanceHolder.HasAppearance Then Me._appearanceHolder.Appearance.MergeData(appData, flags)
            If Me.Band IsNot Nothing Then
                Me.Band.MergeOverrideAppearances(appData, flags, UltraGridOverride.OverrideAppearanceIndex.Header)
                If Me.Band.Layout IsNot Nothing Then Me.Band.Layout.MergeOverrideAppearances(appData, flags, UltraGridOverride.OverrideAppearanceIndex.Header)
            End If
        End Sub

        Public Property Enabled() As Boolean
            Get
                Return Me._enabled
            End Get
            Set(ByVal value As Boolean)
                If value <> Me._enabled Then
                    Me._enabled = value
                    Me.NotifyPropChange(PropertyIds.Activation)
                End If
            End Set
        End Property

        ''' <summary>The left of the header on the screen of the column scroll region (its origin less the region's scroll
        ''' position; right of the row selectors unless they are asked for).</summary>
        Friend Function GetOnScreenOrigin(ByVal csr As ColScrollRegion, ByVal includeRowSelector As Boolean) As Integer
            Dim origin As Integer = Me.Origin - If(csr Is Nothing, 0, csr.Position)
            If Not includeRowSelector Then origin += Me.RowSelectorExtent
            Return origin
        End Function

        Friend Overridable Function ShouldSerialize() As Boolean
            Return Me.ShouldSerializeCaption() OrElse Me.ShouldSerializeVisiblePosition() OrElse Me._fixed OrElse (Me._appearanceHolder IsNot Nothing AndAlso Me._appearanceHolder.ShouldSerialize())
        End Function

        Friend Overridable Sub Reset()
            Me._caption = Nothing
            Me.InternalResetVisiblePos()
            Me._fixed = False
            If Me._appearanceHolder IsNot Nothing Then Me._appearanceHolder.Reset()
        End Sub

        Friend Sub InitializeFrom(ByVal source As HeaderBase)
            Me._caption = source._caption
            Me._visiblePosition = source._visiblePosition
            Me._fixed = source._fixed
            If source._appearanceHolder IsNot Nothing Then
                Me.InitAppearanceHolder()
                Me._appearanceHolder.InitializeFrom(source._appearanceHolder)
            End If
        End Sub

        Friend Sub InitializeFrom(ByVal source As HeaderBase, ByVal categories As PropertyCategories)
            Me.InitializeFrom(source)
        End Sub

        ''' <summary>Saves the header's settings.</summary>
        Friend Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            If Me._caption IsNot Nothing Then info.AddValue("Caption", Me._caption)
            If Me._visiblePosition >= 0 Then info.AddValue("VisiblePosition", Me._visiblePosition)
            If Me._fixed Then info.AddValue("Fixed", Me._fixed)
        End Sub

        ''' <summary>Loads the settings GetObjectData saved.</summary>
        Friend Sub DeserializeHelper(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            For Each entry As System.Runtime.Serialization.SerializationEntry In info
                Select Case entry.Name
                    Case "Caption"
                        Me._caption = CStr(entry.Value)
                    Case "VisiblePosition"
                        Me._visiblePosition = CInt(entry.Value)
                        Me.visiblePos = Me._visiblePosition
                    Case "Fixed"
                        Me._fixed = CBool(entry.Value)
                End Select
            Next
        End Sub

        ''' <summary>Whether the header (its column) may be sized and swapped.</summary>
        Friend ReadOnly Property AllowSizing() As Boolean
            Get
                Return Me.Band Is Nothing OrElse Me.Band.AllowColSizingResolved <> AllowColSizing.None
            End Get
        End Property

        Friend ReadOnly Property AllowSwapping() As Boolean
            Get
                Return Me.Band IsNot Nothing AndAlso Me.Band.AllowColSwappingResolved <> AllowColSwapping.NotAllowed
            End Get
        End Property

#End Region

#Region "Grid item"

        Friend Overrides Sub CalcSelectionRange(ByVal newSelection As Selected, ByVal clearExistingSelection As Boolean, ByVal [select] As Boolean, ByVal initialSelection As Selected)
            newSelection.Columns.Add(Me)
        End Sub

        Public Overrides ReadOnly Property Band() As UltraGridBand
            Get
                Return If(Me.Column IsNot Nothing, Me.Column.Band, If(Me.Group IsNot Nothing, Me.Group.Band, Nothing))
            End Get
        End Property

        Public Overrides Function [GetUIElement](ByVal rsr As RowScrollRegion, ByVal csr As ColScrollRegion, ByVal verifyElements As Boolean) As UIElement
            If Me.Band Is Nothing OrElse Me.Band.Layout Is Nothing Then Return Nothing
            Dim element As UIElement = Me.Band.Layout.GetUIElement(verifyElements)
            Return If(element Is Nothing, Nothing, element.GetDescendant(GetType(HeaderUIElementBase), New Object() {Me}))
        End Function

        Friend Overrides ReadOnly Property PivotOnRowScrollRegion() As Boolean
            Get
                Return False
            End Get
        End Property

        Friend Overrides ReadOnly Property PivotOnColScrollRegion() As Boolean
            Get
                Return True
            End Get
        End Property

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Overrides Property Selected() As Boolean
            Get
                Return Me._selected
            End Get
            Set(ByVal value As Boolean)
                If value <> Me._selected Then
                    Me._selected = value
                    Me.InvalidateItem()
                End If
            End Set
        End Property

        Friend Overrides ReadOnly Property ActivationResolved() As Activation
            Get
                Return Activation.ActivateOnly
            End Get
        End Property

        Friend Overrides ReadOnly Property SelectionStrategyDefault() As ISelectionStrategy
            Get
                Return If(Me.Band Is Nothing, Nothing, CType(Me.Band, ISelectionStrategyProvider).SelectionStrategyColumn)
            End Get
        End Property

        Friend Overrides ReadOnly Property SelectChangeType() As SelectChange
            Get
                Return SelectChange.Column
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return Me.Caption
        End Function

#End Region

        Public Class HeaderAccessibleObjectBase
            Inherits System.Windows.Forms.AccessibleObject

            Private ReadOnly _header As HeaderBase
            Private ReadOnly _parent As HeadersCollection.HeadersAccessibleObject

            Public Sub New(ByVal header As HeaderBase, ByVal parent As HeadersCollection.HeadersAccessibleObject)
                Me._header = header
                Me._parent = parent
            End Sub

            Public ReadOnly Property Header() As HeaderBase
                Get
                    Return Me._header
                End Get
            End Property

            Friend ReadOnly Property ParentInternal() As HeadersCollection.HeadersAccessibleObject
                Get
                    Return Me._parent
                End Get
            End Property

            Public Overrides ReadOnly Property Parent() As System.Windows.Forms.AccessibleObject
                Get
                    Return Me._parent
                End Get
            End Property

            Public Overrides Property Name() As String
                Get
                    Return Me._header.Caption
                End Get
                Set(ByVal value As String)
                End Set
            End Property
        End Class
    End Class

    ''' <summary>The header of a column; saved with its column (its caption, position and fixed state).</summary>
    <Serializable()> _
    Public Class ColumnHeader
        Inherits HeaderBase
        Implements System.Runtime.Serialization.ISerializable

        Private _column As UltraGridColumn
        Friend proportionalResizeOverride As DefaultableBoolean = DefaultableBoolean.Default

        Public Sub New(ByVal column As UltraGridColumn)
            Me._column = column
        End Sub

        ''' <summary>The header read back; it gets its column when the column is given it (InitColumn).</summary>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            Me.DeserializeHelper(info, context)
        End Sub

        Private Sub ISerializable_GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
            Me.GetObjectData(info, context)
        End Sub

        Public Overrides ReadOnly Property Column() As UltraGridColumn
            Get
                Return Me._column
            End Get
        End Property

        Friend Sub InitColumn(ByVal column As UltraGridColumn)
            Me._column = column
        End Sub

        Friend Overrides ReadOnly Property DefaultHeaderCaption() As String
            Get
                Return If(Me._column Is Nothing, String.Empty, Me._column.Key)
            End Get
        End Property

        Friend Overrides ReadOnly Property Hidden() As Boolean
            Get
                Return Me._column Is Nothing OrElse Me._column.Hidden
            End Get
        End Property

        Friend ReadOnly Property HiddenResolved() As Boolean
            Get
                Return Me.Hidden
            End Get
        End Property

        Friend Overrides Function GetActualWidth(ByVal ignoreDraggingWidth As Boolean) As Integer
            Return If(Me._column Is Nothing, 0, Me._column.GetActualWidth(ignoreDraggingWidth))
        End Function

        ''' <summary>The sort indicator of the header's column.</summary>
        Public Overrides ReadOnly Property SortIndicator() As SortIndicator
            Get
                Return If(Me._column Is Nothing, SortIndicator.None, Me._column.SortIndicator)
            End Get
        End Property

        Friend ReadOnly Property OverallOrigin() As Integer
            Get
                Return Me.Origin - Me.RowSelectorExtent
            End Get
        End Property

        Friend ReadOnly Property OverallExtent() As Integer
            Get
                Return Me.Extent + Me.RowSelectorExtent
            End Get
        End Property

        Friend Function Clone() As ColumnHeader
            Dim copy As New ColumnHeader(Me._column)
            copy.InitializeFrom(Me)
            Return copy
        End Function

        Friend Overloads Sub InitializeFrom(ByVal source As ColumnHeader)
            Me.Caption = source.Caption
            Me.VisiblePosition = source.SerializedVisiblePosition
            Me.Fixed = source.Fixed
        End Sub

        Friend Function ShouldSerialize() As Boolean
            Return Me.ShouldSerializeCaption() OrElse Me.ShouldSerializeVisiblePosition() OrElse Me.Fixed
        End Function

        Public Sub Reset()
            Me.Caption = Nothing
            Me.InternalResetVisiblePos()
            Me.Fixed = False
        End Sub
    End Class

    ''' <summary>The header of a group of columns.</summary>
    Public Class GroupHeader
        Inherits HeaderBase

        Private ReadOnly _group As UltraGridGroup

        Public Sub New(ByVal group As UltraGridGroup)
            Me._group = group
        End Sub

        Public Overrides ReadOnly Property Group() As UltraGridGroup
            Get
                Return Me._group
            End Get
        End Property

        Friend Overrides ReadOnly Property DefaultHeaderCaption() As String
            Get
                Return If(Me._group Is Nothing, String.Empty, Me._group.Key)
            End Get
        End Property
    End Class

    ''' <summary>Headers in order.</summary>
    Public Class HeadersCollection
        Inherits Infragistics.Shared.SubObjectsCollectionBase

        Public Sub New(ByVal initialCapacity As Integer)
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As HeaderBase
            Get
                Return DirectCast(Me.GetItem(index), HeaderBase)
            End Get
        End Property

        Friend Sub Add(ByVal header As HeaderBase)
            Me.InternalAdd(header)
        End Sub

        Friend Sub Clear()
            Me.InternalClear()
        End Sub

        Public ReadOnly Property FirstVisibleHeader() As HeaderBase
            Get
                For i As Integer = 0 To Me.Count - 1
                    If Not Me(i).Hidden Then Return Me(i)
                Next
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property LastVisibleHeader() As HeaderBase
            Get
                For i As Integer = Me.Count - 1 To 0 Step -1
                    If Not Me(i).Hidden Then Return Me(i)
                Next
                Return Nothing
            End Get
        End Property

        Public Class HeadersAccessibleObject
            Inherits System.Windows.Forms.AccessibleObject

            Private ReadOnly _owner As Object

            Public Sub New(ByVal owner As Object)
                Me._owner = owner
            End Sub
        End Class
    End Class

End Namespace
