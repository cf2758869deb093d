Imports WindowsApplication2

''' <summary>
''' Drives the main form through whole-disk work: opening, saving and converting images, viewing
''' blocks and sectors, exploring and listing directories, duplicating the directory, crunching, and
''' creating new disks. Each test builds an image, steers the form by clicks, typed text and
''' handlers run by name, then reads bytes back at fixed offsets. OpenDisk and SaveDisk wrap the
''' open and save steps, and SaveDisk hands back Nothing when no file was written. Several tests
''' open one disk after another on the same form, so later steps rely on the state that earlier ones
''' leave behind.
''' </summary>
Public Class DiskTests
    Inherits FormTest

    Private ReadOnly f As Form1 = Ui.Form()

    ''' <summary>
    ''' A four-block TEXT file holding a two-line program, reused as a known entry to look for in
    ''' listings.
    ''' </summary>
    Private Shared Function Text1() As PFile
        Return New PFile("HELLO.TEXT", 3, 4, Ui.PText("program hello;", "end."))
    End Function

    ''' <summary>Opens <paramref name="image"/> through Open disk and its file dialog.</summary>
    Private Shared Sub OpenDisk(name As String, image() As Byte)
        Ui.ClickWithFile(0, name, image)
    End Sub

    ''' <summary>Save disk to a new file, answering its dialog; returns the file's bytes.</summary>
    Private Shared Function SaveDisk(name As String) As Byte()
        ' The dialog answer is set before the click that raises the dialog, the order every test
        ' here keeps.
        Dim out As String = Ui.AnswerNew(name)
        Ui.ClickLabel(1)
        ' Nothing stands for a refused save, so a test can check for no output with Assert.Null.
        Return If(File.Exists(out), File.ReadAllBytes(out), Nothing)
    End Function

    <Fact>
    Sub Open_TellsPcodeTiAndAlienImagesApart()
        OpenDisk("open.dsk", Ui.PcodeImage("VOL", {Text1()}))
        Assert.Contains(Ui.Items(f.ListBox1), Function(r) r.Contains("HELLO.TEXT"))
        Assert.Equal("VOL", f.TextBox2.Text)
        Assert.StartsWith("Save as Sector Image", f.Label2.Text)

        ' FILE1 has 20 sectors, so its data range prints as 34-53 inclusive.
        OpenDisk("ti.dsk", Ui.TiImage("TIFILES", New PFile("FILE1", 0, 20, {})))
        Assert.Equal("View sector", f.Label4.Text)
        Assert.Contains(Ui.Items(f.ListBox1), Function(r) r.StartsWith("FILE1") AndAlso r.EndsWith("34-53"))
        Assert.False(f.Label7.Enabled) ' no P-code actions on a TI disk

        ' Ten thousand bytes of 65 match neither format, so only a few labels stay usable and
        ' nothing is listed.
        Dim alien(9999) As Byte
        For i = 0 To alien.Length - 1 : alien(i) = 65 : Next
        OpenDisk("alien.dsk", alien)
        Assert.Equal({0, 12, 14}, Ui.EnabledLabels())
        Assert.Empty(f.ListBox1.Items)
    End Sub

    <Fact>
    Sub Open_EmptyFileSaysSoAndLoadsNothing()
        ' An empty image stops before any filename is recorded.
        OpenDisk("empty.dsk", {})
        Assert.Equal({"File is empty"}, Ui.Messages)
        Assert.Equal("", f.txt_filenaam.Text)
    End Sub

    <Fact>
    Sub Open_CancelReloadsTheFileOpenedBefore()
        OpenDisk("before.dsk", Ui.PcodeImage("BEFORE", {Text1()}))
        ' An edit made only in memory, used to prove that Cancel reloads the earlier file.
        f.TextBox2.Text = "CHANGED"
        Ui.Answer(CStr(Nothing)) ' Cancel
        Ui.ClickLabel(0)
        Assert.Equal("BEFORE", f.TextBox2.Text)
    End Sub

    <Fact>
    Sub SaveAndResave_WriteTheImage()
        Ui.Open("save.dsk", Text1())
        ' MouseDown runs first, as it would when the user clicks into the box before typing.
        Ui.Run("TextBox2_MouseDown", f.TextBox2, Nothing)
        f.TextBox2.Text = "new one"
        Dim saved() As Byte = SaveDisk("saved.dsk")
        ' 184320 bytes is 360 blocks of 512.
        Assert.Equal(184320, saved.Length)
        ' The byte at 1030 holds the volume name's length and the name follows at 1031, with
        ' spaces dropped and letters upper-cased: "new one" becomes NEWONE, length 6.
        Assert.Equal("NEWONE", Text.Encoding.ASCII.GetString(saved, 1031, saved(1030)))
        ' After Save as, the saved path becomes the current file.
        Assert.Equal(Ui.TempFile("saved.dsk"), f.txt_filenaam.Text)

        f.TextBox2.Text = "again"
        File.WriteAllBytes(Ui.TempFile("saved.dsk"), New Byte(299999) {}) ' a larger file is cut to the image
        ' The resave writes over the current file, so the 300000-byte file comes back at exactly
        ' 184320 bytes.
        Ui.ClickLabel(16)
        saved = File.ReadAllBytes(Ui.TempFile("saved.dsk"))
        Assert.Equal(184320, saved.Length)
        Assert.Equal("AGAIN", Text.Encoding.ASCII.GetString(saved, 1031, saved(1030)))
    End Sub

    <Fact>
    Sub SaveAs_ConvertsBetweenSectorAndTrackImagesAndSizes()
        ' HELLO.TEXT ends at block 10 and a 240-block gap puts FAR at block 250, far enough in to
        ' show that late blocks survive the track conversion.
        Ui.Open("sector720.dsk", Text1(), New PFile("FAR", 5, 1, Ui.Bytes("FAR AWAY DATA")) With {.Gap = 240})
        Ui.ClickLabel(2)
        f.Radio8.PerformClick()
        Dim track() As Byte = SaveDisk("track720.dsk")
        Assert.Equal(260240, track.Length)
        Assert.Contains("FAR AWAY DATA", Text.Encoding.ASCII.GetString(track))

        OpenDisk("track720.dsk", track)
        Assert.StartsWith("Save as Track Image", f.Label2.Text)
        Assert.Contains(Ui.Items(f.ListBox1), Function(r) r.Contains("HELLO.TEXT"))
        ' Reopened as a track image, the disk still holds FAR at block 250, byte 250*512.
        Assert.Equal("FAR AWAY DATA", Text.Encoding.ASCII.GetString(Ui.Disk(), 250 * 512, 13))
        Ui.ClickLabel(2)
        Assert.Contains("Track Image 720 sectors", f.Label_SaveAs.Text)
        f.Radio7.PerformClick()
        Dim back() As Byte = SaveDisk("back720.dsk")
        ' Converting back to a sector image must give the first file byte for byte.
        Assert.Equal(File.ReadAllBytes(Ui.TempFile("sector720.dsk")), back)

        Ui.ClickLabel(2)
        f.Radio9.PerformClick()
        Dim big() As Byte = SaveDisk("sector1440.dsk")
        ' 1440 sectors of 256 bytes make 368640 bytes.
        Assert.Equal(368640, big.Length)
        Assert.Equal(1440, Ui.Word(big, 10))
        ' The P-code block count at 1038 grows from 360 to 720 along with the sector count at 10.
        Assert.Equal(720, Ui.Word(big, 1038))
        Assert.Contains(Ui.Items(f.ListBox1), Function(r) r.Contains("HELLO.TEXT"))

        Ui.ClickLabel(2)
        f.Radio13.PerformClick()
        Assert.Equal(549760, SaveDisk("track1440.dsk").Length)
    End Sub

    <Fact>
    Sub SaveAs_ShrinkTo720IsRefusedWhenFilesFillMoreThan360Blocks()
        ' BIG takes 400 blocks, and together with the 6 blocks before the first file it needs 406;
        ' a 720-sector disk has 360, so 406 - 360 = 46 blocks must go.
        Ui.Reload("full1440.dsk", Ui.PcodeImage("WORK", {New PFile("BIG", 5, 400, {1})}, 1440))
        Ui.ClickLabel(2)
        f.Radio7.PerformClick()
        Assert.Null(SaveDisk("shrunk.dsk"))
        Assert.Contains(Ui.Messages, Function(m) m.StartsWith("WARNING: There is not enough free space to shrink the disc, please remove 46 blocks"))
    End Sub

    <Fact>
    Sub SaveAs_PcodeVolumeWithoutTiHeaderBecomesTiDisk()
        Dim bare() As Byte = Ui.PcodeImage("BARE", {Text1()})
        ' Zeroing the first 256 bytes wipes the TI header but leaves the P-code directory at 1024.
        Array.Clear(bare, 0, 256)
        OpenDisk("bare.dsk", bare)
        Assert.Equal("Not a TI-disk", f.txtDiskName.Text)
        Ui.ClickLabel(2)
        f.Radio12.PerformClick()
        Dim ti() As Byte = SaveDisk("fromBare.dsk")
        ' Radio12 gives a 1440-sector TI disk: 368640 bytes, the DSK mark at 13 and the count 1440
        ' at 10.
        Assert.Equal(368640, ti.Length)
        Assert.Equal("DSK", Text.Encoding.ASCII.GetString(ti, 13, 3))
        Assert.Equal(1440, Ui.Word(ti, 10))
    End Sub

    <Fact>
    Sub NewDiskDate_SetsTodayInTheDirectoryAndItsCopy()
        ' The duplicate directory starts at 3072, 2048 bytes after the main one, so its date word
        ' sits at 1044 + 2048 = 3092.
        Ui.Reload("dated.dsk", Ui.PcodeImage("WORK", {Text1()}, dup:=True))
        Ui.ClickLabel(3)
        ' The date word packs the two-digit year from bit 9 up, the day in bits 4 to 8 and the
        ' month in bits 0 to 3.
        Dim today As Integer = ((Date.Now.Year Mod 100) << 9) + (Date.Now.Day << 4) + Date.Now.Month
        Assert.Equal(today, Ui.Word(Ui.Disk(), 1044))
        Assert.Equal(today, Ui.Word(Ui.Disk(), 3092))
        ' Formatted with the invariant culture so the month name does not depend on the machine.
        Assert.Equal(String.Format(Globalization.CultureInfo.InvariantCulture, "{0,2} {1:MMM yy}", Date.Now.Day, Date.Now), f.TextBox12.Text)

        Ui.Run("ptDate", 1044, 1990, 5, 12) ' a year from 64 on fills the top bit
        ' (90 << 9) + (12 << 4) + 5 = 46080 + 192 + 5 = 46277, which is above 32767.
        Assert.Equal((90 << 9) + (12 << 4) + 5, Ui.Word(Ui.Disk(), 1044))
    End Sub

    <Fact>
    Sub ViewBlock_ShowsOneBlockAndKeepsTheNumberInRange()
        Ui.Open("view.dsk", Text1())
        Ui.ClickLabel(4)
        ' A 512-byte block covers two 256-byte sectors.
        Assert.Equal("Diskblocknr: 0 ( = Disksector 0 en 1 )", f.ListBox2.Items(0))
        ' Each row gives the hex offset, eight words with an underscore between the halves, then
        ' the bytes as text with dots for unprintable ones.
        Assert.Equal("000000  5449 4449 534B 2020 _ 2020 02D0 0944 534B     TIDISK  _  ...DSK", f.ListBox2.Items(1))
        ' At block 0 the step-back control is hidden.
        Assert.False(f.Label21.Visible)

        Ui.Run("Label22_Click", f.Label22, EventArgs.Empty)
        Assert.Equal("1", f.TextBox23.Text)
        Assert.True(f.Label21.Visible)
        Ui.Run("Label21_Click", f.Label21, EventArgs.Empty)
        Assert.Equal("0", f.TextBox23.Text)

        ' 9999 is clamped to 359, the last block of a 360-block disk, and the step-forward control
        ' hides.
        f.TextBox23.Text = "9999"
        Ui.Run("TextBox23_KeyUp", f.TextBox23, New KeyEventArgs(Keys.D9))
        Assert.Equal("359", f.TextBox23.Text)
        Assert.False(f.Label22.Visible)
        ' Text that is not a number falls back to the last valid value, 359.
        f.TextBox23.Text = "3x"
        Ui.Run("TextBox23_KeyUp", f.TextBox23, New KeyEventArgs(Keys.X))
        Assert.Equal("359", f.TextBox23.Text)
        Assert.StartsWith("Diskblocknr: 359", CStr(f.ListBox2.Items(0)))

        ' An empty box counts as 0, so one step forward gives 1.
        f.TextBox23.Text = ""
        Ui.Run("TextBox23_KeyUp", f.TextBox23, New KeyEventArgs(Keys.Back))
        Ui.Run("Label22_Click", f.Label22, EventArgs.Empty)
        Assert.Equal("1", f.TextBox23.Text)
        f.TextBox23.Text = "abc" ' pasted, no key: back to the last number typed
        Ui.ClickLabel(4)
        Assert.Equal("0", f.TextBox23.Text)
    End Sub

    <Fact>
    Sub ViewSector_OnATiDiskShowsSectors()
        OpenDisk("tiview.dsk", Ui.TiImage("TIVIEW", New PFile("FILE1", 0, 2, {})))
        Ui.ClickLabel(4)
        ' A TI disk is viewed by sector, so 800 clamps to 719, the last of its 720 sectors.
        f.TextBox23.Text = "800"
        Ui.Run("TextBox23_KeyUp", f.TextBox23, New KeyEventArgs(Keys.D0))
        Assert.Equal("719", f.TextBox23.Text)
        Assert.Equal("Disksector: 719", f.ListBox2.Items(0))
    End Sub

    <Fact>
    Sub ExploreDirectory_ShowsTheEntriesInHexAndReturns()
        Ui.Open("explore.dsk", Text1())
        Ui.ClickLabel(5)
        Dim rows = Ui.Items(f.ListBox1)
        ' The volume row shows its first block 0, directory end 6, name length 4, the spaced-out
        ' name, block count 0168 (360) and file count 1.
        Assert.Equal("0000 0006 0000 04W  O R  K         0168 0001 0000 32C1 0000 0000 ", rows(3))
        ' HELLO.TEXT runs from block 6 up to, but not including, 10, with kind 3.
        Assert.Equal("0006 000A 0003 0AH  E L  L O  . T  E X  T              0200 32C1 ", rows(8))
        Assert.Equal("Show FDR", f.Label5.Text)

        Ui.Run("ListBox1_MouseHover", f.ListBox1, EventArgs.Empty)
        ' Hovering turns the same row into plain hex words, name bytes included.
        Assert.Equal("0006 000A 0003 0A48 454C 4C4F 2E54 4558 5400 0000 0000 0200 32C1 ", Ui.Items(f.ListBox1)(8))

        ' A second click leaves the FDR view and brings back the normal listing.
        Ui.ClickLabel(5)
        Assert.Equal("Explore FDR", f.Label5.Text)
        Assert.Contains(Ui.Items(f.ListBox1), Function(r) r.Contains("HELLO.TEXT"))
    End Sub

    <Fact>
    Sub SaveListing_WritesThePcodeAndTiListingsAsText()
        Ui.Open("listing.dsk", Text1())
        Dim out As String = Ui.AnswerNew("short.txt")
        Ui.ClickLabel(6)
        Dim text As String = File.ReadAllText(out)
        ' The short listing is headed by both volume names, padded.
        Assert.StartsWith("P-code name = WORK  -  TI-name = TIDISK    " & vbCrLf, text)
        Assert.Contains(" Nr  Name             Size      Date" & vbCrLf & "  1  HELLO.TEXT         4    12 Jan 25" & vbCrLf, text)

        ' The long listing adds kind, start and end; end shows 9, the last block used, while the
        ' entry stores 10.
        f.CheckBox1.Checked = True
        out = Ui.AnswerNew("long.txt")
        Ui.ClickLabel(6)
        Assert.Contains("  1  HELLO.TEXT       TEXT    4    12 Jan 25    6    9" & vbCrLf, File.ReadAllText(out))

        OpenDisk("tilist.dsk", Ui.TiImage("TILIST", New PFile("FILE1", 0, 20, {})))
        out = Ui.AnswerNew("ti.txt")
        Ui.ClickLabel(6)
        text = File.ReadAllText(out)
        ' A TI listing is headed by the disk name and its sector count, and gives each file's data
        ' sectors as a range.
        Assert.StartsWith("TI-name = TILIST      720 sectors", text)
        Assert.Matches("FILE1 .*  34-53" & vbCrLf, text)
    End Sub

    <Fact>
    Sub DuplicateDirectory_IsMadeAtBlock6AndDroppedAgain()
        Ui.Open("dup.dsk", New PFile("A1", 5, 1, Ui.Bytes("FIRST")))
        Ui.Run("Label10_Click", f.Label10, EventArgs.Empty)
        Ui.ClickLabel(10)
        ' With the copy made, the directory end at 1026 and the first file's start at 1050 (1024 +
        ' 26) both move from 6 to 10, making room for the copy in blocks 6 to 9.
        Assert.Equal(10, Ui.Word(Ui.Disk(), 1026))
        Assert.Equal(10, Ui.Word(Ui.Disk(), 1050))
        Assert.Equal("FIRST", Text.Encoding.ASCII.GetString(Ui.Disk(), 10 * 512, 5))
        ' The first 52 bytes, the volume entry and one file entry, match in the main and copied
        ' directories.
        Assert.Equal(Ui.Disk().Skip(1024).Take(52), Ui.Disk().Skip(3072).Take(52))
        Assert.Equal("Remove Dupl. Dir.", f.Label10.Text)

        Ui.Run("Label10_Click", f.Label10, EventArgs.Empty)
        Ui.ClickLabel(10)
        ' Removing the copy moves the directory end and the file back to block 6.
        Assert.Equal(6, Ui.Word(Ui.Disk(), 1026))
        Assert.Equal(6, Ui.Word(Ui.Disk(), 1050))
        Assert.Equal("FIRST", Text.Encoding.ASCII.GetString(Ui.Disk(), 6 * 512, 5))
        Assert.Equal("Make Dupl. Dir.", f.Label10.Text)

        Ui.Open("nodup.dsk", New PFile("BIG", 5, 351, {1})) ' three blocks free
        Ui.Run("Label10_Click", f.Label10, EventArgs.Empty)
        Ui.ClickLabel(10)
        ' The copy needs four more blocks, more than BIG leaves free.
        Assert.Equal({"not enough space at disk to make a Duplicate Direction"}, Ui.Messages)
        Assert.Equal(6, Ui.Word(Ui.Disk(), 1026))
        Assert.Equal("Make Dupl. Dir.", f.Label10.Text)
    End Sub

    <Fact>
    Sub Crunch_ClosesTheGapsBetweenFiles()
        Ui.Open("gaps.dsk", New PFile("A1", 5, 1, Ui.Bytes("FIRST")), New PFile("A2", 5, 2, Ui.Bytes("SECOND")) With {.Gap = 3})
        Assert.True(f.Label11.Enabled)
        Ui.ClickLabel(11)
        ' A1 sits at 6 to 7 and the 3-block gap puts A2 at 10 to 12; crunching moves it to 7 to 9,
        ' which the second entry's start and end words at 1076 and 1078 show.
        Assert.Equal({7, 9}, {Ui.Word(Ui.Disk(), 1076), Ui.Word(Ui.Disk(), 1078)})
        Assert.Equal("SECOND", Text.Encoding.ASCII.GetString(Ui.Disk(), 7 * 512, 6))
        Assert.Equal(2, Ui.Items(f.ListBox1).Where(Function(r) r.Contains("EMPTY") OrElse r.Contains(" A2 ")).Count())
        ' With no gap left, Crunch is disabled.
        Assert.False(f.Label11.Enabled)

        Dim last(350 * 512 - 1) As Byte ' the file ends in the disk's last byte
        last(last.Length - 1) = 65
        ' A2's 350 blocks from block 10 reach block 360, the disk's end.
        Ui.Open("tolast.dsk", New PFile("A1", 5, 1, Ui.Bytes("FIRST")), New PFile("A2", 5, 350, last) With {.Gap = 3})
        Ui.ClickLabel(11)
        ' After crunching, A2 runs from 7 to 357, so its last byte lands at 357*512-1.
        Assert.Equal(65, Ui.Disk()(357 * 512 - 1))
    End Sub

    <Fact>
    Sub NewPcodeDisk_CreatesSavesAndOpensAnEmptyVolume()
        Ui.ClickLabel(12)
        Assert.Equal("Create a P-Code disk in a new TI-disk", f.Lbl_create.Text)
        Ui.Run("TextBox3_MouseDown", f.TextBox3, Nothing)
        f.TextBox3.Text = "my disk"
        Ui.Run("TextBox4_MouseDown", f.TextBox4, Nothing)
        f.TextBox4.Text = "work"
        Dim out As String = Ui.AnswerNew("newpcode.dsk")
        f.Button2.PerformClick()
        Dim img() As Byte = File.ReadAllBytes(out)
        Assert.Equal(184320, img.Length)
        ' The typed names are upper-cased with spaces removed; the TI name is padded to 10 and DSK
        ' sits at 13.
        Assert.Equal("MYDISK    DSK", Text.Encoding.ASCII.GetString(img, 0, 10) & Text.Encoding.ASCII.GetString(img, 13, 3))
        ' The fresh volume has 360 blocks and no files.
        Assert.Equal({"WORK", "360", "0"}, {f.TextBox2.Text, f.TextBox8.Text, f.TextBox11.Text})
        Assert.Equal(out, f.txt_filenaam.Text)
        Assert.Contains(Ui.Items(f.ListBox1), Function(r) r.Contains("EMPTY"))
        Assert.False(f.PictureBox1.Visible)
    End Sub

    <Fact>
    Sub NewTiDisk_CreatesSavesAndOpensAnEmptyTiDisk()
        Ui.ClickLabel(14)
        Assert.Equal("Create a new TI-disk", f.Lbl_create.Text)
        Ui.Run("TextBox3_MouseDown", f.TextBox3, Nothing)
        f.TextBox3.Text = "games"
        f.Radio1.Checked = True
        Ui.Run("Radio1_MouseClick", f.Radio1, EventArgs.Empty)
        Dim out As String = Ui.AnswerNew("newti.dsk")
        f.Button2.PerformClick()
        Dim img() As Byte = File.ReadAllBytes(out)
        ' Radio1 gives a 360-sector disk: 360 * 256 = 92160 bytes.
        Assert.Equal(92160, img.Length)
        Assert.Equal("GAMES     ", Text.Encoding.ASCII.GetString(img, 0, 10))
        Assert.Equal(360, Ui.Word(img, 10))
        Assert.Equal("View sector", f.Label4.Text)
        Assert.Equal("GAMES     ", f.txtDiskName.Text)
    End Sub

    <Fact>
    Sub ShowTiDirectory_ListsSizesTypesAndSectorChains()
        Ui.Open("beforeti.dsk", Text1())
        f.CheckBox1.Checked = True ' long listing, hidden but still ticked on the TI disk
        Dim ti() As Byte = Ui.TiImage("TIDIR", New PFile("PROG1", 1, 10, {}), New PFile("NOTES", 128 + 8, 3, {}))
        ti(1026) = &HE5 : ti(1027) = &HE5
        OpenDisk("tidir.dsk", ti)
        Ui.ClickLabel(13)
        Dim rows = Ui.Items(f.ListBox1)
        Assert.Equal("Name         Size  Type      Pr  FDR  Data in sectors", rows(0))
        ' Size counts the data sectors plus one for the FDR, so PROG1's 10 sectors show as 11 and
        ' NOTES's 3 as 4; the data ranges follow on from one another.
        Assert.Matches("^PROG1 +11 +Progr +2 +34-43$", rows(3))
        Assert.Matches("^NOTES +4 +di/va +0 +Pr +3 +44-46$", rows(4))
        Assert.Equal("Show FDR", f.Label5.Text)
    End Sub

    <Fact>
    Sub ListingViews_LongListingContentAndText()
        Ui.Open("views.dsk", Text1(), New PFile("A1", 5, 1, Ui.Bytes("FIRST")))
        f.CheckBox1.Checked = True
        Assert.Equal(" Nr  Name             Kind  Size      Date   Start End", f.Label54.Text)
        ' HELLO.TEXT fills blocks 6 to 9, so A1 starts and ends at block 10.
        Assert.Equal("  2  A1               DATA    1    12 Jan 25   10   10", Ui.Items(f.ListBox1)(1))

        f.ListBox1.SelectedIndex = 1
        f.CheckBox2.Checked = True
        Assert.True(f.ListBox2.Visible)
        ' The content view shows the selected file's first block, here disk block 10 at offset
        ' 001400 hex = 5120 = 10*512.
        Assert.Equal("Diskblocknr: 10  Filebloknr: 0", f.ListBox2.Items(0))
        Assert.Equal("001400  4649 5253 5400 0000 _ 0000 0000 0000 0000     FIRST..._........", f.ListBox2.Items(1))

        f.ListBox1.SelectedIndex = 0
        f.CheckBox3.Checked = True
        ' For a TEXT file the view shows the decoded lines.
        Assert.Equal({"program hello;", "end."}, Ui.Items(f.ListBox2).Take(2))

        ' A double-click closes the view and unticks its box.
        Ui.Run("ListBox2_DoubleClick", f.ListBox2, EventArgs.Empty)
        Assert.False(f.ListBox2.Visible)
        Assert.False(f.CheckBox2.Checked)
    End Sub

    <Fact>
    Sub NamesTyped_AreWrittenIntoTheImage()
        Ui.Open("names.dsk", Text1())
        Ui.Run("txtDiskName_MouseDown", f.txtDiskName, Nothing)
        f.txtDiskName.Text = "ti disk"
        ' Typed names are upper-cased, have their spaces removed and are written into the image at
        ' once, the TI name padded to 10.
        Assert.Equal("TIDISK", f.txtDiskName.Text)
        Assert.Equal("TIDISK    ", Text.Encoding.ASCII.GetString(Ui.Disk(), 0, 10))
        Ui.Run("TextBox2_MouseDown", f.TextBox2, Nothing)
        f.TextBox2.Text = "vol two"
        Assert.Equal("VOLTWO", Text.Encoding.ASCII.GetString(Ui.Disk(), 1031, Ui.Disk()(1030)))
        ' After focus is lost, text set on the box no longer reaches the image.
        Ui.Run("TextBox2_LostFocus", f.TextBox2, EventArgs.Empty)
        f.TextBox2.Text = "shown"
        Assert.Equal("VOLTWO", Text.Encoding.ASCII.GetString(Ui.Disk(), 1031, Ui.Disk()(1030)))
    End Sub

    <Fact>
    Sub UnsavedChanges_ComeFirstThenSaveOrDiscardGoesOn()
        Ui.Open("guard.dsk", Text1())
        ' Setting the date marks the disk as changed.
        Ui.ClickLabel(3) ' a change
        Ui.ClickLabel(0)
        Assert.Equal("Current disk has been changed", f.Lbl_create.Text)
        Assert.True(f.Button5.Visible AndAlso f.Button6.Visible)
        Dim other As String = Ui.TempFile("other.dsk")
        File.WriteAllBytes(other, Ui.PcodeImage("OTHER", {}))
        Ui.Answer(other)
        ' Button6 discards the change and goes on with the open.
        f.Button6.PerformClick()
        Assert.Equal("OTHER", f.TextBox2.Text)

        Ui.ClickLabel(3)
        Ui.ClickLabel(12)
        Assert.Equal("Current disk has been changed", f.Lbl_create.Text)
        Dim out As String = Ui.AnswerNew("guarded.dsk")
        ' Button5 saves first, so the saved file carries the new date word, then goes on to the
        ' new-disk form.
        f.Button5.PerformClick()
        Assert.Equal(Ui.Word(Ui.Disk(), 1044), Ui.Word(File.ReadAllBytes(out), 1044))
        Assert.Equal("Create a P-Code disk in a new TI-disk", f.Lbl_create.Text)
        Assert.True(f.PictureBox1.Visible)

        Ui.ClickLabel(3)
        Dim closing As New FormClosingEventArgs(CloseReason.UserClosing, False)
        ' Closing with unsaved changes is cancelled and the prompt is shown instead.
        Ui.Run("Form1_FormClosing", f, closing)
        Assert.True(closing.Cancel)
        Assert.Equal("Current disk has been changed", f.Lbl_create.Text)
    End Sub
End Class
