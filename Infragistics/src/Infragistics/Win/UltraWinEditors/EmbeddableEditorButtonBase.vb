' Gives an embeddable editor two lazily created button collections, one for the left side and one
' for the right, and makes itself the hub for their buttons. Each add, remove or clear attaches or
' detaches a button's events, bumps a wrapping version counter and dirties the child elements of
' the element being edited so they are laid out again. Button events come back out as this
' editor's own public events, and property changes from either collection are forwarded under that
' side's property id. The nested accessible object caches one accessible child per button and
' rebuilds the cache only when the version it saved differs from the editor's current one.
#Region " Imports "
Imports Infragistics.Shared
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.ComponentModel.Design
Imports System.Windows.Forms
#End Region

Namespace Infragistics.Win.UltraWinEditors

    ''' <summary>
    ''' Base class for embeddable editors that
    ''' provide elements for the textbox button area.
    ''' </summary>
    Public MustInherit Class EmbeddableEditorButtonBase
        Inherits EmbeddableEditorBase


#Region "Member Variables / Constants"

		''' <summary>
		''' Stays Nothing until ButtonsLeft is first read. HasButtonsLeft, ResetButtonsLeft and
		''' OnDispose read the field directly so that they do not create an empty collection as a
		''' side effect.
		''' </summary>
		Private leftButtons As EditorButtonsCollection
		Private rightButtons As EditorButtonsCollection
        ''' <summary>
        ''' Starts at Integer.MinValue while the accessible object's saved copy starts at
        ''' Integer.MaxValue, so the first button lookup sees a mismatch and builds its cache.
        ''' </summary>
        Private buttonVersion As Integer = Integer.MinValue

#End Region

#Region " Constructor "

        Protected Sub New()

        End Sub

        ''' <summary>
        ''' Passes the default owner to the base editor. Nothing button-specific is set up here
        ''' because both collections are created on demand.
        ''' </summary>
        Protected Sub New(ByVal defaultOwner As EmbeddableEditorOwnerBase)
            MyBase.New(defaultOwner)
        End Sub

#End Region


#Region "Properties"

#Region "ButtonsLeft Editor buttons"

        ''' <summary>
        ''' Collection of Left aligned button elements.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
            LocalizedDescription("LD_EmbeddableEditorButtonBase_P_ButtonsLeft"), _
            LocalizedCategory("LC_Appearance")> _
        Public ReadOnly Property ButtonsLeft() As EditorButtonsCollection
            Get
                ' Lazy creation: merely reading this property creates the collection and hooks its
                ' handlers, which is why the serialization and reset members test the field
                ' instead.
                If leftButtons Is Nothing Then
                    Me.leftButtons = New EditorButtonsCollection()

                    ' The four handlers are attached only once, when the collection is created.
                    ' Clear, remove and add route through this editor, and property changes go to
                    ' the base's shared sub-object handler, which OnDispose detaches again.
                    AddHandler leftButtons.CollectionClearing, AddressOf Me.OnEditorButtonCollectionClearing
                    AddHandler leftButtons.ItemRemoved, AddressOf Me.OnEditorButtonItemRemoved
                    AddHandler leftButtons.ItemAdded, AddressOf Me.OnEditorButtonItemAdded
                    AddHandler leftButtons.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Return Me.leftButtons
            End Get
        End Property

        ''' <summary>
        ''' NOTE: For internal use only. 
        ''' May change from one release to the next.
        ''' Determines when the buttons should be serialized.
        ''' </summary>
        Protected Function ShouldSerializeButtonsLeft() As Boolean
            ' Serializes only when at least one left button exists. A collection that was never
            ' created or is empty is skipped.
            Return Me.HasButtonsLeft
        End Function

        ''' <summary>
        ''' Indicates if any left aligned buttons exist.
        ''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
		Browsable(False)> _
		Public ReadOnly Property HasButtonsLeft() As Boolean
			Get
                ' False when the collection was never created, so checking does not trigger the
                ' lazy creation in ButtonsLeft.
                Return Me.leftButtons IsNot Nothing AndAlso Me.leftButtons.Count > 0
			End Get
		End Property

		''' <summary>
		''' Does nothing if the left collection was never created. Otherwise it empties the existing
		''' collection in place rather than replacing it, so the attached handlers stay connected.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetButtonsLeft()
			If Me.leftButtons IsNot Nothing Then
				Me.leftButtons.Clear()
			End If
		End Sub

#End Region

#Region "ButtonsRight Editor Buttons"

		''' <summary>
		''' Collection of right aligned buttons.
		''' </summary>
		<LocalizedDescription("LD_EmbeddableEditorButtonBase_P_ButtonsRight"), _
            LocalizedCategory("LC_Appearance"), _
            DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
		Public ReadOnly Property ButtonsRight() As EditorButtonsCollection
			Get
				' Mirrors ButtonsLeft: created on first read, with the same four handlers attached
				' once.
				If Me.rightButtons Is Nothing Then
					Me.rightButtons = New EditorButtonsCollection()

					AddHandler rightButtons.CollectionClearing, AddressOf Me.OnEditorButtonCollectionClearing
					AddHandler rightButtons.ItemRemoved, AddressOf Me.OnEditorButtonItemRemoved
					AddHandler rightButtons.ItemAdded, AddressOf Me.OnEditorButtonItemAdded
					AddHandler rightButtons.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If
				Return Me.rightButtons
			End Get
		End Property

        ''' <summary>
        ''' NOTE: For internal use only. 
        ''' May change from one release to the next.
        ''' Determines when the buttons should be serialized.
        ''' </summary>
        Protected Function ShouldSerializeButtonsRight() As Boolean
            ' Same test as HasButtonsRight, so an empty or never-created right collection is not
            ' serialized.
            Return Me.rightButtons IsNot Nothing AndAlso Me.rightButtons.Count > 0
        End Function

		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
		Browsable(False)> _
		Public ReadOnly Property HasButtonsRight() As Boolean
			Get
                Return Me.rightButtons IsNot Nothing AndAlso Me.rightButtons.Count > 0
			End Get
		End Property

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetButtonsRight()
			If Me.rightButtons IsNot Nothing Then
				Me.rightButtons.Clear()
			End If
		End Sub

#End Region

#Region "EditorButtonVersion"

		''' <summary>
		''' Gets a value that indicates if
		''' edit button collection has been modified.
		''' </summary>
        Friend ReadOnly Property EditorButtonVersion() As Integer
			Get
				' Callers keep a copy and compare it for inequality. Any difference means at least
				' one add, remove or clear has happened since the copy was taken.
				Return Me.buttonVersion
			End Get
		End Property

#End Region

#End Region

#Region "Sub Object Collection Change Handlers"

#Region "OnEditorButtonCollectionClearing"

        ''' <summary>
        ''' Each button still in the collection is detached one by one. The version is then bumped
        ''' and the child elements dirtied once for the whole clear, rather than once per button.
        ''' </summary>
        Private Sub OnEditorButtonCollectionClearing(ByVal sender As Object, ByVal e As EventArgs)

            Dim buttons As EditorButtonsCollection = TryCast(sender, EditorButtonsCollection)

            For Each editorButton As EditorButtonBase In buttons
                Me.EditorButtonRemoved(editorButton)
            Next editorButton

			Me.BumpEditorButtonVersion()
            ' ElementBeingEdited is Nothing when no element is in edit mode, and then there is
            ' nothing to lay out again.
            If Me.ElementBeingEdited IsNot Nothing Then
                Me.ElementBeingEdited.DirtyChildElements(True)
            End If
		End Sub

#End Region

#Region "OnEditorButtonItemRemoved"

		''' <summary>
		''' Undoes exactly what OnEditorButtonItemAdded did: it drops the button's editor reference
		''' and removes the same handlers. The type tests are separate If blocks, not ElseIf, so a
		''' button that matches several types has every matching set of handlers removed.
		''' </summary>
		Private Sub EditorButtonRemoved(ByVal editorButton As EditorButtonBase)
			' reset context
			editorButton.InitializeEditor(Nothing)

			If TypeOf editorButton Is EditorButton Then
				RemoveHandler CType(editorButton, EditorButton).Click, AddressOf internalEditorButtonClick
			End If
			If TypeOf editorButton Is DropDownEditorButtonBase Then
				RemoveHandler CType(editorButton, DropDownEditorButtonBase).BeforeDropDown, AddressOf internalEditorButtonDropDown
				RemoveHandler CType(editorButton, DropDownEditorButtonBase).AfterCloseUp, AddressOf internalEditorButtonAfterCloseUp
			End If
			If TypeOf editorButton Is SpinEditorButton Then
				RemoveHandler CType(editorButton, SpinEditorButton).SpinButtonClick, AddressOf internalEditorButtonSpinClick
			End If
			If TypeOf editorButton Is StateEditorButton Then
				RemoveHandler CType(editorButton, StateEditorButton).InitializeCheckState, AddressOf internalInitEditorButtonCheckState
				RemoveHandler CType(editorButton, StateEditorButton).BeforeCheckStateChanged, AddressOf internalBeforeCheckStateChanged
				RemoveHandler CType(editorButton, StateEditorButton).AfterCheckStateChanged, AddressOf internalAfterCheckStateChanged
			End If
		End Sub

        ''' <summary>
        ''' Handles a single removal: detach the button, bump the version, then dirty the element
        ''' being edited so the freed space is laid out again.
        ''' </summary>
        Private Sub OnEditorButtonItemRemoved(ByVal sender As Object, ByVal e As EditorButtonEventArgs)
            Me.EditorButtonRemoved(e.Button)
			Me.BumpEditorButtonVersion()
            If Me.ElementBeingEdited IsNot Nothing Then
                Me.ElementBeingEdited.DirtyChildElements(True)
            End If
		End Sub

