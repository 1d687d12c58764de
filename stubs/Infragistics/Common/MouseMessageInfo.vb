' Stand-in for the control vendor's MouseMessageInfo (Infragistics.Win), which is not in the code base.
' Written from the callers in Infragistics: the mouse message a control element sees before it handles a mouse down.
Namespace Infragistics.Win

    Public Structure MouseMessageInfo
        Private _x As Integer
        Private _y As Integer
        Private _buttons As MouseButtons
        Private _clicks As Integer

        Public Sub New(ByVal e As MouseEventArgs)
            Me._x = e.X
            Me._y = e.Y
            Me._buttons = e.Button
            Me._clicks = e.Clicks
        End Sub

        Public ReadOnly Property X() As Integer
            Get
                Return Me._x
            End Get
        End Property

        Public ReadOnly Property Y() As Integer
            Get
                Return Me._y
            End Get
        End Property

        Public ReadOnly Property Buttons() As MouseButtons
            Get
                Return Me._buttons
            End Get
        End Property

        Public ReadOnly Property Clicks() As Integer
            Get
                Return Me._clicks
            End Get
        End Property

        ''' <summary>The buttons held, as a mouse message's wParam carries them (MK_ flags).</summary>
        Public ReadOnly Property MsgWParam() As IntPtr
            Get
                Dim flags As Integer = 0
                If (Me._buttons And MouseButtons.Left) <> 0 Then flags = flags Or &H1
                If (Me._buttons And MouseButtons.Right) <> 0 Then flags = flags Or &H2
                If (Me._buttons And MouseButtons.Middle) <> 0 Then flags = flags Or &H10
                If (Me._buttons And MouseButtons.XButton1) <> 0 Then flags = flags Or &H20
                If (Me._buttons And MouseButtons.XButton2) <> 0 Then flags = flags Or &H40
                If (Control.ModifierKeys And Keys.Shift) <> 0 Then flags = flags Or &H4
                If (Control.ModifierKeys And Keys.Control) <> 0 Then flags = flags Or &H8
                Return New IntPtr(flags)
            End Get
        End Property
    End Structure

End Namespace
