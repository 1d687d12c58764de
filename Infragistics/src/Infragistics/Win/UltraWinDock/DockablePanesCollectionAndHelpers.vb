Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports System.Windows.Forms

Imports Infragistics.Shared
Imports Infragistics.Win.UltraWinTabs

Namespace Infragistics.Win.UltraWinDock

#Region "TabPaneComparer Class"

    ''' <summary>
    ''' Orders tab items for sorting. Items that are not ITabItem come first, then panes with no
    ''' manager, then panes by ascending Index.
    ''' </summary>
    Friend Class TabPaneComparer
        Implements IComparer

        Friend Sub New()
        End Sub

        Private Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
            Dim tab0 As Infragistics.Win.UltraWinTabs.ITabItem = TryCast(x, Infragistics.Win.UltraWinTabs.ITabItem)
            Dim tab1 As Infragistics.Win.UltraWinTabs.ITabItem = TryCast(y, Infragistics.Win.UltraWinTabs.ITabItem)

            ' Neither object was an iTab
            If tab0 Is Nothing AndAlso tab0 Is tab1 Then
                ' Two non-tab items are treated as equal, so their relative order is not decided
                ' here.
                Return 0
            End If

            ' X is not a tab item
            If tab0 Is Nothing Then
                ' A non-tab item always sorts before a tab item, which keeps the two checks below
                ' antisymmetric.
                Return -1
            End If

            ' Y is not a tab item
            If tab1 Is Nothing Then
                Return 1
            End If

            ' Only DockablePaneBase exposes Manager and Index, so tab items of other types are
            ' compared through the casts below.
            Dim pane0 As DockablePaneBase = TryCast(tab0, DockablePaneBase)
            Dim pane1 As DockablePaneBase = TryCast(tab1, DockablePaneBase)

            ' Neither object was a pane
            If pane0 Is Nothing AndAlso pane0 Is pane1 Then
                Return 0
            End If

            ' Neither object had a manager
            If pane0 IsNot Nothing AndAlso pane1 IsNot Nothing AndAlso pane0.Manager Is Nothing AndAlso pane0.Manager Is pane1.Manager Then
                Return 0
            End If

            ' X has no manager
            If pane0 Is Nothing OrElse pane0.Manager Is Nothing Then
                ' A pane with no manager sorts before one that has a manager, so unattached panes
                ' go to the front of a sorted list.
                Return -1
            End If

            ' Y has no manager
            If pane1 Is Nothing OrElse pane1.Manager Is Nothing Then
                Return 1
            End If

            ' Compare the index values
            Return pane0.Index.CompareTo(pane1.Index)
        End Function
    End Class

#End Region

#Region "Margins Structure"

    ''' <summary>
    ''' Represent the the padding inside an UltraTabPageControl around the UltraTabPageControl.Tab
    ''' property and the UltraTabPageControl.TabPanel rectangles.
    ''' </summary>
    Public Structure Margins