#End Region

#Region "OnEditorButtonAdded"

		''' <summary>
		''' Attaches the button by giving it this editor, then hooking every handler its types
		''' expose. The order matters: EditorButtonAdded handlers see a fully hooked button, but the
		''' version is bumped only after they have run.
		''' </summary>
		Private Sub OnEditorButtonItemAdded(ByVal sender As Object, ByVal e As EditorButtonEventArgs)
			e.Button.InitializeEditor(Me)

			If TypeOf e.Button Is EditorButton Then
				AddHandler CType(e.Button, EditorButton).Click, AddressOf internalEditorButtonClick
			End If
			If TypeOf e.Button Is DropDownEditorButtonBase Then
				AddHandler CType(e.Button, DropDownEditorButtonBase).BeforeDropDown, AddressOf internalEditorButtonDropDown
				AddHandler CType(e.Button, DropDownEditorButtonBase).AfterCloseUp, AddressOf internalEditorButtonAfterCloseUp
			End If
			If TypeOf e.Button Is SpinEditorButton Then
				AddHandler CType(e.Button, SpinEditorButton).SpinButtonClick, AddressOf internalEditorButtonSpinClick
			End If
			If TypeOf e.Button Is StateEditorButton Then
				AddHandler CType(e.Button, StateEditorButton).InitializeCheckState, AddressOf internalInitEditorButtonCheckState
				AddHandler CType(e.Button, StateEditorButton).BeforeCheckStateChanged, AddressOf internalBeforeCheckStateChanged
				AddHandler CType(e.Button, StateEditorButton).AfterCheckStateChanged, AddressOf internalAfterCheckStateChanged
			End If

			Me.OnEditorButtonAdded(New EditorButtonEventArgs(e.Button, Nothing))
            Me.BumpEditorButtonVersion()
            If Me.ElementBeingEdited IsNot Nothing Then
                Me.ElementBeingEdited.DirtyChildElements(True)
            End If

		End Sub

#End Region

#Region "CalculateButtonExtent"

		''' <summary>
		''' Returns the combined resolved width of the visible buttons on both sides. It returns 0
		''' straight away when neither side has buttons, without allocating an EditorButtonInfo. For
		''' example, visible left buttons of width 16 and 20 plus a hidden right button of width 18
		''' give 36.
		''' </summary>
		Protected Friend Function CalculateButtonExtent(ByVal owner As EmbeddableEditorOwnerBase, ByVal ownerContext As Object) As Int32
			If Me.HasButtonsLeft = False AndAlso Me.HasButtonsRight = False Then Return 0

			Dim totalButtonExtent As Int32 = 0

			' A single EditorButtonInfo for this owner and context serves both sides, and Using
			' disposes it even on the early Return.
			Using editorButtonInfo As New EditorButtonInfo(owner, ownerContext)


				' left buttons....
				If Me.HasButtonsLeft Then
                    totalButtonExtent += CalculateButtonExtentHelper(editorButtonInfo, Me.ButtonsLeft)
                End If

				' right buttons...
				If Me.HasButtonsRight Then
                    totalButtonExtent += CalculateButtonExtentHelper(editorButtonInfo, Me.ButtonsRight)
				End If

				Return totalButtonExtent
			End Using
		End Function

        ''' <summary>
        ''' Measures each visible button with CachePreferredSize before reading WidthResolved, so
        ''' the width reflects the given owner context. Hidden buttons are neither measured nor
        ''' counted.
        ''' </summary>
        Private Function CalculateButtonExtentHelper(ByVal buttonInfo As EditorButtonInfo, ByVal buttons As EditorButtonsCollection) As Integer

            Dim totalButtonExtent As Integer = 0

            For Each editorButton As EditorButtonBase In buttons

                If editorButton.Visible Then
                    editorButton.CachePreferredSize(buttonInfo)

                    totalButtonExtent += editorButton.WidthResolved
                End If
            Next editorButton

            Return totalButtonExtent
        End Function

