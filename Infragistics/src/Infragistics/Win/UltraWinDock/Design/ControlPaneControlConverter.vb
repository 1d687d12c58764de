' Type converter that limits which controls a designer offers for a dockable control pane's
' control. IsValueAllowed filters the candidates the base reference converter finds, and
' GetStandardValues rebuilds the base list without its Nothing entries.
Imports System.ComponentModel
Imports System.Windows.Forms

Namespace Infragistics.Win.UltraWinDock.Design

    ''' <summary>
    ''' Restricts the controls that may be assigned to a DockableControlPane.
    ''' </summary>
    Public Class ControlPaneControlConverter : Inherits ReferenceConverter

        Public Sub New(ByVal type As Type)
            MyBase.New(type)
        End Sub

        ''' <summary>
        ''' Rejects non-controls, docking infrastructure, forms and calls without a pane context.
        ''' The pane's current control is accepted before the manager checks, then controls already
        ''' used by the manager's panes and Fill-docked controls are refused.
        ''' </summary>
        Protected Overrides Function IsValueAllowed(ByVal context As ITypeDescriptorContext, ByVal value As Object) As Boolean
            If value Is Nothing Then
                Return False
            End If

            Dim valueControl As Control = TryCast(value, Control)

            If valueControl Is Nothing Then
                Return False
            End If

            If TypeOf value Is IDockingArea OrElse TypeOf value Is DockControlBase OrElse TypeOf value Is Form Then
                Return False
            End If

            If context Is Nothing Then
                Return False
            End If

            Dim pane As DockableControlPane = TryCast(context.Instance, DockableControlPane)

            If pane Is Nothing Then
                Return False
            End If

            If pane.Control Is value Then
                Return True
            End If

            If pane.Manager Is Nothing Then
                Return False
            End If

            If pane.Manager.ControlPanes.Contains(valueControl) Then
                Return False
            End If

            If valueControl.Dock = DockStyle.Fill Then
                Return False
            End If

            Return True
        End Function

        Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As StandardValuesCollection
            Dim baseValues As StandardValuesCollection = MyBase.GetStandardValues(context)
            ' Nothing entries are skipped into an array of Count - 1 slots. For example, a
            ' five-entry base list holding one Nothing yields four controls.
            Dim values(baseValues.Count - 2) As Object
            Dim index As Integer = 0

            For Each item As Object In baseValues
                If item IsNot Nothing Then
                    values(index) = item
                    index += 1
                End If
            Next

            Return New StandardValuesCollection(values)
        End Function
    End Class

End Namespace
