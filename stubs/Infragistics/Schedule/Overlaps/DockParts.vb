' Stand-in parts of the control vendor's VisualStudio2005Colors (Infragistics.Win) that the schedule family calls and
' that the dock family's stand-ins (stubs/Infragistics/Dock/VisualStudio2005Colors.vb) hold as well. App.vbproj leaves
' this file out when Dock is built too, so the members are declared once. The schedule's Visual Studio 2005 look
' paints its headers in the dock manager's tab area gradient.
Namespace Infragistics.Win

    Partial Public NotInheritable Class VisualStudio2005ColorTable

        Partial Public NotInheritable Class VisualStudio2005Colors

            Public ReadOnly Property DockManagerTabAreaGradientDark() As Color
                Get
                    Return Color.FromArgb(228, 226, 213)
                End Get
            End Property

            Public ReadOnly Property DockManagerTabAreaGradientLight() As Color
                Get
                    Return Color.FromArgb(243, 241, 230)
                End Get
            End Property
        End Class
    End Class

End Namespace
