''' <summary>
''' Draws a palette as a grid of colour swatches on a panel, 16 per row, and lets the user pick one
''' with the mouse. init or setPalette supplies the stcPalette array, and init also builds a fixed
''' layout of 256 swatch positions and sizes that OnPaint, MouseDown and SelectPalette all read. A
''' click is mapped to a grid cell, checked against that swatch's rectangle and passed to
''' SelectPalette. SelectPalette moves SelectPaletteNo, which records the old index in
''' PrevPaletteNo, and then forces one or two small synchronous repaints. It sets CancelSelection or
''' SelectChange just around those repaints, and that flag tells OnPaint to redraw one swatch
''' without or with the highlight instead of the whole grid.
''' </summary>
Friend Class ColorPaletteArray
    Inherits Panel
    '--- パレット数-----------------------------------------------------------------
    Private palettecount_ As Integer
    ''' <summary>
    ''' Holds the last valid index, taken from UBound, not the number of colours. A 16-entry palette
    ''' gives 15 and no palette gives -1, so loops run 0 To PaletteCount. The property is untyped,
    ''' so it is read and written as Object.
    ''' </summary>
    Friend Property PaletteCount() '使う色の数
        Get
            Return palettecount_
        End Get
        Set(ByVal value)
            palettecount_ = value
        End Set
    End Property

    '--- Public変数----------------------------------------------------------------
    Private locationarray_() As Point 'パレットの位置
    ''' <summary>
    ''' The getter returns Nothing until a palette has been set, even though init fills the layout
    ''' regardless. getLocationArray reads the field directly and is not gated by HavePalette.
    ''' </summary>
    Friend Property LocationArray() As Point()
        Get
            If HavePalette Then
                Return locationarray_
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Point())
            locationarray_ = value
        End Set
    End Property
    Friend Function getLocationArray(ByVal no As Integer) As Point
        Return locationarray_(no)
    End Function
    Friend Sub setLocationArray(ByVal no As Integer, ByVal value As Point)
        locationarray_(no) = value
    End Sub

    Private sizearray_() As Rectangle 'パレットのサイズ
    Friend Property SizeArray() As Rectangle()
        Get
            If HavePalette Then
                Return sizearray_
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Rectangle())
            sizearray_ = value
        End Set
    End Property
    Friend Function getSizeArray(ByVal no As Integer) As Rectangle
        Return sizearray_(no)
    End Function
    Friend Sub setSizeArray(ByVal no As Integer, ByVal value As Rectangle)
        sizearray_(no) = value
    End Sub

    Private backcolorarray_() As stcPalette 'パレットの色
    Friend Property BackColorArray() As stcPalette()
        Get
            If HavePalette Then
                Return backcolorarray_
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value() As stcPalette)
            backcolorarray_ = value
        End Set
    End Property
    Friend Function getPalette() As stcPalette()
        Return backcolorarray_
    End Function
    ''' <summary>
    ''' A Nothing array leaves everything unchanged. Passing False to SelectPalette skips repainting
    ''' the previous swatch, so only the new selection's region is redrawn.
    ''' </summary>
    Friend Sub setPalette(ByVal value() As stcPalette, ByVal selectNo As Integer)
        If IsNothing(value) = False Then
            HavePalette = True
            backcolorarray_ = Nothing
            backcolorarray_ = value
            palettecount_ = UBound(value)
            SelectPalette(selectNo, False)
        End If
    End Sub

    Friend Function getPaletteColorArray(ByVal no As Integer) As stcPalette
        Return backcolorarray_(no)
    End Function
    Friend Sub setPaletteColorArray(ByVal no As Integer, ByVal value As stcPalette)
        backcolorarray_(no) = value
    End Sub

    Private selectpaletteno_ As Integer '表示している選択パレット
    Private prevpaletteno_ As Integer
    ''' <summary>
    ''' Each assignment first copies the current value into prevpaletteno_, so SelectPalette can
    ''' still find the old highlight after moving the selection. Assigning the same index twice
    ''' makes both values equal.
    ''' </summary>
    Friend Property SelectPaletteNo() As Integer
        Get
            Return selectpaletteno_
        End Get
        Set(ByVal value As Integer)
            prevpaletteno_ = selectpaletteno_
            selectpaletteno_ = value
        End Set
    End Property
    Friend Property PrevPaletteNo As Integer
        Get
            Return prevpaletteno_
        End Get
        Set(ByVal value As Integer)
            prevpaletteno_ = value
        End Set
    End Property

    Private selectlinecolor_ As Color 'パレットをSELECTした場合の線の色
    Friend Property SelectLineColor() As Color
        Get
            Return selectlinecolor_
        End Get
        Set(ByVal value As Color)
            selectlinecolor_ = value
        End Set
    End Property

    Private selectlinewidth_ As Integer
    Friend Property SelectLineWidth As Integer
        Get
            Return selectlinewidth_
        End Get
        Set(ByVal value As Integer)
            selectlinewidth_ = value
        End Set
    End Property

    Private selectchange_ As Boolean
    Friend Property SelectChange As Boolean
        Get
            Return selectchange_
        End Get
        Set(value As Boolean)
            selectchange_ = value
        End Set
    End Property

    Private cancelselection_ As Boolean
    Friend Property CancelSelection As Boolean
        Get
            Return cancelselection_
        End Get
        Set(value As Boolean)
            cancelselection_ = value
        End Set
    End Property

    Private havepalette_ As Boolean
    Friend Property HavePalette As Boolean
        Get
            Return havepalette_
        End Get
        Set(value As Boolean)
            havepalette_ = value
        End Set
    End Property

    Private supportsalpha_ As Boolean = False
    Friend Property SupportsAlpha As Boolean
        Get
            Return supportsalpha_
        End Get
        Set(ByVal value As Boolean)
            supportsalpha_ = value
        End Set
    End Property

    ''' <summary>
    ''' Builds a Color from the selected entry, using its reserved byte as alpha only when
    ''' SupportsAlpha is set and opaque 255 otherwise. It indexes the field directly, so a palette
    ''' must be present.
    ''' </summary>
    Friend ReadOnly Property SelectPaletteColor
        Get
            Dim alpha As Integer
            If SupportsAlpha Then
                alpha = backcolorarray_(selectpaletteno_).reserved
            Else
                alpha = 255
            End If
            Return Color.FromArgb(alpha, backcolorarray_(selectpaletteno_).Red, backcolorarray_(selectpaletteno_).Green, backcolorarray_(selectpaletteno_).Blue)
        End Get
    End Property
    ''' <summary>
    ''' Writes through the BackColorArray getter, which gives Nothing when HavePalette is False. It
    ''' then makes paletteNo the selection and repaints that swatch without erasing the previous
    ''' highlight.
    ''' </summary>
    Friend Sub setSelectPaletteColor(ByVal paletteNo As Integer, ByVal paletteColor As stcPalette)
        BackColorArray(paletteNo) = paletteColor
        SelectPalette(paletteNo, False)
    End Sub

    ''' <summary>
    ''' UserPaint with double buffering and AllPaintingInWmPaint leaves all drawing to OnPaint, and
    ''' ResizeRedraw repaints the whole control on resize. HavePalette stays False until init or
    ''' setPalette supplies colours.
    ''' </summary>
    Public Sub New()
        Me.SetStyle(ControlStyles.UserPaint, True)
        Me.SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.UserMouse, True)
        Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
        Me.UpdateStyles()
        HavePalette = False
    End Sub

    Public Sub init(ByVal pltColors_() As stcPalette)
        Dim swatchNo As Integer

        ' The layout always has 256 cells, a 16 by 16 grid, whatever the palette length.
        Dim lastSwatchNo As Integer = 255
        Me.BackColor = SystemColors.Control

        SelectPaletteNo = 0
        PrevPaletteNo = 0
        ' The highlight is an opaque blue border drawn with a 4-pixel pen.
        SelectLineColor = Color.FromArgb(255, 0, 0, 255)
        SelectLineWidth = 4

        ' With no palette, PaletteCount becomes -1, so OnPaint only clears the control and
        ' MouseDown ignores every click.
        If IsNothing(pltColors_) = True Then
            PaletteCount = -1
            HavePalette = False
        Else
            PaletteCount = UBound(pltColors_)
            backcolorarray_ = pltColors_
            HavePalette = True
        End If

        ReDim locationarray_(lastSwatchNo)
        ReDim sizearray_(lastSwatchNo)

        For swatchNo = 0 To lastSwatchNo
            ' Swatches sit on a 13-pixel pitch after an 8-pixel margin and are 10 pixels square,
            ' leaving a 3-pixel gap. For example, swatch 37 is column 5, row 2, at (73, 34).
            locationarray_(swatchNo).X = (swatchNo Mod 16) * 13 + 8
            locationarray_(swatchNo).Y = Int(swatchNo / 16) * 13 + 8
            sizearray_(swatchNo).Size = New Size(10, 10)
        Next


        CancelSelection = False
        SelectChange = False
    End Sub

    ''' <summary>
    ''' Calls OnPaint directly on a Graphics made from the window handle instead of going through
    ''' Invalidate. The clip is the selected swatch's 13-pixel cell starting two pixels above and
    ''' left of it, e.g. (32, 19) for index 18, which counts as one swatch. With neither flag set,
    ''' OnPaint takes the full redraw, and because this Graphics is not clipped, the whole grid is
    ''' drawn.
    ''' </summary>
    Friend Sub forcePaint()
        Dim stdrect As Rectangle
        Dim ev As PaintEventArgs
        Dim px As Integer = (selectpaletteno_ Mod 16) * 13 + 6
        Dim py As Integer = selectpaletteno_ \ 16 * 13 + 6

        stdrect = New Rectangle(px, py, 13, 13)
        ev = New System.Windows.Forms.PaintEventArgs(Graphics.FromHwnd(Me.Handle), stdrect)

        Me.OnPaint(ev)
        ' The Graphics is created here, so it is disposed here once painting returns.
        ev.Graphics.Dispose()

    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim i As Integer
        Dim stdrect As Rectangle
        Dim alpha As Integer

        MyBase.OnPaint(e)

        ' Without a palette there is nothing to draw but the background.
        If HavePalette = False Then
            e.Graphics.Clear(Me.BackColor)
        Else
            ' The partial branches assume the clip rectangle starts 2 pixels above and left of the
            ' swatch, as SelectPalette sets it. Adding 2 gives the swatch origin. A wider clip (an
            ' expose joined to it, as under Mono) has had its background painted over, so it gets
            ' the full redraw.
            Dim boOneSwatch As Boolean = e.ClipRectangle.Width <= SizeArray(0).Width + 5 AndAlso e.ClipRectangle.Height <= SizeArray(0).Height + 5
            ' Erases the highlight of the swatch being deselected by redrawing its border in the
            ' back colour with the same pen width, then drawing PrevPaletteNo's colour and a black
            ' outline over it. For index 18, SelectPalette's clip (32, 19, 15, 15) gives a
            ' 13-pixel border square at (34, 21) and the 10-pixel swatch at the same origin. The
            ' fill is drawn after the border, so it covers the stroke's inner half.
            If CancelSelection AndAlso boOneSwatch Then
                stdrect = New Rectangle( _
                            e.ClipRectangle.X + 2, _
                            e.ClipRectangle.Y + 2, _
                            e.ClipRectangle.Width - 2, _
                            e.ClipRectangle.Height - 2)

                Dim pn As New Pen(Me.BackColor, SelectLineWidth)
                e.Graphics.DrawRectangle(pn, stdrect)

                If SupportsAlpha Then
                    alpha = BackColorArray(PrevPaletteNo).reserved
                Else
                    alpha = 255
                End If
                e.Graphics.FillRectangle(New SolidBrush(Color.FromArgb(alpha, BackColorArray(PrevPaletteNo).Red, BackColorArray(PrevPaletteNo).Green, BackColorArray(PrevPaletteNo).Blue)), e.ClipRectangle.X + 2, e.ClipRectangle.Y + 2, SizeArray(PrevPaletteNo).Width, SizeArray(PrevPaletteNo).Height)
                e.Graphics.DrawRectangle(New Pen(Color.FromArgb(255, 0, 0, 0)), e.ClipRectangle.X + 2, e.ClipRectangle.Y + 2, SizeArray(PrevPaletteNo).Width, SizeArray(PrevPaletteNo).Height)
            ElseIf SelectChange AndAlso boOneSwatch Then
                stdrect = New Rectangle( _
                            e.ClipRectangle.X + 2, _
                            e.ClipRectangle.Y + 2, _
                            e.ClipRectangle.Width - 2, _
                            e.ClipRectangle.Height - 2)

                Dim pn As New Pen(SelectLineColor, SelectLineWidth)
                e.Graphics.DrawRectangle(pn, stdrect)

                If SupportsAlpha Then
                    alpha = BackColorArray(SelectPaletteNo).reserved
                Else
                    alpha = 255

                End If
                e.Graphics.FillRectangle(New SolidBrush(Color.FromArgb(alpha, BackColorArray(SelectPaletteNo).Red, BackColorArray(SelectPaletteNo).Green, BackColorArray(SelectPaletteNo).Blue)), e.ClipRectangle.X + 2, e.ClipRectangle.Y + 2, SizeArray(SelectPaletteNo).Width, SizeArray(SelectPaletteNo).Height)
                e.Graphics.DrawRectangle(New Pen(Color.FromArgb(255, 0, 0, 0)), e.ClipRectangle.X + 2, e.ClipRectangle.Y + 2, SizeArray(SelectPaletteNo).Width, SizeArray(SelectPaletteNo).Height)
            Else
                ' The full redraw clears the control and draws the highlight before the swatches.
                ' Each swatch's fill then covers the inner part of the 4-pixel stroke, so only a
                ' frame around the selected swatch stays visible.
                e.Graphics.Clear(Me.BackColor)

                '--- 選択パレットの表示 ----------------------------------------------
                stdrect = New Rectangle((SelectPaletteNo Mod 16) * 13 + 8, _
                                        Int(SelectPaletteNo / 16) * 13 + 8, _
                                        11, 11)
                Dim pn As New Pen(SelectLineColor, SelectLineWidth)
                e.Graphics.DrawRectangle(pn, stdrect)
                pn.Dispose()

                ' Colours come from the palette and positions from the shared layout, one swatch
                ' per index up to PaletteCount.
                For i = 0 To PaletteCount
                    If SupportsAlpha Then
                        alpha = getPalette()(i).reserved
                    Else
                        alpha = 255
                    End If
                    Using br As New SolidBrush(Color.FromArgb(alpha, getPalette()(i).Red, getPalette()(i).Green, getPalette()(i).Blue)), pnb As New Pen(Color.FromArgb(255, 0, 0, 0))
                        e.Graphics.FillRectangle(br, LocationArray(i).X, LocationArray(i).Y, SizeArray(i).Width, SizeArray(i).Height)
                        e.Graphics.DrawRectangle(pnb, LocationArray(i).X, LocationArray(i).Y, SizeArray(i).Width, SizeArray(i).Height)
                    End Using
                Next i
            End If
        End If
    End Sub

    ''' <summary>
    ''' Maps the click to a cell by integer division on the 13-pixel pitch, then tests the point
    ''' against that swatch's rectangle, so clicks in the gaps do nothing. For (35, 22), the column
    ''' is 27\13 = 2, the row is 14\13 = 1, and index 18 at (34, 21) contains the point, so it is
    ''' selected. At x = 45 the cell is still column 2, but 45 lies beyond 34 + 10.
    ''' </summary>
    Private Sub ColorPaletteArray_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        Dim pltx As Integer
        Dim plty As Integer
        Dim pltno As Integer

        pltx = (e.X - 8) \ 13
        plty = (e.Y - 8) \ 13
        pltno = plty * 16 + pltx

        ' VB's \ truncates toward zero, so clicks in the 8-pixel margin land on cell 0 and then
        ' fail its bounds test. Indices above PaletteCount are ignored.
        If pltno >= 0 Then
            If pltno <= PaletteCount Then
                If LocationArray(pltno).X <= e.X Then
                    If LocationArray(pltno).X + SizeArray(pltno).Width >= e.X Then
                        If LocationArray(pltno).Y <= e.Y Then
                            If LocationArray(pltno).Y + SizeArray(pltno).Height >= e.Y Then
                                SelectPalette(pltno)
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' A pno of -1 keeps the current selection. With bocancel True, the previously selected swatch
    ''' is first repainted without its highlight. Each region is the swatch grown 2 pixels up and
    ''' left and 3 right and down, small enough for OnPaint to treat it as one swatch.
    ''' </summary>
    Friend Sub SelectPalette(Optional ByVal pno As Integer = -1, Optional ByVal bocancel As Boolean = True)
        '--- 選択色変更処理 -----------------------------
        Dim stdrect As Rectangle

        ' Assigning through the property moves the old index into PrevPaletteNo. With pno -1,
        ' PrevPaletteNo keeps whatever it held, and that index is the one erased.
        If pno <> -1 Then
            SelectPaletteNo = pno
        End If
        If bocancel Then
            stdrect = New Rectangle( _
                                        LocationArray(PrevPaletteNo).X - 2, _
                                        LocationArray(PrevPaletteNo).Y - 2, _
                                        SizeArray(PrevPaletteNo).Width + 5, _
                                        SizeArray(PrevPaletteNo).Height + 5)
            ' The flag must be set before Update, which makes OnPaint run now and see it. It is
            ' cleared straight after, so any later paint of this region redraws the whole grid.
            CancelSelection = True
            '--- Invalidate
            Me.Invalidate(stdrect)
            '--- Update
            Me.Update()
            CancelSelection = False
        End If
        stdrect = New Rectangle( _
                                    LocationArray(SelectPaletteNo).X - 2, _
                                    LocationArray(SelectPaletteNo).Y - 2, _
                                    SizeArray(SelectPaletteNo).Width + 5, _
                                    SizeArray(SelectPaletteNo).Height + 5)
        ' Same invalidate-and-update sequence for the new selection, with SelectChange telling
        ' OnPaint to draw the highlight.
        SelectChange = True
        '--- Invalidate
        Me.Invalidate(stdrect)
        '--- Update
        Me.Update()
        SelectChange = False
    End Sub


End Class
