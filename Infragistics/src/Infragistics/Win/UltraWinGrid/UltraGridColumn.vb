' Holds per-column state for a grid band: field defaults, constructors that seed sort, group and
' value-list settings, disposal that unhooks sub-object change handlers, serialization decisions,
' the Hidden rules, and measurement of a default cell width. Every constructor runs Reset before
' applying its own arguments, and Reset fans out to one Reset method per property. Cell
' appearances resolved during a paint are cached per column, stamped with the layout's
' DrawSequence, and served only while that stamp still matches. ClearFontCache zeroes the measured
' sizes so that CellWidthDefault measures again on its next read.
#Region " Imports "

Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.Serialization
Imports System.Windows.Forms
Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.Layout
Imports Infragistics.Win.UltraWinMaskedEdit

#End Region ' Imports


Namespace Infragistics.Win.UltraWinGrid

	<Serializable()> _
	<TypeConverter(GetType(UltraGridColumn.UltraGridColumnTypeConverter))> _
	<DefaultProperty("Key")> _
	Partial Public Class UltraGridColumn
		Inherits KeyedSubObjectBase
		Implements ISerializable
		Implements IValueListsCollectionProvider
		Implements Infragistics.Win.Layout.ILayoutItem
		Implements IGridBagConstraint
		Implements IEditType
		Implements CalcEngine.IFormulaProvider

#Region "Private Variables"

		''' <summary>
		''' Friend constants so other classes in the assembly can use the same default mask prompt
		''' and pad characters.
		''' </summary>
		Friend Const DEFAULT_PROMPT_CHAR As Char = "_"c
		Friend Const DEFAULT_PAD_CHAR As Char = " "c

		Private Const MIN_COL_WIDTH_SETTING As Integer = 8


		Private _tempSortIndicator As SortIndicator

		Private _maskInputString As String

		''' <summary>
		''' Owning band. Only the Friend constructors set it, and CellWidthDefault needs it set
		''' because it reads band settings directly.
		''' </summary>
		Private _band As UltraGridBand

		''' <summary>
		''' Stays Nothing unless the column was produced by cloning, in which case ClonedFromColumn
		''' returns the source column.
		''' </summary>
		Private _cloneData As ColumnCloneData

		Private _autoSizeMode As ColumnAutoSizeMode


		Private _cellDisplayStyle As CellDisplayStyle

		Private _defaultAddRowCellValue As Object

#End Region 'Private Variables 

#Region "Appearance Cache"

		''' <summary>
		''' Returns True when the cached appearance for this draw pass satisfied the request,
		''' writing into appData and clearing the satisfied flags in context. False tells the caller
		''' to resolve the appearance normally.
		''' </summary>
		Friend Function GetCachedCellAppearance(ByVal selected As Boolean, ByRef appData As AppearanceData, ByRef context As ResolveAppearanceContext) As Boolean
			' Outside a paint nothing is cached. Any request that includes the Cursor flag also
			' misses, so the cursor is always resolved normally.
			If Not Me.Layout.IsDrawing OrElse (context.UnresolvedProps And AppearancePropFlags.Cursor) <> 0 Then
				Return False
			End If

			If selected Then
				' A stale entry is never used. If it was stored at DrawSequence 5 and the layout
				' is now at 6, this returns False.
				If Me._selectedCellAppearanceCacheSequence <> Me.Layout.DrawSequence Then
					Return False
				End If

				' A request for exactly AllRender takes the whole cached structure and zeroes the
				' flags to signal that everything is resolved. A partial request merges only the
				' properties still unresolved into what the caller already has.
				If context.UnresolvedProps = AppearancePropFlags.AllRender Then
					appData = Me._selectedCellAppearanceCache.data
					context.UnresolvedProps = CType(0L, AppearancePropFlags)
				Else
					AppearanceData.Merge(appData, Me._selectedCellAppearanceCache.data, context.UnresolvedProps)
				End If
			Else
				' Same sequence check as the selected case, against the unselected cache.
				If Me._cellAppearanceCacheSequence <> Me.Layout.DrawSequence Then
					Return False
				End If

				If context.UnresolvedProps = AppearancePropFlags.AllRender Then
					appData = Me._cellAppearanceCache.data
					context.UnresolvedProps = CType(0L, AppearancePropFlags)
				Else
					AppearanceData.Merge(appData, Me._cellAppearanceCache.data, context.UnresolvedProps)
				End If
			End If

			Return True
		End Function


		''' <summary>
		''' Stores a resolved appearance for reuse during the rest of the current paint. Outside
		''' drawing it does nothing, so the cache only ever holds paint-time values.
		''' </summary>
		Friend Sub SetCachedCellAppearance(ByVal selected As Boolean, ByRef appData As AppearanceData)
			If Not Me.Layout.IsDrawing Then
				Return
			End If

			If selected Then
				' The cache object is created lazily on the first store and reused after that;
				' only its data and stamp are overwritten.
				If Me._selectedCellAppearanceCache Is Nothing Then
					Me._selectedCellAppearanceCache = New UltraGridColumn.AppearanceCache()
				End If

				Me._selectedCellAppearanceCache.data = appData
				Me._selectedCellAppearanceCacheSequence = Me.Layout.DrawSequence
				Return
			End If

			If Me._cellAppearanceCache Is Nothing Then
				Me._cellAppearanceCache = New UltraGridColumn.AppearanceCache()
			End If

			Me._cellAppearanceCache.data = appData
			Me._cellAppearanceCacheSequence = Me.Layout.DrawSequence
		End Sub


		''' <summary>
		''' Drops both cached appearance objects; the next SetCachedCellAppearance allocates new
		''' ones.
		''' </summary>
		Friend Sub ClearDrawCache()
			Me._cellAppearanceCache = Nothing
			Me._selectedCellAppearanceCache = Nothing
		End Sub


		''' <summary>
		''' Zeroing the cached width makes CellWidthDefault measure again with the current fonts.
		''' </summary>
		Friend Sub ClearFontCache()
			Me._cachedCardLabelSize = System.Drawing.Size.Empty
			Me._cachedCellWidthDefault = 0

			' Guarded because the band, its layout or the column scroll regions may not exist yet.
			' When they do, the grid element and the scroll-region metrics are dirtied so layout
			' is recomputed with the new sizes.
			If Not Me._band Is Nothing AndAlso Not Me._band.Layout Is Nothing AndAlso Not Me._band.Layout.ColScrollRegions Is Nothing Then
				Me.Band.Layout.DirtyGridElement(True)
				Me._band.Layout.ColScrollRegions.DirtyMetrics()
			End If
		End Sub

