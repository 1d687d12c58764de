' Stand-in for the control vendor's UI element engine (Infragistics.Win: UIElement and the element bases the
' files derive from, UIElementDrawParams, ControlUIElementBase), which is not in the code base. Written from
' the callers in Infragistics. The vendor's drawing engine is a renderer and is not rebuilt: elements paint plainly
' (back colour, image, border, text) and route mouse and key input to the element under the pointer.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging

Namespace Infragistics.Win

    Public Class UIElementsCollection
        Inherits CollectionBase

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal initialCapacity As Integer)
            MyBase.New(initialCapacity)
        End Sub

        ''' <summary>Disposes the elements left in the collection and empties it.</summary>
        Public Sub DisposeElements()
            For Each element As UIElement In Me.InnerList.ToArray()
                If element IsNot Nothing Then element.Dispose()
            Next
            Me.Clear()
        End Sub

        ' Callers blank out a slot (Item(i) = Nothing) while they re-use elements from an old collection.
        Protected Overrides Sub OnValidate(ByVal value As Object)
            If value IsNot Nothing AndAlso Not TypeOf value Is UIElement Then Throw New ArgumentException("value")
        End Sub

        Public Function Add(ByVal element As UIElement) As Integer
            Return Me.List.Add(element)
        End Function

        Public Sub Insert(ByVal index As Integer, ByVal element As UIElement)
            Me.List.Insert(index, element)
        End Sub

        Public Sub Remove(ByVal element As UIElement)
            Me.List.Remove(element)
        End Sub

        Public Function Contains(ByVal element As UIElement) As Boolean
            Return Me.List.Contains(element)
        End Function

        Public Function IndexOf(ByVal element As UIElement) As Integer
            Return Me.List.IndexOf(element)
        End Function

        Default Public Property Item(ByVal index As Integer) As UIElement
            Get
                Return CType(Me.List(index), UIElement)
            End Get
            Set(ByVal value As UIElement)
                Me.List(index) = value
            End Set
        End Property

        Public Function ToArray() As UIElement()
            Dim a(Me.Count - 1) As UIElement
            Me.List.CopyTo(a, 0)
            Return a
        End Function
    End Class

    ''' <summary>The widths of the four borders of an element.</summary>
    Public Enum UIElementInputType
        MouseClick
        MouseDoubleClick
        MouseHover
        MouseWheel
        MouseDownUp
    End Enum

    Public Structure UIElementBorderWidths
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer

        Public Sub New(ByVal left As Integer, ByVal top As Integer, ByVal right As Integer, ByVal bottom As Integer)
            Me.Left = left
            Me.Top = top
            Me.Right = right
            Me.Bottom = bottom
        End Sub
    End Structure

    ''' <summary>A rectangular piece of a control's surface that draws itself and takes input; elements nest.</summary>
    Partial Public MustInherit Class UIElement
        Implements IDisposable

        Protected Friend parentElement As UIElement
        Protected Friend rectValue As Rectangle
        Protected Friend childElementsCollection As UIElementsCollection
        Private _childrenDirty As Boolean = True
        Private _dirtyRecursive As Boolean
        Private _enabled As Boolean = True
        Private _primaryContext As Object
        Private _accessible As AccessibleObject

        Protected Sub New(ByVal parent As UIElement)
            Me.parentElement = parent
        End Sub

        Public Overridable ReadOnly Property Parent() As UIElement
            Get
                Return Me.parentElement
            End Get
        End Property

        Friend Sub SetParent(ByVal parent As UIElement)
            Me.parentElement = parent
        End Sub

        Public Overridable Property Rect() As Rectangle
            Get
                Return Me.rectValue
            End Get
            Set(ByVal value As Rectangle)
                If value <> Me.rectValue Then
                    Me.rectValue = value
                    Me._childrenDirty = True
                End If
            End Set
        End Property

        Public ReadOnly Property ClipRect() As Rectangle
            Get
                Dim r As Rectangle = Me.Rect
                Dim p As UIElement = Me.parentElement
                While p IsNot Nothing
                    r.Intersect(p.Rect)
                    p = p.parentElement
                End While
                Return r
            End Get
        End Property

        Public Property PrimaryContext() As Object
            Get
                Return Me._primaryContext
            End Get
            Set(ByVal value As Object)
                Me._primaryContext = value
            End Set
        End Property

        Public ReadOnly Property ChildElements() As UIElementsCollection
            Get
                If Me.childElementsCollection Is Nothing Then Me.childElementsCollection = New UIElementsCollection()
                Return Me.childElementsCollection
            End Get
        End Property

        Public ReadOnly Property HasChildElements() As Boolean
            Get
                Return Me.childElementsCollection IsNot Nothing AndAlso Me.childElementsCollection.Count > 0
            End Get
        End Property

        Public Overridable ReadOnly Property Control() As Control
            Get
                Dim ce As ControlUIElementBase = Me.ControlElement
                If ce Is Nothing Then Return Nothing
                Return ce.Control
            End Get
        End Property

        Public ReadOnly Property ControlElement() As ControlUIElementBase
            Get
                Dim e As UIElement = Me
                While e IsNot Nothing
                    If TypeOf e Is ControlUIElementBase Then Return CType(e, ControlUIElementBase)
                    e = e.parentElement
                End While
                Return Nothing
            End Get
        End Property

        Public Overridable Property Enabled() As Boolean
            Get
                If Not Me._enabled Then Return False
                If Me.parentElement IsNot Nothing Then Return Me.parentElement.Enabled
                Dim c As Control = Me.Control
                Return c Is Nothing OrElse c.Enabled
            End Get
            Set(ByVal value As Boolean)
                Me._enabled = value
            End Set
        End Property

        Public ReadOnly Property IsMouseOver() As Boolean
            Get
                Dim ce As ControlUIElementBase = Me.ControlElement
                If ce Is Nothing Then Return False
                Dim e As UIElement = ce.LastElementEntered
                While e IsNot Nothing
                    If e Is Me Then Return True
                    e = e.parentElement
                End While
                Return False
            End Get
        End Property

        Public Overridable ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                Return UIElementBorderStyle.None
            End Get
        End Property

        Public Overridable ReadOnly Property BorderSides() As Border3DSide
            Get
                Return Border3DSide.All
            End Get
        End Property

        Public Overridable ReadOnly Property RectInsideBorders() As Rectangle
            Get
                Dim w As UIElementBorderWidths = DrawUtility.CalculateBorderWidths(Me.BorderStyle, Me.BorderSides, Me)
                Dim r As Rectangle = Me.Rect
                Return New Rectangle(r.X + w.Left, r.Y + w.Top, Math.Max(0, r.Width - w.Left - w.Right), Math.Max(0, r.Height - w.Top - w.Bottom))
            End Get
        End Property

        Public Overridable ReadOnly Property Region() As Region
            Get
                Return Nothing
            End Get
        End Property

        Public Overridable ReadOnly Property Cursor() As Cursor
            Get
                Return Nothing
            End Get
        End Property

        Public Overridable ReadOnly Property IsAccessibleElement() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overridable ReadOnly Property AccessibilityInstance() As AccessibleObject
            Get
                If Me._accessible Is Nothing Then Me._accessible = Me.CreateAccessibilityInstance()
                Return Me._accessible
            End Get
        End Property

        Protected Overridable Function CreateAccessibilityInstance() As AccessibleObject
            Return New UIElementAccessibleObject(Me, Me.GetType().Name, Nothing)
        End Function

        ''' <summary>The first ancestor (or this element) of the given type.</summary>
        Public Function GetAncestor(ByVal type As Type) As UIElement
            Dim e As UIElement = Me
            While e IsNot Nothing
                If type.IsInstanceOfType(e) Then Return e
                e = e.parentElement
            End While
            Return Nothing
        End Function

        ''' <summary>The first descendant (or this element) of the given type.</summary>
        Public Function GetDescendant(ByVal type As Type) As UIElement
            If type.IsInstanceOfType(Me) Then Return Me
            Me.VerifyChildElements()
            If Me.childElementsCollection Is Nothing Then Return Nothing
            ' A child's layout may change this element's children: walk a copy.
            For Each child As UIElement In Me.childElementsCollection.ToArray()
                Dim found As UIElement = child.GetDescendant(type)
                If found IsNot Nothing Then Return found
            Next
            Return Nothing
        End Function

        ''' <summary>The nearest context object of the given type, this element's first, then its ancestors'.</summary>
        Public Function GetContext(ByVal type As Type) As Object
            Dim e As UIElement = Me
            While e IsNot Nothing
                If e._primaryContext IsNot Nothing AndAlso type.IsInstanceOfType(e._primaryContext) Then Return e._primaryContext
                e = e.parentElement
            End While
            Return Nothing
        End Function

        Public Sub DirtyChildElements()
            Me.DirtyChildElements(True)
        End Sub

        ''' <summary>The children lay out again, and the children kept lay themselves out too; invalidate repaints the element.</summary>
        Public Overridable Sub DirtyChildElements(ByVal invalidate As Boolean)
            Me._childrenDirty = True
            Me._dirtyRecursive = True
            If invalidate Then Me.Invalidate()
        End Sub

        Public Sub VerifyChildElements()
            Me.VerifyChildElements(False)
        End Sub

        Public Sub VerifyChildElements(ByVal recursive As Boolean)
            If Me._childrenDirty Then
                Me._childrenDirty = False
                Dim deep As Boolean = Me._dirtyRecursive
                Me._dirtyRecursive = False
                Dim ce As ControlUIElementBase = Me.ControlElement
                Dim creation As IUIElementCreationFilter = If(ce Is Nothing OrElse ce.UltraControl Is Nothing, Nothing, ce.UltraControl.CreationFilter)
                If creation Is Nothing OrElse Not creation.BeforeCreateChildElements(Me) Then
                    Me.PositionChildElements()
                End If
                If creation IsNot Nothing Then creation.AfterCreateChildElements(Me)
                If Me.childElementsCollection IsNot Nothing Then
                    For Each child As UIElement In Me.childElementsCollection
                        child.parentElement = Me
                        If deep Then child._childrenDirty = True : child._dirtyRecursive = True
                    Next
                End If
            End If
            If recursive AndAlso Me.childElementsCollection IsNot Nothing Then
                ' A child's layout may re-lay out this element (and so replace its children): walk a copy.
                For Each child As UIElement In Me.childElementsCollection.ToArray()
                    If child IsNot Nothing Then child.VerifyChildElements(True)
                Next
            End If
        End Sub

        Protected Overridable Sub PositionChildElements()
        End Sub

        Public Overridable Overloads Sub Invalidate()
            Dim c As Control = Me.Control
            If c IsNot Nothing AndAlso c.IsHandleCreated Then c.Invalidate(Me.Rect)
        End Sub

        Public Sub Offset(ByVal deltaX As Integer, ByVal deltaY As Integer)
            Me.Offset(deltaX, deltaY, True)
        End Sub

        Public Overridable Sub Offset(ByVal deltaX As Integer, ByVal deltaY As Integer, ByVal recursive As Boolean)
            Dim r As Rectangle = Me.rectValue
            r.Offset(deltaX, deltaY)
            Me.rectValue = r
            If recursive AndAlso Me.childElementsCollection IsNot Nothing Then
                For Each child As UIElement In Me.childElementsCollection
                    child.Offset(deltaX, deltaY, True)
                Next
            End If
        End Sub

        ''' <summary>The deepest element under the point (coordinates of the control).</summary>
        Public Overridable Function ElementFromPoint(ByVal point As Point) As UIElement
            If Not Me.GetHitTest(point) Then Return Nothing
            Me.VerifyChildElements()
            If Me.childElementsCollection IsNot Nothing Then
                For i As Integer = Me.childElementsCollection.Count - 1 To 0 Step -1
                    Dim found As UIElement = Me.childElementsCollection(i).ElementFromPoint(point)
                    If found IsNot Nothing Then Return found
                Next
            End If
            Return Me
        End Function

        Protected Overridable Function GetHitTest(ByVal point As Point) As Boolean
            Return Me.Rect.Contains(point)
        End Function

        Friend Function InternalGetHitTest(ByVal point As Point) As Boolean
            Return Me.GetHitTest(point)
        End Function

