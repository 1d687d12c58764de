' Holds one grid column's placement settings for a grid-bag row layout: origin, span, weights,
' label position and span, minimum and preferred sizes for the cell and its label, sizing
' permissions and insets. Public setters validate their input and raise a change notification, and
' the two lazily created Insets objects forward their own changes through OnSubObjectPropChanged.
' The resolved origin and span properties copy values from the band's LayoutItemDimensions
' collection and refresh them only when the band's RowLayoutCacheVersion differs from a stored
' stamp. GetObjectData writes only non-default values, and the serialization constructor resets to
' defaults before reading entries back. A deserialized instance has no column until InitColumn is
' called, and CanInitializeFrom matches it to a column by serialized ID, key or unbound index. The
' nested converter turns an instance into a constructor call for designer code.
#Region " Imports "

Imports System
Imports System.ComponentModel
Imports System.Drawing

Imports Infragistics.Shared
Imports Infragistics.Win.Layout
Imports System.Runtime.Serialization
Imports Infragistics.Shared.Serialization

#End Region 'Imports

Namespace Infragistics.Win.UltraWinGrid

    '  The TypeConverter attribute ensures we can
    '  correctly serialize this object type when using CodeDom.
    <Serializable(), TypeConverter(GetType(RowLayoutColumnInfo.RowLayoutColumnInfoTypeConverter))> _
    Public Class RowLayoutColumnInfo
        Inherits Infragistics.Shared.KeyedSubObjectBase
        Implements System.Runtime.Serialization.ISerializable
        Implements Infragistics.Win.Layout.IGridBagConstraint, Infragistics.Win.Layout.ILayoutItem

#Region " Class Constants "

        ' Holds a value that suggests that widget is either the last widget in its
        ' column, or that it will occupy the remainder of a row.  
        Public Const Relative As Int32 = -1

        ' Holds a value that suggests that the widget is the last widget in its 
        ' row or column. 
        Public Const Remainder As Int32 = 0

        ' Holds a value that indicates "use default Span".
        Private Const DEFAULT_SPAN As Int32 = -2

#End Region 'Class Constants

#Region "Constructor"

        ''' <summary>
        ''' Designer-facing overload: it passes DefaultableBoolean.Default as the hidden state, so
        ''' all real setup happens in the three-argument constructor.
        ''' </summary>
        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        Public Sub New(ByVal columnKey As String, ByVal unboundColumnIndex As Int32)
            Me.New(columnKey, unboundColumnIndex, DefaultableBoolean.Default)
        End Sub


        ''' <summary>
        ''' The type converter below looks up exactly this (String, Int32, DefaultableBoolean)
        ''' signature for its InstanceDescriptor. No column is attached here, so Column stays
        ''' Nothing and Key returns the key given as columnKey.
        ''' </summary>
        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        Public Sub New(ByVal columnKey As String, ByVal unboundColumnIndex As Int32, ByVal columnHidden As DefaultableBoolean)
            MyBase.New(columnKey)

            ' Reset does not touch columnHidden, so the value assigned here survives the Reset
            ' call that follows.
            Me.columnHidden = columnHidden

            ' The converter passes -1 for a bound or missing column. CanInitializeFrom only uses
            ' values of 0 or more, and it adds the band's BoundColumnsCount to find the real
            ' column index.
            Me.serializedUnboundColumnIndex = unboundColumnIndex

            ' The field initializers already hold these defaults, so each setter called by Reset
            ' sees an equal value and raises no change notification during construction.
            Me.Reset()

        End Sub 'New

        ''' <summary>
        ''' Passing Nothing ends in an ArgumentNullException from InitColumn, after the base has
        ''' already been built with an empty key.
        ''' </summary>
        Friend Sub New(ByVal column As UltraGridColumn)
            ' The null check has to happen inline because the base constructor call must come
            ' first, before InitColumn can validate the argument.
            MyBase.New(If(column IsNot Nothing, column.Key, ""))

            Me.InitColumn(column)

            Me.Reset()

        End Sub 'New

        ''' <summary>
        ''' Reset runs first because GetObjectData omits every property that still holds its
        ''' default, so those fields must already hold the defaults before the stream is read.
        ''' Entries whose names are not listed below are ignored.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)

            Me.Reset()

            'For now, set column to null
            Me._column = Nothing
            'Deserialize the rest of the properties
            For Each entry As SerializationEntry In info

                ' These names must stay identical to the names GetObjectData writes, or the saved
                ' values are silently skipped and the defaults remain.
                Select Case entry.Name

                    Case TagSerializationName
                        ' The tag entry goes to the base-class helper that pairs with SerializeTag
                        ' in GetObjectData.
                        DeserializeTag(entry)

                    Case "Key"
                        ' The key is written through MyBase because this class's Key setter always
                        ' throws NotSupportedException.
                        MyBase.Key = DirectCast(Utils.DeserializeProperty( _
                    entry, GetType(String), MyBase.Key), String)
                    Case "LabelPosition"
                        ' Each call passes the field's current, already reset, value as the third
                        ' argument to DeserializeProperty.
                        Me._labelPosition = DirectCast(Utils.DeserializeProperty( _
                            entry, GetType(LabelPosition), Me._labelPosition), LabelPosition)
                    Case "LabelSpan"
                        Me._labelSpan = DirectCast(Utils.DeserializeProperty( _
                            entry, GetType(Int32), Me._labelSpan), Int32)
                    Case "MinimumCellSize"
                        Me._minimumCellSize = DirectCast(Utils.DeserializeProperty( _
                            entry, GetType(Size), Me._minimumCellSize), Size)
                    Case "MinimumLabelSize"
                        Me._minimumLabelSize = DirectCast(Utils.DeserializeProperty( _
                            entry, GetType(Size), Me._minimumLabelSize), Size)
                    Case "OriginX"
                        Me._originX = DirectCast(Utils.DeserializeProperty( _
                            entry, GetType(Int32), Me._originX), Int32)
                    Case "OriginY"
                        Me._originY = DirectCast(Utils.DeserializeProperty( _
                            entry, GetType(Int32), Me._originY), Int32)
                    Case "PreferredCellSize"
                        Me._preferredCellSize = DirectCast(Utils.DeserializeProperty( _
                            entry, GetType(Size), Me._preferredCellSize), Size)
                    Case "PreferredLabelSize"
                        Me._preferredLabelSize = DirectCast(Utils.DeserializeProperty( _
                            entry, GetType(Size), Me._preferredLabelSize), Size)
                    Case "SpanX"
                        Me._spanX = DirectCast(Utils.DeserializeProperty( _
                            entry, GetType(Int32), Me._spanX), Int32)
                    Case "SpanY"
                        Me._spanY = DirectCast(Utils.DeserializeProperty( _
                            entry, GetType(Int32), Me._spanY), Int32)
                    Case "WeightX"
                        Me._weightX = DirectCast(Utils.DeserializeProperty( _
                            entry, GetType(Single), Me._weightX), Single)
                    Case "WeightY"
                        Me._weightY = DirectCast(Utils.DeserializeProperty( _
                            entry, GetType(Single), Me._weightY), Single)
                    Case "AllowCellSizing"
                        Me._allowCellSizing = DirectCast(Utils.DeserializeProperty( _
                            entry, GetType(RowLayoutSizing), Me._allowCellSizing), RowLayoutSizing)
                    Case "AllowLabelSizing"
                        Me._allowLabelSizing = DirectCast(Utils.DeserializeProperty( _
                            entry, GetType(RowLayoutSizing), Me._allowLabelSizing), RowLayoutSizing)
                    Case "Column"
                        ' Only the column's serialized ID is kept. _column stays Nothing, and the
                        ' ID is later used by CanInitializeFrom and written again by GetObjectData
                        ' while no column is attached.
                        Me._serializedColumnId = DirectCast(Utils.DeserializeProperty(entry, GetType(SerializedColumnID), Nothing), SerializedColumnID)
                    Case "CellInsets"
                        Me._cellInsets = DirectCast(Utils.DeserializeProperty( _
                            entry, GetType(Insets), Me._cellInsets), Insets)
                    Case "LabelInsets"
                        Me._labelInsets = DirectCast(Utils.DeserializeProperty( _
                            entry, GetType(Insets), Me._labelInsets), Insets)
                    Case "ColumnHidden"
                        ' The hidden state comes from its field initializer rather than from
                        ' Reset, so when this entry is absent it stays Default.
                        Me.columnHidden = DirectCast(Utils.DeserializeProperty( _
                           entry, GetType(DefaultableBoolean), Me.columnHidden), DefaultableBoolean)
                End Select

            Next entry

        End Sub 'New

#End Region 'Constructor

#Region "Protected/Public property overrides"

        ''' <summary>
        ''' The getter prefers the attached column's key, so a renamed column is reported by its
        ''' current key. Without a column it falls back to the key stored at construction or
        ''' deserialization. Internal code changes the key only through MyBase.Key.
        ''' </summary>
        <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
         Browsable(False)> _
        Public Overrides Property Key() As String
            Get
                If Not (Me.Column Is Nothing) Then
                    Return Me.Column.Key
                End If

                Return MyBase.Key
            End Get
            Set(ByVal Value As String)
                ' use a resource string to be translated
                Throw New NotSupportedException(SR.GetString("LER_NotSupportedException_346"))
            End Set
        End Property

        ' Our implementation - releases cellInsets / labelInsets

