' Part of the grid band class: it builds a band for a layout, fits header widths to an available
' width, maps an overall column position to a column, and keeps the band's rows in step with its
' data source through binding manager and binding list events. Binding events go to handlers that
' first check whether the parent's current row has created its child rows, then dirty the rows
' collection, refresh one row or invalidate it, and can move the grid's active row. Column fitting
' works on the band's extent field: FitColumnsToWidth measures the difference from the target
' width, ApplyAdjustmentToColumns spreads it proportionally, and any leftover is handed to single
' headers in turn. Reset, ShouldSerialize and the Header, Key and parent members support designer
' serialization, and OnDispose detaches data source and sub-object handlers before disposing owned
' objects.
#Region "Imports"

Imports Infragistics.Win
Imports Infragistics.Shared
Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports System.Text
Imports Infragistics.Win.Layout

#End Region

#Region "UltraGridBand class"

Namespace Infragistics.Win.UltraWinGrid

#Region "UltraGridBand"

    <Serializable(), TypeConverter(GetType(UltraGridBand.UltraGridBandTypeConverter))> _
    Partial Public Class UltraGridBand
        Inherits Infragistics.Shared.KeyedSubObjectBase
        Implements ISelectionStrategyProvider, ISerializable

#Region "Data"

        Friend Const INTER_SUMMARY_FOOTER_SPACING As Integer = 4
        Private Const SPECIAL_ROW_SEPARATOR_HEIGHT As Integer = 6
        Private Const SUMMARY_LAYOUT_MANAGER_CACHE_LENGTH As Integer = 32

        ''' <summary>
        ''' Parent column of a child band; supplied by the internal constructor or found later by
        ''' ParentColumn through a key match and then kept.
        ''' </summary>
        Private m_parentColumn As UltraGridColumn
        Private _dataMember As String
        Private synchronizationAdjustment As Integer
        ''' <summary>
        ''' Cached font heights; each has an is...Cached flag that Initialize sets to False, so a
        ''' cached value is trusted only while its flag is True.
        ''' </summary>
        Private cachedColHdrFontHeight As Integer
        Private cachedGroupHdrFontHeight As Integer
        Private cachedRowFontHeight As Integer
        Private cachedCardLabelFontHeight As Integer
        Private cachedCardCaptionFontHeight As Integer
        Private cachedCardHeight As Integer
        Private isColHdrFontHeightCached As Boolean
        Private isGroupHdrFontHeightCached As Boolean
        Private isRowFontHeightCached As Boolean
        Private isMinRowHeightCached As Boolean

        '


        ' the collection of groups and the override
        ' object for this band
        '
        Private overrideObj As UltraGridOverride = Nothing

        ' Added Cards feature
        '

        ' store the bindingManager of the datasource here
        '
        Private m_bindingManager As System.Windows.Forms.BindingManagerBase = Nothing

        ''' <summary>
        ''' Header orderings for columns and groups; Reset and OnDispose set them to Nothing so they
        ''' are rebuilt later.
        ''' </summary>
        Private orderedColumns As HeadersCollection = Nothing
        Private orderedGroups As HeadersCollection = Nothing


        ' band header
        '

        ' origin and extent for the band - used only for precalculation purposes
        ' these numbers aren't used during painting
        '
        Private origin As Integer = 0
        ''' <summary>
        ''' Band extent that FitColumnsToWidth compares against the target width; it grows or
        ''' shrinks only by the amount actually applied to headers.
        ''' </summary>
        Private extent As Integer = 0

        ' our default add new button caption
        ' 

        ' hidden band flag
        '

        Private isSynchronizingRowHeights As Boolean = False
        Private synchronizedRowHeight As Integer = 0

        Private cachedCardLabelAreaWidth As Integer = 0
        Private cachedCardCellAreaWidth As Integer = 0

        Private isCardLabelFontHeightCached As Boolean = False
        Private isCardCaptionFontHeightCached As Boolean = False
        Private isColumnCardFontCacheDirty As Boolean = False

        Private isRowHeightDirty As Boolean = False

        ' Added CardView feature.
        ' 

        ' This version is used to track when rows are added to or removed 
        ' from the synchronizedRows collection when and individual row's 
        ' height is updated.
        Private synchronizedRowHeightVersion As Integer = 0

        ' Added OrderedColumns and OrderedGroups dirty flags.
        ' 
        Private orderedColumnsDirty As Boolean = False
        Private orderedGroupsDirty As Boolean = False





        ''' <summary>
        ''' Handlers for the currency manager's CurrentChanged, PositionChanged and ItemChanged
        ''' events, built once in Initialize and passed to RemoveHandler in UnWireDataSource.
        ''' </summary>
        Private positionChangedHandler As EventHandler = Nothing
        Private currentChangedHandler As EventHandler = Nothing
        Private itemChangedHandler As System.Windows.Forms.ItemChangedEventHandler = Nothing

        ''' <summary>
        ''' Handler for the binding manager's Bindings.CollectionChanged event, also removed in
        ''' UnWireDataSource.
        ''' </summary>
        Private bindingsChangedHandler As CollectionChangeEventHandler = Nothing

        ' Added ListChanged event handler so we can update rows based on the
        ' ListChanged notifications instead of Position changed and what not.
        '
        Private listChangedHandler As ListChangedEventHandler = Nothing

        ' If a band gets removed from the layout then need to keep the index
        ' of the parent band.
        '
        Private m_parentIndex As Integer = -1

        Private _groupByHierarchyVersion As Integer = 0
        Friend columnsVersion As Integer = 0

        ' Can't call IBindingList.End while adding a row via the InitializeAddRow
        ' or InitializeRow events during endNew. This var is used to prevent that.
        '
        Friend inAddNew As Boolean = False

        ' UWG1280
        ' Keep track of the most recently added row.
        '
        Friend addedRow As UltraGridRow = Nothing
        ' Keeps track of the group by row to which the row is being added.
        ' 
        Friend parentGroupByRowToAddTheRowTo As UltraGridGroupByRow = Nothing

        ' Added inDeleteRow to prevent the problems noted in UWG1276 for the
        ' DeleteRows call.
        '
        Friend inDeleteRow As Boolean = False

        Friend rowBeingDeleted As UltraGridRow = Nothing

        ''' <summary>
        ''' Backing value for HookIntoList; the getter reports False regardless of this value when
        ''' there is no layout or grid, or the grid is in design mode.
        ''' </summary>
        Private m_hookIntoList As Boolean = False

        ''' <summary>
        ''' The IBindingList that currently has listChangedHandler attached to its ListChanged
        ''' event; compared against BindingList so the handler can be moved when the list object
        ''' changes.
        ''' </summary>
        Private lastBindingList As IBindingList = Nothing

        ''' <summary>
        ''' Row whose add-row flag is set; cleared when the binding position moves off it or when
        ''' InternalSetLastAddedRow replaces it.
        ''' </summary>
        Private lastAddedRow As UltraGridRow = Nothing
        ''' <summary>
        ''' True when lastAddedRow was recorded while inAddNew was set, that is during the band's
        ''' own add-new operation.
        ''' </summary>
        Friend lastAddedRowAddedThroughGrid As Boolean = False

        ' Filter row related changes.
        ' 
        Private _rowFiltersVersion As Integer = 0

        ' NAS 6.1 Summaries
        '

        Private lastBoundList As IList = Nothing


        Private _summaryFooterCaption As String = Nothing

        ' BR21719
        ' 
        Private _useRowLayout As Boolean = False

        ' ==============================================================================================
        ' - Layout Related Members -====================================================================
        Private gridBagRowLayoutManager As GridBagLayoutManager = Nothing

        Private gridBagHeaderLayoutManager As GridBagLayoutManager = Nothing

        ' TFS85807
        Private gridBagLayoutManagerHelper As GridBagLayoutManager = Nothing


        ' NAS v8.1 - Summary Rows
        Private gridBagSummaryLayoutManager As GridBagLayoutManager = Nothing


        ' BR10888
        ' 
        Friend rowLayoutCacheVersion As Integer = 0
        ''' <summary>
        ''' Starts at -1 so it differs from rowLayoutCacheVersion's initial 0 at the first
        ''' comparison.
        ''' </summary>
        Private verifiedRowLayoutCacheVersion As Integer = -1
        Friend layoutItemDimensions As GridBagLayoutItemDimensionsCollection = Nothing

        ' TFS85807


        ' TFS85807
        Private _layoutOrderedVisibleColumnHeaders As HeadersCollection = Nothing
        Private _layoutOrderedVisibleColumnHeadersVertical As HeadersCollection = Nothing

        ''
        ''
        ''
        Private rowLayouts As RowLayoutsCollection = Nothing

        Private _rowLayoutLabelPosition As LabelPosition = LabelPosition.Default
        Private m_rowLayoutLabelStyle As RowLayoutLabelStyle = Infragistics.Win.UltraWinGrid.RowLayoutLabelStyle.Separate

        ' Added inVerifyRowLayoutCache flag and DontVerifyRowLayoutCache method instead of just
        ' relying on the layoutItemDimensions being empty to avoid recusrion.
        ' 
        Private inVerifyRowLayoutCache As Boolean = False
        Private dontVerifyRowLayoutCache As Boolean = False

        ''
        ''
        ''
        ' ==============================================================================================


        ' TFS13067
        Friend addedInBandsSerializer As Boolean = False

        Private fixedHeadersCached As HeaderBase() = Nothing
        Private fixedHeadersVerifyVersion As Integer = 0
        ''' <summary>
        ''' Starts at -1 so it differs from fixedHeadersVerifyVersion's initial 0 at the first
        ''' comparison.
        ''' </summary>
        Private verifiedFixedHeadersVersion As Integer = -1

        Private verifiedIsFilterUIEnabledVersionNumber As Integer = -1
        Private cachedIsFilterUIEnabled As Boolean = False



        ' BR04912
        ' 
        ''' <summary>
        ''' Together with minRows of 0, this default gives the widest row count range.
        ''' </summary>

        ' BR23553
        ' 


        ' NAS 5.3 Special Row
        ' Added SpecialRowPromptField property.

        ' NAS 6.1
        ' Added IndentationGroupByRow and IndentationGroupByRowExpansionIndicator
        ' properties.
        ' 

        ' BR13164
        ' autoFit_columnLastAdjustmentFullyAppliedToIndex contains the last column index
        ' for which full adjustment has been applied.
        ' 
        Private autoFit_columnLastAdjustmentFullyAppliedToIndex As Integer = -1

        ' BR22730
        Private cachedSummaryLayoutManagers As LayoutManagerBase() = Nothing
        Private cachedSummaryLayoutManagerSizes As System.Drawing.Size() = Nothing


        ' BR25025
        ' 
        Private cachedCalcReferenceName As String = Nothing
        Private cachedNormalizedCalcReferenceName As String = Nothing

        ' NAS 8.1
        ' 
        Private lastKey As String = Nothing

        ' TFS33855
        Private cachedRowSelectorNumberWidth As Integer = -1
        Private cachedRowSelectorNumberWidth_VerifiedVersion As Integer = -1

