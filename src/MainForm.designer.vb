Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    'メモ：以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.ToolStripMenuItem_File = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_New = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_Open = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_LoadFromImage = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_LoadFromClipBoard = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_OpenExe = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem090 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem_Save = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_SaveAs = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_SaveAsImage = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_SavePalette = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_SavetoHtml = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem_End = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_Edit = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_Undo = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_Redo = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_Show = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_Grid = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_MultiIconView = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_Preview = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_MultiIcon = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_AddNewIcon = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_AddNewIconFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_AddNewIconImage = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_AddNewIconClipBoard = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_DeleteIcon = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_Option = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_Environment = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_Window = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_HelpM = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_Version = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.ToolStripPanel1 = New System.Windows.Forms.ToolStripPanel()
        Me.ToolStripPanel3 = New System.Windows.Forms.ToolStripPanel()
        Me.OpenFileDialog2 = New System.Windows.Forms.OpenFileDialog()
        Me.ToolStrip2 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton_New = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton_Open = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton_LoadFromImage = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton_LoadFromClipBoard = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton_Save = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton_SavetoHtml = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton_Undo = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton_Redo = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton_Grid = New System.Windows.Forms.ToolStripButton()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem_AddNewIconCMS = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_AddNewIconFileCMS = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_AddNewIconImageCMS = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_AddNewIconClipBoardCMS = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_DeleteIconCMS = New System.Windows.Forms.ToolStripMenuItem()
        Me.Panel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.MyListItem21 = New MiroTo.MyListItem2()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton_Dot = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton_Fill = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton_Syringe = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton_SuperSyringe = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton_Text = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton_Line = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton_Square = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton_Circle = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton_SquareFill = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton_CircleFill = New System.Windows.Forms.ToolStripButton()
        Me.ImageList2 = New System.Windows.Forms.ImageList(Me.components)
        Me.MyFlowLayoutPanel1 = New MiroTo.MyFlowLayoutPanel()
        Me.MenuStrip1.SuspendLayout()
        Me.ToolStripPanel1.SuspendLayout()
        Me.ToolStrip2.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.FlowLayoutPanel1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.BackColor = System.Drawing.SystemColors.Control
        Me.MenuStrip1.Dock = System.Windows.Forms.DockStyle.None
        Me.MenuStrip1.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem_File, Me.ToolStripMenuItem_Edit, Me.ToolStripMenuItem_Show, Me.ToolStripMenuItem_MultiIcon, Me.ToolStripMenuItem_Option, Me.ToolStripMenuItem_Window, Me.ToolStripMenuItem_HelpM})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.MdiWindowListItem = Me.ToolStripMenuItem_Window
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(970, 24)
        Me.MenuStrip1.TabIndex = 1
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'ToolStripMenuItem_File
        '
        Me.ToolStripMenuItem_File.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem_New, Me.ToolStripMenuItem_Open, Me.ToolStripMenuItem_LoadFromImage, Me.ToolStripMenuItem_LoadFromClipBoard, Me.ToolStripMenuItem_OpenExe, Me.ToolStripMenuItem090, Me.ToolStripMenuItem_Save, Me.ToolStripMenuItem_SaveAs, Me.ToolStripMenuItem_SaveAsImage, Me.ToolStripMenuItem_SavePalette, Me.ToolStripMenuItem_SavetoHtml, Me.ToolStripSeparator1, Me.ToolStripMenuItem_End})
        Me.ToolStripMenuItem_File.Name = "ToolStripMenuItem_File"
        Me.ToolStripMenuItem_File.Size = New System.Drawing.Size(73, 20)
        Me.ToolStripMenuItem_File.Text = "ファイル(&F)"
        '
        'ToolStripMenuItem_New
        '
        Me.ToolStripMenuItem_New.Image = CType(resources.GetObject("ToolStripMenuItem_New.Image"), System.Drawing.Image)
        Me.ToolStripMenuItem_New.Name = "ToolStripMenuItem_New"
        Me.ToolStripMenuItem_New.Size = New System.Drawing.Size(186, 22)
        Me.ToolStripMenuItem_New.Text = "新規作成(&N)"
        '
        'ToolStripMenuItem_Open
        '
        Me.ToolStripMenuItem_Open.Image = CType(resources.GetObject("ToolStripMenuItem_Open.Image"), System.Drawing.Image)
        Me.ToolStripMenuItem_Open.Name = "ToolStripMenuItem_Open"
        Me.ToolStripMenuItem_Open.Size = New System.Drawing.Size(186, 22)
        Me.ToolStripMenuItem_Open.Text = "開く(&O)"
        '
        'ToolStripMenuItem_LoadFromImage
        '
        Me.ToolStripMenuItem_LoadFromImage.Image = CType(resources.GetObject("ToolStripMenuItem_LoadFromImage.Image"), System.Drawing.Image)
        Me.ToolStripMenuItem_LoadFromImage.Name = "ToolStripMenuItem_LoadFromImage"
        Me.ToolStripMenuItem_LoadFromImage.Size = New System.Drawing.Size(186, 22)
        Me.ToolStripMenuItem_LoadFromImage.Text = "画像ファイルから作成"
        '
        'ToolStripMenuItem_LoadFromClipBoard
        '
        Me.ToolStripMenuItem_LoadFromClipBoard.Enabled = False
        Me.ToolStripMenuItem_LoadFromClipBoard.Image = CType(resources.GetObject("ToolStripMenuItem_LoadFromClipBoard.Image"), System.Drawing.Image)
        Me.ToolStripMenuItem_LoadFromClipBoard.Name = "ToolStripMenuItem_LoadFromClipBoard"
        Me.ToolStripMenuItem_LoadFromClipBoard.Size = New System.Drawing.Size(186, 22)
        Me.ToolStripMenuItem_LoadFromClipBoard.Text = "クリップボードから作成"
        '
        'ToolStripMenuItem_OpenExe
        '
        Me.ToolStripMenuItem_OpenExe.Name = "ToolStripMenuItem_OpenExe"
        Me.ToolStripMenuItem_OpenExe.Size = New System.Drawing.Size(186, 22)
        Me.ToolStripMenuItem_OpenExe.Text = "アイコンの抽出"
        '
        'ToolStripMenuItem090
        '
        Me.ToolStripMenuItem090.Name = "ToolStripMenuItem090"
        Me.ToolStripMenuItem090.Size = New System.Drawing.Size(183, 6)
        '
        'ToolStripMenuItem_Save
        '
        Me.ToolStripMenuItem_Save.Enabled = False
        Me.ToolStripMenuItem_Save.Image = CType(resources.GetObject("ToolStripMenuItem_Save.Image"), System.Drawing.Image)
        Me.ToolStripMenuItem_Save.Name = "ToolStripMenuItem_Save"
        Me.ToolStripMenuItem_Save.Size = New System.Drawing.Size(186, 22)
        Me.ToolStripMenuItem_Save.Text = "上書き保存(&S)"
        '
        'ToolStripMenuItem_SaveAs
        '
        Me.ToolStripMenuItem_SaveAs.Enabled = False
        Me.ToolStripMenuItem_SaveAs.Name = "ToolStripMenuItem_SaveAs"
        Me.ToolStripMenuItem_SaveAs.Size = New System.Drawing.Size(186, 22)
        Me.ToolStripMenuItem_SaveAs.Text = "名前を付けて保存"
        '
        'ToolStripMenuItem_SaveAsImage
        '
        Me.ToolStripMenuItem_SaveAsImage.Enabled = False
        Me.ToolStripMenuItem_SaveAsImage.Name = "ToolStripMenuItem_SaveAsImage"
        Me.ToolStripMenuItem_SaveAsImage.Size = New System.Drawing.Size(186, 22)
        Me.ToolStripMenuItem_SaveAsImage.Text = "画像ファイルに保存"
        '
        'ToolStripMenuItem_SavePalette
        '
        Me.ToolStripMenuItem_SavePalette.Enabled = False
        Me.ToolStripMenuItem_SavePalette.Name = "ToolStripMenuItem_SavePalette"
        Me.ToolStripMenuItem_SavePalette.Size = New System.Drawing.Size(186, 22)
        Me.ToolStripMenuItem_SavePalette.Text = "パレットを保存"
        '
        'ToolStripMenuItem_SavetoHtml
        '
        Me.ToolStripMenuItem_SavetoHtml.Enabled = False
        Me.ToolStripMenuItem_SavetoHtml.Image = CType(resources.GetObject("ToolStripMenuItem_SavetoHtml.Image"), System.Drawing.Image)
        Me.ToolStripMenuItem_SavetoHtml.Name = "ToolStripMenuItem_SavetoHtml"
        Me.ToolStripMenuItem_SavetoHtml.Size = New System.Drawing.Size(186, 22)
        Me.ToolStripMenuItem_SavetoHtml.Text = "Htmlに保存"
        Me.ToolStripMenuItem_SavetoHtml.Visible = False
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(183, 6)
        '
        'ToolStripMenuItem_End
        '
        Me.ToolStripMenuItem_End.Name = "ToolStripMenuItem_End"
        Me.ToolStripMenuItem_End.Size = New System.Drawing.Size(186, 22)
        Me.ToolStripMenuItem_End.Text = "終了(&X)"
        '
        'ToolStripMenuItem_Edit
        '
        Me.ToolStripMenuItem_Edit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem_Undo, Me.ToolStripMenuItem_Redo})
        Me.ToolStripMenuItem_Edit.Name = "ToolStripMenuItem_Edit"
        Me.ToolStripMenuItem_Edit.Size = New System.Drawing.Size(56, 20)
        Me.ToolStripMenuItem_Edit.Text = "編集(&E)"
        '
        'ToolStripMenuItem_Undo
        '
        Me.ToolStripMenuItem_Undo.Enabled = False
        Me.ToolStripMenuItem_Undo.Image = CType(resources.GetObject("ToolStripMenuItem_Undo.Image"), System.Drawing.Image)
        Me.ToolStripMenuItem_Undo.Name = "ToolStripMenuItem_Undo"
        Me.ToolStripMenuItem_Undo.Size = New System.Drawing.Size(133, 22)
        Me.ToolStripMenuItem_Undo.Text = "元に戻す(&U)"
        '
        'ToolStripMenuItem_Redo
        '
        Me.ToolStripMenuItem_Redo.Enabled = False
        Me.ToolStripMenuItem_Redo.Image = CType(resources.GetObject("ToolStripMenuItem_Redo.Image"), System.Drawing.Image)
        Me.ToolStripMenuItem_Redo.Name = "ToolStripMenuItem_Redo"
        Me.ToolStripMenuItem_Redo.Size = New System.Drawing.Size(133, 22)
        Me.ToolStripMenuItem_Redo.Text = "やり直す(&R)"
        '
        'ToolStripMenuItem_Show
        '
        Me.ToolStripMenuItem_Show.Checked = True
        Me.ToolStripMenuItem_Show.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ToolStripMenuItem_Show.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem_Grid, Me.ToolStripMenuItem_MultiIconView, Me.ToolStripMenuItem_Preview})
        Me.ToolStripMenuItem_Show.Name = "ToolStripMenuItem_Show"
        Me.ToolStripMenuItem_Show.Size = New System.Drawing.Size(57, 20)
        Me.ToolStripMenuItem_Show.Text = "表示(&V)"
        '
        'ToolStripMenuItem_Grid
        '
        Me.ToolStripMenuItem_Grid.Checked = True
        Me.ToolStripMenuItem_Grid.CheckOnClick = True
        Me.ToolStripMenuItem_Grid.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ToolStripMenuItem_Grid.Image = CType(resources.GetObject("ToolStripMenuItem_Grid.Image"), System.Drawing.Image)
        Me.ToolStripMenuItem_Grid.Name = "ToolStripMenuItem_Grid"
        Me.ToolStripMenuItem_Grid.Size = New System.Drawing.Size(200, 22)
        Me.ToolStripMenuItem_Grid.Text = "グリッド"
        '
        'ToolStripMenuItem_MultiIconView
        '
        Me.ToolStripMenuItem_MultiIconView.Checked = True
        Me.ToolStripMenuItem_MultiIconView.CheckOnClick = True
        Me.ToolStripMenuItem_MultiIconView.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ToolStripMenuItem_MultiIconView.Name = "ToolStripMenuItem_MultiIconView"
        Me.ToolStripMenuItem_MultiIconView.Size = New System.Drawing.Size(200, 22)
        Me.ToolStripMenuItem_MultiIconView.Text = "マルチプルアイコンビュー"
        Me.ToolStripMenuItem_MultiIconView.ToolTipText = "　"
        '
        'ToolStripMenuItem_Preview
        '
        Me.ToolStripMenuItem_Preview.Checked = True
        Me.ToolStripMenuItem_Preview.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ToolStripMenuItem_Preview.Name = "ToolStripMenuItem_Preview"
        Me.ToolStripMenuItem_Preview.Size = New System.Drawing.Size(200, 22)
        Me.ToolStripMenuItem_Preview.Text = "プレビュー"
        '
        'ToolStripMenuItem_MultiIcon
        '
        Me.ToolStripMenuItem_MultiIcon.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem_AddNewIcon, Me.ToolStripMenuItem_AddNewIconFile, Me.ToolStripMenuItem_AddNewIconImage, Me.ToolStripMenuItem_AddNewIconClipBoard, Me.ToolStripMenuItem_DeleteIcon})
        Me.ToolStripMenuItem_MultiIcon.Name = "ToolStripMenuItem_MultiIcon"
        Me.ToolStripMenuItem_MultiIcon.Size = New System.Drawing.Size(126, 20)
        Me.ToolStripMenuItem_MultiIcon.Text = "マルチプルアイコン(&I)"
        '
        'ToolStripMenuItem_AddNewIcon
        '
        Me.ToolStripMenuItem_AddNewIcon.Enabled = False
        Me.ToolStripMenuItem_AddNewIcon.Image = CType(resources.GetObject("ToolStripMenuItem_AddNewIcon.Image"), System.Drawing.Image)
        Me.ToolStripMenuItem_AddNewIcon.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripMenuItem_AddNewIcon.Name = "ToolStripMenuItem_AddNewIcon"
        Me.ToolStripMenuItem_AddNewIcon.Size = New System.Drawing.Size(251, 22)
        Me.ToolStripMenuItem_AddNewIcon.Text = "新規アイコンの追加"
        '
        'ToolStripMenuItem_AddNewIconFile
        '
        Me.ToolStripMenuItem_AddNewIconFile.Enabled = False
        Me.ToolStripMenuItem_AddNewIconFile.Image = CType(resources.GetObject("ToolStripMenuItem_AddNewIconFile.Image"), System.Drawing.Image)
        Me.ToolStripMenuItem_AddNewIconFile.Name = "ToolStripMenuItem_AddNewIconFile"
        Me.ToolStripMenuItem_AddNewIconFile.Size = New System.Drawing.Size(251, 22)
        Me.ToolStripMenuItem_AddNewIconFile.Text = "アイコンファイルからアイコンの追加"
        '
        'ToolStripMenuItem_AddNewIconImage
        '
        Me.ToolStripMenuItem_AddNewIconImage.Enabled = False
        Me.ToolStripMenuItem_AddNewIconImage.Image = CType(resources.GetObject("ToolStripMenuItem_AddNewIconImage.Image"), System.Drawing.Image)
        Me.ToolStripMenuItem_AddNewIconImage.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripMenuItem_AddNewIconImage.Name = "ToolStripMenuItem_AddNewIconImage"
        Me.ToolStripMenuItem_AddNewIconImage.Size = New System.Drawing.Size(251, 22)
        Me.ToolStripMenuItem_AddNewIconImage.Text = "画像からアイコンの追加"
        '
        'ToolStripMenuItem_AddNewIconClipBoard
        '
        Me.ToolStripMenuItem_AddNewIconClipBoard.Enabled = False
        Me.ToolStripMenuItem_AddNewIconClipBoard.Image = CType(resources.GetObject("ToolStripMenuItem_AddNewIconClipBoard.Image"), System.Drawing.Image)
        Me.ToolStripMenuItem_AddNewIconClipBoard.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripMenuItem_AddNewIconClipBoard.Name = "ToolStripMenuItem_AddNewIconClipBoard"
        Me.ToolStripMenuItem_AddNewIconClipBoard.Size = New System.Drawing.Size(251, 22)
        Me.ToolStripMenuItem_AddNewIconClipBoard.Text = "クリップボードからアイコンの追加"
        '
        'ToolStripMenuItem_DeleteIcon
        '
        Me.ToolStripMenuItem_DeleteIcon.Enabled = False
        Me.ToolStripMenuItem_DeleteIcon.Image = CType(resources.GetObject("ToolStripMenuItem_DeleteIcon.Image"), System.Drawing.Image)
        Me.ToolStripMenuItem_DeleteIcon.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripMenuItem_DeleteIcon.Name = "ToolStripMenuItem_DeleteIcon"
        Me.ToolStripMenuItem_DeleteIcon.Size = New System.Drawing.Size(251, 22)
        Me.ToolStripMenuItem_DeleteIcon.Text = "アイコンの削除"
        '
        'ToolStripMenuItem_Option
        '
        Me.ToolStripMenuItem_Option.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem_Environment})
        Me.ToolStripMenuItem_Option.Name = "ToolStripMenuItem_Option"
        Me.ToolStripMenuItem_Option.Size = New System.Drawing.Size(84, 20)
        Me.ToolStripMenuItem_Option.Text = "オプション(&O)"
        '
        'ToolStripMenuItem_Environment
        '
        Me.ToolStripMenuItem_Environment.Name = "ToolStripMenuItem_Environment"
        Me.ToolStripMenuItem_Environment.Size = New System.Drawing.Size(94, 22)
        Me.ToolStripMenuItem_Environment.Text = "設定"
        '
        'ToolStripMenuItem_Window
        '
        Me.ToolStripMenuItem_Window.Name = "ToolStripMenuItem_Window"
        Me.ToolStripMenuItem_Window.Size = New System.Drawing.Size(82, 20)
        Me.ToolStripMenuItem_Window.Text = "ウィンドウ(&W)"
        '
        'ToolStripMenuItem_HelpM
        '
        Me.ToolStripMenuItem_HelpM.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem_Version})
        Me.ToolStripMenuItem_HelpM.Name = "ToolStripMenuItem_HelpM"
        Me.ToolStripMenuItem_HelpM.Size = New System.Drawing.Size(67, 20)
        Me.ToolStripMenuItem_HelpM.Text = "ヘルプ(&H)"
        '
        'ToolStripMenuItem_Version
        '
        Me.ToolStripMenuItem_Version.Name = "ToolStripMenuItem_Version"
        Me.ToolStripMenuItem_Version.Size = New System.Drawing.Size(147, 22)
        Me.ToolStripMenuItem_Version.Text = "バージョン情報"
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.Filter = "アイコンファイル（*.ico）|*.ico"
        '
        'ToolStripPanel1
        '
        Me.ToolStripPanel1.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStripPanel1.Controls.Add(Me.MenuStrip1)
        Me.ToolStripPanel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.ToolStripPanel1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStripPanel1.Name = "ToolStripPanel1"
        Me.ToolStripPanel1.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.ToolStripPanel1.RowMargin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.ToolStripPanel1.Size = New System.Drawing.Size(970, 24)
        '
        'ToolStripPanel3
        '
        Me.ToolStripPanel3.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStripPanel3.Dock = System.Windows.Forms.DockStyle.Right
        Me.ToolStripPanel3.Location = New System.Drawing.Point(970, 24)
        Me.ToolStripPanel3.Name = "ToolStripPanel3"
        Me.ToolStripPanel3.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.ToolStripPanel3.RowMargin = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.ToolStripPanel3.Size = New System.Drawing.Size(0, 616)
        '
        'OpenFileDialog2
        '
        Me.OpenFileDialog2.Filter = "画像ファイル(*.bmp;*.jpg;*.png;*.gif)|*.bmp;*.jpg;*.png;*.gif"
        '
        'ToolStrip2
        '
        Me.ToolStrip2.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStrip2.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton_New, Me.ToolStripButton_Open, Me.ToolStripButton_LoadFromImage, Me.ToolStripButton_LoadFromClipBoard, Me.ToolStripButton_Save, Me.ToolStripButton_SavetoHtml, Me.ToolStripSeparator2, Me.ToolStripButton_Undo, Me.ToolStripButton_Redo, Me.ToolStripSeparator3, Me.ToolStripButton_Grid})
        Me.ToolStrip2.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.ToolStrip2.Location = New System.Drawing.Point(0, 24)
        Me.ToolStrip2.MaximumSize = New System.Drawing.Size(0, 32)
        Me.ToolStrip2.MinimumSize = New System.Drawing.Size(0, 28)
        Me.ToolStrip2.Name = "ToolStrip2"
        Me.ToolStrip2.Padding = New System.Windows.Forms.Padding(1, 0, 2, 0)
        Me.ToolStrip2.Size = New System.Drawing.Size(970, 28)
        Me.ToolStrip2.TabIndex = 10
        Me.ToolStrip2.Text = "ToolStrip2"
        '
        'ToolStripButton_New
        '
        Me.ToolStripButton_New.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton_New.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ToolStripButton_New.Image = CType(resources.GetObject("ToolStripButton_New.Image"), System.Drawing.Image)
        Me.ToolStripButton_New.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton_New.Name = "ToolStripButton_New"
        Me.ToolStripButton_New.Size = New System.Drawing.Size(23, 25)
        Me.ToolStripButton_New.Text = "新規作成"
        '
        'ToolStripButton_Open
        '
        Me.ToolStripButton_Open.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton_Open.Image = CType(resources.GetObject("ToolStripButton_Open.Image"), System.Drawing.Image)
        Me.ToolStripButton_Open.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton_Open.Name = "ToolStripButton_Open"
        Me.ToolStripButton_Open.Size = New System.Drawing.Size(23, 25)
        Me.ToolStripButton_Open.Text = "開く"
        '
        'ToolStripButton_LoadFromImage
        '
        Me.ToolStripButton_LoadFromImage.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton_LoadFromImage.Image = CType(resources.GetObject("ToolStripButton_LoadFromImage.Image"), System.Drawing.Image)
        Me.ToolStripButton_LoadFromImage.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton_LoadFromImage.Name = "ToolStripButton_LoadFromImage"
        Me.ToolStripButton_LoadFromImage.Size = New System.Drawing.Size(23, 25)
        Me.ToolStripButton_LoadFromImage.Text = "画像ファイルから作成"
        '
        'ToolStripButton_LoadFromClipBoard
        '
        Me.ToolStripButton_LoadFromClipBoard.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton_LoadFromClipBoard.Image = CType(resources.GetObject("ToolStripButton_LoadFromClipBoard.Image"), System.Drawing.Image)
        Me.ToolStripButton_LoadFromClipBoard.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton_LoadFromClipBoard.Name = "ToolStripButton_LoadFromClipBoard"
        Me.ToolStripButton_LoadFromClipBoard.Size = New System.Drawing.Size(23, 25)
        Me.ToolStripButton_LoadFromClipBoard.Text = "クリップボードから作成"
        '
        'ToolStripButton_Save
        '
        Me.ToolStripButton_Save.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton_Save.Enabled = False
        Me.ToolStripButton_Save.Image = CType(resources.GetObject("ToolStripButton_Save.Image"), System.Drawing.Image)
        Me.ToolStripButton_Save.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton_Save.Name = "ToolStripButton_Save"
        Me.ToolStripButton_Save.Size = New System.Drawing.Size(23, 25)
        Me.ToolStripButton_Save.Text = "上書き保存"
        '
        'ToolStripButton_SavetoHtml
        '
        Me.ToolStripButton_SavetoHtml.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton_SavetoHtml.Enabled = False
        Me.ToolStripButton_SavetoHtml.Image = CType(resources.GetObject("ToolStripButton_SavetoHtml.Image"), System.Drawing.Image)
        Me.ToolStripButton_SavetoHtml.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton_SavetoHtml.Name = "ToolStripButton_SavetoHtml"
        Me.ToolStripButton_SavetoHtml.Size = New System.Drawing.Size(23, 25)
        Me.ToolStripButton_SavetoHtml.Text = "Html形式で保存"
        Me.ToolStripButton_SavetoHtml.Visible = False
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 28)
        '
        'ToolStripButton_Undo
        '
        Me.ToolStripButton_Undo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton_Undo.Enabled = False
        Me.ToolStripButton_Undo.Image = CType(resources.GetObject("ToolStripButton_Undo.Image"), System.Drawing.Image)
        Me.ToolStripButton_Undo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton_Undo.Name = "ToolStripButton_Undo"
        Me.ToolStripButton_Undo.Size = New System.Drawing.Size(23, 25)
        Me.ToolStripButton_Undo.Text = "元に戻す"
        '
        'ToolStripButton_Redo
        '
        Me.ToolStripButton_Redo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton_Redo.Enabled = False
        Me.ToolStripButton_Redo.Image = CType(resources.GetObject("ToolStripButton_Redo.Image"), System.Drawing.Image)
        Me.ToolStripButton_Redo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton_Redo.Name = "ToolStripButton_Redo"
        Me.ToolStripButton_Redo.Size = New System.Drawing.Size(23, 25)
        Me.ToolStripButton_Redo.Text = "やり直す"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 28)
        '
        'ToolStripButton_Grid
        '
        Me.ToolStripButton_Grid.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton_Grid.Image = CType(resources.GetObject("ToolStripButton_Grid.Image"), System.Drawing.Image)
        Me.ToolStripButton_Grid.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton_Grid.Name = "ToolStripButton_Grid"
        Me.ToolStripButton_Grid.Size = New System.Drawing.Size(23, 25)
        Me.ToolStripButton_Grid.Text = "グリッド線"
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList1.ImageSize = New System.Drawing.Size(48, 48)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem_AddNewIconCMS, Me.ToolStripMenuItem_AddNewIconFileCMS, Me.ToolStripMenuItem_AddNewIconImageCMS, Me.ToolStripMenuItem_AddNewIconClipBoardCMS, Me.ToolStripMenuItem_DeleteIconCMS})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(231, 114)
        '
        'ToolStripMenuItem_AddNewIconCMS
        '
        Me.ToolStripMenuItem_AddNewIconCMS.Enabled = False
        Me.ToolStripMenuItem_AddNewIconCMS.Image = CType(resources.GetObject("ToolStripMenuItem_AddNewIconCMS.Image"), System.Drawing.Image)
        Me.ToolStripMenuItem_AddNewIconCMS.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripMenuItem_AddNewIconCMS.Name = "ToolStripMenuItem_AddNewIconCMS"
        Me.ToolStripMenuItem_AddNewIconCMS.Size = New System.Drawing.Size(230, 22)
        Me.ToolStripMenuItem_AddNewIconCMS.Text = "新規アイコンの追加"
        '
        'ToolStripMenuItem_AddNewIconFileCMS
        '
        Me.ToolStripMenuItem_AddNewIconFileCMS.Enabled = False
        Me.ToolStripMenuItem_AddNewIconFileCMS.Image = CType(resources.GetObject("ToolStripMenuItem_AddNewIconFileCMS.Image"), System.Drawing.Image)
        Me.ToolStripMenuItem_AddNewIconFileCMS.Name = "ToolStripMenuItem_AddNewIconFileCMS"
        Me.ToolStripMenuItem_AddNewIconFileCMS.Size = New System.Drawing.Size(230, 22)
        Me.ToolStripMenuItem_AddNewIconFileCMS.Text = "アイコンファイルからアイコンの追加"
        '
        'ToolStripMenuItem_AddNewIconImageCMS
        '
        Me.ToolStripMenuItem_AddNewIconImageCMS.Enabled = False
        Me.ToolStripMenuItem_AddNewIconImageCMS.Image = CType(resources.GetObject("ToolStripMenuItem_AddNewIconImageCMS.Image"), System.Drawing.Image)
        Me.ToolStripMenuItem_AddNewIconImageCMS.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripMenuItem_AddNewIconImageCMS.Name = "ToolStripMenuItem_AddNewIconImageCMS"
        Me.ToolStripMenuItem_AddNewIconImageCMS.Size = New System.Drawing.Size(230, 22)
        Me.ToolStripMenuItem_AddNewIconImageCMS.Text = "画像からアイコンの追加"
        '
        'ToolStripMenuItem_AddNewIconClipBoardCMS
        '
        Me.ToolStripMenuItem_AddNewIconClipBoardCMS.Enabled = False
        Me.ToolStripMenuItem_AddNewIconClipBoardCMS.Image = CType(resources.GetObject("ToolStripMenuItem_AddNewIconClipBoardCMS.Image"), System.Drawing.Image)
        Me.ToolStripMenuItem_AddNewIconClipBoardCMS.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripMenuItem_AddNewIconClipBoardCMS.Name = "ToolStripMenuItem_AddNewIconClipBoardCMS"
        Me.ToolStripMenuItem_AddNewIconClipBoardCMS.Size = New System.Drawing.Size(230, 22)
        Me.ToolStripMenuItem_AddNewIconClipBoardCMS.Text = "クリップボードからアイコンの追加"
        '
        'ToolStripMenuItem_DeleteIconCMS
        '
        Me.ToolStripMenuItem_DeleteIconCMS.Enabled = False
        Me.ToolStripMenuItem_DeleteIconCMS.Image = CType(resources.GetObject("ToolStripMenuItem_DeleteIconCMS.Image"), System.Drawing.Image)
        Me.ToolStripMenuItem_DeleteIconCMS.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripMenuItem_DeleteIconCMS.Name = "ToolStripMenuItem_DeleteIconCMS"
        Me.ToolStripMenuItem_DeleteIconCMS.Size = New System.Drawing.Size(230, 22)
        Me.ToolStripMenuItem_DeleteIconCMS.Text = "アイコンの削除"
        '
        'Panel1
        '
        Me.Panel1.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.Outset
        Me.Panel1.ColumnCount = 1
        Me.Panel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel1.Location = New System.Drawing.Point(695, 52)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.RowCount = 1
        Me.Panel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.Panel1.Size = New System.Drawing.Size(275, 458)
        Me.Panel1.TabIndex = 35
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.FlowLayoutPanel1)
        Me.Panel2.Controls.Add(Me.ToolStrip1)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel2.Location = New System.Drawing.Point(0, 52)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(62, 458)
        Me.Panel2.TabIndex = 36
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Controls.Add(Me.MyListItem21)
        Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(0, 139)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(62, 313)
        Me.FlowLayoutPanel1.TabIndex = 4
        '
        'MyListItem21
        '
        Me.MyListItem21.AutoScroll = True
        Me.MyListItem21.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.MyListItem21.FLPPadding = New System.Windows.Forms.Padding(6, 3, 3, 3)
        Me.MyListItem21.Location = New System.Drawing.Point(3, 3)
        Me.MyListItem21.Name = "MyListItem21"
        Me.MyListItem21.Size = New System.Drawing.Size(56, 65)
        Me.MyListItem21.TabIndex = 0
        '
        'ToolStrip1
        '
        Me.ToolStrip1.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStrip1.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton_Dot, Me.ToolStripButton_Fill, Me.ToolStripButton_Syringe, Me.ToolStripButton_SuperSyringe, Me.ToolStripButton_Text, Me.ToolStripButton_Line, Me.ToolStripButton_Square, Me.ToolStripButton_Circle, Me.ToolStripButton_SquareFill, Me.ToolStripButton_CircleFill})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Padding = New System.Windows.Forms.Padding(1, 0, 2, 0)
        Me.ToolStrip1.Size = New System.Drawing.Size(62, 139)
        Me.ToolStrip1.Stretch = True
        Me.ToolStrip1.TabIndex = 3
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'ToolStripButton_Dot
        '
        Me.ToolStripButton_Dot.Checked = True
        Me.ToolStripButton_Dot.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ToolStripButton_Dot.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton_Dot.Image = CType(resources.GetObject("ToolStripButton_Dot.Image"), System.Drawing.Image)
        Me.ToolStripButton_Dot.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton_Dot.Margin = New System.Windows.Forms.Padding(4, 2, 2, 2)
        Me.ToolStripButton_Dot.Name = "ToolStripButton_Dot"
        Me.ToolStripButton_Dot.Size = New System.Drawing.Size(23, 20)
        Me.ToolStripButton_Dot.Tag = ""
        Me.ToolStripButton_Dot.Text = "点を描画します。"
        Me.ToolStripButton_Dot.ToolTipText = "点を描画します。"
        '
        'ToolStripButton_Fill
        '
        Me.ToolStripButton_Fill.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton_Fill.Image = CType(resources.GetObject("ToolStripButton_Fill.Image"), System.Drawing.Image)
        Me.ToolStripButton_Fill.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton_Fill.Margin = New System.Windows.Forms.Padding(4, 2, 2, 2)
        Me.ToolStripButton_Fill.Name = "ToolStripButton_Fill"
        Me.ToolStripButton_Fill.Size = New System.Drawing.Size(23, 20)
        Me.ToolStripButton_Fill.Text = "塗りつぶします。"
        '
        'ToolStripButton_Syringe
        '
        Me.ToolStripButton_Syringe.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton_Syringe.Image = CType(resources.GetObject("ToolStripButton_Syringe.Image"), System.Drawing.Image)
        Me.ToolStripButton_Syringe.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton_Syringe.Margin = New System.Windows.Forms.Padding(4, 2, 2, 2)
        Me.ToolStripButton_Syringe.Name = "ToolStripButton_Syringe"
        Me.ToolStripButton_Syringe.Size = New System.Drawing.Size(23, 20)
        Me.ToolStripButton_Syringe.Text = "色を吸い取ります。"
        '
        'ToolStripButton_SuperSyringe
        '
        Me.ToolStripButton_SuperSyringe.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton_SuperSyringe.Image = CType(resources.GetObject("ToolStripButton_SuperSyringe.Image"), System.Drawing.Image)
        Me.ToolStripButton_SuperSyringe.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton_SuperSyringe.Margin = New System.Windows.Forms.Padding(4, 2, 2, 2)
        Me.ToolStripButton_SuperSyringe.Name = "ToolStripButton_SuperSyringe"
        Me.ToolStripButton_SuperSyringe.Size = New System.Drawing.Size(23, 20)
        Me.ToolStripButton_SuperSyringe.Text = "色を吸い取ります。(アイコン間で使用可能)"
        '
        'ToolStripButton_Text
        '
        Me.ToolStripButton_Text.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton_Text.Image = CType(resources.GetObject("ToolStripButton_Text.Image"), System.Drawing.Image)
        Me.ToolStripButton_Text.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton_Text.Margin = New System.Windows.Forms.Padding(4, 2, 2, 2)
        Me.ToolStripButton_Text.Name = "ToolStripButton_Text"
        Me.ToolStripButton_Text.Size = New System.Drawing.Size(23, 20)
        Me.ToolStripButton_Text.Text = "テキストを描きます。"
        '
        'ToolStripButton_Line
        '
        Me.ToolStripButton_Line.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton_Line.Image = CType(resources.GetObject("ToolStripButton_Line.Image"), System.Drawing.Image)
        Me.ToolStripButton_Line.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton_Line.Margin = New System.Windows.Forms.Padding(4, 2, 2, 2)
        Me.ToolStripButton_Line.Name = "ToolStripButton_Line"
        Me.ToolStripButton_Line.Size = New System.Drawing.Size(23, 20)
        Me.ToolStripButton_Line.Text = "直線を描きます。"
        '
        'ToolStripButton_Square
        '
        Me.ToolStripButton_Square.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton_Square.Image = CType(resources.GetObject("ToolStripButton_Square.Image"), System.Drawing.Image)
        Me.ToolStripButton_Square.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton_Square.Margin = New System.Windows.Forms.Padding(4, 2, 2, 2)
        Me.ToolStripButton_Square.Name = "ToolStripButton_Square"
        Me.ToolStripButton_Square.Size = New System.Drawing.Size(23, 20)
        Me.ToolStripButton_Square.Text = "四角を描きます。"
        '
        'ToolStripButton_Circle
        '
        Me.ToolStripButton_Circle.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton_Circle.Image = CType(resources.GetObject("ToolStripButton_Circle.Image"), System.Drawing.Image)
        Me.ToolStripButton_Circle.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton_Circle.Margin = New System.Windows.Forms.Padding(4, 2, 2, 2)
        Me.ToolStripButton_Circle.Name = "ToolStripButton_Circle"
        Me.ToolStripButton_Circle.Size = New System.Drawing.Size(23, 20)
        Me.ToolStripButton_Circle.Text = "円を描きます。"
        '
        'ToolStripButton_SquareFill
        '
        Me.ToolStripButton_SquareFill.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton_SquareFill.Image = CType(resources.GetObject("ToolStripButton_SquareFill.Image"), System.Drawing.Image)
        Me.ToolStripButton_SquareFill.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton_SquareFill.Margin = New System.Windows.Forms.Padding(4, 2, 2, 2)
        Me.ToolStripButton_SquareFill.Name = "ToolStripButton_SquareFill"
        Me.ToolStripButton_SquareFill.Size = New System.Drawing.Size(23, 20)
        Me.ToolStripButton_SquareFill.Text = "塗りつぶし四角を描きます。"
        '
        'ToolStripButton_CircleFill
        '
        Me.ToolStripButton_CircleFill.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton_CircleFill.Image = CType(resources.GetObject("ToolStripButton_CircleFill.Image"), System.Drawing.Image)
        Me.ToolStripButton_CircleFill.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton_CircleFill.Margin = New System.Windows.Forms.Padding(4, 2, 2, 2)
        Me.ToolStripButton_CircleFill.Name = "ToolStripButton_CircleFill"
        Me.ToolStripButton_CircleFill.Size = New System.Drawing.Size(23, 20)
        Me.ToolStripButton_CircleFill.Text = "塗りつぶし円を描きます。"
        '
        'ImageList2
        '
        Me.ImageList2.ImageStream = CType(resources.GetObject("ImageList2.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList2.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList2.Images.SetKeyName(0, "LineWidth1.png")
        Me.ImageList2.Images.SetKeyName(1, "LineWidth2.png")
        Me.ImageList2.Images.SetKeyName(2, "LineWidth3.png")
        Me.ImageList2.Images.SetKeyName(3, "LineWidth4.png")
        Me.ImageList2.Images.SetKeyName(4, "LineWidth5.png")
        '
        'MyFlowLayoutPanel1
        '
        Me.MyFlowLayoutPanel1.AutoScroll = True
        Me.MyFlowLayoutPanel1.BackColor = System.Drawing.Color.White
        Me.MyFlowLayoutPanel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.MyFlowLayoutPanel1.ContextMenuStrip = Me.ContextMenuStrip1
        Me.MyFlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.MyFlowLayoutPanel1.Location = New System.Drawing.Point(0, 510)
        Me.MyFlowLayoutPanel1.Name = "MyFlowLayoutPanel1"
        Me.MyFlowLayoutPanel1.SelectedKey = Nothing
        Me.MyFlowLayoutPanel1.Size = New System.Drawing.Size(970, 130)
        Me.MyFlowLayoutPanel1.TabIndex = 30
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(970, 640)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.MyFlowLayoutPanel1)
        Me.Controls.Add(Me.ToolStrip2)
        Me.Controls.Add(Me.ToolStripPanel3)
        Me.Controls.Add(Me.ToolStripPanel1)
        Me.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.IsMdiContainer = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "MainForm"
        Me.Text = "おきらく!アイコンエディタ"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ToolStripPanel1.ResumeLayout(False)
        Me.ToolStripPanel1.PerformLayout()
        Me.ToolStrip2.ResumeLayout(False)
        Me.ToolStrip2.PerformLayout()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
