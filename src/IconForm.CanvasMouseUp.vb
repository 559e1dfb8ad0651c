' Commits the shape being dragged on the icon canvas when the mouse button is released: a line for
' tools 8 to 10, a rectangle for 11 and 12, and an ellipse for 13 and 14. Line tools take the
' preview bitmap bmpLine as the new bmpBuffer. Rectangle and ellipse tools copy an area of
' bmpBuffer into a scratch bitmap, draw into it and write it back. Every shape is also traced
' through setCurrentColor at the same coordinates. Endpoints come from ptFirstPoint and
' ptSecondPoint, the extent from rctLineClip, the thickness from MainForm.MyListItem21, and the
' colour from CurrentColor or the transparency checkbox. Afterwards the handler refreshes the
' multi-icon view and the preview, then either switches tool 9 or 10 to tool 2 or 3 or ends the
' drag.
Imports System.Drawing.Imaging

Partial Friend Class IconForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shape work runs only when boMouseDown was set by the press. The view refresh, preview update
    ''' and tool reset after the shape block run on every release, whether or not anything was
    ''' drawn.
    ''' </summary>
    Private Sub MyPanel1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyPanel1.MouseUp

        Try
            ' Both coordinates are set to -1 on every release, before any tool check. The next
            ' drag then does not continue from the last point of this one.
            PreviousDrawPoint.X = -1
            PreviousDrawPoint.Y = -1

            ' Tools 4 and 5 are excluded here, so they draw nothing on release, skip RedoUndo and
            ' still get the view refresh and reset below.
            If boMouseDown = True AndAlso MainForm.CmdPaintTool <> 4 AndAlso MainForm.CmdPaintTool <> 5 Then

                Dim a As Integer
                Dim g As Graphics
                Dim xPos As Integer
                Dim YPos As Integer
                Dim xStep As Integer
                Dim yStep As Integer
                Dim Line_add_x As Integer
                Dim tmpRect As Rectangle
                Dim stk As Integer

                Select Case MainForm.CmdPaintTool

                    ' Tools 8, 9 and 10 share one rasteriser. They differ only after the Select,
                    ' where 9 and 10 hand over to tools 2 and 3 instead of ending the drag.
                    Case 8, 9, 10
                        YPos = 0
                        xPos = 0
                        a = 0

                        ' tmpRect has rctLineClip's corner and is one pixel wider and taller. That
                        ' size is the run and rise the accumulators below work with.
                        tmpRect.X = rctLineClip.X
                        tmpRect.Y = rctLineClip.Y
                        tmpRect.Width = rctLineClip.Width + 1
                        tmpRect.Height = rctLineClip.Height + 1

                        If bmpBuffer IsNot Nothing Then
                            bmpBuffer.Dispose()
                        End If

                        ' The old bmpBuffer is disposed before it is replaced, so the finished
                        ' line starts as a copy of the preview in bmpLine. The Graphics below
                        ' draws into that copy.
                        bmpBuffer = DirectCast(bmpLine.Clone, Bitmap) '描画中のラインをぶちこみ

                        g = Graphics.FromImage(bmpBuffer)
                        ' SourceCopy, no smoothing, a half-pixel offset and nearest-neighbour
                        ' interpolation keep pixels exact. With SourceCopy, a colour with alpha 0
                        ' replaces pixels instead of blending into them.
                        g.CompositingMode = Drawing2D.CompositingMode.SourceCopy
                        g.CompositingQuality = Drawing2D.CompositingQuality.HighSpeed
                        g.PixelOffsetMode = Drawing2D.PixelOffsetMode.Half
                        g.SmoothingMode = Drawing2D.SmoothingMode.None
                        g.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor

                        ' xStep and yStep are +1 or -1, so the loops walk from the first point to
                        ' the second whichever way the drag went. An equal coordinate counts as
                        ' +1.
                        If ptFirstPoint.X <= ptSecondPoint.X Then
                            xStep = 1
                        Else
                            xStep = -1
                        End If

                        If ptFirstPoint.Y <= ptSecondPoint.Y Then
                            yStep = 1
                        Else
                            yStep = -1
                        End If

                        ' Line_add_x is half the thickness, rounded down. Selected index 0 gives
                        ' thickness 1 and Line_add_x 0, and index 3 gives thickness 4 and
                        ' Line_add_x 2. stk carries the full thickness to setCurrentColor.
                        Line_add_x = CInt(Math.Truncate((MainForm.MyListItem21.SelectedIndex + 1) / 2))
                        stk = MainForm.MyListItem21.SelectedIndex + 1

                        ' When the clip is wider than tall, X is the major axis: it steps every
                        ' pixel and Y steps only when the accumulator overflows. A square or
                        ' taller clip takes the Y-major branch.
                        If tmpRect.Width > tmpRect.Height Then

                            ' The minor coordinate starts Line_add_x pixels in from the first
                            ' point, in the same direction as the major loop's start.
                            YPos = ptFirstPoint.Y + Line_add_x * yStep

                            ' Both branches are Bresenham-style accumulators over the major
                            ' axis, walked from Line_add_x inside each end, as the preview
                            ' draws it, with the span shortened to match. This
                            ' one starts a at minus the run and works in doubled units, so the
                            ' minor step falls halfway. For example, width 5, height 3 and
                            ' thickness 1 start a at -4, add 6 per pixel and step when a
                            ' exceeds 10, giving minor offsets 0,0,1,1,2.
                            If tmpRect.Width - Line_add_x * 2 < tmpRect.Height * 2 - Line_add_x * 4 Then
                                'ベリーショートライン(すっきり)

                                a = -Math.Abs(tmpRect.Width) + 1 + Line_add_x * 2

                                ' The loop runs from Line_add_x in from the first point to
                                ' Line_add_x in from the second. When the line is shorter than
                                ' twice Line_add_x, the start is past the end and VB runs no
                                ' passes.
                                For xPos = ptFirstPoint.X + Line_add_x * xStep To ptSecondPoint.X - Line_add_x * xStep Step xStep

                                    a += Math.Abs(tmpRect.Height) * 2 - Line_add_x * 4

                                    If a > Math.Abs(tmpRect.Width) * 2 - Line_add_x * 4 Then
                                        a -= Math.Abs(tmpRect.Width) * 2 - Line_add_x * 4
                                        YPos += yStep
                                    End If
                                    ' Each centre-path pixel is handed to setCurrentColor with the
                                    ' full thickness and Line mode.
                                    setCurrentColor(xPos, YPos, stk, enmDrawShapeMode.Line)
                                Next

                            Else
                                'ショートライン(カドがとんがる)

                                For xPos = ptFirstPoint.X + Line_add_x * xStep To ptSecondPoint.X - Line_add_x * xStep Step xStep

                                    ' In this branch, a keeps the 0 set above and counts in single
                                    ' units, so the first minor step comes later than in the
                                    ' doubled branch. For example, width 7, height 3 and thickness
                                    ' 1 add 3 per pixel and step when a exceeds 7, giving minor
                                    ' offsets 0,0,1,1,2,2,2.
                                    a += Math.Abs(tmpRect.Height) - Line_add_x * 2

                                    If a > Math.Abs(tmpRect.Width) - Line_add_x * 2 Then
                                        a -= Math.Abs(tmpRect.Width) - Line_add_x * 2
                                        YPos += yStep
                                    End If
                                    setCurrentColor(xPos, YPos, stk, enmDrawShapeMode.Line)
                                Next

                            End If

                        Else

                            ' Y-major mirror of the branch above: xPos starts Line_add_x in from
                            ' the first point, and YPos is the loop variable.
                            xPos = ptFirstPoint.X + Line_add_x * xStep

                            ' Same test with the axes swapped. For example, height 5, width 3 and
                            ' thickness 1 give 5 < 6, take the doubled branch, and produce X
                            ' offsets 0,0,1,1,2.
                            If tmpRect.Height - Line_add_x * 2 < tmpRect.Width * 2 - Line_add_x * 4 Then
                                'ベリーショートライン(すっきり)

                                a = -Math.Abs(tmpRect.Height) + 1 + Line_add_x * 2

                                ' As in the X-major loop, a span shorter than twice Line_add_x
                                ' gives no passes.
                                For YPos = ptFirstPoint.Y + Line_add_x * yStep To ptSecondPoint.Y - Line_add_x * yStep Step yStep

                                    a += Math.Abs(tmpRect.Width) * 2 - Line_add_x * 4

                                    If a > Math.Abs(tmpRect.Height) * 2 - Line_add_x * 4 Then
                                        a -= Math.Abs(tmpRect.Height) * 2 - Line_add_x * 4
                                        xPos += xStep
                                    End If
                                    setCurrentColor(xPos, YPos, stk, enmDrawShapeMode.Line)
                                Next

                            Else
                                'ショートライン(カドがとんがる)

                                For YPos = ptFirstPoint.Y + Line_add_x * yStep To ptSecondPoint.Y - Line_add_x * yStep Step yStep

                                    ' a is still 0 here. Height 7, width 3 and thickness 1 add 3
                                    ' per pixel, step X when a exceeds 7, and give X offsets
                                    ' 0,0,1,1,2,2,2.
                                    a += Math.Abs(tmpRect.Width) - Line_add_x * 2

                                    If a > Math.Abs(tmpRect.Height) - Line_add_x * 2 Then
                                        a -= Math.Abs(tmpRect.Height) - Line_add_x * 2
                                        xPos += xStep
                                    End If
                                    setCurrentColor(xPos, YPos, stk, enmDrawShapeMode.Line)
                                Next

                            End If

                        End If

                        ' After all pixels are set, compositing switches to SourceOver and the
                        ' tmpRect area of bmpBuffer is drawn through g onto bmpBuffer itself. g is
                        ' disposed after that.
                        g.CompositingMode = Drawing2D.CompositingMode.SourceOver
                        g.DrawImage(bmpBuffer, tmpRect, tmpRect, GraphicsUnit.Pixel)

                        g.Dispose()


                    ' Tool 11 draws an outline of the selected thickness and tool 12 a filled
                    ' rectangle. Both work on bmpBuffer as it stands, not on bmpLine.
                    Case 11, 12

                        ' The settings match the line branch. This g receives the finished
                        ' bmpSquare at the end of the case.
                        g = Graphics.FromImage(bmpBuffer)

                        g.CompositingMode = Drawing2D.CompositingMode.SourceCopy
                        g.CompositingQuality = Drawing2D.CompositingQuality.HighSpeed
                        g.PixelOffsetMode = Drawing2D.PixelOffsetMode.Half
                        g.SmoothingMode = Drawing2D.SmoothingMode.None
                        g.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor

                        Dim canvasIcon As MyIcon = DirectCast(Icons(strCurrentIcon), MyIcon)
                        Dim canvasRect As Rectangle

                        canvasRect.X = 0
                        canvasRect.Y = 0
                        canvasRect.Width = (canvasIcon.BIWidth * Zoom)
                        canvasRect.Height = (canvasIcon.BIHeight / 2) * Zoom
                        canvasIcon = Nothing

                        ' bmpSquare is a field that outlives this handler. The one from the
                        ' previous release is disposed here before a new one is made.
                        If bmpSquare IsNot Nothing Then
                            bmpSquare.Dispose()
                        End If

                        ' squareRect's corner is the smaller X and the smaller Y of the two
                        ' points, so the result does not depend on which corner the drag began at.
                        ' Its size is rctLineClip's plus one.
                        Dim squareRect As Rectangle

                        If ptFirstPoint.X <= ptSecondPoint.X Then
                            squareRect.X = ptFirstPoint.X
                        Else
                            squareRect.X = ptSecondPoint.X
                        End If

                        If ptFirstPoint.Y <= ptSecondPoint.Y Then
                            squareRect.Y = ptFirstPoint.Y
                        Else
                            squareRect.Y = ptSecondPoint.Y
                        End If

                        squareRect.Width = rctLineClip.Width + 1
                        squareRect.Height = rctLineClip.Height + 1

                        ' bmpSquare covers exactly squareRect in 32-bit ARGB, so the alpha written
                        ' by a transparent brush or pen is kept.
                        bmpSquare = New Bitmap(squareRect.Width, squareRect.Height, PixelFormat.Format32bppArgb)

                        Dim g2 As Graphics

                        g2 = Graphics.FromImage(bmpSquare)

                        ' g2 copies instead of blending. The copy below and any transparent brush
                        ' or pen therefore replace pixels; under SourceOver, alpha 0 would leave
                        ' them unchanged.
                        g2.CompositingMode = Drawing2D.CompositingMode.SourceCopy
                        g2.CompositingQuality = Drawing2D.CompositingQuality.HighSpeed

                        g2.SmoothingMode = Drawing2D.SmoothingMode.None
                        ' bmpSquare is filled from that area of bmpBuffer first, so pixels the
                        ' outline does not touch come back unchanged when it is written back.
                        g2.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
                        'コピー返し高速化
                        g2.DrawImage(bmpBuffer, New Rectangle(0, 0, bmpSquare.Width, bmpSquare.Height), squareRect.X, squareRect.Y, squareRect.Width, squareRect.Height, GraphicsUnit.Pixel)

                        ' A 1-pixel side becomes 2 only for the GDI+ calls. bmpSquare keeps the
                        ' true size, so the extra column or row falls outside the bitmap.
                        Dim gdiRect As Rectangle = squareRect

                        If squareRect.Width = 1 Then
                            gdiRect.Width = 2
                        End If
                        If squareRect.Height = 1 Then
                            gdiRect.Height = 2
                        End If

                        ' Tool 11 outlines the rectangle; the Else branch fills it for tool 12.
                        If MainForm.CmdPaintTool = 11 Then
                            '長方線

                            Dim Asize As Integer

                            ' Within this branch the tool is 11, so Asize is the selected
                            ' thickness.
                            If MainForm.CmdPaintTool = 11 Then
                                Asize = MainForm.MyListItem21.SelectedIndex + 1
                            Else
                                Asize = 1
                            End If

                            ' When either side is no longer than the thickness, the outline would
                            ' cover the whole rectangle, so it is filled instead. For example,
                            ' Asize 3 with a 3 by 10 rectangle fills.
                            If squareRect.Width <= Asize OrElse squareRect.Height <= Asize Then

                                Dim myBrush As Brush

                                If frmCurrentColorForm.ChkTransparent.Checked = False Then
                                    myBrush = New SolidBrush(CurrentColor)
                                Else
                                    myBrush = New SolidBrush(Color.FromArgb(0, 0, 0, 0))
                                End If

                                g2.FillRectangle(myBrush, New Rectangle(0, 0, gdiRect.Width, gdiRect.Height))

                                ' Every pixel of squareRect is passed to setCurrentColor at size 1
                                ' in Square mode, column by column.
                                For x As Integer = squareRect.X To squareRect.X + squareRect.Width - 1
                                    For y As Integer = squareRect.Y To squareRect.Y + squareRect.Height - 1
                                        setCurrentColor(x, y, 1, enmDrawShapeMode.Square)
                                    Next
                                Next
                                myBrush.Dispose()
                            Else

                                Dim myPen As Pen

                                ' The pen is Asize wide, in CurrentColor or in alpha 0 when
                                ' transparency is checked.
                                If frmCurrentColorForm.ChkTransparent.Checked = False Then
                                    myPen = New Pen(CurrentColor, Asize)
                                Else
                                    myPen = New Pen(Color.FromArgb(0, 0, 0, 0), Asize)
                                End If

                                ' Inset alignment keeps a thick pen inside the rectangle's bounds,
                                ' so the edge stays within bmpSquare.
                                myPen.Alignment = Drawing2D.PenAlignment.Inset

                                ' A 1-pixel DrawRectangle covers width+1 by height+1 pixels, so
                                ' the rectangle is shrunk by one to fit bmpSquare. Inset pens
                                ' wider than one use the full size.
                                If Asize = 1 Then
                                    g2.DrawRectangle(myPen, New Rectangle(0, 0, gdiRect.Width - 1, gdiRect.Height - 1))
                                Else
                                    g2.DrawRectangle(myPen, New Rectangle(0, 0, gdiRect.Width, gdiRect.Height))
                                End If

                                Dim curIcon As MyIcon = DirectCast(Icons(strCurrentIcon), MyIcon)
                                Dim x As Integer
                                Dim y As Integer

                                ' The top and bottom edges are stamped Asize at a time, and x
                                ' stops Asize short of the right edge. For example, X 0, width 10,
                                ' height 10 and Asize 3 run x from 0 to 7, with the bottom row at
                                ' Y+7.
                                For x = squareRect.X To squareRect.X + squareRect.Width - Asize
                                    y = squareRect.Y
                                    setCurrentColor(x, y, Asize, enmDrawShapeMode.Square)
                                    y = squareRect.Y + squareRect.Height - Asize
                                    setCurrentColor(x, y, Asize, enmDrawShapeMode.Square)

                                Next

                                ' The left and right edges are stamped the same way at X and
                                ' X+Width-Asize. The corners are stamped by both loops.
                                For y = squareRect.Y To squareRect.Y + squareRect.Height - Asize
                                    x = squareRect.X
                                    setCurrentColor(x, y, Asize, enmDrawShapeMode.Square)
                                    x = squareRect.X + squareRect.Width - Asize
                                    setCurrentColor(x, y, Asize, enmDrawShapeMode.Square)
                                Next
                                curIcon = Nothing

                                myPen.Dispose()
                            End If

                        Else
                            '長方塗り
                            Dim myBrush As Brush
                            ' Tool 12 fills with CurrentColor, or with alpha 0 when transparency
                            ' is checked; SourceCopy then clears the area.
                            If frmCurrentColorForm.ChkTransparent.Checked = False Then
                                myBrush = New SolidBrush(CurrentColor)
                            Else
                                myBrush = New SolidBrush(Color.FromArgb(0, 0, 0, 0))
                            End If

                            g2.FillRectangle(myBrush, New Rectangle(0, 0, gdiRect.Width, gdiRect.Height))
                            myBrush.Dispose()

                            ' Tool 12 passes every pixel to setCurrentColor at size 1, the same
                            ' way as the degenerate outline above.
                            For x As Integer = squareRect.X To squareRect.X + squareRect.Width - 1
                                For y As Integer = squareRect.Y To squareRect.Y + squareRect.Height - 1
                                    setCurrentColor(x, y, 1, enmDrawShapeMode.Square)
                                Next
                            Next

                        End If

                        g2.Dispose()
                        ' bmpSquare is written back at squareRect through g, which is still
                        ' SourceCopy, so the whole area is replaced, transparent pixels included.
                        ' bmpSquare is kept, not disposed.
                        g.DrawImage(bmpSquare, New Rectangle(squareRect.X, squareRect.Y, squareRect.Width, squareRect.Height), 0, 0, bmpSquare.Width, bmpSquare.Height, GraphicsUnit.Pixel)

                        g.Dispose()


                    ' Tool 13 outlines an ellipse at the selected thickness. Tool 14 fills one and
                    ' uses thickness 1.
                    Case 13, 14
                        Dim g2 As Graphics
                        Dim bmpCircle As Bitmap
                        Dim myPen As Pen
                        Dim LNG As Integer
                        Dim decision As Integer
                        Dim ji As Integer
                        Dim yi As Integer
                        Dim endX As Integer
                        Dim endY As Integer
                        Dim curY As Integer
                        Dim Aline As Integer
                        Dim AlineHalf As Integer
                        Dim canvasRect As Rectangle
                        Dim copyRect As Rectangle
                        Dim tmpRect2 As Rectangle

                        Dim a2 As Integer
                        Dim b2 As Integer
                        Dim bb As Integer
                        Dim aa As Integer
                        Dim SX As Integer
                        Dim SY As Integer
                        Dim HX As Integer
                        Dim HY As Integer
                        Dim offsetLimit As Integer

                        ' These are the same pixel-exact settings as the other branches. g later
                        ' receives bmpCircle.
                        g = Graphics.FromImage(bmpBuffer)

                        g.CompositingMode = Drawing2D.CompositingMode.SourceCopy
                        g.CompositingQuality = Drawing2D.CompositingQuality.HighSpeed
                        g.PixelOffsetMode = Drawing2D.PixelOffsetMode.Half
                        g.SmoothingMode = Drawing2D.SmoothingMode.None
                        g.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor

                        Dim canvasIcon As MyIcon = DirectCast(Icons(strCurrentIcon), MyIcon)
                        canvasRect.X = 0
                        canvasRect.Y = 0

                        canvasRect.Width = CInt(canvasIcon.BIWidth * Zoom)
                        canvasRect.Height = CInt((canvasIcon.BIHeight / 2) * Zoom)
                        canvasIcon = Nothing

                        ' This one-pixel pen is used only by tool 14, to draw the fill lines
                        ' inside bmpCircle.
                        If frmCurrentColorForm.ChkTransparent.Checked = False Then
                            myPen = New Pen(CurrentColor, 1)
                        Else
                            myPen = New Pen(Color.FromArgb(0, 0, 0, 0), 1)
                        End If

                        ' copyRect reaches rctLineClip's width and height on each side of the
                        ' smaller X and Y, so it spans 2W+1 by 2H+1 around that point.
                        If ptFirstPoint.X <= ptSecondPoint.X Then
                            copyRect.X = ptFirstPoint.X - rctLineClip.Width
                        Else
                            copyRect.X = ptSecondPoint.X - rctLineClip.Width
                        End If

                        If ptFirstPoint.Y <= ptSecondPoint.Y Then
                            copyRect.Y = ptFirstPoint.Y - rctLineClip.Height
                        Else
                            copyRect.Y = ptSecondPoint.Y - rctLineClip.Height
                        End If

                        copyRect.Width = rctLineClip.Width * 2 + 1
                        copyRect.Height = rctLineClip.Height * 2 + 1

                        ' A zero extent would give a 1-pixel copy. It is widened to 3 and moved
                        ' back by one, so the centre stays in the middle. tmpRect2 gets the
                        ' matching minimum of 2 below, which gives radius 1.
                        If copyRect.Width < 3 Then
                            copyRect.X -= 1
                            copyRect.Width = 3
                        End If

                        If copyRect.Height < 3 Then
                            copyRect.Y -= 1
                            copyRect.Height = 3
                        End If

                        ' Thickness is the selected index plus one for tool 13 and always 1 for
                        ' tool 14.
                        If MainForm.CmdPaintTool = 13 Then
                            Aline = MainForm.MyListItem21.SelectedIndex + 1
                        Else
                            Aline = 1
                        End If

                        ' AlineHalf is half the thickness, rounded down. copyRect grows by it on
                        ' every side, and each DrawShape position adds it, so stamps at the
                        ' extreme points stay inside bmpCircle. For tool 14 it is 0.
                        AlineHalf = CInt(Math.Truncate(Aline / 2))
                        copyRect.X -= AlineHalf
                        copyRect.Y -= AlineHalf
                        copyRect.Width += AlineHalf * 2
                        copyRect.Height += AlineHalf * 2

                        ' bmpCircle is local to this case and is filled from bmpBuffer first, like
                        ' bmpSquare, so untouched pixels return unchanged.
                        bmpCircle = New Bitmap(copyRect.Width, copyRect.Height, PixelFormat.Format32bppArgb)

                        g2 = Graphics.FromImage(bmpCircle)

                        g2.CompositingMode = Drawing2D.CompositingMode.SourceCopy
                        g2.CompositingQuality = Drawing2D.CompositingQuality.HighSpeed

                        g2.SmoothingMode = Drawing2D.SmoothingMode.None
                        g2.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor

                        g2.DrawImage(bmpBuffer, New Rectangle(0, 0, bmpCircle.Width, bmpCircle.Height), copyRect.X, copyRect.Y, copyRect.Width, copyRect.Height, GraphicsUnit.Pixel)

                        ' tmpRect2 starts one past the smaller X and Y and is twice the point
                        ' differences in size. So tmpRect2.X - 1 and tmpRect2.Y - 1 are the
                        ' centre, and half the size gives the radii. For example, points (5,5) and
                        ' (8,7) give (6,6,6,4), centre (5,5), and radii 3 and 2.
                        If ptFirstPoint.X <= ptSecondPoint.X Then
                            If ptFirstPoint.Y <= ptSecondPoint.Y Then
                                tmpRect2.X = ptFirstPoint.X + 1
                                tmpRect2.Y = ptFirstPoint.Y + 1
                                tmpRect2.Width = (ptSecondPoint.X - ptFirstPoint.X) * 2
                                tmpRect2.Height = (ptSecondPoint.Y - ptFirstPoint.Y) * 2
                            Else
                                tmpRect2.X = ptFirstPoint.X + 1
                                tmpRect2.Y = ptSecondPoint.Y + 1
                                tmpRect2.Width = (ptSecondPoint.X - ptFirstPoint.X) * 2
                                tmpRect2.Height = (ptFirstPoint.Y - ptSecondPoint.Y) * 2
                            End If
                        Else
                            If ptFirstPoint.Y <= ptSecondPoint.Y Then
                                tmpRect2.X = ptSecondPoint.X + 1
                                tmpRect2.Y = ptFirstPoint.Y + 1
                                tmpRect2.Width = (ptFirstPoint.X - ptSecondPoint.X) * 2
                                tmpRect2.Height = (ptSecondPoint.Y - ptFirstPoint.Y) * 2
                            Else
                                tmpRect2.X = ptSecondPoint.X + 1
                                tmpRect2.Y = ptSecondPoint.Y + 1
                                tmpRect2.Width = (ptFirstPoint.X - ptSecondPoint.X) * 2
                                tmpRect2.Height = (ptFirstPoint.Y - ptSecondPoint.Y) * 2
                            End If
                        End If

                        ' The minimum of 2 keeps both radii at 1 or more, which matches the
                        ' widened copyRect.
                        If tmpRect2.Width < 2 Then
                            tmpRect2.Width = 2
                        End If
                        If tmpRect2.Height < 2 Then
                            tmpRect2.Height = 2
                        End If

                        Dim brushColor As SolidBrush

                        If frmCurrentColorForm.ChkTransparent.Checked = False Then
                            brushColor = New SolidBrush(CurrentColor)
                        Else
                            brushColor = New SolidBrush(Color.FromArgb(0, 0, 0, 0))
                        End If

                        ' qb and qc are the radii, used as the centre's position inside bmpCircle
                        ' before the AlineHalf margin is added. The widths are even here, so the
                        ' division is exact.
                        Dim qb As Integer = CInt((tmpRect2.Width) / 2)
                        Dim qc As Integer = CInt((tmpRect2.Height) / 2)

                        SX = CInt((tmpRect2.Width) / 2)
                        SY = CInt((tmpRect2.Height) / 2)
                        ' aa and bb are the squared radii that weight the midpoint decision terms
                        ' in both regions.
                        aa = SX * SX
                        bb = SY * SY

                        If SX > 0 And SY > 0 Then
                            ' This is region 1 of a midpoint ellipse. b2 is the X offset and
                            ' starts at the X radius, and a2 is the Y offset. Y moves one step
                            ' per pass, and X drops by one when decision is positive. The loop runs
                            ' while a2 <= b2*bb/aa, the part of the curve steeper than 45
                            ' degrees, and offsetLimit is recomputed whenever b2 changes.
                            b2 = SX
                            a2 = 0
                            ' 描画する開始位置
                            decision = bb * (-2 * b2 + 1) + 2 * aa
                            ' offsetLimit is where the slope reaches -1 for the current b2; CInt
                            ' rounds half to even. For radii 3 and 2, decision starts at -2 and
                            ' the limit at 1. The loop plots (3,0) and (3,1), b2 drops to 2, and
                            ' it ends at a2 = 2.
                            offsetLimit = CInt(b2 * bb / aa)
                            Do While a2 <= offsetLimit

                                ' Each point is stamped into bmpCircle in all four quadrants with
                                ' the thickness and Circle mode, shifted by the AlineHalf margin.
                                DrawShape(g2, brushColor, qb + b2 + AlineHalf, qc + a2 + AlineHalf, Aline, enmDrawShapeMode.Circle)
                                DrawShape(g2, brushColor, qb + b2 + AlineHalf, qc - a2 + AlineHalf, Aline, enmDrawShapeMode.Circle)
                                DrawShape(g2, brushColor, qb - b2 + AlineHalf, qc + a2 + AlineHalf, Aline, enmDrawShapeMode.Circle)
                                DrawShape(g2, brushColor, qb - b2 + AlineHalf, qc - a2 + AlineHalf, Aline, enmDrawShapeMode.Circle)
                                ' For tool 14, one-pixel vertical lines join the upper and lower
                                ' points at this column and at the column one step toward the
                                ' centre. The ellipse fills as it is traced, and because AlineHalf
                                ' is 0 the lines meet the stamps.
                                If MainForm.CmdPaintTool = 14 Then
                                    g2.DrawLine(myPen, qb + b2, qc + a2, qb + b2, qc - a2)
                                    g2.DrawLine(myPen, qb - b2, qc + a2, qb - b2, qc - a2)
                                    g2.DrawLine(myPen, qb + b2 - 1, qc + a2, qb + b2 - 1, qc - a2)
                                    g2.DrawLine(myPen, qb - b2 + 1, qc + a2, qb - b2 + 1, qc - a2)
                                End If

                                Dim curIcon As MyIcon = DirectCast(Icons(strCurrentIcon), MyIcon)

                                ' The same four points go to setCurrentColor in canvas coordinates
                                ' around the centre. These outline calls are not range-checked.
                                HX = tmpRect2.X - 1 + b2
                                HY = tmpRect2.Y - 1 + a2
                                setCurrentColor(HX, HY, Aline, enmDrawShapeMode.Circle)

                                HX = tmpRect2.X - 1 + b2
                                HY = tmpRect2.Y - 1 - a2
                                setCurrentColor(HX, HY, Aline, enmDrawShapeMode.Circle)

                                HX = tmpRect2.X - 1 - b2
                                HY = tmpRect2.Y - 1 + a2
                                setCurrentColor(HX, HY, Aline, enmDrawShapeMode.Circle)

                                HX = tmpRect2.X - 1 - b2
                                HY = tmpRect2.Y - 1 - a2
                                setCurrentColor(HX, HY, Aline, enmDrawShapeMode.Circle)

                                ' The canvas fill sets each pixel of the column between the upper
                                ' and lower points at size 1. Pixels are kept only if X is within
                                ' 0 to BIWidth-1 and Y is from 0 up to below half of BIHeight.
                                If MainForm.CmdPaintTool = 14 Then

                                    For HY = tmpRect2.Y - 1 - a2 To tmpRect2.Y - 1 + a2
                                        If HY >= 0 AndAlso HY < curIcon.BIHeight / 2 Then
                                            HX = tmpRect2.X - 1 + b2
                                            If HX >= 0 AndAlso HX <= curIcon.BIWidth - 1 Then
                                                setCurrentColor(HX, HY, 1, enmDrawShapeMode.Square)
                                            End If
                                            HX = tmpRect2.X - 1 - b2
                                            If HX >= 0 AndAlso HX <= curIcon.BIWidth - 1 Then setCurrentColor(HX, HY, 1, enmDrawShapeMode.Square)

                                        End If
                                    Next

                                End If

                                ' This second pass fills the column one step toward the centre on
                                ' each side, matching the extra DrawLine calls in bmpCircle.
                                If MainForm.CmdPaintTool = 14 Then

                                    For HY = tmpRect2.Y - 1 - a2 To tmpRect2.Y - 1 + a2
                                        If HY >= 0 AndAlso HY < curIcon.BIHeight / 2 Then
                                            HX = tmpRect2.X - 1 + b2 - 1
                                            If HX >= 0 AndAlso HX <= curIcon.BIWidth - 1 Then setCurrentColor(HX, HY, 1, enmDrawShapeMode.Square)

                                            HX = tmpRect2.X - 1 - b2 + 1
                                            If HX >= 0 AndAlso HX <= curIcon.BIWidth - 1 Then setCurrentColor(HX, HY, 1, enmDrawShapeMode.Square)

                                        End If
                                    Next

                                End If

                                curIcon = Nothing

                                ' A positive decision moves X one step toward the centre and
                                ' recomputes offsetLimit for the new b2. Y advances on every pass.
                                If decision > 0 Then
                                    decision = decision + (bb * (-4 * b2 + 4) + aa * (4 * a2 + 6))
                                    b2 = b2 - 1
                                    offsetLimit = CInt(b2 * bb / aa)
                                Else
                                    decision = decision + aa * (4 * a2 + 6)
                                End If
                                a2 = a2 + 1
                            Loop

                            ' y側一部完了
                            ji = b2
                            ' ji and LNG keep region 1's last X offset and yi its next Y offset.
                            ' They bound the gap fill after region 2.
                            LNG = b2
                            yi = a2
                            ' Region 2 starts at the top, with X offset 0 and Y offset equal
                            ' to the Y radius. X moves every pass and Y drops when decision is
                            ' positive, until b2 exceeds a2*aa/bb.
                            b2 = 0
                            a2 = SY
                            ' まだ完了していない部分を更新
                            decision = 2 * bb + aa * (-2 * a2 + 1)
                            ' For radii 3 and 2, decision starts at -19 and the limit is CInt(4.5)
                            ' = 4. The loop plots (0,2), (1,2) and (2,1), then stops when b2
                            ' reaches 3 against a limit of 0.
                            offsetLimit = CInt(a2 * aa / bb)
                            Do While b2 <= offsetLimit
                                ' 描画
                                DrawShape(g2, brushColor, qb + b2 + AlineHalf, qc + a2 + AlineHalf, Aline, enmDrawShapeMode.Circle)
                                DrawShape(g2, brushColor, qb + b2 + AlineHalf, qc - a2 + AlineHalf, Aline, enmDrawShapeMode.Circle)
                                DrawShape(g2, brushColor, qb - b2 + AlineHalf, qc + a2 + AlineHalf, Aline, enmDrawShapeMode.Circle)
                                DrawShape(g2, brushColor, qb - b2 + AlineHalf, qc - a2 + AlineHalf, Aline, enmDrawShapeMode.Circle)
                                If MainForm.CmdPaintTool = 14 Then
                                    g2.DrawLine(myPen, qb + b2, qc + a2, qb + b2, qc - a2)
                                    g2.DrawLine(myPen, qb - b2, qc + a2, qb - b2, qc - a2)
                                End If

                                ' The canvas outline repeats region 1's four calls. Region 2's
                                ' fill below covers only the columns at plus and minus b2.
                                Dim curIcon As MyIcon = DirectCast(Icons(strCurrentIcon), MyIcon)

                                HX = tmpRect2.X - 1 + b2
                                HY = tmpRect2.Y - 1 + a2
                                setCurrentColor(HX, HY, Aline, enmDrawShapeMode.Circle)

                                HX = tmpRect2.X - 1 + b2
                                HY = tmpRect2.Y - 1 - a2
                                setCurrentColor(HX, HY, Aline, enmDrawShapeMode.Circle)

                                HX = tmpRect2.X - 1 - b2
                                HY = tmpRect2.Y - 1 + a2
                                setCurrentColor(HX, HY, Aline, enmDrawShapeMode.Circle)

                                HX = tmpRect2.X - 1 - b2
                                HY = tmpRect2.Y - 1 - a2
                                setCurrentColor(HX, HY, Aline, enmDrawShapeMode.Circle)

                                If MainForm.CmdPaintTool = 14 Then

                                    For HY = tmpRect2.Y - 1 - a2 To tmpRect2.Y - 1 + a2
                                        If HY >= 0 AndAlso HY < curIcon.BIHeight / 2 Then
                                            HX = tmpRect2.X - 1 + b2
                                            If HX >= 0 AndAlso HX <= curIcon.BIWidth - 1 Then setCurrentColor(HX, HY, 1, enmDrawShapeMode.Square)

                                            HX = tmpRect2.X - 1 - b2
                                            If HX >= 0 AndAlso HX <= curIcon.BIWidth - 1 Then setCurrentColor(HX, HY, 1, enmDrawShapeMode.Square)

                                        End If
                                    Next

                                End If

                                curIcon = Nothing

                                ' A positive decision moves Y one step toward the centre and
                                ' recomputes offsetLimit. X advances on every pass.
                                If decision > 0 Then
                                    ' y側の更新
                                    decision = decision + (bb * (4 * b2 + 6) + aa * (-4 * a2 + 4))
                                    a2 = a2 - 1
                                    offsetLimit = CInt(a2 * aa / bb)
                                Else
                                    ' y側は更新の必要なし
                                    decision = decision + bb * (4 * b2 + 6)
                                End If
                                b2 = b2 + 1
                            Loop

                            ' endY, curY and endX keep where region 2 stopped, for the gap fill
                            ' below.
                            endY = a2
                            curY = a2
                            endX = b2

                            ' Gaps where the two regions meet are filled here: a column just
                            ' outside region 1's last X for a taller ellipse, or a row just
                            ' outside region 2's last Y for a wider one. Equal radii add nothing.
                            If SY > SX Then

                                ' Points at X offset ji+1 are stamped from region 2's final Y
                                ' offset down to region 1's final one. The block is skipped when
                                ' that range is empty.
                                If curY - yi >= 0 Then
                                    Do While curY >= yi
                                        DrawShape(g2, brushColor, qb + ji + 1 + AlineHalf, qc + curY + AlineHalf, Aline, enmDrawShapeMode.Circle)
                                        DrawShape(g2, brushColor, qb + ji + 1 + AlineHalf, qc - curY + AlineHalf, Aline, enmDrawShapeMode.Circle)
                                        DrawShape(g2, brushColor, qb - ji - 1 + AlineHalf, qc + curY + AlineHalf, Aline, enmDrawShapeMode.Circle)
                                        DrawShape(g2, brushColor, qb - ji - 1 + AlineHalf, qc - curY + AlineHalf, Aline, enmDrawShapeMode.Circle)

                                        ' The fill line is drawn at ji, not ji+1, and the canvas
                                        ' fill below uses the same column.
                                        If MainForm.CmdPaintTool = 14 Then
                                            g2.DrawLine(myPen, qb + ji, qc - curY, qb + ji, qc + curY)
                                        End If

                                        Dim curIcon As MyIcon = DirectCast(Icons(strCurrentIcon), MyIcon)

                                        ' The canvas outline uses the same ji+1 offsets. The fill
                                        ' pass is range-checked as in the regions above.
                                        HX = tmpRect2.X - 1 + ji + 1
                                        HY = tmpRect2.Y - 1 + curY
                                        setCurrentColor(HX, HY, Aline, enmDrawShapeMode.Circle)

                                        HX = tmpRect2.X - 1 + ji + 1
                                        HY = tmpRect2.Y - 1 - curY
                                        setCurrentColor(HX, HY, Aline, enmDrawShapeMode.Circle)

                                        HX = tmpRect2.X - 1 - ji - 1
                                        HY = tmpRect2.Y - 1 + curY
                                        setCurrentColor(HX, HY, Aline, enmDrawShapeMode.Circle)

                                        HX = tmpRect2.X - 1 - ji - 1
                                        HY = tmpRect2.Y - 1 - curY
                                        setCurrentColor(HX, HY, Aline, enmDrawShapeMode.Circle)

                                        If MainForm.CmdPaintTool = 14 Then

                                            For HY = tmpRect2.Y - 1 - curY To tmpRect2.Y - 1 + curY
                                                If HY >= 0 AndAlso HY < curIcon.BIHeight / 2 Then
                                                    HX = tmpRect2.X - 1 + ji
                                                    If HX >= 0 AndAlso HX <= curIcon.BIWidth - 1 Then

                                                        setCurrentColor(HX, HY, 1, enmDrawShapeMode.Square)
                                                    End If

                                                End If
                                            Next

                                        End If

                                        curIcon = Nothing

                                        curY = curY - 1
                                    Loop
                                End If

                            ElseIf SY < SX Then

                                ' Points at Y offset endY+1 are stamped from region 1's last X
                                ' offset down to region 2's. For radii 3 and 2, LNG 2 minus endX 3
                                ' is negative, so nothing is added.
                                If LNG - endX >= 0 Then
                                    Do While LNG >= endX

                                        DrawShape(g2, brushColor, qb + LNG + AlineHalf, qc + endY + 1 + AlineHalf, Aline, enmDrawShapeMode.Circle)
                                        DrawShape(g2, brushColor, qb - LNG + AlineHalf, qc + endY + 1 + AlineHalf, Aline, enmDrawShapeMode.Circle)
                                        DrawShape(g2, brushColor, qb + LNG + AlineHalf, qc - endY - 1 + AlineHalf, Aline, enmDrawShapeMode.Circle)
                                        DrawShape(g2, brushColor, qb - LNG + AlineHalf, qc - endY - 1 + AlineHalf, Aline, enmDrawShapeMode.Circle)

                                        If MainForm.CmdPaintTool = 14 Then
                                            ' The fill line runs horizontally at endY, not endY+1,
                                            ' matching the canvas fill below.
                                            g2.DrawLine(myPen, qb - LNG, qc + endY, qb + LNG, qc + endY)
                                        End If

                                        Dim curIcon As MyIcon = DirectCast(Icons(strCurrentIcon), MyIcon)

                                        HX = tmpRect2.X - 1 + LNG
                                        HY = tmpRect2.Y - 1 + endY + 1
                                        setCurrentColor(HX, HY, Aline, enmDrawShapeMode.Circle)

                                        HX = tmpRect2.X - 1 - LNG
                                        HY = tmpRect2.Y - 1 + endY + 1
                                        setCurrentColor(HX, HY, Aline, enmDrawShapeMode.Circle)

                                        HX = tmpRect2.X - 1 + LNG
                                        HY = tmpRect2.Y - 1 - endY - 1
                                        setCurrentColor(HX, HY, Aline, enmDrawShapeMode.Circle)

                                        HX = tmpRect2.X - 1 - LNG
                                        HY = tmpRect2.Y - 1 - endY - 1
                                        setCurrentColor(HX, HY, Aline, enmDrawShapeMode.Circle)

                                        If MainForm.CmdPaintTool = 14 Then

                                            ' The canvas fill walks X across the row at endY and
                                            ' keeps only pixels inside the icon's width and half
                                            ' of BIHeight.
                                            For HX = tmpRect2.X - 1 - LNG To tmpRect2.X - 1 + LNG
                                                If HX >= 0 AndAlso HX <= curIcon.BIWidth - 1 Then
                                                    HY = tmpRect2.Y - 1 + endY
                                                    If HY >= 0 AndAlso HY < curIcon.BIHeight / 2 Then
                                                        setCurrentColor(HX, HY, 1, enmDrawShapeMode.Square)
                                                    End If
                                                End If
                                            Next

                                        End If

                                        curIcon = Nothing

                                        LNG = LNG - 1
                                    Loop
                                End If

                            End If

                        End If

                        ' The pen, brush and scratch Graphics are released before bmpCircle is
                        ' written back.
                        myPen.Dispose()
                        brushColor.Dispose()

                        g2.Dispose()
                        ' bmpCircle replaces the copyRect area of bmpBuffer through g in
                        ' SourceCopy. Unlike bmpSquare, it is disposed right away.
                        g.DrawImage(bmpCircle, New Rectangle(copyRect.X, copyRect.Y, copyRect.Width, copyRect.Height), 0, 0, bmpCircle.Width, bmpCircle.Height, GraphicsUnit.Pixel)
                        bmpCircle.Dispose()

                        g.Dispose()

                End Select

                ' RedoUndo is skipped for tools 9 and 10, which continue as tools 2 and 3 below,
                ' and for tool 15. Tools 4 and 5 never reach this point.
                If MainForm.CmdPaintTool <> 9 _
                        AndAlso MainForm.CmdPaintTool <> 10 _
                        AndAlso MainForm.CmdPaintTool <> 4 _
                        AndAlso MainForm.CmdPaintTool <> 5 _
                        AndAlso MainForm.CmdPaintTool <> 15 Then
                    RedoUndo()
                End If

            End If

            ' This runs on every release, including releases that drew nothing.
            SetMultiIconView()

            ' The preview receives the bmpBuffer of the current MyIcon, not the form's bmpBuffer
            ' field, and only when the preview menu item is checked and the form exists.
            If MainForm.ToolStripMenuItem_Preview.Checked = True Then

                If frmPreviewForm IsNot Nothing Then
                    frmPreviewForm.SetNewImage(DirectCast(Icons(strCurrentIcon), MyIcon).bmpBuffer)

                End If

            End If

            ' Tool 9 becomes tool 2 and tool 10 becomes tool 3. boMouseDown keeps its value and
            ' the canvas is not invalidated.
            If MainForm.CmdPaintTool = 9 Then

                MainForm.CmdPaintTool = 2

            ElseIf MainForm.CmdPaintTool = 10 Then

                MainForm.CmdPaintTool = 3

            Else
                ' Every other tool ends the drag: the flags mark the button as released and the
                ' tool goes back to the base paint tool.
                boMouseDown = False
                boMouseUP = True
                MainForm.CmdPaintTool = Module1.BaseEnum.PaintTool.PaintTool
                ' The canvas is repainted from bmpBuffer, replacing the shape's preview.
                MyPanel1.Invalidate()
            End If

        Catch ex As Exception
            ' On any exception, the message shows ex.Message and the remaining steps after the
            ' failure do not run, including the flag and tool resets.
            MessageBox.Show("マウスアップ処理で以下のエラーが発生しました。" & vbCrLf & ex.Message, "アプリケーションエラー", _
                            MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)

            Exit Sub
        End Try

    End Sub

End Class
