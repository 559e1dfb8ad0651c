Imports System.Reflection

''' <summary>The palette, current-colour and super-syringe windows docked in the main window.</summary>
Public Class ToolWindowTests

    ''' <summary>File > New's path with the New dialog answered: 32x32, colour depth from rd.</summary>
    Private Shared Function NewIcon(rd As Func(Of NewFile, RadioButton), Optional f As IconForm = Nothing) As IconForm
        ' The handler passed to Ui.Answer is set up before IconNew is called, since the dialog it
        ' fills comes from that call. It ticks the depth button returned by the passed function,
        ' then the 32 size, then OK.
        Ui.Answer(Of NewFile)(Sub(n)
                                  rd(n).Checked = True
                                  n.rdSize32.Checked = True
                                  n.btnOK.PerformClick()
                              End Sub)
        Ui.Main.IconNew(f)
        ' The new window is taken as the active MDI child; CType raises InvalidCastException if
        ' that child is another kind of form.
        Return CType(Ui.Main.ActiveMdiChild, IconForm)
    End Function

    Private Shared Function Tool(Of T As Control)() As T
        ' First raises InvalidOperationException when Panel1 holds no control of type T, and takes
        ' the earliest one when there are several.
        Return Ui.Main.Panel1.Controls.OfType(Of T)().First()
    End Function

    Private Shared Function Down(x As Integer, y As Integer) As MouseEventArgs
        ' Builds a single left-button press at (x, y) with no wheel movement.
        Return New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)
    End Function

    Private Shared Function Icon(f As IconForm) As MyIcon
        ' The window's current image is found by looking up its strCurrentIcon key in Icons and
        ' casting the result to MyIcon.
        Return CType(f.Icons(f.strCurrentIcon), MyIcon)
    End Function

    <Fact>
    Public Sub PaletteEntryAndColourChartPickTheCurrentColour()
        Ui.Run(Sub()
                   Try
                       Dim cc = Tool(Of CurrentColorForm)(), cp = Tool(Of ColorPaletteForm)()
                       Dim f = NewIcon(Function(n) n.rd256)
                       ' Entry 83 is column 3, row 5 of the sixteen-wide grid on a 13-pixel pitch.
                       Ui.Raise(cp.MyPalette1, "OnMouseDown", Down(8 + 13 * 3 + 5, 8 + 13 * 5 + 5))
                       Dim p = Icon(f).getPalette()(83)
                       Assert.Equal(83, f.CurrentColorNo)
                       ' The current-colour swatch and the green box must show palette entry 83 of
                       ' the image, with full alpha.
                       Assert.Equal(Color.FromArgb(255, p.Red, p.Green, p.Blue), cc.pbCurrentColor.BackColor)
                       Assert.Equal(CStr(p.Green), cc.TextBoxRGB_G.Text)

                       Dim g = NewIcon(Function(n) n.rdFullAlpha)
                       ' A full-alpha window swaps the palette grid for the colour chart and shows
                       ' the alpha box.
                       Assert.True(cp.MyPicturebox1.Visible)
                       Assert.True(cc.TextBoxRGB_A.Visible)
                       ' The chart's far corner is still inside the chart, whatever the font scaling.
                       Dim sz = cp.MyPicturebox1.ClientSize
                       Ui.Raise(cp.MyPicturebox1, "OnMouseDown", Down(sz.Width - 1, sz.Height - 1))
                       ' Reading the chart's own background bitmap at the clicked point gives the
                       ' colour the click must pick. Both the window and its current image must
                       ' then hold that colour.
                       Dim c = CType(cp.MyPicturebox1.BackgroundImage, Bitmap).GetPixel(sz.Width - 1, sz.Height - 1)
                       Assert.Equal(c, g.CurrentColor)
                       Assert.Equal(c, Icon(g).CurrentColor)

                       ' Back in the palette window, its palette and entry return.
                       f.Activate()
                       Assert.True(cp.MyPalette1.Visible)
                       Assert.False(cc.TextBoxRGB_A.Visible)
                       Assert.Equal(83, cp.MyPalette1.SelectPaletteNo)
                   Finally
                       Ui.CloseAll()
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub RgbChangeRewritesThePaletteEntryAndItsPixels()
        Ui.Run(Sub()
                   Try
                       Dim cc = Tool(Of CurrentColorForm)(), cp = Tool(Of ColorPaletteForm)()
                       Dim f = NewIcon(Function(n) n.rd16)
                       ' On the 16-colour grid the point is (130, 13), which is column 9 of row 0,
                       ' so entry 9 is picked.
                       Ui.Raise(cp.MyPalette1, "OnMouseDown", Down(8 + 13 * 9 + 5, 13))
                       ' Pixel 0 gets colour index 9 and a 0 mask bit, so it shows entry 9 and the
                       ' green change below must reach it.
                       Icon(f).setIconColor(0, 9) : Icon(f).setMaskData(0, 0)
                       f.Activate()
                       cc.TextBoxRGB_G.Text = "100"
                       Dim p = Icon(f).getPalette()(9)
                       Assert.Equal(100, CInt(p.Green))
                       Assert.Equal(100, CInt(cp.MyPalette1.getPaletteColorArray(9).Green))
                       ' Pixel index 0 is read at (0, 31), the bottom-left of the 32-pixel buffer,
                       ' so pixel indexes start at the bottom row; red and blue keep the entry's
                       ' old values.
                       Assert.Equal(Color.FromArgb(255, p.Red, 100, p.Blue), f.bmpBuffer.GetPixel(0, 31))
                   Finally
                       Ui.CloseAll()
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub RgbAndHsvControlsStayInStep()
        Ui.Run(Sub()
                   Try
                       Dim cc = Tool(Of CurrentColorForm)()
                       Dim f = NewIcon(Function(n) n.rdFull)
                       ' Scrolling the red bar to 255 and then typing 128 for green gives (255,
                       ' 128, 0). The maximum of 255 makes V 255, a minimum of 0 makes S 255, and
                       ' the hue 60 * 128 / 255 is about 30.
                       cc.TrackBarRGB_R.Value = 255 : Ui.Raise(cc.TrackBarRGB_R, "OnScroll", EventArgs.Empty)
                       cc.TextBoxRGB_G.Text = "128"
                       Assert.Equal({"30", "255", "255"}, {cc.TextBoxHSV_H.Text, cc.TextBoxHSV_S.Text, cc.TextBoxHSV_V.Text})
                       Assert.Equal(30, cc.TrackBarHSV_H.Value)
                       ' Hue 240 with S and V at 255 is pure blue, so RGB must read 0, 0, 255.
                       cc.TextBoxHSV_H.Text = "240"
                       Assert.Equal({"0", "0", "255"}, {cc.TextBoxRGB_R.Text, cc.TextBoxRGB_G.Text, cc.TextBoxRGB_B.Text})
                       ' Dropping V to 128 scales blue to 128, which shows both on the blue bar
                       ' and in the window's current colour.
                       cc.TrackBarHSV_V.Value = 128 : Ui.Raise(cc.TrackBarHSV_V, "OnScroll", EventArgs.Empty)
                       Assert.Equal(128, cc.TrackBarRGB_B.Value)
                       Assert.Equal(Color.FromArgb(255, 0, 0, 128), f.CurrentColor)
                   Finally
                       Ui.CloseAll()
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub TransparentSlotAndCurrentColourSlotCarryTheFrame()
        Ui.Run(Sub()
                   Try
                       Dim cc = Tool(Of CurrentColorForm)()
                       NewIcon(Function(n) n.rd2)
                       ' Clicking a slot must switch the transparent checkbox and also move the
                       ' pbSelected frame so that its bounds enclose the clicked slot.
                       Ui.Raise(cc.pbTransparent, "OnClick", EventArgs.Empty)
                       Assert.True(cc.ChkTransparent.Checked)
                       Assert.True(cc.pbSelected.Bounds.Contains(cc.pbTransparent.Bounds))
                       Ui.Raise(cc.pbCurrentColor, "OnClick", EventArgs.Empty)
                       Assert.False(cc.ChkTransparent.Checked)
                       Assert.True(cc.pbSelected.Bounds.Contains(cc.pbCurrentColor.Bounds))
                   Finally
                       Ui.CloseAll()
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub SuperSyringeStoresIntoTheChosenSlotAndRecallsIt()
        Ui.Run(Sub()
                   Try
                       Dim ss = Tool(Of SuperSyringeForm)()
                       Dim f = NewIcon(Function(n) n.rdFullAlpha)
                       ' Pixel 0 gets a partly transparent colour with a 0 mask bit, so its alpha
                       ' of 90 can be checked after the pick.
                       Icon(f).setIconColor(0, Color.FromArgb(90, 10, 20, 30)) : Icon(f).setMaskData(0, 0)
                       Ui.Main.ToolStripButton_SuperSyringe.PerformClick()
                       ' With the super-syringe tool active, clicking slot 3 selects it, and the
                       ' selection frame sits 4 pixels left of the slot.
                       Ui.Raise(ss.MyPicturebox3, "OnClick", EventArgs.Empty)
                       Assert.Equal(ss.MyPicturebox3.Left - 4, ss.SelectedPic.Left)
                       ' SuperSyringe is private and is called through reflection with 0.
                       ' Afterwards slot 3 must hold pixel 0's colour, alpha included.
                       GetType(IconForm).GetMethod("SuperSyringe", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {0})
                       Assert.Equal(Color.FromArgb(90, 10, 20, 30), ss.MyPicturebox3.BackColor)

                       ' Under the dot tool, the same slot click recalls the stored colour into
                       ' the current colour, and the alpha box shows 90.
                       Ui.Main.ToolStripButton_Dot.PerformClick()
                       Ui.Raise(ss.MyPicturebox3, "OnClick", EventArgs.Empty)
                       Assert.Equal(Color.FromArgb(90, 10, 20, 30), f.CurrentColor)
                       Assert.Equal("90", Tool(Of CurrentColorForm)().TextBoxRGB_A.Text)
                   Finally
                       Ui.CloseAll()
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub PastedOutOfRangeValuesAreClampedAndAnEmptiedAlphaBoxWaits()
        Ui.Run(Sub()
                   Try
                       Dim cc = Tool(Of CurrentColorForm)()
                       Dim f = NewIcon(Function(n) n.rdFullAlpha)
                       cc.TextBoxRGB_R.Text = "100"
                       ' A negative value is clamped to 0, both in the text and in its track bar.
                       cc.TextBoxRGB_R.Text = "-5"
                       Assert.Equal({"0", "0"}, {cc.TextBoxRGB_R.Text, CStr(cc.TrackBarRGB_R.Value)})
                       cc.TextBoxHSV_H.Text = "-30"
                       ' A hue below 0 becomes 0, and a value too large even for Integer becomes
                       ' 255; the resulting current colour is opaque white.
                       cc.TextBoxHSV_V.Text = "99999999999"
                       Assert.Equal({"0", "255"}, {cc.TextBoxHSV_H.Text, cc.TextBoxHSV_V.Text})
                       Assert.Equal(Color.FromArgb(255, 255, 255, 255), f.CurrentColor)
                       cc.TextBoxRGB_A.Text = "-5"
                       Assert.Equal({"0", "0"}, {cc.TextBoxRGB_A.Text, CStr(cc.TrackBarRGB_A.Value)})

                       ' Deleting the digits to type anew applies nothing until a digit comes; leaving
                       ' the box empty puts the value back.
                       cc.TextBoxRGB_A.Text = "200"
                       cc.TextBoxRGB_A.Text = ""
                       Assert.Equal("", cc.TextBoxRGB_A.Text)
                       Assert.Equal(200, f.CurrentColor.A)
                       ' Typing 1 and then 12 applies each step as it comes, ending at alpha 12
                       ' with RGB kept at 255.
                       cc.TextBoxRGB_A.Text = "1"
                       cc.TextBoxRGB_A.Text = "12"
                       Assert.Equal(Color.FromArgb(12, 255, 255, 255), f.CurrentColor)
                       cc.TextBoxRGB_A.Text = ""
                       ' After OnLeave on the empty box, it must read 12 again, the last value
                       ' applied.
                       Ui.Raise(cc.TextBoxRGB_A, "OnLeave", EventArgs.Empty)
                       Assert.Equal("12", cc.TextBoxRGB_A.Text)
                   Finally
                       Ui.CloseAll()
                   End Try
               End Sub)
    End Sub
End Class
