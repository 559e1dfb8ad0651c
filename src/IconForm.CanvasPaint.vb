' Paints the zoomed icon canvas on MyPanel1, choosing what to draw from MainForm.CmdPaintTool.
' Tools 2 and 3 write straight into bmpBuffer and redraw only the pen's cells. Tools 8 to 14 build
' a preview from ptFirstPoint, ptSecondPoint and rctLineClip on a copy of bmpBuffer (bmpLine, a
' clone, or pz), so bmpBuffer itself is not changed. Tool 0 rebuilds bmpBuffer from the current
' icon's colour and mask data, and any other tool just redraws it. Each path draws MainForm's
' hatch bitmap for the current Zoom, blends the image over it, and adds the grid bitmap when
' DisplayGrid is on and Zoom is at least 4. All paths share bmpBuffer, Zoom, both scroll bar
' values, the pen size list on MainForm, CurrentColor and the transparency check box.
Partial Friend Class IconForm
    Inherits System.Windows.Forms.Form

#Region "描画処理"

    ''' <summary>
    ''' Handles every repaint of the canvas panel. Screen pixels map to icon pixels as (scroll value
    ''' + clip position) \ Zoom. Any exception in a branch is caught at the end and shown in a
    ''' message box, so a failed paint does not end the application.
    ''' </summary>
    Private Sub MyPanel1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyPanel1.Paint
        Try
            Dim intPallRate As Integer
            Select Case MainForm.CmdPaintTool
                Case 2, 3 '鉛筆, 消しゴム
                    ' The pen size list is zero-based, so index 0 gives a 1-pixel pen. penAdjust
                    ' is half the size rounded down: size 3 gives 1, and size 4 gives 2.
                    Dim penSize As Integer = MainForm.MyListItem21.SelectedIndex + 1
                    Dim penAdjust As Integer = penSize \ 2
                    Dim PaintGr As Graphics = Graphics.FromImage(bmpBuffer)
                    ' SourceCopy makes the brush replace the target pixels. Under SourceOver, the
                    ' eraser's alpha-0 brush would blend to nothing and leave the pixel unchanged.
                    PaintGr.CompositingMode = Drawing2D.CompositingMode.SourceCopy
                    PaintGr.CompositingQuality = Drawing2D.CompositingQuality.HighSpeed
                    PaintGr.PixelOffsetMode = Drawing2D.PixelOffsetMode.Half
                    PaintGr.SmoothingMode = Drawing2D.SmoothingMode.HighSpeed
                    ' Nearest-neighbour sampling with a half-pixel offset keeps each icon pixel a
                    ' hard-edged square instead of a blurred blend.
                    PaintGr.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
                    Dim PaintBrush As SolidBrush
                    ' Tool 2 paints in CurrentColor. Tool 3 paints fully transparent black, which
                    ' erases the pixel because of SourceCopy.
                    If MainForm.CmdPaintTool = 2 Then
                        PaintBrush = New SolidBrush(CurrentColor)
                    Else
                        PaintBrush = New SolidBrush(Color.FromArgb(0, 0, 0, 0))
                    End If
                    ' rctPenCells is in bitmap cell coordinates. Adding penAdjust moves the
                    ' position inward from its corner, so X 10 with pen size 3 is passed as 11.
                    DrawShape(PaintGr, PaintBrush, rctPenCells.X + penAdjust, rctPenCells.Y + penAdjust, penSize, Module1.enmDrawShapeMode.Pen)
                    ' The buffer's Graphics is released before bmpBuffer is read back for the
                    ' screen below.
                    PaintGr.Dispose()
                    PaintBrush.Dispose()
                    ' The screen uses SourceOver so that transparent icon pixels let the hatch
                    ' pattern drawn first show through.
                    e.Graphics.CompositingMode = Drawing2D.CompositingMode.SourceOver
                    e.Graphics.CompositingQuality = Drawing2D.CompositingQuality.HighSpeed
                    e.Graphics.PixelOffsetMode = Drawing2D.PixelOffsetMode.Half
                    e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.HighSpeed
                    e.Graphics.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
                    ' Only rctPenScreen is repainted. The hatch goes down first, then the
                    ' rctPenCells area of bmpBuffer is scaled onto the same screen rectangle.
                    e.Graphics.DrawImage(MainForm.bmpHatchBack(Zoom - 1), rctPenScreen, rctClipRect, GraphicsUnit.Pixel)
                    e.Graphics.DrawImage(bmpBuffer, rctPenScreen, rctPenCells, GraphicsUnit.Pixel)
                    ' Below Zoom 4 no grid is drawn on this path.
                    If DisplayGrid AndAlso Zoom >= 4 Then
                        Dim GridPen As New Pen(Color.FromArgb(255, 128, 128, 128))
                        GridPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot
                        ' GridAdjust sets how far the loops run past the clip's left and top
                        ' edges. For pen size 3 at Zoom 8, it is -0.5 + 1*2*8 = 15.5, so gx takes
                        ' Left-0.5, Left+7.5 and Left+15.5: three columns, matching the pen's
                        ' width.
                        Dim GridAdjust As Single = (-0.5) + penAdjust * 2 * Zoom
                        For gx As Single = e.ClipRectangle.Left + 0.5 - 1 To e.ClipRectangle.Left + GridAdjust Step Zoom
                            For gy As Single = e.ClipRectangle.Top + 0.5 - 1 To e.ClipRectangle.Top + GridAdjust Step Zoom
                                ' No vertical line is drawn when the clip's first cell ends at the
                                ' right edge of the zoomed image. A 32-pixel-wide buffer at Zoom 8
                                ' skips it when the clip starts at 248.
                                If e.ClipRectangle.X + Zoom <> bmpBuffer.Width * Zoom Then
                                    e.Graphics.DrawLine(GridPen, gx + Zoom, CSng(gy - 0.5), gx + Zoom, gy + Zoom)
                                End If
                                ' The same test on the Y axis skips the horizontal line along the
                                ' image's bottom edge.
                                If e.ClipRectangle.Y + Zoom <> bmpBuffer.Height * Zoom Then
                                    e.Graphics.DrawLine(GridPen, CSng(gx - 0.5), gy + Zoom, gx + Zoom, gy + Zoom)
                                End If
                            Next gy
                        Next gx
                        GridPen.Dispose()
                    End If
                ' All three tool numbers take this branch and trace a stepped pixel line across
                ' rctLineClip with DrawShape in Line mode, onto a fresh copy of bmpBuffer.
                Case 8, 9, 10 '直線, 四角形, 円
                    Dim monRect As Rectangle
                    monRect.X = rctLineClip.X
                    monRect.Y = rctLineClip.Y
                    ' rctLineClip holds inclusive pixel spans, so one is added to each size. A
                    ' clip of width 4 covers 5 pixels.
                    monRect.Width = rctLineClip.Width + 1
                    monRect.Height = rctLineClip.Height + 1
                    ' Only the previous preview is disposed. bmpLine keeps the new preview after
                    ' this handler returns.
                    If bmpLine IsNot Nothing Then
                        bmpLine.Dispose()
                    End If
                    ' The line is drawn on a clone, so repeated repaints during a drag never build
                    ' up strokes in bmpBuffer.
                    bmpLine = bmpBuffer.Clone
                    Dim PaintGr As Graphics = Graphics.FromImage(bmpLine)
                    PaintGr.CompositingMode = Drawing2D.CompositingMode.SourceCopy
                    PaintGr.CompositingQuality = Drawing2D.CompositingQuality.HighSpeed
                    PaintGr.PixelOffsetMode = Drawing2D.PixelOffsetMode.Half
                    PaintGr.SmoothingMode = Drawing2D.SmoothingMode.None
                    PaintGr.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
                    '直線を描画する======================================================================
                    Dim driX As Integer                'X方向への増減単位
                    Dim driY As Integer                'Y方向への増減単位
                    Dim ptStart As Point               '始点
                    Dim ptEnd As Point                 '終点
                    Dim r As Integer                   'ペンサイズの半径
                    Dim penSize As Integer             'ペンの太さ
                    Dim drawCnt As Integer
                    Dim drawCntX As Integer
                    Dim drawCntY As Integer
                    Dim y0 As Integer
                    Dim x0 As Integer
                    Dim PaintBrush As SolidBrush
                    Dim tPaintBrush As SolidBrush
                    ' With the transparency box checked, the line brush is transparent black.
                    ' Under SourceCopy, that clears the pixels it covers.
                    If frmCurrentColorForm.ChkTransparent.Checked = False Then
                        PaintBrush = New SolidBrush(CurrentColor)
                    Else
                        PaintBrush = New SolidBrush(Color.FromArgb(0, 0, 0, 0))
                    End If
                    tPaintBrush = New SolidBrush(Color.FromArgb(0, 0, 0, 0))
                    ' r is half the pen size rounded down: 1 gives 0, 2 and 3 give 1, and 4 gives
                    ' 2. The start and end points are inset by r so the pen footprint stays inside
                    ' monRect.
                    r = CInt(Math.Truncate((MainForm.MyListItem21.SelectedIndex + 1) / 2)) 'ペンサイズ半径(元)
                    ' The start corner is the one nearest ptFirstPoint, and driX and driY step
                    ' toward ptSecondPoint. Take monRect 10 by 6 with r 1, and the first point to
                    ' the right of and above the second: driX is -1, driY is 1, the start is (8,1)
                    ' and the end is (1,4).
                    If ptFirstPoint.X <= ptSecondPoint.X Then
                        If ptFirstPoint.Y <= ptSecondPoint.Y Then
                            driX = 1
                            driY = 1
                            ptStart = New Point(r, r)
                            ptEnd = New Point(monRect.Width - r - 1, monRect.Height - r - 1)
                        Else
                            driX = 1
                            driY = -1
                            ptStart = New Point(r, monRect.Height - r - 1)
                            ptEnd = New Point(monRect.Width - r - 1, r)
                        End If
                    Else
                        If ptFirstPoint.Y <= ptSecondPoint.Y Then
                            driX = -1
                            driY = 1
                            ptStart = New Point(monRect.Width - r - 1, r)
                            ptEnd = New Point(r, monRect.Height - r - 1)
                        Else
                            driX = -1
                            driY = -1
                            ptStart = New Point(monRect.Width - r - 1, monRect.Height - r - 1)
                            ptEnd = New Point(r, r)
                        End If
                    End If
                    ' The full pen size is passed to DrawShape for every step, while r only
                    ' governs the inset.
                    penSize = MainForm.MyListItem21.SelectedIndex + 1
                    ' When monRect is wider than tall, the loop steps one column at a time and
                    ' decides when to move a row. Otherwise the roles of X and Y swap.
                    If monRect.Width > monRect.Height Then
                        y0 = ptStart.Y
                        ' The doubled error scheme is chosen when the inset width is under twice
                        ' the inset height. With W 5, H 3 and r 0, drawCnt starts at -4, rises by
                        ' 6 per column and drops by 10 on each row step. That plots (0,0), (1,0),
                        ' (2,1), (3,1) and (4,2).
                        If monRect.Width - r * 2 < monRect.Height * 2 - r * 4 Then
                            drawCnt = -monRect.Width + r * 2 + 1
                            For drawCntX = ptStart.X To ptEnd.X Step driX
                                drawCnt = drawCnt + monRect.Height * 2 - r * 4
                                If drawCnt > monRect.Width * 2 - r * 4 Then
                                    drawCnt = drawCnt - (monRect.Width * 2 - r * 4)
                                    y0 = y0 + driY
                                End If
                                ' The check box is read again at every step to pick the brush.
                                ' Both brushes are transparent when it is checked.
                                If frmCurrentColorForm.ChkTransparent.Checked = False Then
                                    DrawShape(PaintGr, PaintBrush, monRect.X + drawCntX, monRect.Y + y0, penSize, Module1.enmDrawShapeMode.Line)
                                Else
                                    DrawShape(PaintGr, tPaintBrush, monRect.X + drawCntX, monRect.Y + y0, penSize, Module1.enmDrawShapeMode.Line)
                                End If
                            Next
                        Else
                            ' The single error scheme starts drawCnt at 0, the default Integer
                            ' value. With W 10, H 2 and r 0, it adds 2 per column and moves a row
                            ' when the sum passes 10. Columns 0 to 4 stay on row 0 and columns 5
                            ' to 9 go on row 1.
                            For drawCntX = ptStart.X To ptEnd.X Step driX
                                drawCnt = drawCnt + monRect.Height - r * 2
                                If drawCnt > monRect.Width - r * 2 Then
                                    drawCnt = drawCnt - (monRect.Width - r * 2)
                                    y0 = y0 + driY
                                End If
                                If frmCurrentColorForm.ChkTransparent.Checked = False Then
                                    DrawShape(PaintGr, PaintBrush, monRect.X + drawCntX, monRect.Y + y0, penSize, Module1.enmDrawShapeMode.Line)
                                Else
                                    DrawShape(PaintGr, tPaintBrush, monRect.X + drawCntX, monRect.Y + y0, penSize, Module1.enmDrawShapeMode.Line)
                                End If
                            Next
                        End If
                    Else
                        ' Here x0 carries the column and steps by driX whenever the error passes
                        ' its limit.
                        x0 = ptStart.X
                        ' This mirrors the wide case with width and height exchanged. It picks the
                        ' doubled scheme when the inset height is under twice the inset width.
                        If monRect.Height - r * 2 < monRect.Width * 2 - r * 4 Then
                            drawCnt = -monRect.Height + r * 2 + 1
                            For drawCntY = ptStart.Y To ptEnd.Y Step driY
                                drawCnt = drawCnt + monRect.Width * 2 - r * 4
                                If drawCnt > monRect.Height * 2 - r * 4 Then
                                    drawCnt = drawCnt - (monRect.Height * 2 - r * 4)
                                    x0 = x0 + driX
                                End If
                                If frmCurrentColorForm.ChkTransparent.Checked = False Then
                                    DrawShape(PaintGr, PaintBrush, monRect.X + x0, monRect.Y + drawCntY, penSize, Module1.enmDrawShapeMode.Line)
                                Else
                                    DrawShape(PaintGr, tPaintBrush, monRect.X + x0, monRect.Y + drawCntY, penSize, Module1.enmDrawShapeMode.Line)
                                End If
                            Next
                        Else
                            For drawCntY = ptStart.Y To ptEnd.Y Step driY
                                drawCnt = drawCnt + monRect.Width - r * 2
                                If drawCnt > monRect.Height - r * 2 Then
                                    drawCnt = drawCnt - (monRect.Height - r * 2)
                                    x0 = x0 + driX
                                End If
                                If frmCurrentColorForm.ChkTransparent.Checked = False Then
                                    DrawShape(PaintGr, PaintBrush, monRect.X + x0, monRect.Y + drawCntY, penSize, Module1.enmDrawShapeMode.Line)
                                Else
                                    DrawShape(PaintGr, tPaintBrush, monRect.X + x0, monRect.Y + drawCntY, penSize, Module1.enmDrawShapeMode.Line)
                                End If
                            Next
                        End If
                    End If
                    ' The hatch is laid down with SourceCopy first. The mode is switched to
                    ' SourceOver before the preview is blended on top.
                    e.Graphics.CompositingMode = Drawing2D.CompositingMode.SourceCopy
                    e.Graphics.CompositingQuality = Drawing2D.CompositingQuality.HighSpeed
                    e.Graphics.PixelOffsetMode = Drawing2D.PixelOffsetMode.Half
                    e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.None
                    e.Graphics.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
                    'PaintもしくはD2D
                    If MainForm.CmdPaintTool = 8 Then
                        Dim bi As MyIcon = Icons.Item(strCurrentIcon)
                        Dim roi As Rectangle
                        Dim cr As Rectangle
                        With roi
                            ' roi is the span of source pixels that covers the clip, and cr is its
                            ' zoomed size plus the offset of the scrolled clip position inside the
                            ' first cell. srcR is the part of cr that is actually shown. Example
                            ' with Zoom 8, scroll 21 and a clip at 0 of width 100: roi.X is 2, cr.X
                            ' is 5, roi.Width is 12 and cr.Width is 96.
                            .X = (HScrollBar1.Value + e.ClipRectangle.X) \ Zoom
                            .Y = (VScrollBar1.Value + e.ClipRectangle.Y) \ Zoom
                            .Width = e.ClipRectangle.Width \ Zoom
                            .Height = e.ClipRectangle.Height \ Zoom
                        End With
                        With cr
                            .X = HScrollBar1.Value + e.ClipRectangle.X - roi.X * Zoom
                            .Y = VScrollBar1.Value + e.ClipRectangle.Y - roi.Y * Zoom
                            .Width = roi.Width * Zoom
                            .Height = roi.Height * Zoom
                        End With
                        Dim srcR As Rectangle = cr
                        With srcR
                            .Width = e.ClipRectangle.Width
                            .Height = e.ClipRectangle.Height
                        End With
                        Dim instR As Rectangle = srcR
                        With instR
                            .X = HScrollBar1.Value + e.ClipRectangle.X
                            .Y = VScrollBar1.Value + e.ClipRectangle.Y
                        End With
                        ' If the scrolled clip is off a cell boundary, srcR would run past cr. Two
                        ' extra cells cover the partial cells at both ends, so in the example
                        ' cr.Width becomes 112 and srcR covers 5 to 105. When only the clip width
                        ' is uneven, one extra cell is enough.
                        If (HScrollBar1.Value + e.ClipRectangle.X) Mod Zoom <> 0 Then
                            roi.Width = roi.Width + 2
                            cr.Width = cr.Width + Zoom * 2
                        ElseIf e.ClipRectangle.Width Mod Zoom <> 0 Then
                            roi.Width = roi.Width + 1
                            cr.Width = cr.Width + Zoom
                        End If
                        If (VScrollBar1.Value + e.ClipRectangle.Y) Mod Zoom <> 0 Then
                            roi.Height = roi.Height + 2
                            cr.Height = cr.Height + Zoom * 2
                        ElseIf e.ClipRectangle.Height Mod Zoom <> 0 Then
                            roi.Height = roi.Height + 1
                            cr.Height = cr.Height + Zoom
                        End If
                        bi = Nothing
                        ' z receives the roi cells enlarged to cr's size, so each source pixel
                        ' becomes a Zoom by Zoom block.
                        Dim z As New Bitmap(cr.Width, cr.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                        Dim GrNew As Graphics = Graphics.FromImage(z)
                        GrNew.CompositingMode = Drawing2D.CompositingMode.SourceCopy
                        GrNew.CompositingQuality = Drawing2D.CompositingQuality.HighSpeed
                        GrNew.PixelOffsetMode = Drawing2D.PixelOffsetMode.Half
                        GrNew.SmoothingMode = Drawing2D.SmoothingMode.None
                        GrNew.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
                        ' The source rectangle is given in bitmap pixels, so the scale factor is
                        ' cr's size divided by roi's size, which is Zoom.
                        GrNew.DrawImage(bmpLine, New Rectangle(0, 0, cr.Width, cr.Height), roi.X, roi.Y, roi.Width, roi.Height, GraphicsUnit.Pixel)
                        GrNew.Dispose()
                        ' The hatch source is instR in scrolled canvas coordinates, so the pattern
                        ' stays fixed to the image while scrolling.
                        e.Graphics.DrawImage(MainForm.bmpHatchBack(Zoom - 1), e.ClipRectangle, instR, GraphicsUnit.Pixel)
                        e.Graphics.CompositingMode = Drawing2D.CompositingMode.SourceOver
                        ' srcR picks the part of z that lines up with the clip, which starts cr.X
                        ' pixels into the first zoomed cell.
                        e.Graphics.DrawImage(z, e.ClipRectangle, srcR, GraphicsUnit.Pixel)
                        z.Dispose()
                        If DisplayGrid AndAlso Zoom >= 4 Then
                            ' The grid bitmap uses the same instR, so its lines fall on the cell
                            ' edges of the zoomed image.
                            e.Graphics.DrawImage(MainForm.bmpGrid(Zoom - 1), e.ClipRectangle, instR, GraphicsUnit.Pixel)
                        End If
                    Else
                        'D2D
                        Dim rctTmp As Rectangle
                        With rctTmp
                            ' rctTmp is monRect in zoomed canvas pixels. rctLineClip X 3 at Zoom 8
                            ' gives 24, and it is used as the source for the hatch and grid.
                            .X = rctLineClip.X * Zoom
                            .Y = rctLineClip.Y * Zoom
                            .Width = monRect.Width * Zoom
                            .Height = monRect.Height * Zoom
                        End With
                        e.Graphics.DrawImage(MainForm.bmpHatchBack(Zoom - 1), rctClipRect, rctTmp, GraphicsUnit.Pixel)
                        e.Graphics.CompositingMode = Drawing2D.CompositingMode.SourceOver
                        ' The monRect cells of bmpLine are scaled straight onto rctClipRect. The
                        ' rest of the canvas is not repainted on this path.
                        e.Graphics.DrawImage(bmpLine, rctClipRect, monRect, GraphicsUnit.Pixel)
                        If DisplayGrid AndAlso Zoom >= 4 Then
                            e.Graphics.DrawImage(MainForm.bmpGrid(Zoom - 1), rctClipRect, rctTmp, GraphicsUnit.Pixel)
                        End If
                    End If
                    PaintGr.Dispose()
                    PaintBrush.Dispose()
                    tPaintBrush.Dispose()
                    ' boPaintDone is set only after a preview from this branch has been drawn.
                    boPaintDone = True
                ' Tool 11 draws an outlined rectangle of the selected pen width, and tool 12 fills
                ' the rectangle. Both work on a clone of bmpBuffer that is zoomed to the screen at
                ' the end.
                Case 11, 12 '四角(枠), 四角(カラー)
                    Dim i As Integer
                    e.Graphics.CompositingMode = Drawing2D.CompositingMode.SourceCopy
                    e.Graphics.CompositingQuality = Drawing2D.CompositingQuality.HighSpeed
                    e.Graphics.PixelOffsetMode = Drawing2D.PixelOffsetMode.Half
                    e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.None
                    e.Graphics.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
                    ' z is the working copy. GrNew then draws bmpBuffer over it at full size with
                    ' SourceCopy.
                    Dim z As Bitmap = bmpBuffer.Clone
                    Dim GrNew As Graphics = Graphics.FromImage(z)
                    GrNew.CompositingMode = Drawing2D.CompositingMode.SourceCopy
                    GrNew.CompositingQuality = Drawing2D.CompositingQuality.HighSpeed
                    GrNew.PixelOffsetMode = Drawing2D.PixelOffsetMode.Half
                    GrNew.SmoothingMode = Drawing2D.SmoothingMode.None
                    GrNew.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
                    GrNew.DrawImage(bmpBuffer, 0, 0, bmpBuffer.Width, bmpBuffer.Height)

                    ' roi is rctLineClip with inclusive sizes, the rectangle being dragged, in
                    ' bitmap cells.
                    Dim roi As Rectangle
                    With roi
                        .X = rctLineClip.X
                        .Y = rctLineClip.Y
                        .Width = rctLineClip.Width + 1
                        .Height = rctLineClip.Height + 1
                    End With
                    ' Only the previous bmpSquare is disposed. The new one holds the dragged area
                    ' with an outline, and this handler does not display it.
                    If bmpSquare IsNot Nothing Then
                        bmpSquare.Dispose()
                    End If
                    bmpSquare = New Bitmap(roi.Width, roi.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                    Dim PaintGr As Graphics = Graphics.FromImage(bmpSquare)
                    PaintGr.CompositingQuality = Drawing2D.CompositingQuality.HighSpeed
                    PaintGr.SmoothingMode = Drawing2D.SmoothingMode.None
                    PaintGr.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
                    PaintGr.CompositingMode = Drawing2D.CompositingMode.SourceOver
                    ' The dragged area is copied from z onto the fresh transparent bitmap before
                    ' the outline is drawn over it.
                    PaintGr.DrawImage(z, New Rectangle(0, 0, bmpSquare.Width, bmpSquare.Height), roi.X, roi.Y, roi.Width, roi.Height, GraphicsUnit.Pixel)
                    Dim rctSelect As Rectangle
                    rctSelect = roi
                    ' Each side is raised to at least 2, so the outline rectangle below has a size
                    ' of at least 1 after the -1. A 1-pixel drag still gets an outline.
                    If roi.Width = 1 Then
                        rctSelect.Width = 2
                    End If
                    If roi.Height = 1 Then
                        rctSelect.Height = 2
                    End If
                    ' Only tool 11 uses the list's pen size. The filled rectangle always uses 1.
                    Dim penSize As Integer
                    If MainForm.CmdPaintTool = 11 Then
                        penSize = MainForm.MyListItem21.SelectedIndex + 1
                    Else
                        penSize = 1
                    End If
                    Dim SelectPen As Pen
                    If frmCurrentColorForm.ChkTransparent.Checked = False Then
                        SelectPen = New Pen(CurrentColor, penSize)
                    Else
                        SelectPen = New Pen(Color.FromArgb(0, 0, 0, 0), penSize)
                    End If
                    ' Inset alignment keeps the whole pen width inside the rectangle instead of
                    ' centring it on the edge.
                    SelectPen.Alignment = Drawing2D.PenAlignment.Inset
                    PaintGr.DrawRectangle(SelectPen, New Rectangle(0, 0, rctSelect.Width - 1, rctSelect.Height - 1))
                    SelectPen.Dispose()
                    PaintGr.Dispose()
                    ' SourceCopy again, so the transparent clears below replace pixels in z.
                    GrNew.CompositingMode = Drawing2D.CompositingMode.SourceCopy
                    If MainForm.CmdPaintTool = 11 Then
                        'Paintモードのみ
                        Dim ClearPen As New Pen(Color.FromArgb(0, 0, 0, 0), penSize)
                        ' rctEraser is roi moved in by one pixel at the top-left and shortened by
                        ' one on each side.
                        Dim rctEraser As New Rectangle
                        rctEraser.X = roi.X + 1
                        rctEraser.Y = roi.Y + 1
                        rctEraser.Width = roi.Width - 1
                        rctEraser.Height = roi.Height - 1
                        ' When the rectangle is no larger than the pen, the whole of roi is
                        ' cleared, since rctEraser.Width + 1 equals roi.Width.
                        If rctEraser.Width <= penSize OrElse rctEraser.Height <= penSize Then
                            Dim bgClear As New SolidBrush(Color.FromArgb(0, 0, 0, 0)) 'Colors.Transparent
                            GrNew.FillRectangle(bgClear, roi.X, roi.Y, rctEraser.Width + 1, rctEraser.Height + 1)
                            bgClear.Dispose()
                        Else
                            ClearPen.Alignment = Drawing2D.PenAlignment.Center
                            ' ox is half the pen size rounded down, and oy is 1 for even sizes.
                            ' The inset ox - oy is 1 for both pen size 3 (1 - 0) and pen size 4 (2
                            ' - 1).
                            Dim ox As Integer = CInt(Math.Truncate(penSize / 2))
                            Dim oy As Integer = IIf(penSize Mod 2 = 0, 1, 0)
                            Dim bgClear As New SolidBrush(Color.FromArgb(0, 0, 0, 0)) 'Colors.Transparent)
                            ' The top-left pixel of roi lies outside rctEraser, so it is cleared
                            ' on its own.
                            GrNew.FillRectangle(bgClear, roi.X, roi.Y, 1, 1)
                            bgClear.Dispose()
                            ' The centred transparent pen clears four bands. The left and top
                            ' bands sit ox - oy in from rctEraser's left and top, and the bottom
                            ' and right bands sit ox in from its bottom and right.
                            GrNew.DrawLine(ClearPen, rctEraser.X + ox - oy, rctEraser.Y + rctEraser.Height, rctEraser.X + ox - oy, rctEraser.Y)
                            GrNew.DrawLine(ClearPen, rctEraser.X + rctEraser.Width, rctEraser.Y + ox - oy, rctEraser.X, rctEraser.Y + ox - oy)
                            GrNew.DrawLine(ClearPen, rctEraser.X, rctEraser.Y + rctEraser.Height - ox, rctEraser.X + rctEraser.Width, rctEraser.Y + rctEraser.Height - ox)
                            GrNew.DrawLine(ClearPen, rctEraser.X + rctEraser.Width - ox, rctEraser.Y, rctEraser.X + rctEraser.Width - ox, rctEraser.Y + rctEraser.Height)
                        End If
                        ClearPen.Dispose()
                    Else
                        'D2Dモードのみ初期化する
                        Dim bgClear As New SolidBrush(Color.FromArgb(0, 0, 0, 0)) 'Colors.Transparent)
                        GrNew.FillRectangle(bgClear, roi.X, roi.Y, roi.Width, roi.Height)
                        bgClear.Dispose()
                    End If

                    ' The frame and fill brush follows the transparency box in the same way as the
                    ' line brush.
                    Dim brushCurr As SolidBrush
                    If frmCurrentColorForm.ChkTransparent.Checked = False Then
                        brushCurr = New SolidBrush(CurrentColor)
                    Else
                        brushCurr = New SolidBrush(Color.FromArgb(0, 0, 0, 0)) 'Colors.Transparent)
                    End If
                    Dim roi2 As Rectangle
                    With roi2
                        .X = roi.X
                        .Y = roi.Y
                        .Width = roi.Width
                        .Height = roi.Height
                    End With
                    GrNew.CompositingMode = Drawing2D.CompositingMode.SourceCopy
                    If MainForm.CmdPaintTool = 11 Then
                        'ブラシモードのみ
                        If roi2.Height > penSize AndAlso roi2.Width > penSize Then
                            For i = roi2.Y + 1 To roi2.Y + roi2.Height - penSize
                                GrNew.FillRectangle(brushCurr, roi2.X, i, penSize, penSize)
                            Next i
                            For i = roi2.X To roi2.X + roi2.Width - penSize
                                GrNew.FillRectangle(brushCurr, i, roi2.Y, penSize, penSize)
                            Next i
                            If roi.Height > 1 Then
                                ' The bottom edge starts one column in, because the top-left
                                ' corner is already covered by the left and top edges.
                                For i = roi2.X + 1 To roi2.X + roi2.Width - penSize
                                    GrNew.FillRectangle(brushCurr, i, roi2.Y + roi2.Height - penSize, penSize, penSize)
                                Next i
                            ElseIf roi.Width > 1 Then
                                GrNew.FillRectangle(brushCurr, roi2.X + roi2.Width - 1, roi2.Y, penSize, penSize)
                            End If
                            If roi.Width > 1 Then
                                ' The right edge starts at roi's top so that it covers the
                                ' top-right corner.
                                For i = roi2.Y To roi2.Y + roi2.Height - penSize
                                    GrNew.FillRectangle(brushCurr, roi2.X + roi2.Width - penSize, i, penSize, penSize)
                                Next i
                            ElseIf roi.Height > 1 Then
                                GrNew.FillRectangle(brushCurr, roi2.X, roi2.Y, penSize, penSize)
                            End If
                            If roi.Width = 1 AndAlso roi.Height = 1 Then
                                GrNew.FillRectangle(brushCurr, roi2.X, roi2.Y, penSize, penSize)
                            End If
                        Else
                            GrNew.FillRectangle(brushCurr, roi2.X, roi2.Y, roi2.Width, roi2.Height)
                        End If
                    Else
                        ' Tool 12 fills every cell of the dragged rectangle.
                        GrNew.FillRectangle(brushCurr, roi2.X, roi2.Y, roi2.Width, roi2.Height)
                    End If

                    ' The zoom mapping here is the same as in the line case, applied to z after
                    ' the rectangle has been drawn.
                    Dim bi As MyIcon = Icons.Item(strCurrentIcon)
                    Dim roi3 As Rectangle
                    Dim cr As Rectangle
                    With roi3
                        .X = (HScrollBar1.Value + e.ClipRectangle.X) \ Zoom
                        .Y = (VScrollBar1.Value + e.ClipRectangle.Y) \ Zoom
                        .Width = e.ClipRectangle.Width \ Zoom
                        .Height = e.ClipRectangle.Height \ Zoom
                    End With
                    With cr
                        .X = HScrollBar1.Value + e.ClipRectangle.X - roi3.X * Zoom
                        .Y = VScrollBar1.Value + e.ClipRectangle.Y - roi3.Y * Zoom
                        .Width = roi3.Width * Zoom
                        .Height = roi3.Height * Zoom
                    End With
                    Dim srcR As Rectangle = cr
                    With srcR
                        .Width = e.ClipRectangle.Width
                        .Height = e.ClipRectangle.Height
                    End With
                    Dim instR As Rectangle = srcR
                    With instR
                        .X = HScrollBar1.Value + e.ClipRectangle.X
                        .Y = VScrollBar1.Value + e.ClipRectangle.Y
                    End With
                    If (HScrollBar1.Value + e.ClipRectangle.X) Mod Zoom <> 0 Then
                        roi3.Width = roi3.Width + 2
                        cr.Width = cr.Width + Zoom * 2
                    ElseIf e.ClipRectangle.Width Mod Zoom <> 0 Then
                        roi3.Width = roi3.Width + 1
                        cr.Width = cr.Width + Zoom
                    End If
                    If (VScrollBar1.Value + e.ClipRectangle.Y) Mod Zoom <> 0 Then
                        roi3.Height = roi3.Height + 2
                        cr.Height = cr.Height + Zoom * 2
                    ElseIf e.ClipRectangle.Height Mod Zoom <> 0 Then
                        roi3.Height = roi3.Height + 1
                        cr.Height = cr.Height + Zoom
                    End If
                    bi = Nothing
                    Dim z2 As New Bitmap(cr.Width, cr.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                    Dim GrNew2 As Graphics = Graphics.FromImage(z2)
                    GrNew2.CompositingMode = Drawing2D.CompositingMode.SourceCopy
                    GrNew2.CompositingQuality = Drawing2D.CompositingQuality.HighSpeed
                    GrNew2.PixelOffsetMode = Drawing2D.PixelOffsetMode.Half
                    GrNew2.SmoothingMode = Drawing2D.SmoothingMode.None
                    GrNew2.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
                    ' z2 holds the zoomed roi3 cells of the edited copy.
                    GrNew2.DrawImage(z, New Rectangle(0, 0, cr.Width, cr.Height), roi3.X, roi3.Y, roi3.Width, roi3.Height, GraphicsUnit.Pixel)
                    GrNew2.Dispose()
                    ' GrNew must be disposed before z, since it draws into z.
                    GrNew.Dispose()
                    z.Dispose()
                    brushCurr.Dispose()
                    ' The hatch goes first, then z2 is blended over it with SourceOver so
                    ' transparent pixels show the pattern.
                    e.Graphics.DrawImage(MainForm.bmpHatchBack(Zoom - 1), e.ClipRectangle, instR, GraphicsUnit.Pixel)
                    e.Graphics.CompositingMode = Drawing2D.CompositingMode.SourceOver
                    e.Graphics.DrawImage(z2, e.ClipRectangle, srcR, GraphicsUnit.Pixel)
                    z2.Dispose()
                    If DisplayGrid AndAlso Zoom >= 4 Then
                        e.Graphics.DrawImage(MainForm.bmpGrid(Zoom - 1), e.ClipRectangle, instR, GraphicsUnit.Pixel)
                    End If
                ' Tool 13 draws an ellipse outline with the selected pen, and tool 14 fills one.
                ' Both use the midpoint method on pz, a copy of bmpBuffer.
                Case 13, 14 '丸(枠), 丸(カラー)
                    Dim pz As Bitmap = bmpBuffer.Clone()
                    Dim pzG As Graphics = Graphics.FromImage(pz)
                    pzG.CompositingMode = Drawing2D.CompositingMode.SourceCopy
                    pzG.CompositingQuality = Drawing2D.CompositingQuality.HighSpeed
                    pzG.PixelOffsetMode = Drawing2D.PixelOffsetMode.Half
                    pzG.SmoothingMode = Drawing2D.SmoothingMode.None
                    pzG.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
                    ' pz starts as a clone and then has bmpBuffer drawn over it at full size with
                    ' SourceCopy.
                    pzG.DrawImage(bmpBuffer, 0, 0, bmpBuffer.Width, bmpBuffer.Height)

                    ' penTmp is the 1-pixel pen for the fill spans of tool 14, and it follows the
                    ' transparency box.
                    Dim penTmp As Pen
                    If frmCurrentColorForm.ChkTransparent.Checked = False Then
                        penTmp = New Pen(CurrentColor, 1)
                    Else
                        penTmp = New Pen(Color.FromArgb(0, 0, 0, 0), 1)
                    End If
                    Dim t As Rectangle
                    If ptFirstPoint.X <= ptSecondPoint.X Then
                        t.X = ptFirstPoint.X
                    Else
                        t.X = ptSecondPoint.X
                    End If
                    If ptFirstPoint.Y <= ptSecondPoint.Y Then
                        t.Y = ptFirstPoint.Y
                    Else
                        t.Y = ptSecondPoint.Y
                    End If
                    t.Width = rctLineClip.Width + 1
                    t.Height = rctLineClip.Height + 1
                    ' 得られた座標を元に楕円を描画
                    Dim rctEllipse As Rectangle
                    ' rctEllipse takes the smaller X and Y plus one, with the absolute spans as
                    ' its size. First (10,4) and second (6,9) give X 7, Y 5, width 4 and height 5.
                    If ptFirstPoint.X <= ptSecondPoint.X Then
                        If ptFirstPoint.Y <= ptSecondPoint.Y Then
                            rctEllipse.X = ptFirstPoint.X + 1
                            rctEllipse.Y = ptFirstPoint.Y + 1
                            rctEllipse.Width = ptSecondPoint.X - ptFirstPoint.X
                            rctEllipse.Height = ptSecondPoint.Y - ptFirstPoint.Y
                        Else
                            rctEllipse.X = ptFirstPoint.X + 1
                            rctEllipse.Y = ptSecondPoint.Y + 1
                            rctEllipse.Width = ptSecondPoint.X - ptFirstPoint.X
                            rctEllipse.Height = ptFirstPoint.Y - ptSecondPoint.Y
                        End If
                    Else
                        If ptFirstPoint.Y <= ptSecondPoint.Y Then
                            rctEllipse.X = ptSecondPoint.X + 1
                            rctEllipse.Y = ptFirstPoint.Y + 1
                            rctEllipse.Width = ptFirstPoint.X - ptSecondPoint.X
                            rctEllipse.Height = ptSecondPoint.Y - ptFirstPoint.Y
                        Else
                            rctEllipse.X = ptSecondPoint.X + 1
                            rctEllipse.Y = ptSecondPoint.Y + 1
                            rctEllipse.Width = ptFirstPoint.X - ptSecondPoint.X
                            rctEllipse.Height = ptFirstPoint.Y - ptSecondPoint.Y
                        End If
                    End If
                    ' A zero span is raised to 1, so both radii below are positive.
                    If rctEllipse.Width = 0 Then
                        rctEllipse.Width = 1
                    End If
                    If rctEllipse.Height = 0 Then
                        rctEllipse.Height = 1
                    End If
                    Dim Circlebrush As SolidBrush
                    If frmCurrentColorForm.ChkTransparent.Checked = False Then
                        Circlebrush = New SolidBrush(CurrentColor)
                    Else
                        Circlebrush = New SolidBrush(Color.FromArgb(0, 0, 0, 0)) 'Colors.Transparent)
                    End If
                    '楕円を描く
                    '左上を原点とする
                    Dim x0 As Integer = rctEllipse.X - 1
                    Dim y0 As Integer = rctEllipse.Y - 1
                    Dim a As Integer = rctEllipse.Width
                    Dim b As Integer = rctEllipse.Height
                    ' The squared radii feed the midpoint decision values that follow.
                    Dim a2 As Integer = a * a
                    Dim b2 As Integer = b * b
                    Dim x As Integer
                    Dim y As Integer
                    Dim f As Integer
                    Dim penSizeCurr As Integer
                    ' Only tool 13 uses the list's pen size. The filled ellipse plots with size 1.
                    If MainForm.CmdPaintTool = 13 Then
                        penSizeCurr = MainForm.MyListItem21.SelectedIndex + 1
                    Else
                        penSizeCurr = 1
                    End If
                    ' 制作した楕円を描画
                    If a > 0 And b > 0 Then
                        ' For the fill, both axes through the centre are drawn first, so the
                        ' middle row and column are covered.
                        If MainForm.CmdPaintTool = 14 Then
                            '丸棒
                            Dim tempY As Integer
                            For tempY = y0 - b To y0 + b
                                DrawShape(pzG, Circlebrush, x0, tempY, penSizeCurr, Module1.enmDrawShapeMode.Circle)
                            Next tempY
                            Dim tempX As Integer
                            For tempX = x0 - a To x0 + a
                                DrawShape(pzG, Circlebrush, tempX, y0, penSizeCurr, Module1.enmDrawShapeMode.Circle)
                            Next tempX
                        End If
                        ' y軸方向に傾きが±1以内の時、x軸上を移動させて計算
                        x = a
                        y = 0
                        f = b2 * (-2 * x + 1) + 2 * a2
                        Dim y_tmp As Integer
                        ' y_tmp bounds this region as x times b² over a². CInt rounds halves to
                        ' even, so 8/16 gives 0.
                        y_tmp = CInt(x * b2 / a2)
                        Do While y <= y_tmp
                            ' Each computed point is plotted in all four quadrants around the
                            ' centre.
                            DrawShape(pzG, Circlebrush, x0 + x, y0 + y, penSizeCurr, Module1.enmDrawShapeMode.Circle)
                            DrawShape(pzG, Circlebrush, x0 + x, y0 - y, penSizeCurr, Module1.enmDrawShapeMode.Circle)
                            DrawShape(pzG, Circlebrush, x0 - x, y0 + y, penSizeCurr, Module1.enmDrawShapeMode.Circle)
                            DrawShape(pzG, Circlebrush, x0 - x, y0 - y, penSizeCurr, Module1.enmDrawShapeMode.Circle)
                            ' For the fill, vertical spans join the upper and lower plotted points
                            ' on each side.
                            If MainForm.CmdPaintTool = 14 Then
                                pzG.DrawLine(penTmp, x0 + x, y0 + y + 1, x0 + x, y0 - y)
                                pzG.DrawLine(penTmp, x0 - x + 2, y0 + y + 1, x0 - x + 2, y0 - y)
                            End If
                            ' The decision value f grows with y. When it turns positive, the curve
                            ' has moved inward, so x drops by one and the region bound is
                            ' recomputed.
                            If 0 < f Then
                                f = f + b2 * (-4 * x + 4) + a2 * (4 * y + 6)
                                x -= 1
                                y_tmp = CInt(x * b2 / a2)
                            Else
                                f = f + a2 * (4 * y + 6)
                            End If
                            y += 1
                        Loop
                        ' The first region's stopping point is kept for the gap fill after the
                        ' second region.
                        Dim xSave As Integer = x
                        Dim x0New As Integer = x
                        Dim ySave As Integer = y
                        ' x軸方向に傾きが±1以内の時、y軸上を移動させて計算
                        x = 0
                        y = b
                        f = 2 * b2 + a2 * (-2 * y + 1)
                        Dim x_tmp As Integer
                        x_tmp = CInt(y * a2 / b2)
                        Do While x <= x_tmp
                            DrawShape(pzG, Circlebrush, x0 + x, y0 + y, penSizeCurr, Module1.enmDrawShapeMode.Circle)
                            DrawShape(pzG, Circlebrush, x0 + x, y0 - y, penSizeCurr, Module1.enmDrawShapeMode.Circle)
                            DrawShape(pzG, Circlebrush, x0 - x, y0 + y, penSizeCurr, Module1.enmDrawShapeMode.Circle)
                            DrawShape(pzG, Circlebrush, x0 - x, y0 - y, penSizeCurr, Module1.enmDrawShapeMode.Circle)
                            If MainForm.CmdPaintTool = 14 Then
                                pzG.DrawLine(penTmp, x0 + x + 1, y0 + y + 1, x0 + x + 1, y0 - y)
                                pzG.DrawLine(penTmp, x0 - x + 1, y0 + y + 1, x0 - x + 1, y0 - y)
                            End If
                            If 0 < f Then
                                f = f + b2 * (4 * x + 6) + a2 * (-4 * y + 4)
                                y -= 1
                                x_tmp = CInt(y * a2 / b2)
                            Else
                                f = f + b2 * (4 * x + 6)
                            End If
                            x += 1
                        Loop
                        Dim ySave2 As Integer = y
                        Dim y0New As Integer = y
                        Dim xSave2 As Integer = x
                        ' Any points left between where the two regions stopped are plotted one
                        ' column or row further out. For a 4 and b 2, the horizontal case runs
                        ' from x 2 while it is at least 4, so it plots nothing.
                        If b > a Then
                            Do While y0New >= ySave
                                DrawShape(pzG, Circlebrush, x0 + xSave + 1, y0 + y0New, penSizeCurr, Module1.enmDrawShapeMode.Circle)
                                DrawShape(pzG, Circlebrush, x0 + xSave + 1, y0 - y0New, penSizeCurr, Module1.enmDrawShapeMode.Circle)
                                DrawShape(pzG, Circlebrush, x0 - xSave - 1, y0 + y0New, penSizeCurr, Module1.enmDrawShapeMode.Circle)
                                DrawShape(pzG, Circlebrush, x0 - xSave - 1, y0 - y0New, penSizeCurr, Module1.enmDrawShapeMode.Circle)
                                If MainForm.CmdPaintTool = 14 Then
                                    pzG.DrawLine(penTmp, x0 + xSave + 1, y0 + y0New, x0 + xSave + 1, y0 - y0New)
                                    pzG.DrawLine(penTmp, x0 - xSave - 1, y0 - y0New, x0 + xSave - 1, y0 - y0New)
                                End If
                                y0New -= 1
                            Loop
                        ElseIf b < a Then
                            Do While x0New >= xSave2
                                DrawShape(pzG, Circlebrush, x0 + x0New, y0 + ySave2 + 1, penSizeCurr, Module1.enmDrawShapeMode.Circle)
                                DrawShape(pzG, Circlebrush, x0 - x0New, y0 + ySave2 + 1, penSizeCurr, Module1.enmDrawShapeMode.Circle)
                                DrawShape(pzG, Circlebrush, x0 + x0New, y0 - ySave2 - 1, penSizeCurr, Module1.enmDrawShapeMode.Circle)
                                DrawShape(pzG, Circlebrush, x0 - x0New, y0 - ySave2 - 1, penSizeCurr, Module1.enmDrawShapeMode.Circle)
                                If MainForm.CmdPaintTool = 14 Then
                                    pzG.DrawLine(penTmp, x0 + x0New, y0 + ySave2 + 1, x0 - x0New, y0 + ySave2 + 1)
                                End If
                                x0New -= 1
                            Loop
                        ElseIf MainForm.CmdPaintTool = 14 Then
                            DrawShape(pzG, Circlebrush, x0, y0, penSizeCurr, Module1.enmDrawShapeMode.Circle)
                        End If
                    End If
                    penTmp.Dispose()
                    Circlebrush.Dispose()

                    ' The same zoom mapping is applied to pz, which now holds the ellipse.
                    Dim bi As MyIcon = Icons.Item(strCurrentIcon)
                    Dim roi As Rectangle
                    Dim cr As Rectangle
                    With roi
                        .X = (HScrollBar1.Value + e.ClipRectangle.X) \ Zoom
                        .Y = (VScrollBar1.Value + e.ClipRectangle.Y) \ Zoom
                        .Width = e.ClipRectangle.Width \ Zoom
                        .Height = e.ClipRectangle.Height \ Zoom
                    End With
                    With cr
                        .X = HScrollBar1.Value + e.ClipRectangle.X - roi.X * Zoom
                        .Y = VScrollBar1.Value + e.ClipRectangle.Y - roi.Y * Zoom
                        .Width = roi.Width * Zoom
                        .Height = roi.Height * Zoom
                    End With
                    Dim srcR As Rectangle = cr
                    With srcR
                        .Width = e.ClipRectangle.Width
                        .Height = e.ClipRectangle.Height
                    End With
                    Dim instR As Rectangle = srcR
                    With instR
                        .X = HScrollBar1.Value + e.ClipRectangle.X
                        .Y = VScrollBar1.Value + e.ClipRectangle.Y
                    End With
                    If (HScrollBar1.Value + e.ClipRectangle.X) Mod Zoom <> 0 Then
                        roi.Width = roi.Width + 2
                        cr.Width = cr.Width + Zoom * 2
                    ElseIf e.ClipRectangle.Width Mod Zoom <> 0 Then
                        roi.Width = roi.Width + 1
                        cr.Width = cr.Width + Zoom
                    End If
                    If (VScrollBar1.Value + e.ClipRectangle.Y) Mod Zoom <> 0 Then
                        roi.Height = roi.Height + 2
                        cr.Height = cr.Height + Zoom * 2
                    ElseIf e.ClipRectangle.Height Mod Zoom <> 0 Then
                        roi.Height = roi.Height + 1
                        cr.Height = cr.Height + Zoom
                    End If
                    bi = Nothing
                    Dim bmpZoomed As New Bitmap(cr.Width, cr.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                    Dim GrNew As Graphics = Graphics.FromImage(bmpZoomed)
                    GrNew.CompositingMode = Drawing2D.CompositingMode.SourceCopy
                    GrNew.CompositingQuality = Drawing2D.CompositingQuality.HighSpeed
                    GrNew.PixelOffsetMode = Drawing2D.PixelOffsetMode.Half
                    GrNew.SmoothingMode = Drawing2D.SmoothingMode.None
                    GrNew.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
                    GrNew.DrawImage(pz, New Rectangle(0, 0, cr.Width, cr.Height), roi.X, roi.Y, roi.Width, roi.Height, GraphicsUnit.Pixel)
                    GrNew.Dispose()
                    pzG.Dispose()
                    pz.Dispose()
                    ' The screen modes are reset here because this branch has not set them before
                    ' the hatch is drawn.
                    e.Graphics.CompositingMode = Drawing2D.CompositingMode.SourceCopy
                    e.Graphics.CompositingQuality = Drawing2D.CompositingQuality.HighSpeed
                    e.Graphics.PixelOffsetMode = Drawing2D.PixelOffsetMode.Half
                    e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.None
                    e.Graphics.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
                    e.Graphics.DrawImage(MainForm.bmpHatchBack(Zoom - 1), e.ClipRectangle, instR, GraphicsUnit.Pixel)
                    e.Graphics.CompositingMode = Drawing2D.CompositingMode.SourceOver
                    e.Graphics.DrawImage(bmpZoomed, e.ClipRectangle, srcR, GraphicsUnit.Pixel)
                    bmpZoomed.Dispose()
                    If DisplayGrid AndAlso Zoom >= 4 Then
                        e.Graphics.DrawImage(MainForm.bmpGrid(Zoom - 1), e.ClipRectangle, instR, GraphicsUnit.Pixel)
                    End If
                ' Tool 0 rebuilds bmpBuffer pixel by pixel from the current icon's stored colour
                ' and mask data, then draws it zoomed.
                Case 0 'キャプチャ
                    ' The icon header height counts the colour image and the mask together, as in
                    ' the ICO format, so the buffer is half that height.
                    bmpBuffer.Dispose()
                    With Icons.Item(strCurrentIcon)
                        intPallRate = CInt(.BIWidth * .BIHeight / 2)
                        bmpBuffer = New Bitmap(CInt(.BIWidth), CInt(.BIHeight / 2), System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                    End With
                    Dim PaintGr As Graphics = Graphics.FromImage(bmpBuffer)
                    PaintGr.CompositingMode = Drawing2D.CompositingMode.SourceOver
                    PaintGr.CompositingQuality = Drawing2D.CompositingQuality.HighSpeed
                    PaintGr.PixelOffsetMode = Drawing2D.PixelOffsetMode.None
                    PaintGr.SmoothingMode = Drawing2D.SmoothingMode.None
                    PaintGr.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor

                    ' bitmap_locked is another reference to the same bmpBuffer object, not a copy.
                    Dim bitmap_locked As Bitmap = bmpBuffer
                    Dim rect As Rectangle = New Rectangle(0, 0, _
                      bmpBuffer.Width, bmpBuffer.Height)

                    ' bitmap データのロックと、アクセスフォーマットの指定
                    ' PixelFormat.Format32bppArgb: アルファ付き ARGB フォーマット
                    Dim bitmap_data As System.Drawing.Imaging.BitmapData = _
                      bitmap_locked.LockBits(rect, _
                      System.Drawing.Imaging.ImageLockMode.WriteOnly, _
                      System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                    ' バイト数を算出するための値
                    ' ピクセル数を算出する
                    Dim num_pixels As Integer
                    ' Despite its name, num_pixels is the byte count, Height × Stride, so the loop
                    ' below walks bytes.
                    num_pixels = bitmap_data.Height * bitmap_data.Stride
                    Dim num_bytes As Integer = bitmap_data.Height * bitmap_data.Stride
                    ' 1ピクセルあたりのバイト数:
                    ' 例）PixelFormat.Format32bppArgb の場合 4bytes/pixel
                    Dim num_pixel_bytes As Integer = CInt(Fix(bitmap_data.Stride / bitmap_data.Width))
                    ' idx is the byte offset of each pixel in the locked buffer, in top-down row
                    ' order.
                    For idx As Integer = 0 To num_pixels - 1 Step num_pixel_bytes
                        ' 画素値の変更処理
                        Dim pos As Integer
                        Dim lineStart As Integer
                        Dim x As Integer
                        Dim dataIndex As Integer
                        Dim R As Byte
                        Dim G As Byte
                        Dim B As Byte
                        Dim A As Byte
                        Dim iconColor As Integer
                        ' Maps the top-down buffer position back to the icon's row order, where
                        ' rows are stored bottom-up as in a BMP image. For pixel k (row, col), pos
                        ' = W*H - k, because CInt rounds away the -0.25 left by dividing
                        ' num_bytes-1-idx by 4. Then x = col and dataIndex = (H-1-row)*W + col. With a
                        ' 16×16 icon, the top-left pixel k = 0 gives pos 256, x 0 and dataIndex 240, which
                        ' is the first pixel of the last stored row.
                        pos = CInt((num_bytes - 1 - idx) / num_pixel_bytes)
                        lineStart = pos - 1 - ((pos - 1) Mod bitmap_data.Width)
                        x = bitmap_data.Width - 1 - ((pos - 1) Mod bitmap_data.Width)
                        dataIndex = lineStart + x
                        With Icons.Item(strCurrentIcon)
                            ' For 24- and 32-bit icons, getIconColor returns a colour whose alpha
                            ' is kept unless the mask marks the pixel, which then becomes fully
                            ' transparent.
                            If .BIBitCnts = 24 OrElse .BIBitCnts = 32 Then
                                Dim clr As Color
                                clr = CType(.getIconColor(dataIndex), Color)
                                R = .getPaletteRed(clr)
                                G = .getPaletteGreen(clr)
                                B = .getPaletteBlue(clr)
                                If .getMaskData(dataIndex) = 0 Then
                                    A = .getPaletteAlpha(clr)
                                Else
                                    A = 0
                                End If
                            Else
                                iconColor = .getIconColor(dataIndex)
                                R = .getPaletteRed(iconColor)
                                G = .getPaletteGreen(iconColor)
                                B = .getPaletteBlue(iconColor)
                                If .getMaskData(dataIndex) = 0 Then
                                    A = 255
                                Else
                                    A = 0
                                End If
                            End If
                        End With
                        ' Format32bppArgb stores each pixel in memory as blue, green, red, alpha,
                        ' so the bytes are written in that order.
                        System.Runtime.InteropServices.Marshal.WriteByte(bitmap_data.Scan0, idx + 0, B)
                        System.Runtime.InteropServices.Marshal.WriteByte(bitmap_data.Scan0, idx + 1, G)
                        System.Runtime.InteropServices.Marshal.WriteByte(bitmap_data.Scan0, idx + 2, R)
                        System.Runtime.InteropServices.Marshal.WriteByte(bitmap_data.Scan0, idx + 3, A)
                    Next
                    ' bitmap データのロックを解除
                    bmpBuffer.UnlockBits(bitmap_data)

                    ' cr2 is the clip. The mapping that follows is the same one used by the other
                    ' tools.
                    Dim cr2 As Rectangle = e.ClipRectangle
                    Dim roi2 As Rectangle
                    Dim cr3 As Rectangle
                    Dim srcR As Rectangle
                    With Icons.Item(strCurrentIcon)
                        With roi2
                            .X = (HScrollBar1.Value + cr2.X) \ Zoom
                            .Y = (VScrollBar1.Value + cr2.Y) \ Zoom
                            .Width = cr2.Width \ Zoom
                            .Height = cr2.Height \ Zoom
                        End With
                        With cr3
                            .X = HScrollBar1.Value + cr2.X - roi2.X * Zoom
                            .Y = VScrollBar1.Value + cr2.Y - roi2.Y * Zoom
                            .Width = roi2.Width * Zoom
                            .Height = roi2.Height * Zoom
                        End With
                        srcR = cr3
                        With srcR
                            .Width = cr2.Width
                            .Height = cr2.Height
                        End With
                        If (HScrollBar1.Value + cr2.X) Mod Zoom <> 0 Then
                            roi2.Width = roi2.Width + 2
                            cr3.Width = cr3.Width + Zoom * 2
                        ElseIf cr2.Width Mod Zoom <> 0 Then
                            roi2.Width = roi2.Width + 1
                            cr3.Width = cr3.Width + Zoom
                        End If
                        If (VScrollBar1.Value + cr2.Y) Mod Zoom <> 0 Then
                            roi2.Height = roi2.Height + 2
                            cr3.Height = cr3.Height + Zoom * 2
                        ElseIf cr2.Height Mod Zoom <> 0 Then
                            roi2.Height = roi2.Height + 1
                            cr3.Height = cr3.Height + Zoom
                        End If
                    End With
                    Dim z2 As New Bitmap(cr3.Width, cr3.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                    Dim GrNew2 As Graphics = Graphics.FromImage(z2)
                    GrNew2.CompositingMode = Drawing2D.CompositingMode.SourceCopy
                    GrNew2.CompositingQuality = Drawing2D.CompositingQuality.HighSpeed
                    GrNew2.PixelOffsetMode = Drawing2D.PixelOffsetMode.Half
                    GrNew2.SmoothingMode = Drawing2D.SmoothingMode.None
                    GrNew2.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
                    GrNew2.DrawImage(bmpBuffer, New Rectangle(0, 0, cr3.Width, cr3.Height), roi2, GraphicsUnit.Pixel)
                    GrNew2.Dispose()
                    PaintGr.Dispose()
                    ' The hatch and grid sources use scroll value + clip position directly,
                    ' matching instR in the other branches.
                    e.Graphics.DrawImage(MainForm.bmpHatchBack(Zoom - 1), cr2, HScrollBar1.Value + cr2.X, VScrollBar1.Value + cr2.Y, cr2.Width, cr2.Height, GraphicsUnit.Pixel)
                    e.Graphics.CompositingMode = Drawing2D.CompositingMode.SourceOver
                    e.Graphics.DrawImage(z2, cr2, srcR, GraphicsUnit.Pixel)
                    z2.Dispose()
                    If DisplayGrid AndAlso Zoom >= 4 Then
                        e.Graphics.DrawImage(MainForm.bmpGrid(Zoom - 1), cr2, HScrollBar1.Value + cr2.X, VScrollBar1.Value + cr2.Y, cr2.Width, cr2.Height, GraphicsUnit.Pixel)
                    End If
                ' Any other tool simply redraws the zoomed bmpBuffer over the hatch background.
                Case Else
                    ' The clear fills the clip with the control colour before the hatch and image
                    ' cover it.
                    e.Graphics.Clear(SystemColors.ControlDark)
                    e.Graphics.CompositingMode = Drawing2D.CompositingMode.SourceCopy
                    e.Graphics.CompositingQuality = Drawing2D.CompositingQuality.HighSpeed
                    e.Graphics.PixelOffsetMode = Drawing2D.PixelOffsetMode.Half
                    e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.None
                    e.Graphics.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
                    Dim clip As Rectangle = e.ClipRectangle
                    Dim bi As MyIcon = Icons.Item(strCurrentIcon)
                    Dim roi As Rectangle
                    Dim cr As Rectangle
                    With roi
                        .X = (HScrollBar1.Value + clip.X) \ Zoom
                        .Y = (VScrollBar1.Value + clip.Y) \ Zoom
                        .Width = clip.Width \ Zoom
                        .Height = clip.Height \ Zoom
                    End With
                    With cr
                        .X = HScrollBar1.Value + clip.X - roi.X * Zoom
                        .Y = VScrollBar1.Value + clip.Y - roi.Y * Zoom
                        .Width = roi.Width * Zoom
                        .Height = roi.Height * Zoom
                    End With
                    Dim srcR As Rectangle = cr
                    With srcR
                        .Width = clip.Width
                        .Height = clip.Height
                    End With
                    If (HScrollBar1.Value + clip.X) Mod Zoom <> 0 Then
                        roi.Width = roi.Width + 2
                        cr.Width = cr.Width + Zoom * 2
                    ElseIf clip.Width Mod Zoom <> 0 Then
                        roi.Width = roi.Width + 1
                        cr.Width = cr.Width + Zoom
                    End If
                    If (VScrollBar1.Value + clip.Y) Mod Zoom <> 0 Then
                        roi.Height = roi.Height + 2
                        cr.Height = cr.Height + Zoom * 2
                    ElseIf clip.Height Mod Zoom <> 0 Then
                        roi.Height = roi.Height + 1
                        cr.Height = cr.Height + Zoom
                    End If
                    bi = Nothing
                    Dim bmpZoomed As New Bitmap(cr.Width, cr.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                    Dim GrNew As Graphics = Graphics.FromImage(bmpZoomed)
                    GrNew.CompositingMode = Drawing2D.CompositingMode.SourceCopy
                    GrNew.CompositingQuality = Drawing2D.CompositingQuality.HighSpeed
                    GrNew.PixelOffsetMode = Drawing2D.PixelOffsetMode.Half
                    GrNew.SmoothingMode = Drawing2D.SmoothingMode.None
                    GrNew.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
                    GrNew.DrawImage(bmpBuffer, New Rectangle(0, 0, cr.Width, cr.Height), roi, GraphicsUnit.Pixel)
                    GrNew.Dispose()
                    e.Graphics.DrawImage(MainForm.bmpHatchBack(Zoom - 1), clip, HScrollBar1.Value + clip.X, VScrollBar1.Value + clip.Y, clip.Width, clip.Height, GraphicsUnit.Pixel)
                    e.Graphics.CompositingMode = Drawing2D.CompositingMode.SourceOver
                    e.Graphics.DrawImage(bmpZoomed, clip, srcR, GraphicsUnit.Pixel)
                    bmpZoomed.Dispose()
                    If DisplayGrid AndAlso Zoom >= 4 Then
                        e.Graphics.DrawImage(MainForm.bmpGrid(Zoom - 1), clip, HScrollBar1.Value + clip.X, VScrollBar1.Value + clip.Y, clip.Width, clip.Height, GraphicsUnit.Pixel)
                    End If
            End Select
        Catch ex As Exception
            ' Any failure while painting is reported with its message. The paint event then ends
            ' without redrawing the rest.
            MessageBox.Show("以下のエラーが発生しました。" & vbCrLf & ex.Message, "アプリケーションエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

End Class
