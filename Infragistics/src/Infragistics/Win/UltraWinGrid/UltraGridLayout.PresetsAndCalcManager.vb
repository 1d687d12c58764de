' Extends the grid layout with preset property lists, several serializable settings with their
' ShouldSerialize/Reset pairs, and the link between the layout and the grid's formula calculation
' manager. Calc notifications are gated by a nesting counter: the first suspend unregisters the
' grid from the manager and the last resume registers it again, and the lazily created
' GridReference is rebuilt inside that bracket. StoreCellValues takes a snapshot of one row's cell
' values, and NotifyCalcEngineOfChangedCellsInStoredRow later compares against it so that only
' changed cells are reported. Multicast appearances map one appearance to one or many cells or
' rows and forward its change notifications to them. Nested classes supply a row-order comparer
' and type converters for designer serialization and property browsing.
#Region "Imports statements"

Imports System.ComponentModel
Imports System.ComponentModel.Design.Serialization
Imports System.Drawing.Imaging
Imports System.Globalization
Imports System.Reflection
Imports System.Runtime.Serialization
Imports Infragistics.Shared
Imports Infragistics.Win.CalcEngine

#End Region ' Imports statements

Namespace Infragistics.Win.UltraWinGrid

    Partial Public Class UltraGridLayout
        Inherits KeyedSubObjectBase
        Implements ICloneable, ISelectionStrategyProvider, ISerializable, IImageListProvider, ISupportPresets

        ''' <summary>
        ''' Lists the four layout-level appearance property ids: the main appearance, the caption,
        ''' and the horizontal and vertical splitter bars.
        ''' </summary>
        Private Shared ReadOnly AppearancePropIds As PropertyIds() = New PropertyIds() {PropertyIds.Appearance, PropertyIds.CaptionAppearance, PropertyIds.SplitterBarHorizontalAppearance, PropertyIds.SplitterBarVerticalAppearance}

        ''' <summary>
        ''' Returns False when no image is set, and also when the field holds the very instance in
        ''' fixedHeaderOffImageFromResource. This is a reference comparison, so an equal-looking but
        ''' distinct image still serializes.
        ''' </summary>
        Protected Friend Function ShouldSerializeFixedRowOffImage() As Boolean
            Return _fixedRowOffImage IsNot Nothing AndAlso Not (_fixedRowOffImage Is fixedHeaderOffImageFromResource)
        End Function

        ''' <summary>
        ''' Clears the image by going through the property setter, so any notification done by the
        ''' setter still runs.
        ''' </summary>
        Public Sub ResetFixedRowOffImage()
            FixedRowOffImage = Nothing
        End Sub

#Region "Misc Properties"

        ''' <summary>
        ''' Sets the distance a column scroll region moves for one small scroll step. Only a changed
        ''' value is validated and stored.
        ''' </summary>
        Public Property ColumnScrollbarSmallChange() As Integer
            Get
                Return Me._columnScrollbarSmallChange
            End Get
            Set(ByVal Value As Integer)
                ' Assigning the current value is a no-op, so nothing is dirtied and no property
                ' change is raised.
                If Me._columnScrollbarSmallChange <> Value Then
                    ' Argument validation for the SmallChange properties.
                    '
                    If Value <= 0 Then
                        Throw New ArgumentOutOfRangeException("ColumnScrollbarSmallChange", _
                            Value, SR.GetString("LER_ArguementOutOfRangeException12"))
                    End If

                    ' The field is stored before the metrics are dirtied, so a recalculation
                    ' triggered from DirtyMetrics already sees the new step.
                    Me._columnScrollbarSmallChange = Value

                    ' The small change can change and as a result we may need to
                    ' update the scroll metrics.
                    '
                    Me.ColScrollRegions.DirtyMetrics()

                    Me.NotifyPropChange(PropertyIds.ColumnScrollbarSmallChange)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Serialized only when the value differs from the scroll region's default constant.
        ''' ResetColumnScrollbarSmallChange restores that same constant.
        ''' </summary>
        Protected Function ShouldSerializeColumnScrollbarSmallChange() As Boolean
            Return (ColScrollRegion.HORIZONTAL_SCROLLBAR_SMALL_CHANGE <> Me._columnScrollbarSmallChange)
        End Function

        ''' <summary>
        ''' Writes the field directly, so neither DirtyMetrics nor NotifyPropChange runs on reset,
        ''' unlike the setter.
        ''' </summary>
        Public Sub ResetColumnScrollbarSmallChange()
            Me._columnScrollbarSmallChange = ColScrollRegion.HORIZONTAL_SCROLLBAR_SMALL_CHANGE
        End Sub

        ''' <summary>
        ''' Asks the active cell, if any, to leave edit mode and then reads ActiveCell again,
        ''' because the active cell may differ after ExitEditMode. Returns False only when a cell is
        ''' still active and still in edit mode, so callers can tell whether leaving edit mode
        ''' succeeded.
        ''' </summary>
        Friend Function ExitEditModeHelper() As Boolean
            Dim cell As UltraGridCell = Me.ActiveCell

            If Not cell Is Nothing Then
                cell.ExitEditMode()
            End If

            cell = Me.ActiveCell
            Return cell Is Nothing OrElse Not cell.IsInEditMode
        End Function

        ''' <summary>
        ''' A counter that only grows. Holders of an earlier value can compare it with
        ''' GrandVerifyVersion to detect that a bump happened since they last looked.
        ''' </summary>
        Friend Sub BumpGrandVerifyVersion()
            Me._grandVerifyVersion += 1
        End Sub

        Friend ReadOnly Property GrandVerifyVersion() As Integer
            Get
                Return Me._grandVerifyVersion
            End Get
        End Property

#End Region 'Misc Properties

#Region "Override Appearance"

        ''' <summary>
        ''' Dirties the default editor of each column in allocated bands. When changedBand is
        ''' Nothing every such band is affected; otherwise only that band is. For example, with
        ''' three allocated bands and changedBand set to the second, only the second band's columns
        ''' are dirtied, although all three bands' columns are still iterated.
        ''' </summary>
        Friend Sub BumpVerifyEditorVersionNumber(ByVal changedBand As UltraGridBand)
            If Not Me._bands Is Nothing Then
                Dim b As UltraGridBand
                For Each b In Me._bands
                    ' Only bands whose columns have been allocated need their
                    ' default editors dirtied.
                    '
                    If Nothing IsNot b AndAlso b.HasColumnsBeenAllocated Then
                        Dim col As UltraGridColumn
                        For Each col In b.Columns
                            ' The band filter is tested per column, so bands other than
                            ' changedBand still walk their columns but do nothing.
                            If changedBand Is Nothing OrElse changedBand Is b Then
                                col.DirtyDefaultEditor()
                            End If
                        Next
                    End If
                Next b
            End If
        End Sub

#End Region 'Override Appearance

#Region "GetPresetProperties"

        ''' <summary>
        ''' Builds the property names that presets may capture, driven by the PresetType bit flags.
        ''' Four sub-object names are always included; the Appearance flag adds 18 names and the
        ''' Behavior flag adds 15. For example, Appearance Or Behavior yields 4 + 18 + 15 = 37
        ''' names, and a value with neither flag yields only the first four.
        ''' </summary>
        Private Overloads Function GetPresetProperties(ByVal presets As PresetType) As String() Implements ISupportPresets.GetPresetProperties

            Dim properties As New ArrayList


            properties.Add("AddNewBox")
            properties.Add("GroupByBox")
            properties.Add("Override")
            properties.Add("ScrollBarLook")

            ' Tested as a bit mask, so a combined flag value passes both this check and the
            ' Behavior check.
            If (presets And PresetType.Appearance) = PresetType.Appearance Then

                properties.Add("Appearance")
                properties.Add("BorderStyle")
                properties.Add("BorderStyleCaption")
                properties.Add("CaptionAppearance")
                properties.Add("CaptionVisible")
                properties.Add("FilterDropDownButtonImage")
                properties.Add("FilterDropDownButtonImageActive")
                properties.Add("FixedHeaderOffImage")
                properties.Add("FixedHeaderOnImage")
                properties.Add("FixedRowOnImage")
                properties.Add("FixedRowOffImage")
                properties.Add("InterBandSpacing")
                properties.Add("RowConnectorColor")
                properties.Add("RowConnectorStyle")
                properties.Add("SplitterBarHorizontalAppearance")
                properties.Add("SplitterBarVerticalAppearance")
                properties.Add("SplitterBarWidth")

                properties.Add("SummaryButtonImage")
            End If

            If (presets And PresetType.Behavior) = PresetType.Behavior Then
                properties.Add("AutoFitStyle")
                properties.Add("MaxColScrollRegions")
                properties.Add("MaxRowScrollRegions")
                properties.Add("ScrollBounds")
                properties.Add("ScrollStyle")
                properties.Add("TabNavigation")
                properties.Add("UseFixedHeaders")
                properties.Add("ColumnScrollbarSmallChange")
                properties.Add("MaxBandDepth")
                properties.Add("NewBandLoadStyle")
                properties.Add("NewColumnLoadStyle")
                ' This property is basically Behavior, but it does affect the slower parts
                ' of the UI runtime.
                properties.Add("LoadStyle")
                properties.Add("Scrollbars")
                properties.Add("ViewStyle")
                properties.Add("ViewStyleBand")
            End If

            ' The ArrayList is converted to a typed String array as the interface requires.
            Return CType(properties.ToArray(GetType(String)), String())

        End Function

#End Region

        Private Function ISupportPresets_GetPresetTargetTypeName() As String Implements ISupportPresets.GetPresetTargetTypeName
            ' Return the layout's type name rather than that of the grid that owns it.
            Return "UltraGridLayout"
        End Function

        ''' <summary>
        ''' Controls how rows are loaded. Only a changed value is validated, with Enum.IsDefined,
        ''' before it is stored and announced.
        ''' </summary>
        <LocalizedDescription("LDR_UltraGridLayout_P_LoadStyle"), LocalizedCategory("LC_Behavior")> _
        Public Property LoadStyle() As LoadStyle
            Get
                Return Me._loadStyle
            End Get
            Set(ByVal Value As LoadStyle)
                If Me._loadStyle <> Value Then
                    If Not [Enum].IsDefined(GetType(LoadStyle), Value) Then
                        Throw New InvalidEnumArgumentException("LoadStyle", CInt(Value), GetType(LoadStyle))
                    End If

                    Me._loadStyle = Value
                    Me.NotifyPropChange(PropertyIds.LoadStyle)
                End If
            End Set
        End Property

        ''' <summary>
        ''' PreloadRows is the default, so only another style is written out. ResetLoadStyle goes
        ''' through the setter and therefore raises a property change when the value actually
        ''' changes.
        ''' </summary>
        Protected Function ShouldSerializeLoadStyle() As Boolean
            Return Infragistics.Win.UltraWinGrid.LoadStyle.PreloadRows <> Me.LoadStyle
        End Function

        Public Sub ResetLoadStyle()
            Me.LoadStyle = Infragistics.Win.UltraWinGrid.LoadStyle.PreloadRows
        End Sub

        ''' <summary>
        ''' True only when the grid has no data source and the layout has bands worth keeping.
        ''' AndAlso binds tighter than OrElse, so the test reads as more than one band, or exactly
        ''' one band that has at least one column. Examples: two bands gives True; one band with
        ''' zero columns gives False; any layout whose grid has a DataSource gives False.
        ''' </summary>
        Friend ReadOnly Property AlwaysSerializeBandsAndColumns() As Boolean
            Get
                Return Grid IsNot Nothing AndAlso Grid.DataSource Is Nothing AndAlso _bands IsNot Nothing AndAlso _
                    (_bands.Count > 1 OrElse _bands.Count > 0 AndAlso _bands(0).Columns IsNot Nothing AndAlso _bands(0).Columns.Count > 0)
            End Get
        End Property

        ''' <summary>
        ''' A print layout measures with the PrintManager's printer metrics graphics; every other
        ''' layout borrows the shared cached graphics for the grid. Pair each call with
        ''' ReleaseCachedGraphics.
        ''' </summary>
        Public Function GetCachedGraphics() As Graphics
            If Not IsPrintLayout Then
                Return DrawUtility.GetCachedGraphics(Grid)
            End If

            Return DirectCast(Grid, UltraGrid).PrintManager.PrinterMetricsGraphics
        End Function

        ''' <summary>
        ''' Only the non-print path hands the graphics object back to DrawUtility; the printer
        ''' metrics graphics is left alone here.
        ''' </summary>
        Public Sub ReleaseCachedGraphics(ByVal gr As Graphics)
            If Not IsPrintLayout Then
                DrawUtility.ReleaseCachedGraphics(gr)
            End If
        End Sub

        ''' <summary>
        ''' Created on first access and then reused until RecreateCalcReference clears it.
        ''' </summary>
        Friend ReadOnly Property CalcReference() As GridReference
            Get
                If _calcReference Is Nothing Then
                    _calcReference = New GridReference(Me)
                End If

                Return _calcReference
            End Get
        End Property

        ''' <summary>
        ''' Lets callers test for the reference without causing it to be created, which reading
        ''' CalcReference would do.
        ''' </summary>
        Friend ReadOnly Property HasCalcReference() As Boolean
            Get
                Return Not (Nothing Is _calcReference)
            End Get
        End Property

        ''' <summary>
        ''' Clears the cached GridReference while calc notifications are suspended, so the grid is
        ''' unregistered before the reference is dropped and registered again afterward. The next
        ''' CalcReference read then creates a new GridReference. If notifications were already
        ''' suspended, the caller's own bracket does the re-registration instead.
        ''' </summary>
        Friend Sub RecreateCalcReference()
            Dim suspended As Boolean = CalcManagerNotificationsSuspended

            If Not suspended Then
                SuspendCalcManagerNotifications()
            End If

            _calcReference = Nothing

            If Not suspended Then
                ResumeCalcManagerNotifications()
            End If
        End Sub

        ''' <summary>
        ''' Nothing when the layout has no grid, so each caller must check for Nothing before using
        ''' the manager.
        ''' </summary>
        Friend ReadOnly Property CalcManager() As IUltraCalcManager
            Get
                If _grid Is Nothing Then
                    Return Nothing
                End If

                Return _grid.CalcManager
            End Get
        End Property

        ''' <summary>
        ''' Nested suspension: only the call that moves the layout from not suspended to suspended
        ''' unregisters the grid. For a display layout, two suspends followed by two resumes run the
        ''' counter 0→1 (unregister), 1→2, 2→1, 1→0 (register).
        ''' </summary>
        Friend Sub SuspendCalcManagerNotifications()
            Dim wasSuspended As Boolean = CalcManagerNotificationsSuspended

            calcManagerNotificationsSuspended_Counter += 1

            If Not wasSuspended AndAlso Grid IsNot Nothing Then
                Grid.UnRegisterFromCalcManager()
            End If
        End Sub

        ''' <summary>
        ''' Decrements only while suspended and re-registers the grid when the last level is
        ''' released. Calls must therefore balance SuspendCalcManagerNotifications.
        ''' </summary>
        Friend Sub ResumeCalcManagerNotifications()
            If CalcManagerNotificationsSuspended Then
                calcManagerNotificationsSuspended_Counter -= 1

                If Not CalcManagerNotificationsSuspended AndAlso Grid IsNot Nothing Then
                    Grid.RegisterWithCalcManager()
                End If
            End If
        End Sub

        ''' <summary>
        ''' A layout that is not the display layout always reports itself as suspended, so its
        ''' suspend calls never unregister the grid and its resume calls never register it.
        ''' </summary>
        Friend ReadOnly Property CalcManagerNotificationsSuspended() As Boolean
            Get
                Return calcManagerNotificationsSuspended_Counter > 0 OrElse Not IsDisplayLayout
            End Get
        End Property

        ''' <summary>
        ''' Walks every column and summary of every band and asks each formula holder to re-add its
        ''' reference to the calc network, passing the previous manager. Returns at once when the
        ''' layout has no bands.
        ''' </summary>
        Friend Sub RehookWithCalcManager(ByVal oldCalcManager As IUltraCalcManager)
            Dim bandsColl As BandsCollection = _bands

            If bandsColl Is Nothing Then
                Return
            End If

            For Each band As UltraGridBand In bandsColl
                If band IsNot Nothing Then
                    For Each column As UltraGridColumn In band.Columns
                        If column IsNot Nothing Then
                            column.FormulaHolder.ReaddReferenceToCalcNetwork(oldCalcManager)
                        End If
                    Next

                    For Each summary As SummarySettings In band.Summaries
                        If summary IsNot Nothing Then
                            summary.FormulaHolder.ReaddReferenceToCalcNetwork(oldCalcManager)
                        End If
                    Next
                End If
            Next
        End Sub

        ''' <summary>
        ''' Queues the reference for recalculation only when all of the following hold: it is marked
        ''' as deferred, a calc manager exists, its holder has an active formula, a formula is
        ''' present, and that formula parsed without a syntax error.
        ''' </summary>
        Private Sub AddRecalcDeferredFormulasToRecalcChain_Helper(ByVal formulaRef As FormulaRefBase)
            If formulaRef.RecalcDeferredBase AndAlso CalcManager IsNot Nothing AndAlso formulaRef.FormulaHolder.HasActiveFormula _
                AndAlso formulaRef.HasFormula AndAlso Not formulaRef.Formula.HasSyntaxError Then
                CalcManager.PerformAction(UltraCalcAction.AddReferenceToRecalcChain, formulaRef)
            End If
        End Sub

        ''' <summary>
        ''' Visits the calc reference of each column and summary in every band and hands it to the
        ''' helper above. Columns and summaries that have no calc reference are skipped.
        ''' </summary>
        Friend Sub AddRecalcDeferredFormulasToRecalcChain()
            Dim bandsColl As BandsCollection = _bands

            If bandsColl Is Nothing OrElse CalcManager Is Nothing Then
                Return
            End If

            For Each band As UltraGridBand In bandsColl
                If band IsNot Nothing Then
                    For Each column As UltraGridColumn In band.Columns
                        If column.CalcReference IsNot Nothing Then
                            AddRecalcDeferredFormulasToRecalcChain_Helper(column.CalcReference)
                        End If
                    Next

                    For Each summary As SummarySettings In band.Summaries
                        If summary.CalcReference IsNot Nothing Then
                            AddRecalcDeferredFormulasToRecalcChain_Helper(summary.CalcReference)
                        End If
                    Next
                End If
            Next
        End Sub

        ''' <summary>
        ''' Builds the formula-reference tree for one band, recursing into child bands. Leaves are
        ''' the calc references of non-chaptered columns and of summaries with a non-empty key.
        ''' Child bands qualify only if their ParentBand is this band and their key is non-empty. A
        ''' band with nothing to show returns Nothing and is left out of its parent. For example, a
        ''' root band with two plain columns and an empty child band yields a root node with two
        ''' leaves.
        ''' </summary>
        Friend Shared Function GetReferenceNode(ByVal band As UltraGridBand) As ReferenceNode
            Dim nodes As New ArrayList()

            For Each column As UltraGridColumn In band.Columns
                If Not column.IsChaptered AndAlso column.CalcReference IsNot Nothing Then
                    nodes.Add(New ReferenceNode(column.CalcReference, Nothing, True))
                End If
            Next

            For Each summary As SummarySettings In band.Summaries
                If summary.Key IsNot Nothing AndAlso summary.Key.Length > 0 AndAlso summary.CalcReference IsNot Nothing Then
                    nodes.Add(New ReferenceNode(summary.CalcReference, Nothing, True))
                End If
            Next

            Dim childNode As ReferenceNode
            ' Every band in the layout is scanned to find the children of this band, so building
            ' the full tree costs a scan of all bands for each band visited.
            For Each childBand As UltraGridBand In band.Layout.Bands
                If childBand.ParentBand Is band AndAlso childBand.Key IsNot Nothing AndAlso childBand.Key.Length > 0 Then
                    childNode = GetReferenceNode(childBand)
                    If childNode IsNot Nothing Then
                        nodes.Add(childNode)
                    End If
                End If
            Next

            If nodes.Count <= 0 Then
                Return Nothing
            End If

            Return New ReferenceNode(band.CalcReference, CType(nodes.ToArray(GetType(ReferenceNode)), ReferenceNode()), False)
        End Function

        ''' <summary>
        ''' Starts the tree at the first band; an empty band collection yields Nothing.
        ''' </summary>
        Friend Function GetDesignerReferences() As ReferenceNode
            If Bands Is Nothing OrElse Bands.Count <= 0 Then
                Return Nothing
            End If

            Return GetReferenceNode(Bands(0))
        End Function

        ''' <summary>
        ''' Recursively searches the element tree for RowCellAreaUIElements and does not descend
        ''' into them. Each row found is recorded in map whether or not it is still valid, but only
        ''' valid rows are appended to list, so a row is never added twice across calls that share
        ''' the same map.
        ''' </summary>
        Private Sub GetCardAreaRowsHelper(ByVal elem As UIElement, ByVal list As ArrayList, ByVal map As Hashtable)
            Dim children As UIElementsCollection = If(elem IsNot Nothing AndAlso elem.HasChildElements, elem.ChildElements, Nothing)

            If children IsNot Nothing Then
                For i As Integer = 0 To children.Count - 1
                    Dim child As UIElement = children(i)
                    Dim rowCellArea As RowCellAreaUIElement = TryCast(child, RowCellAreaUIElement)

                    If rowCellArea Is Nothing Then
                        GetCardAreaRowsHelper(child, list, map)
                    Else
                        Dim row As UltraGridRow = rowCellArea.Row

                        If row IsNot Nothing AndAlso Not map.ContainsKey(row) Then
                            If row.IsStillValid Then
                                list.Add(row)
                            End If

                            map(row) = DBNull.Value
                        End If
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Finds the card area drawn for the card row's parent collection under the layout's UI
        ''' element and collects the rows shown inside it. Nothing is added when either element is
        ''' missing.
        ''' </summary>
        Private Sub GetCardAreaRows(ByVal cardRow As UltraGridRow, ByVal list As ArrayList, ByVal map As Hashtable)
            Dim element As UIElement = Me.UIElement

            If element IsNot Nothing Then
                element = element.GetDescendant(GetType(CardAreaUIElement), cardRow.ParentCollection)
            End If

            If element IsNot Nothing Then
                GetCardAreaRowsHelper(element, list, map)
            End If
        End Sub

        ''' <summary>
        ''' Collects rows shown in any row scroll region, each at most once across all regions. When
        ''' excludeRowAncestors and excludeGroupByRows are both False, the loop also climbs each row's parent chain, so ancestors
        ''' are tested against the same filters. Card rows are expanded into the rows drawn inside
        ''' their card area. The result is ordered by RowComparerByRelation, not by region or scroll
        ''' position.
        ''' </summary>
        Friend Function GetVisibleRowsFromAllScrollRegions(ByVal rowCollection As RowsCollection, ByVal excludeRowAncestors As Boolean, _
            ByVal excludeGroupByRows As Boolean, ByVal excludeTemplateAddRows As Boolean) As ArrayList

            ' visited is shared with the card-area helper, so rows reached through a card and rows
            ' reached directly are deduplicated together.
            Dim rowList As New ArrayList()
            Dim visited As New Hashtable()

            If RowScrollRegions IsNot Nothing Then
                Dim row As UltraGridRow

                For Each region As RowScrollRegion In RowScrollRegions
                    If region IsNot Nothing AndAlso region.VisibleRows IsNot Nothing Then
                        For Each visRow As VisibleRow In region.VisibleRows
                            row = visRow.Row

                            Dim parentRow As UltraGridRow
                            Do
                                ' A row is tested against the filters only the first time it is
                                ' met. Filtered-out rows are still marked as visited below, so
                                ' they are never tested again.
                                If row IsNot Nothing AndAlso Not visited.ContainsKey(row) Then
                                    If (rowCollection Is Nothing OrElse rowCollection Is row.ParentCollection) _
                                        AndAlso (Not excludeGroupByRows OrElse Not row.IsGroupByRow) _
                                        AndAlso (Not excludeTemplateAddRows OrElse Not row.IsTemplateAddRow) Then
                                        If Not row.IsCard Then
                                            If row.IsStillValid Then
                                                rowList.Add(row)
                                            End If
                                        Else
                                            ' A card row itself is not added; the rows drawn in
                                            ' its card area are collected in its place.
                                            GetCardAreaRows(row, rowList, visited)
                                        End If
                                    End If
                                End If

                                visited(row) = DBNull.Value

                                ' Ancestors are climbed only when both excludeRowAncestors and
                                ' excludeGroupByRows are False. For example, with both False, a
                                ' visible grandchild row also brings its parent and grandparent
                                ' into the result, provided they pass the rowCollection and
                                ' template-add-row filters.
                                If excludeRowAncestors OrElse excludeGroupByRows OrElse row Is Nothing Then
                                    Exit Do
                                End If

                                parentRow = row.ParentRow
                                row = parentRow
                            Loop While parentRow IsNot Nothing
                        Next
                    End If
                Next
            End If

            visited.Clear()
            ' The sort runs only after all regions are gathered, so region order and scroll
            ' position do not affect the final order.
            Utilities.SortMerge(rowList, New UltraGridLayout.RowComparerByRelation())

            Return rowList
        End Function

        ''' <summary>
        ''' Takes a snapshot of the row's non-chaptered cell values, keyed by column, for a later
        ''' comparison by NotifyCalcEngineOfChangedCellsInStoredRow. Any earlier snapshot is
        ''' discarded first, so only one row is tracked at a time. Null cell values are not stored.
        ''' </summary>
        Friend Sub StoreCellValues(ByVal row As UltraGridRow)
            ClearStoredCellValues()

            If row IsNot Nothing AndAlso row.Band IsNot Nothing AndAlso row.IsStillValid Then
                Dim columns As ColumnsCollection = row.Band.Columns
                ' The capacity is one more than the column count, so the table can hold every
                ' column without growing.
                storedCellValues = New Hashtable(1 + columns.Count)

                Dim cellValue As Object
                For Each column As UltraGridColumn In columns
                    If Not column.IsChaptered Then
                        cellValue = row.GetCellValue(column)
                        If cellValue IsNot Nothing Then
                            storedCellValues(column) = cellValue
                        End If
                    End If
                Next

                ' The row is recorded only when a snapshot was actually taken; an invalid or
                ' Nothing row leaves both fields cleared.
                _storedCellValuesRow = row
            End If
        End Sub

        Friend ReadOnly Property StoredCellValuesRow() As UltraGridRow
            Get
                Return _storedCellValuesRow
            End Get
        End Property

        ''' <summary>
        ''' Resets both the tracked row and the value table, so later calls see no snapshot at all.
        ''' </summary>
        Friend Sub ClearStoredCellValues()
            _storedCellValuesRow = Nothing

            If storedCellValues IsNot Nothing Then
                storedCellValues.Clear()
            End If

            storedCellValues = Nothing
        End Sub

        ''' <summary>
        ''' Compares the current value of each non-chaptered column with the snapshot and tells the
        ''' calc manager about every difference, using Object.Equals. A column with no stored entry,
        ''' because its value was null when the snapshot was taken, is always reported. The snapshot
        ''' is cleared afterward in every case, including when the row is no longer valid.
        ''' </summary>
        Friend Sub NotifyCalcEngineOfChangedCellsInStoredRow()
            If _storedCellValuesRow IsNot Nothing AndAlso storedCellValues IsNot Nothing AndAlso _storedCellValuesRow.IsStillValid Then
                Dim storedValue As Object
                For Each column As UltraGridColumn In _storedCellValuesRow.Band.Columns
                    If Not column.IsChaptered Then
                        storedValue = storedCellValues(column)
                        If storedValue Is Nothing OrElse Not Object.Equals(storedValue, _storedCellValuesRow.GetCellValue(column)) Then
                            _storedCellValuesRow.ParentCollection.NotifyCalcManager_ValueChanged(_storedCellValuesRow, column)
                        End If
                    End If
                Next
            End If

            ClearStoredCellValues()
        End Sub

        ''' <summary>
        ''' The Override's value is used only when its ShouldSerialize method says it is set;
        ''' otherwise VisibleIndex is the default.
        ''' </summary>
        Friend ReadOnly Property FormulaRowIndexSourceDefault() As FormulaRowIndexSource
            Get
                If overrideObj IsNot Nothing AndAlso overrideObj.ShouldSerializeFormulaRowIndexSource() Then
                    Return overrideObj.FormulaRowIndexSource
                End If

                Return FormulaRowIndexSource.VisibleIndex
            End Get
        End Property

        ''' <summary>
        ''' Queues the deferred formulas and then asks the manager for a recalculation. The flag on
        ''' the GridReference stays set across both steps and is cleared in Finally, even if the
        ''' recalculation throws. Does nothing when there is no calc manager.
        ''' </summary>
        Friend Sub EnsureAllFormulasCalculated()
            Dim manager As IUltraCalcManager = CalcManager

            If manager IsNot Nothing Then
                Dim reference As GridReference = CalcReference

                Try
                    reference.recalcDeferredSuspended = True
                    AddRecalcDeferredFormulasToRecalcChain()
                    manager.PerformAction(UltraCalcAction.Recalc, -1L)
                Finally
                    reference.recalcDeferredSuspended = False
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Forwards a change only to cells or rows; a target of any other type is silently ignored.
        ''' The cell check comes first, and the method returns after it.
        ''' </summary>
        Private Sub DelegateSubObjPropChangeTo(ByVal target As Object, ByVal propChange As PropChangeInfo)
            Dim cell As UltraGridCell = TryCast(target, UltraGridCell)

            If cell IsNot Nothing Then
                cell.InternalOnSubObjectPropChanged(propChange)
                Return
            End If

            Dim row As UltraGridRow = TryCast(target, UltraGridRow)

            If row IsNot Nothing Then
                row.InternalOnSubObjectPropChanged(propChange)
            End If
        End Sub

        ''' <summary>
        ''' Looks up who shares the changed appearance. The stored value is either a single target
        ''' or a Hashtable whose keys are the targets, and each target receives the same
        ''' PropChangeInfo.
        ''' </summary>
        Private Sub OnMulticastAppearanceChanged(ByVal propChange As PropChangeInfo)
            Dim changedAppearance As AppearanceBase = TryCast(propChange.Source, AppearanceBase)

            If changedAppearance IsNot Nothing AndAlso multiCastAppearances IsNot Nothing Then
                Dim target As Object = multiCastAppearances(changedAppearance)

                If TypeOf target Is Hashtable Then
                    For Each key As Object In DirectCast(target, Hashtable).Keys
                        DelegateSubObjPropChangeTo(key, propChange)
                    Next
                Else
                    DelegateSubObjPropChangeTo(target, propChange)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Registers obj as a user of the appearance. The map holds one object directly, and is
        ''' promoted to a Hashtable set when a second object arrives. The change handler is attached
        ''' only for the first registration of an appearance, so the appearance never carries it
        ''' twice. Registering the same obj twice makes Hashtable.Add throw, so callers must add
        ''' each pair once.
        ''' </summary>
        Friend Sub SetMulticastAppearance(ByVal appearanceItem As AppearanceBase, ByVal obj As Object)
            If multiCastAppearances Is Nothing Then
                multiCastAppearances = New Hashtable(2, 0.95F)

                If multicastAppearancePropChangeHandler Is Nothing Then
                    multicastAppearancePropChangeHandler = New SubObjectPropChangeEventHandler(AddressOf OnMulticastAppearanceChanged)
                End If
            End If

            Dim existing As Object = multiCastAppearances(appearanceItem)

            If TypeOf existing Is Hashtable Then
                DirectCast(existing, Hashtable).Add(obj, DBNull.Value)
                Return
            End If

            ' A second user turns the single entry into a set holding both objects. The handler
            ' attached for the first user stays in place.
            If existing IsNot Nothing Then
                Dim table As New Hashtable(2, 0.95F)
                multiCastAppearances(appearanceItem) = table
                table.Add(existing, DBNull.Value)
                table.Add(obj, DBNull.Value)
                Return
            End If

            multiCastAppearances(appearanceItem) = obj
            AddHandler appearanceItem.SubObjectPropChanged, multicastAppearancePropChangeHandler
        End Sub

        ''' <summary>
        ''' Reverses SetMulticastAppearance. A set shrunk to one member is collapsed back to that
        ''' single object. When the last user of an appearance is removed, its handler is detached,
        ''' and the outer map is dropped once it is empty. An obj that is not registered leaves
        ''' everything unchanged.
        ''' </summary>
        Friend Sub RemoveMulticastAppearance(ByVal appearanceItem As AppearanceBase, ByVal obj As Object)
            If multiCastAppearances IsNot Nothing Then
                Dim existing As Object = multiCastAppearances(appearanceItem)

                If TypeOf existing Is Hashtable Then
                    Dim table As Hashtable = DirectCast(existing, Hashtable)
                    table.Remove(obj)

                    ' Collapsing the set to one member keeps the handler attached, because one
                    ' user remains.
                    If 1 = table.Count Then
                        Dim enumerator As IEnumerator = table.GetEnumerator()
                        enumerator.MoveNext()
                        multiCastAppearances(appearanceItem) = DirectCast(enumerator.Current, DictionaryEntry).Key
                        table.Clear()
                        table = Nothing
                        Return
                    End If
                ElseIf existing Is obj Then
                    multiCastAppearances.Remove(appearanceItem)
                    RemoveHandler appearanceItem.SubObjectPropChanged, multicastAppearancePropChangeHandler

                    If multiCastAppearances.Count = 0 Then
                        multiCastAppearances.Clear()
                        multiCastAppearances = Nothing
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Keeps the grid control's BackColor equal to the BackColor of the layout's default
        ''' appearance. This applies only to the display layout of an attached grid.
        ''' </summary>
        Private Sub SynchGridBackColor()
            If IsDisplayLayout AndAlso _grid IsNot Nothing Then
                _grid.BackColor = GetAppearance(UltraGridLayout.LayoutAppearanceIndex.Default).BackColor
            End If
        End Sub

        ''' <summary>
        ''' Uses DefaultableBoolean, so Default leaves the decision to resolution code elsewhere,
        ''' while True and False are explicit. Only a changed value is validated and announced.
        ''' </summary>
        <Description("Determines if the grid's caption area will be displayed."), Category("Display")> _
        Public Property CaptionVisible() As DefaultableBoolean
            Get
                Return _captionVisible
            End Get
            Set(ByVal Value As DefaultableBoolean)
                If Value <> _captionVisible Then
                    GridUtils.ValidateEnum("CaptionVisible", GetType(DefaultableBoolean), Value)
                    _captionVisible = Value
                    NotifyPropChange(PropertyIds.CaptionVisible)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeCaptionVisible() As Boolean
            Return CaptionVisible <> DefaultableBoolean.Default
        End Function

        Public Sub ResetCaptionVisible()
            CaptionVisible = DefaultableBoolean.Default
        End Sub

        ''' <summary>
        ''' Loaded once and cached. The color of the top-left pixel is taken as the background
        ''' color, and every pixel of exactly that color becomes fully transparent in a new 32bpp
        ''' ARGB copy. For example, in a 16×16 bitmap whose corner is some color C, every C pixel
        ''' gets alpha 0 and the rest are copied unchanged. A missing or zero-sized bitmap is cached
        ''' as it is.
        ''' </summary>
        Friend ReadOnly Property DataErrorImageFromResource() As Image
            Get
                If _dataErrorImageFromResource Is Nothing Then
                    Dim resourceImage As Bitmap = DirectCast(GetImageFromResourse("DataErrorImage.bmp"), Bitmap)

                    If resourceImage IsNot Nothing AndAlso resourceImage.Width > 0 AndAlso resourceImage.Height > 0 Then
                        Dim imageWidth As Integer = resourceImage.Width
                        Dim imageHeight As Integer = resourceImage.Height
                        Dim transparentImage As New Bitmap(imageWidth, imageHeight, PixelFormat.Format32bppArgb)
                        Dim transparentColor As Color = resourceImage.GetPixel(0, 0)

                        For x As Integer = 0 To imageWidth - 1
                            For y As Integer = 0 To imageHeight - 1
                                Dim pixel As Color = resourceImage.GetPixel(x, y)

                                If pixel = transparentColor Then
                                    transparentImage.SetPixel(x, y, Color.FromArgb(0, pixel))
                                Else
                                    transparentImage.SetPixel(x, y, pixel)
                                End If
                            Next
                        Next

                        _dataErrorImageFromResource = transparentImage
                        ' The copy replaces the loaded bitmap, so the original is disposed once
                        ' its pixels have been read.
                        resourceImage.Dispose()
                    Else
                        _dataErrorImageFromResource = resourceImage
                    End If
                End If

                Return _dataErrorImageFromResource
            End Get
        End Property

        ''' <summary>
        ''' A counter bumped by BumpColumnHeaderHeightVersionNumber. Holders of an earlier value can
        ''' compare to see that header heights need re-measuring.
        ''' </summary>
        Friend ReadOnly Property ColumnHeaderHeightVersionNumber() As Integer
            Get
                Return _columnHeaderHeightVersionNumber
            End Get
        End Property

        Friend Sub BumpColumnHeaderHeightVersionNumber()
            _columnHeaderHeightVersionNumber += 1
        End Sub

        ''' <summary>
        ''' Controls how newly found columns are treated. Only a changed value is validated and
        ''' announced; the default is Show.
        ''' </summary>
        <LocalizedCategory("LC_Behavior"), LocalizedDescription("LDR_UltraGridLayout_P_NewColumnLoadStyle")> _
        Public Property NewColumnLoadStyle() As NewColumnLoadStyle
            Get
                Return _newColumnLoadStyle
            End Get
            Set(ByVal Value As NewColumnLoadStyle)
                If Value <> _newColumnLoadStyle Then
                    GridUtils.ValidateEnum(GetType(NewColumnLoadStyle), Value)
                    _newColumnLoadStyle = Value
                    NotifyPropChange(PropertyIds.NewColumnLoadStyle)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeNewColumnLoadStyle() As Boolean
            Return Infragistics.Win.UltraWinGrid.NewColumnLoadStyle.Show <> _newColumnLoadStyle
        End Function

        Public Sub ResetNewColumnLoadStyle()
            Me.NewColumnLoadStyle = Infragistics.Win.UltraWinGrid.NewColumnLoadStyle.Show
        End Sub

        ''' <summary>
        ''' Controls how newly found bands are treated, with the same validate, store and notify
        ''' sequence as NewColumnLoadStyle and the same default of Show.
        ''' </summary>
        <LocalizedCategory("LC_Behavior"), LocalizedDescription("LDR_UltraGridLayout_P_NewBandLoadStyle")> _
        Public Property NewBandLoadStyle() As NewBandLoadStyle
            Get
                Return _newBandLoadStyle
            End Get
            Set(ByVal Value As NewBandLoadStyle)
                If Value <> _newBandLoadStyle Then
                    GridUtils.ValidateEnum(GetType(NewBandLoadStyle), Value)
                    _newBandLoadStyle = Value
                    NotifyPropChange(PropertyIds.NewBandLoadStyle)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeNewBandLoadStyle() As Boolean
            Return Infragistics.Win.UltraWinGrid.NewBandLoadStyle.Show <> _newBandLoadStyle
        End Function

        Public Sub ResetNewBandLoadStyle()
            Me.NewBandLoadStyle = Infragistics.Win.UltraWinGrid.NewBandLoadStyle.Show
        End Sub

        ''' <summary>
        ''' A non-Nothing boxed override takes precedence over the public property; with no
        ''' override, the property value is in effect.
        ''' </summary>
        Friend ReadOnly Property NewColumnLoadStyleInEffect() As NewColumnLoadStyle
            Get
                If newColumnLoadStyleOverride IsNot Nothing Then
                    Return CType(newColumnLoadStyleOverride, NewColumnLoadStyle)
                End If

                Return Me.NewColumnLoadStyle
            End Get
        End Property

        ''' <summary>
        ''' Same precedence as NewColumnLoadStyleInEffect: the boxed override when set, otherwise
        ''' the NewBandLoadStyle property.
        ''' </summary>
        Friend ReadOnly Property NewBandLoadStyleInEffect() As NewBandLoadStyle
            Get
                If newBandLoadStyleOverride IsNot Nothing Then
                    Return CType(newBandLoadStyleOverride, NewBandLoadStyle)
                End If

                Return Me.NewBandLoadStyle
            End Get
        End Property

        Friend ReadOnly Property InApplyLoadedBands() As Boolean
            Get
                Return _inApplyLoadedBands
            End Get
        End Property

        ''' <summary>
        ''' Picks the row that page up or page down should move to within the active row scroll
        ''' region. The cell actions and the row actions share this logic and differ only in the
        ''' byCell argument. With no start row, the first visible row of the first band is used as
        ''' the start.
        ''' </summary>
        Friend Function PerformPageUpDownHelper(ByVal action As UltraGridAction, ByVal startRow As UltraGridRow) As UltraGridRow
            Dim scrollRegion As RowScrollRegion = _grid.ActiveRowScrollRegion
            Dim byCell As Boolean = UltraGridAction.PageUpCell = action OrElse UltraGridAction.PageDownCell = action

            If startRow Is Nothing AndAlso Bands IsNot Nothing AndAlso Bands.Count > 0 Then
                startRow = scrollRegion.GetFirstVisibleRow(Bands(0), byCell, False)
            End If

            Dim resultRow As UltraGridRow = Nothing

            If startRow IsNot Nothing AndAlso scrollRegion IsNot Nothing Then
                If UltraGridAction.PageUpCell = action OrElse UltraGridAction.PageUpRow = action Then
                    Dim isFixedTop As Boolean = FixedRowStyle.Top = startRow.FixedResolvedLocation
                    Dim firstRow As UltraGridRow = scrollRegion.GetFirstVisibleRow(startRow.Band, byCell, Not isFixedTop)

                    ' AndAlso binds tighter than OrElse, so a scroll happens when the start row is
                    ' not fixed at the top and is already the first visible row, or when no first
                    ' row was found. Otherwise the move stays on the current page and goes to its
                    ' first row.
                    If Not isFixedTop AndAlso startRow Is firstRow OrElse firstRow Is Nothing Then
                        scrollRegion.KybdScroll(ScrollEventType.LargeDecrement)
                        resultRow = scrollRegion.GetFirstVisibleRow(startRow.Band, byCell, True)

                        ' If scrolling did not yield a different row, the lookup is repeated with
                        ' the final argument False, so the result is not simply the start row
                        ' again.
                        If resultRow Is Nothing OrElse resultRow Is startRow Then
                            resultRow = scrollRegion.GetFirstVisibleRow(startRow.Band, byCell, False)
                        End If
                    Else
                        resultRow = firstRow
                    End If
                ElseIf UltraGridAction.PageDownCell = action OrElse UltraGridAction.PageDownRow = action Then
                    Dim isFixedBottom As Boolean = FixedRowStyle.Bottom = startRow.FixedResolvedLocation
                    Dim lastRow As UltraGridRow = scrollRegion.GetLastVisibleRow(startRow.Band, byCell, Not isFixedBottom)

                    ' When the start row is already the last visible row and also the very last
                    ' row of the view, the page-down stays where it is instead of scrolling.
                    If lastRow IsNot Nothing AndAlso startRow Is lastRow AndAlso ViewStyleImpl.IsLastRow(lastRow) Then
                        resultRow = lastRow
                    ElseIf Not isFixedBottom AndAlso (startRow Is lastRow OrElse lastRow Is Nothing) Then
                        scrollRegion.KybdScroll(ScrollEventType.LargeIncrement)
                        resultRow = scrollRegion.GetLastVisibleRow(startRow.Band, byCell, True)

                        If resultRow Is Nothing OrElse resultRow Is startRow Then
                            resultRow = scrollRegion.GetLastVisibleRow(startRow.Band, byCell, False)
                        End If
                    Else
                        resultRow = lastRow
                    End If
                End If
            End If

            Return resultRow
        End Function

        ''' <summary>
        ''' Bumps the sort version and the group-by hierarchy version of each band that has sorted
        ''' columns, and then dirties the grid element once, whether or not any band was bumped.
        ''' </summary>
        Friend Sub BumpSortVersionNumber()
            If _bands Is Nothing Then
                Return
            End If

            For Each band As UltraGridBand In _bands
                If band.HasSortedColumns Then
                    band.SortedColumns.BumpSortVersion()
                    band.BumpGroupByHierarchyVersion()
                End If
            Next

            DirtyGridElement(True)
        End Sub

        ''' <summary>
        ''' Orders rows by position in their lists, comparing ancestors first, so rows keep the
        ''' hierarchy order of their parents.
        ''' </summary>
        Friend Class ListIndexComparer
            Implements IComparer

            ''' <summary>
            ''' Recurses up through the parents while both rows have one, and decides at the first
            ''' ancestor level that differs. For example, rows whose parents have ListIndex 0 and 1
            ''' sort in that order whatever their own indexes. When only one row has a parent, the
            ''' recursion stops and the rows' own ListIndex values decide.
            ''' </summary>
            Private Function AncestorRowIndexComparer(ByVal row1 As UltraGridRow, ByVal row2 As UltraGridRow) As Integer
                Dim result As Integer

                If row1.ParentRow IsNot Nothing AndAlso row2.ParentRow IsNot Nothing Then
                    result = AncestorRowIndexComparer(row1.ParentRow, row2.ParentRow)

                    If result <> 0 Then
                        Return result
                    End If
                End If

                Dim index1 As Integer = row1.ListIndex
                Dim index2 As Integer = row2.ListIndex

                If index1 < index2 Then
                    Return -1
                End If

                If index1 > index2 Then
                    Return 1
                End If

                Return 0
            End Function

            ''' <summary>
            ''' When either argument is not an UltraGridRow the result is -1, whatever the order of
            ''' the arguments.
            ''' </summary>
            Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
                Dim row1 As UltraGridRow = TryCast(x, UltraGridRow)
                Dim row2 As UltraGridRow = TryCast(y, UltraGridRow)

                If row1 IsNot Nothing AndAlso row2 IsNot Nothing Then
                    Return AncestorRowIndexComparer(row1, row2)
                End If

                Return -1
            End Function

        End Class