#Region "Properties"

        Private m_left As Integer

        ''' <summary>
        ''' Specifies the left margin.
        ''' </summary>
        Public Property Left As Integer
            Get
                ' The setters below reject negative values, and Inflate and Deflate clamp at zero,
                ' so every side stays at zero or more.
                Return Me.m_left
            End Get
            Set(value As Integer)
                If value < 0 Then
                    Throw New ArgumentException(SR.GetString("LE_V2_Exception_19"))
                End If

                Me.m_left = value
            End Set
        End Property


        Private m_right As Integer

        ''' <summary>
        ''' Specifies the right margin.
        ''' </summary>
        Public Property Right As Integer
            Get
                Return Me.m_right
            End Get
            Set(value As Integer)
                If value < 0 Then
                    Throw New ArgumentException(SR.GetString("LE_V2_Exception_19"))
                End If

                Me.m_right = value
            End Set
        End Property


        Private m_top As Integer

        ''' <summary>
        ''' Specifies the top margin.
        ''' </summary>
        Public Property Top As Integer
            Get
                Return Me.m_top
            End Get
            Set(value As Integer)
                If value < 0 Then
                    Throw New ArgumentException(SR.GetString("LE_V2_Exception_19"))
                End If

                Me.m_top = value
            End Set
        End Property


        Private m_bottom As Integer

        ''' <summary>
        ''' Specifies the bottom margin.
        ''' </summary>
        Public Property Bottom As Integer
            Get
                Return Me.m_bottom
            End Get
            Set(value As Integer)
                If value < 0 Then
                    Throw New ArgumentException(SR.GetString("LE_V2_Exception_19"))
                End If

                Me.m_bottom = value
            End Set
        End Property

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Initializes a new instance of Margins.
        ''' </summary>
        ''' <param name="left">Left margin.</param>
        ''' <param name="top">Top margin.</param>
        ''' <param name="right">Right margin.</param>
        ''' <param name="bottom">Bottom margin.</param>
        Public Sub New(left As Integer, top As Integer, right As Integer, bottom As Integer)
            ' All fields are zeroed before the setters run, so each argument is validated by its
            ' property and a negative one throws ArgumentException.
            Me.m_bottom = 0
            Me.m_right = 0
            Me.m_top = 0
            Me.m_left = 0

            Me.Left = left
            Me.Top = top
            Me.Right = right
            Me.Bottom = bottom
        End Sub

#End Region

#Region "Inflate"

        ''' <summary>
        ''' Increases the margins by the value specified by the border parameter.
        ''' </summary>
        ''' <param name="borders">Border widths to be added.</param>
        ''' <param name="sides">Sides to add borders to.</param>
        Public Sub Inflate(borders As UIElementBorderWidths, sides As Border3DSide)
            ' Border3DSide is a flags value; only the sides whose bits are set change. For
            ' example, sides = Left Or Top with borders of 2 on each side adds 2 to left and top
            ' and leaves right and bottom alone.
            If 0 <> (CInt(sides) And CInt(Border3DSide.Left)) Then
                Me.m_left += borders.Left
            End If

            If 0 <> (CInt(sides) And CInt(Border3DSide.Top)) Then
                Me.m_top += borders.Top
            End If

            If 0 <> (CInt(sides) And CInt(Border3DSide.Right)) Then
                Me.m_right += borders.Right
            End If

            If 0 <> (CInt(sides) And CInt(Border3DSide.Bottom)) Then
                Me.m_bottom += borders.Bottom
            End If

            ' Inflate writes the fields directly and skips the setter checks, so it clamps
            ' afterwards instead of throwing.
            Me.EnforceMinimumValues()
        End Sub

        ''' <summary>
        ''' Decreases the margins by the value specified by the border parameter.
        ''' </summary>
        ''' <param name="borders">Border widths to subtract.</param>
        ''' <param name="sides">Sides to remove borders from.</param>
        Public Sub Deflate(borders As UIElementBorderWidths, sides As Border3DSide)
            ' Deflate can drive a side below zero. For example, left 2 deflated by 5 gives -3,
            ' which EnforceMinimumValues then raises to 0. No exception is thrown.
            If 0 <> (CInt(sides) And CInt(Border3DSide.Left)) Then
                Me.m_left -= borders.Left
            End If

            If 0 <> (CInt(sides) And CInt(Border3DSide.Top)) Then
                Me.m_top -= borders.Top
            End If

            If 0 <> (CInt(sides) And CInt(Border3DSide.Right)) Then
                Me.m_right -= borders.Right
            End If

            If 0 <> (CInt(sides) And CInt(Border3DSide.Bottom)) Then
                Me.m_bottom -= borders.Bottom
            End If

            Me.EnforceMinimumValues()
        End Sub

        ''' <summary>
        ''' Clamps each side to zero. This is the only guard for the paths that bypass the property
        ''' setters.
        ''' </summary>
        Private Sub EnforceMinimumValues()
            If Me.m_left < 0 Then
                Me.m_left = 0
            End If

            If Me.m_top < 0 Then
                Me.m_top = 0
            End If

            If Me.m_right < 0 Then
                Me.m_right = 0
            End If

            If Me.m_bottom < 0 Then
                Me.m_bottom = 0
            End If
        End Sub

#End Region
    End Structure

#End Region

#Region "PaneBaseConverter"

    ''' <summary>
    ''' TypeConverter for DockablePaneBase.
    ''' </summary>
    Public Class PaneBaseConverter
        Inherits System.ComponentModel.ExpandableObjectConverter

#Region "CanConvertTo"
        ''' <summary>
        ''' CanConvertTo override.
        ''' </summary>
        ''' <param name="context">ITypeDescriptorContext</param>
        ''' <param name="destinationType">Type</param>
        ''' <returns>Boolean</returns>
        Public Overrides Function CanConvertTo(context As System.ComponentModel.ITypeDescriptorContext, destinationType As Type) As Boolean
            ' Advertising InstanceDescriptor lets the designer emit a constructor call for a pane
            ' instead of only expanding its properties.
            If destinationType Is GetType(System.ComponentModel.Design.Serialization.InstanceDescriptor) Then
                Return True
            End If
            Return MyBase.CanConvertTo(context, destinationType)
        End Function
#End Region

