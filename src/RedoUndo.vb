Partial Public Module Module1

    ''' <summary>
    ''' The undo/redo history of one icon image. The last undo entry is the current state, so the
    ''' first entry (the state the image was opened or made with) is never undone.
    ''' </summary>
    Public Class RedoUndo
        Private format_ As enmColorFormat
        Private undo_ As New List(Of IconData)
        Private redo_ As New List(Of IconData)

        Public Property UndoEnabled As Boolean
        Public Property RedoEnabled As Boolean

        Public Sub New(ByVal format As enmColorFormat)
            format_ = format
        End Sub

        ''' <summary>Stores copies of an indexed image's arrays, palette, colour number and bitmap.</summary>
        Public Sub UndoAdd(ByVal colors() As Byte, ByVal mask() As Byte, ByVal palette() As stcPalette, ByVal currentColorNo As Byte, ByVal bmp As Bitmap)
            undo_.Add(New IconData(colors, Nothing, mask, palette, currentColorNo, Nothing, bmp))
        End Sub

        ''' <summary>Stores copies of a full-colour image's arrays, current colour and bitmap.</summary>
        Public Sub UndoAdd(ByVal colors() As Color, ByVal mask() As Byte, ByVal palette() As stcPalette, ByVal currentColor As Color, ByVal bmp As Bitmap)
            undo_.Add(New IconData(Nothing, colors, mask, palette, 0, currentColor, bmp))
        End Sub

        ''' <summary>Steps back; returns the state before the last change, or Nothing at the start.</summary>
        Public Function UndoExtract() As IconData
            If undo_.Count <= 1 Then Return Nothing
            redo_.Add(undo_(undo_.Count - 1))
            undo_.RemoveAt(undo_.Count - 1)
            Return undo_(undo_.Count - 1)
        End Function

        ''' <summary>Steps forward; returns the state undone last, or Nothing at the end.</summary>
        Public Function RedoExtract() As IconData
            If redo_.Count = 0 Then Return Nothing
            undo_.Add(redo_(redo_.Count - 1))
            redo_.RemoveAt(redo_.Count - 1)
            Return undo_(undo_.Count - 1)
        End Function

        Public Function UndoStatus() As Integer
            Return undo_.Count
        End Function

        Public Function RedoStatus() As Integer
            Return redo_.Count
        End Function

        Public Function RedoCount() As Integer
            Return redo_.Count
        End Function

        Public Sub RedoClear()
            redo_.Clear()
        End Sub
    End Class

    ''' <summary>One snapshot of an icon image.</summary>
    Public Class IconData
        Public IconColors() As Byte
        Public IconColorsFull() As Color
        Public MaskData() As Byte
        Public Palette() As stcPalette
        Private currentColorNo_ As Byte
        Private currentColor_ As Color
        Private bmpBuffer_ As Bitmap

        Public Sub New(ByVal colors() As Byte, ByVal colorsFull() As Color, ByVal mask() As Byte, ByVal palette() As stcPalette, ByVal currentColorNo As Byte, ByVal currentColor As Color, ByVal bmp As Bitmap)
            If colors IsNot Nothing Then IconColors = CType(colors.Clone(), Byte())
            If colorsFull IsNot Nothing Then IconColorsFull = CType(colorsFull.Clone(), Color())
            If mask IsNot Nothing Then MaskData = CType(mask.Clone(), Byte())
            If palette IsNot Nothing Then Me.Palette = CType(palette.Clone(), stcPalette())
            If bmp IsNot Nothing Then bmpBuffer_ = CType(bmp.Clone(), Bitmap)
            currentColorNo_ = currentColorNo
            currentColor_ = currentColor
        End Sub

        ''' <summary>The current Color for a full-colour image, else the palette index.</summary>
        Public Function getCurrentColor(ByVal boFullColor As Boolean) As Object
            If boFullColor Then Return currentColor_
            Return currentColorNo_
        End Function

        Public Function getBmpBuffer() As Bitmap
            Return bmpBuffer_
        End Function
    End Class

End Module
