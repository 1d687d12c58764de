#If Not Infragistics_Broken_PropertyGrid Then
Imports System
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Runtime.InteropServices

Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid

Namespace Infragistics.Win.UltraWinGrid

	''' <summary>
	''' ValuePropertyDescriptor class wraps a value in the grid.
	''' </summary>
	''' <remarks>
	''' Within the property grid a PropertyDescriptor derived class is created
	''' for every exposed property on the biject being edited/viewed.
	''' PropertyDescriptor derived classes are used to get/set the values
	''' on that object. In cases where the object itself is a value type
	''' (e.g. int, struct, char, etc.) this class is used to wrap the
	''' given value type.
	''' </remarks>
	''' 
	Class ValuePropertyDescriptor
		Inherits ValuePropertyDescriptorBase

		Private band As UltraGridBand = Nothing

		Friend Sub New(ByVal type As Type, ByVal band As UltraGridBand, ByVal name As String)
			MyBase.New(type, name)
			Me.band = band
		End Sub

		Public Overrides ReadOnly Property IsReadOnly() As Boolean
			Get
				' Editability follows the band's bound list, so a read-only list makes every
				' wrapped value read-only.
				Return Me.band.IsBoundListReadOnly
			End Get
		End Property

		Public Overrides Sub SetValue(ByVal rowObject As Object, ByVal value As Object)
			' The component must be an UltraGridRow; any other type throws InvalidCastException.
			Dim row As UltraGridRow = DirectCast(rowObject, UltraGridRow)
			' Replaces the whole item in the underlying data list at the row's list index, not a
			' property of that item.
			row.ParentCollection.Data_List(row.ListIndex) = value

			' Also update the object properties verified version.
			' 
			row.InternalDecrementVerifiedVersion()
		End Sub

	End Class

End Namespace


#End If