#Region "ConvertTo"
        ''' <summary>
        ''' ConvertTo override.
        ''' </summary>
        ''' <param name="context">ITypeDescriptorContext</param>
        ''' <param name="culture">CultureInfo</param>
        ''' <param name="value">value to convert to</param>
        ''' <param name="destinationType">type to convert to</param>
        ''' <returns>Object</returns>
        Public Overrides Function ConvertTo(context As System.ComponentModel.ITypeDescriptorContext, culture As System.Globalization.CultureInfo, value As Object, destinationType As Type) As Object
            If destinationType Is Nothing Then
                Throw New System.ArgumentNullException(SR.GetString("LE_V2_Exception_20"))
            End If

            If destinationType Is GetType(System.ComponentModel.Design.Serialization.InstanceDescriptor) AndAlso TypeOf value Is DockablePaneBase Then
                Dim pane As DockablePaneBase = DirectCast(value, DockablePaneBase)

                ' The constructor is looked up on the runtime type, so each pane subclass needs a
                ' (Guid, Guid, Integer, Guid, Integer) constructor. Without one, conversion falls
                ' back to the base converter.
                Dim paneType As Type = value.GetType()
                Dim cons As System.Reflection.ConstructorInfo = paneType.GetConstructor(New Type() {GetType(Guid), GetType(Guid), GetType(Integer), GetType(Guid), GetType(Integer)})
                If cons IsNot Nothing Then
                    ' The argument order must match the constructor signature: id, floating parent
                    ' id and index, docked parent id and index. False marks the descriptor as
                    ' incomplete, so the remaining property values are serialized as well.
                    Return New System.ComponentModel.Design.Serialization.InstanceDescriptor(cons, New Object() {pane.InternalId, pane.ParentFloatingId, pane.ParentFloatingIndex, pane.ParentDockedId, pane.ParentDockedIndex}, False)
                End If
            End If

            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End Function
#End Region
    End Class

#End Region

#Region "DockablePanesCollection Class"

    ''' <summary>
    ''' A collection of objects derived from <b>DockablePaneBase</b>.
    ''' </summary>
    ''' <seealso cref="DockablePaneBase"/>
    <Serializable()>
    <TypeConverter(GetType(PanesCollectionConverter))>
    <Editor(GetType(DockablePanesCollectionEditor), GetType(System.Drawing.Design.UITypeEditor))>
    Public Class DockablePanesCollection
        Inherits Infragistics.Shared.KeyedSubObjectsCollectionBase
        Implements System.Runtime.Serialization.ISerializable, System.Runtime.Serialization.IDeserializationCallback, System.Collections.IEnumerable

#Region "Private Variables"
        ''' <summary>
        ''' Stays Nothing until InitControl attaches the collection to a manager. Until then no
        ''' manager notifications are sent and panes are not initialized.
        ''' </summary>
        Private manager As UltraDockManager = Nothing
        ''' <summary>
        ''' The default capacity is 5. Deserialization can only raise it, never lower it.
        ''' </summary>
        Private m_initialCapacity As Integer = 5

        ''' <summary>
        ''' Set by the normal constructor and by InitControl. The deserialization constructor leaves
        ''' it Nothing until InitControl runs.
        ''' </summary>
        Private ownerPane As DockableGroupPane = Nothing
#End Region

#Region "Constructors"

#Region "Normal Constructors"
        Friend Sub New(pane As DockableGroupPane)
            If pane Is Nothing Then
                Throw New ArgumentNullException(SR.GetString("LE_V2_Exception_21"))
            End If

            Me.ownerPane = pane
        End Sub
#End Region

#Region "De/Serialization Constructor"
        ''' <summary>
        ''' <b>ISerializable:</b> This object provides de-serialization for the <see cref="DockablePanesCollection"/> object.
        ''' </summary>
        ''' <param name="info">The System.Runtime.Serialization.SerializationInfo object.</param>
        ''' <param name="context">The <see cref="StreamingContext"/> object.</param>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            ' Panes are recognized by the type of the entry value, not by its name. The numeric
            ' entry names written by GetObjectData are not parsed.
            For Each entry As SerializationEntry In info
                If TypeOf entry.Value Is DockablePaneBase Then
                    Dim pane As DockablePaneBase = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(DockablePaneBase), Nothing), DockablePaneBase)

                    If pane IsNot Nothing Then
                        ' Uses InternalAdd, so during deserialization no owner or manager
                        ' notification is sent and no change handler is attached. The handlers are
                        ' attached in OnDeserialization.
                        Me.InternalAdd(pane)
                    End If
                Else
                    Select Case entry.Name
                        Case "Count"
                            ' Count only sets the initial capacity. A stored count of 12 gives a
                            ' capacity of 12, while a stored count of 3 keeps the default of 5.
                            Me.m_initialCapacity = Math.Max(Me.m_initialCapacity, CInt(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Integer), Me.m_initialCapacity)))

                        Case TagSerializationName
                            Me.DeserializeTag(entry)
                    End Select
                End If
            Next
        End Sub
#End Region

#End Region

#Region "Properties"

#Region "IsReadOnly"
        ''' <summary>
        ''' Returns false to indicate the collection is read/write.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">Returns false to indicate the collection is read/write.</p>
        ''' </remarks>
        ''' <returns>This property always returns false.</returns>
        Public Overrides ReadOnly Property IsReadOnly As Boolean
            Get
                Return False
            End Get
        End Property
#End Region

