' Hosts an UltraSchedulePrintDocument and a single root SchedulePrintControlUIElement. The root
' element is created in the constructor and returned through ControlUIElement. During layout the
' element reaches back through PrintDocument to read the document's style settings and page
' content. The control is hidden from the toolbox, and its constructor is Friend, so only this
' assembly creates it.
Imports System
Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinSchedule.Printing

    <System.ComponentModel.ToolboxItem(False)> _
    Public Class UltraSchedulePrintControl
        Inherits UltraControlBase

        Private document As UltraSchedulePrintDocument
        Private controlElement As SchedulePrintControlUIElement

        '  Constructor
        Friend Sub New(ByVal printDocument As UltraSchedulePrintDocument)
            ' The document is stored before the element is created, because the element reads it
            ' through this control's PrintDocument.
            Me.document = printDocument
            Me.controlElement = New SchedulePrintControlUIElement(Me)
        End Sub


        ' Property that returns the UltraSchedulePrintDocument instance
        Friend ReadOnly Property PrintDocument() As UltraSchedulePrintDocument
            Get
                Return Me.document
            End Get
        End Property

        ' Property that is overridden to return the element created above
        Protected Overrides ReadOnly Property ControlUIElement() As ControlUIElementBase
            Get
                ' Returns the same instance every time, so the root element and the children it
                ' reuses persist across layouts.
                Return Me.controlElement
            End Get
        End Property

    End Class
End Namespace 'Infragistics.Win.UltraWinSchedule.Printing
