' Serves item sizes from the item collection's cache and fills a missing entry on demand: when the
' stored size is Size.Empty, the list box raises its measure-item handling and the reported width
' and height are cached.
Imports System
Imports System.Windows.Forms
Imports System.Drawing
Imports DevExpress.XtraEditors.Controls

Namespace DevExpress.XtraEditors.ListControls
    Public Class ItemSizeHelper
        Public Sub New(ByVal listBox As BaseListBoxControl, ByVal items As ListBoxItemCollection)
            Me.listBox = listBox
            Me.items = items
        End Sub

        Public Function GetItemSize(ByVal args As MeasureItemEventArgs) As Size
            Dim itemSize As Size = Me.items.GetItemSize(args.Index)
            ' A 0×0 measurement stores Size.Empty again, so such an item is measured on every
            ' call.
            If itemSize = Size.Empty Then
                Me.listBox.RaiseMeasureItem(args)
                itemSize = New Size(args.ItemWidth, args.ItemHeight)
                Me.items.SetItemSize(args.Index, itemSize)
            End If
            Return itemSize
        End Function

        Private listBox As BaseListBoxControl
        Private items As ListBoxItemCollection
    End Class
End Namespace
