#Region "Using directives"

Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Design
Imports Infragistics.Shared

#End Region ' Using directives

Namespace Infragistics.Win.UltraWinEditors

    ''' <summary>
    ''' A grouping of option buttons (also known as radio buttons) in which only one button is ever selected at a time.
    ''' </summary>
    ''' <remarks>
    ''' <p class="body">
    ''' The option buttons are the items in the <see cref="Items"/> collection of the <b>ValueList</b> object.
    ''' The currently-selected button can be obtained from the <see cref="CheckedItem"/> or the
    ''' <see cref="CheckedIndex"/> property, and its data value from the <see cref="Value"/> property.
    ''' When the selection changes, the <see cref="UltraOptionSet.ValueChanged"/> event is raised.
    ''' </p>
    ''' </remarks>
    ''' <seealso cref="ValueList"/>
    ''' <seealso cref="UltraOptionSet.ValueChanged"/>
    ''' <seealso cref="UltraOptionSet.CheckedIndex"/>
    ''' <seealso cref="UltraOptionSet.CheckedItem"/>
    ''' <seealso cref="ValueListItem"/>
    ''' <seealso cref="ValueListItem.DataValue"/>
    ''' <seealso cref="UltraOptionSet.Value"/>
    ''' <seealso cref="UltraOptionSet.BorderStyle"/>
    <Designer(GetType(UltraOptionSetControlDesigner), GetType(IDesigner))>
    <ToolboxBitmap(GetType(UltraOptionSet))>
    <DefaultEvent("ValueChanged")>
    <DefaultProperty("Items")>
    Partial Public Class UltraOptionSet
        Inherits UltraControlBase
        Implements IProvidesEmbeddableEditor, IUltraLicensedComponent, ISupportInitialize

#Region "Private Members"

        ''' <summary>
        ''' -1 means no item is checked. Used for serialization and to skip the replay in EndInit.
        ''' </summary>
        Private Const defaultCheckedIndex As Integer = -1

        ''' <summary>
        ''' Shared so that the field's initial value, ShouldSerializeUseMnemonics and
        ''' ResetUseMnemonics all use the same default.
        ''' </summary>
        Private Shared ReadOnly defaultUseMnemonics As Boolean = False

        Private transparentColor As System.Drawing.Color = System.Drawing.Color.Transparent

        Private license As Infragistics.Shared.UltraLicense = Nothing

        Private internalValueList As ValueList = Nothing
        Private _borderStyle As UIElementBorderStyle = UIElementBorderStyle.Default

        Private mainElement As UltraOptionSetUIElement = Nothing

        Private _subObjectPropChangeHandler As Infragistics.Shared.SubObjectPropChangeEventHandler = Nothing

        Private _optionSetEditor As OptionSetEditor = Nothing
        ''' <summary>
        ''' Cloned editor handed out through the Editor property; a different instance from
        ''' _optionSetEditor.
        ''' </summary>
        Private providedEditor As OptionSetEditor = Nothing

        Private appearanceHolder As AppearanceHolder = Nothing

        Private _ownerInfo As UltraOptionSetControlOwnerInfo = Nothing

        Private _useMnemonics As Boolean = defaultUseMnemonics

        Private inInit As Boolean = False
        ''' <summary>
        ''' The index CheckedIndex reports while inInit is set, replayed by EndInit when it is not
        ''' -1.
        ''' </summary>
        Private storedCheckedIndex As Integer = -1

#End Region ' Private Members

#Region "Events"

        ''' <summary>
        ''' Occurs when the checked item changes.
        ''' </summary>
        <LocalizedDescription("LD_UltraOptionEditor_E_ValueChanged")>
        Public Event ValueChanged As EventHandler

#End Region ' Events

#Region "Constructor"

        ''' <summary>
        ''' Initializes an instance of the <see cref="UltraOptionSet"/> control.
        ''' </summary>
        Public Sub New()
            ' Check for a valid license
            '
            Try
                ' The validation result is kept for IUltraLicensedComponent.License. A
                ' FileNotFoundException leaves it Nothing, and the control still constructs.
                Me.license = TryCast(LicenseManager.Validate(GetType(UltraOptionSet), Me), Infragistics.Shared.UltraLicense)
            Catch ex As System.IO.FileNotFoundException
                ' The only way this will happen is if someone mistakenly references the runtime instead of the IDE
                ' by mistake. In this case we want to silently fail so that at least the we don't throw an unhelpful
                ' error. The developer will quickly realize they referenced the wrong binary.
            End Try

            ' Allows BackColor to be Transparent, which goes with the Transparent item BackColor
            ' default in ResolveItemAppearance.
            Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)

            ' Creates the components container that Dispose releases.
            Me.InitializeComponent()
        End Sub

#End Region

#Region "OnKeyDown"

        ''' <summary>
        ''' Raises the KeyDown event.
        ''' </summary>
        ''' <param name="e">A KeyEventArgs that contains the event data.</param>
        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            ' The owner info gets the key before the base class raises KeyDown to subscribers.
            ' Both receive the same KeyEventArgs, so a Handled flag set by the owner info is
            ' visible to them.
            Me.OwnerInfo.RaiseKeyDown(e)
            MyBase.OnKeyDown(e)
        End Sub

#End Region ' OnKeyDown

#Region "OnCreateControl (Code not generated by the Designer)"

        ''' <summary>
        ''' Called when a control's handle is created for the first time.
        ''' </summary>
        Protected Overrides Sub OnCreateControl()
            MyBase.OnCreateControl()

            ' If there are items and none of them is focused yet, focus the first one.
            '
            If Me.Items.Count > 0 AndAlso Me.FocusedIndex = -1 Then
                Me.FocusedIndex = 0
            End If
        End Sub

#End Region

#Region "ControlUIElement"

        ''' <summary>
        ''' Gets the main UIElement of the control.
        ''' </summary>
        Protected Overrides ReadOnly Property ControlUIElement As ControlUIElementBase
            Get
                If Me.mainElement Is Nothing Then
                    ' Built on first access, so any setter that dirties elements creates the
                    ' element. UIElement returns this too, so it is never Nothing.
                    Me.mainElement = New UltraOptionSetUIElement(Me)
                End If

                Return Me.mainElement
            End Get
        End Property

#End Region

#Region "ProcessMnemonic"

        ''' <summary>
        ''' Processes a mnemonic character by checking and focusing the item whose text contains it.
        ''' </summary>
        ''' <param name="ch">The character to be processed.</param>
        ''' <returns>A <c>bool</c> value of <c>true</c> if the character was processed as a mnemonic by the control; otherwise, <c>false</c>.</returns>
        ''' <remarks>
        ''' <p class="body">
        ''' Mnemonics are only processed when <see cref="UseMnemonics"/> is true.
        ''' </p>
        ''' </remarks>
        Protected Overrides Function ProcessMnemonic(ByVal ch As Char) As Boolean
            If Me.UseMnemonics Then
                ' Focus is requested before any item is searched, so a mnemonic checks an item
                ' only when the control can take focus. A character that matches no item falls
                ' through to the base handling.
                If Me.Focus() Then
                    For i As Integer = 0 To Me.ValueList.ValueListItems.Count - 1
                        Dim key As String = Me.ValueList.ValueListItems(i).DisplayText

                        ' Control.IsMnemonic looks for ch after an ampersand in the display text,
                        ' ignoring case. The first matching item in list order is both checked and
                        ' focused.
                        If Control.IsMnemonic(ch, key) Then
                            Me.CheckedIndex = i
                            Me.FocusedIndex = i
                            Return True
                        End If
                    Next
                Else
                    ' Returning False without calling the base lets the form offer the mnemonic to
                    ' another control.
                    Return False
                End If
            End If

            Return MyBase.ProcessMnemonic(ch)
        End Function

#End Region ' ProcessMnemonic

#Region "IsInputChar"

        ''' <summary>
        ''' Determines whether a character is an input character that the control recognizes.
        ''' </summary>
        ''' <param name="charCode">The character to test.</param>
        ''' <returns>false if the Alt key is pressed; otherwise, true.</returns>
        Protected Overrides Function IsInputChar(ByVal charCode As Char) As Boolean
            ' Characters typed with the Alt key down are left to mnemonic processing.
            '
            If (Control.ModifierKeys And Keys.Alt) = Keys.Alt Then
                Return False
            End If

            Return True
        End Function

#End Region ' IsInputChar

#Region "CreateAccessibilityInstance"

        ''' <summary>
        ''' Creates a new accessibility object for the control.
        ''' </summary>
        ''' <returns>A new accessibility object for this control.</returns>
        ''' <seealso cref="AccessibleObject"/>
        Protected Overrides Function CreateAccessibilityInstance() As AccessibleObject
            Return New UltraOptionSetControlAccessibleObject(Me)
        End Function

