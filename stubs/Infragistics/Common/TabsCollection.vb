' Stand-in for the control vendor's TabsCollection (Infragistics.Win.UltraWinTabs), which is not in the code base:
' the ordered tab items of one tab manager. Written from the callers in Infragistics (the dock manager's tab managers).

Namespace Infragistics.Win.UltraWinTabs

    Public Class TabsCollection
        Inherits ArrayList

        Private _owner As Object

        Public Sub New(ByVal owner As Object)
            Me._owner = owner
        End Sub

        ''' <summary>The tab manager (or provider) the tabs belong to.</summary>
        Public ReadOnly Property Owner() As Object
            Get
                Return Me._owner
            End Get
        End Property

        ''' <summary>Puts the tabs in the order the comparer gives.</summary>
        Public Sub SortTabs(ByVal comparer As IComparer)
            Me.Sort(comparer)
        End Sub
    End Class

End Namespace
