Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinEditors
    ' This control has been effectively flattened from
    ' UltraTimeZoneEditor->UltraComboEditor->EditorControl->MinDesignControl
    ' to
    ' UltraTimeZoneEditor->UltraComboEditor
    ' In this regard it is conceptually more consistent with
    ' the TimeZoneEditor class
    <ToolboxBitmap(GetType(UltraTimeZoneEditor)), _
    DefaultProperty("Text"), _
    DefaultEvent("ValueChanged"), _
    Designer(GetType(UltraComboEditorDesigner), GetType(System.ComponentModel.Design.IDesigner))> _
    Public Class UltraTimeZoneEditor
        Inherits UltraComboEditor
        Implements IProvidesEmbeddableEditor, Infragistics.Shared.IUltraLicensedComponent

#Region "Constants "

        '
        ' Default constant values
        '
        Private Const defaultShowFontTypeIndicator As Boolean = True
        ''' <summary>
        ''' Unused in this class, alongside defaultShowFontTypeIndicator.
        ''' </summary>
        Private Const defaultShowTimeZonesInFont As Boolean = True

#End Region 'Constants

#Region "Member Variables "

        Private license As UltraLicense = Nothing

#End Region 'Member Variables

#Region "Constructor "

        Public Sub New()
            Try
                ' As in UltraTextEditor, a missing license file leaves license as Nothing, and
                ' other validation exceptions propagate.
                Me.license = TryCast(System.ComponentModel.LicenseManager.Validate(GetType(UltraTimeZoneEditor), Me), UltraLicense)
            Catch ex As System.IO.FileNotFoundException
            End Try
        End Sub

#End Region 'Constructor

#Region "Internal Properties used to access the TimeZoneEditor and the TimeZoneEditorCopy"

        ''' <summary>
        ''' Override this property and return the Editor as a TimeZoneEditor.
        ''' </summary>
        ''' <value>Returns the Editor in use.</value>
        Protected Friend Overridable ReadOnly Property TimeZoneEditor() As TimeZoneEditor
            Get
                ' CreateEditorWithText always builds a TimeZoneEditor, so this cast succeeds once
                ' the editor exists. It is Nothing before that.
                Return TryCast(Me.EditorWithCombo, TimeZoneEditor)
            End Get
        End Property

        ''' <summary>
        ''' Overridden Property: Returns the default ValueList instance to the base
        '''     EditorWithCombo.  Used by EditorWithCombo when the ValueListInstance is
        '''     set to Nothing.
        ''' </summary>
        ''' <value>Returns the basic .NET ListItems Collection.</value>
        Protected Friend Overrides ReadOnly Property ValueList() As ValueList
            Get
                ' The base combo uses this list when no ValueList instance is set, so the combo
                ' always shows the editor's time zone list.
                Return Me.TimeZoneEditor.InternalValueList
            End Get
        End Property

        ''' <summary>
        ''' ReadOnlyProperty: Returns a reference to the currently
        ''' provided editor that is held by the control. This is used
        ''' to access properties directly on the provided editor 
        ''' instance being used by the control. Note: This property 
        ''' will return nothing if the control doesn not currently 
        ''' reference an active editor instance.
        ''' </summary>
        ''' <value>Returns the EditorWithCombo instance used by the UltraComboEditor.</value>
        Friend ReadOnly Property TimeZoneEditorCopy() As TimeZoneEditor
            Get
                ' Nothing when the control holds no provided editor. Callers must check before
                ' using it.
                Return TryCast(Me.ProvidedEditor, TimeZoneEditor)
            End Get
        End Property

#End Region 'Internal Properties used to access the TimeZoneEditor and the TimeZoneEditorCopy

