' Stand-in for the control vendor's pager types (Infragistics.Win.Pager) that the code base's pager files use and
' do not hold, for a build of the toolbars without the Tree family (with it, the Tree family's stand-ins serve and
' App.vbproj leaves this folder out). Written from PagerInfo, PagerUIElement and UltraTaskPaneToolbar.
Namespace Infragistics.Win.Pager

    Public Enum PagerInfoPropertyIds
        AutoScroll
        BorderStyle
        ButtonExtent
        ButtonStyle
        ContentAreaAppearance
        ContentAreaBorderStyle
        DisplayStyle
        HotTrackScrollButtonAppearance
        Orientation
        Position
        ScrollButtonAppearance
        ScrollIncrement
    End Enum

    Public Enum PagerDisplayStyle
        [Default]
        Standard
        OfficeXP
        Office2003
        VisualStudio2005
    End Enum

    ''' <summary>The area between the scroll buttons where the paged control shows.</summary>
    Public Class PagerContentAreaUIElement
        Inherits UIElement

        Public Sub New(ByVal parent As PagerUIElement)
            MyBase.New(parent)
        End Sub
    End Class

    ''' <summary>The pager is about to size its control: a handler may change NewControlSize.</summary>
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
