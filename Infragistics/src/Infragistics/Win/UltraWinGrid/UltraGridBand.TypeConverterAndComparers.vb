#Region "Imports directives"

Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Infragistics.Win.Layout
Imports Infragistics.Win

#End Region

Namespace Infragistics.Win.UltraWinGrid

    Partial Public Class UltraGridBand
        Inherits Infragistics.[Shared].KeyedSubObjectBase
        Implements ISelectionStrategyProvider, ISerializable

#Region "Data MEMBERS"

        ' Row Layout Functionality
        ' Added a way to layout rows in a variety of ways beyond the scrolling view style, such as rows spacially
        ' positioned based on the data and postitioned within an area, etc.
        ' 
        Private layoutObj As UltraGridLayout

        ' UWG1165
        ' Moved overrideObj from UltraGridColumn to UltraGridBand so we can
        ' share the UltraGridBand and UltraGridColumn code.
        ' 

#End Region ' Data MEMBERS

#Region "Constants"

        ' Must needs change if DefaultExpandableGroupWidth property in UltraGridColumn in wingrid
        ' is changed.
        '
        Friend Shared ReadOnly EXPANSION_INDICATOR_WIDTH As Integer = 9
        Friend Shared ReadOnly ROW_SELECTOR_WIDTH As Integer = 19
        ' UWG1078
        ' Store the row selector header image in a constant.
        '
        Friend Shared ReadOnly ROW_SELECTOR_ROW_ICON_WIDTH As Integer = 15
        Friend Shared ReadOnly PRE_ROW_SELECTOR_WIDTH As Integer = 19

        ' BR24163
        Friend Shared ReadOnly MAX_BAND_DEPTH As Integer = 100

        Friend Shared binding_debug As Boolean = False

#End Region ' Constants

