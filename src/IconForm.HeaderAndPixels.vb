' Holds the icon-file header accessors and the painting and icon-switching logic of the icon
' editor form. A click or drag point enters setCurrentColor with a brush width and a shape mode.
' That overload expands the point into a footprint of pixel coordinates and clips each one in the
' (X, Y) overload. The index overload then writes colour and mask into the MyIcon that
' strCurrentIcon selects from Icons, and DrawShape fills the same footprints on a Graphics for
' display. All of this relies on strCurrentIcon being a key of both Icons and colRedoUndo.
' IconChange switches the current icon, and IconForm_Activated pushes the current icon's colours,
' palette, preview and undo/redo state back out to MainForm and the companion forms.
Option Explicit On

Partial Friend Class IconForm
    Inherits System.Windows.Forms.Form

    '**************************************
    'アイコンヘッダ
    '**************************************
    ''' <summary>
    ''' Untyped property. Nothing is assigned directly and any other value is cast to
    ''' stcIconFileHeader, so a value of another type throws InvalidCastException.
    ''' </summary>
    Public Property IconFileHeader
        Get
            IconFileHeader = IconFileHeader_
        End Get
        Set(ByVal Value)
            If Value Is Nothing Then
                IconFileHeader_ = Nothing
            Else
                IconFileHeader_ = CType(Value, stcIconFileHeader)
            End If
        End Set
    End Property
    ''' <summary>
    ''' The three header accessors read fields straight from IconFileHeader_. Their setters convert
    ''' with CType to Short, so a number outside the Short range throws OverflowException and a
    ''' non-numeric string throws InvalidCastException.
    ''' </summary>
    Public Property FHReserved()
        Get
            FHReserved = IconFileHeader_.reserved
        End Get
        Set(ByVal Value)
            IconFileHeader_.reserved = CType(Value, Short)
        End Set
    End Property
    Public Property FHResourceType()
        Get
            FHResourceType = IconFileHeader_.resourceType
        End Get
        Set(ByVal Value)
            IconFileHeader_.resourceType = CType(Value, Short)
        End Set
    End Property
    ''' <summary>
    ''' resourceCount is stored exactly as assigned; IconDelete and the other members here never
    ''' change it when entries are added to or removed from Icons.
    ''' </summary>
    Public Property FHResourceCount()
        Get
            FHResourceCount = IconFileHeader_.resourceCount
        End Get
        Set(ByVal Value)
            IconFileHeader_.resourceCount = CType(Value, Short)
        End Set
    End Property

    '**************************************
    'アイコン別管理情報・データ
    '   ●アイコン名称      キー(8桁連番)
    '   ●アイコン情報      クラス(IconData)
    '**************************************
    'アイコン名(キー)
    '**************************************
    '現在色情報
    '   アイコンに表示されている4ビット画像の
    '   色の一覧で、クリックした色の番号が代入される
    '**************************************

    ''' <summary>
    ''' Returns Object: the raw palette index for 1-bit, 4-bit and 8-bit icons, and an opaque Color
    ''' looked up from the palette at CurrentColorNo otherwise. Callers must handle both kinds of value.
    ''' </summary>
    Public Function getCurrentColorNo()
        ' strCurrentIcon must name an entry of Icons, because every painting and colour routine in
        ' this class reads the current icon through the same lookup.
        Dim CurrentIcon As MyIcon
        CurrentIcon = Icons(strCurrentIcon)

        ' The "^" operator yields a Double, so this compares the palette size as 2.0, 16.0 or
        ' 256.0. 24 and 32 bits fall through to Case Else.
        Select Case (2 ^ CurrentIcon.BIBitCnts)
            Case 2, 16, 256
                Return Me.CurrentColorNo
            Case Else
                ' Alpha is fixed at 255, so the returned Color is always opaque, whatever
                ' transparency CurrentColor carries. Color.FromArgb throws ArgumentException if a
                ' palette channel converts to a value outside 0 to 255.
                Return Color.FromArgb(255, _
                                CInt(CurrentIcon.getPaletteRed(Me.CurrentColorNo)), _
                                CInt(CurrentIcon.getPaletteGreen(Me.CurrentColorNo)), _
                                CInt(CurrentIcon.getPaletteBlue(Me.CurrentColorNo)))
        End Select
    End Function

    '**************************************
    'その他色情報
    '   defaultpalette.pl1カラーパレットファイル名称
    '   新規一覧用
    '**************************************
    Public Property DefaultPaletteFileName() As String
        Get
            Return defaultpalettefilename_
        End Get
        Set(ByVal value As String)
            defaultpalettefilename_ = value
        End Set
    End Property

    ''' <summary>
    ''' Expands one brush position into the set of pixels that DrawModes Square, Line, Circle and
    ''' Pen cover. Each pixel is handed to a one- or two-argument setCurrentColor overload. A
    ''' DrawMode with no matching Case paints nothing.
    ''' </summary>
    Sub setCurrentColor(ByVal ix As Integer, ByVal iy As Integer, ByVal LineWidth As Integer, ByVal DrawMode As enmDrawShapeMode)
        Select Case DrawMode
            Case enmDrawShapeMode.Square
                Dim i As Integer
                Dim j As Integer
                Dim indx As Integer
                ' Square covers a LineWidth by LineWidth block whose top-left corner is (ix, iy);
                ' j walks columns and i walks rows. A LineWidth of 0 or less makes both loops
                ' empty, so nothing is painted. Unlike the other modes, this path calls the index
                ' overload directly and skips the bounds checks in the (X, Y) overload, so the
                ' caller must keep the whole block inside the image.
                For j = ix To (ix + LineWidth - 1)
                    For i = iy To (iy + LineWidth - 1)
                        With CType(Me.Icons(Me.strCurrentIcon), MyIcon)
                            ' This is the same row-flipping formula used in the (X, Y) overload.
                            ' For a 32x32 icon with BIHeight 64, pixel (j=3, i=0) gives
                            ' (31-0)*32+3 = 995. The division yields a Double, which is converted
                            ' back to Integer on assignment.
                            indx = (((.BIHeight / 2 - 1) - i) * .BIWidth + (j))
                            setCurrentColor(indx)
                        End With
                    Next
                Next
            ' Line, Circle and Pen produce identical footprints for every width. DrawShape fills
            ' the matching rectangles on screen, so the two methods must change together to keep
            ' the display and the stored pixels aligned.
            Case enmDrawShapeMode.Line
                With CType(Me.Icons(Me.strCurrentIcon), MyIcon)
                    Select Case LineWidth
                        Case 1
                            setCurrentColor(ix, iy)
                        ' Width 2 is a 2x2 block whose bottom-right pixel is (ix, iy), covering
                        ' ix-1..ix and iy-1..iy. This matches FillRectangle(x-1, y-1, 2, 2) in
                        ' DrawShape.
                        Case 2
                            setCurrentColor(ix - 1, iy - 1)
                            setCurrentColor(ix, iy - 1)
                            setCurrentColor(ix - 1, iy)
                            setCurrentColor(ix, iy)
                        ' Width 3 is a five-pixel plus sign centred on (ix, iy).
                        Case 3
                            setCurrentColor(ix - 1, iy)
                            setCurrentColor(ix, iy - 1)
                            setCurrentColor(ix, iy)
                            setCurrentColor(ix + 1, iy)
                            setCurrentColor(ix, iy + 1)
                        ' Width 4 is the union of a 4x2 bar (ix-2..ix+1, iy-1..iy) and a 2x4 bar
                        ' (ix-1..ix, iy-2..iy+1). The four centre pixels are written twice, which
                        ' is harmless because each write stores the same colour and mask.
                        Case 4
                            setCurrentColor(ix - 2, iy - 1)
                            setCurrentColor(ix - 1, iy - 1)
                            setCurrentColor(ix, iy - 1)
                            setCurrentColor(ix + 1, iy - 1)
                            setCurrentColor(ix - 2, iy)
                            setCurrentColor(ix - 1, iy)
                            setCurrentColor(ix, iy)
                            setCurrentColor(ix + 1, iy)
                            setCurrentColor(ix - 1, iy - 2)
                            setCurrentColor(ix, iy - 2)
                            setCurrentColor(ix - 1, iy - 1)
                            setCurrentColor(ix, iy - 1)
                            setCurrentColor(ix - 1, iy)
                            setCurrentColor(ix, iy)
                            setCurrentColor(ix - 1, iy + 1)
                            setCurrentColor(ix, iy + 1)
                        ' Every width other than 1 to 4 lands here, including 0 and negative
                        ' values. The footprint is a 5x3 bar (ix-2..ix+2, iy-1..iy+1) joined with
                        ' a 3x5 bar (ix-1..ix+1, iy-2..iy+2), giving a 5x5 square with its corners
                        ' cut off.
                        Case Else
                            setCurrentColor(ix - 2, iy - 1)
                            setCurrentColor(ix - 1, iy - 1)
                            setCurrentColor(ix, iy - 1)
                            setCurrentColor(ix + 1, iy - 1)
                            setCurrentColor(ix + 2, iy - 1)
                            setCurrentColor(ix - 2, iy)
                            setCurrentColor(ix - 1, iy)
                            setCurrentColor(ix, iy)
                            setCurrentColor(ix + 1, iy)
                            setCurrentColor(ix + 2, iy)
                            setCurrentColor(ix - 2, iy + 1)
                            setCurrentColor(ix - 1, iy + 1)
                            setCurrentColor(ix, iy + 1)
                            setCurrentColor(ix + 1, iy + 1)
                            setCurrentColor(ix + 2, iy + 1)
                            setCurrentColor(ix - 1, iy - 2)
                            setCurrentColor(ix, iy - 2)
                            setCurrentColor(ix + 1, iy - 2)
                            setCurrentColor(ix - 1, iy - 1)
                            setCurrentColor(ix, iy - 1)
                            setCurrentColor(ix + 1, iy - 1)
                            setCurrentColor(ix - 1, iy)
                            setCurrentColor(ix, iy)
                            setCurrentColor(ix + 1, iy)
                            setCurrentColor(ix - 1, iy + 1)
                            setCurrentColor(ix, iy + 1)
                            setCurrentColor(ix + 1, iy + 1)
                            setCurrentColor(ix - 1, iy + 2)
                            setCurrentColor(ix, iy + 2)
                            setCurrentColor(ix + 1, iy + 2)
                    End Select
                End With
            ' The Circle footprints are identical to the Line ones, pixel for pixel.
            Case enmDrawShapeMode.Circle
                With CType(Me.Icons(Me.strCurrentIcon), MyIcon)
                    Select Case LineWidth
                        Case 1
                            setCurrentColor(ix, iy)
                        Case 2
                            setCurrentColor(ix - 1, iy - 1)
                            setCurrentColor(ix, iy - 1)
                            setCurrentColor(ix - 1, iy)
                            setCurrentColor(ix, iy)
                        Case 3
                            setCurrentColor(ix - 1, iy)
                            setCurrentColor(ix, iy - 1)
                            setCurrentColor(ix, iy)
                            setCurrentColor(ix + 1, iy)
                            setCurrentColor(ix, iy + 1)
                        Case 4
                            setCurrentColor(ix - 2, iy - 1)
                            setCurrentColor(ix - 1, iy - 1)
                            setCurrentColor(ix, iy - 1)
                            setCurrentColor(ix + 1, iy - 1)
                            setCurrentColor(ix - 2, iy)
                            setCurrentColor(ix - 1, iy)
                            setCurrentColor(ix, iy)
                            setCurrentColor(ix + 1, iy)
                            setCurrentColor(ix - 1, iy - 2)
                            setCurrentColor(ix, iy - 2)
                            setCurrentColor(ix - 1, iy - 1)
                            setCurrentColor(ix, iy - 1)
                            setCurrentColor(ix - 1, iy)
                            setCurrentColor(ix, iy)
                            setCurrentColor(ix - 1, iy + 1)
                            setCurrentColor(ix, iy + 1)
                        Case Else
                            setCurrentColor(ix - 2, iy - 1)
                            setCurrentColor(ix - 1, iy - 1)
                            setCurrentColor(ix, iy - 1)
                            setCurrentColor(ix + 1, iy - 1)
                            setCurrentColor(ix + 2, iy - 1)
                            setCurrentColor(ix - 2, iy)
                            setCurrentColor(ix - 1, iy)
                            setCurrentColor(ix, iy)
                            setCurrentColor(ix + 1, iy)
                            setCurrentColor(ix + 2, iy)
                            setCurrentColor(ix - 2, iy + 1)
                            setCurrentColor(ix - 1, iy + 1)
                            setCurrentColor(ix, iy + 1)
                            setCurrentColor(ix + 1, iy + 1)
                            setCurrentColor(ix + 2, iy + 1)
                            setCurrentColor(ix - 1, iy - 2)
                            setCurrentColor(ix, iy - 2)
                            setCurrentColor(ix + 1, iy - 2)
                            setCurrentColor(ix - 1, iy - 1)
                            setCurrentColor(ix, iy - 1)
                            setCurrentColor(ix + 1, iy - 1)
                            setCurrentColor(ix - 1, iy)
                            setCurrentColor(ix, iy)
                            setCurrentColor(ix + 1, iy)
                            setCurrentColor(ix - 1, iy + 1)
                            setCurrentColor(ix, iy + 1)
                            setCurrentColor(ix + 1, iy + 1)
                            setCurrentColor(ix - 1, iy + 2)
                            setCurrentColor(ix, iy + 2)
                            setCurrentColor(ix + 1, iy + 2)
                    End Select
                End With
            ' The Pen footprints are again identical to the Line ones. Pixels that fall off the
            ' image are dropped one by one inside the (X, Y) overload, so a brush near an edge is
            ' clipped rather than rejected.
            Case enmDrawShapeMode.Pen
                With CType(Me.Icons(Me.strCurrentIcon), MyIcon)
                    Select Case LineWidth
                        Case 1
                            setCurrentColor(ix, iy)
                        Case 2
                            setCurrentColor(ix - 1, iy - 1)
                            setCurrentColor(ix, iy - 1)
                            setCurrentColor(ix - 1, iy)
                            setCurrentColor(ix, iy)
                        Case 3
                            setCurrentColor(ix - 1, iy)
                            setCurrentColor(ix, iy - 1)
                            setCurrentColor(ix, iy)
                            setCurrentColor(ix + 1, iy)
                            setCurrentColor(ix, iy + 1)
                        Case 4
                            setCurrentColor(ix - 2, iy - 1)
                            setCurrentColor(ix - 1, iy - 1)
                            setCurrentColor(ix, iy - 1)
                            setCurrentColor(ix + 1, iy - 1)
                            setCurrentColor(ix - 2, iy)
                            setCurrentColor(ix - 1, iy)
                            setCurrentColor(ix, iy)
                            setCurrentColor(ix + 1, iy)
                            setCurrentColor(ix - 1, iy - 2)
                            setCurrentColor(ix, iy - 2)
                            setCurrentColor(ix - 1, iy - 1)
                            setCurrentColor(ix, iy - 1)
                            setCurrentColor(ix - 1, iy)
                            setCurrentColor(ix, iy)
                            setCurrentColor(ix - 1, iy + 1)
                            setCurrentColor(ix, iy + 1)
                        Case Else
                            setCurrentColor(ix - 2, iy - 1)
                            setCurrentColor(ix - 1, iy - 1)
                            setCurrentColor(ix, iy - 1)
                            setCurrentColor(ix + 1, iy - 1)
                            setCurrentColor(ix + 2, iy - 1)
                            setCurrentColor(ix - 2, iy)
                            setCurrentColor(ix - 1, iy)
                            setCurrentColor(ix, iy)
                            setCurrentColor(ix + 1, iy)
                            setCurrentColor(ix + 2, iy)
                            setCurrentColor(ix - 2, iy + 1)
                            setCurrentColor(ix - 1, iy + 1)
                            setCurrentColor(ix, iy + 1)
                            setCurrentColor(ix + 1, iy + 1)
                            setCurrentColor(ix + 2, iy + 1)
                            setCurrentColor(ix - 1, iy - 2)
                            setCurrentColor(ix, iy - 2)
                            setCurrentColor(ix + 1, iy - 2)
                            setCurrentColor(ix - 1, iy - 1)
                            setCurrentColor(ix, iy - 1)
                            setCurrentColor(ix + 1, iy - 1)
                            setCurrentColor(ix - 1, iy)
                            setCurrentColor(ix, iy)
                            setCurrentColor(ix + 1, iy)
                            setCurrentColor(ix - 1, iy + 1)
                            setCurrentColor(ix, iy + 1)
                            setCurrentColor(ix + 1, iy + 1)
                            setCurrentColor(ix - 1, iy + 2)
                            setCurrentColor(ix, iy + 2)
                            setCurrentColor(ix + 1, iy + 2)
                    End Select
                End With
        End Select

    End Sub

    '**************************************
    'アイコン別画像情報・データ
    '   bmpBuffer   画像情報(Bitmapクラス)
    '**************************************

    '**************************************
    ' マウスによるペイント(或いは、後退ON)
    '   ●色クリック(ペイント)処理
    '   アイコンの画像情報を書き換える
    '   冗長的なBitmapクラスの作成・吐き出し処理を
    '   削除
    '**************************************
    Sub setCurrentColor(ByVal indx As Integer)

        With CType(Me.Icons(Me.strCurrentIcon), MyIcon)

            ' Indexed depths of 1, 4 and 8 bits store a palette number. Every other depth stores a
            ' Color. In both cases the mask value 1 marks a transparent pixel and 0 marks an
            ' opaque one. indx is not range-checked here, so its callers must supply a valid
            ' index.
            Select Case .BIBitCnts
                Case 1, 4, 8
                    ' The Transparent checkbox on the current-colour form overrides the selected
                    ' colour. When it is ticked, an indexed pixel gets palette entry 0 with mask
                    ' 1.
                    If Me.frmCurrentColorForm.ChkTransparent.Checked = False Then
                        .setIconColor(indx, Me.CurrentColorNo)
                        .setMaskData(indx, 0)
                    Else
                        .setIconColor(indx, CByte(0))
                        .setMaskData(indx, 1)
                    End If
                Case Else
                    ' In direct-colour icons, a selected colour whose alpha is 0 also sets mask 1.
                    ' A fully transparent pick therefore behaves like the Transparent checkbox,
                    ' except that its RGB values are kept.
                    If Me.frmCurrentColorForm.ChkTransparent.Checked = False Then
                        .setIconColor(indx, Me.CurrentColor)
                        If Me.CurrentColor.A = 0 Then
                            .setMaskData(indx, 1)
                        Else
                            .setMaskData(indx, 0)
                        End If
                    Else
                        ' Transparent pixels are written as ARGB (0, 0, 0, 0), so all four
                        ' channels of the stored pixel are zero.
                        .setIconColor(indx, Color.FromArgb(0, 0, 0, 0))
                        .setMaskData(indx, 1)
                    End If
            End Select
        End With

    End Sub

    ''' <summary>
    ''' Converts a top-down (X, Y) coordinate into the storage index and silently ignores points
    ''' outside the image. This lets the brush footprints run off the edges without raising an
    ''' error.
    ''' </summary>
    Sub setCurrentColor(ByVal X As Integer, ByVal Y As Integer)

        Dim indx As Integer = 0

        With CType(Me.Icons(Me.strCurrentIcon), MyIcon)
            '<  X-軸負領域
            If X < 0 Then
                Exit Sub
            End If
            '>= X-軸領域
            If X >= .BIWidth Then
                Exit Sub
            End If
            '<  Y-軸負領域
            If Y < 0 Then
                Exit Sub
            End If
            '>= Y-軸領域
            If Y >= .BIHeight / 2 Then
                Exit Sub
            End If
            ' Rows are stored from the visual bottom up. For a 16x16 icon with BIHeight 32, the
            ' point (X=0, Y=15) gives (15-15)*16+0 = 0, and (X=0, Y=0) gives 15*16 = 240.
            indx = (((.BIHeight / 2 - 1) - Y) * .BIWidth + (X))
            Call setCurrentColor(indx)

        End With
    End Sub

    '**************************************
    ' 図形描画
    '   ●２ドットライン、３ドットライン
    '   ●４ドットライン／サークル、５ドットライン／サークル
    '   x,y 座標起点(左上)
    '**************************************
    Sub DrawShape(ByRef g As System.Drawing.Graphics, _
                    ByVal wkbrush As System.Drawing.Brush, _
                    ByVal x As Integer, _
                    ByVal y As Integer, _
                    ByVal width As Integer, _
                    ByVal mode As enmDrawShapeMode)

        ' Fills the on-screen preview of a brush footprint in the coordinates of g, using the same
        ' pixel sets that setCurrentColor writes. Square has no Case here, so nothing is drawn for
        ' it, and unmatched widths fall to the 5-wide shape.
        Select Case mode
            Case enmDrawShapeMode.Line
                'ライン描画
                Select Case width
                    ' Width 1 fills the single pixel at (x, y).
                    Case 1
                        g.FillRectangle(wkbrush, x, y, width, width)
                    ' Width 2 fills the 2x2 block that ends at (x, y).
                    Case 2
                        g.FillRectangle(wkbrush, x - 1, y - 1, width, width)
                    Case 3
                        '3ドットの×印を3ドットの＋印の右上から書く
                        g.FillRectangle(wkbrush, x - 1, y, 1, 1)
                        g.FillRectangle(wkbrush, x, y - 1, 1, 1)
                        g.FillRectangle(wkbrush, x, y, 1, 1)
                        g.FillRectangle(wkbrush, x + 1, y, 1, 1)
                        g.FillRectangle(wkbrush, x, y + 1, 1, 1)
                    ' Width 4 is drawn as two overlapping rectangles, 4x2 and 2x4, which match the
                    ' 16 pixel writes in setCurrentColor.
                    Case 4
                        g.FillRectangle(wkbrush, x - 2, y - 1, 4, 2)
                        g.FillRectangle(wkbrush, x - 1, y - 2, 2, 4)
                    ' The 5x3 and 3x5 rectangles overlap in the middle to form the cut-corner 5x5
                    ' shape.
                    Case Else
                        g.FillRectangle(wkbrush, x - 2, y - 1, 5, 3)
                        g.FillRectangle(wkbrush, x - 1, y - 2, 3, 5)
                End Select
            Case enmDrawShapeMode.Circle
                'サークル描画
                Select Case width
                    Case 1
                        g.FillRectangle(wkbrush, x, y, width, width)
                    Case 2
                        g.FillRectangle(wkbrush, x - 1, y - 1, width, width)
                    Case 3
                        '3ドットの×印を3ドットの＋印の右上から書く
                        g.FillRectangle(wkbrush, x - 1, y, 1, 1)
                        g.FillRectangle(wkbrush, x, y - 1, 1, 1)
                        g.FillRectangle(wkbrush, x, y, 1, 1)
                        g.FillRectangle(wkbrush, x + 1, y, 1, 1)
                        g.FillRectangle(wkbrush, x, y + 1, 1, 1)
                    Case 4
                        g.FillRectangle(wkbrush, x - 2, y - 1, 4, 2)
                        g.FillRectangle(wkbrush, x - 1, y - 2, 2, 4)
                    Case Else
                        g.FillRectangle(wkbrush, x - 2, y - 1, 5, 3)
                        g.FillRectangle(wkbrush, x - 1, y - 2, 3, 5)
                End Select
            Case enmDrawShapeMode.Pen
                Select Case width
                    Case 1
                        g.FillRectangle(wkbrush, x, y, width, width)
                    Case 2
                        g.FillRectangle(wkbrush, x - 1, y - 1, width, width)
                    Case 3
                        '3ドットの×印を3ドットの＋印の右上から書く
                        g.FillRectangle(wkbrush, x - 1, y, 1, 1)
                        g.FillRectangle(wkbrush, x, y - 1, 1, 1)
                        g.FillRectangle(wkbrush, x, y, 1, 1)
                        g.FillRectangle(wkbrush, x + 1, y, 1, 1)
                        g.FillRectangle(wkbrush, x, y + 1, 1, 1)
                    Case 4
                        g.FillRectangle(wkbrush, x - 2, y - 1, 4, 2)
                        g.FillRectangle(wkbrush, x - 1, y - 2, 2, 4)
                    Case Else
                        g.FillRectangle(wkbrush, x - 2, y - 1, 5, 3)
                        g.FillRectangle(wkbrush, x - 1, y - 2, 3, 5)
                End Select
        End Select
    End Sub

    '**************************************
    ' 再描画
    '   アクティブフォームが変わる/既存アイコンを表示する
    '   ●定義済
    '   ●パレットフォーム
    '   ●現在色フォーム
    '   ●アイコン拡大/縮小画面
    '   ●+/-による拡大/縮小画面
    '**************************************
    Private Sub IconForm_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated

        ' This local starts as False. If the form is already disposed, the early Exit Sub still
        ' runs the Finally block, and that block then leaves boMouseEnabled and the cursor
        ' untouched.
        Dim boMouseEnabled_org As Boolean

        Try
            If Me.IsDisposed Then
                Exit Sub
            End If
            ' Mouse input is disabled and the wait cursor shown only if the mouse was enabled on
            ' entry. The Finally block restores both only under the same condition, even when an
            ' exception is caught.
            boMouseEnabled_org = Me.boMouseEnabled
            If boMouseEnabled_org = True Then
                Me.boMouseEnabled = False
                Me.Cursor = Cursors.WaitCursor
            End If

            'アイコンクリア
            MainForm.IconDataClear()

            '再表示
            MainForm.IconDataSetIcons(Me.Icons, Me.strCurrentIcon, True)
            ' Direct-colour icons (24 and 32 bits) push their stored Color to the current-colour
            ' form and call Color_Change with True, True. Indexed icons restore both the Color and
            ' the palette index, so getCurrentColorNo and setCurrentColor read that icon's own
            ' values again.
            With CType(Me.Icons(Me.strCurrentIcon), MyIcon)
                Select Case .BIBitCnts
                    Case 24, 32
                        Me.frmCurrentColorForm.CurrentColor = .CurrentColor
                        Me.CurrentColor = .CurrentColor
                        Me.frmCurrentColorForm.Color_Change(.CurrentColor, True, True)
                    Case Else
                        Me.CurrentColor = .CurrentColor
                        Me.CurrentColorNo = .CurrentColorNo
                End Select
            End With

            'カラーパレット再描画
            Me.frmColorPalette.ChangePalette(Me, True)

            'カラーパレットにサポートの有無を通知
            Me.SupportsAlpha = Me.SupportsAlpha

            '現在色の再設定
            If Me.frmColorPalette.boPalette = False Then
                Me.frmCurrentColorForm.CurrentColor = Me.CurrentColor
            End If

            'アイコン表示OFF
            MainForm.CmdPaintTool = 0

            'アイコン再描画
            Me.MyPanel1.Invalidate()
            ' Update forces the invalidated panel to repaint synchronously, so the repaint happens
            ' while MainForm.CmdPaintTool is 0. The tool is then restored by the next line.
            Me.MyPanel1.Update()
            'アイコン表示ON
            MainForm.CmdPaintTool = Module1.BaseEnum.PaintTool.PaintTool

            'プレビュー再描画
            If Not (Me.frmPreviewForm Is Nothing) Then
                ' The preview form is optional. When it exists, it receives the current icon's
                ' bmpBuffer rather than this form's cloned copy.
                Me.frmPreviewForm.SetNewImage(CType(Me.Icons(Me.strCurrentIcon), MyIcon).bmpBuffer)
            End If

            ' The Undo and Redo buttons and menu items on MainForm are driven by this form's
            ' current icon, because each icon has its own RedoUndo entry under the same key.
            With CType(Me.colRedoUndo(Me.strCurrentIcon), RedoUndo)
                'ツールバー処理
                MainForm.ToolStripButton_Undo.Enabled = .UndoEnabled
                'ツールバー処理
                MainForm.ToolStripButton_Redo.Enabled = .RedoEnabled
                'メニューバー処理
                MainForm.ToolStripMenuItem_Undo.Enabled = .UndoEnabled
                'メニューバー処理
                MainForm.ToolStripMenuItem_Redo.Enabled = .RedoEnabled
            End With

        Catch ex As Exception
            ' Any failure during the refresh is reported in an error dialog that shows the
            ' exception message; the exception is not rethrown.
            MessageBox.Show("以下のエラーが発生しました。" & vbCrLf & ex.Message, _
                            "アプリケーションエラー", _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Error)
        Finally
            If boMouseEnabled_org = True Then
                Me.boMouseEnabled = True
                Me.Cursor = Cursors.Default
            End If
        End Try

    End Sub

    ''' <summary>
    ''' keyname must exist in the combo box, because IndexOf returns -1 otherwise and RemoveAt(-1)
    ''' throws. By that point the icon has already left Icons, and colRedoUndo has not yet been
    ''' touched. This method does not change strCurrentIcon or bmpBuffer.
    ''' </summary>
    Friend Sub IconDelete(ByVal keyname As String)
        'アイコンを削除
        Me.Icons.Remove(keyname)

        'コンボボックスから削除
        With Me.cmbFormat
            .Items.RemoveAt(.Items.IndexOf(keyname))
        End With
        '再実行退避ファイルの終了処理
        Me.colRedoUndo.Remove(keyname)
    End Sub

    ''' <summary>
    ''' Makes keyname the current icon and resynchronises the combo box, zoom, colours, palette
    ''' form, undo/redo controls and preview. Exceptions are caught and shown in a dialog, as in the
    ''' Activated handler.
    ''' </summary>
    Friend Sub IconChange(ByVal keyname As String)
        Try
            ' The form's old working bitmap is disposed before the new one is taken. If keyname is
            ' not in Icons, the exception comes after this disposal and leaves Me.bmpBuffer
            ' disposed.
            Me.bmpBuffer.Dispose()

            ' The form keeps its own clone, so drawing on Me.bmpBuffer does not touch the icon's
            ' bitmap until something copies it back.
            Me.bmpBuffer = CType(CType(Me.Icons.Item(keyname), MyIcon).bmpBuffer.Clone(), Bitmap)

            'アイコンバッファを移し変える
            Me.strCurrentIcon = keyname
            ' strLastIcon is set to the same key, so after this call it equals strCurrentIcon.
            Me.strLastIcon = keyname

            'コンボボックスを設定
            With Me.cmbFormat
                If .Items.Contains(Me.strCurrentIcon) Then
                    ' Loaded stays False while SelectedIndex changes. The selection-change
                    ' handlers run synchronously and therefore see False during this assignment.
                    ' The assignment is skipped if the key is missing from the combo box.
                    Me.Loaded = False
                    .SelectedIndex = .Items.IndexOf(keyname)
                    Me.Loaded = True
                End If
            End With

            '拡大/縮小処理
            With CType(Me.Icons(keyname), MyIcon)
                ' boRefresh is False only for the duration of the direct call to the zoom handler,
                ' which receives the key string as its sender.
                boRefresh = False
                Me.ToolStripButton_cmbZoom_SelectedIndexChanged(keyname, New System.EventArgs)
                boRefresh = True
            End With

            '現在色の再設定
            With CType(Me.Icons(Me.strCurrentIcon), MyIcon)
                ' This mirrors the colour restore in IconForm_Activated, except that Color_Change
                ' gets False as its third argument here and ChangePalette below gets False instead
                ' of True.
                Select Case .BIBitCnts
                    Case 24, 32
                        Me.frmCurrentColorForm.CurrentColor = .CurrentColor
                        Me.CurrentColor = .CurrentColor
                        Me.frmCurrentColorForm.Color_Change(.CurrentColor, True, False)
                    Case Else
                        Me.CurrentColor = .CurrentColor
                        Me.CurrentColorNo = .CurrentColorNo
                End Select
            End With

            'カラーパレット再描画

            Me.frmColorPalette.ChangePalette(Me, False)

            ' SupportsAlpha is taken from the newly selected icon. IconForm_Activated, by
            ' contrast, reassigns the form's existing value.
            Me.SupportsAlpha = CType(Me.Icons.Item(Me.strCurrentIcon), MyIcon).SupportsAlpha

            '現在色の再設定
            If Me.frmColorPalette.boPalette = False Then
                Me.frmCurrentColorForm.CurrentColor = Me.CurrentColor
            End If

            ' Invalidate followed by Update repaints the palette form immediately instead of
            ' waiting for the next paint message.
            Me.frmColorPalette.Invalidate()
            Me.frmColorPalette.Update()

            ' The undo/redo enabled states are read from the RedoUndo entry of the newly selected
            ' icon.
            With CType(Me.colRedoUndo(Me.strCurrentIcon), RedoUndo)
                'ツールバー処理
                MainForm.ToolStripButton_Undo.Enabled = .UndoEnabled
                MainForm.ToolStripButton_Redo.Enabled = .RedoEnabled
                'メニューバー処理
                MainForm.ToolStripMenuItem_Undo.Enabled = .UndoEnabled
                MainForm.ToolStripMenuItem_Redo.Enabled = .RedoEnabled
            End With

            ' The preview is refreshed only when a preview form exists.
            If Me.frmPreviewForm Is Nothing Then
            Else
                Me.frmPreviewForm.SetNewImage(CType(Me.Icons.Item(Me.strCurrentIcon), MyIcon).bmpBuffer)
            End If

        Catch ex As Exception
            MessageBox.Show("以下のエラーが発生しました。" & vbCrLf & ex.Message, _
                            "アプリケーションエラー", _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Error)
        End Try

    End Sub

    '**************************************
    '   最終選択アイコン(キー)
    '**************************************

    '**************************************
    ' マウスクリック有効フラグ
    '     True  : 有効
    '     False : 無効
    '**************************************

End Class
