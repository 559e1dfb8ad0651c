''' <summary>
''' Keeps the data of one icon image in memory: a header of directory-style fields (size, colour
''' count, bit count, DIB size and offset) plus a bitmap info header, an optional palette, pixel
''' data held either as palette-index bytes or as full Color values, and mask bytes. Properties read
''' and write single header fields. The palette, pixel and mask arrays are first sized with
''' ReDim-based methods and then filled by index, or replaced by copied arrays. The palette can be
''' loaded from a Collection of colours and saved as text, and the bit count decides whether alpha
''' is written. All state lives in the Friend fields, which other code in the assembly can also
''' reach directly.
''' </summary>
Friend Class MyIcon
    Friend IconHeader_ As Module1.stcIconHeader
    Friend pltColors_() As Module1.stcPalette
    Friend IconColors_() As Byte
    Friend IconColorsFull_() As Color
    Friend MaskData_() As Byte
    Friend bmpBuffer As Bitmap
    Private pngcompressed_ As Boolean = False
    Private iconformattext_ As String
    Private supportsalpha_ As Boolean

#Region "プロパティ"
    ''' <summary>
    ''' The header properties are declared without a type, so values pass as Object and are
    ''' converted when stored into the header fields. Each IH property reaches into InfoHeader and
    ''' each BI property into BitmapInfoHeader.
    ''' </summary>
    Public Property IconHeader
        Get
            Return IconHeader_
        End Get
        Set(ByVal value)
            IconHeader_ = value
        End Set
    End Property

    Public Property IconInfoHeader
        Get
            Return IconHeader_.InfoHeader
        End Get
        Set(ByVal value)
            IconHeader_.InfoHeader = value
        End Set
    End Property

    Public Property BitmapInfoHeader
        Get
            Return IconHeader_.BitmapInfoHeader
        End Get
        Set(ByVal value)
            IconHeader_.BitmapInfoHeader = value
        End Set
    End Property

    Public Property IHWidth
        Get
            Return IconHeader_.InfoHeader.width
        End Get
        Set(ByVal value)
            IconHeader_.InfoHeader.width = value
        End Set
    End Property

    Public Property IHHeight
        Get
            Return IconHeader_.InfoHeader.height
        End Get
        Set(ByVal value)
            IconHeader_.InfoHeader.height = value
        End Set
    End Property

    Public Property IHColorCnt
        Get
            Return IconHeader_.InfoHeader.colorCnt
        End Get
        Set(ByVal value)
            IconHeader_.InfoHeader.colorCnt = value
        End Set
    End Property

    Public Property IHReserved1
        Get
            Return IconHeader_.InfoHeader.reserved1
        End Get
        Set(ByVal value)
            IconHeader_.InfoHeader.reserved1 = value
        End Set
    End Property

    Public Property IHPlanes
        Get
            Return IconHeader_.InfoHeader.planes
        End Get
        Set(ByVal value)
            IconHeader_.InfoHeader.planes = value
        End Set
    End Property

    Public Property IHBitCount
        Get
            Return IconHeader_.InfoHeader.bitCount
        End Get
        Set(ByVal value)
            IconHeader_.InfoHeader.bitCount = value
        End Set
    End Property

    Public Property IHIcoDIBSize
        Get
            Return IconHeader_.InfoHeader.icoDIBSize
        End Get
        Set(ByVal value)
            IconHeader_.InfoHeader.icoDIBSize = value
        End Set
    End Property

    Public Property IHIcoDIBOffset
        Get
            Return IconHeader_.InfoHeader.icoDIBOffset
        End Get
        Set(ByVal value)
            IconHeader_.InfoHeader.icoDIBOffset = value
        End Set
    End Property

    Public Property BISize
        Get
            Return IconHeader_.BitmapInfoHeader.size
        End Get
        Set(ByVal Value)
            IconHeader_.BitmapInfoHeader.size = Value
        End Set
    End Property

    Public Property BIWidth
        Get
            Return IconHeader_.BitmapInfoHeader.width
        End Get
        Set(ByVal Value)
            IconHeader_.BitmapInfoHeader.width = Value
        End Set
    End Property

    Public Property BIHeight
        Get
            Return IconHeader_.BitmapInfoHeader.height
        End Get
        Set(ByVal Value)
            IconHeader_.BitmapInfoHeader.height = Value
        End Set
    End Property

    Public Property BIPlanes
        Get
            Return IconHeader_.BitmapInfoHeader.planes
        End Get
        Set(ByVal Value)
            IconHeader_.BitmapInfoHeader.planes = Value
        End Set
    End Property

    Public Property BIBitCnts
        Get
            Return IconHeader_.BitmapInfoHeader.bitCnts
        End Get
        Set(ByVal Value)
            IconHeader_.BitmapInfoHeader.bitCnts = Value
        End Set
    End Property

    Public Property BICompression
        Get
            Return IconHeader_.BitmapInfoHeader.compression
        End Get
        Set(ByVal Value)
            IconHeader_.BitmapInfoHeader.compression = Value
        End Set
    End Property

    Public Property BISizeImage
        Get
            Return IconHeader_.BitmapInfoHeader.sizeimage
        End Get
        Set(ByVal Value)
            IconHeader_.BitmapInfoHeader.sizeimage = Value
        End Set
    End Property

    Public Property BIXPelsPerMeter
        Get
            Return IconHeader_.BitmapInfoHeader.XPelsPerMeter
        End Get
        Set(ByVal Value)
            IconHeader_.BitmapInfoHeader.XPelsPerMeter = Value
        End Set
    End Property

    Public Property BIYPelsPerMeter
        Get
            Return IconHeader_.BitmapInfoHeader.YPelsPerMeter
        End Get
        Set(ByVal Value)
            IconHeader_.BitmapInfoHeader.YPelsPerMeter = Value
        End Set
    End Property

    Public Property BIColorUsed
        Get
            Return IconHeader_.BitmapInfoHeader.colorUsed
        End Get
        Set(ByVal Value)
            IconHeader_.BitmapInfoHeader.colorUsed = Value
        End Set
    End Property

    Public Property BIColorImportant
        Get
            Return IconHeader_.BitmapInfoHeader.colorImportant
        End Get
        Set(ByVal Value)
            IconHeader_.BitmapInfoHeader.colorImportant = Value
        End Set
    End Property
#End Region

#Region "パレット設定関連"
    ''' <summary>
    ''' Stores the caller's array itself, not a copy, so later changes through either reference show
    ''' up in both. The mask and pixel array setters clone instead.
    ''' </summary>
    Public Sub setPalette(ByVal palette() As Module1.stcPalette)
        pltColors_ = palette
    End Sub

    ''' <summary>
    ''' Returns the live array, not a copy.
    ''' </summary>
    Public Function getPalette() As Module1.stcPalette()
        Return pltColors_
    End Function

    ''' <summary>
    ''' ReDim takes an upper bound, so size 15 gives 16 entries numbered 0 to 15, all reset to
    ''' default values.
    ''' </summary>
    Public Sub setPaletteSize(ByVal size As Integer)
        ReDim pltColors_(size)
    End Sub

    ''' <summary>
    ''' Returns the upper bound, not the count. After setPaletteSize(15) it returns 15 for 16
    ''' entries, and it returns -1 when no palette has been set.
    ''' </summary>
    Public Function getPaletteSize()
        If Not IsNothing(pltColors_) Then
            Return UBound(pltColors_)
        Else
            Return -1
        End If
    End Function

    Public Function getPaletteBlue(ByVal indx As Integer)
        Return pltColors_(indx).Blue
    End Function

    ''' <summary>
    ''' The overloads taking a Color read the component straight from that colour and never touch
    ''' the palette.
    ''' </summary>
    Public Function getPaletteBlue(ByVal clrColor As Color)
        Return clrColor.B
    End Function

    Public Sub setPaletteBlue(ByVal indx As Integer, ByVal value As Integer)
        pltColors_(indx).Blue = value
    End Sub

    Public Function getPaletteRed(ByVal indx As Integer)
        Return pltColors_(indx).Red
    End Function

    Public Function getPaletteRed(ByVal clrColor As Color)
        Return clrColor.R
    End Function

    Public Sub setPaletteRed(ByVal indx As Integer, ByVal value As Integer)
        pltColors_(indx).Red = value
    End Sub
    Public Function getPaletteGreen(ByVal indx As Integer)
        Return pltColors_(indx).Green
    End Function
    Public Function getPaletteGreen(ByVal clrColor As Color)
        Return clrColor.G
    End Function

    Public Sub setPaletteGreen(ByVal indx As Integer, ByVal value As Integer)
        pltColors_(indx).Green = value
    End Sub
    ''' <summary>
    ''' Alpha has no field of its own and is kept in the reserved field, so the Alpha and Reserved
    ''' accessors read and write the same value.
    ''' </summary>
    Public Function getPaletteAlpha(ByVal indx As Integer)
        Return pltColors_(indx).reserved
    End Function
    Public Function getPaletteAlpha(ByVal clrColor As Color)
        Return clrColor.A
    End Function

    Public Sub setPaletteAlpha(ByVal indx As Integer, ByVal value As Integer)
        pltColors_(indx).reserved = value
    End Sub
    Public Function getPaletteReserved(ByVal indx As Integer)
        Return pltColors_(indx).reserved
    End Function

    Public Sub setPaletteReserved(ByVal indx As Integer, ByVal value As Integer)
        pltColors_(indx).reserved = value
    End Sub

    ''' <summary>
    ''' Copies colours from a 1-based Collection into palette entries 0 onward, with item i going to
    ''' index i - 1. The palette must already hold at least colWork.Count entries (for 4 colours,
    ''' setPaletteSize(3) or larger), and each item must be a Color, or the loop throws.
    ''' </summary>
    Friend Sub setDefPalette(ByRef colWork As Collection)
        With Me
            For i As Integer = 1 To colWork.Count
                Dim clrWork As Color = colWork(i)
                .setPaletteBlue(i - 1, clrWork.B)
                .setPaletteGreen(i - 1, clrWork.G)
                .setPaletteRed(i - 1, clrWork.R)
                .setPaletteReserved(i - 1, clrWork.A)
            Next i
        End With
    End Sub

    ''' <summary>
    ''' Writes the palette as text. The first line is the entry count. Then each entry is written as
    ''' "R,G,B;", or as "R,G,B,A;" when IHBitCount is 32. There are 16 entries per line, so 20
    ''' colours give one line of 16 and one of 4. Errors are shown in a message box and are not
    ''' passed to the caller.
    ''' </summary>
    Friend Sub savePalette(ByVal strfname As String)
        Dim fs As System.IO.FileStream = Nothing
        Dim sw As System.IO.StreamWriter = Nothing

        Try

            ' Length is the entry count, one more than getPaletteSize returns, so a palette sized
            ' with setPaletteSize(15) is written with a count of 16. With no palette this throws
            ' and ends in the message box below.
            Dim intCnt As Integer = pltColors_.Length

            ' Writing happens only when a FileInfo is obtained. FileMode.Create then replaces any
            ' existing content of the file.
            Dim fi As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(strfname)
            If Not fi Is Nothing Then
                'ファイルの書き換え有り
                fs = New System.IO.FileStream(strfname, System.IO.FileMode.Create)
                sw = New System.IO.StreamWriter(fs)

                If Me.IHBitCount <> 32 Then
                    sw.WriteLine(intCnt.ToString())
                Else
                    ' With 32 bits per pixel the count is followed by ":A" to mark that each entry
                    ' carries a fourth, alpha value.
                    sw.WriteLine(intCnt.ToString() & ":A")
                End If

                For i As Integer = 0 To intCnt - 1
                    If Me.IHBitCount <> 32 Then
                        sw.Write(pltColors_(i).Red.ToString() & "," & _
                                 pltColors_(i).Green.ToString() & "," & _
                                 pltColors_(i).Blue.ToString() & ";")
                    Else
                        sw.Write(pltColors_(i).Red.ToString() & "," & _
                                 pltColors_(i).Green.ToString() & "," & _
                                 pltColors_(i).Blue.ToString() & "," & _
                                 pltColors_(i).reserved.ToString() & ";")
                    End If
                    ' For exactly 16 entries both tests hold at i = 15, yet only one line break is
                    ' written, so no empty line follows.
                    If ((i + 1) Mod 16 = 0) OrElse (i = intCnt - 1) Then
                        sw.Write(vbCrLf)
                    End If
                Next
            End If

        Catch ex As Exception
            MessageBox.Show("パレット保存中に以下のエラーが発生しました。" & vbCrLf & ex.Message, _
                            "アプリケーションエラー", MessageBoxButtons.OK, MessageBoxIcon.Error, _
                            MessageBoxDefaultButton.Button1, _
                            MessageBoxOptions.DefaultDesktopOnly, False)
        Finally
            ' The writer is closed before the stream so that its buffered text reaches the file
            ' first.
            If Not sw Is Nothing Then
                sw.Close()
            End If
            If Not fs Is Nothing Then
                fs.Close()
            End If
        End Try
    End Sub
#End Region

#Region "アイコンカラー関連"
    ''' <summary>
    ''' boFullColor picks which pixel array is reallocated: Color values for full colour, bytes
    ''' otherwise. As with the palette, size is the upper bound, so 255 gives 256 elements, and the
    ''' other array is left as it is.
    ''' </summary>
    Public Sub setIconColorSize(ByVal size As Integer, Optional ByVal boFullColor As Boolean = False)
        If boFullColor Then
            ReDim IconColorsFull_(size)
        Else
            ReDim IconColors_(size)
        End If
    End Sub

    ''' <summary>
    ''' Returns the upper bound of the chosen array, and throws if that array has never been
    ''' allocated.
    ''' </summary>
    Public Function getIconColorSize(Optional ByVal boFullColor As Boolean = False)
        If boFullColor Then
            Return IconColorsFull_.GetUpperBound(0)
        Else
            Return IconColors_.GetUpperBound(0)
        End If
    End Function

    ''' <summary>
    ''' The type of the first element decides the target. Colors go to the full-colour array, and
    ''' anything else is converted with CByte into the index array, which throws for values outside
    ''' 0 to 255 or for non-numeric items. An empty array fails at the first-element check.
    ''' </summary>
    Public Sub setIconColorArray(ByRef clrArray() As Object)
        If TypeOf clrArray(0) Is Color Then
            IconColorsFull_ = Array.ConvertAll(clrArray, Function(o) CType(o, Color))
        Else
            IconColors_ = Array.ConvertAll(clrArray, Function(o) CByte(o))
        End If
    End Sub

    ''' <summary>
    ''' Both typed overloads store a clone, so the caller can reuse its own array without changing
    ''' the icon.
    ''' </summary>
    Public Sub setIconColorArray(ByRef clrArray() As Color)
        IconColorsFull_ = clrArray.Clone()
    End Sub

    Public Sub setIconColorArray(ByRef clrArray() As Byte)
        IconColors_ = clrArray.Clone()
    End Sub

    Public Sub setIconColor(ByVal indx As Integer, ByVal value As Byte)
        IconColors_(indx) = value
    End Sub

    Public Sub setIconColor(ByVal indx As Integer, ByVal value As Color)
        IconColorsFull_(indx) = value
    End Sub

    ''' <summary>
    ''' The index array wins whenever it exists, so once IconColors_ is allocated, full-colour
    ''' values can't be reached through this method. The result comes back as Object, holding either
    ''' a Byte or a Color.
    ''' </summary>
    Public Function getIconColor(ByVal indx As Integer)
        If Not IconColors_ Is Nothing Then
            Return IconColors_(indx)
        Else
            Return IconColorsFull_(indx)
        End If
    End Function
