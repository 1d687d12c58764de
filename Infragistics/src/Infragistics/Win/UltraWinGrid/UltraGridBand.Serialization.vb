' Handles binary serialization and band-to-band copying for a grid band. GetObjectData writes a
' property only when its ShouldSerialize check passes, and a PropertyCategories mask carried in
' the StreamingContext gates Groups and SortedColumns. The deserialization constructor reads the
' entries back by name into fields after a Reset. InitLayout then attaches the layout and child
' objects, and when called from EndInit it rebuilds the sorted columns from each column's
' SortIndex. InitializeFrom copies settings from another band under a category mask and then
' clears cached metrics; the remaining helpers map groups to visible positions, map columns to and
' from SerializedColumnID, and bump the fixed-headers version that invalidates layout caches.
#Region "using directives"
Imports System.ComponentModel
Imports System.Runtime.InteropServices

Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid.GridBagLayout

Imports System.Runtime.Serialization
Imports Infragistics.Shared.Serialization
Imports System.Security.Permissions
Imports Infragistics.Win.UltraWinGrid.ClipboardUtils

#End Region

Namespace Infragistics.Win.UltraWinGrid

	Partial Public Class UltraGridBand
		Inherits Infragistics.Shared.KeyedSubObjectBase
		Implements ISelectionStrategyProvider, System.Runtime.Serialization.ISerializable

