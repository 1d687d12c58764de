' Stand-in part of the control vendor's ControlUIElementBase (Infragistics.Win; the rest is
' stubs/Infragistics/UIElement.vb): the hook a control element gets before the mouse down reaches its elements.
' Written from the callers in Infragistics.
Namespace Infragistics.Win

    Partial Public MustInherit Class ControlUIElementBase

        ''' <summary>True when the mouse down is handled here and goes no further.</summary>
        Protected Overridable Function OnPreMouseDown(ByRef msgInfo As MouseMessageInfo) As Boolean
            Return False
        End Function
        ''' <summary>The key action mappings of the control (none unless a control's element has some).</summary>
        Protected Overridable ReadOnly Property KeyActionMappings() As KeyActionMappingsBase
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>The state bits the key action mappings are matched against.</summary>
        Protected Overridable ReadOnly Property CurrentState() As Long
            Get
                Return 0
            End Get
        End Property

        Protected Overridable Function PerformKeyAction(ByVal actionCode As [Enum], ByVal shiftKeyDown As Boolean, ByVal ctlKeyDown As Boolean) As Boolean
            Return False
        End Function

        Private Shared _withCapture As ControlUIElementBase

        ''' <summary>The control element one of whose elements has the mouse captured (Nothing: none).</summary>
        Public Shared ReadOnly Property ControlElementWithMouseCapture() As ControlUIElementBase
            Get
                If _withCapture IsNot Nothing AndAlso _withCapture._capture IsNot Nothing Then Return _withCapture
                Return Nothing
            End Get
        End Property

        ''' <summary>True while the element draws for printing rather than on screen.</summary>
        Public Overridable ReadOnly Property IsPrint() As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>Gives element the mouse until the button is released.</summary>
        Public Sub CaptureMouseForElement(ByVal element As UIElement)
            Me._capture = element
            If element IsNot Nothing Then _withCapture = Me
            If Me.Control IsNot Nothing Then Me.Control.Capture = element IsNot Nothing
        End Sub
    End Class

End Namespace
