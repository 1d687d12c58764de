' Event data for PropertiesChanged that carries the RepositoryItem whose properties changed; the
' repository re-raises its collection's ItemPropertiesChanged with these arguments.
Option Strict On

Imports System
Imports System.ComponentModel

Namespace DevExpress.XtraEditors.Repository

    Public Class RepositoryItemChangedEventArgs
        Inherits EventArgs

        Private _item As RepositoryItem

        Public Sub New(ByVal item As RepositoryItem)
            _item = item
        End Sub
        Public ReadOnly Property Item() As RepositoryItem
            Get
                Return _item
            End Get
        End Property
    End Class
End Namespace
