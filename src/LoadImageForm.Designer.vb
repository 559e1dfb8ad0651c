<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LoadImageForm
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim TreeNode1 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("2色")
        Dim TreeNode2 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("16色")
        Dim TreeNode3 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("256色")
        Dim TreeNode4 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("24bitフルカラー")
        Dim TreeNode5 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("32bitフルカラー(半透明)")
        Dim TreeNode6 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("16×16", New System.Windows.Forms.TreeNode() {TreeNode1, TreeNode2, TreeNode3, TreeNode4, TreeNode5})
        Dim TreeNode7 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("2色")
        Dim TreeNode8 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("16色")
        Dim TreeNode9 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("256色")
        Dim TreeNode10 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("24bitフルカラー")
        Dim TreeNode11 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("32bitフルカラー(半透明)")
        Dim TreeNode12 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("24×24", New System.Windows.Forms.TreeNode() {TreeNode7, TreeNode8, TreeNode9, TreeNode10, TreeNode11})
        Dim TreeNode13 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("2色")
        Dim TreeNode14 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("16色")
        Dim TreeNode15 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("256色")
        Dim TreeNode16 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("24bitフルカラー")
        Dim TreeNode17 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("32bitフルカラー(半透明)")
        Dim TreeNode18 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("32×32", New System.Windows.Forms.TreeNode() {TreeNode13, TreeNode14, TreeNode15, TreeNode16, TreeNode17})
        Dim TreeNode19 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("2色")
        Dim TreeNode20 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("16色")
        Dim TreeNode21 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("256色")
        Dim TreeNode22 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("24bitフルカラー")
        Dim TreeNode23 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("32bitフルカラー(半透明)")
        Dim TreeNode24 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("48×48", New System.Windows.Forms.TreeNode() {TreeNode19, TreeNode20, TreeNode21, TreeNode22, TreeNode23})
        Dim TreeNode25 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("2色")
        Dim TreeNode26 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("16色")
        Dim TreeNode27 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("256色")
        Dim TreeNode28 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("24bitフルカラー")
        Dim TreeNode29 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("32bitフルカラー(半透明)")
        Dim TreeNode30 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("96×96", New System.Windows.Forms.TreeNode() {TreeNode25, TreeNode26, TreeNode27, TreeNode28, TreeNode29})
        Dim TreeNode31 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("2色")
        Dim TreeNode32 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("16色")
        Dim TreeNode33 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("256色")
        Dim TreeNode34 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("24bitフルカラー")
        Dim TreeNode35 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("32bitフルカラー(半透明)")
        Dim TreeNode36 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("128×128", New System.Windows.Forms.TreeNode() {TreeNode31, TreeNode32, TreeNode33, TreeNode34, TreeNode35})
        Dim TreeNode37 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("2色")
        Dim TreeNode38 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("16色")
        Dim TreeNode39 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("256色")
        Dim TreeNode40 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("24bitフルカラー")
        Dim TreeNode41 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("32bitフルカラー(半透明)")
        Dim TreeNode42 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("256×256", New System.Windows.Forms.TreeNode() {TreeNode37, TreeNode38, TreeNode39, TreeNode40, TreeNode41})
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LoadImageForm))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.chkMkWkColor = New System.Windows.Forms.CheckBox()
        Me.gb2 = New System.Windows.Forms.GroupBox()
        Me.rdDot = New System.Windows.Forms.RadioButton()
        Me.rdPicture = New System.Windows.Forms.RadioButton()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TreeView1 = New System.Windows.Forms.TreeView()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.gb1 = New System.Windows.Forms.GroupBox()
        Me.gb3 = New System.Windows.Forms.GroupBox()
        Me.rdMagenta = New System.Windows.Forms.RadioButton()
        Me.rdCyan = New System.Windows.Forms.RadioButton()
        Me.rdGreen = New System.Windows.Forms.RadioButton()
        Me.cmbScale = New System.Windows.Forms.ComboBox()
        Me.rdScale = New System.Windows.Forms.RadioButton()
        Me.rdAll = New System.Windows.Forms.RadioButton()
        Me.chkBlur = New System.Windows.Forms.CheckBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.pbLoadImage = New MiroTo.MyPictureboxP()
        Me.mpFrame1 = New MiroTo.MyPanelFrame()
        Me.mpFrame = New MiroTo.MyPanelFrame()
        Me.VScrollBar1 = New System.Windows.Forms.VScrollBar()
        Me.HScrollBar1 = New System.Windows.Forms.HScrollBar()
        Me.pbLoadImageAll = New System.Windows.Forms.PictureBox()
        Me.Panel1.SuspendLayout()
        Me.gb2.SuspendLayout()
        Me.gb1.SuspendLayout()
        Me.gb3.SuspendLayout()
        Me.Panel2.SuspendLayout()
        CType(Me.pbLoadImage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pbLoadImage.SuspendLayout()
        CType(Me.pbLoadImageAll, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.chkMkWkColor)
        Me.Panel1.Controls.Add(Me.gb2)
        Me.Panel1.Controls.Add(Me.btnCancel)
        Me.Panel1.Controls.Add(Me.btnOK)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.TreeView1)
        Me.Panel1.Controls.Add(Me.gb1)
        Me.Panel1.Controls.Add(Me.chkBlur)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(220, 463)
        Me.Panel1.TabIndex = 1
        '
        'chkMkWkColor
        '
        Me.chkMkWkColor.AutoSize = True
        Me.chkMkWkColor.Checked = True
        Me.chkMkWkColor.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkMkWkColor.Location = New System.Drawing.Point(12, 411)
        Me.chkMkWkColor.Name = "chkMkWkColor"
        Me.chkMkWkColor.Size = New System.Drawing.Size(210, 16)
        Me.chkMkWkColor.TabIndex = 14
        Me.chkMkWkColor.Text = "パレットに編集用の空き領域を確保する"
        Me.chkMkWkColor.UseVisualStyleBackColor = True
        '
        'gb2
        '
        Me.gb2.Controls.Add(Me.rdDot)
        Me.gb2.Controls.Add(Me.rdPicture)
        Me.gb2.Location = New System.Drawing.Point(12, 136)
        Me.gb2.Name = "gb2"
        Me.gb2.Size = New System.Drawing.Size(201, 43)
        Me.gb2.TabIndex = 13
        Me.gb2.TabStop = False
        Me.gb2.Text = "アイコン化する画像の種類"
        '
        'rdDot
        '
        Me.rdDot.AutoSize = True
        Me.rdDot.Location = New System.Drawing.Point(60, 18)
        Me.rdDot.Name = "rdDot"
        Me.rdDot.Size = New System.Drawing.Size(59, 16)
        Me.rdDot.TabIndex = 1
        Me.rdDot.Text = "ドット絵"
        Me.rdDot.UseVisualStyleBackColor = True
        '
        'rdPicture
        '
        Me.rdPicture.AutoSize = True
        Me.rdPicture.Checked = True
        Me.rdPicture.Location = New System.Drawing.Point(7, 18)
        Me.rdPicture.Name = "rdPicture"
        Me.rdPicture.Size = New System.Drawing.Size(47, 16)
        Me.rdPicture.TabIndex = 0
        Me.rdPicture.TabStop = True
        Me.rdPicture.Text = "写真"
        Me.rdPicture.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(114, 433)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(100, 25)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "キャンセル"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(12, 433)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(100, 25)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(10, 185)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(117, 12)
        Me.Label1.TabIndex = 12
        Me.Label1.Text = "作成するアイコンの形式"
        '
        'TreeView1
        '
        Me.TreeView1.Location = New System.Drawing.Point(12, 201)
        Me.TreeView1.Name = "TreeView1"
        TreeNode1.Name = "1"
        TreeNode1.StateImageIndex = 0
        TreeNode1.Text = "2色"
        TreeNode2.Name = "4"
        TreeNode2.StateImageIndex = 0
        TreeNode2.Text = "16色"
        TreeNode3.Name = "8"
        TreeNode3.StateImageIndex = 0
        TreeNode3.Text = "256色"
        TreeNode4.Name = "24"
        TreeNode4.StateImageIndex = 0
        TreeNode4.Text = "24bitフルカラー"
        TreeNode5.Name = "32"
        TreeNode5.StateImageIndex = 0
        TreeNode5.Text = "32bitフルカラー(半透明)"
        TreeNode6.Name = "16"
        TreeNode6.Text = "16×16"
        TreeNode7.Name = "1"
        TreeNode7.StateImageKey = "checkbox_off.png"
        TreeNode7.Text = "2色"
        TreeNode8.Name = "4"
        TreeNode8.StateImageKey = "checkbox_off.png"
        TreeNode8.Text = "16色"
        TreeNode9.Name = "8"
        TreeNode9.StateImageKey = "checkbox_off.png"
        TreeNode9.Text = "256色"
        TreeNode10.Name = "24"
        TreeNode10.StateImageKey = "checkbox_off.png"
        TreeNode10.Text = "24bitフルカラー"
        TreeNode11.Name = "32"
        TreeNode11.StateImageKey = "checkbox_off.png"
        TreeNode11.Text = "32bitフルカラー(半透明)"
        TreeNode12.Name = "24"
        TreeNode12.Text = "24×24"
        TreeNode13.Name = "1"
        TreeNode13.StateImageKey = "checkbox_off.png"
        TreeNode13.Text = "2色"
        TreeNode14.Name = "4"
        TreeNode14.StateImageKey = "checkbox_off.png"
        TreeNode14.Text = "16色"
        TreeNode15.Name = "8"
        TreeNode15.StateImageKey = "checkbox_off.png"
        TreeNode15.Text = "256色"
        TreeNode16.Name = "24"
        TreeNode16.StateImageKey = "checkbox_off.png"
        TreeNode16.Text = "24bitフルカラー"
        TreeNode17.Name = "32"
        TreeNode17.StateImageKey = "checkbox_off.png"
        TreeNode17.Text = "32bitフルカラー(半透明)"
        TreeNode18.Name = "32"
        TreeNode18.Text = "32×32"
        TreeNode19.Name = "1"
        TreeNode19.StateImageKey = "checkbox_off.png"
        TreeNode19.Text = "2色"
        TreeNode20.Name = "4"
        TreeNode20.StateImageIndex = 0
        TreeNode20.Text = "16色"
        TreeNode21.Name = "8"
        TreeNode21.StateImageIndex = 0
        TreeNode21.Text = "256色"
        TreeNode22.Name = "24"
        TreeNode22.StateImageIndex = 0
        TreeNode22.Text = "24bitフルカラー"
        TreeNode23.Name = "32"
        TreeNode23.StateImageIndex = 0
        TreeNode23.Text = "32bitフルカラー(半透明)"
        TreeNode24.Name = "48"
        TreeNode24.Text = "48×48"
        TreeNode25.Name = "1"
        TreeNode25.StateImageIndex = 0
        TreeNode25.Text = "2色"
        TreeNode26.Name = "4"
        TreeNode26.StateImageIndex = 0
        TreeNode26.Text = "16色"
        TreeNode27.Name = "8"
        TreeNode27.StateImageIndex = 0
        TreeNode27.Text = "256色"
        TreeNode28.Name = "24"
        TreeNode28.StateImageIndex = 0
        TreeNode28.Text = "24bitフルカラー"
        TreeNode29.Name = "32"
        TreeNode29.StateImageIndex = 0
        TreeNode29.Text = "32bitフルカラー(半透明)"
        TreeNode30.Name = "96"
        TreeNode30.Text = "96×96"
        TreeNode31.Name = "1"
        TreeNode31.StateImageIndex = 0
        TreeNode31.Text = "2色"
        TreeNode32.Name = "4"
        TreeNode32.StateImageIndex = 0
        TreeNode32.Text = "16色"
        TreeNode33.Name = "8"
        TreeNode33.StateImageIndex = 0
        TreeNode33.Text = "256色"
        TreeNode34.Name = "24"
        TreeNode34.StateImageIndex = 0
        TreeNode34.Text = "24bitフルカラー"
        TreeNode35.Name = "32"
        TreeNode35.StateImageIndex = 0
        TreeNode35.Text = "32bitフルカラー(半透明)"
        TreeNode36.Name = "128"
        TreeNode36.Text = "128×128"
        TreeNode37.Name = "1"
        TreeNode37.StateImageIndex = 0
        TreeNode37.Text = "2色"
        TreeNode38.Name = "4"
        TreeNode38.StateImageIndex = 0
        TreeNode38.Text = "16色"
        TreeNode39.Name = "8"
        TreeNode39.StateImageIndex = 0
        TreeNode39.Text = "256色"
        TreeNode40.Name = "24"
        TreeNode40.StateImageIndex = 0
        TreeNode40.Text = "24bitフルカラー"
        TreeNode41.Name = "32"
        TreeNode41.StateImageIndex = 0
        TreeNode41.Text = "32bitフルカラー(半透明)"
        TreeNode42.Name = "256"
        TreeNode42.Text = "256×256"
        Me.TreeView1.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode6, TreeNode12, TreeNode18, TreeNode24, TreeNode30, TreeNode36, TreeNode42})
        Me.TreeView1.Size = New System.Drawing.Size(201, 204)
        Me.TreeView1.StateImageList = Me.ImageList1
        Me.TreeView1.TabIndex = 11
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "checkbox_off.png")
        Me.ImageList1.Images.SetKeyName(1, "CheckBoxHS.png")
        '
        'gb1
        '
        Me.gb1.Controls.Add(Me.gb3)
        Me.gb1.Controls.Add(Me.cmbScale)
        Me.gb1.Controls.Add(Me.rdScale)
        Me.gb1.Controls.Add(Me.rdAll)
        Me.gb1.Location = New System.Drawing.Point(12, 12)
        Me.gb1.Name = "gb1"
        Me.gb1.Size = New System.Drawing.Size(202, 118)
        Me.gb1.TabIndex = 7
        Me.gb1.TabStop = False
        Me.gb1.Text = "アイコン化する領域"
        '
        'gb3
        '
        Me.gb3.Controls.Add(Me.rdMagenta)
        Me.gb3.Controls.Add(Me.rdCyan)
        Me.gb3.Controls.Add(Me.rdGreen)
        Me.gb3.Enabled = False
        Me.gb3.Location = New System.Drawing.Point(26, 65)
        Me.gb3.Name = "gb3"
        Me.gb3.Size = New System.Drawing.Size(166, 45)
        Me.gb3.TabIndex = 13
        Me.gb3.TabStop = False
        Me.gb3.Text = "フレーム色"
        '
        'rdMagenta
        '
        Me.rdMagenta.AutoSize = True
        Me.rdMagenta.Location = New System.Drawing.Point(103, 18)
        Me.rdMagenta.Name = "rdMagenta"
        Me.rdMagenta.Size = New System.Drawing.Size(35, 16)
        Me.rdMagenta.TabIndex = 2
        Me.rdMagenta.TabStop = True
        Me.rdMagenta.Text = "桃"
        Me.rdMagenta.UseVisualStyleBackColor = True
        '
        'rdCyan
        '
        Me.rdCyan.AutoSize = True
        Me.rdCyan.Location = New System.Drawing.Point(56, 18)
        Me.rdCyan.Name = "rdCyan"
        Me.rdCyan.Size = New System.Drawing.Size(35, 16)
        Me.rdCyan.TabIndex = 1
        Me.rdCyan.TabStop = True
        Me.rdCyan.Text = "青"
        Me.rdCyan.UseVisualStyleBackColor = True
        '
        'rdGreen
        '
        Me.rdGreen.AutoSize = True
        Me.rdGreen.Checked = True
        Me.rdGreen.Location = New System.Drawing.Point(6, 18)
        Me.rdGreen.Name = "rdGreen"
        Me.rdGreen.Size = New System.Drawing.Size(35, 16)
        Me.rdGreen.TabIndex = 0
        Me.rdGreen.TabStop = True
        Me.rdGreen.Text = "緑"
        Me.rdGreen.UseVisualStyleBackColor = True
        '
        'cmbScale
        '
        Me.cmbScale.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbScale.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmbScale.FormattingEnabled = True
        Me.cmbScale.Items.AddRange(New Object() {" 16  ×  16", " 24  ×  24", " 32  ×  32", " 48  ×  48", " 96  ×  96", "128 × 128", "256 × 256"})
        Me.cmbScale.Location = New System.Drawing.Point(112, 39)
        Me.cmbScale.Name = "cmbScale"
        Me.cmbScale.Size = New System.Drawing.Size(80, 20)
        Me.cmbScale.TabIndex = 12
        '
        'rdScale
        '
        Me.rdScale.AutoSize = True
        Me.rdScale.Location = New System.Drawing.Point(7, 40)
        Me.rdScale.Name = "rdScale"
        Me.rdScale.Size = New System.Drawing.Size(99, 16)
        Me.rdScale.TabIndex = 2
        Me.rdScale.Text = "範囲を指定する"
        Me.rdScale.UseVisualStyleBackColor = True
        '
        'rdAll
        '
        Me.rdAll.AutoSize = True
        Me.rdAll.Checked = True
        Me.rdAll.Location = New System.Drawing.Point(7, 18)
        Me.rdAll.Name = "rdAll"
        Me.rdAll.Size = New System.Drawing.Size(47, 16)
        Me.rdAll.TabIndex = 0
        Me.rdAll.TabStop = True
        Me.rdAll.Text = "全体"
        Me.rdAll.UseVisualStyleBackColor = True
        '
        'chkBlur
        '
        Me.chkBlur.AutoSize = True
        Me.chkBlur.Location = New System.Drawing.Point(3, 442)
        Me.chkBlur.Name = "chkBlur"
        Me.chkBlur.Size = New System.Drawing.Size(54, 16)
        Me.chkBlur.TabIndex = 2
        Me.chkBlur.Text = "ぼかす"
        Me.chkBlur.UseVisualStyleBackColor = True
        Me.chkBlur.Visible = False
        '
        'Panel2
        '
        Me.Panel2.AutoSize = True
        Me.Panel2.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.pbLoadImage)
        Me.Panel2.Controls.Add(Me.mpFrame)
        Me.Panel2.Controls.Add(Me.VScrollBar1)
        Me.Panel2.Controls.Add(Me.HScrollBar1)
        Me.Panel2.Controls.Add(Me.pbLoadImageAll)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(220, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(523, 463)
        Me.Panel2.TabIndex = 2
        '
        'pbLoadImage
        '
        Me.pbLoadImage.BackColor = System.Drawing.Color.Transparent
        Me.pbLoadImage.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.pbLoadImage.Controls.Add(Me.mpFrame1)
        Me.pbLoadImage.Location = New System.Drawing.Point(0, 0)
        Me.pbLoadImage.Name = "pbLoadImage"
        Me.pbLoadImage.Size = New System.Drawing.Size(500, 443)
        Me.pbLoadImage.TabIndex = 6
        Me.pbLoadImage.TabStop = False
        '
        'mpFrame1
        '
        Me.mpFrame1.BackColor = System.Drawing.Color.Transparent
        Me.mpFrame1.Draging = False
        Me.mpFrame1.DragLocationDiff = New System.Drawing.Point(0, 0)
        Me.mpFrame1.LineColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.mpFrame1.LineWidth = 10
        Me.mpFrame1.Location = New System.Drawing.Point(150, 126)
        Me.mpFrame1.Margin = New System.Windows.Forms.Padding(0)
        Me.mpFrame1.Name = "mpFrame1"
        Me.mpFrame1.Size = New System.Drawing.Size(52, 52)
        Me.mpFrame1.TabIndex = 11
        '
        'mpFrame
        '
        Me.mpFrame.BackColor = System.Drawing.Color.Transparent
        Me.mpFrame.Draging = False
        Me.mpFrame.DragLocationDiff = New System.Drawing.Point(0, 0)
        Me.mpFrame.LineColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.mpFrame.LineWidth = 10
        Me.mpFrame.Location = New System.Drawing.Point(98, 126)
        Me.mpFrame.Margin = New System.Windows.Forms.Padding(0)
        Me.mpFrame.Name = "mpFrame"
        Me.mpFrame.Size = New System.Drawing.Size(52, 52)
        Me.mpFrame.TabIndex = 12
        '
        'VScrollBar1
        '
        Me.VScrollBar1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.VScrollBar1.Location = New System.Drawing.Point(501, 0)
        Me.VScrollBar1.MaximumSize = New System.Drawing.Size(20, 443)
        Me.VScrollBar1.Name = "VScrollBar1"
        Me.VScrollBar1.Size = New System.Drawing.Size(20, 443)
        Me.VScrollBar1.TabIndex = 4
        Me.VScrollBar1.Visible = False
        '
        'HScrollBar1
        '
        Me.HScrollBar1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.HScrollBar1.Location = New System.Drawing.Point(1, 441)
        Me.HScrollBar1.MaximumSize = New System.Drawing.Size(500, 20)
        Me.HScrollBar1.Name = "HScrollBar1"
        Me.HScrollBar1.Size = New System.Drawing.Size(500, 20)
        Me.HScrollBar1.TabIndex = 2
        Me.HScrollBar1.Visible = False
        '
        'pbLoadImageAll
        '
        Me.pbLoadImageAll.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.pbLoadImageAll.BackColor = System.Drawing.Color.Transparent
        Me.pbLoadImageAll.Location = New System.Drawing.Point(-14, -1)
        Me.pbLoadImageAll.Name = "pbLoadImageAll"
        Me.pbLoadImageAll.Size = New System.Drawing.Size(500, 390)
        Me.pbLoadImageAll.TabIndex = 5
        Me.pbLoadImageAll.TabStop = False
        '
        'LoadImageForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ClientSize = New System.Drawing.Size(743, 463)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.DoubleBuffered = True
        Me.MaximumSize = New System.Drawing.Size(759, 500)
        Me.MinimumSize = New System.Drawing.Size(759, 500)
        Me.Name = "LoadImageForm"
        Me.Text = "画像からアイコンを作成"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.gb2.ResumeLayout(False)
        Me.gb2.PerformLayout()
        Me.gb1.ResumeLayout(False)
        Me.gb1.PerformLayout()
        Me.gb3.ResumeLayout(False)
        Me.gb3.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        CType(Me.pbLoadImage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pbLoadImage.ResumeLayout(False)
        CType(Me.pbLoadImageAll, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents HScrollBar1 As System.Windows.Forms.HScrollBar
    Friend WithEvents VScrollBar1 As System.Windows.Forms.VScrollBar
    Friend WithEvents chkBlur As System.Windows.Forms.CheckBox
    Friend WithEvents gb1 As System.Windows.Forms.GroupBox
    Friend WithEvents rdAll As System.Windows.Forms.RadioButton
    Friend WithEvents rdScale As System.Windows.Forms.RadioButton
    Friend WithEvents pbLoadImageAll As System.Windows.Forms.PictureBox
    Friend WithEvents mpFrame1 As MiroTo.MyPanelFrame
    Friend WithEvents pbLoadImage As MiroTo.MyPictureboxP
    Friend WithEvents mpFrame As MiroTo.MyPanelFrame
    Friend WithEvents cmbScale As System.Windows.Forms.ComboBox
    Friend WithEvents TreeView1 As System.Windows.Forms.TreeView
    Friend WithEvents gb3 As System.Windows.Forms.GroupBox
    Friend WithEvents rdMagenta As System.Windows.Forms.RadioButton
    Friend WithEvents rdCyan As System.Windows.Forms.RadioButton
    Friend WithEvents rdGreen As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents gb2 As System.Windows.Forms.GroupBox
    Friend WithEvents rdDot As System.Windows.Forms.RadioButton
    Friend WithEvents rdPicture As System.Windows.Forms.RadioButton
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents chkMkWkColor As System.Windows.Forms.CheckBox

End Class
