''' <summary>
''' PictureBox that shows its BackColor, alpha included, over its BackgroundImage (a checkerboard).
''' </summary>
Public Class MyPicturebox
    Inherits PictureBox

    Public Sub New()
        Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)
    End Sub

    ''' <summary>
    ''' Turns on user painting, double buffering and resize redraw only when called, so a box that
    ''' never gets Init keeps the stock painting; UpdateStyles makes the new style bits take effect
    ''' at once.
    ''' </summary>
    Public Sub Init()
        Me.SetStyle(ControlStyles.UserPaint, True)
        Me.SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
        Me.UpdateStyles()
    End Sub

    ''' <summary>
    ''' Tiles the checkerboard across the whole client area first and then fills BackColor over it,
    ''' so a translucent BackColor tints the tiles instead of hiding them; with no background image
    ''' the base class paints as usual.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
        If Me.BackgroundImage Is Nothing Then
            MyBase.OnPaintBackground(e)
            Exit Sub
        End If
        Using tb As New TextureBrush(Me.BackgroundImage), b As New SolidBrush(Me.BackColor)
            e.Graphics.FillRectangle(tb, Me.ClientRectangle)
            e.Graphics.FillRectangle(b, Me.ClientRectangle)
        End Using
    End Sub
End Class

''' <summary>PictureBox whose owners paint it in Paint.</summary>
Public Class MyPictureboxP
    Inherits PictureBox

    ''' <summary>
    ''' Takes the same painting styles as Init at construction time, except ResizeRedraw.
    ''' </summary>
    Public Sub New()
        Me.SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.SupportsTransparentBackColor, True)
        Me.UpdateStyles()
    End Sub
End Class

''' <summary>Field type of IconForm.MessageFilter.</summary>
Friend Class MessageFilter1
End Class
