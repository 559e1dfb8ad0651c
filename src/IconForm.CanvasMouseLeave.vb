Partial Class IconForm
    Inherits System.Windows.Forms.Form

    'in MyPanel1 events

    Private Sub MyPanel1_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyPanel1.MouseLeave

        ' Setting both coordinates to -1 means there is no previous draw point.
        PreviousDrawPoint.X = -1
        PreviousDrawPoint.Y = -1


        ' Resets the main window's painting tool to its default.
        MainForm.CmdPaintTool = Module1.BaseEnum.PaintTool.PaintTool

        lblCoordinates.Text = "         "
    End Sub
End Class
