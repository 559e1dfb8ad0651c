Imports System.Reflection

''' <summary>File and Multi-icon jobs of the main window: New, Open, Save, palettes, merge, delete, close.</summary>
Public Class FileJobsTests

    ' Stored pixel i (bottom row first) of a test image: palette index, colour and mask bit.
    Private Shared ReadOnly Idx As Func(Of Integer, Integer, Byte) = Function(i, bits) CByte((i * 7 + i \ 3) Mod (1 << Math.Min(bits, 8)))
    ''' <summary>
    ''' Alpha varies only at 32 bits, and every other depth gets opaque colours. For example, i = 10
    ''' at 32 bits gives alpha 290 Mod 256 = 34, red 30, green 50 and blue 110.
    ''' </summary>
    Private Shared ReadOnly Argb As Func(Of Integer, Integer, Color) = Function(i, bits) Color.FromArgb(If(bits = 32, i * 29 Mod 256, 255), i * 3 Mod 256, i * 5 Mod 256, i * 11 Mod 256)
    ''' <summary>
    ''' Masks every third stored pixel (i = 0, 3, 6, …); DibColor, the PNG expectations and the DIB
    ''' mask rows all read the mask this way.
    ''' </summary>
    Private Shared ReadOnly Msk As Func(Of Integer, Byte) = Function(i) CByte(If(i Mod 3 = 0, 1, 0))
    ''' <summary>
    ''' Every file these tests write goes into this one temp folder, which Save and Ico create when
    ''' needed.
    ''' </summary>
    Private Shared ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "MiroToFileJobs")

    ''' <summary>
    ''' Runs [call] while a timer answers its modal dialogs: the New dialog with choice (depth, size;
    ''' custom is 33×256) and OK, message boxes with r. Returns the messages shown.
    ''' </summary>
    Private Shared Function Dialogs(ByVal [call] As Action, Optional ByVal r As DialogResult = DialogResult.OK, Optional ByVal choice As String() = Nothing) As String
        ' The timer ticks on the UI thread, so it keeps firing while [call] blocks inside a modal
        ' dialog's message loop; each tick answers at most one dialog.
        Dim seen As New List(Of String)
        Using t As New Timer With {.Interval = 50}
            AddHandler t.Tick, Sub()
                                   ' A modal form that has already been answered keeps a
                                   ' DialogResult other than None until it closes, so it is
                                   ' skipped and not answered twice.
                                   Dim f = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(x) x.Modal AndAlso x.DialogResult = DialogResult.None)
                                   If TypeOf f Is NewFile Then
                                       ' choice holds radio button names, which are searched
                                       ' through the dialog's whole control tree; the two size
                                       ' boxes always get 33 and 256, and the custom choice then
                                       ' takes those values.
                                       For Each c In choice : CType(f.Controls.Find(c, True)(0), RadioButton).Checked = True : Next
                                       f.Controls.Find("TextBox1", True)(0).Text = "33" : f.Controls.Find("TextBox2", True)(0).Text = "256"
                                       CType(f, NewFile).btnOK.PerformClick()
                                   ElseIf f IsNot Nothing Then
                                       ' Any other modal form is treated as the program's message
                                       ' box, and its text is read from a private msgbox_text
                                       ' field by reflection.
                                       seen.Add(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f))
                                       ' Setting DialogResult on a modal form closes it, and r
                                       ' becomes the value returned to the code that showed it.
                                       f.DialogResult = r
                                   End If
                               End Sub
            t.Start()
            [call]()
        End Using
        ' Joins the messages with line feeds; an empty string means no message box appeared.
        Return String.Join(vbLf, seen)
    End Function

    ''' <summary>File > New, or Multi-icon > Add new icon into target, through the New dialog.</summary>
    Private Shared Function NewIcon(ByVal depth As String, ByVal size As String, Optional ByVal target As IconForm = Nothing, Optional ByVal expect As String = "") As IconForm
        ' Fails if the New dialog led to any message other than expect; the icon window that was
        ' created or filled is then the active MDI child.
        Assert.Equal(expect, Dialogs(Sub() Ui.Main.IconNew(target), , {depth, size}))
        Return Ui.Main.ActiveMdiChild
    End Function

    ''' <summary>File > Open, or Multi-icon > Add from icon file into into; expect starts the message shown.</summary>
    Private Shared Function Open(ByVal file As String, Optional ByVal into As IconForm = Nothing, Optional ByVal expect As String = "") As IconForm
        Dim n = Ui.Main.MdiChildren.Length
        ' IconOpen is not public, so it is called by reflection; into set to Nothing means the
        ' file opens in a new window.
        Dim msg = Dialogs(Sub() GetType(MainForm).GetMethod("IconOpen", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Ui.Main, New Object() {file, into}))
        Assert.StartsWith(expect, msg)
        ' StartsWith accepts any message when expect is empty, so this second check makes an empty
        ' expect also mean that no message was shown.
        If expect = "" Then Assert.Equal("", msg)
        ' Only a successful open into a new window adds a window; merging into an existing one, or
        ' an open that fails, leaves the count unchanged.
        Assert.Equal(n + If(into Is Nothing AndAlso expect = "", 1, 0), Ui.Main.MdiChildren.Length)
        Return Ui.Main.ActiveMdiChild
    End Function

    Private Shared Sub Save(ByVal file As String)
        Directory.CreateDirectory(Dir)
        ' Saves the active window to file and fails if any message box comes up.
        Assert.Equal("", Dialogs(Sub() Ui.Main.IconSave(file)))
    End Sub

    ''' <summary>A DIB of the test pattern: BITMAPINFOHEADER, palette, colour rows and mask rows, rows padded to 4 bytes.</summary>
    Friend Shared Function Dib(ByVal w As Integer, ByVal h As Integer, ByVal bits As Integer) As Byte()
        Dim ms As New MemoryStream, bw As New BinaryWriter(ms)
        ' The header height is twice the image height because it covers the colour rows and the
        ' mask rows together.
        For Each v In {40, w, h * 2} : bw.Write(v) : Next
        bw.Write(CShort(1)) : bw.Write(CShort(bits))
        ' The image size field is colour row bytes plus mask row bytes, times h. For example, w =
        ' 9 at 4 bits gives (36 + 31) \ 32 = 2 words plus (9 + 31) \ 32 = 1 word, so (2 + 1) × 4 ×
        ' 9 = 108.
        For Each v In {0, ((w * bits + 31) \ 32 + (w + 31) \ 32) * 4 * h, 0, 0, 0, 0} : bw.Write(v) : Next
        If bits <= 8 Then
            ' Palette entries are written blue, green, red, reserved, so entry k shows red k×7,
            ' green k×5 and blue k×3, which is what DibColor expects.
            For k = 0 To (1 << bits) - 1 : bw.Write({CByte(k * 3 Mod 256), CByte(k * 5 Mod 256), CByte(k * 7 Mod 256), CByte(255)}) : Next
        End If
        Dim rows = Sub(b As Integer, value As Func(Of Integer, Integer))
                       For y = 0 To h - 1
                           ' Pads each row to whole 32-bit words; for example, 36 pixels at 1 bit
                           ' need 36 bits, which become 8 bytes.
                           Dim row(((w * b + 31) \ 32) * 4 - 1) As Byte
                           For x = 0 To w - 1
                               Dim i = y * w + x
                               If b <= 8 Then
                                   ' Packs pixels narrower than a byte from the high bits down,
                                   ' using the shift 8 − b − (x×b Mod 8). At 4 bits, x = 0 shifts
                                   ' by 4 into the high nibble, and x = 1 shifts by 0 into the low
                                   ' nibble of the same byte.
                                   row(x * b \ 8) = row(x * b \ 8) Or CByte(value(i) << (8 - b - x * b Mod 8))
                               Else
                                   Dim c = Argb(i, b)
                                   ' Copies b\8 of the four bytes B, G, R, A, so a 24-bit row
                                   ' drops the alpha that Argb would give.
                                   Array.Copy({c.B, c.G, c.R, c.A}, 0, row, x * b \ 8, b \ 8)
                               End If
                           Next
                           bw.Write(row)
                       Next
                   End Sub
        ' The colour rows come first and the mask rows follow, both bottom row first; the mask
        ' always uses the 1-bit packing.
        rows(bits, Function(i) Idx(i, bits))
        rows(1, Function(i) Msk(i))
        Return ms.ToArray()
    End Function

    ''' <summary>The colour a DIB test image shows at stored pixel i (alpha 0 where masked).</summary>
    Friend Shared Function DibColor(ByVal i As Integer, ByVal bits As Integer) As Color
        Dim k = Idx(i, bits)
        ' Above 8 bits the expected colour is the Argb pattern itself; otherwise it is palette
        ' entry Idx, opaque. For example, i = 1 at 4 bits gives index 7, which is red 49, green
        ' 35, blue 21.
        Dim c = If(bits > 8, Argb(i, bits), Color.FromArgb(k * 7 Mod 256, k * 5 Mod 256, k * 3 Mod 256))
        ' A masked pixel is expected to be transparent whatever colour its colour row holds.
        Return If(Msk(i) = 1, Color.Transparent, c)
    End Function

    ''' <summary>A PNG whose stored pixel i has colour px(i).</summary>
    Friend Shared Function Png(ByVal w As Integer, ByVal h As Integer, ByVal px As Func(Of Integer, Color)) As Byte()
        Using bmp As New Bitmap(w, h), ms As New MemoryStream
            ' Stored pixel i counts from the bottom row up, as in a DIB, so the row is flipped; i
            ' = 0 is the bottom-left pixel.
            For i = 0 To w * h - 1 : bmp.SetPixel(i Mod w, h - 1 - i \ w, px(i)) : Next
            bmp.Save(ms, Imaging.ImageFormat.Png)
            Return ms.ToArray()
        End Using
    End Function

    ''' <summary>An .ico file of images given as {width, height, bit count, data}.</summary>
    Private Shared Function Ico(ByVal file As String, ParamArray imgs As Object()()) As String
        Directory.CreateDirectory(Dir)
        Dim ms As New MemoryStream, bw As New BinaryWriter(ms)
        ' Writes the 6-byte header: reserved 0, type 1 and the image count.
        bw.Write(CShort(0)) : bw.Write(CShort(1)) : bw.Write(CShort(imgs.Length))
        ' Image data starts after the header and the 16-byte entries; each entry's offset then
        ' moves on by the length of the image before it.
        Dim off = 6 + 16 * imgs.Length
        For Each m In imgs
            ' Width and height bytes store the size Mod 256, so 256 is written as 0, and Entries
            ' reads that back as 256.
            bw.Write({CByte(m(0) Mod 256), CByte(m(1) Mod 256), CByte(0), CByte(0)})
            ' Writes planes 1, the bit count, the data length and the offset; together these fill
            ' out the entry's 16 bytes.
            bw.Write(CShort(1)) : bw.Write(CShort(m(2))) : bw.Write(m(3).Length) : bw.Write(off)
            off += m(3).Length
        Next
        For Each m In imgs : bw.Write(CType(m(3), Byte())) : Next
        file = Path.Combine(Dir, file)
        IO.File.WriteAllBytes(file, ms.ToArray())
        Return file
    End Function

    ''' <summary>Entries of an .ico file as {width, height, bit count, data}, checking the 6-byte header and that the data follows the 16-byte entries without gaps.</summary>
    Private Shared Function Entries(ByVal file As String) As List(Of Object())
        Dim b = IO.File.ReadAllBytes(file)
        ' The reserved word must be 0 and the type must be 1.
        Assert.Equal({0, 1}, {BitConverter.ToInt16(b, 0), BitConverter.ToInt16(b, 2)})
        Dim n = BitConverter.ToInt16(b, 4), off = 6 + 16 * n, list As New List(Of Object())
        For e = 0 To n - 1
            Dim p = 6 + 16 * e, size = BitConverter.ToInt32(b, p + 8)
            ' Each entry's offset must equal the running total, so the images lie back to back in
            ' entry order.
            Assert.Equal(off, BitConverter.ToInt32(b, p + 12))
            list.Add({If(b(p) = 0, 256, b(p)), If(b(p + 1) = 0, 256, b(p + 1)), BitConverter.ToInt16(b, p + 6), b.Skip(off).Take(size).ToArray()})
            off += size
        Next
        ' Fails if any bytes trail the last image.
        Assert.Equal(b.Length, off)
        Return list
    End Function

    ''' <summary>Compares the bitmap with px of stored pixel i; any colour with alpha 0 counts as transparent.</summary>
    Friend Shared Sub AssertPixels(ByVal bmp As Bitmap, ByVal px As Func(Of Integer, Color))
        For i = 0 To bmp.Width * bmp.Height - 1
            ' Reads in the same bottom-up order as Png; any pixel with alpha 0 on either side
            ' compares as 0, so transparent pixels match whatever their RGB.
            Dim c = bmp.GetPixel(i Mod bmp.Width, bmp.Height - 1 - i \ bmp.Width)
            Assert.Equal(If(px(i).A = 0, 0, px(i).ToArgb()), If(c.A = 0, 0, c.ToArgb()))
        Next
    End Sub

    Private Shared Sub AssertSameImages(ByVal a As IconForm, ByVal b As IconForm)
        ' Both windows must hold the same set of format texts; these are sorted because the
        ' collection order may differ.
        Assert.Equal(a.Icons.Cast(Of MyIcon).Select(Function(m) m.IconFormatText).OrderBy(Function(s) s), b.Icons.Cast(Of MyIcon).Select(Function(m) m.IconFormatText).OrderBy(Function(s) s))
        For Each m As MyIcon In a.Icons
            ' Looks up the matching image by format text, and only the first n entries, half of
            ' BIWidth × BIHeight, of each array are compared.
            Dim o As MyIcon = b.Icons(m.IconFormatText), n = m.BIWidth * m.BIHeight \ 2
            ' 24-bit colours keep no alpha.
            Dim cut = Function(x As Array) If(x Is Nothing, Nothing, x.Cast(Of Object).Take(n).Select(Function(v) If(m.BIBitCnts = 24 AndAlso TypeOf v Is Color, Color.FromArgb(255, CType(v, Color)), v)).ToArray())
            Assert.Equal(cut(m.IconColors_), cut(o.IconColors_))
            Assert.Equal(cut(m.IconColorsFull_), cut(o.IconColorsFull_))
            Assert.Equal(cut(m.MaskData_), cut(o.MaskData_))
            ' The palettes must match in full.
            Assert.Equal(m.pltColors_, o.pltColors_)
        Next
    End Sub

    <Fact>
    Public Sub OpenReadsEveryDepthAndSaveWritesItBack()
        Ui.Run(Sub()
                   Dim env = Ui.Main.frmEnvironment
                   ' Covers DIBs from 1 to 32 bits; sizes such as 17×17 at 24 bits (408 bits,
                   ' padded to 52 bytes per row) exercise the row padding.
                   Dim dibs = {({24, 24, 1}), ({20, 20, 4}), ({18, 18, 8}), ({17, 17, 24}), ({32, 32, 32})}
                   Dim pngs = {({32, 32, 1}), ({9, 9, 4}), ({256, 256, 32})}
                   ' Builds the window's key from width × height plus the format text at the
                   ' depth's index in {1, 4, 8, 24, 32}.
                   Dim key = Function(d As Integer()) d(0) & "×" & d(1) & strIconFormatText(Array.IndexOf({1, 4, 8, 24, 32}, d(2)))
                   ' A 32-bit PNG gets the Argb pattern with its masked pixels fully transparent;
                   ' the lower-declared PNGs use only navy and gold, chosen by the 1-bit index.
                   Dim px = Function(d As Integer) Function(i As Integer) If(d = 32, If(Msk(i) = 1, Color.FromArgb(0, 0, 0, 0), Argb(i, 32)), If(Idx(i, 1) = 0, Color.Navy, Color.Gold))
                   Dim imgs = dibs.Select(Function(d) New Object() {d(0), d(1), d(2), Dib(d(0), d(1), d(2))}).Concat(
                              pngs.Select(Function(d) New Object() {d(0), d(1), d(2), Png(d(0), d(1), px(d(2)))})).ToArray()
                   Dim f = Open(Ico("every.ico", imgs))
                   Try
                       ' All eight images must be kept and listed in the format combo.
                       Assert.Equal(8, f.Icons.Count)
                       Assert.Equal(8, f.cmbFormat.Items.Count)
                       For Each d In dibs
                           AssertPixels(CType(f.Icons(key(d)), MyIcon).bmpBuffer, Function(i) DibColor(i, d(2)))
                       Next
                       For Each d In pngs
                           AssertPixels(CType(f.Icons(key(d)), MyIcon).bmpBuffer, px(d(2)))
                       Next

                       ' PNG only for 256×256: the DIBs come back byte for byte, the smaller PNGs as DIBs.
                       env.PNGIcon = True : env.PNGSize256 = True : env.PNGSizeAll = False
                       Dim saved = Path.Combine(Dir, "saved.ico")
                       Save(saved)
                       Dim e = Entries(saved)
                       Assert.Equal(8, e.Count)
                       For Each img In imgs
                           ' Finds each saved entry by width, height and bit count, which are
                           ' unique among the eight images.
                           Dim blob As Byte() = e.Single(Function(x) x(0) = img(0) AndAlso x(1) = img(1) AndAlso x(2) = img(2))(3)
                           If img(0) = 256 Then
                               ' Only the 256×256 image is written as PNG here, so only its first
                               ' 8 bytes, the PNG signature, are compared.
                               Assert.Equal(CType(img(3), Byte()).Take(8), blob.Take(8))
                           Else
                               ' A source DIB, whose first byte 40 is its header size, must come
                               ' back byte for byte; for a smaller source PNG, the saved blob is
                               ' compared with itself, so only its presence is checked.
                               Assert.Equal(If(img(3)(0) = 40, img(3), blob), blob)
                           End If
                       Next
                       ' Reopening the saved file must give the same formats, colours, masks and
                       ' palettes.
                       AssertSameImages(f, Open(saved))

                       ' PNG for all sizes.
                       env.PNGSize256 = False : env.PNGSizeAll = True
                       Save(saved)
                       ' With PNG chosen for every size, each entry must begin with &H89, the
                       ' first byte of the PNG signature.
                       Assert.All(Entries(saved), Sub(x) Assert.Equal(&H89, x(3)(0)))
                       Assert.Equal(8, Open(saved).Icons.Count)
                   Finally
                       ' Turned back off in Finally so that later tests save DIBs.
                       env.PNGIcon = False
                       Ui.CloseAll()
                   End Try
               End Sub)
    End Sub
    <Fact>
    Public Sub NewMakesAnUntitledIconOfEverySizeAndDepthThatSavesAndOpens()
        Ui.Run(Sub()
                   ' The order must match strIconFormatText, because a depth's index here picks
                   ' its expected format text.
                   Dim depths = {"rd2", "rd16", "rd256", "rdFull", "rdFullAlpha"}
                   Dim saved = Path.Combine(Dir, "new.ico")
                   Try
                       For Each d In depths
                           For Each s In {"rdSize16", "rdSize24", "rdSize32", "rdSize48", "rdSize96", "rdSize128", "rdSize256", "rdCustom"}
                               Dim f = NewIcon(d, s)
                               Dim m As MyIcon = f.Icons(1)
                               Assert.Matches("^無題 -（新規アイコン）-\d+$", f.Text)
                               ' The size button names end in the number, so Substring(6) of
                               ' rdSize48 is 48; the custom choice expects the 33×256 that Dialogs
                               ' types.
                               Assert.Equal(If(s = "rdCustom", "33×256", s.Substring(6) & "×" & s.Substring(6)) & strIconFormatText(Array.IndexOf(depths, d)), m.IconFormatText)
                               ' Up to 8 bits the palette size is the highest index, for example
                               ' 255 for 256 colours; full-colour depths give −1.
                               Assert.Equal(If(m.BIBitCnts > 8, -1, (1 << m.BIBitCnts) - 1), m.getPaletteSize())
                               Save(saved)
                               ' Called only for its structure checks on the saved file.
                               Entries(saved)
                               AssertSameImages(f, Open(saved))
                               ' Closes every window each round so that the next NewIcon's window
                               ' becomes the active child.
                               Ui.CloseAll()
                           Next
                       Next
                   Finally
                       Ui.CloseAll()
                   End Try
               End Sub)
    End Sub
    <Fact>
    Public Sub AnOpenedIconsCanvasIsLaidOutAtItsZoomAsANewOnesIs()
        Ui.Run(Sub()
                   Dim file = Path.Combine(Dir, "zoom.ico")
                   Try
                       Dim n = NewIcon("rd16", "rdSize24")
                       Save(file)
                       Dim f = Open(file)
                       ' A 24-pixel image is expected at 24 × 8 + 2 = 194 pixels square, and it
                       ' must take the same bounds as the new window it was saved from.
                       Assert.Equal(New Size(24 * 8 + 2, 24 * 8 + 2), f.MyPanel1.Size)
                       Assert.Equal(n.MyPanel1.Bounds, f.MyPanel1.Bounds)
                   Finally
                       Ui.CloseAll()
                   End Try
               End Sub)
    End Sub
    <Fact>
    Public Sub OpenErrorsLeaveNoWindowAndSaveCountsOnlyTheImagesKept()
        Ui.Run(Sub()
                   Try
                       ' A file that does not exist must produce the read error message and open
                       ' no window.
                       Open(Path.Combine(Dir, "missing.ico"), expect:="ファイルの読込み中に以下のエラーが発生しました。")
                       Assert.Equal(0, Ui.Main.MdiChildren.Length)

                       ' A PNG entry that does not decode (its header fails the CRC) is left out.
                       Dim broken = Png(32, 32, Function(i) Color.Red)
                       broken(18) = 9
                       Dim f = Open(Ico("broken.ico", {16, 16, 4, Dib(16, 16, 4)}, {32, 32, 32, broken}, {32, 32, 8, Dib(32, 32, 8)}))
                       ' Of the three entries, the one whose PNG fails is dropped, and the two
                       ' DIBs remain.
                       Assert.Equal(2, f.Icons.Count)
                       Dim saved = Path.Combine(Dir, "kept.ico")
                       Save(saved)
                       ' The save must write only the two images that were kept.
                       Assert.Equal(2, Entries(saved).Count)
                       AssertSameImages(f, Open(saved))
                   Finally
                       Ui.CloseAll()
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub ClosingAChangedWindowAsksToSave()
        Ui.Run(Sub()
                   Dim file = Path.Combine(Dir, "close.ico")
                   Try
                       NewIcon("rd16", "rdSize16")
                       Save(file)
                       ' Cancel keeps the window, No closes it without writing, and Yes writes the
                       ' file. The file is deleted beforehand, so its existence afterwards shows
                       ' whether a save happened.
                       For Each r In {DialogResult.Cancel, DialogResult.No, DialogResult.Yes}
                           Dim f = Open(file)
                           f.boChanged = True
                           IO.File.Delete(file)
                           Assert.StartsWith("このファイルを保存しますか？", Dialogs(Sub() f.Close(), r))
                           Assert.Equal(r = DialogResult.Cancel, Ui.Main.MdiChildren.Contains(f))
                           Assert.Equal(r = DialogResult.Yes, IO.File.Exists(file))
                           ' Writes the file again when this round left none, so that the next
                           ' Open has something to read.
                           If Not IO.File.Exists(file) Then Save(file)
                       Next
                   Finally
                       Ui.CloseAll()
                   End Try
               End Sub)
    End Sub
    <Fact>
    Public Sub ClosingTheLastIconWindowClearsTheMainWindow()
        Ui.Run(Sub()
                   Try
                       Ui.CloseAll()
                       Dim f = NewIcon("rd16", "rdSize16"), g = NewIcon("rd256", "rdSize32")
                       Assert.StartsWith("このファイルを保存しますか？", Dialogs(Sub() g.Close(), DialogResult.No))
                       ' After g closes, the image list holds only f's single image, so the list
                       ' follows the window that is left.
                       Assert.Equal({CType(f.Icons(1), MyIcon).IconFormatText}, Ui.Main.MyFlowLayoutPanel1.FlowLayoutPanel1.Controls.Cast(Of Control).Select(Function(c) c.Name))
                       Assert.StartsWith("このファイルを保存しますか？", Dialogs(Sub() f.Close(), DialogResult.No))
                       ' Closing the last window empties the image list and turns Save As off.
                       Assert.Equal(0, Ui.Main.MyFlowLayoutPanel1.FlowLayoutPanel1.Controls.Count)
                       Assert.False(Ui.Main.ToolStripMenuItem_SaveAs.Enabled)
                   Finally
                       Ui.CloseAll()
                   End Try
               End Sub)
    End Sub
    <Fact>
    Public Sub SavedPaletteLoadsAsTheDefaultForNewIcons()
        Ui.Run(Sub()
                   Dim env = Ui.Main.frmEnvironment, old = env.DefPalette256, plt = Path.Combine(Dir, "p.plt")
                   ' Takes a snapshot of the default 256-colour palette so that Finally can put it
                   ' back.
                   Dim before = Ui.Main.colDefPalette256.Cast(Of Color).ToList()
                   Try
                       Dim m As MyIcon = NewIcon("rd256", "rdSize16").Icons(1)
                       ' Changes three palette entries so that the saved palette differs from the
                       ' default.
                       m.setPaletteRed(0, 1) : m.setPaletteGreen(17, 2) : m.setPaletteBlue(255, 3)
                       m.savePalette(plt)
                       env.DefPalette256 = plt
                       ' LoadFromPalette is not public and is called by reflection; it must read
                       ' the saved file without showing any message.
                       Assert.Equal("", Dialogs(Sub() GetType(MainForm).GetMethod("LoadFromPalette", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Ui.Main, {256})))
                       ' A new 256-colour icon must now start with exactly the edited palette.
                       Assert.Equal(m.pltColors_, CType(NewIcon("rd256", "rdSize32").Icons(1), MyIcon).pltColors_)
                   Finally
                       env.DefPalette256 = old
                       Ui.Main.colDefPalette256.Clear()
                       ' Adds the entries back with keys "0", "1", "2" and so on, because the key
                       ' is the count taken before each Add.
                       before.ForEach(Sub(c) Ui.Main.colDefPalette256.Add(c, CStr(Ui.Main.colDefPalette256.Count)))
                       Ui.CloseAll()
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub AddingSkipsSizesAndDepthsAlreadyPresent()
        Ui.Run(Sub()
                   Dim file = Path.Combine(Dir, "two.ico")
                   Try
                       Dim f = NewIcon("rd256", "rdSize32")
                       NewIcon("rd16", "rdSize16", f)
                       ' Adding a format that is already present must show this message and add no
                       ' image.
                       NewIcon("rd16", "rdSize16", f, "同じ形式のアイコンがすでに存在します。")
                       Assert.Equal(2, f.Icons.Count)
                       Save(file)

                       Dim g = NewIcon("rd256", "rdSize32")
                       NewIcon("rdFull", "rdSize48", g)
                       ' Merging the saved file into g skips its 32×32 256-colour image, which g
                       ' already holds, and names it in the message; the 16×16 image is added.
                       Open(file, g, "同じ形式のものが既に存在するため、以下のアイコンは追加されませんでした。" & vbCrLf & "32×32 - 256色")
                       Assert.Equal({"16×16 - 16色", "32×32 - 256色", "48×48 - FullColor"}, g.cmbFormat.Items.Cast(Of String).OrderBy(Function(k) k))
                       ' The current image stays the 48×48 one that g showed before the merge.
                       Assert.Equal("48×48 - FullColor", g.strCurrentIcon)
                       Save(file)
                       Assert.Equal(3, Entries(file).Count)
                   Finally
                       Ui.CloseAll()
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub ListTileSwitchesTheImageAndDeleteRemovesItAfterAsking()
        Ui.Run(Sub()
                   Try
                       Dim f = NewIcon("rd256", "rdSize32")
                       NewIcon("rd16", "rdSize16", f)
                       ' Clicking a tile is simulated by its key and must make that image current.
                       Ui.Main.MyFlowLayoutPanel1.MyListItemClick("32×32 - 256色")
                       Assert.Equal("32×32 - 256色", f.strCurrentIcon)
                       For Each r In {DialogResult.No, DialogResult.Yes}
                           ' The first answer, No, keeps the image and the second, Yes, deletes
                           ' it; the same question naming the image must appear both times.
                           Assert.Equal("このアイコンを削除しますか？" & vbCrLf & """32×32 - 256色""", Dialogs(Sub() Ui.Main.IconDelete(f), r))
                       Next
                       Assert.Equal({"16×16 - 16色"}, f.cmbFormat.Items.Cast(Of String))
                       ' Once the current image is deleted, the remaining one becomes current, and
                       ' its tile is the only one left.
                       Assert.Equal("16×16 - 16色", f.strCurrentIcon)
                       Assert.Equal(1, Ui.Main.MyFlowLayoutPanel1.FlowLayoutPanel1.Controls.Count)
                   Finally
                       Ui.CloseAll()
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub CustomSizeBoxesClampAPastedTextThatIsNoNumberOrTooLong()
        Ui.Run(Sub()
                   Dim err As Exception = Nothing, sizes As String() = Nothing
                   Ui.Answer(Of NewFile)(Sub(d)
                                             Try
                                                 d.rdCustom.Checked = True
                                                 ' Text that is not a number and a number too large
                                                 ' must not throw; the boxes must end up holding 1
                                                 ' and 256.
                                                 d.TextBox1.Text = "12ab" : d.TextBox2.Text = "9e9"
                                                 sizes = {d.TextBox1.Text, d.TextBox2.Text}
                                             Catch ex As Exception
                                                 err = ex
                                             End Try
                                             ' The dialog is cancelled so that no icon is created.
                                             d.btnCancel.PerformClick()
                                         End Sub)
                   Ui.Main.IconNew()
                   Assert.Null(err)
                   Assert.Equal({"1", "256"}, sizes)
               End Sub)
    End Sub

    <Fact>
    Public Sub PictureListReportsNoSelectionAndClicksToggleWhenAnyMaySelect()
        Ui.Run(Sub()
                   Using l As New MyListItem2
                       For i = 1 To 3 : l.AddPicture(New Bitmap(8, 8)) : Next
                       ' A fresh picture list has no selection, which it reports as −1.
                       Assert.Equal(-1, l.SelectedIndex)
                       Dim pics = l.FlowLayoutPanel1.Controls.OfType(Of MyListPicture)().ToArray()
                       ' Clicking the third picture selects index 2.
                       Ui.Raise(pics(2), "OnClick", EventArgs.Empty)
                       Assert.Equal(2, l.SelectedIndex)
                       l.SelectOption = enmSelectOption.Any
                       Ui.Raise(pics(0), "OnClick", EventArgs.Empty)
                       ' With Any selection, clicking the first picture selects it and clicking
                       ' the third again clears it, leaving only the first selected.
                       Ui.Raise(pics(2), "OnClick", EventArgs.Empty)
                       Assert.Equal({True, False, False}, pics.Select(Function(p) p.Selected))
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub IconColoursStoreFromAnObjectArray()
        Dim ic As New MyIcon
        ' Color values go into IconColorsFull_.
        ic.setIconColorArray(New Object() {Color.Red, Color.FromArgb(7, 1, 2, 3)})
        Assert.Equal(Color.FromArgb(7, 1, 2, 3), ic.IconColorsFull_(1))
        ' Byte values go into IconColors_.
        ic.setIconColorArray(New Object() {CByte(4), CByte(9)})
        Assert.Equal(New Byte() {4, 9}, ic.IconColors_)
    End Sub

    <Fact>
    Public Sub OpenReadsPaddedMasksAndPngsBeyondTheirDepthAndCountsOnlyTheImagesKept()
        Ui.Run(Sub()
                   Dim reds = Function(n As Integer) Function(i As Integer) Color.FromArgb(255, i Mod n * 12, 0, 0)
                   Try
                       ' 32 rows high with padded mask rows; PNGs declared 1- and 4-bit with more colours than that.
                       Dim f = Open(Ico("padded.ico", {16, 32, 4, Dib(16, 32, 4)}, {48, 32, 8, Dib(48, 32, 8)}, {8, 8, 1, Png(8, 8, reds(3))}, {8, 8, 4, Png(8, 8, reds(20))}))
                       ' Sorted format texts must show that all four images were kept, with the
                       ' PNGs listed at their declared depths.
                       Assert.Equal({"16×32 - 16色", "48×32 - 256色", "8×8 - 16色", "8×8 - 2色"}, f.Icons.Cast(Of MyIcon).Select(Function(m) m.IconFormatText).OrderBy(Function(k) k))
                       AssertPixels(CType(f.Icons("16×32 - 16色"), MyIcon).bmpBuffer, Function(i) DibColor(i, 4))
                       AssertPixels(CType(f.Icons("48×32 - 256色"), MyIcon).bmpBuffer, Function(i) DibColor(i, 8))

                       ' A PNG that does not decode, then a DIB; a merge with a duplicate, then an entry past the end.
                       Dim broken = Png(32, 32, Function(i) Color.Red)
                       broken(18) = 9
                       f = Open(Ico("broken2.ico", {16, 16, 4, Dib(16, 16, 4)}, {32, 32, 32, broken}, {32, 32, 8, Dib(32, 32, 8)}))
                       ' One of the three entries fails to decode, so the count must be 2.
                       Assert.Equal(2, f.FHResourceCount)
                       Dim cut = Ico("cut.ico", {16, 16, 4, Dib(16, 16, 4)}, {24, 24, 8, Dib(24, 24, 8)}, {32, 32, 1, Dib(32, 32, 1)})
                       ' Cuts the last 10 bytes, so the final entry's data runs past the end of
                       ' the file.
                       IO.File.WriteAllBytes(cut, IO.File.ReadAllBytes(cut).Reverse().Skip(10).Reverse().ToArray())
                       Dim g = NewIcon("rd16", "rdSize16")
                       ' Merging into a 16×16 16-colour window reports the 16×16 entry as a
                       ' duplicate, adds the 24×24 one and leaves out the cut 32×32 one, which
                       ' leaves two images.
                       Open(cut, g, "同じ形式のものが既に存在するため、以下のアイコンは追加されませんでした。")
                       Assert.Equal(2, g.Icons.Count)
                       Assert.Equal(2, g.FHResourceCount)

                       ' A file too short for one image opens nothing.
                       Ui.CloseAll()
                       Dim tiny = Path.Combine(Dir, "tiny.ico")
                       ' Forty zero bytes, too short to hold even one image.
                       IO.File.WriteAllBytes(tiny, New Byte(39) {})
                       ' Such a file must open silently, with no window and with Save As left off.
                       Assert.Equal("", Dialogs(Sub() GetType(MainForm).GetMethod("IconOpen", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Ui.Main, New Object() {tiny, Nothing})))
                       Assert.Equal(0, Ui.Main.MdiChildren.Length)
                       Assert.False(Ui.Main.ToolStripMenuItem_SaveAs.Enabled)
                   Finally
                       Ui.CloseAll()
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub AnIconReadFromAStreamKeepsItsSizesPaletteAndCount()
        Ui.Run(Sub()
                   Dim f As New IconForm
                   Try
                       Dim read = Function(w As Integer, h As Integer, bits As Integer, data As Byte())
                                      Dim ms As New MemoryStream(data), br As New BinaryReader(ms)
                                      ' The function returns the value CreateIconfromStream gives
                                      ' for one entry read from the start of the stream.
                                      Return f.CreateIconfromStream(f, ms, br, 0, New ICON_ENTRY With {.Width = w, .Height = h, .BitCount = bits, .BytesInRes = data.Length})
                                  End Function
                       For Each d In {({36, 36, 1}), ({9, 9, 4})}
                           Dim data = Dib(d(0), d(1), d(2))
                           Assert.Equal(data.Length, read(d(0), d(1), d(2), data))
                           ' Reading the same DIB a second time still returns its full length,
                           ' even though no new format is added.
                           Assert.Equal(data.Length, read(d(0), d(1), d(2), data))
                       Next
                       Dim many = Png(8, 8, Function(i) Color.FromArgb(255, i Mod 20 * 12, 0, 0))
                       read(8, 8, 4, many)
                       read(8, 8, 4, many)
                       ' The six reads keep three images, the two DIB formats plus one PNG, and
                       ' the resource count agrees.
                       Assert.Equal(3, f.Icons.Count)
                       Assert.Equal(3, f.FHResourceCount)
                   Finally
                       f.Dispose()
                   End Try
               End Sub)
    End Sub
    <Fact>
    Public Sub AFailedSaveOrAddLeavesTheIconWindowAsItWas()
        Ui.Run(Sub()
                   ' Keeps the default 2-colour palette and its size so that Finally can trim it
                   ' back.
                   Dim pal = Ui.Main.colDefPalette2, n = pal.Count
                   Try
                       Dim f = NewIcon("rd256", "rdSize32")
                       f.boChanged = True
                       Dim title = f.Text
                       ' /dev/full opens but takes no data: the file is created and the writing fails.
                       Assert.StartsWith("ファイルの保存中に以下のエラーが発生しました。", Dialogs(Sub() Ui.Main.IconSave("/dev/full")))
                       ' The title, the empty Tag and the changed flag must stay exactly as they
                       ' were before the failed save.
                       Assert.Equal({title, "", "True"}, {f.Text, f.Tag & "", CStr(f.boChanged)})
                       ' Saving to that path from the close prompt reports failure, so the window stays.
                       f.Tag = "/dev/full"
                       Dim saved As Boolean = True
                       Dialogs(Sub() saved = Ui.Main.CallIconSave())
                       ' CallIconSave must report failure, which is what keeps the window open.
                       Assert.False(saved)

                       ' A default 2-colour palette of more colours than 2 makes building the added image throw.
                       For k = 1 To 3 : pal.Add(Color.Red) : Next
                       Assert.StartsWith("新規アイコン追加で以下のエラーが発生しました。", Dialogs(Sub() Ui.Main.IconNew(f), , {"rd2", "rdSize16"}))
                       ' After the failed add the window must remain the only MDI child,
                       ' undisposed.
                       Assert.False(f.IsDisposed)
                       Assert.Equal({f}, Ui.Main.MdiChildren)
                   Finally
                       ' Removes entries by their 1-based position, last first, until the palette
                       ' is back to n entries.
                       While pal.Count > n : pal.Remove(pal.Count) : End While
                       Ui.CloseAll()
                   End Try
               End Sub)
    End Sub
End Class
