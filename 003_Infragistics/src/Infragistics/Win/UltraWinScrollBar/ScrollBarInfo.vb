#Region "Imports"

Imports System
Imports System.Drawing
Imports System.Windows.Forms

Imports Infragistics.Win.UltraWinScrollBar.ScrollBarInfo

#End Region

Namespace Infragistics.Win.UltraWinScrollBar
	Partial Public Class ScrollBarInfo
        Inherits Infragistics.Shared.SubObjectBase

#Region "Member Variables"

        ' Default values.
        '
		Friend Const orientationDefault As Orientation = System.Windows.Forms.Orientation.Horizontal
#End Region 'Member Variables

    End Class
End Namespace