#Region "ISerializable Impl"

		''' <summary>
		''' Each property is written under a name that the deserialization constructor's Select Case
		''' must match exactly; for example, sorted columns are written as "SortedCols", not
		''' "SortedColumns", so renaming one side alone loses that property on reload.
		''' </summary>
		Private Overloads Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData

			' When the context carries no PropertyCategories, CType(-1) sets every bit, so the
			' Groups and SortedColumns tests below both pass and everything eligible is written.
			Dim categories As PropertyCategories = If(TypeOf (context.Context) Is PropertyCategories, CType(context.Context, PropertyCategories), CType(-1, PropertyCategories))

			If Me.ShouldSerializeAddButtonCaption Then
				Utils.SerializeProperty(info, "AddButtonCaption", Me._addButtonCaption)
			End If

			If Me.ShouldSerializeAddButtonToolTipText Then
				Utils.SerializeProperty(info, "AddButtonToolTipText", Me._addButtonToolTipText)
			End If

			If Me.ShouldSerializeAutoPreviewField Then
				Utils.SerializeProperty(info, "AutoPreviewField", Me._autoPreviewField)
			End If

			If Me.ShouldSerializeAutoPreviewEnabled Then
				Utils.SerializeProperty(info, "AutoPreviewEnabled", Me._autoPreviewEnabled)
			End If

			If Me.ShouldSerializeAutoPreviewMaxLines Then
				Utils.SerializeProperty(info, "AutoPreviewMaxLines", Me._autoPreviewMaxLines)
			End If

			If Me.ShouldSerializeCardView Then
				Utils.SerializeProperty(info, "CardView", Me._cardView)
			End If

			If Me.ShouldSerializeColHeaderLines Then
				Utils.SerializeProperty(info, "ColHeaderLines", Me._colHeaderLines)
			End If

			If Me.ShouldSerializeColHeadersVisible Then
				Utils.SerializeProperty(info, "ColHeadersVisible", Me._colHeadersVisible)
			End If

			If Me.ShouldSerializeExpandable Then
				Utils.SerializeProperty(info, "Expandable", Me._expandable)
			End If

			If Me.ShouldSerializeIndentation() Then
				Utils.SerializeProperty(info, "Indentation", Me._indentation)
			End If

			If Me.ShouldSerializeGroupHeaderLines() Then
				Utils.SerializeProperty(info, "GroupHeaderLines", Me.GroupHeaderLines)
			End If

			If Me.ShouldSerializeGroupHeadersVisible Then
				Utils.SerializeProperty(info, "GroupHeadersVisible", Me._groupHeadersVisible)
			End If

			If Me.ShouldSerializeHeaderVisible() Then
				Utils.SerializeProperty(info, "HeaderVisible", Me._headerVisible)
			End If

			' Key is written with no ShouldSerialize check, so every serialized band carries an
			' entry named "Key".
			Utils.SerializeProperty(info, "Key", Me.Key)

			' Writes the tag entry that the constructor recognizes by
			' UltraGridBand.TagSerializationName.
			SerializeTag(info)

			If Me.ShouldSerializeLevelCount Then
				Utils.SerializeProperty(info, "LevelCount", Me._levelCount)
			End If

			If Me.ShouldSerializeScrollTipField() Then
				Utils.SerializeProperty(info, "ScrollTipField", Me._scrollTipField)
			End If

			If Me.ShouldSerializeOverride Then
				Utils.SerializeProperty(info, "Override", Me.Override)
			End If

			If Me.ShouldSerializeCardSettings Then
				Utils.SerializeProperty(info, "CardSettings", Me._cardSettings)
			End If

			If Me.ShouldSerializeAutoPreviewIndentation Then
				Utils.SerializeProperty(info, "AutoPreviewIndentation", Me._autoPreviewIndentation)
			End If

			' A live parent band supplies its current index. Without one, a parent index stored
			' from an earlier deserialization is written unless it is -1, which counts as no
			' parent and writes no entry.
			If Not Me._parentBand Is Nothing Then
				Utils.SerializeProperty(info, "ParentIndex", Me._parentBand.Index)
			ElseIf Me.parentIndex <> -1 Then
				Utils.SerializeProperty(info, "ParentIndex", Me.parentIndex)
			End If

			If Me.ShouldSerializeColumns() Then
				Utils.SerializeProperty(info, "Columns", Me._columns)
			End If

			' Groups are written only when the Groups bit is set; a context holding only
			' SortedColumns, for example, omits the groups entry entirely.
			If (categories And PropertyCategories.Groups) = PropertyCategories.Groups Then
				If Me.ShouldSerializeGroups() Then
					Utils.SerializeProperty(info, "Groups", Me._groups)
				End If
			End If

			If (categories And PropertyCategories.SortedColumns) = PropertyCategories.SortedColumns Then
				If Me.ShouldSerializeSortedColumns() Then
					Utils.SerializeProperty(info, "SortedCols", Me._sortedColumns)
				End If
			End If


			If Me.Header.ShouldSerialize Then
				Utils.SerializeProperty(info, "Header", Me.Header)
			End If


			If Me.ShouldSerializeHidden Then
				Utils.SerializeProperty(info, "Hidden", Me.Hidden)
			End If
			If Me.ShouldSerializeSummaryFooterCaption() Then
				Utils.SerializeProperty(info, "SummaryFooterCaption", Me._summaryFooterCaption)
			End If

			If Me.ShouldSerializeSummaries Then
				Utils.SerializeProperty(info, "Summaries", Me.Summaries)
			End If

			If Me.ShouldSerializeColumnFilters() Then
				Utils.SerializeProperty(info, "ColumnFilters", Me.ColumnFilters)
			End If

			If Me.ShouldSerializeMinRows() Then
				Utils.SerializeProperty(info, "MinRows", Me.MinRows)
			End If

			If Me.ShouldSerializeMaxRows() Then
				Utils.SerializeProperty(info, "MaxRows", Me.MaxRows)
			End If

			' No ShouldSerialize method is used here: the flags are written whenever any bit is
			' set and omitted when the value is zero.
			If Me.XsdSuppliedConstraints <> 0 Then
				Utils.SerializeProperty(info, "XsdSuppliedConstraints", Me.XsdSuppliedConstraints)
			End If

			If Me.ShouldSerializeRowLayoutLabelPosition Then
				Utils.SerializeProperty(info, "RowLayoutLabelPosition", Me.RowLayoutLabelPosition)
			End If

			If Me.ShouldSerializeRowLayoutLabelStyle Then
				Utils.SerializeProperty(info, "RowLayoutLabelStyle", Me.RowLayoutLabelStyle)
			End If

			If Me.ShouldSerializeUseRowLayout() Then
				Utils.SerializeProperty(info, "UseRowLayout", Me._useRowLayout)
			End If

			If Me.ShouldSerializeRowLayouts() Then
				Utils.SerializeProperty(info, "RowLayouts", Me.rowLayouts)
			End If

			' The prompt field is written only when it is non-empty; the test reads the field
			' while the value written comes from the property.
			If Not String.IsNullOrEmpty(Me._specialRowPromptField) Then
				Utils.SerializeProperty(info, "SpecialRowPromptField", Me.SpecialRowPromptField)
			End If

			If Me.ShouldSerializeIndentationGroupByRow() Then
				Utils.SerializeProperty(info, "IndentationGroupByRow", Me.IndentationGroupByRow)
			End If

			If Me.ShouldSerializeIndentationGroupByRowExpansionIndicator() Then
				Utils.SerializeProperty(info, "IndentationGroupByRowExpansionIndicator", Me.IndentationGroupByRowExpansionIndicator)
			End If
		End Sub

		''' <summary>
		''' Reset runs first so that any property with no entry in the stream keeps its default
		''' value. The layout, parent band and parent column references are cleared; only the
		''' parent's index is read back, and the layout is attached later through InitLayout.
		''' </summary>
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			Dim categories As PropertyCategories = If(TypeOf (context.Context) Is PropertyCategories, CType(context.Context, PropertyCategories), CType(-1, PropertyCategories))

			Me.Reset()

			Me._layout = Nothing
			Me._parentBand = Nothing
			Me.m_parentColumn = Nothing

			Dim infoEnum As SerializationInfoEnumerator = info.GetEnumerator()

			' Entries are handled in stream order, and a name that matches no Case is skipped with
			' no effect, so entries this code does not know are ignored.
			While infoEnum.MoveNext()
				Dim entry As SerializationEntry = infoEnum.Current
				Dim SerilaizationID As String = entry.Name

				Select Case SerilaizationID
					Case "AddButtonCaption"
						' Value-typed and string entries pass the field's current, post-Reset
						' value as the third argument.
						Me._addButtonCaption = CType(Utils.DeserializeProperty(entry, GetType(String), Me._addButtonCaption), String)

					Case "AddButtonToolTipText"
						Me._addButtonToolTipText = CType(Utils.DeserializeProperty(entry, GetType(String), Me._addButtonToolTipText), String)

					Case "AutoPreviewField"
						Me._autoPreviewField = CType(Utils.DeserializeProperty(entry, GetType(String), Me._autoPreviewField), String)

					Case "AutoPreviewEnabled"
						Me._autoPreviewEnabled = CType(Utils.DeserializeProperty(entry, GetType(Boolean), Me._autoPreviewEnabled), Boolean)

					Case "AutoPreviewIndentation"
						Me._autoPreviewIndentation = CType(Utils.DeserializeProperty(entry, GetType(Integer), Me._autoPreviewIndentation), Integer)

					Case "AutoPreviewMaxLines"
						Me._autoPreviewMaxLines = CType(Utils.DeserializeProperty(entry, GetType(Integer), Me._autoPreviewMaxLines), Integer)

					Case "CardView"
						Me._cardView = CType(Utils.DeserializeProperty(entry, GetType(Boolean), Me._cardView), Boolean)

					Case "ColHeaderLines"
						Me._colHeaderLines = CType(Utils.DeserializeProperty(entry, GetType(Integer), Me._colHeaderLines), Integer)

					Case "ColHeadersVisible"
						Me._colHeadersVisible = CType(Utils.DeserializeProperty(entry, GetType(Boolean), Me._colHeadersVisible), Boolean)

					Case "Expandable"
						Me._expandable = CType(Utils.DeserializeProperty(entry, GetType(Boolean), Me._expandable), Boolean)

					Case "Indentation"
						Me._indentation = CType(Utils.DeserializeProperty(entry, GetType(Integer), Me._indentation), Integer)

					Case "GroupHeaderLines"
						Me.GroupHeaderLines = CType(Utils.DeserializeProperty(entry, GetType(Integer), Me.GroupHeaderLines), Integer)

					Case "GroupHeadersVisible"
						Me._groupHeadersVisible = CType(Utils.DeserializeProperty(entry, GetType(Boolean), Me._groupHeadersVisible), Boolean)

					Case "HeaderVisible"
						Me._headerVisible = CType(Utils.DeserializeProperty(entry, GetType(Boolean), Me._headerVisible), Boolean)

					Case "Key"
						Me.Key = CType(Utils.DeserializeProperty(entry, GetType(String), Me.Key), String)

					Case UltraGridBand.TagSerializationName
						DeserializeTag(entry)


					Case "LevelCount"
						Me._levelCount = CType(Utils.DeserializeProperty(entry, GetType(Integer), Me._levelCount), Integer)

					Case "ScrollTipField"
						Me._scrollTipField = CType(Utils.DeserializeProperty(entry, GetType(String), Me._scrollTipField), String)

					Case "Override"
						' Object-valued entries such as Override, CardSettings and the collections
						' pass Nothing as the third argument instead of the current field value.
						Me.overrideObj = CType(Utils.DeserializeProperty(entry, GetType(UltraGridOverride), Nothing), UltraGridOverride)

					Case "CardSettings"
						Me._cardSettings = CType(Utils.DeserializeProperty(entry, GetType(UltraGridCardSettings), Nothing), UltraGridCardSettings)

					' Only the index is restored here; _parentBand stays Nothing after
					' construction.
					Case "ParentIndex"
						Me.m_parentIndex = CType(Utils.DeserializeProperty(entry, GetType(Integer), Me.m_parentIndex), Integer)

					Case "Columns"
						Me._columns = CType(Utils.DeserializeProperty(entry, GetType(ColumnsCollection), Nothing), ColumnsCollection)

					Case "Groups"
						' With the Groups bit clear, Continue While skips the entry and leaves
						' _groups as Reset left it; SortedCols below follows the same rule.
						If (categories And PropertyCategories.Groups) = 0 Then
							Continue While
						End If

						Me._groups = CType(Utils.DeserializeProperty(entry, GetType(GroupsCollection), Nothing), GroupsCollection)

					Case "SortedCols"
						If (categories And PropertyCategories.SortedColumns) = 0 Then
							Continue While
						End If

						Me._sortedColumns = CType(Utils.DeserializeProperty(entry, GetType(SortedColumnsCollection), Nothing), SortedColumnsCollection)

					Case "Header"
						Me._header = CType(Utils.DeserializeProperty(entry, GetType(BandHeader), Nothing), BandHeader)
						Exit Select

					Case "Hidden"
						Me._hidden = CType(Utils.DeserializeProperty(entry, GetType(Boolean), Me._hidden), Boolean)

					Case "SummaryFooterCaption"
						Me._summaryFooterCaption = CType(Utils.DeserializeProperty(entry, GetType(String), Me._summaryFooterCaption), String)

					Case "Summaries"
						Me._summaries = CType(Utils.DeserializeProperty(entry, GetType(SummarySettingsCollection), Nothing), SummarySettingsCollection)

					Case "ColumnFilters"
						Me._columnFilters = CType(Utils.DeserializeProperty(entry, GetType(ColumnFiltersCollection), Nothing), ColumnFiltersCollection)

					Case "UseRowLayout"
						' Fixed literals serve as the third argument here: False for UseRowLayout,
						' 0 for MinRows and Int32.MaxValue for MaxRows.
						Me._useRowLayout = CType(Utils.DeserializeProperty(entry, GetType(Boolean), False), Boolean)

					Case "MinRows"
						Me._minRows = CType(Utils.DeserializeProperty(entry, GetType(Int32), 0), Int32)

					Case "MaxRows"
						Me._maxRows = CType(Utils.DeserializeProperty(entry, GetType(Int32), Int32.MaxValue), Int32)

					Case "XsdSuppliedConstraints"
						Me._xsdSuppliedConstraints = CType(Utils.DeserializeProperty(entry, GetType(XsdConstraintFlags), Me._xsdSuppliedConstraints), XsdConstraintFlags)

					Case "RowLayouts"
						Me.rowLayouts = CType(Utils.DeserializeProperty(entry, GetType(RowLayoutsCollection), Nothing), RowLayoutsCollection)

					Case "RowLayoutLabelPosition"
						Me._rowLayoutLabelPosition = CType(Utils.DeserializeProperty(entry, GetType(LabelPosition), Me._rowLayoutLabelPosition), LabelPosition)

					Case "RowLayoutLabelStyle"
						Me.m_rowLayoutLabelStyle = CType(Utils.DeserializeProperty(entry, GetType(Infragistics.Win.UltraWinGrid.RowLayoutLabelStyle), Me.m_rowLayoutLabelStyle), Infragistics.Win.UltraWinGrid.RowLayoutLabelStyle)

					Case "SpecialRowPromptField"
						Me._specialRowPromptField = CType(Utils.DeserializeProperty(entry, GetType(String), Me._specialRowPromptField), String)

					Case "IndentationGroupByRow"
						Me._indentationGroupByRow = CType(Utils.DeserializeProperty(entry, GetType(Integer), Me._indentationGroupByRow), Integer)

					Case "IndentationGroupByRowExpansionIndicator"
						Me._indentationGroupByRowExpansionIndicator = CType(Utils.DeserializeProperty(entry, GetType(Integer), Me._indentationGroupByRowExpansionIndicator), Integer)

				End Select
			End While
		End Sub

		''' <summary>
		''' The layout must be non-null, as the assert demands. Columns and groups receive the band
		''' in both modes. When calledFromEndInit is True, the method rebuilds sorted columns from
		''' SortIndex values and returns early, so the override, header, card settings and summaries
		''' are initialized only on the other path.
		''' </summary>
		Friend Sub InitLayout(ByVal layout As UltraGridLayout, ByVal calledFromEndInit As Boolean)
			Debug.Assert(Not layout Is Nothing, "InitLayout - must have a valid layout for band")

			Me._layout = layout

			If Not Me._columns Is Nothing Then
				Me._columns.InitBand(Me, calledFromEndInit)
			End If

			If Not Me._groups Is Nothing Then
				Me._groups.InitBand(Me, calledFromEndInit)
			End If

			' The early return skips every child initialization that follows, including the direct
			' InitBand on _sortedColumns.
			If calledFromEndInit Then
				Me.InitSortedColumnsOnDeserialization()
				Return
			End If

			If Not Me._sortedColumns Is Nothing Then
				Me._sortedColumns.InitBand(Me)
			End If

			If Not Me.overrideObj Is Nothing Then
				Me.overrideObj.InitLayout(Me._layout)
			End If

			If Not Me._header Is Nothing Then
				Me._header.InitBand(Me)
			End If

			If Not Me._cardSettings Is Nothing Then
				Me._cardSettings.InitBand(Me)
			End If

			If Not Me._summaries Is Nothing Then
				Me._summaries.OnDeserializationComplete(Me)
			End If

		End Sub

		''' <summary>
		''' Sorting is restored only when the non-negative SortIndex values are exactly 0 to
		''' sortCount-1, each used once. For example, indices 0 and 2 give sortCount 2 but a largest
		''' index of 2, not 1, so the method returns; indices 0, 0 and 2 pass the count check but
		''' fail the duplicate check inside the loop.
		''' </summary>
		Private Sub InitSortedColumnsOnDeserialization()
			Dim sortCount As Integer = 0
			Dim largestSortIndex As Integer = 0

			If Not Me._columns Is Nothing Then
				For Each column As UltraGridColumn In Me._columns
					If Not column.SortIndex < 0 Then
						sortCount += 1
						largestSortIndex = System.Math.Max(largestSortIndex, column.SortIndex)
					End If
				Next column
			End If

			' With no sorted column, the method returns at once and leaves any existing
			' _sortedColumns untouched.
			If sortCount < 1 Then
				Return
			End If

			If largestSortIndex <> sortCount - 1 Then
				Return
			End If

			' VB array bounds are inclusive, so this array has exactly sortCount slots, one per
			' sort position.
			Dim columnInSortedPosition(sortCount - 1) As UltraGridColumn

			For Each column As UltraGridColumn In Me._columns
				If Not column.SortIndex < 0 Then
					' A second column claiming an occupied slot aborts the whole rebuild, and no
					' sorted collection is created.
					If Not columnInSortedPosition(column.SortIndex) Is Nothing Then
						Return
					End If

					columnInSortedPosition(column.SortIndex) = column
				End If
			Next column

			' The collection is created lazily, only once a valid, gap-free ordering has been
			' found.
			If Me._sortedColumns Is Nothing Then
				Me._sortedColumns = New SortedColumnsCollection(Me)
			End If

			Debug.Assert(Me.Columns.HasConflictingColumnIDs = False, _
			"Duplicate column key found in InitSortedColumnsOnDeserialization.  Sorting will remain disabled.")

			' The columns are passed in SortIndex order, so slot 0 holds the primary sort column.
			Me._sortedColumns.InitDuringDeserialization(columnInSortedPosition)
		End Sub

