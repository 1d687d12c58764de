' Stand-in for the control vendor's TextProviderBase (Infragistics.Win), which is not in the code base.
' Written from the callers in Infragistics: a provider of the text a dependent text element shows, made for an owner.
Namespace Infragistics.Win

    Public MustInherit Class TextProviderBase
        Private ReadOnly _owner As Object

        Protected Sub New()
        End Sub

        Protected Sub New(ByVal owner As Object)
            Me._owner = owner
        End Sub

        Protected ReadOnly Property Owner() As Object
            Get
                Return Me._owner
            End Get
        End Property

        Public MustOverride Function GetText(ByVal element As DependentTextUIElement) As String
    End Class

End Namespace
