Imports Infragistics.Shared
Imports Infragistics.Win
Imports System.ComponentModel
Imports System.Runtime.Serialization

Namespace Infragistics.Win.UltraWinGrid

    ''' <summary>
    ''' UltraGridBand.
    ''' </summary>
    Partial Public Class UltraGridBand
        Inherits KeyedSubObjectBase
        Implements ISelectionStrategyProvider, ISerializable

#Region "Member Variables"

        Private _layout As UltraGridLayout

        Private _addButtonToolTipText As String
        Private _autoPreviewField As String
        Private _autoPreviewEnabled As Boolean
        Private _autoPreviewMaxLines As Integer
        Private _colHeaderLines As Integer
        Friend _columns As ColumnsCollection
        Private _groups As GroupsCollection
        Private _cardSettings As UltraGridCardSettings
        Private _addButtonCaption As String
        Private _cardView As Boolean
        Private _autoPreviewIndentation As Integer
        Private _sortedColumns As SortedColumnsCollection

        Friend ReadOnly Property HasColumnsBeenAllocated As Boolean
            Get
                ' The field is tested directly, so this check has no side effect on the
                ' collection.
                Return Me._columns IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Returns true if any of the properties have been set
        ''' so we can cut down on the item in the jumptab
        ''' </summary>
        Protected Function ShouldSerializeColumns() As Boolean
            If Me._columns IsNot Nothing Then
                ' When the layout asks to always serialize bands and columns, any non-empty
                ' collection is written. An empty collection never is.
                If Me._columns.Count > 0 AndAlso Me.Layout IsNot Nothing AndAlso Me.Layout.AlwaysSerializeBandsAndColumns Then
                    Return True
                End If

                ' Otherwise the collection is written only if at least one column has something to
                ' serialize.
                For Each column As UltraGridColumn In Me._columns
                    If column.ShouldSerialize() Then
                        Return True
                    End If
                Next
            End If

            Return False
        End Function

        ''' <summary>
        ''' Call this method to reset the Columns collection property 
        ''' </summary>
        Public Sub ResetColumns()
            If Me._columns IsNot Nothing Then
                ' Unbound columns are removed first, so only bound columns are reset in the loop.
                Me._columns.ClearUnbound()
                For Each column As UltraGridColumn In Me._columns
                    column.Reset()

                    ' Headers are only touched when already allocated, so resetting does not
                    ' create them. Resetting a visible position marks the ordered column list for
                    ' rebuild.
                    If column.IsHeaderAllocated Then
                        column.Header.InternalResetVisiblePos()
                        Me.orderedColumnsDirty = True
                    End If
                Next
            End If
        End Sub

#End Region

#Region "Groups"

        ''' <summary>
        ''' Columns that you categorize in column groups and list under each group heading.
        ''' </summary>
        <LocalizedDescription("LD_UltraGridBand_P_Groups")>
        <LocalizedCategory("LC_Collection")>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
        Public ReadOnly Property Groups As GroupsCollection
            Get
                ' The collection is created and hooked on first read only. ShouldSerializeGroups
                ' tests the field directly so that checking it never creates the collection.
                If Me._groups Is Nothing Then
                    Me._groups = New GroupsCollection(Me)
                    AddHandler Me._groups.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Return Me._groups
            End Get
        End Property

        ''' <summary>
        ''' Returns true if any of the properties have been set
        ''' so we can cut down on the item in the jumptab
        ''' </summary>
        Protected Function ShouldSerializeGroups() As Boolean
            Return Me._groups IsNot Nothing AndAlso
                Me._groups.Count > 0
        End Function

        ''' <summary>
        ''' Returns whether the sorted columns collection should be serialized.
        ''' </summary>
        ''' <returns></returns>
        Protected Function ShouldSerializeSortedColumns() As Boolean
            ' Serialize the HasSerializedColumnIDs flag as well so when the grid
            ' that's serialized and then re-deserialized, the designer code treats
            ' it any grid set up through the designer so it doesn't auto-add the 
            ' columns to the group by if all of them are hidden.	
            '
            Return Me._sortedColumns IsNot Nothing AndAlso (Me._sortedColumns.Count > 0 OrElse Me._sortedColumns.HasSerializedColumnIDs)
        End Function

        ''' <summary>
        ''' Call this method to reset the Groups collection property 
        ''' </summary>
        Public Sub ResetGroups()
            If Me._groups IsNot Nothing Then
                Me._groups.Clear()
            End If
        End Sub

#End Region

#Region "Override"

        ''' <summary>
        ''' Override object for overriding Default Settings.
        ''' </summary>
        <LocalizedDescription("LD_UltraGridBand_P_Override")>
        <LocalizedCategory("LC_Behavior")>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
        Public Property Override As UltraGridOverride
            Get
                If Me.overrideObj Is Nothing Then
                    Me.overrideObj = New UltraGridOverride(Me._layout)
                    AddHandler Me.overrideObj.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Return Me.overrideObj
            End Get
            Set(value As UltraGridOverride)
                ' Assigning the same instance does nothing. The old override is unhooked before
                ' the new one is hooked, so a replaced override no longer forwards its changes to
                ' this band.
                If value IsNot Me.overrideObj Then
                    If Me.overrideObj IsNot Nothing Then
                        RemoveHandler Me.overrideObj.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    Me.overrideObj = value

                    ' Nothing may be assigned. The getter then creates a fresh override on the
                    ' next read.
                    If Me.overrideObj IsNot Nothing Then
                        AddHandler Me.overrideObj.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    Me.NotifyPropChange(PropertyIds.Override, Nothing)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns true if a non-empty override object exists.
        ''' </summary>
        <Browsable(False)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property HasOverride As Boolean
            Get
                ' This is true as soon as the object exists, even if no value on it is set.
                ' ShouldSerializeOverride adds the content check.
                Return Me.overrideObj IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Returns true if a non-empty card settings object exists.
        ''' </summary>
        <Browsable(False)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property HasCardSettings As Boolean
            Get
                Return Me._cardSettings IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Returns true if any of the properties have been set
        ''' so we can cut down on the item in the jumptab
        ''' </summary>
        Protected Function ShouldSerializeOverride() As Boolean
            Return Me.HasOverride AndAlso Me.overrideObj.ShouldSerialize()
        End Function

        ''' <summary>
        ''' Call this method to reset the Override property 
        ''' </summary>
        Public Sub ResetOverride()
            ' Reset keeps the override object, so HasOverride stays True afterwards.
            If Me.HasOverride Then
                Me.overrideObj.Reset()
            End If
        End Sub

#End Region

