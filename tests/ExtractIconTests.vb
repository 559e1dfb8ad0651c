Imports System.Reflection

''' <summary>File > Extract icons, on the tests' own assembly, which holds testdata/multi.ico as its icon group.</summary>
Public Class ExtractIconTests

    ''' <summary>
    ''' Calls a non-public static method of MainForm by name through reflection and returns its
    ''' boxed result; the library load and free calls below go through it.
    ''' </summary>
    Private Shared Function Declared(ByVal name As String, ParamArray args() As Object) As Object
        Return GetType(MainForm).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, args)
    End Function

    ''' <summary>
    ''' Flattens the bitmap to ARGB integers, top row first, so two images can be compared pixel for
    ''' pixel as plain integer arrays.
    ''' </summary>
    Private Shared Function Pixels(ByVal bmp As Bitmap) As Integer()
        Return (From y In Enumerable.Range(0, bmp.Height) From x In Enumerable.Range(0, bmp.Width) Select bmp.GetPixel(x, y).ToArgb).ToArray()
    End Function

    <Fact>
    Public Sub EachIconGroupOpensAWindowWithItsImages()
        Ui.Run(Sub()
                   Dim m As MainForm = Ui.Main
                   Ui.CloseAll()
                   ' Loads the running test assembly with flag 2 so that its resources can be
                   ' listed; a zero handle means the load failed, and the test stops there.
                   Dim h As Integer = CInt(Declared("LoadLibraryEx", GetType(ExtractIconTests).Assembly.Location, 0, 2))
                   Assert.NotEqual(0, h)
                   Try
                       ' Lists the resources of type 14 and passes each name to the main form's
                       ' own callback; because CloseAll ran first, the window that callback opens
                       ' is the only MDI child afterwards.
                       Assert.True(MainForm.EnumResourceNames(New IntPtr(h), New IntPtr(14), New EnumResNameProc(AddressOf m.EnumResNameProc1), IntPtr.Zero))
                   Finally
                       ' Sits in Finally so the module handle is released even when the
                       ' enumeration assertion fails.
                       Declared("FreeLibrary", h)
                   End Try
                   Dim extracted As IconForm = DirectCast(m.MdiChildren.Single(), IconForm)
                   ' The same icon read from its .ico file, three folders up from the test
                   ' assembly, is the reference; each of its formats is looked up by format text
                   ' in the extracted window and must match pixel for pixel.
                   Dim source As IconForm = MainWindowTests.OpenIco(Path.Combine(Path.GetDirectoryName(GetType(ExtractIconTests).Assembly.Location), "../../../testdata/multi.ico"))
                   Assert.Equal(4, extracted.Icons.Count)
                   For Each ico As MyIcon In source.Icons
                       Dim other As MyIcon = DirectCast(extracted.Icons(ico.IconFormatText), MyIcon)
                       Assert.Equal(Pixels(ico.bmpBuffer), Pixels(other.bmpBuffer))
                   Next
                   Ui.CloseAll()
               End Sub)
    End Sub

    <Fact>
    Public Sub ExtractedImagesKeepOddWidthSizesPaddedMasksAndPngsBeyondTheirDepth()
        Ui.Run(Sub()
                   Dim f As New IconForm
                   ' Copies the bytes into unmanaged memory, passes that block to
                   ' CreateIconfromPtr as one resource image with the given size and bit count,
                   ' and then frees the memory.
                   Dim add = Sub(w As Integer, h As Integer, bits As Integer, data As Byte())
                                 Dim p = Runtime.InteropServices.Marshal.AllocHGlobal(data.Length)
                                 Runtime.InteropServices.Marshal.Copy(data, 0, p, data.Length)
                                 f.CreateIconfromPtr(f, p, 0, New ICONRESINF With {.cx = w, .cy = h, .bitCountLow = bits, .size = data.Length})
                                 Runtime.InteropServices.Marshal.FreeHGlobal(p)
                             End Sub
                   Try
                       ' Each case is width, height and bit count, and each needs row padding or a
                       ' non-square layout; for example, 36 pixels at 1 bit is 36 bits, so each
                       ' row takes 8 bytes.
                       For Each d In {({36, 36, 1}), ({9, 9, 4}), ({16, 32, 4}), ({48, 32, 8})}
                           Dim dib = FileJobsTests.Dib(d(0), d(1), d(2))
                           add(d(0), d(1), d(2), dib)
                           ' The second add of the same format must not add an image: the final
                           ' count is six, meaning four DIB formats plus two PNGs, out of ten
                           ' calls.
                           add(d(0), d(1), d(2), dib)
                           ' The collection is indexed from 1, so Icons.Count picks the image
                           ' added last; it must record the full DIB length and show the test
                           ' pattern.
                           Dim m As MyIcon = f.Icons(f.Icons.Count)
                           Assert.Equal(dib.Length, m.IHIcoDIBSize)
                           FileJobsTests.AssertPixels(m.bmpBuffer, Function(i) FileJobsTests.DibColor(i, d(2)))
                       Next
                       For Each bits In {1, 4}
                           ' These PNGs hold 20 shades of red while being declared 1-bit and
                           ' 4-bit, which is more colours than either depth has; both must still
                           ' be kept.
                           add(8, 8, bits, FileJobsTests.Png(8, 8, Function(i) Color.FromArgb(255, i Mod 20 * 12, 0, 0)))
                       Next
                       Assert.Equal(6, f.Icons.Count)
                       ' The resource count must match the six images kept, not the ten images
                       ' offered.
                       Assert.Equal(6, f.FHResourceCount)
                   Finally
                       f.Dispose()
                   End Try
               End Sub)
    End Sub
End Class
