Namespace Infragistics.Win.UltraWinDock

	Partial Class FloatingWindowContainer
		Inherits System.Windows.Forms.Form

		Private components As System.ComponentModel.Container = Nothing

		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing Then
				If Not components Is Nothing Then components.Dispose()
			End If

			Me.UninstallHooks()

			MyBase.Dispose(disposing)
		End Sub

		Private Sub InitializeComponent()
			'NOTE: The following procedure is required by the Windows Form Designer
			'It can be modified using the Windows Form Designer.  
			'Do not modify it using the code editor.
			Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)

			'Used for dragging, so set to None.
			Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None

			'Set the minbox and maxbox to false.
			Me.MaximizeBox = False
			Me.MinimizeBox = False

			'Don't use the control box either.
			Me.ControlBox = False

			Me.Name = "FloatingWindowContainer"

			'Don't show it in the taskbar since we are a child window.
			Me.ShowInTaskbar = False

			Me.Text = ""
		End Sub

	End Class

End Namespace
