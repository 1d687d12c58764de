' Stand-in for the control vendor's EditorButtonBase (Infragistics.Win.UltraWinEditors), not in the code base.
' A button shown at a side of an editor's element (ButtonsLeft/ButtonsRight): keyed, visible/enabled, sized from
' its preferred size, drawing itself through the element it creates. Written from the callers in Infragistics.
Imports Infragistics.Shared
Imports System.ComponentModel
Imports System.ComponentModel.Design.Serialization

Namespace Infragistics.Win.UltraWinEditors

    <TypeConverter(GetType(ExpandableObjectConverter))> _
    Public MustInherit Class EditorButtonBase
        Inherits KeyedSubObjectBase

        Private _editor As EmbeddableEditorBase
        Private _visible As Boolean = True
        Private _enabled As Boolean = True
        Private _width As Integer
        Private _preferredSize As Size
        Private _appearance As AppearanceBase
        Private _uiElement As UIElement

        Protected Sub New()
        End Sub

        Protected Sub New(ByVal key As String)
            MyBase.New(key)
        End Sub

        ''' <summary>Ties the button to the editor whose collection holds it (Nothing when it is removed).</summary>
        Friend Sub InitializeEditor(ByVal editor As EmbeddableEditorBase)
            Me._editor = editor
        End Sub

        <Browsable(False)> _
        Public ReadOnly Property Editor() As EmbeddableEditorBase
            Get
                Return Me._editor
            End Get
        End Property

        Public Property Visible() As Boolean
            Get
                Return Me._visible
            End Get
            Set(ByVal value As Boolean)
                If value <> Me._visible Then
                    Me._visible = value
                    Me.NotifyPropChange(EditorButtonPropertyId.Visible)
                End If
            End Set
        End Property

        Public Property Enabled() As Boolean
            Get
                Return Me._enabled
            End Get
            Set(ByVal value As Boolean)
                If value <> Me._enabled Then
                    Me._enabled = value
                    Me.NotifyPropChange(EditorButtonPropertyId.Enabled)
                End If
            End Set
        End Property

        ''' <summary>The width set for the button; 0 uses its preferred width.</summary>
        Public Property Width() As Integer
            Get
                Return Me._width
            End Get
            Set(ByVal value As Integer)
                If value <> Me._width Then
                    Me._width = Math.Max(0, value)
                    Me.NotifyPropChange(EditorButtonPropertyId.Width)
                End If
            End Set
        End Property

        Private _appearances As AppearancesCollection

        ''' <summary>The appearances collection the button's appearance may refer to (the control's).</summary>
        <Browsable(False)> _
        Public Property Appearances() As AppearancesCollection
            Get
                Return Me._appearances
            End Get
            Set(ByVal value As AppearancesCollection)
                Me._appearances = value
            End Set
        End Property

        Public Property Appearance() As AppearanceBase
            Get
                If Me._appearance Is Nothing Then Me._appearance = New Infragistics.Win.Appearance()
                Return Me._appearance
            End Get
            Set(ByVal value As AppearanceBase)
                Me._appearance = value
                Me.NotifyPropChange(EditorButtonPropertyId.Appearance)
            End Set
        End Property

        <Browsable(False)> _
        Public ReadOnly Property HasAppearance() As Boolean
            Get
                Return Me._appearance IsNot Nothing
            End Get
        End Property

        ''' <summary>The width the button takes: the set width, else the preferred width last cached.</summary>
        <Browsable(False)> _
        Public ReadOnly Property WidthResolved() As Integer
            Get
                If Me._width > 0 Then Return Me._width
                If Me._preferredSize.Width > 0 Then Return Me._preferredSize.Width
                Return SystemInformation.VerticalScrollBarWidth
            End Get
        End Property

        Friend Sub CachePreferredSize(ByVal buttonInfo As EditorButtonInfo)
            Me._preferredSize = Me.CalculatePreferredSize(buttonInfo)
        End Sub

        ''' <summary>The width in an element of the given height.</summary>
        Friend Function GetButtonWidth(ByVal height As Integer) As Integer
            If Me._width > 0 Then Return Me._width
            Me._preferredSize = Me.CalculatePreferredSize(Nothing)
            Return Me.WidthResolved
        End Function

        Protected Overridable Function CalculatePreferredSize(ByVal buttonInfo As EditorButtonInfo) As Size
            Return New Size(SystemInformation.VerticalScrollBarWidth, SystemInformation.HorizontalScrollBarHeight)
        End Function

        ''' <summary>The element type the button creates (reused from the last layout when it matches).</summary>
        Protected Friend MustOverride ReadOnly Property UIElementType() As Type

        Protected Friend MustOverride Function CreateUIElement(ByVal previousElement As UIElement, ByVal parentElement As UIElement) As UIElement

        ''' <summary>The element last created for the button.</summary>
        <Browsable(False)> _
        Public ReadOnly Property UIElement() As UIElement
            Get
                If Me._editor Is Nothing OrElse Me._editor.ElementBeingEdited Is Nothing Then Return Me._uiElement
                Dim element As UIElement = Me._editor.ElementBeingEdited.GetDescendant(Me.UIElementType, Me)
                If element IsNot Nothing Then Return element
                Return Me._uiElement
            End Get
        End Property

        Friend Sub SetUIElement(ByVal element As UIElement)
            Me._uiElement = element
        End Sub

        Public MustOverride Function Clone() As Object

        Protected Friend Overridable Sub InitializeFrom(ByVal button As EditorButtonBase)
            Me._visible = button._visible
            Me._enabled = button._enabled
            Me._width = button._width
            If button._appearance IsNot Nothing Then Me._appearance = button._appearance
            Me.Tag = button.Tag
        End Sub

        Protected Overridable Function CreateInstanceDescriptor(ByVal context As ITypeDescriptorContext) As InstanceDescriptor
            Return Nothing
        End Function

        Protected Overridable ReadOnly Property AccessibleRole() As AccessibleRole
            Get
                Return System.Windows.Forms.AccessibleRole.PushButton
            End Get
        End Property

        Friend ReadOnly Property AccessibleRoleInternal() As AccessibleRole
            Get
                Return Me.AccessibleRole
            End Get
        End Property

        Protected Friend Overridable Function CreateAccessibilityInstance(ByVal parent As EmbeddableEditorBase.EmbeddableEditorAccessibleObject) As AccessibleObject
            Return New EditorButtonBaseAccessibleObject(parent, Me).AccessibleObject
        End Function

        Protected Overrides Sub OnDispose()
            Me._editor = Nothing
            MyBase.OnDispose()
        End Sub

        ''' <summary>The accessible object of an editor button.</summary>
        Public Class EditorButtonBaseAccessibleObject
            Inherits AccessibleObjectWrapper

            Private ReadOnly _parent As EmbeddableEditorBase.EmbeddableEditorAccessibleObject
            Private ReadOnly _button As EditorButtonBase

            Public Sub New(ByVal parent As EmbeddableEditorBase.EmbeddableEditorAccessibleObject, ByVal button As EditorButtonBase)
                Me._parent = parent
                Me._button = button
            End Sub

            Public ReadOnly Property Button() As EditorButtonBase
                Get
                    Return Me._button
                End Get
            End Property

            Friend ReadOnly Property InternalParent() As EmbeddableEditorBase.EmbeddableEditorAccessibleObject
                Get
                    Return Me._parent
                End Get
            End Property

            ''' <summary>The button's element, if it is shown.</summary>
            Public ReadOnly Property UIElement() As UIElement
                Get
                    Return Me._button.UIElement
                End Get
            End Property

            Public ReadOnly Property EditorAccessibleObject() As EmbeddableEditorBase.EmbeddableEditorAccessibleObject
                Get
                    Return Me._parent
                End Get
            End Property

            Friend Function MarshallingControl() As Control
                Return Me.GetMarshallingControl()
            End Function

            Protected Overrides Function GetMarshallingControl() As Control
                If Me._parent Is Nothing Then Return Nothing
                Return Me._parent.Owner.GetControl(Me._parent.OwnerContext)
            End Function

            Public Overrides ReadOnly Property Parent() As AccessibleObject
                Get
                    Return Me._parent
                End Get
            End Property

            Public Overrides Property Name() As String
                Get
                    Return Me._button.Key
                End Get
                Set(ByVal value As String)
                End Set
            End Property

            Public Overrides ReadOnly Property Role() As AccessibleRole
                Get
                    Return Me._button.AccessibleRoleInternal
                End Get
            End Property

            Public Overrides ReadOnly Property Bounds() As Rectangle
                Get
                    Dim element As UIElement = Me._button.UIElement
                    If element Is Nothing OrElse element.Control Is Nothing Then Return Rectangle.Empty
                    Return element.Control.RectangleToScreen(element.Rect)
                End Get
            End Property

            Public Overrides ReadOnly Property State() As AccessibleStates
                Get
                    Dim result As AccessibleStates = AccessibleStates.None
                    If Not Me._button.Visible Then result = result Or AccessibleStates.Invisible
                    If Not Me._button.Enabled Then result = result Or AccessibleStates.Unavailable
                    Return result
                End Get
            End Property

            Protected Overrides ReadOnly Property CanPerformDefaultAction() As Boolean
                Get
                    Return Me._button.Enabled AndAlso Me._button.Visible
                End Get
            End Property

            Public Overrides Function GetChildCount() As Integer
                Return 0
            End Function
        End Class
    End Class

End Namespace
