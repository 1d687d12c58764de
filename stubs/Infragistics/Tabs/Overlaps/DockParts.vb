' Stand-in parts of core classes of the control vendor (Infragistics.Win) that the Tabs family calls and the dock
' manager's stand-ins (stubs/Infragistics/Dock/CoreParts.vb) hold as well, in the same form: App.vbproj leaves this
' file out when the Dock family is built. Written from the callers in Infragistics (UltraWinTabs, UltraWinTabbedMdi).

Namespace Infragistics.Win

    Partial Public NotInheritable Class DrawUtility
        Public Shared Function Dark(ByVal color As Color) As Color
            Return ControlPaint.Dark(color)
        End Function
    End Class

    Partial Public MustInherit Class TextUIElementBase
        ''' <summary>How many characters of the text fit the element's rectangle on one line.</summary>
        Public ReadOnly Property CharactersRendered() As Integer
            Get
                Dim text As String = Me.Text
                If String.IsNullOrEmpty(text) Then Return 0
                Dim font As Font = If(Me.Control Is Nothing, SystemFonts.DefaultFont, Me.Control.Font)
                Dim room As Integer = If(Me.Vertical, Me.Rect.Height, Me.Rect.Width)
                Dim count As Integer = text.Length
                While count > 0 AndAlso TextRenderer.MeasureText(text.Substring(0, count), font).Width > room
                    count -= 1
                End While
                Return count
            End Get
        End Property
    End Class

    Partial Public Class TextUIElement
        Private _trackCharactersRendered As Boolean

        ''' <summary>Whether the owner reads CharactersRendered (it is measured on demand either way).</summary>
        Public Property TrackCharactersRendered() As Boolean
            Get
                Return Me._trackCharactersRendered
            End Get
            Set(ByVal value As Boolean)
                Me._trackCharactersRendered = value
            End Set
        End Property
    End Class

End Namespace