#End Region

#Region "マスクデータ関連"
    ''' <summary>
    ''' The same ReDim rule applies: size is the upper bound and every byte starts at zero.
    ''' </summary>
    Public Sub setMaskDataSize(ByVal size As Integer)
        ReDim MaskData_(size)
    End Sub

    Public Sub setMaskData(ByVal indx As Integer, ByVal value As Byte)
        MaskData_(indx) = value
    End Sub

    Public Function getMaskData(ByVal indx As Integer)
        Return MaskData_(indx)
    End Function

    Public Sub setMaskDataArray(ByRef mask() As Byte)
        MaskData_ = mask.Clone()
    End Sub
#End Region

    ''' <summary>
    ''' The current selection starts at index 0 and at opaque black (alpha 255, RGB 0, 0, 0).
    ''' </summary>
    Friend CurrentColorNo As Byte = 0
    Friend CurrentColor As Color = System.Drawing.Color.FromArgb(255, 0, 0, 0)

    ''' <summary>
    ''' PngCompressed, IconFormatText and SupportsAlpha only store values set by callers.
    ''' PngCompressed starts as False and IconFormatText as Nothing.
    ''' </summary>
    Public Property PngCompressed() As Boolean
        Get
            Return pngcompressed_
        End Get
        Set(ByVal value As Boolean)
            pngcompressed_ = value
        End Set

    End Property

    Public Property IconFormatText() As String
        Get
            Return iconformattext_
        End Get
        Set(ByVal value As String)
            iconformattext_ = value
        End Set
    End Property

    Public Property SupportsAlpha As Boolean
        Get
            Return supportsalpha_
        End Get
        Set(ByVal value As Boolean)
            supportsalpha_ = value
        End Set
    End Property
End Class