#Region "LayoutTypeConverter class"

        ''' <summary>
        ''' Lets designer code serialization rebuild a layout through a constructor call. Further
        ''' property values are serialized separately.
        ''' </summary>
        Public NotInheritable Class LayoutTypeConverter
            Inherits ExpandableObjectConverter

            Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As System.Type) As Boolean

                ' Support serializing the DropDownLayout and DisplayLayout off the
                ' UltraDropDown and UltraCombo.
                '
                If destinationType Is GetType(InstanceDescriptor) Then
                    Return True

                End If

                Return MyBase.CanConvertTo(context, destinationType)

            End Function

            Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
                If Nothing Is destinationType Then
                    Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_20"))
                End If

                ' Support serializing the DropDownLayout and DisplayLayout off the
                ' UltraDropDown and UltraCombo.
                '
                If destinationType Is GetType(InstanceDescriptor) AndAlso TypeOf value Is UltraGridLayout Then
                    Dim layout As UltraGridLayout = CType(value, UltraGridLayout)
                    Dim ctor As ConstructorInfo
                    ' A layout with a non-empty Key is recreated with the String constructor
                    ' taking that key; any other layout uses the parameterless constructor.
                    Dim isNamed As Boolean = Not (layout.Key Is Nothing) AndAlso layout.Key.Length > 0
                    If isNamed Then
                        ctor = GetType(UltraGridLayout).GetConstructor(New Type() {GetType(String)})
                    Else
                        ctor = GetType(UltraGridLayout).GetConstructor(New Type() {})
                    End If

                    If Not (ctor Is Nothing) Then
                        If isNamed Then
                            ' The third argument, False, marks the descriptor as incomplete, so
                            ' the serializer also writes the layout's properties after the
                            ' constructor call.
                            Return New InstanceDescriptor(ctor, New Object() {layout.Key}, False)
                        Else
                            Return New InstanceDescriptor(ctor, New Object() {}, False)
                        End If
                    End If

                End If

                ' The base converter handles other target types, and also this case if the
                ' expected constructor cannot be found.
                Return MyBase.ConvertTo(context, culture, value, destinationType)

            End Function

        End Class

        Partial Public NotInheritable Class DisplayLayoutTypeConverter
            Inherits ExpandableObjectConverter

            ''' <summary>
            ''' For a layout owned by an UltraDropDownBase, the returned descriptors are those that
            ''' FilterOutProperty does not reject; other layouts get the base collection unchanged.
            ''' Two passes are made, first counting and then copying, so the array is sized exactly.
            ''' If every property is rejected, the length is 0 and Dim properties(-1) yields an
            ''' empty array.
            ''' </summary>
            Public Overrides Function GetProperties( _
                ByVal context As ITypeDescriptorContext, _
                ByVal value As Object, _
                ByVal attributes() As Attribute) _
                As PropertyDescriptorCollection

                Dim descriptors As PropertyDescriptorCollection = MyBase.GetProperties(context, value, attributes)
                Dim layout As UltraGridLayout = TryCast(value, UltraGridLayout)

                If descriptors IsNot Nothing AndAlso layout IsNot Nothing AndAlso TypeOf layout._grid Is UltraDropDownBase Then
                    Dim len As Integer = 0
                    Dim i As Integer
                    For i = 0 To descriptors.Count - 1
                        If Not Me.FilterOutProperty(descriptors(i)) Then
                            len += 1
                        End If
                    Next

                    Dim properties(len - 1) As PropertyDescriptor
                    Dim j As Integer = 0
                    For k As Integer = 0 To descriptors.Count - 1
                        If Not Me.FilterOutProperty(descriptors(k)) Then
                            properties(j) = descriptors(k)
                            j += 1
                        End If
                    Next

                    Return New PropertyDescriptorCollection(properties)
                End If

                Return descriptors
            End Function

        End Class

#End Region 'LayoutTypeConverter class

    End Class

End Namespace
