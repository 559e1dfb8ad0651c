Imports System.Drawing.Imaging

Partial Friend Class IconForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Starts the tool whose button is checked in the main window (CmdPaintTool is reset to 1
    ''' after each stroke, so it cannot tell). A click while the text panel is shown commits the
    ''' text and does nothing else.
    ''' </summary>
    Private Sub MyPanel1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyPanel1.MouseDown

        If boMouseEnabled = False OrElse e.Button <> MouseButtons.Left Then Exit Sub

        Dim curIcon As MyIcon = CType(Icons.Item(strCurrentIcon), MyIcon)
        Dim xPos As Integer = (e.X + HScrollBar1.Value) \ Zoom
        Dim yPos As Integer = (e.Y + VScrollBar1.Value) \ Zoom

        If xPos < 0 OrElse xPos > curIcon.BIWidth - 1 OrElse yPos < 0 OrElse yPos > curIcon.BIHeight / 2 - 1 Then Exit Sub

        If MyPanel2.Visible Then
            TextSet()
            Exit Sub
        End If

        ' Data rows are stored bottom-up.
        Dim intLocation As Integer = ((curIcon.BIHeight / 2 - 1) - yPos) * curIcon.BIWidth + xPos

        boMouseDown = True
        boMouseUP = False
        PreviousDrawPoint = New Point(xPos, yPos)

        With MainForm
            If .ToolStripButton_Dot.Checked Then
                If frmCurrentColorForm.ChkTransparent.Checked Then
                    .CmdPaintTool = 3
                Else
                    .CmdPaintTool = 2
                End If
                PenDraw(xPos, yPos)

            ElseIf .ToolStripButton_Fill.Checked Then
                .CmdPaintTool = 6
                If frmCurrentColorForm.ChkTransparent.Checked Then
                    FillColor(xPos, yPos, curIcon.getIconColor(intLocation), 2)
                Else
                    FillColor(xPos, yPos, curIcon.getIconColor(intLocation), curIcon.getMaskData(intLocation))
                End If
                MyPanel1.Invalidate()
                MyPanel1.Update()

            ElseIf .ToolStripButton_Syringe.Checked Then
                .CmdPaintTool = 4
                Syringe(intLocation)

            ElseIf .ToolStripButton_SuperSyringe.Checked Then
                .CmdPaintTool = 5
                SuperSyringe(intLocation)

            ElseIf .ToolStripButton_Text.Checked Then
                .CmdPaintTool = 15
                ' MyPanel2_Paint places the panel at ptStartPoint2 only while boMouseDown is False.
                boMouseDown = False
                .frmFont.Init(CurrentColor)
                If .frmFont.ShowDialog() <> DialogResult.OK Then Exit Sub

                ' The text as a path filled without smoothing (not every GDI+ keeps the text
                ' rendering hint), so each pixel is either the colour or (0,0,0,0), as the region and
                ' clip of bmpFontMaster and the colour swap of bmpFont expect.
                Dim gText As Graphics = Graphics.FromImage(bmpBuffer)
                gpathFont = New Drawing2D.GraphicsPath
                gpathFont.AddString(.frmFont.propText, .frmFont.propFont.FontFamily, .frmFont.propFontStyle, .frmFont.propFont.SizeInPoints * gText.DpiY / 72, Point.Empty, StringFormat.GenericDefault)
                gText.Dispose()
                Dim rctText As Rectangle = Rectangle.Ceiling(gpathFont.GetBounds())
                If bmpFont IsNot Nothing Then bmpFont.Dispose()
                If bmpFontMaster IsNot Nothing Then bmpFontMaster.Dispose()
                bmpFont = New Bitmap(rctText.Right, rctText.Bottom, PixelFormat.Format32bppArgb)
                bmpFontMaster = New Bitmap(rctText.Right, rctText.Bottom, PixelFormat.Format32bppArgb)
                For Each bmpText As Bitmap In New Bitmap() {bmpFont, bmpFontMaster}
                    gText = Graphics.FromImage(bmpText)
                    Dim brText As New SolidBrush(If(bmpText Is bmpFont, CurrentColor, Color.Black))
                    gText.SmoothingMode = Drawing2D.SmoothingMode.None
                    gText.FillPath(brText, gpathFont)
                    brText.Dispose()
                    gText.Dispose()
                Next
                szbmpFontSize2 = bmpFont.Size
                ptStartPoint2 = New Point(xPos, yPos)
                boUsingFont = True
                MyPanel2.Visible = True
                MyPanel2.CallPaint()
                ' TextSet turns these back on.
                cmbFormat.Enabled = False
                MainForm.FileAccessEnabled(False)

            Else
                ' Line 8, square 11, filled square 12, circle 13, filled circle 14.
                If .ToolStripButton_Line.Checked Then
                    .CmdPaintTool = 8
                ElseIf .ToolStripButton_Square.Checked Then
                    .CmdPaintTool = 11
                ElseIf .ToolStripButton_SquareFill.Checked Then
                    .CmdPaintTool = 12
                ElseIf .ToolStripButton_Circle.Checked Then
                    .CmdPaintTool = 13
                ElseIf .ToolStripButton_CircleFill.Checked Then
                    .CmdPaintTool = 14
                End If
                ptFirstPoint = New Point(xPos, yPos)
                ptSecondPoint = ptFirstPoint
                SetLineClip()
                MyPanel1.Invalidate()
                MyPanel1.Update()
            End If
        End With

    End Sub

    ''' <summary>
    ''' Shows the pixel under the pointer. While the button is down, the pen goes on (a jump of more
    ''' than one pixel is joined by a line, tools 9/10, which MouseUp commits) and the shapes move
    ''' their second point, kept inside the icon.
    ''' </summary>
    Private Sub MyPanel1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyPanel1.MouseMove

        If boMouseEnabled = False Then Exit Sub

        Dim curIcon As MyIcon = CType(Icons.Item(strCurrentIcon), MyIcon)
        Dim xPos As Integer = (e.X + HScrollBar1.Value) \ Zoom
        Dim yPos As Integer = (e.Y + VScrollBar1.Value) \ Zoom
        Dim boInside As Boolean = xPos >= 0 AndAlso xPos <= curIcon.BIWidth - 1 AndAlso yPos >= 0 AndAlso yPos <= curIcon.BIHeight / 2 - 1

        If boInside Then
            lblCoordinates.Text = "X:" & xPos & " Y:" & yPos
        Else
            lblCoordinates.Text = "         "
        End If

        If boMouseDown = False Then Exit Sub

        Select Case MainForm.CmdPaintTool
            Case 2, 3
                If boInside = False OrElse (xPos = PreviousDrawPoint.X AndAlso yPos = PreviousDrawPoint.Y) Then Exit Sub
                If Math.Abs(xPos - PreviousDrawPoint.X) > 1 OrElse Math.Abs(yPos - PreviousDrawPoint.Y) > 1 Then
                    ptFirstPoint = PreviousDrawPoint
                    ptSecondPoint = New Point(xPos, yPos)
                    SetLineClip()
                    rctClipRect = New Rectangle(rctLineClip.X * Zoom - HScrollBar1.Value, rctLineClip.Y * Zoom - VScrollBar1.Value, (rctLineClip.Width + 1) * Zoom, (rctLineClip.Height + 1) * Zoom)
                    If MainForm.CmdPaintTool = 2 Then
                        MainForm.CmdPaintTool = 9
                    Else
                        MainForm.CmdPaintTool = 10
                    End If
                    MyPanel1.CallPaint(rctClipRect)
                    MyPanel1.CallMouseUp(e.X, e.Y)
                Else
                    PenDraw(xPos, yPos)
                End If
                PreviousDrawPoint = New Point(xPos, yPos)

            Case 8, 11, 12, 13, 14
                xPos = Math.Max(0, Math.Min(curIcon.BIWidth - 1, xPos))
                yPos = Math.Max(0, Math.Min(curIcon.BIHeight / 2 - 1, yPos))
                If xPos = ptSecondPoint.X AndAlso yPos = ptSecondPoint.Y Then Exit Sub
                ptSecondPoint = New Point(xPos, yPos)
                SetLineClip()
                MyPanel1.Invalidate()
                MyPanel1.Update()
        End Select

    End Sub

    ''' <summary>
    ''' Starts dragging the text panel: the grab point in icon pixels and its offset from the
    ''' panel's corner, which MyPanel2_MouseMove keeps.
    ''' </summary>
    Private Sub MyPanel2_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyPanel2.MouseDown

        If boMouseEnabled = False Then Exit Sub

        ptLastPoint2 = New Point((e.X + MyPanel2.Left + HScrollBar1.Value) \ Zoom, (e.Y + MyPanel2.Top + VScrollBar1.Value) \ Zoom)
        ptLastPointAdj2 = ptLastPoint2 - CType(ptStartPoint2, Drawing.Size)
        boMouseDown2 = True

    End Sub

    Private Sub IconForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        ' The form's own bitmaps; the icons' bitmaps stay, the main window's strip shows them.
        For Each bmp As Bitmap In New Bitmap() {bmpBuffer, bmpLine, bmpSquare, bmpFont, bmpFontMaster}
            If bmp IsNot Nothing Then bmp.Dispose()
        Next
        ' With no other icon window left, the main window is cleared.
        If MainForm.MdiChildren.All(Function(f) f Is Me) Then MainForm.ClearAll()

    End Sub

    ''' <summary>
    ''' Pen or eraser stamp at an icon pixel: the data here, the screen through MyPanel1_Paint
    ''' (tools 2/3), which stamps rctPenCells into bmpBuffer and shows it at rctPenScreen.
    ''' </summary>
    Private Sub PenDraw(ByVal xPos As Integer, ByVal yPos As Integer)

        Dim penSize As Integer = MainForm.MyListItem21.SelectedIndex + 1

        setCurrentColor(xPos, yPos, penSize, enmDrawShapeMode.Pen)
        rctPenCells = New Rectangle(xPos - penSize \ 2, yPos - penSize \ 2, penSize, penSize)
        rctClipRect = New Rectangle(rctPenCells.X * Zoom, rctPenCells.Y * Zoom, penSize * Zoom, penSize * Zoom)
        rctPenScreen = New Rectangle(rctClipRect.X - HScrollBar1.Value, rctClipRect.Y - VScrollBar1.Value, rctClipRect.Width, rctClipRect.Height)
        MyPanel1.CallPaint(rctPenScreen)

    End Sub

    ''' <summary>
    ''' Under Mono a form's Refresh does not reach the canvas inside Panel1, so the canvas is
    ''' repainted too (grid switch, Undo, Redo).
    ''' </summary>
    Public Overrides Sub Refresh()
        MyBase.Refresh()
        MyPanel1.Refresh()
    End Sub

    ''' <summary>
    ''' rctLineClip spans the two points; its Width and Height are the differences, Paint and
    ''' MouseUp add 1.
    ''' </summary>
    Private Sub SetLineClip()
        rctLineClip = New Rectangle(Math.Min(ptFirstPoint.X, ptSecondPoint.X), Math.Min(ptFirstPoint.Y, ptSecondPoint.Y), Math.Abs(ptSecondPoint.X - ptFirstPoint.X), Math.Abs(ptSecondPoint.Y - ptFirstPoint.Y))
    End Sub

End Class