#Region "CardSettings"

        ''' <summary>
        ''' The properties of the cardarea of the parent band. 
        ''' </summary>
        ''' <remarks>
        ''' <b>CardSettings</b> can be used to modify the appearance and behavior of the 
        ''' cardarea element associated with the parent band. Note that <b>CardSettings</b> represents
        ''' the band level card defaults.
        ''' </remarks>
        <LocalizedDescription("LD_UltraGridBand_P_CardSettings")>
        <LocalizedCategory("LC_Behavior")>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
        Public ReadOnly Property CardSettings As UltraGridCardSettings
            Get
                If Me._cardSettings Is Nothing Then
                    Me._cardSettings = New UltraGridCardSettings(Me)
                    AddHandler Me._cardSettings.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Return Me._cardSettings
            End Get
        End Property

        ' When in card view and card scrollbars are off, we don't need to 
        ' reserve any space for horizontal scrollbar because grid's card headers 
        ' in the cardarea will be hidden. However in the prior case we would 
        ' reserve space. This would result in alternate header visibility for
        ' each of the band. The ones from the bands that are configured not to
        ' show card scrollbars will not show the cards horizontal scrollbars and 
        ' the cards from other bands will show the card horizontal scrollbar.
        ' 
#Region "CardAreaHorizontalScrollbarHeightResolved"

        Friend ReadOnly Property CardScrollbarsResolved As CardScrollbars
            Get
                ' With no card settings object, Horizontal is assumed without creating one.
                If Me._cardSettings Is Nothing Then
                    Return CardScrollbars.Horizontal
                End If

                Return Me._cardSettings.CardScrollbars
            End Get
        End Property

        Friend ReadOnly Property CardAreaHorizontalScrollbarHeightResolved As Integer
            Get
                ' Do not reserve any space for horizontal scrollbar if the grid is not going
                ' to be show in card view. Not doing this will result in inconsistent row
                ' heights for the normal/group-by rows in the band. The rows in the bands
                ' that will not show card view will not show card header captions because
                ' the cards will not be shown and the rows in other bands that will show
                ' card views will show the card header captions. So only reserve the space
                ' for those bands that are going to be showing cards.
                ' 
                If Not Me.CardView OrElse CardScrollbars.Horizontal <> Me.CardScrollbarsResolved Then
                    Return 0
                End If

                ' The height follows the system's horizontal scrollbar height.
                Return System.Windows.Forms.SystemInformation.HorizontalScrollBarHeight
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Returns true if any of the properties have been set
        ''' so we can cut down on the item in the jumptab
        ''' </summary>
        Protected Function ShouldSerializeCardSettings() As Boolean
            Return Me.HasCardSettings AndAlso
                Me._cardSettings.ShouldSerialize()
        End Function

        ''' <summary>
        ''' Call this method to reset the CardSettings property 
        ''' </summary>
        Public Sub ResetCardSettings()
            ' Reset keeps the card settings object, so HasCardSettings stays True afterwards.
            If Me.HasCardSettings Then
                Me._cardSettings.Reset()
            End If
        End Sub

#End Region

#Region "Resolved Properties"

        Friend ReadOnly Property AddButtonCaptionResolved As String
            Get
                ' AddButtonCaption already falls back to the Key when unset. An explicitly empty
                ' caption comes back as an empty string and fails the length test, which lets the
                ' Key check below apply.
                Dim text As String = Me.AddButtonCaption

                If text IsNot Nothing AndAlso text.Length > 0 Then
                    Return text
                End If

                If Me.Key IsNot Nothing AndAlso Me.Key.Length > 0 Then
                    Return Me.Key
                End If

                ' In case where an empty row was sorted through getting sorted indexes event
                ' from virtual binding, the added row may not be visible but this method 
                ' occurs after the sort so OrderedHeaders may not contain any visible headers.
                '
                Dim firstVisibleHeader As HeaderBase = Me.OrderedHeaders.FirstVisibleHeader
                ' If no header is visible, the caption is empty rather than Nothing.
                If firstVisibleHeader IsNot Nothing Then
                    Return firstVisibleHeader.Caption
                End If

                Return String.Empty
            End Get
        End Property

        Friend ReadOnly Property HasAlternateAppearances As Boolean
            Get
                ' Either the band or the layout override enables alternate row appearances. The
                ' layout's override is read directly, so _layout must be set.
                If (Me.overrideObj IsNot Nothing AndAlso Me.overrideObj.HasRowAlternateAppearance) OrElse
                    (Me._layout.HasOverride AndAlso Me._layout.Override.HasRowAlternateAppearance) Then
                    Return True
                End If

                Return False
            End Get
        End Property

        Friend ReadOnly Property AllowAddNewResolved As AllowAddNew
            Get
                ' This runs before the override check, so an override cannot enable adding rows
                ' when there is no binding manager or the grid is not an UltraGrid.
                If Me.m_bindingManager Is Nothing OrElse Not TypeOf Me.Layout.Grid Is UltraGrid Then
                    Return AllowAddNew.No
                End If

                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeAllowAddNew() Then
                    Return Me.overrideObj.AllowAddNew
                End If

                Return Me._layout.AllowAddNewDefault
            End Get
        End Property

        Friend ReadOnly Property AddNewBoxButtonEnabledResolved As Boolean
            Get
                If AllowAddNew.No = Me.AllowAddNewResolved Then
                    Return False
                End If

                ' If we've got descendant bands sorted by, then we cant add new rows from the parent band.
                ' We do want to show add rows when data sorted by group by columns as it won't 
                ' neccessarily interfere with the group in which the add row is placed.
                '
                If Me.AnyDescendantBandHasGroupByColumns() Then
                    Return False
                End If

                ' With no layout or grid, or in design mode, the button is enabled. The active-row
                ' checks and the row-count limit below are then skipped.
                If Me.Layout Is Nothing OrElse Me.Layout.Grid Is Nothing OrElse Me.Layout.Grid.DesignMode Then
                    Return True
                End If

                If Me.ParentBand Is Nothing Then
                    ' When related rowlayout columns are added, we need to show add rows
                    ' in the related row layout cells so we don't return false in such case.
                    ' 
                    If Me.HasGroupBySortColumns Then
                        Dim activeRow As UltraGridRow = Me.Layout.ActiveRow
                        If activeRow Is Nothing Then
                            Return False
                        End If

                        If Me Is activeRow.Band AndAlso TypeOf activeRow Is UltraGridGroupByRow Then
                            Dim groupByRow As UltraGridGroupByRow = DirectCast(activeRow, UltraGridGroupByRow)

                            ' Don't complicate things for the user by showing add rows for
                            ' last group by level if the add row in first level of normal
                            ' rows won't show in the same group as the last level add row.
                            ' 
                            If Me.SortedColumns.LastGroupByColIndex <> Me.SortedColumns.IndexOf(groupByRow.Column.Key) Then
                                Return False
                            End If
                        End If
                    End If
                Else
                    ' A child band needs an active row to decide where its add row belongs. With
                    ' no active row the button is disabled.
                    Dim activeRow As UltraGridRow = Me.Layout.ActiveRow
                    If activeRow Is Nothing Then
                        Return False
                    End If

                    ' The active row must be in this band, in its parent band, in a descendant
                    ' band, or in a band sharing the same parent. Otherwise the add row would not
                    ' relate to the current position.
                    If Not activeRow.Band.IsDescendantOfBand(Me) _
                        AndAlso Me.ParentBand IsNot activeRow.Band _
                        AndAlso Me IsNot activeRow.Band _
                        AndAlso Me.ParentBand IsNot activeRow.Band.ParentBand Then
                        Return False
                    End If

                    ' A group-by row active in a parent band that groups its rows gives no single
                    ' parent row for a new child row.
                    If Me.ParentBand Is activeRow.Band AndAlso Me.ParentBand.HasGroupBySortColumns AndAlso TypeOf activeRow Is UltraGridGroupByRow Then
                        Return False
                    End If

                    If Me Is activeRow.Band AndAlso Me.HasSortedColumns AndAlso TypeOf activeRow Is UltraGridGroupByRow Then
                        Dim groupByRow As UltraGridGroupByRow = DirectCast(activeRow, UltraGridGroupByRow)

                        ' Don't complicate things for the user by showing add rows for
                        ' last group by level if the add row in first level of normal
                        ' rows won't show in the same group as the last level add row.
                        ' 
                        If Me.SortedColumns.LastGroupByColIndex <> Me.SortedColumns.IndexOf(groupByRow.Column.Key) Then
                            Return False
                        End If
                    End If
                End If

                ' Check to see if the rows collection is full.
                ' If the rows collection is full then there is no reason to show
                ' the add rows as the user won't be able to scroll to them
                ' anyways.
                '
                Dim rows As RowsCollection = Me.GetCurrentParentRows(True)
                If rows IsNot Nothing AndAlso Not rows.ContainsLessThanMaxRows Then
                    Return False
                End If

                Return True
            End Get
        End Property

        Private Function AnyDescendantBandHasGroupByColumns() As Boolean
            For Each band As UltraGridBand In Me.Layout.Bands
                If band IsNot Me AndAlso band.IsDescendantOfBand(Me) AndAlso band.HasGroupBySortColumns Then
                    Return True
                End If
            Next

            Return False
        End Function

        Friend ReadOnly Property AllowColMovingResolved As AllowColMoving
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeAllowColMoving() Then
                    Return Me.overrideObj.AllowColMoving
                End If

                ' Under row layout the band override, checked above, still wins. After it only the
                ' layout-level override counts; the layout's AllowColMovingDefault is ignored and
                ' the fallback is NotAllowed.
                If Me.UseRowLayoutResolved Then
                    ' Check the layout level override.
                    '
                    If Me._layout.HasOverride AndAlso Me._layout.Override.ShouldSerializeAllowColMoving() Then
                        Return Me._layout.Override.AllowColMoving
                    End If

                    Return AllowColMoving.NotAllowed
                End If

                Return Me._layout.AllowColMovingDefault
            End Get
        End Property

        Friend ReadOnly Property AllowColSizingResolved As AllowColSizing
            Get
                Dim tempAllowColSizing As AllowColSizing

                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeAllowColSizing() Then
                    tempAllowColSizing = Me.overrideObj.AllowColSizing
                Else
                    tempAllowColSizing = Me._layout.AllowColSizingDefault
                End If

                ' We should keep the value that we specified so that we can migrate it if necessary,
                ' but we should keep the behavior the same
                If tempAllowColSizing = AllowColSizing.Synchronized OrElse tempAllowColSizing = AllowColSizing.None Then
                    ' If in CardView or AutoFitAllColumns is set, get the resolved member of the layout
                    ' so that we get the layouts version if bands version is set to None (or if the layouts version
                    ' is Synchronized when the bands version is None
                    '
                    If Me._cardView OrElse Me._layout.AutoFitAllColumns OrElse Me.UseRowLayoutResolved Then
                        ' Synchronized and None are promoted to Free, but only for resolution. The
                        ' stored override or layout value is left untouched.
                        tempAllowColSizing = AllowColSizing.Free
                    End If
                End If

                Return tempAllowColSizing
            End Get
        End Property

        Friend ReadOnly Property AllowColSwappingResolved As AllowColSwapping
            Get
                ' Column swapping and moving don't apply to row-layout.
                '
                If Me.UseRowLayoutResolved Then
                    Return AllowColSwapping.NotAllowed
                End If

                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeAllowColSwapping() Then
                    Return Me.overrideObj.AllowColSwapping
                End If

                Return Me._layout.AllowColSwappingDefault
            End Get
        End Property

        Friend ReadOnly Property AllowDeleteResolved As DefaultableBoolean
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeAllowDelete() Then
                    Return Me.overrideObj.AllowDelete
                End If

                Return Me._layout.AllowDeleteDefault
            End Get
        End Property

        Friend ReadOnly Property AllowGroupMovingResolved As AllowGroupMoving
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeAllowGroupMoving() Then
                    Return Me.overrideObj.AllowGroupMoving
                End If

                Return Me._layout.AllowGroupMovingDefault
            End Get
        End Property

        Friend ReadOnly Property AllowGroupSwappingResolved As AllowGroupSwapping
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeAllowGroupSwapping() Then
                    Return Me.overrideObj.AllowGroupSwapping
                End If

                Return Me._layout.AllowGroupSwappingDefault
            End Get
        End Property

        Friend ReadOnly Property AllowGroupByResolved As DefaultableBoolean
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeAllowGroupBy() Then
                    Return Me.overrideObj.AllowGroupBy
                End If

                Return Me._layout.AllowGroupByDefault
            End Get
        End Property

        Friend ReadOnly Property GroupByColumnsHiddenResolved As DefaultableBoolean
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeGroupByColumnsHidden() Then
                    Return Me.overrideObj.GroupByColumnsHidden
                End If

                Return Me._layout.GetGroupByColumnsHiddenDefault(Me)
            End Get
        End Property

        Friend ReadOnly Property GroupByRowPaddingResolved As Integer
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeGroupByRowPadding() Then
                    Return Me.overrideObj.GroupByRowPadding
                End If

                Return Me._layout.GroupByRowPaddingDefault
            End Get
        End Property

        ''' <summary>
        ''' Clears the group-by and sort columns.
        ''' </summary>
        ''' <seealso cref="SortedColumnsCollection.Clear(Boolean)"/>
        ''' <seealso cref="SortedColumnsCollection"/>
        Public Sub ClearGroupByColumns()
            ' Nothing is done when HasSortedColumns is False.
            If Me.HasSortedColumns Then
                Me.SortedColumns.ClearGroupByColumns()
            End If
        End Sub

        Friend ReadOnly Property GroupByRowDescriptionMaskResolved As String
            Get
                If Me.HasOverride AndAlso Me.Override.ShouldSerializeGroupByRowDescriptionMask() Then
                    Return Me.Override.GroupByRowDescriptionMask
                End If

                Return Me.Layout.GroupByRowDescriptionMaskDefault
            End Get
        End Property

        Friend ReadOnly Property AllowUpdateResolved As DefaultableBoolean
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeAllowUpdate() Then
                    Return Me.overrideObj.AllowUpdate
                End If

                Return Me._layout.AllowUpdateDefault
            End Get
        End Property

        Friend ReadOnly Property BorderStyleRowResolved As UIElementBorderStyle
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeBorderStyleRow() Then
                    Return Me.overrideObj.BorderStyleRow
                End If

                Return Me._layout.BorderStyleRowDefault
            End Get
        End Property

        Friend Function GetBorderStyleSummaryFooterResolved(context As SummaryDisplayAreaContext) As UIElementBorderStyle
            ' When in group by rows, draw the summary footers without borders so
            ' that it's more lean on screen real estate.
            ' 
            If context IsNot Nothing AndAlso context.IsGroupByRowSummaries Then
                Return UIElementBorderStyle.None
            End If

            If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeBorderStyleSummaryFooter() Then
                Return Me.overrideObj.BorderStyleSummaryFooter
            End If

            Return Me._layout.BorderStyleSummaryFooterDefault
        End Function

        Friend ReadOnly Property BorderStyleSummaryValueResolved As UIElementBorderStyle
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeBorderStyleSummaryValue() Then
                    Return Me.overrideObj.BorderStyleSummaryValue
                End If

                Return Me._layout.BorderStyleSummaryValueDefault
            End Get
        End Property

        Friend ReadOnly Property BorderStyleSummaryFooterCaptionResolved As UIElementBorderStyle
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeBorderStyleSummaryFooterCaption() Then
                    Return Me.overrideObj.BorderStyleSummaryFooterCaption
                End If

                Return Me._layout.BorderStyleSummaryFooterCaptionDefault
            End Get
        End Property

        Friend ReadOnly Property BorderStyleCellResolved As UIElementBorderStyle
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeBorderStyleCell() Then
                    Return Me.overrideObj.BorderStyleCell
                End If

                Return Me._layout.GetBorderStyleCellDefault(Me)
            End Get
        End Property

        Friend ReadOnly Property BorderStyleCardAreaResolved As UIElementBorderStyle
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeBorderStyleCardArea() Then
                    Return Me.overrideObj.BorderStyleCardArea
                End If

                Return Me._layout.BorderStyleCardAreaDefault
            End Get
        End Property

        Friend ReadOnly Property BorderStyleHeaderResolved As UIElementBorderStyle
            Get
                ' The order is: band override, layout override, row layout with headers inside the
                ' rows (Solid), card view (None), then the layout default. Moving the card view
                ' test earlier would drop the Solid border for row-layout bands in card view.
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeBorderStyleHeader() Then
                    Return Me.overrideObj.BorderStyleHeader
                ElseIf Me.Layout.HasOverride AndAlso Me.Layout.Override.ShouldSerializeBorderStyleHeader() Then
                    ' Use grids level if one exists
                    '
                    Return Me.Layout.Override.BorderStyleHeader
                End If

                If Me.UseRowLayoutResolved AndAlso Me.AreColumnHeadersInSeparateLayoutArea = False Then
                    ' We always show header of the row layout band because it separates the
                    ' adjacent row layout cells within each row cell.
                    '
                    Return UIElementBorderStyle.Solid
                End If

                ' When in card view return UIElementBorderStyle.None so that header set of
                ' properties shared for normal view and card view.
                '
                If Me.CardView Then
                    Return UIElementBorderStyle.None
                End If

                Return Me.Layout.BorderStyleHeaderDefault
            End Get
        End Property

        Friend ReadOnly Property BorderStyleRowSelectorResolved As UIElementBorderStyle
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeBorderStyleRowSelector() Then
                    Return Me.overrideObj.BorderStyleRowSelector
                ElseIf Me.Layout.HasOverride AndAlso Me.Layout.Override.ShouldSerializeBorderStyleRowSelector() Then
                    ' Use grids level if one exists
                    '
                    Return Me.Layout.Override.BorderStyleRowSelector
                End If

                ' If BorderStyleHeader is set and BorderStyleRowSelector is not set, then
                ' use the BorderStyleHeader for BorderStyleRowSelector as well.
                '
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeBorderStyleHeader() Then
                    Return Me.overrideObj.BorderStyleHeader
                End If

                ' Get the borderstyle from header
                '
                Return Me.Layout.BorderStyleHeaderDefault
            End Get
        End Property

        Public ReadOnly Property CellClickActionResolved As CellClickAction
            Get
                ' Grids other than UltraGrid always select whole rows, whatever the overrides say.
                If Not TypeOf Me.Layout.Grid Is UltraGrid Then
                    Return CellClickAction.RowSelect
                End If

                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeCellClickAction() Then
                    Return Me.overrideObj.CellClickAction
                End If

                Return Me._layout.CellClickActionDefault
            End Get
        End Property

        Friend ReadOnly Property CellMultiLineResolved As DefaultableBoolean
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeCellMultiLine() Then
                    Return Me.overrideObj.CellMultiLine
                End If

                Return Me._layout.CellMultiLineDefault
            End Get
        End Property

        Friend ReadOnly Property CellPaddingResolved As Integer
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeCellPadding() Then
                    Return Me.overrideObj.CellPadding
                End If

                Return Me._layout.CellPaddingDefault
            End Get
        End Property

        Friend ReadOnly Property CellSpacingResolved As Integer
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeCellSpacing() Then
                    Return Me.overrideObj.CellSpacing
                End If

                Return Me._layout.GetCellSpacingDefault(Me)
            End Get
        End Property

        ''' <summary>
        ''' Resolved <b>CardSpacing</b> value of band
        ''' </summary>
        ''' <remarks>
        ''' If CardSpacing has not been explicitly set at the band level, then it will
        ''' return the default value <see cref="UltraGridLayout.CardSpacingDefault"/> of the
        ''' parent layout.
        ''' </remarks> 
        Friend ReadOnly Property CardSpacingResolved As Integer
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeCardSpacing() Then
                    Return Me.overrideObj.CardSpacing
                End If

                Return Me._layout.CardSpacingDefault
            End Get
        End Property

        Friend ReadOnly Property CardAreaMarginsResolved As Integer
            Get
                ' Card area margins always equal the resolved card spacing.
                Return Me.CardSpacingResolved
            End Get
        End Property

        ''' <summary>
        ''' Returns the group-by row indent based on the nesting level of grouping of the specified rows collection.
        ''' </summary>
        ''' <param name="groupByRowsCollection"></param>
        ''' <returns></returns>
        Friend Function CalcGroupByRowIndent(groupByRowsCollection As RowsCollection) As Integer
            If groupByRowsCollection Is Nothing Then
                Return 0
            End If

            ' If this is not the band which the rows collection belongs to then delegate the
            ' call to that band otherwise we'll end up getting the wrong group-by row indent
            ' because the last group-by column of that band may be using a different column style
            ' (editor).
            '
            If Me IsNot groupByRowsCollection.Band Then
                ' The call is delegated to the band that owns the collection. A collection with no
                ' band yields 0 rather than using this band's settings.
                Return If(groupByRowsCollection.Band IsNot Nothing, groupByRowsCollection.Band.CalcGroupByRowIndent(groupByRowsCollection), 0)
            End If

            Dim groupByRowIndent As Integer = 0

            ' LastGroupByColIndex is zero-based, so one is added to turn it into a level count.
            ' GroupByRowLevel is subtracted from this count in the next step.
            Dim lastGroupByColIndex As Integer = 1 + Me.SortedColumns.LastGroupByColIndex

            ' calculate the group-by-row's indent
            ' 
            groupByRowIndent = Me.IndentationGroupByRowResolved * (lastGroupByColIndex - groupByRowsCollection.GroupByRowLevel)

            ' In Outlook style group-by mode we need to shift the group-by rows to the
            ' left so that the expansion indicators of the group by rows appear aligned
            ' with the expansion indicators of the other rows. The shift in this case
            ' would be (PRE_ROW_SELECTOR_WIDTH - EXPANSION_INDICATOR_WIDTH) / 2.
            ' Don't shift group by rows left if the pre-row area extent is 0 meaning
            ' there is no pre-row area.
            '
            If Me.Layout.ViewStyleImpl.IsOutlookGroupBy AndAlso Me.PreRowAreaExtent > 0 Then
                ' Math.Max keeps the shift from going negative if the expansion indicator is wider
                ' than the pre-row selector. With widths 20 and 11, integer division gives (20 -
                ' 11) \ 2 = 4, so the indent grows by 4 before it is negated.
                groupByRowIndent += Math.Max(0, (UltraGridBand.PRE_ROW_SELECTOR_WIDTH - UltraGridBand.EXPANSION_INDICATOR_WIDTH) \ 2)
            End If

            ' The result is negated, so group-by rows are offset by a negative amount. With
            ' IndentationGroupByRowResolved = 20 and LastGroupByColIndex = 1 (two group-by
            ' levels), a collection at GroupByRowLevel 0 gets 20 * (2 - 0) = 40 and returns -40,
            ' and one at level 1 returns -20.
            Return -groupByRowIndent
        End Function

        ''' <summary>
        ''' Returns the group-by row indent based on the nesting level of grouping of the specified row's associated collection band.
        ''' </summary>
        ''' <param name="groupByRow"></param>
        ''' <returns></returns>
        Friend Function CalcGroupByRowIndent(groupByRow As UltraGridGroupByRow) As Integer
            Return Me.CalcGroupByRowIndent(If(groupByRow IsNot Nothing, groupByRow.ParentCollection, Nothing))
        End Function

        Friend Function CalcGroupBySummariesIndent(rows As RowsCollection) As Integer
            If rows IsNot Nothing AndAlso rows.IsGroupByRows Then
                ' Adding PreRowAreaExtent to the indent would align the summaries with the 
                ' group-by rows at the lowest level.
                ' 
                Return -Me.CalcGroupByRowIndent(rows) _
                    + Me.PreRowAreaExtent
            End If

            Return 0
        End Function

        Friend Function CalcGroupBySummariesIndent(row As UltraGridGroupByRow) As Integer
            Return Me.CalcGroupBySummariesIndent(If(row IsNot Nothing, row.ParentCollection, Nothing))
        End Function

        Friend ReadOnly Property ColWidthResolved As Integer
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeDefaultColWidth() Then
                    Return Me.overrideObj.DefaultColWidth
                End If

                Return Me._layout.ColWidthDefault
            End Get
        End Property

        ''' <summary>
        ''' Returns the resolved <b>RowHeight</b> value of band
        ''' </summary>
        ''' <remarks>
        ''' If no positive default row height has been set, then it will return the minimum row height.
        ''' </remarks>
        Friend ReadOnly Property RowHeightResolved As Integer
            Get
                ' Get height from synchronized row
                '
                If Me.RowSizingResolved = RowSizing.Sychronized AndAlso
                    Me.synchronizedRowHeight <> 0 Then
                    Return Me.synchronizedRowHeight
                End If

                Dim defaultRowHeight As Integer = -1

                ' -1 marks "not set". An override DefaultRowHeight of exactly 0 is not below 0, so
                ' the layout default is skipped. It then fails the > 0 test and falls through to
                ' GetMinRowHeight.
                If Me.overrideObj IsNot Nothing Then
                    defaultRowHeight = Me.overrideObj.DefaultRowHeight
                End If

                If defaultRowHeight < 0 Then
                    ' first see if the layout has an override or it will
                    ' return the ultra's override which is why we don't
                    ' check for non-0 there too
                    '
                    defaultRowHeight = Me.Layout.RowHeightDefault
                End If

                ' Only a positive height is returned as is. Zero or a negative layout default both
                ' end in GetMinRowHeight.
                If defaultRowHeight > 0 Then
                    Return defaultRowHeight
                End If

                ' If the defaultRowHeight is 0, return the min rowheight for the decided height.
                '
                Return Me.GetMinRowHeight()
            End Get
        End Property

        ''' <summary>
        ''' Returns the resolved <b>ExpansionIndicator</b> of band
        ''' </summary>
        Friend ReadOnly Property ExpansionIndicatorResolved As ShowExpansionIndicator
            Get
                ' Grids other than UltraGrid never show expansion indicators, whatever the
                ' overrides say.
                If Not TypeOf Me.Layout.Grid Is UltraGrid Then
                    Return ShowExpansionIndicator.Never
                End If

                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeExpansionIndicator() Then
                    Return Me.overrideObj.ExpansionIndicator
                End If

                Return Me._layout.ExpansionIndicatorDefault
            End Get
        End Property

        Friend Function GetHeaderClickActionResolved(changeExternalSortTypesToRegular As Boolean) As HeaderClickAction
            Dim h As HeaderClickAction = HeaderClickAction.Default

            If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeHeaderClickAction() Then
                h = Me.overrideObj.HeaderClickAction
            ElseIf Me.Layout.HasOverride AndAlso Me.Layout.Override.ShouldSerializeHeaderClickAction() Then
                h = Me._layout.HeaderClickActionDefault
            Else
                ' With no explicit setting, a band that already has sorted columns resolves to
                ' SortMulti.
                h = If(Me.HasSortedColumns,
                    HeaderClickAction.SortMulti,
                    Me._layout.HeaderClickActionDefault)
            End If

            ' The External sort values map to their regular counterparts.
            ' HeaderClickActionResolved always asks for this mapping.
            If changeExternalSortTypesToRegular Then
                If HeaderClickAction.ExternalSortSingle = h Then
                    h = HeaderClickAction.SortSingle
                ElseIf HeaderClickAction.ExternalSortMulti = h Then
                    h = HeaderClickAction.SortMulti
                End If
            End If

            Return h
        End Function

        Friend ReadOnly Property HeaderClickActionResolved As HeaderClickAction
            Get
                Return Me.GetHeaderClickActionResolved(True)
            End Get
        End Property

        Friend ReadOnly Property MaxSelectedCellsResolved As Integer
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeMaxSelectedCells() Then
                    Return Me.overrideObj.MaxSelectedCells
                End If

                Return Me._layout.MaxSelectedCellsDefault
            End Get
        End Property

        Friend ReadOnly Property MaxSelectedRowsResolved As Integer
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeMaxSelectedRows() Then
                    Return Me.overrideObj.MaxSelectedRows
                End If

                Return Me._layout.MaxSelectedRowsDefault
            End Get
        End Property

        ''' <summary>
        ''' Returns the resolved <b>RowSelectorHeaderStyle</b> of band
        ''' </summary>
        ''' <remarks><b>Note:</b> This property may no longer be used and has been maintained for backward compatibility purposes only</remarks>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        <Browsable(False)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property RowSelectorHeaderStyleResolved As RowSelectorHeaderStyle
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeRowSelectorHeaderStyle() Then
                    Return Me.overrideObj.RowSelectorHeaderStyle
                End If

                Return Me._layout.RowSelectorHeaderStyleDefault
            End Get
        End Property

        Friend ReadOnly Property RowSelectorsResolved As DefaultableBoolean
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeRowSelectors() Then
                    Return Me.overrideObj.RowSelectors
                End If

                Return Me._layout.RowSelectorsDefault
            End Get
        End Property

        ''' <summary>
        ''' Resolved version of the RowSizing property.
        ''' Note: if UseRowLayoutResolved is true then RowSizing is always forced to be Fixed (or Synchronized, if set).
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">
        ''' Note: if UseRowLayoutResolved is true then RowSizing is always forced to be
        ''' Fixed or Synchronized, depending on the value of the RowSizing property.
        ''' </p>
        ''' </remarks>
        Friend ReadOnly Property RowSizingResolved As RowSizing
            Get
                Dim rs As RowSizing = RowSizing.Default

                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeRowSizing() Then
                    rs = Me.overrideObj.RowSizing
                Else
                    rs = Me._layout.RowSizingDefault
                End If

                ' Row layout cannot size rows freely. AutoFree and Free become Synchronized,
                ' AutoFixed becomes Fixed, and other values pass through.
                If Me.UseRowLayoutResolved Then
                    If rs = RowSizing.AutoFree OrElse rs = RowSizing.Free Then
                        rs = RowSizing.Sychronized
                    ElseIf rs = RowSizing.AutoFixed Then
                        rs = RowSizing.Fixed
                    End If
                End If

                Return rs
            End Get
        End Property

        ''' <summary>
        ''' Returns the defaultable <b>RowSizingArea</b> of band
        ''' </summary>
        Friend ReadOnly Property RowSizingAreaResolved As RowSizingArea
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeRowSizingArea() Then
                    Return (Me.overrideObj.RowSizingArea)
                End If

                Return (Me._layout.RowSizingAreaDefault)
            End Get
        End Property

        ''' <summary>
        ''' Returns the defaultable <b>RowSizingAutoMaxLines</b> of band
        ''' </summary>
        Friend ReadOnly Property RowSizingAutoMaxLinesResolved As Integer
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeRowSizingAutoMaxLines() Then
                    Return (Me.overrideObj.RowSizingAutoMaxLines)
                End If

                Return (Me._layout.RowSizingAutoMaxLinesDefault)
            End Get
        End Property

        ''' <summary>
        ''' Returns the defaultable value of <seealso cref="UltraGridOverride.RowSpacingBefore"/>
        ''' as the correct spacing to apply in the UI.
        ''' </summary>
        Friend ReadOnly Property RowSpacingBeforeDefault As Integer
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeRowSpacingBefore() Then
                    Return (Me.overrideObj.RowSpacingBefore)
                End If

                Return (Me._layout.RowSpacingBeforeDefault)
            End Get
        End Property

        ''' <summary>
        ''' Returns the defaultable value of <seealso cref="UltraGridOverride.RowSpacingAfter"/>
        ''' as the correct spacing to apply in the UI.
        ''' </summary>
        Friend ReadOnly Property RowSpacingAfterDefault As Integer
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeRowSpacingAfter() Then
                    Return (Me.overrideObj.RowSpacingAfter)
                End If

                Return (Me._layout.RowSpacingAfterDefault)
            End Get
        End Property

        ''' <summary>
        ''' Returns the defaultable value of <seealso cref="UltraGridOverride.GroupByRowSpacingBefore"/>
        ''' as the correct spacing to apply in the UI.
        ''' </summary>
        Friend ReadOnly Property GroupByRowSpacingBeforeDefault As Integer
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeGroupByRowSpacingBefore() Then
                    Return (Me.overrideObj.GroupByRowSpacingBefore)
                End If

                Return (Me._layout.GroupByRowSpacingBeforeDefault)
            End Get
        End Property

        ''' <summary>
        ''' Returns the defaultable value of <seealso cref="UltraGridOverride.GroupByRowSpacingAfter"/>
        ''' as the correct spacing to apply in the UI.
        ''' </summary>
        Friend ReadOnly Property GroupByRowSpacingAfterDefault As Integer
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeGroupByRowSpacingAfter() Then
                    Return (Me.overrideObj.GroupByRowSpacingAfter)
                End If

                Return (Me._layout.GroupByRowSpacingAfterDefault)
            End Get
        End Property

        ''' <summary>
        ''' Returns the defaultable value of <seealso cref="UltraGridOverride.SelectTypeCell"/>
        ''' </summary>
        Friend ReadOnly Property SelectTypeCellResolved As SelectType
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeSelectTypeCell() Then
                    Return Me.overrideObj.SelectTypeCell
                End If

                Return Me._layout.SelectTypeCellDefault
            End Get
        End Property

        ''' <summary>
        ''' Returns the defaultable value of <seealso cref="UltraGridOverride.SelectTypeCol"/>
        ''' </summary>
        Friend ReadOnly Property SelectTypeColResolved As SelectType
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeSelectTypeCol() Then
                    Return Me.overrideObj.SelectTypeCol
                End If

                Return Me._layout.SelectTypeColDefault
            End Get
        End Property

        ''' <summary>
        ''' Returns the defaultable value of <seealso cref="UltraGridOverride.SelectTypeRow"/>
        ''' </summary>
        Friend ReadOnly Property SelectTypeRowResolved As SelectType
            Get
                ' Grids other than UltraGrid allow only single row selection.
                If Not TypeOf Me.Layout.Grid Is UltraGrid Then
                    Return SelectType.Single
                End If

                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeSelectTypeRow() Then
                    Return Me.overrideObj.SelectTypeRow
                End If

                Return Me._layout.SelectTypeRowDefault
            End Get
        End Property

        ''' <summary>
        ''' Returns the defaultable value of <seealso cref="UltraGridOverride.SelectTypeGroupByRow"/>
        ''' </summary>
        Friend ReadOnly Property SelectTypeGroupByRowResolved As SelectType
            Get
                ' Grids other than UltraGrid allow only single group-by row selection.
                If Not TypeOf Me.Layout.Grid Is UltraGrid Then
                    Return SelectType.Single
                End If

                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeSelectTypeGroupByRow() Then
                    Return Me.overrideObj.SelectTypeGroupByRow
                End If

                Return Me._layout.SelectTypeGroupByRowDefault
            End Get
        End Property

        ''' <summary>
        ''' Returns the defaultable <seealso cref="UltraGridOverride.TipStyleCell"/>
        ''' </summary>
        Friend ReadOnly Property TipStyleCellResolved As TipStyle
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeTipStyleCell() Then
                    Return Me.overrideObj.TipStyleCell
                End If

                Return Me._layout.TipStyleCellDefault
            End Get
        End Property

        ''' <summary>
        ''' Get the defaultable <seealso cref="UltraGridOverride.TipStyleRowConnector"/>
        ''' </summary>
        Friend ReadOnly Property TipStyleRowConnectorResolved As TipStyle
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeTipStyleRowConnector() Then
                    Return Me.overrideObj.TipStyleRowConnector
                End If

                Return Me._layout.TipStyleRowConnectorDefault
            End Get
        End Property

        ''' <summary>
        ''' returns the defaultable <b>TipStyleScroll</b> of band
        ''' </summary>
        Friend ReadOnly Property TipStyleScrollResolved As TipStyle
            Get
                If Me.HasOverride AndAlso Me.overrideObj.ShouldSerializeTipStyleScroll() Then
                    Return Me.overrideObj.TipStyleScroll
                End If

                Return Me._layout.TipStyleScrollDefault
            End Get
        End Property

#End Region

#Region "CardView"

        ''' <summary>
        ''' Whether or not the rows from the associated band are displayed in card view
        ''' </summary>
        <LocalizedDescription("LD_UltraGridBand_P_CardView")>
        <LocalizedCategory("LC_Appearance")>
        Public Property CardView As Boolean
            Get
                If Not Me._cardView Then
                    Return False
                End If

                ' No card views in print/export layout
                If Me.Layout.IsPrintLayout OrElse Me.Layout.IsExportLayout Then
                    Return False
                End If

                ' Check the grid type
                '
                If Me._layout.Grid IsNot Nothing AndAlso Not TypeOf Me._layout.Grid Is UltraGrid Then
                    Return False
                End If

                Return Me._cardView
            End Get
            Set(value As Boolean)
                ' The raw field is compared, so setting True on a print or export layout still
                ' stores the flag and raises the notification.
                If Me._cardView <> value Then
                    Me._cardView = value

                    ' Whenever the CardView property is changed, clear any cached row layout
                    ' information in the row layouts. This is done so that the row layouts
                    ' don't retain the incorrect cached row layout information from a prior 
                    ' ViewStyle.
                    ' 
                    Me.DirtyRowLayoutCachedInfo()

                    If Me._layout IsNot Nothing Then
                        ' The version bump is skipped when the band has no layout yet. The cached
                        ' row-layout info is still dirtied.
                        Me._layout.BumpBandCardViewVersion()
                    End If

                    ' Notification comes after the cache is dirtied and the version bumped, so
                    ' listeners see the new card view state.
                    Me.NotifyPropChange(PropertyIds.CardView)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Call this method to reset the CardView property 
        ''' </summary>
        Public Sub ResetCardView()
            ' This goes through the setter, so the cached row-layout info is dirtied and the
            ' change notified when the value was True.
            Me.CardView = False
        End Sub

#End Region

#Region "AddButtonCaption"

        ''' <summary>
        ''' The Caption to display in the Add New Box (the + button) beneath the Band's newly added rows.  
        ''' </summary>
        ''' <remarks>
        ''' This property can be set to a String containing the text to display in the Add New 
        ''' Box button instead of the "+".  To better describe the function of the Add New Box, 
        ''' set this property to "New Customer" in the Bands associated with the Customers data returned 
        ''' from the query.  If this property has  not been specified, then the Add New Box will 
        ''' display the band's Key if the Key has been specified.  Otherwise the Caption of the 
        ''' band's first visible column will appear.
        ''' </remarks>
        <Localizable(True)>
        <LocalizedDescription("LD_UltraGridBand_P_AddButtonCaption")>
        <LocalizedCategory("LC_Display")>
        Public Property AddButtonCaption As String
            Get
                ' An unset caption reads back as the band Key. Callers cannot tell "not set" from
                ' "set to the Key" through this getter.
                If Me._addButtonCaption Is Nothing Then
                    Return Me.Key
                End If

                Return Me._addButtonCaption
            End Get
            Set(value As String)
                If Not String.Equals(Me._addButtonCaption, value) Then
                    Me._addButtonCaption = value

                    Me.NotifyPropChange(PropertyIds.AddButtonCaption)
                End If
            End Set
        End Property

        ''' <summary>
        ''' returns true if the AddButtonCaption property should be serialized
        ''' </summary>
        ''' <returns></returns>
        Protected Function ShouldSerializeAddButtonCaption() As Boolean
            ' Nothing and empty captions are never serialized.
            If Me._addButtonCaption Is Nothing OrElse
                Me._addButtonCaption.Length < 1 Then
                Return False
            End If

            ' A caption equal to the Key is not persisted. After reload the field is Nothing and
            ' the getter still returns the Key, so the visible result is the same.
            Return Not String.Equals(Me._addButtonCaption, Me.Key)
        End Function

        ''' <summary>
        ''' Resets the <b>AddButtonCaption</b> property to its default value.
        ''' </summary>
        Public Sub ResetAddButtonCaption()
            ' Nothing makes the getter fall back to the Key again.
            Me.AddButtonCaption = Nothing
        End Sub

#End Region

#Region "AddButtonToolTipText"

        ''' <summary>
        ''' Gets/sets the tooltip text to display for the EndRow's Add button.
        ''' </summary>
        <LocalizedCategory("LC_Behavior")>
        <Localizable(True)>
        <LocalizedDescription("LD_UltraGridBand_P_AddButtonToolTipText")>
        Public Property AddButtonToolTipText As String
            Get
                Return Me._addButtonToolTipText
            End Get
            Set(value As String)
                If Not String.Equals(Me._addButtonToolTipText, value) Then
                    Me._addButtonToolTipText = value

                    Me.NotifyPropChange(PropertyIds.AddButtonToolTipText)
                End If
            End Set
        End Property

        ''' <summary>
        ''' returns true if the AddButtonToolTipText property should be serialized
        ''' </summary>
        ''' <returns></returns>
        Protected Function ShouldSerializeAddButtonToolTipText() As Boolean
            Return Me._addButtonToolTipText IsNot Nothing AndAlso Me._addButtonToolTipText.Length > 0
        End Function

        ''' <summary>
        ''' Resets the <b>AddButtonToolTipText</b> property to its default value.
        ''' </summary>
        Public Sub ResetAddButtonToolTipText()
            Me.AddButtonToolTipText = Nothing
        End Sub

#End Region

#Region "AutoPreviewField"

        ''' <summary>
        ''' Returns or sets the name of the column that contains the preview data for grid rows (string).
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">
        ''' The value must be empty or the key of an existing column of the band.
        ''' </p>
        ''' </remarks>
        ''' <seealso cref="AutoPreviewEnabled"/>
        ''' <seealso cref="AutoPreviewIndentation"/>
        <LocalizedCategory("LC_Behavior")>
        <LocalizedDescription("LD_UltraGridBand_P_AutoPreviewField")>
        Public Property AutoPreviewField As String
            Get
                Return Me._autoPreviewField
            End Get
            Set(value As String)
                If Not String.Equals(Me._autoPreviewField, value) Then
                    ' Without a layout the value is stored unvalidated and without notification.
                    If Me._layout Is Nothing Then
                        ' No layout. It will be set in InitLayout.
                        '
                        Me._autoPreviewField = value
                    Else
                        Try
                            ' Nothing and the empty string are always accepted, and Columns.Exists
                            ' is not called for them.
                            If value Is Nothing OrElse
                                value.Length < 1 OrElse
                                Me.Columns.Exists(value) Then
                                Me._autoPreviewField = value

                                Me.NotifyPropChange(PropertyIds.AutoPreviewField)
                            Else
                                Throw New ArgumentException(SR.GetString("LER_Exception_315", value))
                            End If
                        Catch
                            Throw New ArgumentException(SR.GetString("LER_Exception_315", value))
                        End Try
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' returns true if the AutoPreviewField property should be serialized
        ''' </summary>
        ''' <returns></returns>
        Protected Function ShouldSerializeAutoPreviewField() As Boolean
            Return Me._autoPreviewField IsNot Nothing AndAlso Me._autoPreviewField.Length > 0
        End Function

        ''' <summary>
        ''' Resets the <b>AutoPreviewField</b> property to its default value.
        ''' </summary>
        Public Sub ResetAutoPreviewField()
            ' Nothing passes validation even when a layout is present, so a reset never throws.
            Me.AutoPreviewField = Nothing
        End Sub

#End Region

#Region "AutoPreviewEnabled"

        ''' <summary>
        '''  Returns or sets a value that determines whether or not the AutoPreview function has been enabled.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">
        ''' The AutoPreview feature displays the text of the column specified by the
        ''' <see cref="AutoPreviewField"/> property. It is not enabled by default.
        ''' </p>
        ''' </remarks>
        ''' <seealso cref="AutoPreviewField"/>
        ''' <seealso cref="AutoPreviewIndentation"/>
        <LocalizedDescription("LD_UltraGridBand_P_AutoPreviewEnabled")>
        <LocalizedCategory("LC_Behavior")>
        Public Property AutoPreviewEnabled As Boolean
            Get
                Return Me._autoPreviewEnabled
            End Get

            Set(value As Boolean)
                If Me._autoPreviewEnabled <> value Then
                    Me._autoPreviewEnabled = value

                    Me.NotifyPropChange(PropertyIds.AutoPreviewEnabled)
                End If
            End Set
        End Property

        ''' <summary>
        ''' returns true if the AutoPreviewEnabled property should be serialized
        ''' </summary>
        ''' <returns></returns>
        Protected Function ShouldSerializeAutoPreviewEnabled() As Boolean
            ' Only True is serialized; False is the default.
            Return Me._autoPreviewEnabled
        End Function

        ''' <summary>
        ''' Resets the <b>AutoPreviewEnabled</b> property to its default value.
        ''' </summary>
        Public Sub ResetAutoPreviewEnabled()
            Me.AutoPreviewEnabled = False
        End Sub

