' Stand-in for the control vendor's print preview pieces that are not in the code base (Infragistics.Win.Printing):
' the key mappings of the preview control and thumbnail, the generated preview pages, and the print controllers
' that produce them. Written from the callers in Infragistics (UltraPrintPreviewControl, UltraPrintPreviewThumbnail and
' their key mapping collections); only the members they use.
Imports System.Drawing.Printing

Namespace Infragistics.Win

    Partial Friend Module SR
        ' The resource key the preview control names as a member.
        Friend Const PrintPreview_Document_NotSet As String = "PrintPreview_Document_NotSet"
    End Module

End Namespace

Namespace Infragistics.Win.Printing

    Public Class PreviewControlKeyActionMapping
        Inherits KeyActionMappingBase

        Public Sub New(ByVal keyCode As Keys, ByVal actionCode As UltraPrintPreviewControlAction, ByVal stateDisallowed As UltraPrintPreviewControlStates, ByVal stateRequired As UltraPrintPreviewControlStates, ByVal specialKeysDisallowed As SpecialKeys, ByVal specialKeysRequired As SpecialKeys)
            MyBase.New(keyCode, actionCode, stateDisallowed, stateRequired, specialKeysDisallowed, specialKeysRequired)
        End Sub
    End Class

    Public Class PreviewThumbnailKeyActionMapping
        Inherits KeyActionMappingBase

        Public Sub New(ByVal keyCode As Keys, ByVal actionCode As UltraPrintPreviewThumbnailAction, ByVal stateDisallowed As UltraPrintPreviewThumbnailStates, ByVal stateRequired As UltraPrintPreviewThumbnailStates, ByVal specialKeysDisallowed As SpecialKeys, ByVal specialKeysRequired As SpecialKeys)
            MyBase.New(keyCode, actionCode, stateDisallowed, stateRequired, specialKeysDisallowed, specialKeysRequired)
        End Sub
    End Class

    ''' <summary>One generated preview page: its picture and its size in hundredths of an inch.</summary>
    Public Class UltraPreviewPageInfo
        Implements IDisposable

        Private ReadOnly _image As Image
        Private ReadOnly _pageSize As Size
        Private ReadOnly _pageIndex As Integer

        Public Sub New(ByVal image As Image, ByVal pageSize As Size, ByVal pageIndex As Integer)
            Me._image = image
            Me._pageSize = pageSize
            Me._pageIndex = pageIndex
        End Sub

        Public ReadOnly Property Image() As Image
            Get
                Return Me._image
            End Get
        End Property

        Public ReadOnly Property PageSize() As Size
            Get
                Return Me._pageSize
            End Get
        End Property

        Public ReadOnly Property PageIndex() As Integer
            Get
                Return Me._pageIndex
            End Get
        End Property

        Public ReadOnly Property PageNumber() As Integer
            Get
                Return Me._pageIndex + 1
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            If Me._image IsNot Nothing Then Me._image.Dispose()
        End Sub
    End Class

    Public Class UltraPreviewPageInfoCollection
        Inherits ReadOnlyCollectionBase
        Implements IDisposable

        Friend Sub Add(ByVal page As UltraPreviewPageInfo)
            Me.InnerList.Add(page)
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As UltraPreviewPageInfo
            Get
                Return CType(Me.InnerList(index), UltraPreviewPageInfo)
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            For Each page As UltraPreviewPageInfo In Me.InnerList
                page.Dispose()
            Next
            Me.InnerList.Clear()
        End Sub
    End Class

    ''' <summary>Prints into preview pages (the framework's preview controller), stopping after MaximumPageNumber pages when set.</summary>
    Public Class UltraPrintPreviewController
        Inherits PreviewPrintController

        Private _maximumPageNumber As Integer
        Private _pageCount As Integer
        Private _pages As UltraPreviewPageInfoCollection

        Public Property MaximumPageNumber() As Integer
            Get
                Return Me._maximumPageNumber
            End Get
            Set(ByVal value As Integer)
                Me._maximumPageNumber = value
            End Set
        End Property

        ''' <summary>The resolution the pages are recorded at (the screen's).</summary>
        Public ReadOnly Property Dpi() As Single
            Get
                Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
                    Return g.DpiX
                End Using
            End Get
        End Property

        Public ReadOnly Property PreviewPages() As UltraPreviewPageInfoCollection
            Get
                If Me._pages Is Nothing Then
                    Me._pages = New UltraPreviewPageInfoCollection()
                    Dim index As Integer = 0
                    For Each page As PreviewPageInfo In Me.GetPreviewPageInfo()
                        Me._pages.Add(New UltraPreviewPageInfo(page.Image, page.PhysicalSize, index))
                        index += 1
                    Next
                End If
                Return Me._pages
            End Get
        End Property

        Public Overrides Sub OnStartPrint(ByVal document As PrintDocument, ByVal e As PrintEventArgs)
            Me._pageCount = 0
            Me._pages = Nothing
            MyBase.OnStartPrint(document, e)
        End Sub

        Public Overrides Sub OnEndPage(ByVal document As PrintDocument, ByVal e As PrintPageEventArgs)
            MyBase.OnEndPage(document, e)
            Me._pageCount += 1
            If Me._maximumPageNumber > 0 AndAlso Me._pageCount >= Me._maximumPageNumber Then e.HasMorePages = False
        End Sub
    End Class

    ''' <summary>Passes printing on to another controller; DialogCenter is where a status window would be centred.</summary>
    Public Class UltraStatusPrintController
        Inherits PrintController

        Private ReadOnly _underlying As PrintController
        Private ReadOnly _title As String
        Private _dialogCenter As Point

        Public Sub New(ByVal underlyingController As PrintController)
            Me.New(underlyingController, String.Empty)
        End Sub

        Public Sub New(ByVal underlyingController As PrintController, ByVal title As String)
            Me._underlying = underlyingController
            Me._title = title
        End Sub

        Public Property DialogCenter() As Point
            Get
                Return Me._dialogCenter
            End Get
            Set(ByVal value As Point)
                Me._dialogCenter = value
            End Set
        End Property

        Public Overrides ReadOnly Property IsPreview() As Boolean
            Get
                Return Me._underlying.IsPreview
            End Get
        End Property

        Public Overrides Sub OnStartPrint(ByVal document As PrintDocument, ByVal e As PrintEventArgs)
            Me._underlying.OnStartPrint(document, e)
        End Sub

        Public Overrides Function OnStartPage(ByVal document As PrintDocument, ByVal e As PrintPageEventArgs) As Graphics
            Return Me._underlying.OnStartPage(document, e)
        End Function

        Public Overrides Sub OnEndPage(ByVal document As PrintDocument, ByVal e As PrintPageEventArgs)
            Me._underlying.OnEndPage(document, e)
        End Sub

        Public Overrides Sub OnEndPrint(ByVal document As PrintDocument, ByVal e As PrintEventArgs)
            Me._underlying.OnEndPrint(document, e)
        End Sub
    End Class

End Namespace
