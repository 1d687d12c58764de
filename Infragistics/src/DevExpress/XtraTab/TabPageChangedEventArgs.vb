' Event data that carries the previously selected tab page and the newly selected one.
Imports System

Namespace DevExpress.XtraTab
	Public Class TabPageChangedEventArgs
		Inherits EventArgs
		Public Sub New(ByVal prevPage As XtraTabPage, ByVal page As XtraTabPage)
			Me.prevPageValue = prevPage
			Me.pageValue = page
		End Sub
		Private prevPageValue As XtraTabPage
		Public ReadOnly Property PrevPage() As XtraTabPage
			Get
				Return prevPageValue
			End Get
		End Property
		Private pageValue As XtraTabPage
		Public ReadOnly Property Page() As XtraTabPage
			Get
				Return pageValue
			End Get
		End Property
	End Class
End Namespace
