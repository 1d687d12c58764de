' Stand-in for the control vendor's missing pieces of its Misc library and the component bases it builds on
' (Infragistics.Win.UltraComponentBase, Infragistics.Win.Misc: UltraComponentBase, ControlLayoutManagerBase,
' ControlLayoutItem, GroupBoxContentAreaUIElement, DropDownButtonControlUIElement, the Misc enums and designer
' shells), which are not in the code base. Written from the callers in Infragistics.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports Infragistics.Win.Layout

Namespace Infragistics.Win

    ''' <summary>A component of the suite: change notification to listeners and initialisation state.</summary>
    <ToolboxItem(False), DesignTimeVisible(True)> _
    Public MustInherit Class UltraComponentBase
        Inherits Component
        Implements ISupportInitialize

        Private _initializing As Boolean

        Public Event SubObjectPropChanged As Infragistics.Shared.SubObjectPropChangeEventHandler

        Protected Sub New()
        End Sub

        Protected Sub New(ByVal container As IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Protected Overridable Sub NotifyPropChange(ByVal propId As Object)
            Me.NotifyPropChange(propId, Nothing)
        End Sub

        Protected Overridable Sub NotifyPropChange(ByVal propId As Object, ByVal trigger As Infragistics.Shared.PropChangeInfo)
            RaiseEvent SubObjectPropChanged(New Infragistics.Shared.PropChangeInfo(Me, propId, trigger))
        End Sub

        Public ReadOnly Property IsInitializing() As Boolean
            Get
                Return Me._initializing
            End Get
        End Property

        Public Overridable Sub BeginInit() Implements ISupportInitialize.BeginInit
            Me._initializing = True
        End Sub

        Public Overridable Sub EndInit() Implements ISupportInitialize.EndInit
            Me._initializing = False
            Me.OnEndInit()
        End Sub

        Protected Overridable Sub OnEndInit()
        End Sub
    End Class

    Public Enum UltraComponentPropIds
        Visible
        Enabled
    End Enum

    ''' <summary>Stand-in for the core's tool tip window: a borderless top-most form.</summary>
    Public Class ToolTipForm
        Inherits Form

        Private ReadOnly _toolTip As ToolTip
        Private ReadOnly _owningControl As Control

        Public Sub New()
            Me.FormBorderStyle = FormBorderStyle.None
            Me.ShowInTaskbar = False
            Me.StartPosition = FormStartPosition.Manual
        End Sub

        Public Sub New(ByVal toolTip As ToolTip, ByVal owningControl As Control)
            Me.New()
            Me._toolTip = toolTip
            Me._owningControl = owningControl
        End Sub

        Protected Overridable ReadOnly Property IsFullTrust() As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Friend Overridable Property DisplayShadow() As Boolean
            Get
                Return False
            End Get
            Set(ByVal value As Boolean)
            End Set
        End Property
    End Class

End Namespace

