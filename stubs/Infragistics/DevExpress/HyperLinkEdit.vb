' Stands in for the other vendor's hyperlink editor core (its repository item and view info), written from
' HyperLinkEditPainter, the one caller: a button editor whose text is drawn as a link, with a picture before it.
Imports System.Drawing
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraEditors.Repository

    ''' <summary>The hyperlink editor's settings: the picture shown before the link.</summary>
    Public Class RepositoryItemHyperLinkEdit
        Inherits RepositoryItemButtonEdit
        Private _picture As Image

        Public Overrides ReadOnly Property EditorTypeName() As String
            Get
                Return "HyperLinkEdit"
            End Get
        End Property

        Public Property Picture() As Image
            Get
                Return _picture
            End Get
            Set(ByVal value As Image)
                _picture = value
                OnPropertiesChanged()
            End Set
        End Property
    End Class

End Namespace

Namespace DevExpress.XtraEditors.ViewInfo

    ''' <summary>The hyperlink editor's layout: the picture at the left of the content, the text box after it.</summary>
    Public Class HyperLinkEditViewInfo
        Inherits ButtonEditViewInfo
        Private _pictureRect As Rectangle

        Public Sub New(ByVal item As RepositoryItem)
            MyBase.New(item)
        End Sub

        Public Shadows ReadOnly Property Item() As RepositoryItemHyperLinkEdit
            Get
                Return TryCast(MyBase.Item, RepositoryItemHyperLinkEdit)
            End Get
        End Property

        Public ReadOnly Property PictureRect() As Rectangle
            Get
                Return _pictureRect
            End Get
        End Property

        ''' <summary>The link colour the text is drawn in.</summary>
        Public ReadOnly Property ForeBrush() As Brush
            Get
                Return SystemBrushes.HotTrack
            End Get
        End Property

        Protected Overrides Sub CalcContentRect(ByVal bounds As Rectangle)
            MyBase.CalcContentRect(bounds)
            _pictureRect = Rectangle.Empty
            If Item Is Nothing OrElse Item.Picture Is Nothing OrElse fMaskBoxRect.IsEmpty Then Return
            Dim w As Integer = Math.Min(Item.Picture.Width, fMaskBoxRect.Width)
            _pictureRect = New Rectangle(fMaskBoxRect.Left, fMaskBoxRect.Top, w, Math.Min(Item.Picture.Height, fMaskBoxRect.Height))
            fMaskBoxRect = Rectangle.FromLTRB(fMaskBoxRect.Left + w, fMaskBoxRect.Top, fMaskBoxRect.Right, fMaskBoxRect.Bottom)
        End Sub
    End Class

End Namespace
