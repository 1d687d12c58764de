' Filters the rows of a lookup list to the records whose display text starts with a typed prefix,
' and maps filtered row positions back to record positions. Setting FilterPrefix triggers a
' rebuild: an empty prefix or a search mode other than AutoFilter drops the filter, a prefix that
' extends the current one narrows the existing matches, and any other prefix rescans all records.
' While no filter exists, RowCount is the data adapter's item count and GetRecordIndex returns its
' argument; CollectionChanged tells listeners that the row set changed.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls

Namespace DevExpress.XtraEditors.ListControls
    Public Class LookUpDataFilter
        Implements ILookUpDataFilter
        ''' <summary>
        ''' Matching RecordIndexInfo entries in record order, or Nothing when unfiltered; an empty
        ''' list is different from Nothing and means zero rows.
        ''' </summary>
        Private fIndexes As Collections.ArrayList
        Private fFilterPrefix As String
        Private fProperties As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit

        Public Sub New(ByVal properties As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit)
            Me.fProperties = properties
            Me.fIndexes = Nothing
            Me.fFilterPrefix = String.Empty
        End Sub
        Private Sub RebuildRecordIndexes(ByVal beginWith As String)
            ' Drops the filter; the event is raised only in AutoFilter mode, so prefix changes in
            ' other modes are silent.
            If Not Properties.SearchMode = SearchMode.AutoFilter OrElse beginWith = String.Empty Then
                Me.fFilterPrefix = String.Empty
                Me.Indexes = Nothing
                If Me.Properties.SearchMode = SearchMode.AutoFilter Then
                    RaiseCollectionChanged()
                End If
                Return
            End If
            ' Case-insensitive matching compares lowercase text, and the lowered prefix is what
            ' gets stored, so FilterPrefix then returns it in lowercase.
            If Not Properties.CaseSensitiveSearch Then beginWith = beginWith.ToLower
            ' Example: going from ab to abc reuses the ab matches; going from abc to ab, or to xy,
            ' rescans every record, because records rejected before may match now.
            If beginWith.StartsWith(FilterPrefix) AndAlso FilterPrefix <> String.Empty Then
                PartialRebuild(beginWith)
            Else
                FullRebuild(beginWith)
            End If
            Me.fFilterPrefix = beginWith
            RaiseCollectionChanged()
        End Sub

        ''' <summary>
        ''' Scans every record, formats its DisplayMember value with the active format, and keeps
        ''' those that start with the prefix; the formatted, possibly lowercased, text is cached for
        ''' PartialRebuild.
        ''' </summary>
        Protected Overridable Sub FullRebuild(ByVal beginning As String)
            If Me.Indexes Is Nothing Then Me.Indexes = New Collections.ArrayList()
            Me.Indexes.Clear()
            For i As Integer = 0 To Properties.DataAdapter.ItemCount - 1
                Dim dv As String = Properties.GetValueDisplayText(Properties.ActiveFormat, Properties.DataAdapter.GetValueAtIndex(Properties.DisplayMember, i))
                If Not Properties.CaseSensitiveSearch Then dv = dv.ToLower
                If dv.StartsWith(beginning) Then Indexes.Add(New RecordIndexInfo(dv, i))
            Next i
        End Sub
        ''' <summary>
        ''' Narrows the cached entries without reading the data, which works because every text
        ''' starting with the longer prefix also starts with the shorter one; a Nothing list yields
        ''' an empty result.
        ''' </summary>
        Protected Overridable Sub PartialRebuild(ByVal beginning As String)
            Dim list As Collections.ArrayList = New Collections.ArrayList
            If Me.Indexes IsNot Nothing Then
                For i As Integer = 0 To Indexes.Count - 1
                    Dim rii As RecordIndexInfo = CType(Indexes(i), RecordIndexInfo)
                    If rii.DisplayText.StartsWith(beginning) Then list.Add(rii)
                Next
            End If
            Me.Indexes = list
        End Sub
        Protected Overridable Sub RaiseCollectionChanged()
            RaiseEvent CollectionChanged(Me, EventArgs.Empty)
        End Sub
        Protected Property Indexes() As Collections.ArrayList
            Get
                Return Me.fIndexes
            End Get
            Set(ByVal Value As Collections.ArrayList)
                Me.fIndexes = Value
            End Set
        End Property
        Protected ReadOnly Property Properties() As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
            Get
                Return Me.fProperties
            End Get
        End Property
        ''' <summary>
        ''' Example: records apple, banana, avocado with prefix a give entries for records 0 and 2,
        ''' so row 1 maps to record 2; an out-of-range row or an unfiltered state returns the row
        ''' index itself.
        ''' </summary>
        Public Overridable Function GetRecordIndex(ByVal rowIndex As Integer) As Integer Implements ILookUpDataFilter.GetRecordIndex
            Dim rez As Integer = rowIndex
            If Me.Indexes IsNot Nothing AndAlso rowIndex > -1 AndAlso rowIndex < Me.Indexes.Count Then
                rez = CType(Me.fIndexes(rowIndex), RecordIndexInfo).RecordIndex
            End If
            Return rez
        End Function
        ' FilterPrefix property
        Public Overridable Property FilterPrefix() As String Implements ILookUpDataFilter.FilterPrefix
            Get
                Return Me.fFilterPrefix
            End Get
            Set(ByVal Value As String)
                ' Nothing counts as empty, and an unchanged value skips both the rebuild and the
                ' event.
                If Value Is Nothing Then Value = String.Empty
                If Me.FilterPrefix = Value Then Return
                Me.RebuildRecordIndexes(Value)
            End Set
        End Property
        ' RowCount property
        Public Overridable ReadOnly Property RowCount() As Integer Implements ILookUpDataFilter.RowCount
            Get
                If Me.Indexes Is Nothing Then Return Properties.DataAdapter.ItemCount
                Return Me.Indexes.Count
            End Get
        End Property
        Public Event CollectionChanged As EventHandler Implements ILookUpDataFilter.CollectionChanged

        ''' <summary>
        ''' Cached comparison text paired with the record position it came from.
        ''' </summary>
        Protected Class RecordIndexInfo
            Public DisplayText As String
            Public RecordIndex As Integer
            Friend Sub New(ByVal displayText As String, ByVal recordIndex As Integer)
                Me.DisplayText = displayText
                Me.RecordIndex = recordIndex
            End Sub
        End Class
    End Class

End Namespace
