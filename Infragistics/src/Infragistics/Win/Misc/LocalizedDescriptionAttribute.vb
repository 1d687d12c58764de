' Holds a description key and swaps it for its SR resource text on the first read, unless lookup
' is disabled; the result overwrites the stored value, so later reads skip the lookup.
Imports System.ComponentModel

Namespace Infragistics.Win.Misc

    Friend Class LocalizedDescriptionAttribute
        Inherits DescriptionAttribute
        Private bReplaced As Boolean = False
        Private lookupResourceEnabled As Boolean = True
        Public Sub New(ByVal description As String)
            MyBase.New(description)
        End Sub

        Public Overrides ReadOnly Property Description() As String
            Get
                ' The flag is set even when lookup is disabled or finds nothing, so enabling
                ' lookup later, or calling SetDescription afterwards, leaves the text returned as
                ' is.
                If Not bReplaced Then
                    bReplaced = True
                    If Me.IsLookupResourceEnabled AndAlso Not SR.LookupResource(DescriptionValue) Is Nothing Then
                        DescriptionValue = SR.LookupResource(DescriptionValue)
                    End If
                End If
                Return DescriptionValue
            End Get
        End Property

        Protected Sub SetDescription(ByVal description As String)

            DescriptionValue = description

        End Sub

        Public Property IsLookupResourceEnabled As Boolean
            Get
                Return Me.lookupResourceEnabled
            End Get
            Set(ByVal value As Boolean)

                Me.lookupResourceEnabled = value

            End Set
        End Property
    End Class

End Namespace
