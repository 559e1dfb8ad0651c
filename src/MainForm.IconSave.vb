' Writes the active icon document's images into one icon file at the given path. The images are
' keyed and sorted by color depth and size, and the sorted list is then walked twice in the same
' reverse order. The first pass writes the header and one directory entry per image, with running
' data offsets. The second pass writes each image's data, either as a PNG encoded from its bitmap
' buffer or as a bitmap header, palette, packed pixel rows and a 1-bit mask. Both passes must make
' the same PNG choice per image, because the first fixes sizes and offsets and keeps the PNG
' streams the second writes.
Imports System.Drawing.Imaging

Partial Public Class MainForm
    Inherits Form

    Friend Sub IconSave(ByVal strFname As String)

        ' This cast sits outside the Try, so a child of another form type throws to the caller.
        ' With no active child, CurrForm is Nothing and the first use of Icons fails inside the
        ' Try, where dialog ① reports it.
        Dim CurrForm As IconForm = CType(Me.ActiveMdiChild, IconForm)
        Dim fs As IO.FileStream
        Dim bw As IO.BinaryWriter
        Dim k As Integer
        Dim j As Integer
        Dim lPaletteColors As Int64
        Dim IconList As SortedList
        Dim idx As Integer
        Dim strIconFormat As String
        Dim s As String()
        Dim w As String()
        Dim IconKey As String
        Dim pngStreams As Collection
        Dim ImageDataOffset As Integer
        Dim ms As IO.MemoryStream
        Dim pngLength As UInteger
        Dim maskBytes As Integer
        Dim boSaved As Boolean

        Dim bImgAry() As Byte
        Dim bImgAryX As Integer
        Dim bImgAryY As Integer
        Dim bImgAryMod As Integer
        Dim addbyte As Integer
        Dim iPalette() As Byte

        Dim bBit As Byte

        Dim Color1 As Color

        Try
            ' The sort keys come from IconFormatText, which must look like "W×H - depth". Text
            ' without " - " or "×", or a size part that is not numeric, throws and ends in dialog
            ' ①. So does a second image that yields the same key, because SortedList.Add rejects
            ' duplicate keys.
            IconList = New SortedList
            'アイコンの幅と色数をキーにしてアイコンデータをソート
            For idx = 0 To CurrForm.Icons.Count - 1

                ' Icons is indexed from 1, hence idx + 1.
                strIconFormat = CType(CurrForm.Icons.Item(idx + 1), MyIcon).IconFormatText
                'ファイル仕様書の順にアイコンを格納する
                s = Split(strIconFormat, " - ")

                'アイコンの幅と高さにより、キーの頭3桁
                w = Split(s(0), "×")
                ' The X prefixes order the palette depths. Under the default string comparison,
                ' digits sort before letters, so "X256色" < "XX16色" < "XXX2色". The reverse walk
                ' below therefore emits 2-color images first, then 16-color, then 256-color.
                If s(1) = "2色" Then
                    IconKey = "XXX" & "2色"
                ElseIf s(1) = "16色" Then
                    IconKey = "XX" & "16色"
                ElseIf s(1) = "256色" Then
                    IconKey = "X" & "256色"
                ElseIf s(1) Like "F*Alpa" Then
                    IconKey = s(1)
                Else
                    IconKey = s(1) & "X"
                End If
                'アイコンの幅と高さにより、キーの頭3桁
                IconKey = IconKey & String.Format("{0:D3}", CType(w(0), Integer)) & "x" & String.Format("{0:D3}", CType(w(1), Integer)) & "-"
                ' Width and height are zero-padded to three digits, so text order matches numeric
                ' order within a depth. For example, 32×32 at 16 colors gives "XX16色032x032-", and
                ' the reverse walk emits larger sizes first.
                IconList.Add(IconKey, CurrForm.Icons.Item(idx + 1))


            Next

            ' FileMode.Create replaces an existing file. If opening fails, the outermost handler
            ' (①) takes it and the form is left as it was.
            fs = New IO.FileStream(strFname, IO.FileMode.Create)
            Try
                bw = New IO.BinaryWriter(fs)

                'ヘッダ部分の書き込み、Reserved 必ず0、タイプ 1 = ICON 、2 = CURSOR、枚数
                With CurrForm
                    ' The header count is taken from the sorted list, so it equals the number of
                    ' entries and data blocks written below.
                    .FHResourceCount = IconList.Count
                    bw.Write(.FHReserved)
                    bw.Write(.FHResourceType)
                    bw.Write(.FHResourceCount)

                End With
                Try
                    ' The first image starts after the 6-byte header and one 16-byte entry per
                    ' image, so 3 images give 54.
                    ImageDataOffset = 6 + (16 * CurrForm.FHResourceCount)
                    ' pngStreams carries each encoded PNG from the entry pass to the data pass,
                    ' keyed by IconFormatText.
                    pngStreams = New Collection

                    ' One stream exists before the loop. After each PNG it is released and set to
                    ' Nothing, and the Nothing check below creates a fresh stream for the next PNG
                    ' image.
                    ms = New IO.MemoryStream

                    'アイコンエントリの出力
                    For idx = IconList.Count - 1 To 0 Step -1
                        With CType(IconList.GetByIndex(idx), MyIcon)

                            ' AndAlso binds tighter than OrElse. PNG is therefore chosen when PNG
                            ' icons are on and either the image is 256×256 under the 256-only
                            ' option, or the all-sizes option is on. BIHeight counts image and
                            ' mask rows together, so half of it is the pixel height.
                            If frmEnvironment.PNGIcon _
                            AndAlso frmEnvironment.PNGSize256 _
                            AndAlso .BIWidth = 256 _
                            AndAlso (.BIHeight / 2) = 256 _
                            OrElse (frmEnvironment.PNGIcon _
                            AndAlso frmEnvironment.PNGSizeAll) Then


                                If ms Is Nothing Then
                                    ms = New IO.MemoryStream
                                End If
                                ' The encoded stream is the same object stored in pngStreams and
                                ' measured below.
                                .bmpBuffer.Save(ms, ImageFormat.Png)
                                pngStreams.Add(ms, .IconFormatText)


                                bw.Write(.IHWidth)
                                bw.Write(.IHHeight)
                                bw.Write(.IHColorCnt)
                                bw.Write(.IHReserved1)
                                bw.Write(.IHPlanes)
                                bw.Write(.IHBitCount)
                                ' The PNG is encoded here only to learn its length for the entry.
                                ' The stream is kept in pngStreams for the data pass.
                                pngLength = ms.Length
                                bw.Write(pngLength)
                                bw.Write(ImageDataOffset)
                                ImageDataOffset = ImageDataOffset + pngLength
                                ' Disposing does not lose the bytes for the data pass, because a
                                ' MemoryStream still returns its contents from ToArray after it is
                                ' closed.
                                ms.Dispose()
                                ms = Nothing

                            Else

                                bw.Write(.IHWidth)
                                bw.Write(.IHHeight)
                                bw.Write(.IHColorCnt)
                                bw.Write(.IHReserved1)
                                bw.Write(.IHPlanes)
                                bw.Write(.IHBitCount)

                                'サイズアップ
                                bImgAryX = 0
                                bImgAryY = 0
                                ' For an image flagged PngCompressed, this branch stores bitmap
                                ' data, so IHIcoDIBSize is recomputed here. Otherwise the stored
                                ' value is written as it is.
                                If .PngCompressed Then
                                    ' First comes the AND mask size: one bit per pixel, rows
                                    ' rounded up to whole bytes and then to a multiple of 4.
                                    ' bImgAryY holds the mask total, which every case adds.
                                    bImgAryX = .BIWidth \ 8
                                    If .BIWidth Mod 8 <> 0 Then bImgAryX = bImgAryX + 1
                                    If bImgAryX Mod 4 <> 0 Then bImgAryX = bImgAryX + (4 - (bImgAryX Mod 4))
                                    bImgAryY = (.BIHeight / 2) * bImgAryX
                                    Select Case .BIBitCnts
                                        ' Each case sums a 40-byte header, a palette of 4 bytes
                                        ' per color, the padded pixel rows and the mask. For 16×16
                                        ' at 1 bit: 2-byte rows padded to 4, times 16 rows, give
                                        ' 64 pixel bytes and 64 mask bytes, so 48 + 64 + 64 = 176.
                                        Case 1
                                            'ビットマップにおけるサイズ
                                            bImgAryX = .BIWidth \ 8
                                            If .BIWidth Mod 8 <> 0 Then bImgAryX = bImgAryX + 1
                                            If bImgAryX Mod 4 <> 0 Then bImgAryX = bImgAryX + (4 - (bImgAryX Mod 4))
                                            .IHIcoDIBSize = 48 + ((.BIHeight / 2) * bImgAryX) + bImgAryY
                                        ' For 32×32 at 4 bits: 16-byte rows give 512 pixel bytes,
                                        ' plus 128 mask bytes, so 104 + 512 + 128 = 744.
                                        Case 4
                                            'ビットマップにおけるサイズ
                                            bImgAryX = .BIWidth \ 2
                                            If .BIWidth Mod 2 <> 0 Then bImgAryX = bImgAryX + 1
                                            If bImgAryX Mod 4 <> 0 Then bImgAryX = bImgAryX + (4 - (bImgAryX Mod 4))
                                            .IHIcoDIBSize = 104 + ((.BIHeight / 2) * bImgAryX) + bImgAryY
                                        Case 8
                                            bImgAryX = 0
                                            'ビットマップにおけるサイズ
                                            bImgAryX = .BIWidth
                                            If bImgAryX Mod 4 <> 0 Then bImgAryX = bImgAryX + (4 - (bImgAryX Mod 4))
                                            .IHIcoDIBSize = 1064 + ((.BIHeight / 2) * bImgAryX) + bImgAryY
                                        ' At 32 bits each pixel is 4 bytes, so rows are already
                                        ' 4-byte aligned, and there is no palette.
                                        Case 32
                                            .IHIcoDIBSize = 40 + (((.BIHeight / 2) * .BIWidth) * 4) + bImgAryY
                                        ' Any other depth is sized at 3 bytes per pixel with
                                        ' padded rows. A width of 5 gives 15 bytes, padded to 16.
                                        Case Else
                                            'ビットマップにおけるサイズ
                                            bImgAryX = .BIWidth * 3
                                            If bImgAryX Mod 4 <> 0 Then bImgAryX = bImgAryX + (4 - (bImgAryX Mod 4))
                                            .IHIcoDIBSize = 40 + ((.BIHeight / 2) * bImgAryX) + bImgAryY

                                    End Select
                                End If

                                bw.Write(.IHIcoDIBSize)
                                bw.Write(ImageDataOffset)
                                ' Offsets grow in the same order the data pass writes, so each
                                ' entry points at its own block.
                                ImageDataOffset = ImageDataOffset + .IHIcoDIBSize

                            End If

                        End With
                    Next

                    'アイコン書き込み
                    For idx = IconList.Count - 1 To 0 Step -1
                        ' This walk uses the same reverse order and the same PNG test as the entry
                        ' pass. If the frmEnvironment settings changed between the passes, the
                        ' data would no longer match the offsets already written.
                        With CType(IconList.GetByIndex(idx), MyIcon)
                            ' pngデータであった場合はそのまま書き戻す
                            If frmEnvironment.PNGIcon _
                            AndAlso frmEnvironment.PNGSize256 _
                            AndAlso .BIWidth = 256 _
                            AndAlso (.BIHeight / 2) = 256 _
                            OrElse (frmEnvironment.PNGIcon _
                            AndAlso frmEnvironment.PNGSizeAll) Then

                                ReDim bImgAry(pngLength - 1)

                                ' Fetches the stream stored for this image in the entry pass.
                                ' ToArray copies all of it, which is the length recorded in its
                                ' entry.
                                ms = CType(pngStreams(.IconFormatText), IO.MemoryStream)
                                bImgAry = ms.ToArray()
                                ms.Flush()
                                bw.Write(bImgAry)
                                ms.Dispose()
                                pngLength = 0

                            Else
                                '実際に書き込まれていくデータ
                                bw.Write(.BISize)
                                ' Header fields are written as the image holds them, so BIHeight
                                ' goes out covering both image and mask rows.
                                bw.Write(.BIWidth)
                                bw.Write(.BIHeight)
                                bw.Write(.BIPlanes)
                                bw.Write(.BIBitCnts)    '   ビット数
                                bw.Write(.BICompression)
                                bw.Write(.BISizeImage)
                                bw.Write(.BIXPelsPerMeter)
                                bw.Write(.BIYPelsPerMeter)
                                bw.Write(.BIColorUsed)
                                bw.Write(.BIColorImportant)

                                '色数取得
                                lPaletteColors = 2 ^ .BIBitCnts
                                ' 2 raised to the bit count gives 2, 16 or 256 palette entries for
                                ' 1, 4 or 8 bits. 24 and 32 bits give far larger values and fall
                                ' to Case Else, with no palette.
                                Select Case lPaletteColors
                                    Case 2, 16, 256 '1Bitは.IHColorCnt設定値間違いが多いため、パレットの色数から割り出す。
                                        'カラーパレットの書き込み
                                        ReDim iPalette(lPaletteColors * 4 - 1)
                                        ' Entries are stored blue, green, red, reserved, 4 bytes
                                        ' each, in an array sized for the full entry count. The
                                        ' loop includes getPaletteSize() itself, so that value
                                        ' must stay below the entry count or the array overflows
                                        ' into dialog ③. Entries past it remain zero.
                                        For k = 0 To .getPaletteSize()
                                            iPalette(k * 4 + 0) = .getPaletteBlue(k)
                                            iPalette(k * 4 + 1) = .getPaletteGreen(k)
                                            iPalette(k * 4 + 2) = .getPaletteRed(k)
                                            iPalette(k * 4 + 3) = .getPaletteReserved(k)
                                        Next
                                        bw.Write(iPalette)
                                    Case Else
                                        'カラーパレットの書き込み
                                        'データなし
                                End Select
                                bImgAryX = 0
                                Select Case lPaletteColors
                                    Case 2

                                        ' Each row packs 8 pixels per byte, leftmost pixel in the
                                        ' highest bit, then pads to 4 bytes. At width 12 a row has
                                        ' 2 data bytes and 2 pad bytes, and the last byte takes
                                        ' pixels 8 to 11 in its top 4 bits.
                                        bImgAryX = .BIWidth \ 8
                                        If .BIWidth Mod 8 <> 0 Then bImgAryX = bImgAryX + 1
                                        If bImgAryX Mod 4 <> 0 Then addbyte = 4 - (bImgAryX Mod 4) Else addbyte = 0
                                        ReDim bImgAry(((.BIHeight / 2) * (bImgAryX + addbyte)) - 1)
                                        For k = 0 To (.BIHeight / 2) - 1
                                            bImgAryY = k * (bImgAryX + addbyte) '現在書き込んでいる行の開始位置
                                            For j = 0 To bImgAryX - 1 ' 1行分の繰り返し
                                                bBit = 0
                                                For bBitIdx = 0 To 7
                                                    If bBitIdx <> 0 Then bBit = bBit << 1
                                                    ' Bits past the width are still shifted but never
                                                    ' added, so they stay 0. Each value added here
                                                    ' becomes a single bit.
                                                    If .BIWidth Mod 8 = 0 OrElse j < bImgAryX - 1 OrElse (.BIWidth Mod 8) - 1 >= bBitIdx Then
                                                        ' Colors are held row after row, BIWidth per row
                                                        ' without padding, so pixel x of row k sits at k *
                                                        ' BIWidth + x.
                                                        bBit = bBit + .getIconColor(k * .BIWidth + j * 8 + bBitIdx)
                                                    End If
                                                Next
                                                bImgAry(bImgAryY + j) = bBit
                                            Next
                                            ' Sets the addbyte pad bytes after row k's data to 0.
                                            bImgAryY = k * (bImgAryX + addbyte) + bImgAryX '現在書き込んでいる行の開始位置
                                            For j = bImgAryY To bImgAryY + addbyte - 1
                                                bImgAry(j) = 0
                                            Next
                                        Next
                                        bw.Write(bImgAry)
                                    Case 16

                                        ' Two pixels go in each byte, the even pixel in the high
                                        ' nibble. For an odd width the final low nibble stays 0.
                                        ' Width 5 gives 3 data bytes plus 1 pad byte.
                                        bImgAryX = .BIWidth \ 2
                                        If .BIWidth Mod 2 <> 0 Then bImgAryX = bImgAryX + 1
                                        If bImgAryX Mod 4 <> 0 Then addbyte = (4 - (bImgAryX Mod 4)) Else addbyte = 0
                                        ReDim bImgAry(((.BIHeight / 2) * (bImgAryX + addbyte)) - 1)
                                        For k = 0 To (.BIHeight / 2) - 1
                                            For j = 0 To bImgAryX - 1
                                                bBit = .getIconColor(k * .BIWidth + j * 2)
                                                bBit = bBit << 4

                                                If j * 2 + 1 < .BIWidth Then
                                                    bBit = bBit + .getIconColor(k * .BIWidth + j * 2 + 1)
                                                End If
                                                bImgAry((k * (bImgAryX + addbyte)) + j) = bBit
                                            Next
                                            bImgAryY = k * (bImgAryX + addbyte) + bImgAryX '現在書き込んでいる行の開始位置
                                            For j = bImgAryY To bImgAryY + addbyte - 1
                                                bImgAry(j) = 0
                                            Next
                                        Next
                                        bw.Write(bImgAry)
                                    Case 256
                                        bImgAryX = .BIWidth
                                        ' One palette index per byte. Width 30 gives 2 pad bytes
                                        ' per row.
                                        If .BIWidth Mod 4 <> 0 Then addbyte = 4 - (bImgAryX Mod 4) Else addbyte = 0
                                        ReDim bImgAry(((.BIHeight / 2) * (bImgAryX + addbyte)) - 1)
                                        For k = 0 To (.BIHeight / 2) - 1
                                            For j = 0 To bImgAryX - 1
                                                bImgAry((k * (bImgAryX + addbyte)) + j) = .getIconColor(k * .BIWidth + j)
                                            Next
                                            bImgAryY = k * (bImgAryX + addbyte) + bImgAryX '現在書き込んでいる行の開始位置
                                            For j = bImgAryY To bImgAryY + addbyte - 1
                                                bImgAry(j) = 0
                                            Next
                                        Next
                                        bw.Write(bImgAry)
                                    Case Else
                                        Select Case .BIBitCnts
                                            Case 24

                                                ' Each pixel is written blue, green, red, and rows
                                                ' are padded to 4 bytes. Width 5 gives 15 + 1.
                                                bImgAryX = .BIWidth * 3
                                                If bImgAryX Mod 3 <> 0 Then bImgAryX = bImgAryX + 1
                                                If bImgAryX Mod 4 <> 0 Then addbyte = 4 - (bImgAryX Mod 4) Else addbyte = 0
                                                ReDim bImgAry(((.BIHeight / 2) * (bImgAryX + addbyte)) - 1)

                                                For k = 0 To (.BIHeight / 2) - 1
                                                    For j = 0 To .BIWidth - 1
                                                        Color1 = .getIconColor(k * .BIWidth + j)
                                                        bImgAryY = k * (bImgAryX + addbyte) + (j * 3)
                                                        bImgAry(bImgAryY + 0) = Color1.B
                                                        bImgAry(bImgAryY + 1) = Color1.G
                                                        bImgAry(bImgAryY + 2) = Color1.R
                                                    Next
                                                    ' The pad start uses BIWidth * 3, the same value as
                                                    ' bImgAryX in this case.
                                                    bImgAryY = k * ((.BIWidth * 3) + addbyte) + (.BIWidth * 3)
                                                    For j = bImgAryY To bImgAryY + addbyte - 1
                                                        bImgAry(j) = 0
                                                    Next
                                                Next
                                                bw.Write(bImgAry)
                                            Case 32
                                                ' getIconColorSize(True) pixels are copied from
                                                ' index 0 in BGRA order with no row padding, since
                                                ' each row is a whole number of 4-byte pixels.
                                                ReDim bImgAry((.getIconColorSize(True) * 4) - 1)
                                                For j = 0 To .getIconColorSize(True) - 1
                                                    Color1 = .getIconColor(j)
                                                    bImgAryY = j * 4
                                                    bImgAry(bImgAryY + 0) = Color1.B
                                                    bImgAry(bImgAryY + 1) = Color1.G
                                                    bImgAry(bImgAryY + 2) = Color1.R
                                                    bImgAry(bImgAryY + 3) = Color1.A
                                                Next
                                                bw.Write(bImgAry)
                                            Case Else
                                                '予期せぬビットカラー数
                                                'データなし
                                        End Select
                                End Select

                                'マスクを書き込み
                                'XPアイコンのみマスク表現になっている。
                                'XPアイコンはIrfanViewやCYVAVIKでは透過色表現へ変換して表示している。
                                If .BIWidth = 32 And .BIHeight = 64 Then
                                    ' A 32×32 image has its mask packed flat, 8 values per byte
                                    ' with the high bit first: 32 × 32 / 8 = 128 bytes. A 32-pixel
                                    ' row is exactly 4 bytes, so bytes never cross rows and no
                                    ' padding is needed.
                                    maskBytes = CType(((.BIHeight / 2) * .BIWidth) / 8, Integer)

                                    ReDim bImgAry(maskBytes - 1)
                                    For j = 0 To maskBytes - 1
                                        bBit = .getMaskData(j * 8)
                                        For bBitIdx = 1 To 7
                                            bBit = bBit << 1
                                            bBit = bBit + .getMaskData(j * 8 + bBitIdx)
                                        Next
                                        bImgAry(j) = bBit
                                    Next
                                    bw.Write(bImgAry)
                                Else
                                    addbyte = 0

                                    'アイコン
                                    bImgAryX = 0
                                    ' The general mask uses the same row layout as 1-bit pixels.
                                    bImgAryX = .BIWidth \ 8

                                    'image byte
                                    If .BIWidth Mod 8 <> 0 Then bImgAryX = bImgAryX + 1

                                    ' bImgAryMod is the number of real pixels in a row's last
                                    ' byte, or 0 when the width fills that byte.
                                    bImgAryMod = .BIWidth Mod 8

                                    If bImgAryX Mod 4 <> 0 Then addbyte = 4 - (bImgAryX Mod 4) Else addbyte = 0
                                    ReDim bImgAry(((.BIHeight / 2) * (bImgAryX + addbyte)) - 1)
                                    bImgAryY = 0
                                    For k = 0 To (.BIHeight / 2) - 1
                                        For j = 0 To bImgAryX - 1
                                            bImgAryY = k * (bImgAryX + addbyte)
                                            ' A full byte reads 8 mask values, shifting each one
                                            ' in below the earlier ones.
                                            If j < bImgAryX - 1 OrElse bImgAryMod = 0 Then
                                                bBit = .getMaskData(k * .BIWidth + j * 8)
                                                For bBitIdx = 1 To 7
                                                    bBit = bBit << 1
                                                    bBit = bBit + .getMaskData(k * .BIWidth + j * 8 + bBitIdx)
                                                Next
                                                bImgAry(bImgAryY + j) = bBit
                                            Else
                                                ' For a partial last byte, the first pixel is always
                                                ' read, and later bits only while bBitIdx is below
                                                ' bImgAryMod. At width 12, bImgAryMod is 4, so bits
                                                ' 0 to 3 come from pixels 8 to 11 and the rest are
                                                ' shifted in as 0.
                                                bBit = .getMaskData(k * .BIWidth + j * 8)
                                                For bBitIdx = 1 To 7
                                                    bBit = bBit << 1
                                                    If bBitIdx <= bImgAryMod - 1 Then
                                                        bBit = bBit + .getMaskData(k * .BIWidth + j * 8 + bBitIdx)
                                                    End If
                                                Next
                                                bImgAry(bImgAryY + j) = bBit
                                            End If
                                        Next
                                        ' Sets the pad bytes after row k's mask data to 0.
                                        bImgAryY = k * (bImgAryX + addbyte) + bImgAryX '現在書き込んでいる行の開始位置
                                        For j = bImgAryY To bImgAryY + addbyte - 1
                                            bImgAry(j) = 0
                                        Next
                                    Next
                                    bw.Write(bImgAry)
                                End If
                            End If
                        End With
                    Next
                    ' This point is reached only after the last block is written. An exception
                    ' anywhere above skips it, and boSaved stays False.
                    IconList.Clear()
                    boSaved = True
                Catch ex As Exception
                    ' Write-stage errors are shown here and not rethrown, so Catch ② does not run
                    ' for them.
                    MessageBox.Show("ファイルの保存中に以下のエラーが発生しました。(③)" & vbCrLf & ex.Message, "アプリケーションエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Finally
                    ' BinaryWriter.Close also closes fs. The outer Finally closes fs too, which
                    ' covers a failure before the writer existed.
                    If bw IsNot Nothing Then bw.Close()
                End Try
            Catch ex As Exception
                ' This catches failures in creating the writer or writing the header.
                boSaved = False
                MessageBox.Show("ファイルの保存中に以下のエラーが発生しました。(②)" & vbCrLf & ex.Message, "アプリケーションエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                If fs IsNot Nothing Then fs.Close()
                ' Only a file written and closed without dialog ② or ③ makes the form show
                ' strFname and count as unchanged.
                If boSaved Then
                    With CurrForm
                        .Text = strFname
                        .Tag = strFname
                        .boChanged = False
                    End With
                End If
            End Try
        Catch ex As Exception
            ' This catches key-building errors, a missing active form and failure to open the
            ' file. All of them happen before any form state is changed.
            MessageBox.Show("ファイルの保存中に以下のエラーが発生しました。(①)" & vbCrLf & ex.Message, "アプリケーションエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