#Region "UltraGridBandTypeConverter Class"

        ''' <summary>
        ''' A class that derives from <seealso cref="TypeConverter"/> for <seealso cref="UltraGridBand"/> objects.  It 
        ''' is used to generate code in the Windows Forms designer that will initialize objects in the 
        ''' collection when declared in code by the user.
        ''' </summary>
        Public NotInheritable Class UltraGridBandTypeConverter
            Inherits ExpandableObjectConverter

            Public Overrides Function CanConvertTo(context As ITypeDescriptorContext, destinationType As Type) As Boolean
                ' Reporting InstanceDescriptor support lets the designer serializer emit a
                ' constructor call for a band.
                If destinationType Is GetType(System.ComponentModel.Design.Serialization.InstanceDescriptor) Then
                    Return True
                End If

                Return MyBase.CanConvertTo(context, destinationType)
            End Function


            Public Overrides Function ConvertTo(context As ITypeDescriptorContext, culture As System.Globalization.CultureInfo, value As Object, destinationType As Type) As Object
                If destinationType Is Nothing Then
                    ' A null destination type is rejected before any conversion is attempted.
                    Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_20"))
                End If

                If destinationType Is GetType(System.ComponentModel.Design.Serialization.InstanceDescriptor) AndAlso
                    TypeOf value Is UltraGridBand Then
                    Dim band As UltraGridBand = CType(value, UltraGridBand)

                    Dim ctor As System.Reflection.ConstructorInfo = GetType(UltraGridBand).GetConstructor(New Type() {GetType(String), GetType(Integer)})

                    If ctor IsNot Nothing Then
                        ' Passing False marks the descriptor as incomplete, so the designer still
                        ' writes out the band's other properties after the constructor call. If
                        ' the (String, Integer) constructor is not found, the base converter
                        ' handles the value.
                        Return New System.ComponentModel.Design.Serialization.InstanceDescriptor(
                            ctor, New Object() {band.Key, band.ParentIndex}, False)
                    End If

                End If

                Return MyBase.ConvertTo(context, culture, value, destinationType)
            End Function

#Region "FilterOutProperty"

            Private Function FilterOutProperty(pd As PropertyDescriptor) As Boolean
                Dim pdName As String = pd.DisplayName

                If pdName IsNot Nothing Then
                    ' String.IsInterned returns Nothing for a name not in the intern pool. Such a
                    ' name then matches none of the literals below and the property is kept.
                    pdName = String.IsInterned(pdName)

                    If pdName = "AddButtonCaption" OrElse pdName = "AddButtonToolTipText" OrElse
                        pdName = "CardSettings" OrElse pdName = "CardView" OrElse
                        pdName = "Expandable" Then
                        Return True
                    End If
                End If

                Return False
            End Function

#End Region ' FilterOutProperty

#Region "GetProperties"

            ' BR02514 - Only return valid properties when this is used within a UltraDropDown control.
            Public Overrides Function GetProperties(context As ITypeDescriptorContext, value As Object, attributes As Attribute()) As PropertyDescriptorCollection
                Dim properties As PropertyDescriptorCollection = MyBase.GetProperties(context, value, attributes)

                Dim band As UltraGridBand = TryCast(value, UltraGridBand)

                ' Only for bands in drop-down grids does the list drop the properties named in
                ' FilterOutProperty. Other grids get the base list unchanged.
                If properties IsNot Nothing AndAlso
                    band IsNot Nothing AndAlso
                    band.Layout IsNot Nothing AndAlso
                    TypeOf band.Layout.Grid Is UltraDropDownBase Then
                    Dim countOfProperties As Integer = 0
                    Dim currentIndex As Integer = 0
                    Dim i As Integer = 0

                    ' The first pass counts the kept properties so the array below is sized
                    ' exactly. Both passes must use the same predicate, or the fill overruns the
                    ' array or leaves Nothing entries.
                    For i = 0 To properties.Count - 1
                        If Not FilterOutProperty(properties(i)) Then
                            countOfProperties += 1
                        End If
                    Next

                    ' An upper bound of -1 yields an empty array when every property is filtered
                    ' out.
                    Dim propertyArray As PropertyDescriptor() = New PropertyDescriptor(countOfProperties - 1) {}

                    For i = 0 To properties.Count - 1
                        If Not FilterOutProperty(properties(i)) Then
                            propertyArray(currentIndex) = properties(i)
                            currentIndex += 1
                        End If
                    Next

                    Return New PropertyDescriptorCollection(propertyArray)
                End If

                Return properties
            End Function

#End Region ' GetProperties
        End Class

#End Region ' UltraGridBandTypeConverter Class

#Region "Band Layout Properties"

        ' Row Layout Functionality
        ' Added band level row layout properties.
        '
#Region "AllowRowLayout....Resolved"

        Friend ReadOnly Property AllowRowLayoutColMovingResolved As GridBagLayoutAllowMoving
            Get
                ' In the designer always allow moving.
                '
                If Me.Layout IsNot Nothing AndAlso layoutObj.Grid IsNot Nothing AndAlso Me.Layout.Grid.DesignMode Then
                    Return GridBagLayoutAllowMoving.AllowAll
                End If

                ' Outside design mode, any grid that is not an UltraGrid, such as a drop-down,
                ' never allows moving. This ignores every override.
                If Me.Layout IsNot Nothing AndAlso Not (TypeOf layoutObj.Grid Is UltraGrid) Then
                    Return GridBagLayoutAllowMoving.None
                End If

                Dim val As GridBagLayoutAllowMoving = GridBagLayoutAllowMoving.Default

                If Me.HasOverride Then
                    val = overrideObj.AllowRowLayoutColMoving
                End If

                ' The layout override is consulted only while the band override is absent or left
                ' at Default. A band-level value other than Default always wins.
                If GridBagLayoutAllowMoving.Default = val AndAlso layoutObj.HasOverride Then
                    val = layoutObj.Override.AllowRowLayoutColMoving
                End If

                ' Fall back to the AllowColMoving settings.
                '
                If GridBagLayoutAllowMoving.Default = val AndAlso Me.HasOverride Then
                    Dim bandColMoving As AllowColMoving = overrideObj.AllowColMoving
                    If bandColMoving = AllowColMoving.WithinBand OrElse bandColMoving = AllowColMoving.WithinGroup Then
                        Return GridBagLayoutAllowMoving.AllowAll
                    ElseIf bandColMoving = AllowColMoving.NotAllowed Then
                        Return GridBagLayoutAllowMoving.None
                    End If
                End If

                If GridBagLayoutAllowMoving.Default = val AndAlso layoutObj.HasOverride Then
                    Dim layoutColMoving As AllowColMoving = layoutObj.Override.AllowColMoving
                    If layoutColMoving = AllowColMoving.WithinBand OrElse layoutColMoving = AllowColMoving.WithinGroup Then
                        Return GridBagLayoutAllowMoving.AllowAll
                    End If
                End If

                ' Nothing resolved anywhere, so moving is off by default.
                If GridBagLayoutAllowMoving.Default = val Then
                    Return GridBagLayoutAllowMoving.None
                End If

                Return val
            End Get
        End Property

        Friend ReadOnly Property AllowRowLayoutCellSpanSizingResolved As GridBagLayoutAllowSpanSizing
            Get
                ' Cell span sizing follows the same order as column moving. Design mode allows
                ' all, a non-UltraGrid allows none, then the band override, then the layout
                ' override. There is no AllowColMoving-style fallback, and Default ends as None.
                If Me.Layout IsNot Nothing AndAlso layoutObj.Grid IsNot Nothing AndAlso Me.Layout.Grid.DesignMode Then
                    Return GridBagLayoutAllowSpanSizing.AllowAll
                End If

                If Me.Layout IsNot Nothing AndAlso Not (TypeOf layoutObj.Grid Is UltraGrid) Then
                    Return GridBagLayoutAllowSpanSizing.None
                End If

                Dim val As GridBagLayoutAllowSpanSizing = GridBagLayoutAllowSpanSizing.Default

                If Me.HasOverride Then
                    val = overrideObj.AllowRowLayoutCellSpanSizing
                End If

                If GridBagLayoutAllowSpanSizing.Default = val AndAlso layoutObj.HasOverride Then
                    val = layoutObj.Override.AllowRowLayoutCellSpanSizing
                End If

                If GridBagLayoutAllowSpanSizing.Default = val Then
                    Return GridBagLayoutAllowSpanSizing.None
                End If

                Return val
            End Get
        End Property

        Friend ReadOnly Property AllowRowLayoutLabelSpanSizingResolved As GridBagLayoutAllowSpanSizing
            Get
                ' Label span sizing resolves in the same order as cell span sizing, using the
                ' label-specific override values.
                If Me.Layout IsNot Nothing AndAlso layoutObj.Grid IsNot Nothing AndAlso Me.Layout.Grid.DesignMode Then
                    Return GridBagLayoutAllowSpanSizing.AllowAll
                End If

                If Me.Layout IsNot Nothing AndAlso Not (TypeOf layoutObj.Grid Is UltraGrid) Then
                    Return GridBagLayoutAllowSpanSizing.None
                End If

                Dim val As GridBagLayoutAllowSpanSizing = GridBagLayoutAllowSpanSizing.Default

                If Me.HasOverride Then
                    val = overrideObj.AllowRowLayoutLabelSpanSizing
                End If

                If GridBagLayoutAllowSpanSizing.Default = val AndAlso layoutObj.HasOverride Then
                    val = layoutObj.Override.AllowRowLayoutLabelSpanSizing
                End If

                If GridBagLayoutAllowSpanSizing.Default = val Then
                    Return GridBagLayoutAllowSpanSizing.None
                End If

                Return val
            End Get
        End Property

#End Region ' AllowRowLayout....Resolved

#End Region ' Band Layout Properties


#Region "TraverseRowsCallback"

        Friend Class TraverseRowsCallback
            Implements RowsCollection.IRowCallback

            Private includeFilteredOutRows As Boolean
            Private band As UltraGridBand = Nothing
            Private column As UltraGridColumn = Nothing
            Private hashTable As Hashtable = Nothing
            Private rows As RowsCollection = Nothing
            Private columnFilters As ColumnFiltersCollection = Nothing

            Friend Sub New(band As UltraGridBand, column As UltraGridColumn,
                hashTable As Hashtable, includeFilteredOutRows As Boolean, rows As RowsCollection)
                Me.band = band
                Me.column = column
                Me.hashTable = hashTable
                Me.includeFilteredOutRows = includeFilteredOutRows
                Me.rows = rows

                ' When filtering applies to all rows in the band, the band's filters are used.
                ' Otherwise the filters of this rows collection are used. These may be Nothing
                ' when no rows collection is given.
                Me.columnFilters = If(
                    RowFilterMode.AllRowsInBand = band.RowFilterModeResolved,
                    band.ColumnFilters,
                    If(rows IsNot Nothing, rows.ColumnFilters, Nothing))

                ' UWG2365
                ' If the logical operator is OR then we do want to show filtered out rows.
                ' 
                If columnFilters IsNot Nothing AndAlso FilterLogicalOperator.Or = columnFilters.LogicalOperator Then
                    ' With OR-combined filters, a row that fails one condition can still pass
                    ' another. So the caller's includeFilteredOutRows is overridden to True here.
                    Me.includeFilteredOutRows = True
                End If
            End Sub

#Region "ProcessRow"

            ''' <summary>
            ''' Every path returns True, including rows that are skipped.
            ''' </summary>
            Private Function ProcessRow(row As UltraGridRow) As Boolean Implements RowsCollection.IRowCallback.ProcessRow
                If TypeOf row Is UltraGridGroupByRow Then
                    Return True
                End If

                ' Don't include hidden rows.
                '
                If row.Hidden Then
                    Return True
                End If

                ' If we are not suppose to show rows that are filtered out then
                ' check whether this row passed the filters.
                '
                If Not Me.includeFilteredOutRows AndAlso row.IsFilteredOut Then
                    ' A row flagged as filtered out is skipped only when filters are known and
                    ' DoesRowPassFilters rejects it for this column. With no filters it is still
                    ' listed.
                    Dim skipRow As Boolean = columnFilters IsNot Nothing AndAlso Not columnFilters.DoesRowPassFilters(row, column)
                    If skipRow Then
                        Return True
                    End If
                End If

                ' Don't include null values in the list.
                '
                Dim val As Object = UltraGridBand.GetValueForFilterComparision(row, column)
                ' Nothing, DBNull and empty strings never become filter drop-down entries.
                If val Is Nothing OrElse TypeOf val Is DBNull OrElse (TypeOf val Is String AndAlso 0 = CStr(val).Length) Then
                    Return True
                End If

                Dim displayText As String = Nothing
                If column IsNot Nothing Then
                    ' The display text comes from the editor applied to the raw cell value, not
                    ' from the comparison value. Only when that yields Nothing does the comparison
                    ' value's ToString stand in.
                    displayText = column.GetEditor(row).DataValueToText(row.GetCellValue(column), column.EditorOwnerInfo, row)
                End If

                If displayText Is Nothing Then
                    displayText = val.ToString()
                End If

                ' A value whose text renders empty would show a blank item, so it is skipped.
                If displayText Is Nothing OrElse displayText.Length <= 0 Then
                    Return True
                End If

                ' Entries are keyed by the comparison value, so duplicates collapse. The first
                ' display text seen for a value is kept.
                If Not Me.hashTable.ContainsKey(val) Then
                    hashTable.Add(val, displayText)
                End If

                Return True
            End Function

