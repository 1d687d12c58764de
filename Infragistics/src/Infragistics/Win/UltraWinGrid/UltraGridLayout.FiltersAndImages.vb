' Extends the grid layout with the filter-row operator machinery and with the images the grid
' draws by default. A lazily built flat table of six-slot records links each filter drop-down item
' to its comparison operator, default value, localized name, symbol text and a cached image. The
' lookup functions scan that table, and LoadFilterOperatorValueList turns it into value list
' items, either straight from the table or by copying from the shared all-operators list once that
' list exists. Image properties return a user-set field when there is one, or else an image loaded
' once from the assembly's manifest resources. Changes reach the display through DirtyGridElement,
' NotifyPropChange and several version counters. A one-entry cache keyed by row and column serves
' repeated cell appearance lookups until DirtyCachedCellAppearanceData clears it.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.IO
Imports Microsoft.Win32
Imports Infragistics.Shared
Imports Infragistics.Win.UltraWinScrollBar
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinMaskedEdit
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.Misc
Imports Infragistics.Win
Imports Infragistics.Win.UIElementFilters
Imports System.ComponentModel.Design.Serialization
Imports System.Runtime.Serialization
Imports Infragistics.Win.UltraWinGrid.Design
Imports System.Security
Imports System.Security.Permissions
Imports System.Reflection
Imports System.Windows.Forms
Imports System.Drawing.Design
Imports System.Drawing

Namespace Infragistics.Win.UltraWinGrid

    Partial Public Class UltraGridLayout
        Inherits Infragistics.Shared.KeyedSubObjectBase
        Implements ICloneable, ISelectionStrategyProvider, ISerializable, IImageListProvider, ISupportPresets

#Region "FilterOperator* Functions"
        ''' <summary>
        ''' Returns the EditorWithCombo editor used for filter operator cell/text
        ''' editing.
        ''' </summary>
        ''' <param name="column"></param>
        ''' <returns></returns>
        Friend Function GetFilterOperatorEditor(ByVal column As UltraGridColumn) As EmbeddableEditorBase
            ' Two editors are kept, chosen by the column's resolved operator location. Every
            ' column with that location shares the same lazily created instance, so per-column
            ' state must not be stored on the returned editor.
            If FilterOperatorLocation.AboveOperand = column.FilterOperatorLocationResolved Then
                If Nothing Is Me.filterOperatorEditor_AboveOperand Then
                    Me.filterOperatorEditor_AboveOperand = New EditorWithCombo()
                End If

                Return Me.filterOperatorEditor_AboveOperand
            Else
                ' Add a transparent button with a set width to the editor. We need that to calculate 
                ' the edit area for inline EmbeddableEditorBase. Check for it in the
                ' EmbeddableEditorBase.UseEditorButton property.
                '
                If Nothing Is Me.filterOperatorEditor_WithOperand Then
                    ' Built only once and then reused by every column whose operator is not above
                    ' the operand.
                    Dim editor As New EditorWithCombo()
                    editor.ButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Never

#If INFRAGISTICS_EDITORS Then
                    Dim button As New Infragistics.Win.UltraWinEditors.EditorButton()
                    button.Width = 18
                    editor.ButtonsRight.Add(button)
