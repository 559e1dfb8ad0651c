Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class IconForm
    Inherits System.Windows.Forms.Form

#Region "変数定義"


#Region "宣言／定数"

    Private IconFileHeader_ As stcIconFileHeader

    ''' <summary>
    ''' frmColorPalette, frmCurrentColorForm, frmSuperSyringeForm and frmPreviewForm are all Nothing
    ''' until they are assigned.
    ''' </summary>
    Private frmColorPalette As ColorPaletteForm

    Public CurrentIconNo As Integer

#End Region

#Region "宣言／ツール"

    Private frmCurrentColorForm As CurrentColorForm

    Private frmSuperSyringeForm As SuperSyringeForm

    ''' <summary>
    ''' Icons is a Visual Basic Collection, whose indexes start at 1, not 0.
    ''' </summary>
    Friend Icons As Collection

    ''' <summary>
    ''' CurrentColorNo is a Byte, so assigning a value outside 0 to 255 throws an overflow
    ''' exception.
    ''' </summary>
    Public CurrentColorNo As Byte = 0 'RGBの２８ブロック・パレット用（編集時は0～255）

#End Region

#Region "宣言／ズームアップ用"

    Friend frmPreviewForm As PreviewForm 'プレビュー表示用 

#End Region


#End Region

    ''' <summary>
    ''' The inline note gives names such as 001.ico. The code shown here never reads or sets this
    ''' field.
    ''' </summary>
    Friend strCurrentIcon As String '現在のアイコンファイル NO 001.ico　などを示す

    ''' <summary>ポインターの直前ポイント</summary>
    Private PreviousDrawPoint As Point


    ''' <summary>色パレットの位置を示す</summary>
    Private intColorLocation As Integer

    ''' <summary>アルファ値（透明度）に対応しているか?</summary>
    Private supportsalpha_ As Boolean

    ''' <summary>ロードした起動UIの色パレット名</summary>
    Private defaultpalettefilename_ As String

    ''' <summary>現在表示されている色を格納します。</summary>
    Private currentcolor_ As Color = Color.FromArgb(255, 0, 0, 0)

    '-----------------------------------------------------------------------
    ' 機能      : Mouseイベント発生か識別用
    ' 機能説明  : Mouseイベントはマウス・ボタンが押されたか
    '-----------------------------------------------------------------------
    Private mousedown_ As Boolean

    '-----------------------------------------------------------------------
    ' 機能      : Mouseイベント発生か識別用
    ' 機能説明  : Mouseイベントはマウス・ボタンが放されたか
    '-----------------------------------------------------------------------
    Private mouseup_ As Boolean

    ''' <summary>
    ''' bogrid_ and zoom_ start at False and 0. Zoom 0 maps to no valid combo box index, which is
    ''' why the Zoom setter must be given 1 to 10.
    ''' </summary>
    Private bogrid_ As Boolean

    Private zoom_ As Integer

    ''' <summary>Form読み込みの終わったフラグ</summary>
    Private loaded_ As Boolean = False

    ''' <summary>
    ''' colRedoUndo is also a Visual Basic Collection, indexed from 1.
    ''' </summary>
    Friend colRedoUndo As Collection 'RedoUndo（ビット列：総合的なイメージインフォメーション）
    ''' <summary>
    ''' intRedoUndoFlg starts at -1, not 0.
    ''' </summary>
    Friend intRedoUndoFlg As Integer = -1

    Friend bmpBuffer As Bitmap

    ''' <summary>
    ''' boShownFirst starts True, unlike most of the flags here, which start False.
    ''' </summary>
    Private boShownFirst As Boolean = True

    Private ptFirstPoint As Drawing.Point 'マウスダウン：（ドラッグ・直線・四角・文字用）
    Private ptSecondPoint As Drawing.Point 'マウスアップ：（ドラッグ・直線・四角・文字用）
    Private rctLineClip As Rectangle '直線の範囲（マウスダウン＆ドラッグ）×ズーム値
    Private rctClipRect As Rectangle '選択範囲
    ''' <summary>
    ''' Per the inline notes, rctPenCells and rctPenScreen hold the top-left and bottom-right
    ''' coordinates of the move range.
    ''' </summary>
    Private rctPenCells As Rectangle '移動範囲（左上座標）
    Private rctPenScreen As Rectangle '移動範囲（右下座標）
    '--------------------1ピクセル幅の直線用（高速化）
    Private bmpLine As Bitmap
    '--------------------四角用（高速化）
    Private bmpSquare As Bitmap

    '----------------------------------文字入力機能（MyPanel2で使用している変数）------------------------
    Friend bmpFont As Bitmap
    Friend bmpFontMaster As Bitmap '文字入力（暗黙解除用）
    ''' <summary>
    ''' Dim at class level makes these fields Private, the same as the fields declared with Private.
    ''' </summary>
    Dim boUsingFont As Boolean = False
    Dim gpathFont As GraphicsPath

    Private ptStartPoint2 As Point = New Point '文字入力のドラッグ開始場所
    Private ptLastPoint2 As Point 'リドローされた一点
    Private ptLastPointAdj2 As Point 'リドローされた一点の調整用

    ''' <summary>
    ''' szbmpFontSize2 holds the full size of the text input area, up to the last point of the mouse
    ''' move.
    ''' </summary>
    Private szbmpFontSize2 As Size '文字入力領域の全体のサイズ（最大値：マウスのムーブの最終地点）

    Private boMouseDown2 As Boolean = False


    ''' <summary>
    ''' boMyPanel2_PaintFlg starts False.
    ''' </summary>
    Private boMyPanel2_PaintFlg As Boolean = False


    Private bmpTextBack As Bitmap

    ''' <summary>
    ''' boPaintDone starts False, which the inline note ties to a redraw.
    ''' </summary>
    Private boPaintDone As Boolean = False '=falseの場合、リドロー

    Private boRefresh As Boolean = True '=trueの場合、ファイルを閉じる際にmessaageboxを表示をする

    ''' <summary>
    ''' strLastIcon is a String that starts as Nothing.
    ''' </summary>
    Friend strLastIcon As String


    Friend boChanged As Boolean = False ' 立ち上がってからの pictureboxに変更があたたか

    Private LastVBarRate As Double
    Private LastHbarRate As Double

    ''' <summary>
    ''' boMouseEnabled also starts True.
    ''' </summary>
    Friend boMouseEnabled As Boolean = True

    ''' <summary>
    ''' MessageFilter is explicitly set to Nothing and is not registered here.
    ''' </summary>
    Friend MessageFilter As MessageFilter1 = Nothing

