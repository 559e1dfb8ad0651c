' Creates one uncompressed icon image from caller-supplied pixel colors, mask bytes and an
' optional palette, and adds it to the form's icon set. It first fills the ICO directory and
' BITMAPINFOHEADER fields of a new MyIcon, sizing every row to the bit depth and padding it to 4
' bytes. It then hands the color and mask arrays to the icon and registers its size/format text in
' the form's list. Finally it renders the icon to its bitmap buffer, stores it in Icons keyed by
' that text and prepares undo history for it.
Partial Friend Class IconForm

    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' BitCount picks the pixel format: 32, 24, 8 and 4 are handled explicitly, and any other value
    ''' builds a 1-bit icon; palette is applied only when it is not Nothing.
    ''' </summary>
    Friend Sub createIconForm32(ByVal size As Point, _
                                ByVal validSize As Point, _
                                ByRef clrArray As Object, _
                                ByRef mask() As Byte, _
                                ByRef palette() As Module1.stcPalette, _
                                ByVal BitCount As Integer)

        Dim maskSize As Integer = 0
        Dim icon As MyIcon
        Dim i As Integer, t As Integer

        Try
            With Me
                .FHReserved = 0
                .FHResourceType = 1
                ' Type 1 marks an icon file, and the resource count grows by one on each call.
                .FHResourceCount += 1

                icon = New MyIcon
                With icon
                    ' The ICO directory entry holds one byte per dimension, so 256 or more is
                    ' written as 0.
                    If size.X >= 256 OrElse size.Y >= 256 Then
                        .IHWidth = 0
                        .IHHeight = 0
                    Else
                        .IHWidth = size.X
                        .IHHeight = size.Y
                    End If
                    .BIWidth = size.X
                    ' The DIB height covers both the color bitmap and the AND mask, hence twice
                    ' the image height.
                    .BIHeight = size.Y * 2
                    .IHColorCnt = 0
                    .IHReserved1 = 0
                    .IHPlanes = 1
                    'マスク１行あたり必ず4の倍数
                    i = .BIWidth \ 8
                    ' Each mask row is 1 bit per pixel rounded up to whole bytes and then to a
                    ' multiple of 4, e.g. width 20 gives 2, then 3, then 4 bytes, and height 20
                    ' gives maskSize 80.
                    If .BIWidth Mod 8 <> 0 Then
                        i += 1
                    End If
                    If i Mod 4 <> 0 Then
                        i += (4 - i Mod 4)
                    End If
                    'マスク全体サイズ(byte)
                    maskSize = (.BIHeight / 2) * i

                    Select Case BitCount
                        Case 32
                            .PngCompressed = False
                            .IHBitCount = BitCount
                            ' For 16×16 the mask row is 4 bytes (maskSize 64), so the DIB size is
                            ' 40 + 16*16*4 + 64 = 1128.
                            .IHIcoDIBSize = 40 + (.BIHeight / 2 * .BIWidth * 4) + maskSize
                            .BIBitCnts = BitCount
                            .BISizeImage = ((.BIHeight / 2) * .BIWidth * 4) + maskSize
                        Case 24
                            .PngCompressed = False
                            .IHBitCount = 24
                            i = 0
                            ' Three bytes per pixel padded to 4, e.g. width 10 gives 30, padded to
                            ' 32 bytes per row.
                            i = CInt(.BIWidth * 3)
                            If (i Mod 4) <> 0 Then
                                i = i + (4 - (i Mod 4))
                            End If
                            .IHIcoDIBSize = 40 + ((.BIHeight / 2) * (i)) + maskSize
                            .BIBitCnts = 24
                            .BISizeImage = ((.BIHeight / 2) * i) + maskSize
                        Case 8
                            .PngCompressed = False
                            .IHBitCount = 8
                            i = 0
                            i = CInt(.BIWidth)
                            If (i Mod 4) <> 0 Then
                                i = i + (4 - (i Mod 4))
                            End If
                            ' The 256-entry palette adds 256 * 4 bytes between the 40-byte header
                            ' and the pixel rows.
                            .IHIcoDIBSize = 40 + 256 * 4 + ((.BIHeight / 2) * i) + maskSize
                            .BIBitCnts = 8
                            .BISizeImage = ((.BIHeight / 2) * i) + maskSize
                        Case 4
                            .PngCompressed = False
                            .IHBitCount = 4
                            i = 0
                            i = CInt(.BIWidth \ 2)
                            If (i Mod 2) <> 0 Then
                                i = i + 1
                            End If
                            If (i Mod 4) <> 0 Then
                                i = i + (4 - (i Mod 4))
                            End If
                            .IHIcoDIBSize = 40 + 16 * 4 + ((.BIHeight / 2) * i) + maskSize
                            .BIBitCnts = 4
                            .BISizeImage = ((.BIHeight / 2) * i) + maskSize
                        ' Any BitCount not matched above lands here, so the icon is always written
                        ' as 1 bit per pixel with a 2-entry palette.
                        Case Else
                            .PngCompressed = False
                            .IHBitCount = 1
                            i = 0
                            i = .BIWidth \ 8
                            If i = 0 Then
                                i = i + 1
                            End If
                            If (i Mod 4) <> 0 Then
                                i = i + (4 - (i Mod 4))
                            End If
                            .IHIcoDIBSize = 40 + 2 * 4 + ((.BIHeight / 2) * i) + maskSize
                            .BIBitCnts = 1
                            .BISizeImage = ((.BIHeight / 2) * i) + maskSize
                    End Select

                    ' 22 is the 6-byte file header plus one 16-byte directory entry, the start of
                    ' this image's data when it is the only entry.
                    .IHIcoDIBOffset = 22
                    .BISize = 40
                    '色面数
                    .BIPlanes = 1
                    '圧縮形式
                    .BICompression = 0
                    '画像の横解像度ｐｐｍ、縦解像度ｐｐｍ
                    .BIXPelsPerMeter = 0
                    .BIYPelsPerMeter = 0
                    '使用色数、重要色数
                    .BIColorUsed = 0
                    .BIColorImportant = 0

                    If palette Is Nothing Then
                    Else
                        .setPalette(palette)
                    End If

                    ' Maps the bit depth to an index into strIconFormatText: 1, 4, 8 and 24 bits
                    ' give 0 to 3, and anything else (32) gives 4.
                    Select Case .BIBitCnts
                        Case 1
                            t = 0
                        Case 4
                            t = 1
                        Case 8
                            t = 2
                        Case 24
                            t = 3
                        Case Else
                            t = 4
                    End Select
                    .IconFormatText = _
                        CStr(.BIWidth) & "×" & CStr(.BIHeight / 2) & _
                        strIconFormatText(t)

                    If .IHBitCount = 32 Then
                        .SupportsAlpha = True
                    Else
                        .SupportsAlpha = False
                    End If
                    .PngCompressed = False
                    'カラーデータ
                    If BitCount = 32 OrElse BitCount = 24 Then
                        ' The flag passed is True only for the 24- and 32-bit formats.
                        .setIconColorSize(CInt(.BIWidth * .BIHeight / 2), True)
                    Else
                        .setIconColorSize(CInt(.BIWidth * .BIHeight / 2), False)
                    End If
                    .setIconColorArray(clrArray)

                    ' The mask size passed here is the pixel count (width times image height), not
                    ' the padded byte size held in maskSize.
                    .setMaskDataSize(CInt(.BIWidth * .BIHeight / 2))
                    .setMaskDataArray(mask)

                    ' アイコンリソース----------------------------------------------------
                    IconFormatTextAdd(.IconFormatText)
                    '選択中に
                    IconFormatTextSelect(.IconFormatText, True)
                End With
                ' The collection is created on first use, so the first call on a form works
                ' without earlier setup.
                If .Icons Is Nothing Then
                    .Icons = New Collection
                End If
                ' The bitmap is rendered before the icon is stored; the Add that follows keys it
                ' by its format text, and if that key is already present Add throws and the Catch
                ' below reports it.
                .IconToBitmap(icon, icon.bmpBuffer)
                '追加を
                .Icons.Add(icon, icon.IconFormatText)
                'カレントアイコン
                If Icons.Count = 1 Then
                    ' Only the first icon added becomes the current icon; later calls leave the
                    ' selection as it was.
                    Me.strCurrentIcon = .IconFormatText
                End If
                ' Undo/redo history is set up under the same key and bit count used for the
                ' collection.
                .RedoUndoInit(icon.IconFormatText, CInt(icon.BIBitCnts))
                icon = Nothing
            End With
        Catch ex As Exception
            ' Errors are only shown in a message box and are not rethrown, so the caller cannot
            ' tell the icon was not added.
            MessageBox.Show("アイコン作成中に以下のエラーが発生しました。" & vbNewLine & ex.Message, _
                            "アプリケーションエラー", _
                            MessageBoxButtons.OK, MessageBoxIcon.Error, _
                            MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly, False)
        End Try
    End Sub

End Class
