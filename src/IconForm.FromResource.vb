' Decodes one icon image from unmanaged memory at a base pointer plus an offset into a new MyIcon
' and adds it to the form's Icons collection. The image is either PNG data or a DIB made of a
' header, a palette, colour rows and an AND mask. The first eight bytes choose the path. The PNG
' path lets GDI+ decode the image and rebuilds the palette, colour and mask arrays from its
' pixels. The DIB path reads the 40-byte header, checks the size with DibDataFits, then walks
' palette, colour and mask rows with one advancing offset, skipping row padding. Each image is
' keyed by its size-and-depth text, a key already in Icons is dropped, and on success the image is
' rendered, stored and given an undo history.
Option Strict Off
Option Explicit On

Imports System.Drawing.Drawing2D
Imports System
Imports System.IO
Imports System.Drawing.Printing
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices.Marshal

Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO
Partial Friend Class IconForm
	Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Reads the image at hinst + intOffset, with iri giving the directory entry's size, dimensions
    ''' and bit count. intOffset is ByVal, so the DIB path can use it as its read cursor without
    ''' affecting the caller. frmicn receives the header fields and the finished icon.
    ''' </summary>
    Friend Sub CreateIconfromPtr(ByRef frmicn As IconForm, ByRef hinst As System.IntPtr, ByVal intOffset As Integer, ByRef iri As Module1.ICONRESINF)
        Dim rectImage As Rectangle

        Dim colourKey As Collection
        Dim i As Integer


        Dim baIconDIBInfo As Byte()

        Dim rgb As Color


        Dim m As System.IO.MemoryStream
        Dim bmpPng As Bitmap
        Dim baImage As Byte()

        Dim abImage As Byte()
        Dim intByteImage As Integer
        Dim intMaskSize As Integer
        Dim strKey As String
        Dim bmData As BitmapData


        Dim intIconSizeX As Integer
        Dim intIconSizeY As Integer
        Dim intIconImageSize As Integer

        Dim icn As MyIcon
        ' The single MyIcon filled by both paths. It is only added to frmicn.Icons after every
        ' check has passed, so an early exit leaves the collection untouched.
        icn = New MyIcon
        intMaskSize = 0

        Dim intColorIndex As Integer
        Dim intPNGsize As Integer

        Dim intPinPoint As Integer
        Dim byBit2 As Byte
        Dim bitIndex As Integer

        Dim intSizeX As Integer
        Dim intSizeY As Integer
        Dim intColor As Integer
        Dim intColorKey As Integer
        Dim intLeastBits As Integer
        Dim intByteOfset As Integer
        Dim bystmp As Byte
        Dim bystmpth As Byte
        Dim highNibble As Byte
        Dim lowNibble As Byte
        Dim byBit As Byte
        Dim byBit3 As Byte
        Dim byBit4 As Byte
        Dim byte1, byte2, byte3, byte4 As Byte


        ' These form-level header fields are rewritten on every call, so they always describe the
        ' collection the form is building.
        frmicn.FHReserved = 0       'Reserved; must be 0 
        frmicn.FHResourceType = 1   '2 bytes—Resource type (1 for icons) 
        ' Each early exit below lowers it again, so it counts only the images added.
        frmicn.FHResourceCount = frmicn.FHResourceCount + 1       'Number of icons in this resource 

        With icn

            ' intPinPoint only serves as the cursor for the signature bytes here. The DIB path
            ' advances intOffset instead and later reuses intPinPoint as a padding count.
            intPinPoint = intOffset
            '←DIBInfoヘッダをバッファに読み込む
            ReDim baIconDIBInfo(7)
            For i = 0 To 7
                baIconDIBInfo(i) = System.Runtime.InteropServices.Marshal.ReadByte(hinst, intPinPoint)
                intPinPoint = intPinPoint + 1
            Next i

            ' These eight bytes are the standard PNG file signature. Any other start is taken to
            ' be a DIB that begins with its BITMAPINFOHEADER.
            If baIconDIBInfo(0) = 137 AndAlso baIconDIBInfo(1) = 80 AndAlso baIconDIBInfo(2) = 78 AndAlso baIconDIBInfo(3) = 71 AndAlso baIconDIBInfo(4) = 13 AndAlso baIconDIBInfo(5) = 10 AndAlso baIconDIBInfo(6) = 26 AndAlso baIconDIBInfo(7) = 10 Then

                ' The cursor is reset to the image start because the PNG decoder needs the whole
                ' stream, signature included.
                intPinPoint = intOffset
                .PngCompressed = True

                ' iri.size is the directory entry's byte count. All of it is copied into a managed
                ' array so the Bitmap can decode from a MemoryStream.
                ReDim baImage(iri.size - 1)
                Call System.Runtime.InteropServices.Marshal.Copy(New System.IntPtr(hinst.ToInt64 + intPinPoint), baImage, 0, iri.size)
                m = New System.IO.MemoryStream(baImage)
                m.Flush()
                ' A Bitmap built from a stream needs that stream open for as long as the Bitmap is
                ' used, which is why m is only closed after the last GetPixel call.
                bmpPng = New Bitmap(m, True)

                ' colourKey collects the distinct RGB values of the decoded image. Its keys ignore
                ' alpha.
                colourKey = New Collection
                rectImage = New Rectangle(0, 0, bmpPng.Width, bmpPng.Height)


                ' The bit depth of a PNG image comes from the directory entry (iri.bitCountLow), not
                ' from the PNG data.
                .IHBitCount = iri.bitCountLow
                ' Maps the bit depth to an index from 0 to 4 into Module1.strIconFormatText. Any
                ' depth other than 1, 4, 8 or 24, such as 32, uses index 4.
                Select Case .IHBitCount

                    Case 1
                        intColorIndex = 0
                    Case 4
                        intColorIndex = 1
                    Case 8
                        intColorIndex = 2
                    Case 24
                        intColorIndex = 3
                    Case Else
                        intColorIndex = 4
                End Select
                ' The resulting text, for example "48×48" plus the depth suffix, is the key under
                ' which the icon is stored in frmicn.Icons. That is why it must be unique.
                .IconFormatText = CStr(bmpPng.Width) + "×" + CStr(bmpPng.Height) + Module1.strIconFormatText(intColorIndex)


                ' A second image with the same size and depth is discarded. Count and bitmap are
                ' released before leaving, and nothing is added.
                If ReferenceEquals(frmicn.Icons, Nothing) = False Then
                    If frmicn.Icons.Contains(.IconFormatText) = True Then
                        frmicn.FHResourceCount -= 1
                        bmpPng.Dispose()
                        Exit Sub
                    End If
                End If

                Select Case .IHBitCount

                    Case 1, 4, 8


                        ' Locking as Format32bppArgb gives 4 bytes per pixel in memory order B, G,
                        ' R, A, whatever the PNG's own format. The indexing below relies on that
                        ' order.
                        bmData = bmpPng.LockBits(rectImage, ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb)

                        intPNGsize = bmData.Height * bmData.Stride
                        ReDim abImage(intPNGsize - 1)

                        System.Runtime.InteropServices.Marshal.Copy(bmData.Scan0, abImage, 0, intPNGsize)
                        ' For 32bpp data, Stride equals Width × 4, so the step is 4 and the loop
                        ' visits each pixel once. For example, a 16-pixel-wide image has stride 64
                        ' and step 4.
                        For intByteImage = 0 To intPNGsize - 1 Step Fix(bmData.Stride / bmData.Width)
                            rgb = System.Drawing.Color.FromArgb(abImage(intByteImage + 3), abImage(intByteImage + 2), abImage(intByteImage + 1), abImage(intByteImage + 0))
                            ' The key is "R,G,B" built from offsets 2, 1 and 0. Colours that
                            ' differ only in alpha share one entry, and the first one met keeps
                            ' its alpha.
                            strKey = CStr(abImage(intByteImage + 2)) + "," + CStr(abImage(intByteImage + 1)) + "," + CStr(abImage(intByteImage + 0))
                            If colourKey.Contains(strKey) = False Then
                                colourKey.Add(rgb, strKey)
                            End If
                        Next
                        bmpPng.UnlockBits(bmData)
                        ' An image declared paletted but holding more than 256 distinct colours
                        ' cannot be indexed, so it is promoted to 24 bits and takes the
                        ' true-colour branch below.
                        If colourKey.Count > 256 Then .IHBitCount = 24
                End Select

                ' The directory width and height fields are bytes. When either side is 256 both
                ' are stored as 0; otherwise the real size is kept.
                If bmpPng.Width <> 256 AndAlso bmpPng.Height <> 256 Then
                    .IHWidth = bmpPng.Width 'Width, in pixels, of the image 
                    .IHHeight = bmpPng.Height     'Height, in pixels, of the image 
                Else
                    .IHWidth = 0 'Width, in pixels, of the image 
                    .IHHeight = 0     'Height, in pixels, of the image 
                End If
                ' BIHeight is stored doubled, as in a DIB icon header, where the height covers the
                ' colour rows plus the mask rows. intIconSizeY halves it back.
                .BISize = 40
                .BIWidth = bmpPng.Width
                .BIHeight = bmpPng.Height * 2
                .BIPlanes = 1
                .BIBitCnts = .IHBitCount

                intIconSizeY = CInt(.BIHeight / 2)
                intIconSizeX = CInt(.BIWidth)
                ' intIconImageSize is the pixel count, which sizes both the colour array and the
                ' mask array. For example, 32 × 32 gives 1024.
                intIconImageSize = intIconSizeY * intIconSizeX


                Select Case .IHBitCount
                    Case 1, 4, 8

                        ' False here and True in the true-colour branch choose the colour array's
                        ' kind: palette indices for paletted depths, Color values otherwise.
                        .setIconColorSize((intIconImageSize), False)
                        ' The argument is the highest palette index: 1, 15 or 255 for 2, 16 or 256
                        ' entries. The DIB path passes the same values.
                        .setPaletteSize(2 ^ .IHBitCount - 1)

                        .setMaskDataSize(intIconImageSize)

                        ' Palette entries keep the order in which the scan first met each colour,
                        ' top row first, as many as the palette holds. Alpha goes into the
                        ' reserved byte.
                        For i = 1 To Math.Min(colourKey.Count, CInt(.getPaletteSize()) + 1)
                            rgb = colourKey.Item(i)
                            .setPaletteBlue(i - 1, rgb.B)
                            .setPaletteGreen(i - 1, rgb.G)
                            .setPaletteRed(i - 1, rgb.R)
                            .setPaletteReserved(i - 1, rgb.A)
                        Next
                        ' Rows are written bottom row first, so the arrays hold pixels in the same
                        ' order as a DIB read straight from memory.
                        For intSizeY = 0 To intIconSizeY - 1
                            For intSizeX = 0 To intIconSizeX - 1
                                rgb = bmpPng.GetPixel(intSizeX, intSizeY)
                                ' For example, 32 rows, top row y 0 and x 5 give (32 − 0 − 1) × 32
                                ' + 5 = 997. The top row lands in the last row block.
                                intColorIndex = (intIconSizeY - intSizeY - 1) * intIconSizeX + intSizeX
                                intColor = 0
                                ' Linear search matching only R, G and B, the same fields as the
                                ' colourKey keys. A colour that did not fit into the palette finds
                                ' no entry and keeps index 0.
                                For i = 0 To Math.Min(colourKey.Count - 1, CInt(.getPaletteSize()))
                                    If .getPalette()(i).Blue = rgb.B AndAlso .getPalette()(i).Green = rgb.G AndAlso .getPalette()(i).Red = rgb.R Then
                                        intColor = i
                                        Exit For
                                    End If
                                Next
                                .setIconColor(intColorIndex, CByte(intColor))
                                ' Mask bit 1 marks a fully transparent pixel and 0 an opaque one,
                                ' the same sense the DIB mask uses. Partial alpha counts as
                                ' opaque.
                                If rgb.A = 0 Then
                                    .setMaskData(intColorIndex, 1)
                                Else
                                    .setMaskData(intColorIndex, 0)
                                End If
                            Next
                        Next
                    ' Reached for 24 bits, including promoted images, and for every other depth,
                    ' all of which are stored as 32 bits.
                    Case Else
                        If .IHBitCount = 24 Then
                            .BIBitCnts = 24
                        Else
                            .BIBitCnts = 32
                        End If
                        ' The true-colour branch copies Color values with their alpha and still
                        ' builds a mask from alpha 0.
                        .setIconColorSize((intIconImageSize), True)
                        .setMaskDataSize(intIconImageSize)
                        For intSizeY = 0 To intIconSizeY - 1
                            For intSizeX = 0 To intIconSizeX - 1
                                rgb = bmpPng.GetPixel(intSizeX, intSizeY)
                                intColorIndex = (intIconSizeY - intSizeY - 1) * intIconSizeX + intSizeX
                                .setIconColor(intColorIndex, rgb)
                                If rgb.A = 0 Then
                                    .setMaskData(intColorIndex, 1)
                                Else
                                    .setMaskData(intColorIndex, 0)
                                End If
                            Next
                        Next
                End Select
                ' Stream and bitmap are released only here, after the last GetPixel call, because
                ' GDI+ reads from the stream while the Bitmap is alive.
                m.Close()
                bmpPng.Dispose()
                ' Only 32-bit images are flagged as having an alpha channel. A PNG promoted to 24
                ' bits is not.
                If .IHBitCount = 32 Then
                    .SupportsAlpha = True
                Else
                    .SupportsAlpha = False
                End If

            Else 'Not png compressed

                ' DIB Data
                '==========================
                ' PaletteData
                ' ColorData
                ' MaskData
                '==========================

                If iri.cx >= 256 OrElse iri.cy >= 256 Then
                    .IHWidth = 0 'Width, in pixels, of the image 
                    .IHHeight = 0     'Height, in pixels, of the image 
                Else
                    .IHWidth = iri.cx 'Width, in pixels, of the image 
                    .IHHeight = iri.cy     'Height, in pixels, of the image 
                End If
                .IHColorCnt = 0     'Number of colors in image (0 if >=8bpp)
                .IHReserved1 = 0    'Reserved (must be 0) 
                .IHPlanes = 1    'Color Planes (must be 1) 
                ' Provisional value from the directory entry. The depth switch below replaces it
                ' with a size computed from the header.
                .IHIcoDIBSize = iri.size    'How many bytes in this resource? 
                .IHIcoDIBOffset = 22
                '上記の４バイトをベースに書き込み先のポインタを進める。
                'マーシャリングを使うことにより、2進数を変換せずに読み込める。
                If iri.size < 40 Then frmicn.FHResourceCount -= 1 : Exit Sub
                ' Reads the 40-byte BITMAPINFOHEADER field by field: three Int32, two Int16, then
                ' six Int32. Each read advances intOffset, so it ends at the palette or, for 24
                ' and 32 bits, at the colour rows.
                .BISize = System.Runtime.InteropServices.Marshal.ReadInt32(hinst, intOffset)
                intOffset = intOffset + 4
                .BIWidth = System.Runtime.InteropServices.Marshal.ReadInt32(hinst, intOffset)
                intOffset = intOffset + 4
                .BIHeight = System.Runtime.InteropServices.Marshal.ReadInt32(hinst, intOffset)
                intOffset = intOffset + 4
                .BIPlanes = System.Runtime.InteropServices.Marshal.ReadInt16(hinst, intOffset)
                intOffset = intOffset + 2
                .BIBitCnts = System.Runtime.InteropServices.Marshal.ReadInt16(hinst, intOffset)
                intOffset = intOffset + 2
                .BICompression = System.Runtime.InteropServices.Marshal.ReadInt32(hinst, intOffset)
                intOffset = intOffset + 4
                .BISizeImage = System.Runtime.InteropServices.Marshal.ReadInt32(hinst, intOffset)
                intOffset = intOffset + 4
                .BIXPelsPerMeter = System.Runtime.InteropServices.Marshal.ReadInt32(hinst, intOffset)
                intOffset = intOffset + 4
                .BIYPelsPerMeter = System.Runtime.InteropServices.Marshal.ReadInt32(hinst, intOffset)
                intOffset = intOffset + 4
                .BIColorUsed = System.Runtime.InteropServices.Marshal.ReadInt32(hinst, intOffset)
                intOffset = intOffset + 4
                .BIColorImportant = System.Runtime.InteropServices.Marshal.ReadInt32(hinst, intOffset)
                intOffset = intOffset + 4

                ' Mask row stride is one bit per pixel, rounded up to whole bytes, then to a
                ' multiple of 4. For example, width 20 gives 2 bytes, then 3, then 4.
                intByteImage = .BIWidth \ 8
                If .BIWidth Mod 8 <> 0 Then intByteImage = intByteImage + 1
                If intByteImage Mod 4 <> 0 Then intByteImage = intByteImage + (4 - (intByteImage Mod 4))
                ' Mask size is the stride times the real height, half of BIHeight. For example,
                ' width 20 and BIHeight 40 give 4 × 20 = 80 bytes.
                intMaskSize = CInt(.BIHeight / 2 * intByteImage)
                ' Each case recomputes the colour row stride, padded to 4 bytes, and sets
                ' IHIcoDIBSize as header plus palette plus colour rows plus mask. The constants
                ' 1064, 104 and 48 are 40 plus a palette of 1024, 64 or 8 bytes.
                Select Case .BIBitCnts

                    Case 32

                        .PngCompressed = False
                        .IHBitCount = .BIBitCnts
                        ' 32-bit rows are width × 4 bytes and need no padding. For example, 32 ×
                        ' 32 gives 40 + 4096 + 128 = 4264.
                        .IHIcoDIBSize = 40 + .BIHeight / 2 * .BIWidth * 4 + intMaskSize
                        .BIBitCnts = .BIBitCnts
                        .BISizeImage = .BIHeight / 2 * .BIWidth * 4 + intMaskSize


                    Case 24
                        .PngCompressed = False
                        .IHBitCount = 24
                        intByteImage = 0
                        ' Three bytes per pixel, padded. For example, width 10 gives 30 bytes,
                        ' rounded to 32.
                        intByteImage = .BIWidth * 3
                        If intByteImage Mod 4 <> 0 Then intByteImage = intByteImage + (4 - (intByteImage Mod 4))
                        .IHIcoDIBSize = 40 + (.BIHeight / 2 * intByteImage) + intMaskSize
                        .BIBitCnts = 24
                        .BISizeImage = (.BIHeight / 2 * intByteImage) + intMaskSize


                    Case 8
                        .PngCompressed = False
                        .IHBitCount = 8
                        intByteImage = 0
                        intByteImage = .BIWidth
                        If intByteImage Mod 4 <> 0 Then intByteImage = intByteImage + (4 - (intByteImage Mod 4))
                        ' For example, 32 × 32 at 8 bits: rows of 32 bytes, so 1064 + 32 × 32 + 32
                        ' × 4 = 2216.
                        .IHIcoDIBSize = 1064 + (.BIHeight / 2 * intByteImage) + intMaskSize
                        .BIBitCnts = 8
                        .BISizeImage = (.BIHeight / 2 * intByteImage) + intMaskSize


                    Case 4
                        .PngCompressed = False
                        .IHBitCount = 4
                        intByteImage = 0
                        ' Two pixels per byte, rounded up for an odd width, then padded to 4. For
                        ' example, width 10 gives 5 bytes, then 8.
                        intByteImage = .BIWidth \ 2
                        If .BIWidth Mod 2 <> 0 Then intByteImage = intByteImage + 1
                        If intByteImage Mod 4 <> 0 Then intByteImage = intByteImage + (4 - (intByteImage Mod 4))
                        .IHIcoDIBSize = 104 + (.BIHeight / 2 * intByteImage) + intMaskSize
                        .BIBitCnts = 4
                        .BISizeImage = (.BIHeight / 2 * intByteImage) + intMaskSize


                    ' Any depth not listed, such as 16, is treated as 1 bit from here on, because
                    ' BIBitCnts is overwritten with 1.
                    Case Else
                        .PngCompressed = False
                        .IHBitCount = 1
                        intByteImage = 0
                        intByteImage = .BIWidth \ 8
                        If .BIWidth Mod 8 <> 0 Then intByteImage = intByteImage + 1
                        If intByteImage Mod 4 <> 0 Then intByteImage = intByteImage + (4 - (intByteImage Mod 4))
                        .IHIcoDIBSize = 48 + (.BIHeight / 2 * intByteImage) + intMaskSize
                        .BIBitCnts = 1
                        .BISizeImage = (.BIHeight / 2 * intByteImage) + intMaskSize
                End Select

                ' Rejects images whose header promises more data than the resource holds, before
                ' any palette or pixel byte is read. The count is lowered again because nothing
                ' will be added.
                If Not DibDataFits(.BIWidth, .BIHeight, .BIBitCnts, iri.size) Then
                    frmicn.FHResourceCount -= 1
                    Exit Sub
                End If

                Select Case .BIBitCnts

                    Case 1
                        intColorIndex = 0
                    Case 4
                        intColorIndex = 1
                    Case 8
                        intColorIndex = 2
                    Case 24
                        intColorIndex = 3
                    Case Else
                        intColorIndex = 4
                End Select
                ' The key uses the header's width and half its height, so DIB and PNG images of
                ' the same size and depth collide in the duplicate check.
                .IconFormatText = CStr(.BIWidth) + "×" + CStr(.BIHeight / 2) + Module1.strIconFormatText(intColorIndex)

                ' Same duplicate rule as the PNG path, applied before palette and pixel reads.
                If ReferenceEquals(frmicn.Icons, Nothing) = False Then
                    If frmicn.Icons.Contains(.IconFormatText) = True Then
                        frmicn.FHResourceCount -= 1
                        Exit Sub
                    End If
                End If
                Select Case .BIBitCnts

                    ' Palette entries are 4-byte RGBQUAD records in order blue, green, red,
                    ' reserved. A full table of 2, 16 or 256 entries is always read, and
                    ' BIColorUsed is not consulted. 24- and 32-bit images have no palette and read
                    ' no bytes here.
                    Case 1                 ' 2 colors
                        .setPaletteSize(1)
                        For i = 0 To 1
                            .setPaletteBlue(i, System.Runtime.InteropServices.Marshal.ReadByte(hinst, intOffset))
                            intOffset = intOffset + 1
                            .setPaletteGreen(i, System.Runtime.InteropServices.Marshal.ReadByte(hinst, intOffset))
                            intOffset = intOffset + 1
                            .setPaletteRed(i, System.Runtime.InteropServices.Marshal.ReadByte(hinst, intOffset))
                            intOffset = intOffset + 1
                            .setPaletteReserved(i, System.Runtime.InteropServices.Marshal.ReadByte(hinst, intOffset))
                            intOffset = intOffset + 1
                        Next i

                    Case 4                  ' 16 colors
                        .setPaletteSize(15)
                        For i = 0 To 15
                            .setPaletteBlue(i, System.Runtime.InteropServices.Marshal.ReadByte(hinst, intOffset))
                            intOffset = intOffset + 1
                            .setPaletteGreen(i, System.Runtime.InteropServices.Marshal.ReadByte(hinst, intOffset))
                            intOffset = intOffset + 1
                            .setPaletteRed(i, System.Runtime.InteropServices.Marshal.ReadByte(hinst, intOffset))
                            intOffset = intOffset + 1
                            .setPaletteReserved(i, System.Runtime.InteropServices.Marshal.ReadByte(hinst, intOffset))
                            intOffset = intOffset + 1
                        Next i

                    Case 8                  ' 256 colors
                        .setPaletteSize(255)
                        For i = 0 To 255
                            .setPaletteBlue(i, System.Runtime.InteropServices.Marshal.ReadByte(hinst, intOffset))
                            intOffset = intOffset + 1
                            .setPaletteGreen(i, System.Runtime.InteropServices.Marshal.ReadByte(hinst, intOffset))
                            intOffset = intOffset + 1
                            .setPaletteRed(i, System.Runtime.InteropServices.Marshal.ReadByte(hinst, intOffset))
                            intOffset = intOffset + 1
                            .setPaletteReserved(i, System.Runtime.InteropServices.Marshal.ReadByte(hinst, intOffset))
                            intOffset = intOffset + 1
                        Next i
                End Select
                If .IHBitCount = 32 Then
                    .SupportsAlpha = True
                Else
                    .SupportsAlpha = False
                End If


                ' From here intOffset sits at the first colour row, the bottom row. Rows are
                ' stored in the order read, which is bottom-up, matching the PNG path.
                intIconImageSize = 0
                Select Case .BIBitCnts
                    Case 1
                        intIconImageSize = CInt(.BIHeight / 2 * .BIWidth)
                        .setIconColorSize((intIconImageSize), False)

                        ' When width is a multiple of 32, each row is exactly width / 8 bytes, a
                        ' multiple of 4, so there is no padding. The whole plane can be read as
                        ' one run.
                        Select Case .BIWidth Mod 32
                            Case 0
                                For intSizeX = 0 To (intIconImageSize / 8) - 1
                                    byBit2 = 0

                                    byBit2 = System.Runtime.InteropServices.Marshal.ReadByte(hinst, intOffset)
                                    intOffset += 1

                                    For bitIndex = 0 To 7
                                        bystmp = 0
                                        ' A Byte shift stays 8 bits wide, so shifting left by
                                        ' bitIndex and then right by 7 isolates bit 7 − bitIndex,
                                        ' most significant first. For example, 160 (10100000)
                                        ' gives 1, 0, 1, 0, … for bitIndex 0, 1, 2, 3.
                                        bystmp = byBit2 << (bitIndex And 7)
                                        bystmp = bystmp >> 7
                                        .setIconColor(intSizeX * 8 + bitIndex, bystmp)
                                    Next
                                Next
                            Case Else
                                ' Per-row layout: intByteImage data bytes, intPinPoint padding
                                ' bytes to skip, and intColorKey used bits in the last byte. For
                                ' example, width 20 gives 3 bytes, 1 padding byte and 4 bits.
                                intByteImage = 0
                                intByteImage = .BIWidth \ 8
                                If .BIWidth Mod 8 <> 0 Then intByteImage = intByteImage + 1
                                If intByteImage Mod 4 <> 0 Then intPinPoint = 4 - (intByteImage Mod 4) Else intPinPoint = 0
                                intColorKey = .BIWidth Mod 8

                                For intSizeY = 0 To .BIHeight / 2 - 1
                                    For intSizeX = 0 To intByteImage - 1
                                        byBit2 = 0
                                        byBit2 = System.Runtime.InteropServices.Marshal.ReadByte(hinst, intOffset)
                                        intOffset += 1
                                        ' Every byte but the last yields 8 pixels. The last yields
                                        ' only width mod 8 pixels, or 8 when the width is a
                                        ' multiple of 8, so pixel indices never run into the next
                                        ' row.
                                        If intSizeX < intByteImage - 1 OrElse intColorKey = 0 Then
                                            intColor = 7
                                        Else
                                            intColor = intColorKey - 1
                                        End If
                                        For bitIndex = 0 To intColor
                                            bystmp = 0
                                            bystmp = byBit2 << (bitIndex And 7)
                                            bystmp = bystmp >> 7
                                            .setIconColor(intSizeY * .BIWidth + intSizeX * 8 + bitIndex, bystmp)
                                        Next
                                    Next
                                    ' Padding bytes are read only to advance the cursor. Their
                                    ' values are discarded.
                                    For intSizeX = 0 To intPinPoint - 1
                                        byBit2 = System.Runtime.InteropServices.Marshal.ReadByte(hinst, intOffset)
                                        intOffset += 1
                                    Next
                                Next
                        End Select
                    ' intIconImageSize here counts bytes, two pixels each, so the colour array is
                    ' sized to twice that.
                    Case 4
                        intIconImageSize = CInt(.BIHeight / 2 * .BIWidth / 2)
                        .setIconColorSize((intIconImageSize * 2), False)

                        ' A width that is a multiple of 16 leaves each row a multiple of 4 bytes.
                        ' Other widths, even multiples of 8, go through the per-row branch with a
                        ' padding count that may be 0.
                        Select Case .BIWidth Mod 16
                            Case 0
                                For intSizeX = 0 To intIconImageSize - 1
                                    byBit2 = 0
                                    highNibble = 0
                                    lowNibble = 0
                                    byBit2 = System.Runtime.InteropServices.Marshal.ReadByte(hinst, intOffset)
                                    intOffset += 1
                                    ' The left pixel is the high nibble. Shifting left then right
                                    ' by 4 within a Byte clears the high bits to leave the right
                                    ' pixel.
                                    lowNibble = byBit2 << 4
                                    lowNibble = lowNibble >> 4
                                    highNibble = byBit2 >> 4
                                    .setIconColor(intSizeX * 2, highNibble)
                                    .setIconColor(intSizeX * 2 + 1, lowNibble)
                                Next
                            Case Else
                                intByteImage = 0
                                ' For example, width 10 gives 5 bytes per row and 3 padding bytes.
                                ' The odd-width test below drops the unused low nibble of each
                                ' row's last byte.
                                intByteImage = .BIWidth \ 2
                                If .BIWidth Mod 2 <> 0 Then intByteImage = intByteImage + 1
                                If intByteImage Mod 4 <> 0 Then intPinPoint = 4 - (intByteImage Mod 4) Else intPinPoint = 0
                                intColor = .BIWidth Mod 2

                                For intSizeY = 0 To .BIHeight / 2 - 1
                                    For intSizeX = 0 To intByteImage - 1
                                        byBit2 = 0
                                        highNibble = 0
                                        lowNibble = 0
                                        byBit2 = System.Runtime.InteropServices.Marshal.ReadByte(hinst, intOffset)
                                        intOffset += 1
                                        highNibble = byBit2 >> 4
                                        .setIconColor(intSizeY * .BIWidth + intSizeX * 2, highNibble)
                                        If intSizeX < intByteImage - 1 OrElse intColor <> 1 Then
                                            lowNibble = byBit2 << 4
                                            lowNibble = lowNibble >> 4

                                            .setIconColor(intSizeY * .BIWidth + intSizeX * 2 + 1, lowNibble)
                                        End If
                                    Next
                                    For intSizeX = 0 To intPinPoint - 1
                                        byBit4 = System.Runtime.InteropServices.Marshal.ReadByte(hinst, intOffset)
                                        intOffset += 1
                                    Next
                                Next
                        End Select
                    ' One index byte per pixel. A width that is a multiple of 4 needs no padding,
                    ' so all pixels are read as one run.
                    Case 8
                        intIconImageSize = CInt(.BIHeight / 2 * .BIWidth)
                        .setIconColorSize((intIconImageSize), False)

                        Select Case .BIWidth Mod 4
                            Case 0
                                For intSizeY = 0 To intIconImageSize - 1
                                    byBit4 = System.Runtime.InteropServices.Marshal.ReadByte(hinst, intOffset)
                                    intOffset += 1
                                    .setIconColor(intSizeY, byBit4)
                                Next
                            Case Else
                                ' Padding count for the other widths. For example, width 10 gives
                                ' 2 bytes skipped after each row.
                                intColorKey = 4 - (.BIWidth Mod 4)
                                For intSizeY = 0 To .BIHeight / 2 - 1
                                    For intSizeX = 0 To .BIWidth - 1
                                        byBit4 = System.Runtime.InteropServices.Marshal.ReadByte(hinst, intOffset)
                                        intOffset += 1
                                        .setIconColor(intSizeY * .BIWidth + intSizeX, byBit4)
                                    Next
                                    For intSizeX = 0 To intColorKey - 1
                                        byBit3 = System.Runtime.InteropServices.Marshal.ReadByte(hinst, intOffset)
                                        intOffset += 1
                                    Next
                                Next
                        End Select
                    Case Else '24,32
                        intIconImageSize = CInt(.BIHeight / 2 * .BIWidth)
                        .setIconColorSize((intIconImageSize), True)

                        Select Case .BIBitCnts
                            Case 24
                                intByteImage = 0
                                intByteImage = 3 * .BIWidth
                                ' For example, width 10 gives 30 bytes per row, so 2 padding bytes
                                ' are skipped after each row.
                                If intByteImage Mod 4 <> 0 Then intPinPoint = 4 - (intByteImage Mod 4) Else intPinPoint = 0
                                For intSizeY = 0 To .BIHeight / 2 - 1
                                    For intSizeX = 0 To .BIWidth - 1
                                        byte1 = System.Runtime.InteropServices.Marshal.ReadByte(hinst, intOffset)
                                        intOffset += 1
                                        byte2 = System.Runtime.InteropServices.Marshal.ReadByte(hinst, intOffset)
                                        intOffset += 1
                                        byte3 = System.Runtime.InteropServices.Marshal.ReadByte(hinst, intOffset)
                                        intOffset += 1

                                        ' 24-bit pixels carry no alpha, so they are stored opaque.
                                        ' Transparency then comes only from the mask.
                                        byte4 = 255
                                        .setIconColor(intSizeY * .BIWidth + intSizeX, System.Drawing.Color.FromArgb(byte4, byte3, byte2, byte1))
                                    Next
                                    For intSizeX = 0 To intPinPoint - 1
                                        byte4 = System.Runtime.InteropServices.Marshal.ReadByte(hinst, intOffset)
                                        intOffset += 1
                                    Next
                                Next
                            Case 32
                                ' 32-bit pixels are stored B, G, R, A with no row padding. They
                                ' are passed to FromArgb as alpha, red, green, blue.
                                For intSizeY = 0 To intIconImageSize - 1
                                    byte1 = System.Runtime.InteropServices.Marshal.ReadByte(hinst, intOffset)
                                    intOffset += 1
                                    byte2 = System.Runtime.InteropServices.Marshal.ReadByte(hinst, intOffset)
                                    intOffset += 1
                                    byte3 = System.Runtime.InteropServices.Marshal.ReadByte(hinst, intOffset)
                                    intOffset += 1
                                    byte4 = System.Runtime.InteropServices.Marshal.ReadByte(hinst, intOffset)
                                    intOffset += 1
                                    .setIconColor(intSizeY, System.Drawing.Color.FromArgb(byte4, byte3, byte2, byte1))
                                Next
                        End Select
                End Select


                ' The AND mask follows the colour rows directly. It uses one bit per pixel, most
                ' significant bit first, with 1 meaning transparent.
                .setMaskDataSize(CInt(.BIHeight / 2 * .BIWidth))
                Select Case .BIWidth Mod 32
                    ' With a width that is a multiple of 32, mask rows carry no padding, so the
                    ' whole mask of height × width / 8 bytes is read as one run.
                    Case 0

                        ' Mask byte count for the single run. For example, 32 × 32 gives 32 × 32 /
                        ' 8 = 128 bytes.
                        intIconImageSize = CInt(.BIHeight / 2 * .BIWidth / 8)
                        For intSizeY = 0 To intIconImageSize - 1
                            byBit = System.Runtime.InteropServices.Marshal.ReadByte(hinst, intOffset)
                            intOffset += 1
                            For bitIndex = 0 To 7
                                bystmpth = byBit << (bitIndex And 7)
                                .setMaskData(intSizeY * 8 + bitIndex, bystmpth >> 7)
                            Next
                        Next
                    Case Else

                        intByteImage = 0
                        ' Same row layout as the 1-bit colour plane: whole bytes, then
                        ' intLeastBits bits in the last byte, then padding. For example, width 48
                        ' gives 6 bytes, 0 spare bits and 2 padding bytes.
                        intByteImage = .BIWidth \ 8
                        If .BIWidth Mod 8 <> 0 Then intByteImage = intByteImage + 1

                        intLeastBits = .BIWidth Mod 8
                        If intByteImage Mod 4 <> 0 Then intPinPoint = 4 - (intByteImage Mod 4) Else intPinPoint = 0
                        For intSizeY = 0 To .BIHeight / 2 - 1
                            For intSizeX = 0 To intByteImage - 1
                                ' The last byte of a row only fills width mod 8 mask entries,
                                ' which keeps each row's entries inside its own block of width
                                ' indices.
                                If intSizeX < intByteImage - 1 OrElse intLeastBits = 0 Then
                                    byte1 = System.Runtime.InteropServices.Marshal.ReadByte(hinst, intOffset)
                                    intOffset += 1

                                    For bitIndex = 0 To 7
                                        bystmpth = byte1 << (bitIndex And 7)
                                        .setMaskData(intSizeY * .BIWidth + intSizeX * 8 + bitIndex, bystmpth >> 7)
                                    Next
                                Else
                                    byte1 = System.Runtime.InteropServices.Marshal.ReadByte(hinst, intOffset)
                                    intOffset += 1

                                    For intByteOfset = 0 To intLeastBits - 1
                                        bystmpth = byte1 << (intByteOfset And 7)
                                        .setMaskData(intSizeY * .BIWidth + intSizeX * 8 + intByteOfset, bystmpth >> 7)
                                    Next

                                End If
                            Next
                            ' Skips the row's padding so the next row starts on its 4-byte
                            ' boundary.
                            For intSizeX = 0 To intPinPoint - 1
                                byte2 = System.Runtime.InteropServices.Marshal.ReadByte(hinst, intOffset)
                                intOffset += 1
                            Next


                        Next
                End Select
            End If
        End With
        ' Reached only when every check passed, so the format helpers get only keys that are about
        ' to be added.
        Call IconFormatTextAdd(icn.IconFormatText)
        Call IconFormatTextSelect(icn.IconFormatText, True)

        With frmicn
            ' The collection is created lazily on the first successful image. That is why the
            ' duplicate checks above first test it for Nothing.
            If ReferenceEquals(.Icons, Nothing) = True Then
                .Icons = New Collection
            End If

            ' Renders the decoded arrays into the icon's own bitmap buffer before the icon is
            ' stored.
            .IconToBitmap(icn, icn.bmpBuffer)

            ' Collection.Add throws on a key that already exists. The earlier duplicate checks
            ' ensure this key is new.
            .Icons.Add(icn, icn.IconFormatText)
            ' For the first icon in the collection, strCurrentIcon is set from the form's
            ' IconFormatText.
            If Icons.Count = 1 Then
                strCurrentIcon = .IconFormatText
            End If
            ' Starts an undo history keyed by the icon's text and bit count. The local reference
            ' is then released, leaving the collection as its holder.
            .RedoUndoInit(icn.IconFormatText, icn.BIBitCnts)
            icn = Nothing

        End With
    End Sub

    ''' <summary>
    ''' True when resourceSize holds a 40-byte header, the palette, and the colour and mask rows,
    ''' with both strides rounded up to 4 bytes. Long arithmetic keeps large sizes from overflowing.
    ''' For example, width 32, height 64 at 4 bits: 32 rows, colour stride ((128 + 31) \ 32) * 4 = 16,
    ''' mask stride 4, palette 64, so 40 + 64 + 512 + 128 = 744 bytes.
    ''' </summary>
    Private Shared Function DibDataFits(ByVal width As Integer, ByVal height As Integer, ByVal bitCount As Integer, ByVal resourceSize As Integer) As Boolean
        ' Zero or negative sizes can't be laid out, so such a header is rejected.
        If width <= 0 OrElse height <= 0 Then Return False
        ' height is BIHeight, colour plus mask, so halving rounded up gives the row count of each
        ' plane. For example, 64 gives 32.
        Dim rows As Long = (CLng(height) + 1) \ 2
        ' Both strides round a row's bit count up to a whole 32-bit unit. For example, width 20 at
        ' 24 bits gives (480 + 31) \ 32 = 15 units, or 60 bytes.
        Dim colorStride As Long = ((CLng(width) * bitCount + 31) \ 32) * 4
        Dim maskStride As Long = ((CLng(width) + 31) \ 32) * 4
        Dim paletteBytes As Long = 0
        ' Only the paletted depths add a table of 4 bytes per entry. Any other bit count adds
        ' none.
        Select Case bitCount
            Case 1
                paletteBytes = 8
            Case 4
                paletteBytes = 64
            Case 8
                paletteBytes = 1024
        End Select
        ' The total matches the layout the reader walks: header, palette, colour rows, then mask
        ' rows. The image fits only if that total is at most the resource size.
        Dim required As Long = 40 + paletteBytes + rows * colorStride + rows * maskStride
        Return required <= resourceSize
    End Function


End Class
