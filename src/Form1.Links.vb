' Clicking any of three text boxes puts a fixed string on the clipboard, and hovering over one
' shows its paired label until the pointer leaves. The pairs are TextBox15 with Label30, TextBox13
' with Label32, and TextBox14 with Label31.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "FUNCS"
    Private Sub Textbox15_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox15.Click
        ' This replaces whatever text the clipboard held. TextBox13 copies this same string.
        My.Computer.Clipboard.SetText("https://drive.google.com/drive/folders/EXAMPLE_FOLDER_ID?usp=sharing")
    End Sub

    ''' <summary>
    ''' MouseMove fires on every pointer movement, so Visible is set repeatedly, but only the first
    ''' call changes anything.
    ''' </summary>
    Private Sub Textbox15_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles TextBox15.MouseMove
        Label30.Visible = True
    End Sub
    

    Private Sub Textbox15_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox15.MouseLeave
        Label30.Visible = False
    End Sub
    Private Sub Textbox13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox13.Click
        My.Computer.Clipboard.SetText("https://drive.google.com/drive/folders/EXAMPLE_FOLDER_ID?usp=sharing")

    End Sub

    Private Sub Textbox13_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles TextBox13.MouseMove
        Label32.Visible = True

    End Sub

    Private Sub Textbox13_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox13.MouseLeave
        Label32.Visible = False

    End Sub
    Private Sub Textbox14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox14.Click
        ' Unlike the other two strings, this one has no scheme prefix, and it is copied exactly as
        ' written.
        My.Computer.Clipboard.SetText("ucsd-psystem-fs.sourceforge.net/")
    End Sub

    Private Sub Textbox14_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles TextBox14.MouseMove
        Label31.Visible = True

    End Sub

    Private Sub Textbox14_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox14.MouseLeave
        Label31.Visible = False

    End Sub
#End Region
End Class
