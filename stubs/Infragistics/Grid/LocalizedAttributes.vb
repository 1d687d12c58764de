' Stand-in for the control vendor's grid LocalizedDescriptionAttribute and LocalizedCategoryAttribute
' (Infragistics.Win.UltraWinGrid), which are not in the code base: the property-grid description and category of
' a grid property, read from the strings by key. Written from the callers in Infragistics' UltraWinGrid folder.
Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinGrid

    <AttributeUsage(AttributeTargets.All)> _
    Friend NotInheritable Class LocalizedDescriptionAttribute
        Inherits DescriptionAttribute

        Private _localized As Boolean

        Public Sub New(ByVal key As String)
            MyBase.New(key)
        End Sub

        Public Overrides ReadOnly Property Description() As String
            Get
                If Not Me._localized Then
                    Me._localized = True
                    Dim text As String = SR.GetString(MyBase.DescriptionValue)
                    If text IsNot Nothing Then Me.DescriptionValue = text
                End If
                Return MyBase.Description
            End Get
        End Property
    End Class

    <AttributeUsage(AttributeTargets.All)> _
    Friend NotInheritable Class LocalizedCategoryAttribute
        Inherits CategoryAttribute

        Public Sub New(ByVal key As String)
            MyBase.New(key)
        End Sub

        Protected Overrides Function GetLocalizedString(ByVal value As String) As String
            Return SR.GetString(value)
        End Function
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinGrid

    ' Stand-in for the grid assembly's AssemblyRef: the type whose namespace anchors the grid's embedded resources.
    Friend NotInheritable Class AssemblyRef
        Private Sub New()
        End Sub

        Public Shared ReadOnly ResourcesType As Type = GetType(AssemblyRef)
    End Class

End Namespace
