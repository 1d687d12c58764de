' Resolves layout-wide default values and keeps change counters for the grid layout. Each default
' getter returns the override object's value only when HasOverride is true and that override's
' ShouldSerialize method reports the property as set. Otherwise it falls back to a fixed value, to
' the grid's own default, or to a value chosen from the grid type or the scroll style.
' GetRowSelectorWidthDefault adds up a width from the band's resolved features. The Bump methods
' increase version numbers, and a row filter bump also bumps the cell child elements cache version
' and the grand verify version.
Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinGrid

    Partial Public Class UltraGridLayout
        Inherits Infragistics.Shared.KeyedSubObjectBase
        Implements ICloneable, ISelectionStrategyProvider, System.Runtime.Serialization.ISerializable, IImageListProvider, ISupportPresets

        ''' <summary>
        ''' Incremented only through BumpCellChildElementsCacheVersion, which BumpRowFiltersVersion
        ''' also calls, and read through CellChildElementsCacheVersion; it is never reset in this
        ''' code.
        ''' </summary>
        Private cellChildElementsCacheVersionNumber As Integer

#Region "CardSpacingDefault"

        <Browsable(False)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Friend ReadOnly Property CardSpacingDefault() As Integer
            Get
                ' AndAlso short-circuits, so overrideObj is read only when HasOverride is true;
                ' the same guard pattern is used by every override-based default below.
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeCardSpacing() Then
                    Return Me.overrideObj.CardSpacing
                End If

                ' Used when there is no override or the override's CardSpacing is not marked as
                ' set.
                Return 3
            End Get
        End Property

#End Region ' CardSpacingDefault

        Friend ReadOnly Property ColWidthDefault() As Integer
            Get
                ' ShouldSerializeDefaultColWidth gates the override, so an override object that
                ' exists but has no column width set still yields the fallback.
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeDefaultColWidth() Then
                    Return Me.overrideObj.DefaultColWidth
                End If

                ' Returned as is; callers receive -1 rather than a computed width when nothing is
                ' set.
                Return -1
            End Get
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        <Browsable(False)>
        Friend ReadOnly Property RowHeightDefault() As Integer
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeDefaultRowHeight() Then
                    Return Me.overrideObj.DefaultRowHeight
                End If

                ' As with the column width, a missing or unset override yields -1.
                Return -1
            End Get
        End Property

#Region "ExpansionIndicatorDefault"

        <Browsable(False)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Friend ReadOnly Property ExpansionIndicatorDefault() As ShowExpansionIndicator
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeExpansionIndicator() Then
                    Return Me.overrideObj.ExpansionIndicator
                End If

                ' The fallback is the enum's own Default member, so callers still have to resolve
                ' it further themselves.
                Return ShowExpansionIndicator.Default
            End Get
        End Property

#End Region ' ExpansionIndicatorDefault

#Region "HeaderClickActionDefault"

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        <Browsable(False)>
        Friend ReadOnly Property HeaderClickActionDefault() As HeaderClickAction
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeHeaderClickAction() Then
                    Return Me.overrideObj.HeaderClickAction
                End If

                ' Unlike the other defaults, the fallback comes from the owning grid's
                ' HeaderClickActionDefault, so the result depends on which grid _grid refers to.
                Return Me._grid.HeaderClickActionDefault
            End Get
        End Property

#End Region ' HeaderClickActionDefault

#Region "MaxSelectedCellsDefault"

        <Browsable(False)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Friend ReadOnly Property MaxSelectedCellsDefault() As Integer
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeMaxSelectedCells() Then
                    Return Me.overrideObj.MaxSelectedCells
                End If

                ' Same -1 fallback as the row and column size defaults.
                Return -1
            End Get
        End Property

#End Region ' MaxSelectedCellsDefault

#Region "MaxSelectedRowsDefault"

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        <Browsable(False)>
        Friend ReadOnly Property MaxSelectedRowsDefault() As Integer
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeMaxSelectedRows() Then
                    Return Me.overrideObj.MaxSelectedRows
                End If

                ' Rows and cells use separate override flags, so setting only MaxSelectedCells
                ' leaves this at -1.
                Return -1
            End Get
        End Property

#End Region ' MaxSelectedRowsDefault

#Region "RowSelectorHeaderStyleDefault"

        <Browsable(False)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Friend ReadOnly Property RowSelectorHeaderStyleDefault() As RowSelectorHeaderStyle
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeRowSelectorHeaderStyle() Then
                    Return Me.overrideObj.RowSelectorHeaderStyle
                End If

                ' ExtendFirstColumn is the fallback when no row selector header style override is
                ' set.
                Return RowSelectorHeaderStyle.ExtendFirstColumn
            End Get
        End Property

#End Region ' RowSelectorHeaderStyleDefault

#Region "RowSelectorsDefault"

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        <Browsable(False)>
        Friend ReadOnly Property RowSelectorsDefault() As DefaultableBoolean
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeRowSelectors() Then
                    Return Me.overrideObj.RowSelectors
                End If

                ' Row selectors are on by default; an override must be explicitly set to turn them
                ' off.
                Return DefaultableBoolean.True
            End Get
        End Property

#End Region ' RowSelectorsDefault

#Region "RowSizingDefault"

        <Browsable(False)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Friend ReadOnly Property RowSizingDefault() As RowSizing
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeRowSizing() Then
                    Return Me.overrideObj.RowSizing
                End If

                ' The enum member name is spelled Sychronized in the RowSizing type.
                Return RowSizing.Sychronized
            End Get
        End Property

#End Region ' RowSizingDefault

#Region "RowSizingAreaDefault"

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        <Browsable(False)>
        Friend ReadOnly Property RowSizingAreaDefault() As RowSizingArea
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeRowSizingArea() Then
                    Return Me.overrideObj.RowSizingArea
                End If

                ' When no override is set, sizing is limited to the row selector area.
                Return RowSizingArea.RowSelectorsOnly
            End Get
        End Property

#End Region ' RowSizingAreaDefault

#Region "RowSizingAutoMaxLinesDefault"

        <Browsable(False)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Friend ReadOnly Property RowSizingAutoMaxLinesDefault() As Integer
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeRowSizingAutoMaxLines() Then
                    Return Me.overrideObj.RowSizingAutoMaxLines
                End If

                ' Zero is the fallback for the auto-sizing line limit.
                Return 0
            End Get
        End Property

#End Region ' RowSizingAutoMaxLinesDefault

#Region "RowSpacingBeforeDefault"

        <Browsable(False)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Friend ReadOnly Property RowSpacingBeforeDefault() As Integer
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeRowSpacingBefore() Then
                    Return Me.overrideObj.RowSpacingBefore
                End If

                ' Spacing before and after a row is resolved independently; each falls back to 0.
                Return 0
            End Get
        End Property

#End Region ' RowSpacingBeforeDefault

#Region "RowSpacingAfterDefault"

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        <Browsable(False)>
        Friend ReadOnly Property RowSpacingAfterDefault() As Integer
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeRowSpacingAfter() Then
                    Return Me.overrideObj.RowSpacingAfter
                End If

                Return 0
            End Get
        End Property

#End Region ' RowSpacingAfterDefault

#Region "GroupByRowSpacingBeforeDefault"

        Friend ReadOnly Property GroupByRowSpacingBeforeDefault() As Integer
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeGroupByRowSpacingBefore() Then
                    Return Me.overrideObj.GroupByRowSpacingBefore
                End If

                ' Group-by rows have their own spacing flags, separate from RowSpacingBefore and
                ' RowSpacingAfter.
                Return 0
            End Get
        End Property

#End Region ' GroupByRowSpacingBeforeDefault

#Region "GroupByRowSpacingAfterDefault"

        Friend ReadOnly Property GroupByRowSpacingAfterDefault() As Integer
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeGroupByRowSpacingAfter() Then
                    Return Me.overrideObj.GroupByRowSpacingAfter
                End If

                Return 0
            End Get
        End Property

#End Region ' GroupByRowSpacingAfterDefault

#Region "SelectTypeCellDefault"

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        <Browsable(False)>
        Friend ReadOnly Property SelectTypeCellDefault() As SelectType
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeSelectTypeCell() Then
                    Return Me.overrideObj.SelectTypeCell
                End If

                ' Cell, column, row and group-by row selection each fall back to Extended, but
                ' each checks its own override flag.
                Return SelectType.Extended
            End Get
        End Property

#End Region ' SelectTypeCellDefault

#Region "SelectTypeColDefault"

        <Browsable(False)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Friend ReadOnly Property SelectTypeColDefault() As SelectType
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeSelectTypeCol() Then
                    Return Me.overrideObj.SelectTypeCol
                End If

                Return SelectType.Extended
            End Get
        End Property

#End Region ' SelectTypeColDefault

#Region "SelectTypeRowDefault"

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        <Browsable(False)>
        Friend ReadOnly Property SelectTypeRowDefault() As SelectType
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeSelectTypeRow() Then
                    Return Me.overrideObj.SelectTypeRow
                End If

                Return SelectType.Extended
            End Get
        End Property

#End Region ' SelectTypeRowDefault

#Region "GetRowSelectorWidthDefault"

        ''' <summary>
        ''' Builds the default row selector width for a band when no explicit RowSelectorWidth
        ''' override is set. It starts from the row icon width, adds 16 when the band resolves to
        ''' supporting data error info on rows, and adds 13 when the fixed row indicator is a
        ''' button. It then adds the width needed for row numbers and never returns less than
        ''' ROW_SELECTOR_WIDTH. With both extras on and a number width of 20, the sum is the icon
        ''' width plus 49. The band argument is dereferenced, so it must not be Nothing when the
        ''' override path is not taken.
        ''' </summary>
        Friend Function GetRowSelectorWidthDefault(ByVal band As UltraGridBand) As Integer
            ' An explicit override width is returned unchanged, skipping the feature sum and the
            ' minimum clamp below.
            If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeRowSelectorWidth() Then
                Return Me.overrideObj.RowSelectorWidth
            End If

            Dim width As Integer = UltraGridBand.ROW_SELECTOR_ROW_ICON_WIDTH

            ' Adds room for the data error indicator next to the row icon.
            If band.SupportsDataErrorInfoOnRowsResolved Then
                width += 16
            End If

            ' Comparing the constant on the left gives the same result as
            ' band.FixedRowIndicatorResolved = FixedRowIndicator.Button; any other indicator value
            ' adds nothing.
            If FixedRowIndicator.Button = band.FixedRowIndicatorResolved Then
                width += 13
            End If

            ' Row number width comes from the band, so the result can change when the band's row
            ' numbering changes.
            width += band.GetRowSelectorNumberWidth()

            ' The clamp applies only to the computed sum, so a small sum is raised to
            ' ROW_SELECTOR_WIDTH.
            width = Math.Max(width, UltraGridBand.ROW_SELECTOR_WIDTH)

            Return width
        End Function

