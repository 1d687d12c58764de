' Stand-in for the control vendor's toolbar infrastructure classes (Infragistics.Win.UltraWinToolbars) that are
' not in the code base: the menu agents and menu items, the popup and floating windows, the dock area control,
' some elements and special tools. Written from their callers in UltraWinToolbars: only the members they use.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinToolbars

    ''' <summary>Keeps enabled and in-progress state of the manager's events.</summary>
    Public Class ToolbarsEventManager
        Inherits EventManagerBase

        Private ReadOnly _manager As UltraToolbarsManager

        Friend Sub New(ByVal manager As UltraToolbarsManager)
            MyBase.New([Enum].GetValues(GetType(ToolbarEventIds)).Length)
            Me._manager = manager
        End Sub

        Public Function CanFireEvent(ByVal id As ToolbarEventIds) As Boolean
            Return Me.IsEnabled(CInt(id)) AndAlso Not Me.InProgress(CInt(id))
        End Function
    End Class

    ''' <summary>The chevron (more items) button of a toolbar or menu.</summary>
    Public Class ChevronUIElement
        Inherits ImageUIElementBase

        Private _image As Image

        Public Sub New(ByVal parent As UIElement, ByVal image As Image)
            MyBase.New(parent)
            Me._image = image
        End Sub

        Public Overrides Property Image() As Image
            Get
                Return Me._image
            End Get
            Set(ByVal value As Image)
                Me._image = value
            End Set
        End Property
    End Class

    ''' <summary>The area of a task pane toolbar's header that holds the navigation buttons.</summary>
    Public Class NavigationButtonAreaUIElement
        Inherits UIElement

        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub
    End Class

    ''' <summary>The element of a task pane toolbar.</summary>
    Public Class TaskPaneToolbarUIElement
        Inherits UIElement

        Private _toolbar As UltraTaskPaneToolbar
        Private ReadOnly _dockArea As UltraToolbarsDockArea
        Private _toolbarElement As ToolbarUIElement
        Private _pagerElement As Infragistics.Win.Pager.PagerUIElement

        Public Sub New(ByVal parent As UIElement, ByVal toolbar As UltraTaskPaneToolbar, ByVal dockArea As UltraToolbarsDockArea)
            MyBase.New(parent)
            Me._toolbar = toolbar
            Me._dockArea = dockArea
            Me.PrimaryContext = toolbar
        End Sub

        Friend Sub InitializeElement(ByVal toolbar As UltraTaskPaneToolbar)
            Me._toolbar = toolbar
            Me.PrimaryContext = toolbar
            Me.DirtyChildElements()
        End Sub

        ''' <summary>The element of the task pane's header toolbar (its navigation tools).</summary>
        Friend ReadOnly Property ToolbarElement() As ToolbarUIElement
            Get
                If Me._toolbarElement Is Nothing Then Me._toolbarElement = New ToolbarUIElement(Me, Me._toolbar, Me._dockArea)
                Return Me._toolbarElement
            End Get
        End Property

        Protected Overrides Sub PositionChildElements()
            Me.ChildElements.Clear()
            Dim header As ToolbarUIElement = Me.ToolbarElement
            Dim rect As Rectangle = Me.RectInsideBorders
            header.Rect = New Rectangle(rect.X, rect.Y, rect.Width, Math.Min(rect.Height, ToolBase.DEFAULT_TOOL_HEIGHT + 4))
            Me.ChildElements.Add(header)

            ' The selected task pane tool's control goes into the pager, which takes the area under the header.
            Dim selected As ToolBase = Me._toolbar.SelectedTaskPaneTool
            Dim manager As UltraToolbarsManager = Me._toolbar.ToolbarsManager
            If selected Is Nothing OrElse manager Is Nothing Then Return
            Dim root As ToolBase = If(selected.SharedProps.RootTool, selected)
            root.InternalSetToolWithContainedControl(manager.InternalSetToolWithControlHelper(selected, root, Me._dockArea))
            If Me._pagerElement Is Nothing Then Me._pagerElement = New Infragistics.Win.Pager.PagerUIElement(Me, Me._toolbar.PagerInfo)
            Me._pagerElement.Rect = New Rectangle(rect.X, header.Rect.Bottom, rect.Width, rect.Bottom - header.Rect.Bottom)
            Me.ChildElements.Add(Me._pagerElement)
            Dim pager As Control = Me._toolbar.PagerContentControl
            If pager IsNot Nothing Then pager.Bounds = Me._pagerElement.RectInsideBorders
        End Sub

        Public ReadOnly Property Toolbar() As UltraTaskPaneToolbar
            Get
                Return Me._toolbar
            End Get
        End Property
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinToolbars.Design


    ''' <summary>The property grid tab that shows the object selected in the toolbars designer.</summary>
    Friend Class SelectedObjectPropertyTab
        Inherits System.Windows.Forms.Design.PropertyTab

        Public Overrides ReadOnly Property TabName() As String
            Get
                Return "Selected Object"
            End Get
        End Property

        Public Overloads Overrides Function GetProperties(ByVal component As Object, ByVal attributes As Attribute()) As PropertyDescriptorCollection
            Return TypeDescriptor.GetProperties(component, attributes)
        End Function
    End Class

    Friend Class ContextMenuUltraConverter
        Inherits TypeConverter
    End Class

    Friend Class ContainerToolControlConverter
        Inherits ReferenceConverter
        Public Sub New()
            MyBase.New(GetType(Control))
        End Sub

        Public Sub New(ByVal type As Type)
            MyBase.New(type)
        End Sub
    End Class

    Friend Class DockWithinContainerConverter
        Inherits ReferenceConverter
        Public Sub New()
            MyBase.New(GetType(Control))
        End Sub
    End Class

End Namespace
