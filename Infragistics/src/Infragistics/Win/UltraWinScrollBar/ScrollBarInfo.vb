#Region "Imports"

Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports Microsoft.Win32

Imports Infragistics.Win.UltraWinScrollBar.ScrollBarInfo

#End Region

Namespace Infragistics.Win.UltraWinScrollBar
	Partial Public Class ScrollBarInfo
        Inherits Infragistics.Shared.SubObjectBase

#Region "Member Variables"

        ' Default values.
        '
		Friend Const orientationDefault As Orientation = System.Windows.Forms.Orientation.Horizontal
#End Region 'Member Variables

        ' The scroll bar of owningControl, with the default range and steps; appearances is the
        ' collection its look's appearances come from.
        Public Sub New(ByVal owningControl As Control, ByVal orientation As Orientation, ByVal appearances As AppearancesCollection)
            Me._orientation = orientation
            Me._minimum = minimumDefault
            Me._maximum = maximumDefault
            Me.scrollValue = scrollValueDefault
            Me._smallChange = smallChangeDefault
            Me._largeChange = largeChangeDefault
            Me._rightToLeft = rightToLeftDefault
            Me._showsFocus = showFocusDefault
            Me._autoDisable = autoDisableDefault
            Me._autoRepeatDelay = AutoRepeatDelayDefault
            Me._priorityScrolling = PriorityScrollingDefault
            Me._visible = True
            Me._enabled = True
            Me.appearances = appearances
            Me.InitUserPreferenceChanged()
            Me.Activate(owningControl)
        End Sub

        Public Function ShouldSerializeAutoDisable() As Boolean
            Return Me._autoDisable <> autoDisableDefault
        End Function

        ' System metrics such as the arrow sizes may have changed: the thumb is measured again.
        Private Sub OnUserPreferenceChanged(ByVal sender As Object, ByVal e As UserPreferenceChangedEventArgs)
            Me.ScrollThumbVersionChanged()
            Me.NotifyPropChange(ScrollBarPropertyIds.ScrollBarLook)
        End Sub

    End Class
End Namespace