#End Region ' Appearance Cache

#Region "Private Variables"

		Private _propertyDescriptor As PropertyDescriptor = Nothing

		Private _index As Integer = 0

		Private _level As Integer = 0

		Private _comparer As IComparer = Nothing

		Private _groupByEvaluator As IGroupByEvaluator = Nothing

		Private _format As String = Nothing

		Private _formatInfo As IFormatProvider = Nothing

		' Determines the activation for a column. Default is AllowEdit - normal behavior
		'
		Private _activation As Activation = Infragistics.Win.UltraWinGrid.Activation.AllowEdit

		Private _autoSizeEdit As DefaultableBoolean = DefaultableBoolean.Default

		Private _buttonDisplayStyle As ButtonDisplayStyle = Infragistics.Win.UltraWinGrid.ButtonDisplayStyle.OnMouseEnter

		Private _characterCasing As CharacterCasing = System.Windows.Forms.CharacterCasing.Normal

		Private _cellMultiLine As DefaultableBoolean = DefaultableBoolean.Default

		Private _dataType As System.Type = GetType(System.String)


		Private _parsedMask As ParsedMask = Nothing

		' Determines if a column is nullable which
		' rules which character to use for missing
		' characters in the mask.
		' 
		Private _nullable As Nullable = Infragistics.Win.UltraWinGrid.Nullable.Automatic

		Private _hiddenWhenGroupBy As DefaultableBoolean = DefaultableBoolean.Default

		Private _style As ColumnStyle = ColumnStyle.Default

		Private _tabStop As Boolean = True

		Private _sortIndicator As SortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.None

		Private _isGroupByColumn As Boolean = False
		Private _tempIsGroupByColumn As Boolean = False
		Private _groupByHierarchyVersion As Integer = 0

		Private _allowGroupBy As DefaultableBoolean = DefaultableBoolean.Default



		''' <summary>
		''' A value of 0 means no limit. CellWidthDefault clamps against this only when it is
		''' greater than 0.
		''' </summary>
		Private _minWidth As Integer = 0

		''' <summary>
		''' A value of 0 means no limit, as with _minWidth.
		''' </summary>
		Private _maxWidth As Integer = 0


		Private _widthDuringDrag As Integer = 0

		Private _relativeOrigin As Integer = 0

		Private _autoEdit As Boolean = False

		Private _proportionalResize As Boolean = False

		' Internal flag to handle the resizing of a column
		' 
		Private _lockedWidth As Boolean = False

		Private _vertScrollBar As Boolean = False

		''' <summary>
		''' Set by Initialize: True when the unbound relative position passed in is negative.
		''' </summary>
		Private _bound As Boolean = False

		Private _firstItemInLevel As Boolean = False

		Private _lastItemInLevel As Boolean = False

		Private _cellAppearanceHolder As AppearanceHolder = Nothing
		Private _cellButtonAppearanceHolder As AppearanceHolder = Nothing
		Private _maskLiteralsAppearanceHolder As AppearanceHolder = Nothing

		Private _group As UltraGridGroup = Nothing

		Private _hidden As Boolean = False

		Private _header As ColumnHeader = Nothing

		Private _prevLinkedColumn As UltraGridColumn = Nothing

		Private _nextLinkedColumn As UltraGridColumn = Nothing

		''' <summary>
		''' Initialize sets either this or _valueListControlName, depending on whether the
		''' value-list link is an Integer or a String.
		''' </summary>
		Private _valueListId As Integer = 0

		Private _valueListControlName As String = Nothing

		Private _unboundRelativePosition As Integer = 0

		''' <summary>
		''' Constructors without sort arguments pass -1 here.
		''' </summary>
		Private _sortIndex As Integer = -1

		Private _groupId As Integer = 0

		''' <summary>
		''' Constructors without group arguments pass -1 here.
		''' </summary>
		Private _indexInGroup As Integer = -1

		''' <summary>
		''' Measured sizes. ClearFontCache resets both, and CellWidthDefault treats a width of 0 as
		''' "not measured yet".
		''' </summary>
		Private _cachedCardLabelSize As Size = Size.Empty

		Private _cachedCellWidthDefault As Integer = 0

		Private _nullText As String = Nothing

		Private _allowRowFiltering As DefaultableBoolean = DefaultableBoolean.Default

		Private _allowRowSummaries As AllowRowSummaries = Infragistics.Win.UltraWinGrid.AllowRowSummaries.Default

		Private _editorOwnerInfo As EmbeddableEditorOwnerInfo = Nothing

		Private _embeddableEditor As EmbeddableEditorBase = Nothing

		Private _editorControl As Control = Nothing

		Private _lastEmbeddableEditor As EmbeddableEditorBase = Nothing

		Private _defaultEditorWithCombo As EditorWithCombo = Nothing

		' Determines whether or not editors need to be populated from the valuelist
		'
		Private _defaultEditorDirtyFlag As Boolean = True

		Private _editorControlName As String = Nothing

		Private _cellChildElementsCacheVersion As Integer = 0

		' Determines how this column is laid out in the row-layout functionality.
		'
		Private _rowLayoutColumnInfo As RowLayoutColumnInfo = Nothing

		Private _shouldCheckForImageCellValue As Boolean = True

		Private _cachedIsChaptered As Boolean = False

		Private _useEditorMaskSettings As Boolean = False

		Private _showInkButton As ShowInkButton = Infragistics.Win.ShowInkButton.Default

		Private _showCalculatingText As DefaultableBoolean = DefaultableBoolean.Default

		Private _formulaHolder As FormulaHolder = Nothing

		Private _formulaErrorValue As Object = Nothing
		Private _formulaErrorAppearanceHolder As AppearanceHolder = Nothing

		Private _groupByComparer As IComparer = Nothing

		Private _inValueListSet As Boolean = False

		Private _mergedCellAppearanceHolder As AppearanceHolder = Nothing
		Private _mergedCellStyle As MergedCellStyle = Infragistics.Win.UltraWinGrid.MergedCellStyle.Default
		Private _mergedCellEvaluationType As MergedCellEvaluationType = Infragistics.Win.UltraWinGrid.MergedCellEvaluationType.Default
		Private _mergedCellContentArea As MergedCellContentArea = Infragistics.Win.UltraWinGrid.MergedCellContentArea.Default
		Private _mergedCellEvaluator As IMergedCellEvaluator = Nothing

		Private _supportDataErrorInfo As DefaultableBoolean = DefaultableBoolean.Default

		Private _filterEvaluationTrigger As FilterEvaluationTrigger = Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger.Default
		Private _filterOperandStyle As FilterOperandStyle = Infragistics.Win.UltraWinGrid.FilterOperandStyle.Default
		Private _filterOperatorDefaultValue As FilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.Default
		Private _filterOperatorDropDownItems As FilterOperatorDropDownItems = Infragistics.Win.UltraWinGrid.FilterOperatorDropDownItems.Default
		Private _filterOperatorLocation As FilterOperatorLocation = Infragistics.Win.UltraWinGrid.FilterOperatorLocation.Default
		Private _filterCellAppearanceHolder As AppearanceHolder = Nothing
		Private _filterOperatorAppearanceHolder As AppearanceHolder = Nothing

		Private _filterOperandEditorOwnerInfo As FilterOperandEmbeddableEditorOwnerInfo = Nothing
		Private _filterOperatorEditorOwnerInfo As FilterOperatorEmbeddableEditorOwnerInfo = Nothing

		Private _cachedDefaultFilterOperatorDefaultValue As FilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.Default
		Private _cachedDefaultFilterOperatorDropDownItems As FilterOperatorDropDownItems = Infragistics.Win.UltraWinGrid.FilterOperatorDropDownItems.Default
		Private _cachedDefaultFilterOperandStyle As FilterOperandStyle = Infragistics.Win.UltraWinGrid.FilterOperandStyle.Default
		Private _cachedDefaultFilterOperatorLocation As FilterOperatorLocation = Infragistics.Win.UltraWinGrid.FilterOperatorLocation.Default

		Private _filterComparisonType As FilterComparisonType = Infragistics.Win.UltraWinGrid.FilterComparisonType.Default

		Private _verifiedFilterRowCacheVersion As Integer = -1

		Private _cachedDataColumn_lastPropDesc As PropertyDescriptor = Nothing
		Private _cachedDataColumn As DataColumn = Nothing

		' Exposes the data column's value constraint.
		' 
		Private _valueConstraint As ValueConstraint = Nothing

		Private _verifiedColumnHeaderHeightVersionNumber As Integer = 0

		Private _groupByMode As GroupByMode = Infragistics.Win.UltraWinGrid.GroupByMode.Default

		Private _sortComparisonType As SortComparisonType = Infragistics.Win.UltraWinGrid.SortComparisonType.Default

		''' <summary>
		''' Each stamp records the layout DrawSequence at which the matching cache below was stored.
		''' Selected and unselected cells resolve differently, so they are kept apart.
		''' </summary>
		Private _cellAppearanceCacheSequence As Integer = 0
		Private _selectedCellAppearanceCacheSequence As Integer = 0
		Private _cellAppearanceCache As UltraGridColumn.AppearanceCache = Nothing
		Private _selectedCellAppearanceCache As UltraGridColumn.AppearanceCache = Nothing

		Private _verifiedGrandVersion_CellDisplayStyle As Integer = 0
		Private _cachedColumnCellDisplayStyle As CellDisplayStyle = Infragistics.Win.UltraWinGrid.CellDisplayStyle.Default