#End Region ' Data

        ''' <summary>
        ''' Internal constructor used when the band belongs to a layout; a Nothing layout throws
        ''' ArgumentNullException, while parentBand and parentColumn may be Nothing for the root
        ''' band.
        ''' </summary>
        Friend Sub New(ByVal layout As UltraGridLayout, ByVal parentBand As UltraGridBand, ByVal parentColumn As UltraGridColumn)
            If layout Is Nothing Then
                Throw New System.ArgumentNullException(SR.GetString("LE_ArgumentNullException_2"))
            End If

            Me._layout = layout
            Me._parentBand = parentBand
            Me.m_parentColumn = parentColumn

            ' Initialize runs after the layout and parents are set and resets every property to
            ' its default, so the new band starts unconfigured.
            Me.Initialize()
        End Sub

        ' Overloaded version that allows setting of the band's key
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub New(ByVal key As String, ByVal parentBandIndex As Integer)
            ' Public constructor that sets no layout or parent band: the parent is known only by
            ' index until a parent band is assigned.
            Me.Initialize()

            ' With no layout assigned yet, the Key setter's check against display, print and
            ' export layouts is skipped, so this assignment is allowed.
            Me.Key = key

            ' Stored so ParentIndex can report the parent's position while _parentBand is still
            ' Nothing.
            Me.m_parentIndex = parentBandIndex

        End Sub


        ''' <summary>
        ''' Shared setup for both constructors: creates the data source event handlers, resets all
        ''' properties, and marks every cached font and row height as not cached.
        ''' </summary>
        Private Sub Initialize()

            Me.currentChangedHandler = New EventHandler(AddressOf Me.DataSource_CurrentChanged)
            Me.positionChangedHandler = New EventHandler(AddressOf Me.DataSource_PositionChanged)
            Me.itemChangedHandler = New System.Windows.Forms.ItemChangedEventHandler(AddressOf Me.DataSource_ItemChanged)
            Me.bindingsChangedHandler = New CollectionChangeEventHandler(AddressOf Me.DataSource_BindingsChanged)
            Me.listChangedHandler = New ListChangedEventHandler(AddressOf Me.OnListChanged)

            ' Reset runs after the handlers exist and returns serializable settings, ordered
            ' header collections and XSD constraints to their defaults.
            Me.Reset()

            ' Clearing the cached flags forces each height to be computed again on first use.
            Me.cachedColHdrFontHeight = 0
            Me.cachedGroupHdrFontHeight = 0
            Me.isColHdrFontHeightCached = False
            Me.isGroupHdrFontHeightCached = False

            Me.isRowFontHeightCached = False

            Me.isMinRowHeightCached = False

            Me.isCardCaptionFontHeightCached = False
            Me.isCardLabelFontHeightCached = False

        End Sub

        ''' <summary>
        ''' Resizes headers so the band's extent fits the space up to right, the right-edge
        ''' coordinate; the usable width excludes the row selector origin and the layout border
        ''' thickness. Three modes exist: extend only the last visible header, adjust the whole band
        ''' in row layout, or scale all proportional headers.
        ''' </summary>
        Friend Sub FitColumnsToWidth(ByVal right As Integer)
            Dim i As Integer

            ' UWG1096
            Dim width As Integer = right - Me.GetOrigin(BandOrigin.RowSelector) - If(Me.Layout IsNot Nothing, Me.Layout.GetBorderThickness(Me.Layout.BorderStyleResolved), 0)

            ' UWG2511
            If width < 1 OrElse Me.extent < 1 Then Exit Sub

            ' UWG1096
            Dim totalAdjustment As Integer = width + Me.PreRowAreaExtent - Me.extent

            ' totalAdjustment is the signed gap between wanted and current extent; with right 500,
            ' row selector origin 20, border 1, PreRowAreaExtent 10 and extent 389, width is 479
            ' and the adjustment is 479 + 10 - 389 = 100. An earlier check has already returned
            ' when width or extent is below 1.
            If 0 = totalAdjustment Then Exit Sub

            Dim min As Integer = 0
            Dim max As Integer = 0

            ' Extend-last-column mode only ever grows: a negative adjustment leaves the extent as
            ' is and the method still returns here.
            If Me.Layout.AutoFitExtendLastColumn Then
                ' The white space is applied only to the last visible column.
                Dim header As HeaderBase = Me.OrderedHeaders.LastVisibleHeader
                If totalAdjustment > 0 AndAlso Nothing IsNot header Then
                    If Not Me.UseRowLayoutResolved Then
                        min = 0
                        max = 0

                        ' GetResizeRange fills min and max through its arguments; a max of 0 is
                        ' treated as having no upper limit.
                        header.GetResizeRange(min, max)

                        If max > 0 Then
                            Dim headerWidth As Integer = header.Extent - header.RowSelectorExtent
                            ' Keeps the last header within its maximum: header width 150, max 200
                            ' and adjustment 100 give 250 > 200, so the adjustment is cut to 200 -
                            ' 150 = 50, and never below 0.
                            If (headerWidth + totalAdjustment) > max Then totalAdjustment = Math.Max(0, max - headerWidth)
                        End If
                    End If

                    ' Only the band extent changes in this branch; in row layout mode the maximum
                    ' is not consulted.
                    Me.extent += totalAdjustment
                End If

                Return
            End If

            ' In row layout mode the whole adjustment goes to the band extent, but the extent is
            ' held at least at GetExtentLayout for the pre-row area, so shrinking stops there.
            If Me.UseRowLayoutResolved Then
                Me.extent += totalAdjustment
                Me.extent = System.Math.Max(Me.extent, Me.GetExtentLayout(True, BandOrigin.PreRowArea))
                Return
            End If

            min = 0
            max = 0

            ' The first loop counts visible headers that resize proportionally and still have room
            ' to move in the adjustment's direction, summing their widths without row selector
            ' space as the base for the scaling factor.
            Dim totalAdjustmentOriginal As Integer = totalAdjustment
            Dim numColsThatCanBeAdjusted As Integer = 0
            Dim totalExtentThatCanBeAdjusted As Integer = 0
            Dim extent As Integer
            For i = 0 To Me.OrderedHeaders.Count - 1
                If Not Me.OrderedHeaders(i).Hidden Then
                    Dim headerGroup As UltraGridGroup = Nothing
                    Dim headerColumn As UltraGridColumn = Nothing

                    ' UWG2007
                    ' In merge row layout mode, a column header's column can be null.
                    '
                    If TypeOf Me.OrderedHeaders(i) Is GroupHeader Then
                        ' A header whose group or column is Nothing is still counted; only one
                        ' whose group or column resolves ProportionalResize to False is skipped.
                        headerGroup = Me.OrderedHeaders(i).Group
                        If Nothing IsNot headerGroup AndAlso Not headerGroup.ProportionalResizeResolved Then Continue For
                    End If
                    If TypeOf Me.OrderedHeaders(i) Is ColumnHeader Then
                        headerColumn = Me.OrderedHeaders(i).Column
                        If Nothing IsNot headerColumn AndAlso Not headerColumn.ProportionalResizeResolved Then Continue For
                    End If

                    Me.OrderedHeaders(i).GetResizeRange(min, max)

                    extent = Me.OrderedHeaders(i).Extent

                    ' When shrinking, headers already at or below their minimum are skipped; when
                    ' growing, headers at or above a positive maximum are skipped.
                    If totalAdjustment < 0 Then
                        If extent <= min Then
                            Continue For
                        End If
                    ElseIf max > 0 AndAlso extent >= max Then
                        Continue For
                    End If

                    numColsThatCanBeAdjusted += 1
                    totalExtentThatCanBeAdjusted += extent - Me.OrderedHeaders(i).RowSelectorExtent
                End If
            Next i

            ' No header can absorb the change, so the extent stays unchanged.
            If numColsThatCanBeAdjusted < 1 Then Exit Sub

            ' factor scales each counted width: with widths 100 and 200 and an adjustment of 100,
            ' factor = (100 + 300) / 300 = 1.333, giving changes of 33 and 66 after truncation.
            Dim factor As Double = CDbl(totalAdjustment + totalExtentThatCanBeAdjusted) / _
                                  CDbl(totalExtentThatCanBeAdjusted)

            ' totalAdjustment is passed ByRef and comes back reduced by what was applied;
            ' truncation and min/max limits can leave a remainder, 1 in the example above.
            Me.ApplyAdjustmentToColumns(totalAdjustment, factor)

            ' UWG1096
            ' If there was remaining adjustment then apply that.
            If 0 <> totalAdjustment Then
                ' A factor of 0 switches to leftover mode, where single headers take the whole
                ' remainder one after another instead of being scaled.
                Me.ApplyAdjustmentToColumns(totalAdjustment, 0)
            End If

            ' Only the applied amount is added: in the example the extent becomes 389 + (100 - 0)
            ' = 489 once the remainder is used up, or less if limits left part of it.
            Me.extent += totalAdjustmentOriginal - totalAdjustment
        End Sub

        ''' <summary>
        ''' Setting the index back to -1 makes the next leftover distribution start again from the
        ''' first eligible header.
        ''' </summary>
        Friend Sub ResetAutoFit_ColumnLastAdjustmentFullyAppliedToIndex()
            Me.autoFit_columnLastAdjustmentFullyAppliedToIndex = -1
        End Sub

        ' UWG1477
        ' Added support for scaling the extra space to the width of the proportional
        ' columns such that they maintain their old proportion.
        ' When factor is 0 then the adjustment amount is used.
        '
        Private Sub ApplyAdjustmentToColumns(ByRef adjustment As Integer, ByVal factor As Double)
            ' With a nonzero factor, one pass scales each eligible header by the factor; with
            ' factor 0, up to two passes hand the whole remaining adjustment to headers in order.
            ' The adjustment is decreased by each header's real change, so the caller sees what is
            ' left.
            Dim recurse As Integer = 0
            Dim min As Integer = 0
            Dim max As Integer = 0

            ' recurse counts passes: the loop runs once for factor mode and twice for leftover
            ' mode.
            Do While recurse < (If(0.0 <> factor, 1, 2))
                For i As Integer = 0 To Me.OrderedHeaders.Count - 1
                    ' Stops as soon as the adjustment has been fully absorbed, leaving later
                    ' headers untouched.
                    If 0 = adjustment Then
                        Return
                    End If

                    ' if the col is hidden don't do anything
                    '
                    If Me.OrderedHeaders(i).Hidden Then
                        Continue For
                    End If

                    ' check the proportional flag. if it's not
                    ' true don't adjust the width in this pass
                    '
                    ' UWG2007
                    ' In merge row layout mode, a column header's column can be null.
                    '
                    If TypeOf Me.OrderedHeaders(i) Is GroupHeader Then
                        Dim headerGroup As UltraGridGroup = Me.OrderedHeaders(i).Group
                        If Nothing IsNot headerGroup AndAlso Not headerGroup.ProportionalResizeResolved Then Continue For
                    End If
                    If TypeOf Me.OrderedHeaders(i) Is ColumnHeader Then
                        Dim headerColumn As UltraGridColumn = Me.OrderedHeaders(i).Column
                        If Nothing IsNot headerColumn AndAlso Not headerColumn.ProportionalResizeResolved Then Continue For
                    End If

                    ' NOTE: here we cannot be using the col
                    ' extent because the col could be a group
                    '
                    Me.OrderedHeaders(i).GetResizeRange(min, max)


                    ' UWG1096
                    ' Initialze extent to the headers extent after the call to
                    ' GetResizeRange above.
                    '
                    Dim extent As Integer = Me.OrderedHeaders(i).Extent

                    ' now apply the adjustment
                    '
                    Dim colAdjust As Integer
                    ' In leftover mode the first pass skips headers up to the last index that took
                    ' a leftover, so repeated calls spread small remainders across headers rather
                    ' than always widening the same one; the second pass starts again at index 0.
                    ' The index is stored even when limits then leave the width unchanged.
                    If 0.0 = factor Then
                        ' ----------------------------------------------------------------------------
                        If 0 = recurse AndAlso i <= Me.autoFit_columnLastAdjustmentFullyAppliedToIndex Then
                            Continue For
                        End If

                        Me.autoFit_columnLastAdjustmentFullyAppliedToIndex = i
                        colAdjust = adjustment
                        ' ----------------------------------------------------------------------------
                    Else
                        Dim rowSelectorExtent As Integer = Me.OrderedHeaders(i).RowSelectorExtent
                        Dim extentWithoutRowSelector As Integer = extent - rowSelectorExtent


                        ' Scaled change without row selector space: width 200 and factor 1.333
                        ' give Fix(266.67 - 200) = 66; Fix truncates toward zero, so negative
                        ' changes also round toward zero.
                        colAdjust = CInt(Fix(factor * extentWithoutRowSelector - extentWithoutRowSelector))

                        ' The per-header change is capped so it never overshoots the remaining
                        ' adjustment in either direction.
                        If adjustment < 0 Then colAdjust = Math.Max(colAdjust, adjustment) _
                        Else colAdjust = Math.Min(colAdjust, adjustment)
                    End If

                    Dim newExtent As Integer = extent + colAdjust

                    ' The new extent is clamped to a positive max first and then raised to min, so
                    ' min wins if the two conflict.
                    If max > 0 Then newExtent = Math.Min(max, newExtent)

                    ' UWG1096
                    ' newExtent must not be less than min.
                    '
                    newExtent = Math.Max(min, newExtent)

                    ' only adjust the col if it's extent is going to be changed
                    '
                    If newExtent <> extent Then
                        ' The real change is read back from Extent after setting the width, so the
                        ' remaining adjustment reflects what the header actually took.
                        Me.OrderedHeaders(i).InternalSetWidth(newExtent, True)

                        ' Get rid of the adjustment (if any) in newExtent by reducing
                        ' the total adjustment by the actual adjustment applied (can be 
                        ' different from newExtent cause of min and max constrains).
                        colAdjust = Me.OrderedHeaders(i).Extent - extent
                        ' Later visible headers are shifted by the same amount so their origins
                        ' follow the resized header.
                        For pos As Integer = i + 1 To Me.OrderedHeaders.Count - 1
                            If Not Me.OrderedHeaders(pos).Hidden Then
                                Me.OrderedHeaders(pos).SetOrigin(Me.OrderedHeaders(pos).Origin + colAdjust)
                            End If
                        Next pos

                        ' adjust the gross adjustment needed
                        '
                        adjustment -= colAdjust
                    End If
                Next i
                recurse += 1
            Loop
        End Sub

        '=========================================================================
        Friend Function GetColumnAtOverallPosition(ByVal position As Integer) As UltraGridColumn
            ' Maps a zero-based position to a column: with groups displayed, the position runs
            ' through each group's columns in group header order, so groups of 3 and 2 columns map
            ' position 4 to the second group's column 1; otherwise it indexes the ordered column
            ' headers. Negative or too large positions return Nothing.
            If position < 0 Then
                Return Nothing
            End If

            If Me.GroupsDisplayed Then
                Dim j As Integer
                For j = 0 To Me.OrderedGroupHeaders.Count - 1 Step 1
                    If position < Me.OrderedGroupHeaders(j).Group.Columns.Count Then
                        Return Me.OrderedGroupHeaders(j).Group.Columns(position)
                    Else
                        position -= Me.OrderedGroupHeaders(j).Group.Columns.Count
                    End If
                Next j

                Return Nothing
            Else
                If position < Me.OrderedColumnHeaders.Count Then
                    Return Me.OrderedColumnHeaders(position).Column
                Else
                    Return Nothing
                End If
            End If
        End Function '' end GetColumnAtOverallPosition 

        ''' <summary>
        ''' Whether the band works from list change notifications; always False without a layout or
        ''' grid, or in design mode, whatever was last set.
        ''' </summary>
        Friend Property HookIntoList() As Boolean
            Get
                ' for design time
                '
                If Me.Layout Is Nothing OrElse _
                    Me.Layout.Grid Is Nothing OrElse _
                    Me.Layout.Grid.DesignMode Then

                    Return False
                End If

                Return Me.m_hookIntoList
            End Get
            Set(ByVal Value As Boolean)
                Me.m_hookIntoList = Value
            End Set
        End Property

        ''' <summary>
        ''' Records the most recently added row; the previous row, if different, loses its add-row
        ''' flag first. Passing the same row again changes nothing, and passing Nothing clears
        ''' lastAddedRowAddedThroughGrid.
        ''' </summary>
        Friend Sub InternalSetLastAddedRow(ByVal row As UltraGridRow)
            If Me.lastAddedRow IsNot row Then
                If Nothing IsNot Me.lastAddedRow Then
                    Me.lastAddedRow.InternalSetIsAddRow(False)
                End If

                Me.lastAddedRow = row

                If Nothing IsNot Me.lastAddedRow Then
                    ' Remembers whether the row arrived while the band was inside its own add-new
                    ' operation.
                    Me.lastAddedRowAddedThroughGrid = Me.inAddNew
                Else
                    Me.lastAddedRowAddedThroughGrid = False
                End If
            End If
        End Sub

        ''' <summary>
        ''' Produces the key, or "Band[index]" when the key is Nothing or empty, followed by "
        ''' [hidden]" for hidden bands, for example "Band[0] [hidden]".
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim sb As New StringBuilder()

            If Me.Key Is Nothing OrElse Me.Key.Length = 0 Then
                sb.Append("Band[")
                sb.Append(Me.Index)
                sb.Append("]")
            Else
                sb.Append(Me.Key)
            End If

            If Me.Hidden Then
                sb.Append(" [hidden]")
            End If

            Return sb.ToString()
        End Function

        ''' <summary>
        ''' Releases the band: the data source is unwired first so no binding events reach a
        ''' half-disposed band, then each owned sub-object is unhooked from
        ''' SubObjectPropChangeHandler and disposed.
        ''' </summary>
        Protected Overrides Sub OnDispose()
            ' BR07080
            ' 
            Me.UnWireDataSource()

            ' Removing the handler before Dispose stops the band from receiving property change
            ' notifications from the header during and after its disposal.
            If Not (Me._header Is Nothing) Then
                ' BR07748
                ' Unhook from the SubObjectPropChanged handler 
                RemoveHandler Me._header.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                Me._header.Dispose()
                Me._header = Nothing
            End If

            If Not Me.overrideObj Is Nothing Then
                ' BR07748
                ' Unhook from the SubObjectPropChanged handler 
                RemoveHandler Me.overrideObj.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                Me.overrideObj.Dispose()
                Me.overrideObj = Nothing
            End If

            If Not Me._columns Is Nothing Then
                ' BR07748
                ' Unhook from the SubObjectPropChanged handler 
                RemoveHandler Me._columns.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                Me._columns.Dispose()
                Me._columns = Nothing
            End If

            If Not Me._groups Is Nothing Then
                ' BR07748
                ' Unhook from the SubObjectPropChanged handler 
                RemoveHandler Me._groups.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                Me._groups.Dispose()
                Me._groups = Nothing
            End If

            'this one is just a collection of references to
            'objects owned by groups and columns that have
            'already been disposed
            '
            Me.orderedColumns = Nothing
            Me.orderedGroups = Nothing

            ' Base cleanup runs last, after the band's own resources are released.
            MyBase.OnDispose()
        End Sub

