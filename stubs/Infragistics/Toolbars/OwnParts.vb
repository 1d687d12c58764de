' Members of the code base's own toolbar classes (Infragistics.Win.UltraWinToolbars) that their files use and do not
' hold: the serialization tests of five properties, the toolbar start positions of a dock row, and the tool area of
' a toolbar laid out in a rectangle. Written from the callers in UltraWinToolbars.

Namespace Infragistics.Win.UltraWinToolbars

    Partial Public MustInherit Class PopupToolBase
        Protected Function ShouldSerializeChecked() As Boolean
            Return Me.Checked
        End Function
    End Class

    Partial Public NotInheritable Class InstanceProps
        Protected Function ShouldSerializeIsFirstInGroup() As Boolean
            Return Me.IsFirstInGroup
        End Function
    End Class

    Partial Public Class UltraToolbar
        Protected Function ShouldSerializeIsMainMenuBar() As Boolean
            Return Me.IsMainMenuBar
        End Function

        Partial Friend Structure ToolAreaInformation
            ''' <summary>The toolbar laid out in rect: the grab handle strip, then the tools.</summary>
            Friend Shared Function FromToolbar(ByVal toolbar As UltraToolbar, ByVal rect As Rectangle) As ToolAreaInformation
                Dim info As New ToolAreaInformation()
                info.ToolbarMetrics = toolbar.GetMetrics(rect.Size, Size.Empty)
                Dim grab As Integer = toolbar.GrabHandleWidth
                If toolbar.IsVertical Then
                    info.GrabHandleArea = New Rectangle(rect.X, rect.Y, rect.Width, grab)
                    info.ToolArea = New Rectangle(rect.X, rect.Y + grab, rect.Width, Math.Max(0, rect.Height - grab))
                Else
                    info.GrabHandleArea = New Rectangle(rect.X, rect.Y, grab, rect.Height)
                    info.ToolArea = New Rectangle(rect.X + grab, rect.Y, Math.Max(0, rect.Width - grab), rect.Height)
                End If
                info.FirstToolLocation = info.ToolArea.Location
                Return info
            End Function
        End Structure
    End Class

    Partial Public Class TextBoxTool
        Protected Function ShouldSerializeLocked() As Boolean
            Return Me.Locked
        End Function
    End Class

    Partial Public NotInheritable Class SharedProps
        Public Function ShouldSerializeSpring() As Boolean
            Return Me.Spring
        End Function
    End Class

    Partial Friend Class DockRow
        ''' <summary>
        ''' Where each visible toolbar of the row starts along the row, followed by where the row ends (one entry
        ''' more than the toolbars). A toolbar starts at its docked offset or after the one before it.
        ''' </summary>
        Friend Function GetToolbarLogicalPositions() As Integer()
            Dim positions(Me.Toolbars.Count) As Integer
            Dim offset As Integer = 0
            For i As Integer = 0 To Me.Toolbars.Count - 1
                Dim toolbar As UltraToolbar = DirectCast(Me.Toolbars(i), UltraToolbar)
                positions(i) = offset
                If toolbar.VisibleResolved Then offset += toolbar.Width
            Next
            positions(Me.Toolbars.Count) = Math.Max(offset, Me.AvailableLength)
            Return positions
        End Function

        ''' <summary>The length of the dock area along the row.</summary>
        Private ReadOnly Property AvailableLength() As Integer
            Get
                Dim area As UltraToolbarsDockArea = Me.toolbarsDockArea
                If area Is Nothing Then Return 0
                If area.DockedPosition = DockedPosition.Left OrElse area.DockedPosition = DockedPosition.Right Then Return area.ClientSize.Height
                Return area.ClientSize.Width
            End Get
        End Property
    End Class

End Namespace
