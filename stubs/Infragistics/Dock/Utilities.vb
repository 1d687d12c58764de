' Stand-in part of the control vendor's Utilities (Infragistics.Win; the rest is stubs/Infragistics/Core.vb and
' Common/Utilities.vb): the helpers the dock manager and its menus call. Written from the callers in UltraWinDock.

Imports System.ComponentModel

Namespace Infragistics.Win

    Partial Public NotInheritable Class Utilities

        ''' <summary>What a tab manager must redo after a change.</summary>
        <Flags()> _
        Public Enum TabManagerChangeType
            None = 0
            Invalidate = 1
            Collection = 2
            AllMetrics = 4
            Font = 8
        End Enum

        ''' <summary>What the dock manager's tab managers redo when a dock property changes.</summary>
        Friend Shared Function GetTabChangeType(ByVal propId As UltraWinDock.PropertyIds) As TabManagerChangeType
            Select Case propId
                Case UltraWinDock.PropertyIds.ActiveTabAppearance, UltraWinDock.PropertyIds.SelectedTabAppearance, _
                     UltraWinDock.PropertyIds.HotTrackingTabAppearance, UltraWinDock.PropertyIds.TabAppearance, _
                     UltraWinDock.PropertyIds.Appearance, UltraWinDock.PropertyIds.Appearances
                    Return TabManagerChangeType.AllMetrics Or TabManagerChangeType.Invalidate Or TabManagerChangeType.Font
                Case UltraWinDock.PropertyIds.ImageList, UltraWinDock.PropertyIds.ImageSizeTab, UltraWinDock.PropertyIds.TabStyle, _
                     UltraWinDock.PropertyIds.TabSizing, UltraWinDock.PropertyIds.TabWidth, UltraWinDock.PropertyIds.TextTab, _
                     UltraWinDock.PropertyIds.TabLocation, UltraWinDock.PropertyIds.UnpinnedTabStyle, UltraWinDock.PropertyIds.CompressUnpinnedTabs, _
                     UltraWinDock.PropertyIds.Text, UltraWinDock.PropertyIds.ScaleImages
                    Return TabManagerChangeType.AllMetrics Or TabManagerChangeType.Invalidate
                Case UltraWinDock.PropertyIds.Panes, UltraWinDock.PropertyIds.PaneAdded, UltraWinDock.PropertyIds.PaneRemove, _
                     UltraWinDock.PropertyIds.PaneInsert, UltraWinDock.PropertyIds.PaneClear, UltraWinDock.PropertyIds.PaneAddRange, _
                     UltraWinDock.PropertyIds.Closed, UltraWinDock.PropertyIds.Pinned
                    Return TabManagerChangeType.Collection Or TabManagerChangeType.Invalidate
                Case UltraWinDock.PropertyIds.TabAreaAppearance, UltraWinDock.PropertyIds.ImageTransparentColor, UltraWinDock.PropertyIds.HotTracking
                    Return TabManagerChangeType.Invalidate
            End Select
            Return TabManagerChangeType.None
        End Function

        ''' <summary>The change type of the deepest dock property in a chain of change notifications.</summary>
        Friend Shared Function GetTabChangeType(ByVal propId As UltraWinDock.PropertyIds, ByVal propChange As Infragistics.Shared.PropChangeInfo) As TabManagerChangeType
            Dim result As TabManagerChangeType = GetTabChangeType(propId)
            Dim info As Infragistics.Shared.PropChangeInfo = propChange
            While info IsNot Nothing
                If TypeOf info.PropId Is UltraWinDock.PropertyIds Then result = result Or GetTabChangeType(CType(info.PropId, UltraWinDock.PropertyIds))
                info = info.Trigger
            End While
            Return result
        End Function

        ''' <summary>The two raised lines of a VC6-style caption, along the rectangle's middle.</summary>
        Friend Shared Sub DrawVC6Lines(ByVal g As Graphics, ByVal rect As Rectangle, ByVal color As Color, ByVal vertical As Boolean)
            Dim light As Color = ControlPaint.LightLight(color)
            Dim dark As Color = ControlPaint.Dark(color)
            For i As Integer = 0 To 1
                If vertical Then
                    Dim x As Integer = rect.X + rect.Width \ 2 - 3 + i * 4
                    ControlPaint.DrawBorder3D(g, New Rectangle(x, rect.Y, 3, rect.Height), Border3DStyle.RaisedInner)
                Else
                    Dim y As Integer = rect.Y + rect.Height \ 2 - 3 + i * 4
                    ControlPaint.DrawBorder3D(g, New Rectangle(rect.X, y, rect.Width, 3), Border3DStyle.RaisedInner)
                End If
            Next
        End Sub

    End Class

End Namespace
