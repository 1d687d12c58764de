Imports System

Imports System.Collections
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Design
Imports System.IO

Imports System.Windows.Forms
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinEditors

    '''<summary>
    '''	<p class='body'>The <strong>UltraFontNameEditor</strong> control is a specialized embeddable editor that allows users to enter or select a font name from a list
    ''' of available fonts installed on the user's system. This control can display the name of each font in the font, can display an icon indicating the type of font 
    '''for each entry, and maintains a Most Recently Used list.</p>
    '''</summary>
    <ToolboxBitmapAttribute(GetType(UltraFontNameEditor)), _
        Designer(GetType(UltraComboEditorDesigner)), _
        DefaultProperty("Text"), _
        DefaultEvent("ValueChanged")> _
    Public Class UltraFontNameEditor
        Inherits UltraComboEditor
        Implements IProvidesEmbeddableEditor, Infragistics.Shared.IUltraLicensedComponent

        ''' <summary>
        ''' Must equal the field initializers below, so a new instance reports nothing to serialize.
        ''' </summary>
        Private Const defaultShowFontTypeIndicator As Boolean = True
        Private Const defaultShowFontNamesInFont As Boolean = True


        Private license As UltraLicense = Nothing
        Private _showFontTypeIndicator As Boolean = True
        Private _showFontNamesInFont As Boolean = True

#Region "Constructor"

        '''<summary>
        ''' Initializes a new <see cref="UltraFontNameEditor"/> 
        '''</summary>
        '''<example>
        '''<code>
        ''' 	Protected fontComboEditor As Infragistics.Win.UltraWinEditors.UltraFontNameEditor
        '''		
        ''' 	Me.fontComboEditor = New Infragistics.Win.UltraWinEditors.UltraFontNameEditor()
        ''' </code>
        '''</example>
        Public Sub New()

            ' verify the license
            Try
                ' Only FileNotFoundException is caught, which leaves license as Nothing. Any other
                ' exception from Validate propagates out of the constructor.
                license = TryCast(LicenseManager.Validate(GetType(UltraFontNameEditor), Me), UltraLicense)
            Catch ex As FileNotFoundException
                ' Throw or display your custom message, if desired.
            End Try

        End Sub


#End Region 'Constructor

#Region "Base class overrides"

        Protected Friend Overridable ReadOnly Property FontNameEditor() As FontNameEditor
            Get
                ' Nothing if EditorWithCombo is not a FontNameEditor. Members below use the result
                ' directly, so CreateEditorWithText must keep returning a FontNameEditor.
                Return TryCast(Me.EditorWithCombo, FontNameEditor)
            End Get
        End Property


        Protected Friend Overrides ReadOnly Property ValueList() As ValueList
            Get
                ' Items come from the font editor's internal list, not from the base class Items.
                Return Me.FontNameEditor.InternalValueList
            End Get
        End Property

        ''' <summary>
        ''' This provided editor is the one exposed through IProvidesEmbeddableEditor. The property
        ''' setters and SynchronizeEditorProperties keep it in step with FontNameEditor.
        ''' </summary>
        Friend ReadOnly Property FontNameEditorCopy() As FontNameEditor
            Get
                Return TryCast(MyBase.ProvidedEditor, FontNameEditor)
            End Get
        End Property

#End Region ' Base class overrides

#Region "Properties"

#Region "Not Used Properties"

#Region "Items"

        ''' <summary>
        ''' <p class='note'><b>Note:</b> Not used for the UltraFontNameEditor. Overridden so as to hide the base class property.</p>
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
         Browsable(False)> _
        Public Overrides ReadOnly Property Items() As ValueListItemsCollection
            Get
                Return MyBase.Items
            End Get
        End Property

        ''' <summary>
        ''' Returns whether a member of the Items collection should be serialized
        ''' within the InitializeComponent method
        ''' </summary>
        Protected Overrides Function ShouldSerializeItems() As Boolean
            ' The list is built from installed fonts, so no items are written to designer code.
            Return False
        End Function

#End Region ' Items