#End Region

#Region "AutoPreviewIndentation"

        ''' <summary>
        ''' Returns or sets the indentation of the <b>AutoPreviewField</b> text with respect to the left edge of the cell.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">By default, the value is 0.</p>
        ''' </remarks>
        ''' <seealso cref="AutoPreviewEnabled"/>
        ''' <seealso cref="AutoPreviewField"/>
        <LocalizedCategory("LC_Behavior")>
        <LocalizedDescription("LD_UltraGridBand_P_AutoPreviewIndentation")>
        Public Property AutoPreviewIndentation As Integer
            Get
                Return Me._autoPreviewIndentation
            End Get

            Set(value As Integer)
                If Me._autoPreviewIndentation <> value Then
                    Me._autoPreviewIndentation = value

                    Me.NotifyPropChange(PropertyIds.AutoPreviewIndentation)
                End If
            End Set
        End Property

        ''' <summary>
        ''' returns true if the AutoPreviewIndentation property should be serialized
        ''' </summary>
        ''' <returns></returns>
        Protected Function ShouldSerializeAutoPreviewIndentation() As Boolean
            ' 0 is the default, matching ResetAutoPreviewIndentation.
            Return 0 <> Me._autoPreviewIndentation
        End Function

        ''' <summary>
        ''' Resets the <b>AutoPreviewIndentation</b> property to its default value.
        ''' </summary>
        Public Sub ResetAutoPreviewIndentation()
            Me.AutoPreviewIndentation = 0
        End Sub

