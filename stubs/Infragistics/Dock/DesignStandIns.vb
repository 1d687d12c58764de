' Stand-in for the control vendor's design-time classes of the dock manager and its context menu manager
' (Infragistics.Win.UltraWinDock.Design, .Menus.Design), which are not in the code base. Written from the attributes
' that name them: plain designers and the collection editor of the framework.

Namespace Infragistics.Win.UltraWinDock.Design

    ''' <summary>The dock manager's component designer.</summary>
    Public Class UltraDockManagerDesigner
        Inherits System.ComponentModel.Design.ComponentDesigner

        ''' <summary>A control pane is about to leave the manager: its control is no longer selected.</summary>
        Friend Sub RemovingDockableControlPane(ByVal pane As DockableControlPane)
            Dim selection As ISelectionService = TryCast(Me.GetService(GetType(ISelectionService)), ISelectionService)
            If selection IsNot Nothing AndAlso pane IsNot Nothing AndAlso pane.Control IsNot Nothing AndAlso selection.GetComponentSelected(pane.Control) Then
                selection.SetSelectedComponents(New Object() {Me.Component})
            End If
        End Sub

        ''' <summary>Enables the designer's verbs by what the manager holds now.</summary>
        Friend Sub UpdateGlobalVerbState()
            Dim manager As UltraDockManager = TryCast(Me.Component, UltraDockManager)
            For Each verb As DesignerVerb In Me.Verbs
                verb.Enabled = manager IsNot Nothing
            Next
        End Sub
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinDock.Menus.Design

    ''' <summary>The context menu manager's component designer.</summary>
    Public Class UltraContextMenuDesigner
        Inherits System.ComponentModel.Design.ComponentDesigner
    End Class

    ''' <summary>Edits a collection of menu items.</summary>
    Public Class UltraMenuItemCollectionEditor
        Inherits System.ComponentModel.Design.CollectionEditor

        Public Sub New(ByVal type As Type)
            MyBase.New(type)
        End Sub
    End Class

End Namespace
