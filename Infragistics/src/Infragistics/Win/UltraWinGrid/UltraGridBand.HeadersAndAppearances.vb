Imports System.ComponentModel

Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinGrid

#Region "UltraGridBand Class"

	Partial Public Class UltraGridBand
		Inherits KeyedSubObjectBase

		Private _parentBand As UltraGridBand
		Private _scrollTipField As String
		Private _headerVisible As Boolean
		Private _colHeadersVisible As Boolean
		Private _groupHeadersVisible As Boolean
		Private _expandable As Boolean
		Private _groupHeaderLines As Integer
		Private _levelCount As Integer
		Private _indentation As Integer

		' The Columns of this band.

		' Groups the columns of this band are arranged into.

		Private _header As BandHeader = Nothing

		Private _hidden As Boolean

		Private _columnFilters As ColumnFiltersCollection

		Private _summaries As SummarySettingsCollection

		Friend ReadOnly Property ColHeadersVisibleResolved() As Boolean
			Get
				If Me.CardView Then
					Return False
				End If

				' Labels shown with cell data in row layout replace the column headers, so they
				' are reported hidden whatever ColHeadersVisible holds.
				If Me.UseRowLayoutResolved AndAlso Infragistics.Win.UltraWinGrid.RowLayoutLabelStyle.WithCellData = Me.RowLayoutLabelStyle Then
					Return False
				End If

				Return Me._colHeadersVisible
			End Get
		End Property

		<LocalizedDescription("LD_UltraGridBand_P_ColHeadersVisible")> _
		<LocalizedCategory("LC_Display")> _
		Public Property ColHeadersVisible() As Boolean
			Get
				Return Me._colHeadersVisible
			End Get
			Set(ByVal Value As Boolean)
				If Me._colHeadersVisible <> Value Then
					Me._colHeadersVisible = Value

					' Row layout header sizes depend on this setting, so their cached info is
					' dirtied before notifying.
					Me.DirtyRowLayoutCachedInfo()

					Me.NotifyPropChange(PropertyIds.ColHeadersVisible)
				End If
			End Set
		End Property

		Protected Function ShouldSerializeColHeadersVisible() As Boolean
			Return Not Me._colHeadersVisible
		End Function

		Public Sub ResetColHeadersVisible()
			Me.ColHeadersVisible = True
		End Sub

		<LocalizedCategory("LC_Behavior")> _
		<LocalizedDescription("LD_UltraGridBand_P_Expandable")> _
		Public Property Expandable() As Boolean
			Get
				Return Me._expandable
			End Get
			Set(ByVal Value As Boolean)
				If Me._expandable <> Value Then
					Me._expandable = Value

					Me.NotifyPropChange(PropertyIds.Expandable)
				End If
			End Set
		End Property

		Protected Function ShouldSerializeExpandable() As Boolean
			Return Not Me._expandable
		End Function

		Public Sub ResetExpandable()
			Me.Expandable = True
		End Sub

		<LocalizedCategory("LC_Display")> _
		<LocalizedDescription("LD_UltraGridBand_P_Indentation")> _
		Public Property Indentation() As Integer
			Get
				Return Me._indentation
			End Get
			Set(ByVal Value As Integer)
				If Me._indentation <> Value Then
					Me._indentation = Value

					Me.NotifyPropChange(PropertyIds.Indentation)
				End If
			End Set
		End Property

		Protected Function ShouldSerializeIndentation() As Boolean
			' The default is -1. Any negative value is treated as the default and is not
			' serialized.
			Return Me._indentation >= 0
		End Function

		Public Sub ResetIndentation()
			Me.Indentation = -1
		End Sub

		<LocalizedDescription("LD_UltraGridBand_P_GroupHeaderLines")> _
		<LocalizedCategory("LC_Display")> _
		Public Property GroupHeaderLines() As Integer
			Get
				Return Me._groupHeaderLines
			End Get
			Set(ByVal Value As Integer)
				If Me._groupHeaderLines <> Value Then
					' The range is checked only when the value changes, so setting the current
					' value never throws.
					If Value < 1 OrElse Value > 10 Then
						Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_12"))
					End If

					Me._groupHeaderLines = Value

					Me.NotifyPropChange(PropertyIds.GroupHeaderLines)
				End If
			End Set
		End Property

		Protected Function ShouldSerializeGroupHeaderLines() As Boolean
			Return Not (1 = Me._groupHeaderLines)
		End Function

		Public Sub ResetGroupHeaderLines()
			Me.GroupHeaderLines = 1
		End Sub

		Friend ReadOnly Property GroupHeadersVisibleResolved() As Boolean
			Get
				If Me.CardView Then
					Return False
				End If

				Return Me._groupHeadersVisible
			End Get
		End Property

		<LocalizedDescription("LD_UltraGridBand_P_GroupHeadersVisible")> _
		<LocalizedCategory("LC_Display")> _
		Public Property GroupHeadersVisible() As Boolean
			Get
				Return Me._groupHeadersVisible
			End Get
			Set(ByVal Value As Boolean)
				If Me._groupHeadersVisible <> Value Then
					Me._groupHeadersVisible = Value

					Me.NotifyPropChange(PropertyIds.GroupHeadersVisible)
				End If
			End Set
		End Property

		Protected Function ShouldSerializeGroupHeadersVisible() As Boolean
			Return Not Me._groupHeadersVisible
		End Function

		Public Sub ResetGroupHeadersVisible()
			Me.GroupHeadersVisible = True
		End Sub

		<LocalizedCategory("LC_Display")> _
		<LocalizedDescription("LD_UltraGridBand_P_HeaderVisible")> _
		Public Property HeaderVisible() As Boolean
			Get
				Return Me._headerVisible
			End Get
			Set(ByVal Value As Boolean)
				If Me._headerVisible <> Value Then
					Me._headerVisible = Value

					Me.NotifyPropChange(PropertyIds.HeaderVisible)
				End If
			End Set
		End Property

		Protected Function ShouldSerializeHeaderVisible() As Boolean
			Return Me._headerVisible
		End Function

		Public Sub ResetHeaderVisible()
			Me.HeaderVisible = False
		End Sub

		<LocalizedDescription("LD_UltraGridBand_P_Hidden")> _
		<LocalizedCategory("LC_Display")> _
		Public Property Hidden() As Boolean
			Get
				Return Me._hidden
			End Get
			Set(ByVal Value As Boolean)
				If Me._hidden <> Value Then
					Me._hidden = Value

					Me.NotifyPropChange(PropertyIds.Hidden, Nothing)
				End If
			End Set
		End Property

		Public Sub ResetHidden()
			Me.Hidden = False
		End Sub

		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		<Browsable(False)> _
		Public ReadOnly Property HiddenResolved() As Boolean
			Get
				' Only the first band is displayed if the view style is not multi-band
				If Not Me.Layout.ViewStyleImpl.IsMultiBandDisplay Then
					Return Not (Me.Layout.Bands(0) Is Me)
				End If

				If Me.Hidden Then
					Return True
				End If

				If Not Me._parentBand Is Nothing Then
					' Child bands of a band in card view are not displayed
					If Me._parentBand.CardView Then
						Return True
					End If

					' Recursive, so a hidden ancestor or a card-view ancestor hides every band
					' below it.
					Return Me._parentBand.HiddenResolved
				End If

				Return False
			End Get
		End Property

		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		<MergableProperty(False)> _
		<LocalizedDescription("LD_UltraGridBand_P_Index")> _
		Public ReadOnly Property Index() As Integer
			Get
				Return Me._layout.Bands.IndexOf(Me)
			End Get
		End Property

		<LocalizedCategory("LC_Display")> _
		<LocalizedDescription("LD_UltraGridBand_P_LevelCount")> _
		Public Property LevelCount() As Integer
			Get
				Return Me._levelCount
			End Get
			Set(ByVal Value As Integer)
				If Me._levelCount <> Value Then
					' Accepts 1 to 50. The range is checked only when the value changes.
					If Value <= 0 OrElse Value > 50 Then
						Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_13"))
					End If

					Me._levelCount = Value

					Me.NotifyPropChange(PropertyIds.LevelCount)
				End If
			End Set
		End Property

		Protected Function ShouldSerializeLevelCount() As Boolean
			Return Not (1 = Me._levelCount)
		End Function

		Public Sub ResetLevelCount()
			Me.LevelCount = 1
		End Sub

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Gets or sets the scroll tip text for the row.
		''' </summary>
		''' <remarks>
		''' <p class="body">
		'''	The ScrollTipField contains the name of a column in the band that is used to 
		'''	populate the scroll tips when the scrollbar is dragged.  The value of the
		'''	column will be displayed at the current position in the grid.
		''' </p>
		''' </remarks>
		''' -----------------------------------------------------------------------------
		<LocalizedCategory("LC_Behavior")> _
		<LocalizedDescription("LD_UltraGridBand_P_ScrollTipField")> _
		Public Property ScrollTipField() As String
			Get
				Return Me._scrollTipField
			End Get
			Set(ByVal Value As String)
				' String.Equals accepts Nothing on either side, so changing between Nothing and a
				' value still notifies.
				If Not String.Equals(Me._scrollTipField, Value) Then
					Me._scrollTipField = Value

					Me.NotifyPropChange(PropertyIds.ScrollTipField)
				End If
			End Set
		End Property

		''' <summary>
		''' Indicated whether or not the property needs to be serialized
		''' </summary>
		''' <returns></returns>
		Protected Function ShouldSerializeScrollTipField() As Boolean
			' Both Nothing and an empty string count as the default and are not serialized.
			Return Not (Me._scrollTipField Is Nothing) AndAlso Me._scrollTipField.Length > 0
		End Function

		''' <summary>
		''' Resets the property to its default value
		''' </summary>
		Public Sub ResetScrollTipField()
			Me.ScrollTipField = Nothing
		End Sub

		''' <summary>
		''' Merges the specificied appearance data with the band override appearance.
		''' </summary>
		''' <param name="appData">The AppearanceData object that the merge operation should add to.</param>
		''' <param name="context">The ResolveAppearanceContext</param>
		''' <param name="index">The OverrideAppearanceIndex indicating which appearance to merge</param>
		Friend Sub MergeOverrideAppearances(ByRef appData As AppearanceData, ByRef context As ResolveAppearanceContext, ByVal index As UltraGridOverride.OverrideAppearanceIndex)
			If Not Me.overrideObj Is Nothing Then
				' Only appearances that are already allocated are merged, so resolving never
				' creates one.
				Dim appearance As AppearanceBase = Me.overrideObj.GetAppearanceIfAllocated(index)
				If Not appearance Is Nothing Then
					appearance.MergeData(appData, context.UnresolvedProps)
				End If
			End If
		End Sub

		''' <summary>
		''' Merges the specificied appearance data with the band override appearance.
		''' </summary>
		''' <param name="appData">The AppearanceData object that the merge operation should add to.</param>
		''' <param name="flags">The AppearancePropFlags passed into the MergeData call.</param>
		''' <param name="index">The OverrideAppearanceIndex indicating which appearance to merge</param>
		Friend Sub MergeOverrideAppearances(ByRef appData As AppearanceData, ByRef flags As AppearancePropFlags, ByVal index As UltraGridOverride.OverrideAppearanceIndex)
			If Not Me.overrideObj Is Nothing Then
				Dim appearance As AppearanceBase = Me.overrideObj.GetAppearanceIfAllocated(index)
				If Not appearance Is Nothing Then
					appearance.MergeData(appData, flags)
				End If
			End If
		End Sub

		''' <summary>
		''' The layout override appearances take precedence, so be sure to get them last
		''' with certain appearances. This merges in the specified override appearance from
		''' the band override followed by its corresponding appearance from the layout override.
		''' </summary>
		''' <param name="appData">The AppearanceData object that the merge operation should add to.</param>
		''' <param name="context">The ResolveAppearanceContext</param>
		''' <param name="index">The OverrideAppearanceIndex indicating which appearance to merge</param>
		Friend Sub MergeBLOverrideAppearances(ByRef appData As AppearanceData, ByRef context As ResolveAppearanceContext, ByVal index As UltraGridOverride.OverrideAppearanceIndex)
			Me.MergeOverrideAppearances(appData, context, index)

			Me._layout.MergeOverrideAppearances(appData, context, index)
		End Sub

		''' <summary>
		''' The layout override appearances take precedence, so be sure to get them last
		''' with certain appearances. This merges in the specified override appearance from
		''' the band override followed by its corresponding appearance from the layout override.
		''' </summary>
		''' <param name="appData">The AppearanceData object that the merge operation should add to.</param>
		''' <param name="flags">The AppearancePropFlags passed into the MergeData call.</param>
		''' <param name="index">The OverrideAppearanceIndex indicating which appearance to merge</param>
		Friend Sub MergeBLOverrideAppearances(ByRef appData As AppearanceData, ByRef flags As AppearancePropFlags, ByVal index As UltraGridOverride.OverrideAppearanceIndex)
			Me.MergeOverrideAppearances(appData, flags, index)

			Me._layout.MergeOverrideAppearances(appData, flags, index)
		End Sub

		''' <summary>
		''' Returns true if the band has the specified appearance or the layout has the specified appearance
		''' </summary>
		''' <param name="index">The OverrideAppearanceIndex indicating which appearance to check</param>
		Friend Function HasBLOverrideAppearance(ByVal index As UltraGridOverride.OverrideAppearanceIndex) As Boolean
			' The band override is checked first; the layout is asked only when the band has no
			' such appearance.
			Return (Not overrideObj Is Nothing AndAlso overrideObj.HasAppearance(index)) OrElse Me._layout.HasOverrideAppearance(index)
		End Function

		Friend Function GetBLOverrideAppearanceFontHeight(ByVal index As UltraGridOverride.OverrideAppearanceIndex) As Integer
			' Only font data is resolved; other appearance properties are left out of the merge.
			Dim flags As AppearancePropFlags = AppearancePropFlags.FontData
			Dim appData As AppearanceData = New AppearanceData()
			Me.MergeBLOverrideAppearances(appData, flags, index)
			Return Me.Layout.CalculateFontHeight(appData)
		End Function

		''' <summary>
		''' Merges the Element's appearance into the specified AppearanceData structure
		''' </summary>
		''' <param name="appData">An AppearanceData struct.</param>
		''' <param name="context">The ResolveAppearanceContext</param>
		Friend Sub ResolveAppearance(ByRef appData As AppearanceData, ByRef context As ResolveAppearanceContext)
			' Only one of these branches runs, so the order sets priority. Row selector and
			' preview come first, then edit cell, then active cell, and the rest is decided by the
			' row state and the object type.
			If context.IsRowSelector Then
				Me.MergeOverrideAppearances(appData, context, UltraGridOverride.OverrideAppearanceIndex.RowSelector)
			ElseIf context.IsRowPreview Then
				Me.MergeOverrideAppearances(appData, context, UltraGridOverride.OverrideAppearanceIndex.RowPreview)
			ElseIf context.IsInEdit Then
				' Note: if the cell is in edit mode, it is also the
				' active cell, so we have to check IsInEdit first
				Me.MergeOverrideAppearances(appData, context, UltraGridOverride.OverrideAppearanceIndex.EditCell)
			ElseIf context.IsActiveCell Then
				' Note: if the cell is the active cell, it is also the
				' active row - in that case, the active cell should take
				' precedence, so we need to check that first.
				'
				Me.MergeOverrideAppearances(appData, context, UltraGridOverride.OverrideAppearanceIndex.ActiveCell)

				' An active cell takes the active row appearance as well, merged after the cell's
				' own.
				If context.IsActiveRow Then
					Me.MergeOverrideAppearances(appData, context, UltraGridOverride.OverrideAppearanceIndex.ActiveRow)
				End If

			Else
				If context.IsActiveRow Then
					' Card captions in active or selected rows take the card caption appearances
					' instead of the row ones.
					If GetType(CardCaptionUIElement) Is context.ObjectType Then
						Me.MergeOverrideAppearances(appData, context, UltraGridOverride.OverrideAppearanceIndex.ActiveCardCaption)
					Else
						Me.MergeOverrideAppearances(appData, context, UltraGridOverride.OverrideAppearanceIndex.ActiveRow)
					End If
				ElseIf context.IsSelected Then
					If GetType(CardCaptionUIElement) Is context.ObjectType Then
						Me.MergeOverrideAppearances(appData, context, UltraGridOverride.OverrideAppearanceIndex.SelectedCardCaption)
					Else
						' A selected cell merges SelectedCell before SelectedRow.
						If GetType(UltraGridCell) Is context.ObjectType Then
							Me.MergeOverrideAppearances(appData, context, UltraGridOverride.OverrideAppearanceIndex.SelectedCell)
						End If
						Me.MergeOverrideAppearances(appData, context, UltraGridOverride.OverrideAppearanceIndex.SelectedRow)
					End If
				ElseIf context.IsGroupByColumn Then
					Me.MergeOverrideAppearances(appData, context, UltraGridOverride.OverrideAppearanceIndex.GroupByColumn)
				ElseIf context.IsGroupByColumnHeader Then
					Me.MergeOverrideAppearances(appData, context, UltraGridOverride.OverrideAppearanceIndex.GroupByColumnHeader)
				ElseIf context.IsFixedHeader Then
					Me.MergeOverrideAppearances(appData, context, UltraGridOverride.OverrideAppearanceIndex.FixedHeaderAppearance)
				ElseIf context.IsFixedColumn Then
					Me.MergeOverrideAppearances(appData, context, UltraGridOverride.OverrideAppearanceIndex.FixedCellAppearance)
				ElseIf context.IsFormulaError Then
					Me.MergeOverrideAppearances(appData, context, UltraGridOverride.OverrideAppearanceIndex.FormulaErrorAppearance)
				ElseIf GetType(HeaderBase) Is context.ObjectType Then

					Me.MergeOverrideAppearances(appData, context, UltraGridOverride.OverrideAppearanceIndex.Header)

				ElseIf GetType(UltraGridCell) Is context.ObjectType Then
					Me.MergeOverrideAppearances(appData, context, UltraGridOverride.OverrideAppearanceIndex.Cell)

					' we need to add the override.Row appearance last because it may or may 
					' not contain an image and we want the image to show through if they
					' exist.
					'
					If Not context.IsCellOnly Then

						If context.IsAlternate Then
							Me.MergeOverrideAppearances(appData, context, UltraGridOverride.OverrideAppearanceIndex.RowAlternate)
						Else
							Me.MergeOverrideAppearances(appData, context, UltraGridOverride.OverrideAppearanceIndex.Row)
						End If

					End If

				ElseIf GetType(UltraGridRow) Is context.ObjectType Then

					If context.IsAlternate Then
						Me.MergeOverrideAppearances(appData, context, UltraGridOverride.OverrideAppearanceIndex.RowAlternate)
					Else
						Me.MergeOverrideAppearances(appData, context, UltraGridOverride.OverrideAppearanceIndex.Row)
					End If

				ElseIf GetType(CardAreaUIElement) Is context.ObjectType Then
					Me.MergeOverrideAppearances(appData, context, UltraGridOverride.OverrideAppearanceIndex.CardArea)

				ElseIf GetType(CardCaptionUIElement) Is context.ObjectType Then

					Me.MergeOverrideAppearances(appData, context, UltraGridOverride.OverrideAppearanceIndex.CardCaption)

				ElseIf context.ObjectType Is GetType(SummaryFooterUIElement) Then
					Me.MergeOverrideAppearances(appData, context, UltraGridOverride.OverrideAppearanceIndex.SummaryFooterAppearance)
				ElseIf context.ObjectType Is GetType(SummaryFooterCaptionUIElement) Then
					Me.MergeOverrideAppearances(appData, context, UltraGridOverride.OverrideAppearanceIndex.SummaryFooterCaptionAppearance)
				ElseIf context.ObjectType Is GetType(SummaryValueUIElement) Then
					Me.MergeOverrideAppearances(appData, context, UltraGridOverride.OverrideAppearanceIndex.SummaryValueAppearance)
				End If
			End If

			' Once nothing is left unresolved, the layout is not consulted.
			If context.UnresolvedProps = 0 Then
				Return
			End If

			' The layout override appearances take precedence, so be sure to get them last
			' with certain appearances.
			'
			Me._layout.ResolveAppearance(appData, context)
		End Sub

		Friend Sub ResolveRowSelectorHeaderAppearance(ByRef appData As AppearanceData,
			ByRef flags As AppearancePropFlags)
			' Band override first, then layout override, then the layout's general header
			' resolution. flags is written back so the caller sees what is still unresolved.
			If Me.HasOverride AndAlso Me.Override.HasRowSelectorHeaderAppearance Then
				Me.Override.RowSelectorHeaderAppearance.MergeData(appData, flags)
			End If

			If Me.Layout.HasOverride AndAlso Me.Layout.Override.HasRowSelectorHeaderAppearance Then
				Me.Layout.Override.RowSelectorHeaderAppearance.MergeData(appData, flags)
			End If

			' The layout override appearances take precedence, so be sure to get them last
			' with certain appearances.
			'
			Dim context As New ResolveAppearanceContext(GetType(HeaderBase), flags)
			Me.Layout.ResolveAppearance(appData, context)
			flags = context.UnresolvedProps
		End Sub

		''' <summary>
		''' Each branch handles one sub-object and returns, so a change is handled by the first
		''' branch whose source matches. Before the band belongs to a layout, changes are ignored.
		''' </summary>
		Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)

			If _layout Is Nothing Then Return

			' Every sub-object change bumps the grand verify version, whatever its source.
			_layout.BumpGrandVerifyVersion()

			If propChange.Source Is Me.overrideObj Then
				If TypeOf propChange.PropId Is PropertyIds Then

					Select Case CType(propChange.PropId, PropertyIds)
						Case PropertyIds.CellSpacing, PropertyIds.CellPadding
							' Cell spacing and padding feed the minimum row height.
							isMinRowHeightCached = False
						Case PropertyIds.GroupByColumnHeaderAppearance, PropertyIds.HeaderAppearance
							' The header appearance feeds the column, group and card label
							' font-height caches, so all of them are invalidated together.
							Me.isColHdrFontHeightCached = False
							Me.isGroupHdrFontHeightCached = False
							Me.isCardLabelFontHeightCached = False
							Me.isColumnCardFontCacheDirty = True

						Case PropertyIds.CardCaptionAppearance, PropertyIds.ActiveCardCaptionAppearance, PropertyIds.SelectedCardCaptionAppearance
							Me.isCardCaptionFontHeightCached = False
					End Select
				End If

				' The layout is told about the override change before the band raises its own
				' notification.
				_layout.OnOverrideChanged(propChange, Me)

				Me.NotifyPropChange(PropertyIds.Override, propChange)

				Return
			End If

			If propChange.Source Is Me._columns Then
				If TypeOf propChange.PropId Is PropertyIds Then

					Select Case CType(propChange.PropId, PropertyIds)
						' When a column is removed or added, the included groups need
						' updating.
						'
						Case PropertyIds.ClearUnbound, PropertyIds.Add, PropertyIds.Remove
							' We shouldn't do this if we are in the initializing all items
							' phase where the subobject properties are being initialized.
							' That causes problem with strongly typed collections.
							'
							If Not _layout.InitializingAllSubItems Then
								Me.OnColumnsChanged()
							End If

							' Set even while sub-items are initializing, unlike the steps around
							' it.
							_layout.SynchronizedColListsDirty = True

							If Not _layout.InitializingAllSubItems Then
								' Dirty the positions and then the elements
								_layout.DirtyGridElement(False)

								' Dirty the col scroll regions' metrics since the
								' width of the cells within them has changed.
								'
								If Not _layout.GetColScrollRegions(False) Is Nothing Then
									_layout.GetColScrollRegions(False).DirtyMetrics()
								End If
							End If

							' Ensure that the version number is bumped to cause scrolling info to be refreshed, if necessary.
							If _layout IsNot Nothing Then
								_layout.BumpCellChildElementsCacheVersion()
							End If

							'Need to update len of the fixed header ui element arrays
							Me.DirtyRowLayoutCachedInfo()

							Me.BumpFixedHeadersVerifyVersion()
						' A change inside a single column: what to refresh depends on the column
						' property that triggered it.
						Case Else
							' This is a column
							Dim asyncSortElement As Boolean = False
							Dim fixedSort As Boolean = False
							Dim verifyReferences As Boolean = False

							If Not propChange.Trigger Is Nothing AndAlso _
							   TypeOf propChange.Trigger.PropId Is PropertyIds Then

								Select Case CType(propChange.Trigger.PropId, PropertyIds)

									' These properties move or resize headers and cells, so column
									' lists, scroll metrics, cached heights and row heights all go
									' stale.
									Case PropertyIds.Width, PropertyIds.Hidden, PropertyIds.VisiblePosition, PropertyIds.Fixed, PropertyIds.ColSpan, PropertyIds.Columns, PropertyIds.Level, PropertyIds.Group, PropertyIds.HiddenWhenGroupBy, PropertyIds.IsGroupByColumn
										If Not Me._layout Is Nothing Then
											Me._layout.SynchronizedColListsDirty = True

											If Not Me._layout.GetColScrollRegions(False) Is Nothing Then
												Me._layout.GetColScrollRegions(False).DirtyMetrics()
											End If
										End If

										Me.ClearCachedHeightValues()
										Me.BumpMajorRowHeightVersion()

										' Ensure that the version number is bumped to cause scrolling info to be refreshed, if necessary.
										If Me._layout IsNot Nothing Then
											Me._layout.BumpCellChildElementsCacheVersion()
										End If

										'Need to update len of the fixed header ui element arrays
										Me.DirtyRowLayoutCachedInfo()

										' Passes True only when the column's Fixed setting
										' changed.
										Me.BumpFixedHeadersVerifyVersion(PropertyIds.Fixed = CType(propChange.Trigger.PropId, PropertyIds))

									Case PropertyIds.ButtonDisplayStyle, PropertyIds.Style, PropertyIds.ValueList
										Me.Layout.BumpCellChildElementsCacheVersion()
										' asyncSortElement becomes the argument of the
										' DirtyGridElement call after the Select.
										asyncSortElement = True

										Me.ClearCachedHeightValues()

									Case PropertyIds.CellDisplayStyle
										If Me.Layout Is Nothing Then
											Exit Select      'Nothing we can do until the grid property is set
										End If

										Me.Layout.BumpCellChildElementsCacheVersion()

										Me.Layout.DirtyGridElement(False, True)

									Case PropertyIds.CellMultiLine, PropertyIds.[Case], PropertyIds.AllowRowFiltering, PropertyIds.UseEditorMaskSettings, PropertyIds.CharacterCasing, PropertyIds.ShowInkButton
										verifyReferences = True

									Case PropertyIds.MergedCellAppearance, PropertyIds.MergedCellStyle, PropertyIds.MergedCellEvaluationType, _
										PropertyIds.MergedCellContentArea, PropertyIds.MergedCellEvaluator
										Me.BumpMergedCellVersion()

									Case PropertyIds.FilterOperandStyle, PropertyIds.FilterOperatorLocation, PropertyIds.FilterOperatorDefaultValue, PropertyIds.FilterOperatorDropDownItems
										Me._layout.BumpVerifyEditorVersionNumber(Me)

									Case PropertyIds.SortComparisonType

										' The comparer only matters when the band has sorted
										' columns. Bumping the group-by hierarchy forces the
										' re-sort.
										If Me.HasSortedColumns Then
											Me.SortedColumns.BumpSortVersion()
											asyncSortElement = True

											' We need to re-sort after changing the sort comparer.
											'
											Me.BumpGroupByHierarchyVersion()
										End If

									Case PropertyIds.GroupByMode
										Me.BumpGroupByHierarchyVersion()

										If Me._layout IsNot Nothing Then
											Me._layout.DirtyGridElement(True)
										End If

								End Select
							End If

							' The grid element is dirtied for every column change, whichever case
							' ran.
							If Not Me._layout Is Nothing Then
								Me._layout.DirtyGridElement(asyncSortElement)
								If verifyReferences Then
									Me._layout.BumpGrandVerifyVersion()
								End If
								If fixedSort Then
									Me._layout.BumpCellChildElementsCacheVersion()
								End If
							End If
					End Select
				Else
					' A change whose id is not a PropertyIds value only dirties the grid element.
					Me._layout.DirtyGridElement(False)
				End If

				Me.NotifyPropChange(PropertyIds.Columns, propChange)

				Return
			End If

			If propChange.Source Is Me._groups Then
				' Group changes alter header heights and column arrangement, so the heights are
				' cleared before the element and metrics are dirtied.
				Me.ClearCachedHeightValues()

				_layout.SynchronizedColListsDirty = True

				' Dirty the positions and then the elements
				_layout.DirtyGridElement(False)

				' Dirty the col scroll regions' metrics since the
				' width of the cells within them has changed.
				'
				If Not _layout.GetColScrollRegions(False) Is Nothing Then
					_layout.GetColScrollRegions(False).DirtyMetrics()
				End If

				Me.BumpFixedHeadersVerifyVersion()

				Me.NotifyPropChange(PropertyIds.Groups, propChange)

				Return
			End If

			If propChange.Source Is Me._header Then
				' Dirty the positions and then the elements
				_layout.DirtyGridElement(False)

				Me.NotifyPropChange(PropertyIds.Header, propChange)

				Return
			End If

			If propChange.Source Is Me._cardSettings Then
				' Dirty the positions and then the elements
				_layout.DirtyGridElement(False)

				' Dirty the col scroll regions' metrics since the
				' width of the cells within them has changed.
				'
				If Not Me._layout.GetColScrollRegions(False) Is Nothing Then
					Me._layout.GetColScrollRegions(False).DirtyMetrics()
				End If

				' Row layout info depends on card settings only while the band is in card view.
				If Me.CardView Then
					Me.DirtyRowLayoutCachedInfo()
				End If

				Me.NotifyPropChange(PropertyIds.CardSettings, propChange)

				Return
			End If

			' Row Filtering Feature.
			If Not Me._columnFilters Is Nothing AndAlso propChange.Source Is Me._columnFilters Then
				' Invalidate associated child elements only if it's all rows in band oriented filtering.
				'
				If RowFilterMode.AllRowsInBand = Me.RowFilterModeResolved Then
					Me.BumpRowFiltersVersion()

					' Invalidate associated child elements
					'
					Me.Layout.BumpScrollableRowCountVersion()
					Me.Layout.RowScrollRegions.DirtyAllVisibleRows()
					Me.Layout.DirtyGridElement()
				End If

				Me.NotifyPropChange(PropertyIds.ColumnFilters)

				Return
			End If

			' No Return is needed because this is the last source checked.
			If Not Me._summaries Is Nothing AndAlso propChange.Source Is Me._summaries Then
				Me.Layout.RowScrollRegions.DirtyAllVisibleRows()
				Me.Layout.DirtyGridElement()
				Me.DirtyRowLayoutCachedInfo()
				Me.NotifyPropChange(PropertyIds.Summaries)
			End If
		End Sub


		' ----------------------------------------------------------------------------------
		Private Sub OnColumnsChanged()

			Me.orderedColumnsDirty = True

			' Layouts other than display, print or export, or a grid still in InitializeLayout,
			' skip sorted-column and row updates. They only set fireInitializeRowsOnAllRow, and
			' only on a rows collection that is already allocated.
			If (Not Me.Layout.IsDisplayLayout AndAlso Not Me.Layout.IsPrintLayout AndAlso Not Me.Layout.IsExportLayout) OrElse Me.Layout.Grid.InInitializeLayout Then
				If Me.Layout.IsRowsCollectionAllocated Then
					Me.Layout.Rows.fireInitializeRowsOnAllRow = True
				End If

				Return
			End If

			' We have to run VerifyColumns on the sorted columns in order to get them 
			' synchronized.
			' 
			If Not Me._sortedColumns Is Nothing Then
				' Brings the sorted columns back in line with the current column set after an add
				' or remove.
				Me._sortedColumns.VerifyColumns()
			End If

			' When the columns are added or removed, we need to update the
			' cells total width in the rows to reflect accurate width.
			'
			For Each row As UltraGridRow In Me.Layout.Rows.NonNullItems
				row.OnColumnsChanged()
			Next
		End Sub
		' ----------------------------------------------------------------------------------

		Friend ReadOnly Property ActualColDisplayLevels() As Integer
			Get
				' if groups aren't displayed then always return 1
				If Not Me.GroupsDisplayed Then
					Return 1
				End If

				Return Me._levelCount

			End Get
		End Property

		Friend Function GetTotalHeaderHeight() As Integer
			Return Me.GetTotalHeaderHeight(True)
		End Function

		Friend Function GetTotalHeaderHeight(ByVal includeOverlappedBorders As Boolean) As Integer
			' The separator height is added only when some header has a height, so a band with
			' every header hidden reports 0.
			Dim height As Integer = Me.GetColumnHeaderHeight(includeOverlappedBorders) + Me.GroupHeaderHeight + Me.Header.GetBandHeaderHeight()
			If height > 0 AndAlso Me.HasSpecialRowSeparatorAfterHeaders Then
				' add the height of a special row separator
				height = height + Me.SpecialRowSeparatorHeightResolved
			End If

			Return height
		End Function

		Friend ReadOnly Property HasSpecialRowSeparatorAfterHeaders() As Boolean
			Get
				' Tests only the bit with value 2 of the resolved special row separator flags.
				Return 0 <> (2 And CInt(Me.GetSpecialRowSeparatorResolved(Nothing)))
			End Get
		End Property

		Friend ReadOnly Property GroupHeaderHeight() As Integer
			Get
				Return Me.GetGroupHeaderHeight(False)
			End Get
		End Property

		''' <summary>
		''' Gives 0 in card view, in row layout, when there are no groups, or when group headers are
		''' hidden and ignoreHidden is False. For example, font 13, 1 line and border 1 give 13 + 2
		''' + 4 = 19.
		''' </summary>
		Friend Function GetGroupHeaderHeight(ByVal ignoreHidden As Boolean) As Integer
			If Me.CardView Then
				Return 0
			End If

			' return 0 if there are no groups
			Dim displayedGroups As GroupsCollection = If(GroupsDisplayed, Me.Groups, Nothing)
			If displayedGroups Is Nothing Then
				Return 0
			End If

			If (Not ignoreHidden AndAlso Not Me._groupHeadersVisible) OrElse displayedGroups.Count = 0 Then
				Return 0
			End If

			' we get the maximum font height with in this band.
			If Not Me.isGroupHdrFontHeightCached Then
				Dim groupsMaxFontHeight As Integer = 0
				If Me._groups IsNot Nothing Then
					groupsMaxFontHeight = Me._groups.MaxHeaderFontHeight
				End If

				' If we have no band specific font - use the layout's default font
				'
				Dim defaultFontHeight As Integer = Me.DefaultHeaderFontHeight

				Me.cachedGroupHdrFontHeight = Math.Max(defaultFontHeight, groupsMaxFontHeight)
				Me.isGroupHdrFontHeightCached = True
			End If

			' Taking into account user specified group header lines.
			Dim groupHdrHeight As Integer = (Me.cachedGroupHdrFontHeight * Me.GroupHeaderLines)
			If Not Me._groups Is Nothing Then
				groupHdrHeight = Math.Max(groupHdrHeight, Me._groups.MaxHeaderPictureHeight)
			End If
			groupHdrHeight += 2 * Me.HeaderBorderThickness
			groupHdrHeight += 4

			Return groupHdrHeight
		End Function

		''' <summary>
		''' The band override is returned whenever it exists, even if it sets no header font, and
		''' the layout override is then not consulted.
		''' </summary>
		Friend ReadOnly Property LowestLevelOverride() As UltraGridOverride
			Get
				If Not Me.overrideObj Is Nothing Then
					Return Me.overrideObj
				End If

				If Me._layout.HasOverride Then
					Return Me._layout.Override
				End If

				Return Nothing
			End Get
		End Property

		Friend ReadOnly Property DefaultHeaderFontHeight() As Integer
			Get
				' Get the font height from the most specific Override that has the Column Hdr Font set.
				'
				Dim lowestOverride As UltraGridOverride = Me.LowestLevelOverride
				' A font height of 0 means the override sets no header font, so the layout's
				' default font height is used instead.
				Dim fontHeight As Integer = If(lowestOverride IsNot Nothing, lowestOverride.GetAppearenceFontHeight(UltraGridOverride.OverrideAppearanceIndex.Header), 0)
				If fontHeight > 0 Then
					Return fontHeight
				End If

				' If we have no band specific font - use the layout's default font
				Return Me._layout.DefaultFontHeight
			End Get
		End Property

		Friend Function GetColumnHeaderHeight() As Integer
			Return Me.GetColumnHeaderHeight(True)
		End Function

		Friend Function GetColumnHeaderHeightIgnoreHidden() As Integer
			Return Me.GetColumnHeaderHeight(True, False, True)
		End Function

		''' <summary>
		''' Gives 0 outside card view. The value is the header font height only, without border or
		''' padding. It is cached until the header appearance changes.
		''' </summary>
		Friend ReadOnly Property CardLabelHeightDefault() As Integer
			Get
				If Not Me.CardView Then
					Return 0
				End If

				If Me.isCardLabelFontHeightCached = False Then
					Dim fontHeight As Integer = 0

					' Get the font height from the most specific Override that has the Column Hdr Font set.
					'
					Dim lowestOverride As UltraGridOverride = Me.LowestLevelOverride
					If lowestOverride IsNot Nothing Then
						fontHeight = lowestOverride.GetAppearenceFontHeight(UltraGridOverride.OverrideAppearanceIndex.Header)
					End If

					' If we have no band specific font - use the layout's default font
					'
					If fontHeight = 0 Then fontHeight = Me._layout.DefaultFontHeight
					Me.cachedCardLabelFontHeight = fontHeight

					Me.isCardLabelFontHeightCached = True
				End If

				Return Me.cachedCardLabelFontHeight
			End Get
		End Property

		Friend Function GetColumnHeaderHeight(ByVal includeOverlappedBorders As Boolean) As Integer
			Return Me.GetColumnHeaderHeight(includeOverlappedBorders, False, False)
		End Function

		''' <summary>
		''' Column header height, in order: the tallest header font (band default or any column's
		''' header font) times the header line count, or the tallest wrapped label; raised to the
		''' tallest header picture; plus two border thicknesses and 4. For example, font 13, 2 lines
		''' and border 1 give 26 + 2 + 4 = 32. With 3 group levels that becomes 96, and 95 when the
		''' border is shared with rows.
		''' </summary>
		Friend Function GetColumnHeaderHeight(ByVal includeOverlappedBorders As Boolean, ByVal singleHeaderHeight As Boolean, ByVal ignoreHidden As Boolean) As Integer
			' Hidden headers give 0 unless the caller asks for the hidden height or for a single
			' header's height.
			If Not ignoreHidden AndAlso Not singleHeaderHeight AndAlso Not Me.ColHeadersVisibleResolved Then
				Return 0
			End If

			' We get the maximum font height with in this band.
			If Not Me.isColHdrFontHeightCached Then
				Dim fontHeight As Integer = 0
				If Not Me._columns Is Nothing Then
					fontHeight = Me._columns.MaxHeaderFontHeight
				End If

				' Get the font height from the most specific Override that has the Column Hdr Font set.
				'
				Dim defaultFontHeight As Integer = Me.DefaultHeaderFontHeight

				Me.cachedColHdrFontHeight = Math.Max(defaultFontHeight, fontHeight)
				Me.isColHdrFontHeightCached = True
			End If

			' If header text is allowed to wrap based on the column width, then calculate
			' the column header height by taking into consideration the 
			' header width and word wrapping.
			'
			Dim colHdrHeight As Integer = 0
			' With wrapping, the header line count is ignored and the tallest label among shown
			' columns is used. Chaptered columns, hidden headers and group-by columns hidden when
			' grouped do not count. If no column is shown, only the picture height and padding
			' remain.
			If Me.WrapHeaderTextResolved Then
				Dim column As UltraGridColumn
				Dim showColumn As Boolean
				For Each column In Me.Columns
					showColumn = Not column.IsChaptered AndAlso Not column.Header.HiddenResolved AndAlso Not (column.IsGroupByColumn AndAlso column.HiddenWhenGroupBy <> DefaultableBoolean.False)

					If showColumn Then
						colHdrHeight = Math.Max(colHdrHeight, column.CardLabelSize.Height)
					End If
				Next column
			Else
				colHdrHeight = Me.cachedColHdrFontHeight * Me._colHeaderLines
			End If


			If Not Me._columns Is Nothing Then
				colHdrHeight = Math.Max(colHdrHeight, Me._columns.MaxHeaderPictureHeight)
			End If
			colHdrHeight += 2 * Me.HeaderBorderThickness
			colHdrHeight += 4

			' The single header height stops here, so it never gets the level multiplier or the
			' shared-border pixel.
			If singleHeaderHeight Then
				Return colHdrHeight
			End If

			' Row layout returns its own preferred header height, so includeOverlappedBorders has
			' no effect there.
			If Me.UseRowLayoutResolved Then
				Return Me._preferredHeaderLayoutSize.Height
			End If

			' Since we could have multiple levels of headers (ie in cases with groups)
			' multiply the height by the number of levels. Make sure we only do this 
			' when the layout is set to show groups.
			'
			If Me.GroupsDisplayed Then
				' LevelCount only accepts 1 to 50, so this multiplier is never 0.
				colHdrHeight *= Me._levelCount
			End If

			' If we are sharing borders between headers and rows then subtract
			' this one pixel
			'
			If Not includeOverlappedBorders AndAlso Me.ShareRowBorders Then
				' One pixel less so the shared border between the headers and the first row is not
				' counted twice.
				colHdrHeight -= 1
			End If

			Return colHdrHeight
		End Function

		''' <summary>
		''' Strict: a band is not its own descendant. Passing Nothing gives True for every band,
		''' since the walk ends at a band with no parent.
		''' </summary>
		Friend Function IsDescendantOfBand(ByVal ancestorBand As UltraGridBand) As Boolean
			If ancestorBand Is Me._parentBand Then
				Return True
			End If

			If Me._parentBand Is Nothing Then
				Return False
			End If

			Return Me._parentBand.IsDescendantOfBand(ancestorBand)
		End Function

		Friend Function IsTrivialDescendantOf(ByVal band As UltraGridBand) As Boolean
			' Like IsDescendantOfBand, but also True for the band itself.
			Return Me Is band OrElse Me.IsDescendantOfBand(band)
		End Function

		''' <summary>
		''' Shifts the origin relative to its current value; it does not set it.
		''' </summary>
		Friend Sub AdjustOrigin(ByVal adjustment As Integer)
			Me.origin += adjustment
		End Sub

		Friend ReadOnly Property ShareRowBorders() As Boolean
			Get
				Return Me.Layout.CanMergeAdjacentBorders(Me.BorderStyleRowResolved)
			End Get
		End Property

		Friend ReadOnly Property GroupsDisplayed() As Boolean
			Get
				' Row layout hides groups even when the band has some.
				Return Me._groups IsNot Nothing AndAlso Not Me.UseRowLayoutResolved AndAlso Me._groups.Count > 0

			End Get
		End Property

		Friend ReadOnly Property HasSiblingBands() As Boolean
			Get
				' Always False in single-band views and for a band with no parent.
				If Not Me._layout.ViewStyleImpl.IsMultiBandDisplay OrElse (Me._parentBand Is Nothing) Then
					Return False
				End If

				' Starts at index 1, so Bands(0) is never counted. Hidden bands are not counted as
				' siblings.
				For i As Integer = 1 To Me._layout.Bands.Count - 1
					Dim band As UltraGridBand = Me._layout.Bands(i)

					If band IsNot Me AndAlso Not band.HiddenResolved AndAlso band.ParentBand Is Me._parentBand Then
						Return True
					End If
				Next i

				Return False
			End Get
		End Property

		' Return 0 if there are no columns in this band, so the row height of 
		' the parent row avoids getting shrunk to a smaller height than it need be if none
		' of the rows in this band are tall.
		'
		Friend ReadOnly Property MinHeightRequiredByColumns() As Integer
			Get
				If Not Me._columns Is Nothing Then
					Return Me._columns.MinHeightRequiredByColumns
				Else
					Return 0
				End If
			End Get
		End Property

	End Class

#End Region	'UltraGridBand Class

End Namespace
