' Stand-in for the control vendor's TimeZoneEditor (Infragistics.Win), which is not in the code base.
' A combo editor whose list is the machine's time zones (data value: the TimeZoneInfo; text: its display name).
' Written from the callers in Infragistics.
Namespace Infragistics.Win

    Public Class TimeZoneEditor
        Inherits EditorWithCombo

        Private _list As ValueList

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal defaultOwner As EmbeddableEditorOwnerBase)
            MyBase.New(defaultOwner)
        End Sub

        Public ReadOnly Property InternalValueList() As ValueList
            Get
                If Me._list Is Nothing Then
                    Me._list = New ValueList()
                    Me.RefreshList()
                End If
                Return Me._list
            End Get
        End Property

        Public ReadOnly Property ValueList() As IValueList
            Get
                Return Me.InternalValueList
            End Get
        End Property

        ''' <summary>Reads the machine's time zones again.</summary>
        Public Sub RefreshList()
            If Me._list Is Nothing Then
                Dim unused As ValueList = Me.InternalValueList
                Return
            End If
            Me._list.ValueListItems.Clear()
            For Each zone As TimeZoneInfo In TimeZoneInfo.GetSystemTimeZones()
                Me._list.ValueListItems.Add(zone, zone.DisplayName)
            Next
        End Sub

        ''' <summary>The time zone of the list with that standard name, or Nothing.</summary>
        Public Function FindByStandardName(ByVal standardName As String) As TimeZoneInfo
            For Each item As ValueListItem In Me.InternalValueList.ValueListItems
                Dim zone As TimeZoneInfo = TryCast(item.DataValue, TimeZoneInfo)
                If zone IsNot Nothing AndAlso zone.StandardName = standardName Then Return zone
            Next
            Return Nothing
        End Function

        Protected Overrides Sub InitializeFrom(ByVal source As EmbeddableEditorBase)
            Me._list = Nothing
            MyBase.InitializeFrom(source)
        End Sub
    End Class

End Namespace
