' Stand-in for the control vendor's StateEditorButton (Infragistics.Win.UltraWinEditors), not in the code base.
' A button beside an editor that stays pressed or not (a check state per owner context), asking
' BeforeCheckStateChanged first. Written from the callers in Infragistics.
Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinEditors

    Public Class StateEditorButton
        Inherits EditorButton

        Private _checkState As CheckState = CheckState.Unchecked

        Public Event InitializeCheckState As InitializeCheckStateEventHandler
        Public Event BeforeCheckStateChanged As BeforeCheckStateChangedEventHandler
        Public Event AfterCheckStateChanged As EditorButtonEventHandler

        Public Sub New()
        End Sub

        Public Sub New(ByVal key As String)
            MyBase.New(key)
        End Sub

        Public Property CheckState() As CheckState
            Get
                Return Me._checkState
            End Get
            Set(ByVal value As CheckState)
                If value <> Me._checkState Then
                    Me._checkState = value
                    Me.NotifyPropChange(EditorButtonPropertyId.CheckState)
                End If
            End Set
        End Property

        ''' <summary>Lets the owner set the state shown for a context.</summary>
        Friend Sub OnInitializeCheckState(ByVal context As Object)
            Dim e As New InitializeCheckStateEventArgs(Me, context, Me._checkState)
            RaiseEvent InitializeCheckState(Me, e)
            Me._checkState = e.CheckState
        End Sub

        Friend Sub ToggleCheckState(ByVal context As Object)
            Dim e As New BeforeCheckStateChangedEventArgs(Me, context)
            RaiseEvent BeforeCheckStateChanged(Me, e)
            If e.Cancel Then Return
            Me.CheckState = If(Me._checkState = CheckState.Checked, CheckState.Unchecked, CheckState.Checked)
            RaiseEvent AfterCheckStateChanged(Me, New EditorButtonEventArgs(Me, context))
        End Sub

        Public Overrides Function Clone() As Object
            Dim copy As New StateEditorButton(Me.Key)
            copy.InitializeFrom(Me)
            copy._checkState = Me._checkState
            Return copy
        End Function
    End Class

End Namespace
