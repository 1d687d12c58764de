' Obsolete alias of ProgressBarControl, hidden from the toolbox. It adds no behavior and only
' forwards construction to the base control.
Imports DevExpress.XtraEditors.Repository
Imports System.Security.Permissions
Imports System.Runtime.InteropServices
Imports System.ComponentModel

Imports System.Drawing

Namespace DevExpress.XtraEditors
	''' <summary>
	''' Obsolete. For backward compatibility only
	''' </summary>
	<ToolboxItem(False), Obsolete("You should use the 'ProgressBarControl' control instead of 'ProgressBar'")> _
	Public Class ProgressBar
		Inherits ProgressBarControl
		#Region "ctor & base methods"
		Public Sub New()
			MyBase.New()
		End Sub
		#End Region
	End Class
End Namespace
