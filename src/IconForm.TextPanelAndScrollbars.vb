' Renders the zoomed icon editing surface and keeps its scrollbars consistent. IconToBitmap turns
' an icon's pixel and mask data into a top-down 32-bit ARGB bitmap for display. DisplayScrollbars
' chooses which bars to show, places MyPanel1 and stores the scroll positions as rates.
' SetScrollBarValues then recomputes the ranges, restores the positions and resumes the layout
' that DisplayScrollbars suspended, so the two must run in that order. Scroll changes repaint
' MyPanel1 and the overlay panel MyPanel2, whose Paint handler positions it from the same scroll
' values.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Partial Friend Class IconForm
    Inherits System.Windows.Forms.Form
#Region " インスタンス変数 "
#End Region
#Region " コントロール "
#End Region
#Region " シードフィル構造体 ( private ) "
    Private Structure stcSeedFill
        Public leftX As Integer
        Public rightX As Integer
        Public Y As Integer
        Public parentY As Integer
    End Structure
#End Region
#Region " パネル2のPaintイベント "
    ''' <summary>
    ''' Positions, sizes, clips and paints the overlay. Its position is held in bitmap cells:
    ''' ptStartPoint2 when idle, or ptLastPoint2 minus ptLastPointAdj2 while boMouseDown is set. It
    ''' is converted to panel pixels against the scroll offsets on every paint.
    ''' </summary>
    Private Sub MyPanel2_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyPanel2.Paint

        '' 移動
        Dim nCurX As Integer
        Dim nCurY As Integer
        Dim nAdjX As Integer
        Dim nAdjY As Integer
        Dim ptResult As Point
        If boMouseDown Then
            nCurX = ptLastPoint2.X - ptLastPointAdj2.X
            nCurY = ptLastPoint2.Y - ptLastPointAdj2.Y
            nAdjX = nCurX - (HScrollBar1.Value \ Zoom)
            nAdjY = nCurY - (VScrollBar1.Value \ Zoom)
            ' Subtracting the whole cells scrolled and then the leftover pixels equals nCurX*Zoom
            ' - Value. With Zoom 4, Value 10 and nCurX 5, nAdjX is 5-2 = 3 and X is 3*4-2 = 10.
            ptResult = New Point(nAdjX * Zoom - HScrollBar1.Value Mod Zoom, nAdjY * Zoom - VScrollBar1.Value Mod Zoom)
            MyPanel2.Location = ptResult
        Else
            nCurX = ptStartPoint2.X
            nCurY = ptStartPoint2.Y
            nAdjX = nCurX - (HScrollBar1.Value \ Zoom)
            nAdjY = nCurY - (VScrollBar1.Value \ Zoom)
            ptResult = New Point(nAdjX * Zoom - HScrollBar1.Value Mod Zoom, nAdjY * Zoom - VScrollBar1.Value Mod Zoom)
            MyPanel2.Location = ptResult
        End If

        '' サイズの変更
        MyPanel2.Width = szbmpFontSize2.Width * Zoom
        MyPanel2.Height = szbmpFontSize2.Height * Zoom

        '' 透明部分を描画しないようにする
        Dim grPath As New Drawing2D.GraphicsPath
        Dim x As Integer, y As Integer
        Dim clr As Color
        For x = 0 To bmpFontMaster.Width - 1
            For y = 0 To bmpFontMaster.Height - 1
                clr = bmpFontMaster.GetPixel(x, y)
                If Not clr.Equals(Color.FromArgb(0, 0, 0, 0)) Then
                    grPath.AddRectangle(New Rectangle(x * Zoom, y * Zoom, Zoom, Zoom))
                End If
            Next y
        Next x

        '' 白枠の非表示
        grPath.AddRectangle(New Rectangle(0, 0, MyPanel2.Width - 2, 1))
        grPath.AddRectangle(New Rectangle(MyPanel2.Width - 2, 0, 1, MyPanel2.Height - 1))
        grPath.AddRectangle(New Rectangle(0, 0, 1, MyPanel2.Height - 2))
        grPath.AddRectangle(New Rectangle(0, MyPanel2.Height - 2, MyPanel2.Width - 1, 1))
        MyPanel2.Region = New Region(grPath)
        grPath.Dispose()

        '' レンダリング設定の変更
        e.Graphics.CompositingQuality = Drawing2D.CompositingQuality.HighSpeed
        e.Graphics.PixelOffsetMode = Drawing2D.PixelOffsetMode.Half
        e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.None
        e.Graphics.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
        e.Graphics.CompositingMode = Drawing2D.CompositingMode.SourceOver

        ' When ChkTransparent is unchecked, bmpFont itself is drawn. When it is checked, the
        ' branch below paints only the hatch and the frame.
        If Not frmCurrentColorForm.ChkTransparent.Checked Then

            '' アルファなし
            e.Graphics.CompositingMode = Drawing2D.CompositingMode.SourceCopy

            If CurrentColor.A <> 255 Then
                '' 透明色ならば背景にピクセルハッチを描画する
                e.Graphics.DrawImage(MainForm.bmpHatchBack(Zoom - 1), New Rectangle(0, 0, MyPanel2.Width, MyPanel2.Height), New Rectangle(MyPanel2.Left, MyPanel2.Top, MyPanel2.Width, MyPanel2.Height), GraphicsUnit.Pixel)
            End If

            '' モードを戻す
            e.Graphics.CompositingMode = Drawing2D.CompositingMode.SourceOver

            ' パネル2に Zoom倍して描画する
            e.Graphics.DrawImage(bmpFont, New Rectangle(0, 0, bmpFont.Width * Zoom, bmpFont.Height * Zoom), 0, 0, bmpFont.Width, bmpFont.Height, GraphicsUnit.Pixel)

            '' 白枠の表示
            e.Graphics.CompositingMode = Drawing2D.CompositingMode.SourceCopy
            Dim SPen As New Pen(Color.FromArgb(255, 255, 255, 255), 2)
            SPen.DashStyle = Drawing2D.DashStyle.Solid
            e.Graphics.DrawLine(SPen, 1, 1, MyPanel2.Width - 2, 1)
            e.Graphics.DrawLine(SPen, 1, 1, 1, MyPanel2.Height - 2)
            e.Graphics.DrawLine(SPen, 1, MyPanel2.Height - 1, MyPanel2.Width - 1, MyPanel2.Height - 1)
            e.Graphics.DrawLine(SPen, MyPanel2.Width - 1, 1, MyPanel2.Width - 1, MyPanel2.Height - 1)
            SPen.Dispose()

            '' 黒枠の表示
            e.Graphics.CompositingMode = Drawing2D.CompositingMode.SourceOver
            SPen = New Pen(Color.FromArgb(255, 0, 0, 0), 2)
            SPen.DashStyle = Drawing2D.DashStyle.Dash
            e.Graphics.DrawLine(SPen, 1, 1, MyPanel2.Width - 2, 1)
            e.Graphics.DrawLine(SPen, 1, 1, 1, MyPanel2.Height - 2)
            e.Graphics.DrawLine(SPen, 1, MyPanel2.Height - 1, MyPanel2.Width - 1, MyPanel2.Height - 1)
            e.Graphics.DrawLine(SPen, MyPanel2.Width - 1, 1, MyPanel2.Width - 1, MyPanel2.Height - 1)
            SPen.Dispose()

        Else

            '' アルファあり
            '' 透明色ならば背景にピクセルハッチを描画する
            e.Graphics.DrawImage(MainForm.bmpHatchBack(Zoom - 1), New Rectangle(0, 0, MyPanel2.Width, MyPanel2.Height), New Rectangle(MyPanel2.Left, MyPanel2.Top, MyPanel2.Width, MyPanel2.Height), GraphicsUnit.Pixel)

            '' 白枠の表示
            e.Graphics.CompositingMode = Drawing2D.CompositingMode.SourceCopy
            Dim SPen As New Pen(Color.FromArgb(255, 255, 255, 255), 2)
            SPen.DashStyle = Drawing2D.DashStyle.Solid
            e.Graphics.DrawLine(SPen, 1, 1, MyPanel2.Width - 2, 1)
            e.Graphics.DrawLine(SPen, 1, 1, 1, MyPanel2.Height - 2)
            e.Graphics.DrawLine(SPen, 1, MyPanel2.Height - 1, MyPanel2.Width - 1, MyPanel2.Height - 1)
            e.Graphics.DrawLine(SPen, MyPanel2.Width - 1, 1, MyPanel2.Width - 1, MyPanel2.Height - 1)
            SPen.Dispose()

            '' 黒枠の表示
            e.Graphics.CompositingMode = Drawing2D.CompositingMode.SourceOver
            SPen = New Pen(Color.FromArgb(255, 0, 0, 0), 2)
            SPen.DashStyle = Drawing2D.DashStyle.Dash
            e.Graphics.DrawLine(SPen, 1, 1, MyPanel2.Width - 2, 1)
            e.Graphics.DrawLine(SPen, 1, 1, 1, MyPanel2.Height - 2)
            e.Graphics.DrawLine(SPen, 1, MyPanel2.Height - 1, MyPanel2.Width - 1, MyPanel2.Height - 1)
            e.Graphics.DrawLine(SPen, MyPanel2.Width - 1, 1, MyPanel2.Width - 1, MyPanel2.Height - 1)
            SPen.Dispose()

        End If

        ' Dotted grid lines every Zoom pixels, only from Zoom 4 up. nWidth and nHeight are the
        ' bitmap size plus one. Vertical lines run for each i up to nWidth, horizontal lines only
        ' while i is below nHeight.
        If DisplayGrid AndAlso Zoom >= 4 Then
            Dim i As Integer
            Dim nHeight As Integer
            Dim nWidth As Integer
            nHeight = bmpFont.Height + 1
            nWidth = bmpFont.Width + 1
            Dim Pen As New Pen(Color.FromArgb(255, 128, 128, 128))
            Pen.DashStyle = Drawing2D.DashStyle.Dot
            If nHeight = nWidth Then
                ' 縦横同じ
                For tmpi = 0 To nWidth
                    e.Graphics.DrawLine(Pen, tmpi * Zoom, 0, tmpi * Zoom, nHeight * Zoom)
                    e.Graphics.DrawLine(Pen, 0, tmpi * Zoom, nWidth * Zoom, tmpi * Zoom)
                Next tmpi
            ElseIf nHeight < nWidth Then
                ' 縦短い
                For i = 0 To nWidth
                    e.Graphics.DrawLine(Pen, i * Zoom, 0, i * Zoom, nHeight * Zoom)
                    If i < nHeight Then
                        e.Graphics.DrawLine(Pen, 0, i * Zoom, nWidth * Zoom, i * Zoom)
                    End If
                Next i
            ElseIf nHeight > nWidth Then
                ' 縦長い
                For i = 0 To nHeight
                    If i < nWidth Then
                        e.Graphics.DrawLine(Pen, i * Zoom, 0, i * Zoom, nHeight * Zoom)
                    End If
                    e.Graphics.DrawLine(Pen, 0, i * Zoom, nWidth * Zoom, i * Zoom)
                Next i
            End If
            Pen.Dispose()
        End If
    End Sub
#End Region
#Region " パネル1のSizeChangedイベント "
    ''' <summary>
    ''' The overlay's position depends on MyPanel1's layout, so after loading it is repainted, and
    ''' thereby repositioned, whenever MyPanel1 is resized.
    ''' </summary>
    Private Sub MyPanel1_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyPanel1.SizeChanged
        If Loaded Then
            If MyPanel2.Visible Then
                MyPanel2.CallPaint()
            End If
        End If
    End Sub
#End Region
#Region " アイコンを画面で使用するBitmapに変換する "
    ''' <summary>
    ''' Builds a Format32bppArgb bitmap BIWidth wide and BIHeight / 2 tall, since the icon header
    ''' height counts both the colour rows and the mask rows. The bitmap is filled byte by byte
    ''' through LockBits.
    ''' </summary>
    Friend Sub IconToBitmap(ByRef prmIcon As MyIcon, ByRef bmpBitmap As Bitmap)
        bmpBitmap = New Bitmap(CInt(prmIcon.BIWidth), CInt(prmIcon.BIHeight / 2), PixelFormat.Format32bppArgb)
        Dim bmpdata As BitmapData = bmpBitmap.LockBits(New Rectangle(0, 0, bmpBitmap.Width, bmpBitmap.Height), ImageLockMode.WriteOnly, PixelFormat.Format32bppArgb)
        Dim MaxLen As Integer = bmpdata.Height * bmpdata.Stride
        ' Stride divided by width is 4 for 32bpp rows, which the four byte writes per pixel below
        ' rely on.
        Dim bytesPerPixel As Integer = Fix(bmpdata.Stride / bmpdata.Width)
        Dim i As Integer
        Dim j As Integer
        Dim LineStart As Integer
        Dim OffsetR As Integer
        Dim Pos As Integer
        Dim paletteIndex As Integer
        Dim clr As Color
        Dim tmpa As Byte
        Dim tmpr As Byte
        Dim tmpg As Byte
        Dim tmpb As Byte
        ' j walks the buffer forward one pixel at a time while i counts down from Width*Height to
        ' 1. CInt rounds (MaxLen-1-j)/4, whose fraction is always .75, up to a whole number.
        ' Output row r, column c then reads source index (Height-1-r)*Width + c, flipping the
        ' bottom-up icon rows.
        For j = 0 To MaxLen - 1 Step bytesPerPixel
            i = CInt((MaxLen - 1 - j) / bytesPerPixel)
            ' For a 2x2 icon, j = 0 gives i = 4 and Pos = 2; j = 4 gives Pos = 3; j = 8 gives Pos
            ' = 0; and j = 12 gives Pos = 1.
            LineStart = (i - 1) - (i - 1) Mod bmpdata.Width
            OffsetR = (bmpdata.Width - 1) - (i - 1) Mod bmpdata.Width
            Pos = LineStart + OffsetR

            With prmIcon
                ' 24 and 32-bit icons yield a Color per pixel. Its own alpha is used unless the
                ' mask bit is set, which forces 0.
                If .BIBitCnts = 24 OrElse .BIBitCnts = 32 Then
                    clr = CType(.getIconColor(Pos), Color)
                    tmpr = CType(.getPaletteRed(clr), Byte)
                    tmpg = CType(.getPaletteGreen(clr), Byte)
                    tmpb = CType(.getPaletteBlue(clr), Byte)
                    If .getMaskData(Pos) = 0 Then
                        '' マスク無し
                        tmpa = CType(.getPaletteAlpha(clr), Byte)
                    Else
                        '' マスク有り
                        tmpa = 0
                    End If
                Else
                    '' 2,16,256色
                    paletteIndex = CType(.getIconColor(Pos), Integer)
                    tmpr = CType(.getPaletteRed(paletteIndex), Byte)
                    tmpg = CType(.getPaletteGreen(paletteIndex), Byte)
                    tmpb = CType(.getPaletteBlue(paletteIndex), Byte)
                    If .getMaskData(Pos) = 0 Then
                        '' マスク無し
                        tmpa = 255
                    Else
                        '' マスク有り
                        tmpa = 0
                    End If
                End If
            End With

            ' Format32bppArgb is laid out in memory as blue, green, red, alpha, hence this byte
            ' order.
            Marshal.WriteByte(bmpdata.Scan0, j + 0, tmpb)
            Marshal.WriteByte(bmpdata.Scan0, j + 1, tmpg)
            Marshal.WriteByte(bmpdata.Scan0, j + 2, tmpr)
            Marshal.WriteByte(bmpdata.Scan0, j + 3, tmpa)
        Next j
        bmpBitmap.UnlockBits(bmpdata)
    End Sub