#End Region ' Not Used Properties

        ''' <summary>
        ''' Gets or sets a value that determines whether to display an icon next to a font name that indicates the type of font (e.g. TrueType)
        ''' </summary>
        ''' <remarks>
        '''     <p class="body">The <b>ShowFontTypeIndicator</b> property controls whether an icon is displayed next to a font name in either the dropdown portion of the <see cref="Infragistics.Win.UltraWinEditors.UltraFontNameEditor"/>
        '''     control, or in the entries of the <see cref="DropDownList"/>. When enabled; an icon reflecting the type of the font entry in the list is displayed.</p>
        '''     <p class="body">By default, this property is set to 'true'.</p>
        ''' <seealso cref="ShowFontNamesInFont"/>
        ''' </remarks>
        <LocalizedCategory("LC_Appearance"), _
         LocalizedDescription("LD_UltraFontNameEditor_P_ShowFontTypeIndicator")> _
        Public Property ShowFontTypeIndicator() As Boolean
            Get
                Return _showFontTypeIndicator
            End Get
            Set(ByVal value As Boolean)
                ' Assigning the current value does nothing and raises no notification. A change
                ' reaches both editors before NotifyPropChange, so listeners see them in
                ' agreement.
                If value <> _showFontTypeIndicator Then
                    _showFontTypeIndicator = value
                    Me.FontNameEditor.ShowFontTypeIndicator = _showFontTypeIndicator
                    Me.FontNameEditorCopy.ShowFontTypeIndicator = _showFontTypeIndicator
                    Me.NotifyPropChange(PropertyID.ShowFontTypeIndicator)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets a value that determines whether the name of each font displayed in the dropdown list is rendered in the font.
        ''' </summary>
        ''' <remarks>
        '''     <p class="body">The <b>ShowFontNamesInFont</b> property controls whether each entry in the <see cref="ValueList"/> (or <see cref="DropDownList"/>) is displayed
        '''     in the font it identifies. This can be useful in aiding identification of fonts which have distinctive appearances. When set to 'true', 
        '''     the name of each font in the list will be rendered using that font.</p>
        '''     <p class="body">By default, this property is set to 'true'.</p>
        ''' <seealso cref="ShowFontTypeIndicator"/>
        ''' </remarks>
        <LocalizedCategory("LC_Appearance"), _
        LocalizedDescription("LD_UltraFontNameEditor_P_ShowFontNamesInFont")> _
        Public Property ShowFontNamesInFont() As Boolean
            Get
                Return _showFontNamesInFont
            End Get
            Set(ByVal value As Boolean)
                ' Same pattern as ShowFontTypeIndicator: both editors are updated before the
                ' change is announced.
                If value <> _showFontNamesInFont Then
                    _showFontNamesInFont = value
                    Me.FontNameEditor.ShowFontNamesInFont = _showFontNamesInFont
                    Me.FontNameEditorCopy.ShowFontNamesInFont = _showFontNamesInFont
                    Me.NotifyPropChange(PropertyID.ShowFontNamesInFont)
                End If
            End Set
        End Property

        ' Select all the text so that everything typed replaces the existing text.
        '
        Protected Overrides Sub OnEnter(ByVal e As EventArgs)
            ' The base handling runs first. Text is selected only when AlwaysInEditMode keeps the
            ' text box in edit mode.
            MyBase.OnEnter(e)

            If Me.AlwaysInEditMode Then
                CType(Me.EditorWithCombo.TextBox, TextBoxBase).SelectAll()
            End If
        End Sub

#End Region ' Properties

#Region "Defaults"
#Region "DropDownList width"
        Protected Friend Overrides ReadOnly Property DefaultDropDownListWidth() As Integer
            Get
                Return -1
            End Get
        End Property
#End Region 'DropDownList width

#Region "DefaultHasMRUList"

        Protected Friend Overrides ReadOnly Property DefaultHasMRUList() As Boolean
            Get
                Return True
            End Get
        End Property

#End Region 'DefaultHasMRUList

#Region "DefaultMaxMRUItems"

        Protected Friend Overrides ReadOnly Property DefaultMaxMRUItems() As Integer
            Get
                ' At most 10 recent font choices are kept by default.
                Return 10
            End Get
        End Property

#End Region 'DefaultMaxMRUItems

#Region "DefaultMaxDropDownItems"
        Protected Friend Overrides ReadOnly Property DefaultMaxDropDownItems() As Integer
            Get
                Return 12
            End Get
        End Property
#End Region 'DefaultMaxDropDownItems 

#End Region 'Defaults"

#Region "Methods"

#Region "Reset and ShouldSerialize methods"

        ''' <summary>
        ''' Resets the <see cref="ShowFontTypeIndicator"/> property to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetShowFontTypeIndicator()
            Me.ShowFontTypeIndicator = defaultShowFontTypeIndicator
        End Sub

        ''' <summary>
        ''' Resets the <see cref="ShowFontNamesInFont"/> property to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetShowFontNamesInFont()
            Me.ShowFontNamesInFont = defaultShowFontNamesInFont
        End Sub

        ''' <summary>
        ''' 	<p class="body">The Items property is not used for the UltraFontNameEditor.</p>
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Overrides Sub ResetItems()
            ' Resetting the items refreshes the font list rather than emptying it. Nothing happens
            ' if ControlEditor is not a FontNameEditor.
            Dim edit As FontNameEditor = TryCast(Me.ControlEditor, FontNameEditor)
            If edit IsNot Nothing Then
                edit.RefreshList()
            End If
        End Sub

#End Region ' Reset and ShouldSerialize methods

#Region "ShouldSerialize methods"

        Protected Function ShouldSerializeShowFontTypeIndicator() As Boolean
            ' Written only when it differs from the default; for example False is serialized and
            ' True is not.
            Return _showFontTypeIndicator <> defaultShowFontTypeIndicator
        End Function

        Protected Function ShouldSerializeShowFontNamesInFont() As Boolean
            Return _showFontNamesInFont <> defaultShowFontNamesInFont
        End Function

#End Region ' ShouldSerialize methods


#Region "IProvidesEmbeddableEditor Members"

        Private ReadOnly Property IProvidesEmbeddableEditor_Editor() As EmbeddableEditorBase Implements IProvidesEmbeddableEditor.Editor
            Get
                Dim i As IProvidesEmbeddableEditor = Me

                If i IsNot Nothing Then
                    ' Hosts receive the provided editor rather than FontNameEditor.
                    Return Me.FontNameEditorCopy
                End If

                Return Nothing
            End Get
        End Property

#End Region 'IProvidesEmbeddableEditor Members

#Region "IUltraLicensedComponent Members"

        Private ReadOnly Property IUltraLicensedComponent_License() As UltraLicense Implements IUltraLicensedComponent.License
            Get
                Return Me.license
            End Get
        End Property

#End Region 'IUltraLicensedComponent Members

#End Region 'Methods

#Region "New methods"

#Region "IsSymbolFont"

        '''<summary>
        '''Indicates whether a font is a symbol font (e.g. Webdings) whose typographic conventions may be unrelated
        '''to languages or cultures that are designed to use more than one writing system (script), with text in
        '''several different scripts. For example; if a program needs to draw an English copyright symbol several
        '''typographical design systems might be able to consistently represent the symbol; however each of the
        '''different writing systems (scripts) might use one or more different glyphs to represent it.
        '''A culture specific glyph can be automatically chosen from the different Symbols. Symbol fonts
        '''can typically utilize the Wingdings and Unicode fonts to find the corresponding glyph for the specified culture.
        '''</summary>
        '''<param name="fontName">The font name</param>
        Public Function IsSymbolFont(ByVal fontName As String) As Boolean

            Return Me.FontNameEditor.IsSymbolFont(fontName)
        End Function

        '''<summary>
        '''Indicates whether a font is a symbol font (e.g. Webdings) whose typographic conventions may be unrelated
        '''to languages or cultures that are designed to use more than one writing system (script), with text in
        '''several different scripts. For example; if a program needs to draw an English copyright symbol several
        '''typographical design systems might be able to consistently represent the symbol; however each of the
        '''different writing systems (scripts) might use one or more different glyphs to represent it.
        '''A culture specific glyph can be automatically chosen from the different Symbols. Symbol fonts
        '''can typically utilize the Wingdings and Unicode fonts to find the corresponding glyph for the specified culture.
        '''</summary>
        '''<param name="font">The font to check</param>
        Public Function IsSymbolFont(ByVal font As Font) As Boolean
            ' Nothing returns False instead of reaching font.Name.
            If font Is Nothing Then
                Return False
            End If

            Return Me.FontNameEditor.IsSymbolFont(font.Name)
        End Function

#End Region 'IsSymbolFont

#Region "RefreshList"

        ''' <summary>
        ''' Refreshes the <see cref="DropDownList"/> after it is invalidated through modification of the items collection or system font collection.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The DropDownList is invalidated when an item is added or deleted from the <see cref="ValueList"/> or when fonts are added to or removed from the system.  When invalid, the DropDownList object is reconstructed the next time <see cref="DroppedDown"/> is set to <b>true</b>. Making a call to RefreshList() forces the current instance of the DropDownList associated with this embeddable editor reference the current contents.</p>
        ''' </remarks>
        Public Overrides Sub RefreshList()
            Me.FontNameEditor.RefreshList()
        End Sub