#End Region

#Region "Bump EditorButtonVersion"

		''' <summary>
		''' Wraps from Integer.MaxValue to Integer.MinValue instead of adding, because VB's checked
		''' integer addition would throw an OverflowException at the top of the range. Since readers
		''' only test for inequality, the wrap still signals a change.
		''' </summary>
		Private Sub BumpEditorButtonVersion()
			If Me.buttonVersion = Integer.MaxValue Then
                Me.buttonVersion = Integer.MinValue
			Else
				Me.buttonVersion += 1
			End If
		End Sub

#End Region

#End Region

#Region "Initialization"

#Region "InitializeFrom"

		''' <summary>
		''' Copies Editor properties from the source instance.
		''' </summary>
		Protected Overrides Sub InitializeFrom(ByVal source As EmbeddableEditorBase)
			' When the source is a different kind of editor, the cast yields Nothing and only the
			' base properties are copied.
			Dim editorWithButtons As EmbeddableEditorButtonBase = TryCast(source, EmbeddableEditorButtonBase)

			If editorWithButtons IsNot Nothing Then
				' Copies when either side has buttons, so a target that has buttons is brought in
				' line with an empty source. Reading the source's ButtonsLeft in that case creates
				' its empty collection. When neither side has buttons, no collection is created.
				If editorWithButtons.HasButtonsLeft OrElse Me.HasButtonsLeft Then
					Me.ButtonsLeft.InitializeFrom(editorWithButtons.ButtonsLeft)
				End If
				If editorWithButtons.HasButtonsRight OrElse Me.HasButtonsRight Then
					Me.ButtonsRight.InitializeFrom(editorWithButtons.ButtonsRight)
				End If
			End If

			' The base copy runs after the buttons have been copied.
			MyBase.InitializeFrom(source)
		End Sub

