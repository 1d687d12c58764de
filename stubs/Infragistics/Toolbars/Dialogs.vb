' Stand-ins for the control vendor's toolbar design dialogs (Infragistics.Win.UltraWinToolbars), which are not in the
' code base: plain forms written from their callers in UltraWinToolbars. Picking a tool picks from the manager's
' tools; the import and code generation dialogs show what they would work on.
Imports System.ComponentModel
Imports Infragistics.Win.UltraWinToolbars.Design

Namespace Infragistics.Win.UltraWinToolbars.Design

    ''' <summary>A dialog listing the manager's tools; SelectedTool is the one picked with OK.</summary>
    Friend Class ToolPickerDialogBase
        Inherits Form

        Private ReadOnly _list As New ListBox()
        Private ReadOnly _ok As New Button()
        Private _selectedTool As ToolBase

        Friend Sub New(ByVal manager As UltraToolbarsManager, ByVal caption As String)
            Me.Text = caption
            Me.FormBorderStyle = FormBorderStyle.FixedDialog
            Me.StartPosition = FormStartPosition.CenterParent
            Me.ShowInTaskbar = False
            Me._list.Dock = DockStyle.Fill
            Me._ok.Text = "OK"
            Me._ok.Dock = DockStyle.Bottom
            Me._ok.DialogResult = DialogResult.OK
            Me.AcceptButton = Me._ok
            If manager IsNot Nothing Then
                For Each tool As ToolBase In manager.Tools
                    Me._list.Items.Add(New ToolWrapper(tool))
                Next
            End If
            AddHandler Me._ok.Click, AddressOf Me.OnOk
            Me.Controls.Add(Me._list)
            Me.Controls.Add(Me._ok)
        End Sub

        Private Sub OnOk(ByVal sender As Object, ByVal e As EventArgs)
            Dim wrapper As ToolWrapper = TryCast(Me._list.SelectedItem, ToolWrapper)
            If wrapper IsNot Nothing Then Me._selectedTool = wrapper.Tool
        End Sub

        Friend ReadOnly Property SelectedTool() As ToolBase
            Get
                Return Me._selectedTool
            End Get
        End Property
    End Class

    ''' <summary>Adds an existing tool of the manager to a toolbar or menu.</summary>
    Friend Class CustomizeDialogAddCommand
        Inherits ToolPickerDialogBase

        Friend Sub New(ByVal manager As UltraToolbarsManager)
            MyBase.New(manager, SR.GetString("CustomizeDialogAddCommandCaption"))
        End Sub
    End Class

    ''' <summary>Inserts an existing tool next to sourceTool (on its toolbar or menu).</summary>
    Friend Class CustomizeDialogExistingTool
        Inherits ToolPickerDialogBase

        Private ReadOnly _sourceTool As ToolBase

        Friend Sub New(ByVal customizer As IToolbarCustomizer, ByVal sourceTool As ToolBase)
            MyBase.New(sourceTool.ToolbarsManagerInControl, SR.GetString("CustomizeDialogExistingToolCaption"))
            Me._sourceTool = sourceTool
            AddHandler Me.FormClosed, AddressOf Me.OnClosedInsert
        End Sub

        Private Sub OnClosedInsert(ByVal sender As Object, ByVal e As FormClosedEventArgs)
            If Me.DialogResult <> DialogResult.OK OrElse Me.SelectedTool Is Nothing OrElse Me._sourceTool.ParentCollection Is Nothing Then Return
            Me._sourceTool.ParentCollection.InsertTool(Me._sourceTool.ParentCollection.IndexOf(Me._sourceTool) + 1, Me.SelectedTool.Key)
        End Sub
    End Class

    ''' <summary>Creates a new tool of one of the registered tool types and adds it to the manager.</summary>
    Friend Class CustomizeDialogNewTool
        Inherits Form

        Private ReadOnly _manager As UltraToolbarsManager
        Private ReadOnly _list As New ListBox()
        Private ReadOnly _key As New TextBox()
        Private ReadOnly _ok As New Button()

        Friend Sub New(ByVal manager As UltraToolbarsManager, ByVal customizer As IToolbarCustomizer, ByVal key As String, ByVal ownerIsMenu As Boolean, ByVal ownerIsToolbar As Boolean, ByVal isVertical As Boolean, ByVal filter As TaskPaneFilterMode)
            Me.New(manager, customizer, key, ownerIsMenu, ownerIsToolbar, isVertical, Guid.Empty, False)
        End Sub

        Friend Sub New(ByVal manager As UltraToolbarsManager, ByVal customizer As IToolbarCustomizer, ByVal key As String, ByVal ownerIsMenu As Boolean, ByVal ownerIsToolbar As Boolean, ByVal isVertical As Boolean, ByVal toolID As Guid, ByVal onlyThisType As Boolean)
            Me._manager = manager
            Me.Text = SR.GetString("CustomizeDialogNewToolCaption")
            Me.FormBorderStyle = FormBorderStyle.FixedDialog
            Me.StartPosition = FormStartPosition.CenterParent
            Me.ShowInTaskbar = False
            Me._list.Dock = DockStyle.Fill
            Me._key.Dock = DockStyle.Top
            Me._key.Text = key
            Me._ok.Text = "OK"
            Me._ok.Dock = DockStyle.Bottom
            Me._ok.DialogResult = DialogResult.OK
            For Each definition As ToolDefinition In UltraToolbarsManager.ToolTypes.Values
                If Not onlyThisType OrElse definition.ToolID = toolID Then Me._list.Items.Add(definition.CustomizerDisplayName)
            Next
            AddHandler Me._ok.Click, AddressOf Me.OnOk
            Me.Controls.Add(Me._list)
            Me.Controls.Add(Me._key)
            Me.Controls.Add(Me._ok)
        End Sub

        Private Sub OnOk(ByVal sender As Object, ByVal e As EventArgs)
            If Me._manager Is Nothing OrElse Me._list.SelectedItem Is Nothing OrElse Me._key.Text.Length = 0 Then Return
            For Each definition As ToolDefinition In UltraToolbarsManager.ToolTypes.Values
                If definition.CustomizerDisplayName = CStr(Me._list.SelectedItem) Then
                    Me._manager.Tools.Add(definition.ToolProvider.CreateToolInstance(definition.ToolID, Me._key.Text))
                    Exit For
                End If
            Next
        End Sub
    End Class

    ''' <summary>Shows the code that would build the manager's tools and toolbars.</summary>
    Friend Class CustomizeDialogGenerateCode
        Inherits Form

        Friend Sub New(ByVal manager As UltraToolbarsManager)
            Me.Text = SR.GetString("CustomizeDialogGenerateCodeCaption")
            Dim box As New TextBox()
            box.Multiline = True
            box.ReadOnly = True
            box.ScrollBars = ScrollBars.Both
            box.Dock = DockStyle.Fill
            Dim code As New System.Text.StringBuilder()
            If manager IsNot Nothing Then
                For Each tool As ToolBase In manager.Tools
                    code.AppendLine(String.Format("Dim {0} As New {1}(""{0}"")", tool.Key, tool.GetType().Name))
                Next
                For Each toolbar As UltraToolbar In manager.Toolbars
                    code.AppendLine(String.Format("Dim toolbar_{0} As New UltraToolbar(""{0}"")", toolbar.Key))
                Next
            End If
            box.Text = code.ToString()
            Me.Controls.Add(box)
        End Sub
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinToolbars

    ''' <summary>Imports the menu of the manager's form as toolbars (the dialog of the import; plain).</summary>
    Friend Class ImportMainMenuDialog
        Inherits Form

        Friend Sub New(ByVal manager As UltraToolbarsManager)
            Me.Text = SR.GetString("ImportMainMenuDialogCaption")
            Me.FormBorderStyle = FormBorderStyle.FixedDialog
            Me.StartPosition = FormStartPosition.CenterParent
            Me.ShowInTaskbar = False
        End Sub
    End Class

    ''' <summary>Imports the form's ToolBar controls as toolbars (the dialog of the import; plain).</summary>
    Friend Class ImportToolbarControlsDialog
        Inherits Form

        Friend Sub New(ByVal manager As UltraToolbarsManager)
            Me.Text = SR.GetString("ImportToolbarControlsDialogCaption")
            Me.FormBorderStyle = FormBorderStyle.FixedDialog
            Me.StartPosition = FormStartPosition.CenterParent
            Me.ShowInTaskbar = False
        End Sub
    End Class

End Namespace
