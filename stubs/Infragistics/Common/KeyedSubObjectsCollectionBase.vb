' Stand-in part of the control vendor's KeyedSubObjectsCollectionBase (Infragistics.Shared; the rest is
' stubs/Infragistics/Shared.vb): whether keys may repeat, and the index of a key. Written from the callers in Infragistics.
Namespace Infragistics.Shared

    Partial Public MustInherit Class KeyedSubObjectsCollectionBase

        Public Overridable ReadOnly Property AllowDuplicateKeys() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overridable Overloads Function IndexOf(ByVal key As String) As Integer
            Dim item As KeyedSubObjectBase = Me.GetItemByKey(key)
            If item Is Nothing Then Return -1
            Return Me.IndexOf(item)
        End Function
        Public Overridable ReadOnly Property AllowEmptyKeys() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>Throws when key may not be given to an item of the collection: empty when empty keys are not allowed, or already used when keys may not repeat.</summary>
        Protected Sub ValidateKey(ByVal key As String)
            Me.ValidateKey(key, Nothing)
        End Sub

        ''' <summary>As ValidateKey(key), with ignoreObject (the item taking the key) not counted as a holder of it.</summary>
        Protected Sub ValidateKey(ByVal key As String, ByVal ignoreObject As IKeyedSubObject)
            If key Is Nothing OrElse key.Length = 0 Then
                If Not Me.AllowEmptyKeys Then Throw New ArgumentException("An empty key is not allowed in this collection.")
                Return
            End If
            If Me.AllowDuplicateKeys Then Return
            Dim existing As KeyedSubObjectBase = Me.GetItemByKey(key)
            If existing IsNot Nothing AndAlso existing IsNot ignoreObject Then
                Throw New ArgumentException("Key already exists in the collection: " & key)
            End If
        End Sub
    End Class

End Namespace
