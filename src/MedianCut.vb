Imports System.Drawing.Imaging

Partial Public Module Module1

    ''' <summary>
    ''' Median-cut colour reduction: fills palette entries 0 to colorCount - 1 with representative
    ''' colours of the opaque pixels (alpha above 127) of bmp. Entries from colorCount up are left
    ''' as they are, as they hold the spare colours.
    ''' </summary>
    Public Sub MedianCut(ByVal bmp As Bitmap, ByVal colorCount As Integer, ByRef palette() As stcPalette)
        'Distinct colours and their pixel counts
        Dim hist As New Dictionary(Of Integer, Integer)
        Dim data As BitmapData = bmp.LockBits(New Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb)
        Dim px(bmp.Width * bmp.Height - 1) As Integer
        For y As Integer = 0 To bmp.Height - 1
            Runtime.InteropServices.Marshal.Copy(IntPtr.Add(data.Scan0, y * data.Stride), px, y * bmp.Width, bmp.Width)
        Next
        bmp.UnlockBits(data)
        For Each c As Integer In px
            If ((c >> 24) And &HFF) > 127 Then
                Dim rgb As Integer = c And &HFFFFFF
                If hist.ContainsKey(rgb) Then hist(rgb) += 1 Else hist.Add(rgb, 1)
            End If
        Next

        'Split the box with the widest channel range at its median until there are colorCount boxes
        Dim boxes As New List(Of List(Of Integer))
        If hist.Count > 0 Then boxes.Add(New List(Of Integer)(hist.Keys))
        Do While boxes.Count < colorCount
            Dim best As Integer = -1, bestShift As Integer = 0, bestRange As Integer = 0
            For i As Integer = 0 To boxes.Count - 1
                If boxes(i).Count < 2 Then Continue For
                For Each sh As Integer In New Integer() {16, 8, 0}
                    Dim lo As Integer = 255, hi As Integer = 0
                    For Each c As Integer In boxes(i)
                        Dim v As Integer = (c >> sh) And &HFF
                        lo = Math.Min(lo, v) : hi = Math.Max(hi, v)
                    Next
                    If hi - lo > bestRange Then best = i : bestShift = sh : bestRange = hi - lo
                Next
            Next
            If best < 0 Then Exit Do
            Dim shift As Integer = bestShift
            Dim box As List(Of Integer) = boxes(best)
            box.Sort(Function(a, b) ((a >> shift) And &HFF).CompareTo((b >> shift) And &HFF))
            Dim total As Integer = 0
            For Each c As Integer In box
                total += hist(c)
            Next
            Dim cut As Integer = 1, acc As Integer = hist(box(0))
            Do While cut < box.Count - 1 AndAlso acc + hist(box(cut)) <= total \ 2
                acc += hist(box(cut))
                cut += 1
            Loop
            boxes.Add(box.GetRange(cut, box.Count - cut))
            box.RemoveRange(cut, box.Count - cut)
        Loop

        'Each entry is the pixel-weighted mean of its box; entries without a box are black
        For i As Integer = 0 To Math.Min(colorCount, palette.Length) - 1
            Dim r As Long = 0, g As Long = 0, b As Long = 0, n As Long = 0
            If i < boxes.Count Then
                For Each c As Integer In boxes(i)
                    Dim w As Integer = hist(c)
                    r += ((c >> 16) And &HFF) * w : g += ((c >> 8) And &HFF) * w : b += (c And &HFF) * w : n += w
                Next
            End If
            If n = 0 Then n = 1
            palette(i).Red = CByte(r \ n)
            palette(i).Green = CByte(g \ n)
            palette(i).Blue = CByte(b \ n)
            palette(i).reserved = 255
        Next
    End Sub

End Module
