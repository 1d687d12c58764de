' Defines event argument classes for the calculator. The first is a cancelable holder for a
' calculator button. Next come cancelable arguments with the current value and an operation, then
' a subclass that adds a previous value. After that are cancelable arguments describing a failed
' default calculation, and last a plain holder for a button. Values are kept as strings, and the
' Decimal properties convert on each read and write against the same backing fields. Handlers can
' therefore replace an operand in either form.
Imports Infragistics.Win.UltraWinEditors.UltraWinCalc
Imports Infragistics.Win


Namespace Infragistics.Win.UltraWinEditors.UltraWinCalc

    ''' <summary>
    ''' Cancel comes from CancelEventArgs and starts as False, and a handler may also replace the
    ''' button.
    ''' </summary>
    Public Class OnBeforeButtonClickedEventArgs
        Inherits System.ComponentModel.CancelEventArgs

        Private m_button As CalculatorButton


        Public Sub New(ByVal button As CalculatorButton)
            MyBase.New()
            Me.m_button = button
        End Sub

        Public Property Button() As CalculatorButton
            Get
                Return (Me.m_button)
            End Get

            Set(ByVal value As CalculatorButton)
                Me.m_button = value
            End Set
        End Property


    End Class

    Public Class OnCalculateImmediateEventArgs
        Inherits System.ComponentModel.CancelEventArgs

        Private m_currentValue As String
        Private m_operation As String


        Public Sub New(ByVal currentValue As String, ByVal operation As String)
            MyBase.New()
            Me.m_currentValue = currentValue
            Me.m_operation = operation
        End Sub

        Public Property CurrentValue() As String
            Get
                Return (Me.m_currentValue)
            End Get

            Set(ByVal value As String)
                Me.m_currentValue = value
            End Set
        End Property


        Public Property CurrentValueDecimal() As Decimal
            Get
                Try
                    ' Decimal.Parse uses the current culture, so "1,5" gives 1.5 where the comma
                    ' is the decimal mark but 15 under en-US, where it is a group separator.
                    Dim d As Decimal = Decimal.Parse(m_currentValue)
                    Return d
                Catch
                    ' Any parse failure, including a Nothing or non-numeric string, becomes a
                    ' plain Exception with a localized message, and the original exception is not
                    ' attached.
                    Throw New System.Exception(SR.GetString(("LE_V2_Exception_11")))
                End Try
            End Get

            Set(ByVal Value As Decimal)
                ' ToString also uses the current culture, and Decimal keeps its scale, so setting
                ' 2.50D stores "2.50".
                m_currentValue = Value.ToString
            End Set
        End Property

        Public Property Operation() As String
            Get
                Return (Me.m_operation)
            End Get

            Set(ByVal value As String)
                Me.m_operation = value
            End Set
        End Property


    End Class


    Public Class OnCalculatePendingEventArgs
        Inherits OnCalculateImmediateEventArgs
        Private m_previousValue As String


        ''' <summary>
        ''' The previous value is kept here while the current value and operation go to the base
        ''' class; the parameter order differs from the base constructor.
        ''' </summary>
        Public Sub New(ByVal currentValue As String, ByVal previousValue As String, ByVal operation As String)
            MyBase.New(currentValue, operation)
            Me.m_previousValue = previousValue

        End Sub


        Public Property PreviousValue() As String
            Get
                Return (Me.m_previousValue)
            End Get

            Set(ByVal value As String)
                Me.m_previousValue = value
            End Set
        End Property


        Public Property PreviousValueDecimal() As Decimal
            Get
                Try
                    ' This is parsed like CurrentValueDecimal, with the same culture rules and the
                    ' same exception on failure.
                    Dim d As Decimal = Decimal.Parse(m_previousValue)
                    Return d
                Catch
                    Throw New System.Exception(SR.GetString(("LE_V2_Exception_11")))
                End Try
            End Get

            Set(ByVal Value As Decimal)
                m_previousValue = Value.ToString
            End Set
        End Property

    End Class

    Public Class OnDefaultCalculationFailEventArgs
        Inherits System.ComponentModel.CancelEventArgs

        ''' <summary>
        ''' These defaults never survive construction, because the only constructor overwrites all
        ''' three fields with whatever is passed, Nothing included.
        ''' </summary>
        Private m_errMsg As String = ""
        Private m_values() As String = Nothing
        Private m_operation As String = ""


        Public Sub New(ByVal errMsg As String, ByVal values() As String, ByVal operation As String)
            MyBase.New()
            Me.m_errMsg = errMsg
            ' The array reference is stored as given, so element changes made through Values are
            ' seen by whoever built the array.
            Me.m_values = values
            Me.m_operation = operation
        End Sub

        Public Property ErrMsg() As String
            Get
                Return (Me.m_errMsg)
            End Get

            Set(ByVal value As String)
                Me.m_errMsg = value
            End Set
        End Property


        Public Property Values() As String()
            Get
                Return (Me.m_values)
            End Get

            Set(ByVal value As String())
                Me.m_values = value
            End Set
        End Property

        Public Property Operation() As String
            Get
                Return (Me.m_operation)
            End Get

            Set(ByVal value As String)
                Me.m_operation = value
            End Set
        End Property


    End Class

    Public Class CalculatorButtonEventArgs
        Inherits System.EventArgs

        Private m_button As CalculatorButton

        ''' <summary>
        ''' This class derives from EventArgs and exposes Button read-only, so handlers can observe
        ''' the button but cannot cancel or swap it.
        ''' </summary>
        Public Sub New(ByVal button As CalculatorButton)
            Me.m_button = button
        End Sub

        Public ReadOnly Property Button() As CalculatorButton
            Get
                Return Me.m_button
            End Get
        End Property

    End Class


End Namespace