#End Region ' ProcessRow
        End Class

#End Region ' TraverseRowsCallback

#Region "FilterDropDownItemComparer Class"

        Private Class FilterDropDownItemComparer
            Implements IComparer

            Private column As UltraGridColumn
            Private sortByDisplayText As Boolean = False

            Friend Sub New(sortByDisplayText As Boolean, column As UltraGridColumn)
                Me.sortByDisplayText = sortByDisplayText
                Me.column = column
            End Sub

            Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
                ' Items must be DictionaryEntry pairs, with the Key as the cell value and the
                ' Value as its display text, as built by TraverseRowsCallback. Anything else
                ' throws InvalidCastException.
                Dim item1 As DictionaryEntry = CType(x, DictionaryEntry)
                Dim item2 As DictionaryEntry = CType(y, DictionaryEntry)
                Dim retVal As Integer = 0

                ' With display-text sorting, text decides first and the value only breaks ties.
                ' For example, two values that both display "N/A" are then ordered by their
                ' values.
                If Me.sortByDisplayText Then
                    retVal = RowsCollection.RowsSortComparer.DefaultCompare(item1.Value, item2.Value, column)

                    ' If the display text differs then use that, otherwise
                    ' compare the values based on their data types.
                    '
                    If retVal <> 0 Then
                        Return retVal
                    End If
                End If

                retVal = RowsCollection.RowsSortComparer.DefaultCompare(item1.Key, item2.Key, column)

                Return retVal
            End Function
        End Class

