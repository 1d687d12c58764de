' Stand-in parts of the control vendor's core classes (Infragistics.Win) that the schedule family calls and that the
' explorer bar family's stand-ins (stubs/Infragistics/ExplorerBar/CoreParts.vb) hold as well. App.vbproj leaves this
' file out when ExplorerBar is built too, so the members are declared once. Written from the schedule's callers.
Namespace Infragistics.Win

    Partial Public MustInherit Class EmbeddableUIElementBase

        ''' <summary>Whether the editor's value shows whole in the element (no tool tip is needed for it).</summary>
        Public Overridable ReadOnly Property IsDataFullyVisible() As Boolean
            Get
                Return True
            End Get
        End Property
    End Class

    Partial Public NotInheritable Class Utilities

        ''' <summary>The control of the given name among the container's controls, at any depth.</summary>
        Public Shared Function FindContainedControlByName(ByVal container As Control, ByVal name As String) As Control
            If container Is Nothing OrElse String.IsNullOrEmpty(name) Then Return Nothing
            Dim found As Control() = container.Controls.Find(name, True)
            If found.Length = 0 Then Return Nothing
            Return found(0)
        End Function
    End Class

End Namespace
