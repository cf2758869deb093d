Imports System.Text
Imports WindowsApplication2

''' <summary>
''' Exercises per-file work on a P-code volume: exporting text, data and whole files, importing
''' text, data and P-code files, renaming, inserting space, deleting, and refusing imports for lack
''' of room. Results are checked against the directory entries and block contents of the in-memory
''' image, and against the form's listing. Ascii and TextBlocks read straight from the image, so
''' assertions compare stored bytes and not what the form shows. Entry arrays are read as start
''' block, end block exclusive, and kind, which is how every expected triple here lines up.
''' </summary>
Public Class FileTests
    Inherits FormTest

    Private ReadOnly f As Form1 = Ui.Form()

    Private Shared Function Ascii(at As Integer, count As Integer) As String
        Return Encoding.ASCII.GetString(Ui.Disk(), at, count)
    End Function

    ''' <summary>The file's blocks after the two header blocks of a TEXT file, as text.</summary>
    Private Shared Function TextBlocks(name As String) As String
        ' Skips the two header blocks: for the entry {10, 14, 3} it reads from block 12, byte
        ' 6144, for (14 - 10 - 2) * 512 = 1024 bytes.
        Dim e() As Integer = Ui.Entry(name)
        Return Ascii((e(0) + 2) * 512, (e(1) - e(0) - 2) * 512)
    End Function

    <Fact>
    Sub SaveText_WritesTheTextAloneWithPcLineEnds()
        Ui.Open("savetext.dsk", New PFile("HELLO.TEXT", 3, 4, Ui.PText("program hello;", "  writeln", "end.")),
                New PFile("A1", 5, 1, Ui.Bytes("ABC")))
        Dim out As String = Ui.AnswerNew("hello.txt")
        Ui.FileMenu(0, 4)
        ' The header blocks, the DLE indent codes and the NUL padding are all dropped on export.
        Assert.Equal("program hello;" & vbCrLf & "  writeln" & vbCrLf & "end." & vbCrLf, File.ReadAllText(out))
    End Sub

    <Fact>
    Sub DataExport_EndsAtTheFilesLastNonZeroByte()
        Ui.Open("savedat.dsk", New PFile("A1", 5, 1, Ui.Bytes("FIRST")), New PFile("A2", 5, 1, Ui.Bytes("SECOND")))
        Ui.Form().ListBox1.SelectedIndex = 0
        Ui.Run("savedat")
        Dim txt() As Byte = CType(Ui.GetF("txtbuf"), Byte())
        ' The length is 5, which stops at FIRST's last non-zero byte although the block holds 512.
        Assert.Equal("FIRST", Encoding.ASCII.GetString(txt, 0, CInt(Ui.GetF("txtbuf_lng"))))
    End Sub

    <Fact>
    Sub SavePcodeAndGetPcode_RoundTripAFileWithItsEntry()
        Dim full() As Byte = Ui.Bytes(New String("Z"c, 512)) ' its last word is not zero
        Ui.Open("pcodeout.dsk", New PFile("A1", 5, 1, Ui.Bytes("FIRST")), New PFile("FULL", 5, 1, full))
        ' The second entry starts at 1024 + 2*26; skipping its 4-byte start and end words leaves
        ' 22 bytes that must survive the round trip.
        Dim entry() As Byte = Ui.Disk().Skip(1024 + 2 * 26 + 4).Take(22).ToArray()
        Dim out As String = Ui.AnswerNew("full.pcode")
        Ui.FileMenu(1, 3)
        Dim saved() As Byte = File.ReadAllBytes(out)
        ' The file is the one data block plus a 24-byte trailer whose first word is 1.
        Assert.Equal(512 + 24, saved.Length)
        Assert.Equal(1, Ui.Word(saved, 512))

        Ui.Open("pcodein.dsk", New PFile("B1", 5, 3, Ui.Bytes("OTHER")))
        Ui.Answer(out)
        Ui.ClickLabel(7)
        Assert.Empty(Ui.Messages)
        ' B1 takes blocks 6 to 8, so the imported FULL lands at 9 to 10 with kind 5.
        Assert.Equal({9, 10, 5}, Ui.Entry("FULL"))
        Assert.Equal(entry, Ui.Disk().Skip(1024 + 2 * 26 + 4).Take(22))
        Assert.Equal(full, Ui.Disk().Skip(9 * 512).Take(512))
        Assert.Contains(Ui.Items(f.ListBox1), Function(r) r.Contains("FULL"))
    End Sub

    <Fact>
    Sub GetPcode_RefusesAFileWhoseLast26BytesAreNoEntry()
        Ui.Open("pcodebad.dsk", New PFile("B1", 5, 3, Ui.Bytes("OTHER")))
        Dim junk(599) As Byte
        For i = 0 To junk.Length - 1 : junk(i) = 255 : Next
        Ui.ClickWithFile(7, "junk.code", junk)
        Assert.Equal({"last 26 byte of the file must be the old directory entery"}, Ui.Messages)
        ' The refused import leaves the file count at 1040 at 1.
        Assert.Equal(1, Ui.Word(Ui.Disk(), 1040))
    End Sub

    <Fact>
    Sub GetText_AddsTheTextInPcodeFormatUnderAFreeName()
        Ui.Open("gettext.dsk", New PFile("NOTES.TEXT", 3, 4, Ui.PText("old")))
        Ui.ClickWithFile(8, "notes.txt", Ui.Bytes("Hello" & vbCrLf & vbTab & "indented" & vbCrLf & "   three" & vbCrLf & vbCrLf & "end"))
        ' NOTES.TEXT already exists, so the import takes the next free name, with suffix 01.
        Dim e() As Integer = Ui.Entry("NOTES01.TEXT")
        ' It follows NOTES.TEXT at 10 and takes four blocks: two header blocks and one 1024-byte
        ' page.
        Assert.Equal({10, 14, 3}, e)
        ' Each line starts with DLE (16) and a byte of 32 plus the indent: three spaces give '#',
        ' a tab gives '"' (2), and an empty line is a bare CR.
        Assert.Equal(ChrW(16) & " Hello" & vbCr & ChrW(16) & """indented" & vbCr & ChrW(16) & "#three" & vbCr & vbCr & ChrW(16) & " end" & vbCr & ChrW(0),
                     TextBlocks("NOTES01.TEXT").Substring(0, 35))
        Assert.Contains(Ui.Items(f.ListBox1), Function(r) r.Contains("NOTES01.TEXT"))

        Dim ctl() As Byte = Ui.Bytes("one" & vbCrLf & vbTab & vbLf & "two" & vbCrLf & "  ").Concat({CByte(200)}).Concat(Ui.Bytes("three" & vbCrLf)).ToArray()
        Ui.ClickWithFile(8, "ctl.txt", ctl) ' other bytes in an indent are dropped
        ' The second and third lines both get indent 2; the LF after the tab and the byte 200
        ' inside the spaces add nothing.
        Assert.Equal(ChrW(16) & " one" & vbCr & ChrW(16) & """two" & vbCr & ChrW(16) & """three" & vbCr & ChrW(0), TextBlocks("CTL.TEXT").Substring(0, 21))

        Ui.ClickWithFile(8, "big.txt", Ui.Bytes(New String("x"c, 10001)))
        Assert.Equal({"file too big"}, Ui.Messages)
        ' The refused import leaves no entry behind.
        Assert.Null(Ui.Entry("BIG.TEXT"))
    End Sub

    <Fact>
    Sub GetText_CutsLongLinesAndKeepsLinesWholeOnEachPage()
        Ui.Open("pages.dsk")
        Dim lines = Enumerable.Range(1, 40).Select(Function(n) "line " & n.ToString("00") & New String("."c, 24)).ToList()
        lines.Add(New String("w"c, 100) & "TAIL")
        Ui.ClickWithFile(8, "pages.txt", Ui.Bytes(String.Join(vbCrLf, lines) & vbCrLf))
        ' Each 31-character line costs 2 + 31 + 1 = 34 bytes, so 30 fit in a 1024-byte page and 41
        ' lines need two pages.
        Assert.Equal({6, 12, 3}, Ui.Entry("PAGES.TEXT")) ' header and two pages
        Dim text As String = TextBlocks("PAGES.TEXT")
        Dim firstPage As String = text.Substring(0, 1024).TrimEnd(ChrW(0))
        Assert.EndsWith(vbCr, firstPage)
        Assert.StartsWith(ChrW(16) & " line ", text.Substring(1024))
        ' The 104-character line is cut to 79 characters, so TAIL is lost.
        Assert.Contains(ChrW(16) & " " & New String("w"c, 79) & vbCr, text)
        Assert.DoesNotContain("TAIL", text)

        Dim out As String = Ui.AnswerNew("pages.out")
        Ui.FileMenu(0, 4)
        ' Exporting gives back the same lines, with the long one now 79 characters.
        lines(40) = New String("w"c, 79)
        Assert.Equal(String.Join(vbCrLf, lines) & vbCrLf, File.ReadAllText(out))

        ' Lines of 32 bytes and one of 33: a CR falls 1025 bytes after the second page's start.
        lines = Enumerable.Range(1, 70).Select(Function(n) New String(ChrW(64 + n Mod 26), If(n = 32, 30, 29))).ToList()
        Ui.ClickWithFile(8, "edge.txt", Ui.Bytes(String.Join(vbCrLf, lines) & vbCrLf))
        text = TextBlocks("EDGE.TEXT")
        Assert.StartsWith(ChrW(16) & " ", text.Substring(2048))
        Assert.EndsWith(vbCr, text.Substring(1024, 1024).TrimEnd(ChrW(0)))
    End Sub

    <Fact>
    Sub GetData_AddsTheFileWithItsEscapesTurnedIntoBytes()
        Ui.Open("getdata.dsk", New PFile("A1", 5, 1, Ui.Bytes("FIRST")))
        Ui.ClickWithFile(9, "bin.dat", Ui.Bytes("AB[7]C[200][42]D[x]yz" & vbCrLf))
        ' A1 ends at 7, so BIN takes block 7 alone.
        Assert.Equal({7, 8, 5}, Ui.Entry("BIN"))
        ' [7], [200] and [42] become single bytes, [x] stays literal and the final CRLF is not
        ' stored; Latin-1 reads byte 200 back unchanged.
        Assert.Equal("AB" & ChrW(7) & "C" & ChrW(200) & "*D[x]yz" & ChrW(0), Encoding.GetEncoding(28591).GetString(Ui.Disk(), 7 * 512, 13))

        f.ListBox1.SelectedIndex = 1
        Ui.Run("savedat")
        ' The export writes unprintable bytes back as [n], leaves 42 as '*', and escapes the
        ' literal '[' as [91].
        Assert.Equal("AB[7]C[200]*D[91]x]yz", Encoding.ASCII.GetString(CType(Ui.GetF("txtbuf"), Byte()), 0, CInt(Ui.GetF("txtbuf_lng"))))

        Dim odd() As Byte = Ui.Bytes(New String("d"c, 512) & "Z") ' one byte into a second block
        Ui.ClickWithFile(9, "odd.dat", odd)
        ' 513 bytes need two blocks, 8 to 10.
        Assert.Equal({8, 10, 5}, Ui.Entry("ODD"))
        Assert.Equal(odd, Ui.Disk().Skip(8 * 512).Take(513))
    End Sub

    <Fact>
    Sub Rename_WritesTheTypedNameUpperCaseCutTo15()
        Ui.Open("rename.dsk", New PFile("A1", 5, 1, Ui.Bytes("FIRST")))
        Ui.FileMenu(0, 0)
        Assert.True(f.TextBox6.Visible)
        Assert.Equal("A1", f.TextBox6.Text)
        Ui.Run("TextBox6_MouseDown", f.TextBox6, Nothing)
        f.TextBox6.Text = "a very long name.data"
        f.Button3.PerformClick()
        ' "a very long name.data" loses its spaces and is upper-cased to 18 characters, then cut
        ' to the first 15.
        Assert.NotNull(Ui.Entry("AVERYLONGNAME.D"))
        Assert.Contains(Ui.Items(f.ListBox1), Function(r) r.Contains("AVERYLONGNAME.D"))
        Assert.False(f.TextBox6.Visible)
    End Sub

    <Fact>
    Sub InsertSpace_PutsFourEmptyBlocksBeforeTheFile()
        Ui.Open("space.dsk", New PFile("A1", 5, 1, Ui.Bytes("FIRST")), New PFile("A2", 5, 1, Ui.Bytes("SECOND")))
        Ui.FileMenu(1, 1)
        ' A2 moves from 7 to 11, leaving four empty blocks after A1, and this gap turns Crunch on.
        Assert.Equal({11, 12, 5}, Ui.Entry("A2"))
        Assert.Equal("SECOND", Ascii(11 * 512, 6))
        Assert.Equal({6, 7, 5}, Ui.Entry("A1"))
        Assert.True(f.Label11.Enabled)

        Dim img() As Byte = Ui.PcodeImage("WORK", {New PFile("A1", 5, 1, Ui.Bytes("FIRST")), New PFile("A2", 5, 348, Ui.Bytes("SECOND"))})
        ' A2's 348 blocks from 7 end at 355, and the bytes from there on are filled with E5.
        For i = 355 * 512 To img.Length - 1 : img(i) = &HE5 : Next ' five formatted blocks free at the end
        Ui.Reload("spacefull.dsk", img)
        Dim beyond() As Byte = Ui.Disk().Skip(184320).Take(4096).ToArray()
        Ui.FileMenu(1, 1)
        ' Shifted by four, A2 ends at 359.
        Assert.Equal({11, 359, 5}, Ui.Entry("A2"))
        ' The 4096 bytes past 184320 are left untouched.
        Assert.Equal(beyond, Ui.Disk().Skip(184320).Take(4096))
    End Sub

    <Fact>
    Sub Delete_DropsTheEntryAndCrunchesTheDisk()
        Ui.Open("delete.dsk", New PFile("A1", 5, 1, Ui.Bytes("FIRST")), New PFile("A2", 5, 1, Ui.Bytes("SECOND")))
        Ui.FileMenu(0, 2)
        Assert.Null(Ui.Entry("A1"))
        Assert.Equal({6, 7, 5}, Ui.Entry("A2"))
        Assert.Equal("SECOND", Ascii(6 * 512, 6))
        Assert.DoesNotContain(Ui.Items(f.ListBox1), Function(r) r.Contains(" A1 "))
    End Sub

    <Fact>
    Sub CheckSize_RefusesTooManyFilesAndTooLittleSpace()
        ' 78 one-block files.
        Ui.Open("full.dsk", Enumerable.Range(1, 78).Select(Function(n) New PFile("F" & n, 5, 1, {1})).ToArray())
        Ui.ClickWithFile(8, "more.txt", Ui.Bytes("x"))
        Assert.Equal({"too much files at disk"}, Ui.Messages)
        Assert.Null(Ui.Entry("MORE.TEXT"))

        ' BIG runs from 6 to 358, leaving 2 blocks, fewer than the four a new text file takes.
        Ui.Open("nospace.dsk", New PFile("BIG", 5, 352, {1}))
        Ui.ClickWithFile(8, "more.txt", Ui.Bytes("x"))
        Assert.Equal({"not enough free space at disk"}, Ui.Messages)
        Assert.Null(Ui.Entry("MORE.TEXT"))
    End Sub
End Class
