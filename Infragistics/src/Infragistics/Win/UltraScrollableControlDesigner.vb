' Extends the standard scrollable-control designer with two design-time verbs, an About box and a
' custom property page dialog. Verbs appends them once to the base collection and remembers that
' it did, so repeated reads do not duplicate them. Both verb handlers act on TargetControl rather
' than on the designed control directly, so a derived designer can point the verbs at another
' control by overriding that one property.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Windows.Forms.Design

Namespace Infragistics.Win

    ''' <summary>
    ''' Base designer for scrollable controls that adds the about and custom property page verbs.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)>
    Public Class UltraScrollableControlDesigner
        Inherits ScrollableControlDesigner

        ''' <summary>
        ''' Set after the custom verbs are appended so later reads of Verbs return the same
        ''' collection without adding them again.
        ''' </summary>
        Private customVerbsAdded As Boolean = False

        ''' <summary>
        ''' Creates a new instance of the <see cref="UltraScrollableControlDesigner"/>
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Releases the resources used by the designer.
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            MyBase.Dispose(disposing)
        End Sub

        ''' <summary>
        ''' Initializes the designer with the specified component.
        ''' </summary>
        Public Overrides Sub Initialize(ByVal component As IComponent)
            MyBase.Initialize(component)
        End Sub

        ''' <summary>
        ''' Designer Verbs.
        ''' </summary>
        Public Overrides ReadOnly Property Verbs() As DesignerVerbCollection
            Get
                Dim verbCollection As DesignerVerbCollection = MyBase.Verbs

                ' A Nothing collection is passed through unchanged and the flag stays False, so
                ' the verbs are added on the first read that gets a real collection.
                If Not Me.customVerbsAdded AndAlso verbCollection IsNot Nothing Then
                    ' The About verb is offered only when the target implements the
                    ' licensed-component interface, because ShowAboutBox needs that interface to
                    ' build its dialog.
                    If TypeOf TargetControl Is Infragistics.Shared.IUltraLicensedComponent Then
                        verbCollection.Add(New DesignerVerb(SR.GetString("UltraControlDesignerVerbAbout"), AddressOf ShowAboutBox))
                    End If

                    verbCollection.Add(New DesignerVerb(SR.GetString("UltraControlDesignerVerbCustomPropertyPage"), AddressOf ShowCustomPropertiesDialog))
                    Me.customVerbsAdded = True
                End If

                Return verbCollection
            End Get
        End Property

        ''' <summary>
        ''' Returns the control the designer verbs act on.
        ''' </summary>
        Public Overridable ReadOnly Property TargetControl() As Control
            Get
                ' Overridable so a derived designer can redirect both verbs to another control,
                ' for example the control that owns the designed one.
                Return Me.Control
            End Get
        End Property

        Private Sub ShowAboutBox(ByVal sender As Object, ByVal e As EventArgs)
            ' TryCast gives Nothing when the target lacks the interface or is Nothing, and then no
            ' dialog is shown.
            Dim licensedComponent As Infragistics.Shared.IUltraLicensedComponent = TryCast(TargetControl, Infragistics.Shared.IUltraLicensedComponent)

            If licensedComponent IsNot Nothing Then
                Dim aboutBox As New Infragistics.Shared.AboutDialog(licensedComponent)
                aboutBox.ShowDialog()
                aboutBox.Dispose()
            End If
        End Sub

        Private Sub ShowCustomPropertiesDialog(ByVal sender As Object, ByVal e As EventArgs)
            If Me.Control Is Nothing Then
                Return
            End If

            Using dialog As New Infragistics.Shared.UltraPropertyPageDialog(TargetControl)
            ' When the host offers IUIService, the dialog is shown through it so the host can
            ' parent it. Otherwise it is shown modally on its own.
            Dim uiService As IUIService = TryCast(Me.GetService(GetType(IUIService)), IUIService)

            If uiService IsNot Nothing Then
                uiService.ShowDialog(dialog)
                ' Leaving here still disposes the dialog, because Return inside a Using block runs
                ' the Using cleanup.
                Return
            End If

            dialog.ShowDialog()
            End Using
        End Sub

    End Class
End Namespace
