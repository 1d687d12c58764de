#Region "Imports"

Imports System
Imports System.ComponentModel
Imports Infragistics.Shared
Imports Infragistics.Win.UltraWinSchedule.MonthViewMulti

#End Region ' Imports

Namespace Infragistics.Win.UltraWinSchedule


    ''' <summary>
    ''' Provides data for cancelable events that contain a <see cref="UIElement"/>.
    ''' </summary>
    ''' <seealso cref="UltraMonthViewMultiBase.BeforeEnteredEditMode"/>
    ''' <seealso cref="UltraMonthViewSingleBase.BeforeEnteredEditMode"/>
    Public Class CancelableUIElementEventArgs
        Inherits CancelEventArgs

        ''' <summary>
        ''' Creates a new instance of a <CODE>CancelableUIElementEventArgs</CODE> object.
        ''' </summary>
        ''' <param name="element">The <see cref="UIElement"/> that is related to the event.</param>
        Public Sub New(ByVal element As UIElement)
            ' The element is not checked here, so handlers should allow for UIElement returning
            ' Nothing.
            Me.element = element
        End Sub

        ''' <summary>
        ''' The element that is the subject of the event.
        ''' </summary>
        ''' <value>Returns the <see cref="UIElement"/> that was passed into the constructor.</value>
        Public ReadOnly Property UIElement() As UIElement
            Get
                Return Me.element
            End Get
        End Property

        Private element As UIElement = Nothing
    End Class


#Region "BeforeMonthViewMultiPerformActionEventArgs Class"

    ''' <summary>
    ''' The is the argument of the  BeforeMonthViewMultiPerformAction event of the <see cref="UltraMonthViewMultiBase"/> control.
    ''' </summary>
    ''' <seealso cref="UltraMonthViewMultiBase.PerformAction"/>
    ''' <seealso cref="UltraMonthViewMultiBase.BeforeMonthViewMultiPerformAction"/>
    ''' <seealso cref="AfterMonthViewMultiPerformActionEventArgs"/>
    ''' <seealso cref="MonthViewMultiAction"/>
    Public Class BeforeMonthViewMultiPerformActionEventArgs
        Inherits CancelEventArgs
        ''' <summary>
        ''' Creates an instance of  a <CODE>BeforeMonthViewMultiPerformActionEventArgs</CODE> object.
        ''' </summary>
        ''' <param name="action">Specifies the action to be performed</param>
        Public Sub New(ByVal action As MonthViewMultiAction)
            ' The action is fixed when the args are created. Handlers can cancel it but cannot
            ' substitute another action.
            Me.performedAction = action
        End Sub

        ''' <summary>
        ''' Returns the action being performed.
        ''' </summary>
        Public ReadOnly Property Action() As MonthViewMultiAction
            Get
                Return Me.performedAction
            End Get
        End Property

        ' Member variables
        Private performedAction As MonthViewMultiAction
    End Class

#End Region ' BeforeMonthViewMultiPerformActionEventArgs Class

#Region "AfterMonthViewMultiPerformActionEventArgs Class"
    ''' <summary>
    ''' The is the argument of the  AfterMonthViewMultiPerformAction event of the <see cref="UltraMonthViewMultiBase"/> control.
    ''' </summary>
    ''' <seealso cref="UltraMonthViewMultiBase.PerformAction"/>
    ''' <seealso cref="UltraMonthViewMultiBase.AfterMonthViewMultiPerformAction"/>
    ''' <seealso cref="BeforeMonthViewMultiPerformActionEventArgs"/>
    ''' <seealso cref="MonthViewMultiAction"/>
    Public Class AfterMonthViewMultiPerformActionEventArgs
        Inherits EventArgs
        ''' <summary>
        ''' Creates an instance of  a <see cref="AfterMonthViewMultiPerformActionEventArgs"/> object.
        ''' </summary>
        ''' <param name="action">Specifies the action to be performed</param>
        Public Sub New(ByVal action As MonthViewMultiAction)
            ' These args are not cancelable. They are raised after the action and carry the same
            ' action value.
            Me.performedAction = action
        End Sub

        ''' <summary>
        ''' Returns the action that was performed.
        ''' </summary>
        Public ReadOnly Property Action() As MonthViewMultiAction
            Get
                Return Me.performedAction
            End Get
        End Property

        ' Member variables
        Private performedAction As MonthViewMultiAction
    End Class

#End Region ' AfterMonthViewMultiPerformActionEventArgs Class

End Namespace