#End Region ' CreateAccessibilityInstance

#Region "OnGotFocus (Code not generated by the Designer)"

        ''' <summary>
        ''' Raises the GotFocus event. Use this event to handle an event raised when the control receives the input focus.
        ''' </summary>
        ''' <param name="e">A EventArgs object that contains the event data.</param>
        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            ' The editor is focused before the accessibility focus event and before the base class
            ' raises GotFocus, so both clients and handlers see the editor already focused.
            If Me.OptionSetEditor IsNot Nothing Then
                Me.OptionSetEditor.Focus()
            End If

            ' Notify accessibility clients that the focus was set in the editor.
            '
            Me.OnEditorAccessibleEventOccurred(AccessibleEvents.Focus)

            MyBase.OnGotFocus(e)

            ' Make sure all the child elements including the focus ui element are dirtied.
            '
            If Me.UIElement IsNot Nothing Then
                Me.UIElement.DirtyChildElements(True)
            End If
        End Sub

#End Region ' OnGotFocus

#Region "OnLeave (Code not generated by the Designer)"

        ''' <summary>
        ''' Raises the Leave event. Use this event to handle an event raised when the control loses input focus.
        ''' </summary>
        ''' <param name="e">A EventArgs object that contains the event data.</param>
        Protected Overrides Sub OnLeave(ByVal e As System.EventArgs)
            ' Make sure all the child elements including the focus ui element are dirtied.
            '
            Me.UIElement.DirtyChildElements()

            ' Call the base class!!
            MyBase.OnLeave(e)
        End Sub

#End Region

#Region "ResetValueList"

        ''' <summary>
        ''' Resets the ValueList to its default state (empty).
        ''' </summary>
        ''' <seealso cref="ValueList"/>
        ''' <seealso cref="UltraOptionSet.Items"/>
        <EditorBrowsable(EditorBrowsableState.Never)>
        Public Sub ResetValueList()
            Me.ValueList.Reset()
        End Sub

#End Region ' ResetValueList

#Region "ResetBorderStyle"

        ''' <summary>
        ''' Resets the BorderStyle of the <c>UltraOptionSet</c> to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)>
        Public Sub ResetBorderStyle()
            Me._borderStyle = UIElementBorderStyle.Default
            Me.ControlUIElement.DirtyChildElements()
        End Sub

        ''' <summary>
        ''' Returns true if the BorderStyle property should be persisted in code gen.
        ''' </summary>
        ''' <returns>bool flag</returns>
        Protected Function ShouldSerializeBorderStyle() As Boolean
            Return Me._borderStyle <> UIElementBorderStyle.Default
        End Function

#End Region ' ResetBorderStyle

#Region "OptionSetEditor"

        ''' <summary>
        ''' Created on first access together with OwnerInfo. Its ValueChanged handler is attached
        ''' only here, once, and detached in Dispose.
        ''' </summary>
        Friend ReadOnly Property OptionSetEditor As OptionSetEditor
            Get
                If Me._optionSetEditor Is Nothing Then
                    Me._optionSetEditor = New OptionSetEditor(Me.OwnerInfo)
                    AddHandler Me._optionSetEditor.ValueChanged, AddressOf Me.OptionEditor_ValueChanged
                End If

                Return Me._optionSetEditor
            End Get
        End Property

        ''' <summary>
        ''' Keeps the control's Text in step with the checked item and then raises ValueChanged, so
        ''' handlers already see the new Text. MyBase.Text is written directly because the
        ''' overridden Text setter would look the string up again and reassign the selection from
        ''' inside this handler.
        ''' </summary>
        Private Sub OptionEditor_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Dim valueListTemp As IValueList = Me.ValueList
            Dim newText As String = valueListTemp.GetText(Me.ValueList.SelectedIndex)
            If Me.Text <> newText Then
                MyBase.Text = newText
            End If

            RaiseEvent ValueChanged(Me, e)
        End Sub

#End Region ' OptionSetEditor

#Region "IsDesignMode"

        Friend ReadOnly Property IsDesignMode As Boolean
            Get
                Return MyBase.DesignMode
            End Get
        End Property

#End Region ' IsDesignMode

#Region "BorderStyleResolved"

        Friend ReadOnly Property BorderStyleResolved As UIElementBorderStyle
            Get
                ' Default is drawn as Inset, but BorderStyle still returns Default, and only
                ' non-Default values are serialized.
                If UIElementBorderStyle.Default = Me._borderStyle Then
                    Return UIElementBorderStyle.Inset
                End If

                Return Me._borderStyle
            End Get
        End Property

#End Region ' BorderStyleResolved

#Region "ImageTransparentColor"

        ''' <summary>
        ''' Specifies the color that will be interpreted as transparent when an <b>Image</b> is displayed within the <b>UltraOptionSet</b> object's <b>UIElement</b>.
        ''' </summary>
        <LocalizedCategory("LC_Appearance")>
        <LocalizedDescription("LD_UltraTextEditor_P_ImageTransparentColor")>
        Public Property ImageTransparentColor As System.Drawing.Color
            Get
                Return Me.transparentColor
            End Get
            Set(ByVal value As System.Drawing.Color)
                ' Assigning the same color again neither repaints nor raises a property change.
                If value <> Me.transparentColor Then
                    Me.transparentColor = value
                    Me.ControlUIElement.DirtyChildElements(True)
                    Me.NotifyPropChange(PropertyID.ImageTransparentColor)
                End If
            End Set
        End Property

#End Region ' ImageTransparentColor

#Region "Value"

        ''' <summary>
        ''' The underlying data value associated with the option set. Note that this property is not
        ''' the <i>text</i> associated with the item, but the associated data value for the item.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">
        ''' Setting the <b>Value</b> checks the item whose <see cref="ValueListItem.DataValue"/> matches it,
        ''' so <see cref="CheckedIndex"/> changes accordingly.
        ''' </p>
        ''' </remarks>
        ''' <seealso cref="CheckedIndex"/>
        <Browsable(False)>
        <Bindable(True)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property Value As Object
            Get
                Dim currentItem As ValueListItem = Me.CheckedItem
                ' Returns Nothing when no item is checked. Otherwise the item's DataValue is
                ' passed through the data filter in the EditorToOwner direction, so with a
                ' DataFilter set the returned Value can differ from the raw DataValue.
                Return If(currentItem Is Nothing, Nothing, Me.OptionSetEditor.GetDataFilteredDestinationValue(currentItem.DataValue, ConversionDirection.EditorToOwner, Me.OwnerInfo, Me))
            End Get
            Set(ByVal value As Object)
                Me.VerifyEditorIsInEditMode()
                ' In edit mode the editor takes the value. Outside edit mode the data value is
                ' mapped to an index and selected on the value list directly.
                If Me.OptionSetEditor.IsInEditMode Then
                    Me.OptionSetEditor.Value = value
                Else
                    Dim index As Integer = -1
                    ' The returned text is discarded; the call is made only for the index it
                    ' writes back through the ByRef argument. index starts at -1, so the list ends
                    ' with no checked item if the lookup leaves it unchanged.
                    DirectCast(Me.ValueList, IValueList).GetText(value, index)
                    Me.ValueList.SelectedIndex = index
                End If

                ' Make sure all the child elements including the focus ui element are dirtied.
                '
                If Me.UIElement IsNot Nothing Then
                    Me.UIElement.DirtyChildElements(True)
                End If
            End Set
        End Property

#End Region ' Value

