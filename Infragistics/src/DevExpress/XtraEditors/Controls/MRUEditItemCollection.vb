' Keeps a most-recently-used list of combo items, where new items go to the front, duplicates are
' rejected, and a positive MaxItemCount caps the size by dropping the tail entry. Every Add passes
' through CanAddItem, which raises the owner's AddingMRUItem event so handlers can cancel the
' item. Assign copies at most MaxItemCount source items, and CheckItemCount trims the tail down to
' that limit. A MaxItemCount of zero means no limit anywhere in the class. AddingMRUItemEventArgs
' carries the candidate item to those handlers.
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraEditors.Controls
	<ListBindable(False)> _
	Public Class MRUEditItemCollection
		Inherits ComboBoxItemCollection
		Public Sub New(ByVal ownerProperties As RepositoryItemComboBox)
            MyBase.New(ownerProperties)
        End Sub

#Region "Fields and methods"
        Protected Shadows ReadOnly Property Properties() As RepositoryItemMRUEdit
            Get
                Return TryCast(MyBase.Properties, RepositoryItemMRUEdit)
            End Get
        End Property
		Public Overrides Sub Assign(ByVal collection As ComboBoxItemCollection)
			BeginUpdate()
			Try
				MyBase.Clear()
				' With 10 source items and MaxItemCount 5, only the first 5 are copied; with
				' MaxItemCount 0, Min yields 0, so the next check restores the full count.
				Dim count As Integer = Math.Min(collection.Count, Properties.MaxItemCount)
				If Properties.MaxItemCount = 0 Then
					count = collection.Count
				End If
				For i As Integer = 0 To count - 1
					MyBase.Add(CloneItem(collection(i)))
				Next i
			Finally
				EndUpdate()
			End Try
		End Sub
		Public Overrides Function Add(ByVal item As Object) As Integer
			item = ExtractItem(item)
			If Not Me.CanAddItem(item) Then
				Return -1
			End If
			' When the list is full, the last and oldest entry is removed first so the size stays
			' at the limit, e.g. max 3 with [C,B,A] and adding D gives [D,C,B].
			If CanRemoveLastItem Then
                List.RemoveAt(Count - 1)
			End If
			List.Insert(0, item)
			' The new item always lands at index 0.
			Return 0
		End Function

		Protected Overrides Function CanAddItem(ByVal item As Object) As Boolean
			' An existing item is rejected rather than moved to the front, so Add returns -1 for
			' it.
			If Me.IndexOf(item) <> -1 Then
				Return False
			End If

			' A full list still accepts items because Add drops its tail, and handlers of
			' AddingMRUItem can still veto the item through Cancel.
			If Properties.MaxItemCount = 0 OrElse Me.Count < Properties.MaxItemCount OrElse CanRemoveLastItem Then
				Dim e As New AddingMRUItemEventArgs(item)
				Properties.RaiseAddingMRUItem(e)
				Return (Not e.Cancel)
			End If
			Return False
		End Function


		Protected Overridable ReadOnly Property CanRemoveLastItem() As Boolean
			Get
            ' The list counts as full only when a positive limit is set, since zero means
            ' unlimited.
            Return Properties.MaxItemCount > 0 AndAlso Me.Count >= Properties.MaxItemCount
        End Get
		End Property

        Protected Friend Overridable Sub CheckItemCount()
            If Properties.MaxItemCount = 0 Then
                Return
            End If
            ' Removes from the end, so the oldest entries go first.
            While Me.Count > Properties.MaxItemCount
                Me.RemoveAt(Count - 1)
            End While
        End Sub
#End Region ' Fields and methods
	End Class

    Public Class AddingMRUItemEventArgs
        Inherits System.ComponentModel.CancelEventArgs

        Private itemField As Object
        Public Sub New(ByVal itemValue As Object)
            Me.itemField = itemValue
        End Sub

        Public ReadOnly Property Item() As Object
            Get
                Return itemField
            End Get
        End Property
    End Class
End Namespace