#End If
                    Me.filterOperatorEditor_WithOperand = editor
                End If

                Return Me.filterOperatorEditor_WithOperand
            End If
        End Function

        ''' <summary>
        ''' Scans the six-slot records of filterRowCache, comparing slot 2 (the default value) and
        ''' returning slot 1 (the comparison operator). For example,
        ''' FilterOperatorDefaultValue.Equals matches the first record and returns
        ''' FilterComparisionOperator.Equals.
        ''' </summary>
        Friend Function GetAssociatedFilterComparisionOperator(ByVal defaultValue As FilterOperatorDefaultValue) As FilterComparisionOperator
            Me.InitFilterRowCache()

            ' Step 6 visits only the first slot of each record, so i + 1 through i + 5 index the
            ' other fields of that same record.
            For i As Integer = 0 To Me.filterRowCache.Length - 1 Step 6
                If defaultValue = DirectCast(Me.filterRowCache(2 + i), FilterOperatorDefaultValue) Then
                    Return DirectCast(Me.filterRowCache(1 + i), FilterComparisionOperator)
                End If
            Next

            ' Reached when no record holds the given default value.
            Return FilterComparisionOperator.Custom
        End Function

        ''' <summary>
        ''' Same scan as above, but it matches slot 1 (the comparison operator) and returns slot 0
        ''' (the drop-down item flag).
        ''' </summary>
        Friend Function GetAssociatedFilterDropDownItem(ByVal comparisonOperator As FilterComparisionOperator) As FilterOperatorDropDownItems
            Me.InitFilterRowCache()

            For i As Integer = 0 To Me.filterRowCache.Length - 1 Step 6
                If comparisonOperator = DirectCast(Me.filterRowCache(1 + i), FilterComparisionOperator) Then
                    Return DirectCast(Me.filterRowCache(i), FilterOperatorDropDownItems)
                End If
            Next

            ' None is returned when the operator has no record.
            Return FilterOperatorDropDownItems.None
        End Function

        ''' <summary>
        ''' Chains the two lookups. A default value with no record becomes Custom and then, unless a
        ''' record holds Custom, None.
        ''' </summary>
        Friend Function GetAssociatedFilterDropDownItem(ByVal defaultValue As FilterOperatorDefaultValue) As FilterOperatorDropDownItems
            Return Me.GetAssociatedFilterDropDownItem(Me.GetAssociatedFilterComparisionOperator(defaultValue))
        End Function

        ''' <summary>
        ''' Builds the picture for one operator. It first tries a resource image named after the
        ''' operator, and otherwise draws the symbol text in black onto a transparent bitmap sized
        ''' to fit that text. The caller stores the result in slot 5 of the cache record, and
        ''' ClearFilterRowCache disposes it there.
        ''' </summary>
        Private Function GetFilterComparisonOperatorSymbolHelper(ByVal filterOperator As FilterComparisionOperator, ByVal symbol As String) As Image
            Dim cachedGraphics As Graphics = Nothing
            Dim imageGraphics As Graphics = Nothing
            Dim tempFont As Font = Nothing
            Dim resultImage As Image = Nothing

            Try
                ' First try loading the image from the resource file
                ' 
                '=============================================================
                resultImage = Me.GetImageFromResourse("Images.FilterOp_" & filterOperator.ToString() & ".png")

                If Nothing IsNot resultImage Then
                    ' Only bitmaps are padded. A padded copy replaces the loaded image, and the
                    ' original is disposed once it has been copied.
                    If TypeOf resultImage Is Bitmap Then
                        ' The filter operator images from resource assembly are consistent with the filter dropdown editor
                        ' image for the last item in the editor items.
                        ' 
                        Dim imageNew As Image = GridUtils.AddPadding(CType(resultImage, Bitmap), New Infragistics.Win.Layout.Insets(1, 0, 0, 0), Color.Transparent)
                        resultImage.Dispose()
                        resultImage = imageNew
                    End If

                    ' The Finally block still runs on this return, but all three disposables are
                    ' still Nothing at this point, so it releases nothing.
                    Return resultImage
                End If
                '=============================================================

                Dim ai As New AppearanceData()

                ' An empty AppearanceData is passed, so the size comes from default appearance
                ' settings and the symbol text. The same AppearanceData then supplies the font.
                Dim textSize As Size = Me.CalculateFontSize(ai, symbol)

                Dim textFont As Font = Me.FontDefault

                tempFont = ai.CreateFont(textFont)

                ' CreateFont may return Nothing. FontDefault is used then, and it is not disposed
                ' because tempFont stays Nothing.
                If Nothing IsNot tempFont Then
                    textFont = tempFont
                End If

                cachedGraphics = Me.GetCachedGraphics()

                ' The bitmap is created against the cached Graphics so that its resolution matches
                ' the device the grid measures with.
                Dim annotationMap As New Bitmap(textSize.Width, textSize.Height, cachedGraphics)
                Dim rect As New Rectangle(0, 0, annotationMap.Width, annotationMap.Height)

                imageGraphics = Graphics.FromImage(annotationMap)

                ' The new bitmap is filled transparent before drawing, so only the glyphs are
                ' visible on the operator item.
                imageGraphics.FillRectangle(Brushes.Transparent, rect)

                imageGraphics.DrawString(symbol, textFont, Brushes.Black, rect)

                ' save off the image
                '
                resultImage = annotationMap
                Return annotationMap
            Finally

                ' Cleanup runs on both paths. The cached Graphics is handed back rather than
                ' disposed, while the image Graphics and temporary font are owned here and
                ' disposed. The drawing is already finished, so disposing the font does not affect
                ' the returned bitmap.
                If Nothing IsNot cachedGraphics Then
                    Me.ReleaseCachedGraphics(cachedGraphics)
                End If

                If Nothing IsNot imageGraphics Then
                    imageGraphics.Dispose()
                End If

                If Nothing IsNot tempFont Then
                    tempFont.Dispose()
                End If
            End Try
        End Function

        ''' <summary>
        ''' Returns the string form of slot 3 for the matching operator. That slot holds the
        ''' LocalizedResourceGetter built in InitFilterRowCache, or the raw resource key when
        ''' parsing skipped the record. An empty string means the operator has no record.
        ''' </summary>
        Friend Function GetFilterComparisonOperatorName(ByVal comparisonOperator As FilterComparisionOperator) As String
            Me.InitFilterRowCache()

            For i As Integer = 0 To Me.filterRowCache.Length - 1 Step 6
                If comparisonOperator = DirectCast(Me.filterRowCache(1 + i), FilterComparisionOperator) Then
                    Return Me.filterRowCache(3 + i).ToString()
                End If
            Next

            Return String.Empty
        End Function

#Region "InitFilterRowCache Method"
        ''' <summary>
        ''' Builds the table only once, so repeated calls from every lookup cost only a null check.
        ''' ClearFilterRowCache sets the field back to Nothing to force a rebuild.
        ''' </summary>
        Friend Sub InitFilterRowCache()
            If Me.filterRowCache IsNot Nothing Then
                Return
            End If

            ' Each record has six slots: drop-down item, comparison operator, default value,
            ' resource key, symbol text and image. Slots 1, 2 and 5 start as Nothing; slots 1 and
            ' 2 are filled below, and slot 5 is filled the first time an operator image is needed.
            ' Sixteen records give 96 entries.
            Me.filterRowCache = New Object() { _
                FilterOperatorDropDownItems.Equals, Nothing, Nothing, "RowFilterDropDownEquals", "=", Nothing, _
                FilterOperatorDropDownItems.NotEquals, Nothing, Nothing, "RowFilterDropDownNotEquals", "!=", Nothing, _
                FilterOperatorDropDownItems.LessThan, Nothing, Nothing, "RowFilterDropDownLessThan", "<", Nothing, _
                FilterOperatorDropDownItems.LessThanOrEqualTo, Nothing, Nothing, "RowFilterDropDownLessThanOrEqualTo", "<=", Nothing, _
                FilterOperatorDropDownItems.GreaterThan, Nothing, Nothing, "RowFilterDropDownGreaterThan", ">", Nothing, _
                FilterOperatorDropDownItems.GreaterThanOrEqualTo, Nothing, Nothing, "RowFilterDropDownGreaterThanOrEqualTo", ">=", Nothing, _
                FilterOperatorDropDownItems.Like, Nothing, Nothing, "RowFilterDropDownLike", "L", Nothing, _
                FilterOperatorDropDownItems.Match, Nothing, Nothing, "RowFilterDropDownMatch", "M", Nothing, _
                FilterOperatorDropDownItems.StartsWith, Nothing, Nothing, "RowFilterDropDown_Operator_StartsWith", "T..", Nothing, _
                FilterOperatorDropDownItems.Contains, Nothing, Nothing, "RowFilterDropDown_Operator_Contains", "..T..", Nothing, _
                FilterOperatorDropDownItems.EndsWith, Nothing, Nothing, "RowFilterDropDown_Operator_EndsWith", "..T", Nothing, _
                FilterOperatorDropDownItems.DoesNotStartWith, Nothing, Nothing, "RowFilterDropDown_Operator_DoesNotStartWith", "!T..", Nothing, _
                FilterOperatorDropDownItems.DoesNotContain, Nothing, Nothing, "RowFilterDropDown_Operator_DoesNotContain", "!..T..", Nothing, _
                FilterOperatorDropDownItems.DoesNotEndWith, Nothing, Nothing, "RowFilterDropDown_Operator_DoesNotEndWith", "!..T", Nothing, _
                FilterOperatorDropDownItems.DoesNotMatch, Nothing, Nothing, "RowFilterDropDown_Operator_DoesNotMatch", "!M", Nothing, _
                FilterOperatorDropDownItems.NotLike, Nothing, Nothing, "RowFilterDropDown_Operator_NotLike", "!L", Nothing _
            }

            ' Both other enums are looked up by the drop-down item's member name, so an operator
            ' only gets a record filled here when its name exists in FilterComparisionOperator and
            ' in FilterOperatorDefaultValue.
            For i As Integer = 0 To Me.filterRowCache.Length - 1 Step 6
                Dim filterOperator As FilterOperatorDropDownItems = DirectCast(Me.filterRowCache(i), FilterOperatorDropDownItems)

                Try
                    Dim filterOperatorString As String = filterOperator.ToString()
                    ' Enum.Parse throws when the name is missing, and the Catch below relies on
                    ' that.
                    Dim parsedComparisonOperator As FilterComparisionOperator = DirectCast([Enum].Parse(GetType(FilterComparisionOperator), filterOperatorString), FilterComparisionOperator)
                    Me.filterRowCache(1 + i) = parsedComparisonOperator

                    Dim parsedDefaultValue As FilterOperatorDefaultValue = DirectCast([Enum].Parse(GetType(FilterOperatorDefaultValue), filterOperatorString), FilterOperatorDefaultValue)
                    Me.filterRowCache(2 + i) = parsedDefaultValue
                Catch
                    ' A failed parse skips the record's remaining work, so slot 3 keeps its plain
                    ' key string. If the second parse fails, slot 1 may already be set while slot
                    ' 2 stays Nothing.
                    Continue For
                End Try

                ' The plain key string is replaced by a localized wrapper that is built from the
                ' same key.
                Me.filterRowCache(3 + i) = New LocalizedResourceGetter(Me.filterRowCache(3 + i).ToString())
            Next
        End Sub
#End Region

        ''' <summary>
        ''' Discards the operator table, its drawn images, the clear-button resource image and the
        ''' shared operator list. The next lookup or list access rebuilds them from scratch.
        ''' </summary>
        Friend Sub ClearFilterRowCache()
            If Nothing IsNot Me.filterRowCache Then
                Dim tempFilterRowCache As Object() = Me.filterRowCache
                ' The field is set to Nothing before the images are disposed. A call to
                ' InitFilterRowCache made after this point therefore builds a new table instead of
                ' handing out the disposed images.
                Me.filterRowCache = Nothing

                For i As Integer = 0 To tempFilterRowCache.Length - 1 Step 6
                    ' Only slot 5 holds images, and it is still Nothing for operators that were
                    ' never shown.
                    If TypeOf tempFilterRowCache(5 + i) Is Image Then
                        DirectCast(tempFilterRowCache(5 + i), Image).Dispose()
                    End If
                Next
            End If

            If Nothing IsNot Me._filterClearButtonImageFromResource Then
                Me._filterClearButtonImageFromResource.Dispose()
                Me._filterClearButtonImageFromResource = Nothing
            End If

            ' The shared list must be dropped too, because its items reference the images that
            ' were just disposed.
            Me.InternalResetFilterOperatorsValueList()
        End Sub

        ''' <summary>
        ''' Unhooks and disposes the shared all-operators list. FilterOperatorValueListAll creates a
        ''' new one on its next access.
        ''' </summary>
        Friend Sub InternalResetFilterOperatorsValueList()
            If Me._filterOperatorValueListAll IsNot Nothing Then
                ' The handler is removed before disposal so the discarded list can no longer
                ' report property changes to this layout.
                RemoveHandler _filterOperatorValueListAll.SubObjectPropChanged, Me.SubObjectPropChangeHandler

                Me._filterOperatorValueListAll.Dispose()
                Me._filterOperatorValueListAll = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Fills valueList with the operators whose flags appear in items. Any existing items are
        ''' removed first, so calling it again replaces the list rather than adding to it.
        ''' </summary>
        Friend Sub LoadFilterOperatorValueList(ByVal valueList As ValueList, _
            ByVal items As FilterOperatorDropDownItems)

            valueList.ValueListItems.Clear()
            Me.InitFilterRowCache()

            ' combine the filterOperatorValueListAll list with this list
            '
            If Nothing IsNot Me._filterOperatorValueListAll AndAlso valueList IsNot Me._filterOperatorValueListAll Then
                ' Once the shared list exists, other lists copy its display settings and its
                ' items, so changes made to FilterOperatorsValueList (removed items, new text or
                ' images) carry over. FilterOperatorValueListAll assigns its field before calling
                ' this method, so while the shared list itself is being built it takes the Else
                ' branch.
                valueList.DisplayStyle = Me._filterOperatorValueListAll.DisplayStyle
                valueList.ScaleItemImage = Me._filterOperatorValueListAll.ScaleItemImage
                valueList.SortStyle = Me._filterOperatorValueListAll.SortStyle
                For Each item As ValueListItem In Me._filterOperatorValueListAll.ValueListItems
                    Dim value As Object = item.DataValue
                    If TypeOf value Is FilterComparisionOperator Then

                        Dim dropdownItem As FilterOperatorDropDownItems = Me.GetAssociatedFilterDropDownItem(DirectCast(value, FilterComparisionOperator))

                        ' An item is kept when its operator's drop-down flag overlaps the mask at
                        ' all. Items whose value is not a comparison operator were already skipped
                        ' above.
                        If 0 <> (dropdownItem And items) Then
                            Dim newItem As New ValueListItem()
                            ' The Appearance object is assigned by reference, not copied, so the
                            ' copy and the shared item use the same appearance instance.
                            newItem.Appearance = item.Appearance
                            newItem.DataValue = item.DataValue
                            newItem.DisplayText = item.DisplayText
                            newItem.Tag = item.Tag
                            valueList.ValueListItems.Add(newItem)
                        End If

                    End If
                Next

            Else
                ' Built straight from the table: text plus picture, with images left at their
                ' natural size.
                valueList.DisplayStyle = ValueListDisplayStyle.DisplayTextAndPicture
                valueList.ScaleItemImage = ScaleImage.Never

                Dim length As Integer = Me.filterRowCache.Length
                For i As Integer = 0 To length - 1 Step 6

                    Dim numOperator As FilterOperatorDropDownItems = _
                        DirectCast(Me.filterRowCache(i), FilterOperatorDropDownItems)

                    Dim enumOperator As FilterComparisionOperator = _
                        DirectCast(Me.filterRowCache(1 + i), FilterComparisionOperator)

                    ' A record is included only when every bit of its flag is in items. For
                    ' example, with items = Equals Or LessThan, the LessThan record passes and the
                    ' NotEquals record does not.
                    If numOperator = (numOperator And items) Then

                        Dim displayText As String = Me.filterRowCache(3 + i).ToString()
                        Dim symbol As String = Me.filterRowCache(4 + i).ToString()
                        Dim operatorImage As Image = DirectCast(Me.filterRowCache(5 + i), Image)

                        ' Operator images are drawn once and stored in the record, so later lists
                        ' reuse the same image objects.
                        If operatorImage Is Nothing Then
                            operatorImage = Me.GetFilterComparisonOperatorSymbolHelper(enumOperator, symbol)
                            Me.filterRowCache(5 + i) = operatorImage
                        End If

                        ' The comparison operator becomes the item's data value, which is what the
                        ' merge branch above tests with TypeOf.
                        Dim vli As ValueListItem = valueList.ValueListItems.Add(enumOperator, displayText)

                        If Not operatorImage Is Nothing Then
                            vli.Appearance.Image = operatorImage
                        End If

                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Created on first access and loaded with every operator. It is then hooked to the
        ''' layout's property change handler so that edits to the list are reported as layout
        ''' changes.
        ''' </summary>
        Friend ReadOnly Property FilterOperatorValueListAll() As ValueList
            Get
                If Me._filterOperatorValueListAll Is Nothing Then
                    Me._filterOperatorValueListAll = New ValueList()

                    Me.LoadFilterOperatorValueList(Me._filterOperatorValueListAll, FilterOperatorDropDownItems.All)
                    AddHandler _filterOperatorValueListAll.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Return Me._filterOperatorValueListAll
            End Get
        End Property


        <LocalizedCategory("LC_Display"), _
        LocalizedDescription("LD_UltraGridLayout_P_FilterOperatorsValueList"), _
        DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
        Browsable(False)> _
        Public ReadOnly Property FilterOperatorsValueList() As ValueList
            Get
                ' Returns the same shared instance that other operator lists copy from, so changes
                ' to it affect every list loaded afterwards.
                Return Me.FilterOperatorValueListAll
            End Get
        End Property

        ''' <summary>
        ''' Resets the <see cref="FilterOperatorsValueList"/> property.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">
        ''' By default, when the filter drop down is opened, it displays filter
        ''' operators that are appropriate for the column's data type and
        ''' shows them all. The FilterOperatorsValueList gives the application
        ''' the ability to customize the list of filter operators that are 
        ''' displayed. It should be noted that the grid optimizes the display
        ''' operators that get displayed at run time. Eg. those operators that
        ''' are already used in the existing filter conditions do not get 
        ''' displayed again. Also, it automatically selects the operator most
        ''' appropriate for the condition based on the choices the end-user
        ''' makes.
        ''' </p>
        ''' </remarks>
        Public Sub ResetFilterOperatorsValueList()
            Me.InternalResetFilterOperatorsValueList()
        End Sub

        ''' <summary>
        ''' Combo and DropDownList styles share one combo editor, and the other non-column styles
        ''' share one text editor. Each is created once per layout and reused by all columns.
        ''' </summary>
        Friend Function GetFilterOperandEditor(ByVal column As UltraGridColumn) As EmbeddableEditorBase
            Dim operandStyle As FilterOperandStyle = column.FilterOperandStyleResolved
            Dim editor As EmbeddableEditorBase = Nothing

            Select Case operandStyle
                Case FilterOperandStyle.Combo, FilterOperandStyle.DropDownList
                    If Nothing Is Me.filterRowComboEditor Then
                        Me.filterRowComboEditor = New FilterOperandEditorWithCombo()

                    End If
                    editor = Me.filterRowComboEditor
                Case FilterOperandStyle.UseColumnEditor
                    ' This is the column's own editor, not a filter-specific one, so any state set
                    ' on it is also seen by the column's cells.
                    editor = column.Editor
                Case Else
                    If Nothing Is Me.filterRowTextEditor Then
                        Me.filterRowTextEditor = New EditorWithText()
                    End If
                    editor = Me.filterRowTextEditor
            End Select

            Return editor
        End Function