#Region "CheckedItem"

        ''' <summary>
        ''' The checked item in the list.
        ''' </summary>
        ''' <value>This property can be set to the <see cref="ValueListItem"/> object you want to select.</value>
        ''' <remarks>
        ''' <p class="body"><b>CheckedItem</b> retrieve the currently selected <see cref="ValueListItem"/> from the <see cref="ValueList"/>.</p>
        ''' </remarks>
        ''' <seealso cref="CheckedIndex"/>
        ''' <seealso cref="ValueList.SelectedItem"/>
        <Browsable(False)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property CheckedItem As ValueListItem
            Get
                ' Removing items can leave SelectedIndex past the end of the list. Correcting it
                ' first keeps the indexer below in range.
                Me.VerifyCheckedIndex()

                If Me.ValueList.SelectedIndex = -1 Then
                    Return Nothing
                Else
                    Return Me.ValueList.ValueListItems(Me.ValueList.SelectedIndex)
                End If
            End Get
            Set(ByVal value As ValueListItem)
                Me.VerifyEditorIsInEditMode()

                ' Nothing clears the selection only when something is checked. When nothing is
                ' checked, the loop below runs instead, finds no match and changes nothing.
                If value Is Nothing AndAlso Me.CheckedIndex <> -1 Then
                    Me.ValueList.SelectedIndex = -1
                Else
                    For i As Integer = 0 To Me.ValueList.ValueListItems.Count - 1
                        ' Items are matched with Equals and the first match wins. An item that is
                        ' not in the list leaves the selection unchanged rather than clearing it.
                        If Me.ValueList.ValueListItems(i).Equals(value) Then
                            Me.ValueList.SelectedIndex = i
                            Exit For
                        End If
                    Next
                End If

                ' Check if another item is already focused and only then set the focused index.
                '
                If Me.FocusedIndex = -1 AndAlso Me.CheckedIndex > -1 Then
                    ' Focus follows the checked item only when no item is focused yet, so an item
                    ' that already has focus keeps it.
                    Me.FocusedIndex = Me.CheckedIndex
                End If
            End Set
        End Property

#End Region ' CheckedItem

#Region "CheckedIndex"

        ''' <summary>
        ''' The checked index of the selected item.
        ''' </summary>
        <LocalizedCategory("LC_Data")>
        <LocalizedDescription("LD_UltraOptionSet_P_CheckedIndex")>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)>
        Public Property CheckedIndex As Integer
            Get
                ' Between BeginInit and EndInit the getter reports the stored index instead of the
                ' value list's selection. Designer code and ShouldSerializeCheckedIndex therefore
                ' see the deferred value while items may still be loading.
                If Me.inInit Then
                    Return Me.storedCheckedIndex
                End If

                Me.VerifyCheckedIndex()
                Return Me.ValueList.SelectedIndex
            End Get
            Set(ByVal value As Integer)
                If Me.inInit Then
                    Me.storedCheckedIndex = value
                    Return
                End If

                Me.VerifyEditorIsInEditMode()

                If Me.OptionSetEditor.IsInEditMode Then
                    ' Converts the index to a data value for the editor. -1, or any index past the
                    ' last item (for example 5 in a 3-item list), becomes Nothing and clears the
                    ' value instead of reaching the item indexer.
                    Dim value2 As Object = If(value = -1 OrElse value > Me.Items.Count - 1, Nothing, Me.ValueList.ValueListItems(value).DataValue)
                    Me.OptionSetEditor.Value = value2
                Else
                    Me.ValueList.SelectedIndex = value
                End If

                ' Check if another item is already focused and only then set the focused index.
                '
                If Me.FocusedIndex = -1 AndAlso Me.CheckedIndex > -1 Then
                    Me.FocusedIndex = Me.CheckedIndex
                End If
            End Set
        End Property

#End Region ' CheckedIndex

#Region "FocusedIndex"

        ''' <summary>
        ''' The focused index of the selected item.
        ''' </summary>
        <Browsable(False)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property FocusedIndex As Integer
            Get
                Return Me.OptionSetEditor.FocusedIndex
            End Get
            Set(ByVal value As Integer)
                Me.OptionSetEditor.FocusedIndex = value
                ' NotifyPropChange is raised on every assignment, even when the index does not
                ' change.
                Me.NotifyPropChange(PropertyID.FocusedIndex)
            End Set
        End Property

#End Region ' FocusedIndex

#Region "Items (Design-Time Only)"

        ''' <summary>
        ''' The collection of <see cref="ValueListItem"/> objects from which options can be selected.
        ''' </summary>
        <LocalizedCategory("LC_Appearance")>
        <LocalizedDescription("LD_UltraOptionSet_P_Items")>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
        Public ReadOnly Property Items As ValueListItemsCollection
            Get
                ' This is the same collection object as ValueList.ValueListItems, so replacing
                ' ValueList changes what Items returns. It is serialized as content, so the
                ' designer writes out the items rather than the list.
                Return Me.ValueList.ValueListItems
            End Get
        End Property

#End Region ' Items (Design-Time Only)

#Region "ValueList"

        ''' <summary>
        ''' The collection of items to be displayed in the OptionSet.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">
        ''' The <b>OptionSet</b> uses the collection of items in the valuelist to render radio button options from which options can be selected.
        ''' </p>
        ''' </remarks>
        ''' <seealso cref="Items"/>
        <Browsable(False)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property ValueList As ValueList
            Get
                ' Created on first use and activated against OptionSetEditor. Any path that reads
                ' ValueList, Items, CheckedItem or CheckedIndex therefore also creates the editor
                ' and OwnerInfo.
                If Me.internalValueList Is Nothing Then
                    Me.internalValueList = New ValueList()
                    Dim listInterface As IValueList = Me.internalValueList
                    listInterface.Activate(Me.OptionSetEditor)
                    AddHandler Me.internalValueList.ListChanged, AddressOf Me.ValueList_ListChanged
                    AddHandler Me.internalValueList.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Return Me.internalValueList
            End Get
            Set(ByVal value As ValueList)
                ' The old list is unhooked before the reference is overwritten. Otherwise it would
                ' keep raising ListChanged and SubObjectPropChanged into this control.
                If Me.internalValueList IsNot Nothing Then
                    RemoveHandler Me.internalValueList.ListChanged, AddressOf Me.ValueList_ListChanged
                    RemoveHandler Me.internalValueList.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                If value IsNot Nothing Then
                    Me.internalValueList = value
                    Dim listInterface As IValueList = Me.internalValueList
                    listInterface.Activate(Me.OptionSetEditor)
                    AddHandler Me.internalValueList.ListChanged, AddressOf Me.ValueList_ListChanged
                    AddHandler Me.internalValueList.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                Else
                    Me.internalValueList = value
                End If

                ' Clears the selection on the new list, so a list assigned with an item already
                ' selected starts unchecked. When Nothing was assigned, this read of ValueList
                ' creates a fresh empty list through the getter, so ValueList never stays Nothing.
                Me.CheckedItem = Nothing

                Me.ControlUIElement.DirtyChildElements(True)
            End Set
        End Property

#End Region ' ValueList

#Region "ItemAppearance"

        ''' <summary>
        ''' Specifies the default appearance of the items in the control.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">
        ''' <b>ItemAppearance</b> is an alias for <see cref="ValueList.Appearance"/>.
        ''' </p>
        ''' <seealso cref="Infragistics.Win.UltraWinEditors.UltraOptionSet.Appearance"/>
        ''' </remarks>
        <LocalizedCategory("LC_Appearance")>
        <LocalizedDescription("LD_UltraOptionSet_P_ItemAppearance")>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)>
        Public Property ItemAppearance As AppearanceBase
            Get
                Return Me.ValueList.Appearance
            End Get
            Set(ByVal value As AppearanceBase)
                ' A reference comparison: assigning the current appearance object again does
                ' nothing.
                If value IsNot Me.ValueList.Appearance Then
                    Me.ValueList.Appearance = value
                End If
            End Set
        End Property

#End Region ' ItemAppearance

