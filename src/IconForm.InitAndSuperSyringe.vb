' Passes colours between the icon editing window and its tool windows. init stores the palette,
' current-colour and syringe windows that the other methods call, so it must run before them.
' SuperSyringe reads one pixel of the icon chosen by strCurrentIcon and sends its colour to the
' syringe window. UpdateCurrentColor pushes a chosen colour into the palette and current-colour
' windows, then repaints the canvas. For 1, 4 and 8 bit icons a pixel holds a palette index, for
' other depths a colour.
Imports System.Windows.Forms
Partial Friend Class IconForm
    Inherits System.Windows.Forms.Form

    Private Sub SuperSyringe(ByVal intColorLocation As Integer)
        Dim paletteColor As System.Drawing.Color
        Dim pixelColor As System.Drawing.Color
        Dim CurrentIcon As MyIcon

        CurrentIcon = Me.Icons.Item(Me.strCurrentIcon)
        ' A mask value of 1 marks a transparent pixel under the icon's AND mask, so nothing is
        ' picked and the syringe window keeps its previous colour.
        If CurrentIcon.getMaskData(intColorLocation) = 1 Then Exit Sub

        ' bitCount is an Object, so the comparisons below are late bound and compare its numeric
        ' value.
        Dim bitCount As Object = CurrentIcon.BIBitCnts
        If (bitCount = 1) OrElse _
            (bitCount = 4) OrElse (bitCount = 8) Then
            ' At these depths getIconColor returns a palette index, which is looked up for red,
            ' green and blue in turn. Alpha is fixed at 255.
            paletteColor = System.Drawing.Color.FromArgb(255, CurrentIcon.getPaletteRed(CurrentIcon.getIconColor(intColorLocation)), CurrentIcon.getPaletteGreen(CurrentIcon.getIconColor(intColorLocation)), CurrentIcon.getPaletteBlue(CurrentIcon.getIconColor(intColorLocation)))
            Me.frmSuperSyringeForm.SetColor(paletteColor)
        Else
            ' At other depths getIconColor returns the colour itself, which is copied along with
            ' its own alpha.
            pixelColor = System.Drawing.Color.FromArgb(CType(CurrentIcon.getIconColor(intColorLocation), System.Drawing.Color).A, CType(CurrentIcon.getIconColor(intColorLocation), System.Drawing.Color).R, CType(CurrentIcon.getIconColor(intColorLocation), System.Drawing.Color).G, CType(CurrentIcon.getIconColor(intColorLocation), System.Drawing.Color).B)
            Me.frmSuperSyringeForm.SetColor(pixelColor)
        End If
        CurrentIcon = Nothing
    End Sub

    Friend Sub UpdateCurrentColor(ByVal clr As System.Drawing.Color)
        Dim newColor As System.Drawing.Color
        Dim CurrentIcon As MyIcon
        Dim bitCount As Object

        CurrentIcon = Me.Icons.Item(Me.strCurrentIcon)
        bitCount = CurrentIcon.BIBitCnts
        If (bitCount = 1) OrElse _
            (bitCount = 4) OrElse (bitCount = 8) Then
            ' Alpha is forced to 255 before the colour replaces palette slot CurrentColorNo, so a
            ' palette entry never gets partial transparency from here.
            newColor = System.Drawing.Color.FromArgb(255, clr.R, clr.G, clr.B)
            Me.frmColorPalette.setPaletteColor(CurrentIcon.CurrentColorNo, newColor)
            Me.frmCurrentColorForm.CurrentColor = newColor
            Me.frmCurrentColorForm.ChangeCurrentColor(Me.frmCurrentColorForm.CurrentColor.A, Me.frmCurrentColorForm.CurrentColor.R, Me.frmCurrentColorForm.CurrentColor.G, Me.frmCurrentColorForm.CurrentColor.B)
            Me.frmCurrentColorForm.setCurrentColorHSV(Me.frmCurrentColorForm.CurrentColor.A, Me.frmCurrentColorForm.CurrentColor.R, Me.frmCurrentColorForm.CurrentColor.G, Me.frmCurrentColorForm.CurrentColor.B)
        Else
            Me.frmCurrentColorForm.ChangeCurrentColor(clr.A, clr.R, clr.G, clr.B)
            Me.frmCurrentColorForm.setCurrentColorHSV(clr.A, clr.R, clr.G, clr.B)
            Me.frmCurrentColorForm.Color_Change(clr, False, True)
        End If
        If Me.boUsingFont = True Then
            Me.MyPanel2.Invalidate()
            Me.MyPanel2.Update()
        End If

        ' call paint event
        My.Forms.MainForm.CmdPaintTool = 0
        ' Update paints synchronously, so the paint handler runs while CmdPaintTool is still 0.
        ' The tool value is restored only after that paint ends.
        Me.MyPanel1.Invalidate()
        Me.MyPanel1.Update()
        My.Forms.MainForm.CmdPaintTool = Module1.BaseEnum.PaintTool.PaintTool

        CurrentIcon = Nothing
    End Sub

    ''' <summary>
    ''' Keeps the tool windows, sets the start zoom and, for a new icon (number 0 or more), the
    ''' untitled caption that the close prompt tests.
    ''' </summary>
    Friend Sub init(ByVal frmColorPaletteForm As ColorPaletteForm, ByVal frmCurrentColor As CurrentColorForm, ByVal frmSuperSyringe As SuperSyringeForm, ByVal intNewIconNo As Integer)
        frmColorPalette = frmColorPaletteForm
        frmCurrentColorForm = frmCurrentColor
        frmSuperSyringeForm = frmSuperSyringe
        Zoom = 8
        DisplayGrid = MainForm.ToolStripMenuItem_Grid.Checked
        If intNewIconNo >= 0 Then
            Me.Text = "無題 -（新規アイコン）-" & intNewIconNo
        End If
    End Sub

    Private Sub IconForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.MyPanel1.Init()
        Me.MyPanel2.Init()

        ' Set 2. panel as child of 1. panel
        Me.MyPanel2.Parent = Me.MyPanel1
        Me.Loaded = True
        ' A loader that called init before the window was loaded gets its canvas laid out here.
        ToolStripButton_cmbZoom_SelectedIndexChanged(Me, e)
    End Sub
End Class
