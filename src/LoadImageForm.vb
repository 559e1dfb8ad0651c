' Lets the user pick a square region of a loaded picture, or the whole picture, and turns it into
' icon images of the sizes and colour depths ticked in a tree, handing each result to the owning
' IconForm. The picture is shown twice: pbLoadImageAll holds a copy displayed whole, while
' pbLoadImage repaints that copy shifted by the two scroll bar values. Two frame controls mark the
' crop square and are dragged in step: mpFrame is positioned in Panel2 coordinates and mpFrame1 in
' pbLoadImage coordinates. Layout helpers resize the box and scroll bars whenever the mode, the
' crop size or the form size changes. On OK each format is cropped or scaled, fitted to its aspect
' ratio and centred, then either reduced to a median-cut palette and mapped to indices or read as
' ARGB, in both cases with a one-byte-per-pixel transparency mask, before createIconForm32 is
' called. The picture must be set, by the Bitmap constructor or by the Load handler from
' strFileName, before the rest of Load runs.
Imports System.IO
Imports System.Runtime.InteropServices
Partial Public Class LoadImageForm
    ''' <summary>
    ''' Win32 GDI constants for the declarations below: a raster operation for plain copying, a
    ''' stretch mode and a background mode.
    ''' </summary>
    Private Const SRCCOPY As Integer = &HCC0020
    Private Const HALFTONE As Integer = 4
    Private Const OPAQUE As Integer = 2

    ''' <summary>
    ''' Win32 GDI and msimg32 entry points for copying, stretching and colour-keyed copying between
    ''' device contexts; handles are marshalled as IntPtr or Integer exactly as each declaration
    ''' states.
    ''' </summary>
    Private Declare Function BitBlt Lib "gdi32.dll" (ByVal hdcDest As IntPtr, ByVal nXDest As Integer, ByVal nYDest As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hdcSrc As IntPtr, ByVal nXSrc As Integer, ByVal nYSrc As Integer, ByVal dwRop As Integer) As Boolean
    Private Declare Function StretchBlt Lib "gdi32.dll" (ByVal hdc As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hSrcDC As IntPtr, ByVal xSrc As Integer, ByVal ySrc As Integer, ByVal nSrcWidth As Integer, ByVal nSrcHeight As Integer, ByVal dwRop As Integer) As Integer
    Private Declare Function SetStretchBltMode Lib "gdi32.dll" (ByVal hdc As IntPtr, ByVal nStretchMode As Integer) As Integer
    Private Declare Function CreateCompatibleDC Lib "gdi32.dll" (ByVal hDC As Integer) As Integer
    Private Declare Function DeleteDC Lib "gdi32.dll" (ByVal hdc As Integer) As Integer
    Private Declare Function SelectObject Lib "gdi32.dll" (ByVal hdc As Integer, ByVal hObject As Integer) As Integer
    Private Declare Function DeleteObject Lib "gdi32.dll" (ByVal hObject As Integer) As Integer
    Private Declare Function SetBkMode Lib "gdi32.dll" (ByVal hdc As Integer, ByVal nBkMode As Integer) As Integer
    Private Declare Function SetBkColor Lib "gdi32.dll" (ByVal hdc As Integer, ByVal crColor As Integer) As Integer
    Private Declare Function CreateCompatibleBitmap Lib "gdi32.dll" (ByVal Hdc As IntPtr, ByVal nWidth As Integer, ByVal nHeight As Integer) As IntPtr
    Private Declare Function TransparentBlt Lib "msimg32.dll" (ByVal hdcDest As IntPtr, ByVal nXOriginDest As Integer, ByVal nYOriginDest As Integer, ByVal nWidthDest As Integer, ByVal hHeightDest As Integer, ByVal hdcSrc As IntPtr, ByVal nXOriginSrc As Integer, ByVal nYOriginSrc As Integer, ByVal nWidthSrc As Integer, ByVal nHeightSrc As Integer, ByVal crTransparent As Integer) As Boolean
    Private Declare Function CreateSolidBrush Lib "gdi32.dll" (ByVal crColor As Integer) As Integer
    Private Declare Function CreatePen Lib "gdi32.dll" (ByVal fnPenStyle As Integer, ByVal nWidth As Integer, ByVal crColor As Integer) As Integer

    ''' <summary>
    ''' Only stores the file name; the Load handler reads the file through setLoadImage when the
    ''' name is non-empty. The fixed 500×390 layout of the parameterless constructor is not applied
    ''' by this constructor.
    ''' </summary>
    Friend Sub New(ByVal strfname As String, ByRef icoform As IconForm)

        ' この呼び出しはデザイナーで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        strFileName = strfname
        frmIconForm = icoform
    End Sub
    ''' <summary>
    ''' The picture is copied at once through setLoadImage, so the caller keeps ownership of img and
    ''' may dispose it. strFileName is blanked so the Load handler does not reload anything from
    ''' disk.
    ''' </summary>
    Friend Sub New(ByVal img As Bitmap, ByRef icoform As IconForm)

        ' この呼び出しはデザイナーで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        strFileName = ""
        setLoadImage(img)
        frmIconForm = icoform
    End Sub
    ''' <summary>
    ''' Fixes the picture box at 500×390, with the vertical bar just to its right and the horizontal
    ''' bar just below it; both stay hidden until DisplayScrollbars finds the picture overflowing.
    ''' </summary>
    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        pbLoadImage.SuspendLayout()
        pbLoadImage.Size = New Size(500, 390)
        pbLoadImage.SizeMode = PictureBoxSizeMode.Normal
        VScrollBar1.Location = New Point(500, 0)
        VScrollBar1.Size = New Size(20, 390)
        VScrollBar1.Visible = False
        HScrollBar1.Location = New Point(0, 390)
        HScrollBar1.Size = New Size(500, 20)
        HScrollBar1.Visible = False
        pbLoadImage.ResumeLayout(False)
    End Sub
    Private strFilename_ As String
    Public Property strFileName() As String
        Get
            Return strFilename_
        End Get
        Set(ByVal value As String)
            strFilename_ = value
        End Set
    End Property
    ''' <summary>
    ''' Source picture for every crop and conversion. The two picture boxes only hold copies made in
    ''' the Load handler, so drawing or disposing those never touches this bitmap.
    ''' </summary>
    Private bmpLoadImage_ As Bitmap
    Public Property bmpLoadImage() As Bitmap
        Get
            Return bmpLoadImage_
        End Get
        Set(ByVal value As Bitmap)
            bmpLoadImage_ = value
        End Set
    End Property
    ''' <summary>
    ''' Owner that receives each finished icon through createIconForm32; its Icons collection is
    ''' checked so that formats it already holds are not added twice.
    ''' </summary>
    Private frmIconForm As IconForm
    ''' <summary>
    ''' Edge of the crop opening in screen pixels in scale mode (set from cmbScale), or the target
    ''' format size in whole-image mode. btnOK scales crop offsets by the format size divided by
    ''' this value.
    ''' </summary>
    Private intIconWidth_ As Integer
    Public Property intIconWidth() As Integer
        Get
            Return intIconWidth_
        End Get
        Set(ByVal value As Integer)
            intIconWidth_ = value
        End Set
    End Property
    Private intIconHeight_ As Integer
    Public Property intIconHeight() As Integer
        Get
            Return intIconHeight_
        End Get
        Set(ByVal value As Integer)
            intIconHeight_ = value
        End Set
    End Property
    ''' <summary>
    ''' Part of the icon the picture actually covers after aspect fitting. Example: a 200×100
    ''' picture into a 32×32 icon gives 32×16. It is passed to createIconForm32 beside the full
    ''' size.
    ''' </summary>
    Private intIconValidWidth_ As Integer
    Public Property intIconValidWidth() As Integer
        Get
            Return intIconValidWidth_
        End Get
        Set(ByVal value As Integer)
            intIconValidWidth_ = value
        End Set
    End Property
    Private intIconValidHeight_ As Integer
    Public Property intIconValidHeight() As Integer
        Get
            Return intIconValidHeight_
        End Get
        Set(ByVal value As Integer)
            intIconValidHeight_ = value
        End Set
    End Property
    Private transparent_ As Boolean
    Public Property Transparent() As Boolean
        Get
            Return transparent_
        End Get
        Set(ByVal value As Boolean)
            transparent_ = value
        End Set
    End Property
    Private transparentcolor_ As System.Drawing.Color
    Public Property TransparentColor() As System.Drawing.Color
        Get
            Return transparentcolor_
        End Get
        Set(ByVal value As System.Drawing.Color)
            transparentcolor_ = value
        End Set
    End Property
    Private palette_ As System.Drawing.Imaging.ColorPalette
    Public Property Palette() As System.Drawing.Imaging.ColorPalette
        Get
            Return palette_
        End Get
        Set(ByVal value As System.Drawing.Imaging.ColorPalette)
            palette_ = value
        End Set
    End Property
    ''' <summary>
    ''' The image reads from its stream for as long as it lives (frames, copies), so the file's
    ''' bytes go into a MemoryStream that is left open; the file itself is closed at once.
    ''' </summary>
    Private Sub setLoadImage(ByVal strFname As String)
        Dim stream As MemoryStream
        ' Any earlier picture is disposed before a new one replaces it, so repeated loads do not
        ' keep old bitmaps alive.
        If Not bmpLoadImage Is Nothing Then bmpLoadImage_.Dispose()
        stream = New MemoryStream(File.ReadAllBytes(strFname))
        bmpLoadImage_ = System.Drawing.Image.FromStream(stream)
    End Sub
    ''' <summary>
    ''' Makes an independent Bitmap copy of img, so the caller may dispose its own image afterwards
    ''' without affecting this form.
    ''' </summary>
    Private Sub setLoadImage(ByVal img As Image)
        If Not IsNothing(bmpLoadImage_) Then bmpLoadImage_.Dispose()
        bmpLoadImage_ = New Bitmap(img)
    End Sub
    ''' <summary>
    ''' Disposes the bitmap the caller passes and, through ByRef, replaces the caller's variable
    ''' with a fresh copy of img.
    ''' </summary>
    Private Sub setImage(ByVal img As Image, ByRef bmpImg As Bitmap)
        bmpImg.Dispose()
        bmpImg = New Bitmap(img)
    End Sub
    ''' <summary>
    ''' Scales all of img into the top-left sz rectangle of bmpImg. rdPicture selects bicubic
    ''' smoothing for photographs; otherwise nearest neighbour keeps hard pixel edges. btnOK creates
    ''' bmpImg exactly sz in size, so the drawing covers it completely.
    ''' </summary>
    Private Sub setImage(ByRef img As Image, ByRef bmpImg As Bitmap, ByVal sz As Size)
        Dim g As Graphics

        g = Graphics.FromImage(bmpImg)
        If rdPicture.Checked = True Then
            g.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
        Else
            g.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.NearestNeighbor
        End If
        ' SourceCopy writes the source's alpha directly instead of blending it over the black
        ' fill, so transparent pixels stay transparent and later become mask 1.
        g.CompositingMode = System.Drawing.Drawing2D.CompositingMode.SourceCopy
        g.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.HighQuality
        g.PixelOffsetMode = System.Drawing.Drawing2D.PixelOffsetMode.HighQuality
        g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighQuality
        ' Opaque black background; with SourceCopy it is replaced wherever the scaled image lands.
        g.Clear(Color.FromArgb(255, 0, 0, 0))

        g.DrawImage(img, New Rectangle(0, 0, sz.Width, sz.Height), _
                    0, 0, img.Width, img.Height, _
                    GraphicsUnit.Pixel)
        g.Dispose()

    End Sub

    ''' <summary>
    ''' Disposes the two display copies made in the Load handler; bmpLoadImage itself is not
    ''' disposed here.
    ''' </summary>
    Private Sub LoadImageForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        pbLoadImage.Image.Dispose()
        pbLoadImageAll.Image.Dispose()
    End Sub

    ''' <summary>
    ''' Builds the display copies, initialises both frames, chooses the visible view from rdAll,
    ''' sets the default 32-pixel crop and pre-ticks the default formats. Order matters:
    ''' pbLoadImage.Image must exist before cmbScale is set below, because its change handler does
    ''' nothing while the box has no image.
    ''' </summary>
    Private Sub LoadImageForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim gPath As System.Drawing.Drawing2D.GraphicsPath
        Dim intFHeight As Integer
        Dim intFWidth As Integer

        If strFileName <> "" Then
            setLoadImage(strFileName)
        End If

        ' pbLoadImage and pbLoadImageAll each get their own copy of bmpLoadImage; FormClosed
        ' disposes both.
        pbLoadImage.Image = New Bitmap(bmpLoadImage)

        pbLoadImageAll.Image = New Bitmap(bmpLoadImage)

        ' Frame initialisation receives the visible part of the picture, the smaller of box and
        ' picture on each axis. Example: an 800×300 picture in a 500×390 box gives 500×300.
        If pbLoadImage.Width >= pbLoadImage.Image.Width Then
            intFWidth = pbLoadImage.Image.Width
        Else
            intFWidth = pbLoadImage.Width
        End If
        If pbLoadImage.Height >= pbLoadImage.Image.Height Then
            intFHeight = pbLoadImage.Image.Height
        Else
            intFHeight = pbLoadImage.Height
        End If

        'mpframe1の表示
        mpFrame1.init(intFWidth, intFHeight)

        'パネルフレーム作成
        mpFrame.init(Panel2.Width, Panel2.Height)

        ' Only after the frames are initialised does the box take the picture's full size;
        ' DisplayScrollbars later trims it to fit the panel.
        pbLoadImage.Width = pbLoadImage.Image.Width
        pbLoadImage.Height = pbLoadImage.Image.Height

        ' Each BringToFront puts that control above those raised before it, so pbLoadImageAll ends
        ' on top, then pbLoadImage, then mpFrame.
        mpFrame.BringToFront()
        pbLoadImage.BringToFront()
        pbLoadImageAll.BringToFront()
        ' Whole-image mode hides the scrolling box and its frame. Scale mode shows them and lays
        ' out the bars before computing their ranges, because SetScrollBarValues reads the bars'
        ' Visible flags.
        If rdAll.Checked = True Then
            pbLoadImage.Visible = False
            pbLoadImageAll.Visible = True
            mpFrame.Visible = False
            SetScrollBarValues()
            SetImageSizeAll()
        Else
            pbLoadImageAll.Visible = False
            pbLoadImage.Visible = True
            VScrollBar1.BringToFront()
            HScrollBar1.BringToFront()
            mpFrame.Visible = True
            DisplayScrollbars()
            SetScrollBarValues()
            Refresh()

        End If

        '先にmpFrame1（不透明）を表示してから。mpFrame（透過）を表示する事。

        cmbScale.SelectedIndex = 2
        ' When this changes the index it raises cmbScale_SelectedIndexChanged, which sizes both
        ' frames to 32 plus two line widths and clamps their position. The combo then stays
        ' disabled until the rdScale handler enables it.
        cmbScale.Enabled = False
        ' Two nested rectangles in one path: under the default alternate fill mode the inner one
        ' becomes a hole, so each frame control keeps only its border ring and the picture shows
        ' through the middle. Example: LineWidth 2 on a 36×36 frame leaves a 32×32 opening at (2,
        ' 2).
        gPath = New System.Drawing.Drawing2D.GraphicsPath()
        gPath.AddRectangle(New Rectangle(0, 0, mpFrame1.Width, mpFrame1.Height))
        gPath.AddRectangle(New Rectangle(mpFrame1.LineWidth, mpFrame1.LineWidth, _
                                         mpFrame1.Width - mpFrame1.LineWidth * 2, _
                                         mpFrame1.Height - mpFrame1.LineWidth * 2))
        gPath.CloseFigure()

        mpFrame1.Region = New System.Drawing.Region(gPath)
        mpFrame.Region = New System.Drawing.Region(gPath)


        ' Pre-ticks the child keyed "8" under the first, third, fourth and seventh size nodes;
        ' btnOK treats StateImageIndex 1 as ticked.
        Me.TreeView1.Nodes(0).Expand()
        Me.TreeView1.Nodes(0).Nodes("8").StateImageIndex = 1

        Me.TreeView1.Nodes(2).Expand()
        Me.TreeView1.Nodes(2).Nodes("8").StateImageIndex = 1

        Me.TreeView1.Nodes(3).Expand()
        Me.TreeView1.Nodes(3).Nodes("8").StateImageIndex = 1

        Me.TreeView1.Nodes(6).Expand()
        Me.TreeView1.Nodes(6).Nodes("8").StateImageIndex = 1

    End Sub

    ''' <summary>
    ''' Places pbLoadImage as DisplayScrollbars does but leaves the scroll bars untouched. A picture
    ''' that fits is centred in Panel2 at its own size; one that overflows is pinned to the panel
    ''' edge and sized to the panel less any 20-pixel bar strip.
    ''' </summary>
    Private Sub setLoadImageSize()
        Dim pY As Integer
        Dim pX As Integer
        Dim scrH As Integer
        Dim scrW As Integer
        Dim sPs, sPh As Point

        '必要なスクロールバーの幅・高さを求める()
        If Panel2.Width >= pbLoadImage.Image.Width Then
            scrW = 0
        Else
            scrW = 20
        End If

        If Panel2.Height >= pbLoadImage.Image.Height Then
            scrH = 0
        Else
            scrH = 20
        End If

        ' Horizontal placement. Example: panel 523 wide, picture 200 wide, no bars: pX = (523 -
        ' 200 - 0) / 2 = 161.5, which the conversion to Integer rounds to 162.
        If Panel2.Width >= pbLoadImage.Image.Width + scrW Then
            If Panel2.Height >= pbLoadImage.Image.Height + scrH Then
                pX = CType((Panel2.Width - pbLoadImage.Image.Width - scrW) / 2, Integer)
                If pX < 0 Then pX = 0
                sPs = New Point(pX, pbLoadImage.Location.Y)
                ' A pX of 0 means picture plus reserved strip exactly fills the width, so the box
                ' is stretched to the whole panel rather than the picture width.
                If pX = 0 Then
                    pbLoadImage.Width = Panel2.Width
                Else
                    pbLoadImage.Width = pbLoadImage.Image.Width
                End If
            Else
                ' The picture fits across, but a vertical bar is needed, so 20 pixels on the right
                ' are kept free before centring.
                pX = CType((Panel2.Width - pbLoadImage.Image.Width - 20) / 2, Integer)
                If pX < 0 Then pX = 0
                sPs = New Point(pX, pbLoadImage.Location.Y)
                If pX = 0 Then
                    pbLoadImage.Width = Panel2.Width - 20
                Else
                    pbLoadImage.Width = pbLoadImage.Image.Width
                End If

            End If
            pbLoadImage.Location = sPs
        Else
            ' Too wide: the box starts at the panel's left edge and spans the panel, and scrolling
            ' reveals the rest.
            pbLoadImage.Location = New Point(0, pbLoadImage.Location.Y)
            If Panel2.Height >= pbLoadImage.Image.Height + scrW Then
                pbLoadImage.Width = Panel2.Width
            Else
                pbLoadImage.Width = Panel2.Width - 20
            End If
        End If

        ' Vertical placement mirrors the horizontal one, using heights and scrH.
        If Panel2.Height >= pbLoadImage.Image.Height + scrH Then
            If Panel2.Width >= pbLoadImage.Image.Width + scrW Then
                pY = CType((Panel2.Height - pbLoadImage.Image.Height - scrH) / 2, Integer)
                If pY < 0 Then pY = 0
                sPh = New Point(pbLoadImage.Location.X, pY)
                If pY = 0 Then
                    pbLoadImage.Height = Panel2.Height
                Else
                    pbLoadImage.Height = pbLoadImage.Image.Height
                End If
            Else
                pY = CType((Panel2.Height - pbLoadImage.Image.Height - 20) / 2, Integer)
                If pY < 0 Then pY = 0
                sPh = New Point(pbLoadImage.Location.X, pY)
                If pY = 0 Then
                    pbLoadImage.Height = Panel2.Height - 20
                Else
                    pbLoadImage.Height = pbLoadImage.Image.Height
                End If

            End If
            pbLoadImage.Location = sPh
        Else
            pbLoadImage.Location = New Point(pbLoadImage.Location.X, 0)
            If Panel2.Width >= pbLoadImage.Image.Width + scrH Then
                pbLoadImage.Height = Panel2.Height
            Else
                pbLoadImage.Height = Panel2.Height - 20
            End If
        End If

    End Sub

    ''' <summary>
    ''' Places pbLoadImage as setLoadImageSize does and also decides which bars show: a bar appears
    ''' when the picture overflows that axis, or when the other bar's 20-pixel strip takes away the
    ''' slack. It must run before SetScrollBarValues, which reads the bars' Visible flags.
    ''' </summary>
    Private Sub DisplayScrollbars()

        Dim pY As Integer
        Dim pX As Integer
        Dim scrH As Integer
        Dim scrW As Integer
        Dim sPs, sPh As Point

        '必要なスクロールバーの幅・高さを求める()
        If Panel2.Width >= pbLoadImage.Image.Width Then
            scrW = 0
        Else
            scrW = 20
        End If
        If Panel2.Height >= pbLoadImage.Image.Height Then
            scrH = 0
        Else
            scrH = 20
        End If

        If Panel2.Width >= pbLoadImage.Image.Width + scrW Then
            HScrollBar1.Visible = False
            If Panel2.Height >= pbLoadImage.Image.Height + scrH Then
                pX = CType((Panel2.Width - pbLoadImage.Image.Width - scrW) / 2, Integer)
                If pX < 0 Then pX = 0
                sPs = New Point(pX, pbLoadImage.Location.Y)
                If pX = 0 Then
                    pbLoadImage.Width = Panel2.Width
                Else
                    pbLoadImage.Width = pbLoadImage.Image.Width
                End If
            Else
                pX = CType((Panel2.Width - pbLoadImage.Image.Width - 20) / 2, Integer)
                If pX < 0 Then pX = 0
                sPs = New Point(pX, pbLoadImage.Location.Y)
                If pX = 0 Then
                    pbLoadImage.Width = Panel2.Width - 20
                    ' The reserved vertical strip consumed the remaining width, so the horizontal
                    ' bar is shown as well.
                    HScrollBar1.Visible = True
                    HScrollBar1.BringToFront()

                Else
                    pbLoadImage.Width = pbLoadImage.Image.Width
                End If

            End If
            pbLoadImage.Location = sPs
        Else
            HScrollBar1.Visible = True
            HScrollBar1.BringToFront()

            pbLoadImage.Location = New Point(0, pbLoadImage.Location.Y)
            If Panel2.Height >= pbLoadImage.Image.Height + scrW Then
                pbLoadImage.Width = Panel2.Width
            Else
                pbLoadImage.Width = Panel2.Width - 20
            End If
        End If

        If Panel2.Height >= pbLoadImage.Image.Height + scrH Then
            VScrollBar1.Visible = False
            If Panel2.Width >= pbLoadImage.Image.Width + scrW Then
                pY = CType((Panel2.Height - pbLoadImage.Image.Height - scrH) / 2, Integer)
                If pY < 0 Then pY = 0
                sPh = New Point(pbLoadImage.Location.X, pY)
                If pY = 0 Then
                    pbLoadImage.Height = Panel2.Height
                Else
                    pbLoadImage.Height = pbLoadImage.Image.Height
                End If
            Else
                pY = CType((Panel2.Height - pbLoadImage.Image.Height - 20) / 2, Integer)
                If pY < 0 Then pY = 0
                sPh = New Point(pbLoadImage.Location.X, pY)
                If pY = 0 Then
                    pbLoadImage.Height = Panel2.Height - 20
                    VScrollBar1.Visible = True
                    VScrollBar1.BringToFront()

                Else
                    pbLoadImage.Height = pbLoadImage.Image.Height
                End If

            End If
            pbLoadImage.Location = sPh
        Else
            VScrollBar1.Visible = True
            VScrollBar1.BringToFront()

            pbLoadImage.Location = New Point(pbLoadImage.Location.X, 0)
            If Panel2.Width >= pbLoadImage.Image.Width + scrH Then
                pbLoadImage.Height = Panel2.Height
            Else
                pbLoadImage.Height = Panel2.Height - 20
            End If
        End If

        ' Final bar sizing: with both bars shown each is shortened by 20 so they do not overlap in
        ' the bottom-right corner; with one bar it spans the whole panel edge. MaximumSize is
        ' raised together with the size so the new length is not clipped.
        If HScrollBar1.Visible = True And VScrollBar1.Visible = True Then
            HScrollBar1.MaximumSize = New Size(Panel2.Width - 20, 20)
            HScrollBar1.Width = Panel2.Width - 20
            HScrollBar1.Location = New Point(0, Panel2.Height - 20)
            VScrollBar1.MaximumSize = New Size(20, Panel2.Height - 20)
            VScrollBar1.Height = Panel2.Height - 20
            VScrollBar1.Location = New Point(Panel2.Width - 20, 0)
        ElseIf HScrollBar1.Visible = True Then
            HScrollBar1.MaximumSize = New Size(Panel2.Width, 20)
            HScrollBar1.Width = Panel2.Width
            HScrollBar1.Location = New Point(0, Panel2.Height - 20)
        ElseIf VScrollBar1.Visible = True Then
            VScrollBar1.MaximumSize = New Size(20, Panel2.Height)
            VScrollBar1.Height = Panel2.Height
            VScrollBar1.Location = New Point(Panel2.Width - 20, 0)
        End If

    End Sub

    ''' <summary>
    ''' Ranges each visible bar so its largest reachable value equals the hidden overflow in pixels.
    ''' A WinForms bar reaches at most Maximum - LargeChange + 1, hence the -1 and the later +
    ''' LargeChange. Example: picture 800 wide, box 500: Maximum 299, LargeChange 30 (29.9 rounded),
    ''' SmallChange 15, Maximum 329, top value 300.
    ''' </summary>
    Public Sub SetScrollBarValues()

        VScrollBar1.Minimum = 0
        HScrollBar1.Minimum = 0

        If HScrollBar1.Visible = True Then
            If pbLoadImage.Image.Size.Width - pbLoadImage.Width > 0 Then
                HScrollBar1.Maximum = pbLoadImage.Image.Size.Width - pbLoadImage.Width - 1
            End If
            HScrollBar1.LargeChange = HScrollBar1.Maximum / 10
            HScrollBar1.SmallChange = HScrollBar1.Maximum / 20
            HScrollBar1.Maximum = HScrollBar1.Maximum + HScrollBar1.LargeChange
        Else
            ' A hidden bar is zeroed so painting and cropping use no offset on that axis.
            HScrollBar1.Value = 0
        End If

        If VScrollBar1.Visible = True Then
            If pbLoadImage.Image.Size.Height - pbLoadImage.Height > 0 Then
                VScrollBar1.Maximum = pbLoadImage.Image.Size.Height - pbLoadImage.Height - 1
            End If
            VScrollBar1.LargeChange = VScrollBar1.Maximum / 10


            VScrollBar1.SmallChange = VScrollBar1.Maximum / 20
            VScrollBar1.Maximum = VScrollBar1.Maximum + VScrollBar1.LargeChange
        Else
            ' Same reset for the vertical axis; btnOK adds VScrollBar1.Value to the crop origin.
            VScrollBar1.Value = 0
        End If
    End Sub
    ''' <summary>
    ''' The image's own size is compared, as under Mono AutoSize resizes the box only later.
    ''' Oversized images are zoomed to fill the panel from its top-left; smaller ones are centred at
    ''' 1:1. Example:
    ''' 200×100 in 523×463 lands at (162, 182).
    ''' </summary>
    Private Sub SetImageSizeAll()

        pbLoadImageAll.SizeMode = PictureBoxSizeMode.AutoSize
        ' Zoom keeps the picture's aspect ratio inside the panel-sized box, so an oversized
        ' picture is shown whole.
        If pbLoadImageAll.Image.Width > Panel2.Width OrElse pbLoadImageAll.Image.Height > Panel2.Height Then
            pbLoadImageAll.SizeMode = PictureBoxSizeMode.Zoom
            'サイズの大きい方に合わせて左上から

            pbLoadImageAll.Location = New Point(0, 0)
            pbLoadImageAll.Size = New Size(Panel2.Width, Panel2.Height)
        Else
            pbLoadImageAll.SizeMode = PictureBoxSizeMode.Normal

            pbLoadImageAll.Location = New Point((Panel2.Width - pbLoadImageAll.Image.Width) / 2, (Panel2.Height - pbLoadImageAll.Image.Height) / 2)
            pbLoadImageAll.Width = pbLoadImageAll.Image.Width
            pbLoadImageAll.Height = pbLoadImageAll.Image.Height
        End If
    End Sub
    ''' <summary>
    ''' Counts OK clicks. It is only incremented, so only the first click converts; later clicks,
    ''' including ones that arrive while DoEvents runs during the work, do nothing.
    ''' </summary>
    Private intClickCount As Integer
    ''' <summary>
    ''' Gathers the ticked formats, drops those the IconForm already holds, then converts the rest
    ''' one at a time. Per format the data moves from bmpLoadImage to bmpColor (crop or clone), to
    ''' bmpBlur (aspect-fitted), to bmpColorClone (centred in the full icon), then to an index or
    ''' colour array plus mask, and finally to createIconForm32.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim fmt As stcFormat
        Dim clrArray() As System.Drawing.Color
        Dim clrIndex() As Byte
        Dim mask() As Byte
        Dim progressDone As Integer
        Dim bmpColor As Bitmap
        Dim bmpBlur As Bitmap
        Dim pf As ProgressForm
        Dim maskAnd() As Byte
        Dim progressMax As Integer
        Dim intSortNo As Integer
        Dim h As Integer
        Dim c As Integer
        Dim fWidth As Integer
        Dim fHeight As Integer
        Dim fmtSize As System.Drawing.Size
        Dim cPalette() As stcPalette
        Dim cPaletteIndex As Microsoft.VisualBasic.Collection
        Dim colFmtDup As Microsoft.VisualBasic.Collection
        Dim imgPalette As System.Drawing.Imaging.ColorPalette
        Dim sortedFmts As SortedList
        Dim strErrMsg As String
        Dim cnt As Integer

        ' cPalette starts as Nothing; whether it is Nothing later selects the full-colour path,
        ' which is why it is also reset to Nothing after each format.
        cPalette = Nothing
        mask = Nothing
        maskAnd = Nothing
        colFmtDup = New Microsoft.VisualBasic.Collection
        sortedFmts = New SortedList
        progressMax = 0
        pf = Nothing
        Try
            intClickCount = intClickCount + 1
            If intClickCount = 1 Then
                ' The button is disabled and this form hidden during conversion; only the progress
                ' window stays on screen.
                btnOK.Enabled = False
                Me.Hide()
                Me.Cursor = Cursors.WaitCursor
                ' Two-level walk: top nodes carry "W×H" text, and their children carry the depth
                ' check boxes.
                For h = 0 To TreeView1.Nodes.Count - 1
                    For c = 0 To TreeView1.Nodes(h).Nodes.Count - 1
                        If TreeView1.Nodes(h).Nodes(c).StateImageIndex = 1 Then
                            Dim tmp(1) As String
                            ' Splitting on the × sign yields width and height; e.g. "48×48" gives
                            ' 48 and 48.
                            tmp = Split(TreeView1.Nodes(h).Text, "×")
                            fmt.Width = CType(tmp(0), Integer)
                            fmt.Height = CType(tmp(1), Integer)
                            ' The depth comes from the child's position c, not from its Name ("1",
                            ' "4", "8", "24", "32"). Reordering the children in the designer
                            ' therefore changes which depth each check box produces. cost only
                            ' weights the progress total; 24- and 32-bit use 0, so they add
                            ' nothing to progressMax.
                            Select Case c
                                Case 0
                                    fmt.BitCount = 1
                                    ' intSortNo orders depths within one size: 9991 (1-bit) > 9984
                                    ' (4-bit) > 9981 (8-bit) > 9924 (24-bit) > 9832 (32-bit), and
                                    ' the conversion loop runs from the highest key down.
                                    intSortNo = 9991
                                    fmt.cost = 320
                                Case 1
                                    fmt.BitCount = 4
                                    intSortNo = 9984
                                    fmt.cost = 240
                                Case 2
                                    fmt.BitCount = 8
                                    intSortNo = 9981
                                    fmt.cost = 160
                                Case 3
                                    fmt.BitCount = 24
                                    intSortNo = 9924
                                    fmt.cost = 0
                                Case Else
                                    fmt.BitCount = 32
                                    intSortNo = 9832
                                    fmt.cost = 0
                            End Select
                            ' Icons is created on first use so that Contains below works before
                            ' any icon exists.
                            If frmIconForm.Icons Is Nothing Then frmIconForm.Icons = New Collection
                            Dim strKey, strSort As String
                            ' The duplicate key is the size text plus strIconFormatText(c),
                            ' indexed by the same child position that chose the depth.
                            strKey = CType(fmt.Width, String) & "×" & CType(fmt.Height, String) & _
                                        strIconFormatText(c)
                            ' progressMax is the progress maximum. For example, 32×32 at BitCount 8 adds
                            ' 32*32*160 = 163840. It is added before the duplicate check, so
                            ' formats skipped below still count toward it.
                            progressMax = progressMax + fmt.Width * fmt.Height * fmt.cost
                            ' Formats already present are collected for one combined warning and
                            ' are not converted.
                            If frmIconForm.Icons.Contains(strKey) Then
                                colFmtDup.Add(strKey)
                            Else
                                ' Sort key: width and height padded to three digits, then
                                ' intSortNo. Example: 32×32 at 8 bits gives "0320329981" and 48×48
                                ' at 1 bit gives "0480489991"; SortedList compares these as
                                ' strings, so the downward loop handles larger sizes first.
                                strSort = String.Format("{0:d3}", fmt.Width) & _
                                            String.Format("{0:d3}", fmt.Height) & _
                                            String.Format("{0:d4}", intSortNo)
                                sortedFmts.Add(strSort, fmt)
                            End If
                        End If
                    Next
                Next
                ' Duplicates are reported, but conversion of the remaining formats still goes
                ' ahead.
                If colFmtDup.Count > 0 Then
                    strErrMsg = "以下の形式のアイコンは既に存在するため追加できません。" & vbCrLf
                    For cnt = 1 To colFmtDup.Count
                        strErrMsg = strErrMsg & colFmtDup.Item(cnt) & vbCrLf
                    Next
                    MessageBox.Show(strErrMsg, _
                                    "アイコンの追加", _
                                    MessageBoxButtons.OK, _
                                    MessageBoxIcon.Exclamation)
                    colFmtDup.Clear()
                End If
                ' Nothing is left to add: DialogResult becomes Abort and Exit Try skips the
                ' progress window and the conversion loop.
                If sortedFmts.Count = 0 Then
                    MessageBox.Show("追加可能なアイコンがありませんでした。", _
                                    "アイコンの追加", _
                                    MessageBoxButtons.OK, _
                                    MessageBoxIcon.Exclamation)
                    sortedFmts.Clear()
                    DialogResult = System.Windows.Forms.DialogResult.Abort
                    Exit Try
                End If
                progressDone = 0
                ' The progress window is owned by MainForm and painted at once, because the loop
                ' below lets messages through only at its DoEvents calls.
                pf = New ProgressForm()
                MainForm.AddOwnedForm(pf)
                pf.SetMax(progressMax)
                pf.SetValue(0)
                pf.Show()
                pf.ForcePaint()

                ' Walks from the highest sort key down: larger sizes first, and within one size
                ' 1-, 4-, 8-, 24- and then 32-bit.
                For h = sortedFmts.Count - 1 To 0 Step -1

                    fmt = sortedFmts.GetByIndex(h)

                    ' The Size built from a Point just carries fmt.Width and fmt.Height.
                    fmtSize = New System.Drawing.Size(New System.Drawing.Point(fmt.Width, fmt.Height))
                    imgPalette = Nothing
                    ' Scale mode crops the framed square; the Else branch uses the entire picture.
                    If rdScale.Checked = True Then
                        ' Mirrors cmbScale_SelectedIndexChanged so intIconWidth and intIconHeight
                        ' match the frame's opening when the crop is scaled.
                        Select Case cmbScale.SelectedIndex
                            Case 0
                                Me.intIconWidth = 16
                                Me.intIconHeight = 16
                            Case 1
                                Me.intIconWidth = 24
                                Me.intIconHeight = 24
                            Case 2
                                Me.intIconWidth = 32
                                Me.intIconHeight = 32
                            Case 3
                                Me.intIconWidth = 48
                                Me.intIconHeight = 48
                            Case 4
                                Me.intIconWidth = 96
                                Me.intIconHeight = 96
                            Case 5
                                Me.intIconWidth = 128
                                Me.intIconHeight = 128
                            Case 6
                                Me.intIconWidth = 256
                                Me.intIconHeight = 256
                        End Select
                        ' For multi-frame pictures only the first frame of the first frame
                        ' dimension is cropped.
                        Me.bmpLoadImage.SelectActiveFrame(New System.Drawing.Imaging.FrameDimension(bmpLoadImage.FrameDimensionsList(0)), 0)
                        ' The picture covers the opening on both axes, so the opening maps 1:1 to
                        ' picture pixels because pbLoadImage paints the picture shifted by the
                        ' scroll values. Example: scroll (100, 50), mpFrame1 at (20, 30),
                        ' LineWidth 2, 32-pixel opening gives ImgRect (122, 82, 32, 32), then
                        ' stretched to the format size.
                        If bmpLoadImage.Size.Width >= mpFrame1.Width - mpFrame1.LineWidth * 2 AndAlso _
                            bmpLoadImage.Size.Height >= mpFrame1.Height - mpFrame1.LineWidth * 2 Then
                            Dim ImgRect As New Rectangle(HScrollBar1.Value + mpFrame1.Left + mpFrame1.LineWidth, _
                                                   VScrollBar1.Value + mpFrame1.Top + mpFrame1.LineWidth, _
                                                   mpFrame1.Width - mpFrame1.LineWidth * 2, _
                                                   mpFrame1.Height - mpFrame1.LineWidth * 2)

                            ' 32bpp ARGB keeps the crop's alpha, which decides the mask later on.
                            bmpColor = New Bitmap(fmtSize.Width, fmtSize.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)


                            Dim g As Graphics
                            g = Graphics.FromImage(bmpColor)

                            If rdPicture.Checked = True Then
                                g.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
                            Else
                                g.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.NearestNeighbor
                            End If
                            g.CompositingMode = System.Drawing.Drawing2D.CompositingMode.SourceCopy
                            g.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.HighQuality
                            g.PixelOffsetMode = System.Drawing.Drawing2D.PixelOffsetMode.HighQuality
                            g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighQuality

                            ' Draws the whole crop into the whole format-sized bitmap; SourceCopy
                            ' copies alpha instead of blending it.
                            g.DrawImage(bmpLoadImage, (New Rectangle(0, 0, fmtSize.Width, fmtSize.Height)), ImgRect, GraphicsUnit.Pixel)

                            ' fWidth and fHeight become the format size, so for a square format
                            ' both ratios in the aspect step come out 1 and bmpBlur is a plain
                            ' copy.
                            fWidth = fmtSize.Width
                            fHeight = fmtSize.Height
                            g.Dispose()
                        Else
                            Dim iX, iY, iW, iH As Integer
                            Dim ImgRect As Rectangle

                            ' Per axis: if the picture covers the opening, use the framed window
                            ' plus scroll; otherwise start at the opening's offset, floored at 0,
                            ' and take the picture's full extent.
                            If bmpLoadImage.Size.Width >= mpFrame1.Width - mpFrame1.LineWidth * 2 Then
                                iX = HScrollBar1.Value + mpFrame1.Left + mpFrame1.LineWidth
                                iW = mpFrame1.Width - mpFrame1.LineWidth * 2
                            Else
                                If mpFrame1.Left + mpFrame1.LineWidth < 0 Then
                                    iX = 0
                                Else
                                    iX = mpFrame1.Left + mpFrame1.LineWidth
                                End If
                                iW = bmpLoadImage.Size.Width
                            End If
                            If bmpLoadImage.Size.Height >= mpFrame1.Height - mpFrame1.LineWidth * 2 Then
                                iY = VScrollBar1.Value + mpFrame1.Top + mpFrame1.LineWidth
                                iH = mpFrame1.Height - mpFrame1.LineWidth * 2
                            Else
                                If mpFrame1.Top + mpFrame1.LineWidth < 0 Then
                                    iY = 0
                                Else
                                    iY = mpFrame1.Top + mpFrame1.LineWidth
                                End If
                                iH = bmpLoadImage.Size.Height
                            End If
                            ImgRect = New Rectangle(iX, iY, iW, iH)

                            ' Destination offset in opening pixels: 0 when the opening starts
                            ' inside the picture, else the overhang. Example: mpFrame1.Left -10
                            ' with LineWidth 2 gives iX 8.
                            If mpFrame1.Left + mpFrame1.LineWidth >= 0 Then
                                iX = 0
                            Else
                                iX = (mpFrame1.Left + mpFrame1.LineWidth) * -1
                            End If
                            If mpFrame1.Top + mpFrame1.LineWidth >= 0 Then
                                iY = 0
                            Else
                                iY = (mpFrame1.Top + mpFrame1.LineWidth) * -1
                            End If

                            ' Offsets are scaled from opening pixels to format pixels. Example:
                            ' 16×16 picture, 32-pixel opening, overhang 8 on both axes, 64×64
                            ' format: factor 2, pt1 (16, 16), pt2.X = (8 + 16) * 2 = 48, so the
                            ' picture fills columns 16 to 47 and the rest keeps the new bitmap's
                            ' initial pixels.
                            Dim pt1 As New Point(CType(iX * (fmtSize.Width / Me.intIconWidth), Integer), _
                                                 CType(iY * (fmtSize.Height / Me.intIconHeight), Integer))
                            Dim pt2 As New Point(CType((iX + iW) * (fmtSize.Width / Me.intIconWidth), Integer), _
                                                 CType(iY * (fmtSize.Height / Me.intIconHeight), Integer))
                            Dim pt3 As New Point(CType(iX * (fmtSize.Width / Me.intIconWidth), Integer), _
                                            CType((iY + iH) * (fmtSize.Height / Me.intIconHeight), Integer))
                            Dim pt() As Point = {pt1, pt2, pt3}
                            Dim attr As New Imaging.ImageAttributes

                            bmpColor = New Bitmap(fmtSize.Width, fmtSize.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                            Dim g As Graphics
                            g = Graphics.FromImage(bmpColor)

                            If rdPicture.Checked = True Then
                                g.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
                            Else
                                g.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.NearestNeighbor
                            End If

                            g.CompositingMode = System.Drawing.Drawing2D.CompositingMode.SourceCopy
                            g.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.HighQuality
                            g.PixelOffsetMode = System.Drawing.Drawing2D.PixelOffsetMode.HighQuality
                            g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighQuality

                            ' Given as a Rectangle: with a parallelogram libgdiplus takes the whole
                            ' picture's size instead of ImgRect's.
                            g.DrawImage(bmpLoadImage, New Rectangle(pt1.X, pt1.Y, pt2.X - pt1.X, pt3.Y - pt1.Y), ImgRect, Drawing.GraphicsUnit.Pixel)

                            fWidth = fmtSize.Width
                            fHeight = fmtSize.Height
                            g.Dispose()

                        End If
                        imgPalette = bmpLoadImage.Palette

                    Else
                        ' bmpLoadImageを*fmtSizeに拡大・縮小してbmpColorー>mask
                        intIconWidth = fmtSize.Width
                        intIconHeight = fmtSize.Height
                        ' bmpColor is an untouched clone of the picture and fWidth and fHeight are
                        ' its size, so the aspect step below does all the scaling.
                        bmpColor = CType(bmpLoadImage.Clone, Bitmap)
                        fWidth = bmpLoadImage.Size.Width
                        fHeight = bmpLoadImage.Size.Height
                    End If

                    Dim Dratio As Double        'Param vertrication for Displaying Image to PictureBox
                    Dim NDratio As Double       'Param vertrication for GetPixel data from Form.Image
                    Dim bmpBlurSize As System.Drawing.Size
                    Dim wp As Integer
                    Dim hp As Integer

                    '注意：実際にはy座標が高い位置ほど先頭に格納される

                    If fWidth >= fHeight Then
                        '横長の画像

                        intIconValidWidth = fmtSize.Width
                        ' Landscape or square: full format width, height scaled by the aspect
                        ' ratio. Example: a 200×100 picture into 32×32 gives a valid size of
                        ' 32×16.
                        Me.intIconValidHeight = CType(fmtSize.Height * (fHeight / fWidth), Integer)
                        'Height / Width ... Tan
                        Dratio = fWidth / intIconValidWidth
                        ' Both ratios are source pixels per icon pixel, so dividing the picture
                        ' size by them gives the valid size: 200 / 6.25 = 32 and 100 / 6.25 = 16.
                        NDratio = fHeight / intIconValidHeight
                        ' In scale mode bmpColor is already at format size and is copied as is;
                        ' otherwise setImage shrinks or enlarges it to the valid size.
                        If rdScale.Checked = True Then
                            bmpBlur = New Bitmap(bmpColor)
                        Else
                            bmpBlurSize = New Size(bmpColor.Width / Dratio, bmpColor.Height / NDratio)
                            bmpBlur = New Bitmap(bmpBlurSize.Width, bmpBlurSize.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)

                            Call setImage(bmpColor, bmpBlur, bmpBlurSize)
                        End If
                        wp = fWidth - (fWidth Mod Dratio)
                        hp = fHeight - (fHeight Mod NDratio)


                    Else
                        '縦長の画像

                        intIconValidWidth = CType(fmtSize.Width * (fWidth / fHeight), Integer)
                        ' Portrait mirrors the landscape case: full format height, width scaled.
                        ' Example: 100×200 into 32×32 gives a valid size of 16×32.
                        Me.intIconValidHeight = fmtSize.Height
                        'Height / Width ... Tan
                        Dratio = fWidth / intIconValidWidth
                        NDratio = fHeight / intIconValidHeight

                        'bmpColor->bmpBlur
                        If rdScale.Checked = True Then
                            bmpBlur = New Bitmap(bmpColor)
                        Else
                            bmpBlurSize = New Size(bmpColor.Width / Dratio, bmpColor.Height / NDratio)
                            bmpBlur = New Bitmap(bmpBlurSize.Width, bmpBlurSize.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                            Call setImage(bmpColor, bmpBlur, bmpBlurSize)
                        End If
                        wp = fWidth - (fWidth Mod Dratio)
                        hp = fHeight - (fHeight Mod NDratio)

                    End If
                    ' Each format's share, width*height*cost, is spent in eighths. It goes 1/8
                    ' here, then 3/8 and 2/8 around indexing (or 5/8 on the full-colour path), and
                    ' 2/8 at the end of the loop. Example: 16×16 at BitCount 1 gives 16*16*320/8 =
                    ' 10240 per eighth.
                    progressDone = progressDone + fmt.Width * fmt.Height * fmt.cost * 1 / 8
                    ' Once 80% of progressMax is reached, the bar is pinned at full. If only 24/32-bit
                    ' formats are chosen, progressMax is 0 and progressDone / progressMax is NaN under VB's floating "/". The
                    ' test is then false and the bar stays at 0.
                    If progressDone / progressMax >= 0.8 Then
                        pf.SetValue(progressMax)
                    Else
                        pf.SetValue(progressDone)
                    End If
                    pf.ForcePaint()
                    Application.DoEvents()
                    ' Palette for indexed depths: 2, 16 or 256 entries are allocated, and
                    ' MedianCut is asked for that many colours, less the reserved count from
                    ' frmEnvironment when chkMkWkColor is ticked. Depths 24 and 32 match no case,
                    ' so cPalette stays Nothing.
                    Select Case fmt.BitCount

                        Case 1 : ReDim cPalette(1)
                            Call MedianCut(bmpBlur, 2, cPalette)
                        Case 4 : ReDim cPalette(15)
                            If Me.chkMkWkColor.Checked = True Then
                                Call MedianCut(bmpBlur, _
                                                16 - MainForm.frmEnvironment.WKColorNo16, _
                                                cPalette)
                            Else
                                Call MedianCut(bmpBlur, 16, cPalette)
                            End If

                        Case 8 : ReDim cPalette(255)
                            If Me.chkMkWkColor.Checked = True Then
                                Call MedianCut(bmpBlur,
                                               256 - MainForm.frmEnvironment.WKColorNo256,
                                               cPalette)
                            Else
                                Call MedianCut(bmpBlur, 256, cPalette)
                            End If

                    End Select
                    ' A palette was built, so this is an indexed format: exactly width*height
                    ' index bytes and the same number of mask bytes.
                    If (IsNothing(cPalette) = False) Then
                        ReDim clrIndex(fmtSize.Width * fmtSize.Height - 1)
                        ReDim mask(fmtSize.Width * fmtSize.Height - 1)

                        ' A fresh colour-to-index cache per format, because each format has its
                        ' own palette.
                        cPaletteIndex = New Collection

                        progressDone = progressDone + fmt.Width * fmt.Height * fmt.cost * 3 / 8
                        If progressDone / progressMax >= 0.8 Then
                            pf.SetValue(progressMax)
                        Else
                            pf.SetValue(progressDone)
                        End If
                        pf.ForcePaint()
                        Application.DoEvents()

                        ' bmpBlur is centred into a new 32bpp bitmap of the full format size; the
                        ' strips it does not cover become mask 1 later. Example: a 32×16 image
                        ' into 32×32 is drawn at (0, 8).
                        Dim bmpColorClone As Bitmap = New Bitmap(fmtSize.Width, fmtSize.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                        Dim gC As Graphics
                        gC = Graphics.FromImage(bmpColorClone)
                        gC.CompositingMode = System.Drawing.Drawing2D.CompositingMode.SourceCopy
                        gC.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.NearestNeighbor
                        gC.PixelOffsetMode = System.Drawing.Drawing2D.PixelOffsetMode.HighSpeed

                        gC.DrawImage(bmpBlur, (fmtSize.Width - bmpBlur.Width) \ 2, (fmtSize.Height - bmpBlur.Height) \ 2)

                        gC.Dispose()
                        ' Pixels are matched against the same number of palette entries that
                        ' MedianCut was asked to fill.
                        Select Case fmt.BitCount
                            Case 1
                                Call setIndexedColor(bmpColorClone, cPaletteIndex, clrIndex, cPalette, mask, 2)
                            Case 4
                                If Me.chkMkWkColor.Checked = True Then
                                    Call setIndexedColor(bmpColorClone, cPaletteIndex, clrIndex, cPalette, mask, 16 - _
                                                            MainForm.frmEnvironment.WKColorNo16)
                                Else
                                    Call setIndexedColor(bmpColorClone, cPaletteIndex, clrIndex, cPalette, mask, 16)
                                End If

                            Case 8
                                If Me.chkMkWkColor.Checked = True Then
                                    Call setIndexedColor(bmpColorClone, cPaletteIndex, clrIndex, cPalette, mask, 256 - _
                                                            MainForm.frmEnvironment.WKColorNo256)
                                Else
                                    Call setIndexedColor(bmpColorClone, cPaletteIndex, clrIndex, cPalette, mask, 256)
                                End If


                        End Select
                        bmpColorClone.Dispose()
                        progressDone = progressDone + fmt.Width * fmt.Height * fmt.cost * 2 / 8
                        If progressDone / progressMax >= 0.8 Then
                            pf.SetValue(progressMax)
                        Else
                            pf.SetValue(progressDone)
                        End If
                        pf.ForcePaint()
                        Application.DoEvents()
                        ' Passes the full size, the valid size, the per-pixel indices, the mask,
                        ' the palette and the bit depth.
                        Call frmIconForm.createIconForm32(New Drawing.Point(fmtSize.Width, fmtSize.Height), _
                                                          New Drawing.Point(intIconValidWidth, intIconValidHeight), _
                                                          clrIndex, _
                                                          mask, cPalette, fmt.BitCount)
                        ' Clears the cache so nothing from this format's palette carries over to
                        ' the next.
                        cPaletteIndex.Clear()
                    Else
                        ' Full-colour path for 24 and 32 bits: Color entries instead of indices,
                        ' and cPalette is still Nothing in the call below.
                        ReDim clrArray(fmtSize.Width * fmtSize.Height)
                        ReDim mask(fmtSize.Width * fmtSize.Height)
                        Dim bmpColorClone As Bitmap = New Bitmap(fmtSize.Width, fmtSize.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                        Dim gC As Graphics
                        gC = Graphics.FromImage(bmpColorClone)
                        gC.CompositingMode = System.Drawing.Drawing2D.CompositingMode.SourceCopy
                        gC.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.NearestNeighbor
                        gC.PixelOffsetMode = System.Drawing.Drawing2D.PixelOffsetMode.None

                        ' The same centring as the indexed path; e.g. a 16×32 image into 32×32
                        ' lands at (8, 0).
                        gC.DrawImage(bmpBlur, (fmtSize.Width - bmpBlur.Width) \ 2, (fmtSize.Height - bmpBlur.Height) \ 2)
                        gC.Dispose()
                        ' getIconColor reorders rows bottom-up and turns alpha of 127 or less into
                        ' mask 1.
                        Call getIconColor(bmpColorClone, clrArray, mask, fmtSize.Width, fmtSize.Height)

                        bmpColorClone.Dispose()

                        progressDone = progressDone + fmt.Width * fmt.Height * fmt.cost * 5 / 8
                        If progressDone / progressMax >= 0.8 Then
                            pf.SetValue(progressMax)
                        Else
                            pf.SetValue(progressDone)
                        End If
                        pf.ForcePaint()
                        Application.DoEvents()

                        If Not clrArray Is Nothing AndAlso Not mask Is Nothing Then
                            Call frmIconForm.createIconForm32(New Drawing.Point(fmtSize.Width, fmtSize.Height), _
                                                              New Drawing.Point(intIconValidWidth, intIconValidHeight), _
                                                              clrArray, _
                                                              mask, cPalette, fmt.BitCount)
                        End If

                    End If
                    '***Loop 内後処理()
                    bmpColor.Dispose()
                    bmpBlur.Dispose()
                    ' ReDim followed by Nothing returns cPalette to Nothing, so the next format's
                    ' IsNothing test chooses the right path even after an indexed format.
                    ReDim cPalette(0)
                    cPalette = Nothing

                    progressDone = progressDone + fmt.Width * fmt.Height * fmt.cost * 2 / 8
                    If progressDone / progressMax >= 0.8 Then
                        pf.SetValue(progressMax)
                    Else
                        pf.SetValue(progressDone)
                    End If
                    pf.ForcePaint()
                    Application.DoEvents()

                Next

                '最終処理
                pf.SetValue(progressMax)
                pf.ForcePaint()
                ' Keeps the full bar on screen for half a second before the window closes.
                Threading.Thread.Sleep(500)
                Application.DoEvents()
                pf.Close()
                Me.Cursor = Cursors.Default
            End If
        Catch ex As Exception
            ' An error in any format abandons the remaining ones: the progress window closes, the
            ' message shows the exception text, and DialogResult is set to Cancel.
            If Not pf Is Nothing Then
                pf.Close()
            End If
            MessageBox.Show("画像→アイコン変換中に以下のエラーが発生しました。" & vbCrLf & _
                            ex.Message, _
                            "アプリケーションエラー", _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Error, _
                            MessageBoxDefaultButton.Button1, _
                            MessageBoxOptions.DefaultDesktopOnly, _
                            False)
            DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Fills icon-sized colour and mask arrays from bmpLoadImage by averaging a small window of
    ''' source pixels for each pixel of the centred valid area, leaving the margins transparent with
    ''' mask 1. Rows are written bottom-up.
    ''' </summary>
    Private Sub getIconColorBlur(ByVal intWidth As Integer, _
                                     ByVal intHeight As Integer, _
                                         ByRef clrArray() As Color, _
                                         ByRef mask() As Byte)
        Dim wiW As Integer
        Dim wiH As Integer
        Dim p As Point
        Dim i As Integer
        Dim j As Integer
        Dim y As Integer
        Dim x As Integer
        Dim yi As Integer
        Dim xi As Integer
        Dim yi1 As Integer
        Dim xi1 As Integer
        Dim xx As Integer
        Dim yy As Integer

        Dim tmpColor As Color
        Dim rS As Integer
        Dim gS As Integer
        Dim bS As Integer
        Dim [aS] As Integer

        Dim rAve As Integer
        Dim aAve As Integer
        Dim gAve As Integer
        Dim bAve As Integer

        Try
            wiW = Me.intIconValidWidth
            wiH = Me.intIconValidHeight
            'color　array size => width * hegiht
            p.X = (Me.intIconWidth - Me.intIconValidWidth) \ 2
            p.Y = (Me.intIconHeight - Me.intIconValidHeight) \ 2
            'mask array size => as same as color
            ReDim clrArray(Me.intIconWidth * Me.intIconHeight)
            ReDim mask(Me.intIconWidth * Me.intIconHeight)

            '画像中心部の任意サイズの色と透明度を取る。
            '「平均して」現雨象の色とする。

            xi1 = 3
            ' Window size 3: the first output column averages a 2-wide band (x to xi - 1 with xi =
            ' x + 2), later ones a 3-wide band sliding by one source pixel per output pixel, e.g.
            ' columns 0..1, then 0..2, then 1..3.
            yi1 = 3
            y = 0
            yi = y + (yi1 - 1)

            For i = 0 To Me.intIconHeight - 1
                If i >= p.Y And _
                        i <= (p.Y + wiH - 1) Then

                    x = 0
                    xi = x + (xi1 - 1)
                    For j = 0 To Me.intIconWidth - 1
                        If j >= p.X And _
                            j <= (p.X + wiW - 1) Then
                            rS = 0
                            gS = 0
                            bS = 0
                            [aS] = 0
                            For xx = x To xi - 1 Step 1
                                For yy = y To yi - 1 Step 1
                                    With bmpLoadImage
                                        tmpColor = .GetPixel(xx, yy)
                                        rS = rS + tmpColor.R
                                        gS = gS + tmpColor.G
                                        bS = bS + tmpColor.B
                                        [aS] = [aS] + tmpColor.A
                                    End With
                                Next
                            Next
                            ' Each sum is divided by the actual window area: 4 for the first
                            ' corner pixel, 9 inside.
                            rAve = rS \ ((xi - x) * (yi - y))
                            gAve = gS \ ((xi - x) * (yi - y))
                            bAve = bS \ ((xi - x) * (yi - y))
                            aAve = [aS] \ ((xi - x) * (yi - y))

                            If rAve > 255 Then rAve = 255
                            If gAve > 255 Then gAve = 255
                            If bAve > 255 Then bAve = 255
                            If aAve > 255 Then aAve = 255

                            ' An average alpha of 0 marks the pixel transparent in the mask; any
                            ' other alpha counts as opaque.
                            If aAve <> 0 Then
                                ' Index (height - 1 - i) * width + j stores row i in bottom-up
                                ' position; row 0 of a 32-high icon goes to 31 * 32.
                                clrArray((Me.intIconHeight - (i + 1)) * Me.intIconWidth + j) = _
                                                            Color.FromArgb(CType(aAve, Byte), _
                                                                                    CType(rAve, Byte), _
                                                                                    CType(gAve, Byte), _
                                                                                    CType(bAve, Byte))
                                mask((Me.intIconHeight - (i + 1)) * Me.intIconWidth + j) = 0
                            Else
                                clrArray((Me.intIconHeight - (i + 1)) * Me.intIconWidth + j) = _
                                                            Color.FromArgb(CType(aAve, Byte), _
                                                                                CType(rAve, Byte), _
                                                                                CType(gAve, Byte), _
                                                                                CType(bAve, Byte))
                                mask((Me.intIconHeight - (i + 1)) * Me.intIconWidth + j) = 1
                            End If

                            If j = p.X Then
                                x = 0
                                xi = x + xi1
                            ElseIf j = p.X + wiW - 2 Then
                                x = x + 1
                                xi = x + (xi1 - 1)
                            Else
                                x = x + 1
                                xi = x + xi1
                            End If
                        Else
                            clrArray((Me.intIconHeight - (i + 1)) * Me.intIconWidth + j) = _
                                            Color.FromArgb(0, 0, 0, 0)
                            mask((Me.intIconHeight - (i + 1)) * Me.intIconWidth + j) = 1
                        End If

                    Next
                    ' Rows advance the window as columns do: the first output row uses source rows
                    ' 0..1, the next 0..2, then 1..3.
                    If i = p.Y Then
                        y = 0
                        yi = y + yi1
                    ElseIf i = p.Y + wiH - 2 Then
                        y = y + 1
                        yi = y + (yi1 - 1)
                    Else
                        y = y + 1
                        yi = y + yi1
                    End If

                Else
                    For j = 0 To Me.intIconWidth - 1
                        clrArray((Me.intIconHeight - (i + 1)) * Me.intIconWidth + j) = _
                                            Color.FromArgb(0, 0, 0, 0)
                        mask((Me.intIconHeight - (i + 1)) * Me.intIconWidth + j) = 1
                    Next

                End If
            Next
        Catch ex As Exception
            MessageBox.Show("画像→アイコン変換中に以下のエラーが発生しました。" & vbCrLf & _
                        ex.Message, _
                        "アプリケーションエラー", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Error, _
                        MessageBoxDefaultButton.Button1, _
                        MessageBoxOptions.DefaultDesktopOnly, _
                        False)
            DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Reads the locked 32bpp pixels directly and writes one Color and one mask byte per pixel,
    ''' bottom row first. Example: in a 16×16 bitmap the pixel at row 0, column 3 goes to index 15 *
    ''' 16 + 3 = 243. Both arrays need at least width*height entries.
    ''' </summary>
    Private Sub getIconColor(ByRef bmpClone As Bitmap, _
                                   ByRef clrArray() As Color, _
                                   ByRef mask() As Byte, _
                                     ByVal intIconWidth As Integer, _
                                     ByVal intIconHeight As Integer)

        Dim bmpdata As Imaging.BitmapData
        Dim bmpImgLockArea As Rectangle
        Dim bmpArrayLen As Integer
        Dim red As Byte
        Dim green As Byte
        Dim blue As Byte
        Dim alpha As Byte
        Dim bytesPerPixel As Integer
        Dim j As Integer
        Dim k As Integer
        Dim w As Integer
        Dim idxW As Integer

        bmpImgLockArea = New Rectangle(0, 0, bmpClone.Width, bmpClone.Height)
        bmpdata = bmpClone.LockBits(bmpImgLockArea, Imaging.ImageLockMode.ReadOnly, Imaging.PixelFormat.Format32bppArgb)

        bmpArrayLen = bmpdata.Height * bmpdata.Stride

        ' Format32bppArgb rows carry no padding, so Stride divided by Width is 4.
        bytesPerPixel = Fix(bmpdata.Stride \ bmpdata.Width)
        idxW = 0
        For j = 0 To bmpArrayLen - 1 Step bytesPerPixel

            ' (bmpArrayLen - j) \ bytesPerPixel - 1 equals (bmpArrayLen - 1 - j) \ bytesPerPixel here, since
            ' both are multiples of 4. w is the start of that row, and idxW mirrors the column
            ' back.
            k = (bmpArrayLen - j) \ bytesPerPixel - 1
            ' Subtracting k Mod Width rounds k down to its row start; e.g. k = 252 in a 16-wide
            ' bitmap gives w = 240.
            w = k - (k Mod bmpdata.Width)
            idxW = w + (bmpdata.Width - 1 - (k Mod bmpdata.Width))
            ' Format32bppArgb stores each pixel as B, G, R, A bytes, so offset 3 is alpha.
            alpha = System.Runtime.InteropServices.Marshal.ReadByte(bmpdata.Scan0, j + 3)
            '255以上は計算しない,0の時も計算しない
            If alpha > 127 Then
                ' Alpha 128 and above counts as opaque and keeps its own alpha; 127 and below
                ' becomes fully transparent with mask 1.
                blue = System.Runtime.InteropServices.Marshal.ReadByte(bmpdata.Scan0, j + 0)
                green = System.Runtime.InteropServices.Marshal.ReadByte(bmpdata.Scan0, j + 1)
                red = System.Runtime.InteropServices.Marshal.ReadByte(bmpdata.Scan0, j + 2)

                clrArray(idxW) = Color.FromArgb(alpha, red, green, blue)
                mask(idxW) = 0
            Else
                '透過色とアルファ値0の時どちらをとればいいかは何とも言えない
                clrArray(idxW) = Color.FromArgb(0, 0, 0, 0)
                mask(idxW) = 1
            End If

        Next

        bmpClone.UnlockBits(bmpdata)

    End Sub

    ''' <summary>
    ''' Copies one source pixel per pixel of the centred valid area into icon-sized colour and mask
    ''' arrays, bottom row first. For depths other than 32, alpha is forced to 0 or 255 at 128; e.g.
    ''' alpha 127 gives 0 with mask 1, and 128 gives 255 with mask 0.
    ''' </summary>
    Private Sub getIconColor_bak(ByRef bmpImage As Bitmap, _
                                     ByVal IconSize As Size, _
                                     ByVal intWidth As Integer, _
                                     ByVal intHeight As Integer, _
                                         ByRef clrArray() As Color, _
                                         ByRef mask() As Byte, _
                                         ByVal fmt As stcFormat)
        Dim wiW As Integer
        Dim wiH As Integer
        Dim p As Point
        Dim i As Integer
        Dim j As Integer
        Dim y As Integer
        Dim x As Integer
        Dim yi As Integer
        Dim xi As Integer
        Dim yi1 As Integer
        Dim xi1 As Integer
        Dim xx As Integer
        Dim yy As Integer

        Dim tmpColor As Color
        Dim rS As Integer
        Dim gS As Integer
        Dim bS As Integer
        Dim [aS] As Integer

        Dim rAve As Integer
        Dim aAve As Integer
        Dim gAve As Integer
        Dim bAve As Integer

        Try
            wiW = Me.intIconValidWidth
            wiH = Me.intIconValidHeight
            'color　array size => width * hegiht
            p.X = (IconSize.Width - Me.intIconValidWidth) \ 2
            p.Y = (IconSize.Height - Me.intIconValidHeight) \ 2
            'mask array size => as same as color
            ReDim clrArray(IconSize.Width * IconSize.Height)
            ReDim mask(IconSize.Width * IconSize.Height)

            '画像中心部の任意サイズの色と透明度を取る。
            '「平均して」現雨象の色とする。

            xi1 = 1
            ' With a window of 1 each output pixel reads exactly source pixel (x, y), and both
            ' coordinates advance by one per pixel.
            yi1 = 1
            y = 0
            yi = y + (yi1)

            For i = 0 To IconSize.Height - 1
                If i >= p.Y And _
                        i <= (p.Y + wiH - 1) Then

                    x = 0
                    xi = x + (xi1)
                    For j = 0 To IconSize.Width - 1
                        If j >= p.X And _
                            j <= (p.X + wiW - 1) Then
                            rS = 0
                            gS = 0
                            bS = 0
                            [aS] = 0
                            For xx = x To xi - 1 Step 1
                                For yy = y To yi - 1 Step 1
                                    With bmpImage
                                        tmpColor = .GetPixel(xx, yy)
                                        rS = rS + tmpColor.R
                                        gS = gS + tmpColor.G
                                        bS = bS + tmpColor.B
                                        [aS] = [aS] + tmpColor.A
                                    End With
                                Next
                            Next
                            x = x + (xi1)
                            xi = x + (xi1)
                            rAve = rS \ (xi1 * yi1)
                            gAve = gS \ (xi1 * yi1)
                            bAve = bS \ (xi1 * yi1)
                            aAve = [aS] \ (xi1 * yi1)

                            If rAve > 255 Then rAve = 255
                            If gAve > 255 Then gAve = 255
                            If bAve > 255 Then bAve = 255
                            If fmt.BitCount = 32 Then
                                If aAve > 255 Then aAve = 255
                            ElseIf aAve < 128 Then
                                aAve = 0
                            Else : aAve = 255
                            End If

                            If aAve > 0 Then
                                clrArray((IconSize.Height - (i + 1)) * IconSize.Width + j) = _
                                                            Color.FromArgb(CType(aAve, Byte), _
                                                                                    CType(rAve, Byte), _
                                                                                    CType(gAve, Byte), _
                                                                                    CType(bAve, Byte))
                                mask((IconSize.Height - (i + 1)) * IconSize.Width + j) = 0
                            Else
                                clrArray((IconSize.Height - (i + 1)) * IconSize.Width + j) = _
                                                            Color.FromArgb(0, 0, 0, 0)
                                mask((IconSize.Height - (i + 1)) * IconSize.Width + j) = 1
                            End If

                        Else
                            clrArray((IconSize.Height - (i + 1)) * IconSize.Width + j) = _
                                            Color.FromArgb(0, 0, 0, 0)

                            mask((IconSize.Height - (i + 1)) * IconSize.Width + j) = 1
                        End If

                    Next
                    y = y + (yi1)
                    yi = y + (yi1)
                Else
                    For j = 0 To IconSize.Width - 1
                        clrArray((IconSize.Height - (i + 1)) * IconSize.Width + j) = _
                                                        Color.FromArgb(0, 0, 0, 0)
                        mask((IconSize.Height - (i + 1)) * IconSize.Width + j) = 1
                    Next

                End If
            Next
        Catch ex As Exception
            MessageBox.Show("画像→アイコン変換中に以下のエラーが発生しました。" & vbCrLf & _
                        ex.Message, _
                        "アプリケーションエラー", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Error, _
                        MessageBoxDefaultButton.Button1, _
                        MessageBoxOptions.DefaultDesktopOnly, _
                        False)
            DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Recomputes red, green and blue of the first 2, 16 or 256 palette entries from weighted sums
    ''' of the entry's stored channel values. Each result is clamped to 0..255 before it is stored
    ''' as a Byte; e.g. a sum of 300 is stored as 255 and -12 as 0.
    ''' </summary>
    Private Sub YIQtoRGBPalette(ByRef Plt() As stcPalette, ByVal bitcnt As Integer)
        Dim vDat As Integer
        Dim PaletteCNT As Integer
        Dim j As Integer
        Dim fP As stcPalette
        Dim fR As Integer
        Dim fG As Integer
        Dim fB As Integer

        Select Case bitcnt
            Case 1
                PaletteCNT = 2
            Case 4
                PaletteCNT = 16
            Case Else
                PaletteCNT = 256
        End Select

        For j = 0 To PaletteCNT - 1
            fP = Plt(j)
            With Plt(j)

                vDat = CType(1 * fP.Red + 1.402 * fP.Blue, Integer)
                If vDat < 0 Then
                    vDat = 0
                ElseIf vDat > 255 Then
                    vDat = 255
                End If
                .Red = CType(vDat, Byte)

                vDat = CType(1 * fP.Red - 0.34414 * fP.Green - 0.71414 * fP.Blue, Integer)
                If vDat < 0 Then
                    vDat = 0
                ElseIf vDat > 255 Then
                    vDat = 255
                End If
                .Green = CType(vDat, Byte)

                vDat = CType(1 * fP.Red + 1.772 * fP.Green, Integer)
                If vDat < 0 Then
                    vDat = 0
                ElseIf vDat > 255 Then
                    vDat = 255
                End If
                .Blue = CType(vDat, Byte)
            End With
        Next
    End Sub

    ''' <summary>
    ''' Maps each pixel of a 32bpp bitmap to the nearest of the first palettecolor palette entries
    ''' by squared RGB distance, writing index and mask bottom row first. Results are cached in
    ''' IndxColor under "rrr,ggg,bbb", so each distinct colour is searched once. Pixels with alpha
    ''' 127 or less get index 0 and mask 1.
    ''' </summary>
    Private Sub setIndexedColor(ByRef bmpImage As Bitmap, _
                                     ByRef IndxColor As Microsoft.VisualBasic.Collection, _
                                     ByRef clrArray() As Byte, _
                                     ByRef Plt() As stcPalette, _
                                     ByRef mask() As Byte, _
                                     ByVal palettecolor As Integer)
        Dim colorcnt As Integer
        Dim minDist As Integer
        Dim j As Integer
        Dim bytesPerPixel As Integer
        Dim red As Byte
        Dim blue As Byte
        Dim green As Byte
        Dim alpha As Byte
        Dim intRed As Integer
        Dim intGreen As Integer
        Dim intBlue As Integer
        Dim vDist As Double
        Dim idxC As Integer
        Dim idxW As Integer
        Dim vTmpDist As Integer
        Dim idx As Integer
        Dim ColorIndx As String
        Dim bmpdata As Imaging.BitmapData
        Dim bmpImgLockArea As Rectangle
        Dim bmpArrayLen As Integer

        colorcnt = palettecolor
        bmpImgLockArea = New Rectangle(0, 0, bmpImage.Width, bmpImage.Height)
        bmpdata = bmpImage.LockBits(bmpImgLockArea, Imaging.ImageLockMode.ReadOnly, Imaging.PixelFormat.Format32bppArgb)
        bmpArrayLen = bmpdata.Height * bmpdata.Stride
        bytesPerPixel = CType(Fix(bmpdata.Stride / bmpdata.Width), Integer)
        vDist = 0
        idxC = 0
        For j = 0 To bmpArrayLen - 1 Step bytesPerPixel
            'ColorIndexの場合、bmpImageにAndを透明色の0にするのみ。
            idx = (bmpArrayLen - 1 - j) \ bytesPerPixel
            idxW = idx \ bmpdata.Width
            ' Mod binds tighter than subtraction, so this reads Width - 1 - (idx Mod Width),
            ' undoing the column reversal that counting from the end introduced.
            idxC = idxW * bmpdata.Width + (bmpdata.Width - 1 - idx Mod bmpdata.Width)

            alpha = System.Runtime.InteropServices.Marshal.ReadByte(bmpdata.Scan0, j + 3)
            If alpha > 127 Then
                blue = System.Runtime.InteropServices.Marshal.ReadByte(bmpdata.Scan0, j + 0)
                green = System.Runtime.InteropServices.Marshal.ReadByte(bmpdata.Scan0, j + 1)
                red = System.Runtime.InteropServices.Marshal.ReadByte(bmpdata.Scan0, j + 2)

                ' Starts above any real distance; the largest possible is 3 × 255² = 195075.
                minDist = 2100000000
                intRed = red
                intGreen = green
                intBlue = blue
                ' The zero-padded key turns e.g. (5, 10, 200) into "005,010,200", so distinct
                ' colours never share a key.
                ColorIndx = String.Format("{0:d3}", intRed) & "," & _
                            String.Format("{0:d3}", intGreen) & "," & _
                            String.Format("{0:d3}", intBlue)

                If IndxColor.Contains(ColorIndx) = False Then
                    idx = 0
                    For colorcnt = 0 To palettecolor - 1
                        vTmpDist = (intRed - Plt(colorcnt).Red) * (intRed - Plt(colorcnt).Red) + _
                                        (intGreen - Plt(colorcnt).Green) * (intGreen - Plt(colorcnt).Green) + _
                                        (intBlue - Plt(colorcnt).Blue) * (intBlue - Plt(colorcnt).Blue)
                        ' A strict comparison keeps the lowest index on ties. Example: pixel (250,
                        ' 10, 10) against entry (255, 0, 0) gives 25 + 100 + 100 = 225.
                        If minDist > vTmpDist Then
                            idx = colorcnt
                            minDist = vTmpDist
                        End If

                    Next
                    ' Caches the winning index under the colour key for later pixels of the same
                    ' colour.
                    IndxColor.Add(idx, ColorIndx, Nothing, Nothing)
                    clrArray(idxC) = CType(idx, Byte)
                    mask(idxC) = 0
                Else
                    clrArray(idxC) = CType(CInt(IndxColor.Item(ColorIndx)), Byte)
                    mask(idxC) = 0
                End If
            Else
                clrArray(idxC) = 0
                mask(idxC) = 1
            End If
        Next
        bmpImage.UnlockBits(bmpdata)

    End Sub


    ''' <summary>
    ''' Centres bmpImage in a new icon-sized bitmap with nearest-neighbour drawing, then looks up
    ''' each opaque pixel's colour in the cache that setIndexedColor builds. Colours missing from
    ''' the cache are written as index 0 with mask 1, like transparent pixels.
    ''' </summary>
    Private Sub getIndexedIconColor(ByRef bmpImage As Bitmap, _
                                        ByRef clrArray() As Byte, _
                                        ByRef mask() As Byte, _
                                        ByRef ColorIndx As Microsoft.VisualBasic.Collection, _
                                        ByVal intIconWidth As Integer, _
                                        ByVal intIconHeight As Integer)

        Dim bmpIcon As Bitmap
        Dim bmpdata As Imaging.BitmapData
        Dim bmpArrayLen As Integer
        Dim red As Byte
        Dim green As Byte
        Dim blue As Byte
        Dim alpha As Byte
        Dim bytesPerPixel As Integer
        Dim j As Integer
        Dim k As Integer
        Dim w As Integer
        Dim idxW As Integer

        bmpIcon = New Bitmap(intIconWidth, intIconHeight, System.Drawing.Imaging.PixelFormat.Format32bppArgb)

        Dim g As Graphics
        g = Graphics.FromImage(bmpIcon)
        g.CompositingMode = System.Drawing.Drawing2D.CompositingMode.SourceCopy
        g.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.HighSpeed
        g.PixelOffsetMode = System.Drawing.Drawing2D.PixelOffsetMode.Half
        g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.None
        g.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.NearestNeighbor

        ' Integer division centres the image; a larger image gets a negative offset and is cut
        ' evenly on both sides.
        g.DrawImage(bmpImage, (intIconWidth - bmpImage.Width) \ 2, (intIconHeight - bmpImage.Height) \ 2)
        g.Dispose()
        Dim bmpImgLockArea As New Rectangle(0, 0, bmpIcon.Width, bmpIcon.Height)
        Dim ColorIndx_str As String
        bmpdata = bmpIcon.LockBits(bmpImgLockArea, Imaging.ImageLockMode.ReadOnly, Imaging.PixelFormat.Format32bppArgb)

        bmpArrayLen = bmpdata.Height * bmpdata.Stride

        bytesPerPixel = Fix(bmpdata.Stride \ bmpdata.Width)
        idxW = 0
        For j = 0 To bmpArrayLen - 1 Step bytesPerPixel

            k = (bmpArrayLen - 1 - j) \ bytesPerPixel - 1
            w = k - (k Mod bmpdata.Width)
            idxW = w + (bmpdata.Width - 1 - (k Mod bmpdata.Width))
            alpha = System.Runtime.InteropServices.Marshal.ReadByte(bmpdata.Scan0, j + 3)
            '255以上は計算しない,0の時も計算しない
            If alpha > 127 Then
                blue = System.Runtime.InteropServices.Marshal.ReadByte(bmpdata.Scan0, j + 0)
                green = System.Runtime.InteropServices.Marshal.ReadByte(bmpdata.Scan0, j + 1)
                red = System.Runtime.InteropServices.Marshal.ReadByte(bmpdata.Scan0, j + 2)
                ColorIndx_str = String.Format("{0:d3}", red) & "," & _
                            String.Format("{0:d3}", green) & "," & _
                            String.Format("{0:d3}", blue)
                If ColorIndx.Contains(ColorIndx_str) = True Then
                    clrArray(idxW) = CType(CInt(ColorIndx.Item(ColorIndx_str)), Byte)
                    mask(idxW) = 0
                Else
                    clrArray(idxW) = 0
                    mask(idxW) = 1
                End If
            Else
                clrArray(idxW) = 0
                mask(idxW) = 1
            End If

        Next

        bmpIcon.UnlockBits(bmpdata)

    End Sub

    ''' <summary>
    ''' For each pixel offset from the picture's centre, divides by the zoom factors to find a
    ''' source position, splits it into a whole part and a fraction, and blends the 2×2
    ''' neighbourhood fetched by getPointColorArray_bak, using the fractions as bilinear weights,
    ''' before storing into clrArray.
    ''' </summary>
    Private Sub getIconData_bak(ByVal bmap As Bitmap, _
                       ByVal intIconW As Integer, _
                       ByVal intIconH As Integer, _
                       ByVal zx As Double, _
                       ByVal zy As Double, _
                       ByRef clrArray() As Color, _
                       ByRef mask() As Byte)
        Dim cR As Integer, cG As Integer, cB As Integer, cA As Integer

        Dim bHW As Integer, bHH As Integer

        Dim mulX1 As Double, mulX2 As Integer, mulY1 As Double, mulY2 As Integer

        Dim Xx As Integer, Yy As Integer, XyDisp As Integer

        Dim dX As Double, dY As Double
        Dim idx As Integer

        Dim cRRGBA(1, 1) As Integer, cGRGBA(1, 1) As Integer, cBRGBA(1, 1) As Integer

        bHW = CInt(bmap.Size.Width / 2)
        bHH = CInt(bmap.Size.Height / 2)

        For Xx = -bHW To bHW - 1
            mulX1 = Xx / zx
            If mulX1 > 0 Then
                mulX2 = CInt(mulX1)
            Else
                ' For non-positive positions one is subtracted before rounding; e.g. -0.3 gives
                ' CInt(-1.3) = -1 and a fraction of 0.7.
                mulX2 = CInt(mulX1 - 1)
            End If
            dX = mulX1 - mulX2
            'mulX1 = dX + mulX2

            If dX = 1 Then
                ' A fraction of exactly 1 is folded into the whole part: -1.0 gives CInt(-2.0) =
                ' -2 and fraction 1, which becomes -1 with fraction 0.
                dX = 0
                mulX2 = mulX2 + 1
            End If

            For Yy = -bHH To bHH - 1
                mulY1 = Yy / zy
                If mulY1 > 0 Then
                    mulY2 = CInt(mulY1)
                Else
                    mulY2 = CInt(mulY1 - 1)
                End If
                dY = mulY1 - mulY2

                If dY = 1 Then
                    dY = 0
                    mulY2 = mulY2 + 1
                End If


                ' Only positions whose whole part lies inside the picture are sampled.
                If mulX2 >= -bHW AndAlso mulX2 < bHW AndAlso _
                     mulY2 >= -bHH AndAlso mulY2 < bHH Then

                    '座標と色の取得
                    Call getPointColorArray_bak(bmap, mulX2 + bHW, mulY2 + bHH,
                                                cRRGBA, cGRGBA, cBRGBA)

                    cA = CType((1 - dY) * ( _
                    (1 - dX) * cRRGBA(0, 0) + dX * cRRGBA(1, 0)) + _
                    dY * ( _
                    (1 - dX) * cRRGBA(0, 1) + dX * cRRGBA(1, 1)) _
                    , Integer)
                    cR = CType((1 - dY) * ( _
                    (1 - dX) * cGRGBA(0, 0) + dX * cGRGBA(1, 0)) + _
                    dY * ( _
                    (1 - dX) * cGRGBA(0, 1) + dX * cGRGBA(1, 1)) _
                    , Integer)
                    cG = CType((1 - dY) * ( _
                    (1 - dX) * cBRGBA(0, 0) + dX * cBRGBA(1, 0)) + _
                    dY * ( _
                    (1 - dX) * cBRGBA(0, 1) + dX * cBRGBA(1, 1)) _
                    , Integer)
                    ' Blended values are clamped to 0..255 before the colour is built.
                    If cA < 0 Then cA = 0
                    If cA > 255 Then cA = 255
                    If cR < 0 Then cR = 0
                    If cR > 255 Then cR = 255
                    If cG < 0 Then cG = 0
                    If cG > 255 Then cG = 255

                    'アイコン1ピクセルの描画
                    idx = CType(Int(Math.Round((Yy + bHH) * zy)) * intIconW + CInt(Math.Round((Xx + bHW) * zx)), Integer)
                    ' Only indices inside the array are written.
                    If idx >= 0 AndAlso _
                            idx < intIconH * intIconW - 1 Then
                        Dim clr As Color = (Color.FromArgb(255, cA, cR, cG))


                        clrArray(idx) = clr

                    End If
                Else
                    '任意 ポイントの IconNo が0と一致
                    cA = 0
                    cR = 0
                    cG = 0
                    Dim idx2 As Integer
                    idx2 = CType(Int((Yy + bHH) * zy) * intIconW + CInt((Xx + bHW) * zx), Integer)
                    If idx2 > 0 AndAlso _
                            idx2 < intIconH * intIconW Then

                    End If

                End If
            Next
        Next


    End Sub
    ''' <summary>
    ''' Reads the 2×2 block starting at (x, y) with y counted from the bottom, because row Height -
    ''' 1 - (y + yy) is fetched; the arrays are indexed by x offset, then y offset.
    ''' </summary>
    Private Sub getPointColorArray_bak(ByVal bmap As Bitmap, _
                                                           ByVal x As Integer, _
                                                           ByVal y As Integer, _
                                                           ByRef r(,) As Integer, _
                                                           ByRef g(,) As Integer, _
                                                           ByVal b(,) As Integer)

        Dim xx As Integer, yy As Integer

        For xx = 0 To 1
            For yy = 0 To 1
                Dim tP As Color
                tP = bmap.GetPixel(x + xx, bmap.Size.Height - 1 - (y + yy))
                r(xx, yy) = tP.R
                g(xx, yy) = tP.G
                b(xx, yy) = tP.B
            Next
        Next
    End Sub


    ''' <summary>
    ''' Re-lays out only once a picture exists: whole-image mode recentres or re-zooms, and scale
    ''' mode restacks the frames and recomputes bar visibility and ranges for the new panel size.
    ''' </summary>
    Private Sub LoadImageForm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        If Not pbLoadImage.Image Is Nothing Then
            If rdAll.Checked = True Then
                pbLoadImage.Visible = False
                pbLoadImageAll.Visible = True
                pbLoadImageAll.BringToFront()
                VScrollBar1.Visible = False
                HScrollBar1.Visible = False
                SetImageSizeAll()

            ElseIf rdScale.Checked = True Then
                pbLoadImageAll.Visible = False
                pbLoadImage.Visible = True
                mpFrame.BringToFront()
                pbLoadImage.BringToFront()
                mpFrame1.BringToFront()
                Dim ss As New ScrollEventArgs(ScrollEventType.EndScroll, Me.VScrollBar1.Value)
                DisplayScrollbars()
                SetScrollBarValues()

            End If
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs only once the form is visible, so checked states set while the form is being built do
    ''' nothing here; the Load handler arranges the initial view itself.
    ''' </summary>
    Private Sub gb1_rdIcon_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdScale.CheckedChanged
        Dim ss As ScrollEventArgs
        'パネルフレームが有効な時、
        If Visible = True AndAlso rdScale.Checked = True Then
            cmbScale.Enabled = True
            gb3.Enabled = True
            pbLoadImage.Visible = True
            mpFrame1.Visible = True
            mpFrame.Visible = True
            pbLoadImageAll.Visible = False
            'アイコン化する領域　rdIcon, rdAll
            'ScrollBarを表示する。

            ss = New ScrollEventArgs(ScrollEventType.EndScroll, Me.VScrollBar1.Value)
            ' Order matters: the bars are shown or hidden before SetScrollBarValues reads their
            ' Visible flags.
            DisplayScrollbars()
            SetScrollBarValues()
            HandleScroll(VScrollBar1, ss)

        End If

    End Sub

    ''' <summary>
    ''' Hides the scroll bars and the panel frame and refits the whole-picture view; the refresh and
    ''' invalidate calls show the change at once.
    ''' </summary>
    Private Sub gb1_rdAll_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdAll.CheckedChanged
        If Visible = True AndAlso rdAll.Checked = True Then
            cmbScale.Enabled = False
            gb3.Enabled = False
            pbLoadImage.Visible = False
            mpFrame.Visible = False
            pbLoadImageAll.Visible = True
            VScrollBar1.Visible = False
            HScrollBar1.Visible = False
            SetImageSizeAll()

            pbLoadImageAll.Refresh()
            Panel2.Invalidate()

        End If

    End Sub

    Private Sub pbLoadImage_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pbLoadImage.Paint
        ' Draws the loaded image 1:1 (destination and source rectangles are the same size),
        ' starting at the scroll values. A point in pbLoadImage plus the scroll values is
        ' therefore an image pixel, which btnOK's crop relies on. The box has first painted its
        ' own Image unscrolled; clearing it keeps that from showing through transparent pixels.
        e.Graphics.Clear(Panel2.BackColor)
        e.Graphics.DrawImage(pbLoadImageAll.Image, _
                            New Rectangle(0, 0, pbLoadImage.Right, pbLoadImage.Bottom), _
                       HScrollBar1.Value, _
                       VScrollBar1.Value, _
                       pbLoadImage.Right, _
                       pbLoadImage.Bottom, _
                       GraphicsUnit.Pixel)

    End Sub
    Private Sub HandleScroll(ByVal sender As Object, ByVal se As ScrollEventArgs) Handles HScrollBar1.Scroll, VScrollBar1.Scroll
        'XXここでのスクロールヴァリュー＝pbLoadImageAllのヴァリュー

    End Sub
    ''' <summary>
    ''' Any value change repaints pbLoadImage, whose Paint handler draws the picture shifted by both
    ''' bar values.
    ''' </summary>
    Private Sub ScrollBar1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles VScrollBar1.ValueChanged, HScrollBar1.ValueChanged
        pbLoadImage.Refresh()
    End Sub

    ''' <summary>
    ''' Records the grip as the pointer's position in Panel2 minus the frame's Left and Top.
    ''' MouseMove subtracts it from later pointer positions, so the frame moves by exactly the
    ''' pointer's movement, whatever coordinate space Left uses.
    ''' </summary>
    Private Sub mpFrame1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles mpFrame1.MouseDown
        Dim tpt As Point
        mpFrame1.Draging = True
        tpt = mpFrame1.PointToScreen(New Point(e.X, e.Y))
        tpt = Panel2.PointToClient(tpt)
        'mpFrame1.Left - PbLoadの左上のPoint
        tpt = New Point(tpt.X - mpFrame1.Left, tpt.Y - mpFrame1.Top)
        mpFrame1.DragLocationDiff = New Point(tpt.X, tpt.Y)

    End Sub

    ''' <summary>
    ''' Moves mpFrame1 with the pointer, clamps it, then places mpFrame at the same point offset by
    ''' pbLoadImage's location. Example: LineWidth 2 and a 36-pixel frame over a 500-wide box allow
    ''' X from -2 to 466, keeping the 32-pixel opening within 0..500.
    ''' </summary>
    Private Sub mpFrame1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles mpFrame1.MouseMove

        Dim tpt As Point
        If mpFrame1.Draging = True AndAlso _
                    Not Me.bmpLoadImage Is Nothing Then

            tpt = mpFrame1.PointToScreen(New Point(e.X, e.Y))
            tpt = Panel2.PointToClient(tpt)
            'マウスの位置
            tpt.X = tpt.X - mpFrame1.DragLocationDiff.X
            tpt.Y = tpt.Y - mpFrame1.DragLocationDiff.Y

            ' If the picture is at least as wide as the opening, the opening must stay inside the
            ' box. Otherwise the frame may move until only one pixel of its opening overlaps: X
            ' runs from -Width + LineWidth + 1 to box width - LineWidth - 1.
            If mpFrame.Width - mpFrame.LineWidth * 2 <= bmpLoadImage.Width Then
                If tpt.X < -1 * mpFrame1.LineWidth Then
                    tpt.X = mpFrame1.LineWidth * -1
                End If
                If tpt.X > pbLoadImage.Width - mpFrame1.Width + mpFrame1.LineWidth Then
                    tpt.X = pbLoadImage.Width - mpFrame1.Width + mpFrame1.LineWidth
                End If
            Else
                If tpt.X < -1 * mpFrame.Width + mpFrame.LineWidth + 1 Then
                    tpt.X = -1 * mpFrame.Width + mpFrame.LineWidth + 1
                End If
                If tpt.X > pbLoadImage.Width - mpFrame.LineWidth - 1 Then
                    tpt.X = pbLoadImage.Width - mpFrame.LineWidth - 1
                End If
            End If

            If mpFrame.Height - mpFrame.LineWidth * 2 <= bmpLoadImage.Height Then
                If tpt.Y < -1 * mpFrame1.LineWidth Then
                    tpt.Y = mpFrame1.LineWidth * -1
                End If
                If tpt.Y > pbLoadImage.Height - mpFrame1.Height + mpFrame1.LineWidth Then
                    tpt.Y = pbLoadImage.Height - mpFrame1.Height + mpFrame1.LineWidth
                End If
            Else
                If tpt.Y < -1 * mpFrame.Height + mpFrame.LineWidth + 1 Then
                    tpt.Y = -1 * mpFrame.Height + mpFrame.LineWidth + 1
                End If
                If tpt.Y > pbLoadImage.Height - mpFrame.LineWidth - 1 Then
                    tpt.Y = pbLoadImage.Height - mpFrame.LineWidth - 1
                End If
            End If

            mpFrame.Location = New Point(pbLoadImage.Left + tpt.X, _
                              pbLoadImage.Top + tpt.Y)

            mpFrame1.Location = New Point(tpt.X, tpt.Y)

            ' Invalidate followed by Refresh repaints the panel immediately, so the frame visibly
            ' follows the pointer during the drag.
            Panel2.Invalidate(New Rectangle(pbLoadImage.Left + tpt.X, _
                                pbLoadImage.Top + tpt.Y, _
                                mpFrame.Width, _
                                mpFrame.Height))
            Panel2.Refresh()



        End If
    End Sub

    Private Sub mpFrame1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles mpFrame1.MouseUp
        mpFrame1.Draging = False
        mpFrame1.DragLocationDiff = New Point

    End Sub

    ''' <summary>
    ''' The grip here is the pointer's position inside mpFrame, so the pointer's Panel2 point minus
    ''' the grip is the frame's new top-left in Panel2 coordinates.
    ''' </summary>
    Private Sub mpFrame_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles mpFrame.MouseDown
        mpFrame.Draging = True
        mpFrame.DragLocationDiff = New Point(e.X, e.Y)
    End Sub

    ''' <summary>
    ''' Uses the same clamping as mpFrame1_MouseMove but in Panel2 coordinates, so every bound adds
    ''' pbLoadImage.Left or Top; mpFrame1 then gets the same point less pbLoadImage's location.
    ''' </summary>
    Private Sub mpFrame_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles mpFrame.MouseMove
        Dim tpt As Point
        If mpFrame.Draging = True AndAlso _
                    Not Me.bmpLoadImage Is Nothing Then

            tpt = mpFrame.PointToScreen(New Point(e.X, e.Y))
            tpt = Panel2.PointToClient(tpt)
            'マウスの位置
            tpt.X = tpt.X - mpFrame.DragLocationDiff.X
            tpt.Y = tpt.Y - mpFrame.DragLocationDiff.Y

            If mpFrame.Width - mpFrame.LineWidth * 2 <= bmpLoadImage.Width Then
                If tpt.X < pbLoadImage.Left - 1 * mpFrame.LineWidth Then
                    tpt.X = pbLoadImage.Left - 1 * mpFrame.LineWidth
                End If
                If tpt.X > pbLoadImage.Left + pbLoadImage.Width - mpFrame.Width + mpFrame.LineWidth Then
                    tpt.X = pbLoadImage.Left + pbLoadImage.Width - mpFrame.Width + mpFrame.LineWidth
                End If
            Else
                If tpt.X < pbLoadImage.Left - 1 * mpFrame.Width + mpFrame.LineWidth + 1 Then
                    tpt.X = pbLoadImage.Left - 1 * mpFrame.Width + mpFrame.LineWidth + 1
                End If
                If tpt.X > pbLoadImage.Left + pbLoadImage.Width - mpFrame.LineWidth - 1 Then
                    tpt.X = pbLoadImage.Left + pbLoadImage.Width - mpFrame.LineWidth - 1
                End If
            End If
            If mpFrame.Height - mpFrame.LineWidth * 2 <= bmpLoadImage.Height Then
                If tpt.Y < pbLoadImage.Top - 1 * mpFrame.LineWidth Then
                    tpt.Y = pbLoadImage.Top - 1 * mpFrame.LineWidth
                End If
                If tpt.Y > pbLoadImage.Top + pbLoadImage.Height - mpFrame.Height + mpFrame.LineWidth Then
                    tpt.Y = pbLoadImage.Top + pbLoadImage.Height - mpFrame.Height + mpFrame.LineWidth
                End If
            Else
                If tpt.Y < pbLoadImage.Top - 1 * mpFrame.Height + mpFrame.LineWidth + 1 Then
                    tpt.Y = pbLoadImage.Top - 1 * mpFrame.Height + mpFrame.LineWidth + 1
                End If
                If tpt.Y > pbLoadImage.Top + pbLoadImage.Height - mpFrame.LineWidth - 1 Then
                    tpt.Y = pbLoadImage.Top + pbLoadImage.Height - mpFrame.LineWidth - 1
                End If
            End If

            mpFrame1.Location = New Point(tpt.X - pbLoadImage.Left, tpt.Y - pbLoadImage.Top)

            mpFrame.Location = New Point(tpt.X, tpt.Y)

            mpFrame.Refresh()


        End If
    End Sub

    Private Sub mpFrame_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles mpFrame.MouseUp
        mpFrame.Draging = False
        mpFrame.DragLocationDiff = New Point
    End Sub

    ''' <summary>
    ''' Recolours both frames together and repaints them through PaintP, so the two borders always
    ''' share one colour.
    ''' </summary>
    Private Sub rdCyan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        mpFrame.LineColor = Color.Cyan
        mpFrame1.LineColor = Color.Cyan
        mpFrame.PaintP()
        mpFrame1.PaintP()

    End Sub

    Private Sub rdGreen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        mpFrame.LineColor = Color.Lime
        mpFrame1.LineColor = Color.Lime
        mpFrame.PaintP()
        mpFrame1.PaintP()

    End Sub

    Private Sub rdMagenta_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        mpFrame.LineColor = Color.Magenta
        mpFrame1.LineColor = Color.Magenta
        mpFrame.PaintP()
        mpFrame1.PaintP()

    End Sub

    ''' <summary>
    ''' Resizes both frames to the chosen icon size plus LineWidth on each side (index 3 with
    ''' LineWidth 2 gives 52×52), rebuilds their ring-shaped regions, re-lays out the box, aligns
    ''' mpFrame with mpFrame1, and replays a zero-movement drag so the resized frame is clamped back
    ''' inside the limits.
    ''' </summary>
    Private Sub cmbScale_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbScale.SelectedIndexChanged
        Dim gp As System.Drawing.Drawing2D.GraphicsPath

        ' Does nothing until the Load handler has given pbLoadImage an image.
        If Not pbLoadImage.Image Is Nothing Then
            Select Case cmbScale.SelectedIndex
                Case 0
                    mpFrame1.Width = 16 + mpFrame1.LineWidth * 2
                    mpFrame1.Height = 16 + mpFrame1.LineWidth * 2
                    intIconWidth = 16
                    intIconHeight = 16

                Case 1
                    mpFrame1.Width = 24 + mpFrame1.LineWidth * 2
                    mpFrame1.Height = 24 + mpFrame1.LineWidth * 2
                    intIconWidth = 24
                    intIconHeight = 24

                Case 2
                    mpFrame1.Width = 32 + mpFrame1.LineWidth * 2
                    mpFrame1.Height = 32 + mpFrame1.LineWidth * 2
                    intIconWidth = 32
                    intIconHeight = 32

                Case 3
                    mpFrame1.Width = 48 + mpFrame1.LineWidth * 2
                    mpFrame1.Height = 48 + mpFrame1.LineWidth * 2
                    intIconWidth = 48
                    intIconHeight = 48

                Case 4
                    mpFrame1.Width = 96 + mpFrame1.LineWidth * 2
                    mpFrame1.Height = 96 + mpFrame1.LineWidth * 2
                    intIconWidth = 96
                    intIconHeight = 96

                Case 5
                    mpFrame1.Width = 128 + mpFrame1.LineWidth * 2
                    mpFrame1.Height = 128 + mpFrame1.LineWidth * 2
                    intIconWidth = 128
                    intIconHeight = 128

                Case 6
                    mpFrame1.Width = 256 + mpFrame1.LineWidth * 2
                    mpFrame1.Height = 256 + mpFrame1.LineWidth * 2
                    intIconWidth = 256
                    intIconHeight = 256

            End Select
            gp = New System.Drawing.Drawing2D.GraphicsPath()
            gp.AddRectangle(New Rectangle(0, 0, mpFrame1.Width, mpFrame1.Height))
            gp.AddRectangle(New Rectangle(mpFrame1.LineWidth, mpFrame1.LineWidth, _
                                             mpFrame1.Width - mpFrame1.LineWidth * 2, _
                                             mpFrame1.Height - mpFrame1.LineWidth * 2))
            gp.CloseFigure()

            mpFrame1.Region = New System.Drawing.Region(gp)
            mpFrame.Region = New System.Drawing.Region(gp)
            mpFrame.Width = mpFrame1.Width
            mpFrame.Height = mpFrame1.Height

            setLoadImageSize()
            ' mpFrame is kept at mpFrame1's position plus the box's location, the same relation
            ' both drag handlers maintain.
            mpFrame.Left = mpFrame1.Left + pbLoadImage.Location.X
            mpFrame.Top = mpFrame1.Top + pbLoadImage.Location.Y

            ' A synthetic press and move at (0, 0) produce a zero delta, so their only effect is
            ' the clamping in mpFrame1_MouseMove. Draging is reset afterwards because no real
            ' release will follow.
            Dim e2 As New MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0)

            mpFrame1_MouseDown(mpFrame1, e2)
            mpFrame1_MouseMove(mpFrame1, e2)

            mpFrame1.Draging = False

            Panel2.Refresh()
            pbLoadImage.Refresh()

        End If
    End Sub

    ''' <summary>
    ''' The handler wired to rdGreen: sets both frame borders to lime and repaints them.
    ''' </summary>
    Private Sub rdGreen_Click1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdGreen.Click
        mpFrame.LineColor = Color.Lime
        mpFrame1.LineColor = Color.Lime
        mpFrame.PaintP()
        mpFrame1.PaintP()

    End Sub

    Private Sub rdCyan_Click1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdCyan.Click
        mpFrame.LineColor = Color.Cyan
        mpFrame1.LineColor = Color.Cyan
        mpFrame.PaintP()
        mpFrame1.PaintP()
    End Sub

    Private Sub rdMagenta_Click1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdMagenta.Click
        mpFrame.LineColor = Color.Magenta
        mpFrame1.LineColor = Color.Magenta
        mpFrame.PaintP()
        mpFrame1.PaintP()

    End Sub

    ''' <summary>
    ''' Toggles ticks only on depth nodes; size nodes, recognised by the × sign in their text, are
    ''' left alone. StateImageIndex 1 is what btnOK reads as ticked.
    ''' </summary>
    Private Sub TreeView1_NodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles TreeView1.NodeMouseClick
        If InStr(e.Node.Text, "×") = 0 Then
            If (e.Node.StateImageIndex = 0) Then
                e.Node.StateImageIndex = 1
            Else
                e.Node.StateImageIndex = 0
            End If
        End If
    End Sub
    ''' <summary>
    ''' One chosen output format. Being a Structure, fmt is copied when added to sortedFmts, so reusing
    ''' it for the next node leaves stored entries unchanged. cost serves only as a progress
    ''' weight.
    ''' </summary>
    Private Structure stcFormat
        Dim Width As Integer
        Dim Height As Integer
        ''' <summary>
        ''' Depths 1, 4 and 8 go through palette indexing; 24 and 32 take the full-colour path.
        ''' </summary>
        Dim BitCount As Integer
        Dim cost As Integer
    End Structure
End Class