#Region "UltraComboEditor Overrides"

        Protected Friend Overrides ReadOnly Property DefaultDropDownListWidth() As Integer
            Get
                Return -1
            End Get
        End Property

        ''' <summary>
        ''' Returns the default value for the HasMRUList property.
        ''' </summary>
        Protected Friend Overrides ReadOnly Property DefaultHasMRUList() As Boolean
            Get
                ' The MRU list is off by default. DefaultMaxMRUItems below only matters if it is
                ' turned on.
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Returns the default value for the MaxMRUItems property.
        ''' </summary>
        ''' <value>The default value for the MaxMRUItems property.</value>
        Protected Friend Overrides ReadOnly Property DefaultMaxMRUItems() As Integer
            Get
                Return 5
            End Get
        End Property

        ''' <summary>
        ''' Returns the default value for the MaxDropDownItems property.
        ''' </summary>
        ''' <value>The default value for the MaxDropDownItems property.</value>
        Protected Friend Overrides ReadOnly Property DefaultMaxDropDownItems() As Integer
            Get
                Return 15
            End Get
        End Property

        ''' <summary>
        ''' Overridden Property: Returns the default value for the DropDownStyle property to
        '''     be used by the EditorWithCombo's ComboControl.  Used by EditorWithCombo when
        '''     the DropDownStyle is set to Default.
        ''' </summary>
        ''' <value>The default value for the DropDownStyle property.</value>
        Protected Friend Overrides ReadOnly Property DefaultDropDownStyle() As DropDownStyle
            Get
                ' Selection is limited to the listed time zones by default, rather than free text.
                Return DropDownStyle.DropDownList
            End Get
        End Property

#End Region 'UltraComboEditor Overrides

#Region "Combo Box Properties Shadowed to make them unavailable"

        ''' <summary>
        ''' Hidden from the property grid and from designer serialization, because RefreshList
        ''' rebuilds the items and any items persisted at design time would not survive.
        ''' </summary>
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Overrides ReadOnly Property Items() As ValueListItemsCollection
            Get
                Return MyBase.Items
            End Get
        End Property

#End Region 'Combo Box Properties Shadowed to make them unavailable

#Region "On... methods that are overridden"

        ''' <summary>
        ''' Called when the edit area is entered.
        ''' </summary>
        ''' <param name="e">An EventArgs that contains the event data.</param>
        Protected Overrides Sub OnEnter(ByVal e As EventArgs)
            ' Base processing runs first, so the editor's text exists before it is selected.
            MyBase.OnEnter(e)

            If Me.AlwaysInEditMode Then
                ' With AlwaysInEditMode, entering the control selects all of its text, so typing
                ' replaces the shown zone.
                CType(Me.EditorWithCombo.TextBox, TextBoxBase).SelectAll()
            End If
        End Sub

        ''' <summary>
        ''' Indicates that the creation of the control has completed.
        ''' </summary>
        Protected Overrides Sub OnCreateControl()
            ' The list is refreshed after base creation so it reflects the current system zones,
            ' even if OnBeginInit already filled it.
            MyBase.OnCreateControl()

            ' Always have a current ValueList of TimeZones when the 
            ' control is created
            Me.RefreshList()

            ' -1 means no item was selected during initialisation, so an explicit selection is
            ' never overwritten.
            If (MyBase.cachedSelectedIndex) = -1 Then
                ' Since the control is not initialized with a text value
                ' set the value to the current time zone.

                Dim currentTimeZone As TimeZoneInfo = Me.TimeZoneEditor.FindByStandardName(System.TimeZone.CurrentTimeZone.StandardName)
                ' If no listed zone has that standard name, Text becomes empty rather than
                ' throwing.
                Dim timeZoneString As String = If(Not currentTimeZone Is Nothing, currentTimeZone.DisplayName, String.Empty)
                Me.Text = timeZoneString

            End If

        End Sub

#End Region 'On... methods that are overridden

#Region "BeginInit Override"

        ''' <summary>
        ''' Called at the start of initialization. Calls the RefreshList method.
        ''' </summary>
        ''' <remarks>OnCreateControl will be called next in the Intialization sequence.</remarks>
        Protected Overrides Sub OnBeginInit()

            ' The list is filled at the start of initialisation so values assigned during
            ' initialisation have items to match.
            MyBase.OnBeginInit()

            ' Always have a current ValueList of TimeZones when the 
            ' control is initialized
            Me.RefreshList()

        End Sub

#End Region ' BeginInit Override

#Region "IProvidesEmbeddableEditor interface members"

        Private ReadOnly Property IProvidesEmbeddableEditor_Editor() As EmbeddableEditorBase Implements IProvidesEmbeddableEditor.Editor
            Get
                Dim iee As IProvidesEmbeddableEditor = Me

                If iee IsNot Nothing Then
                    Return Me.TimeZoneEditorCopy
                End If

                Return Nothing
            End Get
        End Property

#End Region 'IProvidesEmbeddableEditor interface members

#Region "IUltraLicensedComponent interface members"

        Private ReadOnly Property IUltraLicensedComponent_License() As UltraLicense Implements IUltraLicensedComponent.License
            Get
                Return Me.license
            End Get
        End Property

#End Region 'IUltraLicensedComponent interface members

