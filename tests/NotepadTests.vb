Imports System.Text
Imports WindowsApplication2

Public Class NotepadTests
    Inherits FormTest

    ''' <summary>
    ''' Reads the disk buffer afresh on each call and decodes it as ASCII, so the checks see the
    ''' bytes after the edit.
    ''' </summary>
    Private Shared Function DiskText() As String
        Return Encoding.ASCII.GetString(Ui.Disk())
    End Function

    <Fact>
    Sub EditText_ReplacesTheFileWithTheEditedText()
        ' The editor runs this sed script on the exported text, turning hello into world.
        Ui.NotepadStandIn("sed -i s/hello/world/")
        Ui.Open("edittext.dsk", New PFile("HELLO.TEXT", 3, 4, Ui.PText("program hello;", "  writeln", "end.")),
                New PFile("A1", 5, 1, Ui.Bytes("ABC")))
        ' Row 0 holds HELLO.TEXT, the first directory entry, and menu item 5 is the text edit.
        Ui.FileMenu(0, 5)
        Dim rows = Ui.Items(Ui.Form().ListBox1)
        Assert.Equal(2, rows.Where(Function(r) r.Contains("HELLO.TEXT") OrElse r.Contains(" A1 ")).Count())
        ' PText stores a line as byte 16, then 32 plus its indent, then the trimmed text and a CR:
        ' "  writeln" has two spaces, so 32+2=34.
        Assert.Contains("program world;" & vbCr & ChrW(16) & ChrW(34) & "writeln" & vbCr, DiskText())
        Assert.DoesNotContain("program hello;", DiskText())
    End Sub

    <Fact>
    Sub EditData_ReplacesTheFileWithTheEditedBytes()
        ' The script replaces "[1]B" with "[2]Z", so the byte 1 before B must come out of the data
        ' export in that form.
        Ui.NotepadStandIn("sed -i s/\[1\]B/[2]Z/")
        Ui.Open("editdata.dsk", New PFile("A1", 5, 1, New Byte() {65, 1, 66, 67}), New PFile("A2", 5, 1, Ui.Bytes("SECOND")))
        Ui.FileMenu(0, 4)
        Assert.Contains("A" & ChrW(2) & "ZC", DiskText())
        Assert.Contains(Ui.Items(Ui.Form().ListBox1), Function(r) r.Contains(" A1 "))
    End Sub
End Class
