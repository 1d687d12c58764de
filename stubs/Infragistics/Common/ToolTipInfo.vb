' Stand-in for the control vendor's ToolTipInfo (Infragistics.Win), which is not in the code base.
' Written from the callers in Infragistics: what a tool tip shows for an item (its text and title).
Namespace Infragistics.Win

    Public Class ToolTipInfo
        Private _toolTipText As String
        Private _title As String

        Public Sub New()
        End Sub

        Public Property ToolTipText() As String
            Get
                Return Me._toolTipText
            End Get
            Set(ByVal value As String)
                Me._toolTipText = value
            End Set
        End Property

        Public Property Title() As String
            Get
                Return Me._title
            End Get
            Set(ByVal value As String)
                Me._title = value
            End Set
        End Property
    End Class

End Namespace
