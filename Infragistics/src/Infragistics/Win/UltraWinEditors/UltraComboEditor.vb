#Region "Using Statements"

Imports System
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing
Imports System.Drawing.Design
Imports System.Windows.Forms
Imports System.Security.Permissions
Imports Infragistics.Shared ' this is for the FileFilterUIEditor class

Imports Infragistics.Win

#End Region 'Using Statements


Namespace Infragistics.Win.UltraWinEditors

#Region "UltraComboEditor Class"

    <DefaultProperty("Text"), _
    Designer(GetType(UltraComboEditorDesigner), GetType(IDesigner)), _
    ToolboxBitmap(GetType(UltraComboEditor)), _
    DefaultEvent("ValueChanged")> _
    Public Class UltraComboEditor
        Inherits TextEditorControlBase
        Implements IUltraLicensedComponent, IProvidesEmbeddableEditor

#Region "Delegates"

        Public Delegate Sub ItemNotInListEventHandler(ByVal sender As Object, ByVal e As ValidationErrorEventArgs)

#End Region 'Delegates

#Region "Constants"

        ' private constants
        '
        Private Const defaultBorderStyle As UIElementBorderStyle = UIElementBorderStyle.Default
        Private Const defaultMaxLength As Integer = 32767
        Private Const defaultDropDownButtonAlignment As ButtonAlignment = ButtonAlignment.Right
        Private Const defaultDropDownListAlignment As Infragistics.Win.DropDownListAlignment = Infragistics.Win.DropDownListAlignment.Left
        Private Const defaultDropDownButtonDisplayStyle As ButtonDisplayStyle = ButtonDisplayStyle.Always
        Private Const defaultSortStyle As ValueListSortStyle = ValueListSortStyle.None
        Private Const defaultDropDownStyleConst As Infragistics.Win.DropDownStyle = Infragistics.Win.DropDownStyle.DropDown
        Private Const defaultButtonStyle As UIElementButtonStyle = UIElementButtonStyle.Default
        Private Const defaultDisplayStyle As EmbeddableElementDisplayStyle = EmbeddableElementDisplayStyle.Standard
        Private Const defaultAlwaysInEditMode As Boolean = False
        Private Const defaultNullable As Boolean = False

#End Region 'Constants