#End Region ' FilterDropDownItemComparer Class

#Region "Band Compatibility Methods"

        ' Added bandNumber parameter to AddNew Method
        ''' <summary>
        ''' [Obsolete] Returns a new record set object based on the band's record sources and relations
        ''' </summary>
        ''' <remarks>
        ''' <p class="note"><b>Note: </b> As these methods are marked obsolete they should no long be used and 
        ''' will likely be unsupported in future versions of the control. Instead you should update your project 
        ''' and code to make use of the new properties and features.</p>
        ''' </remarks>
        ''' <param name="bandNumber">Index of band relative to grid's band (starting at 0)</param>
        ''' <returns>Returns an object</returns>
        Public Function AddNew(bandNumber As Integer) As Object
            ' autoGenerate is always True here, unlike FindNativeRecordset, which passes the
            ' caller's choice.
            Return Me.Layout.FindNativeRecordsetHelper(Me.Key, bandNumber, True, True)
        End Function

        ' Added bandNumber parameter to FindNativeRecordset Method
        ''' <summary>
        ''' [Obsolete] Gets the matched band recordset from the grid's record sources collection (starting with the collection at indicated index).
        ''' </summary>
        ''' <remarks>
        ''' <p class="note"><b>Note: </b> As these methods are marked obsolete they should no long be used and 
        ''' will likely be unsupported in future versions of the control. Instead you should update your project 
        ''' and code to make use of the new properties and features.</p>
        ''' </remarks>
        ''' <param name="bandNumber">Index of band relative to grid's band (starting at 0)</param>
        ''' <param name="autoGenerate">If true, and no matched recordset is found, then indicates whether to auto-generate a new recordset</param>
        ''' <returns>Returns an object</returns>
        Public Function FindNativeRecordset(bandNumber As Integer, autoGenerate As Boolean) As Object
            Return Me.Layout.FindNativeRecordsetHelper(Me.Key, bandNumber, autoGenerate, True)
        End Function

#End Region ' Band Compatibility Methods

#Region "SwapDropDown ContextMenu Item messages"

        ' BR28360
        ' Keys for the fix / unfix header items of the swap drop down.
#Region "SWAP_DROPDOWN_ITEM_FIX_HEADER"

        ''' <summary>
        ''' Each key is a distinct New Object, so it matches only by reference. Two keys never
        ''' compare equal to each other.
        ''' </summary>
        Friend Shared ReadOnly SWAP_DROPDOWN_ITEM_FIX_HEADER As Object = New Object()

#End Region ' SWAP_DROPDOWN_ITEM_FIX_HEADER

#Region "SWAP_DROPDOWN_ITEM_UNFIX_HEADER"

        Friend Shared ReadOnly SWAP_DROPDOWN_ITEM_UNFIX_HEADER As Object = New Object()

#End Region ' SWAP_DROPDOWN_ITEM_UNFIX_HEADER

#Region "SWAP_DROPDOWN_ITEM_UNFIX_ALL_HEADERS"

        Friend Shared ReadOnly SWAP_DROPDOWN_ITEM_UNFIX_ALL_HEADERS As Object = New Object()

#End Region ' SWAP_DROPDOWN_ITEM_UNFIX_ALL_HEADERS

#End Region ' SwapDropDown ContextMenu Item messages

#Region "SortHeadersByVisiblePosition"

        ' Optimizations
        ' 
        Private Class HeaderComparer
            Implements IComparer

#Region "Compare"

            Private Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
                ' BR20510
                ' 
                Dim header1 As HeaderBase = TryCast(x, HeaderBase)
                Dim header2 As HeaderBase = TryCast(y, HeaderBase)
                ' Each argument must be a HeaderBase. Anything else, Nothing included, throws
                ' ArgumentException rather than being ordered.
                If header1 Is Nothing Then
                    Throw New ArgumentException(SR.GetString("LE_ArgumentException_18"))
                End If
                If header2 Is Nothing Then
                    Throw New ArgumentException(SR.GetString("LE_ArgumentException_19"))
                End If

                If header1 Is header2 Then
                    Return 0
                End If

                Dim pos1 As Integer = header1.SerializedVisiblePosition
                Dim pos2 As Integer = header2.SerializedVisiblePosition

                ' Fixed headers come before the non-fixed ones regardless.
                ' 
                If header1.FixedResolved Then
                    If Not header2.FixedResolved Then
                        Return -1
                    End If
                Else
                    If header2.FixedResolved Then
                        Return 1
                    End If
                End If

                Dim ret As Integer = header1.SerializedVisiblePosition.CompareTo(header2.SerializedVisiblePosition)

                ' Equal positions are broken by column index, or by group index for group headers.
                ' A header with neither uses -1 and sorts first. Without a Band on both headers,
                ' equal positions stay equal.
                If 0 = ret AndAlso header1.Band IsNot Nothing AndAlso header2.Band IsNot Nothing Then
                    ' We don't want to associate column with band origins as header.VisiblePosition
                    ' property maps to band origins. So compare the column indexes to be able to
                    ' pickup the right column as appose to one that matches the visible position
                    ' but is outside our range.
                    Dim index1 As Integer = If(header1.Column IsNot Nothing, header1.Column.Index,
                        If(header1.Group IsNot Nothing, header1.Group.Index, -1))

                    Dim index2 As Integer = If(header2.Column IsNot Nothing, header2.Column.Index,
                        If(header2.Group IsNot Nothing, header2.Group.Index, -1))

                    ret = index1.CompareTo(index2)
                End If

                Return ret
            End Function

#End Region ' Compare
        End Class

#End Region ' SortHeadersByVisiblePosition

#Region "ColumnVisiblePositionComparer Class"

        ''' <summary>
        ''' IComparer based class used to sort Columns based on their visible position
        ''' </summary>
        Public Class ColumnVisiblePositionComparer
            Implements IComparer

