' Stand-in parts of the control vendor's core classes (Infragistics.Win; the rest is stubs/Infragistics/*.vb) that
' only the schedule family calls: the colours a control element draws a print in. Written from
' the schedule's control elements, which the print document sets up for printing.
Namespace Infragistics.Win

    Partial Public MustInherit Class ControlUIElementBase

        ''' <summary>The colours a print uses.</summary>
        Public Overridable ReadOnly Property PrintColorMode() As ColorRenderMode
            Get
                Return ColorRenderMode.Color
            End Get
        End Property

    End Class

    Partial Public NotInheritable Class VisualStudio2005ColorTable

        Partial Public NotInheritable Class VisualStudio2005Colors

            ''' <summary>The back colour of a toolbox group header in that look.</summary>
            Public ReadOnly Property ToolboxGroupHeaderBackColor() As Color
                Get
                    Return Color.FromArgb(222, 219, 199)
                End Get
            End Property
        End Class
    End Class

End Namespace
