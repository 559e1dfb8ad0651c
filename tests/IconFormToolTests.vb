Imports System.Reflection

''' <summary>
''' The drawing tools of the icon window, driven as the user does: a tool button of the main
''' window, then mouse events on the canvas of a 16x16 16-colour icon made by File > New (all
''' transparent at first), drawing with palette index 9.
''' </summary>
Public Class IconFormToolTests

    ''' <summary>
    ''' Answers the New dialog with 16 colours and 16x16 before IconNew opens it. DoEvents lets the
    ''' new window become the active MDI child before it is read. Index 9 and red are set directly
    ''' on the window, so every drawing test paints with palette entry 9.
    ''' </summary>
    Private Shared Function NewIcon() As IconForm
        ' The answer is registered before IconNew, because IconNew shows the dialog modally and
        ' would otherwise wait for input.
        Ui.Answer(Of NewFile)(Sub(d)
                               d.rd16.Checked = True
                               d.rdSize16.Checked = True
                               d.btnOK.PerformClick()
                           End Sub)
        Ui.Main.IconNew(Nothing)
        Application.DoEvents()
        Dim frm As IconForm = DirectCast(Ui.Main.ActiveMdiChild, IconForm)
        frm.CurrentColorNo = 9
        frm.CurrentColor = Color.Red
        Return frm
    End Function

    ' A tool window of the main window (its fields are private).
    Private Shared Function Shown(Of T As Form)() As T
        ' First throws if no form of type T is open, so a tool window that is not shown fails the
        ' test here.
        Return Application.OpenForms.OfType(Of T)().First()
    End Function

    Private Shared Sub CloseIcon(ByVal frm As IconForm)
        ' Switches the colour window away from transparent mode, which DotInTransparentModeErases
        ' selects, so the next test starts drawing with a colour again.
        Shown(Of CurrentColorForm)().selectCurrentColor()
        Ui.CloseIcon(frm)
    End Sub

    ' Raises OnMouseDown/OnMouseMove/OnMouseUp/OnDoubleClick of a panel of the window at the
    ' centre of icon pixel (x, y).
    Private Shared Sub Mouse(ByVal frm As IconForm, ByVal panel As Control, ByVal name As String, ByVal x As Integer, ByVal y As Integer)
        ' pt is the panel's origin in MyPanel1's client coordinates. For MyPanel1 itself it is (0,
        ' 0); for the floating text panel it shifts the point into that panel's own coordinates.
        Dim pt As Point = frm.MyPanel1.PointToClient(panel.PointToScreen(Point.Empty))
        ' Canvas position of the pixel centre, less the scroll offsets. For example, with Zoom 10,
        ' x = 3 and no scrolling, X is 30 + 5 - 0 - 0 = 35.
        Dim args As Object = New MouseEventArgs(MouseButtons.Left, 1, x * frm.Zoom + frm.Zoom \ 2 - frm.HScrollBar1.Value - pt.X, y * frm.Zoom + frm.Zoom \ 2 - frm.VScrollBar1.Value - pt.Y, 0)
        ' The double-click handler gets plain EventArgs, as the framework raises it.
        If name = "OnDoubleClick" Then args = EventArgs.Empty
        ' The On* methods are Protected, so they are reached by reflection. Invoke dispatches
        ' virtually, so an override in the panel's class is the code that runs.
        GetType(Control).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(panel, {args})
    End Sub

    ''' <summary>
    ''' Down at the first pixel, a single move to the second, then up there. Equal points make a
    ''' click, and a distant second point makes a jump that the tool itself must bridge.
    ''' </summary>
    Private Shared Sub Stroke(ByVal frm As IconForm, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer)
        Mouse(frm, frm.MyPanel1, "OnMouseDown", x1, y1)
        Mouse(frm, frm.MyPanel1, "OnMouseMove", x2, y2)
        Mouse(frm, frm.MyPanel1, "OnMouseUp", x2, y2)
    End Sub

    ' The pixels of the current icon, a line a row: 't' transparent (index 0, mask 1), '#' index 9
    ' opaque, '?' anything else. Data rows are stored bottom-up.
    Private Shared Function Map(ByVal frm As IconForm) As String
        ' The icon shown is the one keyed by strCurrentIcon in Icons.
        Dim ico As MyIcon = DirectCast(frm.Icons(frm.strCurrentIcon), MyIcon)
        ' BIHeight counts colour and mask rows together, as in an icon's bitmap header, so it is
        ' halved.
        Dim w As Integer = ico.BIWidth, h As Integer = ico.BIHeight \ 2
        Dim s As String = ""
        For y As Integer = 0 To h - 1
            For x As Integer = 0 To w - 1
                ' Top row y maps to data row h - 1 - y. In a 16x16 icon, pixel (2, 0) is at index
                ' 15 * 16 + 2 = 242.
                Dim p As String = ico.getIconColor((h - 1 - y) * w + x) & "/" & ico.getMaskData((h - 1 - y) * w + x)
                ' Each row is w characters plus vbLf, so pixel (x, y) sits at y * (w + 1) + x;
                ' later tests edit expected maps by that index.
                s &= If(p = "9/0", "#", If(p = "0/1", "t", "?"))
            Next
            s &= vbLf
        Next
        Return s
    End Function

    ' A 16x16 map from the rows given (from row 0), the rest transparent.
    Private Shared Function Rows(ByVal ParamArray r() As String) As String
        ' Rows() with no arguments is the all-transparent icon. Rows given must be 16 characters
        ' each to line up with Map.
        Return String.Join("", Enumerable.Range(0, 16).Select(Function(y) If(y < r.Length, r(y), New String("t"c, 16)) & vbLf))
    End Function

    ' Draws on a new icon (after setup, if any) with the tool of the button, compares the map, then
    ' Undo gives the map before back and Redo the drawing, each marking the icon changed.
    Private Shared Sub DrawUndoRedo(ByVal button As ToolStripButton, ByVal setup As Action(Of IconForm), ByVal draw As Action(Of IconForm), ByVal expected As String)
        Ui.Run(Sub()
                   Dim frm As IconForm = NewIcon()
                   Try
                       If setup IsNot Nothing Then setup(frm)
                       ' Taken after setup, so Undo must go back to the setup's drawing, not to an
                       ' empty icon.
                       Dim before As String = Map(frm)
                       ' Clicked after setup, because Bar selects the Dot tool itself.
                       button.PerformClick()
                       draw(frm)
                       Assert.Equal(expected, Map(frm))
                       Assert.Equal(1, Ui.Main.CmdPaintTool)
                       ' Cleared so the next assertion shows that Undo itself marks the icon
                       ' changed.
                       frm.boChanged = False
                       Ui.Main.ToolStripButton_Undo.PerformClick()
                       Assert.Equal(before, Map(frm))
                       Assert.True(frm.boChanged)
                       frm.boChanged = False
                       Ui.Main.ToolStripButton_Redo.PerformClick()
                       Assert.Equal(expected, Map(frm))
                       Assert.True(frm.boChanged)
                   Finally
                       ' Runs even when an assertion fails, so the next test does not find this
                       ' window still open.
                       CloseIcon(frm)
                   End Try
               End Sub)
    End Sub

    ' A vertical line at x = 4, drawn with the dot tool.
    Private Shared Sub Bar(ByVal frm As IconForm)
        Ui.Main.ToolStripButton_Dot.PerformClick()
        ' One jump from the top row to the bottom. The full column comes from the dot tool
        ' bridging the jump; FillStopsAtTheLine relies on that column having no gaps.
        Stroke(frm, 4, 0, 4, 15)
    End Sub

    <Fact>
    Public Sub DotDrawsAndJoinsAJumpWithALine()
        DrawUndoRedo(Ui.Main.ToolStripButton_Dot, Nothing,
                     Sub(frm)
                         ' A jump of 6 across and 3 down is bridged with pixels in pairs, each
                         ' pair 2 columns right of the last (rows 4 to 7 of the expected map).
                         Stroke(frm, 3, 4, 9, 7)
                         ' Checks bmpBuffer at the stroke's end pixel (9, 7) and at the pixel
                         ' below it, indexing bmpBuffer by icon pixel.
                         Assert.Equal(255, frm.bmpBuffer.GetPixel(9, 7).A)
                         Assert.Equal(0, frm.bmpBuffer.GetPixel(9, 8).A)
                     End Sub,
                     Rows("tttttttttttttttt", "tttttttttttttttt", "tttttttttttttttt", "tttttttttttttttt",
                          "ttt##ttttttttttt", "ttttt##ttttttttt", "ttttttt##ttttttt", "ttttttttt#tttttt"))
    End Sub

    <Fact>
    Public Sub DotInTransparentModeErases()
        ' Bar fills column 4, then the transparent stroke from row 2 to row 13 clears those rows,
        ' leaving only rows 0, 1, 14 and 15.
        DrawUndoRedo(Ui.Main.ToolStripButton_Dot, AddressOf Bar,
                     Sub(frm)
                         Shown(Of CurrentColorForm)().selectTransparent()
                         Stroke(frm, 4, 2, 4, 13)
                     End Sub,
                     Rows("tttt#ttttttttttt", "tttt#ttttttttttt", "tttttttttttttttt", "tttttttttttttttt",
                          "tttttttttttttttt", "tttttttttttttttt", "tttttttttttttttt", "tttttttttttttttt",
                          "tttttttttttttttt", "tttttttttttttttt", "tttttttttttttttt", "tttttttttttttttt",
                          "tttttttttttttttt", "tttttttttttttttt", "tttt#ttttttttttt", "tttt#ttttttttttt"))
    End Sub

    <Fact>
    Public Sub FillStopsAtTheLine()
        ' A click at (1, 8) fills columns 0 to 3 with index 9. Column 4 was already 9 from Bar, so
        ' every row reads "#####" followed by 11 transparent pixels, and nothing right of the bar
        ' is touched.
        DrawUndoRedo(Ui.Main.ToolStripButton_Fill, AddressOf Bar,
                     Sub(frm) Stroke(frm, 1, 8, 1, 8),
                     String.Concat(Enumerable.Repeat("#####ttttttttttt" & vbLf, 16)))
    End Sub

    <Fact>
    Public Sub LineSquareAndCircleToolsDrawFromTheFirstToTheSecondPoint()
        ' Drawn from (9, 7) to (3, 4), the reverse of the dot test. The pixel pairs fall mirrored:
        ' row 4 holds only column 3 here against columns 3 and 4 there, so the line starts at the
        ' first point.
        DrawUndoRedo(Ui.Main.ToolStripButton_Line, Nothing, Sub(frm) Stroke(frm, 9, 7, 3, 4),
                     Rows("tttttttttttttttt", "tttttttttttttttt", "tttttttttttttttt", "tttttttttttttttt",
                          "ttt#tttttttttttt", "tttt##tttttttttt", "tttttt##tttttttt", "tttttttt##tttttt"))
        ' Outline with corners (3, 4) and (9, 7), both included: 7 wide and 4 high.
        DrawUndoRedo(Ui.Main.ToolStripButton_Square, Nothing, Sub(frm) Stroke(frm, 3, 4, 9, 7),
                     Rows("tttttttttttttttt", "tttttttttttttttt", "tttttttttttttttt", "tttttttttttttttt",
                          "ttt#######tttttt", "ttt#ttttt#tttttt", "ttt#ttttt#tttttt", "ttt#######tttttt"))
        ' A second point outside the icon is kept at its edge.
        DrawUndoRedo(Ui.Main.ToolStripButton_SquareFill, Nothing, Sub(frm) Stroke(frm, 12, 13, 20, 20),
                     Rows("tttttttttttttttt", "tttttttttttttttt", "tttttttttttttttt", "tttttttttttttttt",
                          "tttttttttttttttt", "tttttttttttttttt", "tttttttttttttttt", "tttttttttttttttt",
                          "tttttttttttttttt", "tttttttttttttttt", "tttttttttttttttt", "tttttttttttttttt",
                          "tttttttttttttttt", "tttttttttttt####", "tttttttttttt####", "tttttttttttt####"))
        ' The first point is the centre; the part left of the icon is cut off.
        DrawUndoRedo(Ui.Main.ToolStripButton_Circle, Nothing, Sub(frm) Stroke(frm, 3, 4, 9, 7),
                     Rows("tttttttttttttttt", "#######ttttttttt", "ttttttt##ttttttt", "ttttttttt#tttttt",
                          "ttttttttt#tttttt", "ttttttttt#tttttt", "ttttttt##ttttttt", "#######ttttttttt"))
        ' Centre (3, 4) with radii 6 across and 3 down gives rows 1 to 7 and a rightmost column of
        ' 9. Columns left of 0 are cut, so every row starts filled at column 0.
        DrawUndoRedo(Ui.Main.ToolStripButton_CircleFill, Nothing, Sub(frm) Stroke(frm, 3, 4, 9, 7),
                     Rows("tttttttttttttttt", "#######ttttttttt", "#########ttttttt", "##########tttttt",
                          "##########tttttt", "##########tttttt", "#########ttttttt", "#######ttttttttt"))
    End Sub

    <Fact>
    Public Sub AWidth3LineIsStoredAsItsPreviewInsideTheDraggedBox()
        Ui.Run(Sub()
                   Dim frm As IconForm = NewIcon()
                   Try
                       ' The width the test name calls 3. Item 0 is restored in Finally, so later
                       ' tests draw with the first width.
                       Ui.Main.MyListItem21.SelectItem(2)
                       Ui.Main.ToolStripButton_Line.PerformClick()
                       Mouse(frm, frm.MyPanel1, "OnMouseDown", 1, 2)
                       Mouse(frm, frm.MyPanel1, "OnMouseMove", 12, 5)
                       ' bmpLine is private; during the drag it holds the preview of the line.
                       Dim line As Bitmap = GetType(IconForm).GetField("bmpLine", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm)
                       ' Built in Map's layout: 16 pixels, then vbLf at x = 16, with any non-zero
                       ' alpha counted as drawn.
                       Dim preview As String = String.Concat(From y In Enumerable.Range(0, 16) From x In Enumerable.Range(0, 17) Select If(x = 16, vbLf, If(line.GetPixel(x, y).A = 0, "t", "#")))
                       Mouse(frm, frm.MyPanel1, "OnMouseUp", 12, 5)
                       ' After the mouse is released, the stored pixels must equal the preview as
                       ' it was while dragging.
                       Assert.Equal(preview, Map(frm))
                       Assert.Equal(Rows("tttttttttttttttt", "tttttttttttttttt", "tt#####ttttttttt", "t###########tttt", "tt###########ttt", "ttttttt#####tttt"), Map(frm))
                   Finally
                       Ui.Main.MyListItem21.SelectItem(0)
                       CloseIcon(frm)
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub SyringePicksThePaletteColourOrTransparentWithoutAnUndoStep()
        Ui.Run(Sub()
                   Dim frm As IconForm = NewIcon()
                   Try
                       Bar(frm)
                       ' The undo count after Bar. It is compared at the end to show that picking
                       ' colours added no undo step.
                       Dim steps As Integer = DirectCast(frm.colRedoUndo(frm.strCurrentIcon), RedoUndo).UndoStatus()
                       Dim ico As MyIcon = DirectCast(frm.Icons(frm.strCurrentIcon), MyIcon)
                       Dim ccf As CurrentColorForm = Shown(Of CurrentColorForm)()
                       ' Set to something other than 9, so picking 9 shows as a change.
                       frm.CurrentColorNo = 3
                       Ui.Main.ToolStripButton_Syringe.PerformClick()
                       ' A click on the bar picks index 9. The colour window gets that palette
                       ' entry's RGB at full alpha.
                       Stroke(frm, 4, 5, 4, 5)
                       Assert.Equal(9, frm.CurrentColorNo)
                       Assert.Equal(Color.FromArgb(255, ico.getPaletteRed(9), ico.getPaletteGreen(9), ico.getPaletteBlue(9)).ToArgb(), ccf.CurrentColor.ToArgb())
                       Assert.False(ccf.ChkTransparent.Checked)
                       ' A transparent pixel turns on transparent mode instead of picking an
                       ' index.
                       Stroke(frm, 0, 5, 0, 5)
                       Assert.True(ccf.ChkTransparent.Checked)
                       Assert.Equal(steps, DirectCast(frm.colRedoUndo(frm.strCurrentIcon), RedoUndo).UndoStatus())
                   Finally
                       CloseIcon(frm)
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub SuperSyringeStoresAnOpaqueColourInTheSelectedSlot()
        Ui.Run(Sub()
                   Dim frm As IconForm = NewIcon()
                   Try
                       Bar(frm)
                       Dim ico As MyIcon = DirectCast(frm.Icons(frm.strCurrentIcon), MyIcon)
                       Dim ss As SuperSyringeForm = Shown(Of SuperSyringeForm)()
                       Ui.Main.ToolStripButton_SuperSyringe.PerformClick()
                       ' Black first, so the assertion after clicking transparent pixel (0, 5)
                       ' shows the slot was left as it was.
                       ss.SetColor(Color.Black)
                       Stroke(frm, 0, 5, 0, 5)
                       Assert.Equal(Color.Black.ToArgb(), ss.Syringe(ss.SelectedSyringeNo).BackColor.ToArgb())
                       ' An opaque pixel stores its palette colour, at full alpha, in the selected
                       ' slot.
                       Stroke(frm, 4, 5, 4, 5)
                       Assert.Equal(Color.FromArgb(255, ico.getPaletteRed(9), ico.getPaletteGreen(9), ico.getPaletteBlue(9)).ToArgb(), ss.Syringe(ss.SelectedSyringeNo).BackColor.ToArgb())
                       ' Compares only row 0: its 16 pixels plus vbLf, with the rest taken from
                       ' the empty map.
                       Assert.Equal(Rows("tttt#ttttttttttt"), Map(frm).Substring(0, 17) & Rows().Substring(17))
                   Finally
                       CloseIcon(frm)
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub TextIsPlacedDraggedAndStampedByDoubleClick()
        Ui.Run(Sub()
                   Dim frm As IconForm = NewIcon()
                   Try
                       Ui.Main.ToolStripButton_Text.PerformClick()
                       ' Registered before the click that opens the font dialog.
                       Ui.Answer(Of FontDialog)(Sub(d)
                                                 d.txtFontText.Text = "gy"
                                                 d.OK_Button.PerformClick()
                                             End Sub)
                       ' The click places the text on the floating MyPanel2. The icon stays empty
                       ' and the format list is disabled until the text is stamped.
                       Stroke(frm, 1, 0, 1, 0)
                       Assert.True(frm.MyPanel2.Visible)
                       Assert.False(frm.cmbFormat.Enabled)
                       Assert.Equal(Rows(), Map(frm))
                       ' One colour, no smoothing. Dragged to (3, dy) its last row lies just below the
                       ' icon and is cut off there.
                       Dim dy As Integer = 17 - frm.bmpFont.Height
                       Dim expected() As Char = Rows().ToCharArray()
                       For x As Integer = 0 To frm.bmpFont.Width - 1
                           For y As Integer = 0 To frm.bmpFont.Height - 1
                               Dim c As Integer = frm.bmpFont.GetPixel(x, y).ToArgb()
                               ' Every pixel is exactly red or fully zero; the hex value names the
                               ' pixel that is neither.
                               Assert.True(c = Color.Red.ToArgb() OrElse c = 0, Hex(c))
                               ' Shifts each drawn text pixel by (3, dy) and drops any that fall
                               ' at x or y of 16 or more.
                               If c <> 0 AndAlso x + 3 < 16 AndAlso y + dy < 16 Then expected((y + dy) * 17 + x + 3) = "#"c
                           Next
                       Next
                       ' Ensures some of the text lands inside the icon, so the comparison below
                       ' is not trivially empty.
                       Assert.Contains("#", New String(expected))
                       Mouse(frm, frm.MyPanel2, "OnMouseDown", 2, 1)
                       ' Dragging from (2, 1) to (4, 1 + dy) moves the text by (2, dy), from (1,
                       ' 0) to (3, dy).
                       Mouse(frm, frm.MyPanel2, "OnMouseMove", 4, 1 + dy)
                       Mouse(frm, frm.MyPanel2, "OnMouseUp", 4, 1 + dy)
                       ' The double click stamps the text into the icon, hides the panel and
                       ' enables the format list again.
                       Mouse(frm, frm.MyPanel2, "OnDoubleClick", 4, 1 + dy)
                       Assert.False(frm.MyPanel2.Visible)
                       Assert.True(frm.cmbFormat.Enabled)
                       Assert.Equal(New String(expected), Map(frm))
                       ' The whole stamped text is removed by a single Undo.
                       Ui.Main.ToolStripButton_Undo.PerformClick()
                       Assert.Equal(Rows(), Map(frm))
                       Ui.Main.ToolStripButton_Redo.PerformClick()
                       Assert.Equal(New String(expected), Map(frm))
                   Finally
                       CloseIcon(frm)
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub UndoWhileTextIsShownCancelsIt()
        Ui.Run(Sub()
                   Dim frm As IconForm = NewIcon()
                   Try
                       Bar(frm)
                       Ui.Main.ToolStripButton_Text.PerformClick()
                       Ui.Answer(Of FontDialog)(Sub(d)
                                                 d.txtFontText.Text = "I"
                                                 d.OK_Button.PerformClick()
                                             End Sub)
                       Stroke(frm, 1, 0, 1, 0)
                       ' New is disabled while the text floats.
                       Assert.False(Ui.Main.ToolStripButton_New.Enabled)
                       Ui.Main.ToolStripButton_Undo.PerformClick()
                       ' The assertions follow a zoom change, so the cancelled text must stay
                       ' hidden through it.
                       frm.ToolStripButton_cmbZoom.SelectedIndex = 5
                       Assert.False(frm.MyPanel2.Visible)
                       Assert.True(frm.cmbFormat.Enabled)
                       Assert.True(Ui.Main.ToolStripButton_New.Enabled)
                   Finally
                       CloseIcon(frm)
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub DotHitsTheRightPixelOfAnAddedFormatZoomedAndScrolled()
        Ui.Run(Sub()
                   Dim frm As IconForm = NewIcon()
                   Try
                       Ui.Answer(Of NewFile)(Sub(d)
                                              d.rd16.Checked = True
                                              d.rdSize32.Checked = True
                                              d.btnOK.PerformClick()
                                          End Sub)
                       ' Adds a 32x32 format to this window rather than opening a new one.
                       Ui.Main.IconNew(frm)
                       ' Set again for the added format, which is the one drawn on below.
                       frm.CurrentColorNo = 9
                       frm.ToolStripButton_cmbZoom.SelectedIndex = 9
                       ' The window is shrunk so the zoomed canvas needs scroll bars. DoEvents
                       ' lays it out before the scroll values are set.
                       frm.Size = New Size(250, 250)
                       Application.DoEvents()
                       frm.HScrollBar1.Value = 95
                       frm.VScrollBar1.Value = 130
                       Ui.Main.ToolStripButton_Dot.PerformClick()
                       ' Mouse subtracts the scroll values, so the click must still land on pixel
                       ' (20, 25).
                       Stroke(frm, 20, 25, 20, 25)
                       Dim expected() As Char = String.Concat(Enumerable.Repeat(New String("t"c, 32) & vbLf, 32)).ToCharArray()
                       ' A 32-wide map has 33 characters a row, so pixel (20, 25) is at 25 * 33 +
                       ' 20.
                       expected(25 * 33 + 20) = "#"c
                       Assert.Equal(New String(expected), Map(frm))
                   Finally
                       CloseIcon(frm)
                   End Try
               End Sub)
    End Sub

    ' Paints the canvas as the framework does when only clip needs it, into a bitmap of the panel's size.
    Private Shared Function Painted(ByVal frm As IconForm, ByVal clip As Rectangle) As Bitmap
        ' The Graphics is not clipped. Only the ClipRectangle of the event tells the handler what
        ' is needed, so only pixels inside clip are meaningful.
        Dim b As New Bitmap(frm.MyPanel1.Width, frm.MyPanel1.Height)
        Dim g As Graphics = Graphics.FromImage(b)
        Ui.Raise(frm.MyPanel1, "OnPaint", New PaintEventArgs(g, clip))
        g.Dispose()
        Return b
    End Function

    <Fact>
    Public Sub APartialRepaintWhileDraggingAShapeShowsThatPartOfTheView()
        ' Each tool gets its own new icon, so one tool's drawing cannot affect another's.
        For Each button As ToolStripButton In {Ui.Main.ToolStripButton_Line, Ui.Main.ToolStripButton_Square, Ui.Main.ToolStripButton_Circle}
            Ui.Run(Sub()
                       Dim frm As IconForm = NewIcon()
                       Try
                           Bar(frm)
                           button.PerformClick()
                           ' The drag is left open, so the paints below show the shape as a
                           ' preview.
                           Mouse(frm, frm.MyPanel1, "OnMouseDown", 2, 2)
                           Mouse(frm, frm.MyPanel1, "OnMouseMove", 12, 9)
                           Dim z As Integer = frm.Zoom
                           ' Offset by 3 and 1 so the clip's edges cut through icon pixels rather
                           ' than along their borders.
                           Dim clip As New Rectangle(8 * z + 3, 3 * z + 1, 6 * z, 5 * z)
                           Dim full As Bitmap = Painted(frm, New Rectangle(Point.Empty, frm.MyPanel1.Size))
                           Dim part As Bitmap = Painted(frm, clip)
                           For x As Integer = 0 To 15
                               For y As Integer = 0 To 15
                                   Dim p As New Point(x * z + z \ 2, y * z + z \ 2)
                                   ' Compares only the pixel centres that lie inside clip; the
                                   ' message names the tool and pixel that differ.
                                   If clip.Contains(p) Then Assert.True(full.GetPixel(p.X, p.Y) = part.GetPixel(p.X, p.Y), button.Name & " " & x & "," & y)
                               Next
                           Next
                           ' Ends the drag before the window is closed.
                           Mouse(frm, frm.MyPanel1, "OnMouseUp", 12, 9)
                       Finally
                           CloseIcon(frm)
                       End Try
                   End Sub)
        Next
    End Sub
End Class
