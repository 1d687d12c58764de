' Keeps the ordered list of editor buttons and reports changes through one CollectionChanged
' event, and maps each border style to a painter for editor buttons. Insertions and removals raise
' Add or Remove from the CollectionBase hooks, which also attach and detach each button's Changed
' handler, and a button's own Changed event comes out as a Refresh carrying that button.
' BeginUpdate and EndUpdate nest through a counter and close a batch with a single Refresh.
' EditorButtonHelper builds its per-style painters lazily on each thread.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraEditors.Drawing

Namespace DevExpress.XtraEditors.Controls
#Region "EditorButtonCollection"
	<ListBindable(False), TypeConverter(GetType(DevExpress.Utils.Design.UniversalCollectionTypeConverter))>
	Public Class EditorButtonCollection
		Inherits CollectionBase

		''' <summary>
		''' Nesting depth of BeginUpdate calls; the counter does not hold back Add or Remove events,
		''' it only delays the trailing Refresh until it drops back to zero. For example, AddRange
		''' of three buttons raises three Add events, then one Refresh.
		''' </summary>
		Private _lockUpdate As Integer = 0

		Public Sub New()
		End Sub

		Protected Overridable Sub BeginUpdate()
			_lockUpdate += 1
		End Sub

		Protected Overridable Sub EndUpdate()
			_lockUpdate -= 1
			If _lockUpdate = 0 Then
				OnCollectionChanged(New CollectionChangeEventArgs(CollectionChangeAction.Refresh, Nothing))
			End If
		End Sub

		<Description("Gets a button at the specified position.")>
		Default Public ReadOnly Property Item(ByVal index As Integer) As EditorButton
			Get
				Return TryCast(List(index), EditorButton)
			End Get
		End Property

		Public Overridable Sub AddRange(ByVal buttons As EditorButton())
			BeginUpdate()
			Try
				' Goes straight to List.Add, so unlike Add there is no duplicate check here.
				For Each button As EditorButton In buttons
					List.Add(button)
				Next
			Finally
				EndUpdate()
			End Try
		End Sub

		<Browsable(False)>
		Public Overridable ReadOnly Property VisibleCount() As Integer
			Get
				Dim cc As Integer = MyBase.Count
				Dim visCnt As Integer = 0
				If cc = 0 Then Return 0
				For n As Integer = 0 To cc - 1
					If Me(n).Visible Then visCnt += 1
				Next
				Return visCnt
			End Get
		End Property

		Public Overridable Sub Assign(ByVal collection As EditorButtonCollection)
			BeginUpdate()
			Try
				' Clear runs OnClear, which opens a nested update; the counter goes 1, 2, 1, so
				' only the EndUpdate below raises the Refresh.
				MyBase.Clear()
				For i As Integer = 0 To collection.Count - 1
					Dim bi As EditorButton = collection(i)
					' Each source button is copied into a new EditorButton, so the two collections
					' never share button objects.
					Dim new_bi As EditorButton = New EditorButton()
					new_bi.Assign(bi)
					Add(new_bi)
				Next
			Finally
				EndUpdate()
			End Try
		End Sub

		Public Overridable Function Add(ByVal button As EditorButton) As Integer
			' Adding a button that is already present returns its existing index instead of adding
			' it twice.
			Dim res As Integer = IndexOf(button)
			If res = -1 Then
				res = List.Add(button)
			End If
			Return res
		End Function

		Public Overridable Function IndexOf(ByVal button As EditorButton) As Integer
			Return List.IndexOf(button)
		End Function

		Public Overridable Function Contains(ByVal button As EditorButton) As Boolean
			Return List.Contains(button)
		End Function

		Public Overridable Sub Insert(ByVal index As Integer, ByVal button As EditorButton)
			If Contains(button) Then Return
			List.Insert(index, button)
		End Sub

		Protected Overrides Sub OnInsertComplete(ByVal index As Integer, ByVal item As Object)
			Dim button As EditorButton = TryCast(item, EditorButton)
			AddHandler button.Changed, AddressOf OnButton_Changed
			OnCollectionChanged(New CollectionChangeEventArgs(CollectionChangeAction.Add, item))
		End Sub

		Protected Overrides Sub OnRemoveComplete(ByVal index As Integer, ByVal item As Object)
			Dim button As EditorButton = TryCast(item, EditorButton)
			RemoveHandler button.Changed, AddressOf OnButton_Changed
			OnCollectionChanged(New CollectionChangeEventArgs(CollectionChangeAction.Remove, item))
		End Sub

		Protected Overrides Sub OnClear()
			If Count = 0 Then Return
			BeginUpdate()
			Try
				' Removing from the end keeps the remaining indices valid, and each RemoveAt
				' reaches OnRemoveComplete so every button's Changed handler is detached.
				For i As Integer = Count - 1 To 0 Step -1
					RemoveAt(i)
				Next
			Finally
				EndUpdate()
			End Try
		End Sub

		Protected Overridable Sub OnButton_Changed(ByVal sender As Object, ByVal e As EventArgs)
			OnCollectionChanged(New CollectionChangeEventArgs(CollectionChangeAction.Refresh, sender))
		End Sub

		Protected Overridable Sub OnCollectionChanged(ByVal e As CollectionChangeEventArgs)
			RaiseEvent CollectionChanged(Me, e)
		End Sub

		Public Event CollectionChanged As CollectionChangeEventHandler
	End Class
#End Region

	Public Class EditorButtonHelper
		Private Shared ReadOnly Property Painters() As EditorButtonPainter()
			Get
				If _painters Is Nothing Then CreatePainters()
				Return _painters
			End Get
		End Property

		Private Shared Sub CreatePainters()
			' One slot per BorderStyles value, indexed by the style's integer value in GetPainter;
			' filling slots 0 through 7 needs at least eight values.
			_painters = New EditorButtonPainter([Enum].GetValues(GetType(BorderStyles)).Length - 1) {}
			_painters(0) = New EditorButtonPainter(New FlatButtonObjectPainter())
			_painters(1) = New EditorButtonPainter(New SimpleButtonObjectPainter())
			_painters(2) = New EditorButtonPainter(New FlatButtonObjectPainter())
			_painters(3) = New EditorButtonPainter(New HotFlatButtonObjectPainter())
			_painters(4) = New EditorButtonPainter(New UltraFlatButtonObjectPainter())
			_painters(5) = New EditorButtonPainter(New Style3DButtonObjectPainter())
			_painters(6) = New EditorButtonPainter(New Office2003ButtonObjectPainter())
			_painters(7) = Nothing
		End Sub

		Public Shared Function GetPainter(ByVal style As BorderStyles) As EditorButtonPainter
			Return GetPainter(style, Nothing)
		End Function

		Public Shared Function GetPainter(ByVal style As BorderStyles, ByVal lookAndFeel As DevExpress.LookAndFeel.UserLookAndFeel) As EditorButtonPainter
			' Default is resolved from the look and feel, the global default when none is passed,
			' and gets a new painter on every call; other styles share the thread's cached
			' instance.
			If style = BorderStyles.Default Then
				If lookAndFeel Is Nothing Then lookAndFeel = DevExpress.LookAndFeel.UserLookAndFeel.Default
				If lookAndFeel.ActiveStyle = DevExpress.LookAndFeel.ActiveLookAndFeelStyle.WindowsXP Then
					Return New WindowsXPEditorButtonPainter()
				End If
				Return New EditorButtonPainter(lookAndFeel.Painter.Button)
			End If
			Return Painters(CInt(style))
		End Function

		<ThreadStatic>
		Private Shared _painters As EditorButtonPainter() = Nothing
	End Class
End Namespace
