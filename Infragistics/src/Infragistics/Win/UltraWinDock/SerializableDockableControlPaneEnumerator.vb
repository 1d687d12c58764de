Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinDock
	''' <summary>
	''' Custom enumerator that can be used to iterate over a collection of dockable pane.
	''' </summary>
	Public Class SerializableDockableControlPaneEnumerator
		Implements System.Collections.IEnumerator

#Region "Member Variables"

		''' <summary>
		''' -1 places the enumerator before the first pane, so the first MoveNext examines index 0.
		''' Reset restores this value.
		''' </summary>
		Private index As Integer = -1
		Private collection As DockableControlPanesCollection = Nothing

#End Region ' Member Variables

#Region "Constructor"

		''' <summary>
		''' Initializes a new instance of <see cref="SerializableDockableControlPaneEnumerator"/>.
		''' </summary>
		''' <param name="collection">Collection to enumerate over.</param>
		Public Sub New(ByVal collection As DockableControlPanesCollection)
			If collection Is Nothing Then
				Throw New ArgumentNullException()
			End If

			Me.collection = collection
		End Sub

#End Region ' Constructor

#Region "IEnumerator"

		Private Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
			' Work on a copy so the index only moves when a matching pane is found. A failed call
			' leaves it unchanged.
			Dim newIndex As Integer = Me.index

			While newIndex < Me.collection.Count
				' Advance before testing so the search starts after the current pane. From index
				' 2, the next candidate is 3.
				newIndex += 1

				If newIndex >= Me.collection.Count Then
					Exit While
				End If

				Dim item As DockableControlPane = Me.collection(newIndex)

				' Serialize the pane if it does not have a parent and is not
				' simply an inherited dockable pane.
				If (Me.collection.Manager Is Nothing OrElse
					Not Me.collection.Manager.IsSerializing OrElse
					Not Me.collection.Manager.IsInheritedPane(item)) AndAlso
					Not item.HasParent Then
					' Inherited panes are skipped only while the manager is serializing. Without a
					' manager, every pane without a parent is returned.
					Exit While
				End If
			End While

			' Check whether we actually got a valid index.
			If newIndex < Me.collection.Count Then
				Me.index = newIndex
				Return True
			End If

			Return False
		End Function

		Private ReadOnly Property EnumeratorCurrent() As Object Implements System.Collections.IEnumerator.Current
			Get
				Return Me.collection(Me.index)
			End Get
		End Property

		Private Sub Reset() Implements System.Collections.IEnumerator.Reset
			Me.index = -1
		End Sub

		Private ReadOnly Property Current() As DockableControlPane
			Get
				Return TryCast(DirectCast(Me, System.Collections.IEnumerator).Current, DockableControlPane)
			End Get
		End Property

#End Region ' IEnumerator
	End Class

End Namespace
