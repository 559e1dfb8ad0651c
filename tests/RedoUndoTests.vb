''' <summary>
''' Checks Module1.RedoUndo as a snapshot store for indexed and full-colour images. Each UndoAdd
''' records colours, mask, palette, current colour and bitmap, and the tests change the source
''' arrays after adding to show that a snapshot keeps its values from when it was added, so {9, 2}
''' comes back, not {7, 2}. With two states added, UndoExtract returns the earlier one, leaves one
''' undo and one redo, and the next UndoExtract gives Nothing. RedoExtract then returns the later
''' state and gives Nothing past it, and RedoClear empties the redo side. A full-colour snapshot
''' keeps a Nothing palette.
''' </summary>
Public Class RedoUndoTests

    <Fact>
    Public Sub UndoAndRedoStepThroughCopiesOfEachState()
        Dim ru As New Module1.RedoUndo(enmColorFormat.Color16)
        Dim colors() As Byte = {1, 2}
        Dim mask() As Byte = {0, 0}
        Dim plt(15) As stcPalette
        Using bmp As New Bitmap(2, 1)
            ru.UndoAdd(colors, mask, plt, CByte(1), bmp)
            colors(0) = 9 : mask(1) = 1 : plt(0).Red = 200
            ru.UndoAdd(colors, mask, plt, CByte(3), bmp)
            colors(0) = 7
        End Using
        Assert.Equal(2, ru.UndoStatus())

        Dim first As IconData = ru.UndoExtract()
        Assert.Equal(New Byte() {1, 2}, first.IconColors)
        Assert.Equal(New Byte() {0, 0}, first.MaskData)
        Assert.Equal(0, first.Palette(0).Red)
        Assert.Equal(CByte(1), first.getCurrentColor(False))
        Assert.Equal(2, first.getBmpBuffer.Width)
        Assert.Equal(1, ru.UndoStatus())
        Assert.Equal(1, ru.RedoStatus())
        Assert.Null(ru.UndoExtract())

        Dim second As IconData = ru.RedoExtract()
        Assert.Equal(New Byte() {9, 2}, second.IconColors)
        Assert.Equal(200, second.Palette(0).Red)
        Assert.Equal(CByte(3), second.getCurrentColor(False))
        Assert.Null(ru.RedoExtract())

        ru.UndoExtract()
        ru.RedoClear()
        Assert.Equal(0, ru.RedoStatus())
        Assert.Null(ru.RedoExtract())
    End Sub

    <Fact>
    Public Sub FullColourSnapshotsKeepColoursAndCurrentColour()
        Dim ru As New Module1.RedoUndo(enmColorFormat.ColorFullAlpha)
        Dim colors() As Color = {Color.Red}
        Using bmp As New Bitmap(1, 1)
            ru.UndoAdd(colors, New Byte() {0}, Nothing, Color.Blue, bmp)
            colors(0) = Color.Green
            ru.UndoAdd(colors, New Byte() {1}, Nothing, Color.Yellow, bmp)
        End Using
        Dim d As IconData = ru.UndoExtract()
        Assert.Equal(Color.Red.ToArgb, d.IconColorsFull(0).ToArgb)
        Assert.Equal(Color.Blue, d.getCurrentColor(True))
        Assert.Null(d.Palette)
    End Sub
End Class