#Region "Appearance"

        ''' <summary>
        ''' An <see cref="AppearanceBase"/> object with attributes set to define the appearance of the UltraOptionSet object.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">
        ''' <b>ItemAppearance</b> is an alias for <see cref="ValueList.Appearance"/>. It applies to the items in the control.
        ''' </p>
        ''' </remarks>
        <LocalizedCategory("LC_Appearance")>
        <LocalizedDescription("LD_UltraOptionSet_P_Appearance")>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)>
        Public Property Appearance As AppearanceBase
            Get
                ' Reading Appearance creates the holder and subscribes to it. Use HasAppearance to
                ' test for an appearance without creating one.
                If Me.appearanceHolder Is Nothing Then
                    Me.appearanceHolder = New AppearanceHolder()
                    AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Return Me.appearanceHolder.Appearance
            End Get
            Set(ByVal value As AppearanceBase)
                ' The order of the tests matters: Me.Appearance is read only once a holder exists,
                ' so the comparison itself never creates one. The assignment goes through when
                ' there is no holder, when the holder has no appearance yet, or when a different
                ' object is passed.
                If Me.appearanceHolder Is Nothing OrElse
                    Not Me.appearanceHolder.HasAppearance OrElse
                    value IsNot Me.Appearance Then

                    If Me.appearanceHolder Is Nothing Then
                        Me.appearanceHolder = New AppearanceHolder()
                        AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    Me.appearanceHolder.Appearance = value
                    Me.NotifyPropChange(ColorPickerEditorPropertyIds.Appearance)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns true if the Appearance property is set.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">
        ''' Call this property to determine if the Appearance property has been set and thus if an AppearanceBase object exists in the control.
        ''' </p>
        ''' <seealso cref="Infragistics.Win.UltraWinEditors.UltraOptionSet.Appearance"/>
        ''' </remarks>
        <EditorBrowsable(EditorBrowsableState.Never)>
        <Browsable(False)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property HasAppearance As Boolean
            Get
                Return Me.appearanceHolder IsNot Nothing AndAlso Me.appearanceHolder.HasAppearance
            End Get
        End Property

#End Region ' Appearance

#Region "BorderStyle"

        ''' <summary>
        ''' Determines the style of the border to be drawn around the <b>UltraOptionSet</b>.
        ''' </summary>
        <LocalizedCategory("LC_Appearance")>
        <LocalizedDescription("LD_UltraOptionSet_P_BorderStyle")>
        Public Property BorderStyle As UIElementBorderStyle
            Get
                Return Me._borderStyle
            End Get
            Set(ByVal value As UIElementBorderStyle)
                If value <> Me._borderStyle Then
                    Me._borderStyle = value
                    Me.ControlUIElement.DirtyChildElements()
                    Me.NotifyPropChange(PropertyID.BorderStyle)
                End If
            End Set
        End Property

#End Region ' BorderStyle

#Region "IsInputKey"

        ''' <summary>
        ''' Determines whether the specified key value is an input key
        ''' </summary>
        ''' <param name="keyData">The key to check</param>
        ''' <returns>true if the key is a valid input key; otherwise, false.</returns>
        Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
            ' The editor decides which keys count as input keys, so the keys it claims reach
            ' OnKeyDown instead of being used by the form for dialog navigation.
            Return Me.OptionSetEditor.IsInputKey(keyData)
        End Function

#End Region ' IsInputKey

#Region "UseMnemonics"

        ''' <summary>
        ''' Specifies whether the control will process mnemonics contained within item text strings.  The default value is <b>false</b>.
        ''' </summary>
        <LocalizedDescription("LD_UltraOptionSet_P_UseMnemonics")>
        <LocalizedCategory("LC_Behavior")>
        Public Property UseMnemonics As Boolean
            Get
                Return Me._useMnemonics
            End Get
            Set(ByVal value As Boolean)
                If value <> Me._useMnemonics Then
                    Me._useMnemonics = value
                    Me.NotifyPropChange(PropertyID.UseMnemonics)

                    If Me.UIElement IsNot Nothing Then
                        Me.UIElement.DirtyChildElements(True)
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns true if the UseMnemonics property should be persisted in code gen.
        ''' </summary>
        ''' <returns>A bool which if true, indicates that property should be persisted.</returns>
        ''' <seealso cref="UseMnemonics"/>
        ''' <seealso cref="ResetUseMnemonics"/>
        <EditorBrowsable(EditorBrowsableState.Never)>
        Public Function ShouldSerializeUseMnemonics() As Boolean
            Return Me.UseMnemonics <> UltraOptionSet.defaultUseMnemonics
        End Function

        ''' <summary>
        ''' Resets the UseMnemonics property to the default value.
        ''' </summary>
        ''' <seealso cref="UseMnemonics"/>
        ''' <seealso cref="ShouldSerializeUseMnemonics"/>
        <EditorBrowsable(EditorBrowsableState.Never)>
        Public Sub ResetUseMnemonics()
            Me.UseMnemonics = UltraOptionSet.defaultUseMnemonics
        End Sub

#End Region ' UseMnemonics

#Region "IProvidesEmbeddableEditor Interface"

#Region "OnLeaveEditor"

        ''' <summary>
        ''' Called when an <see cref="EmbeddableEditorBase"/> object associated with the object is about to lose focus.
        ''' </summary>
        ''' <param name="editor">The <c>EmbeddableEditorBase</c> that is losing focus.</param>
        Public Sub OnLeaveEditor(ByVal editor As EmbeddableEditorBase)
            ' Only the option set editor is in an editing state when the UltraOptionSet is in the editing state.
            If Me.OptionSetEditor.IsInEditMode Then
                Me.OptionSetEditor.ExitEditMode(True, True)
                Me.ControlUIElement.DirtyChildElements()
            End If
        End Sub

#End Region ' OnLeaveEditor

#Region "OwnerInfo"

        ''' <summary>
        ''' Gets the settings from the owning control that are common to a group of associated editors.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Friend ReadOnly Property OwnerInfo As EmbeddableEditorOwnerBase
            Get
                ' One instance is shared by OptionSetEditor and the cloned Editor, since both are
                ' built against it.
                If Me._ownerInfo Is Nothing Then
                    Me._ownerInfo = New UltraOptionSetControlOwnerInfo(Me)
                End If

                Return Me._ownerInfo
            End Get
        End Property

#End Region ' OwnerInfo

#Region "Editor"

        ''' <summary>
        ''' Gets the embeddable editor.
        ''' </summary>
        ''' <value>An <see cref="EmbeddableEditorBase"/> object.</value>
        ''' <remarks>
        ''' <p class="body">
        ''' The Editor property can be used when you need to access
        ''' properties or methods of the editor that are not exposed by the
        ''' control.
        ''' </p>
        ''' </remarks>
        <Browsable(False)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        <EditorBrowsable(EditorBrowsableState.Never)>
        Public ReadOnly Property Editor As EmbeddableEditorBase Implements IProvidesEmbeddableEditor.Editor
            Get
                If Me.providedEditor Is Nothing Then
                    ' The editor handed out through IProvidesEmbeddableEditor is a clone of
                    ' OptionSetEditor built against the same OwnerInfo. It is a separate instance
                    ' made at first access and cached, which is why DataFilter is assigned to
                    ' both.
                    Me.providedEditor = TryCast(Me.OptionSetEditor.Clone(Me.OwnerInfo), OptionSetEditor)
                End If

                Return Me.providedEditor
            End Get
        End Property

#End Region ' Editor

#End Region ' IProvidesEmbeddableEditor Interface

