' Stand-in for the control vendor's DockingAreaManager (Infragistics.Win.UltraWinDock), which is not in the code base:
' the order in which docked controls of the dock manager and others are laid out. Written from the callers in Infragistics.
Namespace Infragistics.Win.UltraWinDock

    Public NotInheritable Class DockingAreaManager
        Private Sub New()
        End Sub

        Private Shared ReadOnly _parents As New System.Collections.Generic.List(Of Control)()

        ''' <summary>Layout priorities of the dock manager's controls: higher ones dock further out.</summary>
        Public Const PRIORITY_LEVEL_UNPINNED_TAB_AREA_VERTICAL As Integer = 1000
        Public Const PRIORITY_LEVEL_UNPINNED_TAB_AREA_HORIZONTAL As Integer = 999
        Public Const PRIORITY_LEVEL_DOCKED_WINDOW As Integer = 900

        ''' <summary>Notes a control whose docked children a docking component lays out.</summary>
        Public Shared Sub RegisterDockingAreaParent(ByVal parent As Control)
            If parent IsNot Nothing AndAlso Not _parents.Contains(parent) Then
                _parents.Add(parent)
                AddHandler parent.ControlAdded, AddressOf OnDockingAreaParentChanged
                AddHandler parent.Layout, AddressOf OnDockingAreaParentLayout
                SortDockingAreas(parent)
            End If
        End Sub

        Public Shared Sub UnregisterDockingAreaParent(ByVal parent As Control)
            If parent IsNot Nothing AndAlso _parents.Remove(parent) Then
                RemoveHandler parent.ControlAdded, AddressOf OnDockingAreaParentChanged
                RemoveHandler parent.Layout, AddressOf OnDockingAreaParentLayout
            End If
        End Sub

        Private Shared _sorting As Boolean

        Private Shared Sub OnDockingAreaParentChanged(ByVal sender As Object, ByVal e As ControlEventArgs)
            SortDockingAreas(CType(sender, Control))
        End Sub

        Private Shared Sub OnDockingAreaParentLayout(ByVal sender As Object, ByVal e As LayoutEventArgs)
            SortDockingAreas(CType(sender, Control))
        End Sub

        ''' <summary>
        ''' Puts the parent's docking areas behind its other controls, those of higher priority further back: Windows
        ''' Forms docks the back-most control first, so higher priorities dock further out.
        ''' </summary>
        Private Shared Sub SortDockingAreas(ByVal parent As Control)
            If _sorting OrElse parent.IsDisposed Then Return
            Dim areas As New System.Collections.Generic.List(Of Control)()
            For Each child As Control In parent.Controls
                If TypeOf child Is IDockingArea Then areas.Add(child)
            Next
            If areas.Count = 0 Then Return
            ' A stable sort by priority, lowest first.
            Dim sorted As New System.Collections.Generic.List(Of Control)()
            For Each area As Control In areas
                Dim i As Integer = sorted.Count
                While i > 0 AndAlso GetPriorityLevel(sorted(i - 1)) > GetPriorityLevel(area)
                    i -= 1
                End While
                sorted.Insert(i, area)
            Next
            Dim first As Integer = parent.Controls.Count - sorted.Count
            Dim inPlace As Boolean = True
            For i As Integer = 0 To sorted.Count - 1
                If parent.Controls.GetChildIndex(sorted(i)) <> first + i Then inPlace = False
            Next
            If inPlace Then Return
            _sorting = True
            Try
                For i As Integer = 0 To sorted.Count - 1
                    parent.Controls.SetChildIndex(sorted(i), parent.Controls.Count - 1)
                Next
            Finally
                _sorting = False
            End Try
        End Sub

        ''' <summary>The layout priority of a docked control: 0 for controls that are not a dock manager's docking areas.</summary>
        Public Shared Function GetPriorityLevel(ByVal control As Control) As Integer
            If TypeOf control Is IDockingArea Then Return CType(control, IDockingArea).PriorityLevel
            Return 0
        End Function
    End Class

End Namespace
