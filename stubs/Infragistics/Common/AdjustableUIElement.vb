' Stand-in part of the control vendor's AdjustableUIElement (Infragistics.Win; the rest is stubs/Infragistics/Elements.vb): the adjustment
' hooks its splitters override.
' Written from the callers in Infragistics.
Namespace Infragistics.Win

    Partial Public MustInherit Class AdjustableUIElement

        Protected Overridable Sub OnElementAdjustmentStart(ByVal isUpDownAdjustment As Boolean, ByVal initialUpDownAdjustmentPointInBottomBorder As Boolean, ByVal isLeftRightAdjustment As Boolean, ByVal initialLeftRightAdjustmentPointInRightBorder As Boolean)
        End Sub

        Protected Overridable Sub OnNewDeltaX(ByVal newDeltaX As Integer)
        End Sub

        Protected Overridable Sub OnNewDeltaY(ByVal newDeltaY As Integer)
        End Sub

        Protected Overridable ReadOnly Property AdjustForControlPosition() As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Overridable ReadOnly Property DrawAdjustmentBarWhileSizing() As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Overridable ReadOnly Property SupportsUpDownAdjustmentsFromBottomBorder() As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Overridable ReadOnly Property SupportsLeftRightAdjustmentsFromRightBorder() As Boolean
            Get
                Return True
            End Get
        End Property

    End Class

End Namespace
