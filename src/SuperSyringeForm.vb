' Holds seven colour slots, backed by picture boxes, and a marker control (SelectedPic) that
' highlights one slot, working in one of two modes. In get mode, hovering a slot selects it and
' turns the marker red, and clicking sends that slot's colour to the CurrentColorForm and
' refreshes the active IconForm. In any other mode, clicking a slot selects it, and SetColor then
' stores a colour into that slot. The Load handler fills Syringe and the slot indices, and init
' must supply the CurrentColorForm before get-mode clicks have any effect.
Partial Class SuperSyringeForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Seven entries, indices 0 to 6, filled in the Load handler, so they are Nothing until the
    ''' form has loaded.
    ''' </summary>
    Friend Syringe(6) As MyPicturebox
    ''' <summary>
    ''' Index into Syringe, taken from the Tag of the hovered or clicked slot.
    ''' </summary>
    Friend SelectedSyringeNo As Integer = 0
    Private SyringeMode As enmSyringeMode = enmSyringeMode.ModeGet

    Private frmCurrentColorForm As CurrentColorForm

    ''' <summary>
    ''' Until this runs, get-mode clicks are ignored by the Nothing check in the click handler.
    ''' </summary>
    Friend Sub init(ByRef ccf As CurrentColorForm)
        Me.frmCurrentColorForm = ccf
    End Sub

    Friend Sub SetSyringeMode(ByVal mode As enmSyringeMode)
        Me.SyringeMode = mode

        ' The marker takes the control colour in get mode, so it shows only while hovering, and
        ' stays blue in other modes to mark the chosen slot.
        Select Case mode
            Case enmSyringeMode.ModeGet
                Me.SelectedPic.BackColor = Drawing.SystemColors.Control
            Case Else
                Me.SelectedPic.BackColor = Drawing.Color.Blue
        End Select
        ' Invalidate followed by Update repaints the marker at once instead of waiting for the
        ' message loop.
        Me.SelectedPic.Invalidate()
        Me.SelectedPic.Update()
    End Sub

    Friend Sub SetColor(ByVal clr As Color)
        Me.Syringe(Me.SelectedSyringeNo).BackColor = clr
    End Sub
    Private Sub SuperSyringe_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Each Tag holds the slot's index, which the hover and click handlers copy into
        ' SelectedSyringeNo.
        Me.MyPicturebox1.Tag = 0
        Me.MyPicturebox2.Tag = 1
        Me.MyPicturebox3.Tag = 2
        Me.MyPicturebox4.Tag = 3
        Me.MyPicturebox5.Tag = 4
        Me.MyPicturebox6.Tag = 5
        Me.MyPicturebox7.Tag = 6


        Me.Syringe(0) = Me.MyPicturebox1
        Me.Syringe(1) = Me.MyPicturebox2
        Me.Syringe(2) = Me.MyPicturebox3
        Me.Syringe(3) = Me.MyPicturebox4
        Me.Syringe(4) = Me.MyPicturebox5
        Me.Syringe(5) = Me.MyPicturebox6
        Me.Syringe(6) = Me.MyPicturebox7

        For i As Integer = 0 To 6
            ' Every slot starts as opaque black.
            Me.Syringe(i).BackColor = Color.FromArgb(255, 0, 0, 0)
        Next
    End Sub

    Private Sub MyPicturebox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyPicturebox1.Click, MyPicturebox2.Click, MyPicturebox3.Click, MyPicturebox4.Click, MyPicturebox5.Click, MyPicturebox6.Click, MyPicturebox7.Click
        If Me.SyringeMode = enmSyringeMode.ModeGet Then
            With CType(sender, MyPicturebox)
                ' Nothing happens without an active MDI child or a CurrentColorForm from init.
                If MainForm.ActiveMdiChild IsNot Nothing AndAlso Me.frmCurrentColorForm IsNot Nothing Then
                    With CType(MainForm.ActiveMdiChild, IconForm)
                        ' フォーカスを現在の色画面に移動 (the transparent slot is left)
                        Me.frmCurrentColorForm.selectCurrentColor()
                        ' When the icon has no alpha, the slot colour is made opaque, so
                        ' ARGB(128,10,20,30) is passed as (255,10,20,30).
                        If .SupportsAlpha = True Then
                            Me.frmCurrentColorForm.Color_Change(CType(sender, MyPicturebox).BackColor, True, True)
                        Else
                            With CType(sender, MyPicturebox)
                                Me.frmCurrentColorForm.Color_Change(Color.FromArgb(255, .BackColor.R, .BackColor.G, .BackColor.B), True, True)
                            End With
                        End If
                        ' The icon form refreshes these three after the colour change.
                        .RedoUndo()
                        .SetMultiIconView()
                        .SetPreview()
                    End With
                End If
            End With
        Else
            With CType(sender, MyPicturebox)
                Me.SelectedSyringeNo = .Tag
                ' The marker sits 4 pixels left of the slot so it frames it.
                Me.SelectedPic.Left = .Left - 4
            End With
        End If
    End Sub

    Private Sub MyPicturebox_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyPicturebox1.MouseEnter, MyPicturebox2.MouseEnter, MyPicturebox3.MouseEnter, MyPicturebox4.MouseEnter, MyPicturebox5.MouseEnter, MyPicturebox6.MouseEnter, MyPicturebox7.MouseEnter
        If Me.SyringeMode = enmSyringeMode.ModeGet Then
            With CType(sender, MyPicturebox)
                Me.SelectedSyringeNo = .Tag
                Me.SelectedPic.Left = .Left - 4
            End With

            Me.SelectedPic.BackColor = Drawing.Color.Red
            Me.SelectedPic.Invalidate()
            Me.SelectedPic.Update()
        End If
    End Sub
    Private Sub MyPicturebox_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyPicturebox1.MouseLeave, MyPicturebox2.MouseLeave, MyPicturebox3.MouseLeave, MyPicturebox4.MouseLeave, MyPicturebox5.MouseLeave, MyPicturebox6.MouseLeave, MyPicturebox7.MouseLeave
        If Me.SyringeMode = enmSyringeMode.ModeGet Then
            With CType(sender, MyPicturebox)
                ' Only get mode clears the marker here; other modes keep it on the selected slot.
                Me.SelectedPic.BackColor = Drawing.SystemColors.Control
                Me.SelectedPic.Invalidate()
                Me.SelectedPic.Update()
            End With
        End If
    End Sub
End Class
