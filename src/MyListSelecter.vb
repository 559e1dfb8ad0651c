' Draws the selection frame of a list item. When Selected is true, a 5-pixel frame in FrameColor
' is drawn inside the control's edges; otherwise the control is cleared to BackColor. Setting
' Selected invalidates and updates the control, so it repaints straight away, while a new
' FrameColor shows only at the next repaint.
Imports System.Drawing.Drawing2D

Public Class MyListSelecter
    Inherits PictureBox

    Private selected_ As Boolean = False
    Private framecolor_ As Color = Color.Blue

    Public Property Selected As Boolean
        Get
            Return selected_
        End Get
        Set(value As Boolean)
            selected_ = value
            Me.Invalidate()
            Me.Update()
        End Set
    End Property

    Public Property FrameColor As Color
        Get
            Return framecolor_
        End Get
        Set(value As Color)
            framecolor_ = value
        End Set
    End Property

    Sub New()
        MyBase.New()
        Me.SetStyle(ControlStyles.UserPaint, True)
        Me.SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.UserMouse, True)
        Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
        Me.UpdateStyles()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)


        If Selected Then

            Dim pn As New Pen(FrameColor)
            pn.Width = 5
            pn.Alignment = PenAlignment.Inset
            ' With inset alignment the pen's width lies inside the rectangle, so the frame grows
            ' inward from the edges.
            e.Graphics.DrawRectangle(pn, New Rectangle(0, 0, Me.Width - 2, Me.Height - 2))
        Else
            e.Graphics.Clear(BackColor)
        End If
    End Sub
End Class
