' Stand-in for the other vendor's tree list and its designer frames (DevExpress.XtraTreeList: TreeList, its columns,
' nodes, option flags, events and localizer; DevExpress.XtraTreeList.Design: the print designer interface, the
' frame's init info and XViews, which fills a preview tree list with sample rows; DevExpress.Utils.Frames: XtraFrame
' and IXFrame; XtraColors; the look-and-feel and style members the frame sets). Written from Infragistics'
' TreeListPrinting frame, the one caller. The tree list keeps its columns, nodes, styles and options and paints
' its rows plainly.
Imports System.Collections
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports DevExpress.Utils
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraTreeList.Nodes

Namespace DevExpress.Utils

    Partial Public Class ViewStyle
        Private _styleCreator As Object

        Public Sub New(ByVal name As String, ByVal styleCreator As Object)
            Me.New(name)
            _styleCreator = styleCreator
        End Sub

        Public ReadOnly Property StyleName() As String
            Get
                Return Name
            End Get
        End Property

        ''' <summary>Copies this style's settings into another style.</summary>
        Public Sub AssignTo(ByVal style As ViewStyle)
            style.Assign(Me)
        End Sub

        ''' <summary>The object the style belongs to.</summary>
        Public ReadOnly Property StyleCreator() As Object
            Get
                Return _styleCreator
            End Get
        End Property
    End Class

    ''' <summary>The colours of the designer frames' panels.</summary>
    Public NotInheritable Class XtraColors
        Private Sub New()
        End Sub

        ''' <summary>Gives a caption panel the caption colour (or the window colour when not a caption).</summary>
        Public Shared Sub SetPanelBkColor(ByVal panel As Control, ByVal caption As Boolean)
            panel.BackColor = If(caption, SystemColors.ActiveCaption, SystemColors.Window)
        End Sub
    End Class

End Namespace

Namespace DevExpress.LookAndFeel

    Partial Public Class UserLookAndFeel
        Private _useWindowsXPTheme As Boolean
        Private _useDefaultLookAndFeel As Boolean = True

        Public Property UseWindowsXPTheme() As Boolean
            Get
                Return _useWindowsXPTheme
            End Get
            Set(ByVal value As Boolean)
                _useWindowsXPTheme = value
            End Set
        End Property

        Public Property UseDefaultLookAndFeel() As Boolean
            Get
                Return _useDefaultLookAndFeel
            End Get
            Set(ByVal value As Boolean)
                _useDefaultLookAndFeel = value
            End Set
        End Property
    End Class

End Namespace

Namespace DevExpress.Utils.Frames

    ''' <summary>A designer frame: the size of the user control it wants.</summary>
    Public Interface IXFrame
        ReadOnly Property UserControlSize() As Size
    End Interface

    ''' <summary>A designer page: a caption over a main panel; InitFrame hands it what it edits and builds it.</summary>
    <ToolboxItem(False)> _
    Public Class XtraFrame
        Inherits UserControl
        Protected pnlMain As Panel
        Protected lbCaption As Label
        Private _bannerIndex As Integer
        Private _initInfo As Object

        Public Sub New(ByVal bannerIndex As Integer)
            _bannerIndex = bannerIndex
            pnlMain = New Panel()
            pnlMain.Dock = DockStyle.Fill
            lbCaption = New Label()
            lbCaption.Dock = DockStyle.Top
        End Sub

        Public ReadOnly Property InitInfo() As Object
            Get
                Return _initInfo
            End Get
        End Property

        Public Sub InitFrame(ByVal initInfo As Object)
            _initInfo = initInfo
            InitComponent()
        End Sub

        Public Overridable Sub InitComponent()
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraTreeList

    <Flags()> _
    Public Enum PrintOptionsFlags
        PrintPageHeader = 1
        PrintPreview = 2
        PrintReportFooter = 4
        PrintRowFooterSummary = 8
        PrintHorzLines = 16
        PrintVertLines = 32
        PrintImages = 64
        PrintTree = 128
        PrintTreeButtons = 256
        PrintFilledTreeIndent = 512
        AutoWidth = 1024
        AutoRowHeight = 2048
        PrintAllNodes = 4096
        UsePrintStyles = 8192
    End Enum

    <Flags()> _
    Public Enum ViewOptionsFlags
        ShowColumns = 1
        ShowPreview = 2
        ShowSummaryFooter = 4
        ShowRowFooterSummary = 8
        ShowHorzLines = 16
        ShowVertLines = 32
        AutoWidth = 64
        ShowFocusedFrame = 128
        ShowButtons = 256
        ShowIndentAsRowStyle = 512
        AutoCalcPreviewLineCount = 1024
    End Enum

    Public Enum LineStyle
        None = 0
        Percent50 = 1
        Solid = 2
    End Enum

    Public Enum SummaryItemType
        None = 0
        Sum = 1
        Count = 2
    End Enum

    Public Delegate Sub BeforeFocusNodeEventHandler(ByVal sender As Object, ByVal e As BeforeFocusNodeEventArgs)
    Public Delegate Sub GetPreviewTextEventHandler(ByVal sender As Object, ByVal e As GetPreviewTextEventArgs)

    ''' <summary>Asks whether a node may take the focus.</summary>
    Public Class BeforeFocusNodeEventArgs
        Inherits EventArgs
        Private _node As TreeListNode
        Private _canFocus As Boolean = True

        Public Sub New(ByVal node As TreeListNode)
            _node = node
        End Sub

        Public ReadOnly Property Node() As TreeListNode
            Get
                Return _node
            End Get
        End Property

        Public Property CanFocus() As Boolean
            Get
                Return _canFocus
            End Get
            Set(ByVal value As Boolean)
                _canFocus = value
            End Set
        End Property
    End Class

    ''' <summary>Asks for the preview text shown under a node.</summary>
    Public Class GetPreviewTextEventArgs
        Inherits EventArgs
        Private _node As TreeListNode
        Private _previewText As String = String.Empty

        Public Sub New(ByVal node As TreeListNode)
            _node = node
        End Sub

        Public ReadOnly Property Node() As TreeListNode
            Get
                Return _node
            End Get
        End Property

        Public Property PreviewText() As String
            Get
                Return _previewText
            End Get
            Set(ByVal value As String)
                _previewText = value
            End Set
        End Property
    End Class

    ''' <summary>A tree of nodes under columns, with its styles and view and print options; paints its rows plainly.</summary>
    <ToolboxItem(False)> _
    Partial Public Class TreeList
        Inherits Control
        Implements ISupportInitialize
        Private _columns As New TreeListColumnCollection(Me)
        Private _nodes As New List(Of TreeListNode)()
        Private _lookAndFeel As New DevExpress.LookAndFeel.UserLookAndFeel()
        Private _styles As New Hashtable()
        Private _printStyles As New Hashtable()
        Private _viewStyles As New Hashtable()
        Private _viewOptions As ViewOptionsFlags = ViewOptionsFlags.ShowColumns Or ViewOptionsFlags.ShowButtons Or ViewOptionsFlags.ShowHorzLines Or ViewOptionsFlags.ShowVertLines
        Private _printOptions As PrintOptionsFlags
        Private _treeLineStyle As LineStyle = LineStyle.Percent50
        Private _selectImageList As Object
        Private _lockUpdate As Integer

        Public Event BeforeFocusNode As BeforeFocusNodeEventHandler
        Public Event GetPreviewText As GetPreviewTextEventHandler
        Public Event Changed As EventHandler

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            _lockUpdate += 1
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            _lockUpdate -= 1
            If _lockUpdate = 0 Then LayoutChanged()
        End Sub

        Public ReadOnly Property Columns() As TreeListColumnCollection
            Get
                Return _columns
            End Get
        End Property

        Public ReadOnly Property Nodes() As List(Of TreeListNode)
            Get
                Return _nodes
            End Get
        End Property

        Public ReadOnly Property LookAndFeel() As DevExpress.LookAndFeel.UserLookAndFeel
            Get
                Return _lookAndFeel
            End Get
        End Property

        ''' <summary>The view styles by name.</summary>
        Public ReadOnly Property Styles() As ViewStyleHashtable
            Get
                Return New ViewStyleHashtable(_styles)
            End Get
        End Property

        ''' <summary>The print styles by name.</summary>
        Public ReadOnly Property PrintStyles() As Hashtable
            Get
                Return _printStyles
            End Get
        End Property

        ''' <summary>For each element of the view, the name of the style it is drawn in.</summary>
        Public ReadOnly Property ViewStyles() As Hashtable
            Get
                Return _viewStyles
            End Get
        End Property

        Public Property ViewOptions() As ViewOptionsFlags
            Get
                Return _viewOptions
            End Get
            Set(ByVal value As ViewOptionsFlags)
                _viewOptions = value
                LayoutChanged()
            End Set
        End Property

        Public Property PrintOptions() As PrintOptionsFlags
            Get
                Return _printOptions
            End Get
            Set(ByVal value As PrintOptionsFlags)
                _printOptions = value
            End Set
        End Property

        Public Property TreeLineStyle() As LineStyle
            Get
                Return _treeLineStyle
            End Get
            Set(ByVal value As LineStyle)
                _treeLineStyle = value
                LayoutChanged()
            End Set
        End Property

        Public Property SelectImageList() As Object
            Get
                Return _selectImageList
            End Get
            Set(ByVal value As Object)
                _selectImageList = value
                LayoutChanged()
            End Set
        End Property

        Public Function AppendNode(ByVal values As Object()) As TreeListNode
            Dim node As New TreeListNode(Me, values)
            _nodes.Add(node)
            LayoutChanged()
            Return node
        End Function

        ''' <summary>Tells the designer the tree list was changed.</summary>
        Public Sub FireChanged()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Public Sub LayoutChanged()
            If _lockUpdate = 0 Then Invalidate()
        End Sub

        ''' <summary>Whether a node may take the focus, as the BeforeFocusNode handlers decide.</summary>
        Public Function CanFocusNode(ByVal node As TreeListNode) As Boolean
            Dim e As New BeforeFocusNodeEventArgs(node)
            RaiseEvent BeforeFocusNode(Me, e)
            Return e.CanFocus
        End Function

        ''' <summary>The preview text of a node, as the GetPreviewText handlers give it.</summary>
        Public Function GetNodePreviewText(ByVal node As TreeListNode) As String
            Dim e As New GetPreviewTextEventArgs(node)
            RaiseEvent GetPreviewText(Me, e)
            Return e.PreviewText
        End Function

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            e.Graphics.FillRectangle(SystemBrushes.Window, ClientRectangle)
            If _columns.Count = 0 Then Return
            Dim lineHeight As Integer = Font.Height + 4
            Dim width As Integer = Math.Max(1, ClientSize.Width \ _columns.Count)
            Dim y As Integer = 0
            If (_viewOptions And ViewOptionsFlags.ShowColumns) <> 0 Then
                For i As Integer = 0 To _columns.Count - 1
                    Dim r As New Rectangle(i * width, 0, width, lineHeight)
                    e.Graphics.FillRectangle(SystemBrushes.Control, r)
                    TextRenderer.DrawText(e.Graphics, _columns(i).Caption, Font, r, ForeColor, TextFormatFlags.Left Or TextFormatFlags.VerticalCenter)
                Next
                y = lineHeight
            End If
            For Each node As TreeListNode In _nodes
                For i As Integer = 0 To _columns.Count - 1
                    Dim r As New Rectangle(i * width, y, width, lineHeight)
                    TextRenderer.DrawText(e.Graphics, Convert.ToString(node(i)), Font, r, ForeColor, TextFormatFlags.Left Or TextFormatFlags.VerticalCenter)
                Next
                If (_viewOptions And ViewOptionsFlags.ShowHorzLines) <> 0 Then e.Graphics.DrawLine(SystemPens.ControlLight, 0, y + lineHeight - 1, ClientSize.Width, y + lineHeight - 1)
                y += lineHeight
                If (_viewOptions And ViewOptionsFlags.ShowPreview) <> 0 Then
                    Dim preview As String = GetNodePreviewText(node)
                    If preview.Length > 0 Then
                        TextRenderer.DrawText(e.Graphics, preview, Font, New Rectangle(8, y, ClientSize.Width - 8, lineHeight), SystemColors.GrayText, TextFormatFlags.Left)
                        y += lineHeight
                    End If
                End If
            Next
        End Sub
    End Class

    ''' <summary>Styles by name; AddReplace puts a style under a name, replacing any there.</summary>
    Public Class ViewStyleHashtable
        Implements IEnumerable
        Private _table As Hashtable

        Public Sub New(ByVal table As Hashtable)
            _table = table
        End Sub

        Default Public ReadOnly Property Item(ByVal name As String) As ViewStyle
            Get
                Return TryCast(_table(name), ViewStyle)
            End Get
        End Property

        Public Sub AddReplace(ByVal name As String, ByVal style As ViewStyle)
            _table(name) = style
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _table.GetEnumerator()
        End Function
    End Class

End Namespace

Namespace DevExpress.XtraTreeList.Nodes

    ''' <summary>A row of a tree list: its value in each column.</summary>
    Public Class TreeListNode
        Private _treeList As TreeList
        Private _values As Object()

        Public Sub New(ByVal treeList As TreeList, ByVal values As Object())
            _treeList = treeList
            _values = values
        End Sub

        Public ReadOnly Property TreeList() As TreeList
            Get
                Return _treeList
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal columnIndex As Integer) As Object
            Get
                If columnIndex < 0 OrElse columnIndex >= _values.Length Then Return Nothing
                Return _values(columnIndex)
            End Get
        End Property
    End Class

End Namespace

Namespace DevExpress.XtraTreeList.Columns

    ''' <summary>A tree list column: its caption and the summaries shown under it.</summary>
    Public Class TreeListColumn
        Private _caption As String
        Private _summaryFooter As SummaryItemType
        Private _summaryFooterStrFormat As String = String.Empty
        Private _rowFooterSummary As SummaryItemType
        Private _rowFooterSummaryStrFormat As String = String.Empty
        Private _allNodesSummary As Boolean

        Private _treeList As TreeList

        Public Sub New(ByVal treeList As TreeList, ByVal caption As String)
            _treeList = treeList
            _caption = caption
        End Sub

        Public ReadOnly Property TreeList() As TreeList
            Get
                Return _treeList
            End Get
        End Property

        Public ReadOnly Property Caption() As String
            Get
                Return _caption
            End Get
        End Property

        Public Property SummaryFooter() As SummaryItemType
            Get
                Return _summaryFooter
            End Get
            Set(ByVal value As SummaryItemType)
                _summaryFooter = value
            End Set
        End Property

        Public Property SummaryFooterStrFormat() As String
            Get
                Return _summaryFooterStrFormat
            End Get
            Set(ByVal value As String)
                _summaryFooterStrFormat = value
            End Set
        End Property

        Public Property RowFooterSummary() As SummaryItemType
            Get
                Return _rowFooterSummary
            End Get
            Set(ByVal value As SummaryItemType)
                _rowFooterSummary = value
            End Set
        End Property

        Public Property RowFooterSummaryStrFormat() As String
            Get
                Return _rowFooterSummaryStrFormat
            End Get
            Set(ByVal value As String)
                _rowFooterSummaryStrFormat = value
            End Set
        End Property

        Public Property AllNodesSummary() As Boolean
            Get
                Return _allNodesSummary
            End Get
            Set(ByVal value As Boolean)
                _allNodesSummary = value
            End Set
        End Property
    End Class

    ''' <summary>The columns of a tree list, in order.</summary>
    Public Class TreeListColumnCollection
        Inherits CollectionBase
        Private _treeList As TreeList

        Public Sub New(ByVal treeList As TreeList)
            _treeList = treeList
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As TreeListColumn
            Get
                Return CType(List(index), TreeListColumn)
            End Get
        End Property

        Public Function Add(ByVal caption As String) As TreeListColumn
            Dim column As New TreeListColumn(_treeList, caption)
            List.Add(column)
            _treeList.LayoutChanged()
            Return column
        End Function
    End Class

End Namespace

Namespace DevExpress.XtraTreeList.Localization

    Public Enum TreeListStringId
        PrintDesignerHeader = 0
    End Enum

    ''' <summary>The tree list's user interface strings.</summary>
    Public Class TreeListLocalizer
        Private Shared _active As New TreeListLocalizer()

        Public Shared ReadOnly Property Active() As TreeListLocalizer
            Get
                Return _active
            End Get
        End Property

        Public Function GetLocalizedString(ByVal id As TreeListStringId) As String
            Select Case id
                Case TreeListStringId.PrintDesignerHeader
                    Return "Print Settings"
            End Select
            Return String.Empty
        End Function
    End Class

End Namespace

Namespace DevExpress.XtraTreeList.Design

    ''' <summary>A designer page that sets a tree list's print options.</summary>
    Public Interface IPrintDesigner
        Inherits DevExpress.Utils.Frames.IXFrame
        Property AutoApply() As Boolean
        Sub ApplyOptions(ByVal setOptions As Boolean)
    End Interface

    ''' <summary>What a tree list designer frame edits: the tree list.</summary>
    Public Class XtraFrameTreeListInit
        Private _editingTreeList As TreeList

        Public Sub New(ByVal editingTreeList As TreeList)
            _editingTreeList = editingTreeList
        End Sub

        Public ReadOnly Property EditingTreeList() As TreeList
            Get
                Return _editingTreeList
            End Get
        End Property
    End Class

    ''' <summary>Fills a designer's preview tree list with sample departments and their budgets.</summary>
    Public Class XViews
        Private _treeList As TreeList

        Public Sub New(ByVal treeList As TreeList)
            _treeList = treeList
            treeList.BeginInit()
            treeList.Columns.Add("Department")
            treeList.Columns.Add("Budget")
            treeList.AppendNode(New Object() {"Corporate Headquarters", 1000000D})
            treeList.AppendNode(New Object() {"Sales and Marketing", 2000000D})
            treeList.AppendNode(New Object() {"Engineering", 1100000D})
            treeList.AppendNode(New Object() {"Finance", 400000D})
            treeList.EndInit()
        End Sub
    End Class

End Namespace
