' Adds icons to the active editor window, saves its image as a raster file, switches tools, builds
' default palettes and extracts icon groups from executables and DLLs. For extraction, the Open
' Exe handler loads the module and enumerates its RT_GROUP_ICON resources. EnumResNameProc1 locks
' each group directory and hands it to CreateGroupIcon. CreateGroupIcon copies every referenced
' RT_ICON image into one unmanaged buffer and builds a new IconForm from it. It then initializes
' the shared palette, current-color, syringe and preview forms. The module stays loaded until
' enumeration returns, because the locked resource pointers point into it.
Imports System.Reflection
Imports System.Resources
Imports System.Runtime.InteropServices
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region "追加メニュー"

    ''' <summary>
    ''' Does nothing unless an MDI child is active and the dialog returns OK; the chosen file is
    ''' opened into that active child.
    ''' </summary>
    Private Sub ToolStripMenuItem_AddNewIconFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_AddNewIconFile.Click
        Dim extension As String
        Dim fName As String
        Try
            ' アクティブドキュメントがある場合
            If Not ActiveMdiChild Is Nothing Then
                ' フィルタ、フルパス、ファイル名の設定
                OpenFileDialog1.Filter = "アイコンファイル（*.ico）|*.ico"
                If OpenFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    ' ファイル名
                    fName = OpenFileDialog1.FileName
                    ' 拡張子の取得
                    extension = Mid(fName, Len(fName) - 2, 3)
                    ' Takes the last three characters of the path, e.g. "C:\a.ico" (length 8)
                    ' gives Mid(fName, 6, 3) = "ico". Upper-casing lets "ICO" or "Ico" match. Any
                    ' other extension is silently ignored.
                    Select Case UCase(extension)
                        Case "ICO"
                            ' アイコンファイルオープン
                            IconOpen(fName, ActiveMdiChild)
                    End Select
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("アイコンファイルからアイコンの追加で以下のエラーが発生しました。" & Chr(13) & Chr(10) & ex.Message, "アプリケーションエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' The context-menu entry checks for an active child again, then delegates to the main menu
    ''' handler with a fresh EventArgs.
    ''' </summary>
    Private Sub ToolStripMenuItem_AddNewIconFileCMS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_AddNewIconFileCMS.Click
        Try
            If Not ActiveMdiChild Is Nothing Then
                ToolStripMenuItem_AddNewIconFile_Click(sender, New System.EventArgs)
            End If
        Catch ex As Exception
            MessageBox.Show("アイコンファイルからアイコンの追加で以下のエラーが発生しました。" & Chr(13) & Chr(10) & ex.Message, "アプリケーションエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

#Region "保存"
    ''' <summary>
    ''' Writes the active IconForm's bmpBuffer in the format chosen by the final extension. Failures
    ''' from the dialog or the save are reported in a message box.
    ''' </summary>
    Private Sub ToolStripMenuItem_SaveAsImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_SaveAsImage.Click
        Try
            Dim fName As String
            Dim extension As String
            SaveFileDialog1.Filter = "PNGファイル(*.png)|*.png|BMPファイル(*.bmp)|*.bmp|JPEGファイル(*.jpg)|*.jpg|GIFファイル(*.gif)|*.gif"
            If SaveFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                ' ファイル名の取得
                fName = SaveFileDialog1.FileName
                ' ファイル拡張子の取得
                extension = UCase(System.IO.Path.GetExtension(fName))
                ' A name without a recognized extension gets ".png" appended, e.g. "icon" becomes
                ' "icon.png" and "icon.txt" becomes "icon.txt.png". The extension is then read
                ' again so the branch below sees the final name.
                If extension <> ".PNG" _
                    AndAlso extension <> ".GIF" AndAlso extension <> ".JPG" AndAlso extension <> ".JPEG" AndAlso extension <> ".BMP" Then
                    fName += ".png"
                End If
                ' ファイル拡張子の取得
                extension = UCase(System.IO.Path.GetExtension(fName))
                ' 形式ごとに保存
                If extension = ".PNG" Then
                    ' PNG is written straight from the buffer, so its per-pixel alpha is kept.
                    CType(ActiveMdiChild, IconForm).bmpBuffer.Save(fName, System.Drawing.Imaging.ImageFormat.Png)
                Else
                    With CType(ActiveMdiChild, IconForm)
                        ' 背景色を設定するビットマップ作成
                        Dim bmp As New System.Drawing.Bitmap(.bmpBuffer.Width, .bmpBuffer.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                        ' The other formats first flatten the image onto a fresh ARGB bitmap
                        ' filled with frmEnvironment.ImageBgColor. Transparent pixels therefore
                        ' take that configured color.
                        Dim g As Graphics = Graphics.FromImage(bmp)
                        ' 背景色設定
                        g.Clear(frmEnvironment.ImageBgColor)
                        ' 描画内容をコピー
                        g.DrawImage(.bmpBuffer, 0, 0)
                        ' The Graphics is released before saving so all drawing is finished; bmp
                        ' is disposed only after the save.
                        g.Dispose()

                        ' ".JPG" and ".JPEG" both fall to Case Else and are saved as JPEG.
                        Select Case extension
                            Case ".GIF"
                                bmp.Save(fName, System.Drawing.Imaging.ImageFormat.Gif)
                            Case ".BMP"
                                bmp.Save(fName, System.Drawing.Imaging.ImageFormat.Bmp)
                            Case Else
                                bmp.Save(fName, System.Drawing.Imaging.ImageFormat.Jpeg)
                        End Select
                        bmp.Dispose()

                    End With
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("画像ファイルとして保存で以下のエラーが発生しました。" & Chr(13) & Chr(10) & ex.Message, "アプリケーションエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region

#Region "ツールバー"
    ''' <summary>
    ''' Any pending text drawing on the active child is finished first, via TextSet while MyPanel2
    ''' is visible. Only the first checked toolbar button is unchecked (Exit For). Every child's
    ''' MyPanel1 cursor is reset, the syringe form is put into ModeSet, and tool code 5 is recorded
    ''' in CmdPaintTool.
    ''' </summary>
    Private Sub ToolStripButton_SuperSyringe_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton_SuperSyringe.Click
        Dim i As Integer

        '--------スポイトモード解除
        If Not IsNothing(ActiveMdiChild) Then
            '----テキスト描画終了
            If CType(ActiveMdiChild, IconForm).MyPanel2.Visible Then
                CType(ActiveMdiChild, IconForm).TextSet()
            End If
        End If

        '----ツールバーのチェックを外す
        For Each button As ToolStripButton In ToolStrip1.Items
            If button.Checked Then
                button.Checked = False
                Exit For
            End If
        Next

        ' Every child is cast to IconForm, so all MDI children here are expected to be IconForm
        ' instances.
        For i = 0 To Me.MdiChildren.Length - 1
            With CType(Me.MdiChildren(i), IconForm)
                .MyPanel1.Cursor = Cursors.Default
            End With
        Next i

        '-------スポイトツールバーも異なるがスポイトとみなす
        Me.frmSuperSyringeForm.SetSyringeMode(enmSyringeMode.ModeSet)
        Me.CmdPaintTool = 5
        Me.ToolStripButton_SuperSyringe.Checked = True
    End Sub
#End Region

#Region "バージョン情報"
    ''' <summary>
    ''' Shows the version dialog modally; an error while creating or showing it becomes a message
    ''' box.
    ''' </summary>
    Private Sub ToolStripMenuItem_Version_Click(ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles ToolStripMenuItem_Version.Click
        Try
            Dim frm As New VersionForm
            frm.ShowDialog()
        Catch ex As Exception
            MessageBox.Show("バージョン情報で以下のエラーが発生しました。" & Chr(13) & Chr(10) & ex.Message, "アプリケーションエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region

#Region "デフォルトカラーパレット"
    ''' <summary>
    ''' Loads the "Color" image from the assembly's Resources and stretches it to 256x256. It
    ''' samples every 16th pixel in each direction, giving 16 x 16 = 256 colors. Each color is keyed
    ''' by its pixel index plus one: (x=16, y=0) gives "17" and (0, 16) gives "4097", so keys are
    ''' not consecutive. The caller's collection is filled and returned; keys already in it would
    ''' make Add throw.
    ''' </summary>
    Private Function CulcDefaultPalette256(ByRef wkplt As Collection)
        Dim assem As Assembly = Assembly.GetExecutingAssembly()
        Dim rsm As New ResourceManager(assem.GetName().Name + ".Resources", assem)
        Dim bmp_resize As Bitmap
        Dim g As Graphics

        '-------RGB256色に設定
        Dim bmp As New Bitmap(DirectCast(rsm.GetObject("Color"), Image))
        bmp_resize = New Bitmap(256, 256, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        g = Graphics.FromImage(bmp_resize)
        ' SourceCopy with nearest-neighbor interpolation copies pixels without blending, so each
        ' sampled color is a source pixel color, not a mix of neighbors.
        g.CompositingMode = Drawing2D.CompositingMode.SourceCopy
        g.CompositingQuality = Drawing2D.CompositingQuality.HighSpeed
        g.SmoothingMode = Drawing2D.SmoothingMode.HighSpeed
        g.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
        g.DrawImage(bmp, New Rectangle(0, 0, 256, 256))
        '-----全カラーをセット
        For y As Integer = 0 To bmp_resize.Height - 1 Step 16
            For x As Integer = 0 To bmp_resize.Width - 1 Step 16
                Dim co As Color = bmp_resize.GetPixel(x, y)
                wkplt.Add(co, CStr(y * bmp_resize.Width + x + 1))
            Next x
        Next y

        '-------計算終了後解放
        g.Dispose()
        bmp_resize.Dispose()
        bmp.Dispose()

        Return wkplt
    End Function

    ''' <summary>
    ''' r, g and b each step through 0, 51, 102, 153, 204 and 255, so 6 x 6 x 6 = 216 opaque colors
    ''' are added under keys "1" to "216". Blue varies fastest: key 1 is black, key 2 is (0,0,51)
    ''' and key 216 is white.
    ''' </summary>
    Private Function CulcWebSafeColorPalette256(ByRef wkplt As Collection)
        Dim i As Integer
        '--------Web 216 safe color
        i = 1
        For r As Integer = 0 To 255 Step 51
            For g As Integer = 0 To 255 Step 51
                For b As Integer = 0 To 255 Step 51
                    Dim co As Color = Color.FromArgb(255, r, g, b)
                    wkplt.Add(co, CStr(i))
                    i = i + 1
                Next b
            Next g
        Next r

        Return wkplt
    End Function
#End Region

#Region "アイコン文字列を整数に変換"
    '-------リソース文字列MAKEINTRESOURCEをMACRO変換
    Private Function MakeIntResource(ByVal value As Short) As Integer
        Dim lowValue As Short

        ' Shifting left then arithmetically right by 8 keeps only the low byte, sign-extended. For
        ' example, 258 (&H0102) gives 512, then 2. 255 gives &HFF00 (-256), then -1. Results
        ' therefore lie in -128 to 127.
        lowValue = value << 8
        lowValue = lowValue >> 8
        MakeIntResource = lowValue
    End Function
#End Region

#Region "グループのアイコン読み込み"
    ''' <summary>
    ''' Builds one editor window from an icon group. hGroupData points at the locked group directory
    ''' data, not at a module. hModule is the module that holds the individual icon images.
    ''' </summary>
    Friend Function CreateGroupIcon(ByRef hModule As IntPtr, ByRef hGroupData As IntPtr) As Boolean
        '---ヘッダ生成
        Dim icon As New IconForm
        Try
            ' The form is attached to this MDI parent before loading, and mouse input stays off
            ' until it has been shown.
            icon.MdiParent = Me
            icon.boMouseEnabled = False

            '------アイコングループヘッダの読み込みを行う
            Dim hresource, hloaded, hdata As IntPtr
            Dim iResourceSize As Integer
            Dim head As ICONRESHEAD
            Dim inf() As ICONRESINF
            Dim bih As stcBitmapInfoHeader
            '# Win16・32 の違いを吸収 (Win16ではアイコングループヘッダー)
            Dim ptr As IntPtr
            Dim hGlobal As IntPtr

            Dim starticon As Integer
            ' The group header is 6 bytes: a reserved word, the type word and the entry count at
            ' offset 4.
            head.reservedLow = Marshal.ReadByte(hGroupData)
            head.reservedHigh = Marshal.ReadByte(hGroupData, 1)
            head.typeLow = Marshal.ReadByte(hGroupData, 2)
            head.typeHigh = Marshal.ReadByte(hGroupData, 3)
            head.num = Marshal.ReadInt16(hGroupData, 4)
            '----アイコン情報の数だけインデックスを作成する、--先頭は0つまないのでマイナス一つ
            ReDim inf(head.num - 1)

            '----位置はアイコングループヘッダーの後ろへ、ICONDIRENTRY
            '　（アイコングループヘッダー）
            '　WORD idReserved			アイコングループヘッダの長さ（先頭の12バイトであるため 2 バイト）
            '　WORD idType				ターゲット・リソースのタイプ（アイコンの場合は 1）
            '　WORD idCount				このリソースに含まれるアイコン数
            '　（ICONDIRENTRY × 1 or More）
            '　BYTE bWidth				アイコンのピクセル幅
            '　BYTE bHeight			アイコンのピクセル高さ
            '　BYTE bColorCount	アイコンの色数
            '　BYTE bReserved		予約済み (バージョン 1.0 では常に 0)
            '　WORD wPlanes			カラーパレットのプレーン数
            '　WORD wBitCount		1 ピクセルあたりのビット数
            '　DWORD dwBytesInRes		リソースサイズ
            '　WORD nID				リソースID
            starticon = Marshal.SizeOf(bih) * head.num
            ' The buffer size starts with one marshaled bih size per entry and then grows by each
            ' entry's declared size. For example, three entries of 1128, 2216 and 4264 bytes add
            ' 7608 to that headroom.
            iResourceSize = starticon

            Dim cnt, cntbuf As Integer
            ' Entries start right after the 6-byte header and take 14 bytes each. Entry i is at 6
            ' + 14*i, e.g. entry 2 at 34. Planes and bit count are stored byte by byte, the size
            ' is at +8 and the resource ID is at +12.
            cnt = 6
            '----グループアイコンの情報を得る、――アイコン数だけ
            cntbuf = 0
            While (cntbuf <= head.num - 1)
                '幅
                inf(cntbuf).cx = Marshal.ReadByte(hGroupData, cnt)
                '高さ
                inf(cntbuf).cy = Marshal.ReadByte(hGroupData, cnt + 1)
                'カラーリソース
                inf(cntbuf).col = Marshal.ReadByte(hGroupData, cnt + 2)
                '予約
                inf(cntbuf).reserved = Marshal.ReadByte(hGroupData, cnt + 3)
                inf(cntbuf).planesLow = Marshal.ReadByte(hGroupData, cnt + 4)
                inf(cntbuf).planesHigh = Marshal.ReadByte(hGroupData, cnt + 5)
                inf(cntbuf).bitCountLow = Marshal.ReadByte(hGroupData, cnt + 6)
                inf(cntbuf).bitCountHigh = Marshal.ReadByte(hGroupData, cnt + 7)
                'サイズ
                inf(cntbuf).size = Marshal.ReadInt32(hGroupData, cnt + 8)
                'ID
                inf(cntbuf).id = Marshal.ReadInt16(hGroupData, cnt + 12)

                cnt = cnt + 14
                iResourceSize = iResourceSize + inf(cntbuf).size
                cntbuf = cntbuf + 1
            End While

            '----アイコン画像データ用のメモリ確保
            hGlobal = Marshal.AllocHGlobal(iResourceSize)

            'IDを検索してアイコン情報と関連付けする。
            Dim size() As Integer
            ReDim size(head.num - 1)
            '------アイコン情報の取得
            cnt = 0
            Dim copiedSize As Integer = 0
            ptr = New IntPtr(hGlobal.ToInt64)
            While (cnt <= head.num - 1)
                ' Each entry's ID names an RT_ICON (type 3) resource in hModule. The "#" prefix is
                ' the string form of an integer ID.
                hresource = FindResource(hModule, "#" & inf(cnt).id, 3)

                ' iconがｴﾗｰ
                If hresource = 0 Then
                    Marshal.FreeHGlobal(hGlobal)
                    Return False
                End If

                hloaded = (LoadResource(hModule, hresource))
                ' ｴﾗｰ
                If hloaded = 0 Then
                    Marshal.FreeHGlobal(hGlobal)
                    Return False
                End If
                hdata = LockResource(hloaded) ' アイコン画像データのロック
                ' ｴﾗｰ
                If hdata = 0 Then
                    Marshal.FreeHGlobal(hGlobal)
                    Return False
                End If

                ' アイコンのサイズ取得
                size(cnt) = SizeofResource(hModule, hresource)
                ' ｴﾗｰ
                If size(cnt) = 0 Then
                    Marshal.FreeHGlobal(hGlobal)
                    Return False
                End If

                ' 確保したメモリに収まらない場合はｴﾗｰ
                If size(cnt) < 0 OrElse size(cnt) > iResourceSize - copiedSize Then
                    Marshal.FreeHGlobal(hGlobal)
                    Return False
                End If
                copiedSize = copiedSize + size(cnt)

                ' ｱｲｺﾝ画像ﾃﾞｰﾀ読込み
                memcpy(ptr, hdata, size(cnt))

                ' 位置を移動
                ptr = New IntPtr(ptr.ToInt64 + size(cnt))
                cnt = cnt + 1
            End While

            'アイコン生成
            ptr = New IntPtr(hGlobal.ToInt64)
            ' The images lie back to back in the buffer, so ptr advances by each recorded size.
            ' Each entry is decoded together with its directory info.
            starticon = 0
            For cnt = 0 To head.num - 1
                icon.CreateIconfromPtr(icon, ptr, starticon, inf(cnt))

                ptr = New IntPtr(ptr.ToInt64 + size(cnt))
            Next cnt

            Marshal.FreeHGlobal(hGlobal)

            ' NewIconSum counts the windows created and is handed to the new form's init.
            NewIconSum = NewIconSum + 1


            '--------新規フォーム初期化
            icon.init(frmColorPaletteForm, frmCurrentColorForm, frmSuperSyringeForm, NewIconSum)

            '-----最初のアイコン作成ならカラーパレット設定
            If Me.MdiChildren.GetLength(0) <= 1 Then
                frmCurrentColorForm.init(frmColorPaletteForm)
            End If

            '----透過色のサポート
            '32bitの場合は必ず透過
            If icon.Icons.Item(icon.strCurrentIcon).IHBitCount = 32 Then
                ' An IHBitCount of 32 marks a 32-bit image, which is always treated as carrying
                ' alpha.
                icon.SupportsAlpha = True
            Else
                icon.SupportsAlpha = False
            End If

            ' 24- and 32-bit images set up the palette form without a palette. Lower depths pass
            ' the current icon's own palette.
            If icon.Icons.Item(icon.strCurrentIcon).BIBitCnts = 32 OrElse icon.Icons.Item(icon.strCurrentIcon).BIBitCnts = 24 Then
                frmColorPaletteForm.init(frmCurrentColorForm, False, Nothing)
            Else
                frmColorPaletteForm.init(frmCurrentColorForm, True, icon.Icons.Item(icon.strCurrentIcon).getPalette)
            End If

            frmSuperSyringeForm.init(frmCurrentColorForm)

            '-------スポイトモード
            frmSuperSyringeForm.Show()

            frmCurrentColorForm.Show()
            frmColorPaletteForm.Show()
            frmColorPaletteForm.Invalidate()
            frmColorPaletteForm.Update()

            '-----プレビュー設定可能
            If ToolStripMenuItem_Preview.Checked Then
                ' A closed or never-created preview form is recreated and shared by the icon and
                ' the current-color form.
                If frmPreviewForm Is Nothing OrElse frmPreviewForm.IsDisposed Then
                    frmPreviewForm = New PreviewForm
                End If
                icon.frmPreviewForm = frmPreviewForm
                frmCurrentColorForm.frmPreviewForm = frmPreviewForm
                frmPreviewForm.Init(rcPreview)
                frmPreviewForm.SetNewImage(CType(icon.Icons.Item(icon.strCurrentIcon), MyIcon).bmpBuffer)
                frmPreviewForm.Show()
                Application.DoEvents()
            End If

            ' 初期アイコン設定（1番目の大きさ）
            icon.strCurrentIcon = CType(icon.Icons.Item(1), MyIcon).IconFormatText
            icon.IconFormatTextSelect(icon.strCurrentIcon, True)
            ' バックグラウンド編集中の画像の書き換え
            If icon.bmpBuffer Is Nothing = False Then icon.bmpBuffer.Dispose()
            icon.bmpBuffer = CType(icon.Icons.Item(icon.strCurrentIcon), MyIcon).bmpBuffer.Clone
            ' アイコンデータセット
            IconDataClear()
            IconDataSetIcons(icon.Icons, icon.strCurrentIcon, True)

            ' 画像更新
            CmdPaintTool = Module1.BaseEnum.PaintTool.PaintTool
            ' While the form is shown and painted, mouse input is off and the wait cursor is
            ' shown. DoEvents lets the paint messages run before input is enabled again.
            icon.boMouseEnabled = False
            icon.Cursor = Cursors.WaitCursor
            icon.Show()
            icon.Invalidate()
            icon.Update()
            Application.DoEvents()
            CmdPaintTool = Module1.BaseEnum.PaintTool.PaintTool
            icon.boMouseEnabled = True
            icon.Cursor = Cursors.Default

            '-----メニューを一度使用可能とする
            Me.ToolStripMenuItem_Save.Enabled = True
            Me.ToolStripMenuItem_SaveAs.Enabled = True
            Me.ToolStripMenuItem_SavePalette.Enabled = True
            Me.ToolStripMenuItem_SavetoHtml.Enabled = True
            Me.ToolStripButton_Save.Enabled = True
            Me.ToolStripButton_SavetoHtml.Enabled = True

            Return True
        Catch ex As Exception
            ' On an exception, the partially built form is closed and boEnd is set.
            MessageBox.Show("アイコン読み込み中にエラーが発生しました。" & Chr(13) & Chr(10) & ex.Message, "アプリケーションエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            icon.Close()
            boEnd = True
            Return False
        End Try
    End Function
#End Region

#Region "ポインタ指定地点まで文字列の長さをバイト単位で取得"

    Private Function StringFromPointer(ByRef Pointer As IntPtr) As String
        Dim dwLen As Integer
        ' The length is measured with lstrlenA up to the terminating NUL, and that many bytes are
        ' handed to SysAllocStringByteLen. A zero length returns an empty string.
        dwLen = lstrlenA(Pointer.ToInt32)
        If dwLen > 0 Then
            Return SysAllocStringByteLen(Pointer, dwLen)
        Else
            Return ""
        End If
    End Function

#End Region

#Region "リソースから取得"
    '-------アイコンの抽出(.EXE .DLL)
    Private Sub ToolStripMenuItem_OpenExe_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_OpenExe.Click
        Dim hModule As Integer
        Try
            ' Only executables and DLLs are offered. boEnd is cleared at the start and set again
            ' in Finally, whatever the outcome.
            OpenFileDialog1.Filter = "実行ファイル・DLL（*.exe;*.dll）|*.exe;*.dll"
            If OpenFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                boEnd = False
                Me.Cursor = Cursors.WaitCursor
                ' データファイルとしてロード (LOAD_LIBRARY_AS_DATAFILE)
                hModule = LoadLibraryEx(OpenFileDialog1.FileName, 0, 2)
                ' The delegate is held in proc until EnumResourceNames returns. Each RT_GROUP_ICON (14)
                ' opens its own window.
                Dim proc As New EnumResNameProc(AddressOf EnumResNameProc1)
                If hModule <> 0 Then EnumResourceNames(New IntPtr(hModule), New IntPtr(14), proc, IntPtr.Zero)
            End If
        Catch ex As Exception
            MessageBox.Show("アイコンの抽出で以下のエラーが発生しました。" & Chr(13) & Chr(10) & ex.Message, "アプリケーションエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' The module is released only after enumeration has returned. Each group's image data
            ' has already been copied into its own form's buffer by then.
            If hModule <> 0 Then FreeLibrary(hModule)
            boEnd = True
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Callback for each icon group name. Returning False makes EnumResourceNames stop, so a group
    ''' that fails to load also skips every later group.
    ''' </summary>
    Public Function EnumResNameProc1(hInst As IntPtr, lpszType As IntPtr, lpszName As IntPtr, lParam As IntPtr) As Boolean
        Dim hresource, hloaded As IntPtr
        Dim hdata As IntPtr

        Try
            '----アイコンを読み込み
            hresource = FindResource(hInst, "#" & (CType(lpszName, Integer)), 14)
            If hresource = 0 Then
                hresource = FindResource(hInst, StringFromPointer(lpszName), 14)
                If hresource = 0 Then
                    Return False
                End If
            End If

            '-----リソースからのロード
            hloaded = LoadResource(hInst, hresource)
            If hloaded = 0 Then
                Return False
            End If

            '-----ロード成功ならアイコン画像データポインタの確保
            hdata = LockResource(hloaded)
            If hdata = 0 Then
                Return False
            End If

            '-----アイコンをキーから作成
            If Not CreateGroupIcon(hInst, hdata) Then
                Return False
            End If

            Return True
        Catch ex As Exception
            MessageBox.Show("アイコン読み込み中にエラーが発生しました。" & Chr(13) & Chr(10) & ex.Message, "アプリケーションエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            boEnd = True
            Return False
        End Try
    End Function

#End Region

End Class