#Region "Appearance"

        ''' <summary>Resolves this element's appearance: its own settings first, then its ancestors'.</summary>
        Protected Overridable Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If Me.parentElement IsNot Nothing AndAlso requestedProps <> 0 Then
                Me.parentElement.InitAppearance(appearance, requestedProps)
            End If
        End Sub

        Public Sub ResolveAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Me.InitAppearance(appearance, requestedProps)
        End Sub

        Friend Function GetResolvedAppearance() As AppearanceData
            Dim data As New AppearanceData()
            Dim flags As AppearancePropFlags = AppearancePropFlags.AllRender
            Me.InitAppearance(data, flags)
            Dim c As Control = Me.Control
            If c IsNot Nothing Then
                If (flags And AppearancePropFlags.ForeColor) <> 0 Then data.ForeColor = c.ForeColor
                If (flags And AppearancePropFlags.BackColor) <> 0 AndAlso Me.parentElement Is Nothing Then data.BackColor = c.BackColor
            End If
            If data.ForeColor.IsEmpty Then data.ForeColor = SystemColors.ControlText
            Return data
        End Function

#End Region

#Region "Drawing"

        Protected Overridable ReadOnly Property ClipSelf() As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Overridable ReadOnly Property ClipChildren() As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Overridable ReadOnly Property ClipRectChildren() As Rectangle
            Get
                Return Me.RectInsideBorders
            End Get
        End Property

        Protected Overridable ReadOnly Property DrawsFocusRect() As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Overridable ReadOnly Property DrawsImageBackground() As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Overridable ReadOnly Property WantsDrawNotifications() As Boolean
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property IsDrawing() As Boolean
            Get
                Dim ce As ControlUIElementBase = Me.ControlElement
                Return ce IsNot Nothing AndAlso ce.drawing
            End Get
        End Property

        ''' <summary>Draws this element and then its children, each clipped to the invalid area.</summary>
        Friend Sub DrawElement(ByRef parentParams As UIElementDrawParams)
            Me.VerifyChildElements()
            If Me.Rect.Width <= 0 OrElse Me.Rect.Height <= 0 Then Return
            If Not parentParams.InvalidRect.IntersectsWith(Me.Rect) Then Return

            Dim drawParams As UIElementDrawParams = parentParams
            drawParams.Element = Me
            drawParams.AppearanceData = Me.GetResolvedAppearance()
            Dim filter As IUIElementDrawFilter = drawParams.DrawFilter

            Dim state As GraphicsState = drawParams.Graphics.Save()
            Try
                If Me.ClipSelf Then drawParams.Graphics.SetClip(Me.Rect, CombineMode.Intersect)
                If Not Me.FilterDraw(filter, DrawPhase.BeforeDrawElement, drawParams) Then
                    If Not Me.DrawTheme(drawParams) Then
                        If Not Me.FilterDraw(filter, DrawPhase.BeforeDrawBackColor, drawParams) Then Me.DrawBackColor(drawParams)
                        If Me.DrawsImageBackground AndAlso Not Me.FilterDraw(filter, DrawPhase.BeforeDrawImageBackground, drawParams) Then Me.DrawImageBackground(drawParams)
                        If Not Me.FilterDraw(filter, DrawPhase.BeforeDrawBorders, drawParams) Then Me.DrawBorders(drawParams)
                    End If
                    If Not Me.FilterDraw(filter, DrawPhase.BeforeDrawImage, drawParams) Then Me.DrawImage(drawParams)
                    If Not Me.FilterDraw(filter, DrawPhase.BeforeDrawForeground, drawParams) Then Me.DrawForeground(drawParams)
                    If Not Me.FilterDraw(filter, DrawPhase.BeforeDrawChildElements, drawParams) AndAlso Me.childElementsCollection IsNot Nothing Then
                        Dim childState As GraphicsState = drawParams.Graphics.Save()
                        If Me.ClipChildren Then drawParams.Graphics.SetClip(Me.ClipRectChildren, CombineMode.Intersect)
                        For Each child As UIElement In Me.childElementsCollection.ToArray()
                            If Me.WantsDrawNotifications Then Me.BeforeDrawChild(drawParams, DrawPhase.BeforeDrawElement)
                            Dim childParams As UIElementDrawParams = drawParams
                            childParams.InvalidRect = Me.IntersectChildElementInvalidRect(child, drawParams.InvalidRect)
                            child.DrawElement(childParams)
                            If Me.WantsDrawNotifications Then Me.AfterDrawChild(drawParams, DrawPhase.AfterDrawElement)
                        Next
                        drawParams.Graphics.Restore(childState)
                    End If
                    If Me.DrawsFocusRect AndAlso Not Me.FilterDraw(filter, DrawPhase.BeforeDrawFocus, drawParams) Then Me.DrawFocus(drawParams)
                    Me.FilterDraw(filter, DrawPhase.AfterDrawElement, drawParams)
                End If
            Finally
                drawParams.Graphics.Restore(state)
            End Try
        End Sub

        Private Function FilterDraw(ByVal filter As IUIElementDrawFilter, ByVal phase As DrawPhase, ByRef drawParams As UIElementDrawParams) As Boolean
            If filter Is Nothing Then Return False
            Dim phases As DrawPhase() = filter.GetPhasesToFilter(drawParams)
            If phases Is Nothing OrElse Array.IndexOf(phases, phase) < 0 Then Return False
            Return filter.DrawElement(phase, drawParams)
        End Function

        Protected Overridable Function IntersectChildElementInvalidRect(ByVal element As UIElement, ByVal invalidRect As Rectangle) As Rectangle
            Return invalidRect
        End Function

        Protected Overridable Sub BeforeDrawChild(ByRef drawParams As UIElementDrawParams, ByVal phase As DrawPhase)
        End Sub

        Protected Overridable Sub AfterDrawChild(ByRef drawParams As UIElementDrawParams, ByVal phase As DrawPhase)
        End Sub

        Protected Overridable Function DrawTheme(ByRef drawParams As UIElementDrawParams) As Boolean
            Return False
        End Function

        Protected Overridable Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
            drawParams.DrawBackColor(drawParams.AppearanceData, Me.Rect, drawParams.InvalidRect, Me.Enabled, drawParams.AlphaBlendMode)
        End Sub

        Protected Overridable Sub DrawImageBackground(ByRef drawParams As UIElementDrawParams)
            Dim img As Image = drawParams.AppearanceData.ImageBackground
            If img IsNot Nothing Then drawParams.Graphics.DrawImage(img, Me.RectInsideBorders)
        End Sub

        Protected Overridable Sub DrawImage(ByRef drawParams As UIElementDrawParams)
        End Sub

        Protected Overridable Sub DrawBorders(ByRef drawParams As UIElementDrawParams)
            drawParams.DrawBorders(Me.BorderStyle, Me.BorderSides, drawParams.AppearanceData.BorderColor, Me.Rect, drawParams.InvalidRect)
        End Sub

        Protected Overridable Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
        End Sub

        Protected Overridable Sub DrawFocus(ByRef drawParams As UIElementDrawParams)
            Dim c As Control = Me.Control
            If c IsNot Nothing AndAlso c.Focused Then drawParams.DrawFocusRectangle(Rectangle.Inflate(Me.RectInsideBorders, -1, -1))
        End Sub

        Protected Friend Overridable Sub AdjustImageAttributes(ByRef drawParams As UIElementDrawParams, ByVal attributes As ImageAttributes)
        End Sub