#End Region

		''' <summary>
		''' Nothing is copied unless the Bands bit is set. Settings are copied in this order: scalar
		''' settings, row layouts, override, card settings and columns; then the category-gated
		''' sorted columns and groups; then the header, ordered headers, summaries and filters. The
		''' method ends by clearing cached metrics and copying the row limits and XSD constraints.
		''' </summary>
		Friend Sub InitializeFrom(ByVal source As UltraGridBand, ByVal propCat As PropertyCategories)

			If (propCat And PropertyCategories.Bands) = 0 Then
				Return
			End If


			' Key is required to be unique and shouldn't be copied to the display, print or export layout
			'
			If Not Me._layout Is Nothing AndAlso
				(Me._layout.IsDisplayLayout OrElse
				 Me._layout.IsPrintLayout OrElse
				 Me._layout.IsExportLayout) Then
			Else
				' When this band has no layout yet, the Key is always copied, because the
				' condition above is False.
				Me.Key = source.Key
			End If

			Me._addButtonCaption = source.addButtonCaption
			Me._addButtonToolTipText = source.addButtonToolTipText
			Me._autoPreviewMaxLines = source.autoPreviewMaxLines
			Me._autoPreviewEnabled = source.autoPreviewEnabled
			Me._autoPreviewField = source.AutoPreviewField
			Me.ScrollTipField = source.ScrollTipField
			Me._summaryFooterCaption = source._summaryFooterCaption

			' Need to copy over the tag so that we don't loose it after a SortChanged or 
			' ColumnChooser usage etc...
			' 
			If source.ShouldSerializeTag Then
				' When the source would not serialize its tag, this band keeps whatever tag it
				' already had.
				Me.tagValue = source.Tag
			End If

			Me.LevelCount = source.LevelCount
			Me._cardView = source.cardView
			Me._colHeaderLines = source.colHeaderLines
			Me._groupHeaderLines = source._groupHeaderLines
			Me._indentation = source.indentation
			Me.HeaderVisible = source._headerVisible
			Me._groupHeadersVisible = source.groupHeadersVisible
			Me._colHeadersVisible = source.colHeadersVisible
			Me._expandable = source.expandable
			Me._autoPreviewIndentation = source.autoPreviewIndentation
			Me._rowLayoutLabelPosition = source._rowLayoutLabelPosition
			Me.m_rowLayoutLabelStyle = source.m_rowLayoutLabelStyle

			Me._useRowLayout = source._useRowLayout
			' Row layouts are copied when the source has any; otherwise an existing collection
			' here is cleared, so both bands end with none.
			If Not (source.rowLayouts Is Nothing) AndAlso source.rowLayouts.Count > 0 Then
				Me.RowLayouts.InitializeFrom(source.rowLayouts)
			ElseIf Not Me.rowLayouts Is Nothing Then
				Me.rowLayouts.Clear()
			End If

			Me._specialRowPromptField = source._specialRowPromptField

			' When the source has no override, this band's override is reset rather than left with
			' its earlier values; card settings below follow the same pattern.
			If source.HasOverride Then
				Debug.Assert(Not Me.Override Is Nothing, "UltraGridBand.HasOverride and UltraGridBand.Override are not kept in sync")

				Me.Override.InitializeFrom(source.Override, propCat)
			Else
				Me.Override.Reset()
			End If

			If source.HasCardSettings Then
				Debug.Assert(Not Me.CardSettings Is Nothing, "UltraGridBand.HasCardSettings and UltraGridBand.CardSettings are not kept in sync")

				Me.CardSettings.InitializeFrom(source.CardSettings, propCat)
			Else
				Me.CardSettings.Reset()
			End If

			Me.Columns.InitializeFrom(source.Columns, propCat)

			If (PropertyCategories.SortedColumns = (propCat And PropertyCategories.SortedColumns)) Then
				' Both branches make the same call: once for a source with resolved sorted
				' columns, once for a source holding only serialized column IDs. Otherwise any
				' existing sorted collection here is cleared.
				If (Not source._sortedColumns Is Nothing AndAlso source.HasSortedColumns) Then
					Me.SortedColumns.InitializeFrom(source.SortedColumns, propCat)
				ElseIf (Not source._sortedColumns Is Nothing AndAlso source._sortedColumns.HasSerializedColumnIDs) Then
					Me.SortedColumns.InitializeFrom(source.SortedColumns, propCat)
				Else
					If Not Me._sortedColumns Is Nothing Then
						Me._sortedColumns.Clear()
					End If
				End If

				' Need to reset SynchronizedColListsDirty flag on the layout object on
				' sort-order changes.
				'
				Me.Layout.SynchronizedColListsDirty = True

				' Changing the sort order marks the synchronized column lists and the column
				' scroll region metrics for recalculation.
				Me.Layout.ColScrollRegions.DirtyMetrics()

			End If

			' When groups are not displayed, the ordered columns are rebuilt at once if the source
			' has no ordered column headers; otherwise they are only marked dirty.
			' InitializeOrderedColumns runs again unconditionally below.
			If (PropertyCategories.Bands = (propCat And PropertyCategories.Bands) AndAlso Not Me.GroupsDisplayed) Then
				If (source.OrderedColumnHeaders.Count < 1) Then
					Me.InitializeOrderedColumns()
				Else
					Me.orderedColumnsDirty = True
				End If
			End If


			If (PropertyCategories.Groups = (propCat And PropertyCategories.Groups)) Then
				If (source.HasGroups) Then
					If Not Me.Groups Is Nothing Then
						Me.Groups.InitializeFrom(source.Groups, propCat)
					End If
				ElseIf (Me.HasGroups) Then
					Me.Groups.Clear()
				End If

				' Discarding the group order lets InitializeOrderedGroups, called below, rebuild
				' it from the copied groups.
				Me.orderedGroups = Nothing

			End If

			Me.Header.InitializeFrom(source.Header, propCat)

			Me.InitializeOrderedColumns()

			Me.InitializeOrderedGroups()

			Me.Hidden = source._hidden

			' The copy is skipped when neither band has a summaries collection, so this band's
			' Summaries property is not touched in that case; column filters below follow the same
			' rule.
			If (propCat And PropertyCategories.Summaries) <> 0 Then
				If Not Me._summaries Is Nothing OrElse Not source._summaries Is Nothing Then
					Me.Summaries.InitializeFrom(source.Summaries, propCat)
				End If
			End If

			If (propCat And PropertyCategories.ColumnFilters) <> 0 Then
				If Not Me._columnFilters Is Nothing OrElse Not source._columnFilters Is Nothing Then
					Me.ColumnFilters.InitializeFrom(source.ColumnFilters, propCat)
				End If
			End If

			' These steps run after all settings are copied so that header font heights, row
			' heights, row-layout info and fixed-header checks are recomputed from the new values.
			Me.ClearCachedHeaderFontHeights()

			Me.ClearCachedHeightValues()

			Me.DirtyRowLayoutCachedInfo()

			Me.BumpFixedHeadersVerifyVersion()

			' Row limits, XSD constraints and group-by indentation are copied whenever the Bands
			' bit is set, with no further category check.
			Me._minRows = source._minRows
			Me._maxRows = source._maxRows
			Me._xsdSuppliedConstraints = source._xsdSuppliedConstraints

			Me._indentationGroupByRow = source._indentationGroupByRow
			Me._indentationGroupByRowExpansionIndicator = source._indentationGroupByRowExpansionIndicator
		End Sub

		''' <summary>
		''' Moves the group's header within orderedGroups by removing it and reinserting it at
		''' newPos. For example, with the order A, B, C, moving A to 2 gives B, C after the removal
		''' and B, C, A after the insert. Fixed headers are then put ahead of non-fixed ones, so the
		''' final position can differ from newPos. changed stays False when the group is already at
		''' newPos.
		''' </summary>
		Friend Sub SetVisiblePosition(ByVal group As UltraGridGroup, ByVal newPos As Integer, ByRef changed As Boolean)
			changed = False
			Debug.Assert(Not group Is Nothing AndAlso (group.Band Is Me), "group.Band is not Me!")

			Dim oldPos As Integer = Me.GetVisiblePosition(group)

			If newPos = oldPos Then
				Return
			End If

			If newPos >= 0 Then
				Dim count As Integer = OrderedGroupHeaders.Count

				' newPos is allowed to be equal to visibleOrder.Count
				' in which case it gets appended to the end of the order
				' collection
				'
				Debug.Assert(newPos >= 0 AndAlso newPos <= count, "newPos is out of range!")

			End If

			Me.orderedGroups.InternalRemove(group.Header)
			Me.orderedGroups.InternalInsert(newPos, group.Header)

			Me.EnsureFixedHeadersBeforeNonFixed()
			Me.SetVisiblePositionsToActual()

			changed = True
		End Sub

		''' <summary>
		''' Returns True when the keys match under CaseInsensitiveComparer, so "Orders" matches
		''' "orders", or when both bands have no parent, so two root bands match even with different
		''' keys.
		''' </summary>
		Friend Function CanInitializeFrom(ByVal Source As UltraGridBand) As Boolean

			Dim csenCompare As New System.Collections.CaseInsensitiveComparer
			' Chk both keys
			If csenCompare.Compare(Me.Key, Source.Key) = 0 Then
				Return True
			End If

			If Source.ParentBand Is Nothing AndAlso Me._parentBand Is Nothing Then
				Return True
			End If

			Return False
		End Function

		''' <summary>
		''' Performs a linear scan of orderedGroups that compares headers by reference. It returns
		''' -1 when the group belongs to another band, where the assert fires first in debug builds,
		''' or when its header is not found.
		''' </summary>
		Friend Function GetVisiblePosition(ByVal group As UltraGridGroup) As Integer
			Debug.Assert(Not group Is Nothing AndAlso (group.Band Is Me), "group.Band is not Me!")

			If Not group.Band Is Me Then
				Return -1
			End If

			Dim count As Integer = Me.OrderedGroupHeaders.Count

			Dim i As Integer
			For i = 0 To count - 1

				If ((Me.orderedGroups(i) Is group.Header)) Then
					Return i
				End If

			Next i

			' Execution reaches this line only when no header matched; since count is never
			' negative, the assertion fails every time it is reached.
			Debug.Assert(0 > count, "group is not in the band")

			Return -1
		End Function

		''' <summary>
		''' A column from another band is delegated to that band. An unbound column's index is
		''' stored relative to the bound column count; with 5 bound columns, index 6 becomes
		''' relative index 1, and GetMatchingColumn adds the current bound count back to locate it.
		''' </summary>
		Friend Function GetSerializedColumnId(ByVal column As UltraGridColumn) As SerializedColumnID

			If column Is Nothing Then
				Return Nothing
			End If

			If Not Me Is column.Band Then
				Return column.Band.GetSerializedColumnId(column)
			End If

			Dim relIndex As Integer = column.Index

			If Not column.IsBound Then
				relIndex -= Me.Columns.BoundColumnsCount
			End If

			Dim newId As SerializedColumnID = New SerializedColumnID(relIndex, column.IsBound, column.SortIndicator, column.IsGroupByColumn, column.Key)

			Return newId

		End Function

		''' <summary>
		''' The key is tried first. A null key or a failing lookup is caught, and the relative index
		''' is used instead, rebased past the bound columns for an unbound ID. An index out of range
		''' is also caught, so the result is Nothing when neither lookup succeeds.
		''' </summary>
		Friend Function GetMatchingColumn(ByVal serializedColumnId As SerializedColumnID) As UltraGridColumn
			Dim column As UltraGridColumn = Nothing


			Try
				If serializedColumnId.Key.Length > 0 AndAlso Me.Columns.Exists(serializedColumnId.Key) Then
					column = Me.Columns(serializedColumnId.Key)
				End If

			Catch
			End Try


			If column Is Nothing Then
				Dim relativeIndex As Integer = serializedColumnId.RelativeIndex

				If Not serializedColumnId.Bound Then
					relativeIndex += Me.Columns.BoundColumnsCount
				End If

				Try
					column = Me.Columns(relativeIndex)
				Catch
				End Try

			End If

			Return column
		End Function

		''' <summary>
		''' The override's value is used only when it explicitly carries ColumnAutoSizeMode; in
		''' every other case the layout's default applies.
		''' </summary>
		Friend ReadOnly Property ColumnAutoSizeModeResolved() As ColumnAutoSizeMode
			Get

				If Me.HasOverride AndAlso Me.Override.ShouldSerializeColumnAutoSizeMode Then
					Return Me.Override.ColumnAutoSizeMode
				End If

				Return Me.Layout.ColumnAutoSizeModeDefault
			End Get
		End Property

		''' <summary>
		''' Reads the _groups and _columns fields directly rather than the properties, and skips
		''' whichever is Nothing, before clearing Fixed on each group header and then each column
		''' header.
		''' </summary>
		Public Sub UnfixAllHeaders()

			' unfix all group headers
			Dim groupsColl As GroupsCollection = Me._groups

			If Not groupsColl Is Nothing Then
				Dim i As Integer = 0

				While i < groupsColl.Count
					groupsColl(i).Header.Fixed = False
					i += 1
				End While
			End If

			' unfix all column headers
			Dim columnsColl As ColumnsCollection = Me._columns

			If Not columnsColl Is Nothing Then
				Dim i As Integer = 0

				While i < columnsColl.Count
					columnsColl(i).Header.Fixed = False
					i += 1
				End While
			End If

		End Sub

		''' <summary>
		''' Bumps the version without marking the ordered headers dirty.
		''' </summary>
		Friend Sub BumpFixedHeadersVerifyVersion()
			BumpFixedHeadersVerifyVersion(False)
		End Sub

		''' <summary>
		''' The counter always increases. The ordered lists are marked dirty only when requested and
		''' fixed headers are in use. The layout-wide invalidations run only when a layout is
		''' attached; without one, only this band's counter changes.
		''' </summary>
		Friend Sub BumpFixedHeadersVerifyVersion(ByVal dirtyOrderedHeaders As Boolean)
			Me.fixedHeadersVerifyVersion += 1

			If dirtyOrderedHeaders AndAlso Me.UseFixedHeaders Then
				Me.orderedGroupsDirty = True
				Me.orderedColumnsDirty = True
			End If

			If Not Me.Layout Is Nothing Then
				Me.Layout.BumpGrandVerifyVersion()

				Me.Layout.DirtyGridElement(True)

				If Not Me.Layout.ColScrollRegions Is Nothing Then
					Me.Layout.ColScrollRegions.DirtyMetrics()
				End If

				Me.Layout.SynchronizedColListsDirty = True
			End If
		End Sub

	End Class
End Namespace