#End Region 'Protected/Public property overrides

#Region "Methods"


        ''' <summary>
        ''' Releases the insets objects
        ''' </summary>
        Protected Overrides Sub OnDispose()

            ' The handlers removed here are the ones added lazily by the CellInsets and
            ' LabelInsets getters. Unhooking them before dropping the reference stops the insets
            ' from calling OnSubObjectPropChanged on a disposed object.
            If (Not (Me._cellInsets Is Nothing)) Then
                RemoveHandler Me._cellInsets.SubObjectPropChanged, _
                    Me.SubObjectPropChangeHandler
                Me._cellInsets = Nothing
            End If


            If (Not (Me._labelInsets Is Nothing)) Then
                RemoveHandler Me._labelInsets.SubObjectPropChanged, _
                    Me.SubObjectPropChangeHandler
                Me._labelInsets = Nothing
            End If


            ' The base dispose runs last, after the insets owned by this object are released.
            MyBase.OnDispose()
        End Sub 'OnDispose

        ''' <summary>
        ''' Attaches the column after construction or deserialization. MyBase.Key is updated as
        ''' well, so the stored key matches the column's key at the moment of attachment.
        ''' </summary>
        Friend Sub InitColumn(ByVal column As UltraGridColumn)

            If column Is Nothing Then
                Throw New ArgumentNullException("column")
            End If


            MyBase.Key = column.Key
            Me._column = column

        End Sub

        ' There are a couple different methods where the offsetting and resizing by the insets happens.
        ' Call it in each place to make sure it happens consistently.
        Friend Shared Function ApplyInsets(ByVal rect As Rectangle, ByVal insets As Insets) As Rectangle
            ' Moves the rectangle in by the left and top insets and shrinks it by both sides. For
            ' example, rect (10,20,100,50) with insets L2 T3 R4 B5 becomes (12,23,94,42).
            ' Rectangle is a structure passed ByVal, so only the returned copy changes. With
            ' Nothing insets the input is returned as is, and the result is not clamped.
            If Not insets Is Nothing Then
                rect.X += insets.Left
                rect.Y += insets.Top
                rect.Width -= insets.Left + insets.Right
                rect.Height -= insets.Top + insets.Bottom
            End If
            Return rect
        End Function 'ApplyInsets


        ' There are a couple different methods where the insets of an item are needed.
        ' Call it in each place to make sure it happens consistently.
        Friend Shared Function GetItemInsetsHelper(ByVal item As ILayoutItem) As Insets
            ' An item that is not an IGridBagConstraint, or one whose Insets is Nothing, gets the
            ' shared emptyInsets. For this class the interface property always returns that shared
            ' object too, so callers must treat the result as read-only.
            Dim constraint As IGridBagConstraint = TryCast(item, IGridBagConstraint)
            Dim insets As Insets = If(constraint IsNot Nothing, constraint.Insets, Nothing)

            If insets Is Nothing Then
                Return emptyInsets
            End If

            Return insets
        End Function 'GetItemInsetsHelper

        ''' <summary>
        ''' Lazy cache behind the four resolved origin and span properties. With no column or band
        ''' it returns at once and leaves the cached values unchanged, which are 0 if they were
        ''' never filled.
        ''' </summary>
        Private Sub VerifyLayoutItemDimensions()
            If Me.Column Is Nothing OrElse Me.Column.Band Is Nothing Then
                Return
            End If

            Dim layoutItemDimensions As GridBagLayoutItemDimensionsCollection = Me.Column.Band.LayoutItemDimensions

            ' The work runs only when the band's cache version has moved since the last check. The
            ' stamp is stored before the values are read, so a repeated call within the same
            ' version costs only this comparison.
            If Me.verifiedLayoutDimensionsVersion <> Me.Column.Band.RowLayoutCacheVersion Then

                Me.verifiedLayoutDimensionsVersion = Me.Column.Band.RowLayoutCacheVersion

                ' When the band has computed dimensions for this item, those are used. Otherwise
                ' the raw settings are used in the Else branch.
                If layoutItemDimensions.Exists(Me) Then

                    Dim dimensions As GridBagLayoutItemDimensions = layoutItemDimensions(Me)
                    Me.cachedOriginXResolved = dimensions.OriginX
                    Me.cachedOriginYResolved = dimensions.OriginY
                    Me.cachedSpanXResolved = dimensions.SpanX
                    Me.cachedSpanYResolved = dimensions.SpanY

                    ' SpanX goes through its getter here, which maps the default span to 2, so
                    ' only an explicit Remainder (0) or Relative (-1) adds 1. For example, a
                    ' computed SpanX of 3 with SpanX set to Relative caches 4.
                    If SpanX = RowLayoutColumnInfo.Remainder OrElse RowLayoutColumnInfo.Relative = SpanX Then
                        Me.cachedSpanXResolved += 1
                    End If

                    If SpanY = RowLayoutColumnInfo.Remainder OrElse RowLayoutColumnInfo.Relative = SpanY Then
                        Me.cachedSpanYResolved += 1
                    End If

                Else

                    ' Fallback when the band has no entry: origins keep their raw values,
                    ' including Relative (-1). Negative spans become 2, so both _spanX = -2 and
                    ' _spanX = -1 give 2, while Remainder (0) is not negative and stays 0.
                    Me.cachedOriginXResolved = Me._originX
                    Me.cachedOriginYResolved = Me._originY
                    Me.cachedSpanXResolved = Me._spanX
                    Me.cachedSpanYResolved = Me._spanY

                    If Me.cachedSpanXResolved < 0 Then
                        Me.cachedSpanXResolved = 2
                    End If

                    If Me.cachedSpanYResolved < 0 Then
                        Me.cachedSpanYResolved = 2
                    End If

                End If

                ' The cell is positioned unless the label is shown alone, and the label is
                ' positioned unless it is hidden. These flags are recomputed only when the version
                ' changes, so a LabelPosition change shows up in them only after the band's cache
                ' version moves.
                Me._shouldPositionCellElement = Infragistics.Win.UltraWinGrid.LabelPosition.LabelOnly <> Me.LabelPositionResolved
                Me._shouldPositionLabelElement = Infragistics.Win.UltraWinGrid.LabelPosition.None <> Me.LabelPositionResolved

            End If

        End Sub 'VerifyLayoutItemDimensions

        ''' <summary>
        ''' Plain storage for the last cell item rectangle assigned from outside. CachedHeaderRect
        ''' and CachedOverallCellRect combine it with the header rectangle.
        ''' </summary>
        Friend Property CachedItemRectCell() As Rectangle
            Get
                Return Me._cachedItemRectCell
            End Get
            Set(ByVal value As Rectangle)
                Me._cachedItemRectCell = value
            End Set
        End Property

        ''' <summary>
        ''' Plain storage for the last header item rectangle, read by CachedHeaderRect and
        ''' CachedOverallCellRect.
        ''' </summary>
        Friend Property CachedItemRectHeader() As Rectangle
            Get
                Return Me._cachedItemRectHeader
            End Get
            Set(ByVal value As Rectangle)
                Me._cachedItemRectHeader = value
            End Set
        End Property

        Friend ReadOnly Property CachedHeaderRect() As Rectangle
            Get
                ' When headers are laid out in their own area, the header rectangle stands alone.
                ' Otherwise the label sits with the cell, and both are combined. For example, cell
                ' (10,10,50,20) with header (10,30,50,15) gives (10,10,50,35). An empty rectangle
                ' at (0,0) would stretch the union to the origin.
                If Column.Band.AreColumnHeadersInSeparateLayoutArea Then
                    Return Me.CachedItemRectHeader
                Else
                    Return Rectangle.Union(Me.CachedItemRectCell, Me.CachedItemRectHeader)
                End If
            End Get
        End Property

        ' The overall cell rect which includes the background of the cell
        ' but not the label
        Friend Property CachedOverallCellRect() As Rectangle
            Get
                ' This builds the same bounding box as Rectangle.Union, but only when the header
                ' shares the cell's area and is not hidden. Otherwise the cell rectangle alone is
                ' the overall rectangle.
                If Me.IsHeaderVisibleWithCell Then
                    Return Rectangle.FromLTRB( _
                        Math.Min(Me._cachedItemRectCell.Left, Me._cachedItemRectHeader.Left), _
                        Math.Min(Me._cachedItemRectCell.Top, Me._cachedItemRectHeader.Top), _
                        Math.Max(Me._cachedItemRectCell.Right, Me._cachedItemRectHeader.Right), _
                        Math.Max(Me._cachedItemRectCell.Bottom, Me._cachedItemRectHeader.Bottom))
                End If

                Return Me._cachedItemRectCell
            End Get
            Set(ByVal value As Rectangle)
                ' The setter writes only the cell rectangle, so reading the property back can
                ' return a larger rectangle when the header is visible with the cell.
                Me._cachedItemRectCell = value
            End Set
        End Property

        ' In support of VS 2005 designer support
        Friend Sub InitializeFrom(ByVal source As RowLayoutColumnInfo)
            ' Copies every setting from another instance straight into the fields. This bypasses
            ' the setters, so no validation runs and no change notifications are raised. Nothing
            ' resets everything instead. The column, key and serialized ID are not copied. The
            ' version stamp is decremented at the end so it no longer equals the band's version,
            ' which makes the next resolved-property read reload the cache.
            If source Is Nothing Then
                Reset()
                Exit Sub
            End If

            Me._labelPosition = source._labelPosition
            Me._labelSpan = source._labelSpan
            Me._minimumCellSize = source._minimumCellSize
            Me._minimumLabelSize = source._minimumLabelSize
            Me._preferredCellSize = source._preferredCellSize
            Me._preferredLabelSize = source._preferredLabelSize
            Me._originX = source._originX
            Me._originY = source._originY
            Me._spanX = source._spanX
            Me._spanY = source._spanY
            Me._weightX = source._weightX
            Me._weightY = source._weightY
            Me._allowCellSizing = source._allowCellSizing
            Me._allowLabelSizing = source._allowLabelSizing
            ' Insets are copied only when the source's insets are non-default. Otherwise this
            ' object's existing insets keep their values. Reading CellInsets creates the target
            ' and hooks its handler if it did not exist yet.
            If source.ShouldSerializeCellInsets Then
                Me.CellInsets.CopyFrom(source._cellInsets)
            End If
            If source.ShouldSerializeLabelInsets Then
                Me.LabelInsets.CopyFrom(source._labelInsets)
            End If
            Me.columnHidden = source.columnHidden

            ' Force the UI to verify dimensions 
            Me.verifiedLayoutDimensionsVersion -= 1
        End Sub

        ' In support of VS 2005 designer support
        Friend Function CanInitializeFrom(ByVal rowLayoutColumnInfo As RowLayoutColumnInfo) As Boolean
            ' Decides whether the argument, typically a deserialized instance with no column,
            ' describes the same column as this one. The argument must not be Nothing, because it
            ' is dereferenced at once.
            Dim oldColumn As UltraGridColumn = rowLayoutColumnInfo._column
            Dim newColumn As UltraGridColumn = Me.Column

            ' The argument's column is looked up only when it has none and this instance is
            ' attached to a band. An argument that already has a column skips straight to the
            ' comparison below.
            If oldColumn Is Nothing AndAlso newColumn IsNot Nothing AndAlso newColumn.Band IsNot Nothing Then

                ' The lookup uses the first source that is present, in order: serialized ID, then
                ' a key that exists in the band, then the unbound index. A present ID wins even if
                ' GetMatchingColumn finds nothing, and the key is then not tried.
                If rowLayoutColumnInfo._serializedColumnId IsNot Nothing Then

                    oldColumn = newColumn.Band.GetMatchingColumn(rowLayoutColumnInfo._serializedColumnId)

                ElseIf rowLayoutColumnInfo.Key IsNot Nothing AndAlso rowLayoutColumnInfo.Key.Length > 0 AndAlso newColumn.Band.Columns.Exists(rowLayoutColumnInfo.Key) Then

                    oldColumn = newColumn.Band.Columns(rowLayoutColumnInfo.Key)

                ElseIf rowLayoutColumnInfo.serializedUnboundColumnIndex >= 0 Then

                    ' Unbound indexes are stored relative to the bound columns. For example, index
                    ' 1 with 5 bound columns gives column 6, which is used only if the band has
                    ' more than 6 columns.
                    Dim columnIndex As Int32 = rowLayoutColumnInfo.serializedUnboundColumnIndex + newColumn.Band.Columns.BoundColumnsCount

                    If columnIndex >= 0 AndAlso columnIndex < newColumn.Band.Columns.Count Then
                        oldColumn = newColumn.Band.Columns(columnIndex)
                    End If
                End If
            End If

            ' This is an identity test, so it also returns True when both columns are Nothing.
            If newColumn Is oldColumn Then
                Return True
            End If

            ' Different column objects still match when their keys are equal. String.Equals
            ' compares them ordinally and case-sensitively.
            If oldColumn IsNot Nothing AndAlso newColumn IsNot Nothing AndAlso oldColumn.Key IsNot Nothing AndAlso oldColumn.Key.Equals(newColumn.Key) Then
                Return True
            End If

            Return False
        End Function

