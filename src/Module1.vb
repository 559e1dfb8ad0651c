Imports System.Runtime.InteropServices

''' <summary>
''' Shared structures, enums and constants. The field types of the header structures decide how
''' many bytes IconSave writes (MyIcon's properties are untyped), so they follow the .ico layout:
''' a 6-byte file header, 16-byte directory entries and a 40-byte BITMAPINFOHEADER.
''' </summary>
Partial Public Module Module1

    ''' <summary>One palette entry (RGBQUAD order); reserved is used as alpha.</summary>
    Public Structure stcPalette
        Dim Blue As Byte
        Dim Green As Byte
        Dim Red As Byte
        Dim reserved As Byte
    End Structure

    ''' <summary>ICONDIRENTRY, 16 bytes.</summary>
    Public Structure stcIconInfoHeader
        Dim width As Byte         '0 = 256
        Dim height As Byte        '0 = 256
        Dim colorCnt As Byte
        Dim reserved1 As Byte
        Dim planes As Short
        Dim bitCount As Short
        Dim icoDIBSize As Integer
        Dim icoDIBOffset As Integer
    End Structure

    ''' <summary>BITMAPINFOHEADER, 40 bytes.</summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure stcBitmapInfoHeader
        Dim size As Integer
        Dim width As Integer
        Dim height As Integer     'colour rows + mask rows
        Dim planes As Short
        Dim bitCnts As Short
        Dim compression As Integer
        Dim sizeimage As Integer
        Dim XPelsPerMeter As Integer
        Dim YPelsPerMeter As Integer
        Dim colorUsed As Integer
        Dim colorImportant As Integer
    End Structure

    Public Structure stcIconHeader
        Dim InfoHeader As stcIconInfoHeader
        Dim BitmapInfoHeader As stcBitmapInfoHeader
    End Structure

    ''' <summary>ICONDIR, 6 bytes.</summary>
    Public Structure stcIconFileHeader
        Dim reserved As Short
        Dim resourceType As Short '1 = icon
        Dim resourceCount As Short
    End Structure

    ''' <summary>Header of an RT_GROUP_ICON resource.</summary>
    Public Structure ICONRESHEAD
        Dim reservedLow As Byte
        Dim reservedHigh As Byte
        Dim typeLow As Byte
        Dim typeHigh As Byte
        Dim num As Short
    End Structure

    ''' <summary>One 14-byte entry of an RT_GROUP_ICON resource.</summary>
    Public Structure ICONRESINF
        Dim cx As Byte
        Dim cy As Byte
        Dim col As Byte
        Dim reserved As Byte
        Dim planesLow As Byte
        Dim planesHigh As Byte
        Dim bitCountLow As Byte
        Dim bitCountHigh As Byte
        Dim size As Integer
        Dim id As Short
    End Structure

    Public Structure ICON_ENTRY
        Dim Width As Integer
        Dim Height As Integer
        Dim BitCount As Integer
        Dim BytesInRes As Integer
    End Structure

    Public Enum enmDrawShapeMode
        Pen
        Line
        Square
        Circle
    End Enum

    Public Enum enmSyringeMode
        ModeGet
        ModeSet
    End Enum

    Public Enum enmTransparent
        NotSupport
        Support
    End Enum

    Public Enum enmColorFormat
        Color2
        Color16
        Color256
        ColorFull
        ColorFullAlpha
    End Enum

    Public Class BaseEnum
        Public Enum PaintTool
            PaintTool = 1
        End Enum
    End Class

    '0=2色,1=16色,2=256色,3=24bit,4=32bit
    Public strIconFormatText() As String = {" - 2色", " - 16色", " - 256色", " - FullColor", " - FullColorAlpa"}

    'The 16 standard colours as R, G, B
    Public PaletteColor16()() As Integer = {
        New Integer() {0, 0, 0}, New Integer() {128, 0, 0}, New Integer() {0, 128, 0}, New Integer() {128, 128, 0},
        New Integer() {0, 0, 128}, New Integer() {128, 0, 128}, New Integer() {0, 128, 128}, New Integer() {192, 192, 192},
        New Integer() {128, 128, 128}, New Integer() {255, 0, 0}, New Integer() {0, 255, 0}, New Integer() {255, 255, 0},
        New Integer() {0, 0, 255}, New Integer() {255, 0, 255}, New Integer() {0, 255, 255}, New Integer() {255, 255, 255}}

    ''' <summary>The size and colour depth chosen in the New dialog.</summary>
    Public Class clsFileFormat
        Public intColor As Integer      '2, 16, 256, 1677 (24-bit), 1678 (32-bit)
        Public intFileSize As Integer   '16 … 256, 999 = custom
        Public intWidth As Integer
        Public intHeight As Integer
        Public enmTransparent As enmTransparent
    End Class

    Public Delegate Function EnumResNameProc(ByVal hModule As IntPtr, ByVal lpszType As IntPtr, ByVal lpszName As IntPtr, ByVal lParam As IntPtr) As Boolean

End Module
