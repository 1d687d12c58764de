' Stand-in for the control vendor's grid printing classes PrintManager, LogicalPageInfo, LogicalPageLayoutInfo
' (Infragistics.Win.UltraWinGrid), which are not in the code base, and UltraGrid's print helpers. Written from the
' callers in Infragistics' UltraWinGrid folder (UltraGridPrintDocument, the page header and footer elements); only the
' members they use. The grid is not paginated for printing here: UltraGrid.PrintDocumentHelper reports False, so an
' UltraGridPrintDocument cancels its print job, and UltraGrid.PrintManager is Nothing.
Imports System.Drawing
Imports System.Drawing.Printing
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinGrid

    ''' <summary>The layout of a printed page: its header and footer text and borders.</summary>
    Public Class LogicalPageLayoutInfo
        Public PageHeader As String = String.Empty
        Public PageFooter As String = String.Empty
        Public PageHeaderBorderStyle As UIElementBorderStyle = UIElementBorderStyle.None
        Public PageFooterBorderStyle As UIElementBorderStyle = UIElementBorderStyle.None
    End Class

    ''' <summary>The logical page being printed.</summary>
    Public Class LogicalPageInfo
        Private ReadOnly _layoutInfo As New LogicalPageLayoutInfo()

        Public ReadOnly Property LogicalPageLayoutInfo() As LogicalPageLayoutInfo
            Get
                Return Me._layoutInfo
            End Get
        End Property
    End Class

    ''' <summary>Prints a grid page by page.</summary>
    Public Class PrintManager
        Private ReadOnly _pageInfo As New LogicalPageInfo()
        Private _pageNumber As Integer

        Friend ReadOnly Property CurrentPrintingLogicalPageInfo() As LogicalPageInfo
            Get
                Return Me._pageInfo
            End Get
        End Property

        Friend ReadOnly Property CurrentPrintingPageNumber() As Integer
            Get
                Return Me._pageNumber
            End Get
        End Property

        Friend ReadOnly Property HasMorePages() As Boolean
            Get
                Return False
            End Get
        End Property

        Friend ReadOnly Property PrinterMetricsGraphics() As Graphics
            Get
                Return Nothing
            End Get
        End Property

        Friend Sub BeginPrint(ByVal document As PrintDocument, ByVal e As PrintEventArgs)
            Me._pageNumber = 1
        End Sub

        Friend Sub InternalResolveHeaderAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
        End Sub

        Friend Sub InternalResolveFooterAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
        End Sub
    End Class

    Partial Public Class UltraGrid
        ''' <summary>The manager of the print job in progress: none (grid printing is not in this code base).</summary>
        Friend ReadOnly Property PrintManager() As PrintManager
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>Prepares the grid for printing the document: not supported here, so False (the job is cancelled).</summary>
        Friend Function PrintDocumentHelper(ByVal document As UltraGridPrintDocument) As Boolean
            Return False
        End Function

        Friend Sub DisposePrintHelper()
        End Sub
    End Class

End Namespace
