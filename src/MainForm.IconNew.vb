' Creates a blank icon image from the format chosen in a new-file dialog, either as a new MDI
' child document or as an extra format inside an open one, and deletes the displayed format from a
' document. IconNew fills a MyIcon with ICO directory-entry and BITMAPINFOHEADER fields, a
' palette, zeroed pixel data and a mask. It then renders the icon to a bitmap and stores it in the
' form's Icons collection under its format text, which is also the key for the duplicate check.
' The colour-palette, current-colour and syringe tool windows and the optional preview are then
' initialised or refreshed around the child form. The boEnd flag is cleared on entry and set back
' to True on every exit path.
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    'デフォルトのパレット

    ''' <summary>
    ''' 新規アイコンの作成をする
    ''' </summary>
    Friend Sub IconNew(Optional ByRef icoform As IconForm = Nothing)

        Dim inttmp As Integer
        Dim j As Integer
        Dim i As Integer

        Dim newWin As NewFile 'NewWindowで定義している
        Dim NewFileForm As Module1.clsFileFormat
        Dim NewFileResult As DialogResult

        Dim intIndex As Integer

        Dim lngPaletteColors As Long

        'アイコン作成　
        Dim icoTmp As IconForm
        Dim strWKIcon As String

        Dim MyIco As MyIcon

        Dim intMaskDataSize As Integer
        Dim intRowBytes As Integer

        Dim colTmp As System.Drawing.Color

        Try
            'ウィンドウメッセージイベント用フラグ変数の初期化
            boEnd = False

            NewFileForm = New Module1.clsFileFormat
            newWin = New NewFile(NewFileForm) 'New form instance

            'ダイアログの表示
            NewFileResult = newWin.ShowDialog()  'Show new window
            ' Disposing the dialog first does not lose the user's choices, because they are read
            ' from NewFileForm, the object the dialog was given when it was constructed.
            newWin.Dispose()
            ' Any other result, such as Cancel or closing the window, skips all the work and falls
            ' through to the cursor and boEnd reset at the end.
            If NewFileResult = DialogResult.OK Then 'OKボタンが押されたとき
                Me.Cursor = Cursors.WaitCursor

                'アイコンが存在する場合
                If icoform Is Nothing Then
                    ' With no document given, a fresh child form receives the icon, and its file
                    ' header, format list and Icons collection are all set up from scratch below.
                    icoTmp = New IconForm
                Else
                    'アイコンの存在可能チェック

                    'アイコンのフォーマットテキストの設定
                    'strIconFormatText()(B,C,x):0=2色,1=16色,2=256色,3=24bit,4=32bit
                    Select Case NewFileForm.intColor
                        Case 2 '2色
                            intIndex = 0
                        Case 16 '16色
                            intIndex = 1
                        Case 256 '256色
                            intIndex = 2
                        Case 1677 '24bit
                            intIndex = 3
                        Case 1678 '32bit
                            intIndex = 4
                    End Select
                    ' The key has the same shape as the IconFormatText built later: width, ×,
                    ' height, then the format text. A 32×32 256-colour request yields 32, ×, 32
                    ' and strIconFormatText(2). The values 1677 and 1678 are the codes this dialog
                    ' uses for 24-bit and 32-bit, and an unlisted value leaves intIndex at 0.
                    strWKIcon = NewFileForm.intWidth & "×" & NewFileForm.intHeight & strIconFormatText(intIndex)

                    'フォーマットが同じだったらエラー
                    If icoform.Icons.Contains(strWKIcon) Then
                        Me.Cursor = Cursors.Default
                        boEnd = True
                        MessageBox.Show("同じ形式のアイコンがすでに存在します。", "アイコンの新規追加", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit Sub
                    End If
                    icoTmp = icoform
                End If

                '子フォーム処理
                With icoTmp

                    .MdiParent = Me

                    Try

                        'ファイルヘッダー8バイトの設定
                        .FHReserved = 0
                        ' Reserved 0 and resource type 1 are the ICO file-header values that mark
                        ' the file as an icon rather than a cursor.
                        .FHResourceType = 1

                        'FHResourceCount
                        If icoform Is Nothing Then
                            .FHResourceCount = 1 '固定
                        Else
                            ' A new document starts with one image, while adding a format
                            ' increments the count already kept on the existing form, so the
                            ' header count matches the entries in Icons.
                            .FHResourceCount += 1 'アイコンの追加
                        End If

                        'ディレクトリーエントリーの設定
                        MyIco = New MyIcon 'クラスMyIconのインスタンスを作成
                        With MyIco

                            'ディレクトリーエントリーIcoDirEntryの設定
                            '   IHWidth,IHHeight:アイコンの大きさ
                            If NewFileForm.intWidth = 256 OrElse NewFileForm.intHeight = 256 Then
                                ' The ICO directory entry stores width and height in one byte
                                ' each, so 256 is written as 0, while the bitmap header keeps the
                                ' real width. BIHeight is twice the image height because an icon
                                ' DIB stacks the colour image and the AND mask.
                                .IHHeight = 0
                                .IHWidth = 0
                                .BIWidth = NewFileForm.intWidth
                                .BIHeight = NewFileForm.intHeight * 2
                            Else
                                .IHWidth = NewFileForm.intWidth
                                .IHHeight = NewFileForm.intHeight
                                .BIWidth = NewFileForm.intWidth
                                .BIHeight = NewFileForm.intHeight * 2
                            End If

                            ' A colour count of 0 is written for every depth, including the
                            ' indexed ones.
                            .IHColorCnt = 0
                            .IHReserved1 = 0 '固定
                            .IHPlanes = 1 '固定

                            intMaskDataSize = 0
                            ' The sizes 16 and 32 use precomputed byte counts. Any other value
                            ' takes the computed path, which also sets BIBitCnts and BISizeImage
                            ' itself, because the later header switch only covers 16 and 32.
                            Select Case NewFileForm.intFileSize
                                Case 16 '透過色ありなし場合、16x16は64バイトのマスクデータサイズ
                                    ' 16 mask bits per row fill 2 bytes, which are padded to the
                                    ' 4-byte row boundary, giving 16 rows × 4 bytes.
                                    intMaskDataSize = 64
                                    Select Case NewFileForm.intColor
                                        Case 1678 '32Bit
                                            .IHBitCount = 32
                                            .IHIcoDIBSize = 1064 + intMaskDataSize  '40(48固定)+16x16x4byte+マスクデータ64byte
                                        Case 1677 '24Bit
                                            .IHBitCount = 24
                                            .IHIcoDIBSize = 808 + intMaskDataSize '40(48固定)+16x16xbyte(*3バイトだが4バイト境界)+(15x4バイト)+マスクデータ64byte
                                        Case 256 '8Bit
                                            .IHBitCount = 8
                                            .IHIcoDIBSize = 1320 + intMaskDataSize  '40(48固定)+16x16+80(9x16パレット)+マスクデータ64byte
                                        Case 16 '4Bit
                                            .IHBitCount = 4
                                            .IHIcoDIBSize = 232 + intMaskDataSize  '40(48固定)+16x16x0.5バイト+72(9x4パレット) マスクデータ64byte
                                        Case 2 '1Bit
                                            .IHBitCount = 1
                                            .IHIcoDIBSize = 112 + intMaskDataSize  '40(48固定)+16x16x0.1250バイト+32(8パレット) マスクデータ64byte
                                    End Select
                                Case 32 '32x32の場合
                                    ' For 32×32 the 128-byte mask (32 rows of 4 bytes) is counted
                                    ' whether or not transparency was chosen, as the mask is
                                    ' always written. Sizes: 4136 = 40+4096, 3112 = 40+3072, 2088 =
                                    ' 40+1024+1024 palette, 616 = 40+512+64, 176 = 40+128+8.
                                    intMaskDataSize = 128 '透過色ありなし場合、32x32は128バイトのマスクデータサイズ
                                    Select Case NewFileForm.intColor
                                        Case 1678 '32Bit
                                            .IHBitCount = 32
                                            .IHIcoDIBSize = 4136 + intMaskDataSize  '40(48固定)+32x32x4byte+マスクデータ128byte
                                        Case 1677 '24Bit
                                            .IHBitCount = 24
                                            .IHIcoDIBSize = 3112 + intMaskDataSize  '40(48固定)+32x32xbyte(*3バイトだが4バイト境界)+(31x4バイト)+マスクデータ128byte
                                        Case 256 '8Bit
                                            .IHBitCount = 8
                                            .IHIcoDIBSize = 2088 + intMaskDataSize  '40(48固定)+32x32+80(9x16パレット)+マスクデータ128byte
                                        Case 16 '4Bit
                                            .IHBitCount = 4
                                            .IHIcoDIBSize = 616 + intMaskDataSize  '40(48固定)+32x32x0.5バイト+72(9x4パレット) マスクデータ128byte
                                        Case 2 '1Bit
                                            .IHBitCount = 1
                                            .IHIcoDIBSize = 176 + intMaskDataSize  '40(48固定)+32x32x0.1250バイト+32(8パレット) マスクデータ128byte
                                    End Select
                                Case Else
                                    ' Mask row length is one bit per pixel, rounded up to whole
                                    ' bytes and then to a multiple of 4. Width 20 gives 2 bytes
                                    ' plus 1 for the remainder, so 3, padded to 4. Width 64 gives
                                    ' 8, which is already aligned.
                                    intRowBytes = .BIWidth \ 8
                                    If .BIWidth Mod 8 <> 0 Then
                                        intRowBytes += 1
                                    End If
                                    '4の倍数にする
                                    If intRowBytes Mod 4 <> 0 Then
                                        intRowBytes += (4 - intRowBytes Mod 4)
                                    End If
                                    ' BIHeight / 2 is the real image height. The division is
                                    ' floating-point and the product is converted back to Integer
                                    ' on assignment; for 48×48 this gives 48 × 8 = 384 mask bytes.
                                    intMaskDataSize = (.BIHeight / 2) * intRowBytes
                                    Select Case NewFileForm.intColor
                                        Case 1678 '32Bit
                                            .IHBitCount = 32
                                            ' Colour rows of 4 bytes per pixel never need padding.
                                            ' For 48×48 the total is 40 + 48×48×4 + 384 = 40 +
                                            ' 9216 + 384 = 9640 bytes. BISizeImage is the same
                                            ' total without the 40-byte header.
                                            .IHIcoDIBSize = 40 + ((.BIHeight / 2) * .BIWidth * 4) + intMaskDataSize
                                            .BIBitCnts = 32
                                            .BISizeImage = ((.BIHeight / 2) * .BIWidth * 4) + intMaskDataSize
                                        Case 1677 '24Bit
                                            .IHBitCount = 24
                                            intRowBytes = 0
                                            ' Three bytes per pixel, padded to a multiple of 4:
                                            ' width 20 gives 60, which is already aligned, and
                                            ' width 21 gives 63, padded to 64.
                                            intRowBytes = .BIWidth * 3
                                            '4の倍数にする
                                            If intRowBytes Mod 4 <> 0 Then
                                                intRowBytes += (4 - intRowBytes Mod 4)
                                            End If
                                            ' For 48×48, rows are 144 bytes, so the total is 40 +
                                            ' 48×144 + 384 = 40 + 6912 + 384 = 7336.
                                            .IHIcoDIBSize = 40 + ((.BIHeight / 2) * intRowBytes) + intMaskDataSize
                                            .BIBitCnts = 24
                                            .BISizeImage = ((.BIHeight / 2) * intRowBytes) + intMaskDataSize
                                        Case 256 '8Bit
                                            .IHBitCount = 8
                                            intRowBytes = 0
                                            intRowBytes = .BIWidth
                                            '4の倍数にする
                                            If intRowBytes Mod 4 <> 0 Then
                                                intRowBytes += (4 - intRowBytes Mod 4)
                                            End If
                                            ' 1064 is the 40-byte header plus a 256-entry palette
                                            ' of 4 bytes each (40 + 1024).
                                            .IHIcoDIBSize = 1064 + ((.BIHeight / 2) * intRowBytes) + intMaskDataSize
                                            .BIBitCnts = 8
                                            .BISizeImage = ((.BIHeight / 2) * intRowBytes) + intMaskDataSize
                                        Case 16 '4Bit
                                            .IHBitCount = 4
                                            intRowBytes = 0
                                            ' Two pixels share a byte, so an odd width adds one
                                            ' byte for the half-filled last pixel before padding.
                                            ' Width 21 gives 10 + 1 = 11, padded to 12.
                                            intRowBytes = .BIWidth \ 2
                                            '2で割り切れない場合の整数
                                            If .BIWidth Mod 2 <> 0 Then
                                                intRowBytes += 1
                                            End If
                                            '4の倍数にする
                                            If intRowBytes Mod 4 <> 0 Then
                                                intRowBytes += (4 - intRowBytes Mod 4)
                                            End If
                                            ' 104 is the 40-byte header plus a 16-entry palette of
                                            ' 4 bytes each (40 + 64).
                                            .IHIcoDIBSize = 104 + ((.BIHeight / 2) * intRowBytes) + intMaskDataSize
                                            .BIBitCnts = 4
                                            .BISizeImage = ((.BIHeight / 2) * intRowBytes) + intMaskDataSize
                                        Case 2 '1Bit
                                            .IHBitCount = 1
                                            intRowBytes = 0
                                            ' Eight pixels per byte, a partial byte counting as
                                            ' one, then padded to 4: width 48 gives 6, then 8.
                                            intRowBytes = .BIWidth \ 8
                                            '端数があれば、1バイト足す
                                            If .BIWidth Mod 8 <> 0 Then
                                                intRowBytes += 1
                                            End If
                                            '4の倍数にする
                                            If intRowBytes Mod 4 <> 0 Then
                                                intRowBytes += (4 - intRowBytes Mod 4)
                                            End If
                                            ' 48 is the 40-byte header plus the 2-entry palette of
                                            ' 8 bytes.
                                            .IHIcoDIBSize = 48 + ((.BIHeight / 2) * intRowBytes) + intMaskDataSize
                                            .BIBitCnts = 1
                                            .BISizeImage = ((.BIHeight / 2) * intRowBytes) + intMaskDataSize
                                    End Select
                            End Select

                            ' 22 is the 6-byte ICO file header plus one 16-byte directory entry,
                            ' which is where image data starts when a file holds a single image.
                            .IHIcoDIBOffset = 22

                            'ビットマップインフォヘッダーBitMapInfoHeaderの設定
                            .BISize = 40 '固定

                            .BIWidth = NewFileForm.intWidth

                            Select Case NewFileForm.intColor
                                Case 1678
                                    .BIHeight = NewFileForm.intHeight * 2
                                Case Else
                                    .BIHeight = NewFileForm.intHeight * 2
                            End Select

                            .BIPlanes = 1 '固定
                            ' For the 16 and 32 sizes, BISizeImage is the colour bytes plus the
                            ' mask; 32×32 at 8 bits gives 1024 + 128 = 1152. For other sizes the
                            ' values set in the computed branch above stay as they are.
                            Select Case NewFileForm.intFileSize
                                Case 16
                                    Select Case NewFileForm.intColor
                                        Case 1678
                                            .BIBitCnts = 32
                                            .BISizeImage = 1024 + intMaskDataSize
                                        Case 1677
                                            .BIBitCnts = 24
                                            .BISizeImage = 768 + intMaskDataSize
                                        Case 256
                                            .BIBitCnts = 8
                                            .BISizeImage = 256 + intMaskDataSize
                                        Case 16
                                            .BIBitCnts = 4
                                            .BISizeImage = 128 + intMaskDataSize
                                        Case 2
                                            .BIBitCnts = 1
                                            .BISizeImage = 64 + intMaskDataSize
                                    End Select
                                Case 32
                                    Select Case NewFileForm.intColor
                                        Case 1678
                                            .BIBitCnts = 32
                                            .BISizeImage = 4096 + intMaskDataSize
                                        Case 1677
                                            .BIBitCnts = 24
                                            .BISizeImage = 3072 + intMaskDataSize
                                        Case 256
                                            .BIBitCnts = 8
                                            .BISizeImage = 1024 + intMaskDataSize
                                        Case 16
                                            .BIBitCnts = 4
                                            .BISizeImage = 512 + intMaskDataSize
                                        Case 2
                                            .BIBitCnts = 1
                                            .BISizeImage = 128 + intMaskDataSize
                                    End Select
                            End Select
                            ' BI_RGB means the pixel data is uncompressed. A BIColorUsed of 0
                            ' means the full palette for the bit depth.
                            .BICompression = 0 '固定　BI_RGB:無圧縮
                            .BIXPelsPerMeter = 0
                            .BIYPelsPerMeter = 0
                            .BIColorUsed = 0
                            .BIColorImportant = 0

                            'パレットの設定
                            lngPaletteColors = 2 ^ .BIBitCnts
                            ' lngPaletteColors is 2 raised to the bit depth, so 2, 16 or 256 for
                            ' indexed images. For 24 and 32 bits it is far larger and matches no
                            ' case, so true-colour icons get no palette.
                            Select Case lngPaletteColors
                                Case 2 'モノクロ2階調
                                    ' The size is passed as the colour count minus one, which
                                    ' matches the 0-based indexes written below.
                                    .setPaletteSize(lngPaletteColors - 1)

                                    ' When colDefPalette2 holds any entries, it is applied.
                                    ' Otherwise index 0 is black and index 1 is white, each with
                                    ' 255 in the reserved byte.
                                    If colDefPalette2.Count >= 1 Then
                                        .setDefPalette(colDefPalette2) 'ファイルから取り込んだデフォルトのパレットを適用する
                                    Else
                                        .setPaletteBlue(0, 0)
                                        .setPaletteGreen(0, 0)
                                        .setPaletteRed(0, 0)
                                        .setPaletteReserved(0, 255)
                                        .setPaletteBlue(1, 255)
                                        .setPaletteGreen(1, 255)
                                        .setPaletteRed(1, 255)
                                        .setPaletteReserved(1, 255)
                                    End If

                                Case 16
                                    .setPaletteSize(lngPaletteColors - 1) 'パレットの大きさ

                                    If colDefPalette16.Count >= 1 Then
                                        .setDefPalette(colDefPalette16) 'ファイルから取り込んだデフォルトのパレットを適用する
                                    Else
                                        'パレットの色
                                        For i = 0 To lngPaletteColors - 1
                                            ' PaletteColor16 rows hold red, green and blue at
                                            ' indexes 0, 1 and 2, while the palette entries are
                                            ' set blue first.
                                            .setPaletteBlue(i, PaletteColor16(i)(2))
                                            .setPaletteGreen(i, PaletteColor16(i)(1))
                                            .setPaletteRed(i, PaletteColor16(i)(0))
                                            .setPaletteReserved(i, 255)
                                        Next i
                                    End If

                                Case 256
                                    .setPaletteSize(lngPaletteColors - 1) 'パレットの大きさ

                                    If colDefPalette256.Count >= 1 Then
                                        .setDefPalette(colDefPalette256) 'ファイルから取り込んだデフォルトのパレットを適用する

                                    Else
                                        ' With no imported 256-colour palette, the precomputed
                                        ' colCulcPalette256 is applied in one call instead of
                                        ' writing the entries one by one.
                                        .setDefPalette(colCulcPalette256) '計算して作られた256色のパレットを設定する

                                    End If

                            End Select

                            'アイコンデータの設定
                            Select Case lngPaletteColors
                                Case 2
                                    ' Every pixel starts at palette index 0, with one entry per
                                    ' pixel; with the built-in 2-colour palette that index is
                                    ' black.
                                    inttmp = (.BIHeight / 2) * .BIWidth
                                    .setIconColorSize(inttmp, False)
                                    For i = 0 To inttmp - 1
                                        .setIconColor(i, CByte(0))
                                    Next i
                                Case 16
                                    ' Each iteration writes two pixels. For 16×16, 256 / 2 = 128
                                    ' iterations write entries 0 to 255, the same count passed to
                                    ' setIconColorSize.
                                    inttmp = ((.BIHeight / 2) * .BIWidth) / 2
                                    .setIconColorSize(inttmp * 2, False)
                                    For i = 0 To inttmp - 1
                                        .setIconColor(i * 2, CByte(0))
                                        .setIconColor(i * 2 + 1, CByte(0))
                                    Next i
                                Case 256
                                    inttmp = (.BIHeight / 2) * .BIWidth
                                    .setIconColorSize(inttmp, False)
                                    For i = 0 To inttmp - 1
                                        .setIconColor(i, CByte(0))
                                    Next i
                                Case Else 'トゥルーカラーアイコンの場合 (High color16bit,Truecolor24bit,32bit)
                                    ' True-colour pixels are stored as Color values, which the
                                    ' True flag selects, and they start as fully transparent black
                                    ' with alpha 0.
                                    inttmp = (.BIHeight / 2) * .BIWidth
                                    .setIconColorSize(inttmp, True)
                                    colTmp = Color.FromArgb(0, 0, 0, 0)
                                    For i = 0 To inttmp - 1
                                        .setIconColor(i, colTmp)
                                    Next i
                            End Select

                            'マスクデータの設定
                            .setMaskDataSize(((.BIHeight / 2) * .BIWidth))
                            ' There is one mask entry per pixel, the same count given to
                            ' setMaskDataSize. With transparency support every entry is 1, which
                            ' marks a see-through pixel in the ICO AND mask; otherwise 0 keeps
                            ' every pixel opaque.
                            inttmp = ((.BIHeight / 2) * .BIWidth)
                            For i = 0 To inttmp - 1
                                If NewFileForm.enmTransparent = enmTransparent.Support Then
                                    .setMaskData(i, 1)
                                Else
                                    .setMaskData(i, 0)
                                End If
                            Next i

                            'ステータスバー用　IconFormatTextの設定
                            'strIconFormatText()(B,C,x):0=2色,1=16色,2=256色,3=24bit,4=32bit
                            Select Case .BIBitCnts
                                Case 1
                                    j = 0
                                Case 4
                                    j = 1
                                Case 8
                                    j = 2
                                Case 24
                                    j = 3
                                Case Else 'トゥルーカラーアイコンの場合
                                    j = 4
                            End Select
                            ' j follows the same mapping as intIndex above, so this text equals
                            ' the duplicate-check key and becomes the Icons key and format-list
                            ' entry. Any depth other than 1, 4, 8 and 24 maps to the 32-bit text.
                            .IconFormatText = .BIWidth & "×" & (.BIHeight / 2) & strIconFormatText(j)

                            'Support Alpha Channel
                            If .IHBitCount = 32 Then
                                ' The icon's alpha flag comes from the directory-entry bit count,
                                ' and only 32 enables it.
                                .SupportsAlpha = True
                            Else
                                .SupportsAlpha = False
                            End If


                            '子フォームヘッダーの設定
                            If icoform Is Nothing Then
                                '子フォーム1つめのアイコン作成の場合
                                icoTmp.IconFormatTextClear()
                            End If
                            ' A new document clears its format list first, so the new format
                            ' becomes its only entry, while an existing one appends to its list.
                            ' The current and last icon names both point at the new format.
                            icoTmp.IconFormatTextAdd(.IconFormatText)
                            icoTmp.strCurrentIcon = .IconFormatText
                            icoTmp.strLastIcon = .IconFormatText

                        End With

                        'アイコンの作成　ビットマップの設定
                        If icoform Is Nothing Then
                            ' Only a new form gets a fresh Icons collection; an existing document
                            ' keeps its collection and its earlier formats.
                            icoTmp.Icons = New Collection '子フォームが1つめの場合、子フォームのIconsにコレクションをセットする
                        End If

                        ' IconToBitmap renders the icon into MyIco.bmpBuffer. The form's previous
                        ' buffer is disposed before being replaced by a clone, so the form and
                        ' MyIco each hold their own Bitmap.
                        icoTmp.IconToBitmap(MyIco, MyIco.bmpBuffer)
                        If Not icoTmp.bmpBuffer Is Nothing Then
                            icoTmp.bmpBuffer.Dispose()
                        End If

                        icoTmp.bmpBuffer = CType(MyIco.bmpBuffer.Clone(), Bitmap)
                        ' The format text is the key for every later lookup, such as
                        ' Icons(strCurrentIcon).
                        icoTmp.Icons.Add(MyIco, MyIco.IconFormatText)

                        'Undo Redoクラスの初期化
                        icoTmp.RedoUndoInit(MyIco.IconFormatText, MyIco.BIBitCnts)

                        'アクティブなアイコンフォーマットの設定（子フォームのicoを、アクティブな子フォームの現在のアイコンフォーマットとして選択してから）
                        icoTmp.IconFormatTextSelect(MyIco.IconFormatText, True)

                        ' When adding to an open document, the main window's data panel is cleared
                        ' and refilled from the updated collection, and the child switches its
                        ' displayed image to the new format.
                        If Not icoform Is Nothing Then

                            'アクティブなアイコンフォーマットとして選択する
                            Call Me.IconDataClear()
                            Call Me.IconDataSetIcons(.Icons, MyIco.IconFormatText, True)
                            frmColorPaletteForm.Invalidate()
                            frmColorPaletteForm.Update()

                            'Support Alpha Channel
                            If .Icons(MyIco.IconFormatText).IHBitCount = 32 Then
                                ' The form's SupportsAlpha follows the new format, so only a
                                ' 32-bit directory entry enables it.
                                .SupportsAlpha = True
                            Else
                                .SupportsAlpha = False
                            End If

                            'アイコンのbmpBufferからpicIcon.Imageへの変換と表示
                            .IconChange(MyIco.IconFormatText)

                        Else

                            'アイコン新規作成(子フォーム1つめのアイコン作成)の場合
                            NewIconSum = NewIconSum + 1
                            ' A first image makes a new document. NewIconSum counts these
                            ' documents and is passed to init along with the three tool windows,
                            ' and mouse input stays off until the end of this method.
                            .init(frmColorPaletteForm, frmCurrentColorForm, frmSuperSyringeForm, Me.NewIconSum)
                            .boMouseEnabled = False

                            ' The current-colour window is initialised only when this is the sole
                            ' MDI child, so opening a second document does not reset it.
                            If Me.MdiChildren.GetLength(0) <= 1 Then
                                '新規作成時が初期アイコンの追加である場合
                                frmCurrentColorForm.init(frmColorPaletteForm)
                            End If

                            'Support Alpha Channel
                            If .Icons(.strCurrentIcon).IHBitCount = 32 Then
                                .SupportsAlpha = True
                            Else
                                .SupportsAlpha = False
                            End If

                            ' 24-bit and 32-bit formats have no palette, so the palette window is
                            ' initialised without one, while indexed formats pass the icon's own
                            ' palette.
                            If .Icons(.strCurrentIcon).BIBitCnts = 32 OrElse .Icons(.strCurrentIcon).BIBitCnts = 24 Then
                                'アクティブなアイコンがトゥルーカラーの場合
                                frmColorPaletteForm.init(frmCurrentColorForm, False, Nothing)
                            Else
                                'アクティブなアイコンから取得したパレットを適用してから
                                frmColorPaletteForm.init(frmCurrentColorForm, True, .Icons(.strCurrentIcon).getPalette)
                            End If
                            frmSuperSyringeForm.init(frmCurrentColorForm)
                        End If

                        ' Dropping the local reference leaves the icon alive in Icons.
                        MyIco = Nothing

                        'メニューからのウィンドウ表示の場合、フォームをロードする
                        frmSuperSyringeForm.Show()
                        ' The three tool windows are shown in both modes, then Invalidate and
                        ' Update repaint the palette window at once.
                        frmCurrentColorForm.Show()
                        frmColorPaletteForm.Show()

                        frmColorPaletteForm.Invalidate()
                        frmColorPaletteForm.Update()

                        'プレビュー操作
                        If Me.ToolStripMenuItem_Preview.Checked = True Then
                            ' The preview window is reused unless it was never created or has been
                            ' disposed. The child form and the current-colour window then share
                            ' the same instance.
                            If frmPreviewForm Is Nothing OrElse frmPreviewForm.IsDisposed = True Then
                                'プレビュー　新規作成の場合
                                frmPreviewForm = New PreviewForm
                            End If

                            'フォームの初期化
                            .frmPreviewForm = frmPreviewForm '子フォーム側にframePreviewの参照を設ける
                            frmCurrentColorForm.frmPreviewForm = frmPreviewForm
                            frmPreviewForm.Init(Me.rcPreview)
                            'プレビュー表示
                            frmPreviewForm.SetNewImage(CType(icoTmp.Icons(icoTmp.strCurrentIcon), MyIcon).bmpBuffer)
                            frmPreviewForm.Show()
                            ' DoEvents lets the preview paint before execution continues.
                            System.Windows.Forms.Application.DoEvents()
                        End If

                    Catch ex As Exception
                        ' This path also runs when adding to an open document; that document's
                        ' form and the tool windows then stay.
                        Me.Cursor = Cursors.Default
                        ' The message title depends on whether a document was being created or
                        ' extended, and boEnd is restored before leaving.
                        If icoform Is Nothing Then
                            MessageBox.Show("新規アイコン作成で以下のエラーが発生しました。" & vbCrLf & ex.Message, "アプリケーションエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Else
                            MessageBox.Show("新規アイコン追加で以下のエラーが発生しました。" & vbCrLf & ex.Message, "アプリケーションエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End If
                        boEnd = True
                        '開かれていたアイコンを閉じる
                        If icoform Is Nothing Then
                            ' For a new document the tool windows are hidden and the half-built
                            ' child form is disposed, so no empty window remains.
                            frmSuperSyringeForm.Hide()
                            frmCurrentColorForm.Hide()
                            frmColorPaletteForm.Hide()
                            Call .Dispose()
                        End If
                        Exit Sub
                    End Try

                    'メニューの操作
                    If icoform Is Nothing Then
                        ' Save commands become available once a document exists; adding a format
                        ' to an existing one leaves them unchanged.
                        Me.ToolStripMenuItem_Save.Enabled = True
                        Me.ToolStripMenuItem_SaveAs.Enabled = True
                        Me.ToolStripMenuItem_SavePalette.Enabled = True
                        Me.ToolStripMenuItem_SavetoHtml.Enabled = True
                        Me.ToolStripButton_Save.Enabled = True
                        Me.ToolStripButton_SavetoHtml.Enabled = True

                        Me.Show()
                        '▼ペイントツール// 通常描画
                        Me.CmdPaintTool = Module1.BaseEnum.PaintTool.PaintTool
                        'マウス無効
                        .boMouseEnabled = False
                        ' Mouse input is held off and a wait cursor is shown while the panel
                        ' repaints. DoEvents then drains pending messages before input is enabled
                        ' again.
                        .Cursor = Cursors.WaitCursor
                        .Show()
                        icoTmp.MyPanel1.Invalidate()
                        icoTmp.MyPanel1.Update()
                        System.Windows.Forms.Application.DoEvents()

                        Me.CmdPaintTool = Module1.BaseEnum.PaintTool.PaintTool
                        .Cursor = Cursors.Default
                        'マウス有効
                        .boMouseEnabled = True
                    Else

                        '▼ペイントツール// 通常描画
                        Me.CmdPaintTool = Module1.BaseEnum.PaintTool.PaintTool
                        'マウス無効
                        .boMouseEnabled = False
                        ' This is the same repaint sequence as above, but for an existing
                        ' document, so the form is not shown again and the menus are not changed.
                        .Cursor = Cursors.WaitCursor

                        icoTmp.MyPanel1.Invalidate()
                        icoTmp.MyPanel1.Update()
                        System.Windows.Forms.Application.DoEvents()

                        Me.CmdPaintTool = Module1.BaseEnum.PaintTool.PaintTool
                        .Cursor = Cursors.Default
                        'マウス有効
                        .boMouseEnabled = True
                    End If

                End With
            End If

            ' This point is reached both after success and after Cancel, and both restore the
            ' cursor and set boEnd.
            Me.Cursor = Cursors.Default
            boEnd = True

        Catch ex As Exception

            ' Errors raised outside the inner Try, such as in the dialog, the form creation or the
            ' duplicate check, land here, and no form is disposed on this path.
            Me.Cursor = Cursors.Default
            boEnd = True
            If icoform Is Nothing Then
                MessageBox.Show("新規アイコン作成で以下のエラーが発生しました。" & vbCrLf & ex.Message, "アプリケーションエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                MessageBox.Show("新規アイコン追加で以下のエラーが発生しました。" & vbCrLf & ex.Message, "アプリケーションエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

        End Try

    End Sub

    ''' <summary>
    ''' アイコンデータの削除
    ''' </summary>
    ''' <param name="boRefresh">Trueの場合表示を更新する</param>
    ''' <remarks>作成日時:2006/07/17-13:04</remarks>
    Friend Sub IconDelete(Optional ByRef icoform As IconForm = Nothing, Optional ByVal boRefresh As Boolean = True)

        Dim colSelIcon_Base As Collection
        Dim dBoxResult As DialogResult

        ' Deletes the format shown in icoform after a Yes/No confirmation: the entry is removed by
        ' its key, the resource count drops by one, and the data panel is rebuilt. Any error shows
        ' a message instead.
        Try

            colSelIcon_Base = icoform.Icons
            'アイコンの削除==================================
            '    -----  [アイコンの削除]ダイアログボックスの表示------------ 
            dBoxResult = MessageBox.Show("このアイコンを削除しますか？" & vbCrLf & """" & icoform.strCurrentIcon & """", "アイコンの削除", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If dBoxResult = DialogResult.Yes Then '選択されたアイコンの削除
                ' Deletes the format currently shown, by its key. Removing the selected combo item
                ' raises SelectedIndexChanged; Loaded False keeps it from switching images midway.
                icoform.Loaded = False
                icoform.IconDelete(icoform.strCurrentIcon)
                icoform.Loaded = True
                ' This keeps FHResourceCount equal to the number of stored formats, mirroring the
                ' increment in IconNew.
                icoform.FHResourceCount -= 1
                Call IconDataClear() 'クリアされた内容を表示
                ' With boRefresh the format list selects its first entry, and callers pass False
                ' to leave the selection alone. IconDataSetIcons then refills the panel from the
                ' remaining collection.
                If boRefresh Then
                    '先頭のフォーマットを選択
                    icoform.cmbFormat.SelectedIndex = 0
                End If
                Call IconDataSetIcons(icoform.Icons, icoform.IconFormatText, True)
            End If
            colSelIcon_Base = Nothing
        Catch ex As Exception
            MessageBox.Show("アイコンの削除で以下のエラーが発生しました。" & vbCrLf & ex.Message, "アプリケーションエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
