' Stand-in parts of the control vendor's element classes (Infragistics.Win; the rest is stubs/Infragistics/*.vb):
' the hooks the dock manager's elements override. Written from the callers in UltraWinDock.

Namespace Infragistics.Win

    Partial Public MustInherit Class ControlUIElementBase
        ''' <summary>The cursor over an adjustable (resizing) part of the control's element; none by default.</summary>
        Public Overridable Function GetAdjustableCursor(ByVal point As Point) As Cursor
            Return Nothing
        End Function
    End Class

    Partial Public MustInherit Class AdjustableUIElement
        ''' <summary>Draws (or, drawn again, takes away) the drag frame of the adjustment, in client coordinates.</summary>
        Protected Overridable Sub InvertRect(ByVal bounds As Rectangle)
            If Me.Control IsNot Nothing Then ControlPaint.FillReversibleRectangle(Me.Control.RectangleToScreen(bounds), Color.Black)
        End Sub

        Protected Overridable Sub InvertLine(ByVal bounds As Rectangle)
            Me.InvertRect(bounds)
        End Sub

        ''' <summary>Called when a started adjustment ends without being applied.</summary>
        Public Overridable Sub OnElementAdjustmentAborted()
        End Sub
    End Class

End Namespace
