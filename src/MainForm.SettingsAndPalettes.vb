' Loads saved user settings into the environment form and menu check marks, reads the default 2-,
' 16- and 256-color palette files into their color collections, and handles the File menu's exit
' and open commands. LoadFromIniFile copies each palette path from My.Settings into frmEnvironment
' before calling LoadFromPalette, which reads the path back from frmEnvironment, so that order
' must be kept. LoadFromPalette parses a header line and then color lines into colDefPalette2,
' colDefPalette16 or colDefPalette256, keyed by index strings, and clears the collection again on
' any format error. Exit closes the open tool windows and ends the process; Open passes a chosen
' .ico file to IconOpen.
Imports System
Imports System.IO

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    '○唯一のMDI親フォーム

    '****************************************
    'メニューバー
    '****************************************
    'メイン
    '****************************************
    '描画系ツール
    '****************************************
    'ヘルプ(バージョン情報)
    'アイコンを開く(.EXE .DLL)
    'アイコンアイコンリスト
    ''' <summary>
    ''' 設定ファイルから拡張色環境を設定
    ''' </summary>
    Private Sub LoadFromIniFile()
        Dim strBuf As New System.Text.StringBuilder(512)
        Try
            'デフォルトパレットの設定(2/16/256色)
            frmEnvironment.DefPalette2 = My.Settings.DefPalette2
            '指定したパレットファイル(*.plt)の存在チェック
            If My.Settings.DefPalette2 <> "" Then
                ' LoadFromPalette takes the file name from frmEnvironment.DefPalette2, so the
                ' assignment above must come first.
                LoadFromPalette(2)
            Else
                My.Settings.DefPalette2 = "DefaultPalette2.plt"
            End If
            frmEnvironment.DefPalette16 = My.Settings.DefPalette16
            '指定したパレットファイル(*.plt)の存在チェック
            If My.Settings.DefPalette16 <> "" Then
                LoadFromPalette(16)
            Else
                My.Settings.DefPalette16 = "DefaultPalette16.plt"
            End If
            frmEnvironment.DefPalette256 = My.Settings.DefPalette256
            '指定したパレットファイル(*.plt)の存在チェック
            If My.Settings.DefPalette256 <> "" Then
                LoadFromPalette(256)
            Else
                My.Settings.DefPalette256 = "DefaultPalette256.plt"
            End If
            '透過色（２５６色）
            frmEnvironment.WKColorNo256 = My.Settings.WKColorNo256
            'でフォルトの透過色の設定 （１６色）
            frmEnvironment.WKColorNo16 = My.Settings.WKColorNo16
            'PNG アイコンの保存（Windows Vista用）
            If My.Settings.PNGIcon = CheckState.Checked Then
                frmEnvironment.PNGIcon = True
            Else
                frmEnvironment.PNGIcon = False
            End If
            '品質優先
            If My.Settings.PNGSaveOption = CheckState.Checked Then
                frmEnvironment.PNGSize256 = True
                frmEnvironment.PNGSizeAll = False
            Else
                frmEnvironment.PNGSizeAll = True
                frmEnvironment.PNGSize256 = False
            End If
            '複数のアイコンイメージのファイルを開く
            If My.Settings.MultiIconView = CheckState.Checked Then
                frmEnvironment.MultiIconView = True
                ToolStripMenuItem_MultiIconView.Checked = True
            Else
                frmEnvironment.MultiIconView = False
                ToolStripMenuItem_MultiIconView.Checked = False
            End If
            'プレビュー表示
            If My.Settings.PreView = CheckState.Checked Then
                frmEnvironment.PreView = True
                ToolStripMenuItem_Preview.Checked = True
            Else
                frmEnvironment.PreView = False
                ToolStripMenuItem_Preview.Checked = False
            End If

            frmEnvironment.ImageBgColor = My.Settings.ImgBgColor    'イメージの背景色
        Catch ex As Exception
            ' A failure part way through leaves the settings after the failing one unapplied,
            ' because the remaining assignments are skipped.
            MessageBox.Show("設定ファイルの読み込み中に以下のエラーが発生しました。" & vbCrLf & ex.Message, "アプリケーションエラー", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly, False)
        End Try
    End Sub

    ''' <summary>
    ''' デフォルト設定ファイル（.plt）を読み込み
    ''' </summary>
    Private Sub LoadFromPalette(ByVal intMaxColorNo As Integer)
        ' intMaxColorNo picks the target collection: 2 and 16 select their own collections, and
        ' any other value falls to the 256-color collection in the first Select.
        Dim blnError As Boolean
        Dim fStream As IO.StreamReader
        Dim strReadLine As String
        Dim strArray() As String
        Dim strArray2() As String
        Dim strFileName As String
        Dim intOption As Integer
        Dim strChkBuf As String
        Dim strColorLine As String
        Dim intLineCount As Integer
        Dim intLimit As Integer
        Dim intGetColorNo As Integer
        Dim intNo As Integer    'カウンタ
        Dim strBuf As String

        Try
            blnError = False
            strFileName = ""
            '存在チェック
            Select Case intMaxColorNo
                ' The collection is cleared before the existence check, so a missing file leaves
                ' it empty.
                Case 2
                    colDefPalette2.Clear()
                    strFileName = frmEnvironment.DefPalette2
                Case 16
                    colDefPalette16.Clear()
                    strFileName = frmEnvironment.DefPalette16
                Case Else
                    colDefPalette256.Clear()
                    strFileName = frmEnvironment.DefPalette256
            End Select
            If IO.File.Exists(strFileName) Then
                fStream = New IO.StreamReader(strFileName)
            Else
                MessageBox.Show("デフォルトの" & intMaxColorNo & "色パレットファイルが存在しません。" & vbCrLf & "ファイル名：" & vbCrLf & strFileName, "インフォメーション", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly, False)
                ' Returns before a reader is opened, so there is nothing to close here.
                Exit Sub
            End If
            ' The header is either "limit:flag" (older layout, where a flag of "A" means each
            ' color carries a fourth alpha field) or just "limit". An empty file gives Nothing,
            ' which Split turns into one empty element, and that is then reported as a format
            ' error.
            strReadLine = fStream.ReadLine
            strArray2 = Split(strReadLine, ":", 2)
            If UBound(strArray2) = 1 Then
                '旧ファイル形式
                strChkBuf = strArray2(0)
                If strArray2(1) = "A" Then
                    ' intOption = 1 makes every color expect four comma fields instead of three.
                    intOption = 1
                Else
                    intOption = 0
                End If
            Else
                '新ファイル形式
                strChkBuf = strArray2(0)
                intOption = 0
            End If
            If Len(strChkBuf) = 0 Then
                blnError = True '上限色数が設定されていない
            Else
                If IsNumeric(strChkBuf) Then
                    intLimit = CInt(strChkBuf)
                    ' The file's limit and the requested palette size set how many lines and
                    ' colors per line are read. For example, a 256 file for the 256 palette reads
                    ' 16 lines of 16 colors (keys "0" to "255"); a 256 file for the 16 palette
                    ' reads only the first line's 16 colors; a 16 file for the 2 palette reads
                    ' only its first 2 colors; a 2 file always gives 2 colors.
                    Select Case intLimit
                        Case 2
                            intLineCount = 1      '同時設定色数
                            intGetColorNo = 2           '色数
                        Case 16                         '制約色数
                            If intMaxColorNo >= CDbl(strChkBuf) Then
                                intLineCount = 1      '同時設定色数
                                intGetColorNo = 16          '色数
                            Else
                                intLineCount = 1      '同時設定色数
                                intGetColorNo = 2           '色数
                            End If
                        Case 256                        '制約色数
                            If intMaxColorNo >= CDbl(strChkBuf) Then
                                intLineCount = 16      '同時設定色数
                                intGetColorNo = 16          '色数
                            Else
                                If intMaxColorNo = 2 Then
                                    intLineCount = 1      '同時設定色数
                                    intGetColorNo = 2           '色数
                                Else
                                    intLineCount = 1      '同時設定色数
                                    intGetColorNo = 16          '色数
                                End If
                            End If
                        ' An unsupported limit is reported and the method returns here after
                        ' closing the reader, without reaching the shared error step at the end.
                        Case Else
                            strBuf = ""
                            Select Case intMaxColorNo
                                Case 2
                                    colDefPalette2.Clear()
                                    strBuf = frmEnvironment.DefPalette2
                                Case 16
                                    colDefPalette16.Clear()
                                    strBuf = frmEnvironment.DefPalette16
                                Case 256
                                    colDefPalette256.Clear()
                                    strBuf = frmEnvironment.DefPalette256
                            End Select
                            MessageBox.Show("デフォルトの" & intMaxColorNo & "色パレットのファイル形式が異常です。" & vbCrLf & "ファイル名：" & vbCrLf & strBuf, "インフォメーション", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly, False)
                            fStream.Close()
                            Exit Sub
                    End Select
                    '各色範囲
                    'i: 0～15 色設定範囲(各１６色)
                    'j: 0～15 色(１０進)
                    For intNo = 0 To intLineCount - 1
                        ' ReadLine returns Nothing past the end of the file, and Len(Nothing) is
                        ' 0, so a file with too few color lines ends in the error branch below.
                        strColorLine = fStream.ReadLine
                        If Len(strColorLine) <> 0 Then
                            ' Each color must be followed by ";". With a limit of N+1,
                            ' "0,0,0;255,255,255;" for N = 2 splits into two colors plus an empty
                            ' remainder (UBound 2), and any extra text after the N-th ";" lands in
                            ' that ignored last element.
                            strArray = Split(strColorLine, ";", intGetColorNo + 1)
                            If UBound(strArray) <> intGetColorNo Then
                                blnError = True
                                Exit For
                            End If
                            For i2 As Integer = 0 To intGetColorNo - 1
                                'カンマ単位で分割
                                strArray2 = Split(strArray(i2), ",", 3 + intOption)
                                If UBound(strArray2) <> 2 + intOption Then
                                    blnError = True
                                    ' This leaves only the color loop. Later lines are still read,
                                    ' but blnError makes the final step clear the whole
                                    ' collection.
                                    Exit For
                                End If
                                ' Alpha defaults to 255 (opaque) and is overwritten only when the
                                ' file supplies a fourth field.
                                Dim intRGB(3) As Integer       '色指定：0～255
                                intRGB(3) = 255
                                '各色0～255
                                For intNo2 As Integer = 0 To 2 + intOption
                                    If Len(strArray2(intNo2)) <> 0 Then
                                        If IsNumeric(strArray2(intNo2)) Then
                                            ' The string is compared as a number, so values such
                                            ' as "300" or "-1" are rejected.
                                            If strArray2(intNo2) >= 0 AndAlso strArray2(intNo2) <= 255 Then
                                                intRGB(intNo2) = strArray2(intNo2)
                                            Else
                                                blnError = True
                                                ' Leaving the field loop here is followed by the
                                                ' check after the loop, which also leaves the color
                                                ' loop.
                                                Exit For    '想定外の入力情報
                                            End If
                                        Else
                                            blnError = True
                                            Exit For    '想定外の入力情報
                                        End If
                                    Else
                                        blnError = True
                                        Exit For    '想定外の入力情報
                                    End If
                                Next
                                ' Stops before adding a color whose fields were only partly
                                ' filled.
                                If blnError = True Then Exit For    '想定外の入力情報
                                '透過色または色を加算
                                Select Case intMaxColorNo
                                    Case 2
                                        colDefPalette2.Add(Color.FromArgb(intRGB(3), intRGB(0), intRGB(1), intRGB(2)), CStr((intNo * 16) + i2))
                                    Case 16
                                        colDefPalette16.Add(Color.FromArgb(intRGB(3), intRGB(0), intRGB(1), intRGB(2)), CStr((intNo * 16) + i2))
                                    Case Else   '256色
                                        colDefPalette256.Add(Color.FromArgb(intRGB(3), intRGB(0), intRGB(1), intRGB(2)), CStr((intNo * 16) + i2))
                                End Select
                            Next
                        Else
                            blnError = True
                            Exit For
                        End If
                    Next
                Else
                    blnError = True
                End If
            End If
            ' The reader is closed before any message is shown, on both the success and error
            ' paths.
            fStream.Close()
            ' Any parse error discards everything added so far, so a palette is never kept half
            ' loaded.
            If blnError = True Then
                strBuf = ""
                Select Case intMaxColorNo
                    Case 2
                        colDefPalette2.Clear()
                        strBuf = frmEnvironment.DefPalette2
                    Case 16
                        colDefPalette16.Clear()
                        strBuf = frmEnvironment.DefPalette16
                    Case 256
                        colDefPalette256.Clear()
                        strBuf = frmEnvironment.DefPalette256
                End Select
                MessageBox.Show("デフォルトの" & intMaxColorNo & "色パレットのファイル形式が異常です。" & vbCrLf & "ファイル名：" & vbCrLf & strBuf, "インフォメーション", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly, False)
            End If
        Catch ex As Exception
            ' fStream is still Nothing if the exception came before the file was opened.
            If Not fStream Is Nothing Then fStream.Close()
            MessageBox.Show("設定ファイルの読み込み中に以下のエラーが発生しました。" & vbCrLf & ex.Message, "アプリケーションエラー", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly, False)
        End Try
    End Sub

    '***************************************************************************
    'コントロールイベント メニューバー：ファイル
    Private Sub ToolStripMenuItem_End_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_End.Click
        ' Asks for confirmation only when MDI child windows are open; with none, it proceeds as if
        ' Yes was chosen.
        Dim result As DialogResult

        If Me.MdiChildren.Length >= 1 Then
            result = MessageBox.Show("現在編集中のアイコンは全て保存されませんがよろしいですか？", "アプリケーションの終了", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        Else
            result = Windows.Forms.DialogResult.Yes
        End If

        ' On Yes, each tool window that has a reference is closed, and End then stops the process
        ' at once, so open icon windows are dropped without their own closing handling.
        If result = DialogResult.Yes Then
            '全てのサブウインドウを閉じる
            If frmCurrentColorForm Is Nothing Then
            Else
                frmCurrentColorForm.Close()
            End If
            If frmColorPaletteForm Is Nothing Then
            Else
                frmColorPaletteForm.Close()
            End If
            If frmEnvironment Is Nothing Then
            Else
                frmEnvironment.Close()
            End If
            If frmFont Is Nothing Then
            Else
                frmFont.Close()
            End If
            If frmSuperSyringeForm Is Nothing Then
            Else
                frmSuperSyringeForm.Close()
            End If
            If frmPreviewForm Is Nothing Then
            Else
                frmPreviewForm.Close()
            End If
            '終了
            End
        End If
    End Sub
    Private Sub ToolStripMenuItem_Open_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_Open.Click
        Dim strFileName As String

        Try
            OpenFileDialog1.Filter = "アイコンファイル（*.ico）|*.ico"
            ' The filter limits the dialog to .ico files, but the extension is still checked,
            ' case-insensitively through UCase, before IconOpen is called.
            If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
                strFileName = OpenFileDialog1.FileName
                If UCase(System.IO.Path.GetExtension(strFileName)) = ".ICO" Then
                    IconOpen(strFileName, Nothing)
                End If
            End If
        Catch ex As Exception
            Me.Cursor = System.Windows.Forms.Cursors.Default    'ﾏｳｽｶｰｿﾙを砂時計から元に戻す
            MessageBox.Show("アイコンファイルを開くで以下のエラーが発生しました。" & vbCrLf & ex.Message, "アプリケーションエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    '***************************************************************************

End Class
