#Region "Imports"
Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Text
#End Region

Namespace Infragistics.Win.UltraWinGrid

#Region "RowLayoutsCollectionConverter Class"

	''' <summary>
	''' Returns the RowLayoutsCollection as a set of properties.
	''' </summary>
	''' 
	Public Class RowLayoutsCollectionConverter
		Inherits TypeConverter

		''' <summary>
		''' Returns whether this object supports properties, by returning <c>true</c>
		''' </summary>
		''' <param name="context">Formatter context</param>
		''' <returns><b>true</b></returns>
		Public Overrides Function GetPropertiesSupported(ByVal context As ITypeDescriptorContext) As Boolean
			Return True
		End Function	' GetPropertiesSupported(ITypeDescriptorContext)


		''' <summary>
		''' Returns the properties for this instance of a component, using the attribute array as a filter. 
		''' </summary>
		''' <param name="context">Formatter context</param>
		''' <param name="value">Current property value</param>
		''' <param name="attributes">Attributes</param>
		''' <returns>
		''' A <see cref="PropertyDescriptorCollection"/> with the properties that are exposed 
		''' for this data type or null if there are no properties.
		''' </returns>
		''' 
		Public Overrides Function GetProperties(ByVal context As ITypeDescriptorContext, ByVal value As Object, ByVal attributes As Attribute()) As PropertyDescriptorCollection
			' Stays Nothing when the value is not a RowLayoutsCollection or holds no layouts, so
			' the designer shows no sub properties.
			Dim result As PropertyDescriptorCollection = Nothing

			Dim rowLayouts As RowLayoutsCollection = TryCast(value, RowLayoutsCollection)

			If rowLayouts IsNot Nothing AndAlso rowLayouts.Count > 0 Then
				' Add a sub property for each rowLayout in the rowLayouts collection
				' 
				Dim properties( rowLayouts.Count - 1 ) As PropertyDescriptor
				' One descriptor per layout, in collection order.
				For i As Integer = 0 To properties.Length - 1
					Dim rowLayout As RowLayout = rowLayouts(i)
					Dim sb As New StringBuilder(20)
					' The display name starts with the zero-based position, then " - " and the key
					' only when the key is non-empty; index 2 with key "Summary" gives "2 -
					' Summary", and index 0 with no key gives "0".
					sb.Append(i)
					Dim key As String = rowLayout.Key
					If key IsNot Nothing AndAlso key.Length > 0 Then
						sb.Append(" - ")
						sb.Append(key)
					End If
					properties(i) = New RowLayoutPropertyDescriptor(rowLayout, sb.ToString())
				Next i

				result = New PropertyDescriptorCollection(properties)
			End If

			Return result
		End Function	' GetProperties(ITypeDescriptorContext, Object, Attribute())
	End Class	' RowLayoutsCollectionConverter

#End Region	' RowLayoutsCollectionConverter Class

End Namespace
