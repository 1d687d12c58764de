' Stand-in for the control vendor's DefaultEditorOwnerSettings (Infragistics.Win.UltraWinEditors), which is not in the
' code base: the settings a DefaultEditorOwner gives its editor. Written from the caller in Infragistics' UltraWinGrid folder
' (CustomRowFiltersDialog); only the members used.

Namespace Infragistics.Win.UltraWinEditors

    Public Class DefaultEditorOwnerSettings
        Private _dataType As Type = GetType(String)
        Private _value As Object
        Private _valueList As IValueList

        Public Property DataType() As Type
            Get
                Return Me._dataType
            End Get
            Set(ByVal value As Type)
                Me._dataType = value
            End Set
        End Property

        Public Property Value() As Object
            Get
                Return Me._value
            End Get
            Set(ByVal value As Object)
                Me._value = value
            End Set
        End Property

        Public Property ValueList() As IValueList
            Get
                Return Me._valueList
            End Get
            Set(ByVal value As IValueList)
                Me._valueList = value
            End Set
        End Property
    End Class

End Namespace
