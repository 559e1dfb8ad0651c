' A user control that lays out bitmap thumbnails in a flow panel and tracks which of them are
' selected. AddPicture wraps each bitmap in a picture box that knows its position in the list and
' holds a reference back to this control. A click on a picture reports its index and its state
' before the click to the control, which applies the selection mode. In single mode the control
' clears every picture and then selects the clicked one; in any other mode it toggles that
' picture. Setting a picture's selection repaints it at once, and a selected picture gets a
' translucent cyan overlay.
Imports System.Drawing.Drawing2D
Public Class MyListItem2

    Inherits System.Windows.Forms.UserControl
    Dim Pictures() As MyListPicture
    Dim PictureCount As Integer = 0
    ''' <summary>
    ''' These fields mirror the panel's settings, so each property getter returns the value that was
    ''' last assigned.
    ''' </summary>
    Private flowdirection_ As FlowDirection
    Private flppadding_ As Padding
    Dim selectoption_ As enmSelectOption = enmSelectOption.One
    Public Sub New()

        ' この呼び出しは Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        flowdirection_ = FlowLayoutPanel1.FlowDirection
        ' The fields are seeded from the designer values after InitializeComponent, so the getters
        ' match the panel before any setter has run.
        flppadding_ = FlowLayoutPanel1.Padding
    End Sub
    <System.ComponentModel.Category("表示")> _
    Public Property FlowDirection() As FlowDirection
        Get
            Return flowdirection_
        End Get
        Set(ByVal Value As FlowDirection)
            flowdirection_ = Value
            FlowLayoutPanel1.FlowDirection = Value
        End Set
    End Property
    <System.ComponentModel.Category("表示")> _
    Public Property FLPPadding() As Padding
        Get
            Return Me.flppadding_
        End Get
        Set(ByVal Value As Padding)
            Me.flppadding_ = Value
            Me.FlowLayoutPanel1.Padding = Value
        End Set
    End Property
    Friend Sub AddPicture(ByVal bmpPic As Bitmap)
        ' PictureCount is the item count, and the array grows by one slot per call.
        PictureCount = PictureCount + 1
        ' ReDim Preserve copies the array on each call, so the picture's slot, its index and its
        ' order in the panel all stay equal.
        ReDim Preserve Pictures(PictureCount - 1)
        Pictures(PictureCount - 1) = New MyListPicture(Me, PictureCount - 1)
        Pictures(PictureCount - 1).SetImage(bmpPic)
        Pictures(PictureCount - 1).index = PictureCount - 1
        Me.FlowLayoutPanel1.Controls.Add(Pictures(PictureCount - 1))
    End Sub
    Friend Property SelectOption() As enmSelectOption
        Get
            Return selectoption_
        End Get
        Set(ByVal Value As enmSelectOption)
            selectoption_ = Value
        End Set
    End Property
    Friend ReadOnly Property SelectedIndex() As Integer
        Get
            If SelectOption = enmSelectOption.One Then
                Dim I As Integer
                ' This returns the first selected slot. SelectItem keeps at most one picture
                ' selected while the control is in single mode.
                For I = 0 To UBound(Me.Pictures)
                    If Me.Pictures(I).Selected Then
                        Return I
                    End If
                Next
                Return -1
            Else
                ' Only single mode reports a position; any other mode, or no selection, gives -1.
                Return -1
            End If
        End Get
    End Property
    ''' <summary>
    ''' In single mode boSelect is ignored. The index must be an existing slot, or the indexer
    ''' throws.
    ''' </summary>
    Friend Sub SelectItem(ByVal index As Integer, Optional ByVal boSelect As Boolean = True)
        If Me.selectoption_ = enmSelectOption.One Then
            Dim I As Integer = 0
            For I = 0 To UBound(Me.Pictures)
                Me.Pictures(I).Selected = False
            Next
            Me.Pictures(index).Selected = True
        Else
            Me.Pictures(index).Selected = boSelect
        End If
    End Sub
    Friend Sub MyListItemClick(ByVal indx As Integer, ByVal selected As Boolean)
        If SelectOption = enmSelectOption.One Then
            ' Clicking a picture that is already selected does nothing in single mode, so a click
            ' can't clear the only selection.
            If selected Then
                Return
            End If
            SelectItem(indx, True)
        Else
            ' selected is the picture's state before the click, so the click toggles it.
            SelectItem(indx, Not selected)
        End If
    End Sub
End Class
Friend Class MyListPicture
    Inherits PictureBox

    Dim Pic As Bitmap
    Private selected_ As Boolean = False
    Friend index As Integer = 0
    Private selectedoption_ As enmSelectOption = enmSelectOption.One
    Private ParentControl As MyListItem2
    Public Sub New(ByRef prmParent As MyListItem2, ByVal indx As Integer)
        MyBase.New()
        ' UserPaint lets OnPaint draw the bitmap itself, and double buffering stops flicker.
        ' SupportsTransparentBackColor must be set before BackColor is set to Transparent.
        SetStyle(ControlStyles.UserPaint, True)
        Me.SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
        UpdateStyles()
        Me.BackColor = Color.Transparent
        Me.ParentControl = prmParent
        index = indx
        Me.Margin = New Padding(0)
        Me.Padding = New Padding(0)
    End Sub
    Friend Sub SetImage(ByVal bmp As Bitmap)
        If Pic IsNot Nothing Then
            Pic.Dispose()
        End If
        ' The bitmap is cloned so the caller can dispose its own copy. Any earlier clone is
        ' disposed first, and the box is sized to the image.
        Pic = CType(bmp.Clone, Bitmap)
        Me.Width = Pic.Width
        Me.Height = Pic.Height
    End Sub
    Public Sub ForcePaint()

        ' OnPaint Eventを起こします
        Dim g As Graphics = Me.CreateGraphics()
        ' OnPaint is called directly on a CreateGraphics surface, so the change is drawn at once
        ' instead of waiting for an invalidate.
        OnPaint(New PaintEventArgs(g, New Rectangle(0, 0, Me.Width, Me.Height)))
        g.Dispose()

    End Sub
    Public Property Selected() As Boolean
        Get
            Return selected_
        End Get
        Set(ByVal Value As Boolean)
            selected_ = Value
            Me.ForcePaint()
        End Set
    End Property

    Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
        MyBase.OnClick(e)
        ' This passes the state before the click, and the parent decides the new state.
        ParentControl.MyListItemClick(Me.index, Me.selected_)

    End Sub
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

        ' SetImage must have run before the first paint, because Pic is drawn here.
        e.Graphics.DrawImage(Me.Pic, New Point(0, 0))

        If Me.selected_ Then
            e.Graphics.CompositingMode = Drawing2D.CompositingMode.SourceOver
            ' An alpha of 128 blends the cyan half over the image, and SourceOver keeps the
            ' picture visible through it.
            Using br As New SolidBrush(Color.FromArgb(128, 0, 255, 255))
                e.Graphics.FillRectangle(br, New Rectangle(0, 0, Me.Width, Me.Height))
            End Using
        End If
    End Sub

End Class
