' Hosts an UltraToolbar floating in its own window on top of FloatingToolbarWindowBase, reports
' full trust to that base, and sends Alt+F4 to the owning form instead of letting it reach this
' window.
Imports System.Drawing
Imports System.Windows.Forms

Namespace Infragistics.Win.UltraWinToolbars

    ''' <summary>
    ''' A <see cref="FloatingToolbarWindowBase"/> derived class hosting an <see cref="UltraToolbar"/> whose <see cref="FloatingSettings.Style"/> is set to <b>Floating</b>.
    ''' </summary>
    Public NotInheritable Class FloatingToolbarWindow
        Inherits FloatingToolbarWindowBase

        Private Const WM_MOUSEACTIVATE As Integer = 33
        Private Const MA_NOACTIVATE As Integer = 3
        Private Const MA_NOACTIVATEANDEAT As Integer = 4

        Friend Sub New(ByVal toolbar As UltraToolbar)
            MyBase.New(toolbar)

        End Sub
	#Region "Base Overrides"

        Protected Overrides ReadOnly Property IsFullTrust() As Boolean
            Get
                Return True
            End Get
        End Property


        Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
            ' Alt+F4 closes the owner, not the floating window. True is returned even when there
            ' is no owner, so the base never sees the key.
            If keyData = (System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.F4) Then
                If Not Owner Is Nothing Then NativeWindowMethods.CloseForm(Owner)
                Return True
            End If

            Return MyBase.ProcessDialogKey(keyData)
        End Function


	#End Region 'Base Overrides

    End Class

End Namespace
