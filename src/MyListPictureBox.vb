''' <summary>
''' Paints its image itself: the whole control is filled with BackColor, then an image that fits is
''' drawn at natural size and centred. An image wider or taller than the control is stretched to
''' fill it, and its aspect ratio is not kept. The styles turn on double buffering and a full
''' repaint on each resize.
''' </summary>
Public Class MyListPictureBox
    Inherits PictureBox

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
        Dim GR As Graphics = e.Graphics

        Dim brushData As New SolidBrush(BackColor)

        GR.FillRectangle(brushData, New Rectangle(0, 0, Me.Width, Me.Height))
        Dim imageRect As Rectangle
        If Not Image Is Nothing Then
            ' A 32 x 32 image in a 48 x 48 box starts at (8, 8). CInt rounds halves to even, so a
            ' 31-wide image in 48 starts at 8, with 8.5 rounding down.
            If Me.Width >= Image.Width AndAlso Me.Height >= Image.Height Then
                imageRect = New Rectangle(CInt((Me.Width - Image.Width) / 2), _
                                     CInt((Me.Height - Image.Height) / 2), _
                                     Image.Width, _
                                     Image.Height)
                e.Graphics.DrawImage(Image, imageRect)
            Else
                imageRect = New Rectangle(0, 0, Me.Width, Me.Height)
                e.Graphics.DrawImage(Image, imageRect, 0, 0, Image.Width, Image.Height, GraphicsUnit.Pixel)

            End If
        End If
    End Sub
End Class
