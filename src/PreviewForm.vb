''' <summary>
''' Shows a bitmap inside a panel, centering it when it fits and pinning it top-left with scrolling
''' when it does not. SetNewImage disposes the previous image, stores a clone of the caller's
''' bitmap, sizes the picture box to it, then reuses the resize handler for placement and forces an
''' immediate repaint. Init clears the image and layout and may restore a position and size. The
''' Paint handler draws the image unscaled at the origin over a dark background.
''' </summary>
Public Class PreviewForm
    Friend bmpImg As Bitmap

    Friend Sub Init(ByVal savedBounds As Rectangle)
        MyPictureboxP1.Anchor = AnchorStyles.None
        Panel1.AutoScroll = False
        If MyPictureboxP1.Image IsNot Nothing Then
            MyPictureboxP1.Image.Dispose()
            MyPictureboxP1.Image = Nothing
        End If
        ' When either Left or Width is -1000 the default placement is kept; otherwise Manual start
        ' position is needed for the assigned Location to be honored.
        If savedBounds.Left <> -1000 AndAlso savedBounds.Width <> -1000 Then
            StartPosition = FormStartPosition.Manual
            Me.Location = New Point(savedBounds.Left, savedBounds.Top)
            Me.Size = New Point(savedBounds.Width, savedBounds.Height)
        End If
    End Sub

    Friend Sub SetNewImage(ByRef bmp As Bitmap)
        With Me
            If bmp Is Nothing Then
                If MyPictureboxP1.Image IsNot Nothing Then
                    MyPictureboxP1.Image.Dispose()
                    MyPictureboxP1.Image = Nothing
                End If
            Else
                If MyPictureboxP1.Image IsNot Nothing Then
                    MyPictureboxP1.Image.Dispose()
                End If
                MyPictureboxP1.Anchor = AnchorStyles.None
                .Panel1.AutoScroll = False
                ' The clone is a separate bitmap, so later disposal of the displayed image leaves
                ' the caller's bitmap alone.
                MyPictureboxP1.Image = bmp.Clone

                ' The resize handler compares these dimensions against the panel's client size.
                MyPictureboxP1.Width = MyPictureboxP1.Image.Width
                MyPictureboxP1.Height = MyPictureboxP1.Image.Height

                ' Called directly so placement is recomputed for the new image without a real
                ' resize.
                PreviewForm_Resize(MyPictureboxP1, New EventArgs)

                Call PreviewPaint()
            End If
        End With
    End Sub

    Private Sub PreviewPaint()

        MyPictureboxP1.Invalidate()
        MyPictureboxP1.Update()

    End Sub

    Private Sub MyPicturebox_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyPictureboxP1.Paint
        Try
            If MyPictureboxP1.Image IsNot Nothing Then
                ' SourceCopy makes Clear replace pixels outright; SourceOver then lets transparent
                ' image pixels show the background.
                e.Graphics.CompositingMode = Drawing2D.CompositingMode.SourceCopy
                e.Graphics.Clear(SystemColors.ControlDark)
                If MyPictureboxP1.Image IsNot Nothing Then
                    e.Graphics.CompositingMode = Drawing2D.CompositingMode.SourceOver
                    e.Graphics.DrawImage(MyPictureboxP1.Image, 0, 0)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("描画中にエラーが発生しました。" & vbCrLf & ex.Message, _
                            "アプリケーションエラー", _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub PreviewForm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Dim x As Integer
        Dim y As Integer

        ' Example: panel 500 wide with a 300-wide image gives x = 100; a 600-wide image gives x =
        ' 0.
        If Me.Panel1.ClientSize.Width <= MyPictureboxP1.Width Then
            x = 0
        Else
            x = ((Me.Panel1.ClientSize.Width - MyPictureboxP1.Width) / 2)
        End If
        If Me.Panel1.ClientSize.Height <= MyPictureboxP1.Height Then
            y = 0
        Else
            y = ((Me.Panel1.ClientSize.Height - MyPictureboxP1.Height) / 2)
        End If
        With Me
            ' An offset of 0 on either axis means scrolling is needed, so the box is anchored
            ' top-left and AutoScroll enabled.
            If x = 0 OrElse y = 0 Then
                MyPictureboxP1.Location = New Point(x, y)
                MyPictureboxP1.Anchor = AnchorStyles.Left Or AnchorStyles.Top
                Me.Panel1.AutoScroll = True
            Else
                MyPictureboxP1.Anchor = AnchorStyles.None
                .Panel1.AutoScroll = False
                MyPictureboxP1.Location = New Point(x, y)
            End If
            MyPictureboxP1.Invalidate()
            MyPictureboxP1.Update()
        End With
    End Sub

    Private Sub PreviewForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        If bmpImg IsNot Nothing Then
            bmpImg.Dispose()
            bmpImg = Nothing
        End If
    End Sub
End Class
