' Handles the main window's image, clipboard, HTML and palette commands. Both image commands pass
' their input to LoadFromImage. LoadFromImage runs LoadImageForm modally, then sets up the
' palette, current-colour, syringe and preview windows around the resulting IconForm and enables
' the save items. The boEnd flag, the NewIconSum counter and the single frmPreviewForm instance
' are shared state here. SavetoHtml writes the active child's current icon as an HTML table, one
' cell per pixel, and the File menu handler recomputes item availability each time the menu is
' touched.
Imports System.IO
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Resets the main window to its no-icon state: clears the icon data list, disables the
    ''' save/undo/redo commands, hides the tool windows and empties the palette form's colour array.
    ''' </summary>
    Friend Sub ClearAll()
        Call IconDataClear()
        ToolStripButton_Save.Enabled = False
        ToolStripButton_SavetoHtml.Enabled = False
        ToolStripButton_Undo.Enabled = False
        ToolStripButton_Redo.Enabled = False
        ToolStripMenuItem_SaveAs.Enabled = False
        ToolStripMenuItem_SavePalette.Enabled = False
        ToolStripMenuItem_SavetoHtml.Enabled = False
        ToolStripMenuItem_Undo.Enabled = False
        ToolStripMenuItem_Redo.Enabled = False
        ' The preview image is cleared before the window is hidden. The preview form may not exist.
        If Not frmPreviewForm Is Nothing Then
            frmPreviewForm.SetNewImage(Nothing)
            frmPreviewForm.Hide()
        End If
        frmSuperSyringeForm.Hide()
        frmColorPaletteForm.deleteColorPaletteArray()
        frmColorPaletteForm.Hide()
        frmCurrentColorForm.Hide()
    End Sub

    ''' <summary>
    ''' objArg is either a file path or a Bitmap; anything that is not a String goes to the Bitmap
    ''' cast, and a failed cast ends in the Catch below. With no frmicn, a new IconForm is created
    ''' and numbered; with one, that window is reused and its current icon key is remembered so it
    ''' can be restored afterwards.
    ''' </summary>
    Friend Sub LoadFromImage(ByRef objArg As Object, Optional ByRef frmicn As IconForm = Nothing)
        Dim frmIconForm As IconForm
        Dim frmLoadImageForm As LoadImageForm = Nothing
        Dim DlgResult As System.Windows.Forms.DialogResult
        Dim strKey As String = ""
        Try
            ' boEnd stays False while loading and is set True on every way out, including the
            ' Abort exit and the Catch.
            boEnd = False

            If frmicn Is Nothing Then
                frmIconForm = New IconForm
            Else
                frmIconForm = frmicn
                strKey = frmIconForm.strCurrentIcon
            End If
            ' The window is made an MDI child before the dialog, because LoadImageForm is given
            ' this window to fill.
            frmIconForm.MdiParent = Me

            If TypeOf objArg Is String Then
                frmLoadImageForm = New LoadImageForm(CType(objArg, String), frmIconForm)
            Else
                frmLoadImageForm = New LoadImageForm(CType(objArg, Bitmap), frmIconForm)
            End If
            DlgResult = frmLoadImageForm.ShowDialog()

            If DlgResult = DialogResult.OK OrElse DlgResult = DialogResult.Abort Then
                '新規アイコン作成ならフォーム初期化
                If frmicn Is Nothing Then
                    ' Abort on a freshly created window discards it; both forms are closed here
                    ' because Exit Sub skips the shared close at the end.
                    If DlgResult = DialogResult.Abort Then
                        frmLoadImageForm.Close()
                        frmLoadImageForm.Dispose()
                        frmIconForm.Close()
                        boEnd = True
                        Exit Sub
                    End If
                    ' The counter only advances for windows that are kept, so an aborted load does
                    ' not use up a number.
                    NewIconSum += 1
                    frmIconForm.init(frmColorPaletteForm, frmCurrentColorForm, frmSuperSyringeForm, NewIconSum)
                    '現在色初期設定
                    If Me.MdiChildren.GetLength(0) <= 1 Then frmCurrentColorForm.init(frmColorPaletteForm)
                    ' Alpha editing is turned on only when IHBitCount is 32.
                    If frmIconForm.Icons(frmIconForm.strCurrentIcon).IHBitCount = 32 Then
                        frmIconForm.SupportsAlpha = True
                    Else
                        frmIconForm.SupportsAlpha = False
                    End If
                    'トゥルーカラー（イメージ形式）ならパレット化
                    If frmIconForm.Icons(frmIconForm.strCurrentIcon).BIBitCnts = 32 OrElse frmIconForm.Icons(frmIconForm.strCurrentIcon).BIBitCnts = 24 Then
                        frmColorPaletteForm.init(frmCurrentColorForm, False, Nothing)
                    Else
                        ' Formats other than 24 or 32 bits per pixel hand the icon's own palette
                        ' to the palette form (True); 24 and 32 bits pass False and no palette.
                        frmColorPaletteForm.init(frmCurrentColorForm, True, frmIconForm.Icons(frmIconForm.strCurrentIcon).getPalette)
                    End If
                    frmSuperSyringeForm.init(frmCurrentColorForm)
                End If
                ' From here on both new and reused windows are handled, so tool windows reappear
                ' even after an Abort on an existing window.
                frmSuperSyringeForm.Show()
                'フォーム表示
                frmCurrentColorForm.Show()
                frmColorPaletteForm.Show()
                'ステータスバー等消去
                frmColorPaletteForm.Invalidate()
                frmColorPaletteForm.Update()
                If ToolStripMenuItem_Preview.Checked Then
                    ' The preview is rebuilt if it never existed or was closed, and the same
                    ' instance is given to the icon window and the current-colour form so both
                    ' update one preview.
                    If frmPreviewForm Is Nothing OrElse frmPreviewForm.IsDisposed Then
                        frmPreviewForm = New PreviewForm
                    End If
                    frmIconForm.frmPreviewForm = Me.frmPreviewForm
                    frmCurrentColorForm.frmPreviewForm = Me.frmPreviewForm
                    frmPreviewForm.Init(rcPreview)
                    frmPreviewForm.SetNewImage(CType(frmIconForm.Icons(frmIconForm.strCurrentIcon), MyIcon).bmpBuffer)
                    frmPreviewForm.Show()
                    ' Lets the preview paint before the icon window is shown below.
                    Application.DoEvents()
                End If
                '読込んでいくアイコンを操作対象にする
                'MyPanelをクリアーすると表示が消える
                If DlgResult = DialogResult.OK Then
                    ' A reused window returns to the format that was current before loading. Its
                    ' buffer is replaced by a clone, so the window and the MyIcon do not share one
                    ' Bitmap. The icon list is cleared before it is refilled, so entries are not
                    ' added twice.
                    If strKey <> "" Then
                        frmIconForm.strCurrentIcon = strKey
                        frmIconForm.bmpBuffer.Dispose()
                        frmIconForm.bmpBuffer = CType(CType(frmIconForm.Icons(strKey), MyIcon).bmpBuffer.Clone, Bitmap)
                        Call IconDataClear()
                        Call IconDataSetIcons(frmIconForm.Icons, strKey, True)
                        frmIconForm.IconFormatTextSelect(strKey, True)
                    Else
                        ' Without a saved key, the format stored at Icons(1) becomes the current
                        ' one. A new window has no buffer yet.
                        frmIconForm.strCurrentIcon = CType(frmIconForm.Icons(1), MyIcon).IconFormatText
                        If Not frmIconForm.bmpBuffer Is Nothing Then frmIconForm.bmpBuffer.Dispose()
                        frmIconForm.bmpBuffer = CType(CType(frmIconForm.Icons(frmIconForm.strCurrentIcon), MyIcon).bmpBuffer.Clone, Bitmap)
                        Call IconDataClear()
                        Call IconDataSetIcons(frmIconForm.Icons, frmIconForm.strCurrentIcon, True)
                        frmIconForm.IconFormatTextSelect(frmIconForm.strCurrentIcon, True)
                    End If
                End If

                ' Mouse input is blocked and a wait cursor shown while the window first paints;
                ' DoEvents flushes the pending paint. The tool is set again after DoEvents, so it
                ' is PaintTool once those events have run.
                CmdPaintTool = Module1.BaseEnum.PaintTool.PaintTool
                frmIconForm.boMouseEnabled = False
                frmIconForm.Cursor = Cursors.WaitCursor
                frmIconForm.Show()
                frmIconForm.MyPanel1.Invalidate()
                frmIconForm.MyPanel1.Update()
                Application.DoEvents()
                CmdPaintTool = Module1.BaseEnum.PaintTool.PaintTool
                frmIconForm.boMouseEnabled = True
                frmIconForm.Cursor = Cursors.Default
            Else
                ' Cancel or any other result closes only a window this call created; a window
                ' passed in by the caller stays open.
                If frmicn Is Nothing Then frmIconForm.Close()
            End If
            ' Reached for OK, for Abort on an existing window and for every other result, so the
            ' dialog is always released here.
            frmLoadImageForm.Close()
            frmLoadImageForm.Dispose()
            '保存メニュー使用可能
            If DlgResult = DialogResult.OK Then
                ToolStripMenuItem_Save.Enabled = True
                ToolStripMenuItem_SaveAs.Enabled = True
                ToolStripMenuItem_SavePalette.Enabled = True
                ToolStripMenuItem_SavetoHtml.Enabled = True
                ToolStripButton_Save.Enabled = True
                ToolStripButton_SavetoHtml.Enabled = True
            End If
            boEnd = True
        Catch ex As Exception
            boEnd = True
            ' On error the dialog is released and the message is shown; the caller gets no
            ' exception.
            If frmLoadImageForm IsNot Nothing Then frmLoadImageForm.Dispose()
            MessageBox.Show("ファイルの読込み中に以下のエラーが発生しました。" +
                            vbCrLf + ex.Message,
                            "アプリケーションエラー", MessageBoxButtons.OK,
                            MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the active window's current icon as an HTML table with one cell per pixel, coloured
    ''' through bgcolor. The ActiveMdiChild conversion happens before the Try, so a failure there
    ''' reaches the caller's handler.
    ''' </summary>
    Private Sub SavetoHtml()
        Dim frmicn As IconForm = ActiveMdiChild
        Dim fs As FileStream = Nothing
        Dim sw As StreamWriter = Nothing
        Try
            Dim Extension As String
            Dim Filename As String
            SaveFileDialog1.Filter = "HTMLファイル(*.htm,*.html)|*.htm;*.html"
            If SaveFileDialog1.ShowDialog() = DialogResult.OK Then
                Filename = SaveFileDialog1.FileName
                ' Takes the last three characters. For "a.htm", Mid(name, 3, 3) gives "htm" and
                ' the name is kept. "a.html" gives "tml", but the five-character ".HTML" test
                ' keeps it. "pic.txt" becomes "pic.txt.htm".
                Extension = Mid(Filename, Len(Filename) - 2, 3)
                If UCase(Extension) <> "HTM" AndAlso
            UCase(Strings.Right(Filename, 5)) <> ".HTML" Then
                    Filename = Filename & ".htm"
                End If
                ' FileMode.Create replaces any existing file with the same name.
                fs = New FileStream(Filename, IO.FileMode.Create)
                sw = New StreamWriter(fs)
                ' Declared As Object, so BIWidth, getIconColor and the other members below are
                ' resolved at run time.
                Dim it As Object = frmicn.Icons(frmicn.strCurrentIcon)
                Dim stcRGB As Color
                Dim stcData
                sw.WriteLine("<html>")
                sw.WriteLine("<head>")
                sw.WriteLine("<meta http-equiv=""Content-Type"" content=""text/html; charset=UTF-8"">")
                sw.WriteLine("</head>")
                sw.WriteLine("<body>")
                ' The pixel height is half of BIHeight, following the icon layout where the bitmap
                ' header height counts both the colour image and the mask.
                sw.WriteLine("<table cellspacing=0 cellpadding=0 width=" & it.BIWidth & " height=" & (it.BIHeight / 2) & ">")
                Dim x As Integer
                Dim y As Integer
                ' Rows are emitted top to bottom while the data is stored bottom-up, hence the
                ' (height - 1 - y) row index. For a 32x32 icon (BIHeight 64), y = 0 and x = 0
                ' reads index 31 * 32 = 992.
                For y = 0 To (it.BIHeight / 2) - 1
                    sw.WriteLine("<tr>")
                    For x = 0 To it.BIWidth - 1
                        stcData = it.getIconColor(((it.BIHeight / 2) - 1 - y) * it.BIWidth + x)
                        ' getIconColor yields a Color for direct-colour data and some other value
                        ' otherwise; that value is treated as a palette entry in the Else branch.
                        If TypeOf stcData Is Color Then
                            ' Partly transparent pixels are blended onto white, since HTML cells
                            ' have no alpha. For example, R = 0 with A = 128 gives 0 * 0.502 + 255
                            ' * 0.498 ≈ 127.
                            If CType(stcData, Color).A <> 255 Then
                                Const OpaqueAlpha As Byte = 255
                                Dim tmpAlpha As Double = CType(stcData, Color).A / 255
                                stcRGB = Color.FromArgb(OpaqueAlpha, CType((CType(stcData, Color).R * tmpAlpha) + (255 * (1 - tmpAlpha)), Integer), CType((CType(stcData, Color).G * tmpAlpha) + (255 * (1 - tmpAlpha)), Integer), CType((CType(stcData, Color).B * tmpAlpha) + (255 * (1 - tmpAlpha)), Integer))
                                stcData = stcRGB
                            End If
                            ' Writes the colour as #RRGGBB in two-digit uppercase hex.
                            sw.Write("<td bgcolor=#" &
                                     (String.Format("{0:X2}", CType(stcData, Color).R)) &
                                     (String.Format("{0:X2}", CType(stcData, Color).G)) &
                                     (String.Format("{0:X2}", CType(stcData, Color).B)) & "></td>")
                        Else
                            ' For palette pixels the AND mask uses the same index as the colour
                            ' data. A nonzero mask value is written as white, which matches the
                            ' white background used for alpha blending above.
                            If it.getMaskData((((it.BIHeight / 2) - 1 - y) * it.BIWidth) + x) <> &H0 Then
                                '透過
                                sw.Write("<td bgcolor=#" & (String.Format("{0:X2}", &HFF)) & (String.Format("{0:X2}", &HFF)) & (String.Format("{0:X2}", &HFF)) & "></td>")
                            Else
                                ' CByte raises an overflow for palette components outside 0 to
                                ' 255, which ends in the Catch below.
                                sw.Write(
                                    "<td bgcolor=#" & String.Format("{0:X2}", CByte(it.getPaletteRed(stcData))) &
                                    String.Format("{0:X2}", CByte(it.getPaletteGreen(stcData))) &
                                    String.Format("{0:X2}", CByte(it.getPaletteBlue(stcData))) & "></td>")
                            End If
                        End If
                    Next
                    sw.WriteLine("</tr>")
                Next
                sw.WriteLine("</table>")
                sw.WriteLine("</body>")
                sw.WriteLine("</html>")
                it = Nothing
            End If
        Catch ex As Exception
            MessageBox.Show("Htmlファイル保存中に以下のエラーが発生しました。" & vbCrLf _
                & ex.Message, "アプリケーションエラー", MessageBoxButtons.OK, MessageBoxIcon.Error _
                , MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly, False)
        Finally
            ' Runs whether or not writing failed, so a partly written file is still released; the
            ' writer is closed before its stream.
            If sw IsNot Nothing Then
                sw.Close()
            End If
            If fs IsNot Nothing Then
                fs.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Applies the grid setting to every open child and repaints each one. Each child is cast to
    ''' IconForm, so every MDI child must be one.
    ''' </summary>
    Private Sub ToolStripMenuItem_Grid_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_Grid.CheckedChanged
        Dim i As Integer
        Dim it As IconForm
        If IsArray(Me.MdiChildren) Then
            For i = 0 To Me.MdiChildren.Length - 1
                it = CType(Me.MdiChildren(i), IconForm)
                it.DisplayGrid = ToolStripMenuItem_Grid.Checked
                it.Refresh()
            Next
        End If
    End Sub

    ''' <summary>
    ''' Runs on both MouseDown and MouseEnter, so item states are recomputed before the drop-down
    ''' opens. When boToolStripMenuItemEnabled is False, every load and save item listed is disabled
    ''' regardless of what is open.
    ''' </summary>
    Private Sub ToolStripMenuItem_File_MouseDown(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles ToolStripMenuItem_File.MouseDown, ToolStripMenuItem_File.MouseEnter
        If Not boToolStripMenuItemEnabled Then
            ToolStripMenuItem_New.Enabled = False
            ToolStripMenuItem_Open.Enabled = False
            ToolStripMenuItem_LoadFromImage.Enabled = False
            ToolStripMenuItem_LoadFromClipBoard.Enabled = False
            ToolStripMenuItem_OpenExe.Enabled = False
            ToolStripMenuItem_Save.Enabled = False
            ToolStripMenuItem_SaveAs.Enabled = False
            ToolStripMenuItem_SaveAsImage.Enabled = False
            ToolStripMenuItem_SavePalette.Enabled = False
        Else
            ToolStripMenuItem_New.Enabled = True
            ToolStripMenuItem_Open.Enabled = True
            ToolStripMenuItem_LoadFromImage.Enabled = True
            ToolStripMenuItem_OpenExe.Enabled = True

            ' Loading from the clipboard is offered only while it actually holds an image.
            If Clipboard.ContainsImage Then
                ToolStripMenuItem_LoadFromClipBoard.Enabled = True
            Else
                ToolStripMenuItem_LoadFromClipBoard.Enabled = False
            End If
            ' Palette saving needs an indexed format, so it is off for 24- and 32-bit icons and
            ' off when no window is active.
            If Not ActiveMdiChild Is Nothing Then
                With CType(ActiveMdiChild, IconForm).Icons(CType(ActiveMdiChild, IconForm).strCurrentIcon)
                    If .BIBitCnts = 32 OrElse .BIBitCnts = 24 Then
                        ToolStripMenuItem_SavePalette.Enabled = False
                    Else
                        ToolStripMenuItem_SavePalette.Enabled = True
                    End If
                End With
                ToolStripMenuItem_Save.Enabled = True
                ToolStripMenuItem_SaveAsImage.Enabled = True
            Else
                ToolStripMenuItem_SavePalette.Enabled = False
                ToolStripMenuItem_Save.Enabled = False
                ToolStripMenuItem_SaveAsImage.Enabled = False
            End If
        End If
    End Sub

    Private Sub ToolStripMenuItem_LoadFromImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_LoadFromImage.Click
        Try
            Dim rtn As DialogResult
            Dim strFilename As String
            rtn = OpenFileDialog2.ShowDialog()
            If rtn = DialogResult.OK Then
                strFilename = OpenFileDialog2.FileName
                ' GetExtension includes the dot and UCase makes the test case-insensitive; a file
                ' with any other extension is ignored without a message.
                If UCase(Path.GetExtension(strFilename)) = ".PNG" _
                    OrElse UCase(Path.GetExtension(strFilename)) = ".GIF" _
                    OrElse UCase(Path.GetExtension(strFilename)) = ".JPG" _
                    OrElse UCase(Path.GetExtension(strFilename)) = ".JPEG" _
                    OrElse UCase(Path.GetExtension(strFilename)) = ".BMP" Then
                    LoadFromImage(strFilename)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("画像ファイルから作成で以下のエラーが発生しました。" +
vbCrLf + ex.Message,
"アプリケーションエラー", MessageBoxButtons.OK,
MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub ToolStripMenuItem_LoadFromClipBoard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_LoadFromClipBoard.Click
        Dim bmp As Bitmap
        Try
            If Clipboard.ContainsImage Then
                ' The clipboard image is copied into a new Bitmap so the original can be released
                ' at once. The copy is disposed only after LoadFromImage returns, by which point
                ' its modal dialog has closed.
                Dim clip As Image = Clipboard.GetImage
                bmp = New Bitmap(clip)
                clip.Dispose()
                LoadFromImage(bmp)
                bmp.Dispose()
            Else
                MessageBox.Show("クリップボードに画像データがありません。", "インフォメーション", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            End If
        Catch ex As Exception
            MessageBox.Show("クリップボードから画像データ読み込み中に以下のエラーが発生しました。" +
                vbCrLf + ex.Message,
                "アプリケーションエラー", MessageBoxButtons.OK,
                MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        End Try
    End Sub

    ''' <summary>
    ''' Catches what SavetoHtml's own handler does not, such as a failure in the ActiveMdiChild
    ''' conversion it makes before its Try block.
    ''' </summary>
    Private Sub ToolStripMenuItem_SavetoHtml_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_SavetoHtml.Click
        Try
            SavetoHtml()
        Catch ex As Exception
            MessageBox.Show("Html形式で保存中に以下のエラーが発生しました。" & vbCrLf _
                & ex.Message, "アプリケーションエラー", MessageBoxButtons.OK, MessageBoxIcon.Error _
                , MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly, False)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the current icon's palette to a .plt file chosen by the user; nothing happens when no
    ''' child window is active.
    ''' </summary>
    Private Sub ToolStripMenuItem_SavePalette_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_SavePalette.Click
        Dim frmicn As IconForm = ActiveMdiChild

        Try
            If Not ActiveMdiChild Is Nothing Then
                Dim Extension As String
                Dim Filename As String
                SaveFileDialog1.Filter = "パレットファイル(*.plt)|*.plt"
                If SaveFileDialog1.ShowDialog() = DialogResult.OK Then
                    Filename = SaveFileDialog1.FileName
                    ' Same last-three-characters test as the HTML export: "colors" becomes
                    ' "colors.plt", while "colors.PLT" is kept as is.
                    Extension = Mid(Filename, Len(Filename) - 2, 3)
                    If UCase(Extension) <> "PLT" Then
                        Filename = Filename & ".plt"
                    End If
                    CType(frmicn.Icons(frmicn.strCurrentIcon), MyIcon).savePalette(Filename)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("パレット保存中に以下のエラーが発生しました。" & vbCrLf _
                & ex.Message, "アプリケーションエラー", MessageBoxButtons.OK, MessageBoxIcon.Error _
                , MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly, False)
        End Try
    End Sub

End Class
