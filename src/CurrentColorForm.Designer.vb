<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CurrentColorForm
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CurrentColorForm))
        Me.TrackBarRGB_R = New System.Windows.Forms.TrackBar()
        Me.TrackBarRGB_G = New System.Windows.Forms.TrackBar()
        Me.TrackBarRGB_B = New System.Windows.Forms.TrackBar()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TrackBarHSV_V = New System.Windows.Forms.TrackBar()
        Me.TrackBarHSV_S = New System.Windows.Forms.TrackBar()
        Me.TrackBarHSV_H = New System.Windows.Forms.TrackBar()
        Me.TextBoxRGB_R = New System.Windows.Forms.TextBox()
        Me.TextBoxRGB_G = New System.Windows.Forms.TextBox()
        Me.TextBoxRGB_B = New System.Windows.Forms.TextBox()
        Me.TextBoxHSV_V = New System.Windows.Forms.TextBox()
        Me.TextBoxHSV_S = New System.Windows.Forms.TextBox()
        Me.TextBoxHSV_H = New System.Windows.Forms.TextBox()
        Me.cmdSelectColor = New System.Windows.Forms.Button()
        Me.ChkTransparent = New System.Windows.Forms.CheckBox()
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog()
        Me.TrackBarRGB_A = New System.Windows.Forms.TrackBar()
        Me.TextBoxRGB_A = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.pbTransparent = New System.Windows.Forms.PictureBox()
        Me.pbSelected = New System.Windows.Forms.PictureBox()
        Me.pbCurrentColor = New MiroTo.MyPicturebox()
        CType(Me.TrackBarRGB_R, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TrackBarRGB_G, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TrackBarRGB_B, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TrackBarHSV_V, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TrackBarHSV_S, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TrackBarHSV_H, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TrackBarRGB_A, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbTransparent, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbSelected, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbCurrentColor, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TrackBarRGB_R
        '
        Me.TrackBarRGB_R.AutoSize = False
        Me.TrackBarRGB_R.LargeChange = 16
        Me.TrackBarRGB_R.Location = New System.Drawing.Point(80, 5)
        Me.TrackBarRGB_R.Maximum = 255
        Me.TrackBarRGB_R.Name = "TrackBarRGB_R"
        Me.TrackBarRGB_R.Size = New System.Drawing.Size(145, 20)
        Me.TrackBarRGB_R.TabIndex = 1
        Me.TrackBarRGB_R.TickFrequency = 16
        '
        'TrackBarRGB_G
        '
        Me.TrackBarRGB_G.AutoSize = False
        Me.TrackBarRGB_G.LargeChange = 16
        Me.TrackBarRGB_G.Location = New System.Drawing.Point(80, 25)
        Me.TrackBarRGB_G.Maximum = 255
        Me.TrackBarRGB_G.Name = "TrackBarRGB_G"
        Me.TrackBarRGB_G.Size = New System.Drawing.Size(145, 20)
        Me.TrackBarRGB_G.TabIndex = 2
        Me.TrackBarRGB_G.TickFrequency = 16
        '
        'TrackBarRGB_B
        '
        Me.TrackBarRGB_B.AutoSize = False
        Me.TrackBarRGB_B.LargeChange = 16
        Me.TrackBarRGB_B.Location = New System.Drawing.Point(80, 45)
        Me.TrackBarRGB_B.Maximum = 255
        Me.TrackBarRGB_B.Name = "TrackBarRGB_B"
        Me.TrackBarRGB_B.Size = New System.Drawing.Size(145, 20)
        Me.TrackBarRGB_B.TabIndex = 3
        Me.TrackBarRGB_B.TickFrequency = 16
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.Red
        Me.Label1.Location = New System.Drawing.Point(70, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(14, 12)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "R"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.Lime
        Me.Label2.Location = New System.Drawing.Point(70, 28)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(14, 12)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "G"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.Blue
        Me.Label3.Location = New System.Drawing.Point(70, 48)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(14, 12)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "B"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label4.Location = New System.Drawing.Point(70, 138)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(14, 12)
        Me.Label4.TabIndex = 12
        Me.Label4.Text = "V"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label5.Location = New System.Drawing.Point(70, 118)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(13, 12)
        Me.Label5.TabIndex = 11
        Me.Label5.Text = "S"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label6.Location = New System.Drawing.Point(70, 98)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(14, 12)
        Me.Label6.TabIndex = 10
        Me.Label6.Text = "H"
        '
        'TrackBarHSV_V
        '
        Me.TrackBarHSV_V.AutoSize = False
        Me.TrackBarHSV_V.LargeChange = 10
        Me.TrackBarHSV_V.Location = New System.Drawing.Point(80, 135)
        Me.TrackBarHSV_V.Maximum = 255
        Me.TrackBarHSV_V.Name = "TrackBarHSV_V"
        Me.TrackBarHSV_V.Size = New System.Drawing.Size(145, 20)
        Me.TrackBarHSV_V.TabIndex = 9
        Me.TrackBarHSV_V.TickFrequency = 16
        '
        'TrackBarHSV_S
        '
        Me.TrackBarHSV_S.AutoSize = False
        Me.TrackBarHSV_S.LargeChange = 10
        Me.TrackBarHSV_S.Location = New System.Drawing.Point(80, 115)
        Me.TrackBarHSV_S.Maximum = 255
        Me.TrackBarHSV_S.Name = "TrackBarHSV_S"
        Me.TrackBarHSV_S.Size = New System.Drawing.Size(145, 20)
        Me.TrackBarHSV_S.TabIndex = 8
        Me.TrackBarHSV_S.TickFrequency = 16
        '
        'TrackBarHSV_H
        '
        Me.TrackBarHSV_H.AutoSize = False
        Me.TrackBarHSV_H.LargeChange = 10
        Me.TrackBarHSV_H.Location = New System.Drawing.Point(80, 95)
        Me.TrackBarHSV_H.Maximum = 359
        Me.TrackBarHSV_H.Name = "TrackBarHSV_H"
        Me.TrackBarHSV_H.Size = New System.Drawing.Size(145, 20)
        Me.TrackBarHSV_H.TabIndex = 7
        Me.TrackBarHSV_H.TickFrequency = 16
        '
        'TextBoxRGB_R
        '
        Me.TextBoxRGB_R.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TextBoxRGB_R.Location = New System.Drawing.Point(225, 5)
        Me.TextBoxRGB_R.MaxLength = 3
        Me.TextBoxRGB_R.Name = "TextBoxRGB_R"
        Me.TextBoxRGB_R.Size = New System.Drawing.Size(30, 19)
        Me.TextBoxRGB_R.TabIndex = 14
        Me.TextBoxRGB_R.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TextBoxRGB_G
        '
        Me.TextBoxRGB_G.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TextBoxRGB_G.Location = New System.Drawing.Point(225, 25)
        Me.TextBoxRGB_G.MaxLength = 3
        Me.TextBoxRGB_G.Name = "TextBoxRGB_G"
        Me.TextBoxRGB_G.Size = New System.Drawing.Size(30, 19)
        Me.TextBoxRGB_G.TabIndex = 15
        Me.TextBoxRGB_G.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TextBoxRGB_B
        '
        Me.TextBoxRGB_B.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TextBoxRGB_B.Location = New System.Drawing.Point(225, 45)
        Me.TextBoxRGB_B.MaxLength = 3
        Me.TextBoxRGB_B.Name = "TextBoxRGB_B"
        Me.TextBoxRGB_B.Size = New System.Drawing.Size(30, 19)
        Me.TextBoxRGB_B.TabIndex = 16
        Me.TextBoxRGB_B.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TextBoxHSV_V
        '
        Me.TextBoxHSV_V.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TextBoxHSV_V.Location = New System.Drawing.Point(225, 135)
        Me.TextBoxHSV_V.Name = "TextBoxHSV_V"
        Me.TextBoxHSV_V.Size = New System.Drawing.Size(30, 19)
        Me.TextBoxHSV_V.TabIndex = 19
        Me.TextBoxHSV_V.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TextBoxHSV_S
        '
        Me.TextBoxHSV_S.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TextBoxHSV_S.Location = New System.Drawing.Point(225, 115)
        Me.TextBoxHSV_S.Name = "TextBoxHSV_S"
        Me.TextBoxHSV_S.Size = New System.Drawing.Size(30, 19)
        Me.TextBoxHSV_S.TabIndex = 18
        Me.TextBoxHSV_S.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TextBoxHSV_H
        '
        Me.TextBoxHSV_H.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TextBoxHSV_H.Location = New System.Drawing.Point(225, 95)
        Me.TextBoxHSV_H.Name = "TextBoxHSV_H"
        Me.TextBoxHSV_H.Size = New System.Drawing.Size(30, 19)
        Me.TextBoxHSV_H.TabIndex = 17
        Me.TextBoxHSV_H.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'cmdSelectColor
        '
        Me.cmdSelectColor.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmdSelectColor.Location = New System.Drawing.Point(8, 67)
        Me.cmdSelectColor.Name = "cmdSelectColor"
        Me.cmdSelectColor.Size = New System.Drawing.Size(56, 24)
        Me.cmdSelectColor.TabIndex = 20
        Me.cmdSelectColor.Text = "色選択"
        Me.cmdSelectColor.UseVisualStyleBackColor = True
        '
        'ChkTransparent
        '
        Me.ChkTransparent.AutoSize = True
        Me.ChkTransparent.Location = New System.Drawing.Point(12, 146)
        Me.ChkTransparent.Name = "ChkTransparent"
        Me.ChkTransparent.Size = New System.Drawing.Size(60, 16)
        Me.ChkTransparent.TabIndex = 21
        Me.ChkTransparent.Text = "透過色"
        Me.ChkTransparent.UseVisualStyleBackColor = True
        Me.ChkTransparent.Visible = False
        '
        'TrackBarRGB_A
        '
        Me.TrackBarRGB_A.AutoSize = False
        Me.TrackBarRGB_A.LargeChange = 16
        Me.TrackBarRGB_A.Location = New System.Drawing.Point(80, 65)
        Me.TrackBarRGB_A.Maximum = 255
        Me.TrackBarRGB_A.Name = "TrackBarRGB_A"
        Me.TrackBarRGB_A.Size = New System.Drawing.Size(145, 20)
        Me.TrackBarRGB_A.TabIndex = 25
        Me.TrackBarRGB_A.TickFrequency = 16
        Me.TrackBarRGB_A.Visible = False
        '
        'TextBoxRGB_A
        '
        Me.TextBoxRGB_A.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TextBoxRGB_A.Location = New System.Drawing.Point(225, 65)
        Me.TextBoxRGB_A.Name = "TextBoxRGB_A"
        Me.TextBoxRGB_A.Size = New System.Drawing.Size(30, 19)
        Me.TextBoxRGB_A.TabIndex = 26
        Me.TextBoxRGB_A.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.TextBoxRGB_A.Visible = False
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label8.Location = New System.Drawing.Point(70, 68)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(14, 12)
        Me.Label8.TabIndex = 27
        Me.Label8.Text = "A"
        Me.Label8.Visible = False
        '
        'pbTransparent
        '
        Me.pbTransparent.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.pbTransparent.BackgroundImage = CType(resources.GetObject("pbTransparent.BackgroundImage"), System.Drawing.Image)
        Me.pbTransparent.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pbTransparent.Location = New System.Drawing.Point(12, 101)
        Me.pbTransparent.Name = "pbTransparent"
        Me.pbTransparent.Size = New System.Drawing.Size(48, 48)
        Me.pbTransparent.TabIndex = 22
        Me.pbTransparent.TabStop = False
        '
        'pbSelected
        '
        Me.pbSelected.BackColor = System.Drawing.Color.Blue
        Me.pbSelected.Location = New System.Drawing.Point(8, 11)
        Me.pbSelected.Name = "pbSelected"
        Me.pbSelected.Size = New System.Drawing.Size(56, 56)
        Me.pbSelected.TabIndex = 24
        Me.pbSelected.TabStop = False
        '
        'pbCurrentColor
        '
        Me.pbCurrentColor.BackgroundImage = CType(resources.GetObject("pbCurrentColor.BackgroundImage"), System.Drawing.Image)
        Me.pbCurrentColor.Location = New System.Drawing.Point(12, 15)
        Me.pbCurrentColor.Name = "pbCurrentColor"
        Me.pbCurrentColor.Size = New System.Drawing.Size(48, 48)
        Me.pbCurrentColor.TabIndex = 0
        Me.pbCurrentColor.TabStop = False
        '
        'CurrentColorForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(265, 165)
        Me.ControlBox = False
        Me.Controls.Add(Me.pbTransparent)
        Me.Controls.Add(Me.pbCurrentColor)
        Me.Controls.Add(Me.pbSelected)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.TextBoxRGB_A)
        Me.Controls.Add(Me.TrackBarRGB_A)
        Me.Controls.Add(Me.cmdSelectColor)
        Me.Controls.Add(Me.TextBoxHSV_V)
        Me.Controls.Add(Me.TextBoxHSV_S)
        Me.Controls.Add(Me.TextBoxHSV_H)
        Me.Controls.Add(Me.TextBoxRGB_B)
        Me.Controls.Add(Me.TextBoxRGB_G)
        Me.Controls.Add(Me.TextBoxRGB_R)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.TrackBarHSV_V)
        Me.Controls.Add(Me.TrackBarHSV_S)
        Me.Controls.Add(Me.TrackBarHSV_H)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TrackBarRGB_B)
        Me.Controls.Add(Me.TrackBarRGB_G)
        Me.Controls.Add(Me.TrackBarRGB_R)
        Me.Controls.Add(Me.ChkTransparent)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CurrentColorForm"
        Me.ShowIcon = False
        Me.Text = "作業中の色"
        Me.TopMost = True
        CType(Me.TrackBarRGB_R, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TrackBarRGB_G, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TrackBarRGB_B, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TrackBarHSV_V, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TrackBarHSV_S, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TrackBarHSV_H, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TrackBarRGB_A, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbTransparent, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbSelected, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbCurrentColor, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TrackBarRGB_R As System.Windows.Forms.TrackBar
    Friend WithEvents TrackBarRGB_G As System.Windows.Forms.TrackBar
    Friend WithEvents TrackBarRGB_B As System.Windows.Forms.TrackBar
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TrackBarHSV_V As System.Windows.Forms.TrackBar
    Friend WithEvents TrackBarHSV_S As System.Windows.Forms.TrackBar
    Friend WithEvents TrackBarHSV_H As System.Windows.Forms.TrackBar
    Friend WithEvents TextBoxRGB_R As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxRGB_G As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxRGB_B As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxHSV_V As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxHSV_S As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxHSV_H As System.Windows.Forms.TextBox
    Friend WithEvents cmdSelectColor As System.Windows.Forms.Button
    Friend WithEvents ChkTransparent As System.Windows.Forms.CheckBox
    Friend WithEvents ColorDialog1 As System.Windows.Forms.ColorDialog
    Friend WithEvents pbTransparent As System.Windows.Forms.PictureBox
    Friend WithEvents pbSelected As System.Windows.Forms.PictureBox
    Friend WithEvents TrackBarRGB_A As System.Windows.Forms.TrackBar
    Friend WithEvents TextBoxRGB_A As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents pbCurrentColor As MiroTo.MyPicturebox
End Class