#Region "Code Serialization Support"

        '***********************************************************************************
        '**** Code Serialization Support ***************************************************
        '***********************************************************************************

        Protected Friend Function ShouldSerialize() As Boolean

            ' check properties
            '
            Return Me.ShouldSerializeAddButtonCaption() OrElse _
                Me.ShouldSerializeAddButtonToolTipText() OrElse _
                Me.ShouldSerializeAutoPreviewField() OrElse _
                Me.ShouldSerializeAutoPreviewEnabled() OrElse _
                Me.ShouldSerializeAutoPreviewMaxLines() OrElse _
                Me.ShouldSerializeColHeaderLines() OrElse _
                Me.ShouldSerializeColHeadersVisible() OrElse _
                Me.ShouldSerializeExpandable() OrElse _
                Me.ShouldSerializeIndentation() OrElse _
                Me.ShouldSerializeGroupHeaderLines() OrElse _
                Me.ShouldSerializeGroupHeadersVisible() OrElse _
                  Me.ShouldSerializeHeaderVisible() OrElse _
                  Me.ShouldSerializeLevelCount() OrElse _
                  Me.ShouldSerializeScrollTipField() OrElse _
                  Me.ShouldSerializeOverride() OrElse _
                  Me.ShouldSerializeColumns() OrElse _
                  Me.ShouldSerializeGroups() OrElse _
                  Me.ShouldSerializeHeader() OrElse _
                  Me.ShouldSerializeHidden() OrElse _
                  Me.ShouldSerializeSortedColumns() OrElse _
                  Me.ShouldSerializeCardView() OrElse _
                  Me.ShouldSerializeCardSettings() OrElse _
                  Me.ShouldSerializeAutoPreviewIndentation() OrElse _
                  Me.ShouldSerializeTag() OrElse _
                  Me.ShouldSerializeSummaryFooterCaption() OrElse _
                  Me.ShouldSerializeColumnFilters() OrElse _
                  Me.ShouldSerializeSummaries() OrElse _
                  Me.ShouldSerializeMinRows() OrElse _
                  Me.ShouldSerializeMaxRows() OrElse _
                  Me.ShouldSerializeUseRowLayout() OrElse _
                  Me.ShouldSerializeRowLayoutLabelPosition() OrElse _
                  Me.ShouldSerializeRowLayoutLabelStyle() OrElse _
                   Me.ShouldSerializeRowLayouts() OrElse _
                   Me.ShouldSerializeSpecialRowPromptField() OrElse _
                   Me.ShouldSerializeIndentationGroupByRow() OrElse _
                   Me.ShouldSerializeIndentationGroupByRowExpansionIndicator()

        End Function

        '***********************************************************************************
        '**** Code Serialization Support ***************************************************
        '***********************************************************************************

        Public Sub Reset()

            ' Restores every band-level setting to its default; Initialize calls this, so both
            ' constructors start from the same defaults.
            Me.ResetAddButtonCaption()
            Me.ResetAddButtonToolTipText()
            Me.ResetAutoPreviewField()
            Me.ResetAutoPreviewEnabled()
            Me.ResetAutoPreviewMaxLines()
            Me.ResetColHeaderLines()
            Me.ResetColHeadersVisible()
            Me.ResetExpandable()
            Me.ResetIndentation()
            Me.ResetGroupHeaderLines()
            Me.ResetGroupHeadersVisible()
            Me.ResetHeaderVisible()
            Me.ResetLevelCount()
            Me.ResetScrollTipField()
            Me.ResetOverride()
            Me.ResetSortedColumns()
            Me.ResetGroups()
            Me.ResetColumns()
            ' UWG835
            ' The reset of the Header for a band didn't clear the band's header
            ' properties.  
            '
            Me.ResetHeader()
            Me.ResetHidden()
            Me.ResetLevelCount()
            Me.ResetAutoPreviewIndentation()
            Me.ResetCardView()
            ' UWG1475
            ' The CardSettings was not gettting reset.
            '
            Me.ResetCardSettings()

            Me.ResetSummaryFooterCaption()

            ' The ordered header collections are dropped so they are rebuilt from the reset
            ' columns and groups.
            Me.orderedColumns = Nothing
            Me.orderedGroups = Nothing

            Me.ResetColumnFilters()
            Me.ResetSummaries()

            Me.ResetMinRows()
            Me.ResetMaxRows()

            ' Constraints from an XSD schema are cleared along with the other settings.
            Me.XsdSuppliedConstraints = XsdConstraintFlags.None

            Me.ResetUseRowLayout()

            'Row Layout
            '
            Me.ResetRowLayouts()
            Me.ResetRowLayoutLabelPosition()
            Me.ResetRowLayoutLabelStyle()

            ' NAS 5.3 Special Row
            Me.ResetSpecialRowPromptField()

            ' NAS 6.1
            Me.ResetIndentationGroupByRow()
            Me.ResetIndentationGroupByRowExpansionIndicator()

        End Sub


        ''' <summary>
        ''' The band header is created on first access and hooked to SubObjectPropChangeHandler so
        ''' its property changes reach the band; OnDispose removes that handler.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
        LocalizedCategory("LC_Display"), _
        LocalizedDescription("LD_UltraGridBand_P_Header")> _
        Public ReadOnly Property Header() As BandHeader
            Get
                If Me._header Is Nothing Then
                    Me._header = New BandHeader(Me)
                    ' BR07748
                    AddHandler Me._header.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Return Me._header
            End Get

        End Property

        ''' <summary>
        ''' Reads _header directly, so asking whether to serialize never creates a header.
        ''' </summary>
        Protected Function ShouldSerializeHeader() As Boolean
            Return Me._header IsNot Nothing AndAlso Me._header.ShouldSerialize()

        End Function

        ''' <summary>
        ''' Resets an existing header only; no header is created here.
        ''' </summary>
        Public Sub ResetHeader()
            If Me._header IsNot Nothing Then
                Me._header.Reset()
            End If

        End Sub


#End Region 'Code Serialization Support

        ''' <summary>
        ''' Each of the four selection strategy properties asks the band's override first and falls
        ''' back to the layout when there is no override or the override returns Nothing.
        ''' </summary>
        Private ReadOnly Property ISelectionStrategyProvider_SelectionStrategyCell() As SelectionStrategyBase Implements ISelectionStrategyProvider.SelectionStrategyCell
            Get
                Dim strategy As SelectionStrategyBase = Nothing
                If Me.HasOverride Then
                    strategy = DirectCast(Me.overrideObj, ISelectionStrategyProvider).SelectionStrategyCell
                End If
                If strategy Is Nothing Then
                    strategy = DirectCast(Me._layout, ISelectionStrategyProvider).SelectionStrategyCell
                End If
                Return strategy
            End Get
        End Property

        ''' <summary>
        ''' Same override-then-layout lookup for row selection.
        ''' </summary>
        Private ReadOnly Property ISelectionStrategyProvider_SelectionStrategyRow() As SelectionStrategyBase Implements ISelectionStrategyProvider.SelectionStrategyRow
            Get
                Dim strategy As SelectionStrategyBase = Nothing
                If Me.HasOverride Then
                    strategy = DirectCast(Me.overrideObj, ISelectionStrategyProvider).SelectionStrategyRow
                End If
                If strategy Is Nothing Then
                    strategy = DirectCast(Me._layout, ISelectionStrategyProvider).SelectionStrategyRow
                End If
                Return strategy
            End Get
        End Property


        ''' <summary>
        ''' Same override-then-layout lookup for group-by row selection.
        ''' </summary>
        Private ReadOnly Property ISelectionStrategyProvider_SelectionStrategyGroupByRow() As SelectionStrategyBase Implements ISelectionStrategyProvider.SelectionStrategyGroupByRow
            Get
                Dim strategy As SelectionStrategyBase = Nothing
                If Me.HasOverride Then
                    strategy = DirectCast(Me.overrideObj, ISelectionStrategyProvider).SelectionStrategyGroupByRow
                End If
                If strategy Is Nothing Then
                    strategy = DirectCast(Me._layout, ISelectionStrategyProvider).SelectionStrategyGroupByRow
                End If
                Return strategy
            End Get
        End Property

        ''' <summary>
        ''' Same override-then-layout lookup for column selection.
        ''' </summary>
        Private ReadOnly Property ISelectionStrategyProvider_SelectionStrategyColumn() As SelectionStrategyBase Implements ISelectionStrategyProvider.SelectionStrategyColumn
            Get
                Dim strategy As SelectionStrategyBase = Nothing
                If Me.HasOverride Then
                    strategy = DirectCast(Me.overrideObj, ISelectionStrategyProvider).SelectionStrategyColumn
                End If
                If strategy Is Nothing Then
                    strategy = DirectCast(Me._layout, ISelectionStrategyProvider).SelectionStrategyColumn
                End If
                Return strategy
            End Get
        End Property

        ''' <summary>
        ''' Returns the layout given to the internal constructor; bands built through the public
        ''' constructor have none set here.
        ''' </summary>
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property Layout() As UltraGridLayout
            Get
                Return Me._layout
            End Get
        End Property

