''' <summary>
''' On load, reparents both labels onto the picture box so they draw over it, then shows, repaints
''' and pumps messages so the splash appears at once.
''' </summary>
Public NotInheritable Class SplashScreenForm

    '　スプラッシュスクリーン表示用のフォーム

    Private Sub OnFormLoad(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Label1.Parent = Me.MyPictureboxP1
        Me.Label2.Parent = Me.MyPictureboxP1
        Me.Show()
        Me.MyPictureboxP1.Invalidate()
        Me.MyPictureboxP1.Update()
        System.Windows.Forms.Application.DoEvents()
    End Sub


End Class