#End Region ' FilterOperator* Functions

#Region "MaxBandDepth"

        <LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_UltraGridLayout_P_MaxBandDepth")> _
        Public Property MaxBandDepth() As Integer
            Get
                Return Me._maxBandDepth
            End Get
            Set(ByVal value As Integer)
                ' Values are accepted only in the range 1 to UltraGridBand.MAX_BAND_DEPTH
                ' inclusive. Zero, negative or larger values throw.
                If value < 1 OrElse value > UltraGridBand.MAX_BAND_DEPTH Then
                    Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_184"), SR.GetString("LE_ArgumentNullException_335"))
                End If

                If Me._maxBandDepth <> value Then
                    Me._maxBandDepth = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' The default is the maximum depth, so any smaller value is written out.
        ''' </summary>
        Protected Function ShouldSerializeMaxBandDepth() As Boolean
            Return (UltraGridBand.MAX_BAND_DEPTH <> Me.MaxBandDepth)
        End Function

        Public Sub ResetMaxBandDepth()
            Me.MaxBandDepth = UltraGridBand.MAX_BAND_DEPTH
        End Sub

        ''' <summary>
        ''' Reads a separate field rather than _maxBandDepth, so its value need not equal the
        ''' MaxBandDepth property.
        ''' </summary>
        Friend ReadOnly Property MaxBandDepthEnforced() As Integer
            Get
                Return Me.maxBandDepthCurrentlyEnforced
            End Get
        End Property
#End Region

#Region "PriorityScrolling"
        <LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_DisplayLayoutTypeConverter_P_PriorityScrolling")> _
        Public Property PriorityScrolling() As Boolean
            Get
                Return Me._priorityScrolling
            End Get

            Set(ByVal value As Boolean)

                ' Scroll regions are only updated and a change only announced when the value
                ' actually differs.
                If value <> Me._priorityScrolling Then
                    Me._priorityScrolling = value

                    ' Let the user change this instantly at runtime and
                    ' have it be reflected in the resulting scroll behavior
                    Me.SyncronizePriorityScrollingToScrollRegions()

                    Me.NotifyPropChange(PropertyIds.PriorityScrolling)

                End If
            End Set
        End Property

        ''' <summary>
        ''' Copies the layout setting into the scroll bar info of every row and column scroll
        ''' region. A missing collection or a region without scroll bar info is skipped.
        ''' </summary>
        Private Sub SyncronizePriorityScrollingToScrollRegions()

            ' synchronize all the like information
            If Nothing IsNot _rowScrollRegions Then
                For i As Integer = 0 To Me._rowScrollRegions.Count - 1
                    Dim region As ScrollRegionBase = Me._rowScrollRegions.Item(i)
                    If Nothing IsNot region AndAlso region.HasScrollBarInfo Then
                        region.ScrollBarInfo.PriorityScrolling = Me.PriorityScrolling
                    End If
                Next
            End If

            If Nothing IsNot _colScrollRegions Then
                For i As Integer = 0 To Me._colScrollRegions.Count - 1
                    Dim region As ScrollRegionBase = Me._colScrollRegions.Item(i)
                    If Nothing IsNot region AndAlso region.HasScrollBarInfo Then
                        region.ScrollBarInfo.PriorityScrolling = Me.PriorityScrolling
                    End If
                Next
            End If

        End Sub

        ''' <summary>
        ''' The default is False, so only True is serialized.
        ''' </summary>
        Protected Function ShouldSerializePriorityScrolling() As Boolean
            Return Me._priorityScrolling
        End Function

        Public Sub ResetPriorityScrolling()
            Me.PriorityScrolling = False
        End Sub
