' Event arguments for the multi-month view. They cover a cancelable day tooltip whose text a
' handler may replace, a cancelable month scroll whose target month a handler may change, and the
' arguments before and after the month popup. Constructors reject a null owning control or a null
' clicked month. The Day for a tooltip is fetched only when first read.
#Region "Imports"

Imports Infragistics.Shared
Imports System.ComponentModel
Imports System.Windows.Forms


#End Region ' Imports

Namespace Infragistics.Win.UltraWinSchedule

#Region "Event Argument Classes"

    ''' <summary>
    ''' A handler can cancel the tooltip or replace its text through ToolTip. The owning control is
    ''' required because it supplies the calendar info that Day looks up.
    ''' </summary>
    Public Class DayToolTipEventArgs
        Inherits CancelEventArgs

        Public Sub New(ByVal [date] As DateTime, ByVal message As String, ByVal owningControl As UltraMonthViewMultiBase)
            If Nothing Is owningControl Then Throw New ArgumentNullException()

            Me.dateValue = [date]
            Me.toolTipText = message
            Me.monthViewMulti = owningControl
        End Sub

        Public Property ToolTip() As String
            Get
                Return Me.toolTipText
            End Get
            Set(ByVal Value As String)
                Me.toolTipText = Value
            End Set
        End Property

        Public ReadOnly Property [Date]() As DateTime
            Get
                Return Me.dateValue
            End Get
        End Property

        ''' <summary>
        ''' On first read it looks up the day through the control's CalendarInfo.GetDay with True as
        ''' the second argument, then caches the result. Handlers that never read Day therefore
        ''' trigger no lookup.
        ''' </summary>
        Public ReadOnly Property Day() As Day
            Get
                If Nothing Is Me.dayValue Then
                    Me.dayValue = Me.monthViewMulti.CalendarInfo.GetDay(Me.dateValue, True)
                End If

                Return Me.dayValue
            End Get
        End Property

        Private toolTipText As String = String.Empty
        Private dateValue As DateTime = DateTime.Today
        Private monthViewMulti As UltraMonthViewMultiBase = Nothing
        Private dayValue As Day = Nothing
    End Class

    ''' <summary>
    ''' The constructor accepts Nothing, but the setter rejects it, so a handler can redirect the
    ''' scroll to another month but cannot clear the target.
    ''' </summary>
    Public Class BeforeMonthScrollEventArgs
        Inherits CancelEventArgs

        Public Sub New(ByVal newFirstMonth As Month)
            Me.firstMonth = newFirstMonth
        End Sub

        Public Property NewFirstMonth() As Month
            Get
                Return Me.firstMonth
            End Get
            Set(ByVal Value As Month)
                If Nothing Is Value Then Throw New ArgumentNullException

                Me.firstMonth = Value
            End Set
        End Property

        Private firstMonth As Month = Nothing
    End Class

    Public Class BeforeDisplayMonthPopupEventArgs
        Inherits CancelEventArgs

        Public Sub New(ByVal monthClickedOn As Month)
            If Nothing Is monthClickedOn Then Throw New ArgumentNullException

            Me.clickedMonth = monthClickedOn
        End Sub

        Public ReadOnly Property Month() As Month
            Get
                Return Me.clickedMonth
            End Get
        End Property

        Private clickedMonth As Month = Nothing
    End Class

    Public Class AfterDisplayMonthPopupEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' Only the clicked month is required. The month being scrolled to may be Nothing.
        ''' </summary>
        Public Sub New(ByVal monthClickedOn As Month, ByVal monthScrollingTo As Month)
            If Nothing Is monthClickedOn Then Throw New ArgumentNullException

            Me.monthClickedUpon = monthClickedOn
            Me.monthToScrollTo = monthScrollingTo
        End Sub

        Public ReadOnly Property Month() As Month
            Get
                Return Me.monthClickedUpon
            End Get
        End Property

        Public ReadOnly Property MonthScrollingTo() As Month
            Get
                Return Me.monthToScrollTo
            End Get
        End Property


        Private monthClickedUpon As Month = Nothing
        Private monthToScrollTo As Month = Nothing
    End Class


#End Region ' Event Argument Classes

End Namespace
