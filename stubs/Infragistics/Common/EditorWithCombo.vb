' Stand-in for the control vendor's EditorWithCombo (Infragistics.Win), which is not in the code base.
' A text editor with a drop-down list: the owner's value list (GetValueList) gives the items; the element shows the
' text of the item whose data value is the owner's value, with a drop-down button; picking an item (or typing its
' text) makes its data value the editor's value. Remembers the most recently used items. Written from the callers
' in Infragistics.
Imports System.ComponentModel

Namespace Infragistics.Win

    Public Class EditorWithCombo
        Inherits EditorWithTextAndDropDownBase
        Implements IValueListOwner, IMRUListProvider

        Private _buttonDisplayStyle As ButtonDisplayStyle = ButtonDisplayStyle.Always
        Private _dropDownStyle As DropDownStyle = DropDownStyle.Default
        Private _maxMRUItems As Integer = 10
        Private _hasMRUList As Boolean
        Private ReadOnly _mruList As New ArrayList()
        Private _selectedIndex As Integer = -1
        Private _droppedDownList As IValueList
        Private _settingText As Boolean

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal defaultOwner As EmbeddableEditorOwnerBase)
            MyBase.New(defaultOwner)
        End Sub

#Region "Settings"

        Public Property ButtonDisplayStyle() As ButtonDisplayStyle
            Get
                Return Me._buttonDisplayStyle
            End Get
            Set(ByVal value As ButtonDisplayStyle)
                Me._buttonDisplayStyle = value
            End Set
        End Property

        Public Property DropDownStyle() As DropDownStyle
            Get
                Return Me._dropDownStyle
            End Get
            Set(ByVal value As DropDownStyle)
                Me._dropDownStyle = value
            End Set
        End Property

        Public Property MaxMRUItems() As Integer
            Get
                Return Me._maxMRUItems
            End Get
            Set(ByVal value As Integer)
                Me._maxMRUItems = Math.Max(0, value)
                While Me._mruList.Count > Me._maxMRUItems
                    Me._mruList.RemoveAt(Me._mruList.Count - 1)
                End While
            End Set
        End Property

        Public Property HasMRUList() As Boolean
            Get
                Return Me._hasMRUList
            End Get
            Set(ByVal value As Boolean)
                Me._hasMRUList = value
            End Set
        End Property

        ''' <summary>The data values picked most recently, newest first.</summary>
        Public Property MRUList() As Object()
            Get
                Return Me._mruList.ToArray()
            End Get
            Set(ByVal value As Object())
                Me._mruList.Clear()
                If value IsNot Nothing Then
                    For Each item As Object In value
                        If Me._mruList.Count < Me._maxMRUItems Then Me._mruList.Add(item)
                    Next
                End If
            End Set
        End Property

        Private ReadOnly Property SupportsMRUList() As Boolean Implements IMRUListProvider.SupportsMRUList
            Get
                Return Me._hasMRUList
            End Get
        End Property

        Private ReadOnly Property IMRUListProvider_MRUList() As IList Implements IMRUListProvider.MRUList
            Get
                Return Me._mruList
            End Get
        End Property

        Private Sub AddToMRUList(ByVal value As Object)
            If Not Me._hasMRUList OrElse value Is Nothing OrElse TypeOf value Is DBNull Then Return
            Me._mruList.Remove(value)
            Me._mruList.Insert(0, value)
            While Me._mruList.Count > Me._maxMRUItems
                Me._mruList.RemoveAt(Me._mruList.Count - 1)
            End While
        End Sub

        Protected Overrides Sub InitializeFrom(ByVal source As EmbeddableEditorBase)
            Dim other As EditorWithCombo = TryCast(source, EditorWithCombo)
            If other IsNot Nothing Then
                Me._buttonDisplayStyle = other._buttonDisplayStyle
                Me._dropDownStyle = other._dropDownStyle
                Me._maxMRUItems = other._maxMRUItems
                Me._hasMRUList = other._hasMRUList
                Me._selectedIndex = -1
                Me._droppedDownList = Nothing
            End If
            MyBase.InitializeFrom(source)
        End Sub

#End Region

#Region "Value list"

        ''' <summary>Whether the owner's value list is let go when edit mode ends.</summary>
        Protected Overridable ReadOnly Property ResetValueListOnExitEditMode() As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overridable ReadOnly Property ValueList() As IValueList
            Get
                If Me.Owner Is Nothing Then Return Nothing
                Return Me.Owner.GetValueList(Me.OwnerContext)
            End Get
        End Property

        ''' <summary>The index of the item whose data value is the editor's value (-1 when none).</summary>
        Public Property SelectedIndex() As Integer
            Get
                Return Me._selectedIndex
            End Get
            Set(ByVal value As Integer)
                Dim list As IValueList = Me.ValueList
                If list Is Nothing Then Return
                If value < -1 OrElse value >= list.ItemCount Then Throw New ArgumentOutOfRangeException("value")
                If value = Me._selectedIndex Then Return
                Me._selectedIndex = value
                If Me.IsInEditMode Then
                    Me.SetEditorValueInternal(If(value < 0, CObj(DBNull.Value), list.GetValue(value)))
                    Me.SetTextBoxText(If(value < 0, String.Empty, list.GetText(value)))
                    Me.OnValueChanged()
                End If
                Me.OnSelectionChanged(EventArgs.Empty)
            End Set
        End Property

        ''' <summary>Stores the value being edited and selects its item, without raising ValueChanged.</summary>
        Friend Sub SetEditorValueInternal(ByVal value As Object)
            Me.SetEditValueInternal(value)
            Dim list As IValueList = Me.ValueList
            If list IsNot Nothing Then
                Dim index As Integer = -1
                If value IsNot Nothing AndAlso Not TypeOf value Is DBNull Then list.GetText(value, index)
                Me._selectedIndex = index
            End If
        End Sub

        ''' <summary>The item text for a data value, else the value's own text.</summary>
        Public Overrides Function DataValueToText(ByVal valueToConvert As Object, ByVal owner As EmbeddableEditorOwnerBase, ByVal ownerContext As Object) As String
            If owner IsNot Nothing AndAlso valueToConvert IsNot Nothing AndAlso Not TypeOf valueToConvert Is DBNull Then
                Dim list As IValueList = owner.GetValueList(ownerContext)
                If list IsNot Nothing Then
                    Dim index As Integer = -1
                    Dim text As String = list.GetText(valueToConvert, index)
                    If index >= 0 Then Return text
                End If
            End If
            Return MyBase.DataValueToText(valueToConvert, owner, ownerContext)
        End Function

        ''' <summary>Typed text stands for the data value of the item with that text, else (when the style lets
        ''' the user type) for the text itself.</summary>
        Protected Overrides Function TextToValue(ByVal text As String) As Object
            Dim list As IValueList = Me.ValueList
            If list IsNot Nothing AndAlso text.Length > 0 Then
                Dim index As Integer = -1
                Dim value As Object = list.GetValue(text, index)
                Me._selectedIndex = index
                If index >= 0 Then Return value
            Else
                Me._selectedIndex = -1
            End If
            Return MyBase.TextToValue(text)
        End Function

        Private Sub SetTextBoxText(ByVal text As String)
            If Not Me.IsInEditMode Then Return
            Me._settingText = True
            Try
                Me.TextBox.Text = text
                Me.TextBox.SelectionStart = Me.TextBox.TextLength
            Finally
                Me._settingText = False
            End Try
        End Sub

        Protected Overrides Sub OnEnterEditMode(ByVal element As EmbeddableUIElementBase)
            Me.SetEditorValueInternal(Me.Value)
            MyBase.OnEnterEditMode(element)
            Me.TextBox.ReadOnly = Me.TextBox.ReadOnly OrElse Me._dropDownStyle = DropDownStyle.DropDownList OrElse element.Owner.MustSelectFromList(element.OwnerContext)
        End Sub

        Protected Overrides Sub OnExitEditMode(ByVal applyChanges As Boolean)
            If Me.IsDroppedDown Then Me.CloseUp()
            If applyChanges Then Me.AddToMRUList(Me.Value)
            MyBase.OnExitEditMode(applyChanges)
        End Sub

        Public Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
            Select Case keyData And Keys.KeyCode
                Case Keys.Up, Keys.Down, Keys.F4
                    Return True
            End Select
            Return MyBase.IsInputKey(keyData)
        End Function

#End Region

#Region "Drop down"

        Public Overrides ReadOnly Property IsDroppedDown() As Boolean
            Get
                Return Me._droppedDownList IsNot Nothing AndAlso Me._droppedDownList.IsDroppedDown
            End Get
        End Property

        ''' <summary>Shows the owner's value list under the element being edited.</summary>
        Public Overrides Function DropDown() As Boolean
            If Not Me.IsInEditMode OrElse Me.IsDroppedDown Then Return False
            Dim list As IValueList = Me.ValueList
            If list Is Nothing OrElse list.ItemCount = 0 Then Return False
            Dim cancel As New CancelEventArgs()
            Me.OnBeforeDropDown(cancel)
            If cancel.Cancel Then Return False
            Dim element As EmbeddableUIElementBase = Me.ElementBeingEdited
            Dim control As Control = element.Owner.GetControl(element.OwnerContext)
            If control Is Nothing Then Return False
            list.Activate(Me)
            Me._droppedDownList = list
            If Not list.DropDown(control.RectangleToScreen(element.Rect), Me._selectedIndex, Me.CurrentEditText) Then
                Me._droppedDownList = Nothing
                list.DeActivate(Me)
                Return False
            End If
            Me.OnAfterDropDown(EventArgs.Empty)
            Return True
        End Function

        Public Overrides Sub CloseUp()
            If Me._droppedDownList Is Nothing Then Return
            Me._droppedDownList.CloseUp()
        End Sub

        ''' <summary>Called by the value list when it closes: the item it selected becomes the value.</summary>
        Private Sub OnListCloseUp() Implements IValueListOwner.OnCloseUp
            Dim list As IValueList = Me._droppedDownList
            Me._droppedDownList = Nothing
            If list Is Nothing Then Return
            list.DeActivate(Me)
            ' A list that is no longer the editor's own (its owner disposed it) gives no item.
            Dim index As Integer = If(list Is Me.ValueList, list.SelectedItemIndex, -1)
            If index >= 0 AndAlso index <> Me._selectedIndex AndAlso Me.IsInEditMode Then
                Me.SelectedIndex = index
                Me.OnSelectionChangeCommitted(EventArgs.Empty)
            End If
            Me.OnAfterCloseUp(EventArgs.Empty)
        End Sub

        Private ReadOnly Property IValueListOwner_Control() As Control Implements IValueListOwner.Control
            Get
                If Me.ElementBeingEdited Is Nothing Then Return Nothing
                Return Me.ElementBeingEdited.Owner.GetControl(Me.ElementBeingEdited.OwnerContext)
            End Get
        End Property

        Private ReadOnly Property IValueListOwner_SizeOfImages() As Size Implements IValueListOwner.SizeOfImages
            Get
                Dim size As Size = New Size(16, 16)
                If Me.ElementBeingEdited IsNot Nothing Then Me.ElementBeingEdited.Owner.GetSizeOfImages(Me.ElementBeingEdited.OwnerContext, size)
                Return size
            End Get
        End Property

        Private ReadOnly Property IValueListOwner_EditControl() As Control Implements IValueListOwner.EditControl
            Get
                Return Me.TextBox
            End Get
        End Property

        Private ReadOnly Property IValueListOwner_ImageList() As ImageList Implements IValueListOwner.ImageList
            Get
                If Me.ElementBeingEdited Is Nothing Then Return Nothing
                Return Me.ElementBeingEdited.Owner.GetImageList(Me.ElementBeingEdited.OwnerContext)
            End Get
        End Property

        Private ReadOnly Property IValueListOwner_IsDropDownList() As Boolean Implements IValueListOwner.IsDropDownList
            Get
                Return Me._dropDownStyle = DropDownStyle.DropDownList
            End Get
        End Property

        Private ReadOnly Property IValueListOwner_ValueLists() As ValueListsCollection Implements IValueListOwner.ValueLists
            Get
                Return Nothing
            End Get
        End Property

        Private Sub OnListGotFocus() Implements IValueListOwner.OnListGotFocus
        End Sub

        ''' <summary>The list's selection moved while it is down: the text follows it.</summary>
        Private Sub OnListSelectedItemChanged() Implements IValueListOwner.OnSelectedItemChanged
            Dim list As IValueList = Me._droppedDownList
            If list Is Nothing OrElse Not Me.IsInEditMode Then Return
            Dim index As Integer = list.SelectedItemIndex
            If index >= 0 AndAlso index <> Me._selectedIndex Then Me.SelectedIndex = index
        End Sub

        Private Sub OnListSelectionChangeCommitted() Implements IValueListOwner.OnSelectionChangeCommitted
            Me.OnSelectionChangeCommitted(EventArgs.Empty)
        End Sub

        Private Sub ResolveValueListAppearance(ByRef appData As AppearanceData, ByVal flags As AppearancePropFlags) Implements IValueListOwner.ResolveValueListAppearance
            If Me.ElementBeingEdited IsNot Nothing Then
                Me.ElementBeingEdited.Owner.ResolveAppearance(Me.ElementBeingEdited.OwnerContext, appData, flags, EmbeddableEditorArea.DropDown, False, Nothing)
            End If
        End Sub

#End Region

        Protected Overrides Function CreateDropDownElement(ByVal parentElement As UIElement, ByVal owner As EmbeddableEditorOwnerBase, ByVal ownerContext As Object) As EditorWithTextAndDropDownUIElementBase
            Return New EditorWithComboUIElement(parentElement, owner, Me, ownerContext)
        End Function

        Public Overrides Function GetEmbeddableElementType() As Type
            Return GetType(EditorWithComboUIElement)
        End Function

    End Class

End Namespace