#Region "Indexer (by Index)"
        ''' <summary>
        ''' Indexer, returns the pane using the specified index.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The passed in value can range from 0 to one less than the number of panes in the collection.</p>
        ''' <p class="body">If you pass in an invalid value, an exception of <see cref="ArgumentOutOfRangeException"/> will be thrown.</p>
        ''' <p class="body">This property returns null if the pane at the specified index did not inherit from <b>DockablePaneBase</b>.</p>
        ''' </remarks>
        ''' <exception cref="ArgumentOutOfRangeException">Thrown when an invalid <paramref name="index"/> value is used.</exception>
        ''' <param name="index">The 0-based index of the pane to be returned.</param>
        ''' <returns>Returns the <see cref="DockablePaneBase"/> instance.</returns>
        Default Public ReadOnly Property Item(index As Integer) As DockablePaneBase
            Get
                ' Returns Nothing rather than throwing when the item at a valid index is not a
                ' DockablePaneBase.
                Return TryCast(Me.GetItem(index), DockablePaneBase)
            End Get
        End Property
#End Region

#Region "Indexer (by Key)"
        ''' <summary>
        ''' Indexer, returns the pane using the specified key.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">Valid keys are strings and empty strings. Note that String.Empty will not match with null (Nothing in VB.NET). A Key of a null value is equivalent to the empty string.
        ''' <br>If you pass in an invalid key, an exception of <see cref="ArgumentOutOfRangeException"/> will be thrown.</br>
        ''' <seealso cref="ArgumentOutOfRangeException"/>
        ''' <seealso cref="DockablePaneBase"/></p>
        ''' </remarks>
        ''' <exception cref="ArgumentOutOfRangeException">Thrown when an invalid <paramref name="key"/> value is used.</exception>
        ''' <param name="key">The key of the pane to be returned. Valid keys are <b>String.Empty</b> or <b>String</b>.</param>
        ''' <returns>Returns the <see cref="DockablePaneBase"/> instance.</returns>
        Default Public ReadOnly Property Item(key As String) As DockablePaneBase
            Get
                Return TryCast(Me.GetItem(key), DockablePaneBase)
            End Get
        End Property
#End Region

#Region "Group"
        ''' <summary>
        ''' Gets the container <see cref="DockableGroupPane"/>.
        ''' </summary>
        Public ReadOnly Property Group As DockableGroupPane
            Get
                Return Me.ownerPane
            End Get
        End Property
#End Region

#Region "InitialCapacity"
        ''' <summary>
        ''' Returns the initial array length to create.
        ''' </summary>
        Protected Overrides ReadOnly Property InitialCapacity As Integer
            Get
                Return Me.m_initialCapacity
            End Get
        End Property
#End Region

#End Region

#Region "Methods"

#Region "Add"
        ''' <summary>
        ''' Adds the specified pane to the collection.
        ''' </summary>
        ''' <remarks><p class="body">If the pane is already in the collection of if adding the pane failed, then returns -1.</p></remarks>
        ''' <returns>Returns the index where this pane was added.</returns>
        ''' <param name="pane">An instance of an object derived from <b>DockablePaneBase</b></param>
        ''' <seealso cref="DockablePaneBase"/>
        Public Function Add(pane As DockablePaneBase) As Integer
            ' Always inserts at the end. A pane that is already present returns its existing
            ' index, but the PaneAdded notification is still raised.
            Dim newIndex As Integer = Me.InternalInsertPane(pane, Me.Count)
            Me.NotifyPropChange(PropertyIds.PaneAdded)
            Return newIndex
        End Function
#End Region

#Region "AddRange"
        ''' <summary>
        ''' Adds a series of panes to the collection.
        ''' </summary>
        ''' <remarks><p class="body">If a pane in the array is already in the collection of if adding that pane failed, then that add operation does nothing - no error is thrown.</p></remarks>
        ''' <param name="panes">An array of panes.</param>
        Public Sub AddRange(panes As DockablePaneBase())
            ' A null or rejected pane throws partway through the loop. Panes added before it stay
            ' in the collection, and PaneAddRange is not raised.
            For Each child As DockablePaneBase In panes
                Me.InternalInsertPane(child, Me.Count)
            Next

            ' Raises one notification for the whole batch instead of one per pane.
            Me.NotifyPropChange(PropertyIds.PaneAddRange)
        End Sub
#End Region

#Region "Clear"
        ''' <summary>
        ''' Removes all the panes from the collection.
        ''' </summary>
        ''' <seealso cref="Remove"/>
        ''' <seealso cref="RemoveAt"/>
        Public Sub Clear()
            ' The owner group is told about each removed pane, and the manager too when one is
            ' attached. The list itself is always cleared.
                For Each pane As DockablePaneBase In Me
                    ' The handler is detached before the notifications, so changes a pane makes
                    ' while being removed do not come back through this collection.
                    RemoveHandler pane.SubObjectPropChanged, Me.SubObjectPropChangeHandler

                    ' Inform the owning group first that its pane is being removed,
                    ' then inform the manager.
                    Me.ownerPane.ItemRemoved(pane)

                    If Me.manager IsNot Nothing Then
                        Me.manager.PaneRemoved(pane)
                    End If
                Next

            Me.InternalClear()
            Me.NotifyPropChange(PropertyIds.PaneClear)
        End Sub
#End Region

