' Provides the icon editor form's relayout on resize and zoom, its per-icon undo/redo history,
' bitmap color replacement, and the commit or cancel of a floating text overlay (MyPanel2) onto
' the editing buffer. Each icon gets one Module1.RedoUndo in colRedoUndo, seeded by RedoUndoInit
' and stored under the icon's IconFormatText, while most lookups use strCurrentIcon, so the two
' keys must match. After an edit, RedoUndo() pushes a snapshot and clears redo; Undo and Redo copy
' a snapshot back into the MyIcon and into the form's bmpBuffer, then refresh the main view and
' the color pickers. TextSet draws bmpFont into bmpBuffer at the overlay's position and records an
' undo step, while TextUndo only hides the overlay; both re-enable the format combo and file
' access. Zoom, the scrollbar values, strCurrentIcon, boUsingFont and boChanged are shared form
' state that these paths read and update.
Partial Friend Class IconForm
    Inherits System.Windows.Forms.Form


    Private Sub IconForm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Skips relayout until Loaded is set, since Resize can be raised while the form is still
        ' being built and the zoom combo is not ready yet.
        If Loaded = False Then Exit Sub

        ' The overlay is hidden while the scrollbars change, so it is not painted at a stale
        ' position; it comes back below only while a text placement is active.
        MyPanel2.Visible = False

        'Zoomの再計算
        Zoom = ToolStripButton_cmbZoom.SelectedIndex + 1

        ' Held False across both scrollbar steps and set back to True before any repaint in this
        ' method.
        boRefresh = False

        ' スクロールバー設定
        DisplayScrollbars()

        ' スクロールバーの値を変更
        SetScrollBarValues()

        boRefresh = True

        ' Only an active text placement brings MyPanel2 back; CallPaint redraws it for the new
        ' size and zoom.
        If boUsingFont = True Then
            MyPanel2.Visible = True
            MyPanel2.CallPaint()
        End If

        ' Invalidate followed by Update repaints the canvas synchronously instead of waiting for a
        ' queued paint message.
        MyPanel1.Invalidate()
        MyPanel1.Update()

    End Sub

    Private Sub ToolStripButton_Gridline_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripButton_cmdGridline.Click
        If DisplayGrid = True Then
            DisplayGrid = False
        Else
            DisplayGrid = True
        End If
        ' Refresh repaints the form and its children at once, so the grid appears or disappears
        ' without a further event.
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Runs the same relayout as the Resize handler. Zoom is the combo index plus one, so index 0
    ''' is 1x and index 3 is 4x, where each icon pixel covers four screen pixels.
    ''' </summary>
    Private Sub ToolStripButton_cmbZoom_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripButton_cmbZoom.SelectedIndexChanged

        If Loaded = False Then Exit Sub

        MyPanel2.Visible = False

        Zoom = ToolStripButton_cmbZoom.SelectedIndex + 1

        boRefresh = False

        ' スクロールバー設定
        DisplayScrollbars()

        ' スクロールバーの値を変更
        SetScrollBarValues()

        boRefresh = True

        If boUsingFont = True Then
            MyPanel2.Visible = True
            MyPanel2.CallPaint()
        End If

        MyPanel1.Invalidate()
        MyPanel1.Update()

    End Sub

    ''' <summary>
    ''' Creates one icon's history and seeds it with the icon's current state as its first undo
    ''' entry. Bit count 1, 4, 8 and 24 map to Color2, Color16, Color256 and ColorFull; any other
    ''' value, 32 included, gets ColorFullAlpha. The entry is added under IconFormatText, and a VB
    ''' Collection throws on a duplicate key, so calling this twice for the same icon fails.
    ''' </summary>
    Friend Sub RedoUndoInit(ByVal strTargetIcon As String, ByVal intBitCnts As Integer)

        If colRedoUndo Is Nothing Then
            colRedoUndo = New Collection
        End If

        Dim NewRedoUndo As Module1.RedoUndo
        Dim MyIcon As MyIcon

        MyIcon = CType(Icons.Item(strTargetIcon), MyIcon)
        Select Case intBitCnts
            Case 1
                NewRedoUndo = New Module1.RedoUndo(enmColorFormat.Color2)
            Case 4
                NewRedoUndo = New Module1.RedoUndo(enmColorFormat.Color16)
            Case 8
                NewRedoUndo = New Module1.RedoUndo(enmColorFormat.Color256)
            Case 24
                NewRedoUndo = New Module1.RedoUndo(enmColorFormat.ColorFull)
            Case Else
                NewRedoUndo = New Module1.RedoUndo(enmColorFormat.ColorFullAlpha)
        End Select
        ' For 24- and 32-bit icons the snapshot holds the full Color array and the current Color
        ' value. Other icons store palette indices and CurrentColorNo. Both forms keep the palette
        ' and the icon's own bmpBuffer.
        If MyIcon.BIBitCnts = 24 OrElse MyIcon.BIBitCnts = 32 Then
            NewRedoUndo.UndoAdd(MyIcon.IconColorsFull_, MyIcon.MaskData_, MyIcon.pltColors_, currentcolor_, MyIcon.bmpBuffer)
        Else
            NewRedoUndo.UndoAdd(MyIcon.IconColors_, MyIcon.MaskData_, MyIcon.pltColors_, CurrentColorNo, MyIcon.bmpBuffer)
        End If
        colRedoUndo.Add(NewRedoUndo, MyIcon.IconFormatText)
        MyIcon = Nothing

    End Sub

    ''' <summary>
    ''' Steps back one snapshot for the current icon. Both flags are switched on before extraction,
    ''' so if UndoExtract returns Nothing, the icon stays as it is and the flags stay enabled.
    ''' </summary>
    Sub Undo()


        Dim RedoUndo As Module1.RedoUndo
        Dim IconData As IconData

        RedoUndo = CType(colRedoUndo.Item(strCurrentIcon), Module1.RedoUndo)
        RedoUndo.UndoEnabled = True
        RedoUndo.RedoEnabled = True
        RedoUndo = Nothing

        IconData = CType(colRedoUndo.Item(strCurrentIcon), Module1.RedoUndo).UndoExtract()

        Dim MyIcon As MyIcon
        MyIcon = CType(Icons.Item(strCurrentIcon), MyIcon)

        If Not IsNothing(IconData) Then
            If MyIcon.BIBitCnts = 24 OrElse MyIcon.BIBitCnts = 32 Then
                Dim RedoUndo1 As Module1.RedoUndo
                RedoUndo1 = CType(colRedoUndo.Item(MyIcon.IconFormatText), Module1.RedoUndo)
                ' After extraction, an UndoStatus of 1 turns the undo flag off.
                If RedoUndo1.UndoStatus() = 1 Then
                    RedoUndo1.UndoEnabled = False
                End If
                RedoUndo1 = Nothing

                MyIcon.IconColorsFull_ = Nothing
                MyIcon.MaskData_ = Nothing

                currentcolor_ = IconData.getCurrentColor(True)
                MyIcon.CurrentColor = currentcolor_

                ' The snapshot arrays are cloned, so later drawing on the icon does not change the
                ' stored entry.
                MyIcon.IconColorsFull_ = CType(IconData.IconColorsFull.Clone(), System.Drawing.Color())
                MyIcon.MaskData_ = CType(IconData.MaskData.Clone, Byte())

                ' The form's buffer and the icon's buffer get separate clones, so drawing on one
                ' does not alter the other or the snapshot.
                bmpBuffer = CType(IconData.getBmpBuffer.Clone, Bitmap)
                MyIcon.bmpBuffer = CType(IconData.getBmpBuffer.Clone, Bitmap)
                ' Pushes the restored icon to the main form's view before the color pickers are
                ' updated.
                MainForm.IcontoView(MyIcon.IconFormatText, CType(Icons.Item(MyIcon.IconFormatText), MyIcon))

                frmCurrentColorForm.Color_Change(currentcolor_, True, True)
            Else

                Dim RedoUndo1 As Module1.RedoUndo
                RedoUndo1 = CType(colRedoUndo.Item(MyIcon.IconFormatText), Module1.RedoUndo)
                If RedoUndo1.UndoStatus() = 1 Then
                    RedoUndo1.UndoEnabled = False
                End If
                RedoUndo1 = Nothing


                MyIcon.IconColors_ = Nothing
                MyIcon.MaskData_ = Nothing
                MyIcon.pltColors_ = Nothing

                ' In palette mode getCurrentColor(False) gives a palette index, which then drives
                ' both the palette selection and the current-color swatch.
                CurrentColorNo = IconData.getCurrentColor(False)
                MyIcon.CurrentColorNo = CurrentColorNo

                MyIcon.IconColors_ = CType(IconData.IconColors.Clone, Byte())
                MyIcon.MaskData_ = CType(IconData.MaskData.Clone, Byte())
                MyIcon.pltColors_ = CType(IconData.Palette.Clone, stcPalette())

                bmpBuffer = CType(IconData.getBmpBuffer.Clone, Bitmap)
                MyIcon.bmpBuffer = CType(IconData.getBmpBuffer.Clone, Bitmap)

                MainForm.IcontoView(MyIcon.IconFormatText, CType(Icons.Item(MyIcon.IconFormatText), MyIcon))

                frmColorPalette.selectColorPalette(CurrentColorNo)
                ' Builds the swatch color from the palette entry's RGB with alpha forced to 255,
                ' so palette colors always show as opaque.
                frmCurrentColorForm.Color_Change(System.Drawing.Color.FromArgb(255, MyIcon.pltColors_(CurrentColorNo).Red, MyIcon.pltColors_(CurrentColorNo).Green, MyIcon.pltColors_(CurrentColorNo).Blue), True, True)

            End If
            ' Records the direction last taken: 0 after an undo, 1 after a redo.
            intRedoUndoFlg = 0
            boChanged = True
            Me.Refresh()
        End If
        MyIcon = Nothing


    End Sub

    ''' <summary>
    ''' Mirror of Undo that takes the next redo snapshot. The redo flag is turned off once
    ''' RedoStatus reports 0.
    ''' </summary>
    Sub Redo()

        Dim RedoUndo As Module1.RedoUndo
        Dim IconData As IconData

        RedoUndo = CType(colRedoUndo.Item(strCurrentIcon), Module1.RedoUndo)
        RedoUndo.UndoEnabled = True
        RedoUndo.RedoEnabled = True
        RedoUndo = Nothing

        IconData = CType(colRedoUndo.Item(strCurrentIcon), Module1.RedoUndo).RedoExtract()

        Dim MyIcon As MyIcon
        MyIcon = CType(Icons.Item(strCurrentIcon), MyIcon)

        If Not IsNothing(IconData) Then
            If MyIcon.BIBitCnts = 24 OrElse MyIcon.BIBitCnts = 32 Then
                Dim RedoUndo1 As Module1.RedoUndo
                RedoUndo1 = CType(colRedoUndo.Item(MyIcon.IconFormatText), Module1.RedoUndo)
                If RedoUndo1.RedoStatus() = 0 Then
                    RedoUndo1.RedoEnabled = False
                End If
                RedoUndo1 = Nothing

                MyIcon.IconColorsFull_ = Nothing
                MyIcon.MaskData_ = Nothing

                currentcolor_ = IconData.getCurrentColor(True)
                MyIcon.CurrentColor = currentcolor_

                MyIcon.IconColorsFull_ = CType(IconData.IconColorsFull.Clone(), System.Drawing.Color())
                MyIcon.MaskData_ = CType(IconData.MaskData.Clone, Byte())

                bmpBuffer = CType(IconData.getBmpBuffer.Clone, Bitmap)
                MyIcon.bmpBuffer = CType(IconData.getBmpBuffer.Clone, Bitmap)

                MainForm.IcontoView(MyIcon.IconFormatText, CType(Icons.Item(MyIcon.IconFormatText), MyIcon))

                frmCurrentColorForm.Color_Change(currentcolor_, True, True)
            Else

                Dim RedoUndo1 As Module1.RedoUndo
                RedoUndo1 = CType(colRedoUndo.Item(MyIcon.IconFormatText), Module1.RedoUndo)
                If RedoUndo1.RedoStatus() = 0 Then
                    RedoUndo1.RedoEnabled = False
                End If
                RedoUndo1 = Nothing

                MyIcon.IconColors_ = Nothing
                MyIcon.MaskData_ = Nothing
                MyIcon.pltColors_ = Nothing

                CurrentColorNo = IconData.getCurrentColor(False)
                MyIcon.CurrentColorNo = CurrentColorNo

                MyIcon.IconColors_ = CType(IconData.IconColors.Clone, Byte())
                MyIcon.MaskData_ = CType(IconData.MaskData.Clone, Byte())
                MyIcon.pltColors_ = CType(IconData.Palette.Clone, stcPalette())

                bmpBuffer = CType(IconData.getBmpBuffer.Clone, Bitmap)
                MyIcon.bmpBuffer = CType(IconData.getBmpBuffer.Clone, Bitmap)

                MainForm.IcontoView(MyIcon.IconFormatText, CType(Icons.Item(MyIcon.IconFormatText), MyIcon))

                frmColorPalette.selectColorPalette(CurrentColorNo)
                frmCurrentColorForm.Color_Change(System.Drawing.Color.FromArgb(255, MyIcon.pltColors_(CurrentColorNo).Red, MyIcon.pltColors_(CurrentColorNo).Green, MyIcon.pltColors_(CurrentColorNo).Blue), True, True)

            End If
            intRedoUndoFlg = 1
            boChanged = True
            Me.Refresh()
        End If
        MyIcon = Nothing


    End Sub

    ''' <summary>
    ''' Reads the current icon's history state; the entry must already exist under strCurrentIcon.
    ''' </summary>
    Friend Function UndoStatus() As Boolean

        Dim RedoUndo As Module1.RedoUndo
        RedoUndo = CType(colRedoUndo.Item(strCurrentIcon), Module1.RedoUndo)

        UndoStatus = RedoUndo.UndoStatus

        RedoUndo = Nothing

    End Function

    ''' <summary>
    ''' Declared without an As clause, so the count comes back as Object.
    ''' </summary>
    Friend Function RedoCount()

        Dim RedoUndo As Module1.RedoUndo
        RedoUndo = CType(colRedoUndo.Item(strCurrentIcon), Module1.RedoUndo)

        RedoCount = RedoUndo.RedoCount()

        RedoUndo = Nothing

    End Function

    ''' <summary>
    ''' Call after an edit has been applied to the icon and to bmpBuffer. It pushes that state as a
    ''' new undo entry and discards any redo steps, so a new edit ends the redo chain. The bitmap
    ''' stored is the form's bmpBuffer, not the icon's.
    ''' </summary>
    Sub RedoUndo()

        Dim objRedoUndo As Module1.RedoUndo
        Dim MyIcon As MyIcon
        MyIcon = CType(Icons.Item(strCurrentIcon), MyIcon)

        If MyIcon.BIBitCnts = 24 OrElse MyIcon.BIBitCnts = 32 Then
            objRedoUndo = CType(colRedoUndo.Item(MyIcon.IconFormatText), Module1.RedoUndo)
            objRedoUndo.UndoAdd(MyIcon.IconColorsFull_, MyIcon.MaskData_, MyIcon.pltColors_, currentcolor_, bmpBuffer)
        Else
            objRedoUndo = CType(colRedoUndo.Item(MyIcon.IconFormatText), Module1.RedoUndo)
            objRedoUndo.UndoAdd(MyIcon.IconColors_, MyIcon.MaskData_, MyIcon.pltColors_, CurrentColorNo, bmpBuffer)
        End If
        MyIcon = Nothing


        ' Second lookup, by strCurrentIcon, to set the flags on the same history entry.
        objRedoUndo = CType(colRedoUndo.Item(strCurrentIcon), Module1.RedoUndo)
        objRedoUndo.UndoEnabled = True
        objRedoUndo.RedoClear()
        objRedoUndo.RedoEnabled = False
        objRedoUndo = Nothing

        ' Keeps the main form's menu items and toolbar buttons in step with the flags just set.
        MainForm.ToolStripMenuItem_Undo.Enabled = True
        MainForm.ToolStripButton_Undo.Enabled = True
        MainForm.ToolStripMenuItem_Redo.Enabled = False
        MainForm.ToolStripButton_Redo.Enabled = False

        boChanged = True

    End Sub

    Private Sub MyPanel2_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyPanel2.DoubleClick

        ' Double-clicks are ignored while boMouseEnabled is False; otherwise the overlay text is
        ' committed.
        If boMouseEnabled = False Then Exit Sub

        TextSet()

    End Sub

    ''' <summary>
    ''' Repaints every bmpFont pixel that equals clrTarget with clrDraw. Reads come from the
    ''' untouched original while writes go to a clone, so pixels already changed are never read
    ''' again. Color.Equals also compares named-color state, so clrTarget must be an ARGB-built
    ''' color like those GetPixel returns.
    ''' </summary>
    Friend Sub BmpColorChange(ByVal clrTarget As Color, ByVal clrDraw As Color)

        Dim bmpClone As Bitmap
        Dim clrRead As Color
        Dim iX, iY As Int32

        Dim myBrush As SolidBrush


        myBrush = New SolidBrush(clrDraw)

        bmpClone = CType(bmpFont.Clone, Bitmap)
        Dim myGraphics1 As Graphics = Graphics.FromImage(bmpClone)

        ' The scan covers the panel size in icon pixels, so bmpFont must be at least that large.
        ' CInt rounds half to even: width 50 at zoom 4 gives 12.5 - 1 = 11.5, which becomes 12.
        For iX = 0 To CInt(MyPanel2.Width / Zoom - 1)
            For iY = 0 To CInt(MyPanel2.Height / Zoom - 1)
                clrRead = bmpFont.GetPixel(iX, iY)
                If clrRead.Equals(clrTarget) = True Then
                    ' FillRectangle uses the default SourceOver compositing, so a semi-transparent
                    ' clrDraw blends with the old pixel instead of replacing it.
                    myGraphics1.FillRectangle(myBrush, iX, iY, 1, 1)
                End If
            Next iY
        Next iX
        myGraphics1.Dispose()
        myBrush.Dispose()

        ' The old bmpFont is disposed before it is replaced by a copy of the clone; the clone is
        ' then disposed as well.
        bmpFont.Dispose()

        bmpFont = CType(bmpClone.Clone, Bitmap)

        bmpClone.Dispose()

    End Sub

    ''' <summary>
    ''' Redraws the bitmap onto itself through an ImageAttributes remap table, so GDI+ swaps exact
    ''' clrTarget pixels for clrDraw while drawing. The ByRef parameter is never reassigned.
    ''' </summary>
    Friend Sub BmpReplaceColor(ByRef bmpTarget As Bitmap, ByVal clrTarget As Color, ByVal clrDraw As Color)

        ' make a colormap that translates the pixels you want to change from clrTarget to clrDraw
        Dim cmMap(0) As System.Drawing.Imaging.ColorMap
        cmMap(0) = New System.Drawing.Imaging.ColorMap
        cmMap(0).OldColor = clrTarget
        cmMap(0).NewColor = clrDraw
        Dim ia As New System.Drawing.Imaging.ImageAttributes
        ia.SetRemapTable(cmMap)

        Dim rc As New Rectangle(0, 0, bmpTarget.Width, bmpTarget.Height)

        Dim myGraphics1 As Graphics = Graphics.FromImage(bmpTarget)
        myGraphics1.DrawImage(bmpTarget, rc, 0, 0, bmpTarget.Width, bmpTarget.Height, GraphicsUnit.Pixel, ia)
        myGraphics1.Dispose()

    End Sub

    ''' <summary>
    ''' Replaces exact clrTarget pixels by editing raw bytes. LockBits with Format32bppArgb gives
    ''' four bytes per pixel, converting if the bitmap uses another format, and ReadWrite mode
    ''' writes the result back on unlock.
    ''' </summary>
    Friend Sub BmpReplaceColor2(ByRef bmpTarget As Bitmap, ByVal clrTarget As Color, ByVal clrDraw As Color)

        Dim rc As New Rectangle(0, 0, bmpTarget.Width, bmpTarget.Height)

        Dim bmpdata As System.Drawing.Imaging.BitmapData = bmpTarget.LockBits(rc, System.Drawing.Imaging.ImageLockMode.ReadWrite, System.Drawing.Imaging.PixelFormat.Format32bppArgb)


        Dim Byt_Length As Integer = bmpdata.Height * bmpdata.Stride
        Dim bmpBits(Byt_Length - 1) As Byte
        System.Runtime.InteropServices.Marshal.Copy(bmpdata.Scan0, bmpBits, 0, Byt_Length)


        ' Bytes per pixel taken from stride over width. For 32bpp ARGB a 32-pixel row has a stride
        ' of 128, so 128 / 32 = 4 and the loop visits each pixel once.
        Dim Byt_Incl As Integer = CType(Fix(bmpdata.Stride / bmpdata.Width), Integer)
        Dim Byt_pos As Integer
        Dim Byt_y As Integer
        Dim Byt_x As Integer
        Dim Byt_real As Integer
        Dim clrtmp As Color

        For Byt_pos = 0 To Byt_Length - 1 Step Byt_Incl

            Byt_y = CInt(((Byt_Length - 1 - Byt_pos) / Byt_Incl) - 1)
            Byt_real = Byt_y - (Byt_y Mod bmpdata.Width)
            Byt_x = bmpdata.Width - 1 - (Byt_y Mod bmpdata.Width)
            Byt_y = Byt_real + Byt_x

            Dim MyIcon As MyIcon
            MyIcon = CType(Icons.Item(strCurrentIcon), MyIcon)

            ' In memory each pixel is stored as B, G, R, A, so offsets 3, 2, 1 and 0 supply alpha,
            ' red, green and blue.
            clrtmp = Color.FromArgb(bmpBits(Byt_pos + 3), bmpBits(Byt_pos + 2), bmpBits(Byt_pos + 1), bmpBits(Byt_pos + 0))

            ' A match is replaced byte for byte, alpha included, so unlike the brush fill in
            ' BmpColorChange no blending takes place.
            If clrtmp.Equals(clrTarget) Then
                bmpBits(Byt_pos + 0) = clrDraw.B
                bmpBits(Byt_pos + 1) = clrDraw.G
                bmpBits(Byt_pos + 2) = clrDraw.R
                bmpBits(Byt_pos + 3) = clrDraw.A
            End If
            MyIcon = Nothing

        Next Byt_pos

        ' The edited bytes must be copied back before UnlockBits, or the bitmap keeps its old
        ' pixels.
        System.Runtime.InteropServices.Marshal.Copy(bmpBits, 0, bmpdata.Scan0, Byt_Length)

        bmpTarget.UnlockBits(bmpdata)

        Dim myGraphics1 As Graphics = Graphics.FromImage(bmpTarget)
        ' SourceCopy makes the self-draw write pixels unchanged instead of blending them over
        ' themselves.
        myGraphics1.CompositingMode = Drawing2D.CompositingMode.SourceCopy
        myGraphics1.DrawImage(bmpTarget, rc, 0, 0, bmpTarget.Width, bmpTarget.Height, GraphicsUnit.Pixel)
        myGraphics1.Dispose()


    End Sub

    ''' <summary>
    ''' Recolors the form's bmpBuffer and repaints the canvas, setting the paint tool before and
    ''' after the repaint. No undo entry is recorded here.
    ''' </summary>
    Friend Sub ReplaceImageColor(ByVal clrTarget As Color, ByVal clrDraw As Color)


        BmpReplaceColor2(bmpBuffer, clrTarget, clrDraw)

        MainForm.CmdPaintTool = Module1.BaseEnum.PaintTool.PaintTool
        MyPanel1.Invalidate()
        MyPanel1.Update()

        MainForm.CmdPaintTool = Module1.BaseEnum.PaintTool.PaintTool

    End Sub

    ''' <summary>
    ''' Commits the overlay text into bmpBuffer. First it clips the overlay against the icon: Dest
    ''' values are icon pixels, Src values are pixels inside bmpFont. With Left plus scroll at -20,
    ''' zoom 4, panel width 80 and BIWidth 32, SrcStartX is 5, DestEndX is 20 - 1 - 5 = 14 and
    ''' SrcEndX is 19, giving 15 pixels on each side.
    ''' </summary>
    Friend Sub TextSet()

        Try
            Dim MyIcon As MyIcon
            MyIcon = CType(Icons.Item(strCurrentIcon), MyIcon)
            ptLastPoint2.X = -1
            ptLastPoint2.Y = -1

            Dim intDestStartX As Int32
            Dim intDestEndX As Int32
            Dim intDestStartY As Int32
            Dim intDestEndY As Int32
            Dim intSrcStartX As Int32
            Dim intSrcEndX As Int32
            Dim intSrcStartY As Int32
            Dim intSrcEndY As Int32

            If MyPanel2.Left + HScrollBar1.Value < 0 Then
                intDestStartX = 0
                intSrcStartX = CInt((0 - (MyPanel2.Left + HScrollBar1.Value)) / Zoom)
                intDestEndX = CInt((MyPanel2.Width / Zoom) - 1 - intSrcStartX)
                If intDestEndX > MyIcon.BIWidth - 1 Then
                    intDestEndX = CType(MyIcon.BIWidth - 1, Int32)
                    intSrcEndX = CType(MyIcon.BIWidth - 1 + intSrcStartX, Int32)
                Else
                    intSrcEndX = CInt((MyPanel2.Width / Zoom) - 1)
                End If
            Else
                ' Overlay starts inside the icon. With Left plus scroll at 40, zoom 4, panel width
                ' 80 and BIWidth 16, DestStartX is 10 and DestEndX 29 is clamped to 15, so SrcEndX
                ' becomes 5.
                intDestStartX = CInt((MyPanel2.Left + HScrollBar1.Value) / Zoom)
                intSrcStartX = 0
                intDestEndX = CInt(intDestStartX + (MyPanel2.Width / Zoom) - 1)
                If intDestEndX > MyIcon.BIWidth - 1 Then
                    intDestEndX = CType(MyIcon.BIWidth - 1, Int32)
                    intSrcEndX = intDestEndX - intDestStartX
                Else
                    intSrcEndX = CInt((MyPanel2.Width / Zoom) - 1)
                End If
            End If

            If MyPanel2.Top + VScrollBar1.Value < 0 Then
                intDestStartY = 0
                intSrcStartY = CInt((0 - (MyPanel2.Top + VScrollBar1.Value)) / Zoom)
                intDestEndY = CInt((MyPanel2.Height / Zoom) - 1 - intSrcStartY)
                ' BIHeight is halved because an icon's bitmap header height counts both the color
                ' image and the mask.
                If intDestEndY > MyIcon.BIHeight / 2 - 1 Then
                    intDestEndY = CType((MyIcon.BIHeight / 2) - 1, Int32)
                    intSrcEndY = CType((MyIcon.BIHeight / 2) - 1 + intSrcStartY, Int32)
                Else
                    intSrcEndY = CInt((MyPanel2.Height / Zoom) - 1)
                End If
            Else
                intDestStartY = CInt((MyPanel2.Top + VScrollBar1.Value) / Zoom)
                intSrcStartY = 0
                intDestEndY = CInt(intDestStartY + (MyPanel2.Height / Zoom) - 1)
                If intDestEndY > MyIcon.BIHeight / 2 - 1 Then
                    intDestEndY = CType((MyIcon.BIHeight / 2) - 1, Int32)
                    intSrcEndY = intDestEndY - intDestStartY
                Else
                    intSrcEndY = CInt((MyPanel2.Height / Zoom) - 1)
                End If
            End If
            Dim myGraphics1 As Graphics = Graphics.FromImage(bmpBuffer)

            myGraphics1.CompositingMode = Drawing2D.CompositingMode.SourceOver
            myGraphics1.CompositingQuality = Drawing2D.CompositingQuality.HighSpeed
            ' Half pixel offset, no smoothing and nearest-neighbor interpolation keep the copy
            ' pixel-exact at 1:1.
            myGraphics1.PixelOffsetMode = Drawing2D.PixelOffsetMode.Half
            myGraphics1.SmoothingMode = Drawing2D.SmoothingMode.None
            myGraphics1.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor

            Dim rc As New Rectangle(intDestStartX, intDestStartY, intDestEndX - intDestStartX + 1, intDestEndY - intDestStartY + 1)

            ' Fast path: with Transparent unchecked and a fully opaque current color, bmpFont is
            ' drawn with SourceOver, so its transparent pixels leave the buffer untouched and no
            ' clip is needed.
            If frmCurrentColorForm.ChkTransparent.Checked = False Then
                If CurrentColor.A = 255 Then
                    myGraphics1.DrawImage(bmpFont, rc, intSrcStartX, intSrcStartY, intSrcEndX - intSrcStartX + 1, intSrcEndY - intSrcStartY + 1, System.Drawing.GraphicsUnit.Pixel)
                    GoTo Quit
                End If
            End If

            ' Otherwise a clip is built from bmpFontMaster, one 1x1 rectangle per pixel in icon
            ' coordinates. Only a fully zero ARGB pixel counts as empty; a pixel with alpha 0 and
            ' nonzero RGB still joins the clip.
            Dim myPath As New Drawing2D.GraphicsPath
            Dim clrRead As Color
            Dim intX, intY, intPgmX, intPgmY As Int32

            intPgmX = intDestStartX
            For intX = intSrcStartX To intSrcEndX
                intPgmY = intDestStartY
                For intY = intSrcStartY To intSrcEndY
                    clrRead = bmpFontMaster.GetPixel(intX, intY)
                    If clrRead.Equals(Color.FromArgb(0, 0, 0, 0)) = False Then
                        myPath.AddRectangle(New Rectangle(intPgmX, intPgmY, 1, 1))
                    End If
                    intPgmY += 1
                Next intY
                intPgmX += 1
            Next intX

            Dim myRegion As New Region(myPath)
            myGraphics1.Clip = myRegion

            ' Inside the clip, SourceCopy writes source pixels exactly, so a semi-transparent text
            ' color replaces what lies below instead of blending. With Transparent checked, a new
            ' all-zero 32bpp bitmap is copied, which erases the glyph area to transparent.
            myGraphics1.CompositingMode = Drawing2D.CompositingMode.SourceCopy
            If frmCurrentColorForm.ChkTransparent.Checked = True Then
                Dim bmpTransparent = New Bitmap(bmpFont.Width, bmpFont.Height, Imaging.PixelFormat.Format32bppArgb)
                myGraphics1.DrawImage(bmpTransparent, rc, intSrcStartX, intSrcStartY, intSrcEndX - intSrcStartX + 1, intSrcEndY - intSrcStartY + 1, System.Drawing.GraphicsUnit.Pixel)
                bmpTransparent.Dispose()
            Else
                myGraphics1.DrawImage(bmpFont, rc, intSrcStartX, intSrcStartY, intSrcEndX - intSrcStartX + 1, intSrcEndY - intSrcStartY + 1, System.Drawing.GraphicsUnit.Pixel)
            End If
            myPath.Dispose()
            myRegion.Dispose()

