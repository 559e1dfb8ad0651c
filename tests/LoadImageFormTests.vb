Imports System.Drawing.Imaging

''' <summary>
''' Create from image: MainForm.LoadFromImage opens the real dialog, which is driven through its
''' own controls and OK button.
''' </summary>
Public Class LoadImageFormTests

    ''' <summary>
    ''' Runs LoadFromImage on pic (a path or a Bitmap). When the dialog shows, only the formats
    ''' {size node, depth node} are ticked, setup sets the rest, and OK is clicked if the dialog is
    ''' still open. Message boxes are answered and their captions added to msgs. Returns the icon
    ''' window.
    ''' </summary>
    Private Shared Function Convert(ByVal pic As Object, ByVal formats(,) As Integer, ByVal setup As Action(Of LoadImageForm), Optional ByVal into As IconForm = Nothing, Optional ByVal msgs As List(Of String) = Nothing) As IconForm
        Dim frm As IconForm = Nothing
        Ui.Run(Sub()
                   Dim err As Exception = Nothing
                   Dim done As Boolean = False
                   ' Idle also comes in the modal loops of the dialog and of the message boxes
                   Dim answer As EventHandler = Sub()
                       For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(o) o.Visible).ToList
                           If f.GetType.Name.Contains("MessageBox") Then
                               If msgs IsNot Nothing Then msgs.Add(f.Text)
                               f.Close()
                           ElseIf TypeOf f Is LoadImageForm AndAlso Not done Then
                               done = True
                               Dim d As LoadImageForm = CType(f, LoadImageForm)
                               Try
                                   For Each n As TreeNode In d.TreeView1.Nodes
                                       For Each c As TreeNode In n.Nodes
                                           c.StateImageIndex = 0
                                       Next
                                   Next
                                   For i As Integer = 0 To formats.GetLength(0) - 1
                                       d.TreeView1.Nodes(formats(i, 0)).Nodes(formats(i, 1)).StateImageIndex = 1
                                   Next
                                   If setup IsNot Nothing Then setup(d)
                                   If d.Visible Then d.btnOK.PerformClick()
                               Catch ex As Exception
                                   err = ex
                                   d.Close()
                               End Try
                           End If
                       Next
                   End Sub
                   AddHandler Application.Idle, answer
                   Ui.Main.LoadFromImage(pic, into)
                   RemoveHandler Application.Idle, answer
                   If err IsNot Nothing Then Throw err
                   frm = If(into, CType(Ui.Main.ActiveMdiChild, IconForm))
               End Sub)
        Return frm
    End Function

    Private Shared Sub CloseIcon(ByVal frm As IconForm)
        Ui.Run(Sub() Ui.CloseIcon(frm))
    End Sub

    ''' <summary>Index of pixel (x, y) in the icon arrays, which run bottom-up.</summary>
    Private Shared Function At(ByVal x As Integer, ByVal y As Integer, ByVal size As Integer) As Integer
        Return (size - 1 - y) * size + x
    End Function

    ''' <summary>
    ''' 32×32 made of 2×2 blocks: 20 colours, the two left block columns transparent, one block
    ''' at alpha 127 (transparent) and one at 128 (kept).
    ''' </summary>
    Private Shared Function BlockAlpha(ByVal bx As Integer, ByVal by As Integer) As Integer
        If bx < 2 OrElse (bx = 2 AndAlso by = 0) Then Return If(bx = 2, 127, 0)
        Return If(bx = 3 AndAlso by = 0, 128, 255)
    End Function

    Private Shared Function BlockColor(ByVal bx As Integer, ByVal by As Integer) As Color
        Dim i As Integer = (bx + by * 16) Mod 20
        Return Color.FromArgb(BlockAlpha(bx, by), (i * 53) Mod 256, (i * 97) Mod 256, (i * 151) Mod 256)
    End Function

    <Fact>
    Public Sub MakesA16ColourAndA32BitIconFromTheWholePicture()
        Dim pic As New Bitmap(32, 32, PixelFormat.Format32bppArgb)
        For y As Integer = 0 To 31
            For x As Integer = 0 To 31
                pic.SetPixel(x, y, BlockColor(x \ 2, y \ 2))
            Next
        Next
        Dim frm As IconForm = Convert(pic, {{0, 1}, {2, 4}}, Sub(d) d.rdDot.Checked = True)
        Try
            Assert.Equal(2, frm.Icons.Count)
            Dim spare As Integer = Ui.Main.frmEnvironment.WKColorNo16
            Dim ic16 As MyIcon = frm.Icons("16×16" & strIconFormatText(1))
            Assert.Equal(4, CInt(ic16.BIBitCnts))
            Dim used As New HashSet(Of Byte)
            For y As Integer = 0 To 15
                For x As Integer = 0 To 15
                    Dim transparent As Boolean = BlockAlpha(x, y) <= 127
                    Assert.Equal(If(transparent, 1, 0), CInt(ic16.MaskData_(At(x, y, 16))))
                    If Not transparent Then used.Add(ic16.IconColors_(At(x, y, 16)))
                Next
            Next
            ' 20 colours reduced to 16 minus the spare entries, none of which is used
            Assert.Equal(16 - spare, used.Count)
            Assert.True(used.Max < 16 - spare)

            Dim ic32 As MyIcon = frm.Icons("32×32" & strIconFormatText(4))
            Assert.Equal(32, CInt(ic32.BIBitCnts))
            For y As Integer = 0 To 31
                For x As Integer = 0 To 31
                    Dim c As Color = pic.GetPixel(x, y)
                    Assert.Equal(If(c.A <= 127, 1, 0), CInt(ic32.MaskData_(At(x, y, 32))))
                    If c.A > 127 Then Assert.Equal(c.ToArgb, ic32.IconColorsFull_(At(x, y, 32)).ToArgb)
                Next
            Next
        Finally
            CloseIcon(frm)
        End Try
    End Sub

    ''' <summary>
    ''' A 16×16 frame at (left, top) over a picture scrolled by (h, v): the 32-bit icon holds the
    ''' picture's pixels under the frame's inside, and transparent pixels where that is past the
    ''' picture. Each picture pixel has its own colour.
    ''' </summary>
    <Theory>
    <InlineData(700, 600, 100, 50, 30, 40)>
    <InlineData(900, 12, 100, 0, 30, -12)>
    Public Sub ARangeGivesTheCroppedPixels(ByVal w As Integer, ByVal h As Integer, ByVal hs As Integer, ByVal vs As Integer, ByVal left As Integer, ByVal top As Integer)
        Dim pic As New Bitmap(w, h, PixelFormat.Format32bppArgb)
        For y As Integer = 0 To h - 1
            For x As Integer = 0 To w - 1
                pic.SetPixel(x, y, Color.FromArgb(255, x Mod 256, y Mod 256, (x \ 256) * 16 + y \ 256))
            Next
        Next
        Dim frm As IconForm = Convert(pic, {{0, 4}}, Sub(d)
                                                          d.rdScale.Checked = True
                                                          d.cmbScale.SelectedIndex = 0
                                                          d.HScrollBar1.Value = hs
                                                          d.VScrollBar1.Value = vs
                                                          d.mpFrame1.Location = New Point(left, top)
                                                      End Sub)
        Try
            Dim ic As MyIcon = frm.Icons("16×16" & strIconFormatText(4))
            For y As Integer = 0 To 15
                For x As Integer = 0 To 15
                    Dim sx As Integer = hs + left + 10 + x, sy As Integer = vs + top + 10 + y
                    Dim inside As Boolean = sx >= 0 AndAlso sx < w AndAlso sy >= 0 AndAlso sy < h
                    Assert.Equal(If(inside, 0, 1), CInt(ic.MaskData_(At(x, y, 16))))
                    If inside Then Assert.Equal(pic.GetPixel(sx, sy).ToArgb, ic.IconColorsFull_(At(x, y, 16)).ToArgb)
                Next
            Next
        Finally
            CloseIcon(frm)
        End Try
    End Sub

    <Fact>
    Public Sub TheScrolledRangeViewShowsNothingOfTheUnscrolledPicture()
        Dim pic As New Bitmap(900, 800, PixelFormat.Format32bppArgb)
        Using g As Graphics = Graphics.FromImage(pic)
            g.FillRectangle(Brushes.Red, 0, 0, 60, 60)
            g.FillRectangle(New SolidBrush(Color.FromArgb(128, Color.Lime)), 60, 0, 60, 60)
        End Using
        Dim shot As New Bitmap(300, 300)
        Dim frm As IconForm = Convert(pic, {{0, 4}}, Sub(d)
                                                          d.HScrollBar1.Value = 60
                                                          d.pbLoadImage.DrawToBitmap(shot, New Rectangle(0, 0, 300, 300))
                                                      End Sub)
        CloseIcon(frm)
        ' Scrolled by the red square's width: the half-transparent square is drawn once over the
        ' back colour, and the transparent part next to it shows nothing of the unscrolled picture
        Dim ref As New Bitmap(1, 1)
        Using g As Graphics = Graphics.FromImage(ref)
            g.Clear(SystemColors.ControlDark)
            g.FillRectangle(New SolidBrush(Color.FromArgb(128, Color.Lime)), 0, 0, 1, 1)
        End Using
        Assert.Equal(ref.GetPixel(0, 0), shot.GetPixel(30, 30))
        Assert.Equal(SystemColors.ControlDark.ToArgb, shot.GetPixel(90, 30).ToArgb)
    End Sub

    <Fact>
    Public Sub FormatsAlreadyInTheWindowAreReportedAndSkippedAndCancelMakesNothing()
        Dim pic As New Bitmap(24, 24, PixelFormat.Format32bppArgb)
        Using g As Graphics = Graphics.FromImage(pic)
            g.Clear(Color.Red)
        End Using
        Dim msgs As New List(Of String)
        Dim frm As IconForm = Convert(pic, {{0, 2}}, Nothing)
        Try
            Dim windows As Integer = Ui.Main.MdiChildren.Length
            Convert(pic, {{0, 2}, {1, 1}}, Nothing, frm, msgs)
            Assert.Equal({"16×16" & strIconFormatText(2), "24×24" & strIconFormatText(1)}, frm.Icons.Cast(Of MyIcon).Select(Function(i) CStr(i.IconFormatText)).OrderBy(Function(k) k))
            Assert.Equal("アイコンの追加", Assert.Single(msgs))
            ' Nothing left to add: the duplicate and "none could be added" are reported
            Convert(pic, {{1, 1}}, Nothing, frm, msgs)
            Assert.Equal(3, msgs.Count)
            Convert(pic, {{2, 4}}, Sub(d) d.btnCancel.PerformClick(), frm)
            Convert(pic, {{2, 4}}, Sub(d) d.btnCancel.PerformClick())
            Assert.Equal(2, frm.Icons.Count)
            Assert.Equal(windows, Ui.Main.MdiChildren.Length)
        Finally
            CloseIcon(frm)
        End Try
    End Sub
End Class
