' Reads a Windows icon file into an IconForm, either opening it as a new MDI child or adding its
' images to a form that is already open. The 6-byte header and the 16-byte directory entries are
' read first. Each entry is then decoded into a MyIcon keyed by a size-and-depth text, either from
' embedded PNG data or from a bitmap with its palette, pixel rows and 1-bit mask. Entries whose
' text is already present are skipped and reported afterwards, and FHResourceCount is lowered for
' each entry that is skipped. After loading, the shared palette, current-color, syringe and
' preview windows are set up and shown and the save commands are enabled; on error paths a newly
' created form is closed and the exception text is shown.
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Loads strFname into an icon form. With icnform omitted, a new IconForm is created and
    ''' becomes an MDI child of this form. With icnform given, the file's images are added to that
    ''' form's existing Icons and its current selection is kept. Nothing is returned: the results
    ''' land in the form's Icons, FHResourceCount and format list, and in the shared tool windows.
    ''' </summary>
    Private Sub IconOpen(ByVal strFname As String, Optional ByRef icnform As IconForm = Nothing)
        Dim frmNewIcon As IconForm = Nothing
        ' i, j, k and l are reused as loop counters throughout. Between loops, i also holds pixel
        ' counts, byte counts and a suffix index, so its value at any point depends only on the
        ' most recent assignment.
        Dim i As Integer
        Dim k As Integer
        Dim nPrevCount As Integer
        ' Collects the format texts of entries dropped because an icon of that format already
        ' exists, so they can be reported together after the loop. Because it is a SortedList
        ' keyed by the text, they come out in key order.
        Dim keyicon As New System.Collections.SortedList
        ' Scratch bytes for unpacking bits and nibbles and for skipping padding. Because they are
        ' Byte, a left shift on them drops every bit pushed above the eighth, which the unpacking
        ' below relies on.
        Dim b1 As Byte
        Dim b2 As Byte
        Dim b3 As Byte
        Dim b4 As Byte
        Dim b5 As Byte
        Dim nDummy As Integer
        Dim fs As System.IO.FileStream
        Dim j As Integer
        Dim l As Integer
        Dim nIndex As Integer
        Dim PaletteColors As Long
        ' The format text to select once loading ends. It is the first entry's text for a new
        ' form, or the form's current icon when merging, so a merge does not move the selection.
        Dim strLastIcon As String = ""

        Try
            ' boEnd is cleared here and set back to True on each way out of this method: the
            ' short-file return, each Catch, and the normal end.
            boEnd = False
            Me.Cursor = Cursors.WaitCursor

            ' When merging, frmNewIcon is the caller's own form, so every change made through the
            ' With block below lands on that form.
            frmNewIcon = icnform
            If frmNewIcon Is Nothing Then
                frmNewIcon = New IconForm
            End If

            With frmNewIcon

                If icnform Is Nothing Then
                    '新規オープン時の設定
                    'このタイミングでないとウィンドウタイトルを表示できない
                    .MdiParent = Me
                    .Text = strFname
                    ' Both the caption and Tag hold the full path of the opened file.
                    .Tag = strFname
                Else
                    '再読込みの場合の設定
                    strLastIcon = frmNewIcon.strCurrentIcon
                End If

                '読込み
                fs = New System.IO.FileStream(strFname, IO.FileMode.Open, IO.FileAccess.Read)
                Try
                    Dim br As New System.IO.BinaryReader(fs)
                    Try
                        ' 62 bytes is the smallest file that can hold one bitmap image: a 6-byte
                        ' file header, one 16-byte directory entry and a 40-byte bitmap header (6
                        ' + 16 + 40). A shorter file goes to the Else branch, which closes a new
                        ' form without a message and leaves a merge target as it is.
                        If fs.Length >= 62 Then
                            ' The count of entries in this file alone. It sizes the directory
                            ' array and bounds the entry loop, whether or not the form already
                            ' holds icons.
                            Dim IconCount As Integer = 0
                            If icnform Is Nothing Then
                                ' The header is three little-endian 16-bit words: reserved,
                                ' resource type and image count. Only the count is used further
                                ' down.
                                .FHReserved = br.ReadInt16()
                                .FHResourceType = br.ReadInt16()
                                .FHResourceCount = br.ReadInt16()
                                IconCount = .FHResourceCount
                            Else
                                '読込み済みのアイコン数を取得
                                nPrevCount = .FHResourceCount
                                ' When merging, the reserved and type words are skipped. Only the
                                ' new count is added to FHResourceCount. nPrevCount keeps the old
                                ' total; entries that are not loaded are taken off again below.
                                For i = 0 To 1
                                    ' These values are read only to move the stream past the
                                    ' reserved and type words.
                                    nDummy = br.ReadInt16()
                                Next
                                IconCount = br.ReadInt16()
                                .FHResourceCount += IconCount
                            End If

                            ' One MyIcon per directory entry, filled from the directory now and
                            ' from the image data in the loop below. A count of 0 gives an empty
                            ' array, so both loops are skipped.
                            Dim MyIcohead(0 To IconCount - 1) As MyIcon
                            For i = 0 To IconCount - 1
                                MyIcohead(i) = New MyIcon
                                With MyIcohead(i)
                                    ' Each directory entry is 16 bytes. IHBitCount sits in the
                                    ' entry's bit-count word, and the code below treats it as the
                                    ' image's bit depth. A width or height byte of 0 is how the
                                    ' format writes 256.
                                    .IHWidth = br.ReadByte()
                                    .IHHeight = br.ReadByte()
                                    .IHColorCnt = br.ReadByte()
                                    .IHReserved1 = br.ReadByte()
                                    .IHPlanes = br.ReadInt16()
                                    .IHBitCount = br.ReadInt16()
                                    ' Size and offset locate the image bytes from the start of the
                                    ' file. They are checked against the file length before any
                                    ' image data is read.
                                    .IHIcoDIBSize = br.ReadInt32()
                                    .IHIcoDIBOffset = br.ReadInt32()
                                End With
                            Next

                            If icnform Is Nothing Then
                                ' A merge keeps the form's existing collection, so new entries are
                                ' appended to it and are checked against it for duplicates.
                                .Icons = New Collection
                            End If

                            ' Each pass does one of three things. It decodes an entry and adds it
                            ' to Icons, or it drops the entry with Continue For (a failed PNG or a
                            ' duplicate format), or it ends the loop with Exit For (data past the
                            ' end of the file).
                            For nIndex = 0 To IconCount - 1
                                Dim IconDIB As MyIcon = MyIcohead(nIndex)
                                ' Example: an entry at offset 1000 with size 2000 is read only
                                ' when the file is at least 3000 bytes long.
                                If IconDIB.IHIcoDIBSize + IconDIB.IHIcoDIBOffset <= fs.Length Then
                                    Dim buf(0 To 7) As Byte

                                    ' These eight bytes come from the stream's current position,
                                    ' not from IHIcoDIBOffset. For the first entry that is just
                                    ' past the directory; later it is wherever the previous
                                    ' entry's reads ended. The PNG branch then seeks to the
                                    ' offset, and the bitmap branch steps back eight bytes.
                                    For i = 0 To 7
                                        buf(i) = br.ReadByte()
                                    Next
                                    ' These eight values are the standard PNG file signature.
                                    If buf(0) = &H89 AndAlso buf(1) = &H50 AndAlso buf(2) = &H4E AndAlso _
                                       buf(3) = &H47 AndAlso buf(4) = &HD AndAlso buf(5) = &HA AndAlso _
                                       buf(6) = &H1A AndAlso buf(7) = &HA Then
                                        'PNG形式
                                        Try
                                            ' The whole PNG stream, IHIcoDIBSize bytes from the
                                            ' entry's offset, is copied into memory and decoded by
                                            ' GDI+. The icon is flagged as PNG-compressed.
                                            fs.Seek(IconDIB.IHIcoDIBOffset, IO.SeekOrigin.Begin)
                                            IconDIB.PngCompressed = True
                                            Dim pngdata(0 To (IconDIB.IHIcoDIBSize - 1)) As Byte
                                            br.Read(pngdata, 0, IconDIB.IHIcoDIBSize)
                                            Dim ms As New System.IO.MemoryStream(pngdata)
                                            ms.Flush()
                                            ' The second argument asks GDI+ to apply color
                                            ' management while decoding.
                                            Dim bmpDib As New Bitmap(ms, True)
                                            ' Holds distinct colors in first-seen order, keyed by
                                            ' their "R,G,B" text. Alpha is not part of the key, so
                                            ' pixels that differ only in alpha count as one color,
                                            ' and the alpha of the first one seen is kept.
                                            Dim keycolor As New Collection
                                            Dim rect As New Rectangle(0, 0, bmpDib.Width, bmpDib.Height)


                                            'PNGで256色以下なら256色アイコンと同じものにする
                                            If IconDIB.IHBitCount = 1 OrElse IconDIB.IHBitCount = 4 OrElse IconDIB.IHBitCount = 8 Then
                                                ' Locking as 32bppArgb makes every pixel four bytes
                                                ' in blue, green, red, alpha order, whatever the
                                                ' PNG's own format. The byte offsets 0 to 3 read
                                                ' below rely on this.
                                                Dim binfo As Imaging.BitmapData = bmpDib.LockBits( _
                                                    rect, _
                                                    Imaging.ImageLockMode.ReadOnly, Imaging.PixelFormat.Format32bppArgb)
                                                'アイコンの全ピクセルデータの取得
                                                Dim bitmapSize As Integer = binfo.Height * binfo.Stride
                                                Dim imageData(0 To (bitmapSize - 1)) As Byte
                                                ' bitmapSize is height times stride, so it covers
                                                ' every row including any stride padding. The copy
                                                ' brings the locked pixels into a managed array that
                                                ' can be read by index.
                                                System.Runtime.InteropServices.Marshal.Copy(binfo.Scan0, imageData, 0, bitmapSize)

                                                ' Fix(Stride / Width) is 4 for this format. A
                                                ' 16-pixel-wide image has a 64-byte stride, so l
                                                ' advances one whole pixel per step.
                                                For l = 0 To bitmapSize - 1 Step Fix(binfo.Stride / binfo.Width)
                                                    Dim Blue As Integer = imageData(l + 0)
                                                    Dim Green As Integer = imageData(l + 1)
                                                    Dim Red As Integer = imageData(l + 2)
                                                    Dim Alpha As Integer = imageData(l + 3)
                                                    Dim col As Color = Color.FromArgb(Alpha, Red, Green, Blue)

                                                    '透明の色も抽出する
                                                    Dim key As String = Red & "," & Green & "," & Blue


                                                    ' Only the first pixel with each RGB key is stored,
                                                    ' so keycolor.Count ends up as the number of
                                                    ' distinct RGB colors.
                                                    If keycolor.Contains(key) = False Then
                                                        keycolor.Add(col, key)
                                                    End If
                                                Next

                                                ' The bitmap is unlocked before the GetPixel calls
                                                ' below, which cannot run on a locked bitmap.
                                                bmpDib.UnlockBits(binfo)

                                                ' Example: an entry declared 8-bit whose PNG holds
                                                ' 300 distinct RGB colors cannot fit a 256-entry
                                                ' palette, so it is handled as 24-bit. A count of
                                                ' 256 or fewer keeps the declared depth, even when
                                                ' it exceeds a 1- or 4-bit palette.
                                                If keycolor.Count > 256 Then
                                                    IconDIB.IHBitCount = 24
                                                End If
                                            End If

                                            ' These fields are filled as a bitmap entry's would
                                            ' be, so the depth and size checks after the branch
                                            ' read the same fields for both kinds of entry.
                                            ' BIHeight is doubled because an icon bitmap header's
                                            ' height spans the color rows plus the mask rows.
                                            IconDIB.BISize = 40
                                            IconDIB.BIWidth = bmpDib.Width
                                            IconDIB.BIHeight = bmpDib.Height * 2
                                            IconDIB.BIPlanes = 1
                                            IconDIB.BIBitCnts = IconDIB.IHBitCount

                                            ' hei halves BIHeight back to the image height, and i
                                            ' becomes the pixel count. Example: a 32×32 PNG gives
                                            ' BIHeight 64, hei 32 and i 1024.
                                            Dim hei As Integer = IconDIB.BIHeight / 2
                                            Dim wid As Integer = IconDIB.BIWidth
                                            i = hei * wid

                                            If IconDIB.IHBitCount = 1 OrElse IconDIB.IHBitCount = 4 OrElse IconDIB.IHBitCount = 8 Then
                                                '----------------------------------------------------
                                                'Indexed Color
                                                '----------------------------------------------------
                                                IconDIB.setIconColorSize(i, False)
                                                'カラーパレット作成
                                                IconDIB.setPaletteSize((2 ^ IconDIB.IHBitCount) - 1)
                                                IconDIB.setMaskDataSize(i)
                                                Dim c As Color
                                                ' The code passes the highest index, 2^bits − 1, to
                                                ' setPaletteSize and adds 1 back here. Palette slot
                                                ' i − 1 takes the i-th distinct color, since
                                                ' keycolor is 1-based. Example: a 4-bit entry with
                                                ' 20 distinct colors fills 16 slots with its first
                                                ' 16 colors.
                                                For i = 1 To Math.Min(keycolor.Count, CInt(IconDIB.getPaletteSize()) + 1)
                                                    c = keycolor(i)

                                                    IconDIB.setPaletteBlue(i - 1, c.B)
                                                    IconDIB.setPaletteGreen(i - 1, c.G)
                                                    IconDIB.setPaletteRed(i - 1, c.R)
                                                    ' Each color's alpha is kept in the reserved byte of
                                                    ' its palette entry.
                                                    IconDIB.setPaletteReserved(i - 1, c.A)
                                                Next

                                                'アイコンデータ設定
                                                For j = 0 To hei - 1
                                                    ' Pixels are read top-down from the PNG but stored
                                                    ' bottom-up, as bitmap rows are: addr puts row j at
                                                    ' row hei − j − 1. With hei 32 and width 32, pixel
                                                    ' (5, 0) lands at 31 × 32 + 5 = 997.
                                                    For k = 0 To wid - 1
                                                        'Currentの色
                                                        Dim col As Color = bmpDib.GetPixel(k, j)
                                                        'アイコン色の座標計算
                                                        Dim addr As Integer = (hei - j - 1) * wid + k
                                                        Dim palno As Integer = 0
                                                        'パレット指定
                                                        For l = 0 To Math.Min(keycolor.Count - 1, CInt(IconDIB.getPaletteSize()))
                                                            If IconDIB.getPalette(l).Blue = col.B AndAlso _
                                                               IconDIB.getPalette(l).Green = col.G AndAlso _
                                                               IconDIB.getPalette(l).Red = col.R Then
                                                                palno = l
                                                                Exit For
                                                            End If
                                                        Next
                                                        'アイコン色設定
                                                        IconDIB.setIconColor(addr, CByte(palno))
                                                        ' Mask bit 1 marks a transparent pixel. Only fully
                                                        ' transparent pixels (alpha 0) get it; partly
                                                        ' transparent ones count as opaque in the mask.
                                                        If col.A = 0 Then
                                                            IconDIB.setMaskData(addr, 1)
                                                        Else
                                                            IconDIB.setMaskData(addr, 0)
                                                        End If
                                                    Next
                                                Next
                                            ElseIf IconDIB.IHBitCount = 24 Then
                                                '----------------------------------------------------
                                                'TRUECOLOR
                                                '----------------------------------------------------
                                                IconDIB.BIBitCnts = 24

                                                ' True marks the color buffer as holding full colors
                                                ' rather than palette indices, as the bitmap branch
                                                ' also does for its TrueColor case.
                                                IconDIB.setIconColorSize(i, True)
                                                IconDIB.setMaskDataSize(i)
                                                'アイコンデータ設定
                                                For j = 0 To hei - 1
                                                    ' Uses the same bottom-up flip as the indexed path.
                                                    ' The color is stored with its alpha, and the mask
                                                    ' is still derived from alpha 0.
                                                    For k = 0 To wid - 1
                                                        'Currentの色
                                                        Dim col As Color = bmpDib.GetPixel(k, j)
                                                        'アイコン色の座標計算
                                                        Dim addr As Integer = (hei - j - 1) * wid + k

                                                        IconDIB.setIconColor(addr, col)
                                                        If col.A = 0 Then
                                                            IconDIB.setMaskData(addr, 1)
                                                        Else
                                                            IconDIB.setMaskData(addr, 0)
                                                        End If
                                                    Next
                                                Next
                                            Else
                                                ' Every depth not handled above, 32 included, is
                                                ' stored as 32-bit with its alpha kept.
                                                IconDIB.BIBitCnts = 32

                                                IconDIB.setIconColorSize(i, True)
                                                IconDIB.setMaskDataSize(i)
                                                'アイコンデータ設定
                                                For j = 0 To hei - 1
                                                    For k = 0 To wid - 1
                                                        'Currentの色
                                                        Dim col As Color = bmpDib.GetPixel(k, j)
                                                        'アイコン色の座標計算
                                                        Dim addr As Integer = (hei - j - 1) * wid + k

                                                        IconDIB.setIconColor(addr, col)
                                                        If col.A = 0 Then
                                                            IconDIB.setMaskData(addr, 1)
                                                        Else
                                                            IconDIB.setMaskData(addr, 0)
                                                        End If
                                                    Next
                                                Next
                                            End If
                                            ' The memory stream and decoded bitmap are released
                                            ' here only on success; a decoding failure jumps to
                                            ' the Catch below instead.
                                            ms.Close()
                                            bmpDib.Dispose()
                                        Catch ex As Exception
                                            ' If the PNG fails to decode, the count drops by this
                                            ' entry and the loop moves on to the next entry. This
                                            ' entry never reaches Icons.
                                            .FHResourceCount -= 1
                                            Continue For
                                        End Try
                                    Else
                                        ' Steps back over the signature bytes, so the stream
                                        ' stands where the check started.
                                        fs.Seek(-8, IO.SeekOrigin.Current)
                                        ' FHResourceCount is the form's running total. For a fresh
                                        ' file with one entry, the header is therefore read from
                                        ' just after the directory, not from IHIcoDIBOffset. A
                                        ' merge into a form that already holds icons seeks as
                                        ' usual.
                                        If .FHResourceCount <> 1 Then
                                            fs.Position = IconDIB.IHIcoDIBOffset
                                        End If

                                        '===ビットマップIcon Entries===
                                        IconDIB.BISize = br.ReadInt32()
                                        IconDIB.BIWidth = br.ReadInt32()
                                        IconDIB.BIHeight = br.ReadInt32()
                                        ' Width and height from the info header are kept only
                                        ' where the directory gives 0, which the format uses for
                                        ' 256. Example: a 48×48 directory entry gives BIWidth 48
                                        ' and BIHeight 96, since BIHeight covers the color rows
                                        ' plus the mask rows.
                                        If IconDIB.IHWidth <> 0 Then
                                            IconDIB.BIWidth = IconDIB.IHWidth
                                        End If
                                        If IconDIB.IHHeight <> 0 Then
                                            IconDIB.BIHeight = IconDIB.IHHeight * 2
                                        End If

                                        IconDIB.BIPlanes = br.ReadInt16()
                                        IconDIB.BIBitCnts = br.ReadInt16()
                                        ' A nonzero directory bit count likewise replaces the
                                        ' header's.
                                        If IconDIB.IHBitCount <> 0 Then
                                            IconDIB.BIBitCnts = IconDIB.IHBitCount
                                        End If

                                        ' These remaining fields are stored as read; none of them
                                        ' is read again in this method.
                                        IconDIB.BICompression = br.ReadInt32()
                                        IconDIB.BISizeImage = br.ReadInt32()
                                        IconDIB.BIXPelsPerMeter = br.ReadInt32()
                                        IconDIB.BIYPelsPerMeter = br.ReadInt32()
                                        IconDIB.BIColorUsed = br.ReadInt32()
                                        IconDIB.BIColorImportant = br.ReadInt32()

                                        If IconDIB.BIBitCnts <> 0 Then
                                            ' PaletteColors becomes the number of palette colors: 1 bit
                                            ' gives 2, 4 bits give 16, 8 bits give 256. 24 and 32
                                            ' give values no palette Case matches, so they go to
                                            ' the TrueColor branch.
                                            PaletteColors = 2 ^ IconDIB.BIBitCnts
                                        Else
                                            ' Reached only when both the header and directory bit
                                            ' counts are 0, because a nonzero directory value has
                                            ' already replaced BIBitCnts. 2^0 gives 1, which no
                                            ' palette Case matches.
                                            PaletteColors = 2 ^ IconDIB.IHBitCount
                                        End If

                                        If .FHResourceCount <> 1 Then
                                            ' Jumps past the info header using its own size field,
                                            ' so a header longer than 40 bytes is skipped and the
                                            ' color table is read from its true start.
                                            fs.Position = IconDIB.IHIcoDIBOffset + IconDIB.BISize
                                        End If

                                        '===カラーテーブルの読込み===============
                                        Select Case PaletteColors
                                            ' Each palette entry is 4 bytes: blue, green, red,
                                            ' reserved. setPaletteSize gets the highest index, not
                                            ' the count: 1 for 2 colors, 15 for 16 and 255 for
                                            ' 256.
                                            Case 2
                                                IconDIB.setPaletteSize(2 ^ 0)
                                                For i = 0 To (2 ^ 1) - 1
                                                    IconDIB.setPaletteBlue(i, br.ReadByte())
                                                    IconDIB.setPaletteGreen(i, br.ReadByte())
                                                    IconDIB.setPaletteRed(i, br.ReadByte())
                                                    IconDIB.setPaletteReserved(i, br.ReadByte())
                                                Next
                                            Case 16
                                                IconDIB.setPaletteSize((2 ^ 4) - 1)
                                                For i = 0 To (2 ^ 4) - 1
                                                    IconDIB.setPaletteBlue(i, br.ReadByte())
                                                    IconDIB.setPaletteGreen(i, br.ReadByte())
                                                    IconDIB.setPaletteRed(i, br.ReadByte())
                                                    IconDIB.setPaletteReserved(i, br.ReadByte())
                                                Next
                                            Case 256
                                                IconDIB.setPaletteSize((2 ^ 8) - 1)
                                                For i = 0 To (2 ^ 8) - 1
                                                    IconDIB.setPaletteBlue(i, br.ReadByte())
                                                    IconDIB.setPaletteGreen(i, br.ReadByte())
                                                    IconDIB.setPaletteRed(i, br.ReadByte())
                                                    IconDIB.setPaletteReserved(i, br.ReadByte())
                                                Next
                                        End Select

                                        '===アイコンデータの読込み===============
                                        Select Case PaletteColors
                                            Case 2
                                                ' i is the pixel count: BIHeight 64 and width 32
                                                ' give 1024 one-bit indices.
                                                i = (IconDIB.BIHeight / 2) * IconDIB.BIWidth
                                                IconDIB.setIconColorSize(i, False)
                                                ' When the width is a multiple of 32, each row is a
                                                ' whole number of 4-byte words. There is then no
                                                ' padding, and all i / 8 bytes are read as one run.
                                                Select Case IconDIB.BIWidth Mod 32
                                                    Case 0
                                                        For j = 0 To ((i / 8) - 1)
                                                            b1 = 0
                                                            b1 = br.ReadByte
                                                            For k = 0 To 7
                                                                b2 = 0 : b3 = 0
                                                                ' Shifting a Byte drops the bits pushed past the
                                                                ' top, so (b1 << k) >> 7 is bit 7 − k, leftmost
                                                                ' pixel first. Example: b1 = &HA0 yields 1, 0, 1, 0,
                                                                ' 0, 0, 0, 0.
                                                                b2 = b1 << k
                                                                b3 = b2 >> 7
                                                                IconDIB.setIconColor(j * 8 + k, b3)
                                                            Next
                                                        Next
                                                    Case Else
                                                        Dim nWidth As Integer
                                                        Dim nWidthMod As Integer
                                                        Dim nPadding As Integer
                                                        Dim nLastColor As Integer

                                                        ' nWidth is the number of bytes per row, ceil(width
                                                        ' / 8), and nPadding rounds each row up to a
                                                        ' multiple of 4. Example: width 20 gives 3 bytes and
                                                        ' 1 padding byte, and the last byte carries 20 mod 8
                                                        ' = 4 pixels.
                                                        nWidth = IconDIB.BIWidth \ 8
                                                        If IconDIB.BIWidth Mod 8 <> 0 Then nWidth += 1
                                                        If (nWidth Mod 4) <> 0 Then
                                                            nPadding = 4 - (nWidth Mod 4)
                                                        Else
                                                            nPadding = 0
                                                        End If

                                                        nWidthMod = IconDIB.BIWidth Mod 8

                                                        For j = 0 To ((IconDIB.BIHeight / 2) - 1)
                                                            For k = 0 To (nWidth - 1)
                                                                b1 = 0
                                                                b1 = br.ReadByte

                                                                ' Only a row's last byte can be partly used; every
                                                                ' other byte holds 8 pixels. With nWidthMod 0 the
                                                                ' last byte is full as well.
                                                                If (k < (nWidth - 1)) OrElse (nWidthMod = 0) Then
                                                                    nLastColor = 7
                                                                Else
                                                                    nLastColor = nWidthMod - 1
                                                                End If
                                                                For l = 0 To nLastColor
                                                                    b2 = 0 : b3 = 0
                                                                    b2 = b1 << l
                                                                    b3 = b2 >> 7
                                                                    ' Each row goes to j × width in file order, bottom
                                                                    ' row first. This is the same bottom-up layout the
                                                                    ' PNG branch builds by flipping.
                                                                    IconDIB.setIconColor((j * IconDIB.BIWidth) + (k * 8) + l, b3)
                                                                Next
                                                            Next
                                                            ' The row padding bytes are read and discarded.
                                                            For k = 0 To (nPadding - 1)
                                                                b5 = br.ReadByte()
                                                            Next
                                                        Next
                                                End Select
                                            Case 16
                                                ' Each byte holds two pixels, so i counts bytes and
                                                ' the color buffer is sized to i × 2 pixels. For
                                                ' 32×32, i is 512.
                                                i = ((IconDIB.BIHeight / 2) * IconDIB.BIWidth) / 2
                                                IconDIB.setIconColorSize(i * 2, False)
                                                ' A width that is a multiple of 16 makes every row a
                                                ' multiple of 8 bytes. The rows then carry no
                                                ' padding, and the data is read as one run.
                                                Select Case IconDIB.BIWidth Mod 16
                                                    Case 0
                                                        For j = 0 To (i - 1)
                                                            b1 = 0 : b2 = 0 : b3 = 0
                                                            b1 = br.ReadByte
                                                            b3 = b1 << 4
                                                            b3 = b3 >> 4
                                                            ' The high nibble is the left pixel of each pair and
                                                            ' the low nibble the right one. Example: &H3C gives
                                                            ' 3, then 12.
                                                            b2 = b1 >> 4
                                                            IconDIB.setIconColor(j * 2, b2)
                                                            IconDIB.setIconColor(j * 2 + 1, b3)
                                                        Next
                                                    Case Else
                                                        Dim nWidth As Integer
                                                        Dim nWidthMod As Integer
                                                        Dim nPadding As Integer

                                                        ' Bytes per row are ceil(width / 2), padded to a
                                                        ' multiple of 4. Width 10 gives 5 bytes and 3
                                                        ' padding bytes. Width 5 gives 3 bytes and 1 padding
                                                        ' byte, and its last byte holds one pixel in the
                                                        ' high nibble.
                                                        nWidth = IconDIB.BIWidth \ 2
                                                        If (IconDIB.BIWidth Mod 2) <> 0 Then
                                                            nWidth += 1
                                                        End If
                                                        If (nWidth Mod 4) <> 0 Then
                                                            nPadding = 4 - (nWidth Mod 4)
                                                        Else
                                                            nPadding = 0
                                                        End If
                                                        nWidthMod = IconDIB.BIWidth Mod 2

                                                        For j = 0 To ((IconDIB.BIHeight / 2) - 1)
                                                            For k = 0 To (nWidth - 1)
                                                                b1 = 0 : b2 = 0 : b3 = 0
                                                                b1 = br.ReadByte()
                                                                b2 = b1 >> 4
                                                                IconDIB.setIconColor((j * IconDIB.BIWidth) + (k * 2), b2)

                                                                ' The low nibble is skipped only for the last byte
                                                                ' of an odd-width row.
                                                                If (k < (nWidth - 1)) OrElse (nWidthMod <> 1) Then
                                                                    b3 = b1 << 4
                                                                    b3 = b3 >> 4
                                                                    IconDIB.setIconColor((j * IconDIB.BIWidth) + (k * 2) + 1, b3)
                                                                End If
                                                            Next
                                                            For k = 0 To (nPadding - 1)
                                                                b5 = br.ReadByte()
                                                            Next
                                                        Next
                                                End Select
                                            Case 256
                                                i = (IconDIB.BIHeight / 2) * IconDIB.BIWidth
                                                IconDIB.setIconColorSize(i, False)
                                                ' Each pixel is one byte, so a width divisible by 4
                                                ' means rows have no padding.
                                                Select Case IconDIB.BIWidth Mod 4
                                                    Case 0
                                                        For j = 0 To (i - 1)
                                                            b1 = br.ReadByte
                                                            ' The bytes are palette indices, stored as they are,
                                                            ' bottom row first.
                                                            IconDIB.setIconColor(j, b1)
                                                        Next
                                                    Case Else
                                                        Dim nPadding As Integer
                                                        ' Each row is followed by 4 − (width mod 4) padding
                                                        ' bytes. Example: width 30 gives 2.
                                                        nPadding = (4 - (IconDIB.BIWidth Mod 4))
                                                        For k = 0 To ((IconDIB.BIHeight / 2) - 1)
                                                            For j = 0 To (IconDIB.BIWidth - 1)
                                                                b1 = br.ReadByte
                                                                IconDIB.setIconColor((k * IconDIB.BIWidth) + j, b1)
                                                            Next
                                                            For l = 0 To (nPadding - 1)
                                                                b5 = br.ReadByte()
                                                            Next
                                                        Next
                                                End Select
                                            Case Else
                                                '--------------------------------------
                                                'TrueColor
                                                '--------------------------------------
                                                i = (IconDIB.BIHeight / 2) * IconDIB.BIWidth
                                                ' Depths 24 and 32, and any value no palette Case
                                                ' matches, come here. Only 24 and 32 have a reader,
                                                ' so for other depths no pixel bytes are read.
                                                IconDIB.setIconColorSize(i, True)
                                                Select Case IconDIB.BIBitCnts
                                                    Case 24
                                                        Dim nWidth As Integer
                                                        Dim nPadding As Integer
                                                        Dim tColBlue As Byte
                                                        Dim tColGreen As Byte
                                                        Dim tColRed As Byte
                                                        Dim tColRes As Byte
                                                        ' Rows hold 3 bytes per pixel and are padded to a
                                                        ' multiple of 4. Example: width 30 gives 90 bytes
                                                        ' plus 2 padding bytes.
                                                        nWidth = 3 * IconDIB.BIWidth
                                                        If (nWidth Mod 4) <> 0 Then
                                                            nPadding = 4 - (nWidth Mod 4)
                                                        Else
                                                            nPadding = 0
                                                        End If
                                                        For k = 0 To ((IconDIB.BIHeight / 2) - 1)
                                                            For j = 0 To IconDIB.BIWidth - 1
                                                                tColBlue = br.ReadByte()
                                                                tColGreen = br.ReadByte()
                                                                tColRed = br.ReadByte()
                                                                ' 24-bit pixels carry no alpha, so every pixel is
                                                                ' made fully opaque.
                                                                tColRes = 255
                                                                IconDIB.setIconColor((k * IconDIB.BIWidth) + j, Drawing.Color.FromArgb(tColRes, tColRed, tColGreen, tColBlue))
                                                            Next
                                                            For l = 0 To (nPadding - 1)
                                                                ' The padding bytes are read into tColRes only to
                                                                ' skip them.
                                                                tColRes = br.ReadByte()
                                                            Next
                                                        Next
                                                    Case 32
                                                        Dim tColBlue As Byte
                                                        Dim tColGreen As Byte
                                                        Dim tColRed As Byte
                                                        Dim tColRes As Byte
                                                        ' 32-bit pixels are 4 bytes in blue, green, red,
                                                        ' alpha order. Four-byte pixels never need row
                                                        ' padding, so all i pixels are read as one run.
                                                        For k = 0 To (i - 1)
                                                            tColBlue = br.ReadByte()
                                                            tColGreen = br.ReadByte()
                                                            tColRed = br.ReadByte()
                                                            tColRes = br.ReadByte()
                                                            IconDIB.setIconColor(k, Drawing.Color.FromArgb(tColRes, tColRed, tColGreen, tColBlue))
                                                        Next
                                                End Select
                                        End Select

                                        '===マスク部分の読込み===================
                                        '-> 2色、16色モードのマスクデータのサイズを計算する。
                                        IconDIB.setMaskDataSize((IconDIB.BIHeight / 2) * IconDIB.BIWidth)

                                        ' For a width that is a multiple of 32, mask rows have no
                                        ' padding, so the mask is read as one packed run of pixel
                                        ' count / 8 bytes. For 32×32 that is 128 bytes.
                                        Select Case IconDIB.BIWidth Mod 32
                                            Case 0
                                                '------------8色/2色アイコン
                                                k = ((IconDIB.BIHeight / 2) * IconDIB.BIWidth) / 8
                                                ' Mask bits are unpacked leftmost first, as in the
                                                ' monochrome color data. A 1 marks a transparent
                                                ' pixel, the same meaning the PNG branch gives it
                                                ' where alpha is 0.
                                                For l = 0 To (k - 1)
                                                    b5 = br.ReadByte
                                                    For i = 0 To 7
                                                        b4 = b5 << i
                                                        IconDIB.setMaskData((l * 8) + i, b4 >> 7)
                                                    Next
                                                Next
                                            Case Else
                                                Dim nWidth As Integer
                                                Dim nWidthMod As Integer
                                                Dim nPadding As Integer

                                                ' Mask rows hold 1 bit per pixel: ceil(width / 8)
                                                ' bytes, padded to a multiple of 4. Width 48 gives 6
                                                ' bytes and 2 padding bytes. Width 20 gives 3 bytes
                                                ' and 1 padding byte, with 4 bits used in the last
                                                ' byte.
                                                nWidth = IconDIB.BIWidth \ 8
                                                If (IconDIB.BIWidth Mod 8) <> 0 Then
                                                    nWidth += 1
                                                End If
                                                nWidthMod = IconDIB.BIWidth Mod 8
                                                If (nWidth Mod 4) <> 0 Then
                                                    nPadding = 4 - (nWidth Mod 4)
                                                Else
                                                    nPadding = 0
                                                End If

                                                For i = 0 To ((IconDIB.BIHeight / 2) - 1)
                                                    For j = 0 To (nWidth - 1)
                                                        ' Full bytes give 8 mask bits. The last byte of a
                                                        ' row whose width is not a multiple of 8 gives only
                                                        ' nWidthMod bits.
                                                        If (j < (nWidth - 1)) OrElse (nWidthMod = 0) Then
                                                            b5 = br.ReadByte
                                                            For k = 0 To 7
                                                                b4 = b5 << k
                                                                IconDIB.setMaskData((i * IconDIB.BIWidth) + (j * 8) + k, b4 >> 7)
                                                            Next
                                                        Else
                                                            b5 = br.ReadByte
                                                            For k = 0 To (nWidthMod - 1)
                                                                b4 = b5 << k
                                                                IconDIB.setMaskData((i * IconDIB.BIWidth) + (j * 8) + k, b4 >> 7)
                                                            Next
                                                        End If
                                                    Next
                                                    For j = 0 To (nPadding - 1)
                                                        b5 = br.ReadByte()
                                                    Next
                                                Next
                                        End Select
                                    End If

                                    '===1-8色アイコンの情報を設定===========
                                    Select Case IconDIB.BIBitCnts
                                        ' i picks the suffix from strIconFormatText by depth: 1,
                                        ' 4, 8 and 24 bits map to 0 to 3, and anything else, 32
                                        ' included, maps to 4.
                                        Case 1
                                            i = 0
                                        Case 4
                                            i = 1
                                        Case 8
                                            i = 2
                                        Case 24
                                            i = 3
                                        Case Else
                                            i = 4
                                    End Select

                                    'アイコン形式
                                    IconDIB.IconFormatText = IconDIB.BIWidth & "×" & (IconDIB.BIHeight / 2) & strIconFormatText(i)

                                    '===アイコンの追加=======================
                                    If .Icons.Contains(IconDIB.IconFormatText) = False Then
                                        ' The text built above (width × half of BIHeight, plus the
                                        ' depth suffix) is the key for Icons and the form's format
                                        ' list. For the first entry of a newly opened file, the
                                        ' list is cleared and the text becomes the current icon,
                                        ' the last icon and strLastIcon, so it is selected when
                                        ' loading ends.
                                        If icnform Is Nothing And nIndex = 0 Then
                                            .IconFormatTextClear()
                                            .IconFormatTextAdd(IconDIB.IconFormatText)
                                            .strCurrentIcon = IconDIB.IconFormatText
                                            .strLastIcon = IconDIB.IconFormatText
                                            strLastIcon = IconDIB.IconFormatText
                                        Else
                                            .IconFormatTextAdd(IconDIB.IconFormatText)
                                        End If
                                    Else
                                        ' A format already in Icons is not loaded. This covers one
                                        ' added by an earlier entry of this file and, when
                                        ' merging, one the form already held. The count drops by
                                        ' one, and the text is kept for the message after the
                                        ' loop.
                                        .FHResourceCount -= 1
                                        keyicon.Add(IconDIB.IconFormatText, IconDIB.IconFormatText)
                                        Continue For
                                    End If

                                    ' The alpha flag follows the directory bit count, which the
                                    ' PNG branch may have raised to 24, not BIBitCnts.
                                    If IconDIB.IHBitCount = 32 Then
                                        IconDIB.SupportsAlpha = True
                                    Else
                                        IconDIB.SupportsAlpha = False
                                    End If
                                Else
                                    ' If an entry's data runs past the end of the file, loading
                                    ' stops. The count then drops by this entry and the ones after
                                    ' it.
                                    .FHResourceCount -= IconCount - nIndex
                                    Exit For
                                End If

                                ' Only decoded, non-duplicate entries reach this point. The icon
                                ' goes through IconToBitmap with its own bmpBuffer, which is
                                ' cloned for the form further down. It is then added to Icons
                                ' under its format text, and RedoUndoInit is called with that text
                                ' and its bit count.
                                .IconToBitmap(MyIcohead(nIndex), MyIcohead(nIndex).bmpBuffer)
                                If .Icons.Contains(MyIcohead(nIndex).IconFormatText) = False Then
                                    .Icons.Add(MyIcohead(nIndex), MyIcohead(nIndex).IconFormatText)
                                    .RedoUndoInit(MyIcohead(nIndex).IconFormatText, MyIcohead(nIndex).BIBitCnts)
                                End If
                            Next

                            ' All dropped formats are listed comma-separated in one warning, after
                            ' every entry has been processed.
                            If keyicon.Count > 0 Then
                                Dim msg As String = "同じ形式のものが既に存在するため、以下のアイコンは追加されませんでした。" & vbCrLf
                                For i = 0 To keyicon.Count - 1
                                    If i = 0 Then
                                        msg &= keyicon.GetByIndex(i)
                                    Else
                                        msg &= "," & keyicon.GetByIndex(i)
                                    End If
                                Next
                                MessageBox.Show(msg, "アイコンの追加", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            End If

                            If icnform Is Nothing Then
                                ' Only a newly opened form is passed the shared color palette,
                                ' current-color and syringe windows here.
                                .init(frmColorPaletteForm, _
                                                     frmCurrentColorForm, _
                                                     frmSuperSyringeForm, -1)

                                ' Mouse input on the new form stays off until the form has been
                                ' shown and painted at the end of the method.
                                .boMouseEnabled = False


                                ' The current-color window is initialized only when there is at
                                ' most one MDI child, so opening a further file does not call it
                                ' again.
                                If MdiChildren.GetLength(0) <= 1 Then
                                    frmCurrentColorForm.init(frmColorPaletteForm)
                                End If

                                '------------------
                                'アイコン形式の設定
                                '------------------
                                If .Icons(.strCurrentIcon).IHBitCount = 32 Then
                                    ' The form-level alpha flag copies the flag of the icon chosen
                                    ' as current above.
                                    .SupportsAlpha = True
                                Else
                                    .SupportsAlpha = False
                                End If

                                '-----------------
                                'フォームの表示
                                '-----------------
                                If .Icons(.strCurrentIcon).BIBitCnts = 32 OrElse _
                                   .Icons(.strCurrentIcon).BIBitCnts = 24 Then
                                    ' For 24- and 32-bit current icons, the palette window is set
                                    ' up without a palette; for indexed ones it receives that
                                    ' icon's own palette.
                                    frmColorPaletteForm.init(frmCurrentColorForm, False, Nothing)
                                Else
                                    frmColorPaletteForm.init(frmCurrentColorForm, True, .Icons(.strCurrentIcon).getPalette)
                                End If

                                frmSuperSyringeForm.init(frmCurrentColorForm)
                            End If

                            ' The format list is set to strLastIcon, and the form's bmpBuffer is
                            ' replaced by a clone of that icon's buffer. The old buffer is
                            ' disposed first, and the clone keeps the form's bitmap a separate
                            ' object from the one stored in Icons.
                            .IconFormatTextSelect(strLastIcon, True)
                            If .bmpBuffer Is Nothing = False Then .bmpBuffer.Dispose()
                            .bmpBuffer = CType(CType(.Icons.Item(strLastIcon), MyIcon).bmpBuffer.Clone, Bitmap)

                            ' IconDataClear is called before IconDataSetIcons, which receives the
                            ' form's full Icons collection with strLastIcon.
                            Call IconDataClear()
                            Call IconDataSetIcons(.Icons, strLastIcon, True)

                            '------------
                            'フォームの表示
                            '------------
                            If frmColorPaletteForm.boPalette = True Then
                                ' When the palette window shows a palette, the current icon's
                                ' current color starts as palette entry 0.
                                CType(.Icons(.strCurrentIcon), MyIcon).CurrentColor = frmColorPaletteForm.getPaletteColor(0)
                            End If

                            ' The tool windows are shown only after the data is in place.
                            ' Invalidate followed by Update makes the palette window repaint at
                            ' once, not on a later message.
                            frmSuperSyringeForm.Show()
                            frmCurrentColorForm.Show()
                            'ドッキングウィンドウのバグ回避策
                            frmColorPaletteForm.Show()
                            frmColorPaletteForm.Invalidate()
                            frmColorPaletteForm.Update()

                            ' When preview is checked in the menu, one shared PreviewForm is
                            ' reused, or recreated if it was disposed. It is handed to the icon
                            ' form and the current-color window, initialized with rcPreview, and
                            ' shown with the current icon's bitmap. DoEvents then lets it paint
                            ' before the method goes on.
                            If ToolStripMenuItem_Preview.Checked Then
                                If frmPreviewForm Is Nothing OrElse frmPreviewForm.IsDisposed Then
                                    frmPreviewForm = New PreviewForm
                                End If
                                .frmPreviewForm = frmPreviewForm
                                frmCurrentColorForm.frmPreviewForm = frmPreviewForm
                                frmPreviewForm.Init(rcPreview)
                                frmPreviewForm.SetNewImage(CType(.Icons(.strCurrentIcon), MyIcon).bmpBuffer)
                                frmPreviewForm.Show()
                                Application.DoEvents()
                            End If
                        Else
                            If icnform Is Nothing Then .Close()
                            boEnd = True
                            Me.Cursor = Cursors.Default
                            Return
                        End If
                    Catch ex As Exception
                        ' Any error while reading the image data lands here. The preview is
                        ' hidden, a new form is closed and, if no MDI child is left, ClearAll is
                        ' called; the message carries the exception text. Return still runs both
                        ' Finally blocks, which close the reader and the file.
                        boEnd = True
                        If frmPreviewForm IsNot Nothing Then
                            frmPreviewForm.Hide()
                        End If
                        '新規作成後の読込み時のエラーの場合
                        If icnform Is Nothing Then
                            .Close()
                            If ActiveMdiChild Is Nothing Then
                                Call ClearAll()
                            End If
                        End If
                        Me.Cursor = Cursors.Default
                        MessageBox.Show("ファイルの読込み中に以下のエラーが発生しました。" & vbCrLf & ex.Message, "アプリケーションエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Return
                    Finally
                        ' Closing the BinaryReader also closes fs. The outer Finally closes fs
                        ' again, which FileStream allows.
                        If br IsNot Nothing Then
                            br.Close()
                        End If
                    End Try
                Catch ex As Exception
                    ' Catches what escapes the inner Try, such as a failure creating the reader,
                    ' and handles it the same way as the inner Catch.
                    boEnd = True
                    If frmPreviewForm IsNot Nothing Then
                        frmPreviewForm.Hide()
                    End If
                    '新規作成後の読込み時のエラーの場合
                    If icnform Is Nothing Then
                        .Close()
                        If ActiveMdiChild Is Nothing Then
                            Call ClearAll()
                        End If
                    End If
                    Me.Cursor = Cursors.Default
                    MessageBox.Show("ファイルの読込み中に以下のエラーが発生しました。" & vbCrLf & ex.Message, "アプリケーションエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return
                Finally
                    If fs Is Nothing = False Then
                        fs.Close()
                    End If
                End Try


                ' Reached only after a successful load, because the short-file case and every
                ' failing path return before this point.
                ToolStripMenuItem_Save.Enabled = True
                ToolStripMenuItem_SaveAs.Enabled = True
                ToolStripMenuItem_SavePalette.Enabled = True
                ToolStripMenuItem_SavetoHtml.Enabled = True

                ToolStripButton_Save.Enabled = True
                ToolStripButton_SavetoHtml.Enabled = True

                Me.Show()

                ' The icon form is shown with mouse input off and a wait cursor. Invalidate,
                ' Update and DoEvents let it paint fully before mouse input and the default cursor
                ' are restored. CmdPaintTool is set to the plain paint tool both before and after
                ' the paint.
                CmdPaintTool = Module1.BaseEnum.PaintTool.PaintTool
                .boMouseEnabled = False
                .Cursor = Cursors.WaitCursor
                .Show()
                .MyPanel1.Invalidate()
                .MyPanel1.Update()
                Application.DoEvents()
                CmdPaintTool = Module1.BaseEnum.PaintTool.PaintTool
                .boMouseEnabled = True
                .Cursor = Cursors.Default

                Me.Cursor = Cursors.Default
                ' boEnd goes back to True last, after the form has been shown.
                boEnd = True
            End With
        Catch ex As Exception
            ' Catches failures outside the two inner blocks, including opening the file itself,
            ' which happens before them. A new form is closed, while a form being merged into is
            ' kept and only its cursor is reset; ClearAll is not called on this path.
            If frmPreviewForm IsNot Nothing Then
                frmPreviewForm.Hide()
            End If
            boEnd = True
            '新規作成
            If icnform Is Nothing Then
                frmNewIcon.Cursor = Cursors.Default
                frmNewIcon.Close()
            Else
                '再読込み 
                If frmNewIcon Is Nothing = False Then frmNewIcon.Cursor = Cursors.Default
            End If
            Me.Cursor = Cursors.Default
            MessageBox.Show("ファイルの読込み中に以下のエラーが発生しました。" & vbCrLf & ex.Message, "アプリケーションエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


End Class