#Region "ColumnVisiblePositionComparer CTOR"

            ''' <summary>
            ''' Constructor
            ''' </summary>
            Public Sub New()
            End Sub

#End Region ' ColumnVisiblePositionComparer CTOR

#Region "Compare"

            Private Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare

                If x Is y Then
                    Return 0
                End If

                ' Nothing sorts before any column. Two Nothing values compare equal through the
                ' reference check above.
                If x Is Nothing Then
                    Return -1
                End If

                If y Is Nothing Then
                    Return 1
                End If

                ' Non-null arguments must be UltraGridColumn, or the cast throws
                ' InvalidCastException.
                Dim col1 As UltraGridColumn = CType(x, UltraGridColumn)
                Dim col2 As UltraGridColumn = CType(y, UltraGridColumn)

                Dim pos1 As Integer = col1.Header.VisiblePosition
                Dim pos2 As Integer = col2.Header.VisiblePosition

                ' BR04774
                ' Compare the column indexes if the visible positions are the same and
                ' use that to determine the order.
                ' 
                If pos1 = pos2 Then
                    Return col1.Index.CompareTo(col2.Index)
                End If

                Return col1.Header.VisiblePosition.CompareTo(col2.Header.VisiblePosition)
            End Function

#End Region ' Compare
        End Class

#End Region ' ColumnVisiblePositionComparer Class

#Region "LayoutColumnPositionComparer Class"

        Private Class LayoutColumnPositionComparer
            Implements IComparer

#Region "Private Vars"

            Private yWise As Boolean = True

#End Region ' Private Vars

#Region "Constructor"
            Friend Sub New(yWise As Boolean)
                Me.yWise = yWise
            End Sub

            ''' <summary>
            ''' The parameterless form defaults to row-major ordering.
            ''' </summary>
            Friend Sub New()
                Me.New(True)
            End Sub
