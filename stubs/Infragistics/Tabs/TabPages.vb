' Stand-in for the control vendor's tab page controls (Infragistics.Win.UltraWinTabControl), which are not in the code
' base: the panel that holds one tab's controls, and the page of the controls every tab shares. Written from the
' callers in Infragistics (UltraWinTabControl).

Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinTabControl

    ''' <summary>The page of one tab: a panel the tab control shows under the selected tab.</summary>
    <ToolboxItem(False)> _
    Public Class UltraTabPageControl
        Inherits System.Windows.Forms.Panel

        Private _tab As UltraTab

        Public Sub New()
            Me.Visible = False
        End Sub

        ''' <summary>The tab the page belongs to.</summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property Tab() As UltraTab
            Get
                Return Me._tab
            End Get
            Set(ByVal value As UltraTab)
                Me._tab = value
            End Set
        End Property

        ''' <summary>Whether the shared controls were moved onto this page.</summary>
        Friend Property HasReparentedSharedControls() As Boolean

        ''' <summary>Ties the page to its tab.</summary>
        Friend Sub InitializeTab(ByVal tab As UltraTab)
            Me._tab = tab
        End Sub

        ''' <summary>The tab control the page stands in.</summary>
        Public ReadOnly Property TabControl() As UltraTabControlBase
            Get
                Return TryCast(Me.Parent, UltraTabControlBase)
            End Get
        End Property
    End Class

    ''' <summary>The page whose controls show on every tab of the control.</summary>
    <ToolboxItem(False)> _
    Public Class UltraTabSharedControlsPage
        Inherits UltraTabPageControl

        Private _tabControl As UltraTabControlBase

        ''' <summary>Ties the page to the control whose shared controls it holds.</summary>
        Friend Sub InitializeTabControl(ByVal tabControl As UltraTabControlBase)
            Me._tabControl = tabControl
        End Sub
    End Class

End Namespace
