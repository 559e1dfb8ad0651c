''' <summary>
''' Options dialog that loads its properties (default palette files for 2, 16 and 256 colours, the
''' colour-count limits, PNG icon saving and size, startup views and the image background colour)
''' into its controls on Load, and writes the control values back to My.Settings and to the same
''' properties when Apply (cmdChange) or OK is pressed. Load reads the properties, so they must be
''' set before the form is shown, and they hold the applied values after it closes. Every edit
''' handler enables cmdChange, and boLoaded stops the assignments made during Load from doing so in
''' the handlers that check it. The two count text boxes share one nonNumberEntered flag, which
''' KeyDown sets and the following KeyPress reads, and their TextChanged handlers clamp the text to
''' 1–254 and 1–14.
''' </summary>
Friend Class EnvironmentForm

    Public Declare Function WritePrivateProfileString Lib "KERNEL32.DLL" Alias "WritePrivateProfileString" (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer

    '内部変数
    Dim defpalette256_ As String       '256色数パレットファイル名
    Dim defpalette2_ As String         '２色数パレットファイル名
    Dim defpalette16_ As String        '１６色数パレットファイル名
    Dim bopngicon_ As Boolean          'Pngでアイコンを保存する場合、True
    Dim bopngsize256x256_ As Boolean   'Pngで保存するアイコンサイズ、True:256
    Dim bopngsizeall_ As Boolean       'Pngで保存するアイコンサイズ、True:すべて
    Dim bomultiiconview_ As Boolean    'マルチプルアイコンビューを起動時から表示する場合、True
    Dim bopreview_ As Boolean          'プレビューを起動時から表示する場合、True
    Dim wkcolorno256_ As Integer       '256色モードで元の色数から減色した場合の元の色数からの下限数
    Dim wkcolorno16_ As Integer        '16色モードで元の色数から減色した場合の元の色数からの下限数
    Dim imgbgcolor_ As Color           '画像保存時に背景色が透明の場合の画像の背景色

    ''' <summary>
    ''' Set by either text box's KeyDown when the key must be rejected and read by the KeyPress that
    ''' follows it; KeyDown resets it on every key, so it only ever describes the latest keystroke.
    ''' </summary>
    Private nonNumberEntered As Boolean = False
    ''' <summary>
    ''' False while Load copies stored values into the controls, so the handlers that test it don't
    ''' treat those assignments as user edits that need applying.
    ''' </summary>
    Private boLoaded As Boolean = False

    'プロパティ
    Friend Property DefPalette2() As String
        Get
            Return defpalette2_
        End Get
        Set(ByVal Value As String)
            defpalette2_ = Value
        End Set
    End Property
    Friend Property DefPalette16() As String
        Get
            Return defpalette16_
        End Get
        Set(ByVal Value As String)
            defpalette16_ = Value
        End Set
    End Property
    Friend Property DefPalette256() As String
        Get
            Return defpalette256_
        End Get
        Set(ByVal Value As String)
            defpalette256_ = Value
        End Set
    End Property
    Friend Property PNGIcon() As Boolean
        Get
            Return bopngicon_
        End Get
        Set(ByVal Value As Boolean)
            bopngicon_ = Value
        End Set
    End Property
    Friend Property PNGSize256() As Boolean
        Get
            Return bopngsize256x256_
        End Get
        Set(ByVal Value As Boolean)
            bopngsize256x256_ = Value
        End Set
    End Property
    Friend Property PNGSizeAll() As Boolean
        Get
            Return bopngsizeall_
        End Get
        Set(ByVal Value As Boolean)
            bopngsizeall_ = Value
        End Set
    End Property
    Friend Property MultiIconView() As Boolean
        Get
            Return bomultiiconview_
        End Get
        Set(ByVal Value As Boolean)
            bomultiiconview_ = Value
        End Set
    End Property
    Friend Property PreView() As Boolean
        Get
            Return bopreview_
        End Get
        Set(ByVal Value As Boolean)
            bopreview_ = Value
        End Set
    End Property
    Friend Property WKColorNo256() As Integer
        Get
            Return wkcolorno256_
        End Get
        Set(ByVal Value As Integer)
            wkcolorno256_ = Value
        End Set
    End Property
    Friend Property WKColorNo16() As Integer
        Get
            Return wkcolorno16_
        End Get
        Set(ByVal Value As Integer)
            wkcolorno16_ = Value
        End Set
    End Property
    Friend Property ImageBgColor() As System.Drawing.Color
        Get
            Return imgbgcolor_
        End Get
        Set(ByVal Value As System.Drawing.Color)
            imgbgcolor_ = Value
        End Set
    End Property

    'フォームロード時
    Private Sub EnvironmentForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Cleared first because the assignments below raise TextChanged and CheckedChanged on the
        ' controls.
        boLoaded = False
        DefaultPalette2.FileName = (DefPalette2)
        DefaultPalette16.FileName = (DefPalette16)
        DefaultPalette256.FileName = (DefPalette256)
        ' This assignment raises txtP256_TextChanged, which clamps the text. A stored 300 shows as
        ' "254" and a stored 0 as "1", while WKColorNo256 keeps 300 or 0 until Apply runs.
        txtP256.Text = CStr(WKColorNo256)
        txtP16.Text = CStr(WKColorNo16)
        ckbPng.Checked = (PNGIcon)
        ' The size radio buttons are usable only while PNG saving is on, which is the same rule
        ' ckbPng_CheckedChanged applies later.
        If (PNGIcon) Then
            rbSize256.Enabled = True
            rbSizeAll.Enabled = True
        Else
            rbSize256.Enabled = False
            rbSizeAll.Enabled = False
        End If
        ' PNGSizeAll is not read here: whenever PNGSize256 is False, the "all sizes" option is
        ' selected.
        If (PNGSize256) Then
            rbSize256.Checked = True
        Else
            rbSizeAll.Checked = True
        End If
        ' This must come after the ckbPng and radio button assignments above, because their
        ' CheckedChanged handlers enable cmdChange without checking boLoaded.
        cmdChange.Enabled = False
        ckbMultiIconView.Checked = (MultiIconView)
        cmdChange.Enabled = False
        ckbPreview.Checked = (PreView)
        PictureBox1.BackColor = ImageBgColor
        boLoaded = True
    End Sub

    '変更ボタン押下時
    Private Sub cmdChange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdChange.Click
            Dim EX As Exception
            Try
                ' A palette is written only when its picker was flagged as changed. Clearing the
                ' flag afterwards means a second Apply doesn't write it again.
                If (DefaultPalette2.Changed = True) Then
                My.Settings.DefPalette2 = DefaultPalette2.FileName
                DefPalette2 = My.Settings.DefPalette2
                DefaultPalette2.Changed = False
                End If
                If (DefaultPalette16.Changed = True) Then
                My.Settings.DefPalette16 = DefaultPalette16.FileName
                DefPalette16 = My.Settings.DefPalette16
                DefaultPalette16.Changed = False
                End If
                If (DefaultPalette256.Changed = True) Then
                My.Settings.DefPalette256 = DefaultPalette256.FileName
                DefPalette256 = My.Settings.DefPalette256
                DefaultPalette256.Changed = False
                End If
            ' TextChanged keeps the text in range, but a pasted decimal such as "2.5" can pass.
            ' CInt rounds it half to even, giving 2. Any conversion or settings error jumps to the
            ' Catch, which skips the steps below and Save, so the earlier assignments stay in
            ' memory without being saved.
            My.Settings.WKColorNo256 = CInt(Me.txtP256.Text)
            WKColorNo256 = My.Settings.WKColorNo256
            My.Settings.WKColorNo16 = CInt(Me.txtP16.Text)
            WKColorNo16 = My.Settings.WKColorNo16
            ' The setting receives the CheckState value (Checked or Unchecked), while the PNGIcon
            ' property gets the Boolean.
            My.Settings.PNGIcon = Me.ckbPng.CheckState
            PNGIcon = Me.ckbPng.Checked
                If (rbSize256.Checked = True) Then
                PNGSize256 = True
                PNGSizeAll = False
                ' PNGSaveOption stores Checked for "256 only" and Unchecked for "all sizes", and
                ' the two Boolean properties are always set opposite to each other.
                My.Settings.PNGSaveOption = CheckState.Checked
                Else
                PNGSizeAll = True
                PNGSize256 = False
                My.Settings.PNGSaveOption = CheckState.Unchecked
                End If
                If (ckbMultiIconView.Checked = True) Then
                MultiIconView = True
                My.Settings.MultiIconView = CheckState.Checked
                Else
                MultiIconView = False
                My.Settings.MultiIconView = CheckState.Unchecked
                End If
                If (ckbPreview.Checked = True) Then
                PreView = True
                My.Settings.PreView = CheckState.Checked
                Else
                PreView = False
                My.Settings.PreView = CheckState.Unchecked
                End If
            My.Settings.ImgBgColor = Me.PictureBox1.BackColor
            ' This writes the backing field directly, which has the same effect as the
            ' ImageBgColor setter because that setter only assigns.
            imgbgcolor_ = Me.PictureBox1.BackColor
            ' Disabled until the next edit. Save then persists every My.Settings value assigned
            ' above.
            cmdChange.Enabled = False
            My.Settings.Save()
        Catch EX
            MessageBox.Show("設定をiniファイルへ適用中に以下のエラーが発生しました。" & vbCrLf & EX.Message, "アプリケーションエラー", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
        End Try
    End Sub

    'キャンセルボタン押下時
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Closes without writing anything. Values already applied with cmdChange remain saved.
        Me.Close()
    End Sub

    'OKボタン押下時
    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        ' Applies the current control values even if nothing was edited. If applying fails, the
        ' error box appears and the form still closes.
        Call cmdChange_Click(sender, e)
        Me.Close()
    End Sub

    'デフォルトパレット２色数用ファイル選択時
    Private Sub DefaultPalette2_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DefaultPalette2.Button_Click
        ' Changed is raised only when the chosen file differs from the one loaded, but Apply is
        ' enabled either way. A flag set by an earlier different choice stays set even if the
        ' original file is picked again.
        If (DefPalette2 <> DefaultPalette2.FileName) Then
            DefaultPalette2.Changed = True
        End If
        cmdChange.Enabled = True
    End Sub

    'デフォルトパレット１６色数用ファイル選択時
    Private Sub DefaultPalette16_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DefaultPalette16.Button_Click
        If (DefPalette16 <> DefaultPalette16.FileName) Then
            DefaultPalette16.Changed = True
        End If
        cmdChange.Enabled = True
    End Sub

    'デフォルトパレット256色数用ファイル選択時
    Private Sub DefaultPalette256_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DefaultPalette256.Button_Click
        If (DefPalette256 <> DefaultPalette256.FileName) Then
            DefaultPalette256.Changed = True
        End If
        cmdChange.Enabled = True
    End Sub

    'Pngで保存するアイコンのサイズオプション変更時
    Private Sub ckbPng_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckbPng.CheckedChanged
        ' Has no boLoaded check, which is why Load disables cmdChange again after setting ckbPng.
        If (ckbPng.Checked = True) Then
            rbSize256.Enabled = True
            rbSizeAll.Enabled = True
        Else
            rbSize256.Enabled = False
            rbSizeAll.Enabled = False
        End If
        cmdChange.Enabled = True
    End Sub

    'Pngで保存するアイコンサイズ、256選択変更時
    Private Sub rbSize256_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbSize256.CheckedChanged
        ' Switching between the two radio buttons raises CheckedChanged on both of them, and
        ' either call just enables Apply.
        cmdChange.Enabled = True
    End Sub

    'Pngで保存するアイコンサイズ、すべて選択時
    Private Sub rbSizeAll_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbSizeAll.CheckedChanged
        cmdChange.Enabled = True
    End Sub

    'マルチプルアイコンビュー起動時から表示時
    Private Sub ckbMultiIconView_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckbMultiIconView.CheckedChanged
        ' Skipped during Load so that restoring the stored state doesn't count as an edit.
        If (boLoaded = True) Then
            cmdChange.Enabled = (True)
        End If
    End Sub

    'プレビュー起動時から表示時
    Private Sub ckbPreview_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckbPreview.CheckedChanged
        If (boLoaded = True) Then
            cmdChange.Enabled = (True)
        End If
    End Sub

    'X軸256変化時にすべてを選択状態にする
    Private Sub txtP256_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtP256.GotFocus
        ' Selecting everything on focus means a typed digit replaces the whole value instead of
        ' being inserted into it.
        Me.txtP256.SelectAll()
    End Sub

    'X軸256キー押下時
    Private Sub txtP256_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtP256.KeyDown

        ' The flag is reset on every key so that a rejection from an earlier keystroke can't block
        ' this one.
        nonNumberEntered = False

        If (e.Shift = False) Then
            Select Case e.KeyCode
                ' Only the top-row digit keys are listed, so numeric keypad digits, the minus sign
                ' and the decimal point are all rejected here.
                Case Keys.D0 To Keys.D9, Keys.Delete, Keys.Back, Keys.Right, Keys.Left
                    ' Allow this keystroke to be handled.
                Case Else
                    '	Allow Control Key Combinations; Filters cntrl-C,X,V if
                    '		 entered
                    If (e.Control) Then
                        ' Ctrl+C and Ctrl+X pass. Ctrl+V passes only if the clipboard text is
                        ' numeric. Every other Ctrl combination is blocked.
                        Select Case e.KeyCode
                            Case Keys.C, Keys.X
                                'pass through
                            Case Keys.V
                                'check if number on clipboard
                                If IsNumeric(Clipboard.GetText()) Then
                                    'Pass through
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
            End Select
            ' Else shift key down.
        Else
            ' Disable (e.shift = True) and:
            ' 	a. Enter a letter or symbol
            ' 	b. Shift-LeftMouseDown highlights to beginning or end
            ' 	c. (shift down) Arrow left or right jumps to beginning' /end
            '
            '  First let the user highlight to either end of box.
            Select Case e.KeyCode
                ' With Shift held, only Left and Right pass, so the selection can be extended.
                ' Shifted digits and symbols are rejected.
                Case Keys.Right, Keys.Left
                    'nothing

                Case Else
                    nonNumberEntered = True
                    e.Handled = True
            End Select
        End If

    End Sub

    'X軸256キー押上げ時
    Private Sub txtP256_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtP256.KeyPress

        '	Once a flagrant violation is found, don't bother checking
        '	more that that keystroke.  However, need to accept
        '	flagrant letters since KeyDown touches up upon LEFT and
        '	RIGHT arrows with shift.

        If (nonNumberEntered) Then
            ' Setting Handled in KeyDown doesn't stop the character from reaching KeyPress, so the
            ' rejected character is cancelled here using the flag KeyDown set.
            e.Handled = True
        End If

    End Sub

    'X軸256変化時
    Private Sub txtP256_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtP256.TextChanged
        ' An emptied box becomes "1". Because assigning Text raises TextChanged again, the second
        ' pass sees "1" and goes no further.
        If (txtP256.Text = "") Then
            txtP256.Text = "1"
        Else
            ' Setting Text here raises TextChanged again. The second pass finds the value already
            ' in range and stops. A pasted text that is not a number becomes 1 as well.
            If (Not IsNumeric(txtP256.Text) OrElse CDbl(txtP256.Text) <= 1) Then
                ' Catches non-numeric pasted text and anything at or below 1. For example, "0"
                ' becomes "1".
                txtP256.Text = "1"
            ElseIf (CDbl(txtP256.Text) >= 254) Then
                ' Upper bound of the 256-colour limit. For example, "300" becomes "254". A value
                ' between the bounds such as "12.5" is left as it is.
                txtP256.Text = CStr(254)
            End If
        End If
        ' Load sets this text before boLoaded becomes True, so only edits made after loading
        ' enable Apply.
        If (boLoaded = True) Then
            cmdChange.Enabled = (True)
        End If
    End Sub

    'X軸16変化時にすべてを選択状態にする
    Private Sub txtP16_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtP16.GotFocus
        Me.txtP16.SelectAll()
    End Sub

    'X軸16キー押下時
    Private Sub txtP16_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtP16.KeyDown

        ' Same filter as txtP256_KeyDown, using the same shared flag, and it is reset here for
        ' each key in this box.
        nonNumberEntered = False

        If (e.Shift = False) Then
            Select Case e.KeyCode
                Case Keys.D0 To Keys.D9, Keys.Delete, Keys.Back, Keys.Right, Keys.Left
                    ' Allow this keystroke to be handled.
                Case Else
                    '	Allow Control Key Combinations; Filters cntrl-C,X,V if
                    '		 entered
                    If (e.Control) Then
                        Select Case e.KeyCode
                            Case Keys.C, Keys.X
                                'pass through
                            Case Keys.V
                                'check if number on clipboard
                                If IsNumeric(Clipboard.GetText()) Then
                                    'Pass through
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
            End Select
            ' Else shift key down.
        Else
            ' Disable (e.shift = True) and:
            ' 	a. Enter a letter or symbol
            ' 	b. Shift-LeftMouseDown highlights to beginning or end
            ' 	c. (shift down) Arrow left or right jumps to beginning' /end
            '
            '  First let the user highlight to either end of box.
            Select Case e.KeyCode
                Case Keys.Right, Keys.Left
                    'nothing

                Case Else
                    nonNumberEntered = True
                    e.Handled = True
            End Select
        End If

    End Sub

    'X軸16キー押上げ時
    Private Sub txtP16_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtP16.KeyPress

        '	Once a flagrant violation is found, don't bother checking
        '	more that that keystroke.  However, need to accept
        '	flagrant letters since KeyDown touches up upon LEFT and
        '	RIGHT arrows with shift.

        If (nonNumberEntered) Then
            ' Cancels the character that txtP16_KeyDown rejected, for the same reason as in
            ' txtP256_KeyPress.
            e.Handled = True
        End If

    End Sub

    'X軸16変化時
    Private Sub txtP16_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtP16.TextChanged
        ' Same clamping as txtP256 but with an upper bound of 14. For example, "20" becomes "14",
        ' and "" or "0" becomes "1".
        If (txtP16.Text = "") Then
            txtP16.Text = "1"
        Else
            If (Not IsNumeric(txtP16.Text) OrElse CDbl(txtP16.Text) <= 1) Then
                txtP16.Text = "1"
            ElseIf (CDbl(txtP16.Text) >= 14) Then
                txtP16.Text = CStr(14)
            End If
        End If
        If (boLoaded = True) Then
            cmdChange.Enabled = (True)
        End If
    End Sub

    '色選択ボタン
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' The dialog opens on the current swatch colour, and FullOpen also shows its custom-colour
        ' section.
        ColorDialog1.Color = Me.PictureBox1.BackColor
        Me.ColorDialog1.FullOpen = True
        If (Me.ColorDialog1.ShowDialog() = DialogResult.OK) Then
            ' Only R, G and B are copied, so the result is always fully opaque. A stored colour
            ' with alpha 0 becomes opaque once a colour is chosen here.
            Me.PictureBox1.BackColor = System.Drawing.Color.FromArgb( _
            Me.ColorDialog1.Color.R, _
            Me.ColorDialog1.Color.G, _
            Me.ColorDialog1.Color.B)
            cmdChange.Enabled = True
        End If
    End Sub


End Class
