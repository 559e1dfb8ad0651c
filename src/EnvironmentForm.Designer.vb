<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EnvironmentForm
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

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtP16 = New System.Windows.Forms.TextBox()
        Me.txtP256 = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.DefaultPalette16 = New MiroTo.FilenameSetup()
        Me.DefaultPalette2 = New MiroTo.FilenameSetup()
        Me.DefaultPalette256 = New MiroTo.FilenameSetup()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.ckbPreview = New System.Windows.Forms.CheckBox()
        Me.ckbMultiIconView = New System.Windows.Forms.CheckBox()
        Me.rbSizeAll = New System.Windows.Forms.RadioButton()
        Me.rbSize256 = New System.Windows.Forms.RadioButton()
        Me.ckbPng = New System.Windows.Forms.CheckBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdChange = New System.Windows.Forms.Button()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(416, 220)
        Me.TabControl1.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.GroupBox2)
        Me.TabPage1.Controls.Add(Me.GroupBox1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(408, 194)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "パレット"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label7)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.txtP16)
        Me.GroupBox2.Controls.Add(Me.txtP256)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Location = New System.Drawing.Point(8, 138)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(392, 46)
        Me.GroupBox2.TabIndex = 11
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "減色時、パレットに編集用の空き領域を作成する場合の空き領域数"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(126, 22)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(49, 12)
        Me.Label7.TabIndex = 15
        Me.Label7.Text = "(1～254)"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(314, 22)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(43, 12)
        Me.Label4.TabIndex = 14
        Me.Label4.Text = "(1～14)"
        '
        'txtP16
        '
        Me.txtP16.Location = New System.Drawing.Point(277, 19)
        Me.txtP16.MaxLength = 3
        Me.txtP16.Name = "txtP16"
        Me.txtP16.Size = New System.Drawing.Size(31, 19)
        Me.txtP16.TabIndex = 13
        Me.txtP16.Text = "2"
        '
        'txtP256
        '
        Me.txtP256.Location = New System.Drawing.Point(89, 19)
        Me.txtP256.MaxLength = 3
        Me.txtP256.Name = "txtP256"
        Me.txtP256.Size = New System.Drawing.Size(31, 19)
        Me.txtP256.TabIndex = 12
        Me.txtP256.Text = "8"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(208, 22)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(63, 12)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = "16色パレット"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(14, 22)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(69, 12)
        Me.Label5.TabIndex = 10
        Me.Label5.Text = "256色パレット"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.DefaultPalette16)
        Me.GroupBox1.Controls.Add(Me.DefaultPalette2)
        Me.GroupBox1.Controls.Add(Me.DefaultPalette256)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 6)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(392, 126)
        Me.GroupBox1.TabIndex = 3
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "デフォルトパレット"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 94)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(41, 12)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "２５６色"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(20, 62)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(33, 12)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "１６色"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(27, 28)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(25, 12)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "２色"
        '
        'DefaultPalette16
        '
        Me.DefaultPalette16.Changed = False
        Me.DefaultPalette16.FileName = ""
        Me.DefaultPalette16.Location = New System.Drawing.Point(59, 55)
        Me.DefaultPalette16.Name = "DefaultPalette16"
        Me.DefaultPalette16.Size = New System.Drawing.Size(321, 27)
        Me.DefaultPalette16.TabIndex = 5
        '
        'DefaultPalette2
        '
        Me.DefaultPalette2.Changed = False
        Me.DefaultPalette2.FileName = ""
        Me.DefaultPalette2.Location = New System.Drawing.Point(59, 22)
        Me.DefaultPalette2.Name = "DefaultPalette2"
        Me.DefaultPalette2.Size = New System.Drawing.Size(321, 27)
        Me.DefaultPalette2.TabIndex = 4
        '
        'DefaultPalette256
        '
        Me.DefaultPalette256.Changed = False
        Me.DefaultPalette256.FileName = ""
        Me.DefaultPalette256.Location = New System.Drawing.Point(59, 88)
        Me.DefaultPalette256.Name = "DefaultPalette256"
        Me.DefaultPalette256.Size = New System.Drawing.Size(321, 27)
        Me.DefaultPalette256.TabIndex = 3
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.GroupBox3)
        Me.TabPage2.Controls.Add(Me.ckbPreview)
        Me.TabPage2.Controls.Add(Me.ckbMultiIconView)
        Me.TabPage2.Controls.Add(Me.rbSizeAll)
        Me.TabPage2.Controls.Add(Me.rbSize256)
        Me.TabPage2.Controls.Add(Me.ckbPng)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(408, 194)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "その他"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'ckbPreview
        '
        Me.ckbPreview.AutoSize = True
        Me.ckbPreview.Location = New System.Drawing.Point(6, 110)
        Me.ckbPreview.Name = "ckbPreview"
        Me.ckbPreview.Size = New System.Drawing.Size(174, 16)
        Me.ckbPreview.TabIndex = 4
        Me.ckbPreview.Text = "プレビューを起動時から表示する"
        Me.ckbPreview.UseVisualStyleBackColor = True
        '
        'ckbMultiIconView
        '
        Me.ckbMultiIconView.AutoSize = True
        Me.ckbMultiIconView.Location = New System.Drawing.Point(6, 88)
        Me.ckbMultiIconView.Name = "ckbMultiIconView"
        Me.ckbMultiIconView.Size = New System.Drawing.Size(238, 16)
        Me.ckbMultiIconView.TabIndex = 3
        Me.ckbMultiIconView.Text = "マルチプルアイコンビューを起動時から表示する"
        Me.ckbMultiIconView.UseVisualStyleBackColor = True
        '
        'rbSizeAll
        '
        Me.rbSizeAll.AutoSize = True
        Me.rbSizeAll.Location = New System.Drawing.Point(22, 66)
        Me.rbSizeAll.Name = "rbSizeAll"
        Me.rbSizeAll.Size = New System.Drawing.Size(245, 16)
        Me.rbSizeAll.TabIndex = 2
        Me.rbSizeAll.TabStop = True
        Me.rbSizeAll.Text = "全てのサイズのアイコンをPNG形式で保存する。"
        Me.rbSizeAll.UseVisualStyleBackColor = True
        '
        'rbSize256
        '
        Me.rbSize256.AutoSize = True
        Me.rbSize256.Location = New System.Drawing.Point(22, 44)
        Me.rbSize256.Name = "rbSize256"
        Me.rbSize256.Size = New System.Drawing.Size(286, 16)
        Me.rbSize256.TabIndex = 1
        Me.rbSize256.TabStop = True
        Me.rbSize256.Text = "256×256のアイコンのみをPNG形式で保存する。(推奨)"
        Me.rbSize256.UseVisualStyleBackColor = True
        '
        'ckbPng
        '
        Me.ckbPng.AutoSize = True
        Me.ckbPng.Location = New System.Drawing.Point(6, 22)
        Me.ckbPng.Name = "ckbPng"
        Me.ckbPng.Size = New System.Drawing.Size(348, 16)
        Me.ckbPng.TabIndex = 0
        Me.ckbPng.Text = "アイコンをPNG形式で圧縮して保存する。(Windows Vistaアイコン用)"
        Me.ckbPng.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.cmdOk)
        Me.Panel1.Controls.Add(Me.cmdCancel)
        Me.Panel1.Controls.Add(Me.cmdChange)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 223)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(416, 40)
        Me.Panel1.TabIndex = 3
        '
        'cmdOk
        '
        Me.cmdOk.Location = New System.Drawing.Point(94, 8)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(100, 25)
        Me.cmdOk.TabIndex = 2
        Me.cmdOk.Text = "ＯＫ"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(200, 8)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(100, 25)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "キャンセル"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdChange
        '
        Me.cmdChange.Enabled = False
        Me.cmdChange.Location = New System.Drawing.Point(306, 8)
        Me.cmdChange.Name = "cmdChange"
        Me.cmdChange.Size = New System.Drawing.Size(100, 25)
        Me.cmdChange.TabIndex = 0
        Me.cmdChange.Text = "適用"
        Me.cmdChange.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Button1)
        Me.GroupBox3.Controls.Add(Me.PictureBox1)
        Me.GroupBox3.Location = New System.Drawing.Point(6, 132)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(238, 56)
        Me.GroupBox3.TabIndex = 5
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "画像保存時の背景色(*.bmp、*.gif、*.jpg)"
        '
        'PictureBox1
        '
        Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox1.Location = New System.Drawing.Point(16, 21)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(60, 25)
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(84, 21)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(60, 25)
        Me.Button1.TabIndex = 1
        Me.Button1.Text = "色選択"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'EnvironmentForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(416, 263)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.TabControl1)
        Me.Name = "EnvironmentForm"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "設定"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents DefaultPalette16 As MiroTo.FilenameSetup
    Friend WithEvents DefaultPalette2 As MiroTo.FilenameSetup
    Friend WithEvents DefaultPalette256 As MiroTo.FilenameSetup
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdChange As System.Windows.Forms.Button
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents ckbPng As System.Windows.Forms.CheckBox
    Friend WithEvents rbSizeAll As System.Windows.Forms.RadioButton
    Friend WithEvents rbSize256 As System.Windows.Forms.RadioButton
    Friend WithEvents ckbMultiIconView As System.Windows.Forms.CheckBox
    Friend WithEvents ckbPreview As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents txtP16 As System.Windows.Forms.TextBox
    Friend WithEvents txtP256 As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents ColorDialog1 As System.Windows.Forms.ColorDialog
End Class
