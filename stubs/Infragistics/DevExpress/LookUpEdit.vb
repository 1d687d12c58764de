' Stand-in for the other vendor's lookup editor core (DevExpress.XtraEditors: LookUpEdit and its repository item;
' the search mode, the not-in-list value event handler and the data filter interface the lookup list reads rows
' through). Written from Infragistics' LookUpDataFilter, LookUpListDataAdapter and LookUpEditViewinfo: the editor shows
' the display text of records read from its data source, and its list is filtered by the typed prefix.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.ListControls
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraEditors.Controls

    ''' <summary>How typing searches a lookup list: only in the popup, completing the text, or filtering the list.</summary>
    Public Enum SearchMode
        OnlyInPopup = 0
        AutoComplete = 1
        AutoFilter = 2
    End Enum

    Public Delegate Sub GetNotInListValueEventHandler(ByVal sender As Object, ByVal e As GetNotInListValueEventArgs)

End Namespace

Namespace DevExpress.XtraEditors.ListControls

    ''' <summary>The rows a lookup list shows, mapped to the records of its data.</summary>
    Public Interface ILookUpDataFilter
        Function GetRecordIndex(ByVal rowIndex As Integer) As Integer
        Property FilterPrefix() As String
        ReadOnly Property RowCount() As Integer
        Event CollectionChanged As EventHandler
    End Interface

End Namespace

Namespace DevExpress.XtraEditors.Repository

    ''' <summary>A lookup editor's settings: its data, the field it shows and how typing searches it.</summary>
    Public Class RepositoryItemLookUpEdit
        Inherits RepositoryItemPopupBase
        Private _dataAdapter As LookUpListDataAdapter
        Private _displayMember As String = String.Empty
        Private _searchMode As SearchMode = SearchMode.AutoComplete
        Private _caseSensitiveSearch As Boolean
        Private _showLines As Boolean = True

        Public Event GetNotInListValue As GetNotInListValueEventHandler

        Public Sub New()
            _dataAdapter = New LookUpListDataAdapter(Me)
        End Sub

        Public Overrides ReadOnly Property EditorTypeName() As String
            Get
                Return "LookUpEdit"
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property DataAdapter() As LookUpListDataAdapter
            Get
                Return _dataAdapter
            End Get
        End Property

        Public Property DataSource() As Object
            Get
                Return _dataAdapter.DataSource
            End Get
            Set(ByVal value As Object)
                _dataAdapter.DataSource = value
                OnPropertiesChanged()
            End Set
        End Property

        Public Property DisplayMember() As String
            Get
                Return _displayMember
            End Get
            Set(ByVal value As String)
                _displayMember = If(value, String.Empty)
                OnPropertiesChanged()
            End Set
        End Property

        Public Property SearchMode() As SearchMode
            Get
                Return _searchMode
            End Get
            Set(ByVal value As SearchMode)
                _searchMode = value
            End Set
        End Property

        ''' <summary>Whether the popup list draws lines between its columns.</summary>
        Public Property ShowLines() As Boolean
            Get
                Return _showLines
            End Get
            Set(ByVal value As Boolean)
                _showLines = value
            End Set
        End Property

        Public Property CaseSensitiveSearch() As Boolean
            Get
                Return _caseSensitiveSearch
            End Get
            Set(ByVal value As Boolean)
                _caseSensitiveSearch = value
            End Set
        End Property

        ''' <summary>The format display texts are made with.</summary>
        <Browsable(False)> _
        Public ReadOnly Property ActiveFormat() As FormatInfo
            Get
                Return DisplayFormat
            End Get
        End Property

        Public Function GetValueDisplayText(ByVal format As FormatInfo, ByVal value As Object) As String
            Return GetDisplayText(format, value)
        End Function

        Protected Friend ReadOnly Property CanRaiseGetNotInListValue() As Boolean
            Get
                Return GetNotInListValueEvent IsNot Nothing
            End Get
        End Property

        Protected Friend Sub RaiseGetNotInListValue(ByVal e As GetNotInListValueEventArgs)
            RaiseEvent GetNotInListValue(Me, e)
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraEditors

    ''' <summary>An editor that picks its value from the records of a data source, shown by their display field.</summary>
    Public Class LookUpEdit
        Inherits PopupBaseEdit
        Private _autoSearchText As String = String.Empty

        Public Overrides ReadOnly Property EditorTypeName() As String
            Get
                Return "LookUpEdit"
            End Get
        End Property

        Public Shadows ReadOnly Property Properties() As RepositoryItemLookUpEdit
            Get
                Return TryCast(MyBase.Properties, RepositoryItemLookUpEdit)
            End Get
        End Property

        Protected Overrides Function CreatePopupForm() As DevExpress.XtraEditors.Popup.PopupBaseForm
            Return New DevExpress.XtraEditors.Popup.PopupLookUpEditForm(Me)
        End Function

        ''' <summary>The text typed so far for the incremental search.</summary>
        <Browsable(False)> _
        Public Property AutoSearchText() As String
            Get
                Return _autoSearchText
            End Get
            Set(ByVal value As String)
                _autoSearchText = If(value, String.Empty)
                LayoutChanged()
            End Set
        End Property
    End Class

End Namespace