#Region "ResolveItemAppearance"

        ''' <summary>
        ''' Gets the item appearance, combined with the item defaults.
        ''' </summary>
        ''' <param name="appearance">The <see cref="AppearanceData"/> whose properties represent the item default appearance.</param>
        ''' <param name="requestedProps">The properties to be resolved.</param>
        Public Sub ResolveItemAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            ' Merge order sets precedence: the item appearance on the value list is applied before
            ' the control's Appearance.
            If Me.ValueList.HasAppearance Then
                Me.ValueList.Appearance.MergeData(appearance, requestedProps)
            End If

            ' The control's appearance must not resolve the image background and the gradient style
            ' for the items, so these flags are kept aside and added back after merging.
            Dim propsThatMustBeNotResolved As AppearancePropFlags = requestedProps And
                (AppearancePropFlags.ImageBackground Or AppearancePropFlags.BackGradientStyle)

            requestedProps = requestedProps And Not propsThatMustBeNotResolved

            Me.Appearance.MergeData(appearance, requestedProps)

            ' Keep the other flags which had already been resolved. We just want to add these on
            requestedProps = requestedProps Or propsThatMustBeNotResolved

            ' Defaults for properties that neither appearance set. BackColor defaults to
            ' Transparent so the items show the control's background, which the
            ' SupportsTransparentBackColor style set in the constructor allows. Each default
            ' clears its bit so the caller does not resolve that property again.
            If (requestedProps And AppearancePropFlags.BackColor) <> 0 AndAlso
                appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) = False Then
                appearance.BackColor = Color.Transparent

                ' set the requestedProps to not set the requested bit.
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            End If

            ' Disabled items fall back to system colors, Control for the background and
            ' ControlDark for the text, the same defaults ResolveAppearance uses.
            If (requestedProps And AppearancePropFlags.BackColorDisabled) <> 0 AndAlso
                appearance.HasPropertyBeenSet(AppearancePropFlags.BackColorDisabled) = False Then
                appearance.BackColorDisabled = SystemColors.Control

                ' set the requestedProps to not set the requested bit.
                requestedProps = requestedProps And Not AppearancePropFlags.BackColorDisabled
            End If

            If (requestedProps And AppearancePropFlags.ForeColor) <> 0 AndAlso
                appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor) = False Then
                appearance.ForeColor = SystemColors.ControlText

                ' set the requestedProps to not set the requested bit.
                requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
            End If

            If (requestedProps And AppearancePropFlags.ForeColorDisabled) <> 0 AndAlso
                appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColorDisabled) = False Then
                appearance.ForeColorDisabled = SystemColors.ControlDark

                ' set the requestedProps to not set the requested bit.
                requestedProps = requestedProps And Not AppearancePropFlags.ForeColorDisabled
            End If
            If (requestedProps And AppearancePropFlags.BorderColor) <> 0 AndAlso
                appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor) = False Then
                appearance.BorderColor = SystemColors.WindowText

                ' set the requestedProps to not set the requested bit.
                requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
            End If
            ' Text and image default to left-aligned and vertically centered.
            If (requestedProps And AppearancePropFlags.TextHAlign) <> 0 AndAlso
                appearance.HasPropertyBeenSet(AppearancePropFlags.TextHAlign) = False Then
                appearance.TextHAlign = HAlign.Left

                ' set the requestedProps to not set the requested bit.
                requestedProps = requestedProps And Not AppearancePropFlags.TextHAlign
            End If
            If (requestedProps And AppearancePropFlags.TextVAlign) <> 0 AndAlso
                appearance.HasPropertyBeenSet(AppearancePropFlags.TextVAlign) = False Then
                appearance.TextVAlign = VAlign.Middle

                ' set the requestedProps to not set the requested bit.
                requestedProps = requestedProps And Not AppearancePropFlags.TextVAlign
            End If
            If (requestedProps And AppearancePropFlags.ImageHAlign) <> 0 AndAlso
                appearance.HasPropertyBeenSet(AppearancePropFlags.ImageHAlign) = False Then
                appearance.ImageHAlign = HAlign.Left

                ' set the requestedProps to not set the requested bit.
                requestedProps = requestedProps And Not AppearancePropFlags.ImageHAlign
            End If
            If (requestedProps And AppearancePropFlags.ImageVAlign) <> 0 AndAlso
                appearance.HasPropertyBeenSet(AppearancePropFlags.ImageVAlign) = False Then
                appearance.ImageVAlign = VAlign.Middle

                ' set the requestedProps to not set the requested bit.
                requestedProps = requestedProps And Not AppearancePropFlags.ImageVAlign
            End If
        End Sub

#End Region ' ResolveItemAppearance

#Region "ResolveAppearance"

        ''' <summary>
        ''' Gets the appearance, combined with the control defaults.
        ''' </summary>
        ''' <param name="appearance">The <see cref="AppearanceData"/> whose properties represent the control default appearance.</param>
        ''' <param name="requestedProps">The properties to be resolved.</param>
        Public Sub ResolveAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            ' Get the merged appearance from the appearance object.
            '
            If Me.HasAppearance Then
                ' Guarded by HasAppearance so that resolving never creates an AppearanceHolder
                ' through the Appearance getter.
                Me.Appearance.MergeData(appearance, requestedProps)
            End If

            ' At control level only the disabled colors get defaults. Every other requested
            ' property stays requested for the caller to resolve.
            If (requestedProps And AppearancePropFlags.BackColorDisabled) <> 0 AndAlso
                appearance.HasPropertyBeenSet(AppearancePropFlags.BackColorDisabled) = False Then
                appearance.BackColorDisabled = SystemColors.Control

                ' set the requestedProps to not set the requested bit.
                '
                requestedProps = requestedProps And Not AppearancePropFlags.BackColorDisabled
            End If

            If (requestedProps And AppearancePropFlags.ForeColorDisabled) <> 0 AndAlso
                appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColorDisabled) = False Then
                appearance.ForeColorDisabled = SystemColors.ControlDark

                ' set the requestedProps to not set the requested bit.
                '
                requestedProps = requestedProps And Not AppearancePropFlags.ForeColorDisabled
            End If
        End Sub

#End Region ' ResolveAppearance

#Region "SubObjectPropChangeHandler"

        ''' <summary>
        ''' The delegate is created once and cached because RemoveHandler needs the same delegate
        ''' instance that AddHandler received. A new delegate per call would leave a replaced value
        ''' list or appearance still subscribed.
        ''' </summary>
        Protected ReadOnly Property SubObjectPropChangeHandler As Infragistics.Shared.SubObjectPropChangeEventHandler
            Get
                If Me._subObjectPropChangeHandler Is Nothing Then
                    Me._subObjectPropChangeHandler = New Infragistics.Shared.SubObjectPropChangeEventHandler(AddressOf Me.OnSubObjectPropChanged)
                End If

                Return Me._subObjectPropChangeHandler
            End Get
        End Property

        Protected Sub OnSubObjectPropChanged(ByVal propChangeInfo As PropChangeInfo)
            ' Only send this notification when the control is created.
            If Not Me.Created Then
                Return
            End If

            ' Every forwarded change is reported under PropertyID.Appearance, including changes
            ' that come from the value list.
            Dim propid As PropertyID = PropertyID.Appearance

            If Me.HasAppearance AndAlso propChangeInfo.Source Is Me.appearanceHolder.RootAppearance Then
                Me.ControlUIElement.DirtyChildElements()
            ElseIf Me.ValueList.HasAppearance AndAlso propChangeInfo.Source Is Me.ValueList Then
                ' Check for subobject prop change from value list object
                '
                Me.ControlUIElement.DirtyChildElements()
            End If

            ' send notification to owner of property change
            Me.NotifyPropChange(propid, propChangeInfo)
        End Sub

#End Region ' SubObjectPropChangeHandler

#Region "ShouldSerializeAppearance"

        ''' <summary>
        ''' Returns true if the Appearance property should be persisted in code gen.
        ''' </summary>
        ''' <returns>A bool which if true, indicates that property should be persisted.</returns>
        ''' <seealso cref="Appearance"/>
        ''' <seealso cref="ResetAppearance"/>
        <EditorBrowsable(EditorBrowsableState.Never)>
        Public Function ShouldSerializeAppearance() As Boolean
            Return Me.HasAppearance AndAlso Me.appearanceHolder.ShouldSerialize()
        End Function

        ''' <summary>
        ''' Resets the Appearance settings of the control to its default values.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">
        ''' <b>ResetAppearance</b> only resets the Appearance settings for this
        ''' object: it has no effect on subordinate Appearance settings.
        ''' </p>
        ''' </remarks>
        ''' <seealso cref="Appearance"/>
        ''' <seealso cref="ShouldSerializeAppearance"/>
        <EditorBrowsable(EditorBrowsableState.Never)>
        Public Sub ResetAppearance()
            ' Guarded so that resetting never creates an appearance holder through the getter.
            If Me.HasAppearance Then
                Me.appearanceHolder.Reset()
                Me.NotifyPropChange(ColorPickerEditorPropertyIds.Appearance)

                Me.Invalidate()
            End If
        End Sub

#End Region ' ShouldSerializeAppearance

#Region "ShouldSerializeItemAppearance"

        ''' <summary>
        ''' Resets the ItemAppearance settings  to its default values.
        ''' </summary>
        ''' <seealso cref="ItemAppearance"/>
        <EditorBrowsable(EditorBrowsableState.Never)>
        Public Sub ResetItemAppearance()
            If Me.ValueList.HasAppearance Then
                Me.ValueList.ResetAppearance()
                Me.NotifyPropChange(ColorPickerEditorPropertyIds.Appearance)

                Me.Invalidate()
            End If
        End Sub

#End Region ' ShouldSerializeItemAppearance

#Region "GetItemText"

        ''' <summary>
        ''' Returns the text with which the specific item would be identified.
        ''' </summary>
        ''' <param name="item">Data value.</param>
        ''' <returns>Text corresponding to the data value.</returns>
        Public Function GetItemText(ByVal item As Object) As String
            Return Me.ValueList.GetItemText(item)
        End Function

