' Stand-in for the control vendor's resource anchors of the tab family (Infragistics.Win.UltraWinTabbedMdi,
' .UltraWinTabControl), which are not in the code base: the type whose namespace names the embedded images, and the
' string customizer each SR consults first. Written from the callers in Infragistics (SR.vb, Resources.vb, the tab group and
' splitter images).

Namespace Infragistics.Win.UltraWinTabbedMdi

    ''' <summary>The type whose namespace anchors the tabbed MDI manager's embedded images.</summary>
    Friend NotInheritable Class AssemblyRef
        Private Sub New()
        End Sub

        Public Shared ReadOnly ResourcesType As Type = GetType(AssemblyRef)
    End Class

    ''' <summary>The string customizer the tabbed MDI manager's SR consults first.</summary>
    Friend NotInheritable Class ResourceCustomizerLocator
        Private Shared ReadOnly _customizer As New Infragistics.Shared.ResourceCustomizer()

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property Customizer() As Infragistics.Shared.ResourceCustomizer
            Get
                Return _customizer
            End Get
        End Property
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinTabControl

    ''' <summary>The string customizer the tab control's SR consults first.</summary>
    Friend NotInheritable Class ResourceCustomizerLocator
        Private Shared ReadOnly _customizer As New Infragistics.Shared.ResourceCustomizer()

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property Customizer() As Infragistics.Shared.ResourceCustomizer
            Get
                Return _customizer
            End Get
        End Property
    End Class

End Namespace
