' Drawing arguments for a popup form that pair the base graphics arguments, built either from a
' cache or from an existing arguments object, with the popup's view info. Painting code therefore
' receives the drawing surface, the bounds and the layout data in one object.
Imports System.Drawing
Imports System.Windows.Forms
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.XtraEditors.Popup

Namespace DevExpress.XtraEditors.Popup
Public Class PopupFormGraphicsInfoArgs
    Inherits GraphicsInfoArgs

    Dim fViewInfo As PopupBaseFormViewInfo

    Public Sub New(ByVal viewInfo As PopupBaseFormViewInfo, ByVal cache As GraphicsCache, ByVal bounds As Rectangle)
        MyBase.New(cache, bounds)
        Me.fViewInfo = viewInfo
    End Sub

    Public Sub New(ByVal viewInfo As PopupBaseFormViewInfo, ByVal info As GraphicsInfoArgs, ByVal bounds As Rectangle)
        MyBase.New(info, bounds)
        Me.fViewInfo = viewInfo
    End Sub

    Public ReadOnly Property ViewInfo() As PopupBaseFormViewInfo
        Get
            Return fViewInfo
        End Get
    End Property
End Class
End Namespace
