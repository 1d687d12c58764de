' Stand-in for the control vendor's grid classes MaskTypeConverter, MaskUITypeEditor, ColumnDataTypeUITypeEditor, IValueListTypeConverter (Infragistics.Win.UltraWinGrid), which are not in the code base.
' Written from the callers in Infragistics' UltraWinGrid folder; only the members they use.
Imports System.ComponentModel
Imports Infragistics.Shared
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinGrid

    Public Class MaskTypeConverter
        Inherits System.ComponentModel.StringConverter

    End Class

    Public Class MaskUITypeEditor
        Inherits System.Drawing.Design.UITypeEditor

    End Class

    Public Class ColumnDataTypeUITypeEditor
        Inherits System.Drawing.Design.UITypeEditor

    End Class

    Public Class IValueListTypeConverter
        Inherits System.ComponentModel.TypeConverter

    End Class

End Namespace
