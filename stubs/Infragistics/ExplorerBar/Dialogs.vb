' Stand-in for the control vendor's explorer bar dialogs and editor owner (Infragistics.Win.UltraWinExplorerBar),
' which are not in the code base. Written from the callers in UltraWinExplorerBar: the navigation pane options
' (which groups show, in which order), the designer and layout load/save dialogs (plain forms), and the owner
' that hands a group's or item's text to the editor that renames it.
Namespace Infragistics.Win.UltraWinExplorerBar

    Public Enum LoadSaveDialogType
        Load
        Save
    End Enum

    ''' <summary>Lists the groups with a check box each (visible or not); OK applies the choices.</summary>
    Friend Class NavigationPaneOptionsDialog
        Inherits Form

        Private ReadOnly _explorerBar As UltraExplorerBar
        Private ReadOnly _groups As New CheckedListBox()

        Friend Sub New(ByVal explorerBar As UltraExplorerBar)
            Me._explorerBar = explorerBar
            Me.Text = SR.GetString("NavigationContextMenu_NavigationPaneOptions")
            Me.FormBorderStyle = FormBorderStyle.FixedDialog
            Me.StartPosition = FormStartPosition.CenterParent
            Me.ClientSize = New Size(260, 240)
            Me._groups.SetBounds(8, 8, 244, 190)
            Me._groups.CheckOnClick = True
            For Each group As UltraExplorerBarGroup In explorerBar.Groups
                Me._groups.Items.Add(group.Text, group.Visible)
            Next
            Dim ok As New Button()
            ok.Text = "OK"
            ok.DialogResult = DialogResult.OK
            ok.SetBounds(96, 206, 75, 25)
            Dim cancel As New Button()
            cancel.Text = "Cancel"
            cancel.DialogResult = DialogResult.Cancel
            cancel.SetBounds(177, 206, 75, 25)
            Me.Controls.AddRange(New Control() {Me._groups, ok, cancel})
            Me.AcceptButton = ok
            Me.CancelButton = cancel
        End Sub

        Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
            If Me.DialogResult = DialogResult.OK Then
                For i As Integer = 0 To Math.Min(Me._groups.Items.Count, Me._explorerBar.Groups.Count) - 1
                    Me._explorerBar.Groups(i).Visible = Me._groups.GetItemChecked(i)
                Next
            End If
            MyBase.OnFormClosed(e)
        End Sub
    End Class

    ''' <summary>The design-time editor of the groups and items (a property grid on the control).</summary>
    Friend Class DesignerDialog
        Inherits Form

        Friend Sub New(ByVal explorerBar As UltraExplorerBar, ByVal initialTab As DesignerDialogTab)
            Me.Text = explorerBar.Name
            Me.ClientSize = New Size(400, 480)
            Me.StartPosition = FormStartPosition.CenterParent
            Dim grid As New PropertyGrid()
            grid.Dock = DockStyle.Fill
            grid.SelectedObject = explorerBar
            Me.Controls.Add(grid)
        End Sub
    End Class

    ''' <summary>Picks a file and loads the control's layout from it, or saves the layout to it.</summary>
    Friend Class LoadSaveDialog
        Inherits Form

        Private ReadOnly _explorerBar As UltraExplorerBar
        Private ReadOnly _type As LoadSaveDialogType

        Friend Sub New(ByVal explorerBar As UltraExplorerBar, ByVal type As LoadSaveDialogType)
            Me._explorerBar = explorerBar
            Me._type = type
        End Sub

        Public Shadows Function ShowDialog(ByVal owner As IWin32Window) As DialogResult
            Dim fileDialog As FileDialog = If(Me._type = LoadSaveDialogType.Load, CType(New OpenFileDialog(), FileDialog), New SaveFileDialog())
            Using fileDialog
                Dim result As DialogResult = fileDialog.ShowDialog(owner)
                If result <> DialogResult.OK Then Return result
                If Me._type = LoadSaveDialogType.Load Then
                    Me._explorerBar.LoadFromXml(fileDialog.FileName)
                Else
                    Me._explorerBar.SaveAsXml(fileDialog.FileName)
                End If
                Return result
            End Using
        End Function
    End Class

    ''' <summary>The owner of the editor that renames groups and items: their text is its value.</summary>
    Friend Class UltraExplorerBarEmbeddableEditorOwner
        Inherits EmbeddableEditorOwnerBase

        Private ReadOnly _explorerBar As UltraExplorerBar

        Friend Sub New(ByVal explorerBar As UltraExplorerBar)
            Me._explorerBar = explorerBar
        End Sub

        Public Overrides Function GetValue(ByVal ownerContext As Object) As Object
            Dim item As UltraExplorerBarItem = TryCast(ownerContext, UltraExplorerBarItem)
            If item IsNot Nothing Then Return item.Text
            Dim group As UltraExplorerBarGroup = TryCast(ownerContext, UltraExplorerBarGroup)
            If group IsNot Nothing Then Return group.Text
            Return Nothing
        End Function

        Public Overrides Function GetControl(ByVal ownerContext As Object) As Control
            Return Me._explorerBar
        End Function
    End Class

    Public Class NavigationOverflowButtonImageUIElement
        Inherits ImageUIElement

        Public Sub New(ByVal parent As UIElement, ByVal image As Image)
            MyBase.New(parent, image)
        End Sub
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinExplorerBar

    Partial Public NotInheritable Class UltraExplorerBarStreamer

        Friend Sub New(ByVal explorerBar As UltraExplorerBar)
            Me.explorerBar = explorerBar
        End Sub

        ''' <summary>Reads back what the control's SerializationHelper wrote.</summary>
        Private Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            For Each entry As System.Runtime.Serialization.SerializationEntry In info
                Select Case entry.Name
                    Case "AnimationEnabled" : Me.animationEnabled = CBool(entry.Value)
                    Case "ColumnCount" : Me.columnCount = CInt(entry.Value)
                    Case "GroupSpacing" : Me.groupSpacing = CInt(entry.Value)
                    Case "ShowDefaultContextMenu" : Me.showDefaultContextMenu = CBool(entry.Value)
                    Case "StateButtonCheckStyle" : Me.stateButtonCheckStyle = CType(entry.Value, StateButtonCheckStyle)
                    Case "Style" : Me.style = CType(entry.Value, UltraExplorerBarStyle)
                    Case "ViewStyle" : Me.viewStyle = CType(entry.Value, UltraExplorerBarViewStyle)
                End Select
            Next
        End Sub
    End Class

    Partial Public Class UltraExplorerBarItem

        ''' <summary>The accessible object of an item.</summary>
        Public Class ExplorerBarItemAccessibleObject

            Private ReadOnly _item As UltraExplorerBarItem

            Public Sub New(ByVal item As UltraExplorerBarItem)
                Me._item = item
            End Sub

            Public ReadOnly Property AccessibleObject() As AccessibleObject
                Get
                    Return Me._item.AccessibilityObject
                End Get
            End Property
        End Class
    End Class

End Namespace