#End Region

#Region "Input"

        Protected Overridable Function OnMouseDown(ByVal e As MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
            Return False
        End Function

        Protected Overridable Function OnMouseUp(ByVal e As MouseEventArgs) As Boolean
            Return False
        End Function

        Protected Overridable Sub OnMouseMove(ByVal e As MouseEventArgs)
        End Sub

        Protected Overridable Sub OnMouseEnter()
        End Sub

        Protected Overridable Sub OnMouseLeave()
        End Sub

        Protected Overridable Sub OnMouseHover()
        End Sub

        Protected Overridable Sub OnDoubleClick(ByVal adjustableArea As Boolean)
        End Sub

        Protected Overridable Sub OnCaptureAborted()
        End Sub

        Protected Overridable Sub OnControlFocus(ByRef focusedElement As ControlUIElementBase)
        End Sub

        Protected Overridable Sub OnMouseDragBegin(ByVal x As Integer, ByVal y As Integer)
        End Sub

        Protected Overridable Sub OnMouseDragMove(ByVal x As Integer, ByVal y As Integer)
        End Sub

        Protected Overridable Sub OnMouseDragEnd(ByVal cancel As Boolean)
        End Sub

        Public Overridable ReadOnly Property CancelCaptureOnEscape() As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overridable Function PointInAdjustableArea(ByVal point As Point) As Boolean
            Return False
        End Function

        Friend Function InternalMouseDown(ByVal e As MouseEventArgs, ByRef capture As UIElement) As Boolean
            Return Me.OnMouseDown(e, Me.PointInAdjustableArea(New Point(e.X, e.Y)), capture)
        End Function

        Friend Function InternalMouseUp(ByVal e As MouseEventArgs) As Boolean
            Return Me.OnMouseUp(e)
        End Function

        Friend Sub InternalMouseMove(ByVal e As MouseEventArgs)
            Me.OnMouseMove(e)
        End Sub

        Friend Sub InternalMouseEnter()
            Me.OnMouseEnter()
        End Sub

        Friend Sub InternalMouseLeave()
            Me.OnMouseLeave()
        End Sub

        Friend Sub InternalDoubleClick()
            Me.OnDoubleClick(False)
        End Sub

        Friend Sub InternalMouseHover()
            Me.OnMouseHover()
        End Sub

        Friend Sub InternalCaptureAborted()
            Me.OnCaptureAborted()
        End Sub

#End Region

        Private _disposed As Boolean

        Public ReadOnly Property Disposed() As Boolean
            Get
                Return Me._disposed
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            If Me._disposed Then Return
            Me._disposed = True
            Me.OnDispose()
        End Sub

        Public Function Contains(ByVal point As Point) As Boolean
            Return Me.Rect.Contains(point)
        End Function

        Public Function PointInElement(ByVal point As Point, ByVal ignoreRegion As Boolean) As Boolean
            If Not ignoreRegion AndAlso Me.Region IsNot Nothing Then Return Me.Region.IsVisible(point)
            Return Me.Rect.Contains(point)
        End Function

        Public Function HitTest(ByVal x As Integer, ByVal y As Integer) As AccessibleObject
            Dim c As Control = Me.Control
            Dim pt As New Point(x, y)
            If c IsNot Nothing AndAlso c.IsHandleCreated Then pt = c.PointToClient(pt)
            Dim e As UIElement = Me.ElementFromPoint(pt)
            If e Is Nothing Then Return Nothing
            Return e.AccessibilityInstance
        End Function

        Public Overridable Overloads Sub Invalidate(ByVal recursive As Boolean)
            Me.Invalidate()
        End Sub

        Public Function ElementFromPoint(ByVal point As Point, ByVal inputType As UIElementInputType) As UIElement
            Return Me.ElementFromPoint(point)
        End Function

        Public Overridable Function GetBorderWidths(ByVal style As UIElementBorderStyle, ByVal sides As Border3DSide) As UIElementBorderWidths
            Return DrawUtility.CalculateBorderWidths(style, sides, Me)
        End Function

        ''' <summary>The two end points of the given side of this element's rectangle.</summary>
        Protected Sub GetStartAndEndPointsFromBorder3DSide(ByRef firstPoint As Point, ByRef secondPoint As Point, ByVal side As Border3DSide)
            Dim r As Rectangle = Me.Rect
            Select Case side
                Case Border3DSide.Left
                    firstPoint = New Point(r.Left, r.Top) : secondPoint = New Point(r.Left, r.Bottom - 1)
                Case Border3DSide.Right
                    firstPoint = New Point(r.Right - 1, r.Top) : secondPoint = New Point(r.Right - 1, r.Bottom - 1)
                Case Border3DSide.Bottom
                    firstPoint = New Point(r.Left, r.Bottom - 1) : secondPoint = New Point(r.Right - 1, r.Bottom - 1)
                Case Else
                    firstPoint = New Point(r.Left, r.Top) : secondPoint = New Point(r.Right - 1, r.Top)
            End Select
        End Sub

        Protected Overridable Sub OnDispose()
            If Me.childElementsCollection IsNot Nothing Then
                For Each child As UIElement In Me.childElementsCollection.ToArray()
                    If child.parentElement Is Me Then child.Dispose()
                Next
                Me.childElementsCollection.Clear()
            End If
        End Sub
    End Class

    ''' <summary>The element that covers a whole control: paints it and feeds it the control's mouse input.</summary>
    Partial Public MustInherit Class ControlUIElementBase
        Inherits UIElement

        Private ReadOnly _control As Control
        Private ReadOnly _ultraControl As IUltraControl
        Friend drawing As Boolean
        Private _lastEntered As UIElement
        Private WithEvents _hoverTimer As Timer
        Private _capture As UIElement
        Private _mouseDownElement As UIElement
        Private _hooked As Boolean

        Protected Sub New(ByVal control As Control, ByVal ultraControl As IUltraControl)
            MyBase.New(Nothing)
            Me._control = control
            Me._ultraControl = ultraControl
            If control IsNot Nothing Then
                Me.rectValue = New Rectangle(Point.Empty, control.ClientSize)
                AddHandler control.MouseDown, AddressOf Me.Control_MouseDown
                AddHandler control.MouseUp, AddressOf Me.Control_MouseUp
                AddHandler control.MouseMove, AddressOf Me.Control_MouseMove
                AddHandler control.MouseLeave, AddressOf Me.Control_MouseLeave
                AddHandler control.DoubleClick, AddressOf Me.Control_DoubleClick
                AddHandler control.Resize, AddressOf Me.Control_Resize
                Me._hooked = True
            End If
        End Sub

        Public Overrides ReadOnly Property Control() As Control
            Get
                Return Me._control
            End Get
        End Property

        Public ReadOnly Property UltraControl() As IUltraControl
            Get
                Return Me._ultraControl
            End Get
        End Property

        Friend ReadOnly Property LastElementEntered() As UIElement
            Get
                Return Me._lastEntered
            End Get
        End Property

        Public ReadOnly Property ElementWithMouseCapture() As UIElement
            Get
                Return Me._capture
            End Get
        End Property

        Public Overridable ReadOnly Property CurrentCursor() As Cursor
            Get
                Dim e As UIElement = Me._lastEntered
                Dim filter As IUIElementCursorFilter = If(Me._ultraControl Is Nothing, Nothing, Me._ultraControl.CursorFilter)
                If filter IsNot Nothing AndAlso e IsNot Nothing Then
                    Dim c As Cursor = filter.BeforeSetCursor(e)
                    If c IsNot Nothing Then Return c
                End If
                While e IsNot Nothing
                    If e.Cursor IsNot Nothing Then Return e.Cursor
                    e = e.Parent
                End While
                If Me._ultraControl IsNot Nothing Then Return Me._ultraControl.DefaultCursor
                Return Nothing
            End Get
        End Property

        Public Overrides Property Rect() As Rectangle
            Get
                Return MyBase.Rect
            End Get
            Set(ByVal value As Rectangle)
                MyBase.Rect = value
            End Set
        End Property

        ''' <summary>Paints the control: lays the elements out to the control's client area and draws them.</summary>
        Public Sub Draw(ByVal graphics As Graphics, ByVal invalidRectangle As Rectangle, ByVal doubleBuffer As Boolean, ByVal alphaBlendMode As AlphaBlendMode)
            If Me._control IsNot Nothing Then Me.Rect = New Rectangle(Point.Empty, Me._control.ClientSize)
            Me.drawing = True
            Try
                Dim dp As New UIElementDrawParams(graphics, Me, invalidRectangle, alphaBlendMode)
                Me.DrawElement(dp)
            Finally
                Me.drawing = False
            End Try
        End Sub

        ''' <summary>Performs, in order, the actions the control's key action mappings give the key in the current state.</summary>
        Public Overridable Sub ProcessKeyDown(ByVal control As Control, ByVal e As KeyEventArgs)
            Dim special As SpecialKeys = If(e.Shift, SpecialKeys.Shift, 0) Or If(e.Control, SpecialKeys.Ctrl, 0) Or If(e.Alt, SpecialKeys.Alt, 0)
            For Each mapping As KeyActionMappingBase In Me.GetKeyActionMappingsForKeyCode(e.KeyCode, special)
                If Me.PerformKeyAction(mapping.ActionCode, e.Shift, e.Control) Then e.Handled = True
            Next
        End Sub

        ''' <summary>Ends a mouse capture held by an element (its capture is aborted).</summary>
        Public Sub TerminateCapture()
            Dim c As UIElement = Me._capture
            Me._capture = Nothing
            If c IsNot Nothing Then c.InternalCaptureAborted()
        End Sub

        ''' <summary>The key action mappings of the control that apply to a key in the current state (none when the control has no mappings).</summary>
        Public Overridable Function GetKeyActionMappingsForKeyCode(ByVal keyCode As Keys, ByVal specialKeys As SpecialKeys) As KeyActionMappingBase()
            Dim mappings As KeyActionMappingBase() = Nothing
            If Me.KeyActionMappings IsNot Nothing Then mappings = Me.KeyActionMappings.GetActionMappings(keyCode, Me.CurrentState, specialKeys)
            If mappings Is Nothing Then Return New KeyActionMappingBase() {}
            Return mappings
        End Function

        Private Sub Control_Resize(ByVal sender As Object, ByVal e As EventArgs)
            Me.Rect = New Rectangle(Point.Empty, Me._control.ClientSize)
            Me.DirtyChildElements(False)
        End Sub

        Private Sub Control_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
            If Me.OnPreMouseDown(New MouseMessageInfo(e)) Then Return
            Me.VerifyChildElements(True)
            Dim target As UIElement = Me.ElementFromPoint(New Point(e.X, e.Y))
            Me._mouseDownElement = target
            Dim capture As UIElement = Nothing
            While target IsNot Nothing
                If target.InternalMouseDown(e, capture) Then Exit While
                target = target.Parent
            End While
            Me._capture = capture
            If capture IsNot Nothing Then _withCapture = Me
        End Sub

        Private Sub Control_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
            Dim target As UIElement = Me._capture
            Me._capture = Nothing
            If target IsNot Nothing Then
                target.InternalMouseUp(e)
                Return
            End If
            target = Me.ElementFromPoint(New Point(e.X, e.Y))
            Dim over As UIElement = target
            While target IsNot Nothing
                If target.InternalMouseUp(e) Then Exit While
                target = target.Parent
            End While
            If target Is Nothing AndAlso over IsNot Nothing AndAlso over Is Me._mouseDownElement Then over.InternalClick()
        End Sub

        Private Sub Control_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
            Me.VerifyChildElements(True)
            Dim over As UIElement = Me.ElementFromPoint(New Point(e.X, e.Y))
            If over IsNot Me._lastEntered Then Me.ChangeEntered(over)
            If Me._capture IsNot Nothing Then
                Me._capture.InternalMouseMove(e)
            ElseIf over IsNot Nothing Then
                over.InternalMouseMove(e)
            End If
        End Sub

        Private Sub Control_MouseLeave(ByVal sender As Object, ByVal e As EventArgs)
            Me.ChangeEntered(Nothing)
        End Sub

        Private Sub ChangeEntered(ByVal over As UIElement)
            Dim old As UIElement = Me._lastEntered
            Me._lastEntered = over
            ' Mono raises a control's MouseHover once per entry: each element entered gets its own hover time.
            If Me._hoverTimer Is Nothing Then Me._hoverTimer = New Timer()
            Me._hoverTimer.Stop()
            Me._hoverTimer.Interval = SystemInformation.MouseHoverTime
            If over IsNot Nothing Then Me._hoverTimer.Start()
            Dim e As UIElement = old
            While e IsNot Nothing
                If over Is Nothing OrElse Not Me.IsAncestorOrSelf(e, over) Then
                    e.InternalMouseLeave()
                    If Me._ultraControl IsNot Nothing Then Me._ultraControl.FireMouseLeaveElement(New UIElementEventArgs(e))
                End If
                e = e.Parent
            End While
            e = over
            While e IsNot Nothing
                If old Is Nothing OrElse Not Me.IsAncestorOrSelf(e, old) Then
                    e.InternalMouseEnter()
                    If Me._ultraControl IsNot Nothing Then Me._ultraControl.FireMouseEnterElement(New UIElementEventArgs(e))
                End If
                e = e.Parent
            End While
        End Sub

        ''' <summary>The mouse rests on the element entered: the hover goes to it and up its parents.</summary>
        Private Sub HoverTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles _hoverTimer.Tick
            Me._hoverTimer.Stop()
            Dim element As UIElement = Me._lastEntered
            While element IsNot Nothing
                element.InternalMouseHover()
                element = element.Parent
            End While
        End Sub

        Private Function IsAncestorOrSelf(ByVal ancestor As UIElement, ByVal element As UIElement) As Boolean
            While element IsNot Nothing
                If element Is ancestor Then Return True
                element = element.Parent
            End While
            Return False
        End Function

        Private Sub Control_DoubleClick(ByVal sender As Object, ByVal e As EventArgs)
            If Me._lastEntered IsNot Nothing Then Me._lastEntered.InternalDoubleClick()
        End Sub

        Protected Overrides Sub OnDispose()
            If Me._hooked Then
                RemoveHandler Me._control.MouseDown, AddressOf Me.Control_MouseDown
                RemoveHandler Me._control.MouseUp, AddressOf Me.Control_MouseUp
                RemoveHandler Me._control.MouseMove, AddressOf Me.Control_MouseMove
                RemoveHandler Me._control.MouseLeave, AddressOf Me.Control_MouseLeave
                RemoveHandler Me._control.DoubleClick, AddressOf Me.Control_DoubleClick
                RemoveHandler Me._control.Resize, AddressOf Me.Control_Resize
                Me._hooked = False
            End If
            If Me._hoverTimer IsNot Nothing Then Me._hoverTimer.Dispose()
            MyBase.OnDispose()
        End Sub
    End Class

    ''' <summary>Accessible object of an element.</summary>
    Public Class UIElementAccessibleObject
        Inherits AccessibleObject

        Private ReadOnly _element As UIElement
        Private ReadOnly _name As String
        Private ReadOnly _role As AccessibleRole = AccessibleRole.Client
        Private ReadOnly _description As String

        Public Sub New(ByVal element As UIElement, ByVal name As String, ByVal description As String)
            Me._element = element
            Me._name = name
            Me._description = description
        End Sub

        Public Sub New(ByVal element As UIElement, ByVal role As AccessibleRole)
            Me.New(element, role, Nothing)
        End Sub

        Public Sub New(ByVal element As UIElement, ByVal role As AccessibleRole, ByVal name As String)
            Me._element = element
            Me._role = role
            Me._name = name
        End Sub

        Public ReadOnly Property UIElement() As UIElement
            Get
                Return Me._element
            End Get
        End Property

        Public ReadOnly Property AccessibleObject() As AccessibleObject
            Get
                Return Me
            End Get
        End Property

        Public Overrides Property Name() As String
            Get
                Return Me._name
            End Get
            Set(ByVal value As String)
            End Set
        End Property

        Public Overrides ReadOnly Property Description() As String
            Get
                Return Me._description
            End Get
        End Property

        Public Overrides ReadOnly Property Role() As AccessibleRole
            Get
                Return Me._role
            End Get
        End Property

        Public Overrides ReadOnly Property Bounds() As Rectangle
            Get
                Dim c As Control = Me._element.Control
                If c Is Nothing OrElse Not c.IsHandleCreated Then Return Me._element.Rect
                Return c.RectangleToScreen(Me._element.Rect)
            End Get
        End Property

        Public Overrides ReadOnly Property Parent() As AccessibleObject
            Get
                Dim p As UIElement = Me._element.Parent
                If p Is Nothing Then
                    Dim c As Control = Me._element.Control
                    Return If(c Is Nothing, Nothing, c.AccessibilityObject)
                End If
                Return p.AccessibilityInstance
            End Get
        End Property

        Public Overrides ReadOnly Property State() As AccessibleStates
            Get
                Dim s As AccessibleStates = AccessibleStates.None
                If Not Me._element.Enabled Then s = s Or AccessibleStates.Unavailable
                If Me._element.IsMouseOver Then s = s Or AccessibleStates.HotTracked
                Return s
            End Get
        End Property
    End Class

    ''' <summary>What an element needs while drawing: the graphics, the resolved appearance and plain drawing helpers.</summary>
    Partial Public Structure UIElementDrawParams
        Private _graphics As Graphics
        Private _element As UIElement
        Private _controlElement As ControlUIElementBase
        Private _invalidRect As Rectangle
        Private _appearanceData As AppearanceData
        Private _alphaBlendMode As AlphaBlendMode

        Public Sub New(ByVal graphics As Graphics, ByVal controlElement As ControlUIElementBase, ByVal invalidRect As Rectangle, ByVal alphaBlendMode As AlphaBlendMode)
            Me._graphics = graphics
            Me._controlElement = controlElement
            Me._element = controlElement
            Me._invalidRect = invalidRect
            Me._alphaBlendMode = alphaBlendMode
        End Sub

        Public ReadOnly Property Graphics() As Graphics
            Get
                Return Me._graphics
            End Get
        End Property

        Public Property Element() As UIElement
            Get
                Return Me._element
            End Get
            Set(ByVal value As UIElement)
                Me._element = value
            End Set
        End Property

        Public ReadOnly Property ControlElement() As ControlUIElementBase
            Get
                Return Me._controlElement
            End Get
        End Property

        Public Property InvalidRect() As Rectangle
            Get
                Return Me._invalidRect
            End Get
            Set(ByVal value As Rectangle)
                Me._invalidRect = value
            End Set
        End Property

        Public Property AppearanceData() As AppearanceData
            Get
                Return Me._appearanceData
            End Get
            Set(ByVal value As AppearanceData)
                Me._appearanceData = value
            End Set
        End Property

        Public ReadOnly Property AlphaBlendMode() As AlphaBlendMode
            Get
                Return Me._alphaBlendMode
            End Get
        End Property

        Friend ReadOnly Property DrawFilter() As IUIElementDrawFilter
            Get
                If Me._controlElement Is Nothing OrElse Me._controlElement.UltraControl Is Nothing Then Return Nothing
                Return Me._controlElement.UltraControl.DrawFilter
            End Get
        End Property

        Public Function GetPen(ByVal penType As DrawCache.PenType, ByVal color As Color) As Pen
            Return DrawCache.GetPen(penType, color)
        End Function

        Public Sub DrawBackColor(ByVal appearance As AppearanceData, ByVal rect As Rectangle, ByVal invalidRect As Rectangle, ByVal enabled As Boolean, ByVal alphaBlendMode As AlphaBlendMode)
            DrawUtility.DrawBackColor(If(Me._controlElement Is Nothing, Nothing, Me._controlElement.Control), Me._graphics, appearance, rect, invalidRect, enabled, alphaBlendMode)
        End Sub

        Public Sub DrawBackColor(ByVal appearance As AppearanceData, ByVal rect As Rectangle, ByVal invalidRect As Rectangle, ByVal enabled As Boolean, ByVal blend As System.Drawing.Drawing2D.Blend)
            Me.DrawBackColor(appearance, rect, invalidRect, enabled, Me._alphaBlendMode)
        End Sub

        Public Sub DrawButtonBorders(ByVal buttonStyle As UIElementButtonStyle, ByVal buttonState As UIElementButtonState, ByVal sides As Border3DSide, ByVal rect As Rectangle, ByVal invalidRect As Rectangle, ByVal isDefault As Boolean)
            Me.DrawButtonBorders(buttonStyle, buttonState, rect)
        End Sub

        Public Sub DrawBackColor(ByVal rect As Rectangle)
            Me.DrawBackColor(Me._appearanceData, rect, Me._invalidRect, True, Me._alphaBlendMode)
        End Sub

        Public Sub DrawBorders(ByVal borderStyle As UIElementBorderStyle, ByVal sides As Border3DSide, ByVal borderColor As Color, ByVal rect As Rectangle, ByVal invalidRect As Rectangle)
            DrawUtility.DrawBorders(Me._graphics, borderStyle, sides, borderColor, rect)
        End Sub

        Public Sub DrawBorders(ByVal borderStyle As UIElementBorderStyle, ByVal sides As Border3DSide, ByVal rect As Rectangle)
            DrawUtility.DrawBorders(Me._graphics, borderStyle, sides, Me._appearanceData.BorderColor, rect)
        End Sub

        Public Sub DrawButtonBorders(ByVal buttonStyle As UIElementButtonStyle, ByVal buttonState As UIElementButtonState, ByVal rect As Rectangle)
            Dim pressed As Boolean = (buttonState And (UIElementButtonState.MouseDown Or UIElementButtonState.StateButtonDown Or UIElementButtonState.Pressed)) <> 0
            Select Case buttonStyle
                Case UIElementButtonStyle.Borderless, UIElementButtonStyle.FlatBorderless
                Case UIElementButtonStyle.Flat
                    DrawUtility.DrawBorders(Me._graphics, UIElementBorderStyle.Solid, Border3DSide.All, Me._appearanceData.BorderColor, rect)
                Case Else
                    ControlPaint.DrawBorder3D(Me._graphics, rect, If(pressed, Border3DStyle.SunkenOuter, Border3DStyle.Raised))
            End Select
        End Sub

        Public Sub DrawFocusRectangle(ByVal rect As Rectangle)
            If rect.Width > 0 AndAlso rect.Height > 0 Then ControlPaint.DrawFocusRectangle(Me._graphics, rect)
        End Sub

        Public Sub DrawFocusRectangle(ByVal rect As Rectangle, ByVal foreColor As Color, ByVal backColor As Color)
            If rect.Width > 0 AndAlso rect.Height > 0 Then ControlPaint.DrawFocusRectangle(Me._graphics, rect, foreColor, backColor)
        End Sub

        Public Sub DrawImage(ByVal image As Image, ByVal rect As Rectangle, ByVal scaled As Boolean, ByVal attributes As ImageAttributes, ByVal maintainAspectRatio As Boolean, ByVal drawShadow As Boolean, ByVal shadowColor As Color, ByVal shadowStartAlpha As Integer, ByVal shadowEndAlpha As Integer, ByVal shadowDepth As Integer)
            Me.DrawImage(image, rect, scaled, attributes)
        End Sub

        Public Sub DrawImage(ByVal image As Image, ByVal rect As Rectangle, ByVal scaled As Boolean, ByVal attributes As ImageAttributes, ByVal clip As Rectangle)
            Me.DrawImage(image, rect, scaled, attributes)
        End Sub

        Public Sub DrawImage(ByVal image As Image, ByVal rect As Rectangle, ByVal scaled As Boolean, ByVal attributes As ImageAttributes)
            If image Is Nothing Then Return
            If attributes Is Nothing Then
                Me._graphics.DrawImage(image, rect)
            Else
                Me._graphics.DrawImage(image, rect, 0, 0, image.Width, image.Height, GraphicsUnit.Pixel, attributes)
            End If
        End Sub

        ''' <summary>Draws a bitmap from the assembly's resources, if it is there; a missing resource draws nothing.</summary>
        Public Sub DrawImageResource(ByVal resourceName As String, ByVal type As Type, ByVal srcRect As Rectangle, ByVal destRect As Rectangle, ByVal attributes As ImageAttributes)
            Dim s As IO.Stream = type.Assembly.GetManifestResourceStream(resourceName)
            If s Is Nothing Then Return
            Using bmp As New Bitmap(s)
                Me._graphics.DrawImage(bmp, destRect, srcRect.X, srcRect.Y, srcRect.Width, srcRect.Height, GraphicsUnit.Pixel, attributes)
            End Using
        End Sub

        ''' <summary>Draws an arrow (triangle) pointing in the scroll direction, centred in rect.</summary>
        Public Sub DrawArrowIndicator(ByVal direction As ScrollButton, ByVal rect As Rectangle, ByVal size As Size, ByVal offset As Size, ByVal bold As Boolean, ByVal filled As Boolean, ByVal hollow As Boolean)
            Dim r As Rectangle = rect
            r.Offset(offset.Width, offset.Height)
            DrawUtility.DrawArrow(Me._graphics, direction, r, Me._appearanceData.GetForeColor(Me._element Is Nothing OrElse Me._element.Enabled))
        End Sub

        Public Sub DrawArrowIndicator(ByVal direction As ScrollButton, ByVal rect As Rectangle, ByVal size As Size, ByVal buttonState As UIElementButtonState, ByVal buttonStyle As UIElementButtonStyle, ByVal buttonType As UIElementButtonType, ByVal baseSizeOnSystem As Boolean, ByVal bold As Boolean)
            Me.DrawArrowIndicator(direction, rect, size, DrawCache.GetButtonImageOffset(buttonState, buttonStyle, buttonType), bold, True, False)
        End Sub

        Public Sub DrawArrowIndicator(ByVal direction As ScrollButton, ByVal rect As Rectangle, ByVal size As Size, ByVal buttonState As UIElementButtonState, ByVal buttonStyle As UIElementButtonStyle, ByVal buttonType As UIElementButtonType, ByVal baseSizeOnSystem As Boolean, ByVal bold As Boolean, ByVal hollow As Boolean)
            Me.DrawArrowIndicator(direction, rect, size, DrawCache.GetButtonImageOffset(buttonState, buttonStyle, buttonType), bold, Not hollow, hollow)
        End Sub

        Public Sub DrawXPStyleArrowIndicator(ByVal direction As ScrollButton, ByVal buttonState As UIElementButtonState, ByVal rect As Rectangle)
            Me.DrawArrowIndicator(direction, rect, rect.Size, Size.Empty, False, True, False)
        End Sub
    End Structure

End Namespace