#End Region

#Region "AutoPreviewMaxLines"

        ''' <summary>
        ''' Returns or sets the maximum number of lines the autopreview can display.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">This property is of type 'int' and specifies the maximum number of lines the auto preview field can display.
        ''' The value must be an integer greater than 0 and the default value is 3.</p>
        ''' </remarks>
        ''' <seealso cref="AutoPreviewEnabled"/>
        ''' <seealso cref="AutoPreviewField"/>
        <LocalizedDescription("LD_UltraGridBand_P_AutoPreviewMaxLines")>
        <LocalizedCategory("LC_Behavior")>
        Public Property AutoPreviewMaxLines As Integer
            Get
                Return Me._autoPreviewMaxLines
            End Get

            Set(value As Integer)
                If Me._autoPreviewMaxLines <> value Then
                    ' The check runs only when the value differs from the stored one. Zero and
                    ' negative values throw before anything is stored or notified.
                    If value <= 0 Then
                        Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_9"), SR.GetString("LE_ArgumentOutOfRangeException_303"))
                    End If

                    Me._autoPreviewMaxLines = value

                    Me.NotifyPropChange(PropertyIds.AutoPreviewMaxLines)
                End If
            End Set
        End Property

        ''' <summary>
        ''' returns true if the AutoPreviewMaxLines property should be serialized
        ''' </summary>
        ''' <returns></returns>
        Protected Function ShouldSerializeAutoPreviewMaxLines() As Boolean
            ' 3 is the default, matching ResetAutoPreviewMaxLines.
            Return 3 <> Me._autoPreviewMaxLines
        End Function

        ''' <summary>
        ''' Resets the <b>AutoPreviewMaxLines</b> property to its default value.
        ''' </summary>
        Public Sub ResetAutoPreviewMaxLines()
            Me.AutoPreviewMaxLines = 3
        End Sub

#End Region

#Region "ColHeaderLines"

        ''' <summary>
        ''' Returns or sets the vertical height of column headers for the associated band
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">Returns or sets the number of lines that the column header captions will span.
        ''' The value must be between 1 and 10.</p>
        ''' </remarks>
        <LocalizedDescription("LD_UltraGridBand_P_ColHeaderLines")>
        <LocalizedCategory("LC_Display")>
        Public Property ColHeaderLines As Integer
            Get
                Return Me._colHeaderLines
            End Get

            Set(value As Integer)
                ' The range check runs before the equality check, so an out-of-range value always
                ' throws, even if it equals the stored value.
                If value < 1 OrElse value > 10 Then
                    Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_11"))
                End If

                If Me._colHeaderLines <> value Then
                    Me._colHeaderLines = value
                    ' Cached row-layout info is cleared before the notification, so listeners
                    ' never read sizes cached for the old line count.
                    Me.DirtyRowLayoutCachedInfo()
                    Me.NotifyPropChange(PropertyIds.ColHeaderLines)
                End If
            End Set
        End Property

        ''' <summary>
        ''' returns true if the ColHeaderLines property should be serialized
        ''' </summary>
        ''' <returns></returns>
        Protected Function ShouldSerializeColHeaderLines() As Boolean
            ' 1 is the default, matching ResetColHeaderLines.
            Return 1 <> Me._colHeaderLines
        End Function

        ''' <summary>
        ''' Resets the <b>ColHeaderLines</b> property to its default value.
        ''' </summary>
        Public Sub ResetColHeaderLines()
            Me.ColHeaderLines = 1
        End Sub

#End Region

    End Class

End Namespace
