' Drawing state for one radio group entry. It wraps a RadioGroupItem as CheckObjectInfoArgs with
' the radio check style and the item's Description as its caption. ColumnIndex starts at -1 and
' Focused at False; RadioGroupPainter reads Focused to decide whether to draw a focus rectangle.
Imports System
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls

Namespace DevExpress.XtraEditors.ViewInfo
    Public Class RadioGroupItemViewInfo
        Inherits CheckObjectInfoArgs
        Public Sub New(ByVal item As RadioGroupItem, ByVal style As ViewStyle)
            MyBase.New(style)
            Me._item = item
            CheckStyle = CheckStyles.Radio
            ' The caption is copied once when the object is built; a later change to Description
            ' does not update this instance.
            Caption = item.Description
        End Sub
        Private _item As RadioGroupItem
        Public ReadOnly Property Item() As RadioGroupItem
            Get
                Return _item
            End Get
        End Property
        Private _columnIndex As Integer = -1
        Public Property ColumnIndex() As Integer
            Get
                Return _columnIndex
            End Get
            Set(ByVal value As Integer)
                _columnIndex = value
            End Set
        End Property
        Private _focused As Boolean = False
        Public Property Focused() As Boolean
            Get
                Return _focused
            End Get
            Set(ByVal value As Boolean)
                _focused = value
            End Set
        End Property
    End Class
End Namespace