#End Region 'RefreshList

#Region "FindString methods"

        ''' <summary>
        ''' Finds an item by text.
        ''' </summary>
        ''' <param name="s">Item text to search for.</param>
        ''' <returns>Index of the item or -1 if no match could be found.</returns>
        ''' <remarks>
        ''' <p class="body">The FindString method finds an item starting with the text specified by <i>s</i>. You can also pass an index to start the search at a
        ''' specific column. When a match is found, the item is returned with no change in the selected item. When a match is not found, the
        ''' original search string in the <see cref="EditorWithComboBase.TextBox"/> is returned.</p>
        ''' </remarks>
        Public Overrides Function FindString(ByVal s As String) As Integer

            ' An empty internal list is treated as not yet loaded and is refreshed before
            ' searching. On a system with no fonts, that refresh repeats on every call.
            If Me.FontNameEditor.InternalValueList.ValueListItems.Count = 0 Then
                Me.RefreshList()
            End If

            ' The match index comes back through the index argument and stays -1 when it is left
            ' unchanged.
            Dim index As Integer = -1
            Me.FontNameEditor.ValueList.GetValue(s, index)
            Return index

        End Function

        ''' <summary>
        ''' Finds an item by text.  This overload adds the ability to specify the index at which to start looking for a match.
        ''' </summary>
        ''' <param name="s">Item text to search for.</param>
        ''' <param name="startIndex">Index at which to start searching for the search string, <i>s</i>.</param>
        ''' <returns>Index of the item or -1 if no match could be found.</returns>
        ''' <remarks>
        ''' <p class="body">The FindString method finds an item starting with the text specified by <i>s</i>. You can also pass an index to start the search at a
        ''' specific column. When a match is found, the item is returned with no change in the selected item. When a match is not found, the
        ''' original search string in the <see cref="EditorWithComboBase.TextBox"/> is returned.</p>
        ''' </remarks>
        Public Overrides Function FindString(ByVal s As String, ByVal startIndex As Integer) As Integer

            If Me.FontNameEditor.InternalValueList.ValueListItems.Count = 0 Then
                Me.RefreshList()
            End If

            ' The start index seeds the search and is what comes back if GetValue leaves it
            ' unchanged.
            Dim index As Integer = startIndex
            Me.FontNameEditor.ValueList.GetValue(s, index)
            Return index

        End Function

        ''' <summary>
        ''' Finds an item by exact text.
        ''' </summary>
        ''' <param name="s">Item text to search for.</param>
        ''' <returns>Index of the item or -1 if no match could be found.</returns>
        ''' <remarks>
        ''' <p class="body">The FindStringExact method finds an item exactly matching the text specified by <i>s</i>. You can also pass an index to start the search at a
        ''' specific column. When a match is found, the item is returned with no change in the selected item. When a match is not found, the
        ''' original search string in the <see cref="EditorWithComboBase.TextBox"/> is returned.</p>
        ''' </remarks>
        Public Overrides Function FindStringExact(ByVal s As String) As Integer

            If Me.FontNameEditor.InternalValueList.ValueListItems.Count = 0 Then
                Me.RefreshList()
            End If

            Dim index As Integer = -1
            Dim value As Object = Nothing
            value = Me.FontNameEditor.ValueList.GetValue(s, index)

            ' GetValue may match by prefix, so the display text is compared again with
            ' case-sensitive String.Equals. Example: "Aria" can locate an "Arial" item, but Equals
            ' fails and -1 is returned.
            If value Is Nothing OrElse -1 = index Then
                Return -1
            Else
                If s.Equals(Me.FontNameEditor.InternalValueList.ValueListItems(index).DisplayText) Then
                    Return index
                Else
                    Return -1
                End If
            End If

        End Function

        ''' <summary>
        ''' Finds an item by exact text. This overload adds the ability to specify the index at which to start looking for a match.
        ''' </summary>
        ''' <param name="s">Item text to search for.</param>
        ''' <param name="startIndex">Index at which to start searching for the search string, <i>s</i>.</param>
        ''' <returns>Index of the item or -1 if no match could be found.</returns>
        ''' <remarks>
        ''' <p class="body">The FindStringExact method finds an item exactly matching the text specified by <i>s</i>. You can also pass an index to start the search at a
        ''' specific column. When a match is found, the item is returned with no change in the selected item. When a match is not found, the
        ''' original search string in the <see cref="EditorWithComboBase.TextBox"/> is returned.</p>
        ''' </remarks>
        Public Overrides Function FindStringExact(ByVal s As String, ByVal startIndex As Integer) As Integer

            If Me.FontNameEditor.InternalValueList.ValueListItems.Count = 0 Then
                Me.RefreshList()
            End If

            Dim index As Integer = startIndex
            Dim value As Object = Nothing
            value = Me.FontNameEditor.ValueList.GetValue(s, index)

            ' Same exact-match filter as the overload above, starting from startIndex.
            If value Is Nothing OrElse -1 = index Then
                Return -1
            Else
                If s.Equals(Me.FontNameEditor.InternalValueList.ValueListItems(index).DisplayText) Then
                    Return index
                Else
                    Return -1
                End If
            End If

        End Function