#End Region ' GetRowSelectorWidthDefault

#Region "SelectTypeGroupByRowDefault"

        <Browsable(False)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Friend ReadOnly Property SelectTypeGroupByRowDefault() As SelectType
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeSelectTypeGroupByRow() Then
                    Return Me.overrideObj.SelectTypeGroupByRow
                End If

                Return SelectType.Extended
            End Get
        End Property

#End Region ' SelectTypeGroupByRowDefault

#Region "TipStyleCellDefault"

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        <Browsable(False)>
        Friend ReadOnly Property TipStyleCellDefault() As TipStyle
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeTipStyleCell() Then
                    Return Me.overrideObj.TipStyleCell
                End If

                ' The cell tip default depends on the runtime type of _grid: an UltraGrid shows
                ' cell tips, and any other grid type hides them unless overridden.
                If TypeOf Me._grid Is UltraGrid Then
                    Return TipStyle.Show
                Else
                    Return TipStyle.Hide
                End If
            End Get
        End Property

#End Region ' TipStyleCellDefault

#Region "TipStyleRowConnectorDefault"

        <Browsable(False)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Friend ReadOnly Property TipStyleRowConnectorDefault() As TipStyle
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeTipStyleRowConnector() Then
                    Return Me.overrideObj.TipStyleRowConnector
                End If

                ' Row connector tips fall back to Show whatever the grid type.
                Return TipStyle.Show
            End Get
        End Property

