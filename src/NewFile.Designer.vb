<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NewFile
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
        Me.grpColor = New System.Windows.Forms.GroupBox()
        Me.rd2 = New System.Windows.Forms.RadioButton()
        Me.rd16 = New System.Windows.Forms.RadioButton()
        Me.rd256 = New System.Windows.Forms.RadioButton()
        Me.rdFull = New System.Windows.Forms.RadioButton()
        Me.rdFullAlpha = New System.Windows.Forms.RadioButton()
        Me.grpSize = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.rdCustom = New System.Windows.Forms.RadioButton()
        Me.rdSize96 = New System.Windows.Forms.RadioButton()
        Me.rdSize128 = New System.Windows.Forms.RadioButton()
        Me.rdSize256 = New System.Windows.Forms.RadioButton()
        Me.rdSize48 = New System.Windows.Forms.RadioButton()
        Me.rdSize24 = New System.Windows.Forms.RadioButton()
        Me.rdSize32 = New System.Windows.Forms.RadioButton()
        Me.rdSize16 = New System.Windows.Forms.RadioButton()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.grpColor.SuspendLayout()
        Me.grpSize.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpColor
        '
        Me.grpColor.Controls.Add(Me.rd2)
        Me.grpColor.Controls.Add(Me.rd16)
        Me.grpColor.Controls.Add(Me.rd256)
        Me.grpColor.Controls.Add(Me.rdFull)
        Me.grpColor.Controls.Add(Me.rdFullAlpha)
        Me.grpColor.Location = New System.Drawing.Point(12, 12)
        Me.grpColor.Name = "grpColor"
        Me.grpColor.Size = New System.Drawing.Size(376, 67)
        Me.grpColor.TabIndex = 0
        Me.grpColor.TabStop = False
        Me.grpColor.Text = "色数"
        '
        'rd2
        '
        Me.rd2.AutoSize = True
        Me.rd2.Location = New System.Drawing.Point(14, 18)
        Me.rd2.Name = "rd2"
        Me.rd2.Size = New System.Drawing.Size(41, 16)
        Me.rd2.TabIndex = 4
        Me.rd2.Text = "2色"
        Me.rd2.UseVisualStyleBackColor = True
        '
        'rd16
        '
        Me.rd16.AutoSize = True
        Me.rd16.Location = New System.Drawing.Point(103, 18)
        Me.rd16.Name = "rd16"
        Me.rd16.Size = New System.Drawing.Size(47, 16)
        Me.rd16.TabIndex = 3
        Me.rd16.Text = "16色"
        Me.rd16.UseVisualStyleBackColor = True
        '
        'rd256
        '
        Me.rd256.AutoSize = True
        Me.rd256.Checked = True
        Me.rd256.Location = New System.Drawing.Point(192, 18)
        Me.rd256.Name = "rd256"
        Me.rd256.Size = New System.Drawing.Size(53, 16)
        Me.rd256.TabIndex = 2
        Me.rd256.TabStop = True
        Me.rd256.Text = "256色"
        Me.rd256.UseVisualStyleBackColor = True
        '
        'rdFull
        '
        Me.rdFull.AutoSize = True
        Me.rdFull.Location = New System.Drawing.Point(14, 40)
        Me.rdFull.Name = "rdFull"
        Me.rdFull.Size = New System.Drawing.Size(93, 16)
        Me.rdFull.TabIndex = 1
        Me.rdFull.Text = "24bitフルカラー"
        Me.rdFull.UseVisualStyleBackColor = True
        '
        'rdFullAlpha
        '
        Me.rdFullAlpha.AutoSize = True
        Me.rdFullAlpha.Location = New System.Drawing.Point(131, 40)
        Me.rdFullAlpha.Name = "rdFullAlpha"
        Me.rdFullAlpha.Size = New System.Drawing.Size(137, 16)
        Me.rdFullAlpha.TabIndex = 0
        Me.rdFullAlpha.Text = "32bitフルカラー(半透明)"
        Me.rdFullAlpha.UseVisualStyleBackColor = True
        '
        'grpSize
        '
        Me.grpSize.Controls.Add(Me.Label2)
        Me.grpSize.Controls.Add(Me.Label1)
        Me.grpSize.Controls.Add(Me.TextBox2)
        Me.grpSize.Controls.Add(Me.TextBox1)
        Me.grpSize.Controls.Add(Me.rdCustom)
        Me.grpSize.Controls.Add(Me.rdSize96)
        Me.grpSize.Controls.Add(Me.rdSize128)
        Me.grpSize.Controls.Add(Me.rdSize256)
        Me.grpSize.Controls.Add(Me.rdSize48)
        Me.grpSize.Controls.Add(Me.rdSize24)
        Me.grpSize.Controls.Add(Me.rdSize32)
        Me.grpSize.Controls.Add(Me.rdSize16)
        Me.grpSize.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.grpSize.Location = New System.Drawing.Point(13, 85)
        Me.grpSize.Name = "grpSize"
        Me.grpSize.Size = New System.Drawing.Size(375, 102)
        Me.grpSize.TabIndex = 1
        Me.grpSize.TabStop = False
        Me.grpSize.Text = "サイズ"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label2.Location = New System.Drawing.Point(169, 67)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(31, 12)
        Me.Label2.TabIndex = 11
        Me.Label2.Text = "高さ："
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label1.Location = New System.Drawing.Point(88, 69)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(23, 12)
        Me.Label1.TabIndex = 10
        Me.Label1.Text = "幅："
        '
        'TextBox2
        '
        Me.TextBox2.Enabled = False
        Me.TextBox2.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TextBox2.Location = New System.Drawing.Point(205, 66)
        Me.TextBox2.MaxLength = 3
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(40, 19)
        Me.TextBox2.TabIndex = 9
        Me.TextBox2.Text = "32"
        '
        'TextBox1
        '
        Me.TextBox1.Enabled = False
        Me.TextBox1.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TextBox1.Location = New System.Drawing.Point(117, 66)
        Me.TextBox1.MaxLength = 3
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(40, 19)
        Me.TextBox1.TabIndex = 8
        Me.TextBox1.Text = "32"
        '
        'rdCustom
        '
        Me.rdCustom.AutoSize = True
        Me.rdCustom.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.rdCustom.Location = New System.Drawing.Point(13, 67)
        Me.rdCustom.Name = "rdCustom"
        Me.rdCustom.Size = New System.Drawing.Size(59, 16)
        Me.rdCustom.TabIndex = 7
        Me.rdCustom.Text = "カスタム"
        Me.rdCustom.UseVisualStyleBackColor = True
        '
        'rdSize96
        '
        Me.rdSize96.AutoSize = True
        Me.rdSize96.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.rdSize96.Location = New System.Drawing.Point(13, 45)
        Me.rdSize96.Name = "rdSize96"
        Me.rdSize96.Size = New System.Drawing.Size(59, 16)
        Me.rdSize96.TabIndex = 6
        Me.rdSize96.Text = "96×96"
        Me.rdSize96.UseVisualStyleBackColor = True
        '
        'rdSize128
        '
        Me.rdSize128.AutoSize = True
        Me.rdSize128.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.rdSize128.Location = New System.Drawing.Point(102, 45)
        Me.rdSize128.Name = "rdSize128"
        Me.rdSize128.Size = New System.Drawing.Size(71, 16)
        Me.rdSize128.TabIndex = 5
        Me.rdSize128.Text = "128×128"
        Me.rdSize128.UseVisualStyleBackColor = True
        '
        'rdSize256
        '
        Me.rdSize256.AutoSize = True
        Me.rdSize256.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.rdSize256.Location = New System.Drawing.Point(191, 44)
        Me.rdSize256.Name = "rdSize256"
        Me.rdSize256.Size = New System.Drawing.Size(71, 16)
        Me.rdSize256.TabIndex = 4
        Me.rdSize256.Text = "256×256"
        Me.rdSize256.UseVisualStyleBackColor = True
        '
        'rdSize48
        '
        Me.rdSize48.AutoSize = True
        Me.rdSize48.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.rdSize48.Location = New System.Drawing.Point(280, 23)
        Me.rdSize48.Name = "rdSize48"
        Me.rdSize48.Size = New System.Drawing.Size(59, 16)
        Me.rdSize48.TabIndex = 3
        Me.rdSize48.Text = "48×48"
        Me.rdSize48.UseVisualStyleBackColor = True
        '
        'rdSize24
        '
        Me.rdSize24.AutoSize = True
        Me.rdSize24.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.rdSize24.Location = New System.Drawing.Point(102, 23)
        Me.rdSize24.Name = "rdSize24"
        Me.rdSize24.Size = New System.Drawing.Size(59, 16)
        Me.rdSize24.TabIndex = 1
        Me.rdSize24.Text = "24×24"
        Me.rdSize24.UseVisualStyleBackColor = True
        '
        'rdSize32
        '
        Me.rdSize32.AutoSize = True
        Me.rdSize32.Checked = True
        Me.rdSize32.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.rdSize32.Location = New System.Drawing.Point(191, 23)
        Me.rdSize32.Name = "rdSize32"
        Me.rdSize32.Size = New System.Drawing.Size(59, 16)
        Me.rdSize32.TabIndex = 2
        Me.rdSize32.TabStop = True
        Me.rdSize32.Text = "32×32"
        Me.rdSize32.UseVisualStyleBackColor = True
        '
        'rdSize16
        '
        Me.rdSize16.AutoSize = True
        Me.rdSize16.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.rdSize16.Location = New System.Drawing.Point(13, 23)
        Me.rdSize16.Name = "rdSize16"
        Me.rdSize16.Size = New System.Drawing.Size(59, 16)
        Me.rdSize16.TabIndex = 0
        Me.rdSize16.Text = "16×16"
        Me.rdSize16.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(197, 193)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(92, 23)
        Me.btnOK.TabIndex = 2
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(295, 193)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(93, 23)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "キャンセル"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'NewFile
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(400, 224)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.grpSize)
        Me.Controls.Add(Me.grpColor)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "NewFile"
        Me.Text = "新規作成"
        Me.grpColor.ResumeLayout(False)
        Me.grpColor.PerformLayout()
        Me.grpSize.ResumeLayout(False)
        Me.grpSize.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents grpColor As System.Windows.Forms.GroupBox
    Friend WithEvents grpSize As System.Windows.Forms.GroupBox
    Friend WithEvents rd2 As System.Windows.Forms.RadioButton
    Friend WithEvents rd16 As System.Windows.Forms.RadioButton
    Friend WithEvents rd256 As System.Windows.Forms.RadioButton
    Friend WithEvents rdFull As System.Windows.Forms.RadioButton
    Friend WithEvents rdFullAlpha As System.Windows.Forms.RadioButton
    Friend WithEvents rdSize32 As System.Windows.Forms.RadioButton
    Friend WithEvents rdSize16 As System.Windows.Forms.RadioButton
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents rdSize48 As System.Windows.Forms.RadioButton
    Friend WithEvents rdSize24 As System.Windows.Forms.RadioButton
    Friend WithEvents rdSize256 As System.Windows.Forms.RadioButton
    Friend WithEvents rdSize96 As System.Windows.Forms.RadioButton
    Friend WithEvents rdSize128 As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents rdCustom As System.Windows.Forms.RadioButton
    Friend WithEvents Label2 As System.Windows.Forms.Label
End Class
