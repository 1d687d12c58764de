' Stand-in for the control vendor's IGMenuItem (Infragistics.Win.IGControls), which is not in the code base.
' Written from the callers in Infragistics: the items of an IGContextMenu, framework MenuItems.
Namespace Infragistics.Win.IGControls

    Public Class IGMenuItem
        Inherits MenuItem

        Private _image As Object

        ''' <summary>The image shown beside the item's text (an Image, or an index into the menu's image list).</summary>
        Public Property Image() As Object
            Get
                Return Me._image
            End Get
            Set(ByVal value As Object)
                Me._image = value
            End Set
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal text As String)
            MyBase.New(text)
        End Sub

        Public Sub New(ByVal text As String, ByVal onClick As EventHandler)
            MyBase.New(text, onClick)
        End Sub
    End Class

End Namespace