#Region "Member Variables"

        Private hasMRUListValue As Boolean
        Private maxMRUItemsValue As Integer
        Private itemAppearanceCreated As Boolean = False

        Private autoCompleteValue As Boolean = False

        ''' <summary>
        ''' -1 means no selection. Outside edit mode this index is authoritative; in edit mode the
        ''' editor's SelectedIndex is.
        ''' </summary>
        Friend cachedSelectedIndex As Integer = -1
        ''' <summary>
        ''' Set only around the index sync in OnEnter so that SelectionChanged is not raised then.
        ''' </summary>
        Private suppressSelectionChanged As Boolean = False
        ''' <summary>
        ''' Cleared at the end of the first OnAfterEnterEditMode. Until then SelectedIndex ignores
        ''' the editor.
        ''' </summary>
        Private hasNeverEnteredEditModeBefore As Boolean = True
        Private limitToListValue As Boolean = False

#End Region 'Member Variables

        <LocalizedDescription("LD_UltraComboEditor_E_ItemNotInList")> _
        Public Event ItemNotInList As ItemNotInListEventHandler

#Region "Overridden properties/methods"
#Region "OnEditorAccessibleEventOccurred"

        ''' <summary>
        ''' Called when an accessible event occurs in the editor.
        ''' </summary>
        ''' <param name="eventId">The AccessibleEvent ID</param>
        Protected Overrides Sub OnEditorAccessibleEventOccurred(ByVal eventId As AccessibleEvents)
            ' Accessibility notifications are dropped until the window handle exists.
            If Not Me.IsHandleCreated Then Exit Sub

            Select Case eventId

                Case AccessibleEvents.Selection
                    ' Selection is reported here with child id 1 instead of through the base.
                    Me.AccessibilityNotifyClients(eventId, 1)
                Case Else
                    MyBase.OnEditorAccessibleEventOccurred(eventId)
            End Select

        End Sub

#End Region

#Region "CreateEditorWithText Method"

        ''' <summary>
        ''' Creates the EditorWithText that is specific to the derived UltraControl.
        ''' </summary>
        ''' <returns></returns>
        Protected Overrides Function CreateEditorWithText() As Win.EditorWithText
            Return New Infragistics.Win.EditorWithCombo
        End Function

        Protected Overrides Function CreateEditorWithText(ByVal owner As EmbeddableEditorOwnerBase) As EditorWithText
            Return New EditorWithCombo(owner)
        End Function

#End Region 'CreateEditorWithText Method

#Region "CreateOwner Method"

        Protected Overrides Function CreateOwner() As EmbeddableEditorOwnerBase
            Return New EditorWithComboOwner(Me)
        End Function

#End Region 'CreateOwner Method

#End Region 'Overridden properties/methods

#Region "Constructor"

        Public Sub New()
            MyBase.New()

            Try
                ' A missing license file is swallowed and leaves licenseValue as Nothing. Other
                ' licensing exceptions propagate out of the constructor.
                licenseValue = TryCast(LicenseManager.Validate(GetType(UltraComboEditor), Me), Infragistics.Shared.UltraLicense)
            Catch e As System.IO.FileNotFoundException

            End Try

            SetStyle(ControlStyles.Selectable, True)


            ' Set default property values
            '
            Me.DropDownListWidth = Me.DefaultDropDownListWidth
            Me.MaxDropDownItems = Me.DefaultMaxDropDownItems
            Me.DropDownListAlignment = defaultDropDownListAlignment
            ' These defaults are written to fields directly; the editors pick them up in
            ' OnAfterEnterEditMode.
            Me.maxMRUItemsValue = Me.DefaultMaxMRUItems
            Me.hasMRUListValue = Me.DefaultHasMRUList
            Me.dropDownStyleValue = Me.DefaultDropDownStyle

            ' The main element must exist before anything dirties or invalidates child elements.
            Me.mainElement = New UltraComboEditorUIElement(Me)

            ' These handlers stay attached for the life of the control and forward editor events
            ' as this control's events.
            AddHandler Me.EditorWithCombo.SelectionChangeCommitted, Me.SelectionChangeCommittedEventHandler
            AddHandler Me.EditorWithCombo.SelectionChanged, Me.SelectionChangedEventHandler
            AddHandler Me.EditorWithCombo.BeforeDropDown, Me.BeforeDropDownEventHandler
            AddHandler Me.EditorWithCombo.AfterCloseUp, Me.AfterCloseUpEventHandler
            AddHandler Me.EditorWithCombo.AfterDropDown, Me.AfterDropDownEventHandler
        End Sub

#End Region 'Constructor

#Region "Private/Internal Properties"

#Region "EditorWithCombo (private)"

        Protected Friend ReadOnly Property EditorWithCombo() As EditorWithCombo
            Get
                ' TryCast yields Nothing if the control editor is not an EditorWithCombo;
                ' CreateEditorWithText always creates one.
                Return TryCast(Me.ControlEditor, EditorWithCombo)
            End Get
        End Property

#End Region 'EditorWithCombo (private)

#Region "EditorWithComboCopy"

        Protected Friend ReadOnly Property EditorWithComboCopy() As EditorWithCombo
            Get
                ' The provided copy is the editor handed out through IProvidesEmbeddableEditor.
                ' Setters mirror settings onto it.
                Return TryCast(Me.ProvidedEditor, EditorWithCombo)
            End Get
        End Property

#End Region 'EditorWithComboCopy

#Region "ControlUIElement"

        Protected Overrides ReadOnly Property ControlUIElement() As ControlUIElementBase
            Get
                ' CType throws if mainElement is not an UltraComboEditorUIElement; the constructor
                ' always sets one.
                Return CType(Me.mainElement, UltraComboEditorUIElement)
            End Get
        End Property

#End Region 'ControlUIElement

#Region "VerifySelectedIndex"

        Friend Sub VerifySelectedIndex(ByRef newValue As Integer)
            ' The valid range is -1 to Items.Count - 1. With 3 items, any value outside -1..2
            ' becomes -1.
            If newValue < -1 OrElse newValue > Me.Items.Count - 1 Then
                newValue = -1
            End If
        End Sub

#End Region ' VerifySelectedIndex

#Region "GetIndexFromDataValue"
        Friend Function GetIndexFromDataValue(ByVal dataValue As Object) As Integer
            Dim list As IValueList = Me.ValueList
            If list Is Nothing Then
                Return -1
            End If
            Dim index As Integer = -1
            ' Matches by data value and returns the position through the ByRef index, or -1 if
            ' none matches.
            list.GetText(dataValue, index)
            Return index
        End Function

#End Region ' GetIndexFromDataValue 

#Region "SynchronizeText"
        Friend Sub SynchronizeText()
            SynchronizeText(Nothing)
        End Sub

        Friend Sub SynchronizeText(ByVal currentValue As Object)
            Dim list As IValueList = Me.ValueList
            If list Is Nothing Then
                Return
            End If

            Dim editorValue As Object = Nothing
            If Not Me.DataFilter Is Nothing Then
                ' With a data filter, the display text comes from the selected item's value
                ' converted for display. With no selection the text starts empty.
                If Me.cachedSelectedIndex = -1 Then
                    editorValue = ""
                Else
                    editorValue = Me.EditorWithCombo.GetDataFilteredDestinationValue( _
                        list.GetValue(Me.cachedSelectedIndex), _
                        Infragistics.Win.ConversionDirection.EditorToDisplay, Me.Owner, Me)
                End If
            End If

            Dim newText As String

            ' The filtered value is used only if the filter declares it handles EditorToDisplay.
            ' Otherwise the list's own display text is used in the Else branch.
            If (Not Me.DataFilter Is Nothing AndAlso Me.EditorWithCombo.CanHandleConversionInternal( _
                ConversionDirection.EditorToDisplay) = DefaultableBoolean.[True]) Then
                ' DirectCast requires the filter to return a String or Nothing. Any other type
                ' throws InvalidCastException.
                newText = DirectCast(editorValue, String) ' convert to a string

                ' A DropDown may show text that matches no item. In that case the text is built
                ' from the value passed in, not from the list.
                If Me.DropDownStyle = DropDownStyle.DropDown Then
                    If Me.cachedSelectedIndex = -1 AndAlso Not currentValue Is Nothing Then

                        Dim handled As Boolean
                        newText = DirectCast(Me.EditorWithCombo.GetDataFilteredDestinationValue(currentValue, _
                            Infragistics.Win.ConversionDirection.EditorToDisplay, handled, Me.Owner, Me), String)

                        ' If the filter declines this value, fall back to the editor's default
                        ' value-to-text conversion.
                        If Not handled Then
                            newText = Me.EditorWithCombo.DataValueToText(currentValue, Me.Owner, Nothing)
                        End If

                    End If
                Else
                    ' A DropDownList never shows unmatched text, so an unmatched string value
                    ' clears the text.
                    If Me.cachedSelectedIndex = -1 AndAlso TypeOf currentValue Is String Then
                        newText = ""
                    End If
                End If
            Else
                ' Without a filter, use the item's display text from the list, or "" when nothing
                ' is selected.
                newText = If(Me.cachedSelectedIndex = -1, "", list.GetText(Me.cachedSelectedIndex))

                If Me.DropDownStyle = DropDownStyle.DropDown Then
                    If Me.cachedSelectedIndex = -1 AndAlso Not currentValue Is Nothing Then

                        newText = Me.EditorWithCombo.DataValueToText(currentValue, Me.Owner, Nothing)

                    End If
                Else
                    If Me.cachedSelectedIndex = -1 AndAlso TypeOf currentValue Is String Then
                        newText = ""
                    End If
                End If
            End If

            ' MyBase.SetText stores the text directly and bypasses this class's Text setter and
            ' its events.
            MyBase.SetText(newText)
        End Sub
#End Region ' SynchronizeText

#Region "SynchronizeSelectedIndex"
        Friend Sub SynchronizeSelectedIndex(ByVal newText As String)
            ' Nothing is normalised to "" so the list lookup always receives a string.
            If newText Is Nothing Then
                newText = ""
            End If

            Dim list As IValueList = Me.ValueList
            If list Is Nothing Then
                Return
            End If

            Dim newSelectedIndex As Integer = -1

            ' Matches by display text and returns the position through the ByRef index. The index
            ' stays -1 when there is no match.
            list.GetValue(newText, newSelectedIndex)

            cachedSelectedIndex = newSelectedIndex
        End Sub
#End Region ' SynchronizeSelectedIndex

#Region "SafeDirtyChildElements"
        Friend Sub SafeDirtyChildElements()
            If Not (Me.UIElement Is Nothing) Then
                Me.UIElement.DirtyChildElements(True)
            End If
        End Sub

#End Region ' SafeDirtyChildElements

#Region "HasSelectedItemDataValueChanged"
        ''' <summary>
        ''' Reports a change when the data values at the old and the current index differ. An index
        ''' of -1 or past the end counts as Nothing.
        ''' </summary>
        Friend Function HasSelectedItemDataValueChanged(ByVal lastSelectedIndex As Integer) As Boolean
            Dim lastSelectedItemDataValue As Object = Nothing
            If lastSelectedIndex <> -1 AndAlso lastSelectedIndex < Me.Items.Count Then
                lastSelectedItemDataValue = Me.Items(lastSelectedIndex).DataValue
            End If

            Dim selectedItemDataValue As Object = Nothing
            If Me.cachedSelectedIndex <> -1 AndAlso Me.cachedSelectedIndex < Me.Items.Count Then
                selectedItemDataValue = Me.Items(Me.cachedSelectedIndex).DataValue
            End If

            ' Data values are compared by reference. Two items holding the same object count as
            ' unchanged even if the index moved, and separately boxed equal numbers count as
            ' changed.
            Return lastSelectedItemDataValue IsNot selectedItemDataValue
        End Function
#End Region ' HasSelectedItemDataValueChanged

#End Region 'Private/Internal Overrides


#Region "Public Properties/Methods"

#Region "Appearance Related"

#Region "ItemAppearance"

        ''' <summary>
        ''' Determines the appearance of all the items in the dropdown list.
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), _
        LocalizedDescription("LD_UltraComboEditor_P_ItemAppearance"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property ItemAppearance() As AppearanceBase
            Get
                ' The first read subscribes to appearance changes. HasItemAppearance and
                ' ShouldSerializeItemAppearance read this property, so they subscribe too.
                If Not Me.itemAppearanceCreated Then
                    Me.itemAppearanceCreated = True

                    ' Listen for modifications of the appearance object
                    AddHandler Me.ValueList.SubObjectPropChanged, Me.SubObjectPropChangeHandler

                End If

                Return Me.ValueList.Appearance
            End Get
            Set(ByVal Value As AppearanceBase)
                ' Unsubscribe before replacing and subscribe again after, so the control follows
                ' the list's current appearance.
                If Not (Value Is Me.ValueList.Appearance) Then
                    If Me.itemAppearanceCreated Then
                        RemoveHandler Me.ValueList.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    Me.ValueList.Appearance = Value

                    AddHandler Me.ValueList.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
            End Set
        End Property


        ''' <summary>
        ''' Resets the ItemAppearance to its default state. 
        ''' </summary>
        ''' <remarks>
        ''' <p class="body"><seealso cref="ItemAppearance"/></p>
        ''' </remarks>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetItemAppearance()
            If Me.HasItemAppearance Then
                Me.ItemAppearance.Reset()
            End If
        End Sub

        ''' <summary>
        ''' Resets the Items collection to its default state
        ''' </summary>
        ''' <remarks>
        ''' <p class="body"><seealso cref="Items"/></p>
        ''' </remarks>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Overridable Sub ResetItems()
            Me.Items.Clear()
        End Sub

        ''' <summary>
        ''' Determines whether an ItemAppearance object is available.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        Browsable(False)> _
        Public ReadOnly Property HasItemAppearance() As Boolean
            Get
                ' This reads ItemAppearance, which creates the value list if needed and subscribes
                ' on first use.
                Return Not (Me.ItemAppearance Is Nothing)
            End Get
        End Property

        Protected Function ShouldSerializeItemAppearance() As Boolean
            Return Me.HasItemAppearance AndAlso Me.ItemAppearance.ShouldSerialize()
        End Function

#End Region

        ''' <summary>
        ''' Returns the resolved appearance of the item
        ''' </summary>
        ''' <param name="appearance">An AppearanceData to fill with the resolved properties</param>
        ''' <param name="requestedProps">An AppearancePropFlags used to determine
        ''' which properties to resolve</param>
        Public Sub ResolveItemAppearance( _
            ByRef appearance As AppearanceData, _
            ByRef requestedProps As AppearancePropFlags)

            ' Merge Control level
            '
            If Me.ValueList.HasAppearance Then
                ' Merge explicit settings first. Each default below fills only a property that was
                ' requested and is still unset.
                Me.ValueList.Appearance.MergeData(appearance, requestedProps)
            End If

            ' If BackColor was requested but not resolved, get the windows
            ' default for text box
            '
            If (requestedProps And AppearancePropFlags.BackColor) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
                appearance.BackColor = SystemColors.Window

                ' remove flag from mask so we won't try to resolve again
                '
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            End If

            If (requestedProps And AppearancePropFlags.BackColorDisabled) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColorDisabled) Then
                appearance.BackColorDisabled = SystemColors.Window

                ' remove flag from mask so we won't try to resolve again
                '
                requestedProps = requestedProps And Not AppearancePropFlags.BackColorDisabled
            End If

            If (requestedProps And AppearancePropFlags.ForeColor) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor) Then
                appearance.ForeColor = SystemColors.ControlText

                ' remove flag from mask so we won't try to resolve again
                '
                requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
            End If

            If (requestedProps And AppearancePropFlags.ForeColorDisabled) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColorDisabled) Then
                appearance.ForeColorDisabled = SystemColors.ControlDark

                ' remove flag from mask so we won't try to resolve again
                '
                requestedProps = requestedProps And Not AppearancePropFlags.ForeColorDisabled
            End If

            If (requestedProps And AppearancePropFlags.BorderColor) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor) Then
                appearance.BorderColor = SystemColors.WindowText

                ' remove flag from mask so we won't try to resolve again
                '
                requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
            End If

            If (requestedProps And AppearancePropFlags.TextHAlign) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextHAlign) Then
                appearance.TextHAlign = HAlign.Left

                ' remove flag from mask so we won't try to resolve again
                '
                requestedProps = requestedProps And Not AppearancePropFlags.TextHAlign
            End If

            If (requestedProps And AppearancePropFlags.TextVAlign) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextVAlign) Then
                appearance.TextVAlign = VAlign.Middle

                ' remove flag from mask so we won't try to resolve again
                '
                requestedProps = requestedProps And Not AppearancePropFlags.TextVAlign
            End If

            If (requestedProps And AppearancePropFlags.ImageHAlign) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.ImageHAlign) Then
                appearance.ImageHAlign = HAlign.Left

                ' remove flag from mask so we won't try to resolve again
                '
                requestedProps = requestedProps And Not AppearancePropFlags.ImageHAlign
            End If

            If (requestedProps And AppearancePropFlags.ImageVAlign) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.ImageVAlign) Then
                appearance.ImageVAlign = VAlign.Middle

                ' remove flag from mask so we won't try to resolve again
                '
                requestedProps = requestedProps And Not AppearancePropFlags.ImageVAlign
            End If

            ' Since the font selector (font name, font size ...) are being changed,
            ' we will need to look at the font selectors individually and then
            ' resolve them.
            '
            Me.ResolveRemainingFontSettings(appearance, requestedProps)


        End Sub

        ''' <summary>
        ''' Returns the resolved appearance of the drop-down button
        ''' </summary>
        ''' <param name="appearance">An AppearanceData to fill with the resolved properties</param>
        ''' <param name="requestedProps">An AppearancePropFlags used to determine
        ''' which properties to resolve</param>
        Public Sub ResolveButtonAppearance( _
            ByRef appearance As AppearanceData, _
            ByRef requestedProps As AppearancePropFlags)

            ' Merge the button appearance
            '
            If Me.HasButtonAppearance Then
                Me.ButtonAppearance.MergeData(appearance, requestedProps)
            End If

            ' The button defaults differ from the item defaults: control-coloured and centred
            ' instead of window-coloured and left-aligned.
            If (requestedProps And AppearancePropFlags.BackColor) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
                appearance.BackColor = SystemColors.Control
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            End If

            If (requestedProps And AppearancePropFlags.BackColorDisabled) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColorDisabled) Then
                appearance.BackColorDisabled = SystemColors.Control
                requestedProps = requestedProps And Not AppearancePropFlags.BackColorDisabled
            End If

            If (requestedProps And AppearancePropFlags.ForeColor) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor) Then
                appearance.ForeColor = SystemColors.ControlText
                requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
            End If

            If (requestedProps And AppearancePropFlags.ForeColorDisabled) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColorDisabled) Then
                appearance.ForeColorDisabled = SystemColors.ControlDark
                requestedProps = requestedProps And Not AppearancePropFlags.ForeColorDisabled
            End If

            If (requestedProps And AppearancePropFlags.BorderColor) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor) Then
                appearance.BorderColor = SystemColors.ControlDark
                requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
            End If

            If (requestedProps And AppearancePropFlags.BorderColor3DBase) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor3DBase) Then
                appearance.BorderColor3DBase = SystemColors.Control
                requestedProps = requestedProps And Not AppearancePropFlags.BorderColor3DBase
            End If

            If (requestedProps And AppearancePropFlags.TextHAlign) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextHAlign) Then
                appearance.TextHAlign = HAlign.Center
                requestedProps = requestedProps And Not AppearancePropFlags.TextHAlign
            End If

            If (requestedProps And AppearancePropFlags.TextVAlign) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextVAlign) Then
                appearance.TextVAlign = VAlign.Middle
                requestedProps = requestedProps And Not AppearancePropFlags.TextVAlign
            End If

            If (requestedProps And AppearancePropFlags.ImageHAlign) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.ImageHAlign) Then
                appearance.ImageHAlign = HAlign.Center
                requestedProps = requestedProps And Not AppearancePropFlags.ImageHAlign
            End If

            If (requestedProps And AppearancePropFlags.ImageVAlign) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.ImageVAlign) Then
                appearance.ImageVAlign = VAlign.Middle
                requestedProps = requestedProps And Not AppearancePropFlags.ImageVAlign
            End If

            Me.ResolveRemainingFontSettings(appearance, requestedProps)

        End Sub

        ''' <summary>
        ''' Resolves the appearance of the selected text. Returns true if the text is highlighted.
        ''' </summary>
        Friend Function ResolveSelectedTextAppearance( _
            ByRef appearance As AppearanceData, _
            ByRef requestedProps As AppearancePropFlags) As Boolean

            If Me.HasAppearance Then
                Me.Appearance.MergeData(appearance, requestedProps)
            End If

            ' Highlighting applies only to a focused DropDownList whose list is closed. The merged
            ' control appearance is still returned when it does not apply.
            If Not Me.Focused OrElse Me.DropDownStyle = DropDownStyle.DropDown OrElse Me.EditorWithCombo.IsDroppedDown Then
                Return False
            End If

            ' The highlight colours override any merged BackColor and ForeColor, and their flags
            ' are cleared so later resolution leaves them alone.
            appearance.BackColor = SystemColors.Highlight
            requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            appearance.ForeColor = SystemColors.HighlightText
            requestedProps = requestedProps And Not AppearancePropFlags.ForeColor

            Return True
        End Function

        ''' <summary>
        ''' Determines the appearance of the drop-down button.
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), _
        LocalizedDescription("LD_UltraComboEditor_P_ButtonAppearance"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property ButtonAppearance() As AppearanceBase
            Get
                ' The holder is created on first access and subscribed once. HasButtonAppearance
                ' is False until then.
                If Me.buttonAppearanceHolder Is Nothing Then
                    Me.buttonAppearanceHolder = New AppearanceHolder
                    AddHandler Me.buttonAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Return Me.buttonAppearanceHolder.Appearance
            End Get
            Set(ByVal Value As AppearanceBase)
                ' Assignment goes ahead when there is no holder yet, the holder has no appearance,
                ' or a different appearance is given.
                If (Me.buttonAppearanceHolder Is Nothing OrElse Not Me.buttonAppearanceHolder.HasAppearance _
                    OrElse Not Value Is Me.buttonAppearanceHolder.Appearance) Then

                    If Me.buttonAppearanceHolder Is Nothing Then
                        Me.buttonAppearanceHolder = New AppearanceHolder
                        AddHandler Me.buttonAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    Me.buttonAppearanceHolder.Appearance = Value
                    Me.mainElement.Invalidate()
                End If
            End Set
        End Property

#Region "HasButtonAppearance"

        ''' <summary>
        ''' Returns a boolean indicator as to whether a ButtonAppearance object has been allocated. 
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">Allocation of an Appearance object doesn’t happen until it is actually needed, and you can test to see if it has by checking the HasAppearance property. Once allocated, the Appearance object is never deallocated, but its properties may be reset to default values. </p>
        ''' </remarks>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        Browsable(False)> _
        Public ReadOnly Property HasButtonAppearance() As Boolean
            Get
                Return Not (Me.buttonAppearanceHolder Is Nothing)
            End Get
        End Property

#End Region 'HasButtonAppearance

#Region "ShouldSerializeButtonAppearance Method"

        ''' <summary>
        ''' Used by designers to determine whether the ButtonAppearance property should be serialized by the designer.
        ''' </summary>
        Protected Function ShouldSerializeButtonAppearance() As Boolean
            Return Me.HasButtonAppearance AndAlso Me.buttonAppearanceHolder.ShouldSerialize()
        End Function

#End Region 'ShouldSerializeButtonAppearance Method

#Region "ResetButtonAppearance"

        ''' <summary>
        ''' Resets the ButtonAppearance to its default state. 
        ''' </summary>
        ''' <remarks>
        ''' <p class="body"><seealso cref="ButtonAppearance"/></p>
        ''' </remarks>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetButtonAppearance()
            If Me.HasButtonAppearance Then
                Me.buttonAppearanceHolder.Reset()

                Me.SafeDirtyChildElements()
            End If
        End Sub

#End Region 'ResetButtonAppearance

#Region "Change Notification"

        ''' <summary>
        ''' Notification to derived control classes that a subobject has fired a PropChange notification.
        ''' </summary>
        ''' <param name="propChangeInfo">The PropChangeInfo object that describes what properties have changed, and the original source of the property change.</param>
        ''' <remarks>
        ''' <p class="body">OnSubObjectPropChanged is called by the control when a PropChange notification is received from a sub object (e.g. the Appearance property object or the ButtonAppearance property object).</p>
        ''' <p class="note"><b>Note:</b> When overriding OnSubObjectPropChanged, be sure you pass the propChangeInfo parameter to the base class.</p>
        ''' </remarks>
        ''' <seealso cref="PropChangeInfo"/>
        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChangeInfo As PropChangeInfo)
            ' Changes before the control is created are ignored; OnCreateControl sizes the control
            ' then.
            If Me.Created Then

                ' Re-size the control when the font or the image has changed
                If Not propChangeInfo.FindPropId(AppearancePropIds.FontData) Is Nothing OrElse Not propChangeInfo.FindPropId(AppearancePropIds.Image) Is Nothing Then
                    Me.AutoSizeControl()
                End If

                ' mark child elements as dirty so they will get repositioned
                Me.SafeDirtyChildElements()

                If CType(propChangeInfo.PropId, AppearancePropIds) = AppearancePropIds.FontData OrElse CType(propChangeInfo.PropId, AppearancePropIds) = AppearancePropIds.Image Then
                    Me.AutoSizeControl()
                End If

                ' Changes coming from the value list are re-raised with the id of the appearance
                ' property that triggered them.
                If propChangeInfo.Source Is Me.ValueList AndAlso Not propChangeInfo.Trigger Is Nothing AndAlso TypeOf propChangeInfo.Trigger.PropId Is AppearancePropIds Then
                    NotifyPropChange(propChangeInfo.Trigger.PropId)
                End If

                ' Reading ButtonAppearance here creates the button appearance holder if it did not
                ' exist yet.
                If propChangeInfo.Source Is Me.Appearance OrElse propChangeInfo.Source Is Me.ButtonAppearance Then
                    If TypeOf propChangeInfo.PropId Is AppearancePropIds Then
                        NotifyPropChange(propChangeInfo.PropId)
                    End If
                End If


            End If
        End Sub

#End Region 'Change Notification

#End Region 'Appearance Related

#Region "Events "

        ''' <summary>
        ''' Occurs if the user clicks on a value in the dropdown list, or when the ActiveRow is changed by pressing ENTER.
        ''' </summary>
        ''' <seealso cref="SelectionChanged"/>
        ''' <seealso cref="AfterCloseUp"/>
        <LocalizedDescription("LD_UltraComboEditor_E_SelectionChangeCommitted")> _
        Public Event SelectionChangeCommitted As EventHandler

        ''' <summary>
        ''' Occurs when the selection in a drop-down list is changed. This is different from SelectionChangeCommitted which occurs only if the selection committed by the user (using the enter key or clicking on an item in the drop-down).
        ''' </summary>
        ''' <seealso cref='BeforeDropDown'/>
        ''' <seealso cref='AfterDropDown'/>
        ''' <seealso cref='AfterCloseUp'/>
        ''' <seealso cref="SelectionChangeCommitted"/>
        <LocalizedDescription("LD_UltraComboEditor_E_SelectionChanged")> _
        Public Event SelectionChanged As EventHandler

        ''' <summary>
        ''' Occurs just before the drop-down list for an editor is displayed.
        ''' </summary>
        ''' <seealso cref="AfterDropDown"/>
        ''' <seealso cref="AfterCloseUp"/>
        ''' <seealso cref="SelectionChanged"/>
        <LocalizedDescription("LD_UltraComboEditor_E_BeforeDropDown")> _
        Public Event BeforeDropDown As CancelEventHandler

        ''' <summary>
        ''' Occurs just after the drop-down list for an editor is displayed.
        ''' </summary>
        ''' <seealso cref="BeforeDropDown"/>
        ''' <seealso cref="AfterCloseUp"/>
        <LocalizedDescription("LD_UltraComboEditor_E_AfterDropDown")> _
        Public Event AfterDropDown As EventHandler

        ''' <summary>
        ''' Occurs just after the drop-down list for an editor has closed.
        ''' </summary>
        ''' <seealso cref="BeforeDropDown"/>
        ''' <seealso cref="AfterDropDown"/>
        <LocalizedDescription("LD_UltraComboEditor_E_AfterCloseUp")> _
        Public Event AfterCloseUp As EventHandler

#End Region 'Events

#Region "Override methods/Properties"

#Region "DefaultSize"

        <Browsable(False)> _
        Protected Overrides ReadOnly Property DefaultSize() As Size
            Get
                Return New Size(EditorWithTextDropDownControlBase.defaultDropDownBasedControlWidth, EditorWithTextDropDownControlBase.defaultDropDownBasedControlHeight)
            End Get
        End Property

#End Region 'DefaultSize

#Region "OnCreateControl"

        ''' <summary>
        ''' Called during control initialization.
        ''' </summary>
        ''' <remarks>
        ''' <p class="note"><b>Note:</b> When overriding OnCreateControl, be sure you call the base class's OnCreateControl method. The base class’s implementation of OnCreateControl precedes the derived classes implementation so that the control is initialized appropriately when derived code executes.</p>
        ''' </remarks>
        Protected Overrides Sub OnCreateControl()
            ' Hook up property change handler
            '
            AddHandler Me.PropertyChanged, Me.PropertyChangedHandler

            ' Size is fixed before base creation runs.
            Me.AutoSizeControl()
            MyBase.OnCreateControl()

            ' Initialize the value list
            ' Pass in a pointer to our control ( needed for the mru )
            CType(Me.ValueList, IValueList).Activate(Me.EditorWithCombo)

            ' Subscribed here and unsubscribed in Dispose. The value list stays in step with the
            ' selection through ValueList_ListChanged.
            AddHandler Me.ValueList.ListChanged, AddressOf Me.ValueList_ListChanged

        End Sub

#End Region 'OnCreateControl

#Region "Dispose"

        ''' <summary>
        ''' Disposes of the control
        ''' </summary>
        ''' <param name="disposing"></param>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)

            ' The field is tested directly so disposal does not create a value list just to unhook
            ' it. The handler is removed before the list is disposed.
            If Not Me.valueListValue Is Nothing AndAlso Not Me.ValueList.Disposed Then
                RemoveHandler Me.ValueList.ListChanged, AddressOf Me.ValueList_ListChanged
            End If

            ' The list is disposed whether or not disposing is True.
            If Me.valueListValue IsNot Nothing Then
                valueListValue.Dispose()
                valueListValue = Nothing
            End If

            MyBase.Dispose(disposing)

        End Sub

#End Region 'Dispose

#Region "IsInputKey"

        Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
            If Me.DropDownStyle = DropDownStyle.DropDown Then
                ' In DropDown style Tab and Shift+Tab count as input keys, so they arrive as key
                ' events and OnEditorKeyDown can move focus itself.
                If keyData = Keys.Tab OrElse keyData = (Keys.Tab Or Keys.Shift) Then
                    Return True
                End If
            End If

            Return Me.EditorWithCombo.IsInputKey(keyData)

        End Function

#End Region 'IsInputKey Method

#Region "OnGotFocus"
        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            MyBase.OnGotFocus(e)

            ' This flag is set while the control focuses itself, so that focusing does not start
            ' edit mode again.
            If Me.dontEnterEditModeOnFocus Then Exit Sub

            ' If we aren't in edit mode already, enter it
            If Not Me.EditorWithCombo.IsInEditMode Then
                ' Edit mode is entered only once the editor element exists in the element tree.
                ' Before then focus arrives without edit mode.
                Dim editorWithComboUIElement As EditorWithComboUIElement = _
                    TryCast(Me.UIElement.GetDescendant(GetType(EditorWithComboUIElement)), EditorWithComboUIElement)

                If Not editorWithComboUIElement Is Nothing Then
                    Me.EditorWithCombo.EnterEditMode(editorWithComboUIElement)
                End If
            End If

            ' Pass the focus on to the editor
            If Me.EditorWithCombo.IsInEditMode AndAlso Me.EditorWithCombo.CanFocus Then
                ' If the editor cannot take focus, edit mode is left again rather than kept
                ' without focus.
                If Not Me.EditorWithCombo.Focus() Then
                    Me.EditorWithCombo.ExitEditMode(True, True)
                End If
            End If
        End Sub
#End Region ' OnGotFocus

#Region "OnKeyDown"

        ''' <summary>
        ''' Called when a key has been pressed.
        ''' </summary>
        ''' <param name="e"></param>
        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)

            ' do base processing
            '
            MyBase.OnKeyDown(e)

            ' If the event was handled by the base object then exit
            ' 
            If e.Handled Then
                Return
            End If

            ' In DropDownList style, keys the control accepts as input are passed to the owner's
            ' RaiseKeyDown.
            If Me.DropDownStyle = DropDownStyle.DropDownList Then
                If Me.IsInputKey(e.KeyData) Then
                    Me.Owner.RaiseKeyDown(e)
                End If
                Return
            End If

        End Sub

#End Region 'OnKeyDown

#Region "OnKeyPress"
        Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
            ' do base processing
            '
            MyBase.OnKeyPress(e)

            ' If the event was handled by the base object then exit
            ' 
            If e.Handled Then
                Return
            End If

            ' In DropDownList style every unhandled key press is passed to the owner's
            ' RaiseKeyPress.
            If Me.DropDownStyle = DropDownStyle.DropDownList Then
                Me.Owner.RaiseKeyPress(e)
                Return
            End If
        End Sub

#End Region 'OnKeyPress

#Region "OnEnter"

        Protected Overrides Sub OnEnter(ByVal e As EventArgs)
            Try
                ' Pushing the cached index into the ValueList raises the editor's
                ' SelectionChanged, which must not reach users on entry. Finally clears the flag
                ' even if the setter throws.
                Me.suppressSelectionChanged = True
                Me.ValueList.SelectedIndex = Me.cachedSelectedIndex
            Finally
                Me.suppressSelectionChanged = False
            End Try

            Dim validValue As Object = Nothing
            ' Remember the value of matching text so ItemNotInList can report it later.
            If Me.IsItemInList(Me.Text, validValue) Then
                Me.lastValidValue = validValue
            End If

            MyBase.OnEnter(e)

            ' A DropDownList repaints its elements on entry.
            If Not Me.EditorWithCombo.ElementBeingEdited Is Nothing AndAlso Me.EditorWithCombo.DropDownStyle = DropDownStyle.DropDownList Then
                Me.EditorWithCombo.ElementBeingEdited.DirtyChildElements()
            End If
        End Sub

#End Region 'OnEnter

#Region "CreateAccessibilityInstance"

        Protected Overrides Function CreateAccessibilityInstance() As AccessibleObject
            Return New UltraComboEditorAccessibleObject(Me)
        End Function

#End Region 'CreateAccessibilityInstance

#End Region 'Override methods/Properties

#Region "FindString Methods"

        Public Overridable Function FindString(ByVal s As String) As Integer
            Return Me.ValueList.FindString(s)
        End Function

        Public Overridable Function FindString(ByVal s As String, ByVal startIndex As Integer) As Integer
            Return Me.ValueList.FindString(s, startIndex)
        End Function

        Public Overridable Function FindStringExact(ByVal s As String) As Integer
            Return Me.ValueList.FindStringExact(s)
        End Function

        Public Overridable Function FindStringExact(ByVal s As String, ByVal startIndex As Integer) As Integer
            Return Me.ValueList.FindStringExact(s, startIndex)
        End Function

#End Region 'FindString Methods

#Region "GetItemHeight Method"

        Public Function GetItemHeight(ByVal index As Integer) As Integer
            Return Me.ValueList.GetItemHeight(index)
        End Function

#End Region  'GetItemHeight Method

#Region "GetItemText Method"

        Public Function GetItemText(ByVal item As Object) As String
            Return Me.ValueList.GetItemText(item)
        End Function

#End Region  'GetItemText Method

#Region "Public Method Reset"

#Region "ResetMRUList Method"

        Public Sub ResetMRUList()
            ' Only the field is cleared. The editor keeps its list until the next entry into edit
            ' mode copies this one over.
            Me.mruListValue = Nothing
        End Sub

#End Region 'ResetMRUList Method

#End Region 'Public Method Reset

#Region "DropDown Method"
        ''' <summary>
        ''' Opens the drop-down list.
        ''' </summary>
        ''' <returns>Returns true if the drop down is opened.</returns>
        Public Function DropDown() As Boolean
            ' let the control know it has focus
            '
            Me.Focus()

            ' If the control isn't in edit mode then return false
            '
            If Not Me.EditorWithCombo.IsInEditMode Then
                Return False
            End If

            ' call the editor's drop down method
            '
            Return Me.EditorWithCombo.DropDown()
        End Function

#End Region 'DropDown Method

#Region "CloseUp Method"

        Public Sub CloseUp()
            ' If the control isn't in edit mode then exit
            '
            If Not Me.EditorWithCombo.IsInEditMode Then
                Return
            End If

            ' Ask the combo to CloseUp
            '
            Me.EditorWithCombo.CloseUp()
        End Sub

#End Region 'CloseUp Method

#Region "RefreshList Method"
        ''' <summary>
        ''' Resynchronize the items in the valuelist with the items in the list.
        ''' </summary>
        Public Overridable Sub RefreshList()
            Me.ValueList.ReSyncContents()
        End Sub

#End Region 'RefreshList Method

#Region "IsItemInList() Method"

        ''' <summary>
        ''' Verifies that the Text is in the ValueList.Items collection.
        ''' </summary>
        ''' <returns></returns>
        Public Function IsItemInList() As Boolean
            Return Me.IsItemInList(Me.Text)
        End Function

#End Region 'IsItemInList() Method

#Region "IsItemInList(string displayText) Method"

        ''' <summary>
        ''' Verifies if an item with the specified displayText is in the ValueList.Items collection.
        ''' </summary>
        ''' <returns></returns>
        Public Function IsItemInList(ByVal displayText As String) As Boolean
            Dim selectedIndex As Integer = -1
            ' Matching is by display text; an index of -1 means no item matched.
            CType(Me.ValueList, IValueList).GetValue(displayText, selectedIndex)

            If selectedIndex = -1 Then
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Verifies if an item with the specified displayText is in the ValueList.Items collection.
        ''' </summary>
        ''' <returns></returns>
        Friend Function IsItemInList(ByVal displayText As String, ByRef val As Object) As Boolean
            Dim selectedIndex As Integer = -1
            ' Returns the matched item's value through val, even when the result is False.
            val = CType(Me.ValueList, IValueList).GetValue(displayText, selectedIndex)

            If selectedIndex = -1 Then
                Return False
            Else
                Return True
            End If
        End Function

#End Region 'IsItemInList(string displayText) Method

#End Region 'Public Methods

#Region "Properties"

#Region "Items Property"

        <LocalizedCategory("LC_Data"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
        LocalizedDescription("LD_UltraComboEditor_P_Items")> _
        Public Overridable ReadOnly Property Items() As ValueListItemsCollection
            Get
                Return Me.ValueList.ValueListItems
            End Get
        End Property

#End Region 'Items Property

#Region "LimitToList Property"

        <DefaultValue(False), _
        LocalizedDescription("LD_UltraComboEditor_P_LimitToList"), _
        LocalizedCategory("LC_Behavior")> _
        Public Property LimitToList() As Boolean
            Get
                Return Me.limitToListValue
            End Get
            Set(ByVal Value As Boolean)
                If Value <> Me.limitToListValue Then
                    Me.limitToListValue = Value
                    NotifyPropChange(PropertyID.LimitToList)
                End If
            End Set
        End Property

#End Region 'LimitToList Property

#Region "MaxDropDownItems Property"

        <LocalizedDescription("LD_UltraComboEditor_P_MaxDropDownItems"), _
        LocalizedCategory("LC_Appearance")> _
        Public Property MaxDropDownItems() As Integer
            Get
                Return Me.ValueList.MaxDropDownItems
            End Get
            Set(ByVal Value As Integer)
                If Me.ValueList.MaxDropDownItems <> Value Then
                    ' The accepted range is 1 to 100, so 0 and 101 both throw. Setting the current
                    ' value again is never checked.
                    If Value < 1 OrElse Value > 100 Then
                        Throw New ArgumentOutOfRangeException(SR.GetString("LE_V2_Exception_14"), Value, SR.GetString("LE_V2_Exception_15"))
                    End If
                    Me.ValueList.MaxDropDownItems = Value
                    NotifyPropChange(PropertyID.MaxDropDownItems)
                End If
            End Set
        End Property

#End Region 'MaxDropDownItems Property

#Region "DropDownButtonDisplayStyle Property"

        <LocalizedCategory("LC_Appearance"), _
        LocalizedDescription("LD_UltraComboEditor_P_ButtonDisplayStyle")> _
        Public Property DropDownButtonDisplayStyle() As ButtonDisplayStyle
            Get
                Return Me.dropDownButtonDisplayStyleValue
            End Get
            Set(ByVal Value As ButtonDisplayStyle)
                ' The control's editor and the provided copy are kept equal. The control's own
                ' field is tracked separately for serialisation.
                If Value <> Me.EditorWithCombo.ButtonDisplayStyle Then
                    Me.EditorWithCombo.ButtonDisplayStyle = Value
                    Me.EditorWithComboCopy.ButtonDisplayStyle = Value
                End If

                If Me.dropDownButtonDisplayStyleValue <> Value Then
                    Me.dropDownButtonDisplayStyleValue = Value
                    Me.SafeDirtyChildElements()
                    NotifyPropChange(PropertyID.DropDownButtonDisplayStyle)
                End If
            End Set
        End Property

#End Region 'DropDownButtonDisplayStyle Property

#Region "ButtonStyle Property"

        <LocalizedCategory("LC_Appearance"), _
        LocalizedDescription("LD_UltraComboEditor_P_ButtonStyle")> _
        Public Property ButtonStyle() As UIElementButtonStyle
            Get
                Return Me.buttonStyleValue
            End Get
            Set(ByVal Value As UIElementButtonStyle)
                If Me.buttonStyleValue <> Value Then
                    Me.buttonStyleValue = Value
                    Me.SafeDirtyChildElements()
                    NotifyPropChange(PropertyID.ButtonStyle)
                End If
            End Set
        End Property

#End Region 'ButtonStyle Property

#Region "DropDownButtonAlignment Property"

        <LocalizedCategory("LC_Appearance"), _
        LocalizedDescription("LD_UltraComboEditor_P_ButtonAlignment")> _
        Public Property DropDownButtonAlignment() As ButtonAlignment
            Get
                Return Me.dropDownButtonAlignmentValue
            End Get
            Set(ByVal Value As ButtonAlignment)
                If Value <> Me.EditorWithCombo.ButtonAlignment Then
                    Me.EditorWithCombo.ButtonAlignment = Value
                    Me.EditorWithComboCopy.ButtonAlignment = Value
                End If

                If Me.dropDownButtonAlignmentValue <> Value Then
                    Me.dropDownButtonAlignmentValue = Value
                    Me.SafeDirtyChildElements()
                    NotifyPropChange(PropertyID.DropDownButtonAlignment)
                End If
            End Set
        End Property

#End Region 'DropDownButtonAlignment Property

#Region "DropDownListAlignment Property"

        <LocalizedDescription("LD_UltraComboEditor_P_DropDownListAlignment"), _
        LocalizedCategory("LC_Appearance")> _
        Public Property DropDownListAlignment() As DropDownListAlignment
            Get
                Return Me.ValueList.DropDownListAlignment
            End Get
            Set(ByVal Value As DropDownListAlignment)
                If Me.ValueList.DropDownListAlignment <> Value Then
                    Me.ValueList.DropDownListAlignment = Value

                    If Me.EditorWithCombo.IsDroppedDown Then
                        Me.EditorWithCombo.CloseUp()
                    End If

                    NotifyPropChange(PropertyID.DropDownListAlignment)
                End If
            End Set
        End Property

#End Region 'DropDownListAlignment Property

#Region "DropDownListWidth Property"

        <LocalizedCategory("LC_Behavior"), _
        LocalizedDescription("LD_UltraComboEditor_P_DropDownListWidth")> _
        Public Property DropDownListWidth() As Integer
            Get
                Return Me.ValueList.DropDownListWidth
            End Get
            Set(ByVal Value As Integer)
                If Me.ValueList.DropDownListWidth <> Value Then
                    ' -1 is the lowest accepted width; -2 throws.
                    If Value < -1 Then
                        Throw New ArgumentException(SR.GetString("LE_V2_Exception_2"))
                    End If

                    Me.ValueList.DropDownListWidth = Value

                    ' Any open list is closed after the width changes.
                    If Me.EditorWithCombo.IsDroppedDown Then
                        Me.EditorWithCombo.CloseUp()
                    End If

                    NotifyPropChange(PropertyID.DropDownListWidth)
                End If
            End Set
        End Property

#End Region 'DropDownListWidth Property

#Region "SortStyle Property"

        <LocalizedDescription("LD_UltraComboEditor_P_SortStyle"), _
        LocalizedCategory("LC_Behavior")> _
        Public Overridable Property SortStyle() As ValueListSortStyle
            Get
                Return Me.ValueList.SortStyle
            End Get
            Set(ByVal Value As ValueListSortStyle)
                If Me.ValueList.SortStyle <> Value Then
                    ' Close any open list before items are reordered.
                    If Me.EditorWithCombo.IsDroppedDown Then
                        Me.EditorWithCombo.CloseUp()
                    End If

                    Me.ValueList.SortStyle = Value

                    ' Indices refer to positions, so after re-sorting outside edit mode the cached
                    ' index could name a different item. It is cleared instead.
                    If Not Me.IsInEditMode AndAlso Me.SelectedIndex > -1 Then
                        Me.SelectedIndex = -1
                    End If

                    NotifyPropChange(PropertyID.SortStyle)
                End If
            End Set
        End Property

#End Region 'SortStyle Property

#Region "DropDownStyle Property"

        <LocalizedDescription("LD_UltraComboEditor_P_DropDownStyle"), _
        LocalizedCategory("LC_Behavior")> _
        Public Overridable Property DropDownStyle() As DropDownStyle
            Get
                Return Me.dropDownStyleValue
            End Get
            Set(ByVal Value As DropDownStyle)
                If Me.dropDownStyleValue <> Value Then
                    Me.dropDownStyleValue = Value
                    Me.SafeDirtyChildElements()
                    NotifyPropChange(PropertyID.DropDownStyle)
                End If
            End Set
        End Property

#End Region 'DropDownStyle Property

#Region "HasMRUList Property"

        <LocalizedCategory("LC_Behavior"), _
        LocalizedDescription("LD_UltraComboEditor_P_HasMRUList")> _
        Public Overridable Property HasMRUList() As Boolean
            Get
                Return Me.hasMRUListValue
            End Get
            Set(ByVal Value As Boolean)
                If Value <> Me.EditorWithCombo.HasMRUList Then
                    Me.EditorWithCombo.HasMRUList = Value
                    Me.EditorWithComboCopy.HasMRUList = Value
                End If

                If Me.hasMRUListValue <> Value Then
                    Me.hasMRUListValue = Value
                    NotifyPropChange(PropertyID.HasMRUList)
                End If
            End Set
        End Property

#End Region 'HasMRUList Property

#Region "MRUList Property"

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
        Editor(GetType(MRUListUIEditor), GetType(UITypeEditor)), _
        TypeConverter(GetType(MRUListTypeConverter)), _
        LocalizedDescription("LD_UltraComboEditor_P_MRUList"), _
        LocalizedCategory("LC_Data")> _
        Public Overridable Property MRUList() As Object()
            Get
                Return Me.mruListValue
            End Get
            Set(ByVal Value As Object())
                ' This compares with the editor's list, not the field. The editor receives the new
                ' list on the next entry into edit mode.
                If Me.EditorWithCombo.MRUList IsNot Value Then
                    Me.mruListValue = Value
                    NotifyPropChange(PropertyID.MRUList)
                End If
            End Set
        End Property

#End Region 'MRUList Property

#Region "MaxMRUItems Property"

        <LocalizedCategory("LC_Behavior"), _
        LocalizedDescription("LD_UltraComboEditor_P_MaxMRUItems")> _
        Public Overridable Property MaxMRUItems() As Integer
            Get
                Return Me.maxMRUItemsValue
            End Get
            Set(ByVal Value As Integer)
                ' No range check is made here; the editors receive the value as given.
                If Value <> Me.EditorWithCombo.MaxMRUItems Then
                    Me.EditorWithCombo.MaxMRUItems = Value
                    Me.EditorWithComboCopy.MaxMRUItems = Value
                End If

                If Me.maxMRUItemsValue <> Value Then
                    Me.maxMRUItemsValue = Value
                    NotifyPropChange(PropertyID.MaxMRUItems)
                End If
            End Set
        End Property

#End Region 'MaxMRUItems Property

#Region "UIElement Property"

        <Browsable(False)> _
        Public ReadOnly Property UIElement() As UltraComboEditorUIElement
            Get
                Return TryCast(Me.mainElement, UltraComboEditorUIElement)
            End Get
        End Property

#End Region 'UIElement Property

#Region "ValueList Property"

        Protected Friend Overridable ReadOnly Property ValueList() As ValueList
            Get
                ' Created lazily. Every read also re-links the MRU provider to the editor and
                ' re-initialises appearances, so the list always refers to the current editor.
                If Me.valueListValue Is Nothing Then
                    Me.valueListValue = New ValueList()
                End If

                Me.valueListValue.MRUListProvider = Me.EditorWithCombo
                Me.valueListValue.InitAppearances(Me.Appearances)

                Return Me.valueListValue
            End Get
        End Property

#End Region 'ValueList Property

#Region "AutoComplete Property"

        <LocalizedCategory("LC_Behavior"), _
        LocalizedDescription("LD_UltraComboEditor_P_AutoComplete")> _
        Public Property AutoComplete() As Boolean
            Get
                Return Me.autoCompleteValue
            End Get
            Set(ByVal Value As Boolean)
                If Value <> Me.autoCompleteValue Then
                    Me.autoCompleteValue = Value
                    NotifyPropChange(PropertyID.AutoComplete)
                End If
            End Set
        End Property

#End Region 'AutoComplete Property

#Region "IProvidesEmbeddableEditor.Editor"

        Private ReadOnly Property IProvidesEmbeddableEditor_Editor() As EmbeddableEditorBase Implements IProvidesEmbeddableEditor.Editor
            Get
                Dim provider As IProvidesEmbeddableEditor = Me
                ' provider is Me and never Nothing, so ProvidedEditor is always returned.
                If provider IsNot Nothing Then
                    Return Me.ProvidedEditor
                End If
                Return Nothing
            End Get
        End Property

#End Region 'IProvidesEmbeddableEditor.Editor

#Region "Text Property"

        <Bindable(True), LocalizedCategory("LC_Data"), LocalizedDescription("LD_UltraComboEditor_P_Text")> _
        Public Overrides Property Text() As String
            Get
                Dim s As String

                ' When the editor is in edit mode, return the text being edited.
                If Not Me.EditorWithCombo.IsInEditMode Then
                    ' Return String.Empty instead of null from the Text property.
                    s = Me.GetText()

                    If s Is Nothing Then
                        s = String.Empty
                    End If

                    Return s

                Else
                    Return Me.EditorWithCombo.CurrentEditText

                End If
            End Get
            Set(ByVal Value As String)
                Dim modified As Boolean = False
                ' Capture the index before anything changes, so the Finally block can tell whether
                ' SelectionChanged is due.
                Dim lastSelectedIndex As Integer = Me.cachedSelectedIndex

                Try
                    ' Compare against the stored text rather than the Text property. In edit mode
                    ' the Text property returns the live edit text.
                    If String.Equals(Value, MyBase.GetText()) Then
                        ' Leaving here with modified still False means the Finally block raises
                        ' nothing.
                        Return
                    End If

                    modified = True

                    Dim newValue As Object = _
                        Me.EditorWithCombo.GetDataFilteredDestinationValue(Value, _
                        Infragistics.Win.ConversionDirection.DisplayToEditor, Me.Owner, Me)

                    ' In edit mode modified is already True, so the Finally block still sets
                    ' Modified and calls NotifyPropChange. ValueChanged and TextChanged are
                    ' skipped there because the editor is in edit mode.
                    If Me.EditorWithCombo.IsInEditMode Then
                        Me.EditorWithCombo.SetEditorValueInternal(newValue)
                        Return
                    End If

                    If Not newValue Is Nothing Then
                        Me.SynchronizeSelectedIndex(newValue.ToString())
                    Else
                        Me.SynchronizeSelectedIndex(Nothing)
                    End If

                    ' A DropDownList cannot show text that matches no item, so the stored text is
                    ' cleared. The Finally block still runs and raises ValueChanged and
                    ' TextChanged for the change.
                    If Me.DropDownStyle = DropDownStyle.DropDownList AndAlso Me.cachedSelectedIndex = -1 Then
                        MyBase.SetText("")
                        Return
                    Else
                        MyBase.SetText(Value)
                    End If

                Finally
                    ' This block runs on every exit path after modified was set, including the
                    ' early Returns inside the Try.
                    If modified Then
                        Me.Modified = True
                        If Not Me.EditorWithCombo.IsInEditMode Then
                            Me.FireValueChanged(EventArgs.Empty)

                            ' We need to fire the TextChanged event also.
                            '
                            MyBase.OnTextChanged(EventArgs.Empty)

                            If lastSelectedIndex <> Me.cachedSelectedIndex Then
                                Me.FireSelectionChanged(EventArgs.Empty)
                            End If

                        End If
                        ' Notify the property has changed
                        '
                        NotifyPropChange(PropertyID.Text)
                        Me.SafeDirtyChildElements()
                    End If
                End Try
            End Set
        End Property

#End Region 'Text

#Region "Value Property"

        <Bindable(True), LocalizedCategory("LC_Data"), LocalizedDescription("LD_UltraComboEditor_P_Value"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public Overrides Property Value() As Object
            Get

                Dim currentText As String = Nothing

                ' While edit mode is still being entered, the editor's text is not yet
                ' authoritative, so the stored text is used.
                If Me.EditorWithCombo.IsInEditMode AndAlso Not Me.EditorWithCombo.IsEnteringEditMode Then
                    currentText = Me.EditorWithCombo.CurrentEditText
                Else
                    currentText = MyBase.GetText
                End If

                ' Return null for value when there is no text
                '
                If Me.Nullable Then

                    ' Only a Nullable control maps "no selection and no text" to Nothing.
                    ' Otherwise the lookups below run.
                    If Me.cachedSelectedIndex = -1 Then
                        If currentText Is Nothing OrElse currentText.Length = 0 Then
                            Return Nothing
                        End If
                    End If
                End If

                If Me.EditorWithCombo.IsInEditMode AndAlso Not Me.EditorWithCombo.IsEnteringEditMode Then
                    ' An edit that does not currently validate reports Nothing instead of a
                    ' half-typed value.
                    If Me.EditorWithCombo.IsValid Then
                        Return Me.EditorWithCombo.Value
                    Else
                        Return Nothing
                    End If
                End If

                Dim editorValue As Object
                If Me.cachedSelectedIndex = -1 Then
                    ' A DropDownList with no selected item has no value, whatever text is stored.
                    If Me.DropDownStyle = DropDownStyle.DropDownList Then
                        Return Nothing
                    End If

                    Dim valueToConvert As String = MyBase.GetText()
                    ' In design mode, or when no text is stored, the raw text is returned without
                    ' any list lookup. A non-Nullable control turns a Nothing text into
                    ' String.Empty.
                    If Me.DesignMode OrElse valueToConvert Is Nothing Then
                        If Not Me.Nullable AndAlso valueToConvert Is Nothing Then
                            Return String.Empty
                        End If
                        Return valueToConvert
                    End If

                    ' Look up the item that matches the current text.
                    '
                    Dim v As IValueList = Me.ValueList
                    If Not v Is Nothing Then
                        Dim index As Integer = -1
                        Dim handled As Boolean
                        Dim filteredValue As Object = Me.EditorWithCombo.GetDataFilteredDestinationValue( _
                            valueToConvert, Infragistics.Win.ConversionDirection.DisplayToEditor, _
                            handled, Me.Owner, Me)
                        ' The index is looked up only when the data filter handled the conversion.
                        ' Otherwise index stays -1 and the raw text is returned as the value.
                        If handled Then
                            v.GetText(filteredValue, index)
                        End If

                        If index = -1 Then
                            Return valueToConvert
                        End If
                        ' Reading Value can change the cached selection. A DropDown whose typed
                        ' text matches an item becomes selected on this read.
                        Me.cachedSelectedIndex = index
                    Else
                        Return valueToConvert
                    End If
                End If


                Dim handled2 As Boolean
                Dim originalText2 As String = Nothing
                ' The selected item's DataValue is converted to the owner side. With no selected
                ' item, Nothing is passed through the same conversion.
                editorValue = Me.EditorWithCombo.GetDataFilteredDestinationValue( _
                        If(Me.SelectedItem Is Nothing, Nothing, Me.SelectedItem.DataValue), _
                        Infragistics.Win.ConversionDirection.EditorToOwner, handled2, _
                        Me.Owner, Me, originalText2, False, False)
                Return editorValue
            End Get

            Set(ByVal Value As Object)

                ' The check compares references, not values. A distinct but equal object, such as
                ' a separately built string with the same characters, does not stop here and runs
                ' the full update below.
                If Value Is Me.Value Then
                    Return
                End If

                Dim lastText As String = MyBase.GetText
                Dim lastSelectedIndex As Integer = Me.cachedSelectedIndex
                ' Clearing a value that is already clear does nothing. If Nothing or DBNull
                ' arrives while no item is selected and the stored text is empty, the method
                ' returns before any event or notification.
                If (Value Is Nothing OrElse Value Is DBNull.Value) Then
                    If lastSelectedIndex = -1 Then
                        If lastText Is Nothing OrElse lastText.Length = 0 Then
                            Return
                        End If
                    End If
                End If

                ' In edit mode the editor owns the value, so it is handed over unchanged. No
                ' ValueChanged, TextChanged or SelectionChanged is raised from this setter in that
                ' case.
                If Me.EditorWithCombo.IsInEditMode Then
                    Me.EditorWithCombo.Value = Value
                    Return
                End If

                ' The data filter conversion must come first. Both the index lookup and
                ' SynchronizeText expect the editor-side value, not the owner-side one.
                Value = Me.EditorWithCombo.GetDataFilteredDestinationValue(Value, _
                    Infragistics.Win.ConversionDirection.OwnerToEditor, Me.Owner, Me)

                Me.cachedSelectedIndex = Me.GetIndexFromDataValue(Value)
                Me.SynchronizeText(Value)

                Me.SafeDirtyChildElements()

                Me.FireValueChanged(EventArgs.Empty)

                ' TextChanged is raised only when the stored text really differs. ValueChanged
                ' above is raised on every call that gets this far.
                If MyBase.GetText() <> lastText Then
                    MyBase.OnTextChanged(EventArgs.Empty)
                End If

                If lastSelectedIndex <> Me.cachedSelectedIndex Then
                    Me.FireSelectionChanged(EventArgs.Empty)
                End If

                ' Notify the property has changed
                '
                NotifyPropChange(PropertyID.Value)

            End Set
        End Property

#End Region 'Value

#Region "SelectedItem Property"

        ''' <summary>
        ''' Specifies the selected item in the drop-down.
        ''' </summary>
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property SelectedItem() As ValueListItem
            Get
                ' If we are in edit mode then sync up the selected item based on the editor
                '
                If Me.EditorWithCombo.IsInEditMode AndAlso Not Me.EditorWithCombo.IsEnteringEditMode Then
                    Dim editorIndex As Integer = Me.EditorWithCombo.SelectedIndex

                    If editorIndex <> -1 Then
                        Return Me.Items(editorIndex)
                    End If
                    Return Nothing
                End If

                ' cachedSelectedIndex is a field, so it is passed by reference. A stale index left
                ' after items were removed is reset to -1 here.
                Me.VerifySelectedIndex(Me.cachedSelectedIndex)

                If Me.cachedSelectedIndex = -1 Then
                    Return Nothing
                End If

                Return Me.Items(Me.cachedSelectedIndex)
            End Get
            Set(ByVal Value As ValueListItem)
                Dim lastSelectedIndex As Integer = Me.cachedSelectedIndex
                Dim lastText As String = MyBase.GetText
                Dim itemIndex As Integer = If((Value Is Nothing), -1, Me.Items.IndexOf(Value))

                ' The item's index is computed up front because this edit-mode path only has the
                ' index to give the editor.
                If Me.EditorWithCombo.IsInEditMode AndAlso Not Me.EditorWithCombo.IsEnteringEditMode Then
                    Me.EditorWithCombo.SelectedIndex = itemIndex
                    Return
                End If

                ' Setting Nothing when nothing is selected returns without dirtying or notifying.
                If Value Is Nothing Then
                    If Me.cachedSelectedIndex <> -1 Then
                        Me.cachedSelectedIndex = -1
                    Else
                        Return
                    End If
                Else
                    Me.cachedSelectedIndex = Me.Items.IndexOf(Value)

                End If

                Me.SynchronizeText()

                ' ValueChanged and SelectionChanged are both tied to an index change. TextChanged
                ' additionally needs the resulting text to differ.
                If lastSelectedIndex <> Me.cachedSelectedIndex Then
                    Me.FireValueChanged(EventArgs.Empty)
                    Me.FireSelectionChanged(EventArgs.Empty)

                    If Not String.Equals(lastText, MyBase.GetText()) Then
                        MyBase.OnTextChanged(EventArgs.Empty)
                    End If

                End If

                ' Force the elements to match the new selected item
                '
                Me.SafeDirtyChildElements()

                ' Notify the property has changed
                '
                NotifyPropChange(PropertyID.SelectedItem)

            End Set
        End Property


#End Region 'SelectedItem Property

#Region "SelectedIndex Property"

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property SelectedIndex() As Integer
            Get
                ' Until the first OnAfterEnterEditMode finishes, the cached index is returned even
                ' during edit mode. This includes while AfterEnterEditMode handlers run.
                If Me.EditorWithCombo.IsInEditMode AndAlso Not Me.EditorWithCombo.IsEnteringEditMode AndAlso Not Me.hasNeverEnteredEditModeBefore Then
                    Return Me.EditorWithCombo.SelectedIndex
                End If

                Return Me.cachedSelectedIndex
            End Get
            Set(ByVal Value As Integer)
                ' In edit mode the editor takes the index. Its SelectionChanged handler updates
                ' the cache, so no events are raised here.
                If Me.EditorWithCombo.IsInEditMode Then
                    Me.EditorWithCombo.SelectedIndex = Value
                    Return
                End If

                ' This compares the raw value before range checking. With 3 items and nothing
                ' selected, setting 7 passes this test, becomes -1 below, and raises no events,
                ' but still dirties and notifies.
                If Value = Me.cachedSelectedIndex Then
                    Return
                End If

                Dim lastSelectedIndex As Integer = Me.cachedSelectedIndex
                Dim lastText As String = GetText()

                Dim newValue As Integer = Value
                ' Out-of-range input is not rejected. For example, with 3 items both 3 and -2
                ' become -1.
                Me.VerifySelectedIndex(newValue)
                Me.cachedSelectedIndex = newValue

                Me.SynchronizeText()


                If lastSelectedIndex <> Me.cachedSelectedIndex Then

                    Me.FireValueChanged(EventArgs.Empty)

                    Me.FireSelectionChanged(EventArgs.Empty)

                    If Not String.Equals(lastText, GetText()) Then
                        MyBase.OnTextChanged(EventArgs.Empty)
                    End If
                End If

                ' Force the elements to match the new selected item
                '
                Me.SafeDirtyChildElements()

                ' Notify the property has changed
                '
                NotifyPropChange(PropertyID.SelectedIndex)

            End Set
        End Property

#End Region 'SelectedIndexProperty


#End Region 'Properties

#Region "Internal Properties"
        Friend ReadOnly Property ButtonStyleResolved() As UIElementButtonStyle

            Get
                Const ButtonStyleDefaultValue As UIElementButtonStyle = UIElementButtonStyle.Button3D

                ' Default resolves to Button3D; any other style is used as set.
                If (buttonStyleValue = UIElementButtonStyle.Default) Then
                    Return ButtonStyleDefaultValue
                Else
                    Return buttonStyleValue
                End If
            End Get
        End Property
#End Region 'Internal Properties


#Region "Reset Methods"

#Region "ResetDropDownListWidth"
        ''' <summary>
        ''' Resets the DropDownListWidth to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetDropDownListWidth()
            Me.DropDownListWidth = Me.DefaultDropDownListWidth
        End Sub

#End Region 'ResetDropDownListWidth

#Region "ResetDropDownButtonAlignment"

        ''' <summary>
        ''' Resets the DropDownButtonAlignment property to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetDropDownButtonAlignment()
            Me.DropDownButtonAlignment = defaultDropDownButtonAlignment
        End Sub

#End Region 'ResetDropDownButtonAlignment

#Region "ResetDropDownListAlignment"

        ''' <summary>
        ''' Resets the DropDownListAlignment property to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetDropDownListAlignment()
            Me.DropDownListAlignment = defaultDropDownListAlignment
        End Sub

#End Region 'ResetDropDownListAlignment

#Region "ResetDropDownButtonDisplayStyle"

        ''' <summary>
        ''' Resets the DropDownButtonDisplayStyle property to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetDropDownButtonDisplayStyle()
            ' Writes the field directly, without NotifyPropChange. The editors receive the value
            ' on the next entry into edit mode.
            Me.dropDownButtonDisplayStyleValue = defaultDropDownButtonDisplayStyle
            Me.SafeDirtyChildElements()
        End Sub

#End Region 'ResetDropDownButtonDisplayStyle

#Region "ResetButtonStyle"

        ''' <summary>
        ''' Resets the ButtonStyle property to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetButtonStyle()
            ' Writes the field directly, without NotifyPropChange.
            Me.buttonStyleValue = defaultButtonStyle
            Me.SafeDirtyChildElements()
        End Sub

#End Region 'ResetButtonStyle

#Region "ResetMaxDropDownItems"

        ''' <summary>
        ''' Resets the MaxDropDownItems property to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetMaxDropDownItems()
            Me.MaxDropDownItems = Me.DefaultMaxDropDownItems
        End Sub
#End Region 'ResetMaxDropDownItems

#Region "ResetSortStyle"

        ''' <summary>
        ''' Resets the SortStyle property to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetSortStyle()
            Me.SortStyle = defaultSortStyle
        End Sub

#End Region 'ResetSortStyle

#Region "ResetDropDownStyle"

        ''' <summary>
        ''' Resets the DropDownStyle property to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetDropDownStyle()
            Me.DropDownStyle = Me.DefaultDropDownStyle
            Me.SafeDirtyChildElements()
        End Sub

#End Region 'ResetDropDownStyle

#Region "ResetHasMRUList"

        ''' <summary>
        ''' Resets the 'HasMRUList' property to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetHasMRUList()
            Me.HasMRUList = Me.DefaultHasMRUList
        End Sub

#End Region 'ResetHasMRUList

#Region "ResetMaxMRUItems"

        ''' <summary>
        ''' Resets the 'MaxMRUItems' property to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetMaxMRUItems()
            Me.MaxMRUItems = Me.DefaultMaxMRUItems
        End Sub

#End Region 'ResetMaxMRUItems

#Region "ResetAutoComplete"

        ''' <summary>
        ''' Resets the AutoComplete property to its default value
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetAutoComplete()
            ' Writes the field directly, without NotifyPropChange.
            Me.autoCompleteValue = False
        End Sub

#End Region ' ResetAutoComplete Method

#End Region 'Reset Methods

#Region "ShouldSerializeMethods"


#Region "ShouldSerializeDropDownListWidth"

        Protected Function ShouldSerializeDropDownListWidth() As Boolean
            Return Me.DropDownListWidth <> DefaultDropDownListWidth
        End Function

#End Region 'ShouldSerializeDropDownListWidth

#Region "ShouldSerializeDropDownButtonAlignment"

        ''' <summary>
        ''' Used by the designer to determine if the DropDownButtonAlignment property should be serialized.
        ''' </summary>
        ''' <returns></returns>
        Protected Function ShouldSerializeDropDownButtonAlignment() As Boolean
            Return Me.dropDownButtonAlignmentValue <> defaultDropDownButtonAlignment
        End Function

#End Region 'ShouldSerializeDropDownButtonAlignment

#Region "ShouldSerializeDropDownListAlignment"

        ''' <summary>
        ''' Used by the Windows Forms Designer in Visual Studio .NET to determine whether to persist the value of the DropDownListAlignment property.
        ''' </summary>
        ''' <returns></returns>
        Protected Function ShouldSerializeDropDownListAlignment() As Boolean
            Return Me.DropDownListAlignment <> defaultDropDownListAlignment
        End Function

#End Region 'ShouldSerializeDropDownListAlignment

#Region "ShouldSerializeDropDownButtonDisplayStyle"

        ''' <summary>
        ''' Used by the Windows Forms Designer in Visual Studio .NET to determine whether to persist the value of the 'DropDownButtonDisplayStyle' property.
        ''' </summary>
        ''' <returns></returns>
        Protected Function ShouldSerializeDropDownButtonDisplayStyle() As Boolean
            Return Me.dropDownButtonDisplayStyleValue <> defaultDropDownButtonDisplayStyle
        End Function

#End Region 'ShouldSerializeDropDownButtonDisplayStyle

#Region "ShouldSerializeButtonStyle"

        ''' <summary>
        ''' Used by the Windows Forms Designer in Visual Studio .NET to determine whether to persist the value of the 'ButtonStyle' property.
        ''' </summary>
        ''' <returns></returns>
        Protected Function ShouldSerializeButtonStyle() As Boolean
            Return Me.buttonStyleValue <> defaultButtonStyle
        End Function

#End Region 'ShouldSerializeButtonStyle

#Region "ShouldSerializeItems"
        Protected Overridable Function ShouldSerializeItems() As Boolean
            ' Items are persisted as soon as there is at least one.
            Return Me.Items.Count > 0
        End Function
#End Region ' ShouldSerializeItems

#Region "ShouldSerializeMaxDropDownItems"

        Protected Function ShouldSerializeMaxDropDownItems() As Boolean
            Return Me.MaxDropDownItems <> Me.DefaultMaxDropDownItems
        End Function

#End Region 'ShouldSerializeMaxDropDownItems

#Region "ShouldSerializeSortStyle"
        ''' <summary>
        ''' Used by the Windows Forms Designer in Visual Studio .NET to determine whether to persist the value of the SortStyle property.
        ''' </summary>
        ''' <returns></returns>
        Protected Function ShouldSerializeSortStyle() As Boolean
            Return Me.SortStyle <> defaultSortStyle
        End Function
#End Region 'ShouldSerializeSortStyle

#Region "ShouldSerializeDropDownStyle"

        ''' <summary>
        ''' Used by the Windows Forms Designer in Visual Studio .NET to determine whether to persist the value of the DropDownStyle property.
        ''' </summary>
        ''' <returns></returns>
        Protected Function ShouldSerializeDropDownStyle() As Boolean
            Return Me.dropDownStyleValue <> Me.DefaultDropDownStyle
        End Function

#End Region 'ShouldSerializeDropDownStyle

#Region "ShouldSerializeHasMRUList"

        ''' <summary>
        ''' Used by the Windows Forms Designer in Visual Studio .NET to determine whether to persist the value of the 'HasMRUList' property.
        ''' </summary>
        ''' <returns></returns>
        Protected Function ShouldSerializeHasMRUList() As Boolean
            Return Me.hasMRUListValue <> Me.DefaultHasMRUList
        End Function

#End Region 'ShouldSerializeHasMRUList

#Region "ShouldSerializeMaxMRUItems"

        ''' <summary>
        ''' Used by the Windows Forms Designer in Visual Studio .NET to determine whether to persist the value of the 'MaxMRUItems' property.
        ''' </summary>
        ''' <returns></returns>
        Protected Function ShouldSerializeMaxMRUItems() As Boolean
            Return Me.maxMRUItemsValue <> Me.DefaultMaxMRUItems
        End Function

#End Region 'ShouldSerializeMaxMRUItems

#Region "ShouldSerializeMRUList"

        ''' <summary>
        ''' Used by the Windows Forms Designer in Visual Studio .NET to determine whether to persist the value of the 'MRUList' property.
        ''' </summary>
        ''' <returns></returns>
        Protected Function ShouldSerializeMRUList() As Boolean

            ' A Nothing or empty MRU list is not persisted.
            Return Not Me.mruListValue Is Nothing AndAlso Me.mruListValue.Length > 0
        End Function

#End Region 'ShouldSerializeMRUList

#End Region 'ShouldSerializeMethods

#Region "Private/Internal Methods"

        Friend Sub InternalOnLeave()
            Me.OnLeave(EventArgs.Empty)
        End Sub

#Region "SynchronizeEditorProperties"

        ' It's much easier to copy over properties instead of having the base EditorWithText
        ' class participate in notification
        '
        Protected Friend Overridable Sub SynchronizeEditorProperties()
            ' Copies the editor's settings onto the provided copy so both behave the same.
            Me.EditorWithComboCopy.ButtonAlignment = Me.EditorWithCombo.ButtonAlignment
            Me.EditorWithComboCopy.ButtonDisplayStyle = Me.EditorWithCombo.ButtonDisplayStyle
            Me.EditorWithComboCopy.HasMRUList = Me.EditorWithCombo.HasMRUList
            Me.EditorWithComboCopy.MaxMRUItems = Me.EditorWithCombo.MaxMRUItems
        End Sub

#End Region 'SynchronizeEditorProperties

#Region "GetValueListItemDisplayString"

        Friend Function GetValueListItemDisplayString(ByVal item As ValueListItem) As String
            If item Is Nothing Then
                Return ""
            End If

            ' An item with no display text shows its data value converted to a string. A Nothing
            ' item shows "".
            If item.DisplayText Is Nothing OrElse _
               item.DisplayText = "" Then
                Return Infragistics.Shared.Serialization.Utils.ConvertToString(item.DataValue, True)
            End If


            Return item.DisplayText
        End Function

#End Region 'GetValueListItemDisplayString

#End Region 'Private/Internal Methods


#Region "Events"

#Region "Event Handler Properties"

        Protected ReadOnly Property SelectionChangeCommittedEventHandler() As EventHandler
            Get
                ' Created once and reused, so AddHandler and RemoveHandler callers always get the
                ' same delegate instance.
                If Me.selectionChangeCommittedHandler Is Nothing Then
                    Me.selectionChangeCommittedHandler = New EventHandler(AddressOf Me.OnSelectionChangeCommitted)
                End If
                Return Me.selectionChangeCommittedHandler
            End Get
        End Property

        Protected ReadOnly Property SelectionChangedEventHandler() As EventHandler
            Get
                If Me.selectionChangedHandler Is Nothing Then
                    Me.selectionChangedHandler = New EventHandler(AddressOf Me.OnSelectionChanged)
                End If
                Return Me.selectionChangedHandler
            End Get
        End Property

        Protected ReadOnly Property BeforeDropDownEventHandler() As CancelEventHandler
            Get
                If Me.beforeDropDownHandler Is Nothing Then
                    Me.beforeDropDownHandler = New CancelEventHandler(AddressOf Me.OnBeforeDropDown)
                End If
                Return Me.beforeDropDownHandler
            End Get
        End Property

        Protected ReadOnly Property AfterDropDownEventHandler() As EventHandler
            Get
                If Me.afterDropDownHandler Is Nothing Then
                    Me.afterDropDownHandler = New EventHandler(AddressOf Me.OnAfterDropDown)
                End If
                Return Me.afterDropDownHandler
            End Get
        End Property

        Protected ReadOnly Property AfterCloseUpEventHandler() As EventHandler
            Get
                If Me.afterCloseUpHandler Is Nothing Then
                    Me.afterCloseUpHandler = New EventHandler(AddressOf Me.OnAfterCloseUp)
                End If
                Return Me.afterCloseUpHandler
            End Get
        End Property

#End Region 'Event Handler Properties

#Region "SelectionChangeCommitted"

        Protected Overridable Sub OnSelectionChangeCommitted(ByVal sender As Object, ByVal args As EventArgs)
            Me.FireSelectionChangeCommitted(args)
        End Sub

        Protected Friend Overridable Sub FireSelectionChangeCommitted(ByVal e As EventArgs)

            RaiseEvent SelectionChangeCommitted(Me, e)

        End Sub

#End Region 'SelectionChangeCommitted

#Region "SelectionChanged"

        Protected Overridable Sub OnSelectionChanged(ByVal sender As Object, ByVal args As EventArgs)
            ' Tie the SelectedIndex to the EditorWithCombo.SelectedIndex
            ' by updating it when this event fires.
            ' 
            Me.cachedSelectedIndex = Me.EditorWithCombo.SelectedIndex

            ' Avoid firing the SelectionChanged event while the selection
            ' is being synchronized on entering the control.
            '
            If Not Me.suppressSelectionChanged Then
                Me.FireSelectionChanged(args)
            End If
        End Sub

        Protected Friend Overridable Sub FireSelectionChanged(ByVal e As EventArgs)

            RaiseEvent SelectionChanged(Me, e)

        End Sub

#End Region 'SelectionChanged

#Region "BeforeDropDown"

        Protected Friend Overridable Sub FireItemNotInList(ByVal e As ValidationErrorEventArgs)
            RaiseEvent ItemNotInList(Me, e)
        End Sub

        Protected Overrides Sub OnValidating(ByVal e As CancelEventArgs)
            If Not Me.IsItemInList() Then
                ' lastValidValue is the value captured in OnEnter when the text then matched an
                ' item.
                Dim args As New ValidationErrorEventArgs(Me.lastValidValue, Me.Text)

                ' Defaults before handlers run: no beep, and focus is retained only when
                ' LimitToList is on. ItemNotInList handlers may change both.
                args.Beep = False

                If Me.LimitToList Then
                    args.RetainFocus = True
                Else
                    args.RetainFocus = False
                End If

                Me.FireItemNotInList(args)


                If args.Beep Then
                    Beep()
                End If

                If args.RetainFocus Then
                    ' Retaining focus is done by cancelling validation.
                    e.Cancel = True
                End If

            End If

            ' Base validation, and with it the Validating event, runs only when the entry was not
            ' rejected here.
            If Not e.Cancel Then
                MyBase.OnValidating(e)
            End If
        End Sub

        Protected Overrides Sub OnValueChanged(ByVal sender As Object, ByVal args As EventArgs)
            ' Capture the text before SynchronizeText so TextChanged can be decided afterwards.
            Dim s As String = MyBase.GetText()

            Dim lastSelectedIndex As Integer = Me.cachedSelectedIndex
            If Me.cachedSelectedIndex <> Me.EditorWithCombo.SelectedIndex Then
                ' The editor's index becomes authoritative once it reports a value change.
                Me.cachedSelectedIndex = Me.EditorWithCombo.SelectedIndex
            End If
            Dim newValue As Object
            ' An edit that does not validate is treated as having no value.
            If Me.EditorWithCombo.IsValid = True Then
                ' get the value correctly converted through the data filter
                newValue = Me.EditorWithCombo.GetDataFilteredDestinationValue( _
                    Me.EditorWithCombo.Value, ConversionDirection.OwnerToEditor, Me.Owner, Me)
            Else
                newValue = Nothing
            End If

            ' In a DropDownList the index is derived from the value. The ByRef call writes
            ' straight into the cached field, leaving -1 when no item has that value.
            If Me.DropDownStyle = DropDownStyle.DropDownList Then
                If newValue Is Nothing Then
                    Me.cachedSelectedIndex = -1
                Else
                    Dim list As IValueList
                    list = Me.ValueList
                    list.GetText(newValue, Me.cachedSelectedIndex)
                End If
            End If

            Me.SynchronizeText(newValue)

            ' ValueChanged fires when the selected item's data value changes. In DropDown style it
            ' also fires when only the typed text changed.
            If Me.HasSelectedItemDataValueChanged(lastSelectedIndex) Then
                Me.Modified = True

                Me.FireValueChanged(args)

            ElseIf DropDownStyle = Win.DropDownStyle.DropDown AndAlso _
                Not String.Equals(s, MyBase.GetText()) Then

                Me.Modified = True

                Me.FireValueChanged(args)
            End If

            ' TextChanged is decided separately, so it can fire alongside or without ValueChanged.
            If Not String.Equals(s, MyBase.GetText()) Then
                Me.Modified = True

                MyBase.OnTextChanged(New System.EventArgs)
            End If
        End Sub


#Region "ValueList_ListChanged - internal delegate"

        Private Sub ValueList_ListChanged(ByVal sender As Object, ByVal e As ValueListChangedEventArgs)
            Try

                ' Items may have been removed, so bring a stale index back into range first.
                Me.VerifySelectedIndex(Me.cachedSelectedIndex)

                If Me.cachedSelectedIndex = -1 Then Exit Sub

                Dim list As IValueList = Me.ValueList
                If Not list Is Nothing Then
                    Dim currentText As String = MyBase.GetText
                    Dim displayText As String = list.GetText(Me.cachedSelectedIndex)

                    ' A selection survives a list change only if its item still shows the current
                    ' text. For example, an item renamed from "Red" to "Crimson" while the text
                    ' reads "Red" loses the selection.
                    If Not String.Equals(currentText, displayText) Then
                        cachedSelectedIndex = -1
                    End If

                End If
            Finally
                ' Elements are dirtied in every case, including the early Exit Sub when nothing is
                ' selected.
                Me.SafeDirtyChildElements()
            End Try
        End Sub

#End Region 'ValueList_ListChanged - internal delegate

#Region "OnBeforeDropDown"

        Protected Overridable Sub OnBeforeDropDown(ByVal sender As Object, ByVal args As CancelEventArgs)
            Me.FireBeforeDropDown(args)
        End Sub

        Protected Friend Overridable Sub FireBeforeDropDown(ByVal e As CancelEventArgs)
            RaiseEvent BeforeDropDown(Me, e)
        End Sub

#End Region 'OnBeforeDropDown

#Region "OnAfterDropDown"

        Protected Overridable Sub OnAfterDropDown(ByVal sender As Object, ByVal args As EventArgs)
            Me.FireAfterDropDown(args)
        End Sub

        Protected Friend Overridable Sub FireAfterDropDown(ByVal e As EventArgs)
            RaiseEvent AfterDropDown(Me, e)
        End Sub

#End Region 'OnAfterDropDown

#Region "OnAfterCloseUp"

        Protected Overridable Sub OnAfterCloseUp(ByVal sender As Object, ByVal args As EventArgs)
            Me.FireAfterCloseUp(args)
        End Sub

        Protected Friend Overridable Sub FireAfterCloseUp(ByVal e As EventArgs)
            RaiseEvent AfterCloseUp(Me, e)
        End Sub

#End Region 'OnAfterCloseUp

#End Region 'BeforeDropDown

#Region "Overridden OnAfterBefore Enter/Exit EditMode"

        Protected Overrides Sub OnBeforeExitEditMode(ByVal sender As Object, ByVal args As BeforeExitEditModeEventArgs)

            ' Handlers get the chance to cancel before the MRU list is taken from the editor.
            Me.FireBeforeExitEditMode(args)

            If args.Cancel Then
                Return
            End If

            ' Get the 'new' MRU list back.
            '
            Me.mruListValue = Me.EditorWithCombo.MRUList
        End Sub

        Protected Overrides Sub OnAfterEnterEditMode(ByVal sender As Object, ByVal args As EventArgs)

            ' Copy the control's settings over to the editor.
            '
            If Me.MaxMRUItems <> EditorWithCombo.MaxMRUItems Then
                Me.EditorWithCombo.MaxMRUItems = Me.MaxMRUItems
                Me.EditorWithComboCopy.MaxMRUItems = Me.MaxMRUItems
            End If

            If Me.HasMRUList <> Me.EditorWithCombo.HasMRUList Then
                Me.EditorWithCombo.HasMRUList = Me.HasMRUList
                EditorWithComboCopy.HasMRUList = Me.HasMRUList
            End If

            If Me.DropDownButtonAlignment <> Me.EditorWithCombo.ButtonAlignment Then
                Me.EditorWithCombo.ButtonAlignment = Me.DropDownButtonAlignment
                Me.EditorWithComboCopy.ButtonAlignment = Me.DropDownButtonAlignment
            End If

            If Me.DropDownButtonDisplayStyle <> Me.EditorWithCombo.ButtonDisplayStyle Then
                Me.EditorWithCombo.ButtonDisplayStyle = Me.DropDownButtonDisplayStyle
                Me.EditorWithComboCopy.ButtonDisplayStyle = Me.DropDownButtonDisplayStyle
            End If

            ' MRUList and ResetMRUList only change the field; the editor receives it here on each
            ' entry.
            Me.EditorWithCombo.MRUList = Me.mruListValue

            ' When AlwaysInEditMode is true and the control gets into the edit mode,
            ' the textbox used by the editor should not have a highlighted selection.
            '
            If Me.AlwaysInEditMode Then
                ' Save the flag so it can be restored after HideSelection is set, instead of being
                ' forced back to False.
                Dim origDFF As Boolean = Me.dontEnterEditModeOnFocus

                ' Set this to true so we don't cause a infinite recurion with the
                ' OnGotFocus => EnterEditMode ( as a result of OnGotFocus ).
                '
                Me.dontEnterEditModeOnFocus = True

                ' HideSelection is set directly on the editor's text box.
                CType(Me.ControlEditor.TextBox, TextBoxBase).HideSelection = True

                Me.dontEnterEditModeOnFocus = origDFF
            End If

            ' Use the control's accessible name for the text box
            '
            If Me.DropDownStyle = DropDownStyle.DropDown Then
                ' Only the DropDown style edits through a text box, so only then does the box take
                ' the control's accessible name.
                CType(Me.ControlEditor.TextBox, Control).AccessibleName = MyBase.AccessibilityObject.Name
            End If

            ' Force an update of the editor in case we
            ' have buttondisplaystyle other than never
            '
            Me.Update()

            ' Editor settings are applied before handlers run, so handlers see the configured
            ' editor.
            Me.FireAfterEnterEditMode(args)

            ' Set the hasNeverEnteredEditModeBefore flag to false - we've entered
            ' edit mode at least once.
            ' 
            If Me.hasNeverEnteredEditModeBefore Then
                ' Cleared after AfterEnterEditMode handlers run. During them, SelectedIndex still
                ' returns the cached index.
                Me.hasNeverEnteredEditModeBefore = False
            End If
        End Sub

#End Region 'OnBeforeExitEditMode & OnBeforeEditEditMode - Overridden

#Region "Event Handlers"

        Protected Overrides Sub OnEditorKeyDown(ByVal sender As Object, ByVal args As KeyEventArgs)
            ' Let the control process the key first
            '
            Me.OnKeyDown(args)

            ' If the event was handled by the base object then exit
            ' 
            If args.Handled Then
                Return
            End If

            Dim isTabKey As Boolean = False

            If args.KeyData = Keys.Tab OrElse args.KeyData = (Keys.Tab Or Keys.Shift) Then
                isTabKey = True

                ' Tab leaves edit mode unless AlwaysInEditMode keeps the control editing.
                If Me.EditorWithCombo.IsInEditMode AndAlso Not Me.AlwaysInEditMode Then

                    Me.EditorWithCombo.ExitEditMode(True, True)

                End If


                Dim focusWrapped As Boolean = True

                ' Shift is read from the live keyboard state rather than from args. When Shift is
                ' held, SetFocusToNextControl receives False.
                If (System.Windows.Forms.Control.ModifierKeys And Keys.Shift) = Keys.Shift Then
                    focusWrapped = False
                End If

                Try
                    ' On a user control, focus moves back to this control and ProcessDialogKey
                    ' decides where Tab goes. The flag keeps that Focus call from re-entering edit
                    ' mode.
                    If TextEditorControlBase.IsOnUserControl(Me) Then
                        ' Bracket setting this.dontEnterEditModeOnFocus so that
                        ' focusing the control doesn't enter edit mode again.
                        Me.dontEnterEditModeOnFocus = True

                        If Not Me.Focus() Then
                            ' If this control cannot take focus, the Tab is left unhandled.
                            Return
                        End If

                        args.Handled = Me.ProcessDialogKey(args.KeyData)

                        Return
                    End If
                Finally
                    ' The Finally block always clears the flag to False, whatever its value was
                    ' before.
                    Me.dontEnterEditModeOnFocus = False
                End Try

                Me.SetFocusToNextControl(focusWrapped)

            End If

            ' Tab and Shift+Tab never reach the text box listener.
            If isTabKey Then
                Return
            End If

            ' Processing all other keys and sending them to the
            ' underlying EmbeddableTextBox listener.
            '
            Dim etil As IEmbeddableTextBoxListener = Me.EditorWithCombo

            ' Every other key is forwarded to the editor's text box listener.
            etil.OnKeyDown(args)

        End Sub

#End Region 'Event Handlers

#Region "Default Property Values"

        ' Default property values - 
        ' The setter for these properties looks at the value to see if it has changed. If
        ' the value has not changed it simply returns.  That means any code in the setters
        ' other than straight assignment, dirtying and notification will not run if the value
        ' has not changed.  This can result in code appearing not to run at design time, 
        ' which is particularly confusing to clients. For this reason we use the DefaultX
        ' properties instead of class level varisables to initialize the default values in
        ' our constructors.
        '
        Protected Friend Overridable ReadOnly Property DefaultDropDownListWidth() As Integer
            Get
                ' These defaults also drive ShouldSerialize. 8 drop-down items lies inside the
                ' 1..100 range MaxDropDownItems accepts.
                Return 0
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property DefaultHasMRUList() As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property DefaultMaxMRUItems() As Integer

            Get
                Return 5
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property DefaultMaxDropDownItems() As Integer
            Get
                Return 8
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property DefaultDropDownStyle() As DropDownStyle
            Get
                Return Infragistics.Win.DropDownStyle.DropDown
            End Get
        End Property



#End Region 'Default Property Values

#Region "Properties"

#Region "About"
        ''' <summary>
        ''' Not used.
        ''' </summary>
        <DesignOnly(True), _
        Editor(GetType(Infragistics.Shared.AboutDialogEditor), GetType(System.Drawing.Design.UITypeEditor)), _
        LocalizedDescription("LD_UltraComboEditor_P_About"), _
        LocalizedCategory("LC_Design"), _
        EditorBrowsable(EditorBrowsableState.Never), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        ParenthesizePropertyName(True)> _
        Public ReadOnly Property About() As Object
            Get
                Return Nothing
            End Get
        End Property
#End Region 'About

#Region "License"
        Private licenseValue As Infragistics.Shared.UltraLicense = Nothing
        Private ReadOnly Property License() As Infragistics.Shared.UltraLicense Implements IUltraLicensedComponent.License
            Get
                Return Me.licenseValue
            End Get
        End Property

#End Region 'License

#Region "Base Class Overrides"

        <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
        Public Overrides Property BackColor() As System.Drawing.Color
            Get
                Return MyBase.BackColor
            End Get
            Set(ByVal Value As Color)

                MyBase.BackColor = Value

                ' Mirrored into Appearance so appearance resolution sees the same colour.
                Me.Appearance.BackColor = Value
            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
        Public Overrides Property BackgroundImage() As Image
            Get
                Return MyBase.BackgroundImage
            End Get
            Set(ByVal Value As Image)

                MyBase.BackgroundImage = Value

                ' Mirrored into Appearance as the background image.
                Me.Appearance.ImageBackground = Value
            End Set
        End Property

        <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
        Public Overrides Property ForeColor() As System.Drawing.Color
            Get
                Return MyBase.ForeColor
            End Get
            Set(ByVal Value As Color)

                MyBase.ForeColor = Value

                Me.Appearance.ForeColor = Value
            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
        Public Overrides Property Cursor() As System.Windows.Forms.Cursor
            Get
                Return MyBase.Cursor
            End Get
            Set(ByVal Value As Cursor)

                MyBase.Cursor = Value

                Me.Appearance.Cursor = Value
            End Set
        End Property

#End Region 'Base Class Overrides

#End Region 'Properties

#End Region 'Events

#Region "Member Variables"

        ' Keeps track of the last valid value. Used when the entry is not in the list.
        '
        Private lastValidValue As Object = Nothing

#Region "Private Member Variables"

        Private selectionChangeCommittedHandler As EventHandler = Nothing
        Private selectionChangedHandler As EventHandler = Nothing
        Private beforeDropDownHandler As CancelEventHandler = Nothing
        Private afterDropDownHandler As EventHandler = Nothing
        Private afterCloseUpHandler As EventHandler = Nothing

#End Region 'Private Member Variables


#Region "Common Member Variables"

        Private buttonAppearanceHolder As AppearanceHolder = Nothing

        Private dropDownButtonAlignmentValue As ButtonAlignment = ButtonAlignment.Right


        Private dropDownButtonDisplayStyleValue As ButtonDisplayStyle = ButtonDisplayStyle.Always


        Private dropDownStyleValue As Infragistics.Win.DropDownStyle = Infragistics.Win.DropDownStyle.DropDown

        ' The MRU list
        Private mruListValue() As Object = Nothing


        Private valueListValue As ValueList = Nothing

        Private buttonStyleValue As UIElementButtonStyle = UIElementButtonStyle.Default

#End Region 'Common Member Variables


#End Region 'Member Variables

#Region "UltraComboEditorAccessibleObject"

        ''' <summary>
        ''' Accessible object for the UltraComboEditor control.
        ''' </summary>
        Protected Class UltraComboEditorAccessibleObject
            Inherits EditorButtonControlBase.EditorButtonControlAccessibleObject

            Public Sub New(ByVal ownerControl As UltraComboEditor)
                MyBase.New(ownerControl)
            End Sub

            Public Overrides Function GetChild(ByVal index As Integer) As AccessibleObject
                ' Child 0 is the base's first child. When an item is selected, child 1 is that
                ' item, and later children shift down by two. For example, index 3 maps to control
                ' child 1.
                If index = 0 Then
                    Return MyBase.GetChild(0)
                End If

                index -= 1

                If index = 0 AndAlso DirectCast(MyBase.Owner, UltraComboEditor).SelectedIndex >= 0 Then
                    Return Me.GetSelected()
                End If

                If DirectCast(MyBase.Owner, UltraComboEditor).SelectedIndex >= 0 Then
                    index -= 1
                End If

                Return Me.GetChildControlAccessibleObject(index)
            End Function

            Public Overrides Function GetChildCount() As Integer
                Dim count As Integer = MyBase.GetChildCount()

                ' One extra child is counted for the selected item.
                If DirectCast(MyBase.Owner, UltraComboEditor).SelectedIndex >= 0 Then
                    count += 1
                End If

                Return count
            End Function

        End Class

#End Region 'UltraComboEditorAccessibleObject


    End Class 'UltraComboEditor

#End Region 'UltraComboEditor Class

End Namespace
