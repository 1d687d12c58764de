' Event data for opening a link. It carries an edit value that handlers may replace, and a Handled
' flag that starts False, letting a handler mark the request as dealt with.
Imports System

Namespace DevExpress.XtraEditors.Controls
	Public Class OpenLinkEventArgs
		Inherits EventArgs
		Private editValue_Renamed As Object
		Private handled_Renamed As Boolean = False
		Public Sub New(ByVal editValue As Object)
			Me.editValue_Renamed = editValue
		End Sub
		Public Property EditValue() As Object
			Get
				Return editValue_Renamed
			End Get
			Set
				editValue_Renamed = value
			End Set
		End Property
		Public Property Handled() As Boolean
			Get
				Return handled_Renamed
			End Get
			Set
				handled_Renamed = value
			End Set
		End Property
	End Class
End Namespace
