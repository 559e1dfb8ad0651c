Imports System.Reflection

''' <summary>File > Extract icons, on the tests' own assembly, which holds testdata/multi.ico as its icon group.</summary>
Public Class ExtractIconTests

    Private Shared Function Declared(ByVal name As String, ParamArray args() As Object) As Object
        Return GetType(MainForm).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, args)
    End Function

    Private Shared Function Pixels(ByVal bmp As Bitmap) As Integer()
        Return (From y In Enumerable.Range(0, bmp.Height) From x In Enumerable.Range(0, bmp.Width) Select bmp.GetPixel(x, y).ToArgb).ToArray()
    End Function

    <Fact>
    Public Sub EachIconGroupOpensAWindowWithItsImages()
        Ui.Run(Sub()
                   Dim m As MainForm = Ui.Main
                   Ui.CloseAll()
                   Dim h As Integer = CInt(Declared("LoadLibraryEx", GetType(ExtractIconTests).Assembly.Location, 0, 2))
                   Assert.NotEqual(0, h)
                   Try
                       Assert.True(MainForm.EnumResourceNames(New IntPtr(h), New IntPtr(14), New EnumResNameProc(AddressOf m.EnumResNameProc1), IntPtr.Zero))
                   Finally
                       Declared("FreeLibrary", h)
                   End Try
                   Dim extracted As IconForm = DirectCast(m.MdiChildren.Single(), IconForm)
                   Dim source As IconForm = MainWindowTests.OpenIco(Path.Combine(Path.GetDirectoryName(GetType(ExtractIconTests).Assembly.Location), "../../../testdata/multi.ico"))
                   Assert.Equal(4, extracted.Icons.Count)
                   For Each ico As MyIcon In source.Icons
                       Dim other As MyIcon = DirectCast(extracted.Icons(ico.IconFormatText), MyIcon)
                       Assert.Equal(Pixels(ico.bmpBuffer), Pixels(other.bmpBuffer))
                   Next
                   Ui.CloseAll()
               End Sub)
    End Sub
End Class