#End Region ' Private Variables 

#Region "Constructors"

		''' <summary>
		''' Key-only constructor. An unbound position of -1 marks the column as bound, and no band
		''' is assigned.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Never)> _
		Public Sub New(ByVal key As String)
			MyBase.New(key)
			Initialize(-1, 0, -1, 0, -1, Infragistics.Win.UltraWinGrid.SortIndicator.None, False, Nothing)
		End Sub


		''' <summary>
		''' A non-negative unboundRelativePosition makes the column unbound, for example 0 or 3.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Never)> _
		Public Sub New(ByVal key As String, ByVal unboundRelativePosition As Integer)
			MyBase.New(key)
			Initialize(unboundRelativePosition, 0, -1, 0, -1, Infragistics.Win.UltraWinGrid.SortIndicator.None, False, Nothing)
		End Sub


		''' <summary>
		''' valueListLink may be a String (a control name), an Integer (an id) or Nothing.
		''' Initialize decides which.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Never)> _
		Public Sub New(ByVal key As String, ByVal unboundRelativePosition As Integer, ByVal valueListLink As Object)
			MyBase.New(key)
			Initialize(unboundRelativePosition, 0, -1, 0, -1, Infragistics.Win.UltraWinGrid.SortIndicator.None, False, valueListLink)
		End Sub


		<EditorBrowsable(EditorBrowsableState.Never)> _
		Public Sub New(ByVal key As String, ByVal unboundRelativePosition As Integer, ByVal valueListLink As Object, ByVal groupId As Integer, ByVal indexInGroup As Integer, ByVal level As Integer)
			MyBase.New(key)
			Initialize(unboundRelativePosition, groupId, indexInGroup, level, -1, Infragistics.Win.UltraWinGrid.SortIndicator.None, False, valueListLink)
		End Sub


		''' <summary>
		''' Seeds sort and group-by state, for example sortIndex 0 with an ascending indicator and
		''' isGroupByColumn True.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Never)> _
		Public Sub New(ByVal key As String, ByVal unboundRelativePosition As Integer, ByVal valueListLink As Object, ByVal sortIndex As Integer, ByVal sortIndicator As SortIndicator, ByVal isGroupByColumn As Boolean)
			MyBase.New(key)
			Initialize(unboundRelativePosition, 0, -1, 0, sortIndex, sortIndicator, isGroupByColumn, valueListLink)
		End Sub


		<EditorBrowsable(EditorBrowsableState.Never)> _
		Public Sub New(ByVal key As String, ByVal unboundRelativePosition As Integer, ByVal valueListLink As Object, ByVal groupId As Integer, ByVal indexInGroup As Integer, ByVal level As Integer, ByVal sortIndex As Integer, ByVal sortIndicator As SortIndicator, ByVal isGroupByColumn As Boolean)
			MyBase.New(key)
			Initialize(unboundRelativePosition, groupId, indexInGroup, level, sortIndex, sortIndicator, isGroupByColumn, valueListLink)
		End Sub


		''' <summary>
		''' Used inside the assembly when a band creates its own columns. It has no key argument,
		''' unlike the overload below.
		''' </summary>
		Friend Sub New(ByVal band As UltraGridBand)

			' Set the band even though it's a public (read-only) property
			' because ResolveAppearance (which is called by the BeforePosChanged) 
			' needs it.
			'
			Me._band = band

			' Reading Header allocates the ColumnHeader and subscribes to its change events, so
			' the column has a header from construction onward.
			Me.Header.SetInBeforePosChanged(False)

			Me.Reset()
		End Sub


		Friend Sub New(ByVal band As UltraGridBand, ByVal key As String)
			MyBase.New(key)

			' Set the band even though it's a public (read-only) property
			' because ResolveAppearance (which is called by the BeforePosChanged) 
			' needs it.
			'
			Me._band = band

			Me.Header.SetInBeforePosChanged(False)

			Me.Reset()
		End Sub


		''' <summary>
		''' Shared body of the public constructors. Example: position -1 gives a bound column;
		''' position 2 gives an unbound one.
		''' </summary>
		Private Sub Initialize( _
			ByVal unboundRelativePosition As Integer, _
			ByVal groupId As Integer, _
			ByVal indexInGroup As Integer, _
			ByVal level As Integer, _
			ByVal sortIndex As Integer, _
			ByVal sortIndicator As SortIndicator, _
			ByVal isGroupByColumn As Boolean, _
			ByVal valueListLink As Object)

			' Must come first. Reset includes ResetSortIndicator, ResetIsGroupByColumn and
			' ResetLevel, which would otherwise overwrite the values assigned below.
			Me.Reset()
			Me._unboundRelativePosition = unboundRelativePosition
			Me._bound = (unboundRelativePosition < 0)
			Me._sortIndex = sortIndex

			Me._sortIndicator = sortIndicator
			Me._isGroupByColumn = isGroupByColumn
			Me._level = level
			Me._groupId = groupId
			Me._indexInGroup = indexInGroup

			If Nothing Is valueListLink Then
				Exit Sub
			End If

			' A String link is taken as a value-list control name, and the id stays 0.
			If TypeOf valueListLink Is String Then
				Me._valueListControlName = TryCast(valueListLink, String)
				Return
			End If

			' Any other link is unboxed as an Integer. A boxed value of another type, such as a
			' Long 5, throws InvalidCastException, which is swallowed and leaves _valueListId at
			' 0.
			Try
				Me._valueListId = DirectCast(valueListLink, Integer)
			Catch
			End Try
		End Sub

#End Region 'Constructors

#Region "Properties"

#Region "Non-Browsable"

		Private ReadOnly Property CloneData() As ColumnCloneData
			Get
				Return Me._cloneData
			End Get
		End Property


		''' <summary>
		''' Read-only access to the values the constructors received.
		''' </summary>
		Friend ReadOnly Property SortIndex() As Integer
			Get
				Return Me._sortIndex
			End Get
		End Property


		Friend ReadOnly Property GroupId() As Integer
			Get
				Return Me._groupId
			End Get
		End Property


		Friend ReadOnly Property IndexInGroup() As Integer
			Get
				Return Me._indexInGroup
			End Get
		End Property


		Friend ReadOnly Property ClonedFromColumn() As UltraGridColumn
			Get
				If Nothing Is Me._cloneData Then
					Return Nothing
				End If

				Return Me._cloneData.clonedFromCol
			End Get
		End Property

