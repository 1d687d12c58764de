' Stand-in part of the control vendor's UIElement (Infragistics.Win; the rest is stubs/Infragistics/UIElement.vb):
' the helper with which an element's PositionChildElements reuses an element of its last layout. Written from the
' callers in Infragistics.
Namespace Infragistics.Win

    Partial Public MustInherit Class UIElement

        ''' <summary>Whether point is in the element (in its region when it has one).</summary>
        Public Function PointInElement(ByVal point As Point) As Boolean
            Return Me.PointInElement(point, False)
        End Function

        ''' <summary>
        ''' The accessible object of the element navdir leads to, going only between elements of the given types: the
        ''' next or previous such element in the parent's whole subtree (in layout order), or the first or last such child.
        ''' </summary>
        Public Function Navigate(ByVal navdir As AccessibleNavigation, ByVal types As Type()) As AccessibleObject
            Dim candidates As New ArrayList()
            Select Case navdir
                Case AccessibleNavigation.FirstChild, AccessibleNavigation.LastChild
                    CollectElementsOfTypes(Me, types, candidates)
                    If candidates.Count = 0 Then Return Nothing
                    Dim pick As UIElement = CType(candidates(If(navdir = AccessibleNavigation.FirstChild, 0, candidates.Count - 1)), UIElement)
                    Return pick.AccessibilityInstance
            End Select
            Dim root As UIElement = Me.Parent
            If root Is Nothing Then Return Nothing
            While root.Parent IsNot Nothing AndAlso Not TypeOf root Is ControlUIElementBase
                root = root.Parent
            End While
            CollectElementsOfTypes(root, types, candidates)
            Dim index As Integer = candidates.IndexOf(Me)
            If index < 0 Then Return Nothing
            Select Case navdir
                Case AccessibleNavigation.Next, AccessibleNavigation.Right, AccessibleNavigation.Down
                    If index + 1 < candidates.Count Then Return CType(candidates(index + 1), UIElement).AccessibilityInstance
                Case AccessibleNavigation.Previous, AccessibleNavigation.Left, AccessibleNavigation.Up
                    If index > 0 Then Return CType(candidates(index - 1), UIElement).AccessibilityInstance
            End Select
            Return Nothing
        End Function

        Private Shared Sub CollectElementsOfTypes(ByVal parent As UIElement, ByVal types As Type(), ByVal list As ArrayList)
            If Not parent.HasChildElements Then Return
            For Each child As UIElement In parent.ChildElements
                If child Is Nothing Then Continue For
                Dim matches As Boolean = False
                For Each t As Type In types
                    If t.IsInstanceOfType(child) Then matches = True : Exit For
                Next
                If matches Then
                    list.Add(child)
                Else
                    CollectElementsOfTypes(child, types, list)
                End If
            Next
        End Sub

        ''' <summary>The first element of type (or derived, unless exactMatch) in elements, taken out of it.</summary>
        Public Shared Function ExtractExistingElement(ByVal elements As UIElementsCollection, ByVal type As Type, ByVal exactMatch As Boolean) As UIElement
            If elements Is Nothing Then Return Nothing
            For Each element As UIElement In elements
                If element Is Nothing Then Continue For
                Dim t As Type = element.GetType()
                If t Is type OrElse (Not exactMatch AndAlso type.IsAssignableFrom(t)) Then
                    elements.Remove(element)
                    Return element
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>True when ancestor is this element or one of its parents.</summary>
        Public Function HasAncestor(ByVal ancestor As UIElement) As Boolean
            Dim element As UIElement = Me
            While element IsNot Nothing
                If element Is ancestor Then Return True
                element = element.Parent
            End While
            Return False
        End Function

        ''' <summary>True for elements that want OnMouseHover calls.</summary>
        Protected Overridable ReadOnly Property WantsMouseHoverNotification() As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>How many child elements the element starts its list with.</summary>
        Protected Overridable ReadOnly Property ChildElementArrayCapacity() As Integer
            Get
                Return 4
            End Get
        End Property

        ''' <summary>Called when the element has been drawn.</summary>
        Protected Overridable Sub OnAfterDraw(ByRef drawParams As UIElementDrawParams)
        End Sub

        ''' <summary>Called when the element is clicked (pressed and released over it); passes the click to its parent.</summary>
        Protected Overridable Sub OnClick()
            If Me.Parent IsNot Nothing Then Me.Parent.OnClick()
        End Sub

        Friend Sub InternalClick()
            Me.OnClick()
        End Sub

        ''' <summary>The first object of the type among the element's context and, if asked, its ancestors' contexts.</summary>
        Public Overridable Function GetContext(ByVal type As Type, ByVal checkParentElementContexts As Boolean) As Object
            If type.IsInstanceOfType(Me.PrimaryContext) Then Return Me.PrimaryContext
            If checkParentElementContexts AndAlso Me.Parent IsNot Nothing Then
                Return Me.Parent.GetContext(type, True)
            End If
            Return Nothing
        End Function
        ''' <summary>The first descendant of the type whose contexts hold context.</summary>
        Public Function GetDescendant(ByVal type As Type, ByVal context As Object) As UIElement
            Return Me.GetDescendant(type, New Object() {context})
        End Function

        ''' <summary>The first descendant of the type whose contexts hold the three given ones.</summary>
        Public Function GetDescendant(ByVal type As Type, ByVal context1 As Object, ByVal context2 As Object, ByVal context3 As Object) As UIElement
            Return Me.GetDescendant(type, New Object() {context1, context2, context3})
        End Function

        Private _toolTipItem As IToolTipItem

        ''' <summary>The tool tip the element shows when the mouse hovers over it (Nothing: none).</summary>
        Public Overridable Property ToolTipItem() As IToolTipItem
            Get
                Return Me._toolTipItem
            End Get
            Set(ByVal value As IToolTipItem)
                Me._toolTipItem = value
            End Set
        End Property

        ''' <summary>True when the element (or, when checkParents, an ancestor) has the context.</summary>
        Public Function HasContext(ByVal context As Object, ByVal checkParents As Boolean) As Boolean
            If context Is Nothing Then Return False
            Return Me.GetContext(context.GetType(), checkParents) Is context
        End Function

        ''' <summary>True when the element has captured the mouse (its control has, while the element is the one pressed).</summary>
        Public ReadOnly Property HasCapture() As Boolean
            Get
                Return Me.ControlElement IsNot Nothing AndAlso Me.ControlElement.ElementWithMouseCapture Is Me
            End Get
        End Property

        ''' <summary>True when the element's primary context is of the type.</summary>
        Public Shared Function IsContextOfType(ByVal element As UIElement, ByVal type As Type) As Boolean
            Return element IsNot Nothing AndAlso element.PrimaryContext IsNot Nothing AndAlso type.IsInstanceOfType(element.PrimaryContext)
        End Function

        ''' <summary>The first descendant of the type whose contexts hold all the given ones.</summary>
        Public Overridable Function GetDescendant(ByVal type As Type, ByVal contexts() As Object) As UIElement
            If type.IsInstanceOfType(Me) AndAlso Me.HasContexts(contexts) Then Return Me
            If Not Me.ContinueDescendantSearch(type, contexts) Then Return Nothing
            Me.VerifyChildElements()
            ' A child's layout may change this element's children: walk a copy.
            For Each child As UIElement In Me.ChildElements.ToArray()
                Dim found As UIElement = child.GetDescendant(type, contexts)
                If found IsNot Nothing Then Return found
            Next
            Return Nothing
        End Function

        Private Function HasContexts(ByVal contexts() As Object) As Boolean
            If contexts Is Nothing Then Return True
            For Each c As Object In contexts
                If c IsNot Nothing AndAlso Me.GetContext(c.GetType(), True) IsNot c Then Return False
            Next
            Return True
        End Function

        Protected Overridable Function ContinueDescendantSearch(ByVal type As Type, ByVal contexts() As Object) As Boolean
            Return True
        End Function

        Public Overridable ReadOnly Property SelectableItem() As Infragistics.Shared.ISelectableItem
            Get
                Return Nothing
            End Get
        End Property

        Public Overridable ReadOnly Property ThemedElementRegion() As Region
            Get
                Return Nothing
            End Get
        End Property

        Protected Overridable Function WantsInputNotification(ByVal inputType As UIElementInputType, ByVal point As Point) As Boolean
            Return True
        End Function

        Public Overridable Function Contains(ByVal point As Point, ByVal ignoreClipping As Boolean) As Boolean
            Return Me.Rect.Contains(point)
        End Function

        Protected Overridable Function IntersectInvalidRect(ByVal invalidRect As Rectangle) As Rectangle
            Return Rectangle.Intersect(invalidRect, Me.Rect)
        End Function

        Protected Overridable Sub VerifyChildElements(ByVal controlElement As ControlUIElementBase, ByVal recursive As Boolean)
            Me.VerifyChildElements(recursive)
        End Sub

        Protected Overridable Sub DrawChildElements(ByRef drawParams As UIElementDrawParams)
        End Sub

        ''' <summary>True when the child elements are to be positioned again before they are next used.</summary>
        Protected Property childElementsCollectionDirty() As Boolean
            Get
                Return Me._childrenDirty
            End Get
            Set(ByVal value As Boolean)
                Me._childrenDirty = value
            End Set
        End Property
        ''' <summary>Whether the element scrolls its contents when the mouse pans up or down.</summary>
        Protected Overridable ReadOnly Property SupportsVerticalMousePanning() As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Overridable ReadOnly Property SupportsHorizontalMousePanning() As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Overridable Sub OnMousePanVertical(ByVal delta As Integer)
        End Sub

        Protected Overridable Sub OnMousePanHorizontal(ByVal delta As Integer)
        End Sub

        ''' <summary>Whether the element paints its back colour.</summary>
        Protected Overridable ReadOnly Property DrawsBackColor() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>Whether the element paints anything of its own (placeholders do not).</summary>
        Public Overridable ReadOnly Property IsElementDrawn() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>Whether the element can be resized by the mouse.</summary>
        Public Overridable ReadOnly Property Adjustable() As Boolean
            Get
                Return False
            End Get
        End Property


        ''' <summary>Draws the element (and its children) into graphics.</summary>
        Public Sub Draw(ByVal graphics As Graphics, ByVal invalidRectangle As Rectangle, ByVal doubleBuffer As Boolean, ByVal alphaBlendMode As AlphaBlendMode)
            Dim dp As New UIElementDrawParams(graphics, Me.ControlElement, invalidRectangle, alphaBlendMode)
            Me.DrawElement(dp)
        End Sub

        ''' <summary>The first element of type in elements whose context is context (any context when Nothing), taken out.</summary>
        Public Shared Function ExtractExistingElement(ByVal elements As UIElementsCollection, ByVal type As Type, ByVal exactMatch As Boolean, ByVal context As Object) As UIElement
            If elements Is Nothing Then Return Nothing
            For Each element As UIElement In elements
                If element Is Nothing Then Continue For
                Dim t As Type = element.GetType()
                If (t Is type OrElse (Not exactMatch AndAlso type.IsAssignableFrom(t))) AndAlso (context Is Nothing OrElse element.PrimaryContext Is context) Then
                    elements.Remove(element)
                    Return element
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>The element's own context (its PrimaryContext).</summary>
        Public Function GetContext() As Object
            Return Me.PrimaryContext
        End Function
    End Class

End Namespace
