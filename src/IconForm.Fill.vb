' Implements the paint-bucket fill and the color picker for the icon being edited, which is looked
' up from Icons by strCurrentIcon on every call. FillColor runs a queue-based scanline fill over a
' seed array. For each queued run it widens the run left and right over pixels matching the start
' pixel. It then writes the new color and mask bit into the icon, draws each pixel onto bmpBuffer,
' and has ScanLine queue matching runs in the rows above and below. ColorEquals, IsAlreadyFilled
' and ScanLine all judge pixels by color and mask bit under the same transparent mode, so that
' mode must be passed through unchanged. Syringe reads one pixel back into the current-color and
' palette forms.
Imports System.Drawing.Drawing2D

Partial Friend Class IconForm

    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Queues each run of matching pixels found in row y between the two columns, tagging it with
    ''' parentY so FillColor knows which neighboring row it came from. A pixel matches when its
    ''' color equals colorno and its mask bit equals transparent; mode 2 (erase) is mapped to mask 0
    ''' because erasing targets opaque pixels. intIndexEnd is ByRef, so each appended seed advances
    ''' the caller's queue end.
    ''' </summary>
    Private Sub ScanLine(ByVal intCurrentLeftX As Integer, ByVal intCurrentRightX As Integer, ByVal y As Integer, ByVal intParentY As Integer, ByRef stcSeed As stcSeedFill(), ByRef intIndexEnd As Integer, ByVal colorno As Object, ByVal transparent As Integer)
        Dim intX As Integer
        Dim intWork As Integer
        Dim intLastSeed As Integer
        Dim objIcon As MyIcon

        objIcon = CType(Icons(strCurrentIcon), MyIcon)
        ' Same cap as FillColor: the visible pixel count minus one, e.g. 16 wide with BIHeight 32
        ' gives 16*16-1 = 255.
        intLastSeed = (objIcon.BIWidth * ((objIcon.BIHeight / 2))) - 1

        If transparent = 2 Then transparent = 0

        ' Each pass first skips non-matching pixels, then records one matching run, so several
        ' runs separated by gaps can come from one range.
        For intX = intCurrentLeftX To intCurrentRightX
            For intWork = intX To intCurrentRightX
                ' Rows are stored bottom-up, so visible row y starts at (rows-1-y)*width; in a
                ' 16x16 icon x=3, y=0 is 15*16+3 = 243. intColorLocation is not declared in this
                ' method, so this writes a member of the form.
                intColorLocation = (((objIcon.BIHeight / 2) - 1) - y) * objIcon.BIWidth + intWork
                If colorno.Equals(objIcon.getIconColor(intColorLocation)) Then
                    If transparent = objIcon.getMaskData(intColorLocation) Then
                        Exit For
                    End If
                End If
            Next
            ' intWork past intCurrentRightX means no matching pixel is left in the range, so the
            ' scan ends; a full queue also ends it.
            If intWork <= intCurrentRightX AndAlso intIndexEnd <= intLastSeed Then
                intX = intWork
                stcSeed(intIndexEnd).leftX = intX
                ' Extends the run from its first match up to the first pixel that differs in color
                ' or mask bit, or up to intCurrentRightX.
                For intWork = intX To intCurrentRightX
                    intColorLocation = (((objIcon.BIHeight / 2) - 1) - y) * objIcon.BIWidth + intWork
                    If colorno.Equals(objIcon.getIconColor(intColorLocation)) Then
                        If transparent = objIcon.getMaskData(intColorLocation) Then
                        Else
                            Exit For
                        End If
                    Else
                        Exit For
                    End If
                Next
                ' intWork is the first non-matching column; the outer Next then moves one past it,
                ' so scanning resumes after that pixel.
                intX = intWork
                ' The run is clipped to intCurrentRightX here; FillColor widens it again when the
                ' seed is dequeued.
                stcSeed(intIndexEnd).rightX = intX - 1
                stcSeed(intIndexEnd).Y = y
                stcSeed(intIndexEnd).parentY = intParentY
                intIndexEnd += 1
                ' Once the queue reaches intLastSeed, further matching runs in this range are not
                ' queued.
                If intIndexEnd = intLastSeed Then
                    Exit For
                End If
            Else
                Exit For
            End If
        Next

        objIcon = Nothing
    End Sub


    ''' <summary>
    ''' 色の比較
    ''' </summary>
    ''' <param name="objColor">カラーオブジェクト</param>
    ''' <param name="intColorLocation">配列位置</param>
    ''' <param name="transparent">0:色が一致</param>
    ''' <returns>True:一致、False:不一致</returns>
    Private Function ColorEquals(ByVal objColor As Object, ByVal intColorLocation As Integer, ByVal transparent As Byte) As Boolean
        ' Decides whether a pixel joins the run while FillColor widens it. For modes 0 and 1 the
        ' mask bit must equal the mode; any other mode (erase) requires mask 0. 2 ^ BIBitCnts is
        ' the palette size, so 1-, 4- and 8-bit icons compare palette numbers with =, while deeper
        ' icons cast objColor to Color and use Equals.
        Dim go As Boolean = False
        Dim objIcon As MyIcon

        objIcon = CType(Icons(strCurrentIcon), MyIcon)
        Select Case transparent
            Case 0, 1
                Select Case 2 ^ objIcon.BIBitCnts
                    Case 2, 16, 256
                        If objColor = objIcon.getIconColor(intColorLocation) Then
                            If transparent = objIcon.getMaskData(intColorLocation) Then
                                go = True
                            End If
                        End If
                    Case Else
                        If CType(objColor, Color).Equals(objIcon.getIconColor(intColorLocation)) Then
                            If transparent = objIcon.getMaskData(intColorLocation) Then
                                go = True
                            End If
                        End If
                End Select
            Case Else
                Select Case 2 ^ objIcon.BIBitCnts
                    Case 2, 16, 256
                        If objColor = objIcon.getIconColor(intColorLocation) Then
                            If objIcon.getMaskData(intColorLocation) = 0 Then
                                go = True
                            End If
                        End If
                    Case Else
                        If CType(objColor, Color).Equals(objIcon.getIconColor(intColorLocation)) Then
                            If objIcon.getMaskData(intColorLocation) = 0 Then
                                go = True
                            End If
                        End If
                End Select
        End Select
        objIcon = Nothing
        Return go
    End Function

    ''' <summary>
    ''' Lets FillColor skip a dequeued seed whose pixel already holds the fill result, since the
    ''' same run can be queued from both the row above and the row below. For modes 0 and 1 this
    ''' means the current color (CurrentColorNo for palette icons, CurrentColor otherwise) with mask
    ''' 0. For erase mode it means mask bit 1, whatever the color.
    ''' </summary>
    Private Function IsAlreadyFilled(ByVal intColorLocation As Integer, ByVal transparent As Byte) As Boolean
        Dim go As Boolean = False
        Dim objIcon As MyIcon

        objIcon = CType(Icons(strCurrentIcon), MyIcon)
        Select Case transparent
            Case 0
                Select Case objIcon.BIBitCnts
                    Case 1, 4, 8
                        If CurrentColorNo = objIcon.getIconColor(intColorLocation) Then
                            If objIcon.getMaskData(intColorLocation) = 0 Then
                                go = True
                            End If
                        End If
                    Case Else
                        If CurrentColor.Equals(objIcon.getIconColor(intColorLocation)) Then
                            If objIcon.getMaskData(intColorLocation) = 0 Then
                                go = True
                            End If
                        End If
                End Select
            Case 1
                Select Case objIcon.BIBitCnts
                    Case 1, 4, 8
                        If CurrentColorNo = objIcon.getIconColor(intColorLocation) Then
                            If objIcon.getMaskData(intColorLocation) = 0 Then
                                go = True
                            End If
                        End If
                    Case Else
                        If CurrentColor.Equals(objIcon.getIconColor(intColorLocation)) Then
                            If objIcon.getMaskData(intColorLocation) = 0 Then
                                go = True
                            End If
                        End If
                End Select
            Case Else
                Select Case objIcon.BIBitCnts
                    Case 1, 4, 8
                        If objIcon.getMaskData(intColorLocation) = 1 Then
                            go = True
                        End If
                    Case Else
                        If objIcon.getMaskData(intColorLocation) = 1 Then
                            go = True
                        End If
                End Select
        End Select

        objIcon = Nothing
        Return go
    End Function

    ''' <summary>
    ''' 塗りつぶし
    ''' </summary>
    ''' <param name="x">開始位置x</param>
    ''' <param name="y">開始位置y</param>
    ''' <param name="colorno">開始位置の色No</param>
    Private Sub FillColor(ByVal x As Integer, ByVal y As Integer, ByVal colorno As Object, Optional ByVal transparent As Integer = 2)
        ' Flood-fills the region connected to (x, y), using stcSeed as a FIFO queue: intIndex is
        ' the next seed to process and intIndexEnd is one past the last one queued. Modes 0 and 1
        ' paint the current color with mask 0 over pixels whose mask bit equals the mode. Mode 2,
        ' the default, erases matching opaque pixels to a transparent color with mask 1. Widening
        ' compares against objcolor read from the start pixel, while ScanLine is given colorno.
        Dim objIcon As MyIcon
        Dim intLastSeed As Integer
        Dim intI As Integer
        Dim intRightLimit As Integer
        Dim intParentY As Integer
        Dim intKeepLeftX As Integer
        Dim intKeepRightX As Integer
        Dim intWork As Integer
        Dim intIndex As Integer
        Dim intIndexEnd As Integer
        Dim intLastX As Integer
        Dim intLimitY As Integer
        Dim intLeftLimit As Integer
        Dim intY As Integer
        Dim intX As Integer
        Dim intColorLocation As Integer
        Dim objcolor As Object
        Dim stcSeed() As stcSeedFill
        Dim graphic As Graphics
        Dim intAlpha As Integer
        Dim rect As Rectangle
        Dim foreBrush As SolidBrush
        Dim objBrush As SolidBrush

        objIcon = CType(Icons(strCurrentIcon), MyIcon)
        ' intLastSeed is the pixel count minus one and sizes the seed array. intLastX is the last
        ' column index and bounds the rightward scan. intLimitY is the last row index.
        intLastSeed = (objIcon.BIWidth * objIcon.BIHeight) / 2 - 1
        intLastX = objIcon.BIWidth - 1
        intLimitY = (objIcon.BIHeight / 2) - 1
        ' intIndexEnd briefly holds the start pixel's array position, used to read objcolor,
        ' before it becomes the queue end.
        intIndexEnd = (((objIcon.BIHeight / 2) - 1) - y) * objIcon.BIWidth + x
        objcolor = objIcon.getIconColor(intIndexEnd)
        ' Seeds are never removed or reused, so one fill can process at most intLastSeed+1 runs.
        ReDim stcSeed(intLastSeed)
        intIndex = 0
        intIndexEnd = 1
        stcSeed(intIndex).leftX = x
        stcSeed(intIndex).rightX = x
        stcSeed(intIndex).Y = y
        ' The first seed is just the start pixel. Because its parentY equals its own row, neither
        ' neighbor row counts as the parent, and both are scanned across the full widened run.
        stcSeed(intIndex).parentY = y
        graphic = Graphics.FromImage(bmpBuffer)
        ' SourceCopy makes each 1x1 rectangle replace the bmpBuffer pixel, so the fully
        ' transparent brush used in erase mode clears pixels rather than blending to nothing.
        ' Turning smoothing off avoids blended edges.
        graphic.CompositingMode = Drawing2D.CompositingMode.SourceCopy
        graphic.CompositingQuality = Drawing2D.CompositingQuality.HighSpeed
        graphic.PixelOffsetMode = PixelOffsetMode.Half
        graphic.SmoothingMode = Drawing2D.SmoothingMode.None
        graphic.InterpolationMode = InterpolationMode.NearestNeighbor
        ' The array size only bounds the loop; the fill normally ends when the queue empties.
        For intI = 0 To intLastSeed
            If intIndex >= intIndexEnd Then
                Exit For
            Else
                intKeepLeftX = stcSeed(intIndex).leftX
                intKeepRightX = stcSeed(intIndex).rightX
                intY = stcSeed(intIndex).Y
                intWork = stcSeed(intIndex).Y
                intParentY = stcSeed(intIndex).parentY
                ' intLeftLimit and intRightLimit keep the edges of the seed's run before widening, for the
                ' parent-row check below.
                intLeftLimit = stcSeed(intIndex).leftX - 1
                If intLeftLimit < 0 Then intLeftLimit = 0
                intRightLimit = stcSeed(intIndex).rightX + 1
                intIndex = intIndex + 1
                intColorLocation = (((objIcon.BIHeight / 2) - 1) - intY) * objIcon.BIWidth + intKeepLeftX
                ' Only the seed's left pixel is tested; a run that was already filled through
                ' another seed is skipped whole.
                If IsAlreadyFilled(intColorLocation, CByte(transparent)) Then
                    Continue For
                End If

                ' Widens rightward to intLastX, then leftward to column 0, over pixels that
                ' ColorEquals accepts. This restores the full extent of runs that ScanLine clipped
                ' to the parent's span.
                While intKeepRightX < intLastX
                    intColorLocation = (((objIcon.BIHeight / 2) - 1) - intY) * objIcon.BIWidth + (intKeepRightX + 1)
                    If ColorEquals(objcolor, intColorLocation, CByte(transparent)) Then
                        intKeepRightX = intKeepRightX + 1
                    Else
                        Exit While
                    End If
                End While

                While intKeepLeftX > 0
                    intColorLocation = (((objIcon.BIHeight / 2) - 1) - intY) * objIcon.BIWidth + (intKeepLeftX - 1)
                    If ColorEquals(objcolor, intColorLocation, CByte(transparent)) Then
                        intKeepLeftX = intKeepLeftX - 1
                    Else
                        Exit While
                    End If
                End While

                If objIcon.BIBitCnts = 32 Then
                    intAlpha = CType(objIcon.getIconColor(intColorLocation), Color).A
                Else
                    intAlpha = 255
                End If
                ' Fully transparent brush, used only in erase mode.
                objBrush = New SolidBrush(Color.FromArgb(0, 0, 0, 0))

                Select Case objIcon.BIBitCnts
                    Case 1, 4, 8
                        ' Palette icons draw the RGB of palette entry CurrentColorNo; deeper icons
                        ' draw frmCurrentColorForm.CurrentColor.
                        foreBrush = New SolidBrush(Color.FromArgb(intAlpha, CInt(objIcon.getPaletteRed(CurrentColorNo)), CInt(objIcon.getPaletteGreen(CurrentColorNo)), CInt(objIcon.getPaletteBlue(CurrentColorNo))))
                    Case Else
                        foreBrush = New SolidBrush(frmCurrentColorForm.CurrentColor)
                End Select

                ' Each pixel is written to the icon data and drawn to bmpBuffer at the same (x,
                ' y), the visible top-down coordinates.
                For intX = intKeepLeftX To intKeepRightX
                    intColorLocation = (((objIcon.BIHeight / 2) - 1) - intY) * objIcon.BIWidth + intX
                    Select Case transparent
                        Case 0, 1
                            Select Case objIcon.BIBitCnts
                                Case 1, 4, 8
                                    objIcon.setIconColor(intColorLocation, CurrentColorNo)
                                Case Else
                                    objIcon.setIconColor(intColorLocation, frmCurrentColorForm.CurrentColor)
                            End Select
                            ' Clearing the mask bit means mode-1 pixels no longer pass
                            ' ColorEquals, and mode-0 pixels are then caught by IsAlreadyFilled.
                            objIcon.setMaskData((intColorLocation), 0)
                            rect = New Rectangle(intX, intY, 1, 1)
                            graphic.FillRectangle(foreBrush, rect)
                            rect = Nothing
                        Case 2
                            Select Case objIcon.BIBitCnts
                                Case 1, 4, 8
                                    ' Erased palette pixels get index 0; setting the mask bit to 1
                                    ' is what marks them transparent.
                                    objIcon.setIconColor(intColorLocation, CByte(0))
                                Case Else
                                    objIcon.setIconColor(intColorLocation, Color.FromArgb(0, 0, 0, 0))
                            End Select
                            objIcon.setMaskData((intColorLocation), 1)
                            rect = New Rectangle(intX, intY, 1, 1)
                            graphic.FillRectangle(objBrush, rect)
                            rect = Nothing
                    End Select
                Next
                foreBrush.Dispose()
                objBrush.Dispose()
                ' Neighbor rows are scanned only while the queue has room.
                If intIndexEnd < intLastSeed Then
                    intWork = intWork - 1
                    If intWork >= 0 Then
                        ' When the row above is the parent row, the part over the seed's original
                        ' span was already covered from the parent. Only the widened extensions
                        ' are scanned: from the new left edge to one left of the old one, and from
                        ' one right of the old right edge to the new one. Example: a seed of 5..7
                        ' widened to 2..9 scans 2..4 and 8..9.
                        If intWork = intParentY Then
                            ScanLine(intKeepLeftX, intLeftLimit, intWork, intWork + 1, stcSeed, intIndexEnd, colorno, transparent)
                            ScanLine(intRightLimit, intKeepRightX, intWork, intWork + 1, stcSeed, intIndexEnd, colorno, transparent)
                        Else
                            ScanLine(intKeepLeftX, intKeepRightX, intWork, intWork + 1, stcSeed, intIndexEnd, colorno, transparent)
                        End If
                    End If
                    ' Same scan for the row below; seeds queued from it record the row just filled
                    ' as their parent.
                    intY = intY + 1
                    If intY <= intLimitY Then
                        If intY = intParentY Then
                            ScanLine(intKeepLeftX, intLeftLimit, intY, intY - 1, stcSeed, intIndexEnd, colorno, transparent)
                            ScanLine(intRightLimit, intKeepRightX, intY, intY - 1, stcSeed, intIndexEnd, colorno, transparent)
                        Else
                            ScanLine(intKeepLeftX, intKeepRightX, intY, intY - 1, stcSeed, intIndexEnd, colorno, transparent)
                        End If
                    End If
                End If
                ' The queue is empty, so the fill is complete.
                If intIndex >= intIndexEnd Then
                    Exit For
                End If
            End If
        Next
        graphic.Dispose()
        objIcon = Nothing
    End Sub

    ''' <summary>
    ''' Eyedropper: copies the pixel at array position intColorLocation (same bottom-up layout as
    ''' FillColor) into the current-color state. A set mask bit selects transparency. Palette icons
    ''' update CurrentColorNo, select that palette entry and load its color. Other icons pass the
    ''' pixel's ARGB components to the current-color form.
    ''' </summary>
    Private Sub Syringe(ByVal intColorLocation As Integer)
        Dim objIcon As MyIcon

        objIcon = CType(Icons(strCurrentIcon), MyIcon)

        If objIcon.getMaskData(intColorLocation) = 1 Then
            ' 透過色と判断。透過色に変更。
            frmCurrentColorForm.selectTransparent()
        Else
            Select Case objIcon.BIBitCnts
                Case 1, 4, 8
                    ' 色番号で記録している場合は、色番号を更新。
                    CurrentColorNo = CByte(objIcon.getIconColor(intColorLocation))
                    ' フォーカスをカラーパレットに移動
                    frmColorPalette.selectColorPalette(CurrentColorNo)
                    ' フォーカスを現在の色画面に移動
                    frmCurrentColorForm.selectCurrentColor()
                    ' 選択された色No.の色を現在の色に反映
                    frmCurrentColorForm.CurrentColor = frmColorPalette.getPaletteColor(CByte(objIcon.getIconColor(intColorLocation)))
                    ' The loaded palette color is pushed to the current-color form both as ARGB
                    ' and as HSV.
                    frmCurrentColorForm.ChangeCurrentColor(frmCurrentColorForm.CurrentColor.A, frmCurrentColorForm.CurrentColor.R, frmCurrentColorForm.CurrentColor.G, frmCurrentColorForm.CurrentColor.B)
                    frmCurrentColorForm.setCurrentColorHSV(frmCurrentColorForm.CurrentColor.A, frmCurrentColorForm.CurrentColor.R, frmCurrentColorForm.CurrentColor.G, frmCurrentColorForm.CurrentColor.B)
                Case Else
                    ' The pixel's Color is read again for each component and for each call; the
                    ' same value is passed to the ARGB, HSV and Color_Change updates.
                    frmCurrentColorForm.ChangeCurrentColor(CType(objIcon.getIconColor(intColorLocation), Color).A, CType(objIcon.getIconColor(intColorLocation), Color).R, CType(objIcon.getIconColor(intColorLocation), Color).G, CType(objIcon.getIconColor(intColorLocation), Color).B)
                    Me.frmCurrentColorForm.setCurrentColorHSV(CType(objIcon.getIconColor(intColorLocation), Color).A, CType(objIcon.getIconColor(intColorLocation), Color).R, CType(objIcon.getIconColor(intColorLocation), Color).G, CType(objIcon.getIconColor(intColorLocation), Color).B)
                    ' フォーカスを現在の色画面に移動
                    frmCurrentColorForm.selectCurrentColor()
                    frmCurrentColorForm.Color_Change(CType(objIcon.getIconColor(intColorLocation), Color), False, True)
            End Select
        End If
        objIcon = Nothing

    End Sub

End Class
