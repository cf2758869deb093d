Imports WindowsApplication2

Public Class StartTests
    Inherits FormTest

    <Fact>
    Sub Start_NamesTheMenuAndEnablesOnlyOpenAndNewDisks()
        Dim f As Form1 = Ui.Form()
        Ui.Run("Form1_Load", f, EventArgs.Empty) ' as at start, whatever ran before
        Assert.Equal("Open disk", f.Label0.Text)
        Assert.Equal("New P-code disk", f.Label12.Text)
        Assert.Equal("New TI disk", f.Label14.Text)
        Assert.StartsWith("Save as", f.Label2.Text)
        ' EnabledLabels scans labels 0 to 16, and the exact array match fails if any label other
        ' than 0, 12 and 14 is enabled.
        Assert.Equal({0, 12, 14}, Ui.EnabledLabels())
        Assert.Contains(Ui.Items(f.ListBox1), Function(s) s.StartsWith("I made this program"))
    End Sub

    <Fact>
    Sub Reload_ReadsTheOpenedFileAgainAndListsItsFiles()
        Dim f As Form1 = Ui.Form()
        ' Open writes a volume named WORK and reloads it through label 15; NOTES.TEXT carries 2048
        ' zero bytes, which is four 512-byte blocks.
        Ui.Open("reload.dsk", New PFile("SYSTEM.PASCAL", 2, 4, Ui.Bytes("code")), New PFile("NOTES.TEXT", 3, 4, New Byte(2047) {}))
        Dim rows = Ui.Items(f.ListBox1)
        Assert.Contains(rows, Function(s) s.Contains("SYSTEM.PASCAL"))
        Assert.Contains(rows, Function(s) s.Contains("NOTES.TEXT"))
        ' Open always names the volume WORK, and Reload sets geopendfile to the temp path, which
        ' txt_filenaam must then show.
        Assert.Equal("WORK", f.TextBox2.Text)
        Assert.Equal(Ui.TempFile("reload.dsk"), f.txt_filenaam.Text)
    End Sub
End Class
