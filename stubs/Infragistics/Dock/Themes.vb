' Stand-in parts of the control vendor's visual style classes (Infragistics.Win.XPThemes, ThemedWindow;
' the rest is stubs/Infragistics/Drawing.vb and ColorTablesAndParts.vb): the window frame, caption and button parts the dock
' manager draws with. Written from the callers in UltraWinDock. There are no visual
' styles here: every themed draw returns False and the caller draws plainly.

Namespace Infragistics.Win

    ''' <summary>The parts and states of a themed window.</summary>
    Public NotInheritable Class ThemedWindow
        Private Sub New()
        End Sub

        Public Enum FramePart
            Left
            Right
            Bottom
        End Enum

        Public Enum WindowEnabledState
            Active
            Inactive
            Disabled
        End Enum

        Public Enum WindowState
            Normal
            Maximized
            Minimized
        End Enum

        Public Enum SystemButtonType
            Close
            Maximize
            Minimize
            Restore
        End Enum
    End Class

    ''' <summary>The system colours a theme may replace.</summary>
    Public Enum SystemColor
        InactiveCaption
        ControlDark
    End Enum

    Partial Public NotInheritable Class XPThemes

        Public Shared ReadOnly Property NonClientAreaThemed() As Boolean
            Get
                Return False
            End Get
        End Property

        Public NotInheritable Class Window
            Private Sub New()
            End Sub

            Public Shared Function DrawWindowFrame(ByVal isToolWindow As Boolean, ByVal part As ThemedWindow.FramePart, ByVal isActive As Boolean, ByRef drawParams As UIElementDrawParams, ByVal rect As Rectangle, ByVal clipRect As Rectangle) As Boolean
                Return False
            End Function

            Public Shared Function DrawWindowCaption(ByVal isToolWindow As Boolean, ByVal state As ThemedWindow.WindowState, ByVal enabledState As ThemedWindow.WindowEnabledState, ByRef drawParams As UIElementDrawParams, ByVal rect As Rectangle, ByVal clipRect As Rectangle) As Boolean
                Return False
            End Function

            Public Shared Function DrawButton(ByVal buttonType As ThemedWindow.SystemButtonType, ByVal state As UIElementButtonState, ByVal isToolWindow As Boolean, ByRef drawParams As UIElementDrawParams, ByVal rect As Rectangle, ByVal clipRect As Rectangle) As Boolean
                Return False
            End Function

            ''' <summary>The colour the theme gives a system colour: the system's own here.</summary>
            Public Shared Function GetThemeSystemColor(ByVal color As SystemColor) As Color
                Select Case color
                    Case SystemColor.InactiveCaption
                        Return SystemColors.InactiveCaption
                    Case Else
                        Return SystemColors.ControlDark
                End Select
            End Function
        End Class

        Partial Public NotInheritable Class Explorer
            Public Shared Function DrawPinButton(ByVal pinned As Boolean, ByVal state As UIElementButtonState, ByRef drawParams As UIElementDrawParams, ByVal rect As Rectangle, ByVal clipRect As Rectangle, ByVal isToolWindow As Boolean) As Boolean
                Return False
            End Function
        End Class

    End Class

End Namespace
