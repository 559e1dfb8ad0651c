' Shows either an indexed-color palette or a color chart image, depending on the current icon's
' bit depth, and sends each picked color to a CurrentColorForm. init must run first, because it
' stores the CurrentColorForm that ChangePalette and both mouse handlers call into. ChangePalette
' reads the icon's palette into MyPalette1 and pushes the selected color to the IconForm and the
' CurrentColorForm. getPaletteColor and setPaletteColor read and write single entries, and alpha
' is carried only when the palette supports it.
Imports System.Drawing.Color
Public Class ColorPaletteForm
    Dim frmCurrentColorForm As CurrentColorForm
    Dim bopalette_ As Boolean
    Friend Property boPalette() As Boolean
        Get
            Return bopalette_
        End Get
        Set(ByVal value As Boolean)
            bopalette_ = value
        End Set
    End Property
    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。

    End Sub
    Friend Sub init(ByRef frmCCForm As CurrentColorForm, Optional ByVal boPal As Boolean = True, Optional ByVal pltColors_() As Module1.stcPalette = Nothing)
        frmCurrentColorForm = New CurrentColorForm(MainForm.Panel1)
        frmCurrentColorForm = frmCCForm
        Me.MyPalette1.init(pltColors_)
        boPalette = boPal
    End Sub
    Sub deleteColorPaletteArray()

    End Sub
    Friend Sub selectColorPalette(ByVal bytPaletteNo As Byte)
        If boPalette = True Then
            MyPalette1.SelectPalette(bytPaletteNo, True)
        End If
    End Sub
    Friend Sub ChangePalette(ByRef frmIconForm As IconForm, Optional ByVal boIconRefresh As Boolean = True)
        ' A bit count of 24 or 32 means the palette is hidden and the chart is shown; any other
        ' count loads the icon's own palette.
        If CType(frmIconForm.Icons.Item(frmIconForm.strCurrentIcon), MyIcon).BIBitCnts = 24 _
            OrElse CType(frmIconForm.Icons.Item(frmIconForm.strCurrentIcon), MyIcon).BIBitCnts = 32 Then
            boPalette = False
        Else
            boPalette = True
        End If
        Dim ret As Color
        With frmIconForm
            If boPalette = True Then
                MyPicturebox1.Visible = False
                ' The icon's CurrentColorNo becomes the selected entry, so SelectPaletteColor
                ' below returns that entry's color.
                MyPalette1.setPalette(CType(.Icons.Item(.strCurrentIcon), MyIcon).getPalette, .CurrentColorNo)

                MyPalette1.Visible = True
                MyPalette1.Invalidate()
                MyPalette1.Update()

                ' When the palette has no alpha, the alpha is replaced by 255, so the color is
                ' always opaque whatever its stored alpha is.
                If MyPalette1.SupportsAlpha = False Then
                    Dim paletteColor As Color = MyPalette1.SelectPaletteColor
                    ret = FromArgb(255, paletteColor.R, paletteColor.G, paletteColor.B)
                Else
                    ret = MyPalette1.SelectPaletteColor
                End If

                .CurrentColor = ret
                frmCurrentColorForm.Color_Change(ret, True, boIconRefresh)
            Else
                MyPicturebox1.Visible = True
                MyPalette1.Visible = False
            End If
        End With
        ' Runs in both branches, so the CurrentColorForm gets the color number even while the
        ' chart is shown.
        frmCurrentColorForm.ChangeCurrentPalette(frmIconForm.CurrentColorNo)
    End Sub
    Private Function HSVtoRGB(ByVal hval As Integer, ByVal sval As Integer, ByVal vval As Integer) As Color
        ' and H values can be arbitrary, and can be normalized
        ' by summing with multiples 360 without altering the value represented.

        Dim p, q, t, f As Double
        Dim i As Integer

        Dim r, h, g, b As Double
        Dim s, v As Double

        h = hval                         ' hue  0 to 359
        s = sval / 255      ' saturation 0 to 1
        v = vval / 255      ' value 0 to 1
        ' Change to rgb
        r = 0
        g = 0
        b = 0
        ' Mod keeps the sign in VB, so a negative hue is folded back, for example -30 Mod 360 =
        ' -30, plus 360 gives 330.
        h = h Mod 360
        If h < 0 Then h = h + 360

        h /= 60   ' 360/60

        ' i is the 60-degree sector, 0 to 5, and f is the fraction within it; for example hval 90,
        ' sval 255, vval 255 gives h 1.5, i 1, f 0.5, p 0, q 0.5, t 0.5, so case 1 yields r 0.5, g
        ' 1, b 0.
        i = Decimal.Floor(h)
        f = h - i
        p = v * (1 - s)
        q = v * (1 - (s * f))
        t = v * (1 - (s * (1 - f)))

        Select Case i
            Case 0
                r = v : g = t : b = p
            Case 1
                r = q : g = v : b = p
            Case 2
                r = p : g = v : b = t
            Case 3
                r = p : g = q : b = v
            Case 4
                r = t : g = p : b = v
            Case 5
                r = v : g = p : b = q
        End Select

        ' Int truncates, so the example above becomes (127, 255, 0), and only v = 1 reaches 255.
        HSVtoRGB = FromArgb(255, CInt(Int(r * 255)), CInt(Int(g * 255)), CInt(Int(b * 255)))
    End Function
    Private Sub MyPicturebox1_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyPicturebox1.MouseDown
        ' The pixel is read from a copy of the background image, and the copy is disposed right
        ' after, so the picked color comes straight from the chart image.
        Dim bmp As New Bitmap(MyPicturebox1.BackgroundImage)
        Dim ret As Color = bmp.GetPixel(e.X, e.Y)
        bmp.Dispose()
        frmCurrentColorForm.Color_Change(ret, True, True)
    End Sub
    Friend Function getPaletteColor(ByVal paletteno As Byte) As Color
        Dim ret As Color
        Dim alpha As Integer = 255
        If MyPalette1.SupportsAlpha = True Then
            ' The reserved byte of the entry is used as alpha only for palettes with alpha;
            ' otherwise the result is opaque.
            alpha = MyPalette1.getPaletteColorArray(paletteno).reserved
        End If
        ret = FromArgb(alpha, MyPalette1.getPaletteColorArray(paletteno).Red, MyPalette1.getPaletteColorArray(paletteno).Green, MyPalette1.getPaletteColorArray(paletteno).Blue)
        Return ret
    End Function
    Friend Sub setPaletteColor(ByVal paletteno As Byte, ByVal clr As Color)
        Dim entry As New stcPalette()
        Dim alpha As Byte = 255
        If MyPalette1.SupportsAlpha = True Then
            ' Mirrors getPaletteColor, so a color written and read back keeps its alpha only when
            ' the palette supports it.
            alpha = clr.A
        End If
        With entry
            .reserved = alpha ' A value (Alpha)
            .Red = clr.R
            .Green = clr.G
            .Blue = clr.B
        End With
        MyPalette1.setPaletteColorArray(paletteno, entry)
        ' SelectChange is true only while forcePaint runs and is reset right after it.
        MyPalette1.SelectChange = True
        MyPalette1.forcePaint()
        MyPalette1.SelectChange = False
    End Sub
    Private Sub MyPalette1_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyPalette1.MouseDown

        Dim ret As Color
        If MyPalette1.SupportsAlpha = False Then
            Dim paletteColor As Color = MyPalette1.SelectPaletteColor
            ret = FromArgb(255, paletteColor.R, paletteColor.G, paletteColor.B)
        Else
            ret = MyPalette1.SelectPaletteColor
        End If
        frmCurrentColorForm.Color_Change(ret, True, True)
    End Sub

    Private Sub ColorPaletteForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim asm As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly
        ' The resource set is found by the assembly name plus ".Resources", and the "Color" entry
        ' is copied into a new Bitmap for the chart.
        Dim rsrc As New Resources.ResourceManager(asm.GetName.Name & ".Resources", asm)
        MyPicturebox1.BackgroundImage = New Bitmap(CType(rsrc.GetObject("Color"), Image))
        ' Font scaling can make the box larger than the chart; GetPixel fails outside it.
        MyPicturebox1.ClientSize = MyPicturebox1.BackgroundImage.Size
    End Sub
End Class
