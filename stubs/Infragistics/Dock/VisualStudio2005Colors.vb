' Stand-in part of the control vendor's VisualStudio2005ColorTable.VisualStudio2005Colors (Infragistics.Win; the rest
' is stubs/Infragistics/ColorTablesAndParts.vb): the dock manager's colours of that look. Written from the callers in
' UltraWinDock.

Namespace Infragistics.Win

    Partial Public NotInheritable Class VisualStudio2005ColorTable

        Partial Public NotInheritable Class VisualStudio2005Colors

            Public ReadOnly Property DockManagerCaptionActiveGradientDark() As Color
                Get
                    Return Color.FromArgb(59, 128, 237)
                End Get
            End Property

            Public ReadOnly Property DockManagerCaptionActiveGradientLight() As Color
                Get
                    Return Color.FromArgb(153, 191, 246)
                End Get
            End Property

            Public ReadOnly Property DockManagerCaptionInactiveGradientDark() As Color
                Get
                    Return Color.FromArgb(204, 199, 186)
                End Get
            End Property

            Public ReadOnly Property DockManagerCaptionInactiveGradientLight() As Color
                Get
                    Return Color.FromArgb(240, 239, 233)
                End Get
            End Property

            Public ReadOnly Property DockManagerCaptionTextActive() As Color
                Get
                    Return Color.White
                End Get
            End Property

            Public ReadOnly Property DockManagerCaptionTextInactive() As Color
                Get
                    Return Color.Black
                End Get
            End Property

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

            Public ReadOnly Property DockManagerTabBorder() As Color
                Get
                    Return Color.FromArgb(172, 168, 153)
                End Get
            End Property

            Public ReadOnly Property DockManagerTabGradientDark() As Color
                Get
                    Return Color.FromArgb(236, 233, 216)
                End Get
            End Property

            Public ReadOnly Property DockManagerTabGradientLight() As Color
                Get
                    Return Color.White
                End Get
            End Property

            Public ReadOnly Property ToolboxItemHotTrackingBackColor() As Color
                Get
                    Return Color.FromArgb(193, 210, 238)
                End Get
            End Property

        End Class

    End Class

End Namespace
