' Stand-in for the control vendor's Misc helper class (Infragistics.Win.Misc.Utilities), not in the code base.
' Written from its callers in the printing family (and the Misc controls' licence calls, which it forwards to the
' core's Utilities); only the members they use.
Namespace Infragistics.Win.Misc

    Friend NotInheritable Class Utilities
        Private Sub New()
        End Sub

        Public Shared Function ValidateLicense(ByVal type As Type, ByVal instance As Object) As Infragistics.Shared.UltraLicense
            Return Infragistics.Win.Utilities.ValidateLicense(type, instance)
        End Function

        ''' <summary>Throws when value is not a member of the enum type.</summary>
        Public Shared Sub VerifyIsValidEnum(ByVal enumType As Type, ByVal value As Object)
            If Not [Enum].IsDefined(enumType, [Enum].ToObject(enumType, value)) Then
                Throw New System.ComponentModel.InvalidEnumArgumentException("value", CInt(value), enumType)
            End If
        End Sub

        ''' <summary>Whether the property is still wanted and not yet set: the caller may then set it.</summary>
        Public Shared Function ShouldSetAppearanceProperty(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal prop As AppearancePropFlags) As Boolean
            If (requestedProps And prop) = 0 Then Return False
            Return Not appearance.HasPropertyBeenSet(prop)
        End Function

        ''' <summary>Puts the cursor where it is, so the control under it asks for its cursor again.</summary>
        Public Shared Sub ResetCursorPosition()
            Cursor.Position = Cursor.Position
        End Sub

        Public Shared Function IsClipboardUsagePossible() As Boolean
            Return System.Threading.Thread.CurrentThread.GetApartmentState() = System.Threading.ApartmentState.STA
        End Function

        Public Shared Sub CopyImageToClipboard(ByVal image As Image)
            Clipboard.SetImage(image)
        End Sub
    End Class

End Namespace
