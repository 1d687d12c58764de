' Stand-in part of the control vendor's UltraToolbarsManager (Infragistics.Win.UltraWinToolbars; the rest is the code
' base's UltraToolbarsManager*.vb): the serialization tests of five settings whose Reset methods the files hold, the
' key forwarding of the manager's editor owner and the text a tool's edit starts from. Written from the callers in
' UltraWinToolbars.

Namespace Infragistics.Win.UltraWinToolbars

    Partial Public Class UltraToolbarsManager

        Protected Function ShouldSerializeAlwaysShowFullMenus() As Boolean
            Return Me.AlwaysShowFullMenus
        End Function

        Protected Function ShouldSerializeLockToolbars() As Boolean
            Return Me.LockToolbars
        End Function

        Protected Function ShouldSerializeShowShortcutsInToolTips() As Boolean
            Return Me.ShowShortcutsInToolTips
        End Function

        Protected Function ShouldSerializeUseLargeImagesOnMenu() As Boolean
            Return Me.UseLargeImagesOnMenu
        End Function

        Protected Function ShouldSerializeUseLargeImagesOnToolbar() As Boolean
            Return Me.UseLargeImagesOnToolbar
        End Function

        Partial Private Class EditorOwner

            ''' <summary>The editor began to edit a tool: the tool keeps the text the edit starts from (Escape puts it back).</summary>
            Public Overrides Sub OnEnterEditor(ByVal editor As EmbeddableEditorBase)
                Dim tool As ToolBase = TryCast(editor.ElementBeingEdited.OwnerContext, ToolBase)
                If tool IsNot Nothing Then tool.TextBeforeEdit = editor.CurrentEditText
            End Sub

            ''' <summary>A key the editor of the active tool asked for: raised as the tool's key event.</summary>
            Friend Sub RaiseKeyDown(ByVal e As KeyEventArgs)
                Dim tool As ToolBase = Me.toolbarsManager.ActiveTool
                If tool IsNot Nothing Then Me.toolbarsManager.FireEvent(ToolbarEventIds.ToolKeyDown, New ToolKeyEventArgs(tool, e.KeyData))
            End Sub

            Friend Sub RaiseKeyPress(ByVal e As KeyPressEventArgs)
                Dim tool As ToolBase = Me.toolbarsManager.ActiveTool
                If tool IsNot Nothing Then Me.toolbarsManager.FireEvent(ToolbarEventIds.ToolKeyPress, New ToolKeyPressEventArgs(tool, e.KeyChar))
            End Sub

            Friend Sub RaiseKeyUp(ByVal e As KeyEventArgs)
                Dim tool As ToolBase = Me.toolbarsManager.ActiveTool
                If tool IsNot Nothing Then Me.toolbarsManager.FireEvent(ToolbarEventIds.ToolKeyUp, New ToolKeyEventArgs(tool, e.KeyData))
            End Sub
        End Class

    End Class

End Namespace

Namespace Infragistics.Win.UltraWinToolbars

    Partial Public Class UltraToolbarsManager

        ''' <summary>A manager with the default settings (the container constructor runs this first).</summary>
        Public Sub New()
            MyBase.New()
            Me._imageSizeSmall = New Size(16, 16)
            Me._imageSizeLarge = New Size(32, 32)
            Me._imageTransparentColor = Color.Transparent
            Me._mdiMergeable = True
            Me._showFontNamesInFont = True
            Me._showFullMenusDelay = 5000
            Me._showQuickCustomizeButton = True
            Me._showToolTips = True
            Me._style = ToolbarStyle.OfficeXP
            Me._showMenuShadows = DefaultableBoolean.Default
            Me._rightAlignedMenus = DefaultableBoolean.Default
            Me._runtimeCustomizationOptions = RuntimeCustomizationOptions.All
            Me.Initialize()
            ' The elements dirtied between two idle points are laid out again once, at the next (unhooked in Dispose).
            AddHandler Application.Idle, AddressOf Me.DirtyChildElementsOnIdle
        End Sub

    End Class

End Namespace
