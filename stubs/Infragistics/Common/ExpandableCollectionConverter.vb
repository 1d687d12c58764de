' Stand-in for the control vendor's ExpandableCollectionConverter (Infragistics.Shared), which is not in the code base:
' shows a collection in the property grid as an expandable list of its items. Written from the callers in Infragistics
' (UltraWinTabbedMdi's tab and tab group collections).

Imports System.ComponentModel

Namespace Infragistics.Shared

    Public Class ExpandableCollectionConverter
        Inherits ExpandableObjectConverter

        ''' <summary>The items of the collection, one property each ("[0]", "[1]", ...).</summary>
        Public Overrides Function GetProperties(ByVal context As ITypeDescriptorContext, ByVal value As Object, ByVal attributes As Attribute()) As PropertyDescriptorCollection
            Dim list As IList = TryCast(value, IList)
            If list Is Nothing Then Return MyBase.GetProperties(context, value, attributes)
            Dim props As New PropertyDescriptorCollection(Nothing)
            For i As Integer = 0 To list.Count - 1
                props.Add(New ItemDescriptor(list, i))
            Next
            Return props
        End Function

        Private Class ItemDescriptor
            Inherits SimplePropertyDescriptor

            Private ReadOnly _index As Integer

            Public Sub New(ByVal list As IList, ByVal index As Integer)
                MyBase.New(list.GetType(), "[" & index.ToString(Globalization.CultureInfo.InvariantCulture) & "]", If(list(index) Is Nothing, GetType(Object), list(index).GetType()))
                Me._index = index
            End Sub

            Public Overrides ReadOnly Property IsReadOnly() As Boolean
                Get
                    Return True
                End Get
            End Property

            Public Overrides Function GetValue(ByVal component As Object) As Object
                Return CType(component, IList)(Me._index)
            End Function

            Public Overrides Sub SetValue(ByVal component As Object, ByVal value As Object)
            End Sub
        End Class
    End Class

End Namespace
