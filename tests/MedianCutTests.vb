Imports System.Drawing.Imaging

Public Class MedianCutTests

    ''' <summary>
    ''' Builds a 16 by 17 image of four opaque 8 by 8 quadrants, each varying one channel over eight
    ''' steps, with a bottom row of fully transparent magenta. The ranges are red 243 to 250, green
    ''' 248 to 255, blue 208 to 215, and near-white with blue 235 to 242.
    ''' </summary>
    Private Shared Function Made() As Bitmap
        'Four colour areas, with a few shades each, and a transparent row
        Dim bmp As New Bitmap(16, 17, PixelFormat.Format32bppArgb)
        For y As Integer = 0 To 15
            For x As Integer = 0 To 15
                Dim c As Color
                If x < 8 AndAlso y < 8 Then
                    c = Color.FromArgb(250 - x, 0, 0)
                ElseIf y < 8 Then
                    c = Color.FromArgb(0, 240 + x, 0)
                ElseIf x < 8 Then
                    c = Color.FromArgb(0, 0, 200 + y)
                Else
                    c = Color.FromArgb(250, 250, 250 - x)
                End If
                bmp.SetPixel(x, y, c)
            Next
        Next
        For x As Integer = 0 To 15
            bmp.SetPixel(x, 16, Color.FromArgb(0, 255, 0, 255))
        Next
        Return bmp
    End Function

    <Fact>
    Public Sub GivesColoursCloseToTheImageAndLeavesSpareEntries()
        Dim plt(15) As stcPalette
        ' Entries 14 and 15 get marker values and MedianCut is asked for 14 colours. The markers
        ' surviving shows that only the first 14 entries are written.
        plt(14).Red = 7 : plt(15).Blue = 9
        Using bmp As Bitmap = Made()
            MedianCut(bmp, 14, plt)
        End Using
        Assert.Equal(7, plt(14).Red)
        Assert.Equal(9, plt(15).Blue)
        For Each target As Color In {Color.FromArgb(247, 0, 0), Color.FromArgb(0, 244, 0), Color.FromArgb(0, 0, 211), Color.FromArgb(250, 250, 246)}
            Dim best As Integer = Integer.MaxValue
            For i As Integer = 0 To 13
                best = Math.Min(best, Math.Abs(CInt(plt(i).Red) - target.R) + Math.Abs(CInt(plt(i).Green) - target.G) + Math.Abs(CInt(plt(i).Blue) - target.B))
            Next
            ' The score is the sum of absolute channel differences. For example, an entry (250,
            ' 250, 238) against the target (250, 250, 246) scores 8, within the 12 allowed.
            Assert.True(best <= 12, target.ToString)
        Next
        'The transparent magenta row takes no entry
        For i As Integer = 0 To 13
            ' No opaque quadrant has red and blue both above 200 with low green, so this check can
            ' only fail if the transparent row produced an entry.
            Assert.False(plt(i).Red > 200 AndAlso plt(i).Green < 50 AndAlso plt(i).Blue > 200)
        Next
    End Sub

    <Fact>
    Public Sub TwoColoursSplitTheImage()
        Dim plt(1) As stcPalette
        Using bmp As New Bitmap(4, 1, PixelFormat.Format32bppArgb)
            bmp.SetPixel(0, 0, Color.Black) : bmp.SetPixel(1, 0, Color.FromArgb(10, 10, 10))
            bmp.SetPixel(2, 0, Color.White) : bmp.SetPixel(3, 0, Color.FromArgb(240, 240, 240))
            MedianCut(bmp, 2, plt)
        End Using
        ' Entry order is not checked. Sorting the reds lets the test demand only that one entry
        ' sits with the dark pair and one with the light pair.
        Dim reds = {plt(0).Red, plt(1).Red}.OrderBy(Function(v) v).ToArray()
        Assert.True(reds(0) <= 10 AndAlso reds(1) >= 240)
    End Sub
End Class
