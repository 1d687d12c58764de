' Design-time value editor for progress bar values that reuses the track bar editor. It turns off
' the painted preview and limits the track bar to the edited object's own minimum and maximum.
Imports Infragistics.Win.Design
Imports System.Drawing.Design
Imports System.ComponentModel
Imports Infragistics.Win.UltraWinProgressBar
Imports System.Windows.Forms


Namespace Infragistics.Win.UltraWinProgressBar

#Region "ProgressBarValueTypeEditor"

    <System.Runtime.InteropServices.ComVisible(False)> Public Class ProgressBarValueTypeEditor
        Inherits Infragistics.Win.Design.TrackBarEditor


#Region "Methods"

#Region "Overrides"

        Protected Overrides ReadOnly Property PaintPreviewSupported() As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Overrides Sub InitializeTrackBar(ByVal trackBar As TrackBar)
            MyBase.InitializeTrackBar(trackBar)

            Dim info As IProgressBarInfo

            ' When there is no editing context, or the edited instance does not implement
            ' IProgressBarInfo, the track bar keeps whatever range the base editor gave it.
            If Me.Context Is Nothing Then
                Return
            End If

            info = TryCast(Me.Context.Instance, IProgressBarInfo)

            If info Is Nothing Then
                Return
            End If

            ' For example, Minimum 0 and Maximum 100 let the slider pick only values from 0
            ' through 100.
            trackBar.SetRange(info.Minimum, info.Maximum)
        End Sub

#End Region ' Overrides


#End Region ' Methods

    End Class

#End Region


End Namespace
