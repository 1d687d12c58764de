' Stand-in for the control vendor's EmbeddableEditorOwnerBase (Infragistics.Win), which is not in the code base.
' An owner tells an embeddable editor, for one owner context, its value, data type, appearance and settings.
' Written from the callers in Infragistics: the members owners override and editors call, with the plain defaults an
' owner that overrides nothing gets.
Namespace Infragistics.Win

    Public MustInherit Class EmbeddableEditorOwnerBase

        Protected Sub New()
        End Sub

        Public MustOverride Function GetValue(ByVal ownerContext As Object) As Object

        ''' <summary>True when the owner accepts only values in its value list (False: any value).</summary>
        Public Overridable Function EnsureValueIsInList(ByVal ownerContext As Object) As Boolean
            Return False
        End Function

        Public Overridable Function GetDataType(ByVal ownerContext As Object) As Type
            Dim value As Object = Me.GetValue(ownerContext)
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return GetType(String)
            Return value.GetType()
        End Function

        Public Overridable Function GetControl(ByVal ownerContext As Object) As Control
            Return Nothing
        End Function

        Public Overridable Function GetEditor(ByVal ownerContext As Object) As EmbeddableEditorBase
            Return Nothing
        End Function

        Public Overridable Function GetEditorContext(ByVal ownerContext As Object) As Object
            Return Nothing
        End Function

        Public Overridable Sub SetEditorContext(ByVal ownerContext As Object, ByVal editorContext As Object)
        End Sub

        Public Overridable Function GetEditorElement(ByVal ownerContext As Object) As EmbeddableUIElementBase
            Return Nothing
        End Function

        Public Overridable ReadOnly Property DesignMode() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overridable Function IsEnabled(ByVal ownerContext As Object) As Boolean
            Return True
        End Function

        Public Overridable Function IsReadOnly(ByVal ownerContext As Object) As Boolean
            Return False
        End Function

        Public Overridable Function IsNullable(ByVal ownerContext As Object) As Boolean
            Return True
        End Function

        Public Overridable Function IsMultiLine(ByVal ownerContext As Object) As Boolean
            Return False
        End Function

        Public Overridable Function WrapText(ByVal ownerContext As Object) As Boolean
            Return Me.IsMultiLine(ownerContext)
        End Function

        Public Overridable Function IsHotTrackingEnabled(ByVal ownerContext As Object) As Boolean
            Return False
        End Function

        Public Overridable Function GetAutoEdit(ByVal ownerContext As Object) As Boolean
            Return False
        End Function

        Public Overridable Function MustSelectFromList(ownerContext As Object) As Boolean
            Return False
        End Function

        Public Overridable Function EnterEditModeOnClick(ByVal ownerContext As Object) As Boolean
            Return True
        End Function

        Public Overridable Function ShouldDrawFocus(ByVal ownerContext As Object) As Boolean
            Return False
        End Function

        Public Overridable Function ShowHotkeyPrefix(ByVal ownerContext As Object) As Boolean
            Return False
        End Function

        Public Overridable Function UseDefaultEditorCursor(ByVal ownerContext As Object) As Boolean
            Return True
        End Function

        Public Overridable Function DrawAsActive(ByVal ownerContext As Object) As DefaultableBoolean
            Return DefaultableBoolean.Default
        End Function

        Public Overridable Function GetDisplayStyle(ByVal ownerContext As Object) As EmbeddableElementDisplayStyle
            Return EmbeddableElementDisplayStyle.Default
        End Function

        Public Overridable Function GetBorderStyle(ByVal ownerContext As Object, ByRef borderStyle As UIElementBorderStyle) As Boolean
            Return False
        End Function

        Public Overridable Function GetButtonStyle(ByVal ownerContext As Object, ByRef buttonStyle As UIElementButtonStyle) As Boolean
            Return False
        End Function

        Public Overridable Function GetCharacterCasing(ByVal ownerContext As Object) As CharacterCasing
            Return CharacterCasing.Normal
        End Function

        Public Overridable Function GetContextMenu(ByVal ownerContext As Object) As ContextMenu
            Return Nothing
        End Function

        Public Overridable Function GetCachedGraphics(ByVal ownerContext As Object) As Graphics
            Return Nothing
        End Function

        Public Overridable Sub ReleaseCachedGraphics(ByVal g As Graphics)
        End Sub

        Public Overridable Function GetDropDownListOffset(ByVal ownerContext As Object) As Size
            Return Size.Empty
        End Function

        Public Overridable Function GetImageList(ByVal ownerContext As Object) As ImageList
            Return Nothing
        End Function

        Public Overridable Function GetImageTransparentColor(ByVal ownerContext As Object) As Color
            Return Color.Empty
        End Function

        Public Overridable Function GetSizeOfImages(ByVal ownerContext As Object, ByRef sizeOfImages As Size) As Boolean
            Return False
        End Function

        Public Overridable Function GetPadding(ByVal ownerContext As Object, ByRef size As Size) As Boolean
            Return False
        End Function

        Public Overridable Function GetMaskInfo(ByVal ownerContext As Object, ByRef mask As String, ByRef dataMode As UltraWinMaskedEdit.MaskMode, ByRef displayMode As UltraWinMaskedEdit.MaskMode, ByRef clipMode As UltraWinMaskedEdit.MaskMode) As Boolean
            Return False
        End Function

        Public Overridable Function GetMaxLength(ByVal ownerContext As Object, ByRef maxLength As Integer) As Boolean
            Return False
        End Function

        Public Overridable Function GetMaxValue(ByVal ownerContext As Object) As Object
            Return Nothing
        End Function

        Public Overridable Function GetMinValue(ByVal ownerContext As Object) As Object
            Return Nothing
        End Function

        Public Overridable Function GetNullText(ByVal ownerContext As Object, ByRef nullText As String) As Boolean
            Return False
        End Function

        Public Overridable Function GetPadChar(ByVal ownerContext As Object, ByRef padChar As Char) As Boolean
            Return False
        End Function

        Public Overridable Function GetPasswordChar(ByVal ownerContext As Object, ByRef passwordChar As Char) As Boolean
            Return False
        End Function

        Public Overridable Function GetPromptChar(ByVal ownerContext As Object, ByRef promptChar As Char) As Boolean
            Return False
        End Function

        Public Overridable Function GetShowInkButton(ByVal ownerContext As Object) As ShowInkButton
            Return ShowInkButton.Default
        End Function

        Public Overridable Function GetTextBoxScrollBars(ByVal ownerContext As Object) As ScrollBars
            Return ScrollBars.None
        End Function

        Public Overridable Function GetValueList(ByVal ownerContext As Object) As IValueList
            Return Nothing
        End Function

        Public Overridable Sub GetFormatInfo(ByVal ownerContext As Object, ByRef format As String, ByRef provider As IFormatProvider)
            format = Nothing
            provider = Nothing
        End Sub

        ''' <summary>ResolveAppearance for a standard area (no custom area name).</summary>
        Public Function ResolveAppearance(ByVal ownerContext As Object, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal area As EmbeddableEditorArea, ByVal hotTracking As Boolean) As Boolean
            Return Me.ResolveAppearance(ownerContext, appearance, requestedProps, area, hotTracking, Nothing)
        End Function

        Public Overridable Function ResolveAppearance(ByVal ownerContext As Object, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal area As EmbeddableEditorArea, ByVal hotTracking As Boolean, ByVal customArea As String) As Boolean
            Return False
        End Function

        Public Overridable Sub ShouldShowOverflowIndicator(ByVal ownerContext As Object, ByRef showOverflowIndicator As Boolean, ByRef showToolTip As Boolean, ByRef indicatorImage As Image)
            showOverflowIndicator = False
            showToolTip = False
            indicatorImage = Nothing
        End Sub

        Public Overridable Sub AccessibilityNotifyClients(ByVal ownerContext As Object, ByVal eventId As AccessibleEvents)
        End Sub

        Public Overridable Function IsKeyMapped(ByVal keyData As Keys, ByVal element As EmbeddableUIElementBase) As Boolean
            Return False
        End Function

        Public Overridable Sub OnEnterEditor(ByVal editor As EmbeddableEditorBase)
        End Sub

        Public Overridable Sub OnLeaveEditor(ByVal editor As EmbeddableEditorBase)
        End Sub

        Public Overridable Function OnEditorBeforeEnterEditMode(ByVal editor As EmbeddableEditorBase, ByVal element As EmbeddableUIElementBase) As Boolean
            Return True
        End Function

        Public Overridable Sub OnEditorMouseDown(ByVal embeddableElem As EmbeddableUIElementBase, ByVal e As EmbeddableMouseDownEventArgs)
        End Sub

        ''' <summary>Passes a key down from the owner's control to the listeners of the owner's editor.</summary>
        Public Sub RaiseKeyDown(ByVal e As KeyEventArgs)
            Dim editor As EmbeddableEditorBase = Me.GetEditor(Nothing)
            If editor IsNot Nothing Then editor.RaiseKeyDown(e)
        End Sub

        ''' <summary>Passes a key press from the owner's control to the listeners of the owner's editor.</summary>
        Public Sub RaiseKeyPress(ByVal e As KeyPressEventArgs)
            Dim editor As EmbeddableEditorBase = Me.GetEditor(Nothing)
            If editor IsNot Nothing Then editor.RaiseKeyPress(e)
        End Sub

        ''' <summary>Passes a key up from the owner's control to the listeners of the owner's editor.</summary>
        Public Sub RaiseKeyUp(ByVal e As KeyEventArgs)
            Dim editor As EmbeddableEditorBase = Me.GetEditor(Nothing)
            If editor IsNot Nothing Then editor.RaiseKeyUp(e)
        End Sub

        Public Overridable Sub OnEditorDoubleClick(ByVal embeddableElem As EmbeddableUIElementBase, ByVal e As EmbeddableClickEventArgs)
        End Sub

    End Class

End Namespace
