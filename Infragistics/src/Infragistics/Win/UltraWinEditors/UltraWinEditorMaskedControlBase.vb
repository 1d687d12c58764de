' Supplies the shared behaviour of the masked text editor controls on top of
' EditorButtonControlBase. Text, selection, spin and clipboard work is delegated to the
' EditorWithMask that a subclass returns from GetEditor. Subclasses also supply value access, the
' owner, the UI element, auto-sizing and entry into edit mode through the abstract members.
' Setters store the new value, push it to the editor where one applies, and call NotifyPropChange
' only when the value really changes. Text and the clipboard commands behave differently depending
' on whether the editor is in edit mode.
Imports System
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization
Imports System.CodeDom
Imports System.Windows.Forms

Namespace Infragistics.Win.UltraWinEditors

    ' ================================================================================
    ' Class hierarchy
    '
    '    EditorButtonControlBase
    '         UltraWinEditorMaskedControlBase
    '             UltraMaskedEdit
    '             UltraDateTimeEditor
    '             UltraNumericEditorBase  
    '                  UltraNumericEditor 
    ' ===============================================================================    

    ''' <summary>
    ''' Base class which derives from EditorButtonControlBase and implements functionality
    ''' required by all text based editors that support the masking
    ''' </summary>
    Public MustInherit Class UltraWinEditorMaskedControlBase
        Inherits EditorButtonControlBase
        Implements ISupportInitialize

#Region " Constants" 

        ''' <summary>
        ''' The default for AutoSize is True; ResetAutoSize restores it and ShouldSerializeAutoSize
        ''' compares against it.
        ''' </summary>
        Private Shared ReadOnly defaultAutoSize As Boolean = True
        Private Const defaultAlwaysInEditMode As Boolean = False
#End Region

