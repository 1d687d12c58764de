' Shows a ListTool's item texts in a list and lets the user pick one, which is written back to the
' tool as its selected index. Loading fills the list box in the same order as the tool's
' ListToolItems, so a row index doubles as an item index for IsItemEnabled, for the owner-drawn
' rows and for the value OK stores. Disabled items are drawn in gray, keep OK unavailable when
' selected, and are ignored on double-click.
Namespace Infragistics.Win.UltraWinToolbars

    ''' <summary>
    ''' A dialog that lists ListTool items for selection
    ''' </summary>
    Partial Friend Class MoreItemsDialog

#Region "Private Members"

        ' private member variables

        Private toolbarsManager As UltraToolbarsManager = Nothing
        Private _listTool As ListTool = Nothing

#End Region ' Private Members

#Region "Constructor"

        Friend Sub New(ByVal toolbarsManager As UltraToolbarsManager, ByVal ownerListTool As ListTool)
            ' Required for Windows Form Designer support
            Me.InitializeComponent()

            ' set dialog text
            Me.cmdClose.Text = SR.GetString("MoreItemsDlgClose")
            Me.cmdOK.Text = SR.GetString("MoreItemsDlgTitleOK")
            ' InitDialog replaces this title with the list tool's MoreItemsText when the form
            ' loads.
            Me.Text = SR.GetString("MoreItemsDlgTitle")

            Me.toolbarsManager = toolbarsManager
            Me._listTool = ownerListTool

            ' Set after InitializeComponent because that method sets these properties.
            Me.MaximizeBox = True
            Me.MinimizeBox = True
            Me.ControlBox = True

            ' The final state is a fixed-size border with maximize and minimize off while the
            ' control box stays on.
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.MaximizeBox = False
            Me.MinimizeBox = False
        End Sub

#End Region ' Constructor

#Region "Event Handlers and Methods"

#Region "Event Handlers"

        Private Sub MoreItemsDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs)
            InitDialog()
        End Sub

        Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            Me.Close()
        End Sub

        Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            ' The row index maps straight onto ListToolItems because InitDialog added one row per
            ' item in collection order.
            Me._listTool.SelectedItemIndex = Me.lstItems.SelectedIndex

            ' Close the dialog
            Me.Close()
        End Sub

        Private Sub lstItems_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            ' A selection of -1 or a disabled item both make IsItemEnabled return False, leaving
            ' OK unavailable.
            Me.cmdOK.Enabled = Me.IsItemEnabled(Me.lstItems.SelectedIndex)
        End Sub

        Private Sub lstItems_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Applies the same check that drives OK's Enabled state, so a double-click never
            ' commits a disabled item.
            If Me.IsItemEnabled(Me.lstItems.SelectedIndex) Then
                Me.cmdOK_Click(Me.cmdOK, New EventArgs())
            End If
        End Sub

        Private Sub lstItems_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs)
            ' An empty listbox that gains focus raises DrawItem with index -1; there is no item to draw.
            If e.Index < 0 OrElse e.Index >= Me.lstItems.Items.Count Then
                Return
            End If

            Dim isEnabled As Boolean = Me.IsItemEnabled(e.Index)
            ' Rows hold the plain item text strings added by InitDialog.
            Dim itemText As String = TryCast(Me.lstItems.Items(e.Index), String)

            ' The masks test DrawItemState.Selected (1) and Focus (16); a state of 17 gives 17 And
            ' 1 = 1 and 17 And 16 = 16, so the row counts as both selected and focused.
            Dim isSelected As Boolean = (1 = (CInt(e.State) And 1))
            Dim isFocused As Boolean = (16 = (CInt(e.State) And 16))

            Dim itemBackColor As Color
            Dim itemForeColor As Color

            ' Disabled rows ignore selection and draw gray text on the window color, so a selected
            ' disabled item does not look choosable.
            If Not isEnabled Then
                itemBackColor = System.Drawing.SystemColors.Window
                itemForeColor = System.Drawing.SystemColors.GrayText
            Else
                If isSelected Then
                    itemBackColor = System.Drawing.SystemColors.Highlight
                    itemForeColor = System.Drawing.SystemColors.HighlightText
                Else
                    itemBackColor = System.Drawing.SystemColors.Window
                    itemForeColor = System.Drawing.SystemColors.WindowText
                End If
            End If

            ' Convert to the OS Desktop color
            itemBackColor = Color.FromArgb(itemBackColor.ToArgb())
            itemForeColor = Color.FromArgb(itemForeColor.ToArgb())

            ' get clipping rectangle
            Dim clipRect As System.Drawing.Rectangle = e.Bounds

            ' draw background
            Using backBrush As System.Drawing.Brush = New System.Drawing.SolidBrush(itemBackColor)
                e.Graphics.FillRectangle(backBrush, clipRect)
            End Using

            ' Draw text
            Using foreBrush As System.Drawing.Brush = New System.Drawing.SolidBrush(itemForeColor)
                e.Graphics.DrawString(itemText, e.Font, foreBrush, clipRect)
            End Using

            ' draw focus rect
            If isFocused Then
                ControlPaint.DrawFocusRectangle(e.Graphics, clipRect, itemForeColor, itemBackColor)
            End If
        End Sub

#End Region ' Event Handlers

#Region "Methods & Properties"

        ''' <summary>
        ''' Counts selected rows whose items are enabled; with rows 0 and 2 selected and item 2
        ''' disabled the result is 1.
        ''' </summary>
        Private ReadOnly Property SelectedEnabledItemCount() As Integer
            Get
                Dim enabledCount As Integer = 0

                If Me.lstItems.SelectedIndices.Count > 0 Then
                    For Each selectedIndex As Integer In Me.lstItems.SelectedIndices
                        If Me.IsItemEnabled(selectedIndex) Then
                            enabledCount += 1
                        End If
                    Next
                End If

                Return enabledCount
            End Get
        End Property

        Private Function IsItemEnabled(ByVal index As Integer) As Boolean
            ' Treats -1 from an empty selection and any index past the tool's items as disabled
            ' rather than indexing out of range.
            If index < 0 OrElse index >= Me._listTool.ListToolItems.Count Then
                Return False
            End If

            Return Me._listTool.ListToolItems(index).Enabled
        End Function

        Private Sub InitDialog()
            Me.Text = Me._listTool.MoreItemsText

            ' One row per item, in collection order, keeps row indexes equal to ListToolItems
            ' indexes.
            For Each item As ListToolItem In Me._listTool.ListToolItems
                Me.lstItems.Items.Add(item.Text)
            Next
        End Sub

#End Region ' Methods & Properties

#End Region ' Event Handlers and Methods

    End Class

End Namespace