#End Region ' Non-Browsable

#End Region ' Properties

#Region "Protected Methods"

		''' <summary>
		''' Each handler is removed before its holder is Reset, so change notifications raised by
		''' the reset are not routed back into this disposing column. The header is disposed rather
		''' than reset.
		''' </summary>
		Protected Overrides Sub OnDispose()
			If Not Me._header Is Nothing Then
				RemoveHandler Me._header.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				Me._header.Dispose()
				Me._header = Nothing
			End If

			If Not Me._cellAppearanceHolder Is Nothing Then
				RemoveHandler Me._cellAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				Me._cellAppearanceHolder.Reset()
				Me._cellAppearanceHolder = Nothing
			End If

			If Not Me._maskLiteralsAppearanceHolder Is Nothing Then
				RemoveHandler Me._maskLiteralsAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				Me._maskLiteralsAppearanceHolder.Reset()
				Me._maskLiteralsAppearanceHolder = Nothing
			End If

			If Not Me._cellButtonAppearanceHolder Is Nothing Then
				RemoveHandler Me._cellButtonAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				Me._cellButtonAppearanceHolder.Reset()
				Me._cellButtonAppearanceHolder = Nothing
			End If

			If Not Me._formulaErrorAppearanceHolder Is Nothing Then
				RemoveHandler Me._formulaErrorAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				Me._formulaErrorAppearanceHolder.Reset()
				Me._formulaErrorAppearanceHolder = Nothing
			End If

			If Not Me._mergedCellAppearanceHolder Is Nothing Then
				RemoveHandler Me._mergedCellAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				Me._mergedCellAppearanceHolder.Reset()
				Me._mergedCellAppearanceHolder = Nothing
			End If

			If Not Me._filterCellAppearanceHolder Is Nothing Then
				RemoveHandler Me._filterCellAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				Me._filterCellAppearanceHolder.Reset()
				Me._filterCellAppearanceHolder = Nothing
			End If

			If Not Me._filterOperatorAppearanceHolder Is Nothing Then
				RemoveHandler Me._filterOperatorAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				Me._filterOperatorAppearanceHolder.Reset()
				Me._filterOperatorAppearanceHolder = Nothing
			End If

			' Only a ValueList enumeration is detached, because that is the type whose
			' SubObjectPropChanged this column listens to.
			If Not Me._valueConstraint Is Nothing AndAlso TypeOf Me._valueConstraint.Enumeration Is ValueList Then
				Dim enumerationList As ValueList = DirectCast(Me._valueConstraint.Enumeration, ValueList)
				RemoveHandler enumerationList.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				Me._valueConstraint.Enumeration = Nothing
			End If

			If Not Me._defaultEditorWithCombo Is Nothing Then
				Me._defaultEditorWithCombo.Dispose()
				Me._defaultEditorWithCombo = Nothing
			End If

			If Not Me._rowLayoutColumnInfo Is Nothing Then
				RemoveHandler Me._rowLayoutColumnInfo.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				Me._rowLayoutColumnInfo = Nothing
			End If

			' The editor control is released through InternalSetEditorControl rather than by
			' clearing the field, so that setter's own bookkeeping runs.
			Me.InternalSetEditorControl(Nothing)

			' The base cleanup runs last, after every sub-object owned here has been released.
			MyBase.OnDispose()
		End Sub

#End Region ' Protected Methods

#Region "Public Methods"

		''' <summary>
		''' Decides whether this column must be written out at all.
		''' </summary>
		Protected Friend Function ShouldSerialize() As Boolean

			' An unbound column or a column in a group always needs
			' to be serialized.
			'
			If Not Me.IsBound OrElse Nothing IsNot Me._group OrElse Me._groupId <> 0 Then
				Return True

			Else

				' Return true if any property should be serialized
				'
				Return (Me.ShouldSerializeCellActivation() OrElse Me.ShouldSerializeAutoEdit() OrElse Me.ShouldSerializeAutoSizeEdit() OrElse Me.ShouldSerializeButtonDisplayStyle() OrElse Me.ShouldSerializeCharacterCasing() OrElse Me.ShouldSerializeCellMultiLine() OrElse Me.ShouldSerializeColSpan() OrElse Me.ShouldSerializeDataType() OrElse Me.ShouldSerializeMaxLength() OrElse Me.ShouldSerializeHeader() OrElse Me.ShouldSerializeHidden() OrElse Me.ShouldSerializeKey() OrElse Me.ShouldSerializeLevel() OrElse Me.ShouldSerializeLockedWidth() OrElse Me.ShouldSerializeMaskClipMode() OrElse Me.ShouldSerializeMaskDataMode() OrElse Me.ShouldSerializeMaskDisplayMode() OrElse Me.ShouldSerializeMaskInput() OrElse Me.ShouldSerializeMinWidth() OrElse Me.ShouldSerializeMaxWidth() OrElse Me.ShouldSerializeNullable() OrElse Me.ShouldSerializePromptChar() OrElse Me.ShouldSerializePadChar() OrElse Me.ShouldSerializeProportionalResize() OrElse Me.ShouldSerializeSortIndicatorInternal() OrElse Me.ShouldSerializeStyle() OrElse Me.ShouldSerializeTabStop() OrElse Me.ShouldSerializeTag() OrElse Me.ShouldSerializeValueList() OrElse Me.ShouldSerializeVertScrollBar() OrElse Me.ShouldSerializeFormat() OrElse Me.ShouldSerializeWidth() OrElse Me.ShouldSerializeAllowGroupBy() OrElse Me.ShouldSerializeIsGroupByColumn() OrElse Me.ShouldSerializeMaskLiteralsAppearance() OrElse Me.ShouldSerializeCellAppearance() OrElse Me.ShouldSerializeNullText() OrElse Me.ShouldSerializeHiddenWhenGroupBy() OrElse Me.ShouldSerializeMinValue() OrElse Me.ShouldSerializeMaxValue() OrElse Me.ShouldSerializeAllowRowFiltering() OrElse Me.ShouldSerializeAllowRowSummaries() OrElse Me.ShouldSerializeEditorControl() OrElse Me.ShouldSerializeRowLayoutColumnInfo() OrElse Me.ShouldSerializeCellDisplayStyle() OrElse Me.ShouldSerializeDefaultCellValue() OrElse Me.ShouldSerializeUseEditorMaskSettings() OrElse Me.ShouldSerializeShowInkButton() OrElse Me.ShouldSerializeShowCalculatingText() OrElse Me.ShouldSerializeFormula() OrElse Me.ShouldSerializeFormulaErrorAppearance() OrElse Me.ShouldSerializeFormulaErrorValue() OrElse Me.ShouldSerializeMergedCellAppearance() OrElse Me.ShouldSerializeMergedCellContentArea() OrElse Me.ShouldSerializeMergedCellStyle() OrElse Me.ShouldSerializeMergedCellEvaluationType() OrElse Me.ShouldSerializeSupportDataErrorInfo() OrElse Me.ShouldSerializeFilterEvaluationTrigger() OrElse Me.ShouldSerializeFilterOperandStyle() OrElse Me.ShouldSerializeFilterOperatorDefaultValue() OrElse Me.ShouldSerializeFilterOperatorDropDownItems() OrElse Me.ShouldSerializeFilterOperatorLocation() OrElse Me.ShouldSerializeFilterCellAppearance() OrElse Me.ShouldSerializeFilterOperatorAppearance() OrElse Me.ShouldSerializeFilterComparisonType() OrElse Me.ShouldSerializeMinLength() OrElse Me.ShouldSerializeMaxValueExclusive() OrElse Me.ShouldSerializeMinValueExclusive() OrElse Me.ShouldSerializeRegexPattern() OrElse Me.ShouldSerializeGroupByMode() OrElse Me.ShouldSerializeSortComparisonType())
			End If
		End Function


		''' <summary>
		''' Returns every column property to its default by calling one Reset method per property.
		''' Every constructor calls this before applying its arguments.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub Reset()
			Me.ResetCellActivation()
			Me.ResetAutoEdit()
			Me.ResetAutoSizeEdit()
			Me.ResetButtonDisplayStyle()
			Me.ResetCharacterCasing()
			Me.ResetCellAppearance()
			Me.ResetCellMultiLine()
			Me.ResetColSpan()
			Me.ResetDataType()
			Me.ResetMaxLength()
			Me.ResetHeader()
			Me.ResetHidden()
			Me.ResetLevel()
			Me.ResetLockedWidth()
			Me.ResetMaskClipMode()
			Me.ResetMaskDataMode()
			Me.ResetMaskDisplayMode()
			Me.ResetMaskInput()
			Me.ResetMaxWidth()
			Me.ResetMinWidth()
			Me.ResetNullable()
			Me.ResetPromptChar()
			Me.ResetPadChar()
			Me.ResetProportionalResize()
			Me.ResetSortIndicator()
			Me.ResetStyle()
			Me.ResetTabStop()
			Me.ResetValueList()
			Me.ResetVertScrollBar()
			Me.ResetWidth()
			Me.ResetFormat()
			Me.ResetAllowGroupBy()
			Me.ResetIsGroupByColumn()
			Me.ResetMaskLiteralsAppearance()
			Me.ResetHiddenWhenGroupBy()
			Me.ResetNullText()
			Me.ResetMinValue()
			Me.ResetMaxValue()
			Me.ResetAllowRowFiltering()
			Me.ResetAllowRowSummaries()
			Me.ResetEditor()
			Me.ResetEditorControl()
			Me.ResetRowLayoutColumnInfo()
			Me.ResetCellDisplayStyle()
			Me.ResetDefaultCellValue()
			Me.ResetUseEditorMaskSettings()
			Me.ResetShowInkButton()
			Me.ResetShowCalculatingText()
			Me.ResetFormulaErrorAppearance()
			Me.ResetFormula()
			Me.ResetFormulaErrorValue()
			Me.ResetMergedCellAppearance()
			Me.ResetMergedCellContentArea()
			Me.ResetMergedCellStyle()
			Me.ResetMergedCellEvaluationType()
			Me.ResetSupportDataErrorInfo()
			Me.ResetFilterEvaluationTrigger()
			Me.ResetFilterOperandStyle()
			Me.ResetFilterOperatorDefaultValue()
			Me.ResetFilterOperatorDropDownItems()
			Me.ResetFilterOperatorLocation()
			Me.ResetFilterCellAppearance()
			Me.ResetFilterOperatorAppearance()
			Me.ResetFilterComparisonType()
			Me.ResetMinLength()
			Me.ResetMaxValueExclusive()
			Me.ResetMinValueExclusive()
			Me.ResetRegexPattern()

			' Clears all XSD-supplied constraint flags to none, after the constraint values above
			' (MinValue, MaxValue, MinLength, the exclusive bounds and RegexPattern) have been
			' reset.
			Me.XsdSuppliedConstraints = CType(0, XsdConstraintFlags)

			Me.ResetGroupByMode()

			Me.ResetSortComparisonType()

		End Sub

#End Region 'Public Methods 

#Region "Properties"

		''' <summary>
		''' Read-only. In this code it is assigned only by the Friend constructors that take a band.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		<LocalizedCategory("LC_Default")> _
		<Browsable(False)> _
		Public ReadOnly Property Band() As UltraGridBand
			Get
				Return Me._band
			End Get
		End Property


		''' <summary>
		''' Returns Nothing when the column has no band.
		''' </summary>
		Friend ReadOnly Property ParentCollection() As ColumnsCollection
			Get
				If Nothing Is Me.Band Then
					Return Nothing
				End If

				Return Me.Band.Columns
			End Get
		End Property


		''' <summary>
		''' Rules apply in order. A chaptered column is always hidden. In OutlookGroupBy view, a
		''' group-by column follows HiddenWhenGroupBy; its Default falls back to the band's
		''' GroupByColumnsHiddenResolved. Otherwise the stored flag is returned, so the getter can
		''' differ from _hidden.
		''' </summary>
		<LocalizedCategory("LC_Appearance")> _
		<LocalizedDescription("LD_AppearanceCache_P_Hidden")> _
		Public Property Hidden() As Boolean
			' Column.Hidden should always be true if the column is chaptered
			Get
				If Me.IsChaptered Then
					Return True
				End If

				If Not Nothing Is Me._band AndAlso _
					Me.IsGroupByColumn AndAlso _
					ViewStyleBand.OutlookGroupBy = Me.Band.Layout.ViewStyleBand Then

					Dim hiddenCandidate As Boolean = False
					Select Case Me._hiddenWhenGroupBy
						Case DefaultableBoolean.True
							hiddenCandidate = True
						Case DefaultableBoolean.False
							hiddenCandidate = False
						Case Else
							hiddenCandidate = DefaultableBoolean.True = Me.Band.GroupByColumnsHiddenResolved
					End Select

					If hiddenCandidate Then
						' Keeps the band from showing no columns. Example: columns A and B, where
						' A is the last group-by column and B is hidden; A then reports False even
						' though it is a hiding candidate.
						If Me Is Me._band.SortedColumns.LastGroupByColumn AndAlso Not Me._band.Columns.AreThereAnyOtherVisibleColumns(Me) Then
							Return False
						Else
							Return True
						End If
					End If
				End If

				Return Me._hidden
			End Get

			Set(ByVal Value As Boolean)
				' The comparison is against the stored flag, not the resolved value. Setting False
				' on a chaptered column whose flag is already False returns silently, while
				' clearing a True flag on it throws.
				If Me._hidden <> Value Then
					' A chaptered column cannot be made visible.
					'
					If Me.IsChaptered AndAlso Not Value Then
						Throw New NotSupportedException( _
						  SR.GetString("LE_NotSupportedException_65") _
						)
					End If

					Me._hidden = Value

					' When row-layout functionality is in effect, we need to dirty the row-layout
					' cached data.
					If Not Me.Band Is Nothing AndAlso Me.Band.UseRowLayoutResolved Then
						' Visibility changes the row-layout arrangement, so the band's cached
						' row-layout data is marked dirty.
						Me.Band.DirtyRowLayoutCachedInfo()
					End If

					If Not Me.Band Is Nothing Then
						' The fixed-header bookkeeping depends on which columns are visible, so
						' its verify version is bumped.
						Me.Band.BumpFixedHeadersVerifyVersion()
					End If

					Me.NotifyPropChange(PropertyIds.Hidden, Nothing)

				End If
			End Set
		End Property


		''' <summary>
		''' Writes the field directly, bypassing the setter's chaptered check and band dirtying. It
		''' notifies even when the value did not change.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetHidden()
			Me._hidden = False
			Me.NotifyPropChange(PropertyIds.Hidden, Nothing)
		End Sub


		''' <summary>
		''' Consulted by the Hidden getter when the column is grouped in OutlookGroupBy view.
		''' </summary>
		<LocalizedDescription("LD_AppearanceCache_P_HiddenWhenGroupBy")> _
		<LocalizedCategory("LC_Display")> _
		Public Property HiddenWhenGroupBy() As DefaultableBoolean
			Get
				Return Me._hiddenWhenGroupBy
			End Get
			Set(ByVal Value As DefaultableBoolean)
				If Value <> Me._hiddenWhenGroupBy Then
					' Validated only when the value actually changes. An undefined value such as
					' CType(99, DefaultableBoolean) throws ArgumentException.
					If Not System.Enum.IsDefined(GetType(DefaultableBoolean), Value) Then
						Throw New ArgumentException(SR.GetString("LE_ArgumentException_66"))
					End If

					Me._hiddenWhenGroupBy = Value

					If Not Me.Band Is Nothing Then
						Me.Band.BumpFixedHeadersVerifyVersion()
					End If

					Me.NotifyPropChange(PropertyIds.HiddenWhenGroupBy, Nothing)
				End If
			End Set
		End Property


		''' <summary>
		''' Serialized only when set to something other than Default.
		''' </summary>
		Protected Friend Function ShouldSerializeHiddenWhenGroupBy() As Boolean
			Return Me._hiddenWhenGroupBy <> DefaultableBoolean.Default
		End Function


		''' <summary>
		''' Goes through the setter, so notifications fire only when the value really changes.
		''' </summary>
		Public Sub ResetHiddenWhenGroupBy()
			Me.HiddenWhenGroupBy = DefaultableBoolean.Default
		End Sub


		''' <summary>
		''' Created on first access. The change handler is hooked at the same time, so header
		''' property changes propagate through this column.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
		<LocalizedDescription("LD_AppearanceCache_P_Header")> _
		<LocalizedCategory("LC_Default")> _
		Public ReadOnly Property Header() As ColumnHeader
			Get
				If Me._header Is Nothing Then
					Me._header = New ColumnHeader(Me)
					AddHandler Me._header.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				Return Me._header
			End Get
		End Property


		' This is used to determine if we've created a header.
		'
		Friend ReadOnly Property IsHeaderAllocated() As Boolean
			Get
				Return (Nothing IsNot Me._header)
			End Get
		End Property


		''' <summary>
		''' A header that was never allocated has nothing to serialize, and this check does not
		''' allocate one.
		''' </summary>
		Protected Function ShouldSerializeHeader() As Boolean
			Return (Me._header IsNot Nothing) AndAlso Me._header.ShouldSerialize()
		End Function 'ShouldSerializeHeader


		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetHeader()
			' Never allocates a header just to reset it.
			If Not Me._header Is Nothing Then
				Me._header.Reset()
			End If
		End Sub

		' Default cell width, cached until the column font cache is invalidated
		Friend ReadOnly Property CellWidthDefault() As Integer
			Get
				' Runs before the cached width is read, so the band can bring its font cache up to
				' date first.
				Me._band.ValidateColumnCardFontCache()

				' The cached width is clamped into the min/max range. Example: cached 120 with
				' MinWidth 150 gives 150; with MaxWidth 100 it gives 100; with both at 0 it gives
				' 120. MinWidth is checked first, so it wins if it exceeds MaxWidth.
				If Me._cachedCellWidthDefault > 0 Then
					If Me._minWidth > 0 AndAlso Me._cachedCellWidthDefault < Me._minWidth Then
						Return Me._minWidth
					ElseIf Me._maxWidth > 0 AndAlso Me._cachedCellWidthDefault > Me._maxWidth Then
						Return Me._maxWidth
					Else
						Return Me._cachedCellWidthDefault
					End If
				End If


				' With no grid there is nothing to measure with, so a fixed 100 is returned and
				' nothing is cached.
				If Nothing Is Me.Layout.Grid Then
					Return 100
				End If

				Dim data As AppearanceData = Nothing
				' Only font data is resolved, for a cell-only context, because that is all the
				' text measurement needs.
				Dim context As ResolveAppearanceContext = New ResolveAppearanceContext( _
					GetType(UltraGridCell), _
					AppearancePropFlags.FontData)
				context.IsCellOnly = True
				Me.ResolveAppearance(data, context)

				Dim SampleStringContainer As String = Nothing

				' add sample string based on type
				If Me.DataType Is GetType(String) Then
					SampleStringContainer = "One sample string"
				ElseIf Me.DataType Is GetType(DateTime) Then
					SampleStringContainer = "23_23_2002"
				ElseIf Me.DataType Is GetType(Boolean) Then
					SampleStringContainer = "false"
				ElseIf Me.DataType Is GetType(Int32) OrElse Me.DataType Is GetType(Single) OrElse Me.DataType Is GetType(UInt32) Then
					SampleStringContainer = "3,456,789"
				ElseIf Me.DataType Is GetType(Int64) OrElse Me.DataType Is GetType(UInt64) OrElse Me.DataType Is GetType(Double) OrElse Me.DataType Is GetType(Decimal) Then
					SampleStringContainer = "1,123,456,789"
				ElseIf Me.DataType Is GetType(Int16) OrElse Me.DataType Is GetType(UInt16) Then
					SampleStringContainer = "-13,456"
				ElseIf Me.DataType Is GetType(Byte) OrElse Me.DataType Is GetType(SByte) OrElse Me.DataType Is GetType(Char) Then
					SampleStringContainer = "W"
				ElseIf Me.DataType Is GetType(Guid) Then
					SampleStringContainer = "{C0E65F47-F307-41d7-ADB3-04CA00C01F10}"
				ElseIf GetType(System.Drawing.Color) Is Me.DataType Then
					SampleStringContainer = "(255, 255, 255)"
				Else
					SampleStringContainer = "WWWg"
				End If

				' Width is the text width plus, on each side, border, padding and spacing.
				' Example: text 80, border 1, padding 2, spacing 0 gives 80 + 2 × 3 = 86.
				Dim borderThickness As Integer = Me.Layout.GetBorderThickness(Me._band.BorderStyleCellResolved)

				Me._cachedCellWidthDefault = Me.Layout.CalculateFontSize( _
					data, _
					SampleStringContainer).Width + (2 * (borderThickness + Me._band.CellPaddingResolved + Me._band.CellSpacingResolved))


				' Add space for the dropdown button if the style has one.
				'
				Select Case Me.GetStyleResolved(Nothing)

					Case ColumnStyle.EditButton, ColumnStyle.DropDown, _
						ColumnStyle.DropDownList, ColumnStyle.DropDownValidate, _
						ColumnStyle.DropDownCalendar

						' Styles that draw a button get room for it, sized from the system
						' scroll-bar width plus 3. With a 17-pixel scroll bar, 86 becomes 106.
						Me._cachedCellWidthDefault += SystemInformation.VerticalScrollBarWidth + 3

				End Select

				' Verify that on getting default width for column it doesn't get set to something
				' greater than allowed grid client area width minus border widths and what that 
				' will cause the non-scrollable region to have scroll bars.
				'
				If (Not Nothing Is Me.Layout.Grid) AndAlso _
					TypeOf Me.Layout.Grid Is UltraGrid AndAlso _
					(Not Nothing Is Me.Layout.Grid.ControlForGridDisplay) AndAlso _
					Me.Layout.Grid.ControlForGridDisplay.Created AndAlso _
					Me.Layout.Grid.ControlForGridDisplay.IsHandleCreated _
				Then
					' Capped to the grid's client width minus its two borders, and only once the
					' display control is created and has a handle. This capped value is the one
					' stored in the cache.
					Me._cachedCellWidthDefault = Math.Min(Me._cachedCellWidthDefault, Me.Layout.Grid.ControlForGridDisplay.ClientRectangle.Width - 2 * Me.Layout.GetBorderThickness(Me.Layout.BorderStyleResolved))
				End If

				' The final min/max clamp is not stored, so a later MinWidth or MaxWidth change
				' takes effect on the next read without clearing the cache.
				If Me._minWidth > 0 AndAlso Me._cachedCellWidthDefault < Me._minWidth Then
					Return Me._minWidth
				ElseIf Me._maxWidth > 0 AndAlso Me._cachedCellWidthDefault > Me._maxWidth Then
					Return Me._maxWidth
				Else
					Return Me._cachedCellWidthDefault
				End If

			End Get
		End Property

#End Region ' Properties

	End Class 'UltraGridColumn

End Namespace
