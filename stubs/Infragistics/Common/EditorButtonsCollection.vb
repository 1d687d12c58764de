' Stand-in for the control vendor's EditorButtonsCollection (Infragistics.Win.UltraWinEditors), not in the code
' base. The buttons of one side of an editor, keyed; tells its editor of additions, removals and clearing.
' Written from the callers in Infragistics.
Imports Infragistics.Shared
Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinEditors

    Public Class EditorButtonsCollection
        Inherits KeyedSubObjectsCollectionBase

        Public Event CollectionClearing As EventHandler
        Public Event ItemAdded As EditorButtonEventHandler
        Public Event ItemRemoved As EditorButtonEventHandler

        Public Sub New()
        End Sub

        Protected Overrides ReadOnly Property InitialCapacity() As Integer
            Get
                Return 2
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As EditorButtonBase
            Get
                Return DirectCast(Me.List(index), EditorButtonBase)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal key As String) As EditorButtonBase
            Get
                Return DirectCast(Me.GetItem(key), EditorButtonBase)
            End Get
        End Property

        Public Function Add(ByVal button As EditorButtonBase) As Integer
            If button Is Nothing Then Throw New ArgumentNullException("button")
            Dim index As Integer = Me.InternalAdd(button)
            AddHandler button.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            RaiseEvent ItemAdded(Me, New EditorButtonEventArgs(button, Nothing))
            Me.NotifyPropChange("Add")
            Return index
        End Function

        Public Function Add(ByVal key As String) As EditorButton
            Dim button As New EditorButton(key)
            Me.Add(button)
            Return button
        End Function

        Public Function Add() As EditorButton
            Dim button As New EditorButton()
            Me.Add(button)
            Return button
        End Function

        Public Sub AddRange(ByVal buttons As EditorButtonBase())
            For Each button As EditorButtonBase In buttons
                Me.Add(button)
            Next
        End Sub

        Public Sub Remove(ByVal button As EditorButtonBase)
            If Not Me.Contains(button) Then Return
            Me.InternalRemove(button)
            RemoveHandler button.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            RaiseEvent ItemRemoved(Me, New EditorButtonEventArgs(button, Nothing))
            Me.NotifyPropChange("Remove")
        End Sub

        Public Sub RemoveAt(ByVal index As Integer)
            Me.Remove(Me(index))
        End Sub

        Public Sub Clear()
            If Me.Count = 0 Then Return
            RaiseEvent CollectionClearing(Me, EventArgs.Empty)
            For Each button As EditorButtonBase In Me.List
                RemoveHandler button.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            Next
            Me.InternalClear()
            Me.NotifyPropChange("Clear")
        End Sub

        ''' <summary>Makes this collection hold copies of source's buttons.</summary>
        Public Sub InitializeFrom(ByVal source As EditorButtonsCollection)
            Me.Clear()
            If source Is Nothing Then Return
            For Each button As EditorButtonBase In source.List
                Me.Add(DirectCast(button.Clone(), EditorButtonBase))
            Next
        End Sub

        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As Infragistics.Shared.PropChangeInfo)
            Me.NotifyPropChange("Item", propChange)
        End Sub
    End Class

End Namespace