#End Region 'Methods

#Region "Properties"

        Friend ReadOnly Property AllowCellSizingResolved() As RowLayoutSizing
            Get
                ' Checks run in a fixed order: design mode allows both directions, then any grid
                ' that is not an UltraGrid, including a missing grid, allows none, then an
                ' explicit setting, then the band's resolved value. A column must be attached, or
                ' this line throws.
                Dim grid As UltraGridBase = Column.Band.Layout.Grid

                If grid IsNot Nothing AndAlso grid.DesignMode Then
                    Return RowLayoutSizing.Both
                End If

                If Not TypeOf grid Is UltraGrid Then
                    Return RowLayoutSizing.None
                End If

                If Me._allowCellSizing <> RowLayoutSizing.Default Then
                    Return Me._allowCellSizing
                End If

                Return Column.Band.AllowRowLayoutCellSizingResolved
            End Get
        End Property

        Friend ReadOnly Property AllowLabelSizingResolved() As RowLayoutSizing
            Get
                ' Same resolution order as AllowCellSizingResolved, using the label setting and
                ' the band's label default.
                Dim grid As UltraGridBase = Column.Band.Layout.Grid

                If grid IsNot Nothing AndAlso grid.DesignMode Then
                    Return RowLayoutSizing.Both
                End If

                If Not TypeOf grid Is UltraGrid Then
                    Return RowLayoutSizing.None
                End If

                If Me._allowLabelSizing <> RowLayoutSizing.Default Then
                    Return Me._allowLabelSizing
                End If

                Return Column.Band.AllowRowLayoutLabelSizingResolved
            End Get
        End Property

        Friend ReadOnly Property SpansEntireLayoutHeight() As Boolean
            Get
                ' The flag is written only through InternalSetSpansEntireLayoutHeight. The getter
                ' first calls the band's VerifyRowLayoutCache so that any pending recalculation
                ' can run before the flag is read.
                Column.Band.VerifyRowLayoutCache()

                Return Me._spansEntireLayoutHeight
            End Get
        End Property

        Friend Sub InternalSetSpansEntireLayoutHeight(ByVal val As Boolean)
            Me._spansEntireLayoutHeight = val
        End Sub

        Friend ReadOnly Property LabelSpanResolved() As Int32
            Get
                ' There is no band-level fallback, so this is always the stored LabelSpan, which
                ' is 1 unless set.
                Return Me.LabelSpan
            End Get
        End Property

        ''' <summary>
        ''' This value is set only in VerifyLayoutItemDimensions, and reading it does not trigger
        ''' that check. It reflects the last verification and is False until one has run.
        ''' </summary>
        Friend ReadOnly Property ShouldPositionCellElement() As Boolean
            Get
                Return Me._shouldPositionCellElement
            End Get
        End Property

        ''' <summary>
        ''' Like ShouldPositionCellElement, this is set only in VerifyLayoutItemDimensions and is
        ''' False before the first verification.
        ''' </summary>
        Friend ReadOnly Property ShouldPositionLabelElement() As Boolean
            Get
                Return Me._shouldPositionLabelElement
            End Get
        End Property

        Friend ReadOnly Property IsHeaderVisibleWithCell() As Boolean
            Get
                ' All three conditions must hold. For example, a LabelSpan of 0 or a resolved
                ' position of None keeps the label out of the cell's area even when headers share
                ' the layout area.
                Return (Not Me.Column.Band.AreColumnHeadersInSeparateLayoutArea _
                    AndAlso Me.LabelSpan > 0 _
                    AndAlso Infragistics.Win.UltraWinGrid.LabelPosition.None <> Me.LabelPositionResolved)
            End Get
        End Property

        ''' <summary>
        ''' This is the fallback the WeightX getter returns when no positive weight is set. It is
        ''' never serialized. Setting it raises no change notification, and a negative value throws
        ''' only when it differs from the current one.
        ''' </summary>
        Friend Property WeightXDefault() As Single
            Get
                Return Me._weightXDefault
            End Get
            Set(ByVal Value As Single)
                If Value <> Me._weightXDefault Then
                    If Value < 0.0F Then
                        Throw New ArgumentOutOfRangeException("WeightXDefault", _
                            SR.GetString("LER_ArguementOutOfRangeException10"))

                    End If

                    Me._weightXDefault = Value

                End If
            End Set
        End Property

#End Region 'Properties

#Region "Properties"

#Region "Public Properties"

        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced), _
        DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property Column() As UltraGridColumn
            Get
                ' This is Nothing after deserialization until InitColumn attaches a column.
                ' Members that reach Column.Band assume a column is attached.
                Return Me._column
            End Get
        End Property

        <LocalizedDescription("LDR_RowLayoutColumnInfo_P_LabelPosition")> _
        Public Property LabelPosition() As LabelPosition
            Get
                Return Me._labelPosition
            End Get
            Set(ByVal Value As LabelPosition)
                ' An unchanged value returns early, so validation and notification happen only for
                ' real changes. Undefined enum values are rejected before the field is touched.
                If Me._labelPosition <> Value Then
                    If Not System.Enum.IsDefined(GetType(LabelPosition), Value) Then
                        Throw New System.ComponentModel.InvalidEnumArgumentException("LabelPosition", _
                            CInt(Value), _
                            GetType(LabelPosition))
                    End If

                    Me._labelPosition = Value

                    Me.NotifyPropChange(PropertyIds.LabelPosition)
                End If
            End Set
        End Property

        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced), _
         Browsable(False), _
         DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property LabelPositionResolved() As LabelPosition
            Get
                ' Default defers to the band's resolved row-layout label position, which requires
                ' an attached column. Any explicit value is returned as is.
                If Infragistics.Win.UltraWinGrid.LabelPosition.Default <> Me.LabelPosition Then
                    Return Me.LabelPosition
                End If

                Return Me.Column.Band.RowLayoutLabelPositionResolved
            End Get
        End Property

        <LocalizedDescription("LDR_RowLayoutColumnInfo_P_LabelSpan")> _
        Public Property LabelSpan() As Int32
            Get
                Return Me._labelSpan
            End Get
            Set(ByVal Value As Int32)
                ' Zero is allowed. It makes IsHeaderVisibleWithCell False, so the label gets no
                ' share of the cell's area. Negative values throw.
                If Me._labelSpan <> Value Then
                    If Value < 0 Then
                        Throw New ArgumentOutOfRangeException("LabelSpan", _
                            Value, _
                            SR.GetString("LER_ArguementOutOfRangeException1"))
                    End If

                    Me._labelSpan = Value

                    Me.NotifyPropChange(PropertyIds.LabelSpan)
                End If
            End Set
        End Property

        <LocalizedDescription("LDR_RowLayoutColumnInfo_P_MinimumLabelSize")> _
        Public Property MinimumLabelSize() As Size
            Get
                Return Me._minimumLabelSize
            End Get
            Set(ByVal Value As Size)
                ' A negative width or height throws. Size.Empty is the default and marks the value
                ' as not set for serialization. The other three size properties follow the same
                ' rule.
                If Me._minimumLabelSize <> Value Then
                    If Value.Width < 0 OrElse Value.Height < 0 Then
                        Throw New ArgumentOutOfRangeException("MinimumLabelSize", _
                            Value, _
                            SR.GetString("LER_ArguementOutOfRangeException2"))
                    End If

                    Me._minimumLabelSize = Value

                    Me.NotifyPropChange(PropertyIds.MinimumLabelSize)
                End If
            End Set
        End Property


        <LocalizedDescription("LDR_RowLayoutColumnInfo_P_PreferredLabelSize")> _
        Public Property PreferredLabelSize() As Size
            Get
                Return Me._preferredLabelSize
            End Get
            Set(ByVal Value As Size)
                If Me._preferredLabelSize <> Value Then
                    ' Same validation as MinimumLabelSize: both dimensions must be zero or more.
                    If Value.Width < 0 OrElse Value.Height < 0 Then
                        Throw New ArgumentOutOfRangeException("PreferredLabelSize", _
                            Value, _
                            SR.GetString("LER_ArguementOutOfRangeException3"))
                    End If

                    Me._preferredLabelSize = Value

                    Me.NotifyPropChange(PropertyIds.PreferredLabelSize)
                End If
            End Set
        End Property


        <LocalizedDescription("LDR_RowLayoutColumnInfo_P_MinimumCellSize")> _
        Public Property MinimumCellSize() As Size
            Get
                Return Me._minimumCellSize
            End Get
            Set(ByVal Value As Size)
                If Me._minimumCellSize <> Value Then
                    ' Same rule for the cell's minimum size: an unchanged value returns early, and
                    ' a negative component throws.
                    If Value.Width < 0 OrElse Value.Height < 0 Then
                        Throw New ArgumentOutOfRangeException("MinimumCellSize", _
                            Value, _
                            SR.GetString("LER_ArguementOutOfRangeException4"))
                    End If

                    Me._minimumCellSize = Value

                    Me.NotifyPropChange(PropertyIds.MinimumCellSize)
                End If
            End Set
        End Property

        <LocalizedDescription("LDR_RowLayoutColumnInfo_P_PreferredCellSize")> _
        Public Property PreferredCellSize() As Size
            Get
                Return Me._preferredCellSize
            End Get
            Set(ByVal Value As Size)
                If Me._preferredCellSize <> Value Then
                    ' Same rule for the cell's preferred size, which the Initialize overloads also
                    ' set through this setter.
                    If Value.Width < 0 OrElse Value.Height < 0 Then
                        Throw New ArgumentOutOfRangeException("PreferredCellSize", _
                            Value, _
                            SR.GetString("LER_ArguementOutOfRangeException5"))
                    End If

                    Me._preferredCellSize = Value

                    Me.NotifyPropChange(PropertyIds.PreferredCellSize)
                End If
            End Set
        End Property

        <LocalizedDescription("LDR_RowLayoutColumnInfo_P_OriginX"), _
         MergableProperty(False)> _
        Public Property OriginX() As Int32
            Get
                Return Me._originX
            End Get
            Set(ByVal Value As Int32)
                If Me._originX <> Value Then
                    ' Values of 0 or more are accepted, and so is Relative (-1). For example, -2
                    ' throws.
                    If Value < 0 AndAlso Relative <> Value Then
                        Throw New ArgumentOutOfRangeException("OriginX", Value, SR.GetString("LER_ArguementOutOfRangeException6"))
                    End If
                    Me._originX = Value
                    Me.NotifyPropChange(PropertyIds.OriginX)
                End If
            End Set
        End Property

        <LocalizedDescription("LDR_RowLayoutColumnInfo_P_OriginY"), _
         MergableProperty(False)> _
        Public Property OriginY() As Int32
            Get
                Return Me._originY
            End Get
            Set(ByVal Value As Int32)
                If Me._originY <> Value Then
                    ' Same range as OriginX: 0 or more, or Relative.
                    If Value < 0 AndAlso Relative <> Value Then
                        Throw New ArgumentOutOfRangeException("OriginY", Value, SR.GetString("LER_ArguementOutOfRangeException7"))
                    End If
                    Me._originY = Value
                    Me.NotifyPropChange(PropertyIds.OriginY)
                End If
            End Set
        End Property

        <LocalizedDescription("LDR_RowLayoutColumnInfo_P_SpanX")> _
        Public Property SpanX() As Int32
            Get
                ' The DEFAULT_SPAN marker is reported as 2, so callers, including the grid-bag
                ' interface, never see -2. The raw field keeps -2 so that serialization can still
                ' tell the default apart from an explicit 2.
                If (Me._spanX = DEFAULT_SPAN) Then
                    Return 2
                End If

                Return Me._spanX
            End Get
            Set(ByVal Value As Int32)
                If Me._spanX <> Value Then

                    ' Positive spans are accepted, and so are three markers: Remainder (0),
                    ' Relative (-1) and DEFAULT_SPAN (-2). For example, -3 throws.
                    If Value <= 0 AndAlso Remainder <> Value AndAlso Relative <> Value AndAlso DEFAULT_SPAN <> Value Then
                        Throw New ArgumentOutOfRangeException("SpanX", Value, SR.GetString("LER_ArguementOutOfRangeException8"))
                    End If

                    Me._spanX = Value

                    Me.NotifyPropChange(PropertyIds.SpanX)

                End If
            End Set
        End Property


        <LocalizedDescription("LDR_RowLayoutColumnInfo_P_SpanY")> _
        Public Property SpanY() As Int32
            Get
                ' Same default mapping as SpanX: the -2 marker reads as 2.
                If (Me._spanY = DEFAULT_SPAN) Then
                    Return 2
                End If

                Return Me._spanY
            End Get
            Set(ByVal Value As Int32)

                If Me._spanY <> Value Then
                    ' Same accepted set as SpanX: positive, 0, -1 or -2.
                    If Value <= 0 AndAlso Remainder <> Value AndAlso Relative <> Value AndAlso DEFAULT_SPAN <> Value Then
                        Throw New ArgumentOutOfRangeException("SpanY", Value, SR.GetString("LER_ArguementOutOfRangeException9"))
                    End If

                    Me._spanY = Value
                    Me.NotifyPropChange(PropertyIds.SpanY)
                End If
            End Set
        End Property

        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced), _
        Browsable(False), _
        DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property OriginXResolved() As Int32
            Get
                ' Refreshes the cache if the band's version has changed, then returns the cached
                ' origin. Without a column or band, it returns whatever was cached last, which is
                ' 0 initially.
                Me.VerifyLayoutItemDimensions()

                Return Me.cachedOriginXResolved
            End Get
        End Property


        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced), _
        Browsable(False), _
        DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property OriginYResolved() As Int32
            Get
                ' Same lazy refresh as OriginXResolved, for the vertical origin.
                Me.VerifyLayoutItemDimensions()

                Return Me.cachedOriginYResolved
            End Get
        End Property

        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced), _
        Browsable(False), _
        DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property SpanXResolved() As Int32
            Get
                ' A span of Remainder or Relative comes back one larger than the band's computed
                ' span, as traced in VerifyLayoutItemDimensions.
                Me.VerifyLayoutItemDimensions()

                Return Me.cachedSpanXResolved
            End Get
        End Property

        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced), _
        Browsable(False), _
        DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property SpanYResolved() As Int32
            Get
                ' Same caching and +1 adjustment as SpanXResolved, for the vertical span.
                Me.VerifyLayoutItemDimensions()

                Return Me.cachedSpanYResolved
            End Get
        End Property

        <LocalizedDescription("LDR_RowLayoutColumnInfo_P_WeightX")> _
        Public Property WeightX() As Single
            Get

                ' Only a positive stored weight is returned. For example, a stored 0 with
                ' WeightXDefault at 0.5 reads as 0.5.
                If Me._weightX > 0.0F Then
                    Return Me._weightX
                End If

                Return Me._weightXDefault

            End Get

            Set(ByVal Value As Single)

                ' The comparison uses the raw field, so setting 0.5 while the field is 0 and the
                ' default is 0.5 still notifies, even though the getter's value does not change.
                If Me._weightX <> Value Then

                    If Value < 0.0F Then
                        Throw New ArgumentOutOfRangeException("WeightX", SR.GetString("LER_ArguementOutOfRangeException10"))
                    End If

                    Me._weightX = Value

                    Me.NotifyPropChange(PropertyIds.WeightX)
                End If
            End Set
        End Property

        <LocalizedDescription("LDR_RowLayoutColumnInfo_P_WeightY")> _
        Public Property WeightY() As Single
            Get
                ' Unlike WeightX, there is no default fallback, so the stored value is returned
                ' directly.
                Return Me._weightY
            End Get

            Set(ByVal Value As Single)
                If Me._weightY <> Value Then
                    ' Zero is allowed and is the default. Only negative weights throw.
                    If Value < 0.0F Then
                        Throw New ArgumentOutOfRangeException("WeightY", SR.GetString("LER_ArguementOutOfRangeException11"))
                    End If

                    Me._weightY = Value

                    Me.NotifyPropChange(PropertyIds.WeightY)

                End If
            End Set
        End Property

        <LocalizedDescription("LDR_RowLayoutColumnInfo_P_AllowCellSizing")> _
        Public Property AllowCellSizing() As RowLayoutSizing
            Get
                Return Me._allowCellSizing
            End Get
            Set(ByVal Value As RowLayoutSizing)
                ' Only an undefined enum value throws. Unlike the layout properties, this setter
                ' raises no change notification.
                If Me._allowCellSizing <> Value Then
                    If Not System.Enum.IsDefined(GetType(RowLayoutSizing), Value) Then
                        Throw New System.ComponentModel.InvalidEnumArgumentException("AllowCellSizing", _
                            CInt(Value), _
                            GetType(RowLayoutSizing))
                    End If

                    Me._allowCellSizing = Value
                End If
            End Set
        End Property

        <LocalizedDescription("LDR_RowLayoutColumnInfo_P_AllowLabelSizing")> _
        Public Property AllowLabelSizing() As RowLayoutSizing
            Get
                Return Me._allowLabelSizing
            End Get
            Set(ByVal Value As RowLayoutSizing)
                If Me._allowLabelSizing <> Value Then
                    ' Same validation as AllowCellSizing, and it also raises no change
                    ' notification.
                    If Not System.Enum.IsDefined(GetType(RowLayoutSizing), Value) Then
                        Throw New System.ComponentModel.InvalidEnumArgumentException("AllowLabelSizing", _
                            CInt(Value), _
                            GetType(RowLayoutSizing))
                    End If

                    Me._allowLabelSizing = Value

                End If
            End Set
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
         LocalizedDescription("LDR_RowLayoutColumnInfo_P_CellInsets")> _
        Public ReadOnly Property CellInsets() As Insets
            Get
                ' The insets are created on first read, and the handler is hooked at the same
                ' moment, so every Insets object this getter creates reports into
                ' OnSubObjectPropChanged. Code that only needs to test the value should read
                ' _cellInsets, so it does not allocate.
                If Me._cellInsets Is Nothing Then
                    Me._cellInsets = New Insets()

                    AddHandler Me._cellInsets.SubObjectPropChanged, _
                        Me.SubObjectPropChangeHandler
                End If

                Return Me._cellInsets
            End Get
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
        LocalizedDescription("LDR_RowLayoutColumnInfo_P_LabelInsets")> _
        Public ReadOnly Property LabelInsets() As Insets
            Get
                ' Lazy creation and hook-up work the same way as for CellInsets.
                If Me._labelInsets Is Nothing Then
                    Me._labelInsets = New Insets()

                    AddHandler Me._labelInsets.SubObjectPropChanged, _
                        Me.SubObjectPropChangeHandler
                End If

                Return Me._labelInsets
            End Get
        End Property

#End Region 'Public Properties

#End Region ' Properties

#Region "Methods"

#Region "protected Methods"

        Protected Function ShouldSerializeLabelPosition() As Boolean

            ' Each ShouldSerialize test compares the raw field with the value its Reset method
            ' writes, so the serialized set and the reset defaults stay in step.
            Return Me._labelPosition <> Infragistics.Win.UltraWinGrid.LabelPosition.Default

        End Function
        Protected Function ShouldSerializeOriginX() As Boolean
            Return Me._originX <> Relative

        End Function
        Protected Function ShouldSerializeOriginY() As Boolean
            Return Me._originY <> Relative
        End Function
        Protected Function ShouldSerializeSpanX() As Boolean
            ' The raw field is tested, so an explicit SpanX of 2 is serialized even though it
            ' reads the same as the -2 default.
            Return Me._spanX <> DEFAULT_SPAN
        End Function
        Protected Function ShouldSerializeSpanY() As Boolean
            Return Me._spanY <> DEFAULT_SPAN
        End Function
        Protected Function ShouldSerializeWeightX() As Boolean
            ' The raw weight is tested, so a value that comes only from WeightXDefault is not
            ' persisted.
            Return Me._weightX <> 0.0F
        End Function
        Protected Function ShouldSerializeWeightY() As Boolean
            Return Me._weightY <> 0.0F
        End Function
        Protected Function ShouldSerializeLabelSpan() As Boolean
            Return Me._labelSpan <> 1
        End Function
        Protected Function ShouldSerializeMinimumLabelSize() As Boolean
            Return Size.Empty <> Me._minimumLabelSize
        End Function
        Protected Function ShouldSerializePreferredLabelSize() As Boolean
            Return Size.Empty <> Me._preferredLabelSize
        End Function
        Protected Function ShouldSerializeMinimumCellSize() As Boolean
            Return Size.Empty <> Me._minimumCellSize
        End Function
        Protected Function ShouldSerializePreferredCellSize() As Boolean
            Return Size.Empty <> Me._preferredCellSize
        End Function
        Protected Function ShouldSerializeAllowCellSizing() As Boolean
            Return Me._allowCellSizing <> RowLayoutSizing.Default
        End Function
        Protected Function ShouldSerializeAllowLabelSizing() As Boolean
            Return Me._allowLabelSizing <> RowLayoutSizing.Default
        End Function
        Protected Function ShouldSerializeCellInsets() As Boolean
            ' Insets count only if they were created and hold a non-default value. Checking the
            ' field first avoids creating them through the getter.
            Return Me._cellInsets IsNot Nothing AndAlso Me._cellInsets.ShouldSerialize()
        End Function
        Protected Function ShouldSerializeLabelInsets() As Boolean
            Return Me._labelInsets IsNot Nothing AndAlso Me._labelInsets.ShouldSerialize()
        End Function

        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As Infragistics.Shared.PropChangeInfo)
            ' Sources are compared by reference with the two owned insets, and the change is
            ' re-raised under the matching property ID with the original change chained. Changes
            ' from any other source are ignored.
            If (propChange.Source Is Me._cellInsets) Then
                Me.NotifyPropChange(PropertyIds.CellInsets, propChange)
            ElseIf (propChange.Source Is Me._labelInsets) Then
                Me.NotifyPropChange(PropertyIds.LabelInsets, propChange)
            End If
        End Sub


#End Region ' protected Methods

#Region "Public Methods"

#Region " Initialize "

        ''' <summary>
        ''' All overloads assign through the public setters, so validation and notifications apply.
        ''' If a later value throws, the values assigned before it stay set.
        ''' </summary>
        Public Sub Initialize(ByVal originX As Int32, ByVal originY As Int32)
            Me.OriginX = originX
            Me.OriginY = originY
        End Sub

        Public Sub Initialize(ByVal originX As Int32, ByVal originY As Int32, ByVal spanX As Int32, ByVal spanY As Int32)
            ' Origins are assigned before spans, and each longer overload builds on a shorter one.
            Me.Initialize(originX, originY)
            Me.SpanX = spanX
            Me.SpanY = spanY
        End Sub

        Public Sub Initialize(ByVal originX As Int32, ByVal originY As Int32, ByVal spanX As Int32, ByVal spanY As Int32, ByVal preferredCellWidth As Int32, ByVal preferredCellHeight As Int32)
            ' The overloads that end in two Int32 values and the one that ends in two Single
            ' values take the same number of arguments. Integer arguments select this
            ' preferred-size version, and Single arguments select the weights version.
            Me.Initialize(originX, originY, spanX, spanY)
            Me.PreferredCellSize = New Size(preferredCellWidth, preferredCellHeight)
        End Sub

        Public Sub Initialize(ByVal originX As Int32, ByVal originY As Int32, ByVal spanX As Int32, ByVal spanY As Int32, ByVal labelPosition As LabelPosition, ByVal labelSpan As Int32)
            ' A LabelPosition argument in fifth place selects this overload rather than the
            ' preferred-size one.
            Me.Initialize(originX, originY, spanX, spanY)
            Me.LabelPosition = labelPosition
            Me.LabelSpan = labelSpan
        End Sub

        Public Sub Initialize(ByVal originX As Int32, ByVal originY As Int32, ByVal spanX As Int32, ByVal spanY As Int32, ByVal weightX As Single, ByVal weightY As Single)
            ' Weights go through the setters, so negative values throw after the origin and span
            ' have already been applied.
            Me.Initialize(originX, originY, spanX, spanY)
            Me.WeightX = weightX
            Me.WeightY = weightY
        End Sub

        Public Sub Initialize(ByVal originX As Int32, ByVal originY As Int32, ByVal spanX As Int32, ByVal spanY As Int32, ByVal weightX As Single, ByVal weightY As Single, ByVal labelPosition As LabelPosition, ByVal labelSpan As Int32)
            ' Label settings are applied after the weights.
            Me.Initialize(originX, originY, spanX, spanY, weightX, weightY)
            Me.LabelPosition = labelPosition
            Me.LabelSpan = labelSpan
        End Sub

        Public Sub Initialize(ByVal originX As Int32, ByVal originY As Int32, ByVal spanX As Int32, ByVal spanY As Int32, ByVal weightX As Single, ByVal weightY As Single, ByVal labelPosition As LabelPosition, ByVal labelSpan As Int32, ByVal preferredCellWidth As Int32, ByVal preferredCellHeight As Int32, ByVal preferredLabelWidth As Int32, ByVal preferredLabelHeight As Int32)
            ' The preferred sizes are set last, after every layout value, so a negative size
            ' leaves all earlier values in place.
            Me.Initialize(originX, originY, spanX, spanY, weightX, weightY, labelPosition, labelSpan)
            Me.PreferredCellSize = New Size(preferredCellWidth, preferredCellHeight)
            Me.PreferredLabelSize = New Size(preferredLabelWidth, preferredLabelHeight)
        End Sub

#End Region 'Initialize

#Region " Reset "

        Public Sub ResetOriginX()

            ' Each Reset method assigns through the setter, so it notifies only when the value
            ' actually changes.
            Me.OriginX = Relative

        End Sub

        Public Sub ResetOriginY()
            Me.OriginY = Relative
        End Sub

        Public Sub ResetSpanX()
            ' DEFAULT_SPAN is one of the markers the SpanX setter accepts explicitly, which lets
            ' this reset pass validation.
            Me.SpanX = DEFAULT_SPAN
        End Sub

        Public Sub ResetSpanY()
            Me.SpanY = DEFAULT_SPAN
        End Sub

        Public Sub ResetWeightX()
            ' Resetting the raw weight to 0 makes the getter fall back to WeightXDefault.
            Me.WeightX = 0.0F
        End Sub

        Public Sub ResetWeightY()
            Me.WeightY = 0.0F
        End Sub

        Public Sub ResetLabelPosition()
            Me.LabelPosition = Infragistics.Win.UltraWinGrid.LabelPosition.Default
        End Sub

        Public Sub ResetLabelSpan()
            ' 1 is the default label span, matching ShouldSerializeLabelSpan.
            Me.LabelSpan = 1
        End Sub

        Public Sub ResetMinimumLabelSize()
            ' Size.Empty is the "not set" value that the size ShouldSerialize checks compare
            ' against.
            Me.MinimumLabelSize = Size.Empty
        End Sub

        Public Sub ResetPreferredLabelSize()
            Me.PreferredLabelSize = Size.Empty
        End Sub

        Public Sub ResetMinimumCellSize()
            Me.MinimumCellSize = Size.Empty
        End Sub

        Public Sub ResetPreferredCellSize()
            Me.PreferredCellSize = Size.Empty
        End Sub

        Public Sub ResetAllowCellSizing()
            Me.AllowCellSizing = RowLayoutSizing.Default
        End Sub

        Public Sub ResetAllowLabelSizing()
            Me.AllowLabelSizing = RowLayoutSizing.Default
        End Sub

        Public Sub ResetCellInsets()
            ' Insets that were never created are already at their defaults, so nothing is
            ' allocated here.
            If Not Me._cellInsets Is Nothing Then
                Me._cellInsets.Reset()
            End If
        End Sub

        Public Sub ResetLabelInsets()
            If Not Me._labelInsets Is Nothing Then
                ' Like ResetCellInsets, this skips allocation when the label insets do not exist
                ' yet.
                Me._labelInsets.Reset()
            End If
        End Sub


#End Region 'Reset

        Public Function ShouldSerialize() As Boolean
            ' True when any setting differs from its reset value. The hidden state is not part of
            ' this check, even though GetObjectData writes it.
            Return (Me.ShouldSerializeOriginX() _
                OrElse Me.ShouldSerializeOriginY() _
                OrElse Me.ShouldSerializeSpanX() _
                OrElse Me.ShouldSerializeSpanY() _
                OrElse Me.ShouldSerializeWeightX() _
                OrElse Me.ShouldSerializeWeightY() _
                OrElse Me.ShouldSerializeLabelPosition() _
                OrElse Me.ShouldSerializeLabelSpan() _
                OrElse Me.ShouldSerializeMinimumCellSize() _
                OrElse Me.ShouldSerializeMinimumLabelSize() _
                OrElse Me.ShouldSerializePreferredCellSize() _
                OrElse Me.ShouldSerializePreferredLabelSize() _
                OrElse Me.ShouldSerializeAllowCellSizing() _
                OrElse Me.ShouldSerializeAllowLabelSizing() _
                OrElse Me.ShouldSerializeCellInsets() _
                OrElse Me.ShouldSerializeLabelInsets())

        End Function

        Public Sub Reset()

            ' The column, key and hidden state are left untouched. Only the layout settings and
            ' insets return to their defaults.
            Me.ResetOriginX()
            Me.ResetOriginY()

            Me.ResetSpanX()
            Me.ResetSpanY()

            Me.ResetWeightX()
            Me.ResetWeightY()

            Me.ResetLabelPosition()
            Me.ResetLabelSpan()

            Me.ResetMinimumCellSize()
            Me.ResetMinimumLabelSize()

            Me.ResetPreferredCellSize()
            Me.ResetPreferredLabelSize()
            Me.ResetAllowCellSizing()
            Me.ResetAllowLabelSizing()
            Me.ResetCellInsets()
            Me.ResetLabelInsets()
        End Sub


        Private Sub System_Runtime_Serialization_ISerializable_GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
            ' The tag is written first. The column reference is then stored as a serialized ID,
            ' never as the column object.
            Me.SerializeTag(info)

            If Not Me.Column Is Nothing Then
                ' With a column attached, the ID comes from its band, which must not be Nothing
                ' here. Without a column, the ID read during deserialization is written again, so
                ' a round trip without attaching keeps the reference.
                Dim serializableColumnID As SerializedColumnID = Me.Column.Band.GetSerializedColumnId(Me.Column)

                If (Not serializableColumnID Is Nothing) Then
                    Utils.SerializeProperty(info, "Column", serializableColumnID)
                End If
            ElseIf Me._serializedColumnId IsNot Nothing Then

                Utils.SerializeProperty(info, "Column", Me._serializedColumnId)
            End If

            ' Every property below is written only when its ShouldSerialize test is true. The
            ' deserialization constructor's Reset supplies the defaults for the ones left out.
            If Me.ShouldSerializeLabelPosition() Then
                Utils.SerializeProperty(info, _
                    "LabelPosition", _
                    Me._labelPosition)
            End If

            If Me.ShouldSerializeLabelSpan() Then
                Utils.SerializeProperty(info, _
                    "LabelSpan", _
                    Me._labelSpan)
            End If

            If Me.ShouldSerializeMinimumCellSize() Then
                Utils.SerializeProperty(info, _
                    "MinimumCellSize", _
                    Me._minimumCellSize)
            End If

            If Me.ShouldSerializeMinimumLabelSize() Then
                Utils.SerializeProperty(info, _
                    "MinimumLabelSize", _
                    Me._minimumLabelSize)
            End If

            If Me.ShouldSerializeOriginX() Then
                Utils.SerializeProperty(info, _
                    "OriginX", _
                    Me._originX)

            End If

            If Me.ShouldSerializeOriginY() Then
                Utils.SerializeProperty(info, _
                    "OriginY", _
                    Me._originY)
            End If

            If Me.ShouldSerializePreferredCellSize() Then
                Utils.SerializeProperty(info, _
                    "PreferredCellSize", _
                    Me._preferredCellSize)
            End If

            If Me.ShouldSerializePreferredLabelSize() Then
                Utils.SerializeProperty(info, _
                    "PreferredLabelSize", _
                    Me._preferredLabelSize)
            End If

            If Me.ShouldSerializeSpanX() Then
                Utils.SerializeProperty(info, _
                    "SpanX", _
                    Me._spanX)
            End If

            If Me.ShouldSerializeSpanY() Then
                Utils.SerializeProperty(info, _
                    "SpanY", _
                    Me._spanY)
            End If

            If Me.ShouldSerializeWeightX() Then
                Utils.SerializeProperty(info, _
                    "WeightX", _
                    Me._weightX)
            End If

            If Me.ShouldSerializeWeightY() Then
                Utils.SerializeProperty(info, _
                    "WeightY", _
                    Me._weightY)
            End If

            If Me.ShouldSerializeAllowCellSizing() Then
                Utils.SerializeProperty(info, _
                    "AllowCellSizing", _
                    Me._allowCellSizing)
            End If

            If Me.ShouldSerializeAllowLabelSizing() Then
                Utils.SerializeProperty(info, _
                    "AllowLabelSizing", _
                    Me._allowLabelSizing)
            End If

            If Me.ShouldSerializeCellInsets() Then
                Utils.SerializeProperty(info, _
                    "CellInsets", _
                    Me._cellInsets)
            End If

            If Me.ShouldSerializeLabelInsets() Then
                Utils.SerializeProperty(info, _
                    "LabelInsets", _
                    Me._labelInsets)
            End If

            ' The hidden state is written whenever it is not Default, independently of
            ' ShouldSerialize.
            If Me.columnHidden <> DefaultableBoolean.Default Then
                Utils.SerializeProperty(info, "ColumnHidden", Me.columnHidden)
            End If
        End Sub

#End Region 'Public Methods

#End Region ' Methods

#Region "Interface Implements"

#Region "IGridBagConstraint Implements"

        Private ReadOnly Property Anchor() As Infragistics.Win.Layout.AnchorType Implements Infragistics.Win.Layout.IGridBagConstraint.Anchor
            Get
                ' The grid-bag engine always receives a centered anchor for this item.
                Return AnchorType.Center
            End Get
        End Property


        Private ReadOnly Property Fill() As Infragistics.Win.Layout.FillType Implements Infragistics.Win.Layout.IGridBagConstraint.Fill
            Get
                ' The engine is always told to fill the item's cell in both directions.
                Return FillType.Both
            End Get
        End Property

        ''' <summary>
        ''' The engine sees no padding, while CellInsets and LabelInsets stay available as separate
        ''' properties.
        ''' </summary>
        Private ReadOnly Property IGridBagConstraint_Insets() As Infragistics.Win.Layout.Insets Implements Infragistics.Win.Layout.IGridBagConstraint.Insets
            Get
                '  Offsets (pading) will be used independently
                Return emptyInsets
            End Get
        End Property

        Private ReadOnly Property IGridBagConstraint_OriginX() As Int32 Implements Infragistics.Win.Layout.IGridBagConstraint.OriginX
            Get
                ' Raw origins pass through, including Relative (-1).
                Return Me.OriginX
            End Get
        End Property


        Private ReadOnly Property IGridBagConstraint_OriginY() As Int32 Implements Infragistics.Win.Layout.IGridBagConstraint.OriginY
            Get
                Return Me.OriginY
            End Get
        End Property


        Private ReadOnly Property IGridBagConstraint_SpanX() As Int32 Implements Infragistics.Win.Layout.IGridBagConstraint.SpanX
            Get
                ' Spans go through the public getters, so the default marker reaches the engine as
                ' 2.
                Return Me.SpanX
            End Get
        End Property

        Private ReadOnly Property IGridBagConstraint_SpanY() As Int32 Implements Infragistics.Win.Layout.IGridBagConstraint.SpanY
            Get
                Return Me.SpanY
            End Get
        End Property

        Private ReadOnly Property IGridBagConstraint_WeightX() As Single Implements Infragistics.Win.Layout.IGridBagConstraint.WeightX
            Get
                ' The engine receives the resolved weight, which includes the WeightXDefault
                ' fallback.
                Return Me.WeightX
            End Get
        End Property

        Private ReadOnly Property IGridBagConstraint_WeightY() As Single Implements Infragistics.Win.Layout.IGridBagConstraint.WeightY
            Get
                Return Me.WeightY
            End Get
        End Property


#End Region 'IGridBagConstraint Implements

#Region "ILayoutItem Implements"

        Private ReadOnly Property ILayoutItem_PreferredSize() As Size Implements Infragistics.Win.Layout.ILayoutItem.PreferredSize
            Get
                ' The engine gets a zero preferred size from this item. The cell and label sizes
                ' are kept in their own properties rather than reported here.
                Return New Size(0, 0)
            End Get
        End Property

        Private ReadOnly Property ILayoutItem_MinimumSize() As Size Implements Infragistics.Win.Layout.ILayoutItem.MinimumSize
            Get
                ' The minimum size reported to the engine is also zero.
                Return New Size(0, 0)
            End Get
        End Property

        Private ReadOnly Property ILayoutItem_IsVisible() As Boolean Implements Infragistics.Win.Layout.ILayoutItem.IsVisible
            Get
                ' Visibility comes entirely from the column, so a column must be attached when the
                ' layout asks.
                Return Me.Column.IsVisibleInLayout
            End Get
        End Property


#End Region 'ILayoutItem Implements

#End Region 'Interface Implements

#Region "Class TypeConverter"

        ' To enable designer code serialization we create a TypeConverter
        ' that knows how to create an InstanceDecriptor which uses
        ' the column key to create a new instance of this class

        ''' <summary>
        ''' Facilitates the "InitXXX" code generation in the designer
        ''' </summary>
        Public NotInheritable Class RowLayoutColumnInfoTypeConverter
            Inherits ExpandableObjectConverter
            ' override CanConvertTo
            Public Overrides Function CanConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal destinationType As Type) As Boolean
                ' InstanceDescriptor is added to whatever the base expandable converter supports.
                If destinationType Is GetType(System.ComponentModel.Design.Serialization.InstanceDescriptor) Then
                    Return True
                End If

                Return MyBase.CanConvertTo(context, destinationType)
            End Function

            ' override ConvertTo
            Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
                ' A null destination type is rejected before any other check.
                If destinationType Is Nothing Then
                    Throw New ArgumentNullException("destinationType")
                End If


                ' if we have an InstanceDescriptor
                ' for the LayoutInfo
                '
                If destinationType Is GetType(System.ComponentModel.Design.Serialization.InstanceDescriptor) _
                    AndAlso TypeOf value Is RowLayoutColumnInfo Then

                    Dim layoutInfo As RowLayoutColumnInfo = _
                        DirectCast(value, RowLayoutColumnInfo)

                    Dim constructor As System.Reflection.ConstructorInfo
                    ' Looks up the three-argument public constructor. If that constructor is not
                    ' found, the code falls through to the base conversion.
                    constructor = GetType(RowLayoutColumnInfo).GetConstructor( _
                        New Type() _
                        {GetType(String), GetType(Int32), GetType(DefaultableBoolean)})

                    If Not constructor Is Nothing Then
                        Dim column As UltraGridColumn = layoutInfo._column
                        ' -1 marks a bound or missing column. CanInitializeFrom ignores negative
                        ' indexes.
                        Dim unBoundColumnIndex As Int32 = -1
                        If Not column Is Nothing _
                            AndAlso Not column.Band Is Nothing _
                            AndAlso Not column.Band.Columns Is Nothing _
                            AndAlso Not column.IsBound Then

                            ' The inverse of CanInitializeFrom's lookup. For example, column index
                            ' 7 with 5 bound columns stores 2, and 2 + 5 later restores 7.
                            unBoundColumnIndex = column.Index - column.Band.Columns.BoundColumnsCount
                        End If

                        ' The arguments are the key, the unbound index and the hidden state. Key
                        ' returns the column's key when one is attached. False tells the designer
                        ' serializer the constructor call does not fully describe the object, so
                        ' the remaining properties are emitted separately.
                        Return New System.ComponentModel.Design.Serialization.InstanceDescriptor( _
                            constructor, New Object() {layoutInfo.Key, unBoundColumnIndex, layoutInfo.columnHidden}, _
                            False)
                    End If
                End If

                ' Any other destination type, or a value of another type, is handled by the base
                ' converter.
                Return MyBase.ConvertTo(context, culture, value, destinationType)
            End Function


            Public Sub New()
                MyBase.New()
            End Sub

        End Class

