' Stand-in for the control vendor's tab control elements (Infragistics.Win.UltraWinTabControl), which are not in the
' code base: the page area under the tabs, the note page's ear marks, the wizard's navigation area and its page number.
' Written from the callers in Infragistics (UltraTabControlUIElement); they paint plainly.

Namespace Infragistics.Win.UltraWinTabControl

    ''' <summary>The area the selected tab's page shows in.</summary>
    Public Class TabPageAreaUIElement
        Inherits UIElement

        Private ReadOnly _tabControl As UltraTabControlBase

        Public Sub New(ByVal parent As UIElement, ByVal tabControl As UltraTabControlBase)
            MyBase.New(parent)
            Me._tabControl = tabControl
        End Sub

        Public ReadOnly Property TabControl() As UltraTabControlBase
            Get
                Return Me._tabControl
            End Get
        End Property

        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                Return UIElementBorderStyle.Raised
            End Get
        End Property
    End Class

    ''' <summary>A note page's turned-down corner, left or right of the page area.</summary>
    Public Class NotePageEarMarkUIElement
        Inherits UIElement

        Private ReadOnly _tabControl As UltraTabControlBase
        Private ReadOnly _isLeft As Boolean

        Public Sub New(ByVal parent As UIElement, ByVal tabControl As UltraTabControlBase, ByVal isLeft As Boolean)
            MyBase.New(parent)
            Me._tabControl = tabControl
            Me._isLeft = isLeft
        End Sub

        Public ReadOnly Property IsLeft() As Boolean
            Get
                Return Me._isLeft
            End Get
        End Property
    End Class

    ''' <summary>The wizard style's navigation area below the page.</summary>
    Public Class WizardNavigationUIElement
        Inherits UIElement

        Private ReadOnly _tabControl As UltraTabControlBase

        Public Sub New(ByVal parent As UIElement, ByVal tabControl As UltraTabControlBase)
            MyBase.New(parent)
            Me._tabControl = tabControl
        End Sub
    End Class

    ''' <summary>The wizard style's "page n of m" text.</summary>
    Public Class TabPageNumberUIElement
        Inherits UIElement

        Private ReadOnly _tabControl As UltraTabControlBase

        Public Sub New(ByVal parent As UIElement, ByVal tabControl As UltraTabControlBase)
            MyBase.New(parent)
            Me._tabControl = tabControl
        End Sub
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinTabControl

    ''' <summary>One of the wizard style's navigation buttons (back, next).</summary>
    Public Class WizardNavigationButtonUIElement
        Inherits UIElement

        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub

        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                Return UIElementBorderStyle.Raised
            End Get
        End Property
    End Class

    Partial Public MustInherit Class UltraTabControlBase

        ''' <summary>The controls of a tab control: its pages (and, on a tab strip, any control).</summary>
        Public Class UltraTabControlCollection
            Inherits Control.ControlCollection

            Public Sub New(ByVal owner As Control)
                MyBase.New(owner)
            End Sub
        End Class
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinTabs

    ''' <summary>The close button of a tab strip.</summary>
    Public Class TabCloseButtonUIElement
        Inherits UIElement

        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub

        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                Return UIElementBorderStyle.Raised
            End Get
        End Property
    End Class

End Namespace