#End Region ' GetItemText

#Region "VerifyCheckedIndex"

        Private Sub VerifyCheckedIndex()
            ' Only the upper bound is checked. With 3 items, a stale SelectedIndex of 3 or more
            ' becomes -1, while -1 itself is kept.
            If Me.ValueList.SelectedIndex >= Me.ValueList.ValueListItems.Count Then
                Me.ValueList.SelectedIndex = -1
            End If
        End Sub

#End Region ' VerifyCheckedIndex

#Region "ResyncValueListContents"

        Private Sub ResyncValueListContents()
            ' Uses the field so that a list change never creates an empty ValueList through the
            ' lazy getter.
            If Me.internalValueList Is Nothing Then
                Return
            End If

            ' The selected item is captured by reference before ReSyncContents, then its index is
            ' looked up again with Equals. If no item matches afterwards, SelectedIndex is not set
            ' here.
            Dim selectedItem As ValueListItem = TryCast(Me.ValueList.SelectedItem, ValueListItem)
            Me.internalValueList.ReSyncContents()
            For i As Integer = 0 To Me.ValueList.ValueListItems.Count - 1
                If Me.ValueList.ValueListItems(i).Equals(selectedItem) Then
                    Me.ValueList.SelectedIndex = i
                    Return
                End If
            Next
        End Sub

#End Region ' ResyncValueListContents

#Region "VerifyEditorIsInEditMode"

        ''' <summary>
        ''' Nothing to do while editing, because the editor then holds the value. Otherwise the
        ''' element tree is dirtied and verified at once, so the edit-mode check the callers make
        ''' next runs against up-to-date elements.
        ''' </summary>
        Private Sub VerifyEditorIsInEditMode()
            If Me.OptionSetEditor.IsInEditMode Then
                Return
            End If

            If Me.UIElement IsNot Nothing Then
                Me.UIElement.DirtyChildElements(False)
                Me.UIElement.VerifyChildElements(True)
            End If
        End Sub

#End Region ' VerifyEditorIsInEditMode

#Region "ValueList_ListChanged"

        Private Sub ValueList_ListChanged(ByVal sender As Object, ByVal e As ValueListChangedEventArgs)
            ' Fields are tested instead of properties so that a list change arriving before the
            ' element exists creates neither the element nor a value list. In that case nothing is
            ' resynced.
            If Me.mainElement IsNot Nothing AndAlso Me.internalValueList IsNot Nothing Then
                Me.ResyncValueListContents()

                Me.mainElement.DirtyChildElements(True)
            End If
        End Sub

#End Region ' ValueList_ListChanged

#Region "About"

        ''' <summary>
        ''' Displays the About dialog from the Properties window.
        ''' </summary>
        <ParenthesizePropertyName(True)>
        <Editor(GetType(AboutDialogEditor), GetType(System.Drawing.Design.UITypeEditor))>
        <LocalizedCategory("LC_Design")>
        <LocalizedDescription("LD_UltraOptionSet_P_About")>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        <DesignOnly(True)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property About As Object
            Get
                ' Always Nothing; the property exists only to host the About dialog editor in the
                ' Properties window.
                Return Nothing
            End Get
        End Property

#End Region ' About

#Region "License"

        ''' <summary>
        ''' Nothing when license validation threw FileNotFoundException in the constructor.
        ''' </summary>
        Private ReadOnly Property IUltraLicensedComponent_License As Infragistics.Shared.UltraLicense Implements IUltraLicensedComponent.License
            Get
                Return Me.license
            End Get
        End Property

#End Region ' License

#Region "Don't use BackgroundImage"

        ''' <summary>
        ''' Not implemented for UltraOptionSet.
        ''' </summary>
        <Browsable(False)>
        <EditorBrowsable(EditorBrowsableState.Never)>
        Public Overrides Property BackgroundImage As System.Drawing.Image
            Get
                ' Passed straight to the base. The override only hides the property from the
                ' designer and from code completion.
                Return MyBase.BackgroundImage
            End Get
            Set(ByVal value As System.Drawing.Image)
                MyBase.BackgroundImage = value
            End Set
        End Property

#End Region ' Don't use BackgroundImage

#Region "Don't use Text"

        ''' <summary>
        ''' Not implemented for UltraOptionSet.
        ''' </summary>
        <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)>
        Public Overrides Property Text As String
            Get
                Return MyBase.Text
            End Get

            Set(ByVal value As String)
                Me.VerifyEditorIsInEditMode()

                Dim vl As IValueList = Me.ValueList

                If vl IsNot Nothing Then
                    ' index is passed ByRef, seeded with the current CheckedIndex. Whatever
                    ' GetValue leaves there decides both the stored Text and the selection.
                    Dim index As Integer = Me.CheckedIndex

                    Dim newValue As Object = vl.GetValue(value, index)

                    ' Text is kept only when it resolves to an item. Otherwise Text becomes empty,
                    ' while the selection is still set from the resulting index.
                    If index > -1 Then
                        MyBase.Text = value
                    Else
                        MyBase.Text = String.Empty
                    End If

                    ' In edit mode the looked-up data value goes to the editor; otherwise the
                    ' index is written to the value list directly.
                    If Me.OptionSetEditor.IsInEditMode Then
                        Me.OptionSetEditor.Value = newValue
                    Else
                        Me.ValueList.SelectedIndex = index
                    End If
                End If
            End Set
        End Property

#End Region ' Don't use Text

#Region "Don't Use"

        ' Don't use ForeColor property of the option set. Instead set
        ' the ForeColor through the appearance of the option set's items.
        '
        ''' <summary>
        ''' Not implemented for UltraOptionSet.
        ''' </summary>
        ''' <remarks>
        ''' <b>NOTE: </b> Use the <see cref="Appearance"/> property to
        ''' access the ForeColor for the control.
        ''' </remarks>
        <EditorBrowsable(EditorBrowsableState.Never)>
        <Browsable(False)>
        Public Overrides Property ForeColor As Color
            Get
                ' As with BackgroundImage, the value passes straight to the base and the override
                ' only hides it.
                Return MyBase.ForeColor
            End Get

            Set(ByVal value As Color)
                MyBase.ForeColor = value
            End Set
        End Property

        ''' <summary>
        ''' Not implemented for UltraOptionSet.
        ''' </summary>
        ''' <seealso cref="UltraOptionSet.Items"/>
        <EditorBrowsable(EditorBrowsableState.Never)>
        <Browsable(False)>
        Public Overrides Property Font As System.Drawing.Font
            Get
                Return MyBase.Font
            End Get
            Set(ByVal value As System.Drawing.Font)
                MyBase.Font = value
            End Set
        End Property

#End Region ' Don't Use

#Region "ItemSpacingHorizontal"

        ''' <summary>
        ''' Specifies the space between the items horizontally.
        ''' </summary>
        ''' <returns>An integer.</returns>
        <LocalizedCategory("LC_Appearance")>
        <LocalizedDescription("LD_UltraOptionSet_P_ItemSpaceHorizontal")>
        Public Property ItemSpacingHorizontal As Integer
            Get
                ' The spacing is held by OptionSetEditor and this control keeps no copy.
                ' ShouldSerialize and Reset delegate to the editor too, and every assignment
                ' repaints even when the value is unchanged.
                Return Me.OptionSetEditor.HorizontalItemSpacing
            End Get
            Set(ByVal value As Integer)
                Me.OptionSetEditor.HorizontalItemSpacing = value
                Me.ControlUIElement.DirtyChildElements(True)
            End Set
        End Property

        ''' <summary>
        ''' Returns true if the ItemSpacingHorizontal property should be persisted in code gen.
        ''' </summary>
        ''' <seealso cref="ItemSpacingHorizontal"/>
        ''' <seealso cref="ItemSpacingVertical"/>
        <EditorBrowsable(EditorBrowsableState.Never)>
        Public Function ShouldSerializeItemSpacingHorizontal() As Boolean
            Return Me.OptionSetEditor.ShouldSerializeHorizontalItemSpacing()
        End Function

        ''' <summary>
        ''' Resets the item spacing.
        ''' </summary>
        ''' <seealso cref="ItemSpacingHorizontal"/>
        ''' <seealso cref="ItemSpacingVertical"/>
        <EditorBrowsable(EditorBrowsableState.Never)>
        Public Sub ResetItemSpacingHorizontal()
            Me.OptionSetEditor.ResetHorizontalItemSpacing()
        End Sub