#End Region

#End Region

#Region "DeInitialization"

#Region "OnDispose"

		''' <summary>
		''' Detaches the shared property-change handler before disposing each collection, then
		''' clears the field so HasButtonsLeft and HasButtonsRight report False afterwards.
		''' </summary>
		Protected Overrides Sub OnDispose()
			If Me.leftButtons IsNot Nothing Then
				RemoveHandler leftButtons.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				Me.leftButtons.Dispose()
				Me.leftButtons = Nothing
			End If
			If Me.rightButtons IsNot Nothing Then
				RemoveHandler rightButtons.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				Me.rightButtons.Dispose()
				Me.rightButtons = Nothing
			End If

			MyBase.OnDispose()
		End Sub

#End Region

#Region "OnSubObjectPropChanged"

		''' <summary>
		''' Matches the source by reference to pick the right property id. Changes from any other
		''' source skip that step, and every change still reaches the base.
		''' </summary>
		Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As Infragistics.Shared.PropChangeInfo)
			If propChange.Source Is Me.leftButtons Then
				Me.NotifyPropChange(EditorButtonPropertyId.ButtonsLeft, propChange)
			ElseIf propChange.Source Is Me.rightButtons Then
				Me.NotifyPropChange(EditorButtonPropertyId.ButtonsRight, propChange)
			End If

			MyBase.OnSubObjectPropChanged(propChange)
		End Sub