Namespace Infragistics.Win.Misc

    Public Enum GroupBoxViewStyle
        [Default]
        Office2000
        XP
        Office2003
        VisualStudio2005
    End Enum

    Public Enum GroupBoxHeaderPosition
        [Default]
        TopInsideBorder
        TopOnBorder
        TopOutsideBorder
        BottomInsideBorder
        BottomOnBorder
        BottomOutsideBorder
        LeftInsideBorder
        LeftOnBorder
        LeftOutsideBorder
        RightInsideBorder
        RightOnBorder
        RightOutsideBorder
        Top = TopOnBorder
    End Enum

    Public Enum GroupBoxBorderStyle
        [Default]
        None
        Rectangular3D
        RectangularDoubleSolid
        RectangularInset
        RectangularRaised
        RectangularSolid
        Rounded
        Header3D
        HeaderDoubleSolid
        HeaderSolid
        Parallel3D
        ParallelDoubleSolid
        ParallelSolid
    End Enum

    Public Enum GroupBoxCaptionAlignment
        Near
        Center
        Far
    End Enum

    Public Enum GroupBoxVerticalTextOrientation
        [Default]
        BottomToTop
        TopToBottom
    End Enum

    Public Enum GroupBoxExpansionIndicator
        None
        Near
        Far
        AtStart
    End Enum

    Public Enum GroupBoxHeaderClickAction
        [Default]
        None
        ToggleExpansion
    End Enum

    Public Enum GroupBoxEventId
        ExpandedStateChanging
        ExpandedStateChanged
    End Enum

    Public Enum SplitButtonDisplayStyle
        SplitButton
        DropDownButtonOnly
    End Enum

    Public Enum ControlLayoutManagerPropertyIds
        ContainerControl
        Orientation
        HorizontalGap
        VerticalGap
        Alignment
        WrapItems
        ExpandToFitWidth
        ExpandToFitHeight
        LayoutItem
    End Enum

    ''' <summary>Component base of the Misc library.</summary>
    Public MustInherit Class UltraComponentBase
        Inherits Infragistics.Win.UltraComponentBase

        Protected Sub New()
        End Sub

        Protected Sub New(ByVal container As IContainer)
            MyBase.New(container)
        End Sub
    End Class

    ''' <summary>A control of the container as a layout item: its preferred size and a constraint.</summary>
    Public Class ControlLayoutItem
        Implements IBoundsLayoutItem

        Private ReadOnly _control As Control
        Private _constraint As Object
        Private _preferredSize As Size

        Public Sub New(ByVal control As Control)
            Me._control = control
        End Sub

        Public ReadOnly Property Control() As Control
            Get
                Return Me._control
            End Get
        End Property

        Public Property Constraint() As Object
            Get
                Return Me._constraint
            End Get
            Set(ByVal value As Object)
                Me._constraint = value
            End Set
        End Property

        Public Property PreferredSize() As Size
            Get
                If Me._preferredSize.IsEmpty Then Return Me._control.Size
                Return Me._preferredSize
            End Get
            Set(ByVal value As Size)
                Me._preferredSize = value
            End Set
        End Property

        Public Function ShouldSerializePreferredSize() As Boolean
            Return Not Me._preferredSize.IsEmpty
        End Function

        Private ReadOnly Property ILayoutItem_PreferredSize() As Size Implements ILayoutItem.PreferredSize
            Get
                Return Me.PreferredSize
            End Get
        End Property

        Private ReadOnly Property ILayoutItem_MinimumSize() As Size Implements ILayoutItem.MinimumSize
            Get
                Return Me._control.MinimumSize
            End Get
        End Property

        Private ReadOnly Property ILayoutItem_IsVisible() As Boolean Implements ILayoutItem.IsVisible
            Get
                ' Control.Visible reads False while the container is hidden: count the item then.
                Return Me._control.Visible OrElse Me._control.Parent Is Nothing OrElse Not Me._control.Parent.Visible
            End Get
        End Property

        Private Sub ILayoutItem_SetBounds(ByVal bounds As Rectangle) Implements IBoundsLayoutItem.SetBounds
            Me._control.Bounds = bounds
        End Sub
    End Class

    ''' <summary>
    ''' A component that lays out the child controls of a container control with a layout manager, again each
    ''' time the container lays out (resizes, adds or removes a control).
    ''' </summary>
    <Designer(GetType(Infragistics.Win.Misc.Design.ControlLayoutManagerDesigner))> _
    Public MustInherit Class ControlLayoutManagerBase
        Inherits UltraComponentBase

        Private _container As Control
        Private _layoutManager As LayoutManagerBase
        Private ReadOnly _items As New Dictionary(Of Control, ControlLayoutItem)()
        Private _inLayout As Boolean

        Protected Sub New()
        End Sub

        Protected Sub New(ByVal container As IContainer)
            MyBase.New(container)
        End Sub

        Protected MustOverride Function CreateLayoutManager() As LayoutManagerBase
        Protected MustOverride Sub InitializeConstraint(ByVal cli As ControlLayoutItem)

        Public ReadOnly Property LayoutManager() As LayoutManagerBase
            Get
                If Me._layoutManager Is Nothing Then Me._layoutManager = Me.CreateLayoutManager()
                Return Me._layoutManager
            End Get
        End Property

        <DefaultValue(CType(Nothing, Object))> _
        Public Property ContainerControl() As Control
            Get
                Return Me._container
            End Get
            Set(ByVal value As Control)
                If value Is Me._container Then Return
                If value IsNot Nothing AndAlso Not Me.IsValidControlContainer(value, False) Then Throw New ArgumentException("The control cannot contain controls.")
                If Me._container IsNot Nothing Then
                    RemoveHandler Me._container.Layout, AddressOf Me.OnContainerLayout
                    RemoveHandler Me._container.ControlAdded, AddressOf Me.OnContainerControlsChanged
                    RemoveHandler Me._container.ControlRemoved, AddressOf Me.OnContainerControlsChanged
                End If
                Me._container = value
                If value IsNot Nothing Then
                    AddHandler value.Layout, AddressOf Me.OnContainerLayout
                    AddHandler value.ControlAdded, AddressOf Me.OnContainerControlsChanged
                    AddHandler value.ControlRemoved, AddressOf Me.OnContainerControlsChanged
                End If
                Me.InternalReloadControlList()
                Me.NotifyPropChange(ControlLayoutManagerPropertyIds.ContainerControl)
            End Set
        End Property

        ''' <summary>A control that can hold other controls (any control when checkChildren is False).</summary>
        Public Overridable Function IsValidControlContainer(ByVal control As Control, ByVal checkChildren As Boolean) As Boolean
            If control Is Nothing Then Return False
            Return Not checkChildren OrElse TypeOf control Is ContainerControl OrElse TypeOf control Is Panel OrElse TypeOf control Is GroupBox OrElse control.Controls.Count > 0
        End Function

        ''' <summary>The layout item of a control, made (with its constraint initialised) when create is True.</summary>
        Protected Function GetControlLayoutItem(ByVal control As Control, ByVal create As Boolean) As ControlLayoutItem
            Dim cli As ControlLayoutItem = Nothing
            If control Is Nothing Then Return Nothing
            If Not Me._items.TryGetValue(control, cli) AndAlso create Then
                cli = New ControlLayoutItem(control)
                Me.InitializeConstraint(cli)
                Me._items(control) = cli
            End If
            Return cli
        End Function

        ''' <summary>Syncs the layout items with the container's controls and lays them out.</summary>
        Friend Sub InternalReloadControlList()
            Dim present As New List(Of Control)()
            If Me._container IsNot Nothing Then
                For Each c As Control In Me._container.Controls
                    present.Add(c)
                    Dim cli As ControlLayoutItem = Me.GetControlLayoutItem(c, True)
                    If Not Me.LayoutManager.LayoutItems.Contains(cli) Then Me.LayoutManager.LayoutItems.Add(cli, cli.Constraint)
                Next
            End If
            For Each c As Control In New List(Of Control)(Me._items.Keys)
                If Not present.Contains(c) Then
                    Dim cli As ControlLayoutItem = Me._items(c)
                    Me.LayoutManager.LayoutItems.Remove(cli)
                    Me._items.Remove(c)
                    Me.OnControlLayoutItemRemoved(cli)
                End If
            Next
            Me.PerformLayout(True)
        End Sub

        Protected Overridable Sub OnControlLayoutItemRemoved(ByVal layoutItem As ControlLayoutItem)
        End Sub

        Public Sub PerformLayout()
            Me.PerformLayout(True)
        End Sub

        Public Sub PerformLayout(ByVal force As Boolean)
            Me.PerformLayout(force, False)
        End Sub

        Public Sub PerformLayout(ByVal force As Boolean, ByVal reloadConstraints As Boolean)
            If Me._container Is Nothing OrElse Me._inLayout OrElse (Me.IsInitializing AndAlso Not force) Then Return
            Me._inLayout = True
            Try
                If reloadConstraints Then
                    For Each cli As ControlLayoutItem In Me._items.Values
                        If Me.LayoutManager.LayoutItems.Contains(cli) Then Me.LayoutManager.LayoutItems.SetConstraint(cli, cli.Constraint)
                    Next
                End If
                Me.LayoutManager.LayoutContainer(Me._container.DisplayRectangle)
            Finally
                Me._inLayout = False
            End Try
        End Sub

        Protected Sub SubObjectPropChangeHandler(ByVal propChangeInfo As Infragistics.Shared.PropChangeInfo)
            Me.OnSubObjectPropChanged(propChangeInfo)
        End Sub

        Protected Overridable Sub OnSubObjectPropChanged(ByVal propChangeInfo As Infragistics.Shared.PropChangeInfo)
            Me.PerformLayout(True)
        End Sub

        Protected Overrides Sub OnEndInit()
            Me.PerformLayout(True, True)
        End Sub

        Private Sub OnContainerLayout(ByVal sender As Object, ByVal e As LayoutEventArgs)
            Me.PerformLayout(False)
        End Sub

        Private Sub OnContainerControlsChanged(ByVal sender As Object, ByVal e As ControlEventArgs)
            Me.InternalReloadControlList()
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then Me.ContainerControl = Nothing
            MyBase.Dispose(disposing)
        End Sub
    End Class

    ''' <summary>The content area of a group box: the element the panel's background and controls sit on.</summary>
    Public Class GroupBoxContentAreaUIElement
        Inherits UIElement

        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub

        Private ReadOnly Property GroupBox() As UltraGroupBox
            Get
                Return TryCast(Me.Control, UltraGroupBox)
            End Get
        End Property

        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If Me.GroupBox IsNot Nothing Then Me.GroupBox.ResolveContentAreaAppearance(appearance, requestedProps)
            MyBase.InitAppearance(appearance, requestedProps)
        End Sub

        ''' <summary>The group box's border, drawn plainly: its resolved style as a rectangle, a pair of lines or nothing.</summary>
        Protected Overrides Sub DrawBorders(ByRef drawParams As UIElementDrawParams)
            Dim gb As UltraGroupBox = Me.GroupBox
            If gb Is Nothing Then Return
            Dim color As Color = drawParams.AppearanceData.BorderColor
            Dim r As Rectangle = Me.Rect
            Select Case gb.BorderStyleResolved
                Case GroupBoxBorderStyle.None, GroupBoxBorderStyle.Header3D, GroupBoxBorderStyle.HeaderDoubleSolid, GroupBoxBorderStyle.HeaderSolid
                Case GroupBoxBorderStyle.Rectangular3D
                    drawParams.DrawBorders(UIElementBorderStyle.Etched, Border3DSide.All, color, r, drawParams.InvalidRect)
                Case GroupBoxBorderStyle.RectangularInset
                    drawParams.DrawBorders(UIElementBorderStyle.Inset, Border3DSide.All, color, r, drawParams.InvalidRect)
                Case GroupBoxBorderStyle.RectangularRaised
                    drawParams.DrawBorders(UIElementBorderStyle.Raised, Border3DSide.All, color, r, drawParams.InvalidRect)
                Case GroupBoxBorderStyle.Parallel3D, GroupBoxBorderStyle.ParallelDoubleSolid, GroupBoxBorderStyle.ParallelSolid
                    drawParams.DrawBorders(UIElementBorderStyle.Solid, Border3DSide.Top Or Border3DSide.Bottom, color, r, drawParams.InvalidRect)
                Case Else
                    drawParams.DrawBorders(UIElementBorderStyle.Solid, Border3DSide.All, color, r, drawParams.InvalidRect)
            End Select
        End Sub

        Public ReadOnly Property BackgroundElem() As UIElement
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property BorderElem() As UIElement
            Get
                Return Me
            End Get
        End Property
    End Class

    ''' <summary>The control element of an UltraDropDownButton: holds the split button and shares button state.</summary>
    Public Class DropDownButtonControlUIElement
        Inherits ControlUIElementBase

        Private _splitButton As SplitButtonUIElement
        Private _lastState As UIElementButtonState

        Public Sub New(ByVal button As UltraDropDownButton)
            MyBase.New(button, button)
        End Sub

        Public ReadOnly Property Button() As UltraDropDownButton
            Get
                Return TryCast(Me.Control, UltraDropDownButton)
            End Get
        End Property

        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                Return UIElementBorderStyle.None
            End Get
        End Property

        ''' <summary>While any part of the split button is pressed, both parts draw with that state.</summary>
        Friend Function GetDropDownButtonState(ByVal state As UIElementButtonState) As UIElementButtonState
            Return state Or (Me._lastState And UIElementButtonState.MouseOver)
        End Function

        Friend Function GetPrimaryButtonState(ByVal state As UIElementButtonState) As UIElementButtonState
            Return Me.GetDropDownButtonState(state)
        End Function

        Friend Sub NotifyButtonStateChanged(ByVal element As UIElement)
            Dim b As ButtonUIElementBase = TryCast(element, ButtonUIElementBase)
            If b IsNot Nothing Then Me._lastState = b.ButtonState
            Me.Invalidate()
        End Sub

        Protected Overrides Sub PositionChildElements()
            Me.ChildElements.Clear()
            If Me._splitButton Is Nothing Then Me._splitButton = New SplitButtonUIElement(Me)
            Me._splitButton.Rect = Me.RectInsideBorders
            Me._splitButton.DirtyChildElements(False)
            Me.ChildElements.Add(Me._splitButton)
        End Sub
    End Class

    ''' <summary>The string customizer the Misc library's SR consults first.</summary>
    Friend NotInheritable Class ResourceCustomizerLocator
        Private Shared ReadOnly _customizer As New Infragistics.Shared.ResourceCustomizer()

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property Customizer() As Infragistics.Shared.ResourceCustomizer
            Get
                Return _customizer
            End Get
        End Property
    End Class

    Partial Friend NotInheritable Class SR
        ''' <summary>The resource string of a key, or Nothing when the key has none.</summary>
        Public Shared Function LookupResource(ByVal name As String) As String
            Dim text As String = SR.GetString(name)
            Return If(String.IsNullOrEmpty(text), Nothing, text)
        End Function
    End Class

End Namespace

Namespace Infragistics.Win.Misc.Design

    ''' <summary>Designer shell named by AutoSizeControlBase.</summary>
    Public Class AutoSizeControlBaseDesigner
        Inherits UltraControlDesigner
    End Class

    ''' <summary>Designer shell named by UltraDropDownButton.</summary>
    Public Class UltraDropDownButtonDesigner
        Inherits UltraControlDesigner
    End Class

End Namespace
