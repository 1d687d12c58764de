' Narrows the base hit info's page to XtraTabPage: the shadowing Page returns Nothing when the
' stored page is another IXtraTabPage implementation.
Namespace DevExpress.XtraTab.ViewInfo
    Public Class XtraTabHitInfo
        Inherits BaseTabHitInfo
        Public Shadows Property Page() As XtraTabPage
            Get
                Return TryCast(MyBase.Page, XtraTabPage)
            End Get
            Set(ByVal value As XtraTabPage)
                MyBase.Page = value
            End Set
        End Property
        Public Sub New()
        End Sub
    End Class
End Namespace
