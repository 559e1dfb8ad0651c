<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MyListItem
    Inherits System.Windows.Forms.UserControl

    'UserControl はコンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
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
        Me.MyListPictureBox1 = New MyListPictureBox()
        Me.MyListSelecter1 = New MyListSelecter()
        Me.Label1 = New System.Windows.Forms.Label()
        CType(Me.MyListPictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MyListSelecter1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MyListPictureBox1
        '
        Me.MyListPictureBox1.BackColor = System.Drawing.Color.Transparent
        Me.MyListPictureBox1.Location = New System.Drawing.Point(26, 8)
        Me.MyListPictureBox1.Name = "MyListPictureBox1"
        Me.MyListPictureBox1.Size = New System.Drawing.Size(48, 48)
        Me.MyListPictureBox1.TabIndex = 4
        Me.MyListPictureBox1.TabStop = False
        '
        'MyListSelecter1
        '
        Me.MyListSelecter1.BackColor = System.Drawing.Color.White
        Me.MyListSelecter1.FrameColor = System.Drawing.Color.Blue
        Me.MyListSelecter1.Location = New System.Drawing.Point(0, 0)
        Me.MyListSelecter1.Name = "MyListSelecter1"
        Me.MyListSelecter1.Selected = False
        Me.MyListSelecter1.Size = New System.Drawing.Size(98, 98)
        Me.MyListSelecter1.TabIndex = 3
        Me.MyListSelecter1.TabStop = False
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(0, 63)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(98, 25)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "256×256" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Full Color＋Alpha"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'MyListItem
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.MyListPictureBox1)
        Me.Controls.Add(Me.MyListSelecter1)
        Me.Name = "MyListItem"
        Me.Size = New System.Drawing.Size(98, 98)
        CType(Me.MyListPictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MyListSelecter1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MyListSelecter1 As MyListSelecter
    Friend WithEvents MyListPictureBox1 As MyListPictureBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
