' Implements the drop-down for a color editor: a tab control with three pages (a grid of color
' cells, a list of web colors and a list of system colors) and a painter for the grid. On opening,
' the popup loads 16 custom colors, selects the page and item that match the editor's color, and
' records the current edit value as the result. Picking a color on any page goes through
' OnEnterColor, which stores it and closes the popup. Hiding saves the custom colors to the
' property store for the next opening, and keys either switch pages or go to the active page's
' control.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.XtraEditors.Drawing
Imports DevExpress.XtraTab
Imports DevExpress.Utils.Drawing

Namespace DevExpress.XtraEditors.Popup

    Public Class ColorCellsControlPainter
        Inherits BaseControlPainter

        ''' <summary>
        ''' Draws a fixed 64 cells. Each cell is filled with its color from the view info and then
        ''' given a border in the pressed state. Only the cell at SelectedCellIndex also gets a
        ''' focus rectangle.
        ''' </summary>
        Protected Overrides Sub DrawContent(ByVal info As ControlGraphicsInfoArgs)
            Dim vi As ColorCellsControlViewInfo = TryCast(info.ViewInfo, ColorCellsControlViewInfo)
            For i As Integer = 0 To 64 - 1
                Dim bounds As Rectangle = vi.GetCellRect(i)
                Using cellBrush As New SolidBrush(vi.GetCellColor(i))
                    info.Graphics.FillRectangle(cellBrush, bounds)
                End Using
                vi.CellBorderPainter.DrawObject(New BorderObjectInfoArgs(info.Cache, bounds, Nothing, Nothing, ObjectState.Pressed))
                If i = vi.SelectedCellIndex Then
                    ' Inflating by 2 pixels on each side puts the focus rectangle outside the cell
                    ' border instead of over it.
                    ControlPaint.DrawFocusRectangle(info.Graphics, Rectangle.Inflate(bounds, 2, 2))
                End If
            Next i
        End Sub
    End Class

    '''<summary>
    ''' Represents the ColorEdit popup form.
    '''</summary>
    Public Class PopupColorEditForm
        Inherits PopupBaseForm

        Private fTabControl As XtraTabControl
        ''' <summary>
        ''' Typed as Object because ShowPopupForm copies the editor's EditValue into it, and that
        ''' value need not be a Color.
        ''' </summary>
        Private resultColor As Object = Color.Empty

        ''' <summary>
        ''' The three empty pages must be added before SetTabPageProperties indexes them. TabStop is
        ''' off because ProcessKeyDown handles the Tab key itself to cycle pages.
        ''' </summary>
        Public Sub New(ByVal ownerEdit As ColorEdit)
            MyBase.New(ownerEdit)
            Me.fTabControl = CreateTabControl()
            Me.TabControl.TabStop = False
            Me.TabControl.TabPages.AddRange(New XtraTabPage() {New XtraTabPage(), New XtraTabPage(), New XtraTabPage()})

            Dim i As Integer
            For i = 0 To Me.TabControl.TabPages.Count - 1
                SetTabPageProperties(i)
            Next i

            Me.TabControl.GetStyleByViewName("PageHeader").HAlignment = HorzAlignment.Center
            Controls.Add(Me.TabControl)
        End Sub

        ''' <summary>
        ''' Overridable factory so a derived form can supply its own tab control.
        ''' </summary>
        Protected Overridable Function CreateTabControl() As XtraTabControl
            Return New XtraTabControl()
        End Function

        Protected Overridable Function CreateColorListBox() As ColorListBox
            Return New ColorListBox()
        End Function

        ''' <summary>
        ''' Expects pageIndex 0 to 2. Page 0 gets the cell grid, page 1 the web colors and page 2
        ''' the system colors. All three report picks through the same OnEnterColor handler.
        ''' </summary>
        Protected Overridable Sub SetTabPageProperties(ByVal pageIndex As Integer)
            Dim page As XtraTabPage = Me.TabControl.TabPages(pageIndex)
            Dim box As ColorListBox = Nothing

            Dim colorControl As BaseControl = Nothing
            Select Case pageIndex
                Case 0
                    page.Text = Localizer.Active.GetLocalizedString(StringId.ColorTabCustom)
                    colorControl = New ColorCellsControl()
                    ' The cell control shares the owner's properties object rather than receiving
                    ' a copy of its settings.
                    TryCast(colorControl, ColorCellsControl).Properties = Me.OwnerEdit.Properties
                    AddHandler TryCast(colorControl, ColorCellsControl).EnterColor, AddressOf OnEnterColor
                    colorControl.Size = ColorCellsControlViewInfo.BestSize
                Case 1
                    page.Text = Localizer.Active.GetLocalizedString(StringId.ColorTabWeb)
                    box = CreateColorListBox()
                    box.Items.AddRange(ColorListBoxViewInfo.WebColors)
                    AddHandler box.EnterColor, AddressOf OnEnterColor
                    box.Size = GetBestListBoxSize(box)
                    colorControl = box
                Case 2
                    page.Text = Localizer.Active.GetLocalizedString(StringId.ColorTabSystem)
                    box = CreateColorListBox()
                    box.Items.AddRange(ColorListBoxViewInfo.SystemColors)
                    AddHandler box.EnterColor, AddressOf OnEnterColor
                    box.Size = GetBestListBoxSize(box)
                    colorControl = box
            End Select
            colorControl.Dock = DockStyle.Fill
            colorControl.BorderStyle = BorderStyles.NoBorder
            ' Parenting the look and feel makes each page control follow the editor's skin.
            colorControl.LookAndFeel.ParentLookAndFeel = OwnerEdit.LookAndFeel
            page.Controls.Add(colorControl)
        End Sub

        ''' <summary>
        ''' Shared by all three pages. The picked color becomes ResultValue before ClosePopup, so
        ''' the close sees the new value.
        ''' </summary>
        Protected Overridable Sub OnEnterColor(ByVal sender As Object, ByVal e As EnterColorEventArgs)
            resultColor = e.Color
            OwnerEdit.ClosePopup()
        End Sub

        ''' <summary>
        ''' Searches system colors, then web colors, then preset cells, then custom cells, and the
        ''' first match wins. A color in both lists therefore opens on the System page. With no
        ''' match, page 0 stays selected, the first custom slot is selected and the function returns
        ''' False.
        ''' </summary>
        Protected Overridable Function FindEditColor(ByVal clr As Color) As Boolean
            Dim i As Integer
            For i = 0 To ColorListBoxViewInfo.SystemColors.Length - 1
                If ColorListBoxViewInfo.SystemColors(i).Equals(clr) Then
                    Me.TabControl.SelectedTabPageIndex = 2
                    TryCast(Me.TabControl.SelectedTabPage.Controls(0), ColorListBox).SelectedIndex = i
                    Return True
                End If
            Next i
            Dim j As Integer
            For j = 0 To ColorListBoxViewInfo.WebColors.Length - 1
                If ColorListBoxViewInfo.WebColors(j).Equals(clr) Then
                    Me.TabControl.SelectedTabPageIndex = 1
                    TryCast(Me.TabControl.SelectedTabPage.Controls(0), ColorListBox).SelectedIndex = j
                    Return True
                End If
            Next j
            ' Page 0 has to be selected first, because the cell control is read through
            ' SelectedTabPage.
            Me.TabControl.SelectedTabPageIndex = 0
            Dim k As Integer

            Dim cell As ColorCellsControl = TryCast(Me.TabControl.SelectedTabPage.Controls(0), ColorCellsControl)
            For k = 0 To ColorCellsControlViewInfo.CellColors.Length - 1
                If ColorCellsControlViewInfo.CellColors(k) = clr Then
                    cell.SelectedCellIndex = k
                    Return True
                End If
            Next k
            Dim cellsInfo As ColorCellsControlViewInfo = TryCast(cell.ViewInfo, ColorCellsControlViewInfo)
            Dim l As Integer
            For l = 0 To cellsInfo.CustomColors.Length - 1
                If cellsInfo.CustomColors(l) = clr Then
                    ' Custom cells come after the preset cells. Custom color 3 is therefore cell
                    ' CellColors.Length + 3.
                    cell.SelectedCellIndex = l + ColorCellsControlViewInfo.CellColors.Length
                    Return True
                End If
            Next l
            cell.SelectedCellIndex = ColorCellsControlViewInfo.CellColors.Length
            Return False
        End Function

        ''' <summary>
        ''' The width matches the cell grid. The height is the one the list reports as nearest to
        ''' the grid's height, so all pages fit one form size.
        ''' </summary>
        Protected Overridable Function GetBestListBoxSize(ByVal colorBox As ColorListBox) As Size
            Return New Size(ColorCellsControlViewInfo.BestSize.Width, colorBox.ViewInfo.GetNearestBestClientHeight(ColorCellsControlViewInfo.BestSize.Height))
        End Function

        ''' <summary>
        ''' The base class gets the key first. An unhandled Tab moves forward a page and Shift+Tab
        ''' moves back, wrapping around. For example, Shift+Tab on page 0 gives -1, which becomes 2.
        ''' Other keys go to the control on the current page.
        ''' </summary>
        Public Overrides Sub ProcessKeyDown(ByVal e As KeyEventArgs)
            MyBase.ProcessKeyDown(e)
            If e.Handled Then
                Return
            End If
            If e.KeyCode = Keys.Tab Then
                Dim pos As Integer = If(e.Shift, -1, 1)
                Dim currentPage As Integer = Me.TabControl.SelectedTabPageIndex + pos
                If currentPage < 0 Then
                    currentPage = 2
                End If
                If currentPage > 2 Then
                    currentPage = 0
                End If
                Me.TabControl.SelectedTabPageIndex = currentPage
                e.Handled = True
                Return
            End If
            If Me.TabControl.SelectedTabPageIndex = 0 Then
                CType(Me.TabControl.SelectedTabPage.Controls(0), ColorCellsControl).ProcessKeyDown(e)
                Return
            End If
            CType(Me.TabControl.SelectedTabPage.Controls(0), ColorListBox).ProcessKeyDown(e)
        End Sub

        ''' <summary>
        ''' Custom colors must exist before FindEditColor searches them. Resetting the result to
        ''' EditValue afterwards means closing without a pick returns the unchanged value.
        ''' </summary>
        Public Overrides Sub ShowPopupForm()
            CreateCustomColors()
            FindEditColor(OwnerEdit.Color)
            Me.resultColor = OwnerEdit.EditValue
            MyBase.ShowPopupForm()
        End Sub

        ''' <summary>
        ''' Saving under the CustomColors key lets the next CreateCustomColors reuse edits made in
        ''' the grid.
        ''' </summary>
        Public Overrides Sub HidePopupForm()
            Properties.PropertyStore(CustomColorsName) = CellsViewInfo.CustomColors
            MyBase.HidePopupForm()
        End Sub

        Public Overrides Function CalcFormSize() As Size
            Dim formSize As Size = ColorCellsControlViewInfo.BestSize
            ' The height is adjusted by the web list on page 1. CalcSizeByPageClient then turns
            ' the page client size into the size of the whole tab control.
            formSize.Height = TryCast(Me.TabControl.TabPages(1).Controls(0), ColorListBox).ViewInfo.GetNearestBestClientHeight(formSize.Height)
            Return CalcFormSize(Me.TabControl.CalcSizeByPageClient(formSize))
        End Function

        Public Overrides Function AllowMouseClick(ByVal control As Control, ByVal mousePosition As Point) As Boolean
            If MyBase.AllowMouseClick(control, mousePosition) Then
                Return True
            End If
            ' While the cell control holds LockFocus, a click is allowed even when the base class
            ' would refuse it.
            Return Me.CellsControl.LockFocus
        End Function

        Public Overrides ReadOnly Property FormContainsFocus() As Boolean
            Get
                ' LockFocus on the cell control also counts as the form having focus.
                Return MyBase.FormContainsFocus OrElse Me.CellsControl.LockFocus
            End Get
        End Property

        ''' <summary>
        ''' Runs its body only when the view info has no custom colors yet. It copies the first 16
        ''' entries from the property store, or from Properties.CustomColors if nothing is stored.
        ''' The copy goes into a new array, so the source must have at least 16 entries.
        ''' </summary>
        Private Sub CreateCustomColors()
            If CellsViewInfo.CustomColors IsNot Nothing Then
                Return
            End If

            Dim customs(16 - 1) As Color
            Dim source() As Color = CType(Properties.PropertyStore(CustomColorsName), Color())
            If source Is Nothing Then
                source = Properties.CustomColors
            End If
            Dim i As Integer
            For i = 0 To customs.Length - 1
                customs(i) = source(i)
            Next i
            CellsViewInfo.CustomColors = customs
        End Sub

        Private ReadOnly Property CellsControl() As ColorCellsControl
            Get
                Return CType(Me.TabControl.TabPages(0).Controls(0), ColorCellsControl)
            End Get
        End Property

        Private ReadOnly Property CellsViewInfo() As ColorCellsControlViewInfo
            Get
                Return TryCast(CType(Me.TabControl.TabPages(0).Controls(0), ColorCellsControl).ViewInfo, ColorCellsControlViewInfo)
            End Get
        End Property

        ''' <summary>
        ''' Key used in the property store for the saved custom colors.
        ''' </summary>
        Private ReadOnly Property CustomColorsName() As String
            Get
                Return "CustomColors"
            End Get
        End Property

        Protected Overrides ReadOnly Property EmbeddedControl() As Control
            Get
                Return Me.TabControl
            End Get
        End Property

        Public ReadOnly Property TabControl() As XtraTabControl
            Get
                Return Me.fTabControl
            End Get
        End Property

        ''' <summary>
        ''' Shadows the base property to return it as RepositoryItemColorEdit. The result is Nothing
        ''' if the base properties are another type.
        ''' </summary>
        Public Shadows ReadOnly Property Properties() As RepositoryItemColorEdit
            Get
                Return TryCast(MyBase.Properties, RepositoryItemColorEdit)
            End Get
        End Property

        ''' <summary>
        ''' Holds the last picked color, or the edit value captured when the popup was shown.
        ''' </summary>
        Public Overrides ReadOnly Property ResultValue() As Object
            Get
                Return Me.resultColor
            End Get
        End Property

        Public Shadows ReadOnly Property OwnerEdit() As ColorEdit
            Get
                Return TryCast(MyBase.OwnerEdit, ColorEdit)
            End Get
        End Property
    End Class
End Namespace
