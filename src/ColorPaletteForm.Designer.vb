<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ColorPaletteForm
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.MyPalette1 = New MiroTo.ColorPaletteArray()
        Me.MyPicturebox1 = New MiroTo.MyPicturebox()
        CType(Me.MyPicturebox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MyPalette1
        '
        Me.MyPalette1.BackColor = System.Drawing.SystemColors.Control
        Me.MyPalette1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MyPalette1.Location = New System.Drawing.Point(0, 0)
        Me.MyPalette1.Name = "MyPalette1"
        Me.MyPalette1.Size = New System.Drawing.Size(255, 222)
        Me.MyPalette1.TabIndex = 2
        '
        'MyPicturebox1
        '
        Me.MyPicturebox1.BackColor = System.Drawing.Color.Transparent
        Me.MyPicturebox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MyPicturebox1.Location = New System.Drawing.Point(0, 0)
        Me.MyPicturebox1.Name = "MyPicturebox1"
        Me.MyPicturebox1.Size = New System.Drawing.Size(255, 179)
        Me.MyPicturebox1.TabIndex = 1
        Me.MyPicturebox1.TabStop = False
        Me.MyPicturebox1.Visible = False
        '
        'ColorPaletteForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(255, 222)
        Me.ControlBox = False
        Me.Controls.Add(Me.MyPalette1)
        Me.Controls.Add(Me.MyPicturebox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "ColorPaletteForm"
        Me.Text = "カラーパレット"
        Me.TopMost = True
        CType(Me.MyPicturebox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MyPicturebox1 As MyPicturebox
    Friend WithEvents MyPalette1 As ColorPaletteArray
End Class
