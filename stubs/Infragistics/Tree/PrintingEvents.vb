' Stand-in for the control vendor's printing event arguments and delegates (Infragistics.Win.Printing), not in the
' code base. Written from UltraPrintDocument's callers; only the members they use.
Imports System.Drawing.Printing

Namespace Infragistics.Win.Printing

    ''' <summary>Base of the page section printing events: the document, its graphics and page settings.</summary>
    Public MustInherit Class PrintingEventArgsBase
        Inherits EventArgs

        Private ReadOnly _document As UltraPrintDocument
        Private ReadOnly _graphics As Graphics
        Private ReadOnly _pageSettings As PageSettings

        Protected Sub New(ByVal document As UltraPrintDocument, ByVal graphics As Graphics, ByVal pageSettings As PageSettings)
            Me._document = document
            Me._graphics = graphics
            Me._pageSettings = pageSettings
        End Sub

        Public ReadOnly Property Document() As UltraPrintDocument
            Get
                Return Me._document
            End Get
        End Property

        Public ReadOnly Property Graphics() As Graphics
            Get
                Return Me._graphics
            End Get
        End Property

        Public ReadOnly Property PageSettings() As PageSettings
            Get
                Return Me._pageSettings
            End Get
        End Property
    End Class

    ''' <summary>Before a section prints: Handled skips the section's own printing; RectOverall is where it goes.</summary>
    Public MustInherit Class SectionPrintingEventArgs
        Inherits PrintingEventArgsBase

        Private _handled As Boolean
        Private ReadOnly _section As PageSection
        Protected _rectOverall As Rectangle

        Protected Sub New(ByVal document As UltraPrintDocument, ByVal graphics As Graphics, ByVal pageSettings As PageSettings, ByVal rectOverall As Rectangle, ByVal section As PageSection)
            MyBase.New(document, graphics, pageSettings)
            Me._rectOverall = rectOverall
            Me._section = section
        End Sub

        Public Property Handled() As Boolean
            Get
                Return Me._handled
            End Get
            Set(ByVal value As Boolean)
                Me._handled = value
            End Set
        End Property

        Public Property RectOverall() As Rectangle
            Get
                Return Me._rectOverall
            End Get
            Set(ByVal value As Rectangle)
                Me._rectOverall = value
            End Set
        End Property

        Public ReadOnly Property Section() As PageSection
            Get
                Return Me._section
            End Get
        End Property
    End Class

    Public Class PagePrintingEventArgs
        Inherits SectionPrintingEventArgs

        Private _cancel As Boolean

        Public Sub New(ByVal document As UltraPrintDocument, ByVal graphics As Graphics, ByVal pageSettings As PageSettings, ByVal rectOverall As Rectangle, ByVal section As PageSection)
            MyBase.New(document, graphics, pageSettings, rectOverall, section)
        End Sub

        Public Property Cancel() As Boolean
            Get
                Return Me._cancel
            End Get
            Set(ByVal value As Boolean)
                Me._cancel = value
            End Set
        End Property
    End Class

    Public Class PagePrintedEventArgs
        Inherits PrintingEventArgsBase

        Private ReadOnly _headerRect As Rectangle
        Private ReadOnly _footerRect As Rectangle
        Private ReadOnly _pageBodyRect As Rectangle
        Private _hasMorePages As Boolean
        Private _cancel As Boolean

        Public Sub New(ByVal document As UltraPrintDocument, ByVal graphics As Graphics, ByVal pageSettings As PageSettings, ByVal headerRect As Rectangle, ByVal footerRect As Rectangle, ByVal pageBodyRect As Rectangle)
            MyBase.New(document, graphics, pageSettings)
            Me._headerRect = headerRect
            Me._footerRect = footerRect
            Me._pageBodyRect = pageBodyRect
        End Sub

        Public ReadOnly Property HeaderRect() As Rectangle
            Get
                Return Me._headerRect
            End Get
        End Property

        Public ReadOnly Property FooterRect() As Rectangle
            Get
                Return Me._footerRect
            End Get
        End Property

        Public ReadOnly Property PageBodyRect() As Rectangle
            Get
                Return Me._pageBodyRect
            End Get
        End Property

        Public Property HasMorePages() As Boolean
            Get
                Return Me._hasMorePages
            End Get
            Set(ByVal value As Boolean)
                Me._hasMorePages = value
            End Set
        End Property

        Public Property Cancel() As Boolean
            Get
                Return Me._cancel
            End Get
            Set(ByVal value As Boolean)
                Me._cancel = value
            End Set
        End Property
    End Class

    ''' <summary>Before the page body prints; RectOverall is all the space left for it.</summary>
    Public Class PageBodyPrintingEventArgs
        Inherits SectionPrintingEventArgs

        Public Sub New(ByVal document As UltraPrintDocument, ByVal graphics As Graphics, ByVal pageSettings As PageSettings, ByVal rectOverall As Rectangle, ByVal section As PageSection)
            MyBase.New(document, graphics, pageSettings, rectOverall, section)
        End Sub
    End Class

    Public Class PageBodyPrintedEventArgs
        Inherits PrintingEventArgsBase

        Private ReadOnly _rectOverall As Rectangle
        Private ReadOnly _section As PageSection

        Public Sub New(ByVal document As UltraPrintDocument, ByVal graphics As Graphics, ByVal pageSettings As PageSettings, ByVal rectOverall As Rectangle, ByVal section As PageSection)
            MyBase.New(document, graphics, pageSettings)
            Me._rectOverall = rectOverall
            Me._section = section
        End Sub

        Public ReadOnly Property RectOverall() As Rectangle
            Get
                Return Me._rectOverall
            End Get
        End Property

        Public ReadOnly Property Section() As PageSection
            Get
                Return Me._section
            End Get
        End Property
    End Class

    ''' <summary>Before a header or footer prints; RectOverall starts as the section's own rectangle in the space available.</summary>
    Public Class HeaderFooterPrintingEventArgs
        Inherits SectionPrintingEventArgs

        Public Sub New(ByVal document As UltraPrintDocument, ByVal graphics As Graphics, ByVal pageSettings As PageSettings, ByVal rectAvailable As Rectangle, ByVal section As HeaderFooterPageSection)
            MyBase.New(document, graphics, pageSettings, section.CalculateSectionRect(rectAvailable, graphics), section)
        End Sub
    End Class

    Public Class HeaderFooterPrintedEventArgs
        Inherits PrintingEventArgsBase

        Private ReadOnly _rectAvailable As Rectangle
        Private ReadOnly _section As HeaderFooterPageSection
        Private ReadOnly _rectOverall As Rectangle

        Public Sub New(ByVal document As UltraPrintDocument, ByVal graphics As Graphics, ByVal pageSettings As PageSettings, ByVal rectAvailable As Rectangle, ByVal section As HeaderFooterPageSection, ByVal rectOverall As Rectangle)
            MyBase.New(document, graphics, pageSettings)
            Me._rectAvailable = rectAvailable
            Me._section = section
            Me._rectOverall = rectOverall
        End Sub

        Public ReadOnly Property RectOverall() As Rectangle
            Get
                Return Me._rectOverall
            End Get
        End Property

        Public ReadOnly Property Section() As HeaderFooterPageSection
            Get
                Return Me._section
            End Get
        End Property
    End Class

    Public Delegate Sub PagePrintingEventHandler(ByVal sender As Object, ByVal e As PagePrintingEventArgs)
    Public Delegate Sub PagePrintedEventHandler(ByVal sender As Object, ByVal e As PagePrintedEventArgs)
    Public Delegate Sub PageBodyPrintingEventHandler(ByVal sender As Object, ByVal e As PageBodyPrintingEventArgs)
    Public Delegate Sub PageBodyPrintedEventHandler(ByVal sender As Object, ByVal e As PageBodyPrintedEventArgs)
    Public Delegate Sub HeaderFooterPrintingEventHandler(ByVal sender As Object, ByVal e As HeaderFooterPrintingEventArgs)
    Public Delegate Sub HeaderFooterPrintedEventHandler(ByVal sender As Object, ByVal e As HeaderFooterPrintedEventArgs)

