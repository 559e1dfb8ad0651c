' Handles the main window's save commands, paint-tool buttons, file drag and drop, startup and
' shutdown for an MDI editor whose children are cast to IconForm. Saving goes through IconSave for
' .ico targets or Bitmap.Save for PNG. A non-empty Tag on the active child serves as its save
' path, and IconSave reports success through the child's boChanged flag. Startup and drag-drop
' share one routing rule: .ico files go to IconOpen and common raster formats go to LoadFromImage.
' OnFormLoad sets boEnd at its end, and FormClosing refuses to close the window until that has
' happened.
Imports System.Drawing.Imaging
Imports System.Resources
Imports System.Reflection
Imports System.IO
Imports System.Drawing.Drawing2D


Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True after saving to the Tag path or to the name confirmed in the dialog. With no
    ''' active child, a cancelled dialog, a failed .ico write or an error, the result stays False.
    ''' </summary>
    Friend Function CallIconSave() As Boolean
        Try
            If IsNothing(Me.ActiveMdiChild) = False Then
                ' An empty Tag means the child has no file yet, so the user is asked for a name
                ' instead.
                If Me.ActiveMdiChild.Tag <> "" Then
                    IconSave(CStr(Me.ActiveMdiChild.Tag))
                    ' A failed write leaves boChanged set, and the result stays False.
                    If CType(Me.ActiveMdiChild, IconForm).boChanged Then Exit Function
                    CallIconSave = True
                Else
                    SaveFileDialog1.Filter = "アイコンファイル(*.ico)|*.ico"
                    If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        Dim ImageType As String
                        Dim FileName As String
                        FileName = SaveFileDialog1.FileName
                        ' Takes the last three characters of the path in upper case. For example,
                        ' "C:\x\face.png" gives "PNG".
                        ImageType = UCase(Mid(FileName, Len(FileName) - 2, 3))
                        ' Any other ending gets ".ico" appended, so "face.bmp" is saved as
                        ' "face.bmp.ico".
                        If ImageType <> "ICO" AndAlso ImageType <> "PNG" Then
                            FileName = FileName & ".ico"
                        End If
                        ' Like matches the upper-cased name against a pattern that needs the dot,
                        ' so "ICO" alone at the end does not qualify.
                        If UCase(FileName) Like "*.ICO" Then
                            ' Only the ICO branch clears boChanged, inside IconSave and only
                            ' when the file was written; the PNG branch writes bmpBuffer and
                            ' leaves the flag as it is.
                            IconSave(FileName)
                            If CType(Me.ActiveMdiChild, IconForm).boChanged Then Exit Function
                        ElseIf UCase(FileName) Like "*.PNG" Then
                            ' A PNG target writes the child's bmpBuffer directly and bypasses
                            ' IconSave.
                            CType(Me.ActiveMdiChild, IconForm).bmpBuffer.Save(FileName, System.Drawing.Imaging.ImageFormat.Png)
                        End If
                        CallIconSave = True
                    Else
                        ' The user cancelled the dialog.
                        CallIconSave = False
                    End If
                End If
            End If
        Catch ex As Exception
            ' After an exception the function returns its default False, so callers treat the save
            ' as not done.
            MessageBox.Show("ファイルの保存中に以下のエラーが発生しました。" & vbCrLf & ex.Message, "アプリケーションエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    Private Sub ToolStripMenuItem_Save_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_Save.Click
        ' The Boolean result is ignored here; only callers that need to know whether saving
        ' happened use it.
        CallIconSave()
    End Sub

    ''' <summary>
    ''' Save As always shows the dialog, even when the child already has a path in Tag.
    ''' </summary>
    Private Sub ToolStripMenuItem_SaveAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_SaveAs.Click
        Dim ImageType As String
        Dim FileName As String

        Try
            If IsNothing(Me.ActiveMdiChild) Then Exit Sub
            SaveFileDialog1.Filter = "アイコンファイル(*.ico)|*.ico"
            If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                FileName = SaveFileDialog1.FileName
                ImageType = UCase(Mid(FileName, Len(FileName) - 2, 3))
                ' Unlike CallIconSave, PNG is not accepted here: "face.png" becomes
                ' "face.png.ico".
                If ImageType <> "ICO" Then
                    FileName = FileName & ".ico"
                End If
                If UCase(FileName) Like "*.ICO" Then
                    ' IconSave clears boChanged when the file was written.
                    IconSave(FileName)
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("ファイルを名前をつけて保存中に以下のエラーが発生しました。" & vbCrLf & ex.Message, "アプリケーションエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    Private Sub ToolStripButton_Dot_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton_Dot.Click
        ' When the active child's MyPanel2 is showing, TextSet is called on it before the tool
        ' changes.
        If IsNothing(Me.ActiveMdiChild) = False AndAlso CType(Me.ActiveMdiChild, IconForm).MyPanel2.Visible = True Then
            CType(Me.ActiveMdiChild, IconForm).TextSet()
        End If
        Dim MyChild As IconForm

        ' Clears the first checked item only, which relies on at most one tool button being
        ' checked at a time.
        For Each Ta As ToolStripButton In ToolStrip1.Items
            If Ta.Checked = True Then
                Ta.Checked = False
                Exit For
            End If
        Next
        ' Each MDI child is cast to IconForm, and its drawing panel cursor is reset so no
        ' tool-specific cursor remains.
        For Each MyChild In MdiChildren
            MyChild.MyPanel1.Cursor = Cursors.Default
        Next
        ' Every tool switch puts the syringe form back into get mode.
        frmSuperSyringeForm.SetSyringeMode(enmSyringeMode.ModeGet)
        ' CmdPaintTool selects the active tool: 2 here, 6 for fill, 4 for the syringe.
        CmdPaintTool = 2
        ToolStripButton_Dot.Checked = True
    End Sub

    ''' <summary>
    ''' Same switching sequence as the dot tool, ending with tool number 6.
    ''' </summary>
    Private Sub ToolStripButton_Fill_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton_Fill.Click
        If IsNothing(Me.ActiveMdiChild) = False AndAlso CType(Me.ActiveMdiChild, IconForm).MyPanel2.Visible = True Then
            CType(Me.ActiveMdiChild, IconForm).TextSet()
        End If

        Dim MyChild As IconForm
        For Each Ta As ToolStripButton In ToolStrip1.Items
            If Ta.Checked = True Then
                Ta.Checked = False
                Exit For
            End If
        Next
        For Each MyChild In MdiChildren
            MyChild.MyPanel1.Cursor = Cursors.Default
        Next

        frmSuperSyringeForm.SetSyringeMode(enmSyringeMode.ModeGet)
        CmdPaintTool = 6
        ToolStripButton_Fill.Checked = True

    End Sub


    ''' <summary>
    ''' Same switching sequence again, ending with tool number 4.
    ''' </summary>
    Private Sub ToolStripButton_Syringe_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton_Syringe.Click
        If IsNothing(Me.ActiveMdiChild) = False AndAlso CType(Me.ActiveMdiChild, IconForm).MyPanel2.Visible = True Then
            CType(Me.ActiveMdiChild, IconForm).TextSet()
        End If
        Dim MyChild As IconForm
        For Each Ta As ToolStripButton In ToolStrip1.Items
            If Ta.Checked = True Then
                Ta.Checked = False
                Exit For
            End If
        Next
        For Each MyChild In MdiChildren
            MyChild.MyPanel1.Cursor = Cursors.Default
        Next

        frmSuperSyringeForm.SetSyringeMode(enmSyringeMode.ModeGet)
        CmdPaintTool = 4
        Me.ToolStripButton_Syringe.Checked = True
    End Sub

    Private Sub MainForm_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop
        Try
            Dim fileList() As String
            ' The FileDrop data is an array of full paths, one for each dropped file.
            fileList = CType(e.Data.GetData(DataFormats.FileDrop, False), String())
            Dim i As Integer
            For i = 0 To fileList.Length - 1
                ' targetForm is reset for every file.
                Dim targetForm As IconForm = Nothing
                ' The extension is upper-cased, so the match ignores case. For example,
                ' "Photo.JpEg" yields ".JPEG" and takes the image branch.
                If UCase(System.IO.Path.GetExtension(fileList(i))) = ".ICO" Then
                    IconOpen(fileList(i), targetForm)
                ElseIf UCase(System.IO.Path.GetExtension(fileList(i))) = ".PNG" OrElse _
                       UCase(System.IO.Path.GetExtension(fileList(i))) = ".GIF" OrElse _
                       UCase(System.IO.Path.GetExtension(fileList(i))) = ".JPG" OrElse _
                       UCase(System.IO.Path.GetExtension(fileList(i))) = ".JPEG" OrElse _
                       UCase(System.IO.Path.GetExtension(fileList(i))) = ".BMP" Then
                    LoadFromImage(fileList(i), targetForm)
                Else
                    ' Files with any other extension are skipped silently.
                    Continue For
                End If
            Next i
        Catch ex As Exception
            MessageBox.Show("ドラッグアンドドロップで以下のエラーが発生しました。" & vbCrLf & ex.Message, "アプリケーションエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' A Copy effect is allowed only for file drops; any other data gets None, so no drop is
    ''' accepted.
    ''' </summary>
    Private Sub MainForm_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter
        'コントロール内にドラッグされたとき実行される
        'ドラッグされたデータ形式を調べ、ファイルのときはコピーとする
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' The preview form is closed only if it exists, and its reference is cleared. The other helper
    ''' forms are closed unconditionally.
    ''' </summary>
    Private Sub OnFormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        If Not frmPreviewForm Is Nothing Then
            frmPreviewForm.Close()
            frmPreviewForm = Nothing
        End If
        frmSuperSyringeForm.Close()
        frmCurrentColorForm.Close()
        frmColorPaletteForm.Close()
        frmEnvironment.Close()
        frmFont.Close()
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' boEnd stays False until OnFormLoad finishes, and every close request before that is
        ' cancelled.
        If boEnd = False Then
            e.Cancel = True
        End If

    End Sub


    Private Sub OnFormLoad(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            'フォームの準備
            frmCurrentColorForm = New CurrentColorForm(Me.Panel1)
            ' TopLevel must be False before Parent is set, because WinForms rejects adding a
            ' top-level form to a control.
            frmSuperSyringeForm.TopLevel = False
            frmSuperSyringeForm.Parent = Me.Panel1
            frmCurrentColorForm.TopLevel = False
            frmCurrentColorForm.Parent = Me.Panel1
            frmColorPaletteForm.TopLevel = False
            frmColorPaletteForm.Parent = Me.Panel1
            Me.ToolStripMenuItem_New.ShortcutKeys = Keys.N Or Keys.Control
            Me.ToolStripMenuItem_Open.ShortcutKeys = Keys.O Or Keys.Control
            Me.ToolStripMenuItem_Save.ShortcutKeys = Keys.S Or Keys.Control
            Me.ToolStripMenuItem_Undo.ShortcutKeys = Keys.Z Or Keys.Control
            Me.ToolStripMenuItem_Redo.ShortcutKeys = Keys.Y Or Keys.Control


            'BMP作成
            LoadFromIniFile()
            ' Two-colour checkerboard brush used to paint the transparent-area backgrounds.
            Dim MyHatchBrush As Brush = New HatchBrush(HatchStyle.LargeCheckerBoard, Color.FromArgb(&HFF, &HC0, &HFF, &HFF), Color.FromArgb(&HFF, &HFF, &HFF, &HFF))
            Dim gBm As Graphics
            ' Ten backgrounds with side 256*(nPx+1), from 256 to 2560 pixels. For example, nPx=3
            ' gives 1024x1024.
            For nPx As Integer = 0 To 9
                bmpHatchBack(nPx) = New Bitmap(256 * (nPx + 1), 256 * (nPx + 1), PixelFormat.Format32bppArgb)
                gBm = Graphics.FromImage(bmpHatchBack(nPx))
                gBm.CompositingQuality = Drawing2D.CompositingQuality.HighSpeed
                gBm.PixelOffsetMode = PixelOffsetMode.Half
                gBm.SmoothingMode = SmoothingMode.None
                gBm.InterpolationMode = InterpolationMode.NearestNeighbor
                ' SourceCopy makes the fill overwrite the new bitmap's pixels instead of blending
                ' with them.
                gBm.CompositingMode = CompositingMode.SourceCopy
                gBm.FillRectangle(MyHatchBrush, 0, 0, bmpHatchBack(nPx).Width, bmpHatchBack(nPx).Height)
                gBm.Dispose()
                ' Grid bitmaps are loaded only for indices 3 to 9, from resources named "bmpGrid3"
                ' to "bmpGrid9". Entries 0 to 2 are not filled here.
                If nPx >= 3 Then
                    Dim resManager As ResourceManager
                    Dim asm As System.Reflection.Assembly
                    asm = System.Reflection.Assembly.GetExecutingAssembly()
                    resManager = New ResourceManager((asm.GetName().Name & ".Resources"), asm)

                    Dim nW As Integer = 256 * (nPx + 1)
                    Dim nH As Integer = 256 * (nPx + 1)
                    Dim myRectangle As New Rectangle(0, 0, nW, nH)
                    ' Wrapping the resource image in a new Bitmap gives the array its own bitmap
                    ' object.
                    bmpGrid(nPx) = New System.Drawing.Bitmap(CType(resManager.GetObject("bmpGrid" & nPx), System.Drawing.Image))
                End If
            Next
            ' Without AllowDrop, the DragEnter and DragDrop handlers would never be raised.
            Me.AllowDrop = True
            Dim FileName As String = ""

            Dim strArguments() As String
            strArguments = Environment.GetCommandLineArgs()
            ' Index 0 of GetCommandLineArgs is the program itself, so real arguments start at 1.
            ' Paths that do not exist are skipped.
            For i As Integer = 1 To strArguments.Length - 1
                If File.Exists(strArguments(i)) = True Then
                    ' Each argument gets a fresh targetForm, as in the drag-drop handler.
                    Dim targetForm As IconForm = Nothing
                    If UCase(System.IO.Path.GetExtension(strArguments(i))) = ".ICO" Then
                        IconOpen(strArguments(i), targetForm)
                    ElseIf UCase(System.IO.Path.GetExtension(strArguments(i))) = ".PNG" OrElse _
                           UCase(System.IO.Path.GetExtension(strArguments(i))) = ".GIF" OrElse _
                           UCase(System.IO.Path.GetExtension(strArguments(i))) = ".JPG" OrElse _
                           UCase(System.IO.Path.GetExtension(strArguments(i))) = ".JPEG" OrElse _
                           UCase(System.IO.Path.GetExtension(strArguments(i))) = ".BMP" Then
                        LoadFromImage(strArguments(i), targetForm)
                    Else
                        Continue For
                    End If
                End If
            Next

            CulcDefaultPalette256(colCulcPalette256)

            ' Copies each ImageList2 image into MyListItem21, then selects the first item.
            For i As Integer = 0 To ImageList2.Images.Count - 1
                MyListItem21.AddPicture(New Bitmap(ImageList2.Images(i)))
            Next
            MyListItem21.SelectItem(0, True)

        Catch ex As Exception
            ' DefaultDesktopOnly shows the error box on the default desktop, because the main
            ' window may not be ready at this point.
            MessageBox.Show("起動処理で以下のエラーが発生しました。" & vbCrLf & ex.Message, "アプリケーションエラー", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly, False)
        End Try
        ' Set outside the Try, so the window can be closed even when startup failed partway.
        boEnd = True
    End Sub

    Private Sub ToolStripMenuItem_New_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_New.Click
        Try
            ' Passing Nothing asks IconNew to create a blank icon without a source.
            IconNew(Nothing)
        Catch ex As Exception
            MessageBox.Show("新規アイコン作成で以下のエラーが発生しました。" & vbCrLf & ex.Message, "アプリケーションエラー", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        End Try
    End Sub

    Private Sub ToolStripMenuItem_Environment_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_Environment.Click
        Try
            ' Snapshots the three default palette settings so that only the ones changed in the
            ' dialog are reloaded.
            Dim oldPalettes(2) As String
            oldPalettes(0) = My.Settings.DefPalette2
            oldPalettes(1) = My.Settings.DefPalette16
            oldPalettes(2) = My.Settings.DefPalette256

            frmEnvironment.ShowDialog()

            ' Each changed setting reloads the palette with its colour count. For example, if only
            ' DefPalette16 changed, only LoadFromPalette(16) runs.
            If oldPalettes(0) <> My.Settings.DefPalette2 Then
                LoadFromPalette(2)
            End If
            If oldPalettes(1) <> My.Settings.DefPalette16 Then
                LoadFromPalette(16)
            End If
            If oldPalettes(2) <> My.Settings.DefPalette256 Then
                LoadFromPalette(256)
            End If

        Catch ex As Exception
            MessageBox.Show("設定機能利用中に以下のエラーが発生しました。" & vbCrLf & ex.Message, "アプリケーションエラー", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly, False)
        End Try

    End Sub
End Class
