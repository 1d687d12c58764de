' Computes the horizontal and card-view metrics for a grid band, and drives the band's row-filter
' support. CalculateBandMetrics lays out header origins and the band extent, and
' SynchronizeColWidths and the origin helpers then shift this band and its descendant bands by any
' width change. The card properties keep lazily filled caches, where a value below 1 means the
' value has not been computed; ClearDrawCache, ClearCachedHeightValues and
' ValidateColumnCardFontCache reset those caches so the next read recomputes them. The filter
' members resolve settings from the band override, then the layout, and use version counters so
' cached results are dropped when filters change. LoadFilterValueListHelper fills a filter
' drop-down from the band's rows.
#Region "Imports"
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization
Imports System.Runtime.Serialization
Imports System.Security.Permissions

Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization

Imports oaidx = Infragistics.Win.UltraWinGrid.UltraGridOverride.OverrideAppearanceIndex
#End Region	' Imports

Namespace Infragistics.Win.UltraWinGrid
    Partial Public Class UltraGridBand
        Inherits Infragistics.Shared.KeyedSubObjectBase
        Implements ISelectionStrategyProvider, ISerializable

        ''' <summary>
        ''' Hooks this band to its binding manager's change notifications, and does nothing when
        ''' there is no binding manager or when the layout only extracts the data structure.
        ''' </summary>
        Private Sub WireDataSource()
            If (Not Me.m_bindingManager Is Nothing) Then
                If (Not Me.Layout Is Nothing) AndAlso Me.Layout.ExtractDataStructureOnly Then
                    Return
                End If

                ' The event hookups below use the currency-manager view of the binding manager.
                Dim lo_bind_manager As Windows.Forms.CurrencyManager = TryCast(Me.BindingManager, Windows.Forms.CurrencyManager)

                ' handle the PositionChanged on the BindingManagerBase
                '
                AddHandler lo_bind_manager.CurrentChanged, currentChangedHandler
                ' PositionChanged, CurrentChanged and ItemChanged are all routed to handlers held
                ' by the band, so the same handler instances are used whenever the band is hooked
                ' up.
                AddHandler lo_bind_manager.PositionChanged, positionChangedHandler
                AddHandler lo_bind_manager.ItemChanged, itemChangedHandler

                ' handle when the collection of bindings change
                '
                AddHandler Me.m_bindingManager.Bindings.CollectionChanged, bindingsChangedHandler
                ' Hooks into the list's ListChanged notifications once the binding-manager
                ' handlers are in place; the list reference is stored right after this for
                ' comparison when the band is rebound.
                Me.EnsureProperlyHookedIntoBindingListListChanged()

                ' this is used to help track rebinds
                '
                Me.lastBoundList = Me.List
            End If
        End Sub

        ' This stuff is intimately connected with the geometry code in ViewStyleImpl.
        '
        Friend Sub CalculateBandMetrics(ByVal priorBand As UltraGridBand)
            ' Running horizontal position of the next laid-out header. It only advances past
            ' headers that have a positive width, so a zero-width header shares the origin of the
            ' header after it.
            Dim currentOrigin As Integer = 0
            Dim headerExtent As Integer
            ' Stays True until a header with a positive width is placed, so each header placed
            ' before that point is flagged FirstItem.
            Dim firstItemFound As Boolean = True
            ' Kept so that a drop-down can be resized only when this pass actually changes the
            ' band extent.
            Dim oldExtent As Integer = Me.extent

            ' Verify the synchronized col lists before proceeding further.
            '
            Me.Layout.ValidateSynchronizedColLists()

            ' Cleared before each layout pass so that SynchronizeColWidths only applies
            ' adjustments made after this pass.
            Me.synchronizationAdjustment = 0

            Dim sr As ColScrollRegion = Nothing
            Dim lastFoundVisibleHeader As HeaderBase = Nothing

            ' Headers in display order, with grouped headers ordered within their groups; the loop
            ' below assigns origins left to right in this order.
            Dim withinGroupsOrderedHeaders As HeadersCollection = Me.OrderedHeaders

            Dim vsi As ViewStyleBase = Me.Layout.ViewStyleImpl

            If Me.UseRowLayoutResolved Then
                ' Row-layout mode takes header origins from the cached row-layout rectangles, so
                ' that cache must be valid before the loop reads it.
                Me.VerifyRowLayoutCache()
            End If

            ' Example with visible header widths 50, 0 and 80 and no exclusive regions: the
            ' origins are 0, 50 and 50, currentOrigin ends at 130, and the 80-wide header becomes
            ' the last item.
            For Each header As HeaderBase In withinGroupsOrderedHeaders
                ' Each header's synchronization state is reset before its origin is set.
                header.InitSynchronization()

                If header.Hidden Then
                    ' Hidden headers are parked at origin 0 and never affect currentOrigin or the
                    ' first and last flags.
                    header.SetOrigin(0)
                ElseIf Me.UseRowLayoutResolved Then
                    ' In row-layout mode the header origin is the left edge of its cached header
                    ' rectangle, not a running sum.
                    header.SetOrigin(header.Column.RowLayoutColumnInfo.CachedHeaderRect.Left)
                Else
                    ' If the header is exclusive then don't include its width in the band's
                    ' extent as that space is taken up by the scroll region itself.
                    '
                    sr = header.ExclusiveColScrollRegion
                    If sr IsNot Nothing Then
                        ' An exclusive header takes its width from its own scroll region, so it is
                        ' not added to the band's running origin.
                        sr.AdjustExclusiveWidth(header, vsi)
                    Else
                        headerExtent = header.Extent

                        ' LastItem is cleared here and set again after the loop on only the last
                        ' header that has a positive width.
                        header.FirstItem = firstItemFound
                        header.SetOrigin(currentOrigin)
                        header.LastItem = False

                        ' We don't want to include header's extent if it is 0.
                        If headerExtent > 0 Then
                            currentOrigin += header.Extent
                            firstItemFound = False
                            lastFoundVisibleHeader = header
                        End If
                    End If
                End If
            Next header

            ' Stays Nothing when no header has a positive width, for example when every header is
            ' hidden or exclusive, and then no header is marked last.
            If lastFoundVisibleHeader IsNot Nothing Then
                lastFoundVisibleHeader.LastItem = True
            End If

            If Me.CardView Then
                ' In card view the band's own extent is a nominal 1 before the pre-row area is
                ' added.
                Me.extent = 1
            ElseIf Me.UseRowLayoutResolved Then
                Me.extent = Me.GetExtentLayout()
            Else
                Me.extent = currentOrigin
            End If

            ' An extent below 1 means no header width was laid out, so the row selector width is
            ' added together with the pre-row area. Otherwise only the pre-row area is added, for
            ' example 130 + 16 = 146.
            If Me.extent < 1 Then
                Me.extent += Me.RowSelectorExtent + Me.PreRowAreaExtent
            Else
                Me.extent += Me.PreRowAreaExtent
            End If

            ' In design mode a hidden row-layout band stops here, so its origin is not adjusted
            ' and no drop-down is resized.
            If Me.HiddenResolved AndAlso Me.UseRowLayoutResolved AndAlso Not Me.Layout.Grid Is Nothing AndAlso Me.Layout.Grid.DesignMode Then
                Return
            End If

            ' The view style places this band relative to the band laid out before it.
            vsi.AdjustBandOrigin(Me, priorBand, Me.origin)

            ' Only drop-down grids resize in response to a band width change; for other grids the
            ' cast gives Nothing and the step is skipped.
            Dim ultraDropDown As UltraDropDownBase = TryCast(Me.Layout.Grid, UltraDropDownBase)
            ' If the column extent changed, then verify the drop list width.
            '
            If ultraDropDown IsNot Nothing AndAlso Me.extent <> oldExtent Then ultraDropDown.ReCalculateDropDownSize()
        End Sub

        ''' <summary>
        ''' Asks the view style to recompute this band's origin from its parent band and, when
        ''' requested, does the same for each child band recursively.
        ''' </summary>
        Friend Sub ResetBandOrigins(ByVal adjustChildBandsAlso As Boolean)
            _layout.ViewStyleImpl.AdjustBandOrigin(Me, _parentBand, origin)

            If adjustChildBandsAlso Then
                ' Only bands with a higher index than this one are examined as children. Each
                ' child in turn walks the bands after itself, so grandchildren are reached through
                ' the recursion.
                For i As Integer = Me.Index + 1 To Me.Layout.Bands.Count - 1
                    Dim cb As UltraGridBand = Me.Layout.Bands(i)
                    If Me Is cb.ParentBand Then
                        cb.ResetBandOrigins(adjustChildBandsAlso)
                    End If
                Next i
            End If
        End Sub

        ''' <summary>
        ''' The full band width, including the pre-row area, as last computed by
        ''' CalculateBandMetrics or SynchronizeColWidths.
        ''' </summary>
        Friend ReadOnly Property OverallWidth() As Integer
            Get
                Return Me.extent
            End Get
        End Property

        ''' <summary>
        ''' Lets each header synchronize its width with the matching headers in other bands. It then
        ''' applies the total width change they record to this band's extent and to the origins of
        ''' its descendant bands.
        ''' </summary>
        Friend Sub SynchronizeColWidths()
            Dim withinGroupsOrderedHeaders As HeadersCollection = Me.OrderedHeaders

            Dim vsi As ViewStyleBase = Me.Layout.ViewStyleImpl

            For i As Integer = 0 To withinGroupsOrderedHeaders.Count - 1
                Dim header As HeaderBase = withinGroupsOrderedHeaders(i)

                ' Synchronizes column widths and also updates the 
                ' synchronization adjustment as appropriate.
                '
                header.Synchronize()
            Next i

            ' Header.Synchronize accumulates its width change into synchronizationAdjustment. For
            ' example, a net +12 widens this band by 12 and shifts its descendant bands by 12,
            ' after which the adjustment is cleared so it is not applied twice.
            If Me.synchronizationAdjustment <> 0 Then
                Me.extent += Me.synchronizationAdjustment

                If vsi IsNot Nothing Then vsi.AdjustDescendantBandOrigins(Me, synchronizationAdjustment)
                Me.synchronizationAdjustment = 0
            End If
        End Sub

        ''' <summary>
        ''' Pushes the widths of headers that own an exclusive column scroll region into those
        ''' regions; in card view the regions are sized from the band as a whole.
        ''' </summary>
        Friend Sub UpdateExclusizeColRegionWidths()
            If Me.CardView Then
                ' In card view the exclusive scroll region widths depend only on
                ' the band itself, so loop over the exclusive col regions only.
                '
                For Each csr As ColScrollRegion In Me.Layout.ColScrollRegions
                    ' Only exclusive regions are resized from the card band; regions shared by all
                    ' bands are left unchanged.
                    If csr.IsExclusive Then
                        csr.UpdateExclusiveWidthWithCardBand(Me)
                    End If
                Next csr
                Return
            End If

            Dim exclusiveRegion As ColScrollRegion
            Dim headers As HeadersCollection = Me.OrderedHeaders

            Dim i As Integer
            Dim header As HeaderBase
            For i = 0 To headers.Count - 1
                header = headers(i)

                ' Hidden headers are skipped, so a region whose only exclusive header is hidden
                ' keeps its previous width.
                If Not header.Hidden Then
                    exclusiveRegion = header.ExclusiveColScrollRegion
                    If exclusiveRegion IsNot Nothing Then
                        exclusiveRegion.UpdateExclusiveWidth(header)
                    End If
                End If
            Next i
        End Sub

        Friend Function HasChildBands() As Boolean
            ' Counts only visible child bands by default.
            Return Me.HasChildBands(True)
        End Function

        Friend Function HasChildBands(ByVal visibleBandsOnly As Boolean) As Boolean
            Return Me.GetChildBandCount(visibleBandsOnly) > 0
        End Function

        Friend ReadOnly Property PreRowAreaExtent() As Integer
            Get
                ' A card-view band indents by 8 when it has a parent band, or by more if a
                ' non-card sibling band needs a wider pre-row area. A card-view root band gets 0.
                If Me.CardView Then
                    Dim maxCardIndent As Integer = 0

                    If Me._parentBand IsNot Nothing Then
                        maxCardIndent = 8

                        ' Take all non-card-view sibling bands into account.
                        ' The biggest PreRowAreaExtent among them is the one we report.
                        For index As Integer = 1 To (Me.Layout.Bands.Count) - 1
                            Dim otherCard As UltraGridBand = Me.Layout.Bands(index)

                            If otherCard.ParentBand Is Me._parentBand AndAlso Not otherCard.CardView Then
                                maxCardIndent = Math.Max(maxCardIndent, otherCard.PreRowAreaExtent)
                            End If
                        Next index
                    End If

                    Return maxCardIndent
                End If

                ' Only the main grid control has a pre-row area; drop-down grids get 0.
                If Not (TypeOf Me.Layout.Grid Is UltraGrid) Then
                    Return 0
                End If

                ' First check for ShowExpansionIndicator being set.
                '
                Dim indentationWidth As Integer = 0
                Dim expansionResolved As ShowExpansionIndicator = Me.ExpansionIndicatorResolved

                ' Any expansion indicator setting other than these three falls through to the
                ' multi-band rules below.
                If expansionResolved = ShowExpansionIndicator.Always OrElse _
                    ShowExpansionIndicator.CheckOnDisplay = expansionResolved OrElse _
                    ShowExpansionIndicator.CheckOnExpand = expansionResolved Then

                    ' Room is reserved for the expansion indicator column.
                    indentationWidth = PRE_ROW_SELECTOR_WIDTH
                ElseIf Me._layout.ViewStyleImpl.IsMultiBandDisplay Then
                    ' If we are in a multi band display and the band has a parent band
                    ' and no group by columns, or has child bands, then indent by the
                    ' pre row selector width.

                    If Me.ParentBand IsNot Nothing AndAlso Not Me.HasGroupBySortColumns Then
                        indentationWidth = PRE_ROW_SELECTOR_WIDTH
                    ElseIf Me.GetChildBandCount(True) > 0 Then
                        indentationWidth = PRE_ROW_SELECTOR_WIDTH
                    End If
                End If

                ' An explicit band indentation replaces the computed width, and -1 means the
                ' computed width is used. For example, an indentation of 0 removes the pre-row
                ' area even when an expansion indicator is shown.
                Dim bmIndentation As Integer = Me._indentation

                ' If we are not overriding the default indentation then use the indentationWidth generated
                ' from the above code. 
                If bmIndentation = -1 Then
                    Return indentationWidth
                End If

                Return bmIndentation
            End Get
        End Property

        Friend ReadOnly Property RowSelectorExtent() As Integer
            Get
                Return Me.RowSelectorWidthResolved
            End Get
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), EditorBrowsableAttribute(EditorBrowsableState.Advanced), BrowsableAttribute(False)> _
        Public ReadOnly Property RowSelectorWidthResolved() As Integer
            Get
                ' Row selectors take space only when the band shows them and the grid is the main
                ' grid control; card-view bands and drop-downs get 0.
                If Me.HasRowSelectors AndAlso TypeOf Me.Layout.Grid Is UltraGrid Then
                    ' A row selector width set on the band's override takes priority over the
                    ' layout's default for this band.
                    If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeRowSelectorWidth() Then
                        Return Me.overrideObj.RowSelectorWidth
                    End If

                    Return Me.Layout.GetRowSelectorWidthDefault(Me)
                End If

                Return 0
            End Get
        End Property

        ' Calculates the size of the expand and contract buttons
        ' that could show up in compressed card view.
        ' 
        Friend Function GetIdealCompressedCardViewButtonSize() As Size
            ' Themed buttons take their size from the themed explorer group expand and collapse
            ' buttons; unthemed buttons use a fixed 12 by 12 size.
            Dim themesAreBeingUsed As Boolean = Me.Layout.ThemesBeingUsed
            If themesAreBeingUsed Then
                Dim itemGraphics As Graphics = Me.Layout.GetCachedGraphics()
                If Not itemGraphics Is Nothing Then
                    Dim expandButtonSize As Size = XPThemes.Explorer.GetButtonSize(Infragistics.Win.ThemedExplorer.ExplorerButtonType.NormalGroupExpand, Infragistics.Win.ThemedExplorer.ExplorerButtonState.Normal, itemGraphics)
                    Dim contractButtonSize As Size = XPThemes.Explorer.GetButtonSize(Infragistics.Win.ThemedExplorer.ExplorerButtonType.NormalGroupCollapse, Infragistics.Win.ThemedExplorer.ExplorerButtonState.Normal, itemGraphics)
                    ' The cached graphics object is handed back to the layout as soon as both
                    ' button sizes are measured.
                    Me.Layout.ReleaseCachedGraphics(itemGraphics)
                    itemGraphics = Nothing

                    ' Takes the larger width and the larger height of the two buttons, so either
                    ' button fits in the returned size.
                    Return New Size(Math.Max(expandButtonSize.Width, contractButtonSize.Width), Math.Max(expandButtonSize.Height, contractButtonSize.Height))
                Else
                    'If unable to create a graphic, then return default sizes
                    Return New Size(18, 18)
                End If
            Else
                Return New Size(12, 12)
            End If
        End Function

        ' Height of the card caption.
        '
        Friend ReadOnly Property CardCaptionHeight() As Integer
            Get
                ' A hidden caption takes no height and leaves the cached font height unchanged.
                If Not Me.CardSettings.ShowCaption Then
                    Return 0
                End If

                ' The font height is computed once and reused until ClearCachedHeightValues clears
                ' the flag.
                If Not Me.isCardCaptionFontHeightCached Then
                    Dim stringHt As Integer = 0
                    If Not Me.LowestLevelOverride Is Nothing Then
                        ' The caption needs the tallest font among the normal, selected and active
                        ' caption appearances, because a card can switch between them without a
                        ' new layout.
                        stringHt = Me.LowestLevelOverride.GetAppearenceFontHeight(oaidx.CardCaption)

                        Dim stringHtSelected As Integer = Me.LowestLevelOverride.GetAppearenceFontHeight(oaidx.SelectedCardCaption)

                        stringHt = Math.Max(stringHtSelected, stringHt)

                        Dim stringHtActivated As Integer = Me.LowestLevelOverride.GetAppearenceFontHeight(oaidx.ActiveCardCaption)

                        stringHt = Math.Max(stringHtActivated, stringHt)
                    End If

                    ' A height of 0 means no appearance font height was found, so the layout's
                    ' default font height is used.
                    If stringHt = 0 Then
                        stringHt = _layout.DefaultFontHeight
                    End If

                    ' Make sure it is comparable to the height of the buttons.
                    stringHt = Math.Max(stringHt, 4 + Me.GetIdealCompressedCardViewButtonSize().Height)

                    ' cache the caption height, and indicate that it is cached.
                    Me.cachedCardCaptionFontHeight = stringHt

                    Me.isCardCaptionFontHeightCached = True
                End If

                ' Only the single-line height is cached. With 16 cached and two caption lines, 32
                ' is returned.
                Return Me.cachedCardCaptionFontHeight * Me.CardSettings.CaptionLines
            End Get
        End Property

        ' Returns the height of the card when it is compressed. The caption
        ' is the only thing shown.
        '
        Friend ReadOnly Property CardHeightCompressed() As Integer
            Get
                ' A compressed card shows just its caption, plus the row border on the top and
                ' bottom edges.
                Dim cardMargin As Integer = Me.Layout.GetBorderThickness(Me.BorderStyleRowResolved)

                Return Me.CardCaptionHeight + (2 * cardMargin)
            End Get
        End Property

        ' Height of the card including the borders and the labels.
        '
        Friend ReadOnly Property CardHeight() As Integer
            Get
                ' In row layout the cached card height is replaced on every read from the
                ' preferred layout sizes, using the taller of the header and cell areas when
                ' headers are laid out separately.
                If Me.UseRowLayoutResolved Then
                    If Me.AreColumnHeadersInSeparateLayoutArea Then
                        cachedCardHeight = Math.Max(Me._preferredHeaderLayoutSize.Height, Me._preferredRowLayoutSize.Height)
                    Else
                        cachedCardHeight = Me._preferredRowLayoutSize.Height
                    End If
                End If

                ' Outside row layout the height is cached, and 0 means it is not computed yet;
                ' ClearDrawCache and ValidateColumnCardFontCache reset it to 0.
                If cachedCardHeight < 1 Then
                    ' Get the max height out of the columns in the card
                    Dim accumulatedCardHeight As Integer = 0

                    Dim j As Integer
                    ' Cells in a card are stacked vertically, so the card height is the sum of the
                    ' heights of the visible cells, not their maximum.
                    For j = 0 To Me.OrderedHeaders.Count - 1

                        ' Skip hidden headers
                        If Me.OrderedHeaders(j).Hidden Then
                            Continue For
                        End If

                        ' Get height of column. If there is a group, add up the heights of
                        ' all the columns in the group. 
                        If TypeOf Me.OrderedHeaders(j) Is GroupHeader Then
                            ' A group header contributes the heights of all visible columns in its
                            ' group. For example, group columns of 20 and 18 plus a plain column
                            ' of 20 give 58.
                            Dim thisGroup As UltraGridGroup = DirectCast(Me.OrderedHeaders(j), GroupHeader).Group

                            Dim k As Integer
                            For k = 0 To thisGroup.Columns.Count - 1

                                'don't include an hidden columns in the height calc
                                If thisGroup.Columns(k).Hidden Then
                                    Continue For
                                End If

                                accumulatedCardHeight += thisGroup.Columns(k).CardCellHeight

                            Next
                        ElseIf TypeOf Me.OrderedHeaders(j) Is ColumnHeader Then
                            accumulatedCardHeight += DirectCast(Me.OrderedHeaders(j), ColumnHeader).Column.CardCellHeight
                        End If
                    Next

                    ' Add up the heights of the cells across the card
                    Me.cachedCardHeight = accumulatedCardHeight
                End If

                ' Adds the caption and the border on both edges. With 58 for the cells, a 16-pixel
                ' caption and a 1-pixel border, the card height is 58 + 16 + 2 = 76.
                Dim cardMargin As Integer = Me.Layout.GetBorderThickness(BorderStyleRowResolved)
                Dim captionHeight As Integer = Me.CardCaptionHeight

                Return Me.cachedCardHeight + captionHeight + (2 * cardMargin)
            End Get
        End Property

        ''' <summary>
        ''' Same as CardLabelWidth except that it takes Width of -1 into account.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), BrowsableAttribute(False), EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
        Public ReadOnly Property CardLabelWidthResolved() As Integer
            Get
                ' With column headers hidden there are no labels, so the label area takes no width
                ' and no padding.
                If Not Me.ColHeadersVisible Then
                    Return 0
                End If

                ' An explicit positive label width is returned as it stands, without the button
                ' padding added below.
                If Me.CardSettings.LabelWidth > 0 Then
                    Return Me.CardSettings.LabelWidth
                End If

                If Me.UseRowLayoutResolved Then
                    Return Me._preferredHeaderLayoutSize.Width
                End If

                ' The computed label width is cached, and a value below 1 means it is not computed
                ' yet; ClearDrawCache clears it.
                If cachedCardLabelAreaWidth < 1 Then
                    Dim accumulateMaxCardLabelAreaWidth As Integer = 0

                    ' Make sure the labels don't take up more than 3/4 of the card because if they do
                    ' then it's too hard to edit the cells.
                    '
                    Dim gridClientWidth As Integer = 0
                    ' The 3/4 cap is applied only once the display control exists and has a
                    ' handle. Before that, gridClientWidth stays 0 and the widest label is used
                    ' uncapped.
                    If Not Me.Layout.Grid Is Nothing AndAlso Not Me.Layout.Grid.ControlForGridDisplay Is Nothing AndAlso Me.Layout.Grid.ControlForGridDisplay.Created AndAlso Me.Layout.Grid.ControlForGridDisplay.IsHandleCreated Then

                        ' The client width minus the grid border on both sides, and also minus the
                        ' row-selector origin when all columns are auto-fitted.
                        gridClientWidth = Me.Layout.Grid.ControlForGridDisplay.ClientRectangle.Width - (2 * Me.Layout.GetBorderThickness(Me.Layout.BorderStyleResolved))

                        If _layout.AutoFitAllColumns Then
                            gridClientWidth -= Me.GetOrigin(BandOrigin.RowSelector)
                        End If

                        ' Make sure gridClientWidth is at least 10 pixels.
                        '
                        If gridClientWidth < 10 Then
                            ' A client area narrower than 10 pixels returns 10 directly, without
                            ' caching it and without the padding added below.
                            Return 10
                        End If
                    End If

                    ' Check for groups in here, since labels might exist for headers in groups.
                    '
                    Dim i As Integer
                    ' The label area is as wide as the widest visible label, looking inside groups
                    ' at each visible column.
                    For i = 0 To Me.OrderedHeaders.Count - 1

                        If Me.OrderedHeaders(i).Hidden Then
                            Continue For
                        End If

                        'get the size of the label from the column
                        If TypeOf Me.OrderedHeaders(i) Is GroupHeader Then
                            Dim thisGroup As UltraGridGroup = DirectCast(Me.OrderedHeaders(i), GroupHeader).Group

                            Dim j As Integer
                            For j = 0 To thisGroup.Columns.Count - 1

                                'don't include an hidden columns 
                                If thisGroup.Columns(j).Hidden Then
                                    Continue For
                                End If

                                accumulateMaxCardLabelAreaWidth = Math.Max(accumulateMaxCardLabelAreaWidth, thisGroup.Columns(j).CardLabelSize.Width)
                            Next

                        ElseIf TypeOf Me.OrderedHeaders(i) Is ColumnHeader Then
                            accumulateMaxCardLabelAreaWidth = Math.Max(accumulateMaxCardLabelAreaWidth, DirectCast(Me.OrderedHeaders(i), ColumnHeader).Column.CardLabelSize.Width)

                        End If
                    Next i

                    If gridClientWidth > 0 Then
                        ' Example: a widest label of 120 in a 100-pixel client area is cut to 100
                        ' * 3 \ 4 = 75, using integer division.
                        accumulateMaxCardLabelAreaWidth = Math.Min(accumulateMaxCardLabelAreaWidth, gridClientWidth * 3 \ 4)
                    End If

                    cachedCardLabelAreaWidth = accumulateMaxCardLabelAreaWidth
                End If

                ' Add room for the space between the label and the cell as well as
                ' for the header buttons.
                '
                Dim addToWidth As Integer = 2

                ' move buttons
                If Me.AllowColSwappingResolved <> AllowColSwapping.NotAllowed Then addToWidth += 11

                ' sort indicator button.
                If Me.HeaderClickActionResolved <> Infragistics.Win.UltraWinGrid.HeaderClickAction.Select Then addToWidth += Infragistics.Win.UltraWinGrid.SortIndicatorUIElement.SORTIND_WIDTH + 3

                ' Example: a 75 label width, column swapping allowed and sorting on header click
                ' give 75 + 2 + 11 + the sort indicator width + 3.
                Return Me.cachedCardLabelAreaWidth + addToWidth
            End Get
        End Property

        ''' <summary>
        ''' Same as CardWidth except that it doesn't take into account the CardLabelWidth setting.
        ''' </summary>
        Private ReadOnly Property CardCellAreaWidth() As Integer
            Get
                ' In row layout the cell area is the preferred row-layout width.
                If Me.UseRowLayoutResolved Then
                    Return Me._preferredRowLayoutSize.Width
                End If

                ' Cached like the label width. The final value is forced to at least 1, so a
                ' computed result is never mistaken for "not computed".
                If cachedCardCellAreaWidth < 1 Then
                    Dim accumulateMaxCardCellAreaWidth As Integer = 0

                    Dim getCardCellAreaWidth As Integer = 0

                    If Not Me.Layout.Grid Is Nothing AndAlso Not Me.Layout.Grid.ControlForGridDisplay Is Nothing AndAlso Me.Layout.Grid.ControlForGridDisplay.Created AndAlso Me.Layout.Grid.ControlForGridDisplay.IsHandleCreated Then
                        ' The room left for cells is the client width without borders, then
                        ' without the row-selector origin when columns are auto-fitted, then
                        ' without the resolved label width.
                        getCardCellAreaWidth = Me.Layout.Grid.ControlForGridDisplay.ClientRectangle.Width - (2 * Me.Layout.GetBorderThickness(Me.Layout.BorderStyleResolved))

                        If _layout.AutoFitAllColumns Then
                            getCardCellAreaWidth -= Me.GetOrigin(BandOrigin.RowSelector)
                        End If

                        getCardCellAreaWidth -= Me.CardLabelWidthResolved

                        ' Make sure getCardCellAreaWidth is at least 10 pixels.
                        '
                        If getCardCellAreaWidth < 10 Then
                            ' As with the label width, a client area smaller than 10 returns 10
                            ' directly, bypassing the cache.
                            Return 10
                        End If

                    End If

                    Dim i As Integer
                    ' The cell area is as wide as the widest default cell width among the visible
                    ' columns, including the columns inside visible groups.
                    For i = 0 To Me.OrderedHeaders.Count - 1

                        If Me.OrderedHeaders(i).Hidden Then
                            Continue For
                        End If

                        'get the cell width from the column
                        If TypeOf Me.OrderedHeaders(i) Is GroupHeader Then
                            Dim thisGroup As UltraGridGroup = DirectCast(Me.OrderedHeaders(i), GroupHeader).Group

                            Dim j As Integer
                            For j = 0 To thisGroup.Columns.Count - 1

                                'don't include an hidden columns 
                                If thisGroup.Columns(j).Hidden Then
                                    Continue For
                                End If

                                accumulateMaxCardCellAreaWidth = Math.Max(accumulateMaxCardCellAreaWidth, thisGroup.Columns(j).CellWidthDefault)
                            Next

                        ElseIf TypeOf Me.OrderedHeaders(i) Is ColumnHeader Then
                            accumulateMaxCardCellAreaWidth = Math.Max(accumulateMaxCardCellAreaWidth, DirectCast(Me.OrderedHeaders(i), ColumnHeader).Column.CellWidthDefault)

                        End If
                    Next

                    If getCardCellAreaWidth > 0 Then
                        ' A width bigger than the room left is cut to fit, for example a 300-pixel
                        ' widest cell in 220 pixels of room becomes 220. Without a created display
                        ' control there is no cap.
                        accumulateMaxCardCellAreaWidth = Math.Min(accumulateMaxCardCellAreaWidth, getCardCellAreaWidth)
                    End If

                    cachedCardCellAreaWidth = Math.Max(1, accumulateMaxCardCellAreaWidth)
                End If

                Return Me.cachedCardCellAreaWidth
            End Get
        End Property

        ' Calculates the width of the card
        '
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), EditorBrowsableAttribute(EditorBrowsableState.Advanced), BrowsableAttribute(False)> _
        Public ReadOnly Property CardWidthResolved() As Integer
            Get
                ' An explicit card width wins over every computed width.
                If Me.CardSettings.Width > 0 Then
                    Return Me.CardSettings.Width
                End If

                ' Row-layout cards and merged-label cards do not reserve label width inside each
                ' card; merged labels get their own area in the card area instead, through
                ' CardMergedLabelAreaWidth.
                If Me.UseRowLayoutResolved OrElse Me.CardSettings.StyleResolved = CardStyle.MergedLabels Then
                    Return Me.CardCellAreaWidth
                Else
                    Return Me.CardCellAreaWidth + Me.CardLabelWidthResolved
                End If

            End Get

        End Property

        ''' <summary>
        ''' The width of the single label column shared by all cards in merged-label style, and 0
        ''' for the other styles. The card area width calculations subtract or add this value.
        ''' </summary>
        Friend ReadOnly Property CardMergedLabelAreaWidth() As Integer
            Get
                If Me.CardSettings.StyleResolved = CardStyle.MergedLabels Then
                    Return Me.CardLabelWidthResolved
                Else
                    Return 0
                End If
            End Get
        End Property

        Friend ReadOnly Property CardSpacingVertical() As Integer
            Get
                ' Cards are spaced twice as far apart vertically as horizontally.
                Return Me.CardSpacingResolved * 2
            End Get
        End Property

        Friend ReadOnly Property CardSpacingHorizontal() As Integer
            Get
                Return Me.CardSpacingResolved
            End Get
        End Property

        ''' <summary>
        ''' Removes the margin and border from both the top and the bottom, and the horizontal
        ''' scrollbar height once.
        ''' </summary>
        Friend Function GetHeightAvailableForCards(ByVal totalCardAreaHeight As Integer) As Integer
            Dim borderThickness As Integer = Me.Layout.GetBorderThickness(Me.BorderStyleCardAreaResolved)

            Dim availableCardAreaHeight As Integer = totalCardAreaHeight - 2 * (Me.CardAreaMarginsResolved + borderThickness) - Me.CardAreaHorizontalScrollbarHeightResolved

            Return availableCardAreaHeight
        End Function

        ''' <summary>
        ''' Removes the margin and border from both sides, and the shared merged-label column.
        ''' </summary>
        Friend Function GetWidthAvailableForCards(ByVal totalCardAreaWidth As Integer) As Integer
            Dim borderThickness As Integer = Me.Layout.GetBorderThickness(Me.BorderStyleCardAreaResolved)

            Dim width As Integer = totalCardAreaWidth - 2 * (Me.CardAreaMarginsResolved + borderThickness) - Me.CardMergedLabelAreaWidth

            Return width
        End Function

        ''' <summary>
        ''' Always reports at least one row, even when the area is smaller than one card. Example:
        ''' 400 total height, margin 5, border 1 and a 17-pixel scrollbar leave 371; after one
        ''' 76-pixel card, 295 remain, and with vertical spacing 10 this adds 295 \ 86 = 3, giving 4
        ''' rows.
        ''' </summary>
        Friend Function GetTotalRowsInCardArea(ByVal totalCardAreaHeight As Integer) As Integer
            Dim cardHeight As Integer = Me.CardHeight

            Dim availableCardAreaHeight As Integer = Me.GetHeightAvailableForCards(totalCardAreaHeight) - cardHeight

            Dim totalRows As Integer = 1
            If availableCardAreaHeight > 0 Then
                ' Math.Max keeps the divisor at least 1.
                totalRows += availableCardAreaHeight \ Math.Max(1, cardHeight + Me.CardSpacingVertical)
            End If

            ' A positive MaxCardAreaRows caps the count, while 0 or less leaves it uncapped.
            If Me.CardSettings.MaxCardAreaRows > 0 Then
                totalRows = Math.Min(Me.CardSettings.MaxCardAreaRows, totalRows)
            End If

            Return totalRows
        End Function

        ''' <summary>
        ''' Works the same way horizontally: one card always counts, and each further card needs its
        ''' width plus the horizontal spacing, capped by a positive MaxCardAreaCols.
        ''' </summary>
        Friend Function GetTotalColsInCardArea(ByVal totalCardAreaWidth As Integer) As Integer
            Dim cardWidth As Integer = Me.CardWidthResolved

            Dim availableCardAreaWidth As Integer = Me.GetWidthAvailableForCards(totalCardAreaWidth) - cardWidth

            Dim totalCols As Integer = 1
            If availableCardAreaWidth > 0 Then
                totalCols += availableCardAreaWidth \ (cardWidth + Me.CardSpacingHorizontal)
            End If

            If Me.CardSettings.MaxCardAreaCols > 0 Then
                totalCols = Math.Min(Me.CardSettings.MaxCardAreaCols, totalCols)
            End If

            Return totalCols
        End Function

        ''' <summary>
        ''' The reverse of GetTotalColsInCardArea, giving the width needed to show the given number
        ''' of card columns; counts below 1 are treated as 1.
        ''' </summary>
        Friend Function CalculateRequiredCardAreaWidth(ByVal cardColumns As Integer) As Integer
            cardColumns = Math.Max(cardColumns, 1)

            Dim cardWidth As Integer = Me.CardWidthResolved
            Dim cardSpaceHorizontal As Integer = Me.CardSpacingHorizontal

            Dim borderThickness As Integer = Me.Layout.GetBorderThickness(Me.BorderStyleCardAreaResolved)
            Dim width As Integer = 2 * (Me.CardAreaMarginsResolved + borderThickness)

            width = width + Me.CardMergedLabelAreaWidth
            ' Example: 3 cards of width 150, spacing 5, margin 5, border 1 and no merged labels
            ' give 12 + 5 + 450 + 10 = 477.
            width = width + cardSpaceHorizontal ' Additional padding on the left edge of the card area
            width = width + (cardColumns * cardWidth)
            width = width + ((cardColumns - 1) * cardSpaceHorizontal)

            Return width
        End Function

        ''' <summary>
        ''' Gives the height needed to show the given number of card rows; counts below 1 are
        ''' treated as 1, and the horizontal scrollbar height is always included.
        ''' </summary>
        Friend Function CalculateRequiredCardAreaHeight(ByVal cardRows As Integer) As Integer
            cardRows = Math.Max(cardRows, 1)

            Dim cardHeight As Integer = Me.CardHeight
            Dim cardSpaceVertical As Integer = Me.CardSpacingVertical

            Dim borderThickness As Integer = Me.Layout.GetBorderThickness(Me.BorderStyleCardAreaResolved)
            Dim height As Integer = 2 * (Me.CardAreaMarginsResolved + borderThickness)

            height = height + Me.CardAreaHorizontalScrollbarHeightResolved
            height = height + (cardRows * cardHeight)
            ' Example: 2 rows of 76-pixel cards, vertical spacing 10, margin and border totalling
            ' 12 and a 17-pixel scrollbar give 12 + 17 + 152 + 10 = 191.
            height = height + ((cardRows - 1) * cardSpaceVertical)

            Return height
        End Function

        ''' <summary>
        ''' Drops every cached height for the band. The row height version is bumped so row heights
        ''' are remeasured, and each font-height flag is cleared so the next read recomputes it.
        ''' </summary>
        Friend Sub ClearCachedHeightValues()
            Me.BumpMajorRowHeightVersion()

            Me.isMinRowHeightCached = False
            Me.isColHdrFontHeightCached = False
            Me.isGroupHdrFontHeightCached = False
            Me.isRowFontHeightCached = False
            Me.isCardCaptionFontHeightCached = False
            ' This method might be called for other reasons (selected font changed
            ' for example), so we need to clear the card label metrics as well.
            '
            Me.isCardLabelFontHeightCached = False
            ' Marks the column card font caches as dirty; they are actually cleared later, in
            ' ValidateColumnCardFontCache.
            Me.isColumnCardFontCacheDirty = True

            If Not Me.Layout Is Nothing Then
                ' Cached column header heights held by the layout are also invalidated.
                Me.Layout.BumpColumnHeaderHeightVersionNumber()
            End If
        End Sub

        ''' <summary>
        ''' Consumes the dirty flag set by ClearCachedHeightValues or ClearCachedHeaderFontHeights.
        ''' The flag is reset first, so repeated calls do no work until the next invalidation.
        ''' </summary>
        Friend Sub ValidateColumnCardFontCache()
            If Me.isColumnCardFontCacheDirty Then
                Me.isColumnCardFontCacheDirty = False

                ' The card height depends on each column's font, so it is reset to "not computed".
                Me.cachedCardHeight = 0

                If Not Me._columns Is Nothing Then
                    Dim i As Integer
                    For i = 0 To Me._columns.Count - 1
                        ' recalculate the max height of the column font
                        Me._columns(i).ClearFontCache()

                    Next
                End If
            End If
        End Sub

        ''' <summary>
        ''' Clears only the header font caches. It also dirties the column card fonts, because card
        ''' labels depend on the header font height.
        ''' </summary>
        Friend Sub ClearCachedHeaderFontHeights()
            Me.isColHdrFontHeightCached = False
            Me.isGroupHdrFontHeightCached = False

            ' Column card font cache needs to be invalidated since column header font
            ' height has changed and therefore the card label font height has to be 
            ' recomputed as well.
            '
            Me.isColumnCardFontCacheDirty = True

            ' If the font height of the header region has changed, then we need
            ' to make the grid element and the col scroll regions dirty.
            If Not Me.Layout Is Nothing AndAlso Not Me.Layout.ColScrollRegions Is Nothing Then
                ' Header height changes move every row below, so the grid element and the column
                ' scroll region metrics are marked dirty.
                Me.Layout.DirtyGridElement(True)
                Me.Layout.ColScrollRegions.DirtyMetrics()
            End If

            ' The scroll bar needs to be re-evaluated as well.
            '
            If Not Me.Layout Is Nothing Then
                ' Bumping the grand verify version makes version-checked caches, such as
                ' IsFilterUIEnabled, recompute.
                Me.Layout.BumpGrandVerifyVersion()
            End If
        End Sub

        ''' <summary>
        ''' Sets the card size caches back to 0, which the card properties read as "not computed",
        ''' and clears each column's draw cache.
        ''' </summary>
        Friend Sub ClearDrawCache()
            Me.cachedCardHeight = 0
            Me.cachedCardLabelAreaWidth = 0
            Me.cachedCardCellAreaWidth = 0

            If Not Me._columns Is Nothing Then
                Me._columns.ClearDrawCache()
            End If
        End Sub

        Friend ReadOnly Property HasRowSelectors() As Boolean
            Get
                ' Card-view bands never show row selectors, whatever the resolved setting.
                If Me.CardView Then
                    Return False
                End If

                Return Me.RowSelectorsResolved = DefaultableBoolean.True
            End Get
        End Property

        ''' <summary>
        ''' Gives the left edge of an area within the band: the band origin for PreRowArea, plus the
        ''' pre-row width for RowSelector, plus the row selector width as well for RowCellArea.
        ''' Example: origin 0, pre-row 16 and selector 18 give 16 and 34.
        ''' </summary>
        Public Function GetOrigin(ByVal area As BandOrigin) As Integer
            Dim origin As Integer = Me.origin

            Dim rows As RowsCollection = Me.Layout.Rows

            Select Case area
                Case BandOrigin.RowSelector
                    ' add in the width of any elements that come before the
                    ' row selectors
                    origin += Me.PreRowAreaExtent

                Case BandOrigin.RowCellArea
                    ' Add the width of the preRowArea and the rowSelectorArea
                    '
                    origin += (Me.PreRowAreaExtent + Me.RowSelectorExtent)

            End Select

            Return origin
        End Function

        Public Function GetOrigin() As Integer
            Return Me.GetOrigin(BandOrigin.PreRowArea)
        End Function

        'Returns the width of a region of each band
        Public Function GetExtent(ByVal area As BandOrigin) As Integer
            ' The reverse of GetOrigin: each area's width is the band extent minus the areas
            ' before it. Example: extent 200 with pre-row 16 and selector 18 gives 184 for
            ' RowSelector and 166 for RowCellArea.
            Dim extent As Integer = Me.extent

            Select Case area
                Case BandOrigin.RowSelector
                    extent -= Me.PreRowAreaExtent

                Case BandOrigin.RowCellArea
                    extent -= (Me.PreRowAreaExtent + Me.RowSelectorExtent)

                Case BandOrigin.PreRowArea
                    ' don't do anything.
            End Select

            Return extent
        End Function

        ''' <summary>
        ''' Returns the full band extent for either argument value.
        ''' </summary>
        Friend Function GetActualWidth(ByVal ignoreDraggingWidth As Boolean) As Integer
            Return Me.GetExtent()
        End Function

        Public Function GetExtent() As Integer
            Return Me.GetExtent(BandOrigin.PreRowArea)
        End Function

        ''' <summary>
        ''' Changing the group-by hierarchy also bumps the layout's grand verify version, so caches
        ''' keyed on it are recomputed.
        ''' </summary>
        Friend Sub BumpGroupByHierarchyVersion()
            Me._groupByHierarchyVersion += 1
            If Not Me.Layout Is Nothing Then
                Me.Layout.BumpGrandVerifyVersion()
            End If
        End Sub

        Friend ReadOnly Property GroupByHierarchyVersion() As Integer
            Get
                Return Me._groupByHierarchyVersion
            End Get
        End Property

        Friend ReadOnly Property AllowRowSummariesResolved() As AllowRowSummaries
            Get
                ' A value set on the band override takes priority; otherwise the layout default is
                ' used.
                If Me.HasOverride AndAlso Me.Override.ShouldSerializeAllowRowSummaries() Then
                    Return Me.Override.AllowRowSummaries
                Else
                    Return Me.Layout.AllowRowSummariesDefault
                End If
            End Get
        End Property

        ''' <summary>
        ''' Determines if the filter ui is enabled for this band.
        ''' </summary>
        Friend ReadOnly Property IsFilterUIEnabled() As Boolean
            Get
                ' The result is cached per layout grand verify version. Without a layout there is
                ' no version to compare against, so it is recomputed on every read.
                If Not Me.Layout Is Nothing Then
                    If Me.Layout.GrandVerifyVersion = verifiedIsFilterUIEnabledVersionNumber Then
                        Return cachedIsFilterUIEnabled
                    End If

                    verifiedIsFilterUIEnabledVersionNumber = Me.Layout.GrandVerifyVersion
                End If

                ' Filter UI is on when at least one visible column resolves AllowRowFiltering to
                ' True. When groups are displayed, that column must also belong to a visible
                ' group.
                cachedIsFilterUIEnabled = False

                For i As Integer = 0 To Me.Columns.Count - 1
                    Dim column As UltraGridColumn = Me.Columns(i)

                    If Not column.Hidden Then
                        If Not Me.GroupsDisplayed OrElse (column.Group IsNot Nothing AndAlso Not column.Group.Hidden) Then
                            If DefaultableBoolean.True = column.AllowRowFilteringResolved Then
                                cachedIsFilterUIEnabled = True
                                Exit For
                            End If
                        End If
                    End If
                Next i

                Return cachedIsFilterUIEnabled
            End Get
        End Property

        ''' <summary>
        ''' When filtered-out rows are hidden and none of the rows remain visible, returns the first
        ''' row through childRowToAdd so it can still be shown. Returns False, with childRowToAdd
        ''' set to Nothing, in every other case, including an empty collection.
        ''' </summary>
        Friend Function ShouldAddFilteredOutFirstChildRow( _
            ByVal viewStyle As ViewStyleBase, _
            ByVal rows As RowsCollection, _
            ByRef childRowToAdd As UltraGridRow _
        ) As Boolean

            childRowToAdd = Nothing

            If viewStyle.ShouldApplySpecialRowFiltersCode() _
                AndAlso Me.IsFilterUIEnabled _
                AndAlso RowFilterAction.HideFilteredOutRows = Me.RowFilterActionResolved _
                AndAlso Not rows.HasAnyVisibleRows() Then

                ' Only the first row in the collection is chosen, whether or not it passed the
                ' filter.
                childRowToAdd = If(rows.Count > 0, rows(0), Nothing)

                Return Not childRowToAdd Is Nothing
            End If

            Return False
        End Function

        ''' <summary>
        ''' Determines if the specified filtered out row is the first child row that should
        ''' be shown because the rows collection doesn't contain any visible rows.
        ''' </summary>
        Friend Function ShouldAddFilteredOutRow( _
            ByVal viewStyle As ViewStyleBase, _
            ByVal row As UltraGridRow _
        ) As Boolean

            Dim childRowToAdd As UltraGridRow = Nothing

            ' Uses the row's own parent collection, so True only for the single row that
            ' ShouldAddFilteredOutFirstChildRow picks from that collection.
            If Me.ShouldAddFilteredOutFirstChildRow(viewStyle, row.ParentCollection, childRowToAdd) _
                AndAlso childRowToAdd Is row Then

                Return True
            End If

            Return False
        End Function

        Friend ReadOnly Property HideGroupByRowsWithNoVisibleChildren() As Boolean
            Get
                ' Always True for every band.
                Return True
            End Get
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property ColumnFilters() As ColumnFiltersCollection
            Get
                ' The collection is created on first access, and its property-change event is
                ' hooked only at that moment, so the handler is added exactly once.
                If Me._columnFilters Is Nothing Then
                    Me._columnFilters = New ColumnFiltersCollection(Me)
                    AddHandler Me._columnFilters.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Return Me._columnFilters
            End Get
        End Property

        Friend ReadOnly Property ColumnFiltersInternal() As ColumnFiltersCollection
            Get
                ' Returns the collection without creating it, so the result is Nothing until
                ' ColumnFilters has been read.
                Return Me._columnFilters
            End Get
        End Property

        ''' <summary>
        ''' Returns true if the column filters collection has been created.
        ''' </summary>
        Friend ReadOnly Property HasColumnFilters() As Boolean
            Get
                Return Not Me._columnFilters Is Nothing
            End Get
        End Property

        Friend Function ShouldSerializeColumnFilters() As Boolean
            ' HasColumnFilters is checked first, so asking whether to serialize never creates an
            ' empty collection.
            Return Me.HasColumnFilters AndAlso Me.ColumnFilters.InternalShouldSerialize()
        End Function

        Friend Sub ResetColumnFilters()
            ' Clears the filters but keeps the collection and its event hookup.
            If Not Me._columnFilters Is Nothing Then
                Me._columnFilters.ClearAllFilters()
            End If
        End Sub

        Friend ReadOnly Property RowFilterModeResolved() As RowFilterMode
            Get
                ' The root band, and any band when the view style has fixed headers, always
                ' filters all rows in the band, and the override setting is ignored.
                If Me.ParentBand Is Nothing Then
                    Return RowFilterMode.AllRowsInBand
                ElseIf Not Me.Layout.ViewStyleImpl Is Nothing AndAlso Me.Layout.ViewStyleImpl.HasFixedHeaders Then
                    Return RowFilterMode.AllRowsInBand
                Else
                    If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeRowFilterMode() Then
                        Return Me.overrideObj.RowFilterMode
                    Else
                        Return Me.Layout.RowFilterModeDefault
                    End If
                End If
            End Get
        End Property

        Friend ReadOnly Property AllowRowFilteringResolved() As DefaultableBoolean
            Get
                ' Resolves in order: the band override, then the layout override. Failing both,
                ' filtering is off only when the default filter UI type is Default.
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeAllowRowFiltering() Then
                    Return Me.overrideObj.AllowRowFiltering
                End If

                If Me._layout.HasOverride AndAlso Me._layout.OverrideInternal.ShouldSerializeAllowRowFiltering() Then
                    Return Me._layout.OverrideInternal.AllowRowFiltering
                End If

                If Me.FilterUITypeResolvedDefault = FilterUIType.Default Then
                    Return DefaultableBoolean.False
                End If

                Return DefaultableBoolean.True
            End Get
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), EditorBrowsableAttribute(EditorBrowsableState.Advanced), BrowsableAttribute(False)> _
        Public ReadOnly Property RowFilterActionResolved() As RowFilterAction
            Get
                ' Uses the band override when set, otherwise the layout default.
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeRowFilterAction() Then
                    Return Me.overrideObj.RowFilterAction
                Else
                    Return Me.Layout.RowFilterActionDefault
                End If
            End Get
        End Property

        Friend ReadOnly Property RowFiltersVersion() As Integer
            Get
                ' Adds the band's counter to the layout's counter, so bumping either changes the
                ' result and invalidates caches keyed on it.
                Dim version As Integer = Me._rowFiltersVersion

                If Not Me._layout Is Nothing Then
                    version += Me._layout.RowFiltersVersion
                End If

                Return version
            End Get
        End Property

        Friend Sub BumpRowFiltersVersion()
            Me._rowFiltersVersion += 1
            If Not Me.Layout Is Nothing Then
                ' Filter changes also invalidate cached cell child elements and the grand verify
                ' caches, such as IsFilterUIEnabled.
                Me.Layout.BumpCellChildElementsCacheVersion()
                Me.Layout.BumpGrandVerifyVersion()
            End If
        End Sub

        ''' <summary>
        ''' Produces the value that filtering compares for a cell. The raw cell value is converted
        ''' through the column's editor, and is then turned into display text unless the editor
        ''' compares by value.
        ''' </summary>
        Friend Shared Function GetValueForFilterComparision(ByVal row As UltraGridRow, ByVal column As UltraGridColumn) As Object
            Dim val As Object = row.GetCellValue(column)

            ' If the column has checkbox style editor then compare by the data value
            ' rather then the text.
            '
            Dim editor As EmbeddableEditorBase = column.GetEditor(row)
            If Not editor Is Nothing Then
                val = editor.GetDataFilteredDestinationValue(val, ConversionDirection.OwnerToEditor, column.EditorOwnerInfo, row)
                If Not editor.ComparesByValue(column.EditorOwnerInfo, row) Then
                    val = editor.DataValueToText(val, column.EditorOwnerInfo, row)
                End If
            End If

            ' A missing value is normalized to DBNull, so empty cells compare the same whether the
            ' data held Nothing or DBNull.
            If val Is Nothing Then val = DBNull.Value

            Return val
        End Function

        Friend Function LoadFilterValueListHelper( _
            ByVal valueList As ValueList, _
            ByVal rows As RowsCollection, _
            ByVal column As UltraGridColumn, _
            ByVal includeFilteredOutRows As Boolean _
        ) As Boolean

            ' Includes the special items (All, Custom, Blanks, NonBlanks) by default.
            Return Me.LoadFilterValueListHelper(valueList, rows, column, includeFilteredOutRows, False)
        End Function

        Friend Shared ReadOnly Property FilterCustomText() As String
            Get
                Return SR.GetString("RowFilterDropDownCustomItem")
            End Get
        End Property

        Friend Shared ReadOnly Property FilterAllText() As String
            Get
                Return SR.GetString("RowFilterDropDownAllItem")
            End Get
        End Property

        Friend Shared ReadOnly Property FilterBlanks() As String
            Get
                Return SR.GetString("RowFilterDropDownBlanksItem")
            End Get
        End Property

        Friend Shared ReadOnly Property FilterNonBlanks() As String
            Get
                Return SR.GetString("RowFilterDropDownNonBlanksItem")
            End Get
        End Property

        Friend Function LoadFilterValueListHelper( _
            ByVal valueList As ValueList, _
            ByVal rows As RowsCollection, _
            ByVal column As UltraGridColumn, _
            ByVal includeFilteredOutRows As Boolean, _
            ByVal cellValuesOnly As Boolean _
        ) As Boolean

            ' Earlier items are removed, so the list holds only what this call adds.
            valueList.ValueListItems.Clear()

            ' The special items are added before any cell values, and the final loop only appends
            ' after them, so they stay at the top of the list.
            If Not cellValuesOnly Then
                ' The All item is offered only when the filter UI uses header icons.
                If Infragistics.Win.UltraWinGrid.FilterUIType.HeaderIcons = Me.FilterUITypeResolved Then
                    valueList.ValueListItems.Add(FilterAllText, FilterAllText)
                End If

                valueList.ValueListItems.Add(FilterCustomText, FilterCustomText)

                ' Add Blanks and Non Blank options.
                valueList.ValueListItems.Add(FilterBlanks, FilterBlanks)
                valueList.ValueListItems.Add(FilterNonBlanks, FilterNonBlanks)
            End If

            Dim grid As UltraGridBase = If(Me.Layout IsNot Nothing, Me.Layout.Grid, Nothing)

            ' Fire the BeforeRowFilterDropDownPopulate.
            If Not grid Is Nothing Then
                Dim args As New BeforeRowFilterDropDownPopulateEventArgs(column, rows, valueList)

                ' An event handler can fill the list itself. When it sets Handled, the method
                ' returns at once with only the special items added so far plus whatever the
                ' handler added.
                grid.FireCommonEvent(CommonEventIds.BeforeRowFilterDropDownPopulate, args)

                If args.Handled Then
                    Return True
                End If
            End If

            ' Collects the distinct cell values through TraverseRowsCallback, keyed by value with
            ' the display object as the entry value.
            Dim ht As New Hashtable

            ' If rows is a subset of all rows, only use the rows passed in.
            If rows IsNot Nothing Then
                ' Traversal starts at the top-level collection that owns the given rows, and the
                ' rows are passed to the callback, which can restrict the values it collects to
                ' that subset.
                rows.TopLevelRowsCollection.InternalTraverseRowsHelper( _
                     Me, _
                     New UltraGridBand.TraverseRowsCallback(Me, column, ht, includeFilteredOutRows, rows), _
                     True _
                )
            Else
                ' With no rows given, every row in the layout is traversed for this band.
                Me.Layout.Rows.InternalTraverseRowsHelper( _
                     Me, _
                     New UltraGridBand.TraverseRowsCallback(Me, column, ht, includeFilteredOutRows, rows), _
                     True _
                )
            End If

            ' The hashtable is copied into an array so its entries can be sorted; hashtable order
            ' itself is not defined.
            Dim arr(ht.Count - 1) As DictionaryEntry
            ht.CopyTo(arr, 0)

            ' The first sort is by text, so entries with the same display text end up next to each
            ' other.
            Array.Sort(arr, New FilterDropDownItemComparer(True, column))

            ' Items whose text matches a neighbouring item get their key appended.
            Dim arrsorted() As DictionaryEntry = TryCast(arr.Clone(), DictionaryEntry())
            Dim i As Integer
            For i = 0 To arr.Length - 1
                ' Entries whose text matches a neighbor in the text-sorted copy get their key
                ' appended. Example: two entries both shown as "Smith", with keys 5 and 9, become
                ' "Smith (5)" and "Smith (9)". The copy keeps the original text, so each
                ' comparison is unaffected by earlier appends.
                If (i > 0) AndAlso (arrsorted(i).Value.ToString() = arrsorted(i - 1).Value.ToString()) Then
                    arr(i).Value = String.Concat(arr(i).Value, " (", arr(i).Key, ")")
                ElseIf (i < (arr.Length - 1)) AndAlso (arrsorted(i).Value.ToString() = arrsorted(i + 1).Value.ToString()) Then
                    arr(i).Value = String.Concat(arr(i).Value, " (", arr(i).Key, ")")
                End If
            Next i

            ' The final order follows the editor: by text unless the column's editor compares by
            ' value, and by text when there is no column.
            Dim compareByText As Boolean = column Is Nothing OrElse Not column.Editor.ComparesByValue(column.EditorOwnerInfo, Nothing)
            System.Array.Sort(arr, New FilterDropDownItemComparer(compareByText, column))

            Dim items As ValueListItemsCollection = valueList.ValueListItems
            Dim index As Integer
            For index = 0 To arr.Length - 1

                ' Convert the object to a string and add to the list
                items.Add(arr(index).Key, arr(index).Value.ToString())

            Next index

            ' Bump the contents version number so the conditional elements can verify
            ' their caches.
            valueList.BumpContentsVersion()

            ' True whenever the method runs to the end.
            Return True
        End Function

    End Class

End Namespace