#Region " Member Variables "

        ''' <summary>
        ''' Backing field for ReadOnly; within this class it is only stored and announced.
        ''' </summary>
        Private isReadOnly As Boolean = False

        ''' <summary>
        ''' True between BeginInit and EndInit, and exposed through IsInitializing.
        ''' </summary>
        Private initializing As Boolean = False

        Private autoSizeValue As Boolean = defaultAutoSize
        Private alwaysInEditModeValue As Boolean = defaultAlwaysInEditMode
        ''' <summary>
        ''' Filled lazily by ParentForm and reused afterwards; nothing in this class clears it.
        ''' </summary>
        Private cachedParentForm As Form = Nothing
        Private tabNavigationValue As Infragistics.Win.UltraWinMaskedEdit.MaskedEditTabNavigation = Infragistics.Win.UltraWinMaskedEdit.MaskedEditTabNavigation.NextSection

#End Region

#Region " Abstract Methods "

        ''' <summary>
        ''' Returns the EditorWithMask used by the control.
        ''' </summary>
        Protected Friend MustOverride Function GetEditor() As EditorWithMask
        Protected Friend MustOverride Function GetMaskDisplayMode() As Infragistics.Win.UltraWinMaskedEdit.MaskMode
        Protected Friend MustOverride Function GetNullable() As Boolean
        Protected Friend MustOverride Function GetNullText() As String
        ''' <summary>
        ''' GetValue and SetValue carry the value that Text converts to and from whenever the editor
        ''' is not in edit mode.
        ''' </summary>
        Protected Friend MustOverride Function GetValue() As Object
        Protected Friend MustOverride Sub SetValue(ByVal newVal As Object)
        Protected Friend MustOverride Function GetUIElement() As UIElement
        ''' <summary>
        ''' Called each time AutoSize is set, after every size change while AutoSize is on, and
        ''' after every font or parent font change.
        ''' </summary>
        Protected Friend MustOverride Sub AutoSizeControl()
        ''' <summary>
        ''' Gets the owner for the underlying editor
        ''' </summary>
        Protected Friend MustOverride Function GetOwner() As EmbeddableEditorOwnerBase
        ''' <summary>
        ''' Called when AlwaysInEditMode is switched on and when a disabled AlwaysInEditMode control
        ''' is enabled again; both callers ignore its Boolean result.
        ''' </summary>
        Friend MustOverride Function EnterEditMode() As Boolean
#End Region

#Region "Standard VB editor control properties"


        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property SelectedText() As String
            Get
                Return GetEditor.SelectedText
            End Get
            Set(ByVal Value As String)
                ' VB string comparison treats Nothing as an empty string, so assigning Nothing
                ' over an empty selection changes nothing and raises no notification.
                If Value <> GetEditor.SelectedText Then
                    GetEditor.SelectedText = Value
                    NotifyPropChange(PropertyID.SelectedText)
                End If
            End Set
        End Property

        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property SelectionStart() As Integer
            Get
                Return GetEditor.SelectionStart
            End Get
            Set(ByVal Value As Integer)
                ' Negative values are ignored without an error, and so are unchanged ones. For
                ' example, setting -1 leaves the editor's start where it was and raises no
                ' notification.
                If Value <> GetEditor.SelectionStart AndAlso Value >= 0 Then
                    GetEditor.SelectionStart = Value
                    NotifyPropChange(PropertyID.SelectionStart)
                End If
            End Set
        End Property

        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property SelectionLength() As Integer
            Get
                Return GetEditor.SelectionLength
            End Get
            Set(ByVal Value As Integer)
                ' Negative or unchanged lengths are dropped silently, just as in SelectionStart.
                If Value <> GetEditor.SelectionLength AndAlso Value >= 0 Then
                    GetEditor.SelectionLength = Value
                    NotifyPropChange(PropertyID.SelectionLength)
                End If
            End Set
        End Property

        <DefaultValue(False), _
        LocalizedDescription("LD_UltraWinEditorMaskedControlBase_P_SpinWrap"), _
       LocalizedCategory("LC_Behavior")> _
               Public Property SpinWrap() As Boolean

            Get
                Return Me.GetEditor.SpinWrap
            End Get

            Set(ByVal value As Boolean)
                Dim editor As EditorWithMask = Me.GetEditor

                If value <> editor.SpinWrap Then
                    editor.SpinWrap = value

                    ' An external editor, when present, gets the same setting so both editors wrap
                    ' alike; the DirectCast throws if that editor is not an EditorWithMask.
                    If Me.HasExternalEditor Then
                        DirectCast(Me.ExternalEditor, EditorWithMask).SpinWrap = value
                    End If

                    Me.NotifyPropChange(PropertyID.SpinWrap)
                End If
            End Set
        End Property

        <System.ComponentModel.DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        EditorBrowsable(EditorBrowsableState.Never), _
        Browsable(False)> _
        Public Overrides Property Text() As String
            Get
                ' In edit mode the text is read straight from the editor with both prompts and
                ' literals; otherwise the stored value is formatted by the editor through the
                ' owner.
                If Me.GetEditor.IsInEditMode Then
                    Return Me.GetEditor.GetText(UltraWinMaskedEdit.MaskMode.IncludeBoth)
                Else
                    Dim value As Object = Me.GetValue()
                    Return Me.GetEditor.DataValueToText(value, Me.GetOwner, Me)
                End If

            End Get
            Set(ByVal Value As String)

                ' BR02923
                If Me.GetEditor.IsInEditMode Then

                    ' In edit mode the string goes to the editor as its text and no TextChanged is
                    ' raised here; outside edit mode it becomes the value and TextChanged is
                    ' raised explicitly.
                    Me.GetEditor.SetText(Value)

                Else

                    Me.SetValue(Value)
                    MyBase.OnTextChanged(New System.EventArgs())

                End If
            End Set
        End Property

        <LocalizedCategory("LC_Behavior"), _
        LocalizedDescription("LD_UltraTextEditor_P_ReadOnly")> _
        Public Property [ReadOnly]() As Boolean
            Get
                Return Me.isReadOnly
            End Get
            Set(ByVal Value As Boolean)
                If Value <> Me.isReadOnly Then
                    Me.isReadOnly = Value
                    Me.NotifyPropChange(PropertyID.[ReadOnly])
                End If
            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetReadOnly()
            ' Resetting through the property raises the notification only if the flag was True;
            ' the children are then dirtied so the element lays out again.
            Me.[ReadOnly] = False
            Dim element As UIElement = Me.GetUIElement
            If element IsNot Nothing Then
                element.DirtyChildElements()
            End If
        End Sub

        <LocalizedCategory("LC_Behavior"), _
        LocalizedDescription("LD_UltraNumericEditorBase_P_AutoSize")> _
        Public Shadows Property AutoSize() As Boolean
            Get
                Return Me.autoSizeValue
            End Get
            Set(ByVal Value As Boolean)
                If Value <> Me.autoSizeValue Then
                    Me.autoSizeValue = Value
                    ' AutoSizeControl runs before the notification, so listeners see the size
                    ' already adjusted.
                    Me.AutoSizeControl()
                    Me.NotifyPropChange(PropertyID.AutoSize)
                End If
            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetAutoSize()
            ' Unlike ResetReadOnly, this writes the field directly, so neither AutoSizeControl nor
            ' NotifyPropChange runs; only the children are dirtied.
            Me.autoSizeValue = UltraWinEditorMaskedControlBase.defaultAutoSize
            Dim element As UIElement = Me.GetUIElement()

            If element IsNot Nothing Then
                element.DirtyChildElements()
            End If
        End Sub

        Protected Function ShouldSerializeAutoSize() As Boolean
            ' Serialized only when the value differs from the True default.
            Return Me.autoSizeValue <> UltraWinEditorMaskedControlBase.defaultAutoSize
        End Function

        <LocalizedDescription("LD_UltraNumericEditorBase_P_AlwaysInEditMode"), _
         LocalizedCategory("LC_Behavior")> _
        Public Property AlwaysInEditMode() As Boolean
            Get
                Return Me.alwaysInEditModeValue
            End Get
            Set(ByVal Value As Boolean)
                If Me.alwaysInEditModeValue <> Value Then
                    Me.alwaysInEditModeValue = Value
                    Me.NotifyPropChange(PropertyID.AlwaysInEditMode)

                    ' Turning the mode on enters edit mode at once, while turning it off does not
                    ' leave edit mode here.
                    If Me.alwaysInEditModeValue Then
                        Me.EnterEditMode()
                    End If

                    If Me.GetUIElement IsNot Nothing Then
                        Me.GetUIElement().DirtyChildElements()
                    End If
                End If
            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetAlwaysInEditMode()
            Me.AlwaysInEditMode = UltraWinEditorMaskedControlBase.defaultAlwaysInEditMode
        End Sub

        Public Property TabNavigation() As Infragistics.Win.UltraWinMaskedEdit.MaskedEditTabNavigation
            Get
                Return Me.tabNavigationValue

            End Get

            Set(ByVal value As Infragistics.Win.UltraWinMaskedEdit.MaskedEditTabNavigation)
                If Me.tabNavigationValue <> value Then
                    Me.tabNavigationValue = value

                    ' The editor receives the value only when an internal editor exists; otherwise
                    ' the field alone holds it.
                    If Me.HasInternalEditor Then
                        Me.GetEditor().TabNavigation = value
                    End If

                    Me.NotifyPropChange(PropertyID.TabNavigation)
                End If
            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetTabNavigation()
            ' DefaultTabNavigation is overridable, so a subclass with another default is reset to
            ' its own default and serialized against it.
            Me.TabNavigation = Me.DefaultTabNavigation
        End Sub

        Protected Function ShouldSerializeTabNavigation() As Boolean
            Return Me.TabNavigation <> Me.DefaultTabNavigation
        End Function



#End Region

#Region "Commands"

        ''' <summary>
        ''' Retrieves the parent form of the editor element
        ''' </summary>
        Friend ReadOnly Property ParentForm() As Form
            Get
                ' The form is looked up once through TextEditorControlBase.GetParentForm and
                ' cached for later calls.
                If Me.cachedParentForm Is Nothing Then
                    Me.cachedParentForm = TextEditorControlBase.GetParentForm(Me)
                End If

                Return Me.cachedParentForm
            End Get

        End Property


        Protected Overridable ReadOnly Property DefaultTabNavigation() As Infragistics.Win.UltraWinMaskedEdit.MaskedEditTabNavigation
            Get
                Return Infragistics.Win.UltraWinMaskedEdit.MaskedEditTabNavigation.NextSection
            End Get
        End Property

        Public Sub SelectAll()

            ' Focus is tried first to bring the editor into edit mode; the second check returns if
            ' edit mode still was not reached.
            If Not Me.GetEditor.IsInEditMode Then
                Me.Focus()
            End If

            If Not Me.GetEditor.IsInEditMode Then
                Return
            End If

            ' In edit mode Text includes prompts and literals, so the whole masked text is
            ' selected. For example, a 10-character text gives start 0 and length 10; empty text
            ' returns before any selection change.
            Dim str As String = Me.Text

            If str.Length = 0 Then
                Return
            End If

            Me.SelectionStart = 0
            Me.SelectionLength = str.Length

        End Sub

        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property CurrentState() As Infragistics.Win.UltraWinMaskedEdit.MaskedEditState
            Get
                Return Me.GetEditor.CurrentState
            End Get
        End Property

        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property KeyActionMappings() As Infragistics.Win.UltraWinMaskedEdit.KeyActionMappings
            Get
                Return Me.GetEditor.KeyActionMappings
            End Get
        End Property

        ''' <summary>
        ''' Allows the selection, cut, copy for paste to be overidden.
        ''' </summary>
        ''' <param name="actionCode"></param>
        ''' <param name="shift"></param>
        ''' <param name="control"></param>
        ''' <returns>Returns false if the action was processed, otherwise 
        ''' true indicating that the base Masked Edit control should processs it.</returns>
        Public Overridable Function PerformAction(ByVal actionCode As Infragistics.Win.UltraWinMaskedEdit.MaskedEditAction, ByVal shift As Boolean, ByVal control As Boolean) As Boolean
            ' The result comes straight from the editor, so overrides can intercept an action
            ' before it reaches the editor.
            Return Me.GetEditor.PerformAction(actionCode, shift, control)
        End Function

        ''' <summary>
        ''' Copies the selected text of the edit control to the clipboard
        ''' </summary>
        ''' <remarks>If the editor is not in edit mode no exception is generated and no action is take</remarks>
        Public Sub Copy()
            ' Outside edit mode this is a silent no-op, and Cut and Paste below follow the same
            ' rule.
            If Me.GetEditor.IsInEditMode Then
                Me.GetEditor.Copy()
            End If
        End Sub

        ''' <summary>
        ''' Cuts the selected text from the edit control and places it on the clipboard
        ''' </summary>
        ''' <remarks>If the editor is not in edit mode no exception is generated and no action is take</remarks>
        Public Sub Cut()
            If Me.GetEditor.IsInEditMode Then
                Me.GetEditor.Cut()
            End If
        End Sub

        ''' <summary>
        ''' Pastes the any text from the clipboard at the current insertion point
        ''' </summary>
        ''' <remarks>If the editor is not in edit mode no exception is generated and no action is take</remarks>
        Public Sub Paste()
            If Me.GetEditor.IsInEditMode Then
                Me.GetEditor.Paste()
            End If
        End Sub


