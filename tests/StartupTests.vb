''' <summary>
''' Checks what the main form holds after loading: boEnd set, the environment and font forms
''' created, hatch and grid bitmaps at indexes 9 and 3, 256 opaque computed palette colours, Ctrl+N
''' on New, and the first list item selected.
''' </summary>
Public Class StartupTests

    <Fact>
    Public Sub MainWindowLoadsWithItsHelpersAndPalettes()
        Ui.Run(Sub()
                   Dim m As MainForm = Ui.Main
                   Assert.True(m.boEnd)
                   Assert.NotNull(m.frmEnvironment)
                   Assert.NotNull(m.frmFont)
                   Assert.NotNull(m.bmpHatchBack(9))
                   Assert.NotNull(m.bmpGrid(3))
                   Assert.Equal(256, m.colCulcPalette256.Count)
                   Assert.All(m.colCulcPalette256.Cast(Of Color), Sub(c) Assert.Equal(255, CInt(c.A)))
                   Assert.Equal(Keys.Control Or Keys.N, m.ToolStripMenuItem_New.ShortcutKeys)
                   Assert.Equal(0, m.MyListItem21.SelectedIndex)
               End Sub)
    End Sub
End Class
