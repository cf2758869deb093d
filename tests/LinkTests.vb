Imports WindowsApplication2

Public Class LinkTests
    Inherits FormTest

    ''' <summary>
    ''' Handlers are run by name through Ui.Run, so each step reaches Form1 the way its event wiring
    ''' would, without real mouse input.
    ''' </summary>
    <Fact>
    Sub LinkBoxes_PutTheirAddressOnTheClipboardAndShowTheirHint()
        Dim f As Form1 = Ui.Form()
        Ui.Run("Textbox14_Click", f.TextBox14, EventArgs.Empty)
        ' The click must leave exactly this text on the clipboard, while box 13 below is checked
        ' only by substring.
        Assert.Equal("ucsd-psystem-fs.sourceforge.net/", Clipboard.GetText())
        Ui.Run("Textbox13_Click", f.TextBox13, EventArgs.Empty)
        Assert.Contains("drive.google.com", Clipboard.GetText())
        ' Label32 shows on a move over box 13 and hides on leaving, so moving must come first.
        Ui.Run("Textbox13_MouseMove", f.TextBox13, New MouseEventArgs(MouseButtons.None, 0, 1, 1, 0))
        Assert.True(f.Label32.Visible)
        Ui.Run("Textbox13_MouseLeave", f.TextBox13, EventArgs.Empty)
        Assert.False(f.Label32.Visible)
    End Sub
End Class