#Region "Key Property"

        ''' <summary>
        ''' Key is hidden from designer serialization; changing it on a band in a display, print or
        ''' export layout is refused.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Overrides Property Key() As String
            Get
                Return MyBase.Key
            End Get
            Set(ByVal Value As String)
                ' At runtime, the caller is NOT allowed to set the key (without going throught Add method)
                ' since it can muck up the sorting order of the collection!
                '
                If Not Me.Layout Is Nothing Then
                    ' Renaming throws NotSupportedException for display, print and export layouts;
                    ' with no layout or another kind of layout the key can be set.
                    If Me.Layout.IsDisplayLayout OrElse _
                        Me._layout.IsPrintLayout OrElse _
                        Me._layout.IsExportLayout Then
                        Throw New System.NotSupportedException(SR.GetString("LE_NotSupportedException_3"))
                    End If
                End If

                MyBase.Key = Value
            End Set
        End Property

        ' Override ShouldSerializeKey.
        '
        Public Overrides Function ShouldSerializeKey() As Boolean
            ' The key is never written by code serialization.
            Return False
        End Function

        ' RESET
        '
        Public Overrides Sub ResetKey()
            ' To prevent the key from being changed
            '
        End Sub

#End Region 'Key Property

        ''' <summary>
        ''' Nothing for the root band.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        Browsable(False)> _
        Public ReadOnly Property ParentBand() As UltraGridBand
            Get
                Return Me._parentBand
            End Get
        End Property

        ' UWG1900
        ' Added internal helper property IsRootBand 
        Friend ReadOnly Property IsRootBand() As Boolean
            Get
                ' True only when no parent band is set, including bands built through the public
                ' constructor before a parent is assigned.
                Return Nothing Is Me._parentBand
            End Get
        End Property

        ''' <summary>
        ''' After this call ParentIndex reports the new parent's index instead of the stored
        ''' m_parentIndex.
        ''' </summary>
        Friend Sub SetParentBand(ByVal band As UltraGridBand)
            Me._parentBand = band
        End Sub

        ''' <summary>
        ''' Index of the live parent band when one is set, otherwise the index given to the public
        ''' constructor, or -1 by default.
        ''' </summary>
        Friend ReadOnly Property ParentIndex() As Integer
            Get
                If Not Me._parentBand Is Nothing Then
                    Return Me._parentBand.Index
                Else
                    Return Me.m_parentIndex
                End If
            End Get
        End Property

        ''' <summary>
        ''' When no parent column is stored, it is looked up among the parent band's columns by
        ''' matching the column key to this band's key.
        ''' </summary>
        <Browsable(False), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property ParentColumn() As UltraGridColumn
            Get
                If Me.m_parentColumn Is Nothing AndAlso Not Me._parentBand Is Nothing Then
                    For Each col As UltraGridColumn In Me._parentBand.Columns
                        ' The matched column is kept; if none matches, the field stays Nothing and
                        ' the search repeats on each access.
                        If col.Key = Me.Key Then
                            Me.m_parentColumn = col

                            Exit For
                        End If
                    Next col
                End If

                Return Me.m_parentColumn
            End Get
        End Property

        Private Sub DataSource_BindingsChanged(ByVal sender As Object, ByVal e As CollectionChangeEventArgs)
        End Sub

        ''' <summary>
        ''' Moves listChangedHandler from the previously hooked binding list to the current one when
        ''' the list object has changed; with no current list the handler is only removed.
        ''' </summary>
        Private Sub EnsureProperlyHookedIntoBindingListListChanged()
            Dim bindingList As System.ComponentModel.IBindingList = Me.BindingList

            If Me.lastBindingList IsNot bindingList Then
                If Nothing IsNot Me.lastBindingList Then
                    RemoveHandler Me.lastBindingList.ListChanged, Me.listChangedHandler
                End If

                If Nothing IsNot bindingList Then
                    AddHandler bindingList.ListChanged, Me.listChangedHandler
                End If
            End If

            ' Stored even when unchanged, so a Nothing list also clears the old reference after
            ' its handler is removed.
            Me.lastBindingList = bindingList
        End Sub

        ' BR07080
        ' 
        Private Sub UnHookFromBindingList()
            ' Detaches ListChanged from the last hooked list and forgets it; safe to call when
            ' nothing is hooked.
            If Not Me.lastBindingList Is Nothing Then
                RemoveHandler Me.lastBindingList.ListChanged, Me.listChangedHandler
            End If
            Me.lastBindingList = Nothing
        End Sub

        ''' <summary>
        ''' Reacts to an item change from the currency manager: rehooks ListChanged, then either
        ''' marks the rows for rebuilding when the list object or row count has changed, or
        ''' refreshes the single row for the changed list index.
        ''' </summary>
        Private Sub DataSource_ItemChanged(ByVal sender As Object, ByVal ea As System.Windows.Forms.ItemChangedEventArgs)
            Me.EnsureProperlyHookedIntoBindingListListChanged()

            Dim debug As Boolean = Infragistics.Win.UltraWinGrid.UltraGridBand.binding_debug

            If debug Then
                Dim band As UltraGridBand = Me.ParentBand
            End If

            ' Row Layout Functionality
            ' If the rows collection for the current row (in the parent band) hasn't been
            ' created yet then don't bother doing anything since we will create a new rows
            ' collection then.
            '
            If Not Me.IsCurrentRowRowsCollectionCreated() Then
                ' Returns while the parent's current row has not yet created this band's rows,
                ' since those rows will be built fresh when created.
                Return
            End If

            ' When the list is not an IBindingList, summaries are refreshed on every item change.
            If Not Me.IsBoundToIBindingList Then
                Me.InternalRefreshSummaries()
            End If

            ' A child band reacts only in a multi-band view; in a single-band view it exits.
            If Not Me._parentBand Is Nothing AndAlso Not Me._layout.ViewStyleImpl.IsMultiBandDisplay Then
                Exit Sub
            End If

            If Me.HiddenResolved Then
                Exit Sub
            End If

            ' Rows under the current parent row, fetched without expanding the parent and without
            ' syncing rows.
            Dim rows As RowsCollection = Me.GetCurrentParentRows(False, True)

            ' A different list object means the data source was replaced: the root band dirties
            ' its rows, the grid element and the combo area and stops; a child band marks its
            ' rows' data list dirty and continues.
            If Not Me.List Is Me.lastBoundList Then
                Me.lastBoundList = Me.List

                If Nothing Is Me.ParentBand Then

                    If Not rows Is Nothing AndAlso Not Me.Layout Is Nothing Then
                        rows.DirtyRows()

                        ' Dirty the grid element and the combo area.
                        '
                        If Not Me.Layout Is Nothing Then
                            Me.Layout.DirtyGridElement()
                            Me.Layout.DirtyComboArea()
                        End If

                        Return
                    End If

                Else

                    If Not rows Is Nothing Then
                        rows.DirtyDataList()
                    End If

                End If
            End If

            ' UWG1976
            ' If the position is negative and the ea.Index is negative as well then
            ' we also need to refresh the rows. Otherwise we end up not clearing the rows.
            '
            If Not Me.BindingManager Is Nothing AndAlso Not rows Is Nothing _
            AndAlso Not rows.IsRowsDirty _
            AndAlso (Me.BindingManager.Count <> rows.ActualRowsCount OrElse _
                (ea.Index < 0 AndAlso Me.BindingManager.Position < 0)) Then

                ' Reached when the binding manager count differs from the rows count, or when both
                ' the item index and position are negative. If the band hooks into the list and
                ' both counts are nonzero, nothing is dirtied here; otherwise the rows are
                ' dirtied.
                If Me.HookIntoList AndAlso Me.BindingManager.Count <> 0 AndAlso _
                    rows.ActualRowsCount <> 0 Then
                ElseIf Not rows.ParentRow Is Nothing AndAlso Not rows.ParentRow.Expanded Then

                    rows.DirtyRows()

                Else

                    rows.DirtyRows()

                End If

            ElseIf Not rows Is Nothing AndAlso ea.Index >= 0 _
             AndAlso Not Me.Layout.Grid.RowSynchronizationSuspended _
             AndAlso ea.Index < rows.ActualRowsCount Then

                ' Otherwise one item changed: its row notifies the calc manager, fires
                ' InitializeRow and, unless the list is an UltraDataSource rows collection, is
                ' invalidated in all regions.
                Dim row As UltraGridRow = rows.GetRowWithListIndex(ea.Index)

                If Not row Is Nothing Then
                    ' UWG2133
                    ' 
                    row.ParentCollection.NotifyCalcManager_ValueChanged(row)

                    row.FireInitializeRow()

                    ' TFS3441
                    If Not TypeOf Me.lastBoundList Is Infragistics.Win.UltraWinDataSource.IUltraDataRowsCollection Then
                        row.InvalidateItemAllRegions()
                    End If
                End If
            End If

            If Not Me._layout Is Nothing Then

                ' For a combo, the drop-down's child elements are dirtied as well.
                Dim combo As UltraCombo = TryCast(Me._layout.Grid, UltraCombo)

                If Not combo Is Nothing Then
                    ' Dirty the drop down as well
                    '
                    combo.UIElement.DirtyChildElements()
                End If

            End If
        End Sub

        ''' <summary>
        ''' True for the root band; for a child band, true only when every ancestor passes and the
        ''' parent band's current row has already created this band's child rows.
        ''' </summary>
        Private Function IsCurrentRowRowsCollectionCreated() As Boolean
            If Not Me.ParentBand Is Nothing Then
                If Not Me.ParentBand.IsCurrentRowRowsCollectionCreated() Then
                    Return False
                End If

                Dim currentRow As UltraGridRow = Me.ParentBand.GetCurrentRow(False, True)

                If Not currentRow Is Nothing AndAlso currentRow.HaveChildRowsBeenCreated(Me) Then
                    Return True
                End If

                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Repaints the current row when the currency manager's current item changes, under the
        ''' same guards as the other binding handlers.
        ''' </summary>
        Private Sub DataSource_CurrentChanged(ByVal sender As Object, ByVal ea As EventArgs)
            Dim debug As Boolean = Infragistics.Win.UltraWinGrid.UltraGridBand.binding_debug

            ' Lists from UltraDataSource rows collections are skipped entirely.
            If TypeOf Me.lastBoundList Is Infragistics.Win.UltraWinDataSource.IUltraDataRowsCollection Then
                Exit Sub
            End If

            ' Row Layout Functionality
            ' If the rows collection for the current row (in the parent band) hasn't been
            ' created yet then don't bother doing anything since we will create a new rows
            ' collection then.
            '
            If Not Me.IsCurrentRowRowsCollectionCreated() Then Exit Sub

            ' The layout can ask bands to ignore data source position changes; both this handler
            ' and PositionChanged honor it.
            If Me.Layout.IgnoreDataSourePositionChange Then Exit Sub

            If Not Me._parentBand Is Nothing AndAlso Not Me._layout.ViewStyleImpl.IsMultiBandDisplay Then
                Exit Sub
            End If

            If Me.HiddenResolved Then
                Exit Sub
            End If

            Dim rows As RowsCollection = Me.GetCurrentParentRows(False, True)

            ' If unexpanded parent then don't do anything.
            '
            If Not rows Is Nothing AndAlso Not rows.ParentRow Is Nothing AndAlso _
                Not rows.ParentRow.Expanded Then
                Exit Sub
            End If

            ' Looked up without expanding and without syncing rows, so the event only repaints an
            ' existing row.
            Dim currentRow As UltraGridRow = Me.GetCurrentRow(False, True)

            If Not currentRow Is Nothing Then

                currentRow.InvalidateItemAllRegions()

            End If
        End Sub

        ''' <summary>
        ''' Reacts to a currency position change: ends the add-row state of a row left behind,
        ''' dirties rows on a count mismatch, and can move the grid's active row to the new current
        ''' row.
        ''' </summary>
        Private Sub DataSource_PositionChanged(ByVal sender As Object, ByVal ea As EventArgs)
            Dim debug As Boolean = Infragistics.Win.UltraWinGrid.UltraGridBand.binding_debug

            If debug Then
                Dim band As UltraGridBand = Me.ParentBand
            End If

            ' BR05842
            ' When the position moves away from the last added row, it is no longer
            ' an add row.
            ' 
            If Me.lastAddedRow IsNot Nothing AndAlso Me.lastAddedRow.ListIndex <> Me.BindingManager.Position Then
                ' For example, a row added at list index 5 stops being the add row once the
                ' position becomes 4; this runs before the other guards, so it happens even when
                ' the rest is skipped.
                Me.lastAddedRow.InternalSetIsAddRow(False)
                Me.lastAddedRow = Nothing
            End If

            ' Row Layout Functionality
            ' If the rows collection for the current row (in the parent band) hasn't been
            ' created yet then don't bother doing anything since we will create a new rows
            ' collection then.
            '
            If Not Me.IsCurrentRowRowsCollectionCreated() Then
                Return
            End If

            If Me.Layout.IgnoreDataSourePositionChange Then Exit Sub

            If Not Me._parentBand Is Nothing AndAlso Not Me._layout.ViewStyleImpl.IsMultiBandDisplay Then
                Exit Sub
            End If

            If Me.HiddenResolved Then
                Exit Sub
            End If

            Dim rows As RowsCollection = Me.GetCurrentParentRows(False, True)

            ' A count mismatch dirties the rows only when the band is not hooking into the list.
            If Not Me.BindingManager Is Nothing AndAlso Not rows Is Nothing AndAlso Not rows.IsRowsDirty _
             AndAlso Me.BindingManager.Count <> rows.ActualRowsCount Then

                ' if we're not hooking into the list and we don't
                '	 have a correct copy of the list then refresh our list
                '
                If Not Me.HookIntoList Then
                    If Not rows.ParentRow Is Nothing AndAlso Not rows.ParentRow.Expanded Then

                        rows.DirtyRows()

                    Else

                        rows.DirtyRows()

                    End If

                End If

                ' The grid is repainted whenever the counts differ, even when HookIntoList leaves
                ' the rows as they are.
                Me._layout.Grid.Invalidate()
            End If

            ' When the data source changes its position, make sure the active row in the
            ' grid changes to reflect the position of the data source if the control
            ' is syncronizing with the data source currency
            '
            Dim grid As UltraGrid = TryCast(Me.Layout.Grid, UltraGrid)

            ' With SyncWithCurrencyManager on, a valid position and rows that are not dirty, the
            ' current row becomes the grid's TempActiveRow.
            If Not grid Is Nothing Then
                If grid.SyncWithCurrencyManager Then
                    If Not Me.BindingManager Is Nothing AndAlso Me.BindingManager.Position >= 0 AndAlso _
                        (rows Is Nothing OrElse Not rows.IsRowsDirty) Then

                        ' While row synchronization is suspended, the current row is looked up
                        ' without syncing rows.
                        Dim currentRow As UltraGridRow = If(Me.Layout.Grid.RowSynchronizationSuspended, Me.GetCurrentRow(False, True), _
                            Me.GetCurrentRow(False))
                        If currentRow IsNot Nothing Then
                            Me.Layout.Grid.TempActiveRow = currentRow
                        End If
                    End If
                End If
            End If

            ' Row Layout Functionality
            ' 
            If TypeOf Me.Layout.Grid Is UltraCombo Then
                ' A combo keeps its selected row in step with the currency manager.
                DirectCast(Me.Layout.Grid, UltraCombo).SyncSelectedRowWithCurrencyManager(True)
            End If
        End Sub

        ' Gets the current row.
        '
        Friend Function GetCurrentRow(ByVal ensureExpanded As Boolean) As UltraGridRow
            ' Looks up the current row with row synchronization allowed.
            Return Me.GetCurrentRow(ensureExpanded, False)
        End Function

        ' BR24112
        ' Added GetCurrentRow overload that takes dontSyncRows.
        ' 
        ' ------------------------------------------------------------------------------------
        Friend Function GetCurrentRow(ByVal ensureExpanded As Boolean, ByVal dontSyncRows As Boolean) As UltraGridRow
            ' Returns the row at the binding manager's position; Nothing when no binding manager
            ' is set, when the position is past the rows, or when a needed parent row is missing
            ' or stays collapsed.
            If Me.m_bindingManager Is Nothing Then
                Return Nothing
            End If

            Dim count As Integer
            If Me._parentBand Is Nothing Then
                ' dontSyncRows selects the counts and lookups that skip row synchronization; with
                ' 5 root rows, position 2 returns the row with list index 2 and position 5 returns
                ' Nothing.
                count = If(dontSyncRows, Me._layout.Rows.ActualRowsCount_NoSync, Me._layout.Rows.ActualRowsCount)
                If Me.m_bindingManager.Position < count Then
                    Return Me._layout.Rows.GetRowWithListIndex(Me.m_bindingManager.Position, dontSyncRows)
                Else
                    Return Nothing
                End If
            Else
                ' A child band's current row lies under the parent band's current row, found
                ' recursively up to the root.
                Dim parentRow As UltraGridRow = Me._parentBand.GetCurrentRow(ensureExpanded, dontSyncRows)

                If Not parentRow Is Nothing Then
                    If ensureExpanded AndAlso Not parentRow.Expanded Then
                        ' Setting Expanded may not take effect, so it is read back and Nothing is
                        ' returned if the parent stays collapsed.
                        parentRow.Expanded = True

                        If Not parentRow.Expanded Then Return Nothing
                    End If

                    Dim parentRowChildBand As UltraGridChildBand = parentRow.ChildBands(Me)

                    ' -----------------------------------------------------------------
                    If Not parentRowChildBand Is Nothing AndAlso Me.m_bindingManager.Position >= 0 Then
                        ' The position is checked against the child rows under the parent's
                        ' current row, so it is read as an index into that child list; a negative
                        ' position returns Nothing.
                        count = If(dontSyncRows, parentRowChildBand.TopLevelRows.ActualRowsCount_NoSync, parentRowChildBand.TopLevelRows.ActualRowsCount)
                        If Me.m_bindingManager.Position < count Then
                            Return parentRowChildBand.TopLevelRows.GetRowWithListIndex(Me.m_bindingManager.Position, dontSyncRows)
                        End If
                    End If
                    ' -----------------------------------------------------------------
                End If
            End If


            Return Nothing
        End Function


        ''' <summary>
        ''' Detaches the band from its binding manager: currency events, the bindings collection
        ''' event and the binding list's ListChanged are removed, and the manager is cleared;
        ''' nothing happens when no manager is set.
        ''' </summary>
        Friend Sub UnWireDataSource()

            If Not Me.m_bindingManager Is Nothing Then
                Dim debug As Boolean = Infragistics.Win.UltraWinGrid.UltraGridBand.binding_debug

                Dim currencyManager As System.Windows.Forms.CurrencyManager = _
                    TryCast(Me.BindingManager, System.Windows.Forms.CurrencyManager)

                RemoveHandler currencyManager.CurrentChanged, Me.currentChangedHandler
                RemoveHandler currencyManager.PositionChanged, Me.positionChangedHandler
                RemoveHandler currencyManager.ItemChanged, Me.itemChangedHandler

                RemoveHandler Me.m_bindingManager.Bindings.CollectionChanged, Me.bindingsChangedHandler

                ' BR07080
                ' 
                Me.UnHookFromBindingList()

                ' Clearing lastBoundList makes the next ItemChanged treat the list as newly bound.
                Me.m_bindingManager = Nothing
                Me.lastBoundList = Nothing
            End If

        End Sub

    End Class

#End Region 'UltraGridBand

End Namespace

#End Region 'UltraGridBand class
