#Region "Imports"

Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Imports System.ComponentModel.Design
Imports System.Drawing
Imports System.ComponentModel
Imports System.ComponentModel.Design.Serialization
Imports Infragistics.Win.UltraWinTabs
Imports Infragistics.Win.UltraWinDock

#End Region

Namespace Infragistics.Win.UltraWinDock.Design

    ''' <summary>
    ''' Designer for the unpinned tab strip.
    ''' </summary>
    Public Class UnpinnedTabAreaControlDesigner
        Inherits DockableControlDesignerBase

#Region "Constants"

#End Region

#Region "Constructor"

        Public Sub New()
            MyBase.New()
        End Sub

#End Region

#Region "Methods"

#Region "Not Browsable"

#End Region

#Region "Overridden"

        ' Should we hit test the dock area just like the base or return
        ' true if the hit test is within the tab item area. Normally we
        ' will want to show the hot tracking tag for the dockable tab
        ' and not the dock area.
        Protected Overrides Function IsPointActive(ByVal element As Infragistics.Win.UIElement, ByVal pt As System.Drawing.Point) As Boolean
            ' Only elements inside a tab item count as active, so hot tracking goes to the tab
            ' under the cursor and not to the strip.
            Return element.GetAncestor(GetType(TabItemUIElement)) IsNot Nothing
        End Function

        ' Return false from CanParent because we don't want people to be able to drop
        ' controls or tab pages inside the unpinned tab area.
        '
        Public Overrides Function CanParent(ByVal control As Control) As Boolean
            Return False
        End Function

#End Region

#Region "Private"

#End Region

#Region "Friend"

#End Region

#End Region

    End Class

End Namespace
