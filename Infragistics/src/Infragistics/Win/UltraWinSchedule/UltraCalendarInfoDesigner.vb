' Designer for UltraCalendarInfo that, when defaults are applied, points the appointment and owner
' data bindings at the design surface's root control as their binding context.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Windows.Forms

Namespace Infragistics.Win.UltraWinSchedule
    Public Class UltraCalendarInfoDesigner
        Inherits Infragistics.Shared.UltraComponentDesigner


#Region "OnSetComponentDefaults"

        ' Automatically set the binding context controls for databinding
        Public Overrides Sub OnSetComponentDefaults()
            MyBase.OnSetComponentDefaults()
            Dim dsnr As IDesignerHost = CType(GetService(GetType(IDesignerHost)), IDesignerHost)
            Dim comp As Control = TryCast(dsnr.RootComponent, Control)
            ' The root may not be a Control, for example on a component-only surface; then both
            ' binding context controls are left unchanged.
            If Not comp Is Nothing Then
                Dim cal As UltraCalendarInfo = CType(Me.Component, UltraCalendarInfo)
                cal.DataBindingsForAppointments.BindingContextControl = comp
                cal.DataBindingsForOwners.BindingContextControl = comp
            End If
        End Sub

#End Region ' OnSetComponentDefaults

    End Class
End Namespace
