' Stand-in part of the control vendor's TextUIElement (Infragistics.Win; the rest is stubs/Infragistics/Elements.vb):
' the alignment and border an owner may set on the element itself, over the one its appearance resolves. Written from the
' callers in Infragistics.
Namespace Infragistics.Win

    Partial Public Class TextUIElement

        Public TextHAlign As HAlign = HAlign.Default
        Public TextVAlign As VAlign = VAlign.Default

        ''' <summary>A border an owner sets on the element itself (Default: the element's own).</summary>
        Public BorderStyleOverride As UIElementBorderStyle = UIElementBorderStyle.Default

        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                If Me.BorderStyleOverride <> UIElementBorderStyle.Default Then Return Me.BorderStyleOverride
                Return MyBase.BorderStyle
            End Get
        End Property

        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If Me.TextHAlign <> HAlign.Default AndAlso (requestedProps And AppearancePropFlags.TextHAlign) <> 0 Then
                appearance.TextHAlign = Me.TextHAlign
                requestedProps = requestedProps And Not AppearancePropFlags.TextHAlign
            End If
            If Me.TextVAlign <> VAlign.Default AndAlso (requestedProps And AppearancePropFlags.TextVAlign) <> 0 Then
                appearance.TextVAlign = Me.TextVAlign
                requestedProps = requestedProps And Not AppearancePropFlags.TextVAlign
            End If
            MyBase.InitAppearance(appearance, requestedProps)
        End Sub

        ''' <summary>True when the text is drawn turned a quarter (the element's Vertical).</summary>
        Public Property Rotated() As Boolean
            Get
                Return Me.Vertical
            End Get
            Set(ByVal value As Boolean)
                Me.Vertical = value
            End Set
        End Property
    End Class

End Namespace
