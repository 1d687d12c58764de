' Provides a designer page for choosing the print options of a tree list being edited, with a
' disabled sample tree list as a live preview. Each option check box has a Tag that is its index
' into printFlags and into imageList1. Its change handler mirrors the option on the preview,
' repaints its icon and calls ApplyOptions, which writes the combined flags back to the edited
' tree list. InitComponent must run once InitInfo is set, because it copies styles and reads the
' current print options from InitInfo.EditingTreeList. lockApply stays nonzero while check states
' are loaded, so loading cannot write options back.
Imports DevExpress.XtraEditors
Imports DevExpress.Utils
Imports DevExpress.Utils.Controls
Imports DevExpress.XtraTreeList.Design
Imports DevExpress.Utils.Frames
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.LookAndFeel

Namespace DevExpress.XtraTreeList.Frames
	<System.ComponentModel.ToolboxItem(False)> _
	Partial Public Class TreeListPrinting
		Inherits XtraFrame
		Implements IPrintDesigner
		Public Sub New()
			MyBase.New(8)
			InitializeComponent()
			' The preview is built in code and added to pnlTreeListPreview, so this has to follow
			' InitializeComponent.
			InitTreeListPreview()
			XtraColors.SetPanelBkColor(pnlCaption, False)
		End Sub
		Private Sub InitTreeListPreview()
			TreeListPreview = New TreeList()
			' BeginInit and EndInit group the property settings below so the control takes them as
			' one batch.
			TreeListPreview.BeginInit()
			TreeListPreview.Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right Or AnchorStyles.Bottom
			' Disabling the preview, together with the BeforeFocusNode handler, keeps it
			' display-only.
			TreeListPreview.Enabled = False
			TreeListPreview.Location = New System.Drawing.Point(4, 4)
			TreeListPreview.Name = "TreeListPreview"
			TreeListPreview.Size = New System.Drawing.Size(240, 228)
			TreeListPreview.TabIndex = 0
			pnlTreeListPreview.Controls.Add(TreeListPreview)
			TreeListPreview.EndInit()
		End Sub
		Public Shadows ReadOnly Property InitInfo() As XtraFrameTreeListInit
			Get
				' TryCast yields Nothing for any other init-info type, and every later
				' EditingTreeList access would then throw.
				Return TryCast(MyBase.InitInfo, XtraFrameTreeListInit)
			End Get
		End Property
		''' <summary>
		''' When this is False, check box changes still update the preview but ApplyOptions()
		''' returns without touching the edited tree list.
		''' </summary>
		Private autoApplyValue As Boolean = True
		Public Property AutoApply() As Boolean Implements IPrintDesigner.AutoApply
			Get
				Return autoApplyValue
			End Get
			Set(ByVal value As Boolean)
				autoApplyValue = value
			End Set
		End Property
		Private XV As XViews
		Private iml As ImageList = Nothing
		''' <summary>
		''' Prefix for print styles copied into the preview's Styles, so "Row" and "~Row" can sit
		''' side by side.
		''' </summary>
		Private pstring As String = "~"
		''' <summary>
		''' Left edge, in pixels, of the option icons; InvalidateImage repaints a 50-pixel strip
		''' from the left, which has to cover it.
		''' </summary>
		Private x As Integer = 10
		''' <summary>
		''' Position matters: entry i belongs to the check box tagged i and to image i. The paint
		''' handlers split the 14 entries as 0–9, 10–12 and 13 across the three tabs.
		''' </summary>
		Private printFlags() As PrintOptionsFlags = {PrintOptionsFlags.PrintPageHeader, PrintOptionsFlags.PrintPreview, PrintOptionsFlags.PrintReportFooter, PrintOptionsFlags.PrintRowFooterSummary, PrintOptionsFlags.PrintHorzLines, PrintOptionsFlags.PrintVertLines, PrintOptionsFlags.PrintImages, PrintOptionsFlags.PrintTree, PrintOptionsFlags.PrintTreeButtons, PrintOptionsFlags.PrintFilledTreeIndent, PrintOptionsFlags.AutoWidth, PrintOptionsFlags.AutoRowHeight, PrintOptionsFlags.PrintAllNodes, PrintOptionsFlags.UsePrintStyles}
		''' <summary>
		''' Any nonzero value makes ApplyOptions return at once.
		''' </summary>
		Private lockApply As Integer = 0

		''' <summary>
		''' InitStyles runs before InitPrintOptions because setting Checked there can fire the style
		''' handler, and that handler looks up the "~" styles. The image list is saved first,
		''' because the images handler may set SelectImageList to Nothing.
		''' </summary>
		Public Overrides Sub InitComponent()
			AddHandler TreeListPreview.BeforeFocusNode, New BeforeFocusNodeEventHandler(AddressOf BeforeFocusNode)
			XV = New XViews(TreeListPreview)
			iml = TreeListPreview.SelectImageList
			InitStyles()
			InitPrintOptions()
			TreeListPreview.ViewOptions = TreeListPreview.ViewOptions Or ViewOptionsFlags.AutoCalcPreviewLineCount
			TreeListPreview.ViewOptions = TreeListPreview.ViewOptions And Not CType(128, ViewOptionsFlags)
			' Column 1 gets currency sums for the footer and row footers, and column 0 gets
			' counts. Both summarize all nodes.
			Dim mas As TreeListColumn = TreeListPreview.Columns(1)
			TreeListPreview.LookAndFeel.UseWindowsXPTheme = False
			TreeListPreview.LookAndFeel.UseDefaultLookAndFeel = False
			TreeListPreview.LookAndFeel.Style = LookAndFeelStyle.UltraFlat
			mas.SummaryFooter = SummaryItemType.Sum
			mas.SummaryFooterStrFormat = "Sum = {0:c}"
			mas.RowFooterSummary = SummaryItemType.Sum
			mas.RowFooterSummaryStrFormat = "{0:c}"
			mas.AllNodesSummary = True
			mas = TreeListPreview.Columns(0)
			mas.SummaryFooter = SummaryItemType.Count
			mas.RowFooterSummary = SummaryItemType.Count
			mas.AllNodesSummary = True
			AddHandler TreeListPreview.GetPreviewText, New GetPreviewTextEventHandler(AddressOf GetPreviewText)
			Me.lbCaption.Text = Localization.TreeListLocalizer.Active.GetLocalizedString(Localization.TreeListStringId.PrintDesignerHeader)
		End Sub

		Private Sub BeforeFocusNode(ByVal sender As Object, ByVal e As BeforeFocusNodeEventArgs)
			e.CanFocus = False
		End Sub

		Private Sub GetPreviewText(ByVal sender As Object, ByVal e As GetPreviewTextEventArgs)
			If (Not e.Node Is Nothing) AndAlso Convert.ToDouble(e.Node(1)) > 1000000.0 Then
				e.PreviewText = "This is a description for the " & e.Node(0).ToString() & " department"
			End If
		End Sub

		''' <summary>
		''' Each style is copied into a new ViewStyle, so later changes in the preview leave the
		''' edited tree list's styles alone. Ordinary styles keep their key, and print styles get
		''' the "~" prefix.
		''' </summary>
		Private Sub InitStyles()
			For Each strs As DictionaryEntry In InitInfo.EditingTreeList.Styles
				Dim vs As ViewStyle = TryCast(strs.Value, ViewStyle)
				Dim tvs As New ViewStyle(vs.StyleName, vs.StyleCreator)
				vs.AssignTo(tvs)
				' Forces full alpha and keeps the RGB value, so preview backgrounds are opaque.
				tvs.BackColor = Color.FromArgb(255, tvs.BackColor)
				TreeListPreview.Styles.AddReplace(strs.Key.ToString(), tvs)
			Next strs
			For Each strs As DictionaryEntry In InitInfo.EditingTreeList.PrintStyles
				Dim vs As ViewStyle = TryCast(strs.Value, ViewStyle)
				Dim tvs As New ViewStyle(vs.StyleName, vs.StyleCreator)
				vs.AssignTo(tvs)
				TreeListPreview.Styles.AddReplace(pstring & strs.Key.ToString(), tvs)
			Next strs
		End Sub

		''' <summary>
		''' True points each preview element at a "~" print-style copy. False restores the edited
		''' tree list's own element-to-style mapping. Either way, LayoutChanged then redraws the
		''' preview.
		''' </summary>
		Private Sub InitViewStyles(ByVal IsPrintStyles As Boolean)
			If IsPrintStyles Then
				SetViewStyle("Row", Nothing)
				SetViewStyle("FooterPanel", Nothing)
				SetViewStyle("GroupFooter", Nothing)
				SetViewStyle("HeaderPanel", Nothing)
				SetViewStyle("Preview", Nothing)
				' Several elements share one print style. For example, OddRow maps to "~Row"
				' instead of "~OddRow".
				SetViewStyle("OddRow", "Row")
				SetViewStyle("EvenRow", "Row")
				SetViewStyle("VertLine", "Lines")
				SetViewStyle("HorzLine", "Lines")
				SetViewStyle("Empty", "Row")
				SetViewStyle("GroupButton", "Row")
				SetViewStyle("TreeLine", "Lines")
			Else
				For Each des As DictionaryEntry In InitInfo.EditingTreeList.ViewStyles
					TreeListPreview.ViewStyles(des.Key) = des.Value.ToString()
				Next des
			End If
			TreeListPreview.LayoutChanged()
		End Sub
		''' <summary>
		''' With a Nothing name, the element uses its own print style: SetViewStyle("Row", Nothing)
		''' sets ViewStyles("Row") = "~Row".
		''' </summary>
		Private Sub SetViewStyle(ByVal style As String, ByVal name As String)
			If name Is Nothing Then
				name = pstring & style
			Else
				name = pstring & name
			End If
			TreeListPreview.ViewStyles(style) = name

		End Sub

		Private Sub tabPage1_Paint(ByVal sender As Object, ByVal e As PaintEventArgs)
			For i As Integer = 0 To 9
				PrintImage(i, e.Graphics)
			Next i
		End Sub
		Private Sub tabPage2_Paint(ByVal sender As Object, ByVal e As PaintEventArgs)
			For i As Integer = 10 To 12
				PrintImage(i, e.Graphics)
			Next i
		End Sub
		Private Sub tabPage3_Paint(ByVal sender As Object, ByVal e As PaintEventArgs)
			Dim i As Integer = 13
			PrintImage(i, e.Graphics)
		End Sub
		''' <summary>
		''' The icon is centred on its check box. For example, Top 20, Height 24 and a 16-pixel
		''' image give y = 20 + (24 - 16) \ 2 = 24. A checked box draws the image in colour and an
		''' unchecked one draws it greyed. If no box has this tag, nothing is drawn.
		''' </summary>
		Private Sub PrintImage(ByVal i As Integer, ByVal g As Graphics)
			Dim chb As CheckEdit = CheckBoxByIndex(i)
			If chb IsNot Nothing Then
				Dim yLoc As Integer = chb.Top + (chb.Height - imageList1.ImageSize.Height) \ 2
				If chb.Checked Then
					g.DrawImage(imageList1.Images(i), x, yLoc)
					Return
				End If
				ControlPaint.DrawImageDisabled(g, imageList1.Images(i), x, yLoc, SystemColors.Control)
			End If
		End Sub
		Private Sub ApplyOptions()
			ApplyOptions(AutoApply)
		End Sub
		''' <summary>
		''' Adds up the printFlags entries of the checked boxes, assigns the total as PrintOptions
		''' and calls FireChanged. Adding acts as a bitwise Or only while the entries are distinct
		''' bits.
		''' </summary>
		Public Sub ApplyOptions(ByVal setOptions As Boolean) Implements IPrintDesigner.ApplyOptions
			If lockApply <> 0 OrElse (Not setOptions) Then
				Return
			End If
			Dim flags As Integer = 0
			Dim cur As CheckEdit
			For i As Integer = 0 To printFlags.Length - 1
				cur = CheckBoxByIndex(i)
				If cur IsNot Nothing AndAlso cur.Checked Then flags += CInt(printFlags(i))
			Next i
			InitInfo.EditingTreeList.PrintOptions = CType(flags, PrintOptionsFlags)
			InitInfo.EditingTreeList.FireChanged()
		End Sub
		Private Sub InvalidateImage(ByVal checkBox As Object)
			Dim chb As CheckEdit = TryCast(checkBox, CheckEdit)
			' Repaints just the icon strip beside this box. The box's parent must be a TabPage, or
			' DirectCast throws.
			DirectCast(chb.Parent, TabPage).Invalidate(New Rectangle(0, chb.Top, 50, chb.Height))
			ApplyOptions()
		End Sub
		''' <summary>
		''' A linear search over the direct children of each tab page that returns the first
		''' CheckEdit whose Tag text equals the index. Each CheckEdit on a page needs a non-Nothing
		''' Tag. A box nested inside another container is not found.
		''' </summary>
		Private Function CheckBoxByIndex(ByVal index As Integer) As CheckEdit
			For Each tab As TabPage In tcOptions.TabPages
				For Each ctrl As Object In tab.Controls
					If TypeOf ctrl Is CheckEdit Then
						If (CType(ctrl, CheckEdit)).Tag.ToString() = index.ToString() Then
							Return TryCast(ctrl, CheckEdit)
						End If
					End If
				Next ctrl
			Next tab
			Return Nothing
		End Function
		Private Sub InitPrintOptions()
			' Drops the counter to -1 while check states are loaded, so handlers fired by setting
			' Checked do not write partial flags back. It returns to 0 afterwards.
			Me.lockApply -= 1
			For i As Integer = 0 To printFlags.Length - 1
				Dim chb As CheckEdit = CheckBoxByIndex(i)
				If chb IsNot Nothing Then
					chb.Checked = ((InitInfo.EditingTreeList.PrintOptions And printFlags(i)) <> 0)
					If chb.Checked Then
						chb.CheckState = CheckState.Checked
					End If
				End If
			Next i
			Me.lockApply += 1
		End Sub
		''' <summary>
		''' Sets the bit when setOption is True and clears it otherwise. Other view option bits are
		''' kept.
		''' </summary>
		Private Sub SetViewOptions(ByVal flag As ViewOptionsFlags, ByVal setOption As Boolean)
			If setOption Then
				TreeListPreview.ViewOptions = TreeListPreview.ViewOptions Or flag
			Else
				TreeListPreview.ViewOptions = TreeListPreview.ViewOptions And Not flag
			End If
		End Sub

		''' <summary>
		''' Each option handler below follows the same pattern: update the matching preview setting,
		''' then call InvalidateImage to repaint the icon and apply the options.
		''' </summary>
		Private Sub chbHeader_CheckStateChanged(ByVal sender As Object, ByVal e As EventArgs)
			Dim chb As CheckEdit = TryCast(sender, CheckEdit)
			SetViewOptions(ViewOptionsFlags.ShowColumns, chb.Checked)
			InvalidateImage(sender)
		End Sub

		Private Sub chbPreview_CheckStateChanged(ByVal sender As Object, ByVal e As EventArgs)
			Dim chb As CheckEdit = TryCast(sender, CheckEdit)
			SetViewOptions(ViewOptionsFlags.ShowPreview, chb.Checked)
			InvalidateImage(sender)
		End Sub

		Private Sub chbFooter_CheckStateChanged(ByVal sender As Object, ByVal e As EventArgs)
			Dim chb As CheckEdit = TryCast(sender, CheckEdit)
			SetViewOptions(ViewOptionsFlags.ShowSummaryFooter, chb.Checked)
			InvalidateImage(sender)
		End Sub

		Private Sub chbRowFooter_CheckStateChanged(ByVal sender As Object, ByVal e As EventArgs)
			Dim chb As CheckEdit = TryCast(sender, CheckEdit)
			SetViewOptions(ViewOptionsFlags.ShowRowFooterSummary, chb.Checked)
			InvalidateImage(sender)
		End Sub

		Private Sub chbHorzLines_CheckStateChanged(ByVal sender As Object, ByVal e As EventArgs)
			Dim chb As CheckEdit = TryCast(sender, CheckEdit)
			SetViewOptions(ViewOptionsFlags.ShowHorzLines, chb.Checked)
			InvalidateImage(sender)
		End Sub

		Private Sub chbVertLines_CheckStateChanged(ByVal sender As Object, ByVal e As EventArgs)
			Dim chb As CheckEdit = TryCast(sender, CheckEdit)
			SetViewOptions(ViewOptionsFlags.ShowVertLines, chb.Checked)
			InvalidateImage(sender)
		End Sub

		Private Sub chbAutoWidth_CheckStateChanged(ByVal sender As Object, ByVal e As EventArgs)
			Dim chb As CheckEdit = TryCast(sender, CheckEdit)
			SetViewOptions(ViewOptionsFlags.AutoWidth, chb.Checked)
			InvalidateImage(sender)
		End Sub

		Private Sub chbDefaultStyles_CheckStateChanged(ByVal sender As Object, ByVal e As EventArgs)
			Dim chb As CheckEdit = TryCast(sender, CheckEdit)
			' Checked shows the "~" print styles on the preview, and unchecked restores the normal
			' styles.
			InitViewStyles(chb.Checked)
			InvalidateImage(sender)
		End Sub
		Private Sub chbImages_CheckStateChanged(ByVal sender As Object, ByVal e As EventArgs)
			Dim chb As CheckEdit = TryCast(sender, CheckEdit)
			If chb.Checked Then
				' Uses the list saved in InitComponent, because the preview's own reference is set
				' to Nothing while the box is unchecked.
				TreeListPreview.SelectImageList = iml
			Else
				TreeListPreview.SelectImageList = Nothing
			End If
			InvalidateImage(sender)
		End Sub

		Private Sub chbTree_CheckStateChanged(ByVal sender As Object, ByVal e As EventArgs)
			Dim chb As CheckEdit = TryCast(sender, CheckEdit)
			If chb.Checked Then
				' The preview shows the tree option as dotted tree lines or as none.
				TreeListPreview.TreeLineStyle = LineStyle.Percent50
			Else
				TreeListPreview.TreeLineStyle = LineStyle.None
			End If
			InvalidateImage(sender)
		End Sub
		Private Sub chbTreeButtons_CheckStateChanged(ByVal sender As Object, ByVal e As EventArgs)
			Dim chb As CheckEdit = TryCast(sender, CheckEdit)
			SetViewOptions(ViewOptionsFlags.ShowButtons, chb.Checked)
			InvalidateImage(sender)
		End Sub

		Private Sub chbTreeIndent_CheckStateChanged(ByVal sender As Object, ByVal e As EventArgs)
			Dim chb As CheckEdit = TryCast(sender, CheckEdit)
			SetViewOptions(ViewOptionsFlags.ShowIndentAsRowStyle, chb.Checked)
			InvalidateImage(sender)
		End Sub
		Private TreeListPreview As TreeList

		''' <summary>
		''' All-nodes and auto-row-height have no preview counterpart, so their handlers only
		''' repaint the icon and apply the options.
		''' </summary>
		Private Sub chbAllNodes_CheckStateChanged(ByVal sender As Object, ByVal e As EventArgs)
			InvalidateImage(sender)
		End Sub

		Private Sub chbAutoRowHeight_CheckStateChanged(ByVal sender As Object, ByVal e As EventArgs)
			InvalidateImage(sender)
		End Sub

		#Region "IXFrame"
		Public ReadOnly Property UserControlSize() As Size Implements IXFrame.UserControlSize
			Get
				' The host sizes this frame to a fixed 560 by 345 pixels.
				Return New Size(560, 345)
			End Get
		End Property
		#End Region

	End Class
End Namespace
