' Stands in for the other vendor's radio group view info (the vendor's editor code): one check object a radio item,
' stacked down the content rectangle, as RadioGroupPainter draws them.
Imports System.Collections.Generic
Imports System.Drawing
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraEditors.ViewInfo

    ''' <summary>The radio group's layout: an item view info for each radio item, drawn by the radio painter.</summary>
    Public Class RadioGroupViewInfo
        Inherits BaseEditViewInfo

        Private _itemsInfo As New List(Of RadioGroupItemViewInfo)
        Private _radioPainter As New CheckObjectPainter()

        Public Sub New(ByVal item As RepositoryItem)
            MyBase.New(item)
        End Sub

        Public ReadOnly Property ItemsInfo() As List(Of RadioGroupItemViewInfo)
            Get
                Return _itemsInfo
            End Get
        End Property

        Public ReadOnly Property RadioPainter() As CheckObjectPainter
            Get
                Return _radioPainter
            End Get
        End Property

        ''' <summary>The focus frame goes round the item's caption, or the whole item when it has none.</summary>
        Public Function GetFocusRect(ByVal itemInfo As RadioGroupItemViewInfo) As Rectangle
            If Not itemInfo.CaptionRect.IsEmpty Then Return itemInfo.CaptionRect
            Return itemInfo.Bounds
        End Function

        Protected Overrides Sub CalcRects()
            MyBase.CalcRects()
            _itemsInfo.Clear()
            Dim group As RepositoryItemRadioGroup = TryCast(Item, RepositoryItemRadioGroup)
            If group Is Nothing OrElse group.Items.Count = 0 Then Return
            Dim h As Integer = ContentRect.Height \ group.Items.Count
            For i As Integer = 0 To group.Items.Count - 1
                Dim gvi As New RadioGroupItemViewInfo(group.Items(i), PaintStyle)
                gvi.Bounds = New Rectangle(ContentRect.X, ContentRect.Y + i * h, ContentRect.Width, h)
                _itemsInfo.Add(gvi)
            Next
        End Sub
    End Class

End Namespace