#Region "Insert"
        ''' <summary>
        ''' Inserts a pane into the specified index.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">Insert a pane into the specified index. If the pane is already in the collection at some index, then nothing is done. If the index specified is greater than the count of items in the collection, then the item is added to the end.
        ''' <br>If the index specified is less than 0, then it is added to position 0.</br>
        ''' <br>If adding the pane failed, then the function does nothing.</br>
        ''' </p>
        ''' </remarks>
        ''' <param name="index">The index where the child pane will be inserted.</param>
        ''' <param name="pane">An instance of an object derived from <b>DockablePaneBase</b></param>
        ''' <seealso cref="DockablePaneBase"/>
        Public Sub Insert(pane As DockablePaneBase, index As Integer)
            ' The pane is not moved if it is already present. An out-of-range index is clamped by
            ' InternalInsertPane.
            Me.InternalInsertPane(pane, index)
            Me.NotifyPropChange(PropertyIds.PaneInsert)
        End Sub
#End Region

#Region "Remove"

#Region "by Key"
        ''' <summary>
        ''' Renove the specified pane from the collection using its key.
        ''' </summary>
        ''' <exception cref="ArgumentException">Thrown when the key is not contained within the group.</exception>
        ''' <param name="key">The pane with this key will be removed from the collection.</param>
        ''' <seealso cref="DockablePaneBase"/>
        Public Sub Remove(key As String)
            ' A key that matches no pane goes to the indexer and then to Remove(pane), which
            ' rejects it.
            Me.Remove(Me(key))
        End Sub
#End Region

#Region "by Pane"
        ''' <summary>
        ''' Renove the specified pane from the collection.
        ''' </summary>
        ''' <exception cref="ArgumentException">Thrown when the pane is not contained within the group.</exception>
        ''' <param name="pane">The pane that will be removed from the collection.</param>
        ''' <seealso cref="DockablePaneBase"/>
        Public Sub Remove(pane As DockablePaneBase)
            ' A pane that is not in the collection throws ArgumentException, so a removal is never
            ' silently skipped.
            If Not Me.Contains(pane) Then
                Throw New System.ArgumentException(SR.GetString("LE_V2_Exception_22"))
            End If

            ' The handler is detached before the notifications, so changes made during removal do
            ' not raise further notifications from this collection.
            RemoveHandler pane.SubObjectPropChanged, Me.SubObjectPropChangeHandler

            ' The manager is notified before the owner group, and both are notified before
            ' InternalRemove. While they handle the notice, the pane is still in the collection.
            If Me.manager IsNot Nothing Then
                Me.manager.PaneRemoved(pane)
            End If

            Me.ownerPane.ItemRemoved(pane)

            Me.InternalRemove(pane)

            Me.NotifyPropChange(PropertyIds.PaneRemove)
        End Sub
#End Region

#End Region

#Region "RemoveAt"
        ''' <summary>
        ''' Removes the pane from the specified index.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">If the index specified is greater or equal to the number of panes in the collection, then an ArgumentOutOfRangeException is thrown.</p>
        ''' </remarks>
        ''' <param name="index">The 0-based index.</param>
        ''' <seealso cref="Clear"/>
        ''' <seealso cref="Remove"/>
        Public Sub RemoveAt(index As Integer)
            ' Removes by pane, so the owner, manager and handler steps are the same as for
            ' Remove(pane).
            Me.Remove(Me(index))
        End Sub
#End Region

#Region "GetVisibleCount"
        ''' <summary>
        ''' Gets the number of visible panes.
        ''' </summary>
        ''' <seealso cref="DockablePaneBase.IsVisible"/>
        ''' <returns>An integer count of the number of panes that are visible in the collection.</returns>
        Public Function GetVisibleCount() As Integer
            Dim count As Integer = 0

            For Each child As DockablePaneBase In Me
                If child.IsVisible Then
                    count += 1
                End If
            Next

            Return count
        End Function
#End Region

#Region "GetUnpinnedCount"
        ''' <summary>
        ''' Gets the number of panes that are unpinned within the collection.
        ''' </summary>
        ''' <returns>An integer count of the number of panes that are unpinned in the collection.</returns>
        Public Function GetUnpinnedCount() As Integer
            Dim count As Integer = 0

            For Each child As DockablePaneBase In Me
                If child.IsUnpinned Then
                    count += 1
                End If
            Next

            Return count
        End Function
#End Region