#End Region  ' Commands

#Region "ISupportInitialize Interface Implementation"

        Private Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
            ' The flag is set before the hook, so OnBeginInit overrides already see IsInitializing
            ' as True; EndInit clears it before OnEndInit, so that hook sees False.
            Me.initializing = True
            Me.OnBeginInit()
        End Sub

        Private Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
            Me.initializing = False
            Me.OnEndInit()
        End Sub

        Protected Overridable Sub OnBeginInit()
        End Sub

        Protected Overridable Sub OnEndInit()
        End Sub


        Friend ReadOnly Property IsInitializing() As Boolean
            Get

                Return Me.initializing

            End Get
        End Property

#End Region ' ISupportInitialize Interface Implementation

#Region " Overridden Properties/Methods "

        Protected Overrides ReadOnly Property SupportsEditorWithMask() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Overrides the base class to position embeddable elements
        ''' </summary>
        ''' <param name="e"></param>
        Protected Overrides Sub OnSizeChanged(ByVal e As System.EventArgs)
            ' The base runs first, and only then is the size corrected when AutoSize is on.
            MyBase.OnSizeChanged(e)

            ' AutoSizeControl
            If Me.AutoSize Then
                Me.AutoSizeControl()
            End If

        End Sub

        Protected Overrides Sub OnEnabledChanged(ByVal e As EventArgs)

            MyBase.OnEnabledChanged(e)

            ' Disabling the control leaves edit mode through ExitEditMode(True, True). Enabling it
            ' again puts an AlwaysInEditMode control back into edit mode.
            If Not Me.Enabled AndAlso Me.GetEditor.IsInEditMode Then
                Me.GetEditor.ExitEditMode(True, True)
            ElseIf Me.Enabled AndAlso Me.AlwaysInEditMode AndAlso Not Me.GetEditor.IsInEditMode Then
                Me.EnterEditMode()
            End If
        End Sub

        Protected Overrides Sub OnFontChanged(ByVal e As System.EventArgs)
            MyBase.OnFontChanged(e)

            ' Font changes call AutoSizeControl even when AutoSize is off, unlike OnSizeChanged;
            ' the children are then dirtied with True so the layout is rebuilt.
            Me.AutoSizeControl()

            If Me.ControlUIElement IsNot Nothing Then
                Me.ControlUIElement.DirtyChildElements(True)
            End If

        End Sub

        Protected Overrides Sub OnParentFontChanged(ByVal e As System.EventArgs)
            MyBase.OnParentFontChanged(e)
            ' A parent font change can alter the inherited font, so the same sizing and relayout
            ' follow as in OnFontChanged.
            Me.AutoSizeControl()

            If Me.ControlUIElement IsNot Nothing Then
                Me.ControlUIElement.DirtyChildElements(True)
            End If
        End Sub

        Protected Overrides ReadOnly Property InternalEditor() As EmbeddableEditorButtonBase
            Get
                ' The base class reaches the masked editor and its owner only through these two
                ' overrides, which forward to GetEditor and GetOwner.
                Return Me.GetEditor
            End Get
        End Property

        Protected Overrides ReadOnly Property EditorOwner() As EmbeddableEditorOwnerBase
            Get
                Return Me.GetOwner()
            End Get
        End Property

#End Region

    End Class

End Namespace
