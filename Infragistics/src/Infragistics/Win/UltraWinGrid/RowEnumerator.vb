#Region "Imports"

Imports Infragistics.Shared
Imports System.Collections

#End Region

Namespace Infragistics.Win.UltraWinGrid
	''' <summary>
	''' Enumerator for RowsCollection or SelectedRowsCollection
	''' </summary>
	''' <seealso cref="RowsCollection"></seealso>
	''' <seealso cref="SelectedRowsCollection"></seealso>
	Public Class RowEnumerator
		Implements IEnumerator

		Private enumerator As IEnumerator = Nothing

		''' <summary>
		''' Constructor
		''' </summary>
		''' <param name="rows">RowsCollection to iterate.</param>
		Public Sub New( ByVal rows As RowsCollection )
			' A Nothing collection throws NullReferenceException. The rows are enumerated in
			' their collection's order.
			Me.enumerator = CType( rows, IEnumerable ).GetEnumerator()
		End Sub


		''' <summary>
		''' Constructor
		''' </summary>
		''' <param name="rows">SelectedRowsCollection to iterate.</param>
		Public Sub New( ByVal rows As SelectedRowsCollection )
			' Uses the collection's own enumerator through IEnumerable.
			Me.enumerator = CType( rows, IEnumerable ).GetEnumerator()
		End Sub

#Region "Enumerator methods/properties"

#Region "Current"

		''' <summary>
		''' Gets current row.
		''' </summary>
		ReadOnly Property Current() As UltraGridRow
			Get
				' Items that are not an UltraGridRow make this cast throw InvalidCastException.
				Return DirectCast(Me.enumerator.Current, UltraGridRow)
			End Get
		End Property 'Current

		''' <summary>
		''' Gets current row.
		''' </summary>
		Private ReadOnly Property IEnumerator_Current() As Object Implements IEnumerator.Current
			Get
				Return Me.enumerator.Current
			End Get
		End Property

#End Region ' Current

#Region "MoveNext"

		''' <summary>
		''' Moves enumerator to the next row.
		''' </summary>
		''' <returns>False when there are no more rows.</returns>
		Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
			' All movement is delegated, so behaviour when the collection changes mid-enumeration
			' is that of the wrapped enumerator.
			Return Me.enumerator.MoveNext()
		End Function 'MoveNext

#End Region ' MoveNext

#Region "Reset"

		''' <summary>
		''' Sets the enumerator to its initial position, which is before the first element in the collection.
		''' </summary>
		Public Sub Reset() Implements System.Collections.IEnumerator.Reset
			' Reset is delegated too, so it throws if the wrapped enumerator does not support it.
			Me.enumerator.Reset()
		End Sub 'Reset

#End Region ' Reset

#End Region 'Enumerator methods/properties

	End Class
End Namespace
