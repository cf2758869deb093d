Imports System.Text
Imports WindowsApplication2

Public Class FileTests
    Inherits FormTest

    <Fact>
    Sub SaveText_WritesTheTextAloneWithPcLineEnds()
        Ui.Open("savetext.dsk", New PFile("HELLO.TEXT", 3, 4, Ui.PText("program hello;", "  writeln", "end.")),
                New PFile("A1", 5, 1, Ui.Bytes("ABC")))
        Dim out As String = Ui.TempFile("hello.txt")
        File.Delete(out)
        Ui.Answer(out)
        Ui.FileMenu(0, 4)
        Assert.Equal("program hello;" & vbCrLf & "  writeln" & vbCrLf & "end." & vbCrLf, File.ReadAllText(out))
    End Sub

    <Fact>
    Sub DataExport_EndsAtTheFilesLastNonZeroByte()
        Ui.Open("savedat.dsk", New PFile("A1", 5, 1, Ui.Bytes("FIRST")), New PFile("A2", 5, 1, Ui.Bytes("SECOND")))
        Ui.Form().ListBox1.SelectedIndex = 0
        Ui.Run("savedat")
        Dim txt() As Byte = CType(Ui.GetF("txtbuf"), Byte())
        Assert.Equal("FIRST", Encoding.ASCII.GetString(txt, 0, CInt(Ui.GetF("txtbuf_lng"))))
    End Sub
End Class