#Region "Win API"

    ''' <summary>
    ''' BitBlt copies a block of pixels from the source device context to the destination device
    ''' context, combined by the raster operation in dwRop. It returns False if it fails.
    ''' </summary>
    <DllImport("gdi32.dll")> Private Shared Function BitBlt( _
    ByVal hdcDest As IntPtr, ByVal nXDest As Integer, ByVal nYDest As _
    Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hdcSrc _
    As IntPtr, ByVal nXSrc As Integer, ByVal nYSrc As Integer, _
    ByVal dwRop As Integer) As Boolean
    End Function

    ''' <summary>
    ''' RtlMoveMemory copies iSize bytes, and source and destination may overlap.
    ''' </summary>
    Public Declare Sub memcpy Lib "kernel32" Alias "RtlMoveMemory" (ByVal pDest As IntPtr, _
    ByVal pSrc As IntPtr, ByVal iSize As Integer)

#End Region

    ''' <summary>
    ''' Only the designer controls are built here. Icons, colRedoUndo, the bitmaps and the helper
    ''' forms are not created by the constructor.
    ''' </summary>
    Public Sub New()
        ' この呼び出しはデザイナーで必要です。
        InitializeComponent()
    End Sub

    'Form は Dispose をオーバーライドしてコンポーネントの一覧をクリーンアップします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' components is Nothing unless the designer added non-control components, so the check
        ' avoids a null call. MyBase.Dispose then disposes the child controls.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(IconForm))
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel2 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.lblCoordinates = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.cmbFormat = New System.Windows.Forms.ToolStripComboBox()
        Me.ToolStripButton_cmdGridline = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton_cmbZoom = New System.Windows.Forms.ToolStripComboBox()
        Me.Panel1 = New MiroTo.MyPanel()
        Me.HScrollBar1 = New System.Windows.Forms.HScrollBar()
        Me.VScrollBar1 = New System.Windows.Forms.VScrollBar()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.MyPanel1 = New MiroTo.MyPanel()
        Me.MyPanel2 = New MiroTo.MyPanel()
        Me.StatusStrip1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.MyPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1, Me.ToolStripStatusLabel2, Me.lblCoordinates})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 361)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(364, 22)
        Me.StatusStrip1.TabIndex = 1
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(0, 17)
        '
        'ToolStripStatusLabel2
        '
        Me.ToolStripStatusLabel2.Name = "ToolStripStatusLabel2"
        Me.ToolStripStatusLabel2.Size = New System.Drawing.Size(0, 17)
        '
        'lblCoordinates
        '
        Me.lblCoordinates.BackColor = System.Drawing.SystemColors.Control
        Me.lblCoordinates.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblCoordinates.Name = "lblCoordinates"
        Me.lblCoordinates.Size = New System.Drawing.Size(9, 17)
        Me.lblCoordinates.Text = " "
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ToolStrip1.GripMargin = New System.Windows.Forms.Padding(0)
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmbFormat, Me.ToolStripButton_cmdGridline, Me.ToolStripSeparator1, Me.ToolStripButton_cmbZoom})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(364, 28)
        Me.ToolStrip1.TabIndex = 2
        Me.ToolStrip1.Text = "グリッド線"
        '
        'cmbFormat
        '
        Me.cmbFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFormat.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cmbFormat.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmbFormat.Name = "cmbFormat"
        Me.cmbFormat.Size = New System.Drawing.Size(185, 28)
        '
        'ToolStripButton_cmdGridline
        '
        Me.ToolStripButton_cmdGridline.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton_cmdGridline.Image = CType(resources.GetObject("ToolStripButton_cmdGridline.Image"), System.Drawing.Image)
        Me.ToolStripButton_cmdGridline.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton_cmdGridline.Margin = New System.Windows.Forms.Padding(2)
        Me.ToolStripButton_cmdGridline.Name = "ToolStripButton_cmdGridline"
        Me.ToolStripButton_cmdGridline.Padding = New System.Windows.Forms.Padding(2)
        Me.ToolStripButton_cmdGridline.Size = New System.Drawing.Size(24, 24)
        Me.ToolStripButton_cmdGridline.ToolTipText = "グリッド線"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 28)
        '
        'ToolStripButton_cmbZoom
        '
        Me.ToolStripButton_cmbZoom.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ToolStripButton_cmbZoom.DropDownWidth = 75
        Me.ToolStripButton_cmbZoom.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.ToolStripButton_cmbZoom.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ToolStripButton_cmbZoom.Items.AddRange(New Object() {" 100%", " 200%", " 300%", " 400%", " 500%", " 600%", " 700%", " 800%", " 900%", "1000%"})
        Me.ToolStripButton_cmbZoom.MaxDropDownItems = 10
        Me.ToolStripButton_cmbZoom.MaxLength = 10
        Me.ToolStripButton_cmbZoom.Name = "ToolStripButton_cmbZoom"
        Me.ToolStripButton_cmbZoom.Size = New System.Drawing.Size(75, 28)
        Me.ToolStripButton_cmbZoom.ToolTipText = "表示倍率"
        '
        'Panel1
        '
        Me.Panel1.AutoSize = True
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.HScrollBar1)
        Me.Panel1.Controls.Add(Me.VScrollBar1)
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Controls.Add(Me.MyPanel1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 28)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(364, 333)
        Me.Panel1.TabIndex = 4
        '
        'HScrollBar1
        '
        Me.HScrollBar1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.HScrollBar1.Location = New System.Drawing.Point(0, 310)
        Me.HScrollBar1.Name = "HScrollBar1"
        Me.HScrollBar1.Size = New System.Drawing.Size(339, 20)
        Me.HScrollBar1.TabIndex = 4
        Me.HScrollBar1.Visible = False
        '
        'VScrollBar1
        '
        Me.VScrollBar1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.VScrollBar1.Location = New System.Drawing.Point(340, 0)
        Me.VScrollBar1.Name = "VScrollBar1"
        Me.VScrollBar1.Size = New System.Drawing.Size(20, 308)
        Me.VScrollBar1.TabIndex = 3
        Me.VScrollBar1.Visible = False
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.BackColor = System.Drawing.SystemColors.Control
        Me.Panel2.Location = New System.Drawing.Point(340, 309)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(20, 20)
        Me.Panel2.TabIndex = 2
        Me.Panel2.Visible = False
        '
        'MyPanel1
        '
        Me.MyPanel1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.MyPanel1.BackColor = System.Drawing.SystemColors.Control
        Me.MyPanel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MyPanel1.Controls.Add(Me.MyPanel2)
        Me.MyPanel1.Location = New System.Drawing.Point(46, 59)
        Me.MyPanel1.Name = "MyPanel1"
        Me.MyPanel1.Size = New System.Drawing.Size(249, 233)
        Me.MyPanel1.TabIndex = 1
        '
        'MyPanel2
        '
        Me.MyPanel2.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.MyPanel2.BackColor = System.Drawing.Color.Transparent
        Me.MyPanel2.Cursor = System.Windows.Forms.Cursors.SizeAll
        Me.MyPanel2.Location = New System.Drawing.Point(18, 34)
        Me.MyPanel2.Name = "MyPanel2"
        Me.MyPanel2.Size = New System.Drawing.Size(200, 100)
        Me.MyPanel2.TabIndex = 2
        Me.MyPanel2.Visible = False
        '
        'IconForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.ControlDark
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ClientSize = New System.Drawing.Size(364, 383)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(360, 420)
        Me.Name = "IconForm"
        Me.ShowInTaskbar = False
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.MyPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents lblCoordinates As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel2 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    ''' <summary>
    ''' cmbFormat has no items at design time and is a DropDownList, so its text can only be one of
    ''' its items. IconFormatTextAdd fills it.
    ''' </summary>
    Friend WithEvents cmbFormat As System.Windows.Forms.ToolStripComboBox

    Friend WithEvents ToolStripButton_cmdGridline As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator

    ''' <summary>
    ''' The ten zoom items run from 100% to 1000% in steps of 100, so item index n means a zoom of n
    ''' + 1.
    ''' </summary>
    Friend WithEvents ToolStripButton_cmbZoom As ToolStripComboBox

    ''' <summary>
    ''' Panel1 fills the area below the tool strip and holds the hidden scroll bars, the hidden
    ''' corner Panel2, and MyPanel1. MyPanel1 in turn holds MyPanel2, which starts hidden and shows
    ''' a SizeAll cursor.
    ''' </summary>
    Friend WithEvents Panel1 As MiroTo.MyPanel
    Friend WithEvents MyPanel1 As MiroTo.MyPanel
    Friend WithEvents MyPanel2 As MiroTo.MyPanel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents HScrollBar1 As System.Windows.Forms.HScrollBar
    Friend WithEvents VScrollBar1 As System.Windows.Forms.VScrollBar

