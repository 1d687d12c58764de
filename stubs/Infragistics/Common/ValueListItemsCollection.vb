' Stand-in part of the control vendor's ValueListItemsCollection (Infragistics.Win; the rest in
' stubs/Infragistics/ValueListSupport.vb): the items saved and loaded with their value list, as ValueList's
' GetObjectData and deserialization constructor use its "Items" entry (a toolbars layout holding a combo box
' tool with items is saved this way). Written from the callers in ValueList.vb.
Imports System.Runtime.Serialization
Imports Infragistics.Shared.Serialization

Namespace Infragistics.Win

    Partial Public Class ValueListItemsCollection
        Implements ISerializable

        ''' <summary>Loads the items in their saved order; the value list attaches itself once it is loaded.</summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            For Each entry As SerializationEntry In info
                If entry.Name.StartsWith("Item", StringComparison.Ordinal) Then
                    Dim item As ValueListItem = TryCast(Utils.DeserializeProperty(entry, GetType(ValueListItem), Nothing), ValueListItem)
                    If item IsNot Nothing Then Me.InternalAdd(item)
                End If
            Next
        End Sub

        ''' <summary>Saves each item as Item0, Item1, ...</summary>
        Private Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
            For i As Integer = 0 To Me.List.Count - 1
                Utils.SerializeProperty(info, "Item" & i.ToString(System.Globalization.CultureInfo.InvariantCulture), Me.List(i))
            Next
        End Sub
    End Class

End Namespace
