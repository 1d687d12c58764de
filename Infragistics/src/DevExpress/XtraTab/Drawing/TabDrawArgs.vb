' Bundles a drawing surface and bounds, passed to the GraphicsInfoArgs base, with the tab control
' view info that painters read while drawing. The view info is fixed at construction and exposed
' read-only.
Imports System
Imports System.Drawing
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraTab.ViewInfo

Namespace DevExpress.XtraTab.Drawing
    Public Class TabDrawArgs
        Inherits GraphicsInfoArgs
        Public Sub New(ByVal graphicsCache As GraphicsCache, ByVal viewInfo As BaseTabControlViewInfo, ByVal bounds As Rectangle)
            MyBase.New(graphicsCache, bounds)
            Me.viewInfoValue = viewInfo
        End Sub

        Private viewInfoValue As BaseTabControlViewInfo
        Public Overridable ReadOnly Property ViewInfo() As BaseTabControlViewInfo
            Get
                Return viewInfoValue
            End Get
        End Property
    End Class
End Namespace
