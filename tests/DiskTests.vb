Imports WindowsApplication2

Public Class DiskTests
    <Fact>
    Sub Open_ReadsAPcodeSectorImage()
        Dim img As String = Ui.TempFile("open.dsk")
        File.WriteAllBytes(img, Ui.PcodeImage("VOL", New PFile("X.TEXT", 3, 4, Ui.PText("a"))))
        Ui.Answer(img)
        Ui.ClickLabel(0)
        Assert.Contains(Ui.Items(Ui.Form().ListBox1), Function(r) r.Contains("X.TEXT"))
        Assert.Equal("VOL", Ui.Form().TextBox2.Text)
    End Sub

    <Fact>
    Sub Open_EmptyFileSaysSo()
        Dim img As String = Ui.TempFile("empty.dsk")
        File.WriteAllBytes(img, New Byte() {})
        Ui.Answer(img)
        Ui.ClickLabel(0)
        Assert.Equal({"File is empty"}, Ui.Messages)
    End Sub
End Class
