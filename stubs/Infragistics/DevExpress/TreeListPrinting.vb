' Stand-in for the other vendor's tree list printing (DevExpress.XtraPrinting: the brick interface, the unit
' converter; DevExpress.XtraTreeList.Printing: the printer and the text brick a cell brick draws on;
' DevExpress.XtraTreeList.ViewInfo: the tree list's view info and a cell's; DevExpress.Utils.Paint: the print
' painter). The printing engine that lays bricks on pages is a renderer and is not rebuilt: these hold what Infragistics'
' TextBrick.vb reads and draw plainly. Written from that file, the one caller.
Imports DevExpress.Utils
Imports DevExpress.Utils.Paint
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.XtraTreeList.Columns

Namespace DevExpress.Utils.Paint

    ''' <summary>The painter used while printing.</summary>
    Public Class XPrintPaint
        Inherits XPaint
    End Class

    Partial Public Class XPaint

        Public Sub DrawRectangle(ByVal g As Graphics, ByVal pen As Pen, ByVal bounds As Rectangle)
            g.DrawRectangle(pen, bounds)
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraPrinting

    ''' <summary>Something a printed page is made of, drawn into its rectangle in document units.</summary>
    Public Interface IBrick
        Sub Draw(ByVal g As Graphics, ByVal rect As RectangleF)
    End Interface

    Public NotInheritable Class GraphicsUnitConverter
        Private Sub New()
        End Sub

        ''' <summary>Converts a length between graphics units, at the screen's 96 pixels an inch.</summary>
        Public Shared Function Convert(ByVal value As Single, ByVal fromUnit As GraphicsUnit, ByVal toUnit As GraphicsUnit) As Single
            Return value * UnitsPerInch(toUnit) / UnitsPerInch(fromUnit)
        End Function

        Private Shared Function UnitsPerInch(ByVal unit As GraphicsUnit) As Single
            Select Case unit
                Case GraphicsUnit.Document
                    Return 300.0F
                Case GraphicsUnit.Inch
                    Return 1.0F
                Case GraphicsUnit.Millimeter
                    Return 25.4F
                Case GraphicsUnit.Point
                    Return 72.0F
                Case Else
                    Return 96.0F
            End Select
        End Function
    End Class

End Namespace

Namespace DevExpress.XtraTreeList.Printing

    ''' <summary>Prints a tree list; isPrinting is set while a cell's editor draws for it.</summary>
    Friend Class TreeListPrinter
        Friend isPrinting As Boolean
    End Class

    ''' <summary>A brick that draws a text in a style, with a border in the line pen.</summary>
    Friend Class TL_TextBrick
        Implements DevExpress.XtraPrinting.IBrick
        Private _style As ViewStyle
        Private _flags As PrintOptionsFlags
        Private _text As String
        Private _linePen As Pen

        Friend Sub New(ByVal style As ViewStyle, ByVal flags As PrintOptionsFlags, ByVal text As String, ByVal linePen As Pen)
            _style = style
            _flags = flags
            _text = text
            _linePen = linePen
        End Sub

        Private Sub Draw(ByVal g As Graphics, ByVal rect As RectangleF) Implements DevExpress.XtraPrinting.IBrick.Draw
            Dim r As Rectangle = SimpleConvert(rect)
            DrawText(g, r)
            DrawBorder(g, r)
        End Sub

        Protected Overridable Sub DrawText(ByVal g As Graphics, ByVal r As Rectangle)
            If _style Is Nothing Then Return
            g.FillRectangle(_style.BackBrush, r)
            g.DrawString(_text, _style.Font, Brushes.Black, r)
        End Sub

        ''' <summary>Draws the horizontal and vertical lines the print options ask for.</summary>
        Protected Sub DrawBorder(ByVal g As Graphics, ByVal r As Rectangle)
            If _linePen Is Nothing Then Return
            If (_flags And PrintOptionsFlags.PrintHorzLines) <> 0 Then g.DrawLine(_linePen, r.Left, r.Bottom, r.Right, r.Bottom)
            If (_flags And PrintOptionsFlags.PrintVertLines) <> 0 Then g.DrawLine(_linePen, r.Right, r.Top, r.Right, r.Bottom)
        End Sub

        Protected Shared Function SimpleConvert(ByVal r As RectangleF) As Rectangle
            Return Rectangle.Round(r)
        End Function
    End Class

End Namespace

Namespace DevExpress.XtraTreeList

    Partial Public Class TreeList
        Private _printingCell As ViewInfo.CellInfo
        Private _previewLineCount As Integer = 1

        ''' <summary>The cell being printed, while one is.</summary>
        Public Property PrintingCell() As ViewInfo.CellInfo
            Get
                Return _printingCell
            End Get
            Set(ByVal value As ViewInfo.CellInfo)
                _printingCell = value
            End Set
        End Property

        Public Function IsSetOption(ByVal flag As PrintOptionsFlags) As Boolean
            Return (PrintOptions And flag) <> 0
        End Function

        ''' <summary>The layout for the tree list's font and preview lines as they are now.</summary>
        Public ReadOnly Property ViewInfo() As ViewInfo.TreeListViewInfo
            Get
                Return New ViewInfo.TreeListViewInfo(Me)
            End Get
        End Property

        Public Property PreviewLineCount() As Integer
            Get
                Return _previewLineCount
            End Get
            Set(ByVal value As Integer)
                _previewLineCount = value
            End Set
        End Property
    End Class

End Namespace

Namespace DevExpress.XtraTreeList.ViewInfo

    ''' <summary>The row heights the view is calculated with.</summary>
    Public Class RowsCalculation
        Public minRowHeight As Integer
        Public previewRowHeight As Integer
        Public groupFooterCellHeight As Integer
    End Class

    Public Class SummaryFooterInfo
        Public CellHeight As Integer
    End Class

    ''' <summary>The tree list's layout: one text line and padding a row, as the tree list paints them.</summary>
    Public Class TreeListViewInfo
        Public ReadOnly RC As New RowsCalculation()
        Public ReadOnly SummaryFooterInfo As New SummaryFooterInfo()

        Public Sub New(ByVal treeList As TreeList)
            Dim line As Integer = treeList.Font.Height
            RC.minRowHeight = line + 4
            RC.previewRowHeight = line * treeList.PreviewLineCount + 4
            RC.groupFooterCellHeight = line + 2
            SummaryFooterInfo.CellHeight = line + 2
        End Sub

        Public ReadOnly Property RowHeight() As Integer
            Get
                Return RC.minRowHeight
            End Get
        End Property

        Public ReadOnly Property ColumnPanelHeight() As Integer
            Get
                Return RC.minRowHeight
            End Get
        End Property

        Public Function GetMinColumnPanelHeight() As Integer
            Return RC.minRowHeight
        End Function

        Public Function GetFooterPanelHeight(ByVal cellHeight As Integer) As Integer
            Return cellHeight + 4
        End Function
    End Class

    ''' <summary>The column a cell stands in.</summary>
    Public Class ColumnInfo
        Public ReadOnly Column As TreeListColumn

        Public Sub New(ByVal column As TreeListColumn)
            Me.Column = column
        End Sub
    End Class

    ''' <summary>The view info of the editor that draws a cell, in the style the cell gives it.</summary>
    Public Class CellEditorViewInfo
        Inherits BaseEditViewInfo
        Private _cellStyle As ViewStyle

        Public Sub New(ByVal item As RepositoryItem)
            MyBase.New(item)
        End Sub

        Public Shadows Property Style() As ViewStyle
            Get
                If _cellStyle IsNot Nothing Then Return _cellStyle
                Return MyBase.Style
            End Get
            Set(ByVal value As ViewStyle)
                _cellStyle = value
            End Set
        End Property

        Public Overrides ReadOnly Property PaintStyle() As ViewStyle
            Get
                Return Style
            End Get
        End Property
    End Class

    ''' <summary>A cell of a row: its column, style, editor and where its value is drawn.</summary>
    Public Class CellInfo
        Public Const CellTextIndent As Integer = 2
        Public ReadOnly ColumnInfo As ColumnInfo
        Public Style As ViewStyle
        Public ParentStyle As ViewStyle
        Public EditorViewInfo As CellEditorViewInfo
        Private _cellValueRect As Rectangle

        Public Sub New(ByVal columnInfo As ColumnInfo)
            Me.ColumnInfo = columnInfo
        End Sub

        Public ReadOnly Property CellValueRect() As Rectangle
            Get
                Return _cellValueRect
            End Get
        End Property

        ''' <summary>Lays the cell's value out in bounds.</summary>
        Public Sub CalcViewInfo(ByVal g As Graphics, ByVal mousePosition As Point, ByVal bounds As Rectangle)
            _cellValueRect = bounds
            If EditorViewInfo IsNot Nothing Then EditorViewInfo.Bounds = bounds
        End Sub
    End Class

End Namespace
