' Stand-in part of the control vendor's KeyedSubObjectBase (Infragistics.Shared; the rest is stubs/Infragistics/Shared.vb):
' the key as the IKeyedSubObject a keyed collection hands out, and its reset. Written from the callers in Infragistics.
Namespace Infragistics.Shared

    Partial Public MustInherit Class KeyedSubObjectBase
        Implements IKeyedSubObjectEx

        Private Property IKeyedSubObject_Key() As String Implements IKeyedSubObject.Key
            Get
                Return Me.Key
            End Get
            Set(ByVal value As String)
                Me.Key = value
            End Set
        End Property

        Public Overridable Sub ResetKey()
            Me.Key = Nothing
        End Sub
        Protected Overridable Sub OnAddedToCollection(ByVal collection As KeyedSubObjectsCollectionBase)
        End Sub

        Protected Overridable Sub OnRemovedFromCollection(ByVal collection As KeyedSubObjectsCollectionBase)
        End Sub

        Private Sub IKeyedSubObject_OnRemovedFromCollection(ByVal collection As KeyedSubObjectsCollectionBase) Implements IKeyedSubObject.OnRemovedFromCollection
            Me.OnRemovedFromCollection(collection)
        End Sub
        ''' <summary>The key in lower case, interned: equal keys are the same string.</summary>
        Private ReadOnly Property KeyLowercaseInterned() As String Implements IKeyedSubObjectEx.KeyLowercaseInterned
            Get
                Return String.Intern(Me.Key.ToLowerInvariant())
            End Get
        End Property
    End Class

End Namespace
