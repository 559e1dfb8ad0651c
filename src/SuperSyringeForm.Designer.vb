<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SuperSyringeForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SuperSyringeForm))
        Me.MyPicturebox7 = New MiroTo.MyPicturebox()
        Me.MyPicturebox6 = New MiroTo.MyPicturebox()
        Me.MyPicturebox5 = New MiroTo.MyPicturebox()
        Me.MyPicturebox4 = New MiroTo.MyPicturebox()
        Me.MyPicturebox3 = New MiroTo.MyPicturebox()
        Me.MyPicturebox2 = New MiroTo.MyPicturebox()
        Me.MyPicturebox1 = New MiroTo.MyPicturebox()
        Me.SelectedPic = New MiroTo.MyPicturebox()
        CType(Me.MyPicturebox7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MyPicturebox6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MyPicturebox5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MyPicturebox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MyPicturebox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MyPicturebox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MyPicturebox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SelectedPic, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MyPicturebox7
        '
        Me.MyPicturebox7.BackgroundImage = CType(resources.GetObject("MyPicturebox7.BackgroundImage"), System.Drawing.Image)
        Me.MyPicturebox7.Location = New System.Drawing.Point(222, 6)
        Me.MyPicturebox7.Name = "MyPicturebox7"
        Me.MyPicturebox7.Size = New System.Drawing.Size(28, 28)
        Me.MyPicturebox7.TabIndex = 6
        Me.MyPicturebox7.TabStop = False
        '
        'MyPicturebox6
        '
        Me.MyPicturebox6.BackgroundImage = CType(resources.GetObject("MyPicturebox6.BackgroundImage"), System.Drawing.Image)
        Me.MyPicturebox6.Location = New System.Drawing.Point(186, 6)
        Me.MyPicturebox6.Name = "MyPicturebox6"
        Me.MyPicturebox6.Size = New System.Drawing.Size(28, 28)
        Me.MyPicturebox6.TabIndex = 5
        Me.MyPicturebox6.TabStop = False
        '
        'MyPicturebox5
        '
        Me.MyPicturebox5.BackgroundImage = CType(resources.GetObject("MyPicturebox5.BackgroundImage"), System.Drawing.Image)
        Me.MyPicturebox5.Location = New System.Drawing.Point(150, 6)
        Me.MyPicturebox5.Name = "MyPicturebox5"
        Me.MyPicturebox5.Size = New System.Drawing.Size(28, 28)
        Me.MyPicturebox5.TabIndex = 4
        Me.MyPicturebox5.TabStop = False
        '
        'MyPicturebox4
        '
        Me.MyPicturebox4.BackgroundImage = CType(resources.GetObject("MyPicturebox4.BackgroundImage"), System.Drawing.Image)
        Me.MyPicturebox4.Location = New System.Drawing.Point(114, 6)
        Me.MyPicturebox4.Name = "MyPicturebox4"
        Me.MyPicturebox4.Size = New System.Drawing.Size(28, 28)
        Me.MyPicturebox4.TabIndex = 3
        Me.MyPicturebox4.TabStop = False
        '
        'MyPicturebox3
        '
        Me.MyPicturebox3.BackgroundImage = CType(resources.GetObject("MyPicturebox3.BackgroundImage"), System.Drawing.Image)
        Me.MyPicturebox3.Location = New System.Drawing.Point(78, 6)
        Me.MyPicturebox3.Name = "MyPicturebox3"
        Me.MyPicturebox3.Size = New System.Drawing.Size(28, 28)
        Me.MyPicturebox3.TabIndex = 2
        Me.MyPicturebox3.TabStop = False
        '
        'MyPicturebox2
        '
        Me.MyPicturebox2.BackgroundImage = CType(resources.GetObject("MyPicturebox2.BackgroundImage"), System.Drawing.Image)
        Me.MyPicturebox2.Location = New System.Drawing.Point(42, 6)
        Me.MyPicturebox2.Name = "MyPicturebox2"
        Me.MyPicturebox2.Size = New System.Drawing.Size(28, 28)
        Me.MyPicturebox2.TabIndex = 1
        Me.MyPicturebox2.TabStop = False
        '
        'MyPicturebox1
        '
        Me.MyPicturebox1.BackgroundImage = CType(resources.GetObject("MyPicturebox1.BackgroundImage"), System.Drawing.Image)
        Me.MyPicturebox1.Location = New System.Drawing.Point(6, 6)
        Me.MyPicturebox1.Name = "MyPicturebox1"
        Me.MyPicturebox1.Size = New System.Drawing.Size(28, 28)
        Me.MyPicturebox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.MyPicturebox1.TabIndex = 0
        Me.MyPicturebox1.TabStop = False
        '
        'SelectedPic
        '
        Me.SelectedPic.BackColor = System.Drawing.Color.Blue
        Me.SelectedPic.Location = New System.Drawing.Point(2, 2)
        Me.SelectedPic.Name = "SelectedPic"
        Me.SelectedPic.Size = New System.Drawing.Size(36, 36)
        Me.SelectedPic.TabIndex = 7
        Me.SelectedPic.TabStop = False
        '
        'SuperSyringeForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(265, 40)
        Me.ControlBox = False
        Me.Controls.Add(Me.MyPicturebox7)
        Me.Controls.Add(Me.MyPicturebox6)
        Me.Controls.Add(Me.MyPicturebox5)
        Me.Controls.Add(Me.MyPicturebox4)
        Me.Controls.Add(Me.MyPicturebox3)
        Me.Controls.Add(Me.MyPicturebox2)
        Me.Controls.Add(Me.MyPicturebox1)
        Me.Controls.Add(Me.SelectedPic)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "SuperSyringeForm"
        Me.Text = "スーパースポイト"
        CType(Me.MyPicturebox7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MyPicturebox6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MyPicturebox5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MyPicturebox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MyPicturebox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MyPicturebox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MyPicturebox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SelectedPic, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MyPicturebox1 As MiroTo.MyPicturebox
    Friend WithEvents MyPicturebox2 As MiroTo.MyPicturebox
    Friend WithEvents MyPicturebox3 As MiroTo.MyPicturebox
    Friend WithEvents MyPicturebox4 As MiroTo.MyPicturebox
    Friend WithEvents MyPicturebox5 As MiroTo.MyPicturebox
    Friend WithEvents MyPicturebox6 As MiroTo.MyPicturebox
    Friend WithEvents MyPicturebox7 As MiroTo.MyPicturebox
    Friend WithEvents SelectedPic As MiroTo.MyPicturebox
End Class
