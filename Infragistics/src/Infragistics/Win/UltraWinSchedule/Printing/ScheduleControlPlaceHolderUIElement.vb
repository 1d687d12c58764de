' Stands in the print control's element tree for a schedule control, without drawing anything of
' its own. ScheduleControl goes from the element's Control, cast to UltraSchedulePrintControl, to
' that control's print document, and asks the document for the control that matches the stored
' placeholder type. The placeholder type is set in the constructor and can be replaced internally
' later.
Imports System
Imports System.Drawing

Namespace Infragistics.Win.UltraWinSchedule.Printing

    Public Class ScheduleControlPlaceHolderUIElement
        Inherits UIElement

        Private _placeHolderType As SchedulePlaceHolderType

        Friend Sub New(ByVal parent As UIElement, ByVal placeHolderType As SchedulePlaceHolderType)
            MyBase.New(parent)
            Me._placeHolderType = placeHolderType
        End Sub

#Region "Properties"

        Private ReadOnly Property PrintControl() As UltraSchedulePrintControl
            Get
                Return TryCast(Me.Control, UltraSchedulePrintControl)
            End Get
        End Property

        Private ReadOnly Property PrintDocument() As UltraSchedulePrintDocument
            Get
                Return Me.PrintControl.PrintDocument
            End Get
        End Property

        Public ReadOnly Property ScheduleControl() As UltraScheduleControlBase
            Get
                ' Not cached, so the result follows any change to PlaceHolderType and whatever the
                ' document returns for it at the time of the call.
                Return Me.PrintDocument.GetPlaceHolderControl(Me._placeHolderType)
            End Get
        End Property

        Friend Property PlaceHolderType() As SchedulePlaceHolderType
            Get
                Return Me._placeHolderType
            End Get
            Set(ByVal Value As SchedulePlaceHolderType)
                Me._placeHolderType = Value
            End Set
        End Property

#End Region ' Properties

#Region "Overrides"

        ''' <summary>
        ''' Returning False reports that this element paints nothing itself.
        ''' </summary>
        Public Overrides ReadOnly Property IsElementDrawn() As Boolean
            Get
                Return False
            End Get
        End Property

#End Region ' Overrides

    End Class 'ScheduleControlPlaceHolderUIElement

End Namespace
