' Handles the main form's toolbar buttons, Undo/Redo commands, drawing-tool selection, the icon
' list panel, the preview toggle and the multi-icon menus, always working against the active
' IconForm MDI child. Most toolbar buttons forward to the matching menu-item handler, so each
' command's logic lives in one place. Undo and Redo route through one private method each, which
' updates the child, re-reads its per-icon RedoUndo state to enable the buttons, then refreshes
' the shared palette and preview windows. Three flags set by FileAccessEnabled are read when the
' multi-icon menu and the context menu open, and decide their item states. The icon list panel is
' kept in step with the child's Icons collection by IconDataClear, IconDataSetIcons and
' IcontoView.
Partial Public Class MainForm
	Inherits System.Windows.Forms.Form

	Private Sub ToolStripButton_New_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton_New.Click
		' Forwards to the menu-item handler so the toolbar button and the menu share one code
		' path; the same pattern is used for Open, LoadFromImage, LoadFromClipBoard, Save and
		' SavetoHtml below.
		ToolStripMenuItem_New_Click(sender, New System.EventArgs)
	End Sub

	Private Sub ToolStripButton_Open_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton_Open.Click
		ToolStripMenuItem_Open_Click(sender, New System.EventArgs)
	End Sub

	Private Sub ToolStripButton_LoadFromImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton_LoadFromImage.Click
		ToolStripMenuItem_LoadFromImage_Click(sender, New System.EventArgs)
	End Sub

	Private Sub ToolStripButton_LoadFromClipBoard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton_LoadFromClipBoard.Click
		ToolStripMenuItem_LoadFromClipBoard_Click(sender, New System.EventArgs)
	End Sub

	Private Sub ToolStripButton_Save_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton_Save.Click
		ToolStripMenuItem_Save_Click(sender, New System.EventArgs)
	End Sub

	Private Sub ToolStripButton_SavetoHtml_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton_SavetoHtml.Click
		ToolStripMenuItem_SavetoHtml_Click(sender, New System.EventArgs)
	End Sub

	''' <summary>
	''' Flips the menu item's Checked state first and then calls its CheckedChanged handler
	''' directly, so the grid logic exists only in that handler and the menu item stays the single
	''' record of whether the grid is on.
	''' </summary>
	Private Sub ToolStripButton_Grid_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton_Grid.Click
		If Me.ToolStripMenuItem_Grid.Checked = True Then
			Me.ToolStripMenuItem_Grid.Checked = False
		Else
			Me.ToolStripMenuItem_Grid.Checked = True
		End If
		ToolStripMenuItem_Grid_CheckedChanged(sender, New System.EventArgs)
	End Sub

	''' <summary>
	''' The menu item and the toolbar button both call Undo; any exception is shown to the user in a
	''' message box with its text rather than being allowed to escape the event.
	''' </summary>
	Private Sub ToolStripMenuItem_Undo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_Undo.Click
		Try
			Undo()
		Catch ex As Exception
			MessageBox.Show("元に戻す機能で以下のエラーが発生しました。" & vbCrLf & ex.Message, "アプリケーションエラー", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
		End Try
	End Sub

	Private Sub ToolStripButton_Undo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton_Undo.Click
		Try
			Undo()
		Catch ex As Exception
			MessageBox.Show("元に戻す機能で以下のエラーが発生しました。" & vbCrLf & ex.Message, "アプリケーションエラー", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
		End Try
	End Sub

	''' <summary>
	''' Does nothing when no MDI child is open. The active child is cast to IconForm without a type
	''' check, so every MDI child is expected to be an IconForm.
	''' </summary>
	Private Sub Undo()
		If Not ActiveMdiChild Is Nothing Then
			' When the text-entry panel is visible, its pending text is undone first, before the
			' icon-level Undo runs.
			If DirectCast(Me.ActiveMdiChild, IconForm).MyPanel2.Visible Then
				DirectCast(Me.ActiveMdiChild, IconForm).TextUndo()
			End If
			Dim w_ActiveForm As IconForm = DirectCast(Me.ActiveMdiChild, IconForm)
			w_ActiveForm.Undo()
			' Undo history is kept per icon, keyed by strCurrentIcon. The Undo controls are
			' enabled only while that icon's RedoUndo still reports more steps to undo.
			Dim NowRedoUndo As RedoUndo = DirectCast(w_ActiveForm.colRedoUndo.Item(w_ActiveForm.strCurrentIcon), RedoUndo)
			Me.ToolStripButton_Undo.Enabled = NowRedoUndo.UndoEnabled
			Me.ToolStripMenuItem_Undo.Enabled = NowRedoUndo.UndoEnabled
			NowRedoUndo = Nothing
			w_ActiveForm = Nothing

			' A step has just been undone, so there is now something to redo, and Redo is enabled
			' without consulting RedoUndo.
			Me.ToolStripMenuItem_Redo.Enabled = True
			Me.ToolStripButton_Redo.Enabled = True

			Dim w_Form As IconForm = DirectCast(Me.ActiveMdiChild, IconForm)
			Dim w_MyIcon As MyIcon = DirectCast(w_Form.Icons.Item(w_Form.strCurrentIcon), MyIcon)
			' Undo can restore a different palette, so the palette window is reloaded from the
			' current icon and repainted at once with Invalidate followed by Update.
			frmColorPaletteForm.MyPalette1.setPalette(w_MyIcon.getPalette, DirectCast(Me.ActiveMdiChild, IconForm).CurrentColorNo)
			w_MyIcon = Nothing
			w_Form = Nothing
			frmColorPaletteForm.MyPalette1.Invalidate()
			frmColorPaletteForm.MyPalette1.Update()

			' The preview is refreshed only while the preview menu item is checked and the preview
			' window exists.
			If Me.ToolStripMenuItem_Preview.Checked = True AndAlso frmPreviewForm IsNot Nothing Then
				Dim w_Form2 As IconForm = DirectCast(Me.ActiveMdiChild, IconForm)
				frmPreviewForm.SetNewImage(DirectCast(w_Form2.Icons.Item(w_Form2.strCurrentIcon), MyIcon).bmpBuffer)
				w_Form2 = Nothing
			End If
		End If
	End Sub

	Private Sub ToolStripMenuItem_Redo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_Redo.Click
		Try
			Redo()
		Catch ex As Exception
			MessageBox.Show("やり直し機能で以下のエラーが発生しました。" & vbCrLf & ex.Message, "アプリケーションエラー", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
		End Try
	End Sub

	Private Sub ToolStripButton_Redo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton_Redo.Click
		Try
			Redo()
		Catch ex As Exception
			MessageBox.Show("やり直し機能で以下のエラーが発生しました。" & vbCrLf & ex.Message, "アプリケーションエラー", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
		End Try
	End Sub

	''' <summary>
	''' Mirrors Undo: it redoes the step, sets Redo's enabled state from the current icon's
	''' RedoUndo, enables Undo unconditionally, then reloads the palette and the preview.
	''' </summary>
	Private Sub Redo()
		If Not IsNothing(ActiveMdiChild) Then
			If DirectCast(Me.ActiveMdiChild, IconForm).MyPanel2.Visible Then
				DirectCast(Me.ActiveMdiChild, IconForm).TextUndo()
			End If
			Dim w_ActiveForm As IconForm = DirectCast(Me.ActiveMdiChild, IconForm)
			w_ActiveForm.Redo()
			Dim NowRedoUndo As RedoUndo = DirectCast(w_ActiveForm.colRedoUndo.Item(w_ActiveForm.strCurrentIcon), RedoUndo)
			Me.ToolStripButton_Redo.Enabled = NowRedoUndo.RedoEnabled
			Me.ToolStripMenuItem_Redo.Enabled = NowRedoUndo.RedoEnabled
			NowRedoUndo = Nothing
			w_ActiveForm = Nothing

			Me.ToolStripMenuItem_Undo.Enabled = True
			Me.ToolStripButton_Undo.Enabled = True

			Dim w_Form As IconForm = DirectCast(Me.ActiveMdiChild, IconForm)
			frmColorPaletteForm.MyPalette1.setPalette(DirectCast(w_Form.Icons.Item(w_Form.strCurrentIcon), MyIcon).getPalette, w_Form.CurrentColorNo)
			w_Form = Nothing
			frmColorPaletteForm.MyPalette1.Invalidate()
			frmColorPaletteForm.MyPalette1.Update()

			If Me.ToolStripMenuItem_Preview.Checked = True AndAlso frmPreviewForm IsNot Nothing Then
				Dim w_Form2 As IconForm = DirectCast(Me.ActiveMdiChild, IconForm)
				frmPreviewForm.SetNewImage(DirectCast(w_Form2.Icons.Item(w_Form2.strCurrentIcon), MyIcon).bmpBuffer)
				w_Form2 = Nothing
			End If
		End If
	End Sub

	''' <summary>
	''' Each drawing-tool button follows the same sequence. It commits any visible text entry with
	''' TextSet, clears the previously checked toolbar button, gives every child's drawing panel a
	''' cross cursor, and puts the syringe window in ModeGet. It then stores the tool's code in
	''' CmdPaintTool and checks its own button.
	''' </summary>
	Private Sub ToolStripButton_Line_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton_Line.Click
		If Not IsNothing(Me.ActiveMdiChild) Then
			If DirectCast(Me.ActiveMdiChild, IconForm).MyPanel2.Visible Then
				DirectCast(Me.ActiveMdiChild, IconForm).TextSet()
			End If
		End If
		Dim w_ToolStrip As ToolStripButton
		' Exits after the first checked button it finds, so this relies on at most one toolbar
		' button being checked at a time, which each tool handler maintains by checking only its
		' own button.
		For Each w_ToolStrip In Me.ToolStrip1.Items
			If w_ToolStrip.Checked Then
				w_ToolStrip.Checked = False
				Exit For
			End If
		Next
		Dim w_Form As IconForm
		For Each w_Form In Me.MdiChildren
			w_Form.MyPanel1.Cursor = Cursors.Cross
		Next

		frmSuperSyringeForm.SetSyringeMode(enmSyringeMode.ModeGet)

		' The paint code is read through CmdPaintTool elsewhere; the codes used here are 8 for
		' Line, 11 for Square, 12 for SquareFill, 13 for Circle, 14 for CircleFill and 15 for
		' Text.
		Me.CmdPaintTool = 8
		Me.ToolStripButton_Line.Checked = True
	End Sub

	Private Sub ToolStripButton_Square_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton_Square.Click

		If Not IsNothing(Me.ActiveMdiChild) Then
			If DirectCast(Me.ActiveMdiChild, IconForm).MyPanel2.Visible Then
				DirectCast(Me.ActiveMdiChild, IconForm).TextSet()
			End If
		End If
		Dim w_ToolStrip As ToolStripButton
		For Each w_ToolStrip In Me.ToolStrip1.Items
			If w_ToolStrip.Checked Then
				w_ToolStrip.Checked = False
				Exit For
			End If
		Next
		Dim w_Form As IconForm
		For Each w_Form In Me.MdiChildren
			w_Form.MyPanel1.Cursor = Cursors.Cross
		Next

		frmSuperSyringeForm.SetSyringeMode(enmSyringeMode.ModeGet)

		Me.CmdPaintTool = 11
		Me.ToolStripButton_Square.Checked = True

	End Sub

	Private Sub ToolStripButton_Circle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton_Circle.Click
		If Not IsNothing(Me.ActiveMdiChild) Then
			If DirectCast(Me.ActiveMdiChild, IconForm).MyPanel2.Visible Then
				DirectCast(Me.ActiveMdiChild, IconForm).TextSet()
			End If
		End If
		Dim w_ToolStrip As ToolStripButton
		For Each w_ToolStrip In Me.ToolStrip1.Items
			If w_ToolStrip.Checked Then
				w_ToolStrip.Checked = False
				Exit For
			End If
		Next
		Dim w_Form As IconForm
		For Each w_Form In Me.MdiChildren
			w_Form.MyPanel1.Cursor = Cursors.Cross
		Next

		frmSuperSyringeForm.SetSyringeMode(enmSyringeMode.ModeGet)

		Me.CmdPaintTool = 13
		Me.ToolStripButton_Circle.Checked = True
	End Sub

	Private Sub ToolStripButton_CircleFill_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton_CircleFill.Click
		If Not IsNothing(Me.ActiveMdiChild) Then
			If DirectCast(Me.ActiveMdiChild, IconForm).MyPanel2.Visible Then
				DirectCast(Me.ActiveMdiChild, IconForm).TextSet()
			End If
		End If
		Dim w_ToolStrip As ToolStripButton
		For Each w_ToolStrip In Me.ToolStrip1.Items
			If w_ToolStrip.Checked Then
				w_ToolStrip.Checked = False
				Exit For
			End If
		Next
		Dim w_Form As IconForm
		For Each w_Form In Me.MdiChildren
			w_Form.MyPanel1.Cursor = Cursors.Cross
		Next

		frmSuperSyringeForm.SetSyringeMode(enmSyringeMode.ModeGet)

		Me.CmdPaintTool = 14
		Me.ToolStripButton_CircleFill.Checked = True

	End Sub

	Private Sub ToolStripButton_SquareFill_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton_SquareFill.Click
		If Not IsNothing(Me.ActiveMdiChild) Then
			If DirectCast(Me.ActiveMdiChild, IconForm).MyPanel2.Visible Then
				DirectCast(Me.ActiveMdiChild, IconForm).TextSet()
			End If
		End If
		Dim w_ToolStrip As ToolStripButton
		For Each w_ToolStrip In Me.ToolStrip1.Items
			If w_ToolStrip.Checked Then
				w_ToolStrip.Checked = False
				Exit For
			End If
		Next
		Dim w_Form As IconForm
		For Each w_Form In Me.MdiChildren
			w_Form.MyPanel1.Cursor = Cursors.Cross
		Next

		frmSuperSyringeForm.SetSyringeMode(enmSyringeMode.ModeGet)

		Me.CmdPaintTool = 12
		Me.ToolStripButton_SquareFill.Checked = True

	End Sub

	''' <summary>
	''' Unlike the other tools, this one does not call TextSet first, so any text being entered
	''' stays open when the Text tool is chosen again.
	''' </summary>
	Private Sub ToolStripButton_Text_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton_Text.Click
		Dim w_ToolStrip As ToolStripButton
		For Each w_ToolStrip In Me.ToolStrip1.Items
			If w_ToolStrip.Checked Then
				w_ToolStrip.Checked = False
				Exit For
			End If
		Next
		Dim w_Form As IconForm
		For Each w_Form In Me.MdiChildren
			w_Form.MyPanel1.Cursor = Cursors.Cross
		Next

		frmSuperSyringeForm.SetSyringeMode(enmSyringeMode.ModeGet)

		Me.CmdPaintTool = 15
		Me.ToolStripButton_Text.Checked = True

	End Sub


	''' <summary>
	''' Enables or disables the file toolbar buttons together. It also stores three flags: the
	''' multi-icon menu and ContextMenuStrip1 read theirs when they open, so their items are
	''' disabled as long as the flag is False.
	''' </summary>
	Friend Sub FileAccessEnabled(ByVal flg As Boolean)
		Me.ToolStripButton_New.Enabled = flg
		Me.ToolStripButton_Open.Enabled = flg
		Me.ToolStripButton_LoadFromImage.Enabled = flg
		Me.ToolStripButton_LoadFromClipBoard.Enabled = flg
		Me.ToolStripButton_Save.Enabled = flg
		Me.boToolStripMenuItem_MultiIconEnabled = flg
		Me.boContextMenuStrip1Enabled = flg
		Me.boToolStripMenuItemEnabled = flg
	End Sub

	''' <summary>
	''' Runs when an icon in the list panel is clicked. It commits pending text, then switches the
	''' active child to that icon only if the key differs from strLastIcon, so clicking the icon
	''' already shown does nothing.
	''' </summary>
	Private Sub MyFlowLayoutPanel1_ItemClick(ByVal keyname As String) Handles MyFlowLayoutPanel1.ItemClick

		If Not IsNothing(Me.ActiveMdiChild) Then

			If DirectCast(Me.ActiveMdiChild, IconForm).MyPanel2.Visible Then
				DirectCast(Me.ActiveMdiChild, IconForm).TextSet()
			End If

			Dim w_Form As IconForm = DirectCast(Me.ActiveMdiChild, IconForm)

			If w_Form.strLastIcon <> keyname Then
				Me.MyFlowLayoutPanel1.SelectedKey = keyname
				w_Form.IconChange(keyname)
			End If
		End If
	End Sub

	''' <summary>
	''' Walks the list panel's controls from the last index down to 0, so removing an item does not
	''' shift the indexes still to be visited. Only controls whose runtime type name is
	''' "MiroTo.MyListItem" are removed and disposed.
	''' </summary>
	Friend Sub IconDataClear()
		Dim w_MyListItem As Control
		For inti As Integer = Me.MyFlowLayoutPanel1.FlowLayoutPanel1.Controls.Count - 1 To 0 Step -1
			w_MyListItem = Me.MyFlowLayoutPanel1.FlowLayoutPanel1.Controls.Item(inti)
			If w_MyListItem.GetType.ToString = "MiroTo.MyListItem" Then
				Me.MyFlowLayoutPanel1.Controls.Remove(w_MyListItem)
				w_MyListItem.Dispose()
			End If
		Next

		' Invalidate followed by Update repaints the emptied panel at once instead of waiting for
		' the next paint message.
		Me.MyFlowLayoutPanel1.FlowLayoutPanel1.Invalidate()
		Me.MyFlowLayoutPanel1.FlowLayoutPanel1.Update()
	End Sub

	''' <summary>
	''' Adds one list item per icon, using the full IconFormatText as the item key. Layout is
	''' suspended during the adds so the panel lays out once, and the items are then sorted and
	''' strCurrentIcon is selected. Callers that add several sets can pass boRefresh False to skip
	''' the immediate repaint.
	''' </summary>
	Friend Sub IconDataSetIcons(ByRef icons As Collection, ByVal strCurrentIcon As String, Optional ByVal boRefresh As Boolean = True)
		Me.MyFlowLayoutPanel1.SuspendLayout()
		For inti As Integer = 1 To icons.Count
			Dim w_MyIcon As MyIcon = DirectCast(icons.Item(inti), MyIcon)
			' IconFormatText must contain " - " at least once, otherwise strTitle(1) is out of
			' range. For example, "A - B - C" splits into three parts and gives the two-line
			' caption "A" newline "B", with the third part dropped.
			Dim strTitle() As String = Split(w_MyIcon.IconFormatText, " - ")

			Me.MyFlowLayoutPanel1.Add(w_MyIcon.IconFormatText, w_MyIcon.bmpBuffer, strTitle(0) & vbCrLf & strTitle(1), False)
		Next
		Me.MyFlowLayoutPanel1.ResumeLayout()
		Me.MyFlowLayoutPanel1.Sort()

		Me.MyFlowLayoutPanel1.SelectedKey = strCurrentIcon

		If boRefresh Then
			Me.MyFlowLayoutPanel1.FlowLayoutPanel1.Invalidate()
			Me.MyFlowLayoutPanel1.FlowLayoutPanel1.Update()
		End If
	End Sub

	''' <summary>
	''' Refreshes one list thumbnail from the icon's bmpBuffer and repaints it at once. If no list
	''' item has that key, the call is silently ignored.
	''' </summary>
	Friend Sub IcontoView(ByVal strCurrentIconName As String, ByRef icon As MyIcon)
		If Me.MyFlowLayoutPanel1.FlowLayoutPanel1.Controls.ContainsKey(strCurrentIconName) Then
			Dim w_MyListItem As MyListItem = DirectCast(Me.MyFlowLayoutPanel1.FlowLayoutPanel1.Controls.Item(strCurrentIconName), MyListItem)
			w_MyListItem.ListPicture = icon.bmpBuffer
			w_MyListItem.Invalidate()
			w_MyListItem.Update()
			w_MyListItem = Nothing
		End If
	End Sub

	Private Sub ToolStripMenuItem_AddNewIcon_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_AddNewIcon.Click
		Try
			If Not Me.ActiveMdiChild Is Nothing Then
				Me.IconNew(DirectCast(Me.ActiveMdiChild, IconForm))
			End If
		Catch ex As Exception
			MessageBox.Show("新規アイコンの追加で以下のエラーが発生しました。" & vbCrLf & ex.Message, "アプリケーションエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
		End Try
	End Sub

	Private Sub ToolStripMenuItem_DeleteIcon_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_DeleteIcon.Click

		Try

			If Not Me.ActiveMdiChild Is Nothing Then
				Me.IconDelete(DirectCast(Me.ActiveMdiChild, IconForm), True)
			End If
		Catch ex As Exception
			MessageBox.Show("アイコンの削除で以下のエラーが発生しました。" & vbCrLf & ex.Message, "アプリケーションエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
		End Try

	End Sub

	''' <summary>
	''' Runs on MouseDown and on MouseEnter so the submenu's item states are recomputed just before
	''' it can be used, rather than being kept up to date continuously.
	''' </summary>
	Private Sub ToolStripMenuItem_MultiIcon_MouseDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_MultiIcon.MouseDown, ToolStripMenuItem_MultiIcon.MouseEnter
		If Me.boToolStripMenuItem_MultiIconEnabled = False Then
			ToolStripMenuItem_AddNewIcon.Enabled = False
			Me.ToolStripMenuItem_AddNewIconFile.Enabled = False
			Me.ToolStripMenuItem_AddNewIconImage.Enabled = False
			Me.ToolStripMenuItem_AddNewIconClipBoard.Enabled = False
			Me.ToolStripMenuItem_DeleteIcon.Enabled = False
		Else
			If Not Me.ActiveMdiChild Is Nothing Then
				ToolStripMenuItem_AddNewIcon.Enabled = True
				Me.ToolStripMenuItem_AddNewIconFile.Enabled = True
				Me.ToolStripMenuItem_AddNewIconImage.Enabled = True
				' The clipboard item is enabled only while the clipboard currently holds an image.
				If Clipboard.ContainsImage Then
					Me.ToolStripMenuItem_AddNewIconClipBoard.Enabled = True
				Else
					Me.ToolStripMenuItem_AddNewIconClipBoard.Enabled = False
				End If
				Dim w_ActiveIconForm As IconForm = DirectCast(Me.ActiveMdiChild, IconForm)
				' Delete is offered only when the active document has two or more icons, so the
				' menu never lets its last icon be removed.
				If w_ActiveIconForm.Icons.Count >= 2 Then
					Me.ToolStripMenuItem_DeleteIcon.Enabled = True
				Else
					Me.ToolStripMenuItem_DeleteIcon.Enabled = False
				End If
				w_ActiveIconForm = Nothing
			Else
				ToolStripMenuItem_AddNewIcon.Enabled = False
				Me.ToolStripMenuItem_AddNewIconFile.Enabled = False
				Me.ToolStripMenuItem_AddNewIconImage.Enabled = False
				Me.ToolStripMenuItem_AddNewIconClipBoard.Enabled = False
				Me.ToolStripMenuItem_DeleteIcon.Enabled = False
			End If
		End If
	End Sub

	Private Sub ToolStripMenuItem_MultiIconView_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_MultiIconView.CheckedChanged
		If Me.ToolStripMenuItem_MultiIconView.Checked = True Then
			Me.MyFlowLayoutPanel1.Visible = True
		Else
			Me.MyFlowLayoutPanel1.Visible = False
		End If
	End Sub

	''' <summary>
	''' Switches the actual-size preview on and off. Every icon window and the current-colour
	''' window share the one preview window.
	''' </summary>
	Private Sub ToolStripMenuItem_Preview_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_Preview.Click
		' Turning the preview off hides the window rather than closing it, so it can be shown
		' again. A new PreviewForm is created only when none exists or the old one was disposed.
		Me.ToolStripMenuItem_Preview.Checked = Not Me.ToolStripMenuItem_Preview.Checked
		If Not Me.ToolStripMenuItem_Preview.Checked Then
			If frmPreviewForm IsNot Nothing Then frmPreviewForm.Hide()
		ElseIf Me.ActiveMdiChild IsNot Nothing Then
			If frmPreviewForm Is Nothing OrElse frmPreviewForm.IsDisposed Then
				frmPreviewForm = New PreviewForm
			End If
			' The same preview instance is handed to every open IconForm and to the current-colour
			' window before it is initialised with rcPreview and given the current icon's image.
			For Each w_Form As IconForm In Me.MdiChildren
				w_Form.frmPreviewForm = frmPreviewForm
			Next
			frmCurrentColorForm.frmPreviewForm = frmPreviewForm
			frmPreviewForm.Init(Me.rcPreview)
			With DirectCast(Me.ActiveMdiChild, IconForm)
				frmPreviewForm.SetNewImage(CType(.Icons.Item(.strCurrentIcon), MyIcon).bmpBuffer)
			End With
			frmPreviewForm.Show()
		End If
	End Sub

	''' <summary>
	''' The context-menu versions of Add and Delete behave like the multi-icon menu items above,
	''' with their own error messages.
	''' </summary>
	Private Sub ToolStripMenuItem_AddNewIconCMS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_AddNewIconCMS.Click
		Try
			If Not Me.ActiveMdiChild Is Nothing Then
				Me.IconNew(DirectCast(Me.ActiveMdiChild, IconForm))
			End If
		Catch ex As Exception
			MessageBox.Show("新規アイコンの追加で以下のエラーが発生しました。" & vbCrLf & ex.Message, "アプリケーションエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
		End Try
	End Sub

	Private Sub ToolStripMenuItem_DeleteIconCMS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_DeleteIconCMS.Click
		Try
			If Not Me.ActiveMdiChild Is Nothing Then
				Me.IconDelete(DirectCast(Me.ActiveMdiChild, IconForm), True)
			End If
		Catch ex As Exception
			MessageBox.Show("アイコンの削除で以下のエラーが発生しました。" & vbCrLf & ex.Message, "アプリケーションエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
		End Try
	End Sub

	''' <summary>
	''' Applies the same enabling rules as the multi-icon menu: the flag from FileAccessEnabled, an
	''' open child, a clipboard image, and at least two icons before Delete is allowed.
	''' </summary>
	Private Sub ContextMenuStrip1_Opened(ByVal sender As Object, ByVal e As System.EventArgs) Handles ContextMenuStrip1.Opened
		If Me.boContextMenuStrip1Enabled = False Then
			ToolStripMenuItem_AddNewIconCMS.Enabled = False
			Me.ToolStripMenuItem_AddNewIconFileCMS.Enabled = False
			Me.ToolStripMenuItem_AddNewIconImageCMS.Enabled = False
			Me.ToolStripMenuItem_AddNewIconClipBoardCMS.Enabled = False
			Me.ToolStripMenuItem_DeleteIconCMS.Enabled = False
		Else
			If Not Me.ActiveMdiChild Is Nothing Then
				ToolStripMenuItem_AddNewIconCMS.Enabled = True
				Me.ToolStripMenuItem_AddNewIconFileCMS.Enabled = True
				Me.ToolStripMenuItem_AddNewIconImageCMS.Enabled = True
				If Clipboard.ContainsImage Then
					Me.ToolStripMenuItem_AddNewIconClipBoardCMS.Enabled = True
				Else
					Me.ToolStripMenuItem_AddNewIconClipBoardCMS.Enabled = False
				End If
				Dim w_ActiveIconForm As IconForm = DirectCast(Me.ActiveMdiChild, IconForm)
				If w_ActiveIconForm.Icons.Count >= 2 Then
					Me.ToolStripMenuItem_DeleteIconCMS.Enabled = True
				Else
					Me.ToolStripMenuItem_DeleteIconCMS.Enabled = False
				End If
				w_ActiveIconForm = Nothing
			Else
				ToolStripMenuItem_AddNewIconCMS.Enabled = False
				Me.ToolStripMenuItem_AddNewIconFileCMS.Enabled = False
				Me.ToolStripMenuItem_AddNewIconImageCMS.Enabled = False
				Me.ToolStripMenuItem_AddNewIconClipBoardCMS.Enabled = False
				Me.ToolStripMenuItem_DeleteIconCMS.Enabled = False
			End If
		End If
	End Sub

	Private Sub ToolStripMenuItem_AddNewIconImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_AddNewIconImage.Click
		Dim strFileName As String
		Try
			If Not Me.ActiveMdiChild Is Nothing Then
				If Me.OpenFileDialog2.ShowDialog() = Windows.Forms.DialogResult.OK Then
					With Me.OpenFileDialog2
						strFileName = .FileName
						' Takes the last three characters of the file name as the extension. For
						' "photo.png", Len is 9 and Mid starts at 7, giving "png". A file whose
						' name ends in anything other than JPG, PNG, GIF or BMP, compared without
						' case, is ignored without a message.
						Dim w_Extension As String = Mid(strFileName, Len(strFileName) - 2, 3)
						Select Case UCase(w_Extension)
							Case "JPG", "PNG", "GIF", "BMP"
								Me.LoadFromImage(strFileName, DirectCast(Me.ActiveMdiChild, IconForm))
						End Select
					End With
				End If

			End If
		Catch ex As Exception
			MessageBox.Show("画像からアイコンの追加で以下のエラーが発生しました。" & vbCrLf & ex.Message, "アプリケーションエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
		End Try
	End Sub


	''' <summary>
	''' The context-menu item runs the same dialog and loading code as the menu item.
	''' </summary>
	Private Sub ToolStripMenuItem_AddNewIconImageCMS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_AddNewIconImageCMS.Click
		Try
			If Not Me.ActiveMdiChild Is Nothing Then
				ToolStripMenuItem_AddNewIconImage_Click(sender, New System.EventArgs)
			End If
		Catch ex As Exception
			MessageBox.Show("画像からアイコンの追加で以下のエラーが発生しました。" & vbCrLf & ex.Message, "アプリケーションエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
		End Try
	End Sub

	Private Sub ToolStripMenuItem_AddNewIconClipBoard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_AddNewIconClipBoard.Click
		Try
			If Not Me.ActiveMdiChild Is Nothing Then
				If Clipboard.ContainsImage Then
					' The clipboard image is copied into a new Bitmap and the original is disposed
					' at once. The copy is disposed right after LoadFromImage returns, so it is
					' valid only during that call.
					Dim w_clip As Image = Clipboard.GetImage
					Dim w_bmp As New Bitmap(w_clip)
					w_clip.Dispose()
					Me.LoadFromImage(w_bmp, DirectCast(Me.ActiveMdiChild, IconForm))
					w_bmp.Dispose()
				Else
					' When the clipboard holds no image, an information message is shown instead
					' of an error.
					MessageBox.Show("クリップボードに画像データがありません。", "インフォメーション", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
				End If
			End If
		Catch ex As Exception
			MessageBox.Show("クリップボードからアイコンの追加で以下のエラーが発生しました。" & vbCrLf & ex.Message, "アプリケーションエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
		End Try
	End Sub


	''' <summary>
	''' The context-menu item forwards to the menu item's handler, which does its own clipboard
	''' check and error reporting.
	''' </summary>
	Private Sub ToolStripMenuItem_AddNewIconClipBoardCMS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem_AddNewIconClipBoardCMS.Click
		Try
			If Not Me.ActiveMdiChild Is Nothing Then
				ToolStripMenuItem_AddNewIconClipBoard_Click(sender, New System.EventArgs)
			End If
		Catch ex As Exception
			MessageBox.Show("クリップボードからアイコンの追加で以下のエラーが発生しました。" & vbCrLf & ex.Message, "アプリケーションエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
		End Try
	End Sub
End Class
