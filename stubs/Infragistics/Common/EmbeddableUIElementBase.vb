' Stand-in for the control vendor's EmbeddableUIElementBase (Infragistics.Win), which is not in the code base.
' The element an embeddable editor shows for one owner context: it knows its owner, context and editor, passes
' mouse downs to the owner and starts edit mode on a click when the owner wants that. Written from the callers
' in Infragistics.
Namespace Infragistics.Win

    Public MustInherit Class EmbeddableUIElementBase
        Inherits UIElement

        Private _owner As EmbeddableEditorOwnerBase
        Private _editor As EmbeddableEditorBase
        Private _ownerContext As Object
        Private _includeEditElements As Boolean = True
        Private _reserveSpaceForEditElements As Boolean = True
        Private _drawOuterBorders As Boolean = True
        Private _isToolTip As Boolean
        Private _hotTracking As Boolean

        Protected Sub New(ByVal parentElement As UIElement, ByVal owner As EmbeddableEditorOwnerBase, ByVal editor As EmbeddableEditorBase, ByVal ownerContext As Object)
            MyBase.New(parentElement)
            Me._owner = owner
            Me._editor = editor
            Me._ownerContext = ownerContext
        End Sub

        ''' <summary>Points the element at (maybe) another owner context, as when an element is reused.</summary>
        Public Overridable Sub Initialize(ByVal owner As EmbeddableEditorOwnerBase, ByVal editor As EmbeddableEditorBase, ByVal ownerContext As Object, ByVal includeEditElements As Boolean, ByVal reserveSpaceForEditElements As Boolean, ByVal drawOuterBorders As Boolean, ByVal isToolTip As Boolean)
            Me._owner = owner
            Me._editor = editor
            Me._ownerContext = ownerContext
            Me._includeEditElements = includeEditElements
            Me._reserveSpaceForEditElements = reserveSpaceForEditElements
            Me._drawOuterBorders = drawOuterBorders
            Me._isToolTip = isToolTip
            Me.DirtyChildElements(False)
        End Sub

        Public ReadOnly Property Owner() As EmbeddableEditorOwnerBase
            Get
                Return Me._owner
            End Get
        End Property

        Public ReadOnly Property OwnerContext() As Object
            Get
                Return Me._ownerContext
            End Get
        End Property

        Public ReadOnly Property Editor() As EmbeddableEditorBase
            Get
                Return Me._editor
            End Get
        End Property

        Public ReadOnly Property IncludeEditElements() As Boolean
            Get
                Return Me._includeEditElements
            End Get
        End Property

        Public ReadOnly Property ReserveSpaceForEditElements() As Boolean
            Get
                Return Me._reserveSpaceForEditElements
            End Get
        End Property

        Public ReadOnly Property DrawOuterBorders() As Boolean
            Get
                Return Me._drawOuterBorders
            End Get
        End Property

        Public ReadOnly Property IsToolTip() As Boolean
            Get
                Return Me._isToolTip
            End Get
        End Property

        ''' <summary>True while this element is the one its editor edits.</summary>
        Public ReadOnly Property IsInEditMode() As Boolean
            Get
                Return Me._editor IsNot Nothing AndAlso Me._editor.ElementBeingEdited Is Me
            End Get
        End Property

        Public ReadOnly Property IsHotTracking() As Boolean
            Get
                Return Me._hotTracking
            End Get
        End Property

        ''' <summary>The outermost embeddable element this one sits in (itself if none).</summary>
        Public ReadOnly Property HighestLevelEmbeddableElement() As EmbeddableUIElementBase
            Get
                Dim result As EmbeddableUIElementBase = Me
                Dim element As UIElement = Me.Parent
                While element IsNot Nothing
                    If TypeOf element Is EmbeddableUIElementBase Then result = DirectCast(element, EmbeddableUIElementBase)
                    element = element.Parent
                End While
                Return result
            End Get
        End Property

        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                Dim style As UIElementBorderStyle = UIElementBorderStyle.None
                If Me._drawOuterBorders AndAlso Me._owner IsNot Nothing AndAlso Me._owner.GetBorderStyle(Me._ownerContext, style) Then Return style
                Return UIElementBorderStyle.None
            End Get
        End Property

        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If Me._owner IsNot Nothing Then
                Me._owner.ResolveAppearance(Me._ownerContext, appearance, requestedProps, EmbeddableEditorArea.Default, Me._hotTracking, Nothing)
            End If
            MyBase.InitAppearance(appearance, requestedProps)
        End Sub

        Public Overrides Property Enabled() As Boolean
            Get
                If Me._owner Is Nothing Then Return MyBase.Enabled
                Return Me._owner.IsEnabled(Me._ownerContext)
            End Get
            Set(ByVal value As Boolean)
                MyBase.Enabled = value
            End Set
        End Property

        ''' <summary>Raised when the mouse goes down on the element, before the element handles it.</summary>
        Public Event MouseDown As EmbeddableMouseDownEventHandler

        ''' <summary>Tells the listeners and the owner of a mouse down; True when one of them ate it.</summary>
        Protected Function RaiseMouseDown(ByVal e As MouseEventArgs) As Boolean
            Dim args As New EmbeddableMouseDownEventArgs(Me, False, e)
            RaiseEvent MouseDown(Me, args)
            If Me._owner IsNot Nothing Then Me._owner.OnEditorMouseDown(Me, args)
            Return args.EatMessage
        End Function

        ''' <summary>Tells the listeners and the owner of a mouse down on one of the element's parts (a button
        ''' when isButton); True when one of them ate it.</summary>
        Public Function RaiseMouseDownEvent(ByVal element As UIElement, ByVal e As MouseEventArgs, ByVal isButton As Boolean) As Boolean
            Dim args As New EmbeddableMouseDownEventArgs(Me, isButton, e)
            RaiseEvent MouseDown(Me, args)
            If Me._owner IsNot Nothing Then Me._owner.OnEditorMouseDown(Me, args)
            Return args.EatMessage
        End Function

        ''' <summary>Raised when the mouse goes up on one of the element's parts.</summary>
        Public Event MouseUp As EmbeddableMouseEventHandler

        ''' <summary>Tells the listeners of a mouse up on one of the element's parts (a button when isButton); True
        ''' when one of them handled it.</summary>
        Public Function RaiseMouseUpEvent(ByVal element As UIElement, ByVal e As MouseEventArgs, ByVal isButton As Boolean) As Boolean
            Dim args As New EmbeddableMouseEventArgs(e, isButton)
            RaiseEvent MouseUp(Me, args)
            Return args.Handled
        End Function

        ''' <summary>Tells the owner of a double click on one of the element's parts (a button when isButton).</summary>
        Public Sub RaiseDoubleClickEvent(ByVal element As UIElement, ByVal isButton As Boolean)
            If Me._owner IsNot Nothing Then Me._owner.OnEditorDoubleClick(Me, New EmbeddableClickEventArgs(isButton))
        End Sub

        Protected Overrides Function OnMouseDown(ByVal e As MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
            Dim args As New EmbeddableMouseDownEventArgs(Me, False, e)
            RaiseEvent MouseDown(Me, args)
            If Me._owner IsNot Nothing Then Me._owner.OnEditorMouseDown(Me, args)
            If args.EatMessage Then Return True
            If e.Button = MouseButtons.Left AndAlso Me._editor IsNot Nothing AndAlso Not Me.IsInEditMode AndAlso _
               Me._owner IsNot Nothing AndAlso Me._owner.EnterEditModeOnClick(Me._ownerContext) Then
                Me._editor.EnteringEditFromMouseClick = True
                Me._editor.EnterEditMode(Me)
                Return True
            End If
            Return MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)
        End Function

        Protected Overrides Sub OnDoubleClick(ByVal adjustableArea As Boolean)
            If Me._owner IsNot Nothing Then Me._owner.OnEditorDoubleClick(Me, New EmbeddableClickEventArgs(False))
            MyBase.OnDoubleClick(adjustableArea)
        End Sub

        Protected Overrides Sub OnMouseEnter()
            Me._hotTracking = True
            If Me._owner IsNot Nothing AndAlso Me._owner.IsHotTrackingEnabled(Me._ownerContext) Then Me.Invalidate()
            MyBase.OnMouseEnter()
        End Sub

        Protected Overrides Sub OnMouseLeave()
            Me._hotTracking = False
            If Me._owner IsNot Nothing AndAlso Me._owner.IsHotTrackingEnabled(Me._ownerContext) Then Me.Invalidate()
            MyBase.OnMouseLeave()
        End Sub
    End Class

End Namespace