#End Region



        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LDR_FilterDropDownButtonImage")> _
        Public Property FilterDropDownButtonImage() As Image
            Get
                ' A user-set image takes precedence. Without one, the image loaded from resources
                ' is returned, which can be Nothing if that resource is missing.
                If Nothing IsNot Me._filterDropDownButtonImage Then Return Me._filterDropDownButtonImage

                Return Me.FilterDropDownButtonImageFromResource
            End Get

            Set(ByVal Value As Image)
                If Me._filterDropDownButtonImage IsNot Value Then
                    Dim tempGrid As UltraGrid = TryCast(Me.Grid, UltraGrid)

                    ' Assigning the resource image itself stores Nothing, so ShouldSerialize stays
                    ' False and the getter still falls back to the same image. This happens only
                    ' when Grid is an UltraGrid; otherwise the resource image is stored as a user
                    ' value.
                    If Nothing IsNot tempGrid AndAlso Me.FilterDropDownButtonImageFromResource Is Value Then
                        Me._filterDropDownButtonImage = Nothing
                    Else
                        Me._filterDropDownButtonImage = Value
                    End If

                    Me.DirtyGridElement(False, True)

                    Me.NotifyPropChange(PropertyIds.FilterDropDownButtonImage)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Loaded once from "filter.bmp". If the resource is absent the field stays Nothing, and
        ''' every later access tries to load it again.
        ''' </summary>
        Friend ReadOnly Property FilterDropDownButtonImageFromResource() As Image
            Get
                If Nothing Is Me._filterDropDownButtonImageFromResource Then
                    Me._filterDropDownButtonImageFromResource = Me.GetImageFromResourse("filter.bmp")
                End If

                Return Me._filterDropDownButtonImageFromResource
            End Get
        End Property

        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LDR_FilterDropDownButtonImageActive")> _
        Public Property FilterDropDownButtonImageActive() As Image
            Get
                If Nothing IsNot Me._filterDropDownButtonImageActive Then Return Me._filterDropDownButtonImageActive

                Return Me.FilterDropDownButtonImageFromResourceActive
            End Get

            Set(ByVal Value As Image)
                If Me._filterDropDownButtonImageActive IsNot Value Then
                    ' ShouldSerialize check the default so we don't have to.
                    '
                    If Me.FilterDropDownButtonImageFromResourceActive Is Value Then
                        Me._filterDropDownButtonImageActive = Nothing
                    Else
                        Me._filterDropDownButtonImageActive = Value
                    End If

                    Me.DirtyGridElement(False, True)

                    Me.NotifyPropChange(PropertyIds.FilterDropDownButtonImageActive)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Makes a recolored copy of the inactive resource image and caches it. If that image is
        ''' missing or not a Bitmap, Nothing is returned and the work is attempted again on the next
        ''' access.
        ''' </summary>
        Friend ReadOnly Property FilterDropDownButtonImageFromResourceActive() As Image
            Get
                ' The images from resource are 1 color with one shade for a highlighted region and 
                ' one for shadow.  We can't really use those directly when active so we
                ' need to change what the colors represent.  The active color is the color of the highlighted
                ' region which in the default images is a (120,120,120)
                '
                If Nothing Is Me.defaultActiveFilterDropDownButtonImage Then
                    Dim bmp As Bitmap = TryCast(Me.FilterDropDownButtonImageFromResource, Bitmap)

                    If Nothing IsNot bmp Then
                        ' Pixels are read from the original and written to a copy, so the shared
                        ' inactive image is left unchanged.
                        Dim newBmp As New Bitmap(bmp)

                        For y As Integer = 0 To bmp.Height - 1
                            For x As Integer = 0 To bmp.Width - 1
                                ' Only exact RGB matches are replaced; the alpha channel is not
                                ' compared. For example, a pixel of (220,220,220) becomes
                                ' (0,0,240), and (121,121,121) stays as it is.
                                Dim c As Color = bmp.GetPixel(x, y)

                                ' Consider these shades as active and replace with blue.
                                If (c.R = 120 AndAlso c.G = 120 AndAlso c.B = 120) OrElse _
                                    (c.R = 220 AndAlso c.G = 220 AndAlso c.B = 220) OrElse _
                                    (c.R = 240 AndAlso c.G = 240 AndAlso c.B = 240) Then

                                    ' The three-argument FromArgb produces an opaque color.
                                    c = Color.FromArgb(0, 0, 240)
                                    newBmp.SetPixel(x, y, c)
                                End If
                            Next
                        Next

                        Me.defaultActiveFilterDropDownButtonImage = newBmp
                    End If
                End If

                Return Me.defaultActiveFilterDropDownButtonImage
            End Get
        End Property

        ''' <summary>
        ''' Loaded once and disposed in ClearFilterRowCache, which lets a later access load it
        ''' again.
        ''' </summary>
        Friend ReadOnly Property FilterClearButtonImageFromResource() As Image
            Get
                If Nothing Is Me._filterClearButtonImageFromResource Then
                    Me._filterClearButtonImageFromResource = Me.GetImageFromResourse("Images.FilterClearButton.png")
                End If

                Return Me._filterClearButtonImageFromResource
            End Get
        End Property

        ''' <summary>
        ''' Loaded once from "Images.Filter.png" and then kept for the life of the layout.
        ''' </summary>
        Friend ReadOnly Property FilterRowSelectorImageFromResource() As Image
            Get
                If Nothing Is Me._filterRowSelectorImageFromResource Then
                    Me._filterRowSelectorImageFromResource = Me.GetImageFromResourse("Images.Filter.png")
                End If

                Return Me._filterRowSelectorImageFromResource
            End Get
        End Property

        ''' <summary>
        ''' Loaded once from "sigma.bmp". It is the fallback for SummaryButtonImage.
        ''' </summary>
        Friend ReadOnly Property SummaryButtonImageFromResource() As Image
            Get
                If Nothing Is Me.sigmaImageFromResource Then
                    Me.sigmaImageFromResource = Me.GetImageFromResourse("sigma.bmp")
                End If

                Return Me.sigmaImageFromResource
            End Get
        End Property

        ''' <summary>
        ''' Only a user-set image is serialized. The resource fallback is never written out, because
        ''' the setter stores Nothing for it.
        ''' </summary>
        Protected Function ShouldSerializeFilterDropDownButtonImage() As Boolean
            Return Not Nothing Is Me._filterDropDownButtonImage
        End Function

        Public Sub ResetFilterDropDownButtonImage()
            ' Setting Nothing clears the user image, and the getter then returns the resource
            ' image again.
            Me.FilterDropDownButtonImage = Nothing
        End Sub

        Protected Function ShouldSerializeFilterDropDownButtonImageActive() As Boolean
            Return Not Nothing Is Me._filterDropDownButtonImageActive
        End Function

        Public Sub ResetFilterDropDownButtonImageActive()
            Me.FilterDropDownButtonImageActive = Nothing
        End Sub

        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LDR_SummaryButtonImage")> _
        Public Property SummaryButtonImage() As Image
            Get
                ' Uses the same fallback pattern as the filter button image: a user image first,
                ' otherwise the resource image.
                If Nothing IsNot Me.sigmaImage Then Return Me.sigmaImage

                Return Me.SummaryButtonImageFromResource
            End Get

            Set(ByVal Value As Image)
                If Me.sigmaImage IsNot Value Then
                    ' This resource comparison applies whatever the grid type is, and it keeps the
                    ' default image from being serialized.
                    If Me.SummaryButtonImageFromResource Is Value Then
                        Me.sigmaImage = Nothing
                    Else
                        Me.sigmaImage = Value
                    End If

                    Me.DirtyGridElement(False, True)
                    Me.NotifyPropChange(PropertyIds.SummaryButtonImage)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeSummaryButtonImage() As Boolean
            Return Not Nothing Is Me.sigmaImage
        End Function

        Public Sub ResetSummaryButtonImage()
            Me.SummaryButtonImage = Nothing
        End Sub


        ''' <summary>
        ''' Loaded once from "cardcompress.bmp". It stays Nothing, and the load is tried again, if
        ''' the resource is missing.
        ''' </summary>
        Friend ReadOnly Property CardExpansionImage() As Image
            Get
                If Nothing Is Me._cardExpansionImage Then
                    Me._cardExpansionImage = Me.GetImageFromResourse("cardcompress.bmp")
                End If

                Return Me._cardExpansionImage
            End Get
        End Property


        ''' <summary>
        ''' A copy of CardExpansionImage flipped on both axes, which turns it 180 degrees. It is
        ''' created once, and stays Nothing while the base image is unavailable.
        ''' </summary>
        Friend ReadOnly Property CardExpansionImageInverse() As Image
            Get
                If Nothing Is Me._cardExpansionImageInverse Then
                    Dim img As Image = Me.CardExpansionImage

                    If Not img Is Nothing Then
                        Dim bmp As New Bitmap(img)

                        ' The flip is applied to the new copy, so the cached base image keeps its
                        ' orientation.
                        bmp.RotateFlip(System.Drawing.RotateFlipType.RotateNoneFlipXY)

                        Me._cardExpansionImageInverse = bmp

                    End If

                End If
                Return Me._cardExpansionImageInverse
            End Get
        End Property


        ''' <summary>
        ''' True only when the grid exists, supports themes, and the operating system has themes
        ''' supported, active and applied to application controls. The checks short-circuit in
        ''' order, so Grid is checked for Nothing before it is used.
        ''' </summary>
        Friend ReadOnly Property ThemesBeingUsed() As Boolean
            Get
                Return Nothing IsNot Me.Grid AndAlso _
                    Grid.SupportThemes AndAlso _
                    XPThemes.ThemesSupported AndAlso _
                    XPThemes.IsThemeActive AndAlso _
                    XPThemes.AppControlsThemeThemed

            End Get
        End Property


        ''' <summary>
        ''' Bumping both version counters makes the filtered row set and the scrollable row count be
        ''' recomputed on next use. The grid element is then dirtied so the result is drawn.
        ''' </summary>
        Public Sub RefreshFilters()
            Me.BumpRowFiltersVersion()
            Me.BumpScrollableRowCountVersion()

            Me.DirtyGridElement(True)
        End Sub

        ''' <summary>
        ''' Resolves cell appearance through a one-entry cache keyed by the identity of the row and
        ''' column. Repeated requests for the same cell reuse one full resolution.
        ''' DirtyCachedCellAppearanceData must be called whenever something that affects cell
        ''' appearance changes, because the key alone does not detect it.
        ''' </summary>
        Friend Sub ResolvedCachedCellAppearance(ByVal row As UltraGridRow, ByVal column As UltraGridColumn, ByRef appData As AppearanceData, ByRef flags As AppearancePropFlags)
            ' Only cache flags that fall within the cached range
            If (17179869183L And CLng(flags)) <> CLng(flags) Then
                ' Any requested flag bit outside the cached mask skips the cache and resolves
                ' directly into the caller's data, leaving the cache untouched.
                row.ResolveCellAppearance(column, appData, flags, False, False, False)
                Return
            End If

            ' Resolve the column and the row and cache it.
            If Me.lastResolvedCellColumn IsNot column OrElse Me.lastResolvedCellRow IsNot row Then
                ' Reset this
                '
                Me.lastResolvedCellFlags = AppearancePropFlags.AllRender

                ' Clear this out
                '
                Me.lastResolvedCellAppData = New AppearanceData()

                row.ResolveCellAppearance(column, Me.lastResolvedCellAppData, Me.lastResolvedCellFlags, False, False, False)

                ' Cache the column and the row so we can check it on subsequent calls.
                '
                Me.lastResolvedCellColumn = column
                Me.lastResolvedCellRow = row
            End If

            ' We know what props have been resolved before, simply copy back the info
            '
            If AppearancePropFlags.AllRender = flags Then
                ' A full request takes the cached data whole. The caller's flags are then narrowed
                ' to the bits also left in lastResolvedCellFlags after the full resolve.
                appData = Me.lastResolvedCellAppData
                flags = (flags And Me.lastResolvedCellFlags)
            Else
                ' A partial request merges only the requested properties into the caller's
                ' existing data, and the flags are left as passed.
                AppearanceData.Merge(appData, Me.lastResolvedCellAppData, flags)
            End If
        End Sub

        ''' <summary>
        ''' Clearing both keys makes the next ResolvedCachedCellAppearance call miss even for the
        ''' same row and column. The cached data itself is replaced on that miss.
        ''' </summary>
        Friend Sub DirtyCachedCellAppearanceData()
            ' Set the last resolved cell row and column to be nothing so they don't get referenced
            ' again.
            Me.lastResolvedCellRow = Nothing
            Me.lastResolvedCellColumn = Nothing

        End Sub

        Friend Property RetainRowPropertyCategories() As RowPropertyCategories
            Get
                Return Me._retainRowPropertyCategories
            End Get
            Set(ByVal Value As RowPropertyCategories)
                Me._retainRowPropertyCategories = Value
            End Set
        End Property

        <Browsable(False), DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible), _
            EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never), DefaultValue(False)> _
        Public Property ForceSerialization() As Boolean
            Get
                ' Returns True only for the display layout of a grid in design mode that is
                ' inherited, and only when the layout itself reports nothing to serialize. In
                ' every other case it returns False, matching the DefaultValue, and the setter
                ' ignores what is assigned.
                If Not Me.Grid Is Nothing AndAlso Me.Grid.DesignMode AndAlso Me.IsDisplayLayout Then
                    Dim attr As System.ComponentModel.InheritanceAttribute = Infragistics.Win.Utilities.GetInheritanceAttribute(Grid)

                    If Not attr Is Nothing AndAlso attr.InheritanceLevel = System.ComponentModel.InheritanceLevel.Inherited Then
                        Return Not Me.ShouldSerialize()
                    End If
                End If
                Return False
            End Get
            Set(ByVal value As Boolean)
            End Set
        End Property

        Friend ReadOnly Property RowLayoutVersion() As Integer
            Get
                Return Me._rowLayoutVersion
            End Get
        End Property

        ''' <summary>
        ''' The grid element and column scroll metrics are dirtied before the counter moves, and the
        ''' grand verify version is bumped last.
        ''' </summary>
        Friend Sub BumpRowLayoutVersion()
            Me.DirtyGridElement(True)

            If Not Me._colScrollRegions Is Nothing Then
                Me._colScrollRegions.DirtyMetrics()
            End If

            ' Code comparing against RowLayoutVersion sees the new number and treats its cached
            ' row layout data as stale.
            Me._rowLayoutVersion += 1

            Me.BumpGrandVerifyVersion()
        End Sub

        <Browsable(False)> _
        Public ReadOnly Property IsExportLayout() As Boolean
            Get
                Return Me._isExportLayout
            End Get
        End Property

        ''' <summary>
        ''' Friend setter paired with the read-only public IsExportLayout.
        ''' </summary>
        Friend Sub InternalSetIsExportLayout(ByVal exportLayout As Boolean)
            Me._isExportLayout = exportLayout
        End Sub

        Friend Property CellGoingIntoEditMode() As UltraGridCell
            Get
                Return Me._cellGoingIntoEditMode
            End Get
            Set(ByVal Value As UltraGridCell)
                Me._cellGoingIntoEditMode = Value
            End Set
        End Property

#Region "UseFixedHeaders property code"

        <LocalizedCategory("LC_Behavior"), LocalizedDescription("LDR_UseFixedHeaders")> _
        Public Property UseFixedHeaders() As Boolean
            Get
                Return Me._useFixedHeaders
            End Get
            Set(ByVal Value As Boolean)
                If Value <> Me._useFixedHeaders Then
                    Me._useFixedHeaders = Value


                    ' Bump the ColumnHeader height version
                    ' Notification from grid then call 
                    ' BumpColumnHeaderHeightVersionNumber
                    Me.BumpColumnHeaderHeightVersionNumber()

                    Me.DirtyGridElement(True)

                    Me.ColScrollRegions.DirtyMetrics()

                    Me.SynchronizedColListsDirty = True

                    Me.BumpCellChildElementsCacheVersion()

                    Me.BumpFixedHeadersVerifyVersion()

                    Me.NotifyPropChange(PropertyIds.UseFixedHeaders)

                End If
            End Set
        End Property

        ''' <summary>
        ''' The default is False, so only True is serialized.
        ''' </summary>
        Protected Function ShouldSerializeUseFixedHeaders() As Boolean
            Return Me._useFixedHeaders
        End Function

        Public Sub ResetUseFixedHeaders()
            Me.UseFixedHeaders = False
        End Sub
