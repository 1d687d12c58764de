' Paints base buttons and keeps a list of editor-button view infos for layout and hit testing.
' BaseButtonPainter fills the background and draws the view info's single button through its
' painter, lending the paint cache only for that call. EditorButtonObjectCollection copies,
' compares, measures, locates and resets the infos it holds, in list order.
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.XtraEditors.Drawing

Namespace DevExpress.XtraEditors.Drawing
	Public Class BaseButtonPainter
		Inherits BaseControlPainter

		Protected Overrides Sub DrawContent(ByVal info As ControlGraphicsInfoArgs)
			Dim viewInfo As BaseButtonViewInfo = TryCast(info.ViewInfo, BaseButtonViewInfo)

			viewInfo.PaintStyle.FillRectangle(info.Graphics, info.Bounds)
			' The cache is set just for the draw and then cleared, so the button info does not
			' keep a reference to it after painting.
			viewInfo.ButtonInfo.Cache = info.Cache
			viewInfo.ButtonPainter.DrawObject(viewInfo.ButtonInfo)
			viewInfo.ButtonInfo.Cache = Nothing
		End Sub
	End Class
End Namespace

Namespace DevExpress.XtraEditors.ViewInfo

	Public Class EditorButtonObjectCollection
		Inherits System.Collections.CollectionBase

		Public Sub New()
		End Sub

		Protected Friend Overridable Sub Assign(ByVal collection As EditorButtonObjectCollection)
			MyBase.Clear()
			For i As Integer = 0 To collection.Count - 1
				' Each info is cloned, so the copies can be changed without touching the source's
				' infos.
				Add(collection(i).Clone())
			Next
		End Sub

		Public Overridable Function Compare(ByVal collection As EditorButtonObjectCollection) As Boolean
			If Count <> collection.Count Then Return False
			For i As Integer = 0 To Count - 1
				' Compared pairwise by position, so the same infos in another order do not match.
				If Not Me(i).Compare(collection(i)) Then Return False
			Next
			Return True
		End Function

		Default Public ReadOnly Property Item(ByVal index As Integer) As EditorButtonObjectInfoArgs
			Get
				Return TryCast(List(index), EditorButtonObjectInfoArgs)
			End Get
		End Property

		Public Overridable Function Add(ByVal info As EditorButtonObjectInfoArgs) As Integer
			Return List.Add(info)
		End Function

		Public Overridable ReadOnly Property Width() As Integer
			Get
				Dim w As Integer = 0
				For i As Integer = 0 To Count - 1
					' Total width is the sum of all bounds widths; gaps between buttons are not
					' counted.
					w += Me(i).Bounds.Width
				Next
				Return w
			End Get
		End Property

		Default Public Overridable ReadOnly Property Item(ByVal p As Point) As EditorButtonObjectInfoArgs
			Get
				' Returns the first info in list order whose bounds contain the point, or Nothing
				' when the point is on no button.
				For Each info As EditorButtonObjectInfoArgs In Me
					If info.Bounds.Contains(p) Then Return info
				Next
				Return Nothing
			End Get
		End Property

		Default Public Overridable ReadOnly Property Item(ByVal button As DevExpress.XtraEditors.Controls.EditorButton) As EditorButtonObjectInfoArgs
			Get
				For Each info As EditorButtonObjectInfoArgs In Me
					' Matched by reference, not by equal settings.
					If info.Button Is button Then Return info
				Next
				Return Nothing
			End Get
		End Property

		Public Overridable Sub SetCache(ByVal cache As GraphicsCache)
			For i As Integer = 0 To Count - 1
				Me(i).Cache = cache
			Next
		End Sub

		Public Overridable Sub ResetState()
			For i As Integer = 0 To Count - 1
				Me(i).State = ObjectState.Normal
			Next
		End Sub

		Public Overridable Sub Offset(ByVal x As Integer, ByVal y As Integer)
			For i As Integer = 0 To Count - 1
				Me(i).OffsetContent(x, y)
			Next
		End Sub
	End Class
End Namespace
