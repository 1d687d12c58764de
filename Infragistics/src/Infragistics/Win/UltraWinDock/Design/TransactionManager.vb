' Wraps at most one designer transaction at a time, obtained from the IDesignerHost service of the
' supplied provider and tagged with a TransactionType. StartTransaction opens a transaction only
' when neither this object nor the host already has one open. CommitTransaction and
' CancelTransaction close it only when the caller passes the same type it was opened with, so a
' caller working with a different type cannot close it. Every method reports its outcome as a
' Boolean instead of throwing.
#Region "Imports"

Imports System.ComponentModel
Imports System.ComponentModel.Design

#End Region ' Imports

Namespace Infragistics.Win.UltraWinDock.Design
    Friend Class TransactionManager
#Region "Constructor"
        Friend Sub New(ByVal provider As IServiceProvider)
            ' The provider is required because every later host lookup goes through it.
            If provider Is Nothing Then
                Throw New ArgumentNullException("provider", "Invalid provider specified")
            End If

            Me.serviceProvider = provider
        End Sub
#End Region ' Constructor

#Region "Properties"
        Friend ReadOnly Property IsInTransaction() As Boolean
            Get
                Return Me.transaction IsNot Nothing
            End Get
        End Property

        Friend ReadOnly Property IsHostInTransaction() As Boolean
            Get
                ' The host is looked up on each read rather than cached, so a provider without a
                ' designer host simply reports no transaction.
                Dim host As IDesignerHost = TryCast(Me.serviceProvider.GetService(GetType(IDesignerHost)), IDesignerHost)
                If host Is Nothing Then
                    Return False
                End If
                Return host.InTransaction
            End Get
        End Property

        Friend ReadOnly Property TransactionType() As TransactionType
            Get
                Return Me.currentTransactionType
            End Get
        End Property
#End Region ' Properties

#Region "Methods"

#Region "Public Methods Overridden"
#End Region ' Public Methods Overridden

#Region "Public Methods"
        Friend Function StartTransaction(ByVal type As TransactionType, ByVal name As String) As Boolean
            ' Nesting is refused: if one of our transactions or any other transaction on the host
            ' is open, nothing is created and False is returned.
            If Me.IsInTransaction OrElse Me.IsHostInTransaction Then
                Return False
            End If

            Dim host As IDesignerHost = TryCast(Me.serviceProvider.GetService(GetType(IDesignerHost)), IDesignerHost)
            If host Is Nothing Then
                Return False
            End If

            Me.transaction = host.CreateTransaction(name)
            Me.currentTransactionType = type

            Return True
        End Function

        Friend Function CommitTransaction(ByVal type As TransactionType) As Boolean
            If Not Me.IsInTransaction Then
                Return False
            End If

            Debug.Assert(Me.transaction IsNot Nothing, "There is no current transaction")

            ' A mismatched type leaves the transaction open; for example, after
            ' StartTransaction(A), CommitTransaction(B) returns False and A is still pending.
            If type <> Me.currentTransactionType Then
                Return False
            End If

            Me.transaction.Commit()
            ' Resetting both fields returns the manager to the idle state so that a new
            ' transaction can be started.
            Me.currentTransactionType = Infragistics.Win.UltraWinDock.TransactionType.None
            Me.transaction = Nothing

            Return True
        End Function

        Friend Function CancelTransaction(ByVal type As TransactionType) As Boolean
            If Not Me.IsInTransaction Then
                Return False
            End If

            Debug.Assert(Me.transaction IsNot Nothing, "There is no current transaction")

            If type <> Me.currentTransactionType Then
                Return False
            End If

            ' Cancel rolls back the changes made within the transaction, and the state is then
            ' reset the same way as in CommitTransaction.
            Me.transaction.Cancel()
            Me.currentTransactionType = Infragistics.Win.UltraWinDock.TransactionType.None
            Me.transaction = Nothing

            Return True
        End Function
#End Region ' Public Methods

#Region "Protected Methods"
#End Region ' Protected Methods

#Region "Private Methods Overridden"
#End Region ' Private Methods Overridden

#Region "Private Methods"
#End Region ' Private Methods

#End Region ' Methods

#Region "Member Variables"
        ''' <summary>
        ''' Nothing whenever no transaction is open; IsInTransaction is derived from this field.
        ''' </summary>
        Private transaction As DesignerTransaction = Nothing
        Private currentTransactionType As TransactionType = Infragistics.Win.UltraWinDock.TransactionType.None
        Private serviceProvider As IServiceProvider = Nothing
#End Region ' Member Variables

    End Class

End Namespace
