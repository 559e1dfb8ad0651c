Imports System.Reflection

Public Class MainWindowTests

    ''' <summary>
    ''' Looks the method up by name among public and non-public instance members of MainForm and
    ''' invokes it on Ui.Main with the arguments as given, returning its result. A name with no
    ''' match makes GetMethod return Nothing, so the Invoke call then fails with a
    ''' NullReferenceException; several overloads sharing the name make GetMethod raise
    ''' AmbiguousMatchException.
    ''' </summary>
    Private Shared Function Call_(ByVal name As String, ParamArray args() As Object) As Object
        Return GetType(MainForm).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(Ui.Main, args)
    End Function

    ''' <summary>An .ico of 32-bit square images of the given sizes, each filled with one colour.</summary>
    Friend Shared Function MakeIco(ByVal ParamArray sizes() As Integer) As String
        Dim path As String = IO.Path.GetTempFileName() & ".ico"
        Using bw As New BinaryWriter(File.Create(path))
            ' ICO header: reserved word 0, type 1 for an icon, then the image count, six bytes in
            ' all. That is why the first image's data offset starts at 6 plus 16 bytes for each
            ' directory entry.
            bw.Write(0S) : bw.Write(1S) : bw.Write(CShort(sizes.Length))
            Dim offset As Integer = 6 + 16 * sizes.Length
            For Each s As Integer In sizes
                ' Bytes for one image are a 40-byte BITMAPINFOHEADER, four bytes per pixel, and a
                ' one-bit AND mask whose rows are padded to whole 32-bit words. For s = 16 that is
                ' 40 + 1024 + 16 * 1 * 4 = 1128.
                Dim size As Integer = 40 + s * s * 4 + s * ((s + 31) \ 32) * 4
                ' Each directory entry takes 16 bytes: width and height as single bytes, a zero
                ' word for colour count and reserved, one plane, 32 bits per pixel, the data size
                ' and its file offset. For sizes (32, 16) the offsets come out as 38 and 38 + 4264
                ' = 4302.
                bw.Write(CByte(s)) : bw.Write(CByte(s)) : bw.Write(0S) : bw.Write(1S) : bw.Write(32S) : bw.Write(size) : bw.Write(offset)
                offset += size
            Next
            For Each s As Integer In sizes
                ' The header gives twice the height because the ICO format counts the colour rows
                ' and the AND-mask rows together. Compression 0 means uncompressed, and the image
                ' size covers only the 32-bit pixel part.
                bw.Write(40) : bw.Write(s) : bw.Write(s * 2) : bw.Write(1S) : bw.Write(32S)
                bw.Write(0) : bw.Write(s * s * 4) : bw.Write(0) : bw.Write(0) : bw.Write(0) : bw.Write(0)
                For i As Integer = 1 To s * s
                    ' Every pixel gets the same 32-bit value, written little-endian, so each image
                    ' is one colour throughout.
                    bw.Write(&HFF2040C0)
                Next
                ' The AND mask is all zero and sized by the same padded-row formula as above, so
                ' no pixel is masked out.
                bw.Write(New Byte(s * ((s + 31) \ 32) * 4 - 1) {})
            Next
        End Using
        Return path
    End Function

    Friend Shared Function OpenIco(ByVal path As String) As IconForm
        ' Nothing fills IconOpen's second argument. The new window is taken as the active MDI
        ' child; DirectCast throws if that child is some other form, and no child gives Nothing.
        Call_("IconOpen", path, Nothing)
        Return DirectCast(Ui.Main.ActiveMdiChild, IconForm)
    End Function

    <Fact>
    Public Sub SettingsRoundTripIncludingPngIcon()
        Ui.Run(Sub()
                   Dim env As EnvironmentForm = Ui.Main.frmEnvironment
                   ' The saved setting is kept so the Finally block can put the checkbox back. An
                   ' Indeterminate value is restored as unchecked.
                   Dim before As CheckState = Global.MiroTo.My.MySettings.Default.PNGIcon
                   Try
                       env.ckbPng.Checked = True
                       env.txtP16.Text = "3"
                       ' cmdChange_Click is private, so it is reached through reflection with a
                       ' Nothing sender. For the asserts below to pass, the click must store the
                       ' checkbox and the 16-colour box where LoadFromIniFile reads them back.
                       GetType(EnvironmentForm).GetMethod("cmdChange_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(env, New Object() {Nothing, EventArgs.Empty})
                       ' The in-memory values are cleared first, so the asserts prove the values
                       ' came back from LoadFromIniFile and not from the click.
                       env.PNGIcon = False
                       env.WKColorNo16 = 0
                       Call_("LoadFromIniFile")
                       Assert.True(env.PNGIcon)
                       Assert.Equal(3, env.WKColorNo16)
                   Finally
                       env.ckbPng.Checked = (before = CheckState.Checked)
                       ' The 16-colour box is reset to the fixed value 2, not to what it held
                       ' before the test, and the click stores that again.
                       env.txtP16.Text = "2"
                       GetType(EnvironmentForm).GetMethod("cmdChange_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(env, New Object() {Nothing, EventArgs.Empty})
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub DefaultPaletteFilesLoad()
        Ui.Run(Sub()
                   Dim env As EnvironmentForm = Ui.Main.frmEnvironment
                   ' Each depth gets its file name before LoadFromPalette reads it, and Call_
                   ' passes each depth as a boxed Integer.
                   env.DefPalette2 = "DefaultPalette2.plt" : env.DefPalette16 = "DefaultPalette16.plt" : env.DefPalette256 = "DefaultPalette256.plt"
                   Call_("LoadFromPalette", 2) : Call_("LoadFromPalette", 16) : Call_("LoadFromPalette", 256)
                   Assert.Equal(2, Ui.Main.colDefPalette2.Count)
                   ' The collection is read by the string key "1", not by position, and that entry
                   ' must be white.
                   Assert.Equal(Color.White.ToArgb, CType(Ui.Main.colDefPalette2("1"), Color).ToArgb)
                   Assert.Equal(16, Ui.Main.colDefPalette16.Count)
                   Assert.Equal(256, Ui.Main.colDefPalette256.Count)
               End Sub)
    End Sub

    <Fact>
    Public Sub FileAndMultiIconMenusFollowTheOpenWindow()
        Ui.Run(Sub()
                   Dim m As MainForm = Ui.Main
                   Ui.CloseAll()
                   ' Each group of menu asserts follows a Ui.Raise naming OnMouseEnter on the
                   ' parent menu item, so the states read are those present after that step.
                   Ui.Raise(m.ToolStripMenuItem_File, "OnMouseEnter", EventArgs.Empty)
                   Assert.True(m.ToolStripMenuItem_New.Enabled)
                   Assert.False(m.ToolStripMenuItem_Save.Enabled)
                   Assert.False(m.ToolStripMenuItem_SavePalette.Enabled)
                   Ui.Raise(m.ToolStripMenuItem_MultiIcon, "OnMouseEnter", EventArgs.Empty)
                   Assert.False(m.ToolStripMenuItem_AddNewIcon.Enabled)

                   ' Delete Icon is expected off with one image and on with two; the two-image
                   ' file opened further down covers the second case.
                   OpenIco(MakeIco(16))
                   Ui.Raise(m.ToolStripMenuItem_File, "OnMouseEnter", EventArgs.Empty)
                   Assert.True(m.ToolStripMenuItem_Save.Enabled)
                   Assert.True(m.ToolStripMenuItem_SaveAsImage.Enabled)
                   Assert.False(m.ToolStripMenuItem_SavePalette.Enabled)
                   Ui.Raise(m.ToolStripMenuItem_MultiIcon, "OnMouseEnter", EventArgs.Empty)
                   Assert.True(m.ToolStripMenuItem_AddNewIcon.Enabled)
                   Assert.False(m.ToolStripMenuItem_DeleteIcon.Enabled)
                   Ui.CloseAll()

                   OpenIco(MakeIco(32, 16))
                   Ui.Raise(m.ToolStripMenuItem_MultiIcon, "OnMouseEnter", EventArgs.Empty)
                   Assert.True(m.ToolStripMenuItem_DeleteIcon.Enabled)
                   Ui.CloseAll()
               End Sub)
    End Sub

    <Fact>
    Public Sub GridSwitchRepaintsTheCanvas()
        Ui.Run(Sub()
                   Ui.CloseAll()
                   Dim f As IconForm = OpenIco(MakeIco(32))
                   Dim paints As Integer = 0
                   ' The lambda drops Paint's sender and arguments. The count is read right after
                   ' PerformClick with no step in between, so a Paint must be raised during the
                   ' click itself.
                   AddHandler f.MyPanel1.Paint, Sub() paints += 1
                   Dim grid As Boolean = f.DisplayGrid
                   Ui.Main.ToolStripMenuItem_Grid.PerformClick()
                   ' The grid flag must flip whichever way it started, so the test does not depend
                   ' on its starting value.
                   Assert.NotEqual(grid, f.DisplayGrid)
                   Assert.True(paints > 0)
                   Ui.CloseAll()
               End Sub)
    End Sub

    <Fact>
    Public Sub PreviewSwitchesOnWithTheCurrentImageAndOff()
        Ui.Run(Sub()
                   Dim m As MainForm = Ui.Main
                   Ui.CloseAll()
                   Dim f As IconForm = OpenIco(MakeIco(32, 16))
                   ' If the menu is already checked, one click turns the preview off first, so the
                   ' test starts from a known state.
                   If m.ToolStripMenuItem_Preview.Checked Then m.ToolStripMenuItem_Preview.PerformClick()
                   ' The preview form may not exist yet, so a Nothing form counts as hidden.
                   Assert.False(f.frmPreviewForm IsNot Nothing AndAlso f.frmPreviewForm.Visible)
                   m.ToolStripMenuItem_Preview.PerformClick()
                   Assert.True(m.ToolStripMenuItem_Preview.Checked)
                   Assert.True(f.frmPreviewForm.Visible)
                   ' The first image in the file is 32 pixels wide, so the preview must show that
                   ' one rather than the 16-pixel image.
                   Assert.Equal(32, f.frmPreviewForm.MyPictureboxP1.Image.Width)
                   m.ToolStripMenuItem_Preview.PerformClick()
                   Assert.False(f.frmPreviewForm.Visible)
                   Ui.CloseAll()
               End Sub)
    End Sub

    <Fact>
    Public Sub ColourCountBoxesClampAPastedTextThatIsNoNumberOrTooLarge()
        Ui.Run(Sub()
                   Dim env As EnvironmentForm = Ui.Main.frmEnvironment
                   ' Both boxes' texts are kept and restored in Finally, so the clamping done here
                   ' leaves nothing behind.
                   Dim p256 As String = env.txtP256.Text, p16 As String = env.txtP16.Text
                   Try
                       ' Text that is not a plain number, such as "1-5" or "ab", is expected to
                       ' become 1 in both boxes.
                       env.txtP256.Text = "1-5"
                       env.txtP16.Text = "ab"
                       Assert.Equal({"1", "1"}, {env.txtP256.Text, env.txtP16.Text})
                       env.txtP256.Text = "9e9"
                       env.txtP16.Text = "9e9"
                       ' An oversized value is clamped per box: 254 for the 256-colour box and 14
                       ' for the 16-colour box.
                       Assert.Equal({"254", "14"}, {env.txtP256.Text, env.txtP16.Text})
                   Finally
                       env.txtP256.Text = p256
                       env.txtP16.Text = p16
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub PreviewLetsGoOfItsImageWhenClearedOrStartedAgain()
        Ui.Run(Sub()
                   Dim p As New PreviewForm
                   Try
                       ' ClearAll's call on a preview that holds no image.
                       p.SetNewImage(Nothing)
                       Dim bmp As New Bitmap(16, 16)
                       ' The same bitmap is set twice; after SetNewImage(Nothing), and likewise
                       ' after Init, the picture box must hold no image.
                       p.SetNewImage(bmp)
                       p.SetNewImage(Nothing)
                       Assert.Null(p.MyPictureboxP1.Image)
                       p.SetNewImage(bmp)
                       p.Init(Ui.Main.rcPreview)
                       Assert.Null(p.MyPictureboxP1.Image)
                   Finally
                       p.Dispose()
                   End Try
               End Sub)
    End Sub
End Class
