' Turns the raw directory bytes in buff into listings and handles the listing's clicks. showF
' decodes a volume header and 26-byte file entries from offset 1024, using getWord, ReadName and
' gtdate, and fills the parallel long/short row arrays and block ranges. makeFDRtxt and
' makeTI_FDRtxt serialise those rows (or tidir) into txtbuf as CR/LF text for Storetxt, and
' Storepcode writes raw txtbuf bytes to a chosen file. The ListBox1 handlers map a 1-based row
' number back to those arrays to load content or open the ListBox3 popup. putWord, putName and
' ptDate write fields back into buff in the same big-endian layout.
Imports System.IO

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes the first z bytes of txtbuf to a file picked in SaveFileDialog1, starting in the
    ''' folder of the last save and offering pcnaam as the default name.
    ''' </summary>
    Private Sub Storepcode(ByVal z As Integer, ByVal pcnaam As String)
        SaveFileDialog1.OverwritePrompt = True
        SaveFileDialog1.InitialDirectory = file_out
        SaveFileDialog1.Title = "Save pcode as:"
        SaveFileDialog1.FileName = pcnaam
        SaveFileDialog1.Filter = "Show all files (*.*)|*.*"
        ' Cleared before the dialog opens so that only a True set while this dialog is showing
        ' leads to the write below.
        savestatus = False
        SaveFileDialog1.ShowDialog()
        If savestatus = True Then
            Dim writer As BinaryWriter
            ' file_out keeps the chosen path, so the next save dialog opens in the same folder
            ' even if the write then fails.
            file_out = SaveFileDialog1.FileName.ToString
            Try
                ' FileMode.Create truncates an existing file; z must not exceed the length of
                ' txtbuf or Write throws and the error box below is shown.
                writer = New BinaryWriter(New FileStream(file_out, FileMode.Create))
                writer.Write(txtbuf, 0, z)
                writer.Close()
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Decodes the directory in buff and fills the row arrays used by the listings and the click
    ''' handlers. Long rows also list EMPTY gaps between files, while short rows list only files. A
    ''' final EMPTY row holds the blocks after the last file.
    ''' </summary>
    Private Sub showF()
        Dim ffb, ldfb, afb, ffb1, lfb1, lfblocks As Integer
        Dim lfb As Short
        Dim nstr, nstrj, lstr As String
        Dim dt As Boolean
        Space = True
        Dim nm As String

        ' A disk name is read only when the image is flagged as TI-readable: ten raw bytes from
        ' offset 0, with the size word at 10.
        If NoTI_dsk = False Then
            nm = ""
            For a = 0 To 9
                nm = nm & Chr(buff(a))
            Next
            txtDiskName.Text = nm
            disc_size = getWord(10)
        Else
            txtDiskName.Text = "Not a TI-disk"
            lbl(ST).Enabled = False
            disc_size = 0
        End If
        langsteadd = 0
        ' Volume header fields at 1024: the first block after the directory at 1026, a
        ' length-prefixed name at 1030, the block count at 1038, the file count at 1040 and a
        ' packed date at 1044.
        FBlock = getWord(1026)
        VolName = ReadName(1030)

        NumBlocks = getWord(1038)
        disc_sizeP = NumBlocks
        ' Always overrides the size read at offset 10, counting two sectors per block; imageSect
        ' below reports the larger of this and disc_sizeReal.
        disc_size = NumBlocks * 2
        If disc_sizeReal > disc_size Then imageSect = disc_sizeReal.ToString & " sectors" Else imageSect = disc_size.ToString & " sectors"

        NumFiles = getWord(1040)
        ffb = getWord(1044)
        DiskDate = gtdate(ffb)
        kopregel1 = VolName
        kopregel2 = "" & NumFiles & " files - " & "Diskdate = " & DiskDate & " - disksize = " & NumBlocks & " - free blocks = " & ""
        ' ldfb subtracts only file sizes, so it ends as all free blocks; totLFblks also subtracts
        ' gaps, so it ends as the blocks after the last file. Example: 320 blocks, FBlock 6, files
        ' 6-20 and 30-40 give ldfb 290 and totLFblks 280.
        ldfb = NumBlocks - FBlock

        totLFblks = ldfb
        lfblocks = 0 : shortregels = 0 : longregels = 0

        lfb = FBlock
        emptyflag = False

        ' With 78 or more entries the file loop is skipped, and only the trailing EMPTY row is
        ' built.
        If NumFiles < 78 Then
            For a = 1 To NumFiles
                getPfiles(a, dt)
                If dt = False Then
                    ' A file starting after the end of the previous one (lfb) leaves a gap; it
                    ' gets its own EMPTY long row covering lfb to the file's first block minus
                    ' one.
                    If FFBlock(a) > lfb Then
                        lfblocks += 1
                        longregels += 1
                        If longregels > 155 Then
                            MessageBox.Show("too much files")
                            a = NumFiles
                        End If
                        longblocks(longregels, 0) = lfb
                        longblocks(longregels, 1) = FFBlock(a) - 1
                        ' Column 2 links a long row to a short row; for a gap it is the number of
                        ' file rows so far, so the gap points at the preceding file.
                        longblocks(longregels, 2) = shortregels
                        longkind(longregels) = ""
                        longnm(longregels) = "EMPTY"
                        ffb1 = FFBlock(a) - lfb
                        totLFblks = totLFblks - ffb1

                        ' Right-aligns a number into three characters: "7" becomes "  7", "42"
                        ' becomes " 42" and "123" stays "123".
                        nstr = Mid("  " & ffb1.ToString, Len(ffb1.ToString), 3)
                        nstrj = Mid("  " & longblocks(longregels, 0).ToString, Len(longblocks(longregels, 0).ToString), 3)
                        lstr = Mid("  " & longblocks(longregels, 1).ToString, Len(longblocks(longregels, 1).ToString), 3)

                        longdir(longregels) = "     " & Mid("EMPTY               ", 1, 15) & "  " & "    " & "  " & nstr & "               " & nstrj & "  " & lstr
                        emptyflag = True
                        lbl(Ch).Enabled = True
                    End If
                    lfblocks += 1
                    longregels += 1
                    ' Assigning the loop variable makes this the last iteration; the current row
                    ' is still stored.
                    If longregels > 155 Then
                        MessageBox.Show("too much files")
                        a = NumFiles
                    End If
                    shortregels += 1
                    If shortregels > 77 Then
                        MessageBox.Show("too much files")
                        a = NumFiles
                    End If
                    longblocks(longregels, 0) = FFBlock(a)
                    ' LFBlock is treated as one past the last block, so a file with blocks 6 to 20
                    ' shows end 19 and size 14.
                    longblocks(longregels, 1) = LFBlock(a) - 1
                    longblocks(longregels, 2) = shortregels
                    shortblocks(shortregels, 0) = FFBlock(a)
                    shortblocks(shortregels, 1) = LFBlock(a) - 1

                    longnm(longregels) = PFName(a)
                    shortnm(shortregels) = PFName(a)
                    longkind(longregels) = FKind(a)
                    shortkind(shortregels) = FKind(a)

                    ffb1 = LFBlock(a) - FFBlock(a)
                    lfb1 = LFBlock(a)
                    ' lfb now marks where the next file should begin, which is how the next
                    ' iteration detects a gap.
                    lfb = lfb1
                    ldfb = ldfb - ffb1
                    totLFblks = totLFblks - ffb1
                    nstr = Mid("  " & ffb1.ToString, Len(ffb1.ToString), 3)
                    nstrj = Mid("  " & longblocks(longregels, 0).ToString, Len(longblocks(longregels, 0).ToString), 3)
                    lstr = Mid("  " & longblocks(longregels, 1).ToString, Len(longblocks(longregels, 1).ToString), 3)

                    lstr = Mid("  " & longblocks(longregels, 1).ToString, Len(longblocks(longregels, 1).ToString), 3)

                    ' Row layout: three-character entry number, two spaces, name padded or cut to
                    ' 15 characters, then kind, size, date, start and end. The ListBox1 handlers
                    ' rely on the name starting at column 6.
                    longdir(longregels) = Mid("  " & a.ToString, Len(a.ToString), 3) & "  " & Mid(PFName(a) & "               ", 1, 15) & "  " & FKind(a) & "  " & nstr & "    " & Pdate(a) & "  " & nstrj & "  " & lstr
                    shortdir(shortregels) = Mid("  " & a.ToString, Len(a.ToString), 3) & "  " & Mid(PFName(a) & "               ", 1, 15) & "  " & nstr & "    " & Pdate(a)
                End If
            Next
        Else

        End If
        ' 999999 is stored in the row after the last one in each block table as an end marker.
        longblocks(longregels + 1, 0) = 999999
        shortblocks(shortregels + 1, 0) = 999999

        ' Byte 1027 is the low byte of the FBlock word; a value of 6 is taken to mean there is no
        ' duplicate directory, and the menu label offers to make or remove one.
        If buff(1027) = 6 Then dupdir = False Else dupdir = True

        If dupdir = True Then
            lbl(DM).Text = "Remove Dupl. Dir."
        Else
            lbl(DM).Text = "Make Dupl. Dir."
        End If


        ' Adds the trailing EMPTY row, sized by the blocks left after the last file, to both
        ' listings.
        lfblocks += 1
        longregels += 1
        shortregels += 1

        afb = totLFblks

        nstr = Mid("  " & afb.ToString, Len(afb.ToString), 3)

        longdir(longregels) = "     " & Mid("EMPTY               ", 1, 15) & "  " & "    " & "  " & nstr
        shortdir(shortregels) = "     " & Mid("EMPTY               ", 1, 15) & "  " & nstr
        lastFreeBlock = totLFblks
        FreeBlocks = ldfb
        TextBox2.Text = kopregel1
        Label24.Text = "Free blocks:"
        Label25.Text = "Number last free blocks:"
        Label27.Text = "DiskDate:"
        Label26.Text = "Number of files:"
        TextBox9.Text = ldfb
        TextBox10.Text = totLFblks
        TextBox12.Text = DiskDate
        TextBox11.Text = NumFiles
        If disc_size = 0 Then disc_size = NumBlocks * 2
        TextBox7.Text = disc_size
        TextBox8.Text = NumBlocks
        disc_sizeP = NumBlocks
        If disc_sizeReal > disc_size Then imageSect = disc_sizeReal.ToString & " sectors" Else imageSect = disc_size.ToString & " sectors"
        Label66.Text = "P-Code-name:"
        Label23.Visible = True
        ' regelaantal counts long rows, including gaps and the trailing EMPTY row.
        regelaantal = lfblocks
        TextBox2.Visible = True
        Label66.Visible = True
        If tiD = False Then
            CheckBox1.Visible = True
            CheckBox2.Visible = True
        End If
    End Sub
    ''' <summary>
    ''' Builds a text listing in a fresh 10001-byte txtbuf: three header lines, a blank line, a
    ''' column header, then long or short rows depending on CheckBox1, each ending in CR LF. It then
    ''' passes the byte count to Storetxt. The whole listing must fit in that buffer.
    ''' </summary>
    Private Sub makeFDRtxt()
        txtbuf = New Byte(10000) {}

        Dim a As Integer
        Dim regel1, regel2, regel3, regel6 As String
        If CheckBox1.Checked Then
            regel6 = " Nr  Name             Kind  Size      Date   Start End"
        Else
            regel6 = " Nr  Name             Size      Date"
            ' In short mode ListBox1 is also refilled from shortdir before the text is built.
            addlist(shortdir, shortregels)
        End If
        regel1 = "P-code name = " & TextBox2.Text & "  -  TI-name = " & txtDiskName.Text
        regel2 = "Windowsname = " & txt_filenaam.Text
        regel3 = TextBox9.Text & " blocks free from " & TextBox8.Text
        a = 0

        For b = 1 To Len(regel1)
            ' Asc gives the ANSI code of each character, so each character becomes one byte.
            txtbuf(a) = Asc(Mid(regel1, b, 1))
            a += 1
        Next
        txtbuf(a) = 13
        txtbuf(a + 1) = 10
        a += 2
        For b = 1 To Len(regel2)
            txtbuf(a) = Asc(Mid(regel2, b, 1))
            a += 1
        Next
        txtbuf(a) = 13
        txtbuf(a + 1) = 10
        a += 2
        For b = 1 To Len(regel3)
            txtbuf(a) = Asc(Mid(regel3, b, 1))
            a += 1
        Next
        txtbuf(a) = 13
        txtbuf(a + 1) = 10
        a += 2
        ' A second CR LF leaves a blank line between the header lines and the column titles.
        txtbuf(a) = 13
        txtbuf(a + 1) = 10
        a += 2
        For b = 1 To Len(regel6)
            txtbuf(a) = Asc(Mid(regel6, b, 1))
            a += 1
        Next
        txtbuf(a) = 13
        txtbuf(a + 1) = 10
        a += 2

        If CheckBox1.Checked Then

            ' Rows 1 to longregels include the trailing EMPTY row added by showF.
            For j = 1 To longregels

                For b = 1 To Len(longdir(j))
                    txtbuf(a) = Asc(Mid(longdir(j), b, 1))
                    a += 1
                Next
                txtbuf(a) = 13
                txtbuf(a + 1) = 10
                a += 2

            Next
        Else

            For j = 1 To shortregels

                For b = 1 To Len(shortdir(j))
                    txtbuf(a) = Asc(Mid(shortdir(j), b, 1))
                    a += 1
                Next
                txtbuf(a) = 13
                txtbuf(a + 1) = 10
                a += 2

            Next
        End If

        filename = disk_name
        ' saves the listing to textfile
        Storetxt(a)
        txtbuf(a) = 13
        txtbuf(a + 1) = 10
        a += 2
    End Sub
    ''' <summary>
    ''' Same byte-by-byte CR/LF text building as makeFDRtxt, but for the tiregels rows in tidir,
    ''' with a single column header and a blank line at the end.
    ''' </summary>
    Private Sub makeTI_FDRtxt()
        txtbuf = New Byte(10000) {}

        Dim a As Integer
        Dim regel1, regel2, regel5 As String
        regel5 = "Name         Size  Type      Pr  FDR  Data In sectors"
        ' Pads or cuts the name part to 22 characters so the sector count starts in a fixed
        ' column.
        regel1 = Mid("TI-name = " & txtDiskName.Text & "           ", 1, 22) & TextBox7.Text & " sectors"
        regel2 = "Windowsname = " & txt_filenaam.Text

        a = 0

        For b = 1 To Len(regel1)
            txtbuf(a) = Asc(Mid(regel1, b, 1))
            a += 1
        Next
        txtbuf(a) = 13
        txtbuf(a + 1) = 10
        a += 2
        For b = 1 To Len(regel2)
            txtbuf(a) = Asc(Mid(regel2, b, 1))
            a += 1
        Next
        txtbuf(a) = 13
        txtbuf(a + 1) = 10
        a += 2
        txtbuf(a) = 13
        txtbuf(a + 1) = 10
        a += 2
        For b = 1 To Len(regel5)
            txtbuf(a) = Asc(Mid(regel5, b, 1))
            a += 1
        Next
        txtbuf(a) = 13
        txtbuf(a + 1) = 10
        a += 2

        For j = 1 To tiregels

            For b = 1 To Len(tidir(j))
                txtbuf(a) = Asc(Mid(tidir(j), b, 1))
                a += 1
            Next
            txtbuf(a) = 13
            txtbuf(a + 1) = 10
            a += 2

        Next
        ' This final CR LF is counted in a, so the saved file ends with a blank line.
        txtbuf(a) = 13
        txtbuf(a + 1) = 10
        a += 2

        filename = disk_name
        ' saves TI_FDR to textfile
        Storetxt(a)
    End Sub
    Private Sub backFDR()
        ' Writes the current file count back into the volume header, in the same big-endian word
        ' that showF reads.
        putWord(1040, NumFiles)
    End Sub
    ''' <summary>
    ''' Reads a length-prefixed name: the byte at a gives the count, and the characters follow it. a
    ''' is passed by value, so stepping it does not affect the caller.
    ''' </summary>
    Private Function ReadName(ByVal a As Integer)
        Dim i, b As Integer
        Dim txt As String
        i = buff(a)
        txt = ""
        For b = 1 To i
            a += 1
            txt = txt & Chr(buff(a))
        Next
        Return (txt)
    End Function
    Private Sub putName(ByVal nm As String, ByVal a As Integer)
        Dim i As Integer
        ' The length byte is written first and then drives the loop, so a name must be at most 255
        ' characters to fit in the byte.
        buff(a) = Len(nm)
        For i = 1 To buff(a)
            buff(a + i) = Asc(Mid(nm, i, 1))
        Next
    End Sub
    Private Function getWord(ByVal a As Integer)
        ' Big-endian: bytes 1 and 64 at a and a+1 give 1*256+64 = 320.
        Return (buff(a) * 256 + buff(a + 1))
    End Function
    ''' <summary>
    ''' Stores w as two big-endian bytes, high byte first. Each part is assigned to a Byte, so w
    ''' must be between 0 and 65535. For example, 320 stores 1 and 64.
    ''' </summary>
    Private Sub putWord(ByVal a As Integer, ByVal w As Integer)
        Dim b As Byte
        b = w >> 8
        buff(a) = b
        b = w And 255
        buff(a + 1) = b
    End Sub
    ''' <summary>
    ''' Unpacks a 16-bit date: bits 9-15 give a two-digit year, bits 4-8 give the leading number and
    ''' bits 0-3 index maanden.
    ''' </summary>
    Private Function gtdate(ByVal d As Integer) As String
        Dim j, m, dg, y As Integer
        Dim dtstrng As String
        ' Example: d = 3827 gives y = 7, m = 15 and dg = 3, formatted as "15 ", maanden(2), then "
        ' 07".
        j = d And 65024
        y = j >> 9
        j = d And 496
        m = j >> 4
        j = d And 15
        dg = j
        If y < 0 Then y = 0
        ' Zero fields are raised to 1 so an empty date still formats, and maanden(dg - 1) never
        ' gets a negative index.
        If m < 1 Then m = 1
        If dg < 1 Then dg = 1
        dtstrng = Mid(" " & m.ToString, Len(m.ToString), 2) & " " & maanden(dg - 1) & " " & Mid("0" & y.ToString, Len(y.ToString), 2)
        Return (dtstrng)
    End Function
    ''' <summary>
    ''' Packs a date in the layout gtdate reads: two-digit year in bits 9-15, d in bits 4-8 and m in
    ''' bits 0-3. Fields are added without masking, so m must be 0-15 and d 0-31, or they spill into
    ''' the next field.
    ''' </summary>
    Private Sub ptDate(ByVal a As Integer, ByVal y As Integer, ByVal m As Integer, ByVal d As Integer)
        Dim d1, d2 As Integer
        d1 = y Mod 100
        d1 = d1 << 9
        d2 = m
        d1 = d1 + d2
        d2 = d
        d2 = d2 << 4
        d1 = d1 + d2
        buff(a + 1) = d1 And 255
        buff(a) = d1 >> 8
        ' The same packed date is also copied into the volume date word at 1044, and dsk_change
        ' marks the image as modified.
        buff(1045) = buff(a + 1)
        buff(1044) = buff(a)
        dsk_change = True
    End Sub
    ''' <summary>
    ''' Replaces ListBox1's contents with bf(1) to bf(a); BeginUpdate/EndUpdate keep the control
    ''' from redrawing after each added item.
    ''' </summary>
    Private Sub addlist(ByVal bf() As String, ByVal a As Integer)
        Dim i As Integer
        ListBox1.Items.Clear()
        ListBox1.BeginUpdate()
        If langsteadd > 1 Then
            ListBox1.Items.Add("Name         Size  Type      Pr  FDR  Data in sectors")
            ' The underline is at least 50 + 4 - 38 = 16 characters long. langsteadd is then reset
            ' to 0, so the header appears only on the first refill after it is set.
            If langsteadd < 50 Then langsteadd = 50
            ListBox1.Items.Add("___________  ____  ________  __  ___  " & Mid(langestr, 1, langsteadd + 4 - 38))

            ListBox1.Items.Add("")
            Label68.Text = ""
            langsteadd = 0
        End If
        ' If the first row is an empty string, nothing is added and the list stays cleared.
        If bf(1) <> "" Then
            For i = 1 To a
                ListBox1.Items.Add(bf(i))
            Next
        End If
        ListBox1.EndUpdate()
    End Sub
    ''' <summary>
    ''' Decodes directory entry a into the per-file arrays: first block at +0, end block at +2, kind
    ''' byte at +5, name at +6, bytes-in-last-block at +22 and a packed date at +24.
    ''' </summary>
    Private Sub getPfiles(ByVal a As Integer, ByVal wrng As Boolean)
        Dim j, dtint As Integer
        wrng = False
        Try
            ' Entries are 26 bytes after the volume header at 1024, so entry 1 starts at 1050 and
            ' entry 2 at 1076.
            j = (a * 26) + 1024
            FFBlock(a) = getWord(j)
            LFBlock(a) = getWord(j + 2)
            Select Case buff(j + 5)
                Case 2
                    FKind(a) = "CODE"
                Case 3
                    FKind(a) = "TEXT"
                Case 5
                    FKind(a) = "DATA"
                Case Else
                    ' Any kind byte other than 2, 3 or 5 gives four spaces, so row columns stay
                    ' aligned.
                    FKind(a) = "    "
            End Select
            PFName(a) = ReadName(j + 6)
            PBytes(a) = getWord(j + 22)
            dtint = getWord(j + 24)
            Pdate(a) = gtdate(dtint)
            wrng = False
        Catch ex As Exception
            ' If reading fails partway, such as an index past the end of buff, the entry gets
            ' placeholder values, while fields already set stay as they were.
            PFName(a) = "error"
            PBytes(a) = 0
            dtint = 0
            Pdate(a) = ""
            wrng = True
        End Try
    End Sub
    Private Sub verwijder_medium()
        ' Returns every label from 0 to NT+2 that is highlighted MediumBlue to RoyalBlue.
        For i = 0 To NT + 2
            If lbl(i).BackColor = Color.MediumBlue Then lbl(i).BackColor = Color.RoyalBlue
        Next
    End Sub
    ''' <summary>
    ''' On a right-click over a file row, fills ListBox3 with the four clickOpties, plus extra items
    ''' for TEXT or DATA files and Cancel. It then places the popup above the pointer. wclick
    ''' records which menu was built: 1 plain, 2 TEXT, 3 DATA.
    ''' </summary>
    Private Sub ListBox1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListBox1.MouseDown
        Dim globalPoint As Point
        Dim relativePoint As Point
        Dim regelnr, lb1_sel As Integer
        Dim movegood As Boolean
        globalPoint = MousePosition
        relativePoint = Me.PointToClient(globalPoint)
        Top_L1 = ListBox1.TopIndex

        If e.Button = Windows.Forms.MouseButtons.Right Then
            If e.Button = Windows.Forms.MouseButtons.Right Then

                lb1_sel = ListBox1.IndexFromPoint(e.X, e.Y)
                ListBox3.Visible = False
                PictureBox3.Visible = False
                ' Setting SelectedIndex also raises SelectedIndexChanged, which loads that row's
                ' content before the clicked row is selected below.
                ListBox1.SelectedIndex = 0
                ' The last list item is excluded; in a listing from showF that is the trailing
                ' EMPTY row.
                If lb1_sel <> -1 And lb1_sel < ListBox1.Items.Count - 1 Then
                    ListBox1.SelectedIndex = lb1_sel
                    ListBox1.TopIndex = ListBox1.SelectedIndex
                    ' Row arrays are 1-based while ListBox indexes start at 0, so item 0 is row 1.
                    regelnr = lb1_sel + 1
                    fmenu = True
                    ListBox3.Items.Clear()
                    For i = 0 To 3
                        ListBox3.Items.Add(clickOpties(i))
                    Next
                    ListBox3.Size = New System.Drawing.Point(220, 85)
                    PictureBox3.Size = New System.Drawing.Point(220, 84)
                    movegood = True
                    wclick = 1
                    ' The popup is not shown when the click is right of x = 166 in form
                    ' coordinates.
                    If relativePoint.X > 166 Then
                        movegood = False
                    End If
                    If Explore = False Then
                        If CheckBox1.Checked Then
                            If longnm(regelnr) = "EMPTY" Or longnm(regelnr) = "" Then
                                movegood = False
                            Else
                                ListBox3.Location = New System.Drawing.Point(166, relativePoint.Y - 85 - 8)
                                PictureBox3.Location = New System.Drawing.Point(170, relativePoint.Y + 4 - 84 - 8)

                                If longkind(regelnr) = "TEXT" Then
                                    wclick = 2
                                    ListBox3.Items.Add("Save text to Windows")
                                    ListBox3.Items.Add("Edit text in Notepad")
                                    ' Each extra item needs a taller popup, and the popup is moved
                                    ' up by its height so it stays above the pointer.
                                    ListBox3.Size = New System.Drawing.Point(220, 129)
                                    PictureBox3.Size = New System.Drawing.Point(220, 116)
                                    ListBox3.Location = New System.Drawing.Point(166, relativePoint.Y - 129 + 6)
                                    PictureBox3.Location = New System.Drawing.Point(170, relativePoint.Y + 4 - 129 + 6)
                                End If
                                If longkind(regelnr) = "DATA" Then
                                    wclick = 3
                                    ListBox3.Items.Add("Edit data in Notepad")
                                    ListBox3.Size = New System.Drawing.Point(220, 102)
                                    PictureBox3.Size = New System.Drawing.Point(220, 100)
                                    ListBox3.Location = New System.Drawing.Point(166, relativePoint.Y - 102 - 6)
                                    PictureBox3.Location = New System.Drawing.Point(170, relativePoint.Y + 4 - 100 - 6)
                                End If
                                ListBox3.Items.Add("Cancel")

                                ListBox1.SelectedIndex = regelnr - 1
                                ' Restores the scroll position saved on entry, undoing the scroll
                                ' from setting TopIndex earlier.
                                ListBox1.TopIndex = Top_L1
                                lb1_s = regelnr - 1
                            End If
                            If movegood = True Then
                                ListBox3.Visible = True
                                PictureBox3.Visible = True
                                ListBox3.BringToFront()
                            Else
                                ListBox3.Visible = False
                                PictureBox3.Visible = False
                            End If
                        Else
                            If shortnm(regelnr) = "EMPTY" Or shortnm(regelnr) = "" Then
                                movegood = False
                            Else
                                ListBox3.Location = New System.Drawing.Point(166, relativePoint.Y - 85 - 8)
                                PictureBox3.Location = New System.Drawing.Point(170, relativePoint.Y + 4 - 84 - 8)

                                If shortkind(regelnr) = "TEXT" Then
                                    wclick = 2
                                    ListBox3.Items.Add("Save text to Windows")
                                    ListBox3.Items.Add("Edit text in Notepad")
                                    ListBox3.Size = New System.Drawing.Point(220, 129)
                                    PictureBox3.Size = New System.Drawing.Point(220, 116)
                                    ListBox3.Location = New System.Drawing.Point(166, relativePoint.Y - 129 + 6)
                                    PictureBox3.Location = New System.Drawing.Point(170, relativePoint.Y + 4 - 129 + 6)

                                End If
                                If shortkind(regelnr) = "DATA" Then
                                    wclick = 3
                                    ListBox3.Items.Add("Edit data in Notepad")
                                    ListBox3.Size = New System.Drawing.Point(220, 102)
                                    PictureBox3.Size = New System.Drawing.Point(220, 100)
                                    ListBox3.Location = New System.Drawing.Point(166, relativePoint.Y - 102 - 6)
                                    PictureBox3.Location = New System.Drawing.Point(170, relativePoint.Y + 4 - 100 - 6)

                                End If
                                ListBox3.Items.Add("Cancel")

                                ListBox1.SelectedIndex = regelnr - 1
                                ListBox1.TopIndex = Top_L1
                                lb1_s = regelnr - 1
                                lb1_top = Top_L1

                            End If
                            If movegood = True Then
                                ListBox3.Visible = True
                                PictureBox3.Visible = True
                                ListBox3.BringToFront()
                            Else
                                ListBox3.Visible = False
                                PictureBox3.Visible = False
                            End If

                        End If
                    End If
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' While move1 is set, hovering rebuilds the list through expFDR2 with Lbl_Mouse True. The
    ''' radio buttons and the save label are hidden whether or not move1 is set.
    ''' </summary>
    Private Sub ListBox1_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBox1.MouseHover
        If move1 = True Then
            Lbl_Mouse = True
            ListBox1.Items.Clear()
            Call expFDR2()

        End If
        Radio7.Visible = False
        Radio8.Visible = False
        Radio9.Visible = False
        Radio10.Visible = False
        Radio11.Visible = False
        Radio12.Visible = False
        Radio13.Visible = False
        Label_SaveAs.Visible = False
    End Sub
    Private Sub ListBox1_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBox1.MouseLeave
        ' Rebuilds the list with Lbl_Mouse False, so hover and leave show the two forms expFDR2
        ' produces.
        If move1 = True Then
            Lbl_Mouse = False
            ListBox1.Items.Clear()
            Call expFDR2()
        End If

    End Sub
    ''' <summary>
    ''' Loads the clicked row's block range through plaatsContent and records it in van and tot,
    ''' along with the file's name and short index for later actions. In TI mode it first hides the
    ''' p-code-only controls.
    ''' </summary>
    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged
        Dim klik As Integer

        ListBox3.Visible = False
        PictureBox3.Visible = False
        CheckBox1.Visible = True
        CheckBox2.Visible = True


        If tiD Then
            CheckBox3.Checked = False
            CheckBox3.Visible = False
            ListBox1.Size = New System.Drawing.Point(608, 570)
            ListBox2.Visible = False
            PictureBox6.Visible = False
            CheckBox1.Location = New System.Drawing.Point(10, 684)
            CheckBox2.Location = New System.Drawing.Point(130, 684)
            CheckBox3.Location = New System.Drawing.Point(229, 684)
            CheckBox2.Visible = False
            CheckBox1.Visible = False
            CheckBox2.Checked = False
            Label20.Text = ""
        End If

        If Explore = False Then


            klik = ListBox1.SelectedIndex + 1
            ListBox2.Items.Clear()
            blockdispl = False
            ' Takes 16 characters from column 5: the space before the name plus the 15-character
            ' name field built in showF.
            selecteditem = Mid(ListBox1.SelectedItem, 5, 16)
            If CheckBox1.Checked Then
                ' In long mode the row may be a gap, so editfile comes from column 2 (the linked
                ' short row) rather than the row number.
                editfile = longblocks(klik, 2)
                plaatsContent(longblocks(klik, 0), longblocks(klik, 1))
                If longkind(klik) = "TEXT" Then
                    Gebruiken()
                    If tiD = False Then CheckBox3.Visible = True
                Else
                    Gebruiken()
                    CheckBox3.Visible = False
                End If
                van = longblocks(klik, 0)
                tot = longblocks(klik, 1)

                filename = longnm(klik)
            Else
                editfile = klik
                plaatsContent(shortblocks(klik, 0), shortblocks(klik, 1))
                If shortkind(klik) = "TEXT" Then
                    Gebruiken()
                    CheckBox3.Visible = True
                Else
                    Gebruiken()
                    CheckBox3.Visible = False
                End If
                van = shortblocks(klik, 0)
                tot = shortblocks(klik, 1)
                filename = shortnm(klik)
            End If

            ' When CheckBox3 is checked, the loaded content is also shown as text.
            If CheckBox3.Checked Then
                showtext()
                PictureBox6.Visible = False
            End If
        End If
    End Sub
    Private Sub CheckBox1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        ' Switching between long and short listings leaves explore mode and, for a p-code disk,
        ' redraws the directory so the row arrays match the list shown.
        Explore = False
        move1 = False
        lbl(EF).Text = "Explore FDR"
        If PDisk Then Call showFDR()

    End Sub
End Class
