' フォント選択UI
'
''' <summary>
''' Dialog for choosing caption text, font family, size and styles. Results are read through
''' propText, propFont and propFontStyle after it closes.
''' </summary>
Public Class FontDialog

    '
    ' プロパティ
    '
    ' テキスト
    Private text_ As String
    ''' <summary>
    ''' Kept in step with the text box on every edit, including when it is emptied, so after OK it
    ''' holds the caption that passed the empty check.
    ''' </summary>
    Friend Property propText() As String
        Set(ByVal value As String)
            text_ = value
        End Set
        Get
            Return Me.text_
        End Get
    End Property
    ' フォント
    Private font_ As Font
    ''' <summary>
    ''' Replaced, and the old Font disposed, on every preview change after loading, so a Font read
    ''' from here earlier must not be used after a later change.
    ''' </summary>
    Friend Property propFont() As Font
        Set(ByVal value As Font)
            font_ = value
        End Set
        Get
            Return Me.font_
        End Get
    End Property
    ' フォントスタイル
    Private fntStyle_ As FontStyle
    ''' <summary>
    ''' Holds the styles combined in ElementChange; only boxes that are both ticked and enabled
    ''' contribute.
    ''' </summary>
    Friend Property propFontStyle() As FontStyle
        Set(ByVal value As FontStyle)
            fntStyle_ = value
        End Set
        Get
            Return Me.fntStyle_
        End Get
    End Property

    '
    ' コンストラクタ
    '
    Public Sub New()
        ' この呼び出しはデザイナーで必要です。
        InitializeComponent()
        ' フォント入力は読み取り専用にする
        cmbFontName.DropDownStyle = ComboBoxStyle.DropDownList
        ' ユーザーコードエリア
        cmbFontName.DrawMode = DrawMode.OwnerDrawFixed
        ' Each owner-drawn row is 20 pixels high, which is the height ComboBox1_DrawItem centres
        ' its two strings in.
        cmbFontName.ItemHeight = 20
        AddHandler cmbFontName.DrawItem, AddressOf ComboBox1_DrawItem
        '表示できる全フォントについて、
        Dim installedFonts As New System.Drawing.Text.InstalledFontCollection
        ' Only families with a Regular style are listed, because the font made on opening and a preview
        ' with no box ticked both ask for Regular.
        For Each family As FontFamily In installedFonts.Families
            '標準スタイルがあれば、
            If family.IsStyleAvailable(FontStyle.Regular) Then
                'コンボボックスに登録する
                Me.cmbFontName.Items.Add(family.Name)
            End If
        Next
        ' Prefers this face when installed; otherwise the first listed family is selected.
        If cmbFontName.Items.Contains("ＭＳ ゴシック") Then
            cmbFontName.SelectedIndex = cmbFontName.FindStringExact("ＭＳ ゴシック")
        Else
            cmbFontName.SelectedIndex = 0
        End If
        cmbFontSize.SelectedIndex = 5
        ' Nothing converts to zero, which is FontStyle.Regular.
        fntStyle_ = Nothing
        ' This initial font uses size 5 and Regular, whatever the size list shows; ElementChange
        ' ignores changes until loading ends, so it stays until the user first changes something.
        font_ = New Font(CStr(cmbFontName.Items(cmbFontName.SelectedIndex)), 5, fntStyle_)
    End Sub
    ' フォント色の初期化
    Public Sub Init(ByVal clrColor As System.Drawing.Color)
        ' Only the preview's text colour is set here; call it before showing the dialog.
        lblSample.ForeColor = clrColor
    End Sub
    ' OK
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' テキストの内容チェック
        If txtFontText.Text = "" Then
            ' The dialog stays open so the user can type a caption.
            MsgBox("テキストを入力してください。", vbExclamation, "フォントの選択")
            Exit Sub
        End If
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub
    ' キャンセル
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub
    ' 画面を開いた時イベント
    Private boLoaded As Boolean = False
    ''' <summary>
    ''' ElementChange checks boLoaded, so selection changes raised while the constructor picks the
    ''' initial entries do not rebuild the font.
    ''' </summary>
    Private Sub FontDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' 項目自動反映を止める
        boLoaded = False
        ' フォーカスの指定
        txtFontText.Focus()
        ' 項目自動反映を動くようにする
        boLoaded = True
    End Sub

    ' コンボボックスの描画
    Private Sub ComboBox1_DrawItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawItemEventArgs)
        e.DrawBackground()
        cmbFontName.MaxDropDownItems = 8
        ' 描画されるアイテムを含むコンボボックス
        Dim combo As ComboBox = CType(sender, ComboBox)
        ' 新しいフォントの生成
        Dim nameFont As System.Drawing.Font
        Dim sampleFont As System.Drawing.Font
        '選択中のアイテムの文字列を取得する
        Dim itemText As String
        ' Index is -1 when the closed box's own area is drawn with no item, so the box text is
        ' used instead.
        If e.Index > -1 Then
            itemText = combo.Items(e.Index).ToString
        Else
            itemText = combo.Text
        End If
        ' 新しいフォント
        nameFont = New Font("ＭＳ Ｐゴシック", combo.Font.Size)
        sampleFont = New Font(itemText, combo.Font.Size)
        ' 新しいブラシを作成
        Dim myBrush As Object = New System.Drawing.SolidBrush(Color.Black)
        'ＭＳ Ｐゴシック表示の幅を覚えておく
        Dim nameWidth As Single = e.Graphics.MeasureString(itemText, nameFont).Width
        ' テキストを描画するY位置を計算
        Dim nameOffsetY As Single = (e.Bounds.Height - e.Graphics.MeasureString(itemText, nameFont).Height) / 2
        ' Each string is centred separately; for example a 20-pixel row and a 14-pixel-high string
        ' give an offset of 3.
        Dim sampleOffsetY As Single = (e.Bounds.Height - e.Graphics.MeasureString("(Aaあぁアァ亜宇)", sampleFont).Height) / 2
        ' テキストを描画
        e.Graphics.DrawString(itemText, nameFont, myBrush, e.Bounds.X, e.Bounds.Y + nameOffsetY)
        ' The sample starts right after the measured name width, so name and sample never overlap.
        e.Graphics.DrawString("(Aaあぁアァ亜宇)", sampleFont, myBrush, e.Bounds.X + nameWidth, e.Bounds.Y + sampleOffsetY)
        ' リソースを削放
        nameFont.Dispose()
        sampleFont.Dispose()
        ' The brush is declared as Object, so this Dispose call is late-bound.
        myBrush.Dispose()
        ' フォーカスの枠を描画する
        e.DrawFocusRectangle()
    End Sub
    ' フォント選択可能なスタイルチェンジ
    Private Sub FontNameChange()
        Dim family As New System.Drawing.FontFamily(cmbFontName.Text)
        ' Each check box is enabled only if the chosen family supports that style; ElementChange
        ' then skips disabled boxes even if they stay ticked.
        If family.IsStyleAvailable(FontStyle.Bold) Then
            chkBold.Enabled = True
        Else
            chkBold.Enabled = False
        End If
        If family.IsStyleAvailable(FontStyle.Italic) Then
            chkItalic.Enabled = True
        Else
            chkItalic.Enabled = False
        End If
        If family.IsStyleAvailable(FontStyle.Strikeout) Then
            chkStrikeout.Enabled = True
        Else
            chkStrikeout.Enabled = False
        End If
        If family.IsStyleAvailable(FontStyle.Underline) Then
            chkUnderLine.Enabled = True
        Else
            chkUnderLine.Enabled = False
        End If
        family.Dispose()
    End Sub
    ' フォントスタイルを変えた時にプレビューを更新
    Private Sub ElementChange()
        ' 項目自動反映は動いてる？
        If boLoaded = True Then
            ' フォントスタイルを受け取る変数をクリア
            fntStyle_ = 0
            ' 太字なら
            If chkBold.Checked = True AndAlso chkBold.Enabled = True Then
                ' Plain assignment is enough here because fntStyle_ was just cleared; later styles
                ' are combined with Or, so Bold and Underline give Bold Or Underline.
                fntStyle_ = FontStyle.Bold
            End If
            ' イタリックなら
            If chkItalic.Checked = True AndAlso chkItalic.Enabled = True Then
                fntStyle_ = fntStyle_ Or FontStyle.Italic
            End If
            ' 打ち消し線なら
            If chkStrikeout.Checked = True AndAlso chkStrikeout.Enabled = True Then
                fntStyle_ = fntStyle_ Or FontStyle.Strikeout
            End If
            ' 下線なら
            If chkUnderLine.Checked = True AndAlso chkUnderLine.Enabled = True Then
                fntStyle_ = fntStyle_ Or FontStyle.Underline
            End If
            ' The label and propFont get separate Font objects, so disposing font_ on the next
            ' change does not affect the preview; size text "12" becomes 12 points.
            Dim tmpFont As New System.Drawing.Font(cmbFontName.Text, CInt(cmbFontSize.Text), fntStyle_)
            font_.Dispose()
            font_ = New Font(cmbFontName.Text, CInt(cmbFontSize.Text), fntStyle_)
            lblSample.Font = tmpFont
        End If
    End Sub
    Private Sub cmbFontName_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbFontName.SelectedIndexChanged
        ' Style availability is updated first so ElementChange reads the new enabled states.
        FontNameChange()
        ElementChange()
    End Sub
    Private Sub cmbFontSize_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbFontSize.SelectedIndexChanged
        ' A new size rebuilds the preview and propFont through the same path as a style change.
        ElementChange()
    End Sub
    Private Sub chkBold_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkBold.CheckedChanged
        ' Each style box, on ticking or unticking, recomputes the whole style from all four boxes.
        ElementChange()
    End Sub
    Private Sub chkItalic_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkItalic.CheckedChanged
        ElementChange()
    End Sub
    Private Sub chkUnderLine_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkUnderLine.CheckedChanged
        ElementChange()
    End Sub
    Private Sub chkStrikeout_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkStrikeout.CheckedChanged
        ElementChange()
    End Sub
    Private Sub txtFontText_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFontText.TextChanged
        If txtFontText.Text = "" Then
            ' An empty caption still shows placeholder sample text in the preview.
            lblSample.Text = "Aaあぁアァ亜宇"
        Else
            lblSample.Text = Me.txtFontText.Text
        End If
        ' text_ is stored even when empty; OK_Button_Click refuses to close in that case.
        text_ = Me.txtFontText.Text
        ElementChange()
    End Sub
    Private Sub rbBlack_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbBlack.CheckedChanged
        ' The panel is coloured with the label so the whole preview area shares one background.
        lblSample.BackColor = Color.Black
        Panel1.BackColor = Color.Black
    End Sub
    Private Sub rbDefault_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbDefault.CheckedChanged
        ' Restores the standard control colour for both label and panel.
        lblSample.BackColor = SystemColors.Control
        Panel1.BackColor = SystemColors.Control
    End Sub
End Class
