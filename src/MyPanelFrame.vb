''' <summary>
''' The crop frame of the image dialog: a LineWidth-wide frame in LineColor. The form moves it
''' in its mouse handlers; the frame only keeps the drag state.
''' </summary>
Public Class MyPanelFrame
    Inherits Panel

    Public Property Draging As Boolean
    Public Property DragLocationDiff As Point
    Public Property LineColor As Color = Color.Lime
    Public Property LineWidth As Integer = 10

    Public Sub New()
        Me.SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.SupportsTransparentBackColor, True)
    End Sub

    ''' <summary>
    ''' The ring the form gives is rebuilt with Exclude, so the picture shows inside the frame
    ''' (a two-rectangle path gives no hole under Mono).
    ''' </summary>
    Public Shadows Property Region As Region
        Get
            Return MyBase.Region
        End Get
        Set(ByVal value As Region)
            Dim rg As New Region(New Rectangle(0, 0, Width, Height))
            rg.Exclude(New Rectangle(LineWidth, LineWidth, Width - LineWidth * 2, Height - LineWidth * 2))
            MyBase.Region = rg
        End Set
    End Property

    ''' <summary>Places the frame in the middle of a width x height area and paints it.</summary>
    Public Sub init(ByVal width As Integer, ByVal height As Integer)
        Me.Location = New Point(Math.Max(0, (width - Me.Width) \ 2), Math.Max(0, (height - Me.Height) \ 2))
        PaintP()
    End Sub

    Public Sub PaintP()
        Me.Invalidate()
        Me.Update()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        'The pen is centred on the rectangle (libgdiplus ignores PenAlignment.Inset)
        Using p As New Pen(LineColor, LineWidth)
            e.Graphics.DrawRectangle(p, LineWidth / 2.0F, LineWidth / 2.0F, Width - LineWidth, Height - LineWidth)
        End Using
        MyBase.OnPaint(e)
    End Sub
End Class
