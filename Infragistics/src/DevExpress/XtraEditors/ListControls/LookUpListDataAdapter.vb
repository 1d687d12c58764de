' Supplies cell text for a lookup list, formatted per column, and obtains values the data source
' cannot provide by asking the owning repository item. GetCellString reads a record's field value,
' turns null values into empty text and applies the column's pattern only for the DateTime and
' Numeric format types.
Imports DevExpress.Utils
Imports System.Globalization
Namespace DevExpress.XtraEditors.ListControls
    Public Class LookUpListDataAdapter
        Inherits ListDataAdapter

        Private fItem As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit

        Public Sub New(ByVal item As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit)
            MyBase.New()
            Me.fItem = item
        End Sub

        ''' <summary>
        ''' The pattern and current culture are used only when the value implements IFormattable,
        ''' and an empty pattern gives the general format. Example: 3.5 with Numeric and N2 gives
        ''' 3.50 under a culture using a period; other values and FormatType None use ToString.
        ''' </summary>
        Public Overridable Function GetCellString(ByVal column As Controls.LookUpColumnInfo, ByVal recordIndex As Integer) As String
            Dim cellValue As Object = GetValueAtIndex(column.FieldName, recordIndex)
            If Item.IsNullValue(cellValue) Then Return String.Empty
            Dim fmt As IFormattable = TryCast(cellValue, IFormattable)
            If fmt IsNot Nothing Then
                If column.FormatType = FormatType.DateTime Then Return fmt.ToString(column.FormatString, CultureInfo.CurrentCulture.DateTimeFormat)
                If column.FormatType = FormatType.Numeric Then Return fmt.ToString(column.FormatString, CultureInfo.CurrentCulture.NumberFormat)
            End If
            Return cellValue.ToString
        End Function

        ''' <summary>
        ''' Raises the item's event with the field name and record index, and returns whatever a
        ''' handler put in Value, or Nothing if none did.
        ''' </summary>
        Protected Overrides Function GetUnboundData(ByVal propName As String, ByVal index As Integer) As Object
            Dim e As Controls.GetNotInListValueEventArgs = New Controls.GetNotInListValueEventArgs(propName, index)
            Item.RaiseGetNotInListValue(e)
            Return e.Value
        End Function
        Protected Overrides ReadOnly Property UnboundDataExists() As Boolean
            Get
                Return Item.CanRaiseGetNotInListValue
            End Get
        End Property

        Public ReadOnly Property Item() As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
            Get
                Return Me.fItem
            End Get
        End Property
    End Class
End Namespace
