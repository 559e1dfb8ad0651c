Option Explicit On

Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports MiroTo.IconForm

Partial Friend Class IconForm
	Inherits System.Windows.Forms.Form
	
	
	''' <summary>
	''' Reads one icon image that starts at intOffset in mems, builds a MyIcon from it, stores it in
	''' frmicn.Icons keyed by its format text, and returns how many bytes the entry occupies.
	''' hReader must already be at intOffset, because eight bytes are read through it at once. The
	''' code seeks mems and then reads through hReader, so it relies on hReader reading from mems.
	''' PNG data is decoded through a Bitmap; any other data is parsed as a bitmap header followed
	''' by palette, colour and mask data.
	''' </summary>
	Friend Function CreateIconfromStream(ByRef frmicn As IconForm, ByRef mems As System.IO.MemoryStream, ByRef hReader As System.IO.BinaryReader, ByVal intOffset As Integer, ByRef IconEntry As ICON_ENTRY) As Integer
		Dim MyIcnI As New MyIcon
		Dim blnInit As Boolean = True
		Dim intTemp As Integer
		Dim intBytesDelta As Integer
		
		' These are ICO file header values (reserved 0, type 1 = icon). The count is raised for
		' every call and lowered again when the image turns out to be a duplicate.
		frmicn.FHReserved = 0
		frmicn.FHResourceType = 1
		frmicn.FHResourceCount += 1
		With MyIcnI
			Dim intHeadreader As Integer = intOffset
			Dim pngByte(7) As Byte
			Dim PngHChecker As Integer
			' Reading the 8-byte signature moves the stream forward, so both branches below seek
			' back to intOffset before reading the image itself.
			For PngHChecker = 0 To 7
				pngByte(PngHChecker) = hReader.ReadByte
			Next
			' These are the standard PNG file signature bytes.
			If pngByte(0) = 137 AndAlso pngByte(1) = 80 AndAlso pngByte(2) = 78 AndAlso pngByte(3) = 71 AndAlso pngByte(4) = 13 AndAlso pngByte(5) = 10 AndAlso pngByte(6) = 26 AndAlso pngByte(7) = 10 Then
				Dim imgbytrd As Integer
				intHeadreader = intOffset
				mems.Seek(intHeadreader, System.IO.SeekOrigin.Begin)
				.PngCompressed = True
				' The read is limited to the bytes left in mems and is never negative. For
				' example, BytesInRes 5000 with only 3000 bytes left after the offset reads 3000
				' bytes. intBytesDelta still takes the unclamped BytesInRes.
				Dim intPngBytes As Integer = CInt(Math.Max(0L, Math.Min(CLng(IconEntry.BytesInRes), mems.Length - intHeadreader)))
				Dim byaryTmg(intPngBytes - 1) As Byte
				mems.Read(byaryTmg, 0, intPngBytes)
				intBytesDelta = IconEntry.BytesInRes
				Dim mems_pic As New System.IO.MemoryStream(byaryTmg)
				mems_pic.Flush()
				' The Bitmap reads from mems_pic for as long as it lives, so mems_pic is closed
				' only after the last GetPixel call below.
				Dim bmpPic As New Bitmap(mems_pic, False)
				Dim col As New Collection
				Dim bmpRect As New Rectangle(0, 0, bmpPic.Width, bmpPic.Height)
				' The directory's bit count is kept only if it is a depth this code writes.
				' Otherwise 8 is a first guess that the colour count can later raise to 32.
				If IconEntry.BitCount = 1 OrElse IconEntry.BitCount = 4 OrElse IconEntry.BitCount = 8 OrElse IconEntry.BitCount = 24 OrElse IconEntry.BitCount = 32 Then
					.IHBitCount = IconEntry.BitCount
				Else
					.IHBitCount = 8
				End If
				' Maps the depth to an index into strIconFormatText: 1→0, 4→1, 8→2, 24→3, and
				' anything else (32)→4.
				Dim formatTextIndex As Integer
				Select Case .IHBitCount
					Case 1
						formatTextIndex = 0
						
					Case 4
						formatTextIndex = 1
					Case 8
						formatTextIndex = 2
					Case 24
						formatTextIndex = 3
					Case Else
						formatTextIndex = 4
				End Select
				' The format text is width×height plus the depth suffix, and it is also the key in
				' frmicn.Icons. Two images with the same size and depth therefore get the same
				' key.
				.IconFormatText = bmpPic.Width & "×" & bmpPic.Height & strIconFormatText(formatTextIndex)
				' On a duplicate key the count increment is undone and the stream is moved past
				' the whole entry. The jump to Done skips adding the image but still returns
				' intBytesDelta.
				If Not frmicn.Icons Is Nothing Then
					If frmicn.Icons.Contains(.IconFormatText) Then
						frmicn.FHResourceCount -= 1
						bmpPic.Dispose()
						mems.Seek(intOffset + intBytesDelta, System.IO.SeekOrigin.Begin)
						GoTo Done
					End If
				End If
				Select Case .IHBitCount
					Case 1, 4, 8
						' Locking as Format32bppArgb gives every source format the same 4-byte
						' BGRA layout, so distinct colours can be counted from one byte array.
						Dim bmpdt As System.Drawing.Imaging.BitmapData = bmpPic.LockBits(bmpRect, ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb)
						Dim bmparray As Integer = (bmpdt.Height * bmpdt.Stride)
						Dim byayrgba(bmparray - 1) As Byte
						'インデックス化したビットマップを復元。
						Marshal.Copy(bmpdt.Scan0, byayrgba, 0, bmparray)
						Dim intbytA As Integer
						Dim intbytB As Integer
						Dim intbytG As Integer
						Dim intbytR As Integer
						Dim pixcolor As Color
						Dim intRecorder As Integer
						' The step is Stride/Width truncated, which is 4 for this 32bpp lock, so
						' each pass visits one pixel.
						For intRecorder = 0 To bmparray - 1 Step Fix(bmpdt.Stride / bmpdt.Width)
							'ピクセルあたり４バイト（Width * 4 Byte = Stride）
							'つまり左からバイトの順番が、BGRA、BGRA・・・。
							intbytB = byayrgba(intRecorder + 0)
							intbytG = byayrgba(intRecorder + 1)
							intbytR = byayrgba(intRecorder + 2)
							intbytA = byayrgba(intRecorder + 3)
							pixcolor = Color.FromArgb(intbytA, intbytR, intbytG, intbytB)
							' The key holds only R, G and B, so pixels that differ only in alpha
							' share the alpha of the first one seen. Insertion order sets the
							' palette order used below.
							Dim mkey As String = intbytR & "," & intbytG & "," & intbytB
							If Not col.Contains(mkey) Then
								col.Add(pixcolor, mkey)

							End If
						Next
						bmpPic.UnlockBits(bmpdt)
						' More than 256 distinct colours cannot fit any palette, so the image is
						' stored as 32-bit.
						If col.Count > 256 Then .IHBitCount = 32
				End Select
				' In an icon DIB, BIHeight covers both the colour and mask bitmaps, so it is twice
				' the image height. For example, a 32×32 image gives BIHeight 64.
				.BISize = 40
				.BIWidth = bmpPic.Width
				.BIHeight = bmpPic.Height * 2
				.BIPlanes = 1
				.BIBitCnts = .IHBitCount
				Dim iconHeight As Integer
				iconHeight = .BIHeight / 2
				Dim iconWidth As Integer
				iconWidth = .BIWidth
				imgbytrd = iconHeight * iconWidth
				Select Case .IHBitCount
					Case 1, 4, 8
						Dim pixcolor As Color
						' The flag is False here, where palette indices are stored, and True
						' below, where Color values are stored.
						.setIconColorSize(imgbytrd, False)
						' The palette size is passed as the highest index, 2^n−1 (255 for 8 bits).
						' The bitmap branch below uses the same convention.
						.setPaletteSize((2 ^ .IHBitCount) - 1)
						'カラーパレットを作成。
						.setMaskDataSize(imgbytrd)
						Dim i As Integer
						' Collection items are 1-based, so item i fills palette slot i−1. Colours
						' beyond the palette length are not stored.
						For i = 1 To Math.Min(col.Count, CInt(.getPaletteSize()) + 1)
							Dim cc As Color = col(i)
							pixcolor = cc
							.setPaletteBlue(i - 1, pixcolor.B)
							.setPaletteGreen(i - 1, pixcolor.G)
							.setPaletteRed(i - 1, pixcolor.R)
							.setPaletteReserved(i - 1, pixcolor.A)
						Next
						Dim intIcoY As Integer
						Dim intIcoX As Integer
						For intIcoY = 0 To iconHeight - 1
							For intIcoX = 0 To iconWidth - 1
								pixcolor = bmpPic.GetPixel(intIcoX, intIcoY)
								' Rows are stored bottom-up, as in a DIB. For example, in a 16×16
								' image, pixel (3,0) goes to (16−0−1)*16+3 = 243.
								intTemp = (iconHeight - intIcoY - 1) * iconWidth + intIcoX
								Dim intCol As Integer = 0
								
								' A linear search for the palette entry with the same RGB. A
								' colour that was not stored keeps index 0.
								For i = 0 To Math.Min(col.Count - 1, CInt(.getPaletteSize()))
									If .getPalette(i).Blue = pixcolor.B AndAlso .getPalette(i).Green = pixcolor.G AndAlso .getPalette(i).Red = pixcolor.R Then
										intCol = i
										Exit For
									End If
								Next
								.setIconColor(intTemp, intCol)
								
								' Fully transparent pixels get mask bit 1; every other pixel gets
								' 0.
								If pixcolor.A = 0 Then
									.setMaskData(intTemp, 1)
								Else
									.setMaskData(intTemp, 0)
								End If
								
							Next
						Next
					' This branch covers images that started as 24 or 32 bits and indexed images
					' promoted to 32 bits above.
					Case Else
						Dim pixcolor As Color
						If .IHBitCount = 24 Then
							.BIBitCnts = 24
						Else
							.BIBitCnts = 32
						End If
						.setIconColorSize(imgbytrd, True)
						.setMaskDataSize(imgbytrd)
						Dim intIcoY As Integer
						Dim intIcoX As Integer
						For intIcoY = 0 To iconHeight - 1
							For intIcoX = 0 To iconWidth - 1
								pixcolor = bmpPic.GetPixel(intIcoX, intIcoY)
								intTemp = (iconHeight - intIcoY - 1) * iconWidth + intIcoX
								.setIconColor(intTemp, pixcolor)
								If pixcolor.A = 0 Then
									.setMaskData(intTemp, 1)
								Else
									.setMaskData(intTemp, 0)
								End If
							Next
						Next
				End Select
				mems_pic.Close()
				bmpPic.Dispose()
				' Only 32-bit images are flagged as carrying alpha.
				If .IHBitCount = 32 Then
					.SupportsAlpha = True
				Else
					.SupportsAlpha = False
				End If
			Else
				' This rewinds past the signature bytes so that the header is read from its first
				' field.
				mems.Seek(intOffset, System.IO.SeekOrigin.Begin)
				' The icon directory encodes a size of 256 as 0, so any side of 256 or more is
				' recorded as 0.
				If IconEntry.Width >= 256 OrElse IconEntry.Height >= 256 Then
					.IHWidth = 0
					.IHHeight = 0
				Else
					.IHWidth = IconEntry.Width
					.IHHeight = IconEntry.Height
				End If
				.IHColorCnt = 0
				.IHReserved1 = 0
				.IHPlanes = 1
				.IHIcoDIBSize = IconEntry.BytesInRes
				' 22 is the 6-byte icon file header plus one 16-byte directory entry, which is
				' where the image data starts in a single-image file.
				.IHIcoDIBOffset = 22
				.BISize = hReader.ReadInt32
				intOffset += 4
				.BIWidth = hReader.ReadInt32
				intOffset += 4
				.BIHeight = hReader.ReadInt32
				intOffset += 4
				.BIPlanes = hReader.ReadInt16
				intOffset += 2
				.BIBitCnts = hReader.ReadInt16
				intOffset += 2
				.BICompression = hReader.ReadInt32
				intOffset += 4
				.BISizeImage = hReader.ReadInt32
				intOffset += 4
				.BIXPelsPerMeter = hReader.ReadInt32
				intOffset += 4
				.BIYPelsPerMeter = hReader.ReadInt32
				intOffset += 4
				.BIColorUsed = hReader.ReadInt32
				intOffset += 4
				.BIColorImportant = hReader.ReadInt32
				intOffset += 4
				' This computes the AND mask's row size: one bit per pixel, rounded up to whole
				' bytes and then to a multiple of 4. For example, width 20 gives 3 bytes, padded
				' to 4. intTemp becomes the total mask size; for 20×20 that is 20*4 = 80.
				Dim rowBytes As Integer
				rowBytes = .BIWidth \ 8
				If .BIWidth Mod 8 <> 0 Then rowBytes += 1
				If rowBytes Mod 4 <> 0 Then
					rowBytes += (4 - (rowBytes Mod 4))
				End If
				intTemp = (.BIHeight / 2) * rowBytes
				Dim formatTextIndex As Integer
				' Size = 40-byte header + palette + padded colour rows + mask. The palette is 1024
				' bytes (256 × 4) for 8 bits, 64 for 4 bits, 8 for 1 bit and none above that,
				' hence 1064, 104 and 48. For 32×32 at 32 bits: 40 + 4096 + 128 = 4264. Any
				' unlisted depth is treated as 1-bit.
				Select Case .BIBitCnts
					Case 32
						.PngCompressed = False
						.IHBitCount = .BIBitCnts
						.IHIcoDIBSize = 40 + ((.BIHeight / 2) * .BIWidth * 4) + intTemp
						.BIBitCnts = .BIBitCnts
						.BISizeImage = ((.BIHeight / 2) * .BIWidth * 4) + intTemp
					Case 24
						.PngCompressed = False
						.IHBitCount = 24
						rowBytes = 0
						rowBytes = .BIWidth * 3
						If rowBytes Mod 4 <> 0 Then
							rowBytes += (4 - (rowBytes Mod 4))
						End If
						.IHIcoDIBSize = 40 + ((.BIHeight / 2) * rowBytes) + intTemp
						.BIBitCnts = 24
						.BISizeImage = ((.BIHeight / 2) * rowBytes) + intTemp
						
					Case 8
						.PngCompressed = False
						.IHBitCount = 8
						rowBytes = 0
						rowBytes = .BIWidth
						If rowBytes Mod 4 <> 0 Then
							rowBytes += (4 - (rowBytes Mod 4))
						End If
						.IHIcoDIBSize = 1064 + ((.BIHeight / 2) * rowBytes) + intTemp
						.BIBitCnts = 8
						.BISizeImage = ((.BIHeight / 2) * rowBytes) + intTemp
						
					Case 4
						.PngCompressed = False
						.IHBitCount = 4
						rowBytes = 0
						rowBytes = .BIWidth \ 2
						
						If .BIWidth Mod 2 <> 0 Then rowBytes += 1
						
						If rowBytes Mod 4 <> 0 Then
							rowBytes += (4 - (rowBytes Mod 4))
						End If
						.IHIcoDIBSize = 104 + ((.BIHeight / 2) * rowBytes) + intTemp
						.BIBitCnts = 4
						.BISizeImage = ((.BIHeight / 2) * rowBytes) + intTemp
					Case Else
						.PngCompressed = False
						.IHBitCount = 1
						rowBytes = 0
						rowBytes = .BIWidth \ 8
						
						If .BIWidth Mod 8 <> 0 Then rowBytes += 1
						
						If rowBytes Mod 4 <> 0 Then
							rowBytes += (4 - (rowBytes Mod 4))
						End If
						.IHIcoDIBSize = 48 + ((.BIHeight / 2) * rowBytes) + intTemp
						.BIBitCnts = 1
						.BISizeImage = ((.BIHeight / 2) * rowBytes) + intTemp
				End Select
				' In this branch the return value is the computed image size, not the directory's
				' BytesInRes.
				intBytesDelta = CInt(.IHIcoDIBSize)
				Select Case .BIBitCnts
					Case 1
						formatTextIndex = 0
					Case 4
						formatTextIndex = 1
					Case 8
						formatTextIndex = 2
					Case 24
						formatTextIndex = 3
					Case Else
						formatTextIndex = 4
				End Select
				.IconFormatText = .BIWidth & "×" & CStr(.BIHeight / 2) & strIconFormatText(formatTextIndex)
				If Not frmicn.Icons Is Nothing Then
					If frmicn.Icons.Contains(.IconFormatText) Then
						frmicn.FHResourceCount -= 1
						' intOffset has already grown by the 40 header bytes, so intHeadreader,
						' which still holds the entry start, is used to skip the entry.
						mems.Seek(intHeadreader + .IHIcoDIBSize, System.IO.SeekOrigin.Begin)
						GoTo Done
					End If
				End If
				' The unpadded colour data, without palette or mask, must fit in the bytes left in
				' the stream. Otherwise the read stops before any palette or pixel is read. For
				' example, 256×256 at 32 bits needs 262144 bytes.
				Dim dblMinPixelBytes As Double = (.BIHeight / 2) * CDbl(.BIWidth) * .BIBitCnts / 8
				If dblMinPixelBytes > CDbl(mems.Length - mems.Position) Then
					Throw New System.IO.EndOfStreamException()
				End If
				' The palette is stored as blue, green, red, reserved quads: 2, 16 or 256 of them.
				' Depths of 24 and 32 have no palette.
				Select Case .BIBitCnts
					Case 1
						.setPaletteSize(1)
						For intTemp = 0 To 1
							.setPaletteBlue(intTemp, hReader.ReadByte)
							intOffset += 1
							.setPaletteGreen(intTemp, hReader.ReadByte)
							intOffset += 1
							.setPaletteRed(intTemp, hReader.ReadByte)
							intOffset += 1
							.setPaletteReserved(intTemp, hReader.ReadByte)
							intOffset += 1
						Next
					Case 4
						.setPaletteSize(15)
						For intTemp = 0 To 15
							.setPaletteBlue(intTemp, hReader.ReadByte)
							intOffset += 1
							.setPaletteGreen(intTemp, hReader.ReadByte)
							intOffset += 1
							.setPaletteRed(intTemp, hReader.ReadByte)
							intOffset += 1
							.setPaletteReserved(intTemp, hReader.ReadByte)
							intOffset += 1
						Next
					Case 8
						.setPaletteSize(255)
						For intTemp = 0 To 255
							.setPaletteBlue(intTemp, hReader.ReadByte)
							intOffset += 1
							.setPaletteGreen(intTemp, hReader.ReadByte)
							intOffset += 1
							.setPaletteRed(intTemp, hReader.ReadByte)
							intOffset += 1
							.setPaletteReserved(intTemp, hReader.ReadByte)
							intOffset += 1
						Next
				End Select
				If .IHBitCount = 32 Then
					.SupportsAlpha = True
				Else
					.SupportsAlpha = False
				End If
				Dim intIconColor As Integer = 0
				Dim padCount As Integer
				
				' Colour data is stored in file order, which is already bottom-up. This matches
				' the flipped layout that the PNG branch writes.
				Select Case .BIBitCnts
					Case 1
						intIconColor = (.BIHeight / 2) * .BIWidth
						.setIconColorSize(intIconColor, False)
						' When the width is a multiple of 32, each 1-bit row fills whole 4-byte
						' units, so the bits can be read as one continuous run. Shifting a Byte
						' left discards the high bits, so (b << k) >> 7 yields bit k counted from
						' the most significant bit.
						Select Case .BIWidth Mod 32
							Case 0
								Dim p3 As Integer
								For p3 = 0 To (intIconColor / 8) - 1
									Dim p2 As Byte = Nothing
									p2 = hReader.ReadByte()
									intOffset += 1
									Dim p1 As Integer
									For p1 = 0 To 7
										Dim p0 As Byte = Nothing
										p0 = p2 << p1
										p0 >>= 7
										.setIconColor(p3 * 8 + p1, p0)
									Next
								Next
							' Each row is read one byte at a time. The last byte holds only width
							' mod 8 pixels, and the row ends with pad bytes that are skipped. For
							' example, width 20 gives 3 bytes per row, 4 pixels in the last byte
							' and 1 pad byte.
							Case Else
								rowBytes = 0
								rowBytes = .BIWidth
								rowBytes = rowBytes \ 8
								
								If .BIWidth Mod 8 <> 0 Then rowBytes += 1
								
								'最後の余白
								If rowBytes Mod 4 <> 0 Then
									padCount = (4 - (rowBytes Mod 4))
								Else
									padCount = 0
								End If
								'余白を除く1行あたりの画素数
								Dim lastBytePixels As Integer = .BIWidth Mod 8
								Dim intY As Integer
								For intY = 0 To (.BIHeight / 2) - 1
									Dim intX As Integer
									For intX = 0 To rowBytes - 1
										Dim p7 As Byte = Nothing
										p7 = hReader.ReadByte()
										intOffset += 1
										
										Dim lastPixelCount As Integer
										If intX < rowBytes - 1 OrElse lastBytePixels = 0 Then
											lastPixelCount = 7
										Else
											lastPixelCount = lastBytePixels - 1
										End If
										Dim intY2 As Integer
										For intY2 = 0 To lastPixelCount
											Dim p8 As Byte = Nothing
											p8 = p7 << intY2
											p8 >>= 7
											.setIconColor((intY * .BIWidth) + (intX * 8) + intY2, p8)
										Next
									Next
									'余白部分
									Dim callx As Integer
									Dim padByte As Byte
									For callx = 0 To padCount - 1
										padByte = hReader.ReadByte()
										intOffset += 1
									Next
								Next
						End Select
					Case 4
						intIconColor = ((.BIHeight / 2) * .BIWidth) / 2
						.setIconColorSize(intIconColor * 2, False)
						' When the width is a multiple of 16, a row is width/2 bytes, which is a
						' multiple of 8, so no padding occurs. The high nibble is the left pixel.
						Select Case .BIWidth Mod 16
							Case 0
								Dim intY As Integer
								For intY = 0 To intIconColor - 1
									Dim p, p1, p9 As Byte
									p = 0
									p1 = 0
									p9 = 0
									p = hReader.ReadByte()
									intOffset += 1
									p9 = p << 4
									p9 >>= 4
									p1 = p >> 4
									.setIconColor(intY * 2, p1)
									.setIconColor(intY * 2 + 1, p9)
								Next
							Case Else
								rowBytes = 0
								rowBytes = .BIWidth \ 2
								If .BIWidth Mod 2 <> 0 Then rowBytes += 1
								
								If rowBytes Mod 4 <> 0 Then
									padCount = (4 - (rowBytes Mod 4))
								Else
									padCount = 0
								End If
								' With an odd width, the low nibble of each row's last byte is not
								' a pixel and is ignored.
								Dim oddWidth As Integer = .BIWidth Mod 2
								Dim intY As Integer
								For intY = 0 To (.BIHeight / 2) - 1
									Dim p, p1, p9 As Byte
									Dim intX As Integer
									For intX = 0 To rowBytes - 1
										p = 0
										p1 = 0
										p9 = 0
										p = hReader.ReadByte()
										intOffset += 1
										p1 = p >> 4
										.setIconColor((intY * .BIWidth) + (intX * 2), p1)
										If intX < rowBytes - 1 OrElse oddWidth <> 1 Then
											p9 = p << 4
											p9 >>= 4
											.setIconColor((intY * .BIWidth) + (intX * 2) + 1, p9)
										End If
									Next
									'余白部分
									Dim callx As Integer
									Dim padByte As Byte
									For callx = 0 To padCount - 1
										padByte = hReader.ReadByte()
										intOffset += 1
									Next
								Next
						End Select
					Case 8
						intIconColor = (.BIHeight / 2) * .BIWidth
						.setIconColorSize(intIconColor, False)
						Select Case .BIWidth Mod 4
							Case 0
								Dim intY As Integer
								For intY = 0 To intIconColor - 1
									Dim p3 As Byte
									p3 = hReader.ReadByte()
									intOffset += 1
									.setIconColor(intY, p3)
								Next
							Case Else
								Dim lastPixelCount As Integer
								' This value is the number of pad bytes per row. For example,
								' width 30 gives 2.
								lastPixelCount = 4 - (.BIWidth Mod 4)
								Dim i3 As Integer
								For i3 = 0 To (.BIHeight / 2) - 1
									Dim i4 As Integer
									For i4 = 0 To .BIWidth - 1
										Dim psix As Byte
										psix = hReader.ReadByte()
										intOffset += 1
										.setIconColor((i3 * .BIWidth) + i4, psix)
									Next
									'余白部分
									Dim callx As Integer
									Dim padByte As Byte
									For callx = 0 To lastPixelCount - 1
										padByte = hReader.ReadByte()
										intOffset += 1
									Next
									
								Next
						End Select
					Case Else
						intIconColor = (.BIHeight / 2) * .BIWidth
						.setIconColorSize(intIconColor, True)
						Select Case .BIBitCnts
							' Pixels are stored as blue, green, red and get alpha 255. For
							' example, width 5 gives 15 bytes per row and 1 pad byte.
							Case 24
								rowBytes = 0
								'24ビット（余白付）
								rowBytes = 3 * .BIWidth
								If rowBytes Mod 4 <> 0 Then
									padCount = (4 - (rowBytes Mod 4))
								Else
									padCount = 0
								End If
								Dim intY As Integer
								For intY = 0 To (.BIHeight / 2) - 1
									Dim p1, p2, p3, p7 As Byte
									Dim intX As Integer
									For intX = 0 To .BIWidth - 1
										p3 = hReader.ReadByte()
										intOffset += 1
										p2 = hReader.ReadByte()
										intOffset += 1
										p1 = hReader.ReadByte()
										intOffset += 1
										p7 = 255
										.setIconColor(intY * .BIWidth + intX, Color.FromArgb(p7, p1, p2, p3))
										
									Next
									'余白部分
									Dim callx As Integer
									Dim padByte As Byte
									For callx = 0 To padCount - 1
										padByte = hReader.ReadByte()
										intOffset += 1
									Next
								Next
							' Rows of 4-byte pixels are always 4-byte aligned, so the data is read
							' as one continuous run.
							Case 32
								'色はピクセルあたり４バイトで、左から順番はBGRA。
								Dim intX As Integer
								For intX = 0 To intIconColor - 1
									Dim p1, p2, p3, p7 As Byte
									p3 = hReader.ReadByte()
									intOffset += 1
									p2 = hReader.ReadByte()
									intOffset += 1
									p1 = hReader.ReadByte()
									intOffset += 1
									p7 = hReader.ReadByte()
									intOffset += 1
									.setIconColor(intX, Color.FromArgb(p7, p1, p2, p3))
								Next
						End Select
				End Select
				' blnInit is True from its declaration onwards, so the mask is always read. It
				' uses the same 1-bit row layout and bit extraction as the 1-bit colour data, with
				' 1 marking a transparent pixel.
				.setMaskDataSize((.BIHeight / 2) * .BIWidth)
				If blnInit = True Then
					Select Case .BIWidth Mod 32
						Case 0
							Dim intMaskBytes As Integer = ((.BIHeight / 2) * .BIWidth) / 8
							Dim p3 As Integer
							For p3 = 0 To intMaskBytes - 1
								Dim p1, p2 As Byte
								p1 = hReader.ReadByte()
								intOffset += 1
								Dim p0 As Integer
								For p0 = 0 To 7
									p2 = p1 << p0
									.setMaskData((p3 * 8) + p0, p2 >> 7)
								Next
							Next
						Case Else
							rowBytes = 0
							rowBytes = .BIWidth \ 8
							If .BIWidth Mod 8 <> 0 Then rowBytes += 1
							'余白を除く1行あたりの画素数
							Dim lastBytePixels As Integer = .BIWidth Mod 8
							'最後の余白
							If rowBytes Mod 4 <> 0 Then
								padCount = (4 - (rowBytes Mod 4))
							Else
								padCount = 0
							End If
							Dim intX As Integer
							For intX = 0 To (.BIHeight / 2) - 1
								Dim intY As Integer
								' intY here counts the bytes within a row, and intX counts the
								' rows.
								For intY = 0 To rowBytes - 1
									Dim psix As Byte
									If intY < rowBytes - 1 OrElse lastBytePixels = 0 Then
										psix = hReader.ReadByte()
										intOffset += 1
										Dim intY2 As Integer
										For intY2 = 0 To 7
											Dim pcol2 As Byte = psix << intY2
											.setMaskData((intX * .BIWidth) + (intY * 8) + intY2, pcol2 >> 7)
										Next
									Else
										psix = hReader.ReadByte()
										intOffset += 1
										Dim intY2 As Integer
										For intY2 = 0 To lastBytePixels - 1
											Dim pcol2 As Byte = psix << intY2
											.setMaskData((intX * .BIWidth) + (intY * 8) + intY2, pcol2 >> 7)
										Next
									End If
								Next
								'余白部分
								Dim callx As Integer
								Dim padByte As Byte
								For callx = 0 To padCount - 1
									padByte = hReader.ReadByte()
									intOffset += 1
								Next
							Next
					End Select
				End If
			End If
			' Only images that did not jump to Done get their format text registered and selected
			' here.
			IconFormatTextAdd(.IconFormatText)
			IconFormatTextSelect(.IconFormatText, True)
		End With
		' The collection is created when first needed. A duplicate key would make Add fail, which
		' the earlier checks avoid.
		If frmicn.Icons Is Nothing Then frmicn.Icons = New Collection
		frmicn.IconToBitmap(MyIcnI, MyIcnI.bmpBuffer)
		frmicn.Icons.Add(MyIcnI, MyIcnI.IconFormatText)
		
		If Icons.Count = 1 Then strCurrentIcon = frmicn.IconFormatText
		' Undo and redo for this image are set up under its key and its stored bit depth.
		frmicn.RedoUndoInit(MyIcnI.IconFormatText, CInt(MyIcnI.BIBitCnts))
		MyIcnI = Nothing
Done:
		' Both the normal path and the duplicate exits return intBytesDelta: BytesInRes for PNG
		' data and the computed size for bitmap data.
		CreateIconfromStream = intBytesDelta
	End Function
	
    
End Class