#Region "GetEnumerator"
        ''' <summary>
        ''' Returns an instance of an enumerator so that you may iterate through the child
        ''' panes of this collection. Note that the enumerator may be disposed and, if so,
        ''' will throw an ObjectDisposedException.
        ''' </summary>
        ''' <seealso cref="DockablePaneBaseEnumerator"/>
        ''' <returns>A generic <b>DockablePaneBase</b> enumerator</returns>
        Public Function GetEnumerator() As DockablePaneBaseEnumerator
            Return New DockablePaneBaseEnumerator(Me)
        End Function
#End Region

#Region "GetVisiblePosition"
        ''' <summary>
        ''' Gets the relative position of the pane amongst all visible panes
        ''' </summary>
        ''' <returns>The index of the pane in position or -1 if the pane is not in the collection</returns>
        Public Function GetVisiblePosition(pane As DockablePaneBase) As Integer
            ' The position counts only visible panes that come before the given pane. For example,
            ' with A visible, B hidden and C visible, C returns 1 and B returns -1 even though B
            ' is in the collection.
            Dim result As Integer = 0

            For Each child As DockablePaneBase In Me
                If child.IsVisible Then
                    If child Is pane Then
                        Return result
                    End If

                    result += 1
                End If
            Next

            Return -1
        End Function
#End Region

#Region "InitControl"
        ''' <summary>
        ''' Alerts the collection that it has just been associated with its owner and can now
        ''' execute any initial setup of its own (cleanly without it's owner being entered into an
        ''' invalidated state)
        ''' </summary>
        ''' <param name="manager"></param>
        ''' <param name="ownerPane"></param>
        Friend Sub InitControl(manager As UltraDockManager, ownerPane As DockableGroupPane)
            ' This method may be called again during CodeDom serialization; if the collection
            ' is already initialized with this manager, don't initialize it again.
            If manager Is Me.manager Then
                ' Repeat calls with the same manager do nothing. This also holds when both the
                ' passed and stored managers are Nothing, in which case ownerPane is not replaced
                ' either.
                Return
            End If

            Me.manager = manager
            Me.ownerPane = ownerPane

            For Each pane As DockablePaneBase In Me
                If Me.manager IsNot Nothing Then
                    ' The owner's DockedState decides whether each pane records it as its floating
                    ' parent or its docked parent.
                    If Me.ownerPane.DockedState = DockedState.Floating Then
                        pane.SetParentFloating(Me.ownerPane)
                    Else
                        pane.SetParentDocked(Me.ownerPane)
                    End If
                End If
                ' Runs for every pane even when the new manager is Nothing, so panes always see
                ' the current manager.
                pane.InitControl(Me.manager)
            Next
        End Sub
#End Region

#Region "CreateArray"
        ''' <summary>
        ''' Creates a new array of <b>DockablePaneBase</b> elements sized to the number of panes in the collection.
        ''' </summary>
        Protected Overrides Function CreateArray() As Object()
            ' The upper bound is Count - 1, so the array has exactly Count elements. For example,
            ' 3 panes give indices 0 to 2, and an empty collection gives an empty array.
            Return New DockablePaneBase(Me.Count - 1) {}
        End Function
#End Region

#Region "OnSubObjectPropChanged"
        ''' <summary>
        ''' Fired when a sub object is modified.
        ''' </summary>
        ''' <param name="propChange"></param>
        Protected Overrides Sub OnSubObjectPropChanged(propChange As PropChangeInfo)
            ' A pane change is wrapped under PropertyIds.DockablePaneBase so listeners can read
            ' the original change from it. Changes from other sources go only to the base class.
            If TypeOf propChange.Source Is DockablePaneBase Then
                ' we are always going to propogate the parent pane so that we may down cast the event to if it is
                ' important
                Me.NotifyPropChange(PropertyIds.DockablePaneBase, propChange)
            End If

            MyBase.OnSubObjectPropChanged(propChange)
        End Sub
#End Region

#Region "InternalInsertPane"
        Private Function InternalInsertPane(pane As DockablePaneBase, index As Integer) As Integer
            If pane Is Nothing Then
                ' Rejects Nothing before any state changes, so a failed insert leaves the
                ' collection untouched.
                Throw New ArgumentNullException(SR.GetString("LE_V2_Exception_23"))
            End If

            ' A DockAreaPane cannot be a child in this collection.
            If TypeOf pane Is DockAreaPane Then
                Throw New NotSupportedException(SR.GetString("LE_V2_Exception_24"))
            End If

            ' A duplicate returns its existing index without moving it or notifying anyone.
            If Me.Contains(pane) Then
                Return Me.IndexOf(pane)
            End If

            ' A pane may join only if it has no manager, this collection has no manager, or both
            ' managers are the same.
            If pane.Manager IsNot Nothing AndAlso
                Me.manager IsNot Nothing AndAlso
                pane.Manager IsNot Me.manager Then
                Throw New NotSupportedException(SR.GetString("LE_V2_Exception_5"))
            End If

            ' A pane that already has a parent must be removed from that parent before it can be
            ' added here.
            If pane.Parent IsNot Nothing Then
                Throw New NotSupportedException(SR.GetString("LE_V2_Exception_25"))
            End If

            ' check with the owner whether this was a valid action or not
            If Not Me.ownerPane.CanParent(pane) Then
                Throw New NotSupportedException(String.Format(SR.GetString("LE_V2_Exception_26"), pane, Me.ownerPane))
            End If

            ' do not allow an index greater than the number of panes
            If index > Me.Count Then
                ' For example, with 3 panes an index of 7 becomes 3 (append) and an index of -2
                ' becomes 0.
                index = Me.Count
            ElseIf index < 0 Then
                index = 0
            End If

            ' add the pane to the collection
            Me.InternalInsert(index, pane)

            ' notify the owner of the actual add
            Me.ownerPane.ItemAdded(pane)

            ' add a generic event handler
            AddHandler pane.SubObjectPropChanged, Me.SubObjectPropChangeHandler

            ' initialize the pane
            If Me.manager IsNot Nothing Then
                ' The pane is initialized with the manager before PaneAdded, so the manager
                ' receives a pane that is already set up.
                pane.InitControl(Me.manager)

                Me.manager.PaneAdded(pane)
            End If

            ' return the associated index
            Return index
        End Function
#End Region

#Region "GetObjectData"

        ''' <summary>
        ''' <b>ISerializable:</b> This object provides serialization for the <see cref="DockablePanesCollection"/>
        ''' </summary>
        ''' <param name="info">The System.Runtime.Serialization.SerializationInfo to which data is to be added.</param>
        ''' <param name="context">The System.Runtime.Serialization.StreamingContext that represents the serialization stream associated with the operation.</param>
        Private Sub ISerializable_GetObjectData(info As SerializationInfo, context As StreamingContext) Implements ISerializable.GetObjectData
            ' Count is read back only to size the initial capacity. Each pane is stored under its
            ' index as a string: "0", "1" and so on.
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Count", Me.Count)

            For i As Integer = 0 To Me.Count - 1
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, i.ToString(), Me(i))
            Next

            Me.SerializeTag(info)
        End Sub