#End Region ' ItemSpacingHorizontal

#Region "ItemSpacingVertical"

        ''' <summary>
        ''' Specifies the space between the items vertically.
        ''' </summary>
        ''' <returns>An integer.</returns>
        <LocalizedCategory("LC_Appearance")>
        <LocalizedDescription("LD_UltraOptionSet_P_ItemSpacingVertical")>
        Public Property ItemSpacingVertical As Integer
            Get
                Return Me.OptionSetEditor.VerticalItemSpacing
            End Get
            Set(ByVal value As Integer)
                Me.OptionSetEditor.VerticalItemSpacing = value
                Me.ControlUIElement.DirtyChildElements(True)
            End Set
        End Property

        ''' <summary>
        ''' Returns true if the ItemSpacingVertical property should be persisted in code gen.
        ''' </summary>
        ''' <seealso cref="ItemSpacingHorizontal"/>
        ''' <seealso cref="ItemSpacingVertical"/>
        <EditorBrowsable(EditorBrowsableState.Never)>
        Public Function ShouldSerializeItemSpacingVertical() As Boolean
            Return Me.OptionSetEditor.ShouldSerializeVerticalItemSpacing()
        End Function

        ''' <summary>
        ''' Resets the item spacing.
        ''' </summary>
        ''' <seealso cref="ItemSpacingHorizontal"/>
        ''' <seealso cref="ItemSpacingVertical"/>
        <EditorBrowsable(EditorBrowsableState.Never)>
        Public Sub ResetItemSpacingVertical()
            Me.OptionSetEditor.ResetVerticalItemSpacing()
        End Sub

#End Region ' ItemSpacingVertical

#Region "TextIndentation"

        ''' <summary>
        ''' Specifies the distance between the radio button and the text in pixels.
        ''' </summary>
        ''' <returns>An integer.</returns>
        <LocalizedCategory("LC_Appearance")>
        <LocalizedDescription("LD_UltraOptionSet_P_TextIndentation")>
        Public Property TextIndentation As Integer
            Get
                Return Me.OptionSetEditor.TextIndentation
            End Get
            Set(ByVal value As Integer)
                Me.OptionSetEditor.TextIndentation = value
                Me.ControlUIElement.DirtyChildElements(True)
            End Set
        End Property

        ''' <summary>
        ''' Returns true if the TextIndentation property should be persisted in code gen.
        ''' </summary>
        ''' <seealso cref="TextIndentation"/>
        <EditorBrowsable(EditorBrowsableState.Never)>
        Public Function ShouldSerializeTextIndentation() As Boolean
            Return Me.OptionSetEditor.ShouldSerializeTextIndentation()
        End Function

        ''' <summary>
        ''' Resets the text indentation.
        ''' </summary>
        ''' <seealso cref="TextIndentation"/>
        <EditorBrowsable(EditorBrowsableState.Never)>
        Public Sub ResetTextIndentation()
            Me.OptionSetEditor.ResetTextIndentation()
        End Sub

#End Region ' TextIndentation

#Region "ItemOrigin"

        ''' <summary>
        ''' Specifies the location of the top left corner of the radio button.
        ''' </summary>
        ''' <returns>A Point object that represents the item location.</returns>
        <LocalizedCategory("LC_Appearance")>
        <LocalizedDescription("LD_UltraOptionSet_P_ItemOrigin")>
        Public Property ItemOrigin As System.Drawing.Point
            Get
                Return Me.OptionSetEditor.ItemOrigin
            End Get
            Set(ByVal value As System.Drawing.Point)
                Me.OptionSetEditor.ItemOrigin = value
                Me.ControlUIElement.DirtyChildElements(True)
            End Set
        End Property

        ''' <summary>
        ''' Returns true if the ItemOrigin property should be persisted in code gen.
        ''' </summary>
        ''' <seealso cref="ItemOrigin"/>
        <EditorBrowsable(EditorBrowsableState.Never)>
        Public Function ShouldSerializeItemOrigin() As Boolean
            Return Me.OptionSetEditor.ShouldSerializeItemOrigin()
        End Function

        ''' <summary>
        ''' Resets the item origin.
        ''' </summary>
        ''' <seealso cref="ItemOrigin"/>
        <EditorBrowsable(EditorBrowsableState.Never)>
        Public Sub ResetItemOrigin()
            Me.OptionSetEditor.ResetItemOrigin()
        End Sub

#End Region ' ItemOrigin

#Region "MinColumnWidth"

        ''' <summary>
        ''' Specifies the minimum width of a group of radio buttons.
        ''' </summary>
        ''' <returns>An integer.</returns>
        <LocalizedCategory("LC_Appearance")>
        <LocalizedDescription("LD_UltraOptionSet_P_MinColumnWidth")>
        <DefaultValue(0)>
        Public Property MinColumnWidth As Integer
            Get
                ' MinColumnWidth and MaxColumnWidth rely on DefaultValue(0) for serialization
                ' instead of ShouldSerialize and Reset methods.
                Return Me.OptionSetEditor.MinColumnWidth
            End Get
            Set(ByVal value As Integer)
                Me.OptionSetEditor.MinColumnWidth = value
                Me.ControlUIElement.DirtyChildElements(True)
            End Set
        End Property

#End Region ' MinColumnWidth

#Region "MaxColumnWidth"

        ''' <summary>
        ''' Specifies the maximum width of a group of radio buttons.
        ''' </summary>
        ''' <returns>An integer.</returns>
        <LocalizedCategory("LC_Appearance")>
        <LocalizedDescription("LD_UltraOptionSet_P_MaxColumnWidth")>
        <DefaultValue(0)>
        Public Property MaxColumnWidth As Integer
            Get
                Return Me.OptionSetEditor.MaxColumnWidth
            End Get
            Set(ByVal value As Integer)
                Me.OptionSetEditor.MaxColumnWidth = value
                Me.ControlUIElement.DirtyChildElements(True)
            End Set
        End Property

#End Region ' MaxColumnWidth

#Region "ShouldSerializeImageTransparentColor"

        ''' <summary>
        ''' Returns true if the ImageTransparentColor property should be persisted in code gen.
        ''' </summary>
        Protected Function ShouldSerializeImageTransparentColor() As Boolean
            Return Me.transparentColor <> Color.Transparent
        End Function

#End Region ' ShouldSerializeImageTransparentColor

#Region "ResetImageTransparentColor"

        ''' <summary>
        ''' Resets the property to the default value;
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)>
        Public Sub ResetImageTransparentColor()
            Me.transparentColor = System.Drawing.Color.Transparent
            Me.ControlUIElement.DirtyChildElements()
        End Sub

#End Region ' ResetImageTransparentColor

#Region "ShouldSerializeCheckedIndex"

        ''' <summary>
        ''' Returns true if the CheckedIndex property should be persisted in code gen.
        ''' </summary>
        ''' <returns></returns>
        <EditorBrowsable(EditorBrowsableState.Never)>
        Public Function ShouldSerializeCheckedIndex() As Boolean
            ' Reads CheckedIndex, so during initialization this compares against the stored index
            ' rather than the value list.
            Return defaultCheckedIndex <> Me.CheckedIndex
        End Function

#End Region ' ShouldSerializeCheckedIndex

#Region "ResetCheckedIndex"

        ''' <summary>
        ''' Resets the CheckedIndex property to its default value (-1).
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)>
        Public Sub ResetCheckedIndex()
            Me.CheckedIndex = -1
        End Sub

#End Region ' ResetCheckedIndex

#Region "DefaultSize"

        ''' <summary>
        ''' The default size of the control
        ''' </summary>
        Protected Overrides ReadOnly Property DefaultSize As Size
            Get
                ' Initial size in pixels when no Size is assigned.
                Return New Size(96, 32)
            End Get
        End Property

#End Region ' DefaultSize

#Region "UIElement"

        ''' <summary>
        ''' Gets the <see cref="UIElement"/> for the control.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property UIElement As Infragistics.Win.UIElement
            Get
                Return Me.ControlUIElement
            End Get
        End Property

#End Region ' UIElement