#End Region

#End Region

#Region "Event Handler Callbacks"

		''' <summary>
		''' These private relays forward each button event to the matching overridable On method.
		''' The button sender is dropped there, so the public events report this editor as sender,
		''' and the button can be found only through the event arguments.
		''' </summary>
		Private Sub internalInitEditorButtonCheckState(ByVal sender As Object, ByVal e As InitializeCheckStateEventArgs)
			Me.OnInitializeEditorButtonCheckState(e)
		End Sub

        Private Sub internalEditorButtonClick(ByVal sender As Object, ByVal e As EditorButtonEventArgs)
            Me.OnEditorButtonClick(e)
        End Sub

		Private Sub internalEditorButtonDropDown(ByVal sender As Object, ByVal e As BeforeEditorButtonDropDownEventArgs)
			Me.OnBeforeEditorButtonDropDown(e)
		End Sub

		Private Sub internalEditorButtonAfterCloseUp(ByVal sender As Object, ByVal e As EditorButtonEventArgs)
			Me.OnAfterEditorButtonCloseUp(e)
		End Sub

		Private Sub internalEditorButtonSpinClick(ByVal sender As Object, ByVal e As SpinButtonClickEventArgs)
            Me.OnEditorSpinButtonClick(e)
		End Sub

		Private Sub internalBeforeCheckStateChanged(ByVal sender As Object, ByVal e As BeforeCheckStateChangedEventArgs)
			Me.OnBeforeEditorButtonCheckStateChanged(e)
		End Sub

		Private Sub internalAfterCheckStateChanged(ByVal sender As Object, ByVal e As EditorButtonEventArgs)
			Me.OnAfterEditorButtonCheckStateChanged(e)
		End Sub

#End Region

#Region "Events"

		''' <summary>
		''' Occurs when a simple editor button is clicked.
		''' </summary>
		Public Event EditorButtonClick As EditorButtonEventHandler

		''' <summary>
		''' Occurs when the spin editor button is clicked.
		''' </summary>
		Public Event EditorSpinButtonClick As SpinButtonClickEventHandler

		''' <summary>
		''' Occurs after a DropDownEditorButton has closed up.
		''' </summary>
		Public Event AfterEditorButtonCloseUp As EditorButtonEventHandler

		''' <summary>
		''' Occurs before an DropDownEditorButton is dropped down.
		''' </summary>
		Public Event BeforeEditorButtonDropDown As BeforeEditorButtonDropDownEventHandler

		''' <summary>
		''' Occurs when the check state of a state editor button is initialized.
		''' </summary>
		Public Event InitializeEditorButtonCheckState As InitializeCheckStateEventHandler

		''' <summary>
		''' Occurs before an editor buttons state is changed.
		''' </summary>
		Public Event BeforeEditorButtonCheckStateChanged As BeforeCheckStateChangedEventHandler

		''' <summary>
		''' Occurs after an editor buttons state has changed.
		''' </summary>
		Public Event AfterEditorButtonCheckStateChanged As EditorButtonEventHandler

		''' <summary>
		''' Occurs when a new button is added to any of the button collections.
		''' </summary>
		Public Event EditorButtonAdded As EditorButtonEventHandler

		''' <summary>
		''' Derived editors can override these methods to react before handlers run. An override
		''' that does not call the base method stops the public event from being raised.
		''' </summary>
		Protected Overridable Sub OnBeforeEditorButtonCheckStateChanged(ByVal e As BeforeCheckStateChangedEventArgs)
			RaiseEvent BeforeEditorButtonCheckStateChanged(Me, e)
		End Sub

		Protected Overridable Sub OnAfterEditorButtonCheckStateChanged(ByVal e As EditorButtonEventArgs)
			RaiseEvent AfterEditorButtonCheckStateChanged(Me, e)
		End Sub

		Protected Overridable Sub OnEditorButtonClick(ByVal e As EditorButtonEventArgs)
			RaiseEvent EditorButtonClick(Me, e)
		End Sub

		Protected Overridable Sub OnInitializeEditorButtonCheckState(ByVal e As InitializeCheckStateEventArgs)
			RaiseEvent InitializeEditorButtonCheckState(Me, e)
		End Sub

        Protected Overridable Sub OnEditorSpinButtonClick(ByVal e As SpinButtonClickEventArgs)
            RaiseEvent EditorSpinButtonClick(Me, e)
		End Sub

		Protected Overridable Sub OnBeforeEditorButtonDropDown(ByVal e As BeforeEditorButtonDropDownEventArgs)
			RaiseEvent BeforeEditorButtonDropDown(Me, e)
		End Sub

		Protected Overridable Sub OnAfterEditorButtonCloseUp(ByVal e As EditorButtonEventArgs)
			RaiseEvent AfterEditorButtonCloseUp(Me, e)
		End Sub

		''' <summary>
		''' Friend, so only code in this assembly can raise EditorButtonAdded. It is called from
		''' OnEditorButtonItemAdded once the button's handlers are in place.
		''' </summary>
		Friend Overridable Sub OnEditorButtonAdded(ByVal e As EditorButtonEventArgs)
			RaiseEvent EditorButtonAdded(Me, e)
		End Sub

#End Region

#Region "CreateAccessibilityInstance"

        ''' <summary>
        ''' Builds a new accessible wrapper on each call and returns the AccessibleObject it
        ''' exposes.
        ''' </summary>
        Public Overrides Function CreateAccessibilityInstance(ByVal parent As AccessibleObject, ByVal owner As EmbeddableEditorOwnerBase, ByVal ownerContext As Object) As AccessibleObject

            Dim ao As New EditorWithButtonsAccessibleObject(parent, Me, owner, ownerContext)

            Return ao.AccessibleObject

        End Function

        ''' <summary>
        ''' Presents the left buttons followed by the right buttons as accessible children under one
        ''' flat index.
        ''' </summary>
        Protected Class EditorWithButtonsAccessibleObject
            Inherits EmbeddableEditorBase.EmbeddableEditorAccessibleObject

            Private buttons As AccessibleObject()
            ''' <summary>
            ''' Saved copy of the editor's button version. It differs from the editor's starting
            ''' value, which forces the first build of the buttons array.
            ''' </summary>
            Private editorButtonVersion As Integer = Integer.MaxValue

            Public Sub New(ByVal parent As System.Windows.Forms.AccessibleObject, ByVal editor As EmbeddableEditorButtonBase, ByVal owner As EmbeddableEditorOwnerBase, ByVal ownerContext As Object)
                MyBase.New(parent, editor, owner, ownerContext)
            End Sub

            Private ReadOnly Property ButtonCount() As Integer
                Get
                    Return Me.ButtonLeftCount + Me.ButtonRightCount
                End Get
            End Property

            ''' <summary>
            ''' Zero when the left collection is missing or empty, without creating it.
            ''' </summary>
            Protected ReadOnly Property ButtonLeftCount() As Integer
                Get
                    Dim editorWithButtons As EmbeddableEditorButtonBase = TryCast(Me.Editor, EmbeddableEditorButtonBase)
                    If editorWithButtons.HasButtonsLeft = False Then
                        Return 0
                    Else
                        Return editorWithButtons.ButtonsLeft.Count
                    End If
                End Get
            End Property

            Protected ReadOnly Property ButtonRightCount() As Integer
                Get
                    Dim editorWithButtons As EmbeddableEditorButtonBase = TryCast(Me.Editor, EmbeddableEditorButtonBase)
                    If editorWithButtons.HasButtonsRight = False Then
                        Return 0
                    Else
                        Return editorWithButtons.ButtonsRight.Count
                    End If
                End Get
            End Property

            Protected Function GetEditorButtonLeft(ByVal index As Integer) As AccessibleObject
                Return Me.GetEditorButton(index)
            End Function

            Protected Function GetEditorButtonRight(ByVal index As Integer) As AccessibleObject
                ' Right-side indexes come after all left ones. For example, with 2 left buttons,
                ' GetEditorButtonRight(1) reads flat index 3.
                Return Me.GetEditorButton(Me.ButtonLeftCount + index)
            End Function

            ''' <summary>
            ''' Returns the cached accessible object at a flat index. The whole array is rebuilt,
            ''' left buttons first and then right ones, whenever the editor's version has moved. It
            ''' returns Nothing when the editor is not a button editor, when there are no buttons,
            ''' or when the index is at or past the end.
            ''' </summary>
            Private Function GetEditorButton(ByVal index As Integer) As AccessibleObject

                Dim editorWithButtons As EmbeddableEditorButtonBase = TryCast(Me.Editor, EmbeddableEditorButtonBase)
                If editorWithButtons Is Nothing Then Return Nothing

                ' Saving the new version before rebuilding means an unchanged editor reuses this
                ' array on every later call.
                If editorWithButtons.EditorButtonVersion <> Me.editorButtonVersion Then
                    Me.editorButtonVersion = editorWithButtons.EditorButtonVersion
                    Me.buttons = Nothing
                    Dim totalCount As Integer = Me.ButtonCount
                    If 0 < totalCount Then
                        ' VB array bounds are inclusive, so an upper bound of totalCount - 1 gives
                        ' exactly totalCount slots.
                        Me.buttons = New AccessibleObject(totalCount - 1) {}
                        Dim buttonIndex As Integer = 0
                        If editorWithButtons.HasButtonsLeft Then
                            For lp As Integer = 0 To editorWithButtons.ButtonsLeft.Count - 1
                                Me.buttons(buttonIndex) = editorWithButtons.ButtonsLeft(lp).CreateAccessibilityInstance(Me)
                                buttonIndex += 1
                            Next lp
                        End If
                        If editorWithButtons.HasButtonsRight Then
                            For lp As Integer = 0 To editorWithButtons.ButtonsRight.Count - 1
                                Me.buttons(buttonIndex) = editorWithButtons.ButtonsRight(lp).CreateAccessibilityInstance(Me)
                                buttonIndex += 1
                            Next lp
                        End If
                    Else
                        ' Ensure we don't try to establish again.
                        Me.buttons = Nothing
                    End If
                End If

                If Me.buttons Is Nothing Then
                    Return Nothing
                ElseIf index >= Me.buttons.Length Then
                    Return Nothing
                Else
                    Return Me.buttons(index)
                End If

            End Function

            ''' <summary>
            ''' Maps an accessible child back to its screen element. For a button's accessible
            ''' object it searches this editor's UI element for a descendant of the button's element
            ''' type tied to that button. Every other kind of child goes to the base.
            ''' </summary>
            Protected Overrides Function GetChildUIElement(ByVal child As AccessibleObjectWrapper) As Infragistics.Win.UIElement

                If TypeOf child Is EditorButtonBase.EditorButtonBaseAccessibleObject Then
                    Dim button As EditorButtonBase = CType(child, EditorButtonBase.EditorButtonBaseAccessibleObject).Button

                    Dim element As Infragistics.Win.UIElement = Me.UIElement
                    ' Nothing when the editor currently has no UI element, since there is nothing
                    ' to search.
                    If element IsNot Nothing Then
                        Return element.GetDescendant(button.UIElementType, button)
                    Else : Return Nothing
                    End If
                Else
                    Return MyBase.GetChildUIElement(child)
                End If

            End Function

        End Class

#End Region

    End Class
End Namespace