End Namespace

Namespace Infragistics.Win.Pager

    ''' <summary>Lets a handler change the size the pager gives its control.</summary>
    Public Class PagerControlResizeEventArgs
        Inherits EventArgs

        Private ReadOnly _orientation As Orientation
        Private ReadOnly _availableSize As Size
        Private _newControlSize As Size
        Private ReadOnly _control As Control

        Public Sub New(ByVal orientation As Orientation, ByVal availableSize As Size, ByVal newControlSize As Size, ByVal control As Control)
            Me._orientation = orientation
            Me._availableSize = availableSize
            Me._newControlSize = newControlSize
            Me._control = control
        End Sub

        Public ReadOnly Property Orientation() As Orientation
            Get
                Return Me._orientation
            End Get
        End Property

        Public ReadOnly Property AvailableSize() As Size
            Get
                Return Me._availableSize
            End Get
        End Property

        Public Property NewControlSize() As Size
            Get
                Return Me._newControlSize
            End Get
            Set(ByVal value As Size)
                Me._newControlSize = value
            End Set
        End Property

        Public ReadOnly Property Control() As Control
            Get
                Return Me._control
            End Get
        End Property
    End Class

    Public Delegate Sub PagerControlResizeEventHandler(ByVal sender As Object, ByVal e As PagerControlResizeEventArgs)

End Namespace