#Region "プロパティ"

    Friend Property Loaded() As Boolean
        Get
            ' Loaded is False until something sets it. IconFormatTextSelect leaves it True after a
            ' successful selection.
            Return loaded_
        End Get
        Set(ByVal value As Boolean)
            loaded_ = value
        End Set
    End Property

    Friend Property SupportsAlpha() As Boolean
        Get
            Return supportsalpha_
        End Get
        Set(ByVal value As Boolean)
            ' The value is stored here first, so supportsalpha_ changes even if the next line
            ' throws.
            supportsalpha_ = value
            ' frmCurrentColorForm must already be assigned, or this throws.
            frmCurrentColorForm.SupportsAlpha = value
        End Set
    End Property

    ''' <summary>
    ''' CurrentColor only stores the value, and nothing else is updated. It starts as opaque black,
    ''' with alpha 255.
    ''' </summary>
    Friend Property CurrentColor() As Color
        Get
            Return currentcolor_
        End Get
        Set(ByVal value As Color)
            currentcolor_ = value
        End Set
    End Property

    ''' <summary>
    ''' boMouseDown and boMouseUP are separate flags, so setting one never clears the other.
    ''' </summary>
    Friend Property boMouseDown() As Boolean
        Get
            Return mousedown_
        End Get
        Set(ByVal value As Boolean)
            mousedown_ = value
        End Set
    End Property

    Friend Property boMouseUP() As Boolean
        Get
            Return mouseup_
        End Get
        Set(ByVal value As Boolean)
            mouseup_ = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the same flag as boMouseDown.
    ''' </summary>
    Friend Function IsMouseDown() As Boolean
        ' IsMouseDown and the boMouseDown getter read the same field, so the two always agree.
        Return mousedown_
    End Function

    ''' <summary>
    ''' When no item is selected, this returns the combo box's empty text and not an item.
    ''' </summary>
    Friend ReadOnly Property IconFormatText() As String
        Get
            ' Returns the selected item's text.
            Return cmbFormat.Text
        End Get
    End Property

    Friend Sub IconFormatTextSelect(ByVal value As String, Optional ByVal boRefresh As Boolean = True)
        ' Items.Contains compares with Equals, so value must match an item's text exactly,
        ' including the leading spaces and the full-width ×.
        If cmbFormat.Items.Contains(value) Then
            ' Loaded is False while the index changes and always True afterwards, whatever it was
            ' before. A value not in the list changes nothing.
            Loaded = False
            ' Setting SelectedIndex raises SelectedIndexChanged before this line returns, so any
            ' handler runs while Loaded is False.
            cmbFormat.SelectedIndex = cmbFormat.Items.IndexOf(value)
            Loaded = True
        End If
    End Sub

    ''' <summary>
    ''' This empties the list only and leaves Loaded unchanged.
    ''' </summary>
    Friend Sub IconFormatTextClear()
        cmbFormat.Items.Clear()
    End Sub

    ''' <summary>
    ''' Adds the item, then rebuilds the whole list in key order, so the current selection is lost.
    ''' An item without " - ", or with a non-numeric width or height, throws. Two items that give
    ''' the same key make SortedList.Add throw.
    ''' </summary>
    Friend Sub IconFormatTextAdd(ByVal strText As String)
        ' SortedList orders its String keys with the default comparer, which is culture-sensitive.
        ' It is used only to get the order and is then discarded.
        Dim slFormats As New SortedList
        ' The new item is added first so that it is sorted in the same pass as the existing items.
        cmbFormat.Items.Add(strText)
        Dim strColor As String
        Dim strParts() As String
        Dim strSize() As String
        Dim strKey As String
        For i As Integer = 0 To cmbFormat.Items.Count - 1
            ' For "32×32 - 256色", strParts(0) is "32×32" and strParts(1) is "256色". Any parts
            ' after a second " - " are ignored.
            strParts = Split(CStr(cmbFormat.Items(i)), " - ")
            ' The width and height are separated by the full-width multiplication sign. The key
            ' built below uses an ASCII x instead.
            strSize = Split(strParts(0), "×")
            ' The X padding makes the three colour keys sort ascending as 256色, 16色, 2色. The list
            ' is filled in reverse, so 2色 comes first, then 16色, then 256色.
            If strParts(1) = "2色" Then
                strColor = "XXX2色"
            ElseIf strParts(1) = "16色" Then
                strColor = "XX16色"
            ElseIf strParts(1) = "256色" Then
                strColor = "X256色"
            ElseIf Not strParts(1) Like "F*Alpa" Then
                ' For a label that is not one of the three colour counts, such as "True Color",
                ' the key part becomes "True ColorX".
                strColor = strParts(1) & "X"
            Else
                ' Labels that begin with F and end with Alpa keep their text without an added X,
                ' so their keys differ from those of other labels.
                strColor = strParts(1)
            End If
            ' Sizes are padded to three digits so they compare as numbers. For example, "48×48 -
            ' 16色" gives "XX16色048x048-". A size of 1000 or more breaks this order.
            strKey = strColor & String.Format("{0:D3}", CInt(strSize(0))) & "x" & String.Format("{0:D3}", CInt(strSize(1))) & "-"
            ' The original item object is stored as the value, so the rebuilt list shows exactly
            ' the same texts. Only their order changes.
            slFormats.Add(strKey, cmbFormat.Items(i))
        Next
        ' The list is cleared before refilling, so each item ends up in it exactly once.
        cmbFormat.Items.Clear()
        ' Filling from the last key down puts the largest width, then the largest height, first
        ' within each colour.
        For k As Integer = slFormats.Count - 1 To 0 Step -1
            ' GetByIndex(k) returns the value at the k-th key in sorted order.
            cmbFormat.Items.Add(slFormats.GetByIndex(k))
        Next
    End Sub

    ''' <summary>
    ''' DisplayGrid only stores the flag. Setting it neither repaints the panels nor changes
    ''' ToolStripButton_cmdGridline.
    ''' </summary>
    Friend Property DisplayGrid() As Boolean
        Get
            Return bogrid_
        End Get
        Set(ByVal value As Boolean)
            bogrid_ = value
        End Set
    End Property

    Friend Property Zoom() As Integer
        Get
            ' The Zoom getter returns the stored value, not the combo box's current index.
            Return zoom_
        End Get
        Set(ByVal value As Integer)
            ' zoom_ is stored before the combo box changes, so a SelectedIndexChanged handler
            ' already sees the new value. For example, Zoom = 3 selects index 2, which shows "
            ' 300%".
            zoom_ = value
            ' Items run from 100% to 1000%, so Zoom must be 1 to 10. Any other value makes
            ' SelectedIndex throw.
            ToolStripButton_cmbZoom.SelectedIndex = zoom_ - 1
        End Set
    End Property

#End Region

End Class
