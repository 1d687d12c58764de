' Re-sorts a list box's items in its SortOrder while keeping the same items selected. Selected
' items are captured as objects before Sort moves them. Afterwards IndexOf gives their new
' positions, which are sorted and applied in one BeginUpdate/EndUpdate batch.
Imports System

Namespace DevExpress.XtraEditors.ListControls
    Public Class SortItemsHelper
        Public Sub New(ByVal collection As DevExpress.XtraEditors.Controls.ListBoxItemCollection, ByVal listBox As DevExpress.XtraEditors.ListControls.BaseListBoxControl)
            Me.collection = collection
            Me.listBox = listBox
        End Sub

        Public Sub DoSort()
            Dim selected As Object = listBox.SelectedItem
            Dim selectedItems As New System.Collections.ArrayList()
            Dim i As Integer = 0
            While i < listBox.SelectedIndices.Count
                ' Items rather than indexes are kept, since sorting changes the indexes.
                selectedItems.Add(collection(listBox.SelectedIndices(i)))
                i += 1
            End While
            Me.collection.Sort(listBox.SortOrder)
            Dim newSelected As New System.Collections.ArrayList()
            For i = 0 To selectedItems.Count - 1
                newSelected.Add(collection.IndexOf(selectedItems(i)))
            Next i
            newSelected.Sort()
            ' Finally closes the update batch even if SetSelection throws.
            listBox.SelectedIndices.BeginUpdate()
            Try
                listBox.SelectedIndices.SetSelection(newSelected)
            Finally
                listBox.SelectedIndices.EndUpdate()
            End Try
        End Sub

        Private collection As DevExpress.XtraEditors.Controls.ListBoxItemCollection
        Private listBox As DevExpress.XtraEditors.ListControls.BaseListBoxControl
    End Class
End Namespace
