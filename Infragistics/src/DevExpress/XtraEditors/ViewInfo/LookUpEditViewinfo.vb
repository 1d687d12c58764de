' Holds display state for a lookup editor: after the base refresh it copies the owning editor's
' auto-search text into MatchedString, and after Clear it shows the null text for a null edit
' value. When the owner is not a LookUpEdit, OwnerEdit is Nothing and the search steps are
' skipped.
Namespace DevExpress.XtraEditors.ViewInfo

    Public Class LookUpEditViewInfo
        Inherits PopupBaseEditViewInfo

        Public Sub New(ByVal item As Repository.RepositoryItem)
            MyBase.New(item)
        End Sub

        Public Shadows ReadOnly Property OwnerEdit() As LookUpEdit
            Get
                Return TryCast(MyBase.OwnerEdit, LookUpEdit)
            End Get
        End Property

        ''' <summary>
        ''' True only while owned by a LookUpEdit.
        ''' </summary>
        Public Overrides ReadOnly Property IsInvertIncrementalSearchString() As Boolean
            Get
                Return OwnerEdit IsNot Nothing
            End Get
        End Property

        Protected Overrides Sub UpdateFromEditor()
            MyBase.UpdateFromEditor()
            If OwnerEdit Is Nothing Then Return
            Dim searchText As String = OwnerEdit.AutoSearchText

            ' A disabled item or empty search text leaves nothing matched.
            If Not Item.Enabled OrElse searchText.Length = 0 Then
                Me.MatchedString = String.Empty
                Return
            End If
            Me.MatchedString = searchText

        End Sub

        Public Overrides Sub Clear()
            MyBase.Clear()
            If Item.IsNullValue(EditValue) Then fDisplayText = Item.NullText
        End Sub

        Public Shadows ReadOnly Property Item() As Repository.RepositoryItemLookUpEdit
            Get
                Return TryCast(MyBase.Item, Repository.RepositoryItemLookUpEdit)
            End Get
        End Property
    End Class
End Namespace
