' Holds the result of a hit test on a tab control: the tested point, the page under it and the
' kind of element hit. It also defines event arguments carrying the previous and new page when the
' view info's page changes. Validity is read from the hit point itself rather than a separate
' flag.
Imports System
Imports System.Drawing

Namespace DevExpress.XtraTab.ViewInfo
    Partial Public Class BaseTabHitInfo
        ''' <summary>
        ''' Protected so derived hit infos can set the page and hit kind directly.
        ''' </summary>
        Protected fPage As IXtraTabPage
        Protected fHitTest As XtraTabHitTest
        Public Sub New()
            Clear()
        End Sub
        ''' <summary>
        ''' A hit info counts as valid once HitPoint.X differs from -10000, so that X value serves
        ''' as the "not set" marker.
        ''' </summary>
        Public ReadOnly Property IsValid() As Boolean
            Get
                Return HitPoint.X <> (-10000)
            End Get
        End Property
        Private hitPointValue As Point
        Public Property HitPoint() As Point
            Get
                Return hitPointValue
            End Get
            Set(ByVal value As Point)
                hitPointValue = value
            End Set
        End Property
        Public Property Page() As IXtraTabPage
            Get
                Return fPage
            End Get
            Set(ByVal value As IXtraTabPage)
                fPage = value
            End Set
        End Property
        Public Property HitTest() As XtraTabHitTest
            Get
                Return fHitTest
            End Get
            Set(ByVal value As XtraTabHitTest)
                fHitTest = value
            End Set
        End Property
    End Class
    Public Class ViewInfoTabPageChangedEventArgs
        Inherits EventArgs
        Private prevPageValue As IXtraTabPage, pageValue As IXtraTabPage
        ''' <summary>
        ''' Both pages are stored as given without checks, so either may be Nothing.
        ''' </summary>
        Public Sub New(ByVal prevPage As IXtraTabPage, ByVal page As IXtraTabPage)
            Me.prevPageValue = prevPage
            Me.pageValue = page
        End Sub
        Public ReadOnly Property PrevPage() As IXtraTabPage
            Get
                Return prevPageValue
            End Get
        End Property
        Public ReadOnly Property Page() As IXtraTabPage
            Get
                Return pageValue
            End Get
        End Property
    End Class
End Namespace