#Region "RefreshList Methods"

        ''' <summary>
        ''' The list belongs to the TimeZoneEditor, and this control delegates the rebuild to it.
        ''' </summary>
        Public Overrides Sub RefreshList()
            ' Refresh the list in the Editor 
            Me.TimeZoneEditor.RefreshList()
        End Sub

        Public Overrides Function FindString(ByVal s As String) As Integer
            ' An empty list is rebuilt on demand, so searches work before the control has been
            ' created.
            If 0 = Me.TimeZoneEditor.InternalValueList.ValueListItems.Count Then
                Me.RefreshList()
            End If

            ' Starts at -1, so -1 comes back when GetValue leaves it unchanged.
            Dim result As Integer = -1

            ' ValueList method will index (find) the Text
            ' passed in 
            Me.TimeZoneEditor.ValueList.GetValue(s, result)

            Return result
        End Function

        Public Overrides Function FindString(ByVal s As String, ByVal startIndex As Integer) As Integer
            If 0 = Me.TimeZoneEditor.InternalValueList.ValueListItems.Count Then
                Me.RefreshList()
            End If

            ' The search result is seeded with startIndex instead of -1. When GetValue leaves it
            ' unchanged, startIndex itself is returned.
            Dim result As Integer = startIndex

            ' ValueList method will index (find) the Text
            ' passed in 
            Me.TimeZoneEditor.ValueList.GetValue(s, result)

            Return result
        End Function

        Public Overrides Function FindStringExact(ByVal s As String) As Integer
            If 0 = Me.TimeZoneEditor.InternalValueList.ValueListItems.Count Then
                Me.RefreshList()
            End If

            Dim result As Integer = -1

            ' If we find something return it if if matches exactly
            Dim valueListItem As Object = Nothing
            ' GetValue alone may report a looser match, so the returned index is checked against
            ' the item's display text below.
            valueListItem = Me.TimeZoneEditor.ValueList.GetValue(s, result)

            ' See if the value found matches exactly, if not return -1
            If valueListItem Is Nothing OrElse result = -1 Then
                Return -1
            End If

            ' String.Equals is ordinal and case-sensitive. For example, a partial or differently
            ' cased name returns -1 even though GetValue found an item.
            If s.Equals(Me.TimeZoneEditor.InternalValueList.ValueListItems(result).DisplayText) Then
                Return result
            End If

            Return -1
        End Function

        Public Overrides Function FindStringExact(ByVal s As String, ByVal startIndex As Integer) As Integer
            If 0 = Me.TimeZoneEditor.InternalValueList.ValueListItems.Count Then
                Me.RefreshList()
            End If

            Dim result As Integer = startIndex

            ' If we find something return it if if matches exactly
            Dim valueListItem As Object = Nothing
            ' Same lookup as the single-argument overload, but the search result is seeded with
            ' startIndex.
            valueListItem = Me.TimeZoneEditor.ValueList.GetValue(s, result)

            ' See if the value found matches exactly, if not return -1
            If valueListItem Is Nothing OrElse result = -1 Then
                Return -1
            End If

            ' The same ordinal, case-sensitive check confirms the match is exact.
            If s.Equals(Me.TimeZoneEditor.InternalValueList.ValueListItems(result).DisplayText) Then
                Return result
            End If

            Return -1
        End Function

#End Region 'RefreshList Methods

#Region "FindByStandardName method"

        Public Function FindByStandardName(ByVal standardName As String) As TimeZoneInfo
            ' May return Nothing when no zone has that standard name, as OnCreateControl allows
            ' for.
            Return Me.TimeZoneEditor.FindByStandardName(standardName)
        End Function

#End Region 'FindByStandardName method

#Region "OnSubObjectPropChageMethod"

        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChangeInfo As Infragistics.Shared.PropChangeInfo)
            ' Only appearance changes coming from a ValueList with a trigger are inspected.
            ' Everything else goes straight to the base.
            If TypeOf (propChangeInfo.Source) Is ValueList AndAlso Not (propChangeInfo.Trigger) Is Nothing Then

                ' If the font was changed then call RefreshList if necessary
                If CType(propChangeInfo.Trigger.PropId, AppearancePropIds) = AppearancePropIds.FontData Then
                    ' A font change on the list's appearance rebuilds the time zone list.
                    Me.TimeZoneEditor.RefreshList()
                End If
            End If

            ' Call the Control's method too
            MyBase.OnSubObjectPropChanged(propChangeInfo)
        End Sub

#End Region 'OnSubObjectPropChageMethod

#Region "Abstract Optional Methods"

        ''' <summary>
        ''' Creates and returns an instance of the editor used to by the control.
        ''' </summary>
        ''' <returns>An instance of a class the derives from EditorWithText and implements exceptable logic and setup.</returns>
        Protected Overrides Function CreateEditorWithText() As EditorWithText
            ' Every editor this control creates is a TimeZoneEditor. The TimeZoneEditor property
            ' depends on this.
            Return New TimeZoneEditor()
        End Function

        ''' <summary>
        ''' Creates and returns an instance of the editor.  Overload accepts a owner object in the constructor to setup owner link object.
        ''' </summary>
        ''' <param name="owner">The owner object that will be used as the link to this editors owner context.</param>
        ''' <returns>A new TimeZoneEditor linked to the owner.</returns>
        Protected Overrides Function CreateEditorWithText(ByVal owner As EmbeddableEditorOwnerBase) As EditorWithText
            Return New TimeZoneEditor(owner)
        End Function

#End Region 'Abstract Optional Methods

    End Class 'UltraTimeZoneEditor

End Namespace
