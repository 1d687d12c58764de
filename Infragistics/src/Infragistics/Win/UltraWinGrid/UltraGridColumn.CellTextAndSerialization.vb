#Region "Imports"

Imports System.ComponentModel
Imports System.Drawing
Imports System.Text
Imports Infragistics.Win.UltraWinGrid.Design
Imports Infragistics.Shared
Imports System.Globalization
Imports System.ComponentModel.Design

Imports Infragistics.Win.Layout
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.Design
Imports System.Runtime.Serialization
Imports Infragistics.Win.CalcEngine
Imports Infragistics.Shared.Serialization

#End Region ' Imports

Namespace Infragistics.Win.UltraWinGrid

    Partial Public Class UltraGridColumn
        Inherits Infragistics.Shared.KeyedSubObjectBase
        Implements ISerializable, IValueListsCollectionProvider, Infragistics.Win.Layout.ILayoutItem, Infragistics.Win.Layout.IGridBagConstraint, IEditType, Infragistics.Win.CalcEngine.IFormulaProvider

        ''' <summary>
        ''' Returns the width needed for the widest cell text in this column, plus cell spacing and
        ''' both borders. The result never exceeds maxColWidth. Both paths add the spacing and
        ''' border thickness back before clamping.
        ''' </summary>
        Friend Overloads Function CalculateMaxCellTextWidth(ByVal maxColWidth As Integer, ByVal rows As RowsCollection, ByVal nRows As Integer) As Integer
            ' RowsCollection is optional for backward compatibility. 
            ' 
            ' When we calculate the cell text width while auto-sizing the columns, we need to
            ' take into account the following things:
            ' 
            ' - All flat rows in the grid
            ' - All the rows in all the groups in the grid
            ' - All the visible rows in all row scroll regions in the grid
            ' - All the band 0 summary in the footer
            ' 
            ' Scenarios where this matters:
            ' 
            ' - When the pre-row area (column image chooser, expandable row indices, selectors etc...)
            '   are shown, they occupy certain space. When they are hidden or their sizes increased or 
            '   shrunk, they're automatically resized to accomodate their preferred sizes, which in turn
            '   shifts all the subsequent columns to the right. So we need to take into account that 
            '   when columns are auto-sized.
            ' 

            ' SSP 3/19/03 UWG1564
            ' Here, we are intentionally turning off graphics caching. This method calls RowUtility.CalculateCellTextWidth
            ' which in turn calls string.MeasureString with the current font and since we are using StringAlignment.No wrap
            ' we have to add half the width for every row and exitly perfect calulation of the column width is 
            ' sometimes off. In addition to that, graphics caching causes the columns not to auto size when the font is
            ' changed at design time (which I suspect is something we might be doing when the UIElement creates it child
            ' elements every time there is a change in the grid). To avoid this issue, we are turning off the graphics caching
            ' when we are auto sizing the columns. Once we are done with the autosizing behavior, enable graphics caching.
            DrawUtility.BeginGraphicsCaching()
            ' This starts as Nothing so the Finally block can tell whether GetCachedGraphics ever
            ' returned.
            Dim cachedGraphics As Graphics = Nothing
            ' The Finally block pairs EndGraphicsCaching with the BeginGraphicsCaching call above
            ' and releases the cached Graphics, even when measuring throws.
            Try
                ' AS 1/29/02 - changed to use color model
                cachedGraphics = Me.Layout.GetCachedGraphics()
                Dim gridFont As Font = Me.Layout.Grid.Font

                ' AS 12/2/03 UWG2764
                ' SSP 1/21/04 UWG2962
                ' Don't use the NoWrap because on a cell we could have nowrap appearance turned off
                '
                Dim sf As System.Drawing.StringFormat = New System.Drawing.StringFormat(If(Me.IsCellMultiLine, CType(0, StringFormatFlags), StringFormatFlags.NoWrap))

                Dim colSpacing As Integer = Me._band.CellSpacingResolved
                Dim colBorderThickness As Integer = Me.Layout.GetBorderThickness(Me._band.BorderStyleCellResolved)
                ' Worked example: maxColWidth 200, spacing 4 and border thickness 1 give 200 - 4 -
                ' 2 = 194. Every measured width is clamped to this value. If maxColWidth is
                ' smaller than the spacing and borders, the value can go negative, which the assert below
                ' checks for.
                Dim availableCellTextWidth As Integer = maxColWidth - colSpacing - 2 * colBorderThickness

                Dim cellTextWidth As Integer = 0

                ' A negative nRows measures only the rows currently visible in every row scroll
                ' region. Otherwise, the callback traverses the band's rows and is given nRows and
                ' the available width.
                If nRows < 0 Then

                    Dim i As Integer
                    For i = 0 To Me.Layout.RowScrollRegions.Count - 1
                        Dim rsr As RowScrollRegion = Me.Layout.RowScrollRegions(i)
                        Dim k As Integer
                        For k = 0 To rsr.VisibleRows.Count - 1
                            Dim row As UltraGridRow = rsr.VisibleRows(k).Row

                            ' AS 7/12/06
                            ' Add an IsSummaryRow property on the row and only exclude
                            ' the group-by row summaries.
                            '
                            If Not row.IsSummaryRow Then
                                ' A row visible in more than one scroll region is measured once
                                ' per region. Taking the maximum makes the repeat harmless.
                                cellTextWidth = System.Math.Max(cellTextWidth, Me.CalculateCellTextWidth(row, cachedGraphics, sf, availableCellTextWidth))

                                ' SSP 5/17/04 UWG3261
                                ' If the row is the last row in its rows collection, then make sure to factor
                                ' in the summaries as well.
                                '
                                If row Is row.ParentCollection.GetLastVisibleRow() Then
                                    ' Summaries are measured once per rows collection, when its
                                    ' last visible row is reached, so summary text can also widen
                                    ' the column.
                                    cellTextWidth = System.Math.Max(cellTextWidth, Me.CalculateMaxSummaryTextWidth(availableCellTextWidth, row))
                                End If

                                ' Once one row fills the available width, no later row can widen
                                ' the result, so the width is clamped and the scan stops. Exit For
                                ' leaves only the inner loop, so the next row scroll region is
                                ' still scanned, and each of its rows goes through this clamp
                                ' again.
                                If cellTextWidth > availableCellTextWidth Then
                                    Debug.Assert(availableCellTextWidth >= 0)
                                    cellTextWidth = availableCellTextWidth
                                    Exit For
                                End If
                            End If
                        Next
                    Next i

                    ' SSP 1/29/04 UWG2472
                    ' Take into account the cell spacing when auto sizing columns.
                    ' 
                    cellTextWidth = Math.Min(maxColWidth, cellTextWidth + colSpacing + 2 * colBorderThickness)

                Else

                    ' SSP 1/29/04 UWG2472
                    ' Use the CellSizeCalculator class to traverse the visible rows in the grid.

                    ' SSP 10/27/04 UWG3734
                    ' Pass the available cell text width to the callback so it's conscious about it.
                    '
                    Dim callback As TraverseRowsCallback = New TraverseRowsCallback(Me, cachedGraphics, sf, nRows, availableCellTextWidth)

                    ' rows is optional. When it is Nothing, traversal starts from the layout's
                    ' root Rows.
                    If rows IsNot Nothing Then
                        rows.InternalTraverseRowsHelper(Me.Band, callback, True, True)
                    Else
                        Me.Layout.Rows.InternalTraverseRowsHelper(Me.Band, callback, True, True)
                    End If

                    ' SSP 1/29/04 UWG2472
                    ' Take into account the cellSpacing when auto sizing columns.
                    ' 
                    cellTextWidth = Math.Min(maxColWidth, callback.width + colSpacing + 2 * colBorderThickness)

                End If


                ' SSP 1/14/03 
                ' We always create the sf instance in this method and don't replace it with some
                ' other instance before returning. It should not be static then.
                '
                sf.Dispose()
                sf = Nothing

                Return cellTextWidth
            Finally

                ' When GetCachedGraphics throws, this is still Nothing and nothing is released.
                Debug.Assert(Not cachedGraphics Is Nothing, "Failed to get a Graphics instance !")
                If cachedGraphics IsNot Nothing Then
                    ' AS 1/29/02 - changed to use color model
                    Me.Layout.ReleaseCachedGraphics(cachedGraphics)
                End If
                cachedGraphics = Nothing

                ' SSP 3/19/03 UWG1564
                ' Don't forget to re-enable graphics caching.
                DrawUtility.EndGraphicsCaching()
            End Try
        End Function

        ''' <summary>
        ''' This decides whether a cell is shown in a card. For compressed card style, a cell shows
        ''' only when the card is not compressed. For any style other than variable height, it
        ''' always shows. For variable height, empty values are hidden: Nothing, DBNull, blank
        ''' strings, numeric zero and the null char.
        ''' </summary>
        Friend Function ShouldCellValueBeDisplayedInCard(ByVal row As UltraGridRow) As Boolean
            If row IsNot Nothing AndAlso row.IsCardStyleCompressed Then
                Return Not row.IsCardCompressed
            End If

            ' If cards are set to variable height and the value is empty then don't display it.
            '
            If Me.Band.CardSettings.StyleResolved <> CardStyle.VariableHeight Then
                Return True
            End If

            ' A missing row hides the cell in variable-height cards.
            If row Is Nothing Then
                Return False
            End If

            ' Add rows and template add rows always show every cell, even empty ones.
            If row.IsAddRow OrElse _
               row.IsAddRowFromTemplate OrElse _
               row.IsTemplateAddRow Then
                Return True
            End If

            Dim cellVal As Object = row.GetCellValue(Me)

            If cellVal Is Nothing OrElse TypeOf cellVal Is DBNull Then
                Return False
            End If

            Dim strVal As String = TryCast(cellVal, String)
            If strVal IsNot Nothing Then
                ' A whitespace-only string such as "  " counts as empty and is hidden.
                Return strVal.Trim().Length > 0
            End If

            ' Zero of any listed numeric type counts as empty. Single and Double NaN compare
            ' unequal to zero, so NaN is shown. Negative zero equals zero, so it is hidden.
            If TypeOf cellVal Is Integer Then
                Return DirectCast(cellVal, Integer) <> 0
            End If

            If TypeOf cellVal Is UInteger Then
                Return DirectCast(cellVal, UInteger) <> 0UI
            End If

            If TypeOf cellVal Is Short Then
                Return DirectCast(cellVal, Short) <> 0S
            End If

            If TypeOf cellVal Is UShort Then
                Return DirectCast(cellVal, UShort) <> 0US
            End If

            If TypeOf cellVal Is Long Then
                Return DirectCast(cellVal, Long) <> 0L
            End If

            If TypeOf cellVal Is ULong Then
                Return DirectCast(cellVal, ULong) <> 0UL
            End If

            If TypeOf cellVal Is Decimal Then
                Return DirectCast(cellVal, Decimal) <> 0D
            End If

            If TypeOf cellVal Is Single Then
                Return DirectCast(cellVal, Single) <> 0.0F
            End If

            If TypeOf cellVal Is Double Then
                Return DirectCast(cellVal, Double) <> 0.0R
            End If

            If TypeOf cellVal Is Byte Then
                Return DirectCast(cellVal, Byte) <> 0
            End If

            If TypeOf cellVal Is SByte Then
                Return DirectCast(cellVal, SByte) <> 0
            End If

            If TypeOf cellVal Is Char Then
                Return DirectCast(cellVal, Char) <> ControlChars.NullChar
            End If

            ' Pretty much everything can be converted to a string so let's try coverting
            ' to string and check if the resulting string is empty or has white spaces in
            ' which case return false;
            Try
                ' For every other type, the text decides. If ToString() returns Nothing, Trim
                ' throws, the exception is caught, and the cell is hidden.
                strVal = cellVal.ToString()

                Return strVal.Trim().Length > 0
            Catch
                ' Ignore any exception and fall thru 
            End Try

            Return False
        End Function


        Friend Function GetCellText(ByVal row As UltraGridRow, ByVal cellVal As Object) As String
            Dim ownerInfo As GridEmbeddableEditorOwnerInfoBase = row.GetEditorOwnerInfo(Me)
            Dim displayText As String = Nothing
            Dim editor As EmbeddableEditorBase = Me.GetEditor(row)

            If Not editor Is Nothing Then
                ' The raw value goes through the editor's data filter, in the owner-to-editor
                ' direction, before it is turned into text. Without this step, the editor would
                ' see the stored value rather than the value it displays.
                Dim outVal As Object = editor.GetDataFilteredDestinationValue(cellVal, ConversionDirection.OwnerToEditor, ownerInfo, row)
                displayText = editor.DataValueToText(outVal, ownerInfo, row)
            End If

            ' This is reached when there is no editor or when the editor produced no text.
            If Nothing Is displayText Then
                ' A Nothing value skips formatting, because FormatDisplayText calls GetType on its
                ' argument. A DBNull value does get formatted, and DBNull.ToString() yields
                ' String.Empty. So DBNull shows as an empty string here, not as NullTextResolved.
                displayText = If(Nothing Is cellVal, Nothing, Me.FormatDisplayText(cellVal))
            End If

            If Nothing Is displayText Then
                Return Me.NullTextResolved
            End If

            Return displayText
        End Function


        Friend Function GetCellText(ByVal row As UltraGridRow) As String

            ' A missing row gives an empty string, not the null text.
            If row Is Nothing Then
                Return String.Empty
            End If

            Dim ownerInfo As GridEmbeddableEditorOwnerInfoBase = row.GetEditorOwnerInfo(Me)

            ' Only data rows of a column with an active formula read the calc engine. All other
            ' rows read the stored cell value.
            If Me.HasActiveFormula AndAlso row.IsDataRow Then
                Dim cell As UltraGridCell = row.Cells(Me)
                Dim isDirty As Boolean
                Dim valueObj As Object = RefUtils.GetFormulaCalcValue(cell.CalcReference, isDirty, Me.FormatInfo)

                ' A calculated (not dirty) formula value is formatted like any stored value. While
                ' the formula is still dirty, the pending value is shown with plain ToString(),
                ' without the editor or the format. Nothing or DBNull shows the null text.
                If Not isDirty Then
                    Return Me.GetCellText(row, valueObj)
                ElseIf valueObj IsNot Nothing AndAlso Not System.DBNull.Value Is valueObj Then
                    Return valueObj.ToString()
                Else
                    Return Me.NullTextResolved
                End If
            End If

            Return Me.GetCellText(row, row.GetCellValue(Me))
        End Function


        ' SSP 4/6/03
        ' Implemented the ability to format the display text.
        ' In properties serialization code, we need to know if the formatting
        ' will be applied to the display text or not without actually applying
        ' it. Added this preperty for that purpose.
        '
        Private ReadOnly Property IsDataFormattingStipulated() As Boolean
            Get
                If Not Me._formatInfo Is Nothing Then
                    Return True
                End If

                Return Not Me._format Is Nothing AndAlso Me._format.Length > 0
            End Get
        End Property

        Private Function FormatDisplayText(ByVal dataValue As Object) As String
            Try
                ' This is the fast path: with no format string and no format provider, the plain
                ' ToString() is returned. DateTime is the only exception and still goes on to get
                ' the short date pattern below.
                If Me._format Is Nothing OrElse Me._format.Length < 1 Then
                    If Me._formatInfo Is Nothing AndAlso Not dataValue.GetType() Is GetType(DateTime) Then
                        Return dataValue.ToString()
                    End If
                End If

                ' For strings, the format string is ignored, and only the provider is passed.
                If dataValue.GetType() Is GetType(String) Then
                    If Not Me._formatInfo Is Nothing Then
                        Return DirectCast(dataValue, String).ToString(Me._formatInfo)
                    End If
                    Return TryCast(dataValue, String)
                End If

                ' Types are matched exactly with GetType() Is, so each branch applies only to that
                ' boxed type.
                If dataValue.GetType() Is GetType(Integer) Then
                    Return DirectCast(dataValue, Integer).ToString(Me._format, Me._formatInfo)
                End If

                If dataValue.GetType() Is GetType(DateTime) Then
                    If Me._format Is Nothing OrElse Me._format.Length < 1 Then
                        Dim culture As CultureInfo = TryCast(Me._formatInfo, CultureInfo)
                        If culture Is Nothing Then
                            culture = CultureInfo.CurrentCulture
                        End If
                        ' With no format string, a DateTime shows only the date part, using the
                        ' short date pattern. The pattern comes from the format provider when it
                        ' is a CultureInfo, and from the current culture otherwise. The provider
                        ' is still passed for the digits and separators.
                        Return DirectCast(dataValue, DateTime).ToString(culture.DateTimeFormat.ShortDatePattern, Me._formatInfo)
                    End If
                    Return DirectCast(dataValue, DateTime).ToString(Me._format, Me._formatInfo)
                End If

                ' DayOfWeek is the only enum type given the format string. Every other enum falls
                ' through to the plain ToString() at the end.
                If dataValue.GetType() Is GetType(DayOfWeek) Then
                    Return DirectCast(dataValue, [Enum]).ToString(Me._format, Me._formatInfo)
                End If

                If dataValue.GetType() Is GetType(UInteger) Then
                    Return DirectCast(dataValue, UInteger).ToString(Me._format, Me._formatInfo)
                End If

                If dataValue.GetType() Is GetType(Long) Then
                    Return DirectCast(dataValue, Long).ToString(Me._format, Me._formatInfo)
                End If

                If dataValue.GetType() Is GetType(ULong) Then
                    Return DirectCast(dataValue, ULong).ToString(Me._format, Me._formatInfo)
                End If

                If dataValue.GetType() Is GetType(Short) Then
                    Return DirectCast(dataValue, Short).ToString(Me._format, Me._formatInfo)
                End If

                If dataValue.GetType() Is GetType(UShort) Then
                    Return DirectCast(dataValue, UShort).ToString(Me._format, Me._formatInfo)
                End If

                If dataValue.GetType() Is GetType(Double) Then
                    Return DirectCast(dataValue, Double).ToString(Me._format, Me._formatInfo)
                End If

                If dataValue.GetType() Is GetType(Single) Then
                    Return DirectCast(dataValue, Single).ToString(Me._format, Me._formatInfo)
                End If

                If dataValue.GetType() Is GetType(Decimal) Then
                    Return DirectCast(dataValue, Decimal).ToString(Me._format, Me._formatInfo)
                End If

                If dataValue.GetType() Is GetType(Byte) Then
                    Return DirectCast(dataValue, Byte).ToString(Me._format, Me._formatInfo)
                End If

                If dataValue.GetType() Is GetType(SByte) Then
                    Return DirectCast(dataValue, SByte).ToString(Me._format, Me._formatInfo)
                End If

                If dataValue.GetType() Is GetType(Guid) Then
                    Return DirectCast(dataValue, Guid).ToString(Me._format, Me._formatInfo)
                End If

                If GetType(Color) Is dataValue.GetType() Then
                    Return DirectCast(dataValue, Color).ToString()
                End If

                If GetType(Boolean) Is dataValue.GetType() Then
                    Return DirectCast(dataValue, Boolean).ToString(Me._formatInfo)
                End If
            Catch ex As Exception
            End Try

            ' This is the fallback for any type not listed above and for any exception from a
            ' format string the type rejects. For example, format "X" on a Double throws
            ' FormatException, which is swallowed, and the plain ToString() result is shown.
            ' dataValue must not be Nothing, because this call sits outside the Try.
            Return dataValue.ToString()
        End Function


        ''' <summary>
        ''' Numeric columns are right-aligned only when no value list supplies the display text. The
        ''' types matched are exactly those listed, and every other type is left-aligned.
        ''' </summary>
        Friend Function GetDefaultHorizontalTextAlignment(ByVal row As UltraGridRow) As HAlign
            Dim columnValueList As IValueList = Me.GetValueList(row)
            If columnValueList Is Nothing AndAlso ( _
                GetType(Decimal) Is Me.DataType OrElse GetType(Double) Is Me.DataType OrElse _
                GetType(Short) Is Me.DataType OrElse GetType(Integer) Is Me.DataType OrElse _
                GetType(Long) Is Me.DataType OrElse GetType(Single) Is Me.DataType OrElse _
                GetType(Single) Is Me.DataType OrElse GetType(SByte) Is Me.DataType) Then
                Return HAlign.Right
            End If

            Return HAlign.Left
        End Function


        ''' <summary>
        ''' Space is reserved only for edit-button style. When the button is created, space is
        ''' always reserved. When it is not created, space is still kept for centered or
        ''' right-aligned text and for multi-line cells, and left-aligned single-line cells give it
        ''' up.
        ''' </summary>
        Friend Function ShouldBtnElementSpaceBeReserved(ByVal row As UltraGridRow, ByRef appResolved As AppearanceData, ByVal rowScrollRegion As RowScrollRegion, ByVal colScrollRegion As ColScrollRegion) As Boolean
            If Not Me.IsColumnStyleEditButton(row) Then
                Return False
            End If

            If Me.ShouldBtnElementBeCreated(row, rowScrollRegion, colScrollRegion) Then
                Return True
            End If

            Dim textHAlign As HAlign = appResolved.TextHAlign

            If HAlign.Default = textHAlign Then
                ' Default alignment resolves through the data type, so a numeric column without a
                ' value list counts as right-aligned here.
                textHAlign = GetDefaultHorizontalTextAlignment(row)
            End If


            Select Case textHAlign
                Case HAlign.Center, HAlign.Right
                    Return True
                Case Else
                    Return Me.IsCellMultiLine
            End Select
        End Function

        Friend Function IsCursorOverCell(ByVal row As UltraGridRow) As Boolean
            Return Me.IsCursorOverCell(row, Nothing, Nothing)
        End Function

        ''' <summary>
        ''' Cursor.Position is in screen coordinates, so it is converted to grid client coordinates
        ''' before hit testing. Missing scroll regions default to the active ones.
        ''' </summary>
        Friend Function IsCursorOverCell(ByVal row As UltraGridRow, ByVal rowScrollRegion As RowScrollRegion, ByVal colScrollRegion As ColScrollRegion) As Boolean

            'MRS 11/10/04 - Better fix for UWG3571
            Dim pt As Point = System.Windows.Forms.Cursor.Position
            ' Now we must convert screen coords to client coords
            pt = Me.Layout.Grid.PointToClient(pt)

            If rowScrollRegion Is Nothing Then
                rowScrollRegion = Me.Layout.ActiveRowScrollRegion
            End If

            If colScrollRegion Is Nothing Then
                colScrollRegion = Me.Layout.ActiveColScrollRegion
            End If


            Dim gridUIElement As UIElement = Me.Layout.GetUIElement(False, False)
            If Not gridUIElement Is Nothing Then
                Dim element As UIElement = gridUIElement.ElementFromPoint(pt)

                ' The hit element may be a child of the cell, such as its text or button, so the
                ' search walks up to the owning cell element.
                If Not element Is Nothing AndAlso Not TypeOf element Is CellUIElementBase Then
                    element = element.GetAncestor(GetType(CellUIElementBase))
                End If

                Dim currCellElement As CellUIElementBase = TryCast(element, CellUIElementBase)

                If Not currCellElement Is Nothing AndAlso Me Is currCellElement.Column AndAlso row Is currCellElement.Row Then


                    ' The point must lie in the visible, clipped part of the cell, not just within
                    ' its full bounds.
                    If currCellElement.ClipRect.Contains(pt) Then

                        Dim rowColRegionIntersectionElement As RowColRegionIntersectionUIElement = DirectCast(currCellElement.GetAncestor(GetType(RowColRegionIntersectionUIElement)), RowColRegionIntersectionUIElement)

                        ' The same row and column can be shown in several scroll regions. This
                        ' returns True only for the region pair asked about.
                        If Not rowColRegionIntersectionElement Is Nothing AndAlso colScrollRegion Is rowColRegionIntersectionElement.ColScrollRegion AndAlso rowScrollRegion Is rowColRegionIntersectionElement.RowScrollRegion Then
                            Return True
                        End If
                    End If
                End If
            End If

            Return False
        End Function

        Friend Function ShouldBtnElementBeCreated(ByVal row As UltraGridRow, ByVal rowScrollRegion As RowScrollRegion, ByVal colScrollRegion As ColScrollRegion) As Boolean
            If Not Me.IsColumnStyleButton(row) AndAlso Not Me.IsColumnStyleEditButton(row) Then
                Return False
            End If

            Dim fInActiveColAndRow As Boolean = Me.Layout.ActiveRowScrollRegion Is rowScrollRegion AndAlso Me.Layout.GetActiveColScrollRegion(False) Is colScrollRegion

            ' JAS v5.2 Empty Row After New Row Feature 4/27/05
            '
            If fInActiveColAndRow AndAlso row.Cells.HasCell(Me) AndAlso row.Cells(Me) Is Me.Layout.ActiveCell Then
                Return True
            End If

            Dim shouldBeCreated As Boolean = False

            ' Any display style not listed here leaves the result False. For such a style, only
            ' the active-cell case above ever shows a button.
            Select Case Me.ButtonDisplayStyle
                Case Infragistics.Win.UltraWinGrid.ButtonDisplayStyle.OnMouseEnter

                    ' A disabled cell never shows a hover button.
                    If Me.IsCursorOverCell(row, rowScrollRegion, colScrollRegion) AndAlso row.GetCellActivationResolved(Me) <> Activation.Disabled Then
                        shouldBeCreated = True
                    End If

                    Exit Select
                Case Infragistics.Win.UltraWinGrid.ButtonDisplayStyle.Always
                    shouldBeCreated = True
                    Exit Select
                Case Infragistics.Win.UltraWinGrid.ButtonDisplayStyle.OnRowActivate

                    ' SSP 1/31/03 - Row Layout Functionality
                    ' Factored in the colScrollRegion
                    shouldBeCreated = fInActiveColAndRow AndAlso row Is Me.Layout.ActiveRow

                    'SSP 4/23/03 UWG2192
                    ' Look for the activation resolved from the row as opposed to cell resolved because
                    ' the row search will include looking at the column's resolved activation as well
                    ' as searching at the column overrides collection for cell overrides. The reason
                    ' this was a problem is that for a button column, the buttons are usually
                    ' shown only when the cell is active. But while scrolling the cell activation
                    ' automaticlly changes to disabled and only the active cells are allow to be 
                    ' active. This causes the buttons to go away if we just look at the cell activation.
                    '
                    shouldBeCreated = shouldBeCreated AndAlso row.GetCellActivationResolved(Me) <> Activation.Disabled

                    Exit Select
            End Select

            Return shouldBeCreated
        End Function

        ''' <summary>
        ''' Filter rows skip the editor data-type check. A Disabled or NoEdit activation blocks
        ''' editing, and any other activation value allows it. row must not be Nothing.
        ''' </summary>
        Friend Function CanCellEnterEditMode(ByVal row As UltraGridRow) As Boolean
            ' SSP 10/25/02 UWG1751
            ' We need to check if the user stipulated editor can edit the column's data type. If not
            ' return false. This is important for band 0 cells that aren't child band cells (i.e.
            ' not a cell into which you can expand).
            '
            If Not row.IsFilterRow Then
                Dim editor As EmbeddableEditorBase = Me.GetEditor(row)

                Dim columnDataType As Type = EditorOwnerInfo.GetDataType(row)

                If Not editor Is Nothing AndAlso Not editor.CanEditType(columnDataType) Then
                    Return False
                End If
            End If

            'JJD 10/14/02 UWG1656 - Add SafeGetCellHelper and use it
            Dim cell As UltraGridCell = If(row.HasCell(Me), row.Cells(Me), Nothing)

            ' Factor in the cell activation.
            Dim cellActivation As Activation = If(Not cell Is Nothing, cell.ActivationResolved, row.GetResolvedCellActivation(Me))
            If Activation.Disabled = cellActivation OrElse Activation.NoEdit = cellActivation Then
                Return False
            End If

            Return True
        End Function

        Friend Function CanBeModified(ByVal row As UltraGridRow) As Boolean

            ' A column with an active formula is never modifiable, because its values come from
            ' the calc engine.
            If Me.HasActiveFormula Then
                Return False
            End If

            'JJD 10/14/02 UWG1656 - Add SafeGetCellHelper and use it
            'If row has a cell then call its UltraGridCell.CanBeModified property 
            If row.HasCell(Me) Then
                ' When the cell object exists, its own CanBeModified decides alone.
                Return row.Cells(Me).CanBeModified
            End If

            If CInt(row.GetResolvedCellActivation(Me)) <> CInt(Activation.AllowEdit) Then
                Return False
            End If

            ' Beyond AllowEdit activation, a read-only column can still be modified on the add
            ' row.
            Return Not Me.IsReadOnly OrElse row.IsAddRow

        End Function

        Friend ReadOnly Property OverallOrigin() As Integer
            Get
                ' AS 7/8/04 UWG3452
                ' If the first cell of a card is hidden then we need to 
                ' retrieve the origin as 0.
                '
                If Me.Hidden = True Then
                    Return 0
                End If

                Dim origin As Integer = Me._relativeOrigin

                ' in overlapping columns the column origin is relative to the 
                ' spanned column origin
                '
                If Me.Header.ExclusiveColScrollRegion Is Nothing Then
                    origin += Me._band.GetOrigin()
                End If

                Return origin

            End Get
        End Property

        Public Overrides Function ToString() As String
            Dim s As New StringBuilder
            ' For example, with no key, index 3 and a hidden header, this gives "Column#3
            ' [hidden]". With key "Name", it gives "Name" or "Name [hidden]".
            If Me.Key Is Nothing OrElse Me.Key.Length = 0 Then
                s.Append("Column#")
                s.Append(Me.Index)
            Else
                s.Append(Me.Key)
            End If

            If Me.Header.Hidden Then
                s.Append(" [hidden]")
            End If

            Return s.ToString()
        End Function

        Friend Property TempSortIndicator() As SortIndicator
            Get
                Return Me._tempSortIndicator
            End Get
            Set(ByVal Value As SortIndicator)
                Me._tempSortIndicator = Value
            End Set
        End Property

        Friend Function ClickSortIndicator() As Boolean
            ' SSP 2/13/03 UWG2032
            ' If the column has a sort indicator set to non-None value then get rid of it.
            '
            If Me._sortIndicator <> Infragistics.Win.UltraWinGrid.SortIndicator.None AndAlso Me.IsGroupByColumn Then
                Me.ClickGroupByButton()
                Return True
            End If

            Dim clear As Boolean = True

            ' In SortMulti, holding Shift keeps the other sorted columns, so clear is False. Any
            ' other click replaces them.
            Select Case Me._band.HeaderClickActionResolved
                Case HeaderClickAction.SortMulti
                    'SSP 8/28/03 UWG2616 - Predefined Sort Triggers
                    'Added a way to turn off the sorting by shift-clicking

                    ' SSP 1/8/04 UWG2891
                    ' Instead of always calling IsShiftKeyDown use Control.ModifierKeys.
                    '
                    If ( _
                            System.Windows.Forms.Control.ModifierKeys And _
                            System.Windows.Forms.Keys.Shift) _
                            <> System.Windows.Forms.Keys.None _
                     Then
                        clear = False
                    End If

                    'JJD 10/29/01
                    'Check if the header's sortindicator is disabled
                    If Me.Header.SortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.Disabled Then
                        Return True
                    End If

                Case HeaderClickAction.SortSingle

                    'JJD 10/29/01
                    'Check if the header's sortindicator is disabled
                    If Me.Header.SortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.Disabled Then
                        Return True
                    End If

                Case Else
                    ' False is returned when the header click action is not a sort action.
                    Debug.Assert(False, "ClickSortIndicator called and HeaderClickAction is not sort.")
                    Return False
            End Select

            ' SSP 12/11/01
            ' Moved the code that advances the sort indicator to a common Band method
            ' because it is also used when setting the sort indicator 
            '
            Dim pendingSortIndicator As SortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.None

            ' At run time, the cycle is None, then Ascending, then Descending, then back to
            ' Ascending. Only in design mode does Descending return to None. Any other value
            ' becomes None.
            Select Case Me._header.SortIndicator
                Case Infragistics.Win.UltraWinGrid.SortIndicator.Ascending
                    pendingSortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.Descending
                    Exit Select
                Case Infragistics.Win.UltraWinGrid.SortIndicator.None
                    pendingSortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.Ascending
                    Exit Select
                Case Infragistics.Win.UltraWinGrid.SortIndicator.Descending
                    ' if we are in design mode, clear out the sort 
                    If Me.Layout.Grid.DesignMode Then
                        pendingSortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.None
                        Exit Select
                    Else
                        ' JAS BR05447 4/13/06
                        pendingSortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.Ascending
                    End If
                    Exit Select
            End Select

            Me._band.SetSortedColumn(Me, pendingSortIndicator, clear)

            Return True
        End Function

        ''' <summary>
        ''' Most properties are written only when ShouldSerialize says so, so loading must treat a
        ''' missing entry as the default. Entry names are the lookup keys on load. Renaming one,
        ''' including "MaskListeralsAppearanceHolder" below, makes existing saved layouts lose that
        ''' value.
        ''' </summary>
        Private Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData

            If Me.ShouldSerializeCellActivation() Then
                Utils.SerializeProperty(info, "CellActivation", Me.CellActivation)
            End If

            ' set the properties by calling the property setters
            ' instead of serializing the member so that defaults
            ' will be correctly factored in

            If Me.ShouldSerializeAutoEdit Then
                Utils.SerializeProperty(info, "AutoEdit", Me.AutoEdit)
            End If

            If Me.ShouldSerializeAutoSizeEdit Then
                Utils.SerializeProperty(info, "AutoSizeEdit", Me.AutoSizeEdit)
            End If

            If Me.ShouldSerializeButtonDisplayStyle Then
                Utils.SerializeProperty(info, "ButtonDisplayStyle", Me.ButtonDisplayStyle)
            End If

            If Me.ShouldSerializeCharacterCasing Then
                Utils.SerializeProperty(info, "CharacterCasing", Me.CharacterCasing)
            End If

            If Me.ShouldSerializeCellAppearance Then
                Utils.SerializeProperty(info, "CellAppearanceHolder", Me._cellAppearanceHolder)
            End If

            If Me.ShouldSerializeCellMultiLine Then
                Utils.SerializeProperty(info, "CellMultiLine", Me.CellMultiLine)
            End If

            If Me.ShouldSerializeColSpan Then
                Utils.SerializeProperty(info, "ColSpan", Me.ColSpan)
            End If

            If Me.ShouldSerializeDataType Then
                ' The data type is stored as its full name string, not as a Type.
                Utils.SerializeProperty(info, "DataType", Me.DataType.FullName)
            End If

            If Me.ShouldSerializeMaxLength Then
                Utils.SerializeProperty(info, "MaxLength", Me.MaxLength)
            End If

            If Me.ShouldSerializeHeader Then
                Utils.SerializeProperty(info, "Header", Me.Header)
            End If

            If Me.ShouldSerializeHidden Then
                ' This writes the field itself, not the Hidden property.
                Utils.SerializeProperty(info, "Hidden", Me._hidden)
            End If

            If Me.ShouldSerializeHiddenWhenGroupBy Then
                Utils.SerializeProperty(info, "HiddenWhenGroupBy", Me.HiddenWhenGroupBy)
            End If

            ' A bound column always writes Key, even the default. Tag is written only inside this
            ' block, so an unbound column with a default key writes no Tag.
            If Me.IsBound OrElse Me.ShouldSerializeKey Then

                ' SSP 1/30/02 UWG960
                ' Key will always be serialized if the column is bound even if it is the default.
                Utils.SerializeProperty(info, "Key", Me.Key)

                ' SSP 7/1/05 BR04806
                ' In CLR 2.0, properties of type object are serialized using SoapFormatter by default.
                ' Mark the property with SoapIgnore attribute and serialize the properties within the
                ' serialization code so we can keep the backward compatibility.
                ' 
                Me.SerializeTag(info)
            End If

            If Me.ShouldSerializeLevel Then
                Utils.SerializeProperty(info, "Level", Me.Level)
            End If

            If Me.ShouldSerializeLockedWidth Then
                Utils.SerializeProperty(info, "LockedWidth", Me.LockedWidth)
            End If

            If Me.ShouldSerializeMaskClipMode Then
                Utils.SerializeProperty(info, "MaskClipMode", Me.MaskClipMode)
            End If

            If Me.ShouldSerializeMaskDataMode Then
                Utils.SerializeProperty(info, "MaskDataMode", Me.MaskDataMode)
            End If

            If Me.ShouldSerializeMaskDisplayMode Then
                Utils.SerializeProperty(info, "MaskDisplayMode", Me.MaskDisplayMode)
            End If

            If Me.ShouldSerializeMaskInput Then
                Utils.SerializeProperty(info, "MaskInput", Me.MaskInput)
            End If

            If Me.ShouldSerializeMinWidth Then
                Utils.SerializeProperty(info, "MinWidth", Me.MinWidth)
            End If

            If Me.ShouldSerializeMaxWidth Then
                Utils.SerializeProperty(info, "MaxWidth", Me.MaxWidth)
            End If

            If Me.ShouldSerializeNullable Then
                Utils.SerializeProperty(info, "Nullable", Me.Nullable)
            End If

            If Me.ShouldSerializePromptChar Then
                Utils.SerializeProperty(info, "PromptChar", Me.PromptChar)
            End If

            If Me.ShouldSerializePadChar Then
                Utils.SerializeProperty(info, "PadChar", Me.PadChar)
            End If

            ' SSP 12/10/01
            ' Factored in the new AutoSizeMode
            '
            If Me.ShouldSerializeProportionalResize Then
                Utils.SerializeProperty(info, "ProportionalResize", Me.ProportionalResize)
            End If


            If Me.ShouldSerializeStyle Then
                Utils.SerializeProperty(info, "Style", Me.Style)
            End If

            If Me.ShouldSerializeTabStop Then
                Utils.SerializeProperty(info, "TabStop", Me.TabStop)
            End If

            If Me.ShouldSerializeAllowRowFiltering Then
                Utils.SerializeProperty(info, "AllowRowFiltering", Me.AllowRowFiltering)
            End If

            If Me.ShouldSerializeAllowRowSummaries Then
                Utils.SerializeProperty(info, "AllowRowSummaries", Me.AllowRowSummaries)
            End If

            If Me.ShouldSerializeAutoSizeMode Then
                Utils.SerializeProperty(info, "AutoSizeMode", Me.AutoSizeMode)
            End If

            If Me.ShouldSerializeNullText Then
                Utils.SerializeProperty(info, "NullText", Me.NullText)
            End If

            ' AS 5/20/05 NAS 5.2 Filter Row/Extended CellDisplayStyle
            If Me.ShouldSerializeCellDisplayStyle() Then
                Utils.SerializeProperty(info, "CellDisplayStyle", Me.CellDisplayStyle)
            End If


            If Me.ShouldSerializeValueList Then
                ' A value list is stored by reference where possible. An UltraDropDown is stored
                ' by control name. A ValueList held in the layout's ValueLists with a nonzero id
                ' is stored by id. Any other ValueList is embedded whole, and other IValueList
                ' implementations write nothing.
                If TypeOf Me.ValueList Is UltraDropDown Then
                    Dim dropDown As UltraDropDown = CType(Me.ValueList, UltraDropDown)
                    Utils.SerializeProperty(info, "ValueListControl", dropDown.Name)
                ElseIf TypeOf Me.ValueList Is ValueList Then
                    ' SSP 1/30/02 UWG960
                    ' Save the id of the value list instead of the nae of the value list.
                    Dim vl As ValueList = CType(Me.ValueList, ValueList)
                    ' SSP 3/4/02 UWG1065
                    ' Don't serialize the value list id if -1 (indicating the null value list) or 
                    ' 0 (indicating an un-initialized value list id).
                    '
                    If 0 <> vl.InternalID AndAlso Not Me._band Is Nothing AndAlso _
                        Not Me._band.Layout Is Nothing AndAlso _
                        Me._band.Layout.ValueLists.Contains(vl) Then
                        Utils.SerializeProperty(info, "ValueListId", vl.InternalID)
                    Else
                        Utils.SerializeProperty(info, "ValueList", vl)
                    End If
                ElseIf Me.ValueList Is Nothing Then
                    ' With no resolved value list, a previously loaded id or control name is
                    ' written back, so an unresolved reference survives a save.
                    If Me._valueListId <> 0 Then
                        Utils.SerializeProperty(info, "ValueListId", Me._valueListId)
                    ElseIf Not Me._valueListControlName Is Nothing Then
                        Utils.SerializeProperty(info, "ValueListControl", Me._valueListControlName)
                    End If
                End If
            End If

            If Me.ShouldSerializeVertScrollBar Then
                Utils.SerializeProperty(info, "VertScrollBar", Me.VertScrollBar)
            End If

            If Me.ShouldSerializeWidth Then
                Utils.SerializeProperty(info, "Width", Me.Width)
            End If

            If Me.ShouldSerializeSortIndicator Then
                ' The sort indicator is stored as its Integer value.
                info.AddValue("SortIndicator", CInt(Me._sortIndicator))
            End If

            If Me.ShouldSerializeFormat Then
                Utils.SerializeProperty(info, "Format", Me._format)
            End If

            'JM 02-9-07 BR17592 - Serialize AllowGroupBy, regardless of whether it has a default value or not.
            Utils.SerializeProperty(info, "AllowGroupBy", Me._allowGroupBy)

            ' JJD 1/21/02 - UWG914
            ' Always serialize the unbound relative position, even if it is the default value, since it
            ' has a meaning based on whether or not the column is bound
            '
            If Not Me.IsBound Then
                ' For unbound columns, this is written even when it is the default.
                Utils.SerializeProperty(info, "UnboundRelativePosition", Me.UnboundRelativePosition)
            End If

            ' this.IsBound could be determined misleadingly in the deserialization code due to order
            ' of serailization. We need to serialize it here to figure that value out later.
            Utils.SerializeProperty(info, "IsBound", Me.IsBound)

            ' SSP 11/13/06 BR16950
            ' 
            If Me.ShouldSerializeMaskLiteralsAppearance() Then
                Utils.SerializeProperty(info, "MaskListeralsAppearanceHolder", Me._maskLiteralsAppearanceHolder)
            End If

            ' AS 4/8/02
            If Me.ShouldSerializeCellButtonAppearance() Then
                Utils.SerializeProperty(info, "CellButtonAppearanceHolder", Me._cellButtonAppearanceHolder)
            End If


            If Me.ShouldSerializeMinValue Then
                ' Object-typed values use SerializeObjectProperty.
                Utils.SerializeObjectProperty(info, "MinValue", Me.MinValue)
            End If

            If Me.ShouldSerializeMaxValue Then
                Utils.SerializeObjectProperty(info, "MaxValue", Me.MaxValue)
            End If

            ' SSP 4/7/02 UWG1099
            If Me.ShouldSerializeEditorControl() OrElse Me.IsInDesigner Then
                Dim ctrl As System.Windows.Forms.Control = Me.EditorControl

                If Not ctrl Is Nothing Then
                    Utils.SerializeProperty(info, "EditorControlName", ctrl.Name)
                ElseIf Not Me._editorControlName Is Nothing Then
                    Utils.SerializeProperty(info, "EditorControlName", Me._editorControlName)
                End If
            End If

            ' SSP 8/12/03 - Interop
            '
            If Me.ShouldSerializeUseEditorMaskSettings() Then
                Utils.SerializeObjectProperty(info, "UseEditorMaskSettings", Me.UseEditorMaskSettings)
            End If

            ' MRS 2/24/05 - BR02819
            If Me.ShouldSerializeRowLayoutColumnInfo Then
                Utils.SerializeProperty(info, "RowLayoutColumnInfo", Me._rowLayoutColumnInfo)
            End If

            ' JAS 3/11/05 BR02879 - Added DefaultAddRowCellValue property.
            If Me.ShouldSerializeDefaultCellValue() Then
                Utils.SerializeObjectProperty(info, "DefaultCellValue", Me._defaultAddRowCellValue)
            End If

            ' MRS v7.3 - InkControl
            If Me.ShouldSerializeShowInkButton Then
                Utils.SerializeObjectProperty(info, "ShowInkButton", Me.ShowInkButton)
            End If

            ' CDS 05/30/08 CalcReferences
            If Me.ShouldSerializeShowCalculatingText() Then
                Utils.SerializeObjectProperty(info, "ShowCalculatingText", Me.ShowCalculatingText)
            End If
            ' CDS CalcManager 7/28/11
            '' CDS 01/30/08 Added FormulaErrorAppearance
            ''
            If Me.ShouldSerializeFormulaErrorAppearance() Then
                Utils.SerializeProperty(info, "FormulaErrorAppearance", Me._formulaErrorAppearanceHolder)
            End If
            ' CDS CalcManager 7/26/11
            ' Moved up the ShouldSerialize and Serialization code for the Formula and FormulaErrorValue since
            ' deserialization of the CalcReference checks to see if the Formula has been set to confirm that
            ' the column indeed has a Formula before creating the CalcReference
#Region "Moved up     "

            ' CDS CalcManager 6/23/11 Added
            '
            If Me.ShouldSerializeFormula() Then
                Utils.SerializeProperty(info, "Formula", Me.Formula)
            End If

            ' CDS CalcManager 6/23/11 
            If Me.ShouldSerializeFormulaErrorValue() Then
                Utils.SerializeObjectProperty(info, "FormulaErrorValue", Me._formulaErrorValue)
            End If
#End Region


            ' MRS 9/28/06 - BR15587
            If Me.ShouldSerializeMergedCellContentArea Then
                Utils.SerializeProperty(info, "MergedCellContentArea", Me.MergedCellContentArea)
            End If

            ' SSP 12/6/06 BR18156 BR18160
            '
            If Me.ShouldSerializeMergedCellStyle() Then
                Utils.SerializeProperty(info, "MergedCellStyle", Me.MergedCellStyle)
            End If

            ' SSP 12/6/06 BR18156 BR18160
            '
            If Me.ShouldSerializeMergedCellEvaluationType() Then
                Utils.SerializeProperty(info, "MergedCellEvaluationType", Me.MergedCellEvaluationType)
            End If
            ' SSP 12/6/06 BR18156 BR18160
            '
            If Me.ShouldSerializeMergedCellAppearance() Then
                Utils.SerializeProperty(info, "MergedCellAppearance", Me._mergedCellAppearanceHolder)
            End If

            ' SSP 8/21/06 BR14354
            ' Serialize the SupportDataErrorInfo property.
            '
            If Me.ShouldSerializeSupportDataErrorInfo Then
                Utils.SerializeProperty(info, "SupportDataErrorInfo", Me._supportDataErrorInfo)
            End If

            ' MRS 8/4/08 - Excel-style Filtering
            If Me.ShouldSerializeFilterEvaluationTrigger Then
                Utils.SerializeProperty(info, "FilterEvaluationTrigger", Me.FilterEvaluationTrigger)
            End If

            ' MRS 2/26/08 - NA8.1 - Excel-style Filtering
            If Me.ShouldSerializeFilterOperandStyle() Then
                Utils.SerializeProperty(info, "FilterOperandStyle", Me.FilterOperandStyle)
            End If

            ' MRS 2/26/08 - NA8.1 - Excel-style Filtering
            If Me.ShouldSerializeFilterOperatorDefaultValue() Then
                Utils.SerializeProperty(info, "FilterOperatorDefaultValue", Me.FilterOperatorDefaultValue)
            End If

            ' MRS 2/26/08 - NA8.1 - Excel-style Filtering
            If Me.ShouldSerializeFilterOperatorDropDownItems() Then
                Utils.SerializeProperty(info, "FilterOperatorDropDownItems", Me.FilterOperatorDropDownItems)
            End If

            ' MRS 2/26/08 - NA8.1 - Excel-style Filtering
            If Me.ShouldSerializeFilterOperatorLocation() Then
                Utils.SerializeProperty(info, "FilterOperatorLocation", Me.FilterOperatorLocation)
            End If

            ' JM MD 01-08-10 - TFS26455 - Added Filter-specific Cell and Operator Appearances.
            If Me.ShouldSerializeFilterCellAppearance Then
                Utils.SerializeProperty(info, "FilterCellAppearance", Me._filterCellAppearanceHolder)
            End If

            If Me.ShouldSerializeFilterOperatorAppearance Then
                Utils.SerializeProperty(info, "FilterOperatorAppearance", Me._filterOperatorAppearanceHolder)
            End If

            ' JM MD 10-26-10 - TFS52952
            If Me.ShouldSerializeFilterComparisonType() Then
                Utils.SerializeProperty(info, "FilterComparisonType", Me._filterComparisonType)
            End If

            'JM TFS78022 9/29/11 - serialize MinLength and MaxLength
            If Me.ShouldSerializeMinLength Then
                Utils.SerializeProperty(info, "MinLength", Me.MinLength)
            End If

            ' Serialize exclusive Min/Max
            If Me.ShouldSerializeMaxValueExclusive Then
                Utils.SerializeObjectProperty(info, "MaxValueExclusive", Me.MaxValueExclusive)
            End If

            If Me.ShouldSerializeMinValueExclusive Then
                Utils.SerializeObjectProperty(info, "MinValueExclusive", Me.MinValueExclusive)
            End If

            ' Serialize RegexPattern
            If Me.ShouldSerializeRegexPattern() Then
                Utils.SerializeProperty(info, "RegexPattern", Me.RegexPattern)
            End If

            ' This is written whenever it is not None, with no ShouldSerialize check.
            If Me.XsdSuppliedConstraints <> XsdConstraintFlags.None Then
                Utils.SerializeProperty(info, "XsdSuppliedConstraints", Me.XsdSuppliedConstraints)
            End If

            ' MRS 11/12/08 - TFS7873
            If Me.ShouldSerializeGroupByMode Then
                Utils.SerializeProperty(info, "GroupByMode", Me.GroupByMode)
            End If

            ' MBS 3/27/09 - TFS8807
            If Me.ShouldSerializeSortComparisonType Then
                Utils.SerializeProperty(info, "SortComparisonType", Me.SortComparisonType)
            End If
        End Sub

    End Class

End Namespace
