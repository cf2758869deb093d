' Builds and inspects disk images held in the shared byte array buff, where a sector n starts at
' offset n*256: a TI volume header at 0, a file index at 256, descriptor records after it, and for
' P-code disks a directory at 1024 made of 26-byte entries. ShowTIfdr walks the index and builds
' one text line per file through getTIname, getFileFlag and getInfo, while expFDR2 dumps the
' P-code directory as hex and CheckPDisk scores it. Creation runs in steps: makeTI or makePC opens
' a panel through ViewBox and a colour routine, then Button2 calls CreateDisk, which fills buff
' through plaatsinhoudTI and, for P-code, plaatsinhoudPC, and saves it. tiD, PDisk, disc_size and
' the change flags are form-wide state that these steps pass between them.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Formats a length-prefixed name at pos as two hex digits for the length byte, then one slot
    ''' per character, padded with empty slots up to width slots in all. Slots are alternately three
    ''' and two characters wide, starting with three, so the text lines up under the hex words that
    ''' mk_hexstr writes beside it.
    ''' </summary>
    Private Function ExpName(ByVal pos As Integer, ByVal width As Integer)
        Dim result As String
        Dim n As Integer
        Dim odd As Boolean
        odd = True
        ' Prefixing "00" and keeping the last two characters gives a two-digit hex value: 5
        ' becomes "005" and then "05", and 255 becomes "00FF" and then "FF".
        result = "00" + buff(pos).ToString("X")
        result = Mid(result, result.Length - 1, 2)
        pos = pos + 1
        Dim count As Integer = buff(pos - 1)
        For n = 1 To count
            result = result + Chr(buff(pos))
            result = result + " "
            If odd = True Then
                result = result + " "
                odd = False
            Else
                odd = True
            End If
            pos = pos + 1
        Next
        ' n ends at count+1, so this pads with width-count empty slots: with count 3 and width 7
        ' it adds 4, giving 7 slots. If count is at least width, no padding is added.
        For count = n To width
            result = result + "  "
            If odd = True Then
                result = result + " "
                odd = False
            Else
                odd = True
            End If
        Next
        Return (result)
    End Function

    ''' <summary>
    ''' Dumps the P-code directory at offset 1024 as one row per 26-byte entry, entries 0 to
    ''' NumFiles. With Lbl_Mouse set each row is 13 raw words. Otherwise the volume entry is 3
    ''' words, an 8-byte name field and 6 words, and each file entry is 3 words, a 16-byte name
    ''' field and 2 words. Every layout advances a by 26.
    ''' </summary>
    Private Sub expFDR2()
        Explore = True
        move1 = True
        lbl(EF).Text = "Show FDR"
        ListBox1.Items.Clear()
        plaatsContent(TextBox23.Text, TextBox23.Text)
        Dim regel = ""
        Dim a = 1024
        ListBox1.Items.Add("     FIRST                         NUMB NUMB      DISK")
        ListBox1.Items.Add("     DATA      DISK NAME           BLCK FILES     DATE")
        ListBox1.Items.Add("----------------------------------------------------------------")
        ' a is never reset inside the loop, so each row continues where the previous one stopped,
        ' and the column header for file entries goes in only after row 0.
        For i = 0 To NumFiles
            If Lbl_Mouse = True Then
                For v = 1 To 13
                    regel = regel & mk_hexstr(a)
                    a = a + 2
                Next v

            Else
                For v = 1 To 3
                    regel = regel & mk_hexstr(a)
                    a = a + 2
                Next v
                If i = 0 Then
                    regel = regel & ExpName(a, 7)
                    a = a + 8
                    For v = 1 To 6
                        regel = regel & mk_hexstr(a)
                        a = a + 2
                    Next v
                Else
                    regel = regel & ExpName(a, 15)
                    a = a + 16
                    For v = 1 To 2
                        regel = regel & mk_hexstr(a)
                        a = a + 2
                    Next v
                End If
            End If

            ListBox1.Items.Add(regel)
            regel = ""
            If i = 0 Then
                ListBox1.Items.Add("")
                ListBox1.Items.Add("STRT NEXT FILE                                         BYTS FILE")
                ListBox1.Items.Add("BLCK BLCK TYPE FILE NAME                               LAST DATE")
                ListBox1.Items.Add("----------------------------------------------------------------")
            End If

        Next
        ListBox1.Update()
    End Sub

    ''' <summary>
    ''' Scores the bytes at offset 1024 against six tests and sets PDisk only when all six pass. The
    ''' tests are: the first three bytes are zero, byte 1027 is 10 or 6, the length byte 1030 is 1
    ''' to 7, byte 1031 is printable, and words 1038 and 1044 are nonzero. plaatsinhoudPC writes
    ''' exactly these fields, so a disk it makes passes when its name has 1 to 7 characters.
    ''' </summary>
    Private Sub CheckPDisk()
        Dim aantal As Integer
        PDisk = False
        CheckBox1.Visible = False
        CheckBox2.Visible = False

        ' Taking absolute values makes these zero tests hold even if buff holds signed values,
        ' since a negative byte would otherwise cancel a positive one in the sum.
        aantal = buff(1025)
        If aantal < 0 Then aantal = aantal * -1
        Dim aant As Integer = buff(1024)
        If aant < 0 Then aant = aant * -1
        Dim aant1 As Integer = buff(1026)
        If aant1 < 0 Then aant1 = aant1 * -1

        ' aantal is reused here: it is set to 1 for a zero start and 0 otherwise, and each later
        ' test that passes adds 1.
        If aantal + aant + aant1 = 0 Then
            aantal = 1
        Else
            aantal = 0
        End If

        If buff(1027) = 10 Or buff(1027) = 6 Then aantal = aantal + 1 'pcode disk
        If buff(1030) < 8 And buff(1030) > 0 Then aantal = aantal + 1 'name less than 8 chr
        If buff(1031) < 128 And buff(1031) > 31 Then aantal = aantal + 1
        aant = buff(1038)
        If aant < 0 Then aant = aant * -1
        aant1 = buff(1039)
        If aant1 < 0 Then aant1 = aant1 * -1
        If aant + aant1 > 0 Then aantal = aantal + 1
        aant = buff(1044)
        If aant < 0 Then aant = aant * -1
        aant1 = buff(1045)
        If aant1 < 0 Then aant1 = aant1 * -1
        If aant + aant1 > 0 Then aantal = aantal + 1
        If aantal = 6 Then PDisk = True
        emptyflag = False
        If PDisk = True Then
            CheckBox1.Visible = True
            CheckBox2.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Shows the sector count from word 10, and unless NoTI_dsk is set, the disk name from bytes 0
    ''' to 9 and one line per file.
    ''' </summary>
    Private Sub ShowTIfdr()
        Dim ptr As Integer = getWord(10)
        Label54.Text = ""
        TextBox7.Text = ptr.ToString

        If NoTI_dsk Then Exit Sub

        Dim name = ""
        Dim t As Integer
        For t = 0 To 9
            name = name + Chr(buff(t))
        Next
        txtDiskName.Text = name
        tiregels = 0
        langsteadd = 2
        ' The file index at offset 256 is a list of sector numbers of descriptor records, ending
        ' at the first zero word. A freshly created TI disk has all of sector 1 cleared, so it
        ' lists no files.
        ptr = getWord(256)
        Dim adr As Integer
        Do Until ptr = 0
            adr = ptr * 256
            ' tidir is filled from index 1, so tiregels ends equal to the number of entries.
            ' langsteadd is reset to 2 before the walk so that getTIname can raise it to the
            ' longest line.
            tidir(tiregels + 1) = getTIname(adr)
            tiregels += 1
            ptr = getWord(tiregels * 2 + 256)
        Loop
        addlist(tidir, tiregels)

        CheckBox1.Visible = False
        CheckBox2.Visible = False
        CheckBox3.Visible = False
        CheckBox2.Location = New Point(130, 684)

    End Sub

    ''' <summary>
    ''' Builds one directory line for the descriptor record at adr: a 10-character name padded to
    ''' 12, the flag text, the record's own sector number, and its data-chain ranges. As a side
    ''' effect it updates langsteadd. Any exception, such as reading past buff, turns the line into
    ''' "error".
    ''' </summary>
    Private Function getTIname(ByVal adr)
        Try
            Dim name = ""
            For t = 0 To 9
                name = name + Chr(buff(adr + t))
            Next
            Dim Flag As String = getFileFlag(adr + 12)
            ' Right-justifies the sector number in three characters: "5" becomes "  5" and "34"
            ' becomes " 34".
            Dim AUs = Mid("  " + (adr \ 256).ToString, Len((adr \ 256).ToString), 3)
            getTIname = Mid(name + "            ", 1, 12) & "  " & Flag & "  " & AUs & "  " & getInfo(adr)
            ' Drops the last two characters, which are the ", " or the two trailing spaces that
            ' getInfo leaves.
            getTIname = Mid(getTIname, 1, Len(getTIname) - 2)
            Dim langste = Len(getTIname)
            If langste > langsteadd Then langsteadd = langste
        Catch ex As Exception
            Return "error"
        End Try
    End Function

    ''' <summary>
    ''' adr points at the status byte, offset 12 of the record. Bit 0 marks a program, and only then
    ''' are type and record length left out. Bit 1 chooses "in" or "di", bit 7 chooses "/va" or
    ''' "/fx", and bit 3 adds "Pr".
    ''' </summary>
    Private Function getFileFlag(ByVal adr)
        Dim flagX, Protect, aus As String

        If (buff(adr) And 1) = 1 Then
            flagX = "Progr   "
            aus = ""
        Else

            If (buff(adr) And 2) = 2 Then
                flagX = "in"
            Else
                flagX = "di"
            End If
            If (buff(adr) And 128) = 128 Then
                flagX += "/va"
            Else
                flagX += "/fx"
            End If
            ' The record length is the byte five past the status byte, offset 17 of the record,
            ' right-justified in three characters like the sector number.
            aus = Mid("  " + buff(adr + 5).ToString, Len(buff(adr + 5).ToString), 3)
        End If

        If (buff(adr) And 8) = 8 Then
            Protect = "Pr"
        Else
            Protect = "  "
        End If
        ' The word two past the status byte, offset 14, is shown plus one, so a stored 4 appears
        ' as "  5".
        Dim W = getWord(adr + 2) + 1
        Dim t = W.ToString
        t = Mid("  " + t, Len(t), 3)
        getFileFlag = t & "  " & flagX & aus & "  " & Protect
    End Function

    ''' <summary>
    ''' Decodes the data chain, three bytes per entry starting at record offset 28, into a text such
    ''' as "34-35, ". Each entry holds a 12-bit start sector and a 12-bit running last offset. Each
    ''' entry covers the sectors from its start through its offset minus the previous offset.
    ''' </summary>
    Private Function getInfo(ByVal adr)
        Dim V As Integer = 0
        Dim Eofound As Boolean = False
        Dim maxOFF As Boolean = False
        Dim errmssg = ""

        Dim start = ""
        ' Decoding stops once an entry's running offset reaches the last offset, which is the word
        ' at offset 14 minus one. It also stops on the first bad pointer, or after the ninth
        ' entry, which is still printed before "and more".
        Dim lastsect As Integer = getWord(adr + 14) - 1
        Dim olda3 As Integer = -1
        Dim t As Integer = 0
        Dim a4 As Integer
        Do
            V += 1
            If V > 8 Then maxOFF = True
            Dim lowByte As Integer = buff(t * 3 + 28 + adr)
            Dim midByte As Integer = buff(t * 3 + 28 + adr + 1)
            Dim highByte As Integer = buff(t * 3 + 28 + adr + 2)
            ' For example, the bytes 34, 16, 0 give a3 = 0*256 + 34 = 34 and a4 = 0*16 + 1 = 1.
            ' Because olda3 starts at -1, the difference is 2, which covers sectors 34 to 35.
            Dim a3 As Integer = (midByte And 15) * 256 + lowByte
            a4 = highByte * 16 + (midByte >> 4)
            ' Starts below 2 or past disc_size, and ranges that end outside them, end the decoding
            ' with a message. A range is only checked when no earlier message has been set, so the
            ' first problem found is the one reported.
            If a3 < 2 Then
                Eofound = True
                errmssg = "WRONG - Sector pointer too low  "
            End If
            If a3 > disc_size Then
                Eofound = True
                errmssg = "WRONG - Sector pointer higher than disksize, real disksize= " + (length_dsk / 256).ToString + " sect.  "
            End If
            start = start + a3.ToString
            If a4 - olda3 = 1 Then
                start = start + ", "
            Else
                start = start & "-" & (a3 + (a4 - olda3 - 1)).ToString & ", "
            End If

            If a3 + (a4 - olda3 - 1) > disc_size And Eofound = False Then
                Eofound = True
                errmssg = "WRONG - File not complete, real disksize= " + (length_dsk / 256).ToString + " sect.  "
            End If
            If a3 + (a4 - olda3 - 1) < 2 And Eofound = False Then
                Eofound = True
                errmssg = "WRONG - File not complete, sector pointer too low  "
            End If

            olda3 = a4
            t = t + 1
        Loop Until a4 >= lastsect Or Eofound = True Or maxOFF
        If Eofound Then start = start + errmssg
        If maxOFF And Eofound = False Then start = start + "and more ...  "
        Return start
    End Function

    ''' <summary>
    ''' Opens the creation panel for a plain TI disk: tiD becomes true through ViewBox, the P-code
    ''' name field is hidden, and the menu labels are set for a TI disk.
    ''' </summary>
    Private Sub makeTI()


        PDisk = False
        ViewBox("ti")
        mkcolorTI()
        Label68.Visible = False
        TextBox4.Visible = False
        CheckBox2.Checked = False
        If tiD = True Then
            CheckBox2.Visible = False
            CheckBox3.Visible = False
            CheckBox1.Visible = False
            ListBox1.Size = New Point(608, 570)
            ListBox2.Visible = False
            PictureBox6.Visible = False
        End If
        CheckBox2.Text = "Show content"
        lbl(SA).Enabled = True
        lbl(MP).Enabled = False
        lbl(VB).Enabled = True
        lbl(GP).Enabled = False
        lbl(Ch).Enabled = False
        lbl(NP).Enabled = True
        lbl(ST).Enabled = True
        lbl(NT).Enabled = True
        lbl(SF).Enabled = True
        lbl(DA).Enabled = False
        lbl(EF).Enabled = False
        lbl(GP).Enabled = False
        lbl(GT).Enabled = False
        lbl(GD).Enabled = False
        lbl(Ch).Enabled = False
        lbl(DM).Enabled = False
        Gebruiken()
    End Sub

    ''' <summary>
    ''' Opens the same panel for a P-code disk: tiD becomes false through ViewBox, the name field
    ''' stays visible, and the block counter TextBox23 is reset to 0.
    ''' </summary>
    Private Sub makePC()
        PDisk = True
        image_dsk = False
        image = "Sector Image"
        ViewBox("pc")
        mkcolorPC()
        lbl(SA).Enabled = True
        lbl(MP).Enabled = True
        lbl(DA).Enabled = True
        lbl(VB).Enabled = True
        lbl(EF).Enabled = True
        lbl(SF).Enabled = True
        lbl(DM).Enabled = True
        lbl(GP).Enabled = True
        lbl(GD).Enabled = True
        lbl(Ch).Enabled = False
        lbl(ST).Enabled = True
        lbl(NT).Enabled = True
        lbl(NP).Enabled = True
        lbl(GT).Enabled = True
        TextBox23.Visible = True
        TextBox23.Text = 0
        Label22.Visible = True
        Gebruiken()
    End Sub
    ''' <summary>
    ''' Lays out the shared creation panel and resets the size to the default of 720 sectors with
    ''' Radio2 checked. Any kinddsk other than "ti" clears tiD, including the "changed" value that
    ''' Dsk_is_changed passes.
    ''' </summary>
    Private Sub ViewBox(ByVal kinddsk As String)
        NoTI_dsk = False
        If kinddsk = "ti" Then
            tiD = True
        Else
            tiD = False
        End If
        PictureBox1.Size = New Point(820, 250)
        PictureBox1.Location = New Point(5, 250)
        PictureBox1.BringToFront()
        PictureBox2.Size = New Point(820, 250)
        PictureBox2.Location = New Point(8, 253)
        PictureBox1.Visible = True
        PictureBox2.Visible = True
        Label67.Location = New Point(20, 315)
        TextBox3.Location = New Point(90, 313)
        Label67.Visible = True
        TextBox3.Visible = True
        Label68.Location = New Point(300, 315)
        TextBox4.Location = New Point(424, 313)
        Label68.Visible = True
        TextBox4.Visible = True
        Label65.Location = New Point(20, 354)
        Radio1.Location = New Point(110, 347)
        Radio2.Location = New Point(330, 347)
        Radio3.Location = New Point(550, 347)
        Radio1.Visible = True
        Radio1.BringToFront()
        Radio2.Visible = True
        Radio2.BringToFront()
        Radio3.Visible = True
        Radio3.BringToFront()
        Radio2.Checked = True
        disc_size = 720
        disc_size2 = disc_size
        ' The P-code size is half the sector count, so the default 720 sectors give 360.
        disc_sizeP = disc_size \ 2
        imageSect = disc_size.ToString + " sectors"
        Label17.BringToFront()
        Label17.Visible = False
        Label65.Visible = True
        Lbl_create.Location = New Point(15, 260)
        Lbl_create.Visible = True

        Button1.Location = New Point(50, 430)
        Button2.Location = New Point(640, 430)
        Button1.Text = "Cancel"
        Button2.Text = "Create"
        Button1.Visible = True
        Button2.Visible = True

        Lbl_create.BringToFront()

        Label67.BringToFront()
        TextBox3.BringToFront()
        Label68.BringToFront()
        TextBox4.BringToFront()
        Label65.BringToFront()
        Button1.BringToFront()
        Button2.BringToFront()
        ' Save and Discard sit at the same points as Cancel and Create. Whichever pair is brought
        ' to front later covers the other, which is why Dsk_is_changed brings Button5 and Button6
        ' forward after calling ViewBox.
        Button5.Location = New Point(50, 430)
        Button6.Location = New Point(640, 430)
        Button5.Text = "Save"
        Button6.Text = "Discard"

    End Sub
    Private Sub mkcolorTI()
        PictureBox1.BackColor = Color.FromArgb(192, 192, 255)
        Label67.BackColor = Color.FromArgb(192, 192, 255)
        Label68.BackColor = Color.FromArgb(192, 192, 255)
        Label65.BackColor = Color.FromArgb(192, 192, 255)
        Radio1.BackColor = Color.FromArgb(192, 192, 255)
        Radio2.BackColor = Color.FromArgb(192, 192, 255)
        Radio3.BackColor = Color.FromArgb(192, 192, 255)
        Label18.Visible = False
        Label19.Visible = False
        Label28.Visible = False
        Lbl_create.BackColor = Color.FromArgb(192, 192, 255)
        Lbl_create.Text = "Create a new TI-disk"
    End Sub
    Private Sub mkcolorPC()
        PictureBox1.BackColor = Color.FromArgb(192, 255, 192)
        Label67.BackColor = Color.FromArgb(192, 255, 192)
        Label68.BackColor = Color.FromArgb(192, 255, 192)
        Label65.BackColor = Color.FromArgb(192, 255, 192)
        Radio1.BackColor = Color.FromArgb(192, 255, 192)
        Radio2.BackColor = Color.FromArgb(192, 255, 192)
        Radio3.BackColor = Color.FromArgb(192, 255, 192)
        Lbl_create.BackColor = Color.FromArgb(192, 255, 192)
        Lbl_create.Text = "Create a P-Code disk in a new TI-disk"
        ' Labels 18, 19 and 28 are placed 16 pixels right of the three radio buttons and just
        ' below them.
        Label17.Location = New Point(255, 430)
        Label18.Location = New Point(126, 376)
        Label19.Location = New Point(346, 376)
        Label28.Location = New Point(566, 376)
        Label18.Visible = True
        Label19.Visible = True
        Label28.Visible = True

        Label18.BringToFront()
        Label19.BringToFront()
        Label28.BringToFront()
        Label18.BackColor = Color.FromArgb(192, 255, 192)
        Label19.BackColor = Color.FromArgb(192, 255, 192)
        Label28.BackColor = Color.FromArgb(192, 255, 192)


    End Sub
    ''' <summary>
    ''' Turns the panel into a red "changed" notice: it hides the size and name inputs and shows
    ''' Button1 and Button2.
    ''' </summary>
    Private Sub mkchange()
        PictureBox1.BackColor = Color.FromArgb(255, 192, 192)
        Label67.BackColor = Color.FromArgb(192, 192, 255)
        Label68.BackColor = Color.FromArgb(192, 192, 255)
        Label65.BackColor = Color.FromArgb(192, 192, 255)
        Radio1.BackColor = Color.FromArgb(192, 192, 255)
        Radio2.BackColor = Color.FromArgb(192, 192, 255)
        Radio3.BackColor = Color.FromArgb(192, 192, 255)
        Lbl_create.BackColor = Color.FromArgb(255, 192, 192)
        Lbl_create.Text = "Current disk has been changed"
        Label67.Visible = False
        TextBox3.Visible = False
        Label68.Visible = False
        TextBox4.Visible = False
        Label65.Visible = False
        Radio1.Visible = False
        Radio2.Visible = False
        Radio3.Visible = False
        Button1.Visible = True
        Button2.Visible = True
    End Sub
    Private Sub mkHide()
        PictureBox1.Visible = False
        PictureBox2.Visible = False
        Label67.Visible = False
        TextBox3.Visible = False
        Label68.Visible = False
        TextBox4.Visible = False
        Label65.Visible = False
        Radio1.Visible = False
        Radio2.Visible = False
        Radio3.Visible = False
        Lbl_create.Visible = False
        Button1.Visible = False
        Button2.Visible = False
        Button5.Visible = False
        Button6.Visible = False
        Label17.Visible = False
        Label18.Visible = False
        Label19.Visible = False
        Label28.Visible = False

    End Sub
    ''' <summary>
    ''' Builds a blank image: every byte of the first disc_size*256 is set to E5, the TI header and
    ''' index are written, and for P-code the directory is laid on top. The buffers are then shown
    ''' and the panel hidden.
    ''' </summary>
    Private Sub CreateDisk()
        Dim maxx As Long = disc_size * 256
        ' Both buffers get a fixed 602113 elements whatever the size, so the fill stays in range
        ' for any disc_size up to 2352.
        ReDim buff(0 To 602112)
        ReDim inbuff(0 To 602112)
        TextBox15.Visible = False
        image_dsk = False


        For t = 0 To maxx - 1
            buff(t) = 229 '&hE5
        Next

        dsknameExt = "TI_DSK"
        plaatsinhoudTI()
        ' plaatsinhoudTI always runs first. plaatsinhoudPC then overwrites word 10 and the bitmap,
        ' so the order of these calls matters.
        If tiD = False Then
            plaatsinhoudPC()
            dsknameExt = "PCODE"
            lbl(VB).Text = "View block"
            CheckBox2.Text = "Show content"
            Label20.Text = "View the P-code disk, block by block"
            CheckBox2.Location = New Point(130, 684)
        Else
            lbl(VB).Text = "View sector"
            CheckBox2.Text = "Show sector"
            Label20.Text = "View the disk, sector by sector"
            CheckBox2.Location = New Point(130, 684)
        End If
        mkHide()
        If tiD = False Then showF() Else showTI()
        Label21.Visible = False
        Label22.Visible = True
        TextBox23.Visible = True
        TextBox23.Text = 0
        CheckBox2.Checked = False
        If tiD = True Then
            CheckBox2.Visible = False
            CheckBox3.Visible = False
            CheckBox1.Visible = False
            ListBox1.Size = New Point(608, 570)
            ListBox2.Visible = False
            PictureBox6.Visible = False
        End If
        CheckBox2.Text = "Show content"
    End Sub
    ''' <summary>
    ''' Writes the volume header in sector 0 and clears the index in sector 1. The name from
    ''' TextBox3, with spaces removed and defaulting to "TI-DSK", is padded to 10 bytes.
    ''' </summary>
    Private Sub plaatsinhoudTI()
        Dim filnm As String = remove_space(TextBox3.Text)
        If filnm = "" Then filnm = "TI-DSK"
        TextBox3.Text = filnm

        filnm = filnm & "          "
        For t = 0 To 9
            buff(t) = Asc(filnm.Chars(t))
        Next

        length_dsk = disc_size * 256

        Call putWord(10, disc_size)
        ' Sectors per track, sides and density follow from the size: 720 gives 9, 2 sides and
        ' density 1, while 360 gives 9, 1 side and density 1.
        If disc_size > 720 Then
            buff(12) = 18
        Else
            buff(12) = 9
        End If

        ' Byte 16 is a space here. ti_disk_info reports the disk as protected only when this byte
        ' is 80, so a new disk reads as not protected.
        buff(13) = 68 'D'
        buff(14) = 83 'S'
        buff(15) = 75 'K'
        buff(16) = 32 'space
        buff(17) = 40 '('
        If disc_size > 360 Then
            buff(18) = 2
        Else
            buff(18) = 1
        End If
        If disc_size > 720 Then
            buff(19) = 2
        Else
            buff(19) = 1
        End If

        ' Bytes 20 to 235 are cleared apart from a preset first bitmap byte at 56, and 236 to 255
        ' are filled with 255.
        For t = 20 To 235
            buff(t) = 0
        Next
        buff(56) = 192
        For t = 236 To 255
            buff(t) = 255
        Next
        For t = 256 To 511
            buff(t) = 0
        Next

    End Sub

    ''' <summary>
    ''' Lays a P-code directory over a fresh TI image. It stores the block count in word 10, clears
    ''' offsets 512 to 1279, and fills the volume entry at 1024 with the fields that CheckPDisk
    ''' tests. It also marks the whole bitmap at 56 to 255 with 255 and writes a descriptor record
    ''' named PASCAL at 512.
    ''' </summary>
    Private Sub plaatsinhoudPC()
        putWord(10, disc_sizeP)

        Dim filnm As String = remove_space(TextBox4.Text)
        TextBox4.Text = filnm
        filnm = filnm & "               "
        filnm = UCase(filnm)
        'File Directory
        For t As Integer = 512 To 1279
            buff(t) = 0
        Next

        buff(1027) = 10
        dupdir = True
        lbl(DM).Enabled = True
        lbl(DM).Text = "Make Dupl. Dir."
        dup_echo = False

        ' The length byte counts the whole name, but only 7 characters are copied. A second copy
        ' 20 bytes further on gets ":" after the name and a length one higher. For "WORK": byte
        ' 1030 is 4, byte 1050 is 5, and byte 1055 is ":".
        buff(1030) = Len(TextBox4.Text)
        For t = 1031 To 1037
            buff(t) = Asc(filnm.Chars(t - 1031))
            buff(t + 20) = Asc(filnm.Chars(t - 1031))
        Next
        buff(1031 + 20 + Len(TextBox4.Text)) = Asc(":")
        buff(1030 + 20) = Len(TextBox4.Text) + 1
        Call putWord(1038, disc_sizeP)
        get_now_date(1044)

        For t = 56 To 255
            buff(t) = 255
        Next
        ' Byte 256 stays zero and byte 257 becomes 2, so the index at 256 names sector 2, where
        ' the record at 512 (2*256) is built next.
        buff(257) = 2

        filnm = "PASCAL    "
        For t = 512 To 521
            buff(t) = Asc(filnm.Chars(t - 512))
        Next

        ' These bytes fall in the record at 512. Offsets 524 to 529 are the fields read by
        ' getFileFlag, and 540 onward is the chain read by getInfo.
        buff(525) = 2
        buff(526) = 2
        buff(527) = 205
        buff(529) = 128
        buff(530) = 154
        buff(531) = 5
        buff(540) = 34
        buff(541) = 208
        buff(542) = 42
        buff(543) = 3
        buff(544) = 192
        buff(545) = 44

        If dupdir = True Then
            ' Word 1040 was cleared above, so bb is (0+1)*26 = 26. The copy then moves the 27
            ' bytes 1024 to 1050 to offset 3072.
            Dim bb As Integer = getWord(1040) + 1
            bb = bb * 26
            For t As Integer = 1024 To 1024 + bb
                buff(t + 1024 * 2) = buff(t)
            Next
        End If
        showFDR()
    End Sub
    ''' <summary>
    ''' Closes the panel and, if a file was open before, reloads it so that buff again matches that
    ''' file.
    ''' </summary>
    Private Sub Button1_cancel_Click(sender As Object, e As EventArgs) Handles Button1.Click
        mkHide()
        If geopendfile <> "" Then
            disk_name = geopendfile
            leesopnieuw()
        End If
    End Sub

    ''' <summary>
    ''' Saves only when a change is flagged, with dsk_change1 folded into dsk_change first.
    ''' Afterwards it either continues a pending new-disk request, where P-code wins when both are
    ''' set, opens another file, or exits when the form is closing.
    ''' </summary>
    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        If dsk_change1 Then dsk_change = True
        If dsk_change Then
            dsk_change = False
            dsk_change1 = False
            radio10_aan()
            savefile()
            mkHide()
            If sluiten = False Then
                If NwTi = True Or NwPc = True Then
                    mkHide()
                    nm_change = False
                    If NwPc = True Then
                        makePC()
                    Else
                        makeTI()
                    End If
                Else
                    openfile()
                End If
            Else
                Application.Exit()
                Me.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Creates the image from the panel settings, saves it, and clears every change and new-disk
    ''' flag. The saved file is reloaded only if savestatus reports success; otherwise the file name
    ''' and disk_name are cleared.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        CreateDisk()
        Label66.Visible = False
        TextBox2.Visible = False
        CheckBox1.Visible = False
        CheckBox2.Visible = False
        CheckBox3.Visible = False
        CheckBox2.Location = New Point(130, 684)
        savefile()
        dsk_change = False
        radio10_aan()
        nm_change = False
        NwPc = False
        NwTi = False
        If savestatus = True Then
            txt_filenaam.Text = file_out
            leesopnieuw()
            gebruikdsk()
        Else
            txt_filenaam.Text = ""
            disk_name = ""
            lbl_enab()
        End If
    End Sub


    ''' <summary>
    ''' Moving focus to TextBox5 keeps the user from typing in this display box; the handler for
    ''' TextBox7 below does the same.
    ''' </summary>
    Private Sub txt_filenaam_GotFocus(sender As Object, e As EventArgs) Handles txt_filenaam.GotFocus
        TextBox5.Focus()
    End Sub

    Private Sub textbox7_GotFocus(sender As Object, e As EventArgs) Handles TextBox7.GotFocus
        TextBox5.Focus()
    End Sub

    ''' <summary>
    ''' Reads the header fields written by plaatsinhoudTI: word 10 for the sector count, byte 16 for
    ''' protection, byte 17 for tracks per side, byte 18 for sides and byte 19 for density. A value
    ''' of 1 means single and anything else means double.
    ''' </summary>
    Private Sub ti_disk_info()
        disc_size = getWord(10)
        Dim Prot As String
        If buff(16) = 80 Then
            Prot = "Disk is protected"
        Else
            Prot = "Disk is not Protected"
        End If
        Dim st As Byte = buff(17)
        Dim sides As String
        If buff(18) = 1 Then
            sides = "SS"
        Else
            sides = "DS"
        End If
        Dim dens As String
        If buff(19) = 1 Then
            dens = "SD"
        Else
            dens = "DD"
        End If
        TextBox2.Text = kopregel1
        Label24.Text = "Tracks per side:"
        Label25.Text = Prot
        Label27.Text = "Density:"
        Label26.Text = "Sides:"
        TextBox9.Text = st
        TextBox10.Text = ""
        TextBox12.Text = dens
        TextBox11.Text = sides
        TextBox7.Text = disc_size
        TextBox8.Text = ""
        TextBox2.Text = ""
        Label66.Visible = True
        Label66.Text = "Geen P-Code disk"
        Label23.Visible = False
    End Sub

    ''' <summary>
    ''' Closes the content pane, restores ListBox1 to full size, puts the checkboxes back in their
    ''' row and resets the block counter to 0.
    ''' </summary>
    Private Sub ListBox2_DoubleClick(sender As Object, e As EventArgs) Handles ListBox2.DoubleClick
        ListBox2.Items.Clear()
        CheckBox3.Checked = False
        CheckBox3.Visible = False
        CheckBox2.Checked = False
        If tiD = True Then
            CheckBox2.Visible = False
            CheckBox3.Visible = False
            CheckBox1.Visible = False
            ListBox1.Size = New Point(608, 570)
            ListBox2.Visible = False
            PictureBox6.Visible = False
        End If
        CheckBox2.Text = "Show content"
        ListBox1.Size = New Point(608, 570)
        ListBox2.Visible = False
        PictureBox6.Visible = False
        CheckBox1.Location = New Point(10, 684)
        CheckBox2.Location = New Point(130, 684)
        CheckBox3.Location = New Point(229, 684)
        TextBox23.Text = 0
    End Sub


    ''' <summary>
    ''' Shows the red "changed" notice with Save and Discard on top. ViewBox also sets tiD to false
    ''' and resets disc_size to 720.
    ''' </summary>
    Private Sub Dsk_is_changed()
        ViewBox("changed")
        Button5.Visible = True
        Button6.Visible = True
        Button5.BringToFront()
        Button6.BringToFront()
        mkchange()
    End Sub

End Class
