Namespace DevExpress.XtraTreeList.Frames
	Partial Class TreeListPrinting
		Private components As System.ComponentModel.IContainer

		Private chbTree As DevExpress.XtraEditors.CheckEdit
		Private chbImages As DevExpress.XtraEditors.CheckEdit
		Private chbRowFooter As DevExpress.XtraEditors.CheckEdit
		Private chbTreeButtons As DevExpress.XtraEditors.CheckEdit
		Private chbTreeIndent As DevExpress.XtraEditors.CheckEdit
		Private imageList1 As System.Windows.Forms.ImageList
		Private chbAllNodes As DevExpress.XtraEditors.CheckEdit
		Private chbAutoRowHeight As DevExpress.XtraEditors.CheckEdit
		Private tabPage1 As System.Windows.Forms.TabPage
		Private pnlTreeListPreview As System.Windows.Forms.Panel
		Private splitter1 As System.Windows.Forms.Splitter
		Private pnlCaption As System.Windows.Forms.Panel
		Private lbPreview As System.Windows.Forms.Label
		Private tcOptions As System.Windows.Forms.TabControl
		Private pnlOptions As System.Windows.Forms.Panel
		Private tabPage2 As System.Windows.Forms.TabPage
		Private tabPage3 As System.Windows.Forms.TabPage
		Private label1 As System.Windows.Forms.Label
		Private chbHeader As DevExpress.XtraEditors.CheckEdit
		Private chbPreview As DevExpress.XtraEditors.CheckEdit
		Private chbFooter As DevExpress.XtraEditors.CheckEdit
		Private chbHorzLines As DevExpress.XtraEditors.CheckEdit
		Private chbVertLines As DevExpress.XtraEditors.CheckEdit
		Private chbAutoWidth As DevExpress.XtraEditors.CheckEdit
		Private label2 As System.Windows.Forms.Label
		Private label3 As System.Windows.Forms.Label
		Private chbDefaultStyles As DevExpress.XtraEditors.CheckEdit
		Private label4 As System.Windows.Forms.Label

		Private Sub InitializeComponent()
			Me.components = New System.ComponentModel.Container()
			Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(TreeListPrinting))
			Me.pnlOptions = New System.Windows.Forms.Panel()
			Me.tcOptions = New System.Windows.Forms.TabControl()
			Me.tabPage1 = New System.Windows.Forms.TabPage()
			Me.chbTreeIndent = New DevExpress.XtraEditors.CheckEdit()
			Me.chbTreeButtons = New DevExpress.XtraEditors.CheckEdit()
			Me.chbTree = New DevExpress.XtraEditors.CheckEdit()
			Me.chbImages = New DevExpress.XtraEditors.CheckEdit()
			Me.chbVertLines = New DevExpress.XtraEditors.CheckEdit()
			Me.chbHorzLines = New DevExpress.XtraEditors.CheckEdit()
			Me.chbRowFooter = New DevExpress.XtraEditors.CheckEdit()
			Me.chbFooter = New DevExpress.XtraEditors.CheckEdit()
			Me.chbPreview = New DevExpress.XtraEditors.CheckEdit()
			Me.chbHeader = New DevExpress.XtraEditors.CheckEdit()
			Me.label1 = New System.Windows.Forms.Label()
			Me.tabPage2 = New System.Windows.Forms.TabPage()
			Me.chbAutoRowHeight = New DevExpress.XtraEditors.CheckEdit()
			Me.chbAllNodes = New DevExpress.XtraEditors.CheckEdit()
			Me.label3 = New System.Windows.Forms.Label()
			Me.chbAutoWidth = New DevExpress.XtraEditors.CheckEdit()
			Me.label2 = New System.Windows.Forms.Label()
			Me.tabPage3 = New System.Windows.Forms.TabPage()
			Me.chbDefaultStyles = New DevExpress.XtraEditors.CheckEdit()
			Me.label4 = New System.Windows.Forms.Label()
			Me.splitter1 = New System.Windows.Forms.Splitter()
			Me.pnlCaption = New System.Windows.Forms.Panel()
			Me.lbPreview = New System.Windows.Forms.Label()
			Me.pnlTreeListPreview = New System.Windows.Forms.Panel()
			Me.imageList1 = New System.Windows.Forms.ImageList(Me.components)
			Me.pnlMain.SuspendLayout()
			Me.pnlOptions.SuspendLayout()
			Me.tcOptions.SuspendLayout()
			Me.tabPage1.SuspendLayout()
			CType(Me.chbTreeIndent.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
			CType(Me.chbTreeButtons.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
			CType(Me.chbTree.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
			CType(Me.chbImages.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
			CType(Me.chbVertLines.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
			CType(Me.chbHorzLines.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
			CType(Me.chbRowFooter.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
			CType(Me.chbFooter.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
			CType(Me.chbPreview.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
			CType(Me.chbHeader.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
			Me.tabPage2.SuspendLayout()
			CType(Me.chbAutoRowHeight.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
			CType(Me.chbAllNodes.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
			CType(Me.chbAutoWidth.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
			Me.tabPage3.SuspendLayout()
			CType(Me.chbDefaultStyles.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
			Me.pnlCaption.SuspendLayout()
			Me.SuspendLayout()
			' 
			' pnlMain
			' 
			Me.pnlMain.Controls.AddRange(New System.Windows.Forms.Control() {Me.pnlTreeListPreview, Me.pnlCaption, Me.splitter1, Me.pnlOptions})
			Me.pnlMain.Size = CType(resources.GetObject("pnlMain.Size"), System.Drawing.Size)
			' 
			' pnlOptions
			' 
			Me.pnlOptions.AccessibleDescription = CType(resources.GetObject("pnlOptions.AccessibleDescription"), String)
			Me.pnlOptions.AccessibleName = CType(resources.GetObject("pnlOptions.AccessibleName"), String)
			Me.pnlOptions.Anchor = CType(resources.GetObject("pnlOptions.Anchor"), System.Windows.Forms.AnchorStyles)
			Me.pnlOptions.AutoScroll = CType(resources.GetObject("pnlOptions.AutoScroll"), Boolean)
			Me.pnlOptions.AutoScrollMargin = CType(resources.GetObject("pnlOptions.AutoScrollMargin"), System.Drawing.Size)
			Me.pnlOptions.AutoScrollMinSize = CType(resources.GetObject("pnlOptions.AutoScrollMinSize"), System.Drawing.Size)
			Me.pnlOptions.BackgroundImage = CType(resources.GetObject("pnlOptions.BackgroundImage"), System.Drawing.Image)
			Me.pnlOptions.Controls.AddRange(New System.Windows.Forms.Control() {Me.tcOptions})
			Me.pnlOptions.Dock = CType(resources.GetObject("pnlOptions.Dock"), System.Windows.Forms.DockStyle)
			Me.pnlOptions.Enabled = CType(resources.GetObject("pnlOptions.Enabled"), Boolean)
			Me.pnlOptions.Font = CType(resources.GetObject("pnlOptions.Font"), System.Drawing.Font)
			Me.pnlOptions.ImeMode = CType(resources.GetObject("pnlOptions.ImeMode"), System.Windows.Forms.ImeMode)
			Me.pnlOptions.Location = CType(resources.GetObject("pnlOptions.Location"), System.Drawing.Point)
			Me.pnlOptions.Name = "pnlOptions"
			Me.pnlOptions.RightToLeft = CType(resources.GetObject("pnlOptions.RightToLeft"), System.Windows.Forms.RightToLeft)
			Me.pnlOptions.Size = CType(resources.GetObject("pnlOptions.Size"), System.Drawing.Size)
			Me.pnlOptions.TabIndex = CType(resources.GetObject("pnlOptions.TabIndex"), Integer)
			Me.pnlOptions.Text = resources.GetString("pnlOptions.Text")
			Me.pnlOptions.Visible = CType(resources.GetObject("pnlOptions.Visible"), Boolean)
			' 
			' tcOptions
			' 
			Me.tcOptions.AccessibleDescription = CType(resources.GetObject("tcOptions.AccessibleDescription"), String)
			Me.tcOptions.AccessibleName = CType(resources.GetObject("tcOptions.AccessibleName"), String)
			Me.tcOptions.Alignment = CType(resources.GetObject("tcOptions.Alignment"), System.Windows.Forms.TabAlignment)
			Me.tcOptions.Anchor = CType(resources.GetObject("tcOptions.Anchor"), System.Windows.Forms.AnchorStyles)
			Me.tcOptions.Appearance = CType(resources.GetObject("tcOptions.Appearance"), System.Windows.Forms.TabAppearance)
			Me.tcOptions.BackgroundImage = CType(resources.GetObject("tcOptions.BackgroundImage"), System.Drawing.Image)
			Me.tcOptions.Controls.AddRange(New System.Windows.Forms.Control() {Me.tabPage1, Me.tabPage2, Me.tabPage3})
			Me.tcOptions.Dock = CType(resources.GetObject("tcOptions.Dock"), System.Windows.Forms.DockStyle)
			Me.tcOptions.Enabled = CType(resources.GetObject("tcOptions.Enabled"), Boolean)
			Me.tcOptions.Font = CType(resources.GetObject("tcOptions.Font"), System.Drawing.Font)
			Me.tcOptions.ImeMode = CType(resources.GetObject("tcOptions.ImeMode"), System.Windows.Forms.ImeMode)
			Me.tcOptions.ItemSize = CType(resources.GetObject("tcOptions.ItemSize"), System.Drawing.Size)
			Me.tcOptions.Location = CType(resources.GetObject("tcOptions.Location"), System.Drawing.Point)
			Me.tcOptions.Name = "tcOptions"
			Me.tcOptions.Padding = CType(resources.GetObject("tcOptions.Padding"), System.Drawing.Point)
			Me.tcOptions.RightToLeft = CType(resources.GetObject("tcOptions.RightToLeft"), System.Windows.Forms.RightToLeft)
			Me.tcOptions.SelectedIndex = 0
			Me.tcOptions.ShowToolTips = CType(resources.GetObject("tcOptions.ShowToolTips"), Boolean)
			Me.tcOptions.Size = CType(resources.GetObject("tcOptions.Size"), System.Drawing.Size)
			Me.tcOptions.TabIndex = CType(resources.GetObject("tcOptions.TabIndex"), Integer)
			Me.tcOptions.Text = resources.GetString("tcOptions.Text")
			Me.tcOptions.Visible = CType(resources.GetObject("tcOptions.Visible"), Boolean)
			' 
			' tabPage1
			' 
			Me.tabPage1.AccessibleDescription = CType(resources.GetObject("tabPage1.AccessibleDescription"), String)
			Me.tabPage1.AccessibleName = CType(resources.GetObject("tabPage1.AccessibleName"), String)
			Me.tabPage1.Anchor = CType(resources.GetObject("tabPage1.Anchor"), System.Windows.Forms.AnchorStyles)
			Me.tabPage1.AutoScroll = CType(resources.GetObject("tabPage1.AutoScroll"), Boolean)
			Me.tabPage1.AutoScrollMargin = CType(resources.GetObject("tabPage1.AutoScrollMargin"), System.Drawing.Size)
			Me.tabPage1.AutoScrollMinSize = CType(resources.GetObject("tabPage1.AutoScrollMinSize"), System.Drawing.Size)
			Me.tabPage1.BackgroundImage = CType(resources.GetObject("tabPage1.BackgroundImage"), System.Drawing.Image)
			Me.tabPage1.Controls.AddRange(New System.Windows.Forms.Control() {Me.chbTreeIndent, Me.chbTreeButtons, Me.chbTree, Me.chbImages, Me.chbVertLines, Me.chbHorzLines, Me.chbRowFooter, Me.chbFooter, Me.chbPreview, Me.chbHeader, Me.label1})
			Me.tabPage1.Dock = CType(resources.GetObject("tabPage1.Dock"), System.Windows.Forms.DockStyle)
			Me.tabPage1.Enabled = CType(resources.GetObject("tabPage1.Enabled"), Boolean)
			Me.tabPage1.Font = CType(resources.GetObject("tabPage1.Font"), System.Drawing.Font)
			Me.tabPage1.ImageIndex = CType(resources.GetObject("tabPage1.ImageIndex"), Integer)
			Me.tabPage1.ImeMode = CType(resources.GetObject("tabPage1.ImeMode"), System.Windows.Forms.ImeMode)
			Me.tabPage1.Location = CType(resources.GetObject("tabPage1.Location"), System.Drawing.Point)
			Me.tabPage1.Name = "tabPage1"
			Me.tabPage1.RightToLeft = CType(resources.GetObject("tabPage1.RightToLeft"), System.Windows.Forms.RightToLeft)
			Me.tabPage1.Size = CType(resources.GetObject("tabPage1.Size"), System.Drawing.Size)
			Me.tabPage1.TabIndex = CType(resources.GetObject("tabPage1.TabIndex"), Integer)
			Me.tabPage1.Text = resources.GetString("tabPage1.Text")
			Me.tabPage1.ToolTipText = resources.GetString("tabPage1.ToolTipText")
			Me.tabPage1.Visible = CType(resources.GetObject("tabPage1.Visible"), Boolean)
			AddHandler Me.tabPage1.Paint, AddressOf Me.tabPage1_Paint
			' 
			' chbTreeIndent
			' 
			Me.chbTreeIndent.AccessibleDescription = CType(resources.GetObject("chbTreeIndent.AccessibleDescription"), String)
			Me.chbTreeIndent.AccessibleName = CType(resources.GetObject("chbTreeIndent.AccessibleName"), String)
			Me.chbTreeIndent.Anchor = CType(resources.GetObject("chbTreeIndent.Anchor"), System.Windows.Forms.AnchorStyles)
			Me.chbTreeIndent.BackgroundImage = CType(resources.GetObject("chbTreeIndent.BackgroundImage"), System.Drawing.Image)
			Me.chbTreeIndent.Dock = CType(resources.GetObject("chbTreeIndent.Dock"), System.Windows.Forms.DockStyle)
			Me.chbTreeIndent.EditValue = CType(resources.GetObject("chbTreeIndent.EditValue"), Boolean)
			Me.chbTreeIndent.ImeMode = CType(resources.GetObject("chbTreeIndent.ImeMode"), System.Windows.Forms.ImeMode)
			Me.chbTreeIndent.Location = CType(resources.GetObject("chbTreeIndent.Location"), System.Drawing.Point)
			Me.chbTreeIndent.Name = "chbTreeIndent"
			Me.chbTreeIndent.Properties.Caption = resources.GetString("chbTreeIndent.Properties.Caption")
			Me.chbTreeIndent.Properties.NullText = resources.GetString("chbTreeIndent.Properties.NullText")
			Me.chbTreeIndent.RightToLeft = CType(resources.GetObject("chbTreeIndent.RightToLeft"), System.Windows.Forms.RightToLeft)
			Me.chbTreeIndent.Size = CType(resources.GetObject("chbTreeIndent.Size"), System.Drawing.Size)
			Me.chbTreeIndent.TabIndex = CType(resources.GetObject("chbTreeIndent.TabIndex"), Integer)
			Me.chbTreeIndent.Tag = "9"
			Me.chbTreeIndent.Visible = CType(resources.GetObject("chbTreeIndent.Visible"), Boolean)
			AddHandler Me.chbTreeIndent.CheckStateChanged, AddressOf Me.chbTreeIndent_CheckStateChanged
			' 
			' chbTreeButtons
			' 
			Me.chbTreeButtons.AccessibleDescription = CType(resources.GetObject("chbTreeButtons.AccessibleDescription"), String)
			Me.chbTreeButtons.AccessibleName = CType(resources.GetObject("chbTreeButtons.AccessibleName"), String)
			Me.chbTreeButtons.Anchor = CType(resources.GetObject("chbTreeButtons.Anchor"), System.Windows.Forms.AnchorStyles)
			Me.chbTreeButtons.BackgroundImage = CType(resources.GetObject("chbTreeButtons.BackgroundImage"), System.Drawing.Image)
			Me.chbTreeButtons.Dock = CType(resources.GetObject("chbTreeButtons.Dock"), System.Windows.Forms.DockStyle)
			Me.chbTreeButtons.EditValue = CType(resources.GetObject("chbTreeButtons.EditValue"), Boolean)
			Me.chbTreeButtons.ImeMode = CType(resources.GetObject("chbTreeButtons.ImeMode"), System.Windows.Forms.ImeMode)
			Me.chbTreeButtons.Location = CType(resources.GetObject("chbTreeButtons.Location"), System.Drawing.Point)
			Me.chbTreeButtons.Name = "chbTreeButtons"
			Me.chbTreeButtons.Properties.Caption = resources.GetString("chbTreeButtons.Properties.Caption")
			Me.chbTreeButtons.Properties.NullText = resources.GetString("chbTreeButtons.Properties.NullText")
			Me.chbTreeButtons.RightToLeft = CType(resources.GetObject("chbTreeButtons.RightToLeft"), System.Windows.Forms.RightToLeft)
			Me.chbTreeButtons.Size = CType(resources.GetObject("chbTreeButtons.Size"), System.Drawing.Size)
			Me.chbTreeButtons.TabIndex = CType(resources.GetObject("chbTreeButtons.TabIndex"), Integer)
			Me.chbTreeButtons.Tag = "8"
			Me.chbTreeButtons.Visible = CType(resources.GetObject("chbTreeButtons.Visible"), Boolean)
			AddHandler Me.chbTreeButtons.CheckStateChanged, AddressOf Me.chbTreeButtons_CheckStateChanged
			' 
			' chbTree
			' 
			Me.chbTree.AccessibleDescription = CType(resources.GetObject("chbTree.AccessibleDescription"), String)
			Me.chbTree.AccessibleName = CType(resources.GetObject("chbTree.AccessibleName"), String)
			Me.chbTree.Anchor = CType(resources.GetObject("chbTree.Anchor"), System.Windows.Forms.AnchorStyles)
			Me.chbTree.BackgroundImage = CType(resources.GetObject("chbTree.BackgroundImage"), System.Drawing.Image)
			Me.chbTree.Dock = CType(resources.GetObject("chbTree.Dock"), System.Windows.Forms.DockStyle)
			Me.chbTree.EditValue = CType(resources.GetObject("chbTree.EditValue"), Boolean)
			Me.chbTree.ImeMode = CType(resources.GetObject("chbTree.ImeMode"), System.Windows.Forms.ImeMode)
			Me.chbTree.Location = CType(resources.GetObject("chbTree.Location"), System.Drawing.Point)
			Me.chbTree.Name = "chbTree"
			Me.chbTree.Properties.Caption = resources.GetString("chbTree.Properties.Caption")
			Me.chbTree.Properties.NullText = resources.GetString("chbTree.Properties.NullText")
			Me.chbTree.RightToLeft = CType(resources.GetObject("chbTree.RightToLeft"), System.Windows.Forms.RightToLeft)
			Me.chbTree.Size = CType(resources.GetObject("chbTree.Size"), System.Drawing.Size)
			Me.chbTree.TabIndex = CType(resources.GetObject("chbTree.TabIndex"), Integer)
			Me.chbTree.Tag = "7"
			Me.chbTree.Visible = CType(resources.GetObject("chbTree.Visible"), Boolean)
			AddHandler Me.chbTree.CheckStateChanged, AddressOf Me.chbTree_CheckStateChanged
			' 
			' chbImages
			' 
			Me.chbImages.AccessibleDescription = CType(resources.GetObject("chbImages.AccessibleDescription"), String)
			Me.chbImages.AccessibleName = CType(resources.GetObject("chbImages.AccessibleName"), String)
			Me.chbImages.Anchor = CType(resources.GetObject("chbImages.Anchor"), System.Windows.Forms.AnchorStyles)
			Me.chbImages.BackgroundImage = CType(resources.GetObject("chbImages.BackgroundImage"), System.Drawing.Image)
			Me.chbImages.Dock = CType(resources.GetObject("chbImages.Dock"), System.Windows.Forms.DockStyle)
			Me.chbImages.EditValue = CType(resources.GetObject("chbImages.EditValue"), Boolean)
			Me.chbImages.ImeMode = CType(resources.GetObject("chbImages.ImeMode"), System.Windows.Forms.ImeMode)
			Me.chbImages.Location = CType(resources.GetObject("chbImages.Location"), System.Drawing.Point)
			Me.chbImages.Name = "chbImages"
			Me.chbImages.Properties.Caption = resources.GetString("chbImages.Properties.Caption")
			Me.chbImages.Properties.NullText = resources.GetString("chbImages.Properties.NullText")
			Me.chbImages.RightToLeft = CType(resources.GetObject("chbImages.RightToLeft"), System.Windows.Forms.RightToLeft)
			Me.chbImages.Size = CType(resources.GetObject("chbImages.Size"), System.Drawing.Size)
			Me.chbImages.TabIndex = CType(resources.GetObject("chbImages.TabIndex"), Integer)
			Me.chbImages.Tag = "6"
			Me.chbImages.Visible = CType(resources.GetObject("chbImages.Visible"), Boolean)
			AddHandler Me.chbImages.CheckStateChanged, AddressOf Me.chbImages_CheckStateChanged
			' 
			' chbVertLines
			' 
			Me.chbVertLines.AccessibleDescription = CType(resources.GetObject("chbVertLines.AccessibleDescription"), String)
			Me.chbVertLines.AccessibleName = CType(resources.GetObject("chbVertLines.AccessibleName"), String)
			Me.chbVertLines.Anchor = CType(resources.GetObject("chbVertLines.Anchor"), System.Windows.Forms.AnchorStyles)
			Me.chbVertLines.BackgroundImage = CType(resources.GetObject("chbVertLines.BackgroundImage"), System.Drawing.Image)
			Me.chbVertLines.Dock = CType(resources.GetObject("chbVertLines.Dock"), System.Windows.Forms.DockStyle)
			Me.chbVertLines.EditValue = CType(resources.GetObject("chbVertLines.EditValue"), Boolean)
			Me.chbVertLines.ImeMode = CType(resources.GetObject("chbVertLines.ImeMode"), System.Windows.Forms.ImeMode)
			Me.chbVertLines.Location = CType(resources.GetObject("chbVertLines.Location"), System.Drawing.Point)
			Me.chbVertLines.Name = "chbVertLines"
			Me.chbVertLines.Properties.Caption = resources.GetString("chbVertLines.Properties.Caption")
			Me.chbVertLines.Properties.NullText = resources.GetString("chbVertLines.Properties.NullText")
			Me.chbVertLines.RightToLeft = CType(resources.GetObject("chbVertLines.RightToLeft"), System.Windows.Forms.RightToLeft)
			Me.chbVertLines.Size = CType(resources.GetObject("chbVertLines.Size"), System.Drawing.Size)
			Me.chbVertLines.TabIndex = CType(resources.GetObject("chbVertLines.TabIndex"), Integer)
			Me.chbVertLines.Tag = "5"
			Me.chbVertLines.Visible = CType(resources.GetObject("chbVertLines.Visible"), Boolean)
			AddHandler Me.chbVertLines.CheckStateChanged, AddressOf Me.chbVertLines_CheckStateChanged
			' 
			' chbHorzLines
			' 
			Me.chbHorzLines.AccessibleDescription = CType(resources.GetObject("chbHorzLines.AccessibleDescription"), String)
			Me.chbHorzLines.AccessibleName = CType(resources.GetObject("chbHorzLines.AccessibleName"), String)
			Me.chbHorzLines.Anchor = CType(resources.GetObject("chbHorzLines.Anchor"), System.Windows.Forms.AnchorStyles)
			Me.chbHorzLines.BackgroundImage = CType(resources.GetObject("chbHorzLines.BackgroundImage"), System.Drawing.Image)
			Me.chbHorzLines.Dock = CType(resources.GetObject("chbHorzLines.Dock"), System.Windows.Forms.DockStyle)
			Me.chbHorzLines.EditValue = CType(resources.GetObject("chbHorzLines.EditValue"), Boolean)
			Me.chbHorzLines.ImeMode = CType(resources.GetObject("chbHorzLines.ImeMode"), System.Windows.Forms.ImeMode)
			Me.chbHorzLines.Location = CType(resources.GetObject("chbHorzLines.Location"), System.Drawing.Point)
			Me.chbHorzLines.Name = "chbHorzLines"
			Me.chbHorzLines.Properties.Caption = resources.GetString("chbHorzLines.Properties.Caption")
			Me.chbHorzLines.Properties.NullText = resources.GetString("chbHorzLines.Properties.NullText")
			Me.chbHorzLines.RightToLeft = CType(resources.GetObject("chbHorzLines.RightToLeft"), System.Windows.Forms.RightToLeft)
			Me.chbHorzLines.Size = CType(resources.GetObject("chbHorzLines.Size"), System.Drawing.Size)
			Me.chbHorzLines.TabIndex = CType(resources.GetObject("chbHorzLines.TabIndex"), Integer)
			Me.chbHorzLines.Tag = "4"
			Me.chbHorzLines.Visible = CType(resources.GetObject("chbHorzLines.Visible"), Boolean)
			AddHandler Me.chbHorzLines.CheckStateChanged, AddressOf Me.chbHorzLines_CheckStateChanged
			' 
			' chbRowFooter
			' 
			Me.chbRowFooter.AccessibleDescription = CType(resources.GetObject("chbRowFooter.AccessibleDescription"), String)
			Me.chbRowFooter.AccessibleName = CType(resources.GetObject("chbRowFooter.AccessibleName"), String)
			Me.chbRowFooter.Anchor = CType(resources.GetObject("chbRowFooter.Anchor"), System.Windows.Forms.AnchorStyles)
			Me.chbRowFooter.BackgroundImage = CType(resources.GetObject("chbRowFooter.BackgroundImage"), System.Drawing.Image)
			Me.chbRowFooter.Dock = CType(resources.GetObject("chbRowFooter.Dock"), System.Windows.Forms.DockStyle)
			Me.chbRowFooter.EditValue = CType(resources.GetObject("chbRowFooter.EditValue"), Boolean)
			Me.chbRowFooter.ImeMode = CType(resources.GetObject("chbRowFooter.ImeMode"), System.Windows.Forms.ImeMode)
			Me.chbRowFooter.Location = CType(resources.GetObject("chbRowFooter.Location"), System.Drawing.Point)
			Me.chbRowFooter.Name = "chbRowFooter"
			Me.chbRowFooter.Properties.Caption = resources.GetString("chbRowFooter.Properties.Caption")
			Me.chbRowFooter.Properties.NullText = resources.GetString("chbRowFooter.Properties.NullText")
			Me.chbRowFooter.RightToLeft = CType(resources.GetObject("chbRowFooter.RightToLeft"), System.Windows.Forms.RightToLeft)
			Me.chbRowFooter.Size = CType(resources.GetObject("chbRowFooter.Size"), System.Drawing.Size)
			Me.chbRowFooter.TabIndex = CType(resources.GetObject("chbRowFooter.TabIndex"), Integer)
			Me.chbRowFooter.Tag = "3"
			Me.chbRowFooter.Visible = CType(resources.GetObject("chbRowFooter.Visible"), Boolean)
			AddHandler Me.chbRowFooter.CheckStateChanged, AddressOf Me.chbRowFooter_CheckStateChanged
			' 
			' chbFooter
			' 
			Me.chbFooter.AccessibleDescription = CType(resources.GetObject("chbFooter.AccessibleDescription"), String)
			Me.chbFooter.AccessibleName = CType(resources.GetObject("chbFooter.AccessibleName"), String)
			Me.chbFooter.Anchor = CType(resources.GetObject("chbFooter.Anchor"), System.Windows.Forms.AnchorStyles)
			Me.chbFooter.BackgroundImage = CType(resources.GetObject("chbFooter.BackgroundImage"), System.Drawing.Image)
			Me.chbFooter.Dock = CType(resources.GetObject("chbFooter.Dock"), System.Windows.Forms.DockStyle)
			Me.chbFooter.EditValue = CType(resources.GetObject("chbFooter.EditValue"), Boolean)
			Me.chbFooter.ImeMode = CType(resources.GetObject("chbFooter.ImeMode"), System.Windows.Forms.ImeMode)
			Me.chbFooter.Location = CType(resources.GetObject("chbFooter.Location"), System.Drawing.Point)
			Me.chbFooter.Name = "chbFooter"
			Me.chbFooter.Properties.Caption = resources.GetString("chbFooter.Properties.Caption")
			Me.chbFooter.Properties.NullText = resources.GetString("chbFooter.Properties.NullText")
			Me.chbFooter.RightToLeft = CType(resources.GetObject("chbFooter.RightToLeft"), System.Windows.Forms.RightToLeft)
			Me.chbFooter.Size = CType(resources.GetObject("chbFooter.Size"), System.Drawing.Size)
			Me.chbFooter.TabIndex = CType(resources.GetObject("chbFooter.TabIndex"), Integer)
			Me.chbFooter.Tag = "2"
			Me.chbFooter.Visible = CType(resources.GetObject("chbFooter.Visible"), Boolean)
			AddHandler Me.chbFooter.CheckStateChanged, AddressOf Me.chbFooter_CheckStateChanged
			' 
			' chbPreview
			' 
			Me.chbPreview.AccessibleDescription = CType(resources.GetObject("chbPreview.AccessibleDescription"), String)
			Me.chbPreview.AccessibleName = CType(resources.GetObject("chbPreview.AccessibleName"), String)
			Me.chbPreview.Anchor = CType(resources.GetObject("chbPreview.Anchor"), System.Windows.Forms.AnchorStyles)
			Me.chbPreview.BackgroundImage = CType(resources.GetObject("chbPreview.BackgroundImage"), System.Drawing.Image)
			Me.chbPreview.Dock = CType(resources.GetObject("chbPreview.Dock"), System.Windows.Forms.DockStyle)
			Me.chbPreview.EditValue = CType(resources.GetObject("chbPreview.EditValue"), Boolean)
			Me.chbPreview.ImeMode = CType(resources.GetObject("chbPreview.ImeMode"), System.Windows.Forms.ImeMode)
			Me.chbPreview.Location = CType(resources.GetObject("chbPreview.Location"), System.Drawing.Point)
			Me.chbPreview.Name = "chbPreview"
			Me.chbPreview.Properties.Caption = resources.GetString("chbPreview.Properties.Caption")
			Me.chbPreview.Properties.NullText = resources.GetString("chbPreview.Properties.NullText")
			Me.chbPreview.RightToLeft = CType(resources.GetObject("chbPreview.RightToLeft"), System.Windows.Forms.RightToLeft)
			Me.chbPreview.Size = CType(resources.GetObject("chbPreview.Size"), System.Drawing.Size)
			Me.chbPreview.TabIndex = CType(resources.GetObject("chbPreview.TabIndex"), Integer)
			Me.chbPreview.Tag = "1"
			Me.chbPreview.Visible = CType(resources.GetObject("chbPreview.Visible"), Boolean)
			AddHandler Me.chbPreview.CheckStateChanged, AddressOf Me.chbPreview_CheckStateChanged
			' 
			' chbHeader
			' 
			Me.chbHeader.AccessibleDescription = CType(resources.GetObject("chbHeader.AccessibleDescription"), String)
			Me.chbHeader.AccessibleName = CType(resources.GetObject("chbHeader.AccessibleName"), String)
			Me.chbHeader.Anchor = CType(resources.GetObject("chbHeader.Anchor"), System.Windows.Forms.AnchorStyles)
			Me.chbHeader.BackgroundImage = CType(resources.GetObject("chbHeader.BackgroundImage"), System.Drawing.Image)
			Me.chbHeader.Dock = CType(resources.GetObject("chbHeader.Dock"), System.Windows.Forms.DockStyle)
			Me.chbHeader.EditValue = CType(resources.GetObject("chbHeader.EditValue"), Boolean)
			Me.chbHeader.ImeMode = CType(resources.GetObject("chbHeader.ImeMode"), System.Windows.Forms.ImeMode)
			Me.chbHeader.Location = CType(resources.GetObject("chbHeader.Location"), System.Drawing.Point)
			Me.chbHeader.Name = "chbHeader"
			Me.chbHeader.Properties.Caption = resources.GetString("chbHeader.Properties.Caption")
			Me.chbHeader.Properties.NullText = resources.GetString("chbHeader.Properties.NullText")
			Me.chbHeader.RightToLeft = CType(resources.GetObject("chbHeader.RightToLeft"), System.Windows.Forms.RightToLeft)
			Me.chbHeader.Size = CType(resources.GetObject("chbHeader.Size"), System.Drawing.Size)
			Me.chbHeader.TabIndex = CType(resources.GetObject("chbHeader.TabIndex"), Integer)
			Me.chbHeader.Tag = "0"
			Me.chbHeader.Visible = CType(resources.GetObject("chbHeader.Visible"), Boolean)
			AddHandler Me.chbHeader.CheckStateChanged, AddressOf Me.chbHeader_CheckStateChanged
			' 
			' label1
			' 
			Me.label1.AccessibleDescription = CType(resources.GetObject("label1.AccessibleDescription"), String)
			Me.label1.AccessibleName = CType(resources.GetObject("label1.AccessibleName"), String)
			Me.label1.Anchor = CType(resources.GetObject("label1.Anchor"), System.Windows.Forms.AnchorStyles)
			Me.label1.AutoSize = CType(resources.GetObject("label1.AutoSize"), Boolean)
			Me.label1.BackColor = System.Drawing.SystemColors.ControlDark
			Me.label1.Dock = CType(resources.GetObject("label1.Dock"), System.Windows.Forms.DockStyle)
			Me.label1.Enabled = CType(resources.GetObject("label1.Enabled"), Boolean)
			Me.label1.Font = CType(resources.GetObject("label1.Font"), System.Drawing.Font)
			Me.label1.ForeColor = System.Drawing.SystemColors.HighlightText
			Me.label1.Image = CType(resources.GetObject("label1.Image"), System.Drawing.Image)
			Me.label1.ImageAlign = CType(resources.GetObject("label1.ImageAlign"), System.Drawing.ContentAlignment)
			Me.label1.ImageIndex = CType(resources.GetObject("label1.ImageIndex"), Integer)
			Me.label1.ImeMode = CType(resources.GetObject("label1.ImeMode"), System.Windows.Forms.ImeMode)
			Me.label1.Location = CType(resources.GetObject("label1.Location"), System.Drawing.Point)
			Me.label1.Name = "label1"
			Me.label1.RightToLeft = CType(resources.GetObject("label1.RightToLeft"), System.Windows.Forms.RightToLeft)
			Me.label1.Size = CType(resources.GetObject("label1.Size"), System.Drawing.Size)
			Me.label1.TabIndex = CType(resources.GetObject("label1.TabIndex"), Integer)
			Me.label1.Text = resources.GetString("label1.Text")
			Me.label1.TextAlign = CType(resources.GetObject("label1.TextAlign"), System.Drawing.ContentAlignment)
			Me.label1.Visible = CType(resources.GetObject("label1.Visible"), Boolean)
			' 
			' tabPage2
			' 
			Me.tabPage2.AccessibleDescription = CType(resources.GetObject("tabPage2.AccessibleDescription"), String)
			Me.tabPage2.AccessibleName = CType(resources.GetObject("tabPage2.AccessibleName"), String)
			Me.tabPage2.Anchor = CType(resources.GetObject("tabPage2.Anchor"), System.Windows.Forms.AnchorStyles)
			Me.tabPage2.AutoScroll = CType(resources.GetObject("tabPage2.AutoScroll"), Boolean)
			Me.tabPage2.AutoScrollMargin = CType(resources.GetObject("tabPage2.AutoScrollMargin"), System.Drawing.Size)
			Me.tabPage2.AutoScrollMinSize = CType(resources.GetObject("tabPage2.AutoScrollMinSize"), System.Drawing.Size)
			Me.tabPage2.BackgroundImage = CType(resources.GetObject("tabPage2.BackgroundImage"), System.Drawing.Image)
			Me.tabPage2.Controls.AddRange(New System.Windows.Forms.Control() {Me.chbAutoRowHeight, Me.chbAllNodes, Me.label3, Me.chbAutoWidth, Me.label2})
			Me.tabPage2.Dock = CType(resources.GetObject("tabPage2.Dock"), System.Windows.Forms.DockStyle)
			Me.tabPage2.Enabled = CType(resources.GetObject("tabPage2.Enabled"), Boolean)
			Me.tabPage2.Font = CType(resources.GetObject("tabPage2.Font"), System.Drawing.Font)
			Me.tabPage2.ImageIndex = CType(resources.GetObject("tabPage2.ImageIndex"), Integer)
			Me.tabPage2.ImeMode = CType(resources.GetObject("tabPage2.ImeMode"), System.Windows.Forms.ImeMode)
			Me.tabPage2.Location = CType(resources.GetObject("tabPage2.Location"), System.Drawing.Point)
			Me.tabPage2.Name = "tabPage2"
			Me.tabPage2.RightToLeft = CType(resources.GetObject("tabPage2.RightToLeft"), System.Windows.Forms.RightToLeft)
			Me.tabPage2.Size = CType(resources.GetObject("tabPage2.Size"), System.Drawing.Size)
			Me.tabPage2.TabIndex = CType(resources.GetObject("tabPage2.TabIndex"), Integer)
			Me.tabPage2.Text = resources.GetString("tabPage2.Text")
			Me.tabPage2.ToolTipText = resources.GetString("tabPage2.ToolTipText")
			Me.tabPage2.Visible = CType(resources.GetObject("tabPage2.Visible"), Boolean)
			AddHandler Me.tabPage2.Paint, AddressOf Me.tabPage2_Paint
			' 
			' chbAutoRowHeight
			' 
			Me.chbAutoRowHeight.AccessibleDescription = CType(resources.GetObject("chbAutoRowHeight.AccessibleDescription"), String)
			Me.chbAutoRowHeight.AccessibleName = CType(resources.GetObject("chbAutoRowHeight.AccessibleName"), String)
			Me.chbAutoRowHeight.Anchor = CType(resources.GetObject("chbAutoRowHeight.Anchor"), System.Windows.Forms.AnchorStyles)
			Me.chbAutoRowHeight.BackgroundImage = CType(resources.GetObject("chbAutoRowHeight.BackgroundImage"), System.Drawing.Image)
			Me.chbAutoRowHeight.Dock = CType(resources.GetObject("chbAutoRowHeight.Dock"), System.Windows.Forms.DockStyle)
			Me.chbAutoRowHeight.EditValue = CType(resources.GetObject("chbAutoRowHeight.EditValue"), Boolean)
			Me.chbAutoRowHeight.ImeMode = CType(resources.GetObject("chbAutoRowHeight.ImeMode"), System.Windows.Forms.ImeMode)
			Me.chbAutoRowHeight.Location = CType(resources.GetObject("chbAutoRowHeight.Location"), System.Drawing.Point)
			Me.chbAutoRowHeight.Name = "chbAutoRowHeight"
			Me.chbAutoRowHeight.Properties.Caption = resources.GetString("chbAutoRowHeight.Properties.Caption")
			Me.chbAutoRowHeight.Properties.NullText = resources.GetString("chbAutoRowHeight.Properties.NullText")
			Me.chbAutoRowHeight.RightToLeft = CType(resources.GetObject("chbAutoRowHeight.RightToLeft"), System.Windows.Forms.RightToLeft)
			Me.chbAutoRowHeight.Size = CType(resources.GetObject("chbAutoRowHeight.Size"), System.Drawing.Size)
			Me.chbAutoRowHeight.TabIndex = CType(resources.GetObject("chbAutoRowHeight.TabIndex"), Integer)
			Me.chbAutoRowHeight.Tag = "11"
			Me.chbAutoRowHeight.Visible = CType(resources.GetObject("chbAutoRowHeight.Visible"), Boolean)
			AddHandler Me.chbAutoRowHeight.CheckStateChanged, AddressOf Me.chbAutoRowHeight_CheckStateChanged
			' 
			' chbAllNodes
			' 
			Me.chbAllNodes.AccessibleDescription = CType(resources.GetObject("chbAllNodes.AccessibleDescription"), String)
			Me.chbAllNodes.AccessibleName = CType(resources.GetObject("chbAllNodes.AccessibleName"), String)
			Me.chbAllNodes.Anchor = CType(resources.GetObject("chbAllNodes.Anchor"), System.Windows.Forms.AnchorStyles)
			Me.chbAllNodes.BackgroundImage = CType(resources.GetObject("chbAllNodes.BackgroundImage"), System.Drawing.Image)
			Me.chbAllNodes.Dock = CType(resources.GetObject("chbAllNodes.Dock"), System.Windows.Forms.DockStyle)
			Me.chbAllNodes.EditValue = CType(resources.GetObject("chbAllNodes.EditValue"), Boolean)
			Me.chbAllNodes.ImeMode = CType(resources.GetObject("chbAllNodes.ImeMode"), System.Windows.Forms.ImeMode)
			Me.chbAllNodes.Location = CType(resources.GetObject("chbAllNodes.Location"), System.Drawing.Point)
			Me.chbAllNodes.Name = "chbAllNodes"
			Me.chbAllNodes.Properties.Caption = resources.GetString("chbAllNodes.Properties.Caption")
			Me.chbAllNodes.Properties.NullText = resources.GetString("chbAllNodes.Properties.NullText")
			Me.chbAllNodes.RightToLeft = CType(resources.GetObject("chbAllNodes.RightToLeft"), System.Windows.Forms.RightToLeft)
			Me.chbAllNodes.Size = CType(resources.GetObject("chbAllNodes.Size"), System.Drawing.Size)
			Me.chbAllNodes.TabIndex = CType(resources.GetObject("chbAllNodes.TabIndex"), Integer)
			Me.chbAllNodes.Tag = "12"
			Me.chbAllNodes.Visible = CType(resources.GetObject("chbAllNodes.Visible"), Boolean)
			AddHandler Me.chbAllNodes.CheckStateChanged, AddressOf Me.chbAllNodes_CheckStateChanged
			' 
			' label3
			' 
			Me.label3.AccessibleDescription = CType(resources.GetObject("label3.AccessibleDescription"), String)
			Me.label3.AccessibleName = CType(resources.GetObject("label3.AccessibleName"), String)
			Me.label3.Anchor = CType(resources.GetObject("label3.Anchor"), System.Windows.Forms.AnchorStyles)
			Me.label3.AutoSize = CType(resources.GetObject("label3.AutoSize"), Boolean)
			Me.label3.BackColor = System.Drawing.SystemColors.ControlDark
			Me.label3.Dock = CType(resources.GetObject("label3.Dock"), System.Windows.Forms.DockStyle)
			Me.label3.Enabled = CType(resources.GetObject("label3.Enabled"), Boolean)
			Me.label3.Font = CType(resources.GetObject("label3.Font"), System.Drawing.Font)
			Me.label3.ForeColor = System.Drawing.SystemColors.HighlightText
			Me.label3.Image = CType(resources.GetObject("label3.Image"), System.Drawing.Image)
			Me.label3.ImageAlign = CType(resources.GetObject("label3.ImageAlign"), System.Drawing.ContentAlignment)
			Me.label3.ImageIndex = CType(resources.GetObject("label3.ImageIndex"), Integer)
			Me.label3.ImeMode = CType(resources.GetObject("label3.ImeMode"), System.Windows.Forms.ImeMode)
			Me.label3.Location = CType(resources.GetObject("label3.Location"), System.Drawing.Point)
			Me.label3.Name = "label3"
			Me.label3.RightToLeft = CType(resources.GetObject("label3.RightToLeft"), System.Windows.Forms.RightToLeft)
			Me.label3.Size = CType(resources.GetObject("label3.Size"), System.Drawing.Size)
			Me.label3.TabIndex = CType(resources.GetObject("label3.TabIndex"), Integer)
			Me.label3.Text = resources.GetString("label3.Text")
			Me.label3.TextAlign = CType(resources.GetObject("label3.TextAlign"), System.Drawing.ContentAlignment)
			Me.label3.Visible = CType(resources.GetObject("label3.Visible"), Boolean)
			' 
			' chbAutoWidth
			' 
			Me.chbAutoWidth.AccessibleDescription = CType(resources.GetObject("chbAutoWidth.AccessibleDescription"), String)
			Me.chbAutoWidth.AccessibleName = CType(resources.GetObject("chbAutoWidth.AccessibleName"), String)
			Me.chbAutoWidth.Anchor = CType(resources.GetObject("chbAutoWidth.Anchor"), System.Windows.Forms.AnchorStyles)
			Me.chbAutoWidth.BackgroundImage = CType(resources.GetObject("chbAutoWidth.BackgroundImage"), System.Drawing.Image)
			Me.chbAutoWidth.Dock = CType(resources.GetObject("chbAutoWidth.Dock"), System.Windows.Forms.DockStyle)
			Me.chbAutoWidth.EditValue = CType(resources.GetObject("chbAutoWidth.EditValue"), Boolean)
			Me.chbAutoWidth.ImeMode = CType(resources.GetObject("chbAutoWidth.ImeMode"), System.Windows.Forms.ImeMode)
			Me.chbAutoWidth.Location = CType(resources.GetObject("chbAutoWidth.Location"), System.Drawing.Point)
			Me.chbAutoWidth.Name = "chbAutoWidth"
			Me.chbAutoWidth.Properties.Caption = resources.GetString("chbAutoWidth.Properties.Caption")
			Me.chbAutoWidth.Properties.NullText = resources.GetString("chbAutoWidth.Properties.NullText")
			Me.chbAutoWidth.RightToLeft = CType(resources.GetObject("chbAutoWidth.RightToLeft"), System.Windows.Forms.RightToLeft)
			Me.chbAutoWidth.Size = CType(resources.GetObject("chbAutoWidth.Size"), System.Drawing.Size)
			Me.chbAutoWidth.TabIndex = CType(resources.GetObject("chbAutoWidth.TabIndex"), Integer)
			Me.chbAutoWidth.Tag = "10"
			Me.chbAutoWidth.Visible = CType(resources.GetObject("chbAutoWidth.Visible"), Boolean)
			AddHandler Me.chbAutoWidth.CheckStateChanged, AddressOf Me.chbAutoWidth_CheckStateChanged
			' 
			' label2
			' 
			Me.label2.AccessibleDescription = CType(resources.GetObject("label2.AccessibleDescription"), String)
			Me.label2.AccessibleName = CType(resources.GetObject("label2.AccessibleName"), String)
			Me.label2.Anchor = CType(resources.GetObject("label2.Anchor"), System.Windows.Forms.AnchorStyles)
			Me.label2.AutoSize = CType(resources.GetObject("label2.AutoSize"), Boolean)
			Me.label2.BackColor = System.Drawing.SystemColors.ControlDark
			Me.label2.Dock = CType(resources.GetObject("label2.Dock"), System.Windows.Forms.DockStyle)
			Me.label2.Enabled = CType(resources.GetObject("label2.Enabled"), Boolean)
			Me.label2.Font = CType(resources.GetObject("label2.Font"), System.Drawing.Font)
			Me.label2.ForeColor = System.Drawing.SystemColors.HighlightText
			Me.label2.Image = CType(resources.GetObject("label2.Image"), System.Drawing.Image)
			Me.label2.ImageAlign = CType(resources.GetObject("label2.ImageAlign"), System.Drawing.ContentAlignment)
			Me.label2.ImageIndex = CType(resources.GetObject("label2.ImageIndex"), Integer)
			Me.label2.ImeMode = CType(resources.GetObject("label2.ImeMode"), System.Windows.Forms.ImeMode)
			Me.label2.Location = CType(resources.GetObject("label2.Location"), System.Drawing.Point)
			Me.label2.Name = "label2"
			Me.label2.RightToLeft = CType(resources.GetObject("label2.RightToLeft"), System.Windows.Forms.RightToLeft)
			Me.label2.Size = CType(resources.GetObject("label2.Size"), System.Drawing.Size)
			Me.label2.TabIndex = CType(resources.GetObject("label2.TabIndex"), Integer)
			Me.label2.Text = resources.GetString("label2.Text")
			Me.label2.TextAlign = CType(resources.GetObject("label2.TextAlign"), System.Drawing.ContentAlignment)
			Me.label2.Visible = CType(resources.GetObject("label2.Visible"), Boolean)
			' 
			' tabPage3
			' 
			Me.tabPage3.AccessibleDescription = CType(resources.GetObject("tabPage3.AccessibleDescription"), String)
			Me.tabPage3.AccessibleName = CType(resources.GetObject("tabPage3.AccessibleName"), String)
			Me.tabPage3.Anchor = CType(resources.GetObject("tabPage3.Anchor"), System.Windows.Forms.AnchorStyles)
			Me.tabPage3.AutoScroll = CType(resources.GetObject("tabPage3.AutoScroll"), Boolean)
			Me.tabPage3.AutoScrollMargin = CType(resources.GetObject("tabPage3.AutoScrollMargin"), System.Drawing.Size)
			Me.tabPage3.AutoScrollMinSize = CType(resources.GetObject("tabPage3.AutoScrollMinSize"), System.Drawing.Size)
			Me.tabPage3.BackgroundImage = CType(resources.GetObject("tabPage3.BackgroundImage"), System.Drawing.Image)
			Me.tabPage3.Controls.AddRange(New System.Windows.Forms.Control() {Me.chbDefaultStyles, Me.label4})
			Me.tabPage3.Dock = CType(resources.GetObject("tabPage3.Dock"), System.Windows.Forms.DockStyle)
			Me.tabPage3.Enabled = CType(resources.GetObject("tabPage3.Enabled"), Boolean)
			Me.tabPage3.Font = CType(resources.GetObject("tabPage3.Font"), System.Drawing.Font)
			Me.tabPage3.ImageIndex = CType(resources.GetObject("tabPage3.ImageIndex"), Integer)
			Me.tabPage3.ImeMode = CType(resources.GetObject("tabPage3.ImeMode"), System.Windows.Forms.ImeMode)
			Me.tabPage3.Location = CType(resources.GetObject("tabPage3.Location"), System.Drawing.Point)
			Me.tabPage3.Name = "tabPage3"
			Me.tabPage3.RightToLeft = CType(resources.GetObject("tabPage3.RightToLeft"), System.Windows.Forms.RightToLeft)
			Me.tabPage3.Size = CType(resources.GetObject("tabPage3.Size"), System.Drawing.Size)
			Me.tabPage3.TabIndex = CType(resources.GetObject("tabPage3.TabIndex"), Integer)
			Me.tabPage3.Text = resources.GetString("tabPage3.Text")
			Me.tabPage3.ToolTipText = resources.GetString("tabPage3.ToolTipText")
			Me.tabPage3.Visible = CType(resources.GetObject("tabPage3.Visible"), Boolean)
			AddHandler Me.tabPage3.Paint, AddressOf Me.tabPage3_Paint
			' 
			' chbDefaultStyles
			' 
			Me.chbDefaultStyles.AccessibleDescription = CType(resources.GetObject("chbDefaultStyles.AccessibleDescription"), String)
			Me.chbDefaultStyles.AccessibleName = CType(resources.GetObject("chbDefaultStyles.AccessibleName"), String)
			Me.chbDefaultStyles.Anchor = CType(resources.GetObject("chbDefaultStyles.Anchor"), System.Windows.Forms.AnchorStyles)
			Me.chbDefaultStyles.BackgroundImage = CType(resources.GetObject("chbDefaultStyles.BackgroundImage"), System.Drawing.Image)
			Me.chbDefaultStyles.Dock = CType(resources.GetObject("chbDefaultStyles.Dock"), System.Windows.Forms.DockStyle)
			Me.chbDefaultStyles.EditValue = CType(resources.GetObject("chbDefaultStyles.EditValue"), Boolean)
			Me.chbDefaultStyles.ImeMode = CType(resources.GetObject("chbDefaultStyles.ImeMode"), System.Windows.Forms.ImeMode)
			Me.chbDefaultStyles.Location = CType(resources.GetObject("chbDefaultStyles.Location"), System.Drawing.Point)
			Me.chbDefaultStyles.Name = "chbDefaultStyles"
			Me.chbDefaultStyles.Properties.Caption = resources.GetString("chbDefaultStyles.Properties.Caption")
			Me.chbDefaultStyles.Properties.NullText = resources.GetString("chbDefaultStyles.Properties.NullText")
			Me.chbDefaultStyles.RightToLeft = CType(resources.GetObject("chbDefaultStyles.RightToLeft"), System.Windows.Forms.RightToLeft)
			Me.chbDefaultStyles.Size = CType(resources.GetObject("chbDefaultStyles.Size"), System.Drawing.Size)
			Me.chbDefaultStyles.TabIndex = CType(resources.GetObject("chbDefaultStyles.TabIndex"), Integer)
			Me.chbDefaultStyles.Tag = "13"
			Me.chbDefaultStyles.Visible = CType(resources.GetObject("chbDefaultStyles.Visible"), Boolean)
			AddHandler Me.chbDefaultStyles.CheckStateChanged, AddressOf Me.chbDefaultStyles_CheckStateChanged
			' 
			' label4
			' 
			Me.label4.AccessibleDescription = CType(resources.GetObject("label4.AccessibleDescription"), String)
			Me.label4.AccessibleName = CType(resources.GetObject("label4.AccessibleName"), String)
			Me.label4.Anchor = CType(resources.GetObject("label4.Anchor"), System.Windows.Forms.AnchorStyles)
			Me.label4.AutoSize = CType(resources.GetObject("label4.AutoSize"), Boolean)
			Me.label4.BackColor = System.Drawing.SystemColors.ControlDark
			Me.label4.Dock = CType(resources.GetObject("label4.Dock"), System.Windows.Forms.DockStyle)
			Me.label4.Enabled = CType(resources.GetObject("label4.Enabled"), Boolean)
			Me.label4.Font = CType(resources.GetObject("label4.Font"), System.Drawing.Font)
			Me.label4.ForeColor = System.Drawing.SystemColors.HighlightText
			Me.label4.Image = CType(resources.GetObject("label4.Image"), System.Drawing.Image)
			Me.label4.ImageAlign = CType(resources.GetObject("label4.ImageAlign"), System.Drawing.ContentAlignment)
			Me.label4.ImageIndex = CType(resources.GetObject("label4.ImageIndex"), Integer)
			Me.label4.ImeMode = CType(resources.GetObject("label4.ImeMode"), System.Windows.Forms.ImeMode)
			Me.label4.Location = CType(resources.GetObject("label4.Location"), System.Drawing.Point)
			Me.label4.Name = "label4"
			Me.label4.RightToLeft = CType(resources.GetObject("label4.RightToLeft"), System.Windows.Forms.RightToLeft)
			Me.label4.Size = CType(resources.GetObject("label4.Size"), System.Drawing.Size)
			Me.label4.TabIndex = CType(resources.GetObject("label4.TabIndex"), Integer)
			Me.label4.Text = resources.GetString("label4.Text")
			Me.label4.TextAlign = CType(resources.GetObject("label4.TextAlign"), System.Drawing.ContentAlignment)
			Me.label4.Visible = CType(resources.GetObject("label4.Visible"), Boolean)
			' 
			' splitter1
			' 
			Me.splitter1.AccessibleDescription = CType(resources.GetObject("splitter1.AccessibleDescription"), String)
			Me.splitter1.AccessibleName = CType(resources.GetObject("splitter1.AccessibleName"), String)
			Me.splitter1.Anchor = CType(resources.GetObject("splitter1.Anchor"), System.Windows.Forms.AnchorStyles)
			Me.splitter1.BackgroundImage = CType(resources.GetObject("splitter1.BackgroundImage"), System.Drawing.Image)
			Me.splitter1.Dock = CType(resources.GetObject("splitter1.Dock"), System.Windows.Forms.DockStyle)
			Me.splitter1.Enabled = CType(resources.GetObject("splitter1.Enabled"), Boolean)
			Me.splitter1.Font = CType(resources.GetObject("splitter1.Font"), System.Drawing.Font)
			Me.splitter1.ImeMode = CType(resources.GetObject("splitter1.ImeMode"), System.Windows.Forms.ImeMode)
			Me.splitter1.Location = CType(resources.GetObject("splitter1.Location"), System.Drawing.Point)
			Me.splitter1.MinExtra = CType(resources.GetObject("splitter1.MinExtra"), Integer)
			Me.splitter1.MinSize = CType(resources.GetObject("splitter1.MinSize"), Integer)
			Me.splitter1.Name = "splitter1"
			Me.splitter1.RightToLeft = CType(resources.GetObject("splitter1.RightToLeft"), System.Windows.Forms.RightToLeft)
			Me.splitter1.Size = CType(resources.GetObject("splitter1.Size"), System.Drawing.Size)
			Me.splitter1.TabIndex = CType(resources.GetObject("splitter1.TabIndex"), Integer)
			Me.splitter1.TabStop = False
			Me.splitter1.Visible = CType(resources.GetObject("splitter1.Visible"), Boolean)
			' 
			' pnlCaption
			' 
			Me.pnlCaption.AccessibleDescription = CType(resources.GetObject("pnlCaption.AccessibleDescription"), String)
			Me.pnlCaption.AccessibleName = CType(resources.GetObject("pnlCaption.AccessibleName"), String)
			Me.pnlCaption.Anchor = CType(resources.GetObject("pnlCaption.Anchor"), System.Windows.Forms.AnchorStyles)
			Me.pnlCaption.AutoScroll = CType(resources.GetObject("pnlCaption.AutoScroll"), Boolean)
			Me.pnlCaption.AutoScrollMargin = CType(resources.GetObject("pnlCaption.AutoScrollMargin"), System.Drawing.Size)
			Me.pnlCaption.AutoScrollMinSize = CType(resources.GetObject("pnlCaption.AutoScrollMinSize"), System.Drawing.Size)
			Me.pnlCaption.BackgroundImage = CType(resources.GetObject("pnlCaption.BackgroundImage"), System.Drawing.Image)
			Me.pnlCaption.Controls.AddRange(New System.Windows.Forms.Control() {Me.lbPreview})
			Me.pnlCaption.Dock = CType(resources.GetObject("pnlCaption.Dock"), System.Windows.Forms.DockStyle)
			Me.pnlCaption.Enabled = CType(resources.GetObject("pnlCaption.Enabled"), Boolean)
			Me.pnlCaption.Font = CType(resources.GetObject("pnlCaption.Font"), System.Drawing.Font)
			Me.pnlCaption.ImeMode = CType(resources.GetObject("pnlCaption.ImeMode"), System.Windows.Forms.ImeMode)
			Me.pnlCaption.Location = CType(resources.GetObject("pnlCaption.Location"), System.Drawing.Point)
			Me.pnlCaption.Name = "pnlCaption"
			Me.pnlCaption.RightToLeft = CType(resources.GetObject("pnlCaption.RightToLeft"), System.Windows.Forms.RightToLeft)
			Me.pnlCaption.Size = CType(resources.GetObject("pnlCaption.Size"), System.Drawing.Size)
			Me.pnlCaption.TabIndex = CType(resources.GetObject("pnlCaption.TabIndex"), Integer)
			Me.pnlCaption.Text = resources.GetString("pnlCaption.Text")
			Me.pnlCaption.Visible = CType(resources.GetObject("pnlCaption.Visible"), Boolean)
			' 
			' lbPreview
			' 
			Me.lbPreview.AccessibleDescription = CType(resources.GetObject("lbPreview.AccessibleDescription"), String)
			Me.lbPreview.AccessibleName = CType(resources.GetObject("lbPreview.AccessibleName"), String)
			Me.lbPreview.Anchor = CType(resources.GetObject("lbPreview.Anchor"), System.Windows.Forms.AnchorStyles)
			Me.lbPreview.AutoSize = CType(resources.GetObject("lbPreview.AutoSize"), Boolean)
			Me.lbPreview.Dock = CType(resources.GetObject("lbPreview.Dock"), System.Windows.Forms.DockStyle)
			Me.lbPreview.Enabled = CType(resources.GetObject("lbPreview.Enabled"), Boolean)
			Me.lbPreview.Font = CType(resources.GetObject("lbPreview.Font"), System.Drawing.Font)
			Me.lbPreview.Image = CType(resources.GetObject("lbPreview.Image"), System.Drawing.Image)
			Me.lbPreview.ImageAlign = CType(resources.GetObject("lbPreview.ImageAlign"), System.Drawing.ContentAlignment)
			Me.lbPreview.ImageIndex = CType(resources.GetObject("lbPreview.ImageIndex"), Integer)
			Me.lbPreview.ImeMode = CType(resources.GetObject("lbPreview.ImeMode"), System.Windows.Forms.ImeMode)
			Me.lbPreview.Location = CType(resources.GetObject("lbPreview.Location"), System.Drawing.Point)
			Me.lbPreview.Name = "lbPreview"
			Me.lbPreview.RightToLeft = CType(resources.GetObject("lbPreview.RightToLeft"), System.Windows.Forms.RightToLeft)
			Me.lbPreview.Size = CType(resources.GetObject("lbPreview.Size"), System.Drawing.Size)
			Me.lbPreview.TabIndex = CType(resources.GetObject("lbPreview.TabIndex"), Integer)
			Me.lbPreview.Text = resources.GetString("lbPreview.Text")
			Me.lbPreview.TextAlign = CType(resources.GetObject("lbPreview.TextAlign"), System.Drawing.ContentAlignment)
			Me.lbPreview.Visible = CType(resources.GetObject("lbPreview.Visible"), Boolean)
			' 
			' pnlTreeListPreview
			' 
			Me.pnlTreeListPreview.AccessibleDescription = CType(resources.GetObject("pnlTreeListPreview.AccessibleDescription"), String)
			Me.pnlTreeListPreview.AccessibleName = CType(resources.GetObject("pnlTreeListPreview.AccessibleName"), String)
			Me.pnlTreeListPreview.Anchor = CType(resources.GetObject("pnlTreeListPreview.Anchor"), System.Windows.Forms.AnchorStyles)
			Me.pnlTreeListPreview.AutoScroll = CType(resources.GetObject("pnlTreeListPreview.AutoScroll"), Boolean)
			Me.pnlTreeListPreview.AutoScrollMargin = CType(resources.GetObject("pnlTreeListPreview.AutoScrollMargin"), System.Drawing.Size)
			Me.pnlTreeListPreview.AutoScrollMinSize = CType(resources.GetObject("pnlTreeListPreview.AutoScrollMinSize"), System.Drawing.Size)
			Me.pnlTreeListPreview.BackColor = System.Drawing.Color.White
			Me.pnlTreeListPreview.BackgroundImage = CType(resources.GetObject("pnlTreeListPreview.BackgroundImage"), System.Drawing.Image)
			Me.pnlTreeListPreview.Dock = CType(resources.GetObject("pnlTreeListPreview.Dock"), System.Windows.Forms.DockStyle)
			Me.pnlTreeListPreview.Enabled = CType(resources.GetObject("pnlTreeListPreview.Enabled"), Boolean)
			Me.pnlTreeListPreview.Font = CType(resources.GetObject("pnlTreeListPreview.Font"), System.Drawing.Font)
			Me.pnlTreeListPreview.ImeMode = CType(resources.GetObject("pnlTreeListPreview.ImeMode"), System.Windows.Forms.ImeMode)
			Me.pnlTreeListPreview.Location = CType(resources.GetObject("pnlTreeListPreview.Location"), System.Drawing.Point)
			Me.pnlTreeListPreview.Name = "pnlTreeListPreview"
			Me.pnlTreeListPreview.RightToLeft = CType(resources.GetObject("pnlTreeListPreview.RightToLeft"), System.Windows.Forms.RightToLeft)
			Me.pnlTreeListPreview.Size = CType(resources.GetObject("pnlTreeListPreview.Size"), System.Drawing.Size)
			Me.pnlTreeListPreview.TabIndex = CType(resources.GetObject("pnlTreeListPreview.TabIndex"), Integer)
			Me.pnlTreeListPreview.Text = resources.GetString("pnlTreeListPreview.Text")
			Me.pnlTreeListPreview.Visible = CType(resources.GetObject("pnlTreeListPreview.Visible"), Boolean)
			' 
			' imageList1
			' 
			Me.imageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
			Me.imageList1.ImageSize = CType(resources.GetObject("imageList1.ImageSize"), System.Drawing.Size)
			Me.imageList1.ImageStream = CType(resources.GetObject("imageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
			Me.imageList1.TransparentColor = System.Drawing.Color.Magenta
			' 
			' TreeListPrinting
			' 
			Me.AccessibleDescription = CType(resources.GetObject("$this.AccessibleDescription"), String)
			Me.AccessibleName = CType(resources.GetObject("$this.AccessibleName"), String)
			Me.Anchor = CType(resources.GetObject("$this.Anchor"), System.Windows.Forms.AnchorStyles)
			Me.AutoScroll = CType(resources.GetObject("$this.AutoScroll"), Boolean)
			Me.AutoScrollMargin = CType(resources.GetObject("$this.AutoScrollMargin"), System.Drawing.Size)
			Me.AutoScrollMinSize = CType(resources.GetObject("$this.AutoScrollMinSize"), System.Drawing.Size)
			Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
			Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.pnlMain, Me.lbCaption})
			Me.Dock = CType(resources.GetObject("$this.Dock"), System.Windows.Forms.DockStyle)
			Me.Enabled = CType(resources.GetObject("$this.Enabled"), Boolean)
			Me.Font = CType(resources.GetObject("$this.Font"), System.Drawing.Font)
			Me.ImeMode = CType(resources.GetObject("$this.ImeMode"), System.Windows.Forms.ImeMode)
			Me.Location = CType(resources.GetObject("$this.Location"), System.Drawing.Point)
			Me.Name = "TreeListPrinting"
			Me.RightToLeft = CType(resources.GetObject("$this.RightToLeft"), System.Windows.Forms.RightToLeft)
			Me.Size = CType(resources.GetObject("$this.Size"), System.Drawing.Size)
			Me.TabIndex = CType(resources.GetObject("$this.TabIndex"), Integer)
			Me.Visible = CType(resources.GetObject("$this.Visible"), Boolean)
			Me.pnlMain.ResumeLayout(False)
			Me.pnlOptions.ResumeLayout(False)
			Me.tcOptions.ResumeLayout(False)
			Me.tabPage1.ResumeLayout(False)
			CType(Me.chbTreeIndent.Properties, System.ComponentModel.ISupportInitialize).EndInit()
			CType(Me.chbTreeButtons.Properties, System.ComponentModel.ISupportInitialize).EndInit()
			CType(Me.chbTree.Properties, System.ComponentModel.ISupportInitialize).EndInit()
			CType(Me.chbImages.Properties, System.ComponentModel.ISupportInitialize).EndInit()
			CType(Me.chbVertLines.Properties, System.ComponentModel.ISupportInitialize).EndInit()
			CType(Me.chbHorzLines.Properties, System.ComponentModel.ISupportInitialize).EndInit()
			CType(Me.chbRowFooter.Properties, System.ComponentModel.ISupportInitialize).EndInit()
			CType(Me.chbFooter.Properties, System.ComponentModel.ISupportInitialize).EndInit()
			CType(Me.chbPreview.Properties, System.ComponentModel.ISupportInitialize).EndInit()
			CType(Me.chbHeader.Properties, System.ComponentModel.ISupportInitialize).EndInit()
			Me.tabPage2.ResumeLayout(False)
			CType(Me.chbAutoRowHeight.Properties, System.ComponentModel.ISupportInitialize).EndInit()
			CType(Me.chbAllNodes.Properties, System.ComponentModel.ISupportInitialize).EndInit()
			CType(Me.chbAutoWidth.Properties, System.ComponentModel.ISupportInitialize).EndInit()
			Me.tabPage3.ResumeLayout(False)
			CType(Me.chbDefaultStyles.Properties, System.ComponentModel.ISupportInitialize).EndInit()
			Me.pnlCaption.ResumeLayout(False)
			Me.ResumeLayout(False)

		End Sub
	End Class
End Namespace