#End Region

#Region "IDeserializationCallback.OnDeserialization"
        ''' <summary>
        ''' <b>IDeserializationCallback</b>
        ''' </summary>
        ''' <param name="sender">Object of deserialization</param>
        Private Sub IDeserializationCallback_OnDeserialization(sender As Object) Implements IDeserializationCallback.OnDeserialization
            For Each pane As DockablePaneBase In Me
                ' Handlers could not be attached while the object graph was still being rebuilt,
                ' so they are attached here after deserialization completes.
                AddHandler pane.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            Next
        End Sub
#End Region

#Region "IEnumerable.GetEnumerator"
        Private Function IEnumerable_GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            ' While the manager is serializing, a special enumerator is used.
            If Me.manager IsNot Nothing AndAlso Me.manager.IsSerializing Then
                ' Only callers that go through IEnumerable, such as designer serialization, get
                ' this enumerator, and only while the manager reports IsSerializing.
                Return New SerializablePaneEnumerator(Me, Me.manager)
            End If

            Return Me.GetEnumerator()
        End Function
#End Region

#End Region
    End Class

#End Region

#Region "DockablePaneBaseEnumerator"

    ''' <summary>
    ''' An enumerator that can iterate through a child interface.
    ''' </summary>
    ''' <seealso cref="DockablePanesCollection.GetEnumerator"/>
    ''' <seealso cref="DockableControlPane"/>
    ''' <seealso cref="DockablePanesCollection"/>
    Public Class DockablePaneBaseEnumerator
        Inherits Infragistics.Shared.DisposableObjectEnumeratorBase

        ''' <summary>
        ''' Creates and returns an instance of the DockablePaneBaseEnumerator.
        ''' </summary>
        ''' <param name="collection"><see cref="DockablePanesCollection"/> whose items to enumerate.</param>
        Public Sub New(collection As DockablePanesCollection)
            MyBase.New(collection)
        End Sub

        ''' <summary>
        ''' Returns the iteratively selected pane
        ''' </summary>
        Public Shadows ReadOnly Property Current As DockablePaneBase
            Get
                ' The base enumerator's Current is cast directly, so an item that is not a
                ' DockablePaneBase throws InvalidCastException.
                Return DirectCast(DirectCast(Me, IEnumerator).Current, DockablePaneBase)
            End Get
        End Property

    End Class

#End Region

#Region "PanesCollectionConverter"

    ''' <summary>
    ''' Conversion class for panes collection
    ''' </summary>
    Public Class PanesCollectionConverter
        Inherits TypeConverter

        ''' <summary>
        ''' GetPropertiesSupported
        ''' </summary>
        ''' <param name="context"></param>
        ''' <returns></returns>
        Public Overrides Function GetPropertiesSupported(context As System.ComponentModel.ITypeDescriptorContext) As Boolean
            Return True
        End Function

        ''' <summary>
        ''' GetProperties
        ''' </summary>
        ''' <param name="context"></param>
        ''' <param name="value"></param>
        ''' <param name="attributes"></param>
        ''' <returns></returns>
        Public Overrides Function GetProperties(context As System.ComponentModel.ITypeDescriptorContext, value As Object, attributes As Attribute()) As PropertyDescriptorCollection
            Dim returnValue As PropertyDescriptorCollection = Nothing
            Dim propValue As Infragistics.Shared.SubObjectsCollectionBase = TryCast(value, Infragistics.Shared.SubObjectsCollectionBase)

            ' Returns Nothing for an empty collection or for a value that is not a
            ' SubObjectsCollectionBase, so no child properties are shown.
            If propValue IsNot Nothing AndAlso propValue.Count > 0 Then
                Dim propList As PropertyDescriptor() = New PropertyDescriptor(propValue.Count - 1) {}

                For i As Integer = 0 To propValue.Count - 1
                    ' A slot for an item that is not a pane stays Nothing in the array.
                    Dim pane As DockablePaneBase = TryCast(propValue.GetItem(i), DockablePaneBase)

                    If pane IsNot Nothing Then
                        ' Array index is included so that name always results in a unique name
                        ' and GridItems are not shared.
                        Dim uniqueName As String = pane.GetType().Name & String.Format("[{0}]", i)

                        ' For example, a pane of type T at index 2 is listed as "T[2]".
                        propList(i) = New DockablePanePropertyDescriptor(pane, uniqueName)
                    End If
                Next

                returnValue = New PropertyDescriptorCollection(propList)
            End If

            Return returnValue
        End Function
    End Class

