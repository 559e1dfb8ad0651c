' Keeps the working color of the active IconForm child of MainForm in step with a swatch, RGB,
' alpha and HSV track bars with numeric text boxes, a color dialog and, when the palette form is
' in palette mode, the selected palette entry. Every edit path turns its input into an ARGB color,
' passes the previous swatch color and the new one to ReplaceIconformColor, hands the new one to
' Color_Change, and then mirrors the value into the other color model through RGBtoHSV or
' HSVtoRGB. ChangeColorFlg is the shared guard: code that writes several controls first sets it
' False so the TextChanged handlers return at once, and a TextChanged handler also returns when
' its text already equals its track bar. Key filtering is split between KeyDown, which records its
' verdict in nonNumberEntered, and KeyPress, which drops the character. init must run before use,
' since it stores the palette form and creates the palette color holder that later calls
' dereference.
Option Explicit On
Public Class CurrentColorForm
    Private ParentControl As Control

    ''' <summary>
    ''' Palette form given to init; Color_Change, ChangeCurrentPalette and cmdSelectColor_Click read
    ''' its boPalette flag and its MyPalette1 array, so it must be set before any of them runs.
    ''' </summary>
    Public frmColorPaletteForm As ColorPaletteForm

    ''' <summary>
    ''' Preview window; SetPreviewImage does nothing while this is Nothing, so assigning it is
    ''' optional.
    ''' </summary>
    Friend frmPreviewForm As PreviewForm

    ''' <summary>
    ''' Created in init and kept invisible; only its BackColor is used, as a holder for the color of
    ''' the selected palette entry.
    ''' </summary>
    Public pbCurrentColorPalette As PictureBox       '作業中の色(モノクロ) 

    ''' <summary>
    ''' While False, every RGB and HSV TextChanged handler returns at once. Code that writes several
    ''' boxes and track bars sets it False first so those writes do not each re-run Color_Change
    ''' with half-updated values, then sets it True again. It starts False, so edits are ignored
    ''' until init has run.
    ''' </summary>
    Private ChangeColorFlg As Boolean
    Private currentcolor_ As System.Drawing.Color
    ''' <summary>
    ''' Verdict of the last KeyDown in any of the numeric boxes, shared by all of them; the matching
    ''' KeyPress handler discards the typed character when it is True.
    ''' </summary>
    Private nonNumberEntered As Boolean = False
    ''' <summary>
    ''' Shows or hides the alpha track bar, its text box and Label8 together. The getter reads the
    ''' track bar's Visible, which in Windows Forms is False while the form itself is hidden, so it
    ''' reports False before the form is shown whatever was set.
    ''' </summary>
    Friend Property SupportsAlpha As Boolean
        Get
            Return TrackBarRGB_A.Visible
        End Get
        Set(value As Boolean)
            TrackBarRGB_A.Visible = value
            TextBoxRGB_A.Visible = value
            Label8.Visible = value
        End Set
    End Property
    ''' <summary>
    ''' Setting it stores the color and paints the swatch in one step. Paths that assign
    ''' pbCurrentColor.BackColor directly change the swatch without changing this value.
    ''' </summary>
    Friend Property CurrentColor() As System.Drawing.Color
        Get
            Return currentcolor_
        End Get
        Set(ByVal value As System.Drawing.Color)
            currentcolor_ = value
            pbCurrentColor.BackColor = value
        End Set
    End Property

    ''' <summary>
    ''' Only stores the owner control; the palette form and the starting color arrive later through
    ''' init.
    ''' </summary>
    Public Sub New(Owner As Control)

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ParentControl = Owner
        ' InitializeComponent() 呼び出しの後で初期化を追加します。

    End Sub

    ''' <summary>
    ''' Must be called once after construction. It stores the palette form, creates the palette
    ''' color holder and starts at opaque black: the boxes are written while the flag is False so no
    ''' edit handler runs, and RGBtoHSV(255, 0, 0, 0) sets H, S and V to 0 and the alpha track bar
    ''' to 255 before the flag is turned on.
    ''' </summary>
    Public Sub init(ByRef frmCPForm As ColorPaletteForm)

        frmColorPaletteForm = frmCPForm



        pbCurrentColorPalette = New PictureBox
        pbCurrentColorPalette.Visible = False
        pbCurrentColor.BackColor = Color.FromArgb(255, 0, 0, 0)
        Me.CurrentColor = pbCurrentColor.BackColor
        ChangeColorFlg = False

        TextBoxRGB_R.Text = "0"
        TextBoxRGB_G.Text = "0"
        TextBoxRGB_B.Text = "0"
        TextBoxRGB_A.Text = "255"
        RGBtoHSV(255, 0, 0, 0)
        ChangeColorFlg = True

        pbCurrentColor.Init()
    End Sub

    ''' <summary>
    ''' Sets the working color from outside this form. It expects an IconForm to be the active MDI
    ''' child, since it writes that child's CurrentColor without checking. The RGB boxes and track
    ''' bars are filled with the flag off, so no TextChanged handler re-applies the color; the HSV
    ''' controls are not touched here and are refreshed through setCurrentColorHSV.
    ''' </summary>
    Public Sub ChangeCurrentColor(alpha As Byte, red As Byte, green As Byte, blue As Byte)
        pbCurrentColor.BackColor = Color.FromArgb(alpha, red, green, blue)
        Me.CurrentColor = pbCurrentColor.BackColor
        DirectCast(MainForm.ActiveMdiChild, IconForm).CurrentColor = pbCurrentColor.BackColor

        ' The whole swatch area is invalidated and Update paints it at once, before the boxes
        ' below change.
        Dim rect As Rectangle
        rect.X = 0
        rect.Y = 0
        rect.Width = Me.pbCurrentColor.Width
        rect.Height = Me.pbCurrentColor.Height
        Me.pbCurrentColor.Invalidate(rect)
        pbCurrentColor.Update()

        ' Flag off while the boxes and track bars are filled; each TextChanged handler sees False
        ' and returns.
        ChangeColorFlg = False
        Me.TextBoxRGB_R.Text = red
        Me.TextBoxRGB_G.Text = green
        Me.TextBoxRGB_B.Text = blue
        Me.TextBoxRGB_A.Text = alpha
        Me.TrackBarRGB_R.Value = CInt(red)
        Me.TrackBarRGB_G.Value = CInt(green)
        Me.TrackBarRGB_B.Value = CInt(blue)
        Me.TrackBarRGB_A.Value = CInt(alpha)
        ChangeColorFlg = True

    End Sub

    ''' <summary>
    ''' Makes palette entry colorno the working color. Nothing happens unless the palette form is in
    ''' palette mode; then the entry is selected in MyPalette1, and with an active child its
    ''' CurrentColorNo is set, the selection frame moves to the swatch, and the swatch and RGB
    ''' controls take the color held in pbCurrentColorPalette. Any exception is shown in a message
    ''' box instead of reaching the caller.
    ''' </summary>
    Public Sub ChangeCurrentPalette(colorno As Integer)
        Try
            Dim ctrlset As Boolean = False

            If frmColorPaletteForm.boPalette Then
                frmColorPaletteForm.MyPalette1.SelectPalette(colorno, True)
            End If

            ' An active child is also required because its CurrentColorNo is written; without one
            ' the palette selection changes but the working color does not.
            If frmColorPaletteForm.boPalette AndAlso MainForm.ActiveMdiChild IsNot Nothing Then
                Dim iconview As New IconForm

                iconview = MainForm.ActiveMdiChild
                iconview.CurrentColorNo = colorno
                iconview = Nothing

                ' Moves the frame to the swatch and clears ChkTransparent, so choosing a palette
                ' entry leaves the transparent choice.
                selectCurrentColor()
                pbCurrentColor.BackColor = Color.FromArgb(pbCurrentColorPalette.BackColor.A,
                                                pbCurrentColorPalette.BackColor.R,
                                                pbCurrentColorPalette.BackColor.G,
                                                pbCurrentColorPalette.BackColor.B)

                Dim rect As Rectangle
                rect.X = 0
                rect.Y = 0
                rect.Width = Me.pbCurrentColor.Width
                rect.Height = Me.pbCurrentColor.Height
                Me.pbCurrentColor.Invalidate(rect)
                pbCurrentColor.Update()

                ' RGB boxes and track bars are written with the flag off; once it is back on,
                ' RGBtoHSV rebuilds H, S and V from the boxes just written, so HSV matches what
                ' the RGB boxes show.
                ChangeColorFlg = False
                Me.TextBoxRGB_R.Text = pbCurrentColorPalette.BackColor.R
                Me.TextBoxRGB_G.Text = pbCurrentColorPalette.BackColor.G
                Me.TextBoxRGB_B.Text = pbCurrentColorPalette.BackColor.B
                Me.TextBoxRGB_A.Text = pbCurrentColorPalette.BackColor.A
                Me.TrackBarRGB_R.Value = CType(pbCurrentColorPalette.BackColor.R, Integer)
                Me.TrackBarRGB_G.Value = CType(pbCurrentColorPalette.BackColor.G, Integer)
                Me.TrackBarRGB_B.Value = CType(pbCurrentColorPalette.BackColor.B, Integer)
                Me.TrackBarRGB_A.Value = CType(pbCurrentColorPalette.BackColor.A, Integer)
                ChangeColorFlg = True
                RGBtoHSV(Int(TextBoxRGB_A.Text), Int(TextBoxRGB_R.Text), Int(TextBoxRGB_G.Text), Int(TextBoxRGB_B.Text))
            End If

        Catch ex As Exception
            MessageBox.Show("以下のエラーが発生しました。" & vbCrLf & ex.Message, "アプリケーションエラー",
                MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the color dialog with its custom color area expanded and, on OK with an active child,
    ''' applies the chosen color. In palette mode it writes the color into the selected palette
    ''' entry of the current icon and into the palette form's array; otherwise it becomes the
    ''' working color of this form and of the child. Both branches then repaint the child and
    ''' refresh the RGB and HSV controls. Cancelling, or having no active child, changes nothing.
    ''' </summary>
    Private Sub cmdSelectColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSelectColor.Click
        Dim paletteno As Byte
        ColorDialog1.FullOpen = True
        If ColorDialog1.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            ' Empty Then branch: with no active child the dialog result is ignored.
            If MainForm.ActiveMdiChild Is Nothing Then
            Else
                pbCurrentColor.BackColor = Color.FromArgb(ColorDialog1.Color.A, ColorDialog1.Color.R, ColorDialog1.Color.G, ColorDialog1.Color.B)

                Dim rect As Rectangle
                rect.X = 0
                rect.Y = 0
                rect.Width = Me.pbCurrentColor.Width
                rect.Height = Me.pbCurrentColor.Height
                Me.pbCurrentColor.Invalidate(rect)
                pbCurrentColor.Update()

                Dim iconview As New IconForm
                iconview = CType(MainForm.ActiveMdiChild, IconForm)
                ' Palette mode: the entry index comes from the palette control's current selection
                ' and also becomes the child's CurrentColorNo.
                If frmColorPaletteForm.boPalette Then
                    paletteno = CType(frmColorPaletteForm.MyPalette1.SelectPaletteNo, Byte)
                    iconview.CurrentColorNo = paletteno
                    'パレットの色設定 
                    pbCurrentColorPalette.BackColor = frmColorPaletteForm.MyPalette1.SelectPaletteColor

                    ' R, G and B go into the palette entry of the icon named by strCurrentIcon;
                    ' alpha goes to the reserved byte for 32-bit icons and to the alpha field for
                    ' other bit depths.
                    iconview.Icons(iconview.strCurrentIcon).setPaletteRed(paletteno, ColorDialog1.Color.R)
                    iconview.Icons(iconview.strCurrentIcon).setPaletteGreen(paletteno, ColorDialog1.Color.G)
                    iconview.Icons(iconview.strCurrentIcon).setPaletteBlue(paletteno, ColorDialog1.Color.B)

                    If iconview.Icons(iconview.strCurrentIcon).BIBitCnts = 32 Then                        'タスクバーからアイコン抽出の32bitはアルファ情報をリザーブしている
                        iconview.Icons(iconview.strCurrentIcon).setPaletteReserved(paletteno, ColorDialog1.Color.A)
                    Else
                        iconview.Icons(iconview.strCurrentIcon).setPaletteAlpha(paletteno, ColorDialog1.Color.A)
                    End If

                    ' Holder and palette array both take the swatch color, so the palette form
                    ' shows the same entry value as the icon.
                    pbCurrentColorPalette.BackColor = Color.FromArgb(pbCurrentColor.BackColor.A,
                                                    pbCurrentColor.BackColor.R,
                                                    pbCurrentColor.BackColor.G,
                                                    pbCurrentColor.BackColor.B)
                    ' stcPalette carries alpha in its reserved field; setSelectPaletteColor stores
                    ' the entry at the palette's selected index.
                    Dim ColPalArray As ColorPaletteArray
                    Dim ColPal As stcPalette
                    ColPalArray = Me.frmColorPaletteForm.MyPalette1
                    ColPal.reserved = pbCurrentColor.BackColor.A
                    ColPal.Red = pbCurrentColor.BackColor.R
                    ColPal.Green = pbCurrentColor.BackColor.G
                    ColPal.Blue = pbCurrentColor.BackColor.B
                    ColPalArray.setSelectPaletteColor(ColPalArray.SelectPaletteNo, ColPal)
                    ColPalArray = Nothing


                Else
                    ' Non-palette mode: the color is stored on this form and on the active child
                    ' only; no palette entry is written.
                    Me.CurrentColor = pbCurrentColor.BackColor
                    iconview.CurrentColor = ColorDialog1.Color
                End If
                ' Invalidate queues a repaint of the child so the new color or palette entry
                ' appears.
                iconview.Invalidate()

                iconview = Nothing

                ' Controls are refreshed after either branch, with the flag off so these writes do
                ' not re-apply the color.
                ChangeColorFlg = False
                Me.TextBoxRGB_R.Text = ColorDialog1.Color.R
                Me.TextBoxRGB_G.Text = ColorDialog1.Color.G
                Me.TextBoxRGB_B.Text = ColorDialog1.Color.B
                Me.TextBoxRGB_A.Text = ColorDialog1.Color.A
                Me.TrackBarRGB_R.Value = CInt(ColorDialog1.Color.R)
                Me.TrackBarRGB_G.Value = CInt(ColorDialog1.Color.G)
                Me.TrackBarRGB_B.Value = CInt(ColorDialog1.Color.B)
                Me.TrackBarRGB_A.Value = CInt(ColorDialog1.Color.A)
                ChangeColorFlg = True

                'RGBをHSVに変換する
                RGBtoHSV(Int(TextBoxRGB_A.Text), Int(TextBoxRGB_R.Text), Int(TextBoxRGB_G.Text), Int(TextBoxRGB_B.Text))
            End If

        End If
        ColorDialog1.Dispose()
    End Sub

    ''' <summary>
    ''' Key filter for the red box. Top-row digits 0-9, Delete, Backspace and the Left and Right
    ''' arrows pass; Shift passes only with Left or Right; Ctrl passes with C and X, and with V only
    ''' when IsNumeric accepts the clipboard text. Anything else marks nonNumberEntered and sets
    ''' Handled. The green, blue and alpha boxes and Common_KeyDown use the same rules.
    ''' </summary>
    Private Sub TextBoxRGB_R_KeyDown(sender As Object, e As KeyEventArgs) Handles TextBoxRGB_R.KeyDown
        ' Reset on every key so one rejected key does not block the next one.
        nonNumberEntered = False
        ' Shift is checked first: Shift+Left and Shift+Right, which extend a selection, pass,
        ' while Shift with a digit would type a symbol and is blocked.
        If e.Shift = True Then
            Select Case e.KeyCode
                Case Keys.Left, Keys.Right
                    ' Shiftキーが押されている
                    ' な、なにもしない 

                Case Else
                    nonNumberEntered = True
                    e.Handled = True
            End Select
        Else
            ' Keys.D0 to Keys.D9 are the top-row digits only; keypad digits such as NumPad5 have
            ' other key codes and fall through to the final Else, as do Home, End and letters.
            If Keys.D0 <= e.KeyCode AndAlso e.KeyCode <= Keys.D9 OrElse '数字
                    e.KeyCode = Keys.Delete OrElse e.KeyCode = Keys.Back OrElse
                    e.KeyCode = Keys.Right OrElse e.KeyCode = Keys.Left Then
                'なにもしない
            ElseIf e.Control = True Then
                Select Case e.KeyCode
                    Case Keys.C, Keys.X
                        'OK
                    Case Keys.V
                        ' The clipboard is checked when the keys are pressed: with "12" on it
                        ' Ctrl+V goes through, with "abc" it is blocked. IsNumeric also accepts
                        ' text such as "1.5" or "-3", which TextChanged then clamps and converts.
                        If IsNumeric(Clipboard.GetText()) = True Then
                            'OK
                        Else
                            nonNumberEntered = True
                            e.Handled = True
                        End If
                    Case Else
                        nonNumberEntered = True
                        e.Handled = True
                End Select
            Else
                nonNumberEntered = True
                e.Handled = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Setting Handled in KeyDown does not stop the character from reaching the box, so the
    ''' character itself is dropped here, using the verdict KeyDown left in nonNumberEntered.
    ''' </summary>
    Private Sub TextBoxRGB_R_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBoxRGB_R.KeyPress
        If nonNumberEntered = True Then
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Applies a typed red value. It returns early when the flag is off, when any RGB box is empty
    ''' so that clearing a box to retype does not apply a partial value, or when the text already
    ''' equals the track bar, which is the case when the write came from TrackBarRGB_R_Scroll or
    ''' HSVtoRGB, both of which set the track bar first.
    ''' </summary>
    Private Sub TextBoxRGB_R_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxRGB_R.TextChanged
        If ChangeColorFlg = False Then
            Exit Sub
        End If
        If TextBoxRGB_R.Text = "" Or TextBoxRGB_G.Text = "" Or TextBoxRGB_B.Text = "" Then
            Exit Sub
        End If
        If TextBoxRGB_R.Text = CStr(TrackBarRGB_R.Value) Then
            Exit Sub
        End If

        ' Clamps to 0..255: non-numeric or negative text becomes "0" and anything above 255
        ' becomes "255", e.g. "-3" gives "0" and "300" gives "255". Assigning the clamped text
        ' raises this handler again with the flag still on, and that nested run applies the value
        ' before this one continues.
        If TextBoxRGB_R.Text = "" OrElse Not IsNumeric(TextBoxRGB_R.Text) OrElse CDbl(TextBoxRGB_R.Text) < 0 Then
            TextBoxRGB_R.Text = "0"
        ElseIf CDbl(TextBoxRGB_R.Text) > 255 Then
            TextBoxRGB_R.Text = CStr(255)
        End If

        '作業中の色を拡大画面の色に変える
        ReplaceIconformColor(pbCurrentColor.BackColor, Color.FromArgb(Int(TextBoxRGB_A.Text), Int(TextBoxRGB_R.Text), Int(TextBoxRGB_G.Text), Int(TextBoxRGB_B.Text)))
        ' Runs after ReplaceIconformColor, which must still see the swatch holding the old color;
        ' Color_Change then moves the swatch to the new one. Int floors the box value, so a pasted
        ' 12.7 is applied as 12.
        Me.Color_Change(Color.FromArgb(Int(TextBoxRGB_A.Text), Int(TextBoxRGB_R.Text), Int(TextBoxRGB_G.Text), Int(TextBoxRGB_B.Text)))
        ' Track bar is moved after the color is applied; later writes to this box that match it
        ' return early.
        TrackBarRGB_R.Value = Int(TextBoxRGB_R.Text)

        ' Rebuilds H, S and V; RGBtoHSV writes each HSV track bar before its box, so the HSV
        ' TextChanged handlers find equal values and return.
        RGBtoHSV(Int(TextBoxRGB_A.Text), Int(TextBoxRGB_R.Text), Int(TextBoxRGB_G.Text), Int(TextBoxRGB_B.Text))

        'MultiIconViewFormを設定する 
        'MultiIconViewを設定する 
        SetMultiIconView()

        'IconPreviewFormを設定する
        SetPreviewImage()
    End Sub
    ''' <summary>
    ''' When the box is left empty, HSVtoRGB refills all three RGB boxes and track bars from the HSV
    ''' boxes and the result is applied. HSVtoRGB truncates, so a refilled channel can be one below
    ''' its earlier value, e.g. green 128 in (255, 128, 0) goes through H 30 and comes back as 127.
    ''' </summary>
    Private Sub TextBoxRGB_R_Leave(sender As Object, e As EventArgs) Handles TextBoxRGB_R.Leave
        If TextBoxRGB_R.Text = "" Then
            HSVtoRGB(TrackBarRGB_A.Value, CInt(TextBoxHSV_H.Text), CInt(TextBoxHSV_S.Text), CInt(TextBoxHSV_V.Text))

            '作業中の色を拡大画面の色に変える
            ReplaceIconformColor(pbCurrentColor.BackColor, Color.FromArgb(Int(TextBoxRGB_A.Text), Int(TextBoxRGB_R.Text), Int(TextBoxRGB_G.Text), Int(TextBoxRGB_B.Text)))
            Me.Color_Change(Color.FromArgb(Int(TextBoxRGB_A.Text), Int(TextBoxRGB_R.Text), Int(TextBoxRGB_G.Text), Int(TextBoxRGB_B.Text)))

        End If
    End Sub

    ''' <summary>
    ''' Green box key filter, with the same rules as the red one.
    ''' </summary>
    Private Sub TextBoxRGB_G_KeyDown(sender As Object, e As KeyEventArgs) Handles TextBoxRGB_G.KeyDown
        nonNumberEntered = False
        If e.Shift = True Then
            Select Case e.KeyCode
                Case Keys.Left, Keys.Right
                    ' Shiftキーが押されている
                    ' な、なにもしない 

                Case Else
                    nonNumberEntered = True
                    e.Handled = True
            End Select
        Else
            If Keys.D0 <= e.KeyCode AndAlso e.KeyCode <= Keys.D9 OrElse '数字
                    e.KeyCode = Keys.Delete OrElse e.KeyCode = Keys.Back OrElse
                    e.KeyCode = Keys.Right OrElse e.KeyCode = Keys.Left Then
                'なにもしない
            ElseIf e.Control = True Then
                Select Case e.KeyCode
                    Case Keys.C, Keys.X
                        'OK
                    Case Keys.V
                        If IsNumeric(Clipboard.GetText()) = True Then
                            'OK
                        Else
                            nonNumberEntered = True
                            e.Handled = True
                        End If
                    Case Else
                        nonNumberEntered = True
                        e.Handled = True
                End Select
            Else
                nonNumberEntered = True
                e.Handled = True
            End If
        End If
    End Sub
    Private Sub TextBoxRGB_G_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBoxRGB_G.KeyPress
        If nonNumberEntered = True Then
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Green counterpart of TextBoxRGB_R_TextChanged: same guards, same 0..255 clamp with its
    ''' re-entry, and the same order of replace, apply, track bar and HSV refresh.
    ''' </summary>
    Private Sub TextBoxRGB_G_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxRGB_G.TextChanged
        If ChangeColorFlg = False Then
            Exit Sub
        End If
        If TextBoxRGB_R.Text = "" Or TextBoxRGB_G.Text = "" Or TextBoxRGB_B.Text = "" Then
            Exit Sub
        End If
        If TextBoxRGB_G.Text = CStr(TrackBarRGB_G.Value) Then
            Exit Sub
        End If

        If TextBoxRGB_G.Text = "" OrElse Not IsNumeric(TextBoxRGB_G.Text) OrElse CDbl(TextBoxRGB_G.Text) < 0 Then
            TextBoxRGB_G.Text = "0"
        ElseIf CDbl(TextBoxRGB_G.Text) > 255 Then
            TextBoxRGB_G.Text = CStr(255)
        End If

        '作業中の色を拡大画面の色に変える
        ReplaceIconformColor(pbCurrentColor.BackColor, Color.FromArgb(Int(TextBoxRGB_A.Text), Int(TextBoxRGB_R.Text), Int(TextBoxRGB_G.Text), Int(TextBoxRGB_B.Text)))
        Me.Color_Change(Color.FromArgb(Int(TextBoxRGB_A.Text), Int(TextBoxRGB_R.Text), Int(TextBoxRGB_G.Text), Int(TextBoxRGB_B.Text)))
        TrackBarRGB_G.Value = Int(TextBoxRGB_G.Text)

        RGBtoHSV(Int(TextBoxRGB_A.Text), Int(TextBoxRGB_R.Text), Int(TextBoxRGB_G.Text), Int(TextBoxRGB_B.Text))

        'MultiIconViewFormを設定する 
        'MultiIconViewを設定する 
        SetMultiIconView()

        'IconPreviewFormを設定する
        SetPreviewImage()
    End Sub
    ''' <summary>
    ''' Green counterpart of TextBoxRGB_R_Leave: an empty box is refilled from HSV and the result
    ''' applied.
    ''' </summary>
    Private Sub TextBoxRGB_G_Leave(sender As Object, e As EventArgs) Handles TextBoxRGB_G.Leave
        If TextBoxRGB_G.Text = "" Then
            HSVtoRGB(TrackBarRGB_A.Value, CInt(TextBoxHSV_H.Text), CInt(TextBoxHSV_S.Text), CInt(TextBoxHSV_V.Text))

            '作業中の色を拡大画面の色に変える
            ReplaceIconformColor(pbCurrentColor.BackColor, Color.FromArgb(Int(TextBoxRGB_A.Text), Int(TextBoxRGB_R.Text), Int(TextBoxRGB_G.Text), Int(TextBoxRGB_B.Text)))
            Me.Color_Change(Color.FromArgb(Int(TextBoxRGB_A.Text), Int(TextBoxRGB_R.Text), Int(TextBoxRGB_G.Text), Int(TextBoxRGB_B.Text)))
        End If
    End Sub
    ''' <summary>
    ''' Blue box key filter, with the same rules as the red one.
    ''' </summary>
    Private Sub TextBoxRGB_B_KeyDown(sender As Object, e As KeyEventArgs) Handles TextBoxRGB_B.KeyDown
        nonNumberEntered = False
        If e.Shift = True Then
            Select Case e.KeyCode
                Case Keys.Left, Keys.Right
                    ' Shiftキーが押されている
                    ' な、なにもしない 

                Case Else
                    nonNumberEntered = True
                    e.Handled = True
            End Select
        Else
            If Keys.D0 <= e.KeyCode AndAlso e.KeyCode <= Keys.D9 OrElse '数字
                    e.KeyCode = Keys.Delete OrElse e.KeyCode = Keys.Back OrElse
                    e.KeyCode = Keys.Right OrElse e.KeyCode = Keys.Left Then
                'なにもしない
            ElseIf e.Control = True Then
                Select Case e.KeyCode
                    Case Keys.C, Keys.X
                        'OK
                    Case Keys.V
                        If IsNumeric(Clipboard.GetText()) = True Then
                            'OK
                        Else
                            nonNumberEntered = True
                            e.Handled = True
                        End If
                    Case Else
                        nonNumberEntered = True
                        e.Handled = True
                End Select
            Else
                nonNumberEntered = True
                e.Handled = True
            End If
        End If
    End Sub
    Private Sub TextBoxRGB_B_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBoxRGB_B.KeyPress
        If nonNumberEntered = True Then
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Blue counterpart of TextBoxRGB_R_TextChanged, with the same guards, clamp and order of
    ''' steps.
    ''' </summary>
    Private Sub TextBoxRGB_B_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxRGB_B.TextChanged
        If ChangeColorFlg = False Then
            Exit Sub
        End If
        If TextBoxRGB_R.Text = "" Or TextBoxRGB_G.Text = "" Or TextBoxRGB_B.Text = "" Then
            Exit Sub
        End If
        If TextBoxRGB_B.Text = CStr(TrackBarRGB_B.Value) Then
            Exit Sub
        End If

        If TextBoxRGB_B.Text = "" OrElse Not IsNumeric(TextBoxRGB_B.Text) OrElse CDbl(TextBoxRGB_B.Text) < 0 Then
            TextBoxRGB_B.Text = "0"
        ElseIf CDbl(TextBoxRGB_B.Text) > 255 Then
            TextBoxRGB_B.Text = CStr(255)
        End If

        '作業中の色を拡大画面の色に変える
        ReplaceIconformColor(pbCurrentColor.BackColor, Color.FromArgb(Int(TextBoxRGB_A.Text), Int(TextBoxRGB_R.Text), Int(TextBoxRGB_G.Text), Int(TextBoxRGB_B.Text)))
        Me.Color_Change(Color.FromArgb(Int(TextBoxRGB_A.Text), Int(TextBoxRGB_R.Text), Int(TextBoxRGB_G.Text), Int(TextBoxRGB_B.Text)))

        TrackBarRGB_B.Value = Int(TextBoxRGB_B.Text)

        RGBtoHSV(Int(TextBoxRGB_A.Text), Int(TextBoxRGB_R.Text), Int(TextBoxRGB_G.Text), Int(TextBoxRGB_B.Text))

        'MultiIconViewFormを設定する 
        'MultiIconViewを設定する 
        SetMultiIconView()

        'IconPreviewFormを設定する
        SetPreviewImage()
    End Sub
    ''' <summary>
    ''' Blue counterpart of TextBoxRGB_R_Leave.
    ''' </summary>
    Private Sub TextBoxRGB_B_Leave(sender As Object, e As EventArgs) Handles TextBoxRGB_B.Leave
        If TextBoxRGB_B.Text = "" Then
            HSVtoRGB(TrackBarRGB_A.Value, CInt(TextBoxHSV_H.Text), CInt(TextBoxHSV_S.Text), CInt(TextBoxHSV_V.Text))

            '作業中の色を拡大画面の色に変える
            ReplaceIconformColor(pbCurrentColor.BackColor, Color.FromArgb(Int(TextBoxRGB_A.Text), Int(TextBoxRGB_R.Text), Int(TextBoxRGB_G.Text), Int(TextBoxRGB_B.Text)))
            Me.Color_Change(Color.FromArgb(Int(TextBoxRGB_A.Text), Int(TextBoxRGB_R.Text), Int(TextBoxRGB_G.Text), Int(TextBoxRGB_B.Text)))

        End If
    End Sub

    ''' <summary>
    ''' The multi-icon view and preview are rebuilt only when the key or mouse is released on a
    ''' track bar, not on each Scroll step; every track bar has this KeyUp and MouseUp pair.
    ''' </summary>
    Private Sub TrackBarRGB_R_KeyUp(sender As Object, e As KeyEventArgs) Handles TrackBarRGB_R.KeyUp
        'MultiIconViewFormを設定する 
        'MultiIconViewを設定する 
        SetMultiIconView()

        'IconPreviewFormを設定する
        SetPreviewImage()
    End Sub
    Private Sub TrackBarRGB_R_MouseUp(sender As Object, e As MouseEventArgs) Handles TrackBarRGB_R.MouseUp
        'MultiIconViewFormを設定する 
        'MultiIconViewを設定する 
        SetMultiIconView()

        'IconPreviewFormを設定する
        SetPreviewImage()
    End Sub
    ''' <summary>
    ''' Applies the red track bar while it moves. oldColor is taken first because
    ''' ReplaceIconformColor needs the swatch color from before this step. Writing the box raises
    ''' TextBoxRGB_R_TextChanged, which returns because the text now equals the track bar, so the
    ''' color is applied once here from the track bar values.
    ''' </summary>
    Private Sub TrackBarRGB_R_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrackBarRGB_R.Scroll
        Dim oldColor As Color

        oldColor = pbCurrentColor.BackColor

        TextBoxRGB_R.Text = CStr(TrackBarRGB_R.Value)

        '作業中の色を拡大画面の色に変える
        ReplaceIconformColor(oldColor, Color.FromArgb(TrackBarRGB_A.Value, TrackBarRGB_R.Value, TrackBarRGB_G.Value, TrackBarRGB_B.Value))
        Me.Color_Change(Color.FromArgb(TrackBarRGB_A.Value, TrackBarRGB_R.Value, TrackBarRGB_G.Value, TrackBarRGB_B.Value))

        RGBtoHSV(TrackBarRGB_A.Value, TrackBarRGB_R.Value, TrackBarRGB_G.Value, TrackBarRGB_B.Value)
    End Sub
    Private Sub TrackBarRGB_G_KeyUp(sender As Object, e As KeyEventArgs) Handles TrackBarRGB_G.KeyUp
        'MultiIconViewFormを設定する 
        'MultiIconViewを設定する 
        SetMultiIconView()

        'IconPreviewFormを設定する
        SetPreviewImage()
    End Sub
    Private Sub TrackBarRGB_G_MouseUp(sender As Object, e As MouseEventArgs) Handles TrackBarRGB_G.MouseUp
        'MultiIconViewFormを設定する 
        'MultiIconViewを設定する 
        SetMultiIconView()

        'IconPreviewFormを設定する
        SetPreviewImage()
    End Sub
    ''' <summary>
    ''' Green counterpart of TrackBarRGB_R_Scroll, with the same order of steps.
    ''' </summary>
    Private Sub TrackBarRGB_G_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrackBarRGB_G.Scroll
        Dim oldColor As Color

        oldColor = pbCurrentColor.BackColor

        TextBoxRGB_G.Text = CStr(TrackBarRGB_G.Value)
        '作業中の色を拡大画面の色に変える
        ReplaceIconformColor(oldColor, Color.FromArgb(TrackBarRGB_A.Value, TrackBarRGB_R.Value, TrackBarRGB_G.Value, TrackBarRGB_B.Value))
        Me.Color_Change(Color.FromArgb(TrackBarRGB_A.Value, TrackBarRGB_R.Value, TrackBarRGB_G.Value, TrackBarRGB_B.Value))

        RGBtoHSV(TrackBarRGB_A.Value, TrackBarRGB_R.Value, TrackBarRGB_G.Value, TrackBarRGB_B.Value)
    End Sub
    Private Sub TrackBarRGB_B_KeyUp(sender As Object, e As KeyEventArgs) Handles TrackBarRGB_B.KeyUp
        'MultiIconViewFormを設定する 
        'MultiIconViewを設定する 
        SetMultiIconView()

        'IconPreviewFormを設定する
        SetPreviewImage()
    End Sub
    Private Sub TrackBarRGB_B_MouseUp(sender As Object, e As MouseEventArgs) Handles TrackBarRGB_B.MouseUp
        'MultiIconViewFormを設定する 
        'MultiIconViewを設定する 
        SetMultiIconView()

        'IconPreviewFormを設定する
        SetPreviewImage()
    End Sub
    ''' <summary>
    ''' Blue counterpart of TrackBarRGB_R_Scroll, with the same order of steps.
    ''' </summary>
    Private Sub TrackBarRGB_B_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrackBarRGB_B.Scroll
        Dim oldColor As Color

        oldColor = pbCurrentColor.BackColor
        TextBoxRGB_B.Text = CStr(TrackBarRGB_B.Value)

        '作業中の色を拡大画面の色に変える
        ReplaceIconformColor(oldColor, Color.FromArgb(TrackBarRGB_A.Value, TrackBarRGB_R.Value, TrackBarRGB_G.Value, TrackBarRGB_B.Value))
        Me.Color_Change(Color.FromArgb(TrackBarRGB_A.Value, TrackBarRGB_R.Value, TrackBarRGB_G.Value, TrackBarRGB_B.Value))

        RGBtoHSV(TrackBarRGB_A.Value, TrackBarRGB_R.Value, TrackBarRGB_G.Value, TrackBarRGB_B.Value)
    End Sub

    ''' <summary>
    ''' Applies rgbcolor as the working color of the active IconForm and returns at once when there
    ''' is none. If the child's MyPanel2 is showing, bmpFont is first recolored from the child's old
    ''' CurrentColor to the new one. For 24-bit and 32-bit icons the color is set on the swatch,
    ''' this form, the child and its current MyIcon, and the method ends. For other bit depths the
    ''' color is written into the selected palette entry of the icon and of the palette form, only
    ''' in palette mode.
    ''' </summary>
    Public Sub Color_Change(rgbcolor As System.Drawing.Color, Optional boChangeAll As Boolean = False, Optional boRefreshIcon As Boolean = True)
        Dim paletteno As Byte
        Try
            Dim iconview As IconForm, myico As MyIcon

            Dim rect As Rectangle       'カレントイメージ表示画像 
            If MainForm.ActiveMdiChild Is Nothing Then
                Exit Sub
            Else
            End If
            If MainForm.ActiveMdiChild IsNot Nothing Then
                iconview = New IconForm
                iconview = CType(MainForm.ActiveMdiChild, IconForm)
                ' BmpReplaceColor2 runs before the child's CurrentColor is overwritten, because
                ' that property is passed as the color to replace.
                If iconview.MyPanel2.Visible Then
                    iconview.BmpReplaceColor2(iconview.bmpFont, iconview.CurrentColor, rgbcolor)
                    iconview.CurrentColor = Color.FromArgb(rgbcolor.A, rgbcolor.R, rgbcolor.G, rgbcolor.B)
                    iconview.MyPanel2.Invalidate()
                    iconview.MyPanel2.Update()
                End If
            End If

            ' Bit depth of the current icon chooses the path: 24 and 32 take the direct-color
            ' branch below, other depths go through the palette.
            myico = CType(CType(MainForm.ActiveMdiChild, IconForm).Icons(CType(MainForm.ActiveMdiChild, IconForm).strCurrentIcon), MyIcon)

            If myico.BIBitCnts = 32 OrElse myico.BIBitCnts = 24 Then
                pbCurrentColor.BackColor = Color.FromArgb(rgbcolor.A, rgbcolor.R, rgbcolor.G, rgbcolor.B)

                rect.X = 0
                rect.Y = 0
                rect.Width = Me.pbCurrentColor.Width
                rect.Height = Me.pbCurrentColor.Height
                Me.pbCurrentColor.Invalidate(rect)
                pbCurrentColor.Update()

                Me.CurrentColor = Me.pbCurrentColor.BackColor

                If MainForm.ActiveMdiChild Is Nothing Then
                Else
                    iconview = New IconForm
                    iconview = CType(MainForm.ActiveMdiChild, IconForm)
                    iconview.CurrentColor = pbCurrentColor.BackColor
                    CType(iconview.Icons(iconview.strCurrentIcon), MyIcon).CurrentColor = iconview.CurrentColor
                End If
                ' The edit handlers in this class leave boChangeAll False because they have
                ' already written their own box or track bar; with True, every RGB and alpha
                ' control and the HSV controls are written with the flag off.
                If boChangeAll Then
                    ChangeColorFlg = False
                    Me.TrackBarRGB_A.Value = CInt(rgbcolor.A)
                    Me.TrackBarRGB_R.Value = CInt(rgbcolor.R)
                    Me.TrackBarRGB_G.Value = CInt(rgbcolor.G)
                    Me.TrackBarRGB_B.Value = CInt(rgbcolor.B)
                    Me.TextBoxRGB_A.Text = rgbcolor.A
                    Me.TextBoxRGB_R.Text = rgbcolor.R
                    Me.TextBoxRGB_G.Text = rgbcolor.G
                    Me.TextBoxRGB_B.Text = rgbcolor.B
                    'RGBをHSVに合わせる
                    RGBtoHSV(rgbcolor.A, rgbcolor.R, rgbcolor.G, rgbcolor.B)
                    ChangeColorFlg = True
                End If

                ' True-color icons stop here; the palette code below runs only for other bit
                ' depths.
                Exit Sub
            End If

            myico = Nothing

            Dim ctrlset As Boolean = False

            ' In palette mode the selected entry number and its color are read from the palette
            ' form. Outside palette mode the If below is also skipped, so an icon of another bit
            ' depth gets no change at all.
            If frmColorPaletteForm.boPalette Then
                paletteno = CType(frmColorPaletteForm.MyPalette1.SelectPaletteNo, Byte)
                pbCurrentColorPalette.BackColor = frmColorPaletteForm.MyPalette1.SelectPaletteColor
            End If

            If frmColorPaletteForm.boPalette AndAlso MainForm.ActiveMdiChild IsNot Nothing Then
                iconview = New IconForm
                iconview = CType(MainForm.ActiveMdiChild, IconForm)

                Dim srccolor As System.Drawing.Color = iconview.CurrentColor

                ' Entry number goes to both the child and its current icon so both refer to the
                ' same palette index.
                iconview.CurrentColorNo = paletteno
                CType(iconview.Icons(iconview.strCurrentIcon), MyIcon).CurrentColorNo = paletteno

                iconview.CurrentColor = Color.FromArgb(rgbcolor.A, rgbcolor.R, rgbcolor.G, rgbcolor.B)

                'パレットの色設定 
                With iconview.Icons(iconview.strCurrentIcon)
                    ' Entry paletteno of the current icon's palette takes the new R, G and B; the
                    ' alpha byte goes to the reserved or alpha field by bit depth just below.
                    .setPaletteRed(paletteno, rgbcolor.R)
                    .setPaletteGreen(paletteno, rgbcolor.G)
                    .setPaletteBlue(paletteno, rgbcolor.B)

                    If .BIBitCnts = 32 Then        'タスクバーからアイコン抽出の32bitはアルファ情報をリザーブしている
                        .setPaletteReserved(paletteno, rgbcolor.A)
                    Else
                        .setPaletteAlpha(paletteno, rgbcolor.A)
                    End If
                End With

                pbCurrentColorPalette.BackColor = iconview.CurrentColor

                ' Same control sync as in the true-color branch, done here before the swatch is
                ' updated.
                If boChangeAll Then
                    ChangeColorFlg = False
                    Me.TrackBarRGB_A.Value = CInt(rgbcolor.A)
                    Me.TrackBarRGB_R.Value = CInt(rgbcolor.R)
                    Me.TrackBarRGB_G.Value = CInt(rgbcolor.G)
                    Me.TrackBarRGB_B.Value = CInt(rgbcolor.B)

                    Me.TextBoxRGB_A.Text = rgbcolor.A
                    Me.TextBoxRGB_R.Text = rgbcolor.R
                    Me.TextBoxRGB_G.Text = rgbcolor.G
                    Me.TextBoxRGB_B.Text = rgbcolor.B
                    'RGBをHSVに合わせる
                    RGBtoHSV(rgbcolor.A, rgbcolor.R, rgbcolor.G, rgbcolor.B)
                    ChangeColorFlg = True
                End If

                pbCurrentColor.BackColor = Color.FromArgb(rgbcolor.A, rgbcolor.R, rgbcolor.G, rgbcolor.B)

                ' Palette form's array gets the same entry value, with alpha in the reserved
                ' field, at its own selected index.
                Dim ColPalArray As ColorPaletteArray
                Dim ColPal As stcPalette
                ColPalArray = Me.frmColorPaletteForm.MyPalette1
                ColPal.reserved = pbCurrentColor.BackColor.A
                ColPal.Red = pbCurrentColor.BackColor.R
                ColPal.Green = pbCurrentColor.BackColor.G
                ColPal.Blue = pbCurrentColor.BackColor.B
                'パレットの色設定 
                ColPalArray.setSelectPaletteColor(ColPalArray.SelectPaletteNo, ColPal)
                ColPalArray = Nothing

                rect.X = 0
                rect.Y = 0
                rect.Width = Me.pbCurrentColor.Width
                rect.Height = Me.pbCurrentColor.Height
                Me.pbCurrentColor.Invalidate(rect)
                pbCurrentColor.Update()

                ' With boRefreshIcon, MyPanel1 is repainted at once with MainForm.CmdPaintTool at
                ' 0, and the tool is then set to PaintTool whatever it was before.
                If boRefreshIcon Then
                    '更新
                    MainForm.CmdPaintTool = 0
                    iconview.MyPanel1.Invalidate()
                    iconview.MyPanel1.Update()
                    MainForm.CmdPaintTool = Module1.BaseEnum.PaintTool.PaintTool
                End If
                iconview = Nothing
            End If
        Catch ex As Exception
            ' Any failure in the steps above, such as a child that is not an IconForm making CType
            ' throw, ends here and is shown in a message box.
            MessageBox.Show("作業中の色変更処理で以下のエラーが発生しました。" & vbCrLf & ex.Message, "アプリケーションエラー",
            MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1,
            MessageBoxOptions.DefaultDesktopOnly, False)
        End Try
    End Sub

    ''' <summary>
    ''' Recolors pixels of the active child's image from clrOld to clrNew through ReplaceImageColor,
    ''' only when the child is Loaded, the current icon's bit depth is neither 24 nor 32, and
    ''' MyPanel2 is hidden. For true-color icons nothing is replaced, and the MyPanel2 case is
    ''' handled in Color_Change through BmpReplaceColor2. Callers pass the swatch color from before
    ''' Color_Change as clrOld.
    ''' </summary>
    Private Sub ReplaceIconformColor(clrOld As System.Drawing.Color, clrNew As System.Drawing.Color)
        If MainForm.ActiveMdiChild IsNot Nothing Then
            Dim iconview As New IconForm
            iconview = CType(MainForm.ActiveMdiChild, IconForm)
            Dim myico As New MyIcon
            With iconview
                myico = .Icons(.strCurrentIcon)
            End With
            If iconview.Loaded AndAlso myico.BIBitCnts <> 24 AndAlso myico.BIBitCnts <> 32 AndAlso
                iconview.MyPanel2.Visible = False Then
                '作業中の色を拡大画面の色に変える
                iconview.ReplaceImageColor(clrOld, clrNew)
            End If
            myico = Nothing
            iconview = Nothing
        End If
    End Sub

    ''' <summary>
    ''' HSV boxes share Common_KeyDown, which applies the same key rules as the RGB boxes' own
    ''' KeyDown handlers.
    ''' </summary>
    Private Sub TextBoxHSV_H_KeyDown(sender As Object, e As KeyEventArgs) Handles TextBoxHSV_H.KeyDown
        Common_KeyDown(e)
    End Sub
    Private Sub TextBoxHSV_H_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBoxHSV_H.KeyPress
        If nonNumberEntered = True Then
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' When H is left empty, RGBtoHSV refills all three HSV boxes from the RGB boxes and the
    ''' unchanged RGB color is applied again.
    ''' </summary>
    Private Sub TextBoxHSV_H_Leave(sender As Object, e As EventArgs) Handles TextBoxHSV_H.Leave
        If TextBoxHSV_H.Text = "" Then
            RGBtoHSV(CInt(TextBoxRGB_A.Text), CInt(TextBoxRGB_R.Text), CInt(TextBoxRGB_G.Text), CInt(TextBoxRGB_B.Text))

            '作業中の色を拡大画面の色に変える
            ReplaceIconformColor(pbCurrentColor.BackColor, Color.FromArgb(Int(TextBoxRGB_A.Text), Int(TextBoxRGB_R.Text), Int(TextBoxRGB_G.Text), Int(TextBoxRGB_B.Text)))
            Me.Color_Change(Color.FromArgb(Int(TextBoxRGB_A.Text), Int(TextBoxRGB_R.Text), Int(TextBoxRGB_G.Text), Int(TextBoxRGB_B.Text)))

        End If
    End Sub
    ''' <summary>
    ''' Applies a typed hue. The guards match the RGB handlers but test the HSV boxes and the hue
    ''' track bar: any empty HSV box, or text equal to the track bar, returns early.
    ''' </summary>
    Private Sub TextBoxHSV_H_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxHSV_H.TextChanged
        If ChangeColorFlg = False Then
            Exit Sub
        End If
        If TextBoxHSV_H.Text = "" Or TextBoxHSV_S.Text = "" Or TextBoxHSV_V.Text = "" Then
            Exit Sub
        End If
        If TextBoxHSV_H.Text = CStr(TrackBarHSV_H.Value) Then
            Exit Sub
        End If

        ' Hue is clamped to 0..359, matching the range RGBtoHSV produces, e.g. "400" gives "359";
        ' as with the RGB boxes, the reassignment re-enters this handler.
        If TextBoxHSV_H.Text = "" OrElse Not IsNumeric(TextBoxHSV_H.Text) OrElse CDbl(TextBoxHSV_H.Text) < 0 Then
            TextBoxHSV_H.Text = "0"
        ElseIf CDbl(TextBoxHSV_H.Text) > 359 Then
            TextBoxHSV_H.Text = CStr(359)
        End If
        ' With the flag off, the text is normalised through CInt and the track bar set, so these
        ' two writes do not re-enter the full update. CInt rounds, e.g. "12.6" becomes "13" and
        ' "045" becomes "45".
        ChangeColorFlg = False
        TextBoxHSV_H.Text = CStr(CInt(TextBoxHSV_H.Text))
        '作業中の色を拡大画面の色に変える
        TrackBarHSV_H.Value = CInt(TextBoxHSV_H.Text)
        ChangeColorFlg = True

        ' HSVtoRGB writes the RGB track bars and boxes from the HSV boxes, keeping the alpha track
        ' bar value; the RGB TextChanged handlers return because each box then equals its track
        ' bar. The color is then read back from the RGB boxes and applied.
        HSVtoRGB(TrackBarRGB_A.Value, CInt(TextBoxHSV_H.Text), CInt(TextBoxHSV_S.Text), CInt(TextBoxHSV_V.Text))

        '作業中の色を拡大画面の色に変える
        ReplaceIconformColor(pbCurrentColor.BackColor, Color.FromArgb(Int(TextBoxRGB_A.Text), Int(TextBoxRGB_R.Text), Int(TextBoxRGB_G.Text), Int(TextBoxRGB_B.Text)))
        Me.Color_Change(Color.FromArgb(Int(TextBoxRGB_A.Text), Int(TextBoxRGB_R.Text), Int(TextBoxRGB_G.Text), Int(TextBoxRGB_B.Text)))

        'MultiIconViewFormを設定する 
        'MultiIconViewを設定する 
        SetMultiIconView()

        'IconPreviewFormを設定する
        SetPreviewImage()
    End Sub

    Private Sub TextBoxHSV_S_KeyDown(sender As Object, e As KeyEventArgs) Handles TextBoxHSV_S.KeyDown
        Common_KeyDown(e)
    End Sub
    Private Sub TextBoxHSV_S_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBoxHSV_S.KeyPress
        If nonNumberEntered = True Then
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Saturation counterpart of TextBoxHSV_H_TextChanged, clamped to 0..255 instead of 0..359
    ''' because RGBtoHSV stores S scaled to 0..255. Alpha for HSVtoRGB is read here from the alpha
    ''' box rather than its track bar.
    ''' </summary>
    Private Sub TextBoxHSV_S_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxHSV_S.TextChanged
        If ChangeColorFlg = False Then
            Exit Sub
        End If
        If TextBoxHSV_H.Text = "" Or TextBoxHSV_S.Text = "" Or TextBoxHSV_V.Text = "" Then
            Exit Sub
        End If
        If TextBoxHSV_S.Text = CStr(TrackBarHSV_S.Value) Then
            Exit Sub
        End If

        If TextBoxHSV_S.Text = "" OrElse Not IsNumeric(TextBoxHSV_S.Text) OrElse CDbl(TextBoxHSV_S.Text) < 0 Then
            TextBoxHSV_S.Text = "0"
        ElseIf CDbl(TextBoxHSV_S.Text) > 255 Then
            TextBoxHSV_S.Text = CStr(255)
        End If
        ChangeColorFlg = False
        TextBoxHSV_S.Text = CStr(CInt(TextBoxHSV_S.Text))
        '作業中の色を拡大画面の色に変える
        TrackBarHSV_S.Value = CInt(TextBoxHSV_S.Text)
        ChangeColorFlg = True

        HSVtoRGB(CInt(TextBoxRGB_A.Text), CInt(TextBoxHSV_H.Text), CInt(TextBoxHSV_S.Text), CInt(TextBoxHSV_V.Text))

        '作業中の色を拡大画面の色に変える
        ReplaceIconformColor(pbCurrentColor.BackColor, Color.FromArgb(Int(TextBoxRGB_A.Text), Int(TextBoxRGB_R.Text), Int(TextBoxRGB_G.Text), Int(TextBoxRGB_B.Text)))
        Me.Color_Change(Color.FromArgb(Int(TextBoxRGB_A.Text), Int(TextBoxRGB_R.Text), Int(TextBoxRGB_G.Text), Int(TextBoxRGB_B.Text)))

        'MultiIconViewFormを設定する 
        'MultiIconViewを設定する 
        SetMultiIconView()

        'IconPreviewFormを設定する
        SetPreviewImage()
    End Sub
    ''' <summary>
    ''' When S is left empty, HSV is rebuilt from the RGB boxes and the same color applied again.
    ''' </summary>
    Private Sub TextBoxHSV_S_Leave(sender As Object, e As EventArgs) Handles TextBoxHSV_S.Leave
        If TextBoxHSV_S.Text = "" Then
            RGBtoHSV(CInt(TextBoxRGB_A.Text), CInt(TextBoxRGB_R.Text), CInt(TextBoxRGB_G.Text), CInt(TextBoxRGB_B.Text))

            '作業中の色を拡大画面の色に変える
            ReplaceIconformColor(pbCurrentColor.BackColor, Color.FromArgb(Int(TextBoxRGB_A.Text), Int(TextBoxRGB_R.Text), Int(TextBoxRGB_G.Text), Int(TextBoxRGB_B.Text)))
            Me.Color_Change(Color.FromArgb(Int(TextBoxRGB_A.Text), Int(TextBoxRGB_R.Text), Int(TextBoxRGB_G.Text), Int(TextBoxRGB_B.Text)))

        End If
    End Sub

    Private Sub TextBoxHSV_V_KeyDown(sender As Object, e As KeyEventArgs) Handles TextBoxHSV_V.KeyDown
        Common_KeyDown(e)
    End Sub
    Private Sub TextBoxHSV_V_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBoxHSV_V.KeyPress
        If nonNumberEntered = True Then
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Value counterpart of TextBoxHSV_H_TextChanged, clamped to 0..255, the range of the V that
    ''' RGBtoHSV takes straight from the largest of R, G and B.
    ''' </summary>
    Private Sub TextBoxHSV_V_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxHSV_V.TextChanged
        If ChangeColorFlg = False Then
            Exit Sub
        End If
        If TextBoxHSV_H.Text = "" Or TextBoxHSV_S.Text = "" Or TextBoxHSV_V.Text = "" Then
            Exit Sub
        End If
        If TextBoxHSV_V.Text = CStr(TrackBarHSV_V.Value) Then
            Exit Sub
        End If

        If TextBoxHSV_V.Text = "" OrElse Not IsNumeric(TextBoxHSV_V.Text) OrElse CDbl(TextBoxHSV_V.Text) < 0 Then
            TextBoxHSV_V.Text = "0"
        ElseIf CDbl(TextBoxHSV_V.Text) > 255 Then
            TextBoxHSV_V.Text = CStr(255)
        End If

        ChangeColorFlg = False
        TextBoxHSV_V.Text = CStr(CInt(TextBoxHSV_V.Text))
        '作業中の色を拡大画面の色に変える
        TrackBarHSV_V.Value = CInt(TextBoxHSV_V.Text)
        ChangeColorFlg = True

        HSVtoRGB(CInt(TextBoxRGB_A.Text), CInt(TextBoxHSV_H.Text), CInt(TextBoxHSV_S.Text), CInt(TextBoxHSV_V.Text))

        '作業中の色を拡大画面の色に変える
        ReplaceIconformColor(pbCurrentColor.BackColor, Color.FromArgb(Int(TextBoxRGB_A.Text), Int(TextBoxRGB_R.Text), Int(TextBoxRGB_G.Text), Int(TextBoxRGB_B.Text)))
        Me.Color_Change(Color.FromArgb(Int(TextBoxRGB_A.Text), Int(TextBoxRGB_R.Text), Int(TextBoxRGB_G.Text), Int(TextBoxRGB_B.Text)))

        'MultiIconViewFormを設定する 
        'MultiIconViewを設定する 
        SetMultiIconView()

        'IconPreviewFormを設定する
        SetPreviewImage()
    End Sub
    ''' <summary>
    ''' When V is left empty, HSV is rebuilt from the RGB boxes and the same color applied again.
    ''' </summary>
    Private Sub TextBoxHSV_V_Leave(sender As Object, e As EventArgs) Handles TextBoxHSV_V.Leave
        If TextBoxHSV_V.Text = "" Then
            RGBtoHSV(CInt(TextBoxRGB_A.Text), CInt(TextBoxRGB_R.Text), CInt(TextBoxRGB_G.Text), CInt(TextBoxRGB_B.Text))

            '作業中の色を拡大画面の色に変える
            ReplaceIconformColor(pbCurrentColor.BackColor, Color.FromArgb(Int(TextBoxRGB_A.Text), Int(TextBoxRGB_R.Text), Int(TextBoxRGB_G.Text), Int(TextBoxRGB_B.Text)))
            Me.Color_Change(Color.FromArgb(Int(TextBoxRGB_A.Text), Int(TextBoxRGB_R.Text), Int(TextBoxRGB_G.Text), Int(TextBoxRGB_B.Text)))

        End If
    End Sub

    Private Sub TrackBarHSV_H_KeyUp(sender As Object, e As KeyEventArgs) Handles TrackBarHSV_H.KeyUp
        'MultiIconViewFormを設定する 
        'MultiIconViewを設定する 
        SetMultiIconView()

        'IconPreviewFormを設定する
        SetPreviewImage()
    End Sub
    Private Sub TrackBarHSV_H_MouseUp(sender As Object, e As MouseEventArgs) Handles TrackBarHSV_H.MouseUp
        'MultiIconViewFormを設定する 
        'MultiIconViewを設定する 
        SetMultiIconView()

        'IconPreviewFormを設定する
        SetPreviewImage()
    End Sub
    ''' <summary>
    ''' Applies the hue track bar while it moves. oldColor is taken first; the box write returns
    ''' early in its TextChanged handler because it equals the track bar; HSVtoRGB converts the
    ''' three HSV track bars into the RGB controls; the color is then applied from the RGB track
    ''' bars.
    ''' </summary>
    Private Sub TrackBarHSV_H_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrackBarHSV_H.Scroll
        Dim oldColor As Color

        oldColor = pbCurrentColor.BackColor

        TextBoxHSV_H.Text = CStr(TrackBarHSV_H.Value)

        '作業中の色を拡大画面の色に変える
        HSVtoRGB(TrackBarRGB_A.Value, TrackBarHSV_H.Value, TrackBarHSV_S.Value, TrackBarHSV_V.Value)

        '作業中の色を拡大画面の色に変える
        ReplaceIconformColor(oldColor, Color.FromArgb(TrackBarRGB_A.Value, TrackBarRGB_R.Value, TrackBarRGB_G.Value, TrackBarRGB_B.Value))
        Me.Color_Change(Color.FromArgb(TrackBarRGB_A.Value, TrackBarRGB_R.Value, TrackBarRGB_G.Value, TrackBarRGB_B.Value))

    End Sub
    Private Sub TrackBarHSV_S_KeyUp(sender As Object, e As KeyEventArgs) Handles TrackBarHSV_S.KeyUp
        'MultiIconViewFormを設定する 
        'MultiIconViewを設定する 
        SetMultiIconView()

        'IconPreviewFormを設定する
        SetPreviewImage()
    End Sub
    Private Sub TrackBarHSV_S_MouseUp(sender As Object, e As MouseEventArgs) Handles TrackBarHSV_S.MouseUp
        'MultiIconViewFormを設定する 
        'MultiIconViewを設定する 
        SetMultiIconView()

        'IconPreviewFormを設定する
        SetPreviewImage()
    End Sub
    ''' <summary>
    ''' Saturation counterpart of TrackBarHSV_H_Scroll, with the same order of steps.
    ''' </summary>
    Private Sub TrackBarHSV_S_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrackBarHSV_S.Scroll
        Dim oldColor As Color

        oldColor = pbCurrentColor.BackColor

        TextBoxHSV_S.Text = CStr(TrackBarHSV_S.Value)

        '作業中の色を拡大画面の色に変える
        HSVtoRGB(TrackBarRGB_A.Value, TrackBarHSV_H.Value, TrackBarHSV_S.Value, TrackBarHSV_V.Value)

        '作業中の色を拡大画面の色に変える
        ReplaceIconformColor(oldColor, Color.FromArgb(TrackBarRGB_A.Value, TrackBarRGB_R.Value, TrackBarRGB_G.Value, TrackBarRGB_B.Value))
        Me.Color_Change(Color.FromArgb(TrackBarRGB_A.Value, TrackBarRGB_R.Value, TrackBarRGB_G.Value, TrackBarRGB_B.Value))

    End Sub
    Private Sub TrackBarHSV_V_KeyUp(sender As Object, e As KeyEventArgs) Handles TrackBarHSV_V.KeyUp
        'MultiIconViewFormを設定する 
        'MultiIconViewを設定する 
        SetMultiIconView()

        'IconPreviewFormを設定する
        SetPreviewImage()
    End Sub
    Private Sub TrackBarHSV_V_MouseUp(sender As Object, e As MouseEventArgs) Handles TrackBarHSV_V.MouseUp
        'MultiIconViewFormを設定する 
        'MultiIconViewを設定する 
        SetMultiIconView()

        'IconPreviewFormを設定する
        SetPreviewImage()
    End Sub
    ''' <summary>
    ''' Value counterpart of TrackBarHSV_H_Scroll, with the same order of steps.
    ''' </summary>
    Private Sub TrackBarHSV_V_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrackBarHSV_V.Scroll
        Dim oldColor As Color

        oldColor = pbCurrentColor.BackColor

        TextBoxHSV_V.Text = CStr(TrackBarHSV_V.Value)

        '作業中の色を拡大画面の色に変える
        HSVtoRGB(TrackBarRGB_A.Value, TrackBarHSV_H.Value, TrackBarHSV_S.Value, TrackBarHSV_V.Value)

        '作業中の色を拡大画面の色に変える
        ReplaceIconformColor(oldColor, Color.FromArgb(TrackBarRGB_A.Value, TrackBarRGB_R.Value, TrackBarRGB_G.Value, TrackBarRGB_B.Value))
        Me.Color_Change(Color.FromArgb(TrackBarRGB_A.Value, TrackBarRGB_R.Value, TrackBarRGB_G.Value, TrackBarRGB_B.Value))

    End Sub

    ''' <summary>
    ''' Shared key filter for the HSV boxes: any key other than top-row digits, Delete, Backspace,
    ''' Left, Right, Shift with Left or Right, Ctrl+C, Ctrl+X, or Ctrl+V with numeric clipboard text
    ''' sets nonNumberEntered and Handled.
    ''' </summary>
    Private Sub Common_KeyDown(ByRef e As KeyEventArgs)
        nonNumberEntered = False
        If e.Shift = True Then
            Select Case e.KeyCode
                Case Keys.Left, Keys.Right
                    ' Shiftキーが押されている
                    ' な、なにもしない 

                Case Else
                    nonNumberEntered = True
                    e.Handled = True
            End Select
        Else
            If Keys.D0 <= e.KeyCode AndAlso e.KeyCode <= Keys.D9 OrElse '数字
                    e.KeyCode = Keys.Delete OrElse e.KeyCode = Keys.Back OrElse
                    e.KeyCode = Keys.Right OrElse e.KeyCode = Keys.Left Then
                'なにもしない
            ElseIf e.Control = True Then
                Select Case e.KeyCode
                    Case Keys.C, Keys.X
                        'OK
                    Case Keys.V
                        If IsNumeric(Clipboard.GetText()) = True Then
                            'OK
                        Else
                            nonNumberEntered = True
                            e.Handled = True
                        End If
                    Case Else
                        nonNumberEntered = True
                        e.Handled = True
                End Select
            Else
                nonNumberEntered = True
                e.Handled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Converts R, G and B in 0..255 to H in 0..359, S scaled to 0..255 and V in 0..255, and sets
    ''' the alpha track bar to aval. Example: (255, 128, 0) gives max 255, min 0, c 255, s 1 and h =
    ''' (128 - 0) / 255 × 60 ≈ 30.1, so H 30, S 255, V 255.
    ''' </summary>
    Private Sub RGBtoHSV(aval As Integer, rval As Integer, gval As Integer, bval As Integer)
        Dim r As Double, g As Double, b As Double
        Dim h As Double, s As Double, v As Double
        Dim max As Double, min As Double, c As Integer

        r = rval
        g = gval
        b = bval
        h = 0
        s = 0
        v = 0

        ' v stays on the 0..255 scale instead of being divided by 255; HSVtoRGB divides it back.
        max = Int(GetMaxRGB(rval, gval, bval))
        v = max
        min = GetMinRGB(rval, gval, bval)

        ' Black (max 0) keeps h and s at 0 and avoids dividing by max.
        If (max = 0) Then
            s = 0
        Else
            ' c is the spread between the largest and smallest channel; it is 0 for any gray such
            ' as (90, 90, 90), which leaves hue and saturation at 0.
            c = v - min
            s = c / max

            If (c = 0) Then
                h = 0
                s = 0
            Else
                ' Tested in the order red, green, blue, so ties go to the earlier channel: for
                ' (200, 200, 100) red is taken as max and h = (200 - 100) / 100 = 1, i.e. 60
                ' degrees.
                If (r = max) Then
                    h = (g - b) / c
                Else
                    If (g = max) Then
                        h = 2 + (b - r) / c
                    Else
                        If (b = max) Then
                            h = 4 + (r - g) / c
                        Else
                            h = 0
                            s = 0
                        End If
                    End If
                End If

                ' Each unit is one 60-degree sector. A negative result comes from red being max
                ' with blue above green, e.g. (255, 0, 128) gives -0.502 × 60 ≈ -30.1, plus 360 ≈
                ' 329.9, shown as 329.
                h = h * 60
                If (h < 0) Then
                    h = h + 360
                End If
            End If
        End If

        ' Each track bar is written before its box, so the HSV TextChanged handlers find the text
        ' equal to the track bar and return without re-applying. Int truncates, so 30.1 becomes 30
        ' and an s of 0.5 becomes 127.
        Me.TrackBarHSV_H.Value = Int(h)
        Me.TextBoxHSV_H.Text = Int(h)
        Me.TrackBarHSV_S.Value = Int(s * 255)
        Me.TextBoxHSV_S.Text = Int(s * 255)
        Me.TrackBarHSV_V.Value = Int(v)
        Me.TextBoxHSV_V.Text = Int(v)
        Me.TrackBarRGB_A.Value = aval
    End Sub
    ''' <summary>
    ''' Largest channel, preferring red and then green on ties, e.g. (100, 200, 200) returns green's
    ''' 200; the result is always one of the inputs, so the equality tests in RGBtoHSV find its
    ''' channel.
    ''' </summary>
    Private Function GetMaxRGB(rval As Integer, gval As Integer, bval As Integer) As Integer
        If rval >= gval And rval >= bval Then
            Return rval
        ElseIf gval >= bval And gval >= rval Then
            Return gval
        Else
            Return bval
        End If
    End Function
    ''' <summary>
    ''' Smallest channel, preferring red and then green on ties; RGBtoHSV uses only the value.
    ''' </summary>
    Private Function GetMinRGB(rval As Integer, gval As Integer, bval As Integer) As Integer
        If rval <= gval And rval <= bval Then
            Return rval
        ElseIf gval <= bval And gval <= rval Then
            Return gval
        Else
            Return bval
        End If
    End Function

    ''' <summary>
    ''' Inverse of RGBtoHSV: H in degrees and S and V on 0..255 become R, G and B on 0..255. These
    ''' and aval are written to the RGB track bars first and then the boxes, so the RGB TextChanged
    ''' handlers find equal values and return.
    ''' </summary>
    Private Sub HSVtoRGB(aval As Integer, hval As Integer, sval As Integer, vval As Integer)
        Dim h As Double, s As Double, v As Double
        Dim r As Double, g As Double, b As Double
        Dim i As Integer
        Dim f As Double, p As Double, q As Double, t As Double

        h = CDbl(hval)
        s = sval / 255
        v = vval / 255
        r = 0
        g = 0
        b = 0

        ' Mod keeps the sign of h, so a negative hue is brought into 0..359 by adding 360, e.g.
        ' -30 becomes 330.
        h = h Mod 360
        If (h < 0) Then
            h = h + 360
        End If
        h = h / 60
        ' i is the 60-degree sector, 0 to 5, and f the position inside it; h is not negative here,
        ' so the floor is its integer part.
        i = Convert.ToInt32(Decimal.Floor(CDec(h)))
        f = h - i
        ' p, q and t are the low, falling and rising channel values for the sector. Example: H 30,
        ' S 255, V 255 gives h 0.5, i 0, f 0.5, p 0, q 0.5, t 0.5, so case 0 yields (1, 0.5, 0).
        p = v * (1 - s)
        q = v * (1 - s * f)
        t = v * (1 - s * (1 - f))

        Select Case (i)
            Case 0
                r = v
                g = t
                b = p
            Case 1
                r = q
                g = v
                b = p
            Case 2
                r = p
                g = v
                b = t
            Case 3
                r = p
                g = q
                b = v
            Case 4
                r = t
                g = p
                b = v
            Case 5
                r = v
                g = p
                b = q
        End Select

        ' Int truncates after scaling, so 0.5 × 255 = 127.5 is written as 127; a color taken to
        ' HSV and back can lose one step per channel.
        Me.TrackBarRGB_R.Value = Int(r * 255)
        Me.TrackBarRGB_G.Value = Int(g * 255)
        Me.TrackBarRGB_B.Value = Int(b * 255)
        Me.TrackBarRGB_A.Value = aval
        Me.TextBoxRGB_R.Text = Int(r * 255)
        Me.TextBoxRGB_G.Text = Int(g * 255)
        Me.TextBoxRGB_B.Text = Int(b * 255)
        Me.TextBoxRGB_A.Text = aval
    End Sub

    Private Sub pbCurrentColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbCurrentColor.Click
        ' The frame is centred on the box, 4 pixels around it at the designer's scale. The boxes'
        ' tops are read because font scaling moves them at run time.
        Me.pbSelected.Top = Me.pbCurrentColor.Top - (Me.pbSelected.Height - Me.pbCurrentColor.Height) \ 2
        ' Swatch choice is recorded as ChkTransparent unchecked; a visible MyPanel2 on the active
        ' child is repainted at once with Update.
        Me.ChkTransparent.Checked = False
        If MainForm.ActiveMdiChild IsNot Nothing Then
            Dim i As New IconForm
            i = CType(MainForm.ActiveMdiChild, IconForm)
            If i.MyPanel2.Visible Then
                i.MyPanel2.Invalidate()
                i.MyPanel2.Update()

            End If

        End If
    End Sub
    ''' <summary>
    ''' Selects the transparent choice: the frame is centred on pbTransparent with the same formula
    ''' as for the swatch, e.g. a 28-pixel frame around a 20-pixel box goes (28 - 20) \ 2 = 4 pixels
    ''' above it, and ChkTransparent is checked.
    ''' </summary>
    Private Sub pbTransparent_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbTransparent.Click
        Me.pbSelected.Top = Me.pbTransparent.Top - (Me.pbSelected.Height - Me.pbTransparent.Height) \ 2
        Me.ChkTransparent.Checked = True
        If MainForm.ActiveMdiChild IsNot Nothing Then
            Dim i As New IconForm
            i = CType(MainForm.ActiveMdiChild, IconForm)
            If i.MyPanel2.Visible Then
                i.MyPanel2.Invalidate()
                i.MyPanel2.Update()

            End If

        End If
    End Sub

    ''' <summary>
    ''' An emptied alpha box is refilled from the track bar on leaving; that write raises
    ''' TextBoxRGB_A_TextChanged, which applies the value again.
    ''' </summary>
    Private Sub TextBoxRGB_A_Leave(sender As Object, e As EventArgs) Handles TextBoxRGB_A.Leave
        If TextBoxRGB_A.Text = "" Then
            TextBoxRGB_A.Text = CStr(TrackBarRGB_A.Value)
        End If
    End Sub
    ''' <summary>
    ''' Unlike the R, G and B handlers, this one has no check against the track bar value and none
    ''' for empty RGB boxes. Any write to this box while the flag is True, including one from
    ''' TrackBarRGB_A_Scroll, runs the full update. An empty alpha box applies nothing; the Leave
    ''' handler refills it from the track bar.
    ''' </summary>
    Private Sub TextBoxRGB_A_TextChanged(sender As Object, e As EventArgs) Handles TextBoxRGB_A.TextChanged
        If ChangeColorFlg = False Then
            Exit Sub
        End If

        If TextBoxRGB_A.Text = "" Then
            Exit Sub
        ElseIf Not IsNumeric(TextBoxRGB_A.Text) OrElse CDbl(TextBoxRGB_A.Text) < 0 Then
            TextBoxRGB_A.Text = "0"
        ElseIf CDbl(TextBoxRGB_A.Text) > 255 Then
            TextBoxRGB_A.Text = CStr(255)
        End If
        TrackBarRGB_A.Value = CInt(TextBoxRGB_A.Text)

        '作業中の色を拡大画面の色に変える
        ReplaceIconformColor(pbCurrentColor.BackColor, Color.FromArgb(Int(TextBoxRGB_A.Text), Int(TextBoxRGB_R.Text), Int(TextBoxRGB_G.Text), Int(TextBoxRGB_B.Text)))
        Me.Color_Change(Color.FromArgb(Int(TextBoxRGB_A.Text), Int(TextBoxRGB_R.Text), Int(TextBoxRGB_G.Text), Int(TextBoxRGB_B.Text)))

        'MultiIconViewFormを設定する 
        'MultiIconViewを設定する 
        SetMultiIconView()

        'IconPreviewFormを設定する
        SetPreviewImage()

    End Sub
    ''' <summary>
    ''' Alpha box key filter, with the same rules as Common_KeyDown.
    ''' </summary>
    Private Sub TextBoxRGB_A_KeyDown(sender As Object, e As KeyEventArgs) Handles TextBoxRGB_A.KeyDown
        nonNumberEntered = False
        If e.Shift = True Then
            Select Case e.KeyCode
                Case Keys.Left, Keys.Right
                    ' Shiftキーが押されている
                    ' な、なにもしない 

                Case Else
                    nonNumberEntered = True
                    e.Handled = True
            End Select
        Else
            If Keys.D0 <= e.KeyCode AndAlso e.KeyCode <= Keys.D9 OrElse '数字
                    e.KeyCode = Keys.Delete OrElse e.KeyCode = Keys.Back OrElse
                    e.KeyCode = Keys.Right OrElse e.KeyCode = Keys.Left Then
                'なにもしない
            ElseIf e.Control = True Then
                Select Case e.KeyCode
                    Case Keys.C, Keys.X
                        'OK
                    Case Keys.V
                        If IsNumeric(Clipboard.GetText()) = True Then
                            'OK
                        Else
                            nonNumberEntered = True
                            e.Handled = True
                        End If
                    Case Else
                        nonNumberEntered = True
                        e.Handled = True
                End Select
            Else
                nonNumberEntered = True
                e.Handled = True
            End If
        End If
    End Sub
    Private Sub TextBoxRGB_A_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBoxRGB_A.KeyPress
        If nonNumberEntered = True Then
            e.Handled = True
        End If
    End Sub
    Private Sub TrackBarRGB_A_KeyUp(sender As Object, e As KeyEventArgs) Handles TrackBarRGB_A.KeyUp
        'MultiIconViewFormを設定する 
        'MultiIconViewを設定する 
        SetMultiIconView()
        'IconPreviewFormを設定する
        SetPreviewImage()
    End Sub
    Private Sub TrackBarRGB_A_MouseUp(sender As Object, e As MouseEventArgs) Handles TrackBarRGB_A.MouseUp
        'MultiIconViewFormを設定する 
        'MultiIconViewを設定する 
        SetMultiIconView()

        'IconPreviewFormを設定する
        SetPreviewImage()
    End Sub
    ''' <summary>
    ''' Alpha has no HSV counterpart, so no conversion follows; oldColor is taken before the box
    ''' write for ReplaceIconformColor.
    ''' </summary>
    Private Sub TrackBarRGB_A_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrackBarRGB_A.Scroll
        Dim oldColor As Color

        oldColor = pbCurrentColor.BackColor

        TextBoxRGB_A.Text = CStr(TrackBarRGB_A.Value)

        '作業中の色を拡大画面の色に変える
        ReplaceIconformColor(oldColor, Color.FromArgb(TrackBarRGB_A.Value, TrackBarRGB_R.Value, TrackBarRGB_G.Value, TrackBarRGB_B.Value))
        Me.Color_Change(Color.FromArgb(TrackBarRGB_A.Value, TrackBarRGB_R.Value, TrackBarRGB_G.Value, TrackBarRGB_B.Value))

    End Sub

    ''' <summary>
    ''' Moves the frame and checks ChkTransparent like pbTransparent_Click, without repainting the
    ''' child.
    ''' </summary>
    Public Sub selectTransparent()
        Me.pbSelected.Top = Me.pbTransparent.Top - (Me.pbSelected.Height - Me.pbTransparent.Height) \ 2
        Me.ChkTransparent.Checked = True
    End Sub
    ''' <summary>
    ''' Swatch counterpart of selectTransparent, called by ChangeCurrentPalette; the child is not
    ''' repainted.
    ''' </summary>
    Public Sub selectCurrentColor()
        Me.pbSelected.Top = Me.pbCurrentColor.Top - (Me.pbSelected.Height - Me.pbCurrentColor.Height) \ 2
        Me.ChkTransparent.Checked = False
    End Sub

    ''' <summary>
    ''' Refreshes H, S, V and the alpha track bar from an ARGB value without writing the RGB
    ''' controls, so it pairs with ChangeCurrentColor, which writes only those.
    ''' </summary>
    Public Sub setCurrentColorHSV(ByVal a As Byte, ByVal r As Byte, ByVal g As Byte, ByVal b As Byte)
        RGBtoHSV(a, r, g, b)
    End Sub

    ''' <summary>
    ''' Called after each completed edit, from TextChanged, KeyUp and MouseUp, so the active child's
    ''' multi-icon view shows the new color; with no child it does nothing.
    ''' </summary>
    Private Sub SetMultiIconView()
        If MainForm.ActiveMdiChild IsNot Nothing Then
            CType(MainForm.ActiveMdiChild, IconForm).SetMultiIconView()
        End If
    End Sub
    ''' <summary>
    ''' Sends the current icon's bmpBuffer to the preview form, only when the preview menu item is
    ''' checked, a child is active and frmPreviewForm has been assigned.
    ''' </summary>
    Private Sub SetPreviewImage()
        If MainForm.ToolStripMenuItem_Preview.Checked AndAlso
            MainForm.ActiveMdiChild IsNot Nothing AndAlso Me.frmPreviewForm IsNot Nothing Then
            Dim iconview = CType(MainForm.ActiveMdiChild, IconForm)
            Dim myico = CType(iconview.Icons(iconview.strCurrentIcon), MyIcon)
            frmPreviewForm.SetNewImage(myico.bmpBuffer)
            myico = Nothing
            iconview = Nothing
        End If
    End Sub


End Class