#End Region ' Class TypeConverter

#Region " Member Variables "

        ''' <summary>
        ''' Each initializer matches the value its Reset method writes, which is why the
        ''' constructors' Reset calls raise no notifications.
        ''' </summary>
        Private _labelPosition As LabelPosition = Infragistics.Win.UltraWinGrid.LabelPosition.Default
        Private _labelSpan As Int32 = 1
        ''' <summary>
        ''' The -2 marker stands for the default span. SpanX and SpanY read it as 2, and it is never
        ''' serialized.
        ''' </summary>
        Private _spanX As Int32 = DEFAULT_SPAN
        Private _spanY As Int32 = DEFAULT_SPAN
        ''' <summary>
        ''' Relative (-1) is the unset origin and is not serialized.
        ''' </summary>
        Private _originX As Int32 = Relative
        Private _originY As Int32 = Relative
        Private _weightX As Single = 0.0F
        Private _weightY As Single = 0.0F
        Private _minimumLabelSize As Size = Size.Empty
        Private _preferredLabelSize As Size = Size.Empty
        Private _minimumCellSize As Size = Size.Empty
        Private _preferredCellSize As Size = Size.Empty
        Private _allowCellSizing As RowLayoutSizing = RowLayoutSizing.Default
        Private _allowLabelSizing As RowLayoutSizing = RowLayoutSizing.Default
        ''' <summary>
        ''' Both insets stay Nothing until their property getter is read, at which point the change
        ''' handler is attached.
        ''' </summary>
        Private _cellInsets As Insets = Nothing
        Private _labelInsets As Insets = Nothing

        Private _column As UltraGridColumn = Nothing

        ''' <summary>
        ''' Set only by deserialization. It lets CanInitializeFrom and GetObjectData identify the
        ''' column while none is attached.
        ''' </summary>
        Private _serializedColumnId As SerializedColumnID = Nothing
        ''' <summary>
        ''' The unbound column index given to the public constructor, or -1 when none applies.
        ''' </summary>
        Private serializedUnboundColumnIndex As Int32 = -1


        ''' <summary>
        ''' -1 is the "never verified" stamp, and VerifyLayoutItemDimensions compares it with the
        ''' band's RowLayoutCacheVersion. InitializeFrom decrements it to force a reload.
        ''' </summary>
        Private verifiedLayoutDimensionsVersion As Int32 = -1
        ''' <summary>
        ''' These four values are filled by VerifyLayoutItemDimensions and read through the resolved
        ''' properties.
        ''' </summary>
        Private cachedOriginXResolved As Int32 = 0
        Private cachedOriginYResolved As Int32 = 0
        Private cachedSpanXResolved As Int32 = 0
        Private cachedSpanYResolved As Int32 = 0
        Private _cachedItemRectCell As Rectangle = Rectangle.Empty
        Private _cachedItemRectHeader As Rectangle = Rectangle.Empty
        Private _spansEntireLayoutHeight As Boolean = False
        Private _shouldPositionCellElement As Boolean = False
        Private _shouldPositionLabelElement As Boolean = False
        ''' <summary>
        ''' One shared, all-default instance returned for every item without insets. Changing it
        ''' would affect all of them.
        ''' </summary>
        Private Shared emptyInsets As New Insets()
        Private _weightXDefault As Single = 0.0F

        ''' <summary>
        ''' Friend so the type converter can pass it to the three-argument constructor. It is
        ''' serialized only when it is not Default.
        ''' </summary>
        Friend columnHidden As DefaultableBoolean = DefaultableBoolean.Default

#End Region 'Member Variables

    End Class
End Namespace