#End Region

#Region "DockablePanePropertyDescriptor"

    ''' <summary>
    ''' Descriptor for pane that belongs in a collection of panes.
    ''' </summary>
    Public Class DockablePanePropertyDescriptor
        Inherits PropertyDescriptor

        Private pane As DockablePaneBase
        Private m_name As String
        Private objType As Type

        ''' <summary>
        ''' Creates a new PanePropertyDescriptor for the specified pane.
        ''' </summary>
        ''' <param name="pane">Pane for which to create descriptor.</param>
        ''' <param name="name">The name of the property.</param>
        Public Sub New(pane As DockablePaneBase, name As String)
            ' The name passed in must be unique within the collection, because the property grid
            ' tells entries apart by name.
            MyBase.New(name, Nothing)
            Me.pane = pane
            Me.m_name = name
            Me.objType = pane.GetType()
        End Sub

        ''' <summary>
        ''' Gets the category for the property
        ''' </summary>
        Public Overrides ReadOnly Property Category As String
            Get
                Return Me.objType.Name
            End Get
        End Property

        ''' <summary>
        ''' Returns the type of the component the property descriptor is bound to.
        ''' </summary>
        Public Overrides ReadOnly Property ComponentType As Type
            Get
                Return Me.objType
            End Get
        End Property

        ''' <summary>
        ''' Gets a value indicating if the property is a read-only property
        ''' </summary>
        Public Overrides ReadOnly Property IsReadOnly As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Returns the type of the property.
        ''' </summary>
        Public Overrides ReadOnly Property PropertyType As Type
            Get
                Return Me.objType
            End Get
        End Property

        ''' <summary>
        ''' Returns true since a reset value is always allowed.
        ''' </summary>
        ''' <param name="component">The component</param>
        ''' <returns>Returns value indicating if property value can be reset.</returns>
        Public Overrides Function CanResetValue(component As Object) As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Returns the pane.
        ''' </summary>
        ''' <param name="component">A Component.</param>
        ''' <returns>Returns value of pane</returns>
        Public Overrides Function GetValue(component As Object) As Object
            ' Always returns the captured pane; the component argument is ignored.
            Return pane
        End Function

        ''' <summary>
        ''' Resets the default value for this pane.
        ''' </summary>
        ''' <param name="component">A Component.</param>
        Public Overrides Sub ResetValue(component As Object)
            pane.Reset()
        End Sub

        ''' <summary>
        ''' Setting of property does nothing.
        ''' </summary>
        ''' <param name="component">A Component.</param>
        ''' <param name="value">Value of property.</param>
        Public Overrides Sub SetValue(component As Object, value As Object)
        End Sub


        ''' <summary>
        ''' Indicates whether serialization is necessary.
        ''' </summary>
        ''' <param name="component">Component.</param>
        ''' <returns>Indicates whether serialization is necessary.</returns>
        Public Overrides Function ShouldSerializeValue(component As Object) As Boolean
            ' Delegates to the pane, so a pane still at its defaults is left out of designer
            ' serialization.
            Return pane.ShouldSerialize()
        End Function

    End Class

#End Region

#Region "DockablePanesCollectionEditor"

    ''' <summary>
    ''' Property editor for DockablePanesCollection object
    ''' </summary>
    <DesignTimeVisible(True)>
    Public Class DockablePanesCollectionEditor
        Inherits System.Drawing.Design.UITypeEditor

        ''' <summary>
        ''' Returns the edit style supported by this editor.
        ''' </summary>
        ''' <param name="context"></param>
        ''' <returns></returns>
        Public Overrides Function GetEditStyle(context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
            ' None means the property grid shows no dropdown or dialog button for the collection.
            Return System.Drawing.Design.UITypeEditorEditStyle.None
        End Function

        ''' <summary>
        ''' Creates a new <see cref="DockablePanesCollectionEditor"/> instance.
        ''' </summary>
        Public Sub New()
        End Sub

    End Class

#End Region

End Namespace
