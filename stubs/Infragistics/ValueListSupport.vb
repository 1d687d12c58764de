' Stand-in for the control vendor's value list helpers (Infragistics.Win: ValueListItemsCollection,
' ValueListsCollection, ValueListDropDown, Utils), which are not in the code base. Written from the callers in
' Infragistics (ValueList.vb, ValueListItem.vb, FontData.vb).
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports System.Linq

Namespace Infragistics.Win

    ''' <summary>The items of a value list: found by data value or display text, sorted by the list's SortStyle.</summary>
    <Serializable()> _
    Partial Public Class ValueListItemsCollection
        Inherits Infragistics.Shared.SubObjectsCollectionBase

        Private _valueList As ValueList
        Private _sorted As Boolean

        Public Sub New(ByVal valueList As ValueList)
            Me._valueList = valueList
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As ValueListItem
            Get
                Return CType(Me.GetItem(index), ValueListItem)
            End Get
        End Property

        Public Function Add(ByVal item As ValueListItem) As ValueListItem
            item.InitValueList(Me._valueList)
            Me.InternalAdd(item)
            Me.Changed(ValueListPropIds.Add)
            Return item
        End Function

        Public Function Add(ByVal dataValue As Object) As ValueListItem
            Return Me.Add(dataValue, Nothing)
        End Function

        Public Function Add(ByVal dataValue As Object, ByVal displayText As String) As ValueListItem
            Dim item As New ValueListItem(Me._valueList)
            item.DataValue = dataValue
            If displayText IsNot Nothing Then item.DisplayText = displayText
            Return Me.Add(item)
        End Function

        Public Sub Insert(ByVal index As Integer, ByVal item As ValueListItem)
            item.InitValueList(Me._valueList)
            Me.InternalInsert(index, item)
            Me.Changed(ValueListPropIds.Add)
        End Sub

        Public Function Insert(ByVal index As Integer, ByVal dataValue As Object, ByVal displayText As String) As ValueListItem
            Dim item As New ValueListItem(Me._valueList)
            item.DataValue = dataValue
            If displayText IsNot Nothing Then item.DisplayText = displayText
            Me.Insert(index, item)
            Return item
        End Function

        Public Sub Remove(ByVal item As ValueListItem)
            Me.InternalRemove(item)
            Me.Changed(ValueListPropIds.Remove)
        End Sub

        Public Sub RemoveAt(ByVal index As Integer)
            Me.InternalRemove(Me.List(index))
            Me.Changed(ValueListPropIds.Remove)
        End Sub

        Public Sub Clear()
            Me.InternalClear()
            Me.Changed(ValueListPropIds.Clear)
        End Sub

        ''' <summary>The items changed (added, removed, cleared): the value list reloads its drop-down.</summary>
        Private Sub Changed(ByVal propId As ValueListPropIds)
            Me._sorted = False
            Me.NotifyPropChange(propId)
        End Sub

        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As Infragistics.Shared.PropChangeInfo)
            Me._sorted = False
            Me.NotifyPropChange("ValueListItems", propChange)
        End Sub

        Friend Sub DirtySortFlag()
            Me._sorted = False
        End Sub

        ''' <summary>Sorts the items as the value list's SortStyle says (once, until the items change).</summary>
        Friend Sub SortItems()
            If Me._sorted OrElse Me._valueList Is Nothing Then Return
            Me._sorted = True
            Dim style As ValueListSortStyle = Me._valueList.SortStyle
            If style = ValueListSortStyle.None Then Return
            Dim items As New List(Of ValueListItem)()
            For Each o As Object In Me.List
                items.Add(CType(o, ValueListItem))
            Next
            Dim byValue As Boolean = style = ValueListSortStyle.AscendingByValue OrElse style = ValueListSortStyle.DescendingByValue
            Dim descending As Boolean = style = ValueListSortStyle.Descending OrElse style = ValueListSortStyle.DescendingByValue
            Dim ordered As List(Of ValueListItem) = items.Select(Function(it, i) New KeyValuePair(Of Integer, ValueListItem)(i, it)) _
                .OrderBy(Function(p) p, Comparer(Of KeyValuePair(Of Integer, ValueListItem)).Create(
                    Function(a, b)
                        Dim c As Integer = ValueListItemsCollection.CompareItems(a.Value, b.Value, byValue)
                        If descending Then c = -c
                        If c = 0 Then c = a.Key.CompareTo(b.Key)
                        Return c
                    End Function)).Select(Function(p) p.Value).ToList()
            Me.List.Clear()
            Me.List.AddRange(ordered)
        End Sub

        Private Shared Function CompareItems(ByVal a As ValueListItem, ByVal b As ValueListItem, ByVal byValue As Boolean) As Integer
            If byValue Then
                Dim x As Object = a.DataValue
                Dim y As Object = b.DataValue
                If x Is Nothing OrElse TypeOf x Is DBNull Then Return If(y Is Nothing OrElse TypeOf y Is DBNull, 0, -1)
                If y Is Nothing OrElse TypeOf y Is DBNull Then Return 1
                If x.GetType() Is y.GetType() AndAlso TypeOf x Is IComparable Then Return CType(x, IComparable).CompareTo(y)
                Return String.Compare(x.ToString(), y.ToString(), StringComparison.CurrentCultureIgnoreCase)
            End If
            Return String.Compare(a.DisplayText, b.DisplayText, StringComparison.CurrentCultureIgnoreCase)
        End Function

        Friend ReadOnly Property HasNullDataValues() As Boolean
            Get
                For Each it As ValueListItem In Me.List
                    If it.DataValue Is Nothing OrElse TypeOf it.DataValue Is DBNull Then Return True
                Next
                Return False
            End Get
        End Property

        ''' <summary>The first item whose data value matches; index gets its position (-1 when none).</summary>
        Friend Function GetItemFromDataValue(ByRef index As Integer, ByVal dataValue As Object) As ValueListItem
            For i As Integer = 0 To Me.Count - 1
                If Me(i).DoesDataValueMatch(dataValue) Then
                    index = i
                    Return Me(i)
                End If
            Next
            index = -1
            Return Nothing
        End Function

        ''' <summary>The first item from beginAtIndex + 1 whose text matches (or starts with the text when partial).</summary>
        Friend Function GetItemFromDisplayText(ByRef index As Integer, ByVal displayText As String, ByVal beginAtIndex As Integer, ByVal [partial] As Boolean) As ValueListItem
            For i As Integer = Math.Max(0, beginAtIndex + 1) To Me.Count - 1
                If Me(i).DoesTextMatch(displayText, [partial]) Then
                    index = i
                    Return Me(i)
                End If
            Next
            index = -1
            Return Nothing
        End Function

        ''' <summary>The first item whose own DisplayText (not a text made from its value) equals the text.</summary>
        Friend Function GetItemFromDisplayTextOnly(ByRef index As Integer, ByVal displayText As String) As ValueListItem
            For i As Integer = 0 To Me.Count - 1
                Dim own As String = Me(i).DisplayText
                If own IsNot Nothing AndAlso String.Compare(own, displayText, True, System.Globalization.CultureInfo.CurrentCulture) = 0 Then
                    index = i
                    Return Me(i)
                End If
            Next
            Return Me.GetItemFromDataValue(index, displayText)
        End Function

        Friend Function FindFirstPicture() As ValueListItem
            For Each it As ValueListItem In Me.List
                If it.DisplayPicture Then Return it
            Next
            Return Nothing
        End Function

        Friend Sub InitValueList(ByVal valueList As ValueList)
            Me._valueList = valueList
            For Each it As ValueListItem In Me.List
                it.InitValueList(valueList)
            Next
        End Sub

        Friend Sub InitAppearanceHolders()
            For Each it As ValueListItem In Me.List
                it.InitAppearanceHolders()
            Next
        End Sub

        Friend Sub InitializeFrom(ByVal source As ValueListItemsCollection)
            Me.InternalClear()
            If source Is Nothing Then Return
            For Each it As ValueListItem In source.List
                Dim copy As New ValueListItem(Me._valueList)
                copy.InitializeFrom(it)
                Me.InternalAdd(copy)
            Next
            Me._sorted = False
        End Sub
    End Class

    ''' <summary>The value lists of a control, by index or key.</summary>
    Public Class ValueListsCollection
        Inherits Infragistics.Shared.KeyedSubObjectsCollectionBase

        Default Public ReadOnly Property Item(ByVal index As Integer) As ValueList
            Get
                Return CType(Me.GetItem(index), ValueList)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal key As String) As ValueList
            Get
                Return CType(Me.GetItem(key), ValueList)
            End Get
        End Property

        Public Function Add(ByVal key As String) As ValueList
            Dim vl As New ValueList(key)
            Me.Add(vl)
            Return vl
        End Function

        Public Function Add(ByVal valueList As ValueList) As Integer
            valueList.Collection = Me
            Return Me.InternalAdd(valueList)
        End Function

        Public Sub Remove(ByVal valueList As ValueList)
            Me.InternalRemove(valueList)
        End Sub

        Public Sub New()
        End Sub

        ''' <summary>A collection whose value lists may use the appearances of the collection (as the grid's layout gives).</summary>
        Public Sub New(ByVal appearances As AppearancesCollection)
            Me._appearances = appearances
        End Sub

        Private _appearances As AppearancesCollection

        Friend Sub InitAppearances(ByVal appearances As AppearancesCollection)
            Me._appearances = appearances
        End Sub

        Public Sub Clear()
            Me.InternalClear()
        End Sub

        ''' <summary>The value list at the position recorded for it (the grid serializes a column's value list by it); Nothing when out of range.</summary>
        Friend Function GetValueListFromInternalID(ByVal id As Integer) As ValueList
            If id < 0 OrElse id >= Me.Count Then Return Nothing
            Return Me(id)
        End Function
    End Class

    ''' <summary>The list that drops down under a value list's owner: an owner-drawn list box in a popup.</summary>
    Public Class ValueListDropDown
        Inherits ListBox

        Private ReadOnly _valueList As ValueList
        Private _droppedDown As Boolean
        Private _maxDropDownItems As Integer = 8
        Private _origin As Rectangle
        Friend suppressOnSelectedItemChanged As Boolean
        Friend ContentSupplier As Object
        Friend ContentsVersion As Integer = -1

        Public Sub New(ByVal valueList As ValueList)
            Me._valueList = valueList
            Me.IntegralHeight = False
            Me.Visible = False
        End Sub

        Public Property MaxDropDownItems() As Integer
            Get
                Return Me._maxDropDownItems
            End Get
            Set(ByVal value As Integer)
                Me._maxDropDownItems = Math.Max(1, value)
            End Set
        End Property

        ''' <summary>Shows the list in a popup over everything (DropDownManager) under the area set by
        ''' SetListOriginAndExtent in its parent, the owner's control, with the keys going to it; or closes the
        ''' popup, the keys going back to the owner's edit control. Hidden while not dropped down.</summary>
        Public Property DroppedDown() As Boolean
            Get
                Return Me._droppedDown
            End Get
            Set(ByVal value As Boolean)
                If value = Me._droppedDown Then Return
                Me._droppedDown = value
                If value Then
                    Me._ownerControl = Me.Parent
                    Me._indexAtDropDown = Me.SelectedIndex
                    Dim area As Rectangle = Me._ownerControl.RectangleToScreen(Me._origin)
                    Dim rows As Integer = Math.Max(1, Math.Min(Me.Items.Count, Me._maxDropDownItems))
                    DropDownManager.DropDown(Me._ownerControl, Me, Nothing, AddressOf Me.OnPopupClosed, area, New Size(Math.Max(area.Width, 40), rows * Me.ItemHeight + 4), New Point(area.Left, area.Bottom), False)
                    Me.Focus()
                ElseIf DropDownManager.IsDroppedDown(Me._ownerControl) Then
                    Dim focused As Boolean = Me.Focused
                    DropDownManager.CloseDropDown(Me._ownerControl)
                    Dim owner As IValueListOwner = Me._valueList.Owner
                    If focused AndAlso owner IsNot Nothing AndAlso owner.EditControl IsNot Nothing Then owner.EditControl.Focus()
                End If
            End Set
        End Property

        Private _ownerControl As Control
        Private _indexAtDropDown As Integer

        ''' <summary>The popup closed (also when another window took the focus): the value list closes up.</summary>
        Private Sub OnPopupClosed(ByVal sender As Object, ByVal e As EventArgs)
            Me.Visible = False
            CType(Me._valueList, IValueList).CloseUp()
        End Sub

        ''' <summary>A click on an item picks it: the list closes up and its owner takes the item.</summary>
        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            Dim index As Integer = Me.IndexFromPoint(e.Location)
            If e.Button <> MouseButtons.Left OrElse index < 0 Then Return
            Me.SelectedIndex = index
            CType(Me._valueList, IValueList).CloseUp()
        End Sub

        ''' <summary>Alt+Down closes the list (as F4 does), so it is a key of the list rather than a dialog key of its form.</summary>
        Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
            Return keyData = (Keys.Alt Or Keys.Down) OrElse MyBase.IsInputKey(keyData)
        End Function

        ''' <summary>Up and Down (without Alt) move through the value list (from no item selected, either selects the
        ''' first); F4 and Alt+Down close up the list with the highlighted item taken, as a click on it does; Escape
        ''' closes up the list with the item selected when it dropped down.</summary>
        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            If (e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down) AndAlso Not e.Alt Then
                CType(Me._valueList, IValueList).MoveNextItemPreviousItem(e.KeyCode = Keys.Up)
                e.Handled = True
                Return
            End If
            If e.KeyCode = Keys.F4 OrElse (e.KeyCode = Keys.Down AndAlso e.Alt) Then
                CType(Me._valueList, IValueList).CloseUp()
                e.Handled = True
                Return
            End If
            MyBase.OnKeyDown(e)
            If e.KeyCode <> Keys.Escape Then Return
            Me.SelectedIndex = Me._indexAtDropDown
            CType(Me._valueList, IValueList).CloseUp()
            e.Handled = True
        End Sub

        ''' <summary>Draws an item's text (the list is owner-drawn).</summary>
        Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)
            e.DrawBackground()
            If e.Index >= 0 Then TextRenderer.DrawText(e.Graphics, CType(Me.Items(e.Index), ValueListItem).DisplayString, Me.Font, e.Bounds, e.ForeColor, TextFormatFlags.VerticalCenter)
            MyBase.OnDrawItem(e)
        End Sub

        ''' <summary>The owner's text, set as the list drops down: the item that shows it is highlighted, or none (a list
        ''' box alone keeps its old highlight when no item matches).</summary>
        Public Overrides Property Text() As String
            Get
                Return MyBase.Text
            End Get
            Set(ByVal value As String)
                MyBase.Text = value
                Me.SelectedIndex = If(String.IsNullOrEmpty(value), -1, Me.FindStringExact(value))
            End Set
        End Property

        Public Sub SetListOriginAndExtent(ByVal area As Rectangle)
            Me._origin = area
        End Sub

        Public Sub ResetContents()
            Me.Items.Clear()
        End Sub

        ''' <summary>Fills the list from its value list when the value list's contents changed since the last fill.</summary>
        Public Sub VerifyItemsCollection()
            Me._valueList.LoadCombo(Me)
        End Sub

        Public Sub AddOwnerDrawItem(ByVal item As ValueListItem, ByVal graphics As Graphics, ByVal imageSize As Size, ByVal appearance As AppearanceData, ByRef width As Integer)
            Me.AddOwnerDrawItem(item, graphics, imageSize, appearance, width, False)
        End Sub

        Public Sub AddOwnerDrawItem(ByVal item As ValueListItem, ByVal graphics As Graphics, ByVal imageSize As Size, ByVal appearance As AppearanceData, ByRef width As Integer, ByVal report As Boolean)
            Me.Items.Add(item)
            Dim text As String = item.DisplayString
            If graphics IsNot Nothing AndAlso text IsNot Nothing Then
                width = Math.Max(width, CInt(Math.Ceiling(graphics.MeasureString(text, Me.Font).Width)) + imageSize.Width)
            End If
        End Sub

        Public Function GetItemData(ByVal index As Integer) As Object
            If index < 0 OrElse index >= Me.Items.Count Then Return Nothing
            Return Me.Items(index)
        End Function

        Public Sub SendMouseWheelMessage(ByVal args As MouseEventArgs)
            Me.OnMouseWheel(args)
        End Sub

        Protected Overrides Sub OnSelectedIndexChanged(ByVal e As EventArgs)
            If Me.suppressOnSelectedItemChanged Then Return
            MyBase.OnSelectedIndexChanged(e)
        End Sub
    End Class

End Namespace

Namespace Infragistics.Shared.Serialization

    ''' <summary>Conversion and serialization helpers of the core.</summary>
    Partial Public NotInheritable Class Utils
        Private Sub New()
        End Sub

        Public Shared Function ConvertToString(ByVal value As Object, ByVal format As String, ByVal provider As IFormatProvider) As String
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return String.Empty
            If format IsNot Nothing AndAlso format.Length > 0 AndAlso TypeOf value Is IFormattable Then Return CType(value, IFormattable).ToString(format, provider)
            Return Convert.ToString(value, provider)
        End Function

        Public Shared Function ConvertValue(ByVal value As Object, ByVal type As Type, ByVal ignoreErrors As Boolean) As Object
            Try
                If value Is Nothing OrElse TypeOf value Is DBNull Then Return If(type Is GetType(String), String.Empty, Nothing)
                If type.IsInstanceOfType(value) Then Return value
                Return Convert.ChangeType(value, type, System.Globalization.CultureInfo.CurrentCulture)
            Catch ex As Exception
                If Not ignoreErrors Then Throw
                Return Nothing
            End Try
        End Function

        Public Shared Function ConvertValue(ByVal value As Object, ByVal type As Type) As Object
            Return ConvertValue(value, type, False)
        End Function

        Public Shared Sub SerializeProperty(ByVal info As SerializationInfo, ByVal name As String, ByVal value As Object)
            info.AddValue(name, value)
        End Sub

        Public Shared Sub SerializeObjectProperty(ByVal info As SerializationInfo, ByVal name As String, ByVal value As Object)
            info.AddValue(name, value)
        End Sub

        Public Shared Function DeserializeProperty(ByVal entry As SerializationEntry, ByVal type As Type, ByVal defaultValue As Object) As Object
            If entry.Value Is Nothing Then Return defaultValue
            If type.IsInstanceOfType(entry.Value) Then Return entry.Value
            If type.IsEnum Then Return [Enum].ToObject(type, entry.Value)
            Try
                Return Convert.ChangeType(entry.Value, type, System.Globalization.CultureInfo.InvariantCulture)
            Catch ex As InvalidCastException
                Return defaultValue
            End Try
        End Function

        Public Shared Function DeserializeObjectProperty(ByVal entry As SerializationEntry) As Object
            Return entry.Value
        End Function

        Public Shared Function IsSafelySerializable(ByVal value As Object) As Boolean
            Return value Is Nothing OrElse value.GetType().IsSerializable
        End Function
    End Class

End Namespace
