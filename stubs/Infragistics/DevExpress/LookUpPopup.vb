' Stand-in for the other vendor's lookup popup core (DevExpress.XtraEditors.Popup: the lookup popup form, its
' view info and hit types; DevExpress.Utils.Drawing: column header args and their painter). Written from
' Infragistics' EformMemoExEdit.vb (PopupLookUpFormPainter, LookUpColumnHeaderObjectInfoArgs, LookUpRowInfo,
' LookUpPopupHitTest): the popup shows a header over the display column and a row a record below it.
Imports System.Collections
Imports System.Drawing
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.Utils.Drawing

    ''' <summary>A column header to draw.</summary>
    Public Class HeaderObjectInfoArgs
        Inherits StyleObjectInfoArgs

        Public Sub New()
        End Sub
    End Class

    ''' <summary>Draws a column header as a raised control-coloured cell.</summary>
    Public Class HeaderObjectPainter
        Inherits ObjectPainter

        Public Overrides Sub DrawObject(ByVal e As ObjectInfoArgs)
            If e.Graphics Is Nothing OrElse e.Bounds.IsEmpty Then Return
            e.Graphics.FillRectangle(SystemBrushes.Control, e.Bounds)
            e.Graphics.DrawRectangle(SystemPens.ControlDark, e.Bounds.X, e.Bounds.Y, e.Bounds.Width - 1, e.Bounds.Height - 1)
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Popup

    ''' <summary>What a point of the lookup popup lies on.</summary>
    Public Enum LookUpPopupHitType
        Unknown = 0
        Header = 1
        Row = 2
        SizeBar = 3
    End Enum

    ''' <summary>A lookup editor's popup: the records of its data under a header.</summary>
    Public Class PopupLookUpEditForm
        Inherits PopupBaseSizeableForm

        Public Sub New(ByVal ownerEdit As LookUpEdit)
            MyBase.New(ownerEdit)
        End Sub

        Public Shadows ReadOnly Property Properties() As RepositoryItemLookUpEdit
            Get
                Return TryCast(MyBase.Properties, RepositoryItemLookUpEdit)
            End Get
        End Property

        Protected Overrides Function CreateViewInfo() As PopupBaseFormViewInfo
            Return New PopupLookUpEditFormViewInfo(Me)
        End Function

        Protected Overrides Function CreatePainter() As PopupBaseFormPainter
            Return New PopupLookUpFormPainter()
        End Function
    End Class

    ''' <summary>The lookup popup's layout: a header for the display column, then a row a record.</summary>
    Public Class PopupLookUpEditFormViewInfo
        Inherits PopupBaseSizeableFormViewInfo
        Private _headers As New ArrayList()
        Private _rows As New ArrayList()
        Private _headerPainter As New HeaderObjectPainter()
        Private _gridStyle As New ViewStyle("Grid")
        Private _cellFormat As New StringFormat(StringFormatFlags.NoWrap)
        Private _headerRect, _gridRect As Rectangle
        Private _selectedIndex As Integer = -1

        Public Sub New(ByVal form As PopupBaseForm)
            MyBase.New(form)
            _gridStyle.BackColor = SystemColors.Window
            _gridStyle.ForeColor = SystemColors.WindowText
            _gridStyle.Font = Control.DefaultFont
        End Sub

        Public Shadows ReadOnly Property Form() As PopupLookUpEditForm
            Get
                Return TryCast(MyBase.Form, PopupLookUpEditForm)
            End Get
        End Property

        Public ReadOnly Property Headers() As ArrayList
            Get
                Return _headers
            End Get
        End Property

        Public ReadOnly Property Rows() As ArrayList
            Get
                Return _rows
            End Get
        End Property

        Public ReadOnly Property HeaderPainter() As ObjectPainter
            Get
                Return _headerPainter
            End Get
        End Property

        Public ReadOnly Property GridStyle() As ViewStyle
            Get
                Return _gridStyle
            End Get
        End Property

        Public ReadOnly Property CellFormat() As StringFormat
            Get
                Return _cellFormat
            End Get
        End Property

        Public ReadOnly Property HeaderRect() As Rectangle
            Get
                Return _headerRect
            End Get
        End Property

        Public ReadOnly Property HeaderHeight() As Integer
            Get
                Return _headerRect.Height
            End Get
        End Property

        Public ReadOnly Property GridRect() As Rectangle
            Get
                Return _gridRect
            End Get
        End Property

        Public Property SelectedIndex() As Integer
            Get
                Return _selectedIndex
            End Get
            Set(ByVal value As Integer)
                _selectedIndex = value
            End Set
        End Property

        ''' <summary>The column the typed text is searched in (the display column, the only one).</summary>
        Public ReadOnly Property AutoSearchHeaderIndex() As Integer
            Get
                Return 0
            End Get
        End Property

        ''' <summary>The text typed in the editor so far.</summary>
        Public ReadOnly Property SearchText() As String
            Get
                Dim edit As LookUpEdit = TryCast(Form.OwnerEdit, LookUpEdit)
                If edit Is Nothing Then Return String.Empty
                Return edit.AutoSearchText
            End Get
        End Property

        Protected Overrides Sub CalcContentRect(ByVal bounds As Rectangle)
            MyBase.CalcContentRect(bounds)
            _headers.Clear()
            _rows.Clear()
            Dim props As RepositoryItemLookUpEdit = If(Form Is Nothing, Nothing, Form.Properties)
            If props Is Nothing Then Return
            Dim lineHeight As Integer = _gridStyle.Font.Height + 4
            Dim content As Rectangle = ContentRect
            _headerRect = New Rectangle(content.X, content.Y, content.Width, lineHeight)
            _gridRect = Rectangle.FromLTRB(content.X, _headerRect.Bottom, content.Right, Math.Max(_headerRect.Bottom, content.Bottom))
            Dim header As New LookUpColumnHeaderObjectInfoArgs(New LookUpColumnInfo(props.DisplayMember))
            header.Bounds = _headerRect
            _headers.Add(header)
            For i As Integer = 0 To props.DataAdapter.ItemCount - 1
                Dim row As New LookUpRowInfo(i)
                row.Bounds = New Rectangle(_gridRect.X, _gridRect.Y + i * lineHeight, _gridRect.Width, lineHeight)
                If row.Bounds.Top >= _gridRect.Bottom Then Exit For
                row.RecordStrings.Add(props.GetValueDisplayText(props.ActiveFormat, props.DataAdapter.GetValueAtIndex(props.DisplayMember, i)))
                _rows.Add(row)
            Next
        End Sub
    End Class

End Namespace
