' Registers the "WindowsXP" paint style by overriding the base registrator's factory methods to
' create the XP-specific painter, control view info and header view info. PaintStyleCollection
' finds it by the string returned from ViewName, so changing that string changes which requests
' resolve here.
Imports System
Imports DevExpress.XtraTab.Drawing
Imports DevExpress.XtraTab.ViewInfo

Namespace DevExpress.XtraTab.Registrator
    Public Class WindowsXPViewInfoRegistrator
        Inherits BaseViewInfoRegistrator
        Public Overrides ReadOnly Property ViewName() As String
            Get
                Return "WindowsXP"
            End Get
        End Property
        Public Overrides Function CreatePainter(ByVal tabControl As IXtraTab) As BaseTabPainter
            Return New WindowsXPTabPainter(tabControl)
        End Function

        Public Overrides Function CreateViewInfo(ByVal tabControl As IXtraTab) As BaseTabControlViewInfo
            Return New WindowsXPTabControlViewInfo(tabControl)
        End Function

        Public Overrides Function CreateHeaderViewInfo(ByVal viewInfo As BaseTabControlViewInfo) As BaseTabHeaderViewInfo
            Return New WindowsXPTabHeaderViewInfo(viewInfo)
        End Function

        Public Sub New()
        End Sub
    End Class
End Namespace