#End Region ' TipStyleRowConnectorDefault

#Region "TipStyleScrollDefault"

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        <Browsable(False)>
        Friend ReadOnly Property TipStyleScrollDefault() As TipStyle
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeTipStyleScroll() Then
                    Return Me.overrideObj.TipStyleScroll
                End If

                ' With Immediate scrolling, scroll tips are hidden by default; every other
                ' ScrollStyle value shows them.
                If Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate = Me.ScrollStyle Then
                    Return TipStyle.Hide
                Else
                    Return TipStyle.Show
                End If
            End Get
        End Property

#End Region ' TipStyleScrollDefault

#Region "CellChildElementsCacheVersion"

        Friend ReadOnly Property CellChildElementsCacheVersion() As Integer
            Get
                Return Me.cellChildElementsCacheVersionNumber
            End Get
        End Property

        Friend Sub BumpCellChildElementsCacheVersion()
            ' With VB's default integer overflow checks, incrementing past Integer.MaxValue throws
            ' an OverflowException.
            Me.cellChildElementsCacheVersionNumber += 1
        End Sub

#End Region ' CellChildElementsCacheVersion

#Region "RowFiltersVersion"

        ''' <summary>
        ''' Read-only view of the row filter counter; it changes only through BumpRowFiltersVersion.
        ''' </summary>
        Friend ReadOnly Property RowFiltersVersion() As Integer
            Get
                Return Me.rowFiltersVersionNumber
            End Get
        End Property

        Friend Sub BumpRowFiltersVersion()
            ' The filter counter is raised first, then both dependent counters are bumped, so one
            ' filter change invalidates all three versions in a single call.
            Me.rowFiltersVersionNumber += 1
            ' A filter change also bumps the cell child elements cache version.
            Me.BumpCellChildElementsCacheVersion()
            ' Also bumps the grand verify version, so one call to this method advances both of
            ' those counters.
            Me.BumpGrandVerifyVersion()
        End Sub

#End Region ' RowFiltersVersion

#Region "BumpSummariesVersion"

        ''' <summary>
        ''' Walks the bands by index and bumps the summaries version of each band that has
        ''' summaries. A band with no summaries is skipped, and an empty band collection makes this
        ''' a no-op.
        ''' </summary>
        Friend Sub BumpSummariesVersion()
            For i As Integer = 0 To Me._bands.Count - 1
                Dim band As UltraGridBand = Me.bands(i)

                ' The Nothing check comes before HasSummaries, and HasSummaries before Summaries,
                ' so Summaries is not read for bands that have none.
                If band IsNot Nothing AndAlso band.HasSummaries Then
                    band.Summaries.BumpSummariesVersion()
                End If
            Next
        End Sub

#End Region ' BumpSummariesVersion

    End Class

End Namespace
