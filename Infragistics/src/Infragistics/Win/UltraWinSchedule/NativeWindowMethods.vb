Imports System
Imports System.Runtime.InteropServices
Imports System.Security
Imports System.Windows.Forms


Namespace Infragistics.Win.UltraWinSchedule
<ComVisible(False), SuppressUnmanagedCodeSecurityAttribute()> _
Friend class NativeWindowMethods


	#Region "MessageBeep"

	''' <summary>
	''' Plays a waveform sound. The waveform sound for each sound type is 
	''' identified by an entry in the registry. 
	''' </summary>
	<DllImport("user32", EntryPoint:="MessageBeep", ExactSpelling:=True, CharSet:=CharSet.Auto)> _
	Private Shared Function MessageBeep(ByVal type As Integer) As Boolean
	End Function

	''' <summary>
	''' This is shared by the whole process, so after one failure no further beep is attempted.
	''' </summary>
	Private Shared MessageBeepSupported As Boolean = True

	''' <summary>
	''' Plays the default waveform sound. The sound is identified by an entry 
	''' in the registry.
	''' </summary>
	Friend Shared Sub Beep()

		If Not NativeWindowMethods.MessageBeepSupported Then
			Return
		End If


		Try
			NativeWindowMethods.MessageBeep(-1)
        Catch

            ' Any exception, not just a missing entry point, turns the beep off from then on.
            NativeWindowMethods.MessageBeepSupported = False
        End Try


	End Sub

	#End Region  'MessageBeep

End Class
End Namespace
