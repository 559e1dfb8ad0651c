' A Panel whose painting is driven by its owner. Init turns on user painting with double buffering
' and resize redraw, and the Call helpers raise MouseUp or Paint directly.
Imports System.Drawing
Imports System.Windows.Forms

Public Class MyPanel
    Inherits Panel
#Region " パネル起動の初期化 "
    ''' <summary>
    ''' Must be called after construction; UpdateStyles applies the flags.
    ''' </summary>
    Public Sub Init()
        Me.SetStyle(ControlStyles.UserPaint, True)
        Me.SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.UserMouse, True)
        Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        Me.SetStyle(ControlStyles.Opaque, True)

        Me.SetStyle(ControlStyles.ResizeRedraw, True)
        Me.UpdateStyles()
    End Sub
#End Region
#Region " トランスペアレント親対応 "
    Friend Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
    End Sub
#End Region
#Region " マウスアップのCall "
    ''' <summary>
    ''' Synthesizes a single left-button release at x, y.
    ''' </summary>
    Friend Sub CallMouseUp(ByVal x As Integer, ByVal y As Integer)
        OnMouseUp(New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
    End Sub
#End Region
#Region " 描画のCall "
    Friend Sub CallPaint(ByVal clipRect As Rectangle)
        Dim pe As New PaintEventArgs(CreateGraphics, clipRect)

        OnPaint(pe)
        pe.Graphics.Dispose()
    End Sub
    ''' <summary>
    ''' Paints synchronously over the whole panel bounds with a Graphics from CreateGraphics, which
    ''' is disposed after OnPaint returns.
    ''' </summary>
    Friend Sub CallPaint()

        Dim pe As New PaintEventArgs(CreateGraphics, New Rectangle(0, 0, Width, Height))

        OnPaint(pe)
        pe.Graphics.Dispose()
    End Sub
#End Region
End Class
