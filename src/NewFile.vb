''' <summary>
''' A dialog that fills a caller-supplied clsFileFormat with a colour setting and an image size
''' chosen by radio buttons. Loading the form sets enmTransparent to Support, and btnOK_Click copies
''' the checked options into intColor, intFileSize, intHeight and intWidth. With the custom size
''' option, the width and height come from TextBox1 and TextBox2. Both boxes share the
''' nonNumberEntered flag: KeyDown decides whether a key is allowed, KeyPress drops the character
''' when it is not, and TextChanged clamps the text to 1..256.
''' </summary>
Friend Class NewFile
    ''' <summary>
    ''' btnOK_Click and NewFile_Load write into whatever object this field refers to, so the caller
    ''' reads the results from it after the dialog closes.
    ''' </summary>
    Public clsFileFormat As clsFileFormat
    ' 数字キー以外をキーダウン時に判定
    Private nonNumberEntered As Boolean = False

    ''' <summary>
    ''' This constructor leaves clsFileFormat as Nothing, so the field must be assigned before the
    ''' form loads, because NewFile_Load writes to it.
    ''' </summary>
    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
    End Sub

    ''' <summary>
    ''' Members of fileFormat that the form never sets keep the values they had when passed in.
    ''' </summary>
    Public Sub New(ByVal fileFormat As clsFileFormat)
        InitializeComponent()

        clsFileFormat = New clsFileFormat()

        clsFileFormat = fileFormat

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
    End Sub



    ' フォーム内容を引数に設定
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click

        ' The first checked button in this order decides the value, and when none of these four is
        ' checked the colour falls through to 2.
        If rdFullAlpha.Checked Then
            clsFileFormat.intColor = 1678
        ElseIf rdFull.Checked Then
            clsFileFormat.intColor = 1677
        ElseIf rd256.Checked Then
            clsFileFormat.intColor = 256
        ElseIf rd16.Checked Then
            clsFileFormat.intColor = 16
        Else
            clsFileFormat.intColor = 2
        End If

        ' Preset sizes are square and set all three fields alike; for example, rdSize48 gives 48,
        ' 48, 48.
        If rdSize16.Checked Then

            clsFileFormat.intFileSize = 16
            clsFileFormat.intHeight = 16
            clsFileFormat.intWidth = 16

        ElseIf rdSize24.Checked Then

            clsFileFormat.intFileSize = 24
            clsFileFormat.intHeight = 24
            clsFileFormat.intWidth = 24

        ElseIf rdSize32.Checked Then

            clsFileFormat.intFileSize = 32
            clsFileFormat.intHeight = 32
            clsFileFormat.intWidth = 32

        ElseIf rdSize48.Checked Then

            clsFileFormat.intFileSize = 48
            clsFileFormat.intHeight = 48
            clsFileFormat.intWidth = 48

        ElseIf rdSize96.Checked Then

            clsFileFormat.intFileSize = 96
            clsFileFormat.intHeight = 96
            clsFileFormat.intWidth = 96

        ElseIf rdSize128.Checked Then

            clsFileFormat.intFileSize = 128
            clsFileFormat.intHeight = 128
            clsFileFormat.intWidth = 128

        ElseIf rdSize256.Checked Then

            clsFileFormat.intFileSize = 256
            clsFileFormat.intHeight = 256
            clsFileFormat.intWidth = 256

        Else
            ' Height comes from TextBox2 and width from TextBox1. IsNumeric accepts decimals, and
            ' CInt rounds them half to even, so "100.5" becomes 100.
            clsFileFormat.intFileSize = 999
            clsFileFormat.intHeight = CInt(TextBox2.Text)
            clsFileFormat.intWidth = CInt(TextBox1.Text)
        End If

    End Sub


    Private Sub NewFile_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        clsFileFormat.enmTransparent = enmTransparent.Support

    End Sub

    Private Sub TextBox1_KeyDown(sender As Object, e As KeyEventArgs) Handles TextBox1.KeyDown
        ' Reset on every key so that a rejected key does not block the next one.
        nonNumberEntered = False
        ' With Shift held, only Left and Right pass, which extends the selection; shifted digit
        ' keys type symbols and are blocked.
        If e.Shift = True Then
            If e.KeyCode = Keys.Left Or e.KeyCode = Keys.Right Then
            Else
                nonNumberEntered = True
                e.Handled = True
            End If
        Else
            ' Only the main-row digits D0..D9 count as digits here, so numeric keypad digits fall
            ' into the rejected branch.
            If ((e.KeyCode < Keys.D0 OrElse Keys.D9 < e.KeyCode) AndAlso
                e.KeyCode <> Keys.Delete AndAlso e.KeyCode <> Keys.Back AndAlso e.KeyCode <> Keys.Right AndAlso e.KeyCode <> Keys.Left) Then

                If e.Control = True Then
                    Select Case e.KeyCode
                        Case Keys.C, Keys.X
                        ' A paste passes only when the clipboard text is numeric; returning early
                        ' leaves the flag False so KeyPress lets it through.
                        Case Keys.V
                            If IsNumeric(Clipboard.GetText()) Then Return
                            nonNumberEntered = True
                            e.Handled = True
                        Case Else
                            nonNumberEntered = True
                            e.Handled = True
                    End Select
                Else
                    nonNumberEntered = True
                    e.Handled = True
                End If

            End If

        End If

    End Sub

    Private Sub TextBox1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox1.KeyPress
        ' Setting Handled in KeyDown does not stop the character from reaching KeyPress, so the
        ' shared flag carries the decision here.
        If nonNumberEntered = True Then
            e.Handled = True
        End If

    End Sub

    ''' <summary>
    ''' Empty or non-numeric text and values below 1 become 1, and values above 256 become 256, so
    ''' typing "300" leaves "256". Each assignment raises TextChanged again, but the new text is
    ''' already in range, so the repeat changes nothing.
    ''' </summary>
    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged
        If TextBox1.Text = "" Then
            TextBox1.Text = "1"
        ElseIf Not IsNumeric(TextBox1.Text) OrElse CDbl(TextBox1.Text) < 1 Then
            TextBox1.Text = 1
        ElseIf CDbl(TextBox1.Text) > 256 Then
            TextBox1.Text = 256
        End If
    End Sub

    ''' <summary>
    ''' Same key filtering as TextBox1, sharing the same flag.
    ''' </summary>
    Private Sub TextBox2_KeyDown(sender As Object, e As KeyEventArgs) Handles TextBox2.KeyDown
        nonNumberEntered = False
        If e.Shift = True Then
            If e.KeyCode = Keys.Left Or e.KeyCode = Keys.Right Then
            Else
                nonNumberEntered = True
                e.Handled = True
            End If
        Else
            If ((e.KeyCode < Keys.D0 OrElse Keys.D9 < e.KeyCode) AndAlso
                e.KeyCode <> Keys.Delete AndAlso e.KeyCode <> Keys.Back AndAlso e.KeyCode <> Keys.Right AndAlso e.KeyCode <> Keys.Left) Then

                If e.Control = True Then
                    Select Case e.KeyCode
                        Case Keys.C, Keys.X
                        Case Keys.V
                            If IsNumeric(Clipboard.GetText()) Then Return
                            nonNumberEntered = True
                            e.Handled = True
                        Case Else
                            nonNumberEntered = True
                            e.Handled = True
                    End Select
                Else
                    nonNumberEntered = True
                    e.Handled = True
                End If

            End If

        End If

    End Sub

    Private Sub TextBox2_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox2.KeyPress
        If nonNumberEntered = True Then
            e.Handled = True
        End If

    End Sub

    ''' <summary>
    ''' Same clamping as TextBox1, applied to the height box.
    ''' </summary>
    Private Sub TextBox2_TextChanged(sender As Object, e As EventArgs) Handles TextBox2.TextChanged
        If TextBox2.Text = "" Then
            TextBox2.Text = "1"
        ElseIf Not IsNumeric(TextBox2.Text) OrElse CDbl(TextBox2.Text) < 1 Then
            TextBox2.Text = 1
        ElseIf CDbl(TextBox2.Text) > 256 Then
            TextBox2.Text = 256
        End If
    End Sub

    ''' <summary>
    ''' CheckedChanged fires both when a button is checked and when it is unchecked.
    ''' </summary>
    Private Sub rdSize_CheckedChanged(sender As Object, e As EventArgs) Handles rdSize24.CheckedChanged, rdSize16.CheckedChanged, rdSize32.CheckedChanged, rdSize48.CheckedChanged,
        rdSize256.CheckedChanged, rdSize96.CheckedChanged, rdSize128.CheckedChanged
        TextBox1.Enabled = False
        TextBox2.Enabled = False
    End Sub

    ''' <summary>
    ''' Choosing the custom size enables both boxes so the user can type a width and a height.
    ''' </summary>
    Private Sub rdCustom_CheckedChanged(sender As Object, e As EventArgs) Handles rdCustom.CheckedChanged
        TextBox1.Enabled = True
        TextBox2.Enabled = True
    End Sub
End Class
