' Stand-in parts of the control vendor's core classes that the editors call and the core stand-ins lack
' (Infragistics.Win.Utilities: the text of a shortcut key; Infragistics.Shared.PropChangeInfo: the change
' that started a chain; Infragistics.Shared.Serialization.Utils: a value as text; the masked edit's resource
' customizer). Written from the callers in Infragistics' editors and masked edit.
Namespace Infragistics.Win

    Partial Public NotInheritable Class Utilities

        ''' <summary>The text of a shortcut key, as a menu shows it ("Ctrl+L").</summary>
        Public Shared Function GetLocalizedKeyString(ByVal keys As Keys) As String
            If keys = System.Windows.Forms.Keys.None Then Return String.Empty
            Return New KeysConverter().ConvertToString(keys)
        End Function
    End Class

End Namespace

Namespace Infragistics.Shared

    Partial Public Class PropChangeInfo

    End Class

End Namespace

Namespace Infragistics.Shared.Serialization

    Partial Public NotInheritable Class Utils

        ''' <summary>A value as invariant text (Nothing and DBNull as empty text).</summary>
        Public Shared Function ConvertToString(ByVal value As Object, ByVal invariant As Boolean) As String
            Return ConvertToString(value, Nothing, If(invariant, System.Globalization.CultureInfo.InvariantCulture, System.Globalization.CultureInfo.CurrentCulture))
        End Function
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinMaskedEdit

    ''' <summary>The string customizer the masked edit's SR consults first.</summary>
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