#End Region
#Region " アイコンが選択された時 "
    ''' <summary>
    ''' Reselecting the format already shown in strLastIcon does nothing. Otherwise the main form's
    ''' list selection is synced before IconChange switches the editor.
    ''' </summary>
    Private Sub cmbFormat_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbFormat.SelectedIndexChanged
        If Loaded Then
            If strLastIcon = cmbFormat.Text Then Exit Sub
            ' メインフォームのリストボックスの選択項目を変える
            MainForm.MyFlowLayoutPanel1.SelectedKey = cmbFormat.Text
            ' アイコン変更
            IconChange(cmbFormat.Text)
        End If
    End Sub
#End Region
#Region " MDI上で画面で使用するBitmapに最後に加えた描画を反映する "
    ''' <summary>
    ''' Publishes the editor's bmpBuffer into the stored icon. The old stored buffer is disposed
    ''' first, then a Clone is stored so the entry and the editor hold separate Bitmap objects.
    ''' Finally the main form's view is refreshed.
    ''' </summary>
    Friend Sub SetMultiIconView()
        CType(Icons.Item(strCurrentIcon), MyIcon).bmpBuffer.Dispose()
        CType(Icons.Item(strCurrentIcon), MyIcon).bmpBuffer = CType(bmpBuffer.Clone, Bitmap)
        MainForm.IcontoView(strCurrentIcon, CType(Icons.Item(strCurrentIcon), MyIcon))
    End Sub
#End Region
#Region " プレビューフォームの画像の変更 "
    ''' <summary>
    ''' Runs only when the preview menu item is checked and a preview form exists. It reads the
    ''' buffer stored in Icons, not the editor's, so it shows what SetMultiIconView last published.
    ''' </summary>
    Friend Sub SetPreview()
        If MainForm.ToolStripMenuItem_Preview.Checked AndAlso Not frmPreviewForm Is Nothing Then
            Dim icnData As MyIcon = CType(Icons.Item(strCurrentIcon), MyIcon)
            frmPreviewForm.SetNewImage(icnData.bmpBuffer)
        End If
    End Sub
#End Region
#Region " フォームが閉まる時、保存を確認する "
    ''' <summary>
    ''' Closing is refused unless the parent MainForm has set boEnd. Untitled new icons (matched by
    ''' window title) and changed icons ask Yes/No/Cancel. Yes saves through CallIconSave and stays
    ''' open if that returns False; No closes without saving; Cancel stays open.
    ''' </summary>
    Private Sub IconForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            If Not CType(Me.ParentForm, MainForm).boEnd Then
                e.Cancel = True
                Exit Sub
            End If
            If Me.Text Like "無題 -（新規アイコン）-*" OrElse boChanged Then
                Dim dlgResult As DialogResult = Nothing
                Me.Activate()
                Application.DoEvents()
                dlgResult = MessageBox.Show("このファイルを保存しますか？" & vbCrLf & Me.Text, "アイコンの保存", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                Select Case dlgResult
                    Case DialogResult.Yes
                        If MainForm.CallIconSave = False Then
                            e.Cancel = True
                        End If
                    Case DialogResult.No
                    Case DialogResult.Cancel
                        e.Cancel = True
                End Select
            End If
        Catch ex As Exception
            ' On an error the message is shown and e.Cancel keeps whatever value it had when the
            ' failure occurred.
            MessageBox.Show("ファイルを閉じるで以下のエラーが発生しました。" & vbCrLf & ex.Message, "アプリケーションエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region
#Region " スクロールバーの表示を制御 "
    ''' <summary>
    ''' The canvas needs the zoomed icon size plus 2 pixels for the frame. A dimension that does not
    ''' fit reserves 24 pixels for its bar, which narrows the other dimension. Layout is suspended
    ''' here and resumed at the end of SetScrollBarValues.
    ''' </summary>
    Private Sub DisplayScrollbars()

        MyPanel1.SuspendLayout()
        HScrollBar1.SuspendLayout()
        VScrollBar1.SuspendLayout()

        Dim PanelWidth As Integer = (CType(Icons(strCurrentIcon), MyIcon).BIWidth * Zoom) + 2
        Dim PanelHeight As Integer = ((CType(Icons(strCurrentIcon), MyIcon).BIHeight * Zoom) / 2) + 2
        Dim PanelLeft As Integer
        Dim PanelTop As Integer
        Dim PanelLocation As Point
        Dim LeftLoc As Integer
        Dim TopLoc As Integer

        ' 必要なスクロールバーの判定
        Dim hbar As Integer
        Dim vbar As Integer
        ' hbar is 24 only when the width does not fit, so Panel1.Width >= PanelWidth + hbar below
        ' holds exactly when the width fits. The same holds for vbar and the height.
        If Panel1.Width >= PanelWidth Then hbar = 0 Else hbar = 24
        If Panel1.Height >= PanelHeight Then vbar = 0 Else vbar = 24

        If Panel1.Width >= PanelWidth + hbar Then
            HScrollBar1.Visible = False
            If Panel1.Height >= PanelHeight + vbar Then
                ' Both dimensions fit, so the canvas is centred. For Panel1.Width 100 and a
                ' 32-pixel icon at Zoom 2 (PanelWidth 66), PanelLeft is (100 - 66) / 2 = 17.
                PanelLeft = CType(((Panel1.Width - (PanelWidth + hbar)) / 2), Integer)
                If PanelLeft < 0 Then PanelLeft = 0
                PanelLocation = New Point(PanelLeft, MyPanel1.Location.Y)
                If PanelLeft = 0 Then
                    MyPanel1.Width = Panel1.Width
                Else
                    MyPanel1.Width = PanelWidth
                End If
            Else
                ' A vertical bar will take 24 pixels, so centring uses the rest: width 100 with
                ' PanelWidth 66 gives (100 - 90) / 2 = 5. If nothing is left, the canvas fills
                ' that width and a horizontal bar is shown too.
                PanelLeft = CType(((Panel1.Width - (PanelWidth + 24)) / 2), Integer)
                If PanelLeft < 0 Then PanelLeft = 0
                PanelLocation = New Point(PanelLeft, MyPanel1.Location.Y)
                If PanelLeft = 0 Then
                    MyPanel1.Width = Panel1.Width - 24
                    HScrollBar1.Visible = True
                    HScrollBar1.BringToFront()
                Else
                    MyPanel1.Width = PanelWidth
                End If
            End If
            MyPanel1.Location = PanelLocation
        Else
            ' The canvas keeps the full width only when the height still has room for the
            ' horizontal bar. Otherwise it leaves 24 pixels for the vertical bar.
            HScrollBar1.Visible = True
            HScrollBar1.BringToFront()
            MyPanel1.Location = New Point(0, MyPanel1.Location.Y)
            If Panel1.Height >= PanelHeight + hbar Then
                MyPanel1.Width = Panel1.Width
            Else
                MyPanel1.Width = Panel1.Width - 24
            End If
        End If

        If Panel1.Height >= PanelHeight + vbar Then
            VScrollBar1.Visible = False
            If Panel1.Width >= PanelWidth + hbar Then
                PanelTop = CType(((Panel1.Height - (PanelHeight + vbar)) / 2), Integer)
                If PanelTop < 0 Then PanelTop = 0
                PanelLocation = New Point(MyPanel1.Location.X, PanelTop)
                If PanelTop = 0 Then
                    MyPanel1.Height = Panel1.Height
                Else
                    MyPanel1.Height = PanelHeight
                End If
            Else
                PanelTop = CType(((Panel1.Height - (PanelHeight + 24)) / 2), Integer)
                If PanelTop < 0 Then PanelTop = 0
                PanelLocation = New Point(MyPanel1.Location.X, PanelTop)
                If PanelTop = 0 Then
                    MyPanel1.Height = Panel1.Height - 24
                    VScrollBar1.Visible = True
                    VScrollBar1.BringToFront()
                Else
                    MyPanel1.Height = PanelHeight
                End If
            End If
            MyPanel1.Location = PanelLocation
        Else
            VScrollBar1.Visible = True
            VScrollBar1.BringToFront()
            MyPanel1.Location = New Point(MyPanel1.Location.X, 0)
            If Panel1.Width >= PanelWidth + vbar Then
                MyPanel1.Height = Panel1.Height
            Else
                MyPanel1.Height = Panel1.Height - 24
            End If
        End If

        ' Bars are 20 pixels thick. When both show, MaximumSize caps each at the panel size minus
        ' 24 so they do not overlap at the corner, and Panel2 is shown only in that case.
        If HScrollBar1.Visible And VScrollBar1.Visible Then
            ' 縦横共に表示
            HScrollBar1.MaximumSize = New Size(Panel1.Width - 24, 20)
            HScrollBar1.Width = Panel1.Width - 20
            HScrollBar1.Location = New Point(0, Panel1.Height - 24)
            VScrollBar1.MaximumSize = New Size(20, Panel1.Height - 24)
            VScrollBar1.Height = Panel1.Height - 20
            VScrollBar1.Location = New Point(Panel1.Width - 24, 0)
        ElseIf HScrollBar1.Visible Then
            ' 横表示
            HScrollBar1.MaximumSize = New Size(Panel1.Width, 20)
            HScrollBar1.Width = Panel1.Width
            HScrollBar1.Location = New Point(0, Panel1.Height - 24)
        ElseIf VScrollBar1.Visible Then
            ' 縦表示
            VScrollBar1.MaximumSize = New Size(20, Panel1.Height)
            VScrollBar1.Height = Panel1.Height
            VScrollBar1.Location = New Point(Panel1.Width - 24, 0)
        End If

        ' レートによる補正
        BeforeSizeChange()

        If VScrollBar1.Visible AndAlso HScrollBar1.Visible Then
            Panel2.Visible = True
        Else
            Panel2.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Each visible bar's range is how far the zoomed icon, without the frame, exceeds MyPanel1's
    ''' client area. Maximum is then raised by LargeChange, because a scrollbar's value only reaches
    ''' Maximum - LargeChange + 1. For example, 512 against 300 gives Maximum 211, LargeChange 21,
    ''' SmallChange 11 and a final Maximum of 232.
    ''' </summary>
    Public Sub SetScrollBarValues()
        Dim PanelWidth As Integer = (CType(Icons(strCurrentIcon), MyIcon).BIWidth * Zoom)
        Dim PanelHeight As Integer = (CType(Icons(strCurrentIcon), MyIcon).BIHeight * Zoom) / 2
        VScrollBar1.Minimum = 0
        HScrollBar1.Minimum = 0
        If HScrollBar1.Visible Then
            If PanelWidth - MyPanel1.ClientSize.Width > 0 Then
                HScrollBar1.Maximum = PanelWidth - MyPanel1.ClientSize.Width - 1
            End If
            HScrollBar1.LargeChange = CInt(HScrollBar1.Maximum / 10)
            HScrollBar1.SmallChange = CInt(HScrollBar1.Maximum / 20)
            HScrollBar1.Maximum += HScrollBar1.LargeChange
        Else
            HScrollBar1.Value = 0
        End If
        If VScrollBar1.Visible Then
            If PanelHeight - MyPanel1.ClientSize.Height > 0 Then
                VScrollBar1.Maximum = PanelHeight - MyPanel1.ClientSize.Height - 1
            End If
            VScrollBar1.LargeChange = CInt(VScrollBar1.Maximum / 10)
            VScrollBar1.SmallChange = CInt(VScrollBar1.Maximum / 20)
            VScrollBar1.Maximum += VScrollBar1.LargeChange
        Else
            VScrollBar1.Value = 0
        End If
        ' Restores the positions from the rates stored by BeforeSizeChange, then ends the layout
        ' suspension begun in DisplayScrollbars.
        KeepScrollbarValue()

        MyPanel1.ResumeLayout()
        HScrollBar1.ResumeLayout()
        VScrollBar1.ResumeLayout()
    End Sub
#End Region
#Region " バー表示、非表示に関わらず、キープするレートを格納する "

    ''' <summary>
    ''' Stores each bar's position as Value / Maximum so that a zoom or resize keeps the same
    ''' relative view. A hidden bar is reset to its minimum with rate 0.
    ''' </summary>
    Friend Sub BeforeSizeChange()
        If HScrollBar1.Visible Then
            LastHbarRate = HScrollBar1.Value / HScrollBar1.Maximum
        Else
            LastHbarRate = 0
            HScrollBar1.Value = HScrollBar1.Minimum
        End If
        If VScrollBar1.Visible Then
            LastVBarRate = VScrollBar1.Value / VScrollBar1.Maximum
        Else
            LastVBarRate = 0
            VScrollBar1.Value = VScrollBar1.Minimum
        End If
    End Sub

    ''' <summary>
    ''' Reapplies the stored rates to the new Maximum, truncated: rate 0.5 with Maximum 232 gives
    ''' Value 116. Hidden bars are left untouched.
    ''' </summary>
    Friend Sub KeepScrollbarValue()
        Dim dblCalc As Double
        Dim nPanelWidth As Integer = 0
        Dim nPanelHeight As Integer = 0
        If HScrollBar1.Visible Then
            nPanelWidth = CType(Icons(strCurrentIcon), MyIcon).BIWidth * Zoom
            dblCalc = (HScrollBar1.Maximum * LastHbarRate)
            HScrollBar1.Value = Fix(dblCalc)
        End If
        If VScrollBar1.Visible Then
            nPanelHeight = (CType(Icons(strCurrentIcon), MyIcon).BIHeight * Zoom) / 2
            dblCalc = (VScrollBar1.Maximum * LastVBarRate)
            VScrollBar1.Value = Fix(dblCalc)
        End If

    End Sub
#End Region
#Region " スクロールバーの値が変化した時 "
    ''' <summary>
    ''' Acts only while boRefresh is set. The overlay is repainted first, which moves it to match
    ''' the new value. MyPanel1 is then invalidated and Update repaints it at once instead of
    ''' waiting for the next paint cycle.
    ''' </summary>
    Private Sub HScrollBar1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HScrollBar1.ValueChanged
        ' 表示の更新
        If boRefresh Then
            If boUsingFont Then
                MyPanel2.Visible = True
                MyPanel2.CallPaint()
            End If
            MyPanel1.Invalidate()
            MyPanel1.Update()
        End If
    End Sub

    Private Sub VScrollBar1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VScrollBar1.ValueChanged
        ' 表示の更新
        If boRefresh Then
            If boUsingFont Then
                MyPanel2.Visible = True
                MyPanel2.CallPaint()
            End If
            MyPanel1.Invalidate()
            MyPanel1.Update()
        End If
    End Sub
#End Region
End Class