#End Region

        ''' <summary>
        ''' Reads an icon resource and converts it to a Bitmap. The icon is disposed and the stream
        ''' closed once the bitmap exists. Nothing is returned when the resource is missing.
        ''' </summary>
        Friend Function GetIconFromResourseAsBitmap(ByVal resourceName As String) As Image

            ' The resource is looked up relative to AssemblyRef.ResourcesType in the assembly that
            ' holds UltraGrid.
            Dim resourceStream As Stream = GetType(UltraGrid).Module.Assembly.GetManifestResourceStream(AssemblyRef.ResourcesType, resourceName)
            Dim resultBitmap As Bitmap = Nothing

            If Not resourceStream Is Nothing Then
                Dim ic As New Icon(resourceStream)
                resultBitmap = ic.ToBitmap()
                ic.Dispose()

                resourceStream.Close()
            End If

            Return resultBitmap
        End Function

        ''' <summary>
        ''' Nothing is returned when the named resource is absent, and every lazy image property in
        ''' this class relies on that to leave its field empty.
        ''' </summary>
        Friend Function GetImageFromResourse(ByVal resourceName As String) As Image

            Dim resourceStream As Stream = GetType(UltraGrid).Module.Assembly.GetManifestResourceStream(AssemblyRef.ResourcesType, resourceName)
            Dim resultImage As Image = Nothing

            If Not resourceStream Is Nothing Then
                ' The stream is left open, which Image.FromStream needs for as long as the image
                ' is in use.
                resultImage = Image.FromStream(resourceStream)
            End If

            Return resultImage
        End Function

        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LDR_FixedHeaderOnImage")> _
        Public Property FixedHeaderOnImage() As Image
            Get
                ' Falls back to the resource "on" image when no user image is set.
                If Not Me._fixedHeaderOnImage Is Nothing Then
                    Return Me._fixedHeaderOnImage
                End If

                Return Me.FixedHeaderOnImageFromResource
            End Get

            Set(ByVal Value As Image)
                If Me._fixedHeaderOnImage IsNot Value Then
                    Dim tempGrid As UltraGrid = TryCast(Me.Grid, UltraGrid)

                    ' The comparison is against the field rather than the property, so it matches
                    ' only after the resource image has been loaded, which happens the first time
                    ' the getter falls back to it.
                    If Nothing IsNot tempGrid AndAlso Me._fixedHeaderOnImageFromResource Is Value Then
                        Me._fixedHeaderOnImage = Nothing
                    Else
                        Me._fixedHeaderOnImage = Value
                    End If

                    Me.DirtyGridElement(False, True)
                    Me.NotifyPropChange(PropertyIds.FixedHeaderOnImage)
                End If
            End Set
        End Property


        ''' <summary>
        ''' Serialized only when a user image is set that is not the cached resource image.
        ''' </summary>
        Protected Friend Function ShouldSerializeFixedHeaderOnImage() As Boolean
            Return Me._fixedHeaderOnImage IsNot Nothing AndAlso Me._fixedHeaderOnImage IsNot Me._fixedHeaderOnImageFromResource
        End Function

        Public Sub ResetFixedHeaderOnImage()
            Me.FixedHeaderOnImage = Nothing
        End Sub

        ''' <summary>
        ''' Loaded once from "FixedHeaderOff.bmp". It also serves as the default for
        ''' FixedRowOffImage.
        ''' </summary>
        Private ReadOnly Property FixedHeaderOffImageFromResource() As Image
            Get
                If Me._fixedHeaderOffImageFromResource Is Nothing Then
                    Me._fixedHeaderOffImageFromResource = Me.GetImageFromResourse("FixedHeaderOff.bmp")

                End If
                Return Me._fixedHeaderOffImageFromResource
            End Get
        End Property

        ''' <summary>
        ''' Loaded once from "FixedHeaderOn.bmp". It also serves as the default for FixedRowOnImage.
        ''' </summary>
        Private ReadOnly Property FixedHeaderOnImageFromResource() As Image
            Get
                If Me._fixedHeaderOnImageFromResource Is Nothing Then
                    Me._fixedHeaderOnImageFromResource = Me.GetImageFromResourse("FixedHeaderOn.bmp")

                End If
                Return Me._fixedHeaderOnImageFromResource
            End Get
        End Property


        <LocalizedDescription("LDR_FixedHeaderOffImage"), LocalizedCategory("LC_Appearance")> _
        Public Property FixedHeaderOffImage() As Image
            Get
                If Not Me._fixedHeaderOffImage Is Nothing Then
                    Return Me._fixedHeaderOffImage
                End If


                ' The resource fallback is returned when no user image has been assigned.
                Return Me.FixedHeaderOffImageFromResource
            End Get
            Set(ByVal Value As Image)
                If Me._fixedHeaderOffImage IsNot Value Then
                    Dim tempGrid As UltraGrid = TryCast(Me.Grid, UltraGrid)

                    ' As with the "on" image, a value that is the already-loaded resource image is
                    ' stored as Nothing.
                    If Nothing IsNot tempGrid AndAlso Me._fixedHeaderOffImageFromResource Is Value Then
                        Me._fixedHeaderOffImage = Nothing
                    Else
                        Me._fixedHeaderOffImage = Value
                    End If

                    Me.DirtyGridElement(False, True)
                    Me.NotifyPropChange(PropertyIds.FixedHeaderOffImage)

                End If
            End Set
        End Property

        Protected Friend Function ShouldSerializeFixedHeaderOffImage() As Boolean
            Return Me._fixedHeaderOffImage IsNot Nothing AndAlso Me._fixedHeaderOffImage IsNot Me._fixedHeaderOffImageFromResource
        End Function

        Public Sub ResetFixedHeaderOffImage()
            Me.FixedHeaderOffImage = Nothing
        End Sub

        ''' <summary>
        ''' Uses the layout override's color only when the override exists and reports that its
        ''' color should be serialized. Otherwise the default is gray.
        ''' </summary>
        Friend ReadOnly Property FixedCellSeparatorColorDefault() As Color
            Get
                If Me.HasOverride AndAlso _
                    Me.overrideObj.ShouldSerializeFixedCellSeparatorColor() Then
                    Return Me.overrideObj.FixedCellSeparatorColor
                Else
                    Return System.Drawing.Color.Gray
                End If
            End Get
        End Property

        ''' <summary>
        ''' Passes True to every band's own bump. Nothing happens before the band collection exists.
        ''' </summary>
        Friend Sub BumpFixedHeadersVerifyVersion()
            If Not Me._bands Is Nothing Then
                For i As Integer = 0 To Me._bands.Count - 1
                    Me._bands(i).BumpFixedHeadersVerifyVersion(True)

                Next
            End If

        End Sub

        ''' <summary>
        ''' The counter is raised before the grand verify version, so a verify pass that is
        ''' triggered by the grand bump sees the new number.
        ''' </summary>
        Friend Sub BumpFixedRowsCollectionsVersion()
            Me._fixedRowsCollectionsVersion += 1
            Me.BumpGrandVerifyVersion()
        End Sub

        Friend ReadOnly Property FixedRowsCollectionsVersion() As Integer
            Get
                Return _fixedRowsCollectionsVersion
            End Get
        End Property


        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LDR_FixedRowOnImage")> _
        Public Property FixedRowOnImage() As Image
            Get
                If Not Me._fixedRowOnImage Is Nothing Then
                    Return Me._fixedRowOnImage
                End If

                ' Fixed rows have no resource image of their own and share the fixed header "on"
                ' image.
                Return Me.FixedHeaderOnImageFromResource
            End Get
            Set(ByVal Value As Image)
                If Me._fixedRowOnImage IsNot Value Then
                    Dim tempGrid As UltraGrid = TryCast(Me.Grid, UltraGrid)

                    ' Compares against the header resource field, because that is the image the
                    ' getter falls back to.
                    If Nothing IsNot tempGrid AndAlso Me._fixedHeaderOnImageFromResource Is Value Then
                        Me._fixedRowOnImage = Nothing
                    Else
                        Me._fixedRowOnImage = Value

                    End If

                    Me.DirtyGridElement(False, True)
                    Me.NotifyPropChange(PropertyIds.FixedRowOnImage)
                End If
            End Set
        End Property

        ''' <summary>
        ''' A user image that is the shared header resource image is treated as the default and is
        ''' not serialized.
        ''' </summary>
        Protected Friend Function ShouldSerializeFixedRowOnImage() As Boolean
            Return Me._fixedRowOnImage IsNot Nothing AndAlso Me._fixedRowOnImage IsNot Me._fixedHeaderOnImageFromResource
        End Function

        Public Sub ResetFixedRowOnImage()
            Me.FixedRowOnImage = Nothing
        End Sub


        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LDR_FixedRowOffImage")> _
        Public Property FixedRowOffImage() As Image
            Get
                If Not Me._fixedRowOffImage Is Nothing Then
                    Return Me._fixedRowOffImage
                End If

                ' Shares the fixed header "off" resource image as its default.
                Return Me.FixedHeaderOffImageFromResource
            End Get
            Set(ByVal Value As Image)
                If Me._fixedRowOffImage IsNot Value Then
                    Dim tempGrid As UltraGrid = TryCast(Me.Grid, UltraGrid)

                    ' As with the other image setters, assigning the loaded header resource image
                    ' stores Nothing and keeps it out of serialization.
                    If Nothing IsNot tempGrid AndAlso Me._fixedHeaderOffImageFromResource Is Value Then
                        Me._fixedRowOffImage = Nothing
                    Else
                        Me._fixedRowOffImage = Value
                    End If

                    Me.DirtyGridElement(False, True)
                    Me.NotifyPropChange(PropertyIds.FixedRowOffImage)

                End If
            End Set
        End Property

    End Class

End Namespace
