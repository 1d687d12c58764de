' Stand-in for the control vendor's IGContextMenu (Infragistics.Win.IGControls), which is not in the code base.
' Written from the callers in Infragistics: the suite's context menu, a framework ContextMenu with a paint style.
Namespace Infragistics.Win.IGControls

    Public Class IGContextMenu
        Inherits ContextMenu

        Private _style As MenuStyle = MenuStyle.Default

        Public Sub New()
            MyBase.New()
        End Sub

        Public Property Style() As MenuStyle
            Get
                Return Me._style
            End Get
            Set(ByVal value As MenuStyle)
                Me._style = value
            End Set
        End Property
    End Class

End Namespace
