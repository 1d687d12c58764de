' Stand-in for small types of the control vendor's editors and masked edit that are not in the code base
' (Infragistics.Win.IEditType; UltraWinEditors.NumericType; UltraWinMaskedEdit.EditAsType and EventIds). Written
' from the callers in Infragistics.
Namespace Infragistics.Win

    ''' <summary>A control that edits values of one type.</summary>
    Public Interface IEditType
        ReadOnly Property EditType() As Type
    End Interface

End Namespace

Namespace Infragistics.Win.UltraWinEditors

    Public Enum NumericType
        [Integer]
        [Double]
        [Decimal]
    End Enum

End Namespace

Namespace Infragistics.Win.UltraWinMaskedEdit

    Public Enum EditAsType
        AutoSense
        [String]
        [Integer]
        [Long]
        [Double]
        Currency
        [Date]
        Time
        DateTime
        UseSpecifiedMask
    End Enum

    Public Enum EventIds
        ValueChanged
        MaskChanged
        DataTypeChanged
        InvalidChar
        InvalidOperation
        MaskValidationError
        TextChanged
    End Enum

End Namespace
