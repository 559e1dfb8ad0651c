''' <summary>
''' Lets the user choose a .plt palette file through OpenFileDialog1 and shows the chosen path in
''' TextBox1, which the FileName property reads and writes. The Changed flag records whether the
''' last click produced an accepted file. Button_Click is raised after every click, whatever the
''' outcome, so a listener can read Changed and FileName at that point.
''' </summary>
Public Class FilenameSetup
    Private changed_ As Boolean

    Public Property Changed() As Boolean
        Get
            Changed = changed_
        End Get
        Set(ByVal value As Boolean)
            changed_ = value
        End Set
    End Property

    Property FileName() As String
        Get
            Return TextBox1.Text
        End Get
        Set(ByVal value As String)
            TextBox1.Text = value
        End Set
    End Property

    Friend Event Button_Click(ByVal sender As Object, ByVal e As System.EventArgs)

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        Try
            Dim selectedPath As String
            Dim extension As String

            'ファイルフィルタの設定
            OpenFileDialog1.Filter = "パレットファイル(*.plt)|*.plt"

            ' Reset before the dialog opens, so a cancelled dialog, a rejected extension or an
            ' error all leave Changed False.
            Changed = False

            If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
                selectedPath = OpenFileDialog1.FileName
                ' Mid is 1-based, so this takes the last three characters; for "a.plt" (length 5)
                ' it starts at 3 and yields "plt".
                extension = Mid(selectedPath, Len(selectedPath) - 2, 3)
                If UCase(extension) <> "PLT" Then
                    MessageBox.Show("*.pltファイルを指定して下さい。", "インフォメーション", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Try
                End If

                Dim fi As IO.FileInfo
                '存在をチェック
                fi = My.Computer.FileSystem.GetFileInfo(selectedPath)
                If fi IsNot Nothing Then
                    TextBox1.Text = selectedPath
                    Changed = True
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("iniファイル読み込み中に以下のエラーが発生しました。" & vbCrLf & ex.Message, "アプリケーションエラー", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly, False)
        Finally
            ' Raised in Finally, so listeners are notified even on cancel or error and should
            ' check Changed before using FileName.
            RaiseEvent Button_Click(sender, e)
        End Try
    End Sub
End Class
