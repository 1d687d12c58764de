' Stand-in for the control vendor's SpinScrollButtonUIElement (Infragistics.Win), which is not in the code base.
' One arrow of a spin button element: a scroll button that repeats while held, with the kind of step it makes.
' Written from the callers in Infragistics.
Namespace Infragistics.Win

    Public Class SpinScrollButtonUIElement
        Inherits ScrollButtonUIElement

        Private _spinButtonType As SpinButtonTypes

        Public Sub New(ByVal parent As UIElement, ByVal direction As ScrollButton, ByVal autoRepeatDelay As Integer, ByVal initialDelay As Integer, ByVal spinButtonType As SpinButtonTypes)
            MyBase.New(parent, direction, autoRepeatDelay, initialDelay)
            Me._spinButtonType = spinButtonType
        End Sub

        Public Property SpinButtonType() As SpinButtonTypes
            Get
                Return Me._spinButtonType
            End Get
            Set(ByVal value As SpinButtonTypes)
                Me._spinButtonType = value
            End Set
        End Property

        Public ReadOnly Property Direction() As ScrollButton
            Get
                Return Me.ScrollButtonType
            End Get
        End Property
    End Class

End Namespace