#End Region 'FindString methods

#Region "OnSubObjectPropChanged"

        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChangeInfo As PropChangeInfo)
            ' Only a FontData change on a ValueList appearance refreshes the list, since items
            ' render in their own fonts. Trigger is checked for Nothing before PropId is read.
            If TypeOf propChangeInfo.Source Is ValueList AndAlso propChangeInfo.Trigger IsNot Nothing AndAlso DirectCast(propChangeInfo.Trigger.PropId, AppearancePropIds) = AppearancePropIds.FontData Then
                Me.FontNameEditor.RefreshList()
            End If

            MyBase.OnSubObjectPropChanged(propChangeInfo)
        End Sub

#End Region 'OnSubObjectPropChanged

#Region "SynchronizeEditorProperties"

        Protected Friend Overrides Sub SynchronizeEditorProperties()
            Dim fontNameEditor As FontNameEditor = TryCast(Me.EditorWithCombo, FontNameEditor)
            Dim fontProvidedEditor As FontNameEditor = TryCast(Me.EditorWithComboCopy, FontNameEditor)

            ' The copy takes its settings from the control's editor before the base class
            ' synchronizes the rest.
            fontProvidedEditor.ShowFontNamesInFont = fontNameEditor.ShowFontNamesInFont
            fontProvidedEditor.ShowFontTypeIndicator = fontNameEditor.ShowFontTypeIndicator

            MyBase.SynchronizeEditorProperties()
        End Sub

#End Region 'SynchronizeEditorProperties

#Region "CreateEditorWithText override methods"

        ''' <summary>
        ''' Creates a new editor instance to provide a new <see cref="EmbeddableEditorBase"/> instance to support the <see cref="UltraFontNameEditor"/> functionality.
        ''' </summary>
        Protected Overrides Function CreateEditorWithText() As EditorWithText
            ' Both overloads must return a FontNameEditor, because FontNameEditor and
            ' FontNameEditorCopy cast to it.
            Return New FontNameEditor()
        End Function

        ''' <summary>
        ''' Creates a new editor instance to provide a new <see cref="EmbeddableEditorBase"/> instance to support the <see cref="UltraFontNameEditor"/> functionality.
        ''' </summary>
        ''' <param name="owner">The editor's owner.</param>
        Protected Overrides Function CreateEditorWithText(ByVal owner As Infragistics.Win.EmbeddableEditorOwnerBase) As EditorWithText
            Return New FontNameEditor(owner)
        End Function

#End Region 'CreateEditorWithText override methods

#End Region ' New methods

    End Class 'UltraFontNameEditor

End Namespace