#End Region ' Constructor

#Region "Compare"

            Public Function Compare(o1 As Object, o2 As Object) As Integer Implements IComparer.Compare
                Dim col1 As UltraGridColumn = CType(o1, UltraGridColumn)
                Dim col2 As UltraGridColumn = CType(o2, UltraGridColumn)

                Dim ret As Integer

                ' yWise orders row-major, by OriginY then OriginX, so (x=0,y=1) comes after
                ' (x=5,y=0). Otherwise the order is column-major. Columns sharing both origins
                ' compare as 0.
                If yWise Then
                    ret = col1.RowLayoutColumnInfo.OriginYResolved.CompareTo(col2.RowLayoutColumnInfo.OriginYResolved)

                    If 0 <> ret Then
                        Return ret
                    End If

                    ret = col1.RowLayoutColumnInfo.OriginXResolved.CompareTo(col2.RowLayoutColumnInfo.OriginXResolved)
                    Return ret
                Else
                    ret = col1.RowLayoutColumnInfo.OriginXResolved.CompareTo(col2.RowLayoutColumnInfo.OriginXResolved)

                    If 0 <> ret Then
                        Return ret
                    End If

                    ret = col1.RowLayoutColumnInfo.OriginYResolved.CompareTo(col2.RowLayoutColumnInfo.OriginYResolved)
                    Return ret
                End If
            End Function

#End Region ' Compare
        End Class

#End Region ' LayoutColumnPositionComparer Class


    End Class
End Namespace