' Both drawing paths meet here to release the Graphics and finish the commit.
Quit:

            myGraphics1.Dispose()

            ' Every non-transparent bmpFont pixel is passed to setCurrentColor at its icon
            ' position, using the panel offset divided by Zoom with integer division, size 1 and
            ' Square.
            For intX = intSrcStartX To intSrcEndX
                For intY = intSrcStartY To intSrcEndY
                    Dim clrTmp As Color = bmpFont.GetPixel(intX, intY)
                    If clrTmp.A <> 0 Then
                        setCurrentColor(intX + (MyPanel2.Left + HScrollBar1.Value) \ Zoom, intY + (MyPanel2.Top + VScrollBar1.Value) \ Zoom, 1, enmDrawShapeMode.Square)
                    End If
                Next
            Next

            boUsingFont = False
            MyPanel2.Visible = False

            ' The snapshot is taken after the buffer holds the text, so one undo removes the whole
            ' placement and any redo steps are discarded.
            RedoUndo()

            'Undo時にデータコピー
            boMouseDown = False
            boMouseUP = True
            MainForm.CmdPaintTool = Module1.BaseEnum.PaintTool.PaintTool
            MyPanel1.Invalidate()
            MyPanel1.Update()

            SetMultiIconView()

            If MainForm.ToolStripMenuItem_Preview.Checked = True AndAlso Not frmPreviewForm Is Nothing Then
                frmPreviewForm.SetNewImage(CType(Icons.Item(strCurrentIcon), MyIcon).bmpBuffer)
            End If
            boChanged = True

            ' These are the same controls TextUndo re-enables, so both commit and cancel end the
            ' placement mode the same way.
            cmbFormat.Enabled = True
            MainForm.FileAccessEnabled(True)

            MyIcon = Nothing
        Catch ex As Exception
            ' Any exception in the commit is shown in an error dialog and not rethrown.
            System.Windows.Forms.MessageBox.Show("以下のエラーが発生しました。" + ControlChars.CrLf + ex.Message, "アプリケーションエラー", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Cancels placement by hiding the panel and turning back on what placing turned off.
    ''' bmpBuffer is not touched.
    ''' </summary>
    Friend Sub TextUndo()

        ' Creates no undo entry and does not touch bmpBuffer, unlike TextSet.
        Try
            MyPanel2.Visible = False
            boUsingFont = False
            cmbFormat.Enabled = True
            MainForm.FileAccessEnabled(True)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("以下のエラーが発生しました。" + ControlChars.CrLf + ex.Message, "アプリケーションエラー", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        End Try

    End Sub
    ''' <summary>
    ''' Drags the overlay in whole icon-pixel steps. The pointer is mapped from MyPanel2 to screen
    ''' to MyPanel1 coordinates, then scroll offsets are added and the result divided by Zoom. At
    ''' zoom 4, moving from icon column 5 to column 7 shifts Left by 8 screen pixels.
    ''' </summary>
    Private Sub MyPanel2_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyPanel2.MouseMove

        ' 描画先コントロールの座標系でマウスポインタの位置を表すPointオブジェクトの作成 
        Dim clientPoint As New Point(e.X, e.Y)
        ' 描画先コントロールの座標系から、スクリーンの座標系に変換
        Dim screenPoint As Point = MyPanel2.PointToScreen(clientPoint)

        ' スクリーンの座標系からピクチャボックスの座標系に変換 
        Dim pictureboxPoint As Point = MyPanel1.PointToClient(screenPoint)

        ' The integer division truncates toward zero, so at zoom 4 a canvas x of -3 maps to column
        ' 0 and still passes the bounds test.
        Dim xPos As Int32
        Dim yPos As Int32

        ' ピクチャボックス上のマウスポインタの座標に変換
        xPos = Int((pictureboxPoint.X + HScrollBar1.Value) \ Zoom)
        yPos = Int((pictureboxPoint.Y + VScrollBar1.Value) \ Zoom)

        Dim MyIcon As MyIcon
        MyIcon = CType(Icons.Item(strCurrentIcon), MyIcon)

        ' Moves happen only while the button is down and the pointer lies inside the icon's
        ' visible area, width by half of BIHeight.
        If xPos >= 0 And xPos <= MyIcon.BIWidth - 1 And yPos >= 0 And yPos <= MyIcon.BIHeight / 2 - 1 AndAlso boMouseDown2 = True Then

            ' アイコン描画エリア内にマウス座標があり、クリック状態の場合
            If xPos <> ptLastPoint2.X Or yPos <> ptLastPoint2.Y Then


                MyPanel2.Left = MyPanel2.Left + (xPos - ptLastPoint2.X) * Zoom
                MyPanel2.Top = MyPanel2.Top + (yPos - ptLastPoint2.Y) * Zoom
                ptLastPoint2.X = xPos
                ptLastPoint2.Y = yPos
                ' ptStartPoint2 follows the drag as the last icon pixel minus the offset held in
                ' ptLastPointAdj2.
                ptStartPoint2 = ptLastPoint2 - CType(ptLastPointAdj2, Drawing.Size)

                MyPanel1.Invalidate()
                MyPanel1.Update()

                MyPanel2.Invalidate()
                MyPanel2.Update()

            End If
        End If

        MyIcon = Nothing

    End Sub

    Private Sub MyPanel2_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyPanel2.MouseUp

        ' Clearing the flag ends the drag, so later MouseMove events leave the overlay in place.
        boMouseDown2 = False
    End Sub


End Class