#Region "BeginInit"

        ''' <summary>
        ''' Signals the object that initialization is starting.
        ''' </summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            Me.inInit = True
        End Sub

#End Region ' BeginInit

#Region "EndInit"

        ''' <summary>
        ''' Signals the object that initialization is complete.
        ''' </summary>
        Public Sub EndInit() Implements ISupportInitialize.EndInit
            ' inInit is cleared before the replay so that the CheckedIndex setter, and the focus
            ' check inside it, read the live value list. A stored index equal to the default -1 is
            ' not replayed, so the list keeps whatever selection it already has.
            Me.inInit = False

            If Me.storedCheckedIndex <> defaultCheckedIndex Then
                Me.CheckedIndex = Me.storedCheckedIndex
            End If
        End Sub

#End Region ' EndInit

#Region "DataFilter"

        ''' <summary>
        ''' An object that will convert, format and parse values in the editor.
        ''' </summary>
        <DefaultValue(CType(Nothing, String))>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property DataFilter As IEditorDataFilter
            Get
                ' Reading DataFilter creates the cloned editor if it does not exist yet.
                Dim filter As IEditorDataFilter = Me.Editor.DataFilter
                Return filter
            End Get
            Set(ByVal value As IEditorDataFilter)
                ' The filter is stored on both editors: on the clone returned by Editor, which the
                ' getter reads, and on OptionSetEditor, which converts Value for this control.
                Me.Editor.DataFilter = value
                Me.OptionSetEditor.DataFilter = value
            End Set
        End Property

#End Region ' DataFilter

#Region "OnEditorAccessibleEventOccurred"

        ''' <summary>
        ''' Called when an accessibility needs to be notified.
        ''' </summary>
        ''' <param name="eventId">Accessible event id.</param>
        Protected Friend Overridable Sub OnEditorAccessibleEventOccurred(ByVal eventId As AccessibleEvents)
            ' AccessibilityNotifyClients works through the window handle. Returning early keeps a
            ' notification from forcing the handle to be created, for example while properties are
            ' set before the form is shown.
            If Not Me.IsHandleCreated Then
                Return
            End If

            Select Case eventId
                Case AccessibleEvents.Selection
                    Me.AccessibilityNotifyClients(eventId, Me.AccessibleIndexCheckedItem)
                Case AccessibleEvents.Reorder
                    Me.AccessibilityNotifyClients(eventId, 0)
                Case AccessibleEvents.ValueChange
                    Me.AccessibilityNotifyClients(eventId, Me.AccessibleIndexCheckedItem)
                Case AccessibleEvents.Focus
                    Me.AccessibilityNotifyClients(eventId, Me.AccessibleIndexFocusedItem)
            End Select
        End Sub

        ''' <summary>
        ''' Child id used for selection and value-change events. 0 is the editor child when nothing
        ''' is checked. Otherwise the value follows the editor, focused, selected child order that
        ''' GetChild and GetChildCount use, which is why it depends on whether the control has
        ''' focus.
        ''' </summary>
        Private ReadOnly Property AccessibleIndexCheckedItem As Integer
            Get
                If Me.CheckedItem Is Nothing Then
                    Return 0
                End If

                If Not Me.Focused Then
                    Return 1
                End If

                Return 2
            End Get
        End Property

        ''' <summary>
        ''' Focus events always name child 1, the focused container that GetChild returns while the
        ''' owner is focused.
        ''' </summary>
        Private ReadOnly Property AccessibleIndexFocusedItem As Integer
            Get
                Return 1
            End Get
        End Property

#End Region ' OnEditorAccessibleEventOccurred

#Region "UltraOptionSetControlAccessibleObject class"

        ''' <summary>
        ''' The accessibility object for <see cref="UltraOptionSet"/> control.
        ''' </summary>
        Protected Class UltraOptionSetControlAccessibleObject
            Inherits Control.ControlAccessibleObject

#Region "Member Vars"

            Private editor As AccessibleObject = Nothing

#End Region ' Member Vars

#Region "Constructor"

            ''' <summary>
            ''' Constructor.
            ''' </summary>
            ''' <param name="ownerControl">Control for which accessibility object is being supplied.</param>
            Public Sub New(ByVal ownerControl As UltraOptionSet)
                MyBase.New(ownerControl)
            End Sub

#End Region ' Constructor

#Region "Role"

            ''' <summary>
            ''' Gets the accessible role.
            ''' </summary>
            Public Overrides ReadOnly Property Role As AccessibleRole
                Get
                    ' An AccessibleRole set on the control takes precedence; otherwise the option
                    ' set reports itself as a list.
                    If Me.Owner.AccessibleRole <> AccessibleRole.Default Then
                        Return Me.Owner.AccessibleRole
                    End If

                    Return AccessibleRole.List
                End Get
            End Property

#End Region ' Role

#Region "GetChild"

            ''' <summary>
            ''' Returns the specified child accessible object.
            ''' </summary>
            ''' <param name="index">Index of the child accessible object.</param>
            ''' <returns>Accessible child object.</returns>
            Public Overrides Function GetChild(ByVal index As Integer) As AccessibleObject
                Dim optionSet As UltraOptionSet = DirectCast(Me.Owner, UltraOptionSet)

                If 0 = index Then
                    If Me.editor Is Nothing Then
                        ' The editor's accessible object is created once and cached, so clients
                        ' get the same object from every GetChild(0).
                        Me.editor = optionSet.OptionSetEditor.CreateAccessibilityInstance(Me, optionSet.OwnerInfo, Me.Owner)
                    End If

                    Return Me.editor
                End If

                ' After the editor come the focused container, present only while the control has
                ' focus, and then the selected container, present only while an item is checked.
                ' Remaining indices go to the base class, reduced by the positions consumed here.
                index -= 1
                If 0 = index AndAlso Me.Owner.Focused Then
                    Return Me.GetFocused()
                End If

                If Me.Owner.Focused Then index -= 1
                If 0 = index AndAlso optionSet.CheckedItem IsNot Nothing Then
                    Return Me.GetSelected()
                End If

                If optionSet.CheckedItem IsNot Nothing Then index -= 1
                Return MyBase.GetChild(index)
            End Function

#End Region ' GetChild

#Region "GetChildCount"

            ''' <summary>
            ''' Returns the numbers of child objects.
            ''' </summary>
            ''' <returns>The number of child objects.</returns>
            Public Overrides Function GetChildCount() As Integer
                ' Always at least 1 for the editor child, plus one each for the focused and
                ' selected containers, matching the checks in GetChild.
                Dim count As Integer = 1

                ' The selectedChild or focusedChild containers
                ' are added on to the count.
                '
                If Me.Owner.Focused Then
                    count += 1
                End If

                If DirectCast(Me.Owner, UltraOptionSet).CheckedItem IsNot Nothing Then
                    count += 1
                End If

                Return count
            End Function

#End Region ' GetChildCount

#Region "Value"

            ''' <summary>
            ''' Gets or sets the value of an accessible object.
            ''' </summary>
            Public Overrides Property Value As String
                Get
                    ' GetChildCount is always at least 1, so Value reads and writes go to the
                    ' editor child. The setter also stores the value on the base object.
                    If Me.GetChildCount() > 0 Then
                        Return Me.GetChild(0).Value
                    End If

                    Return MyBase.Value
                End Get
                Set(ByVal value As String)
                    If Me.GetChildCount() > 0 Then
                        Me.GetChild(0).Value = value
                    End If

                    MyBase.Value = value
                End Set
            End Property

#End Region ' Value

#Region "GetFocused"

            ' Since the editor may not be able to resolve the row and item, we'll
            ' just gather a child for the focused item and return that one. The
            ' base implementation would just look at the child elements of the option
            ' set for the focused flag.
            '
            ''' <summary>
            ''' Gets the child object with focus.
            ''' </summary>
            ''' <returns>A <see cref="System.Windows.Forms.AccessibleObject"/> representing the object that has the keyboard focus.</returns>
            Public Overrides Function GetFocused() As AccessibleObject
                ' since the focused accessible is the editor, return that child
                Return Me.GetChild(0).GetFocused()
            End Function

#End Region ' GetFocused

#Region "GetSelected"

            ''' <summary>
            ''' Gets the selected child object
            ''' </summary>
            ''' <returns>An <see cref="System.Windows.Forms.AccessibleObject"/> representing the child object that is selected.</returns>
            Public Overrides Function GetSelected() As AccessibleObject
                ' the selected accessible is resolved by the editor child
                Return Me.GetChild(0).GetSelected()
            End Function

#End Region ' GetSelected

        End Class

#End Region ' UltraOptionSetControlAccessibleObject class

    End Class

End Namespace
