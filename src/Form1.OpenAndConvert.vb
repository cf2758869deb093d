' Holds the main form's startup, closing and button dispatch, and the loading, detection and
' conversion of disk image files. leesopnieuw reads the file named by disk_name into inbuff.
' gebruikdsk then calls vulBuff, which copies inbuff into buff in sector order, or unpacks it
' through image_2_dsk when the file is a track image, and then sets the TI, P-code and not-a-disk
' flags that decide which labels are enabled. vul_inBuff does the reverse and rebuilds inbuff from
' buff, using NaarSector, the track builders or dsk_2_image. The routines share inbuff, buff,
' length_dsk, the disc_size fields and the image_dsk, tiD, PDisk and NoTI_dsk flags, so the order
' in which they run matters.
Option Strict Off
Option Explicit On
Partial Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rereads the file in disk_name and refreshes every control through leesopnieuw, so the form
    ''' matches what is on disk now.
    ''' </summary>
    Private Sub Form1_Activated()
        leesopnieuw()

    End Sub

    ''' <summary>
    ''' Closing is refused while unsaved disk changes exist.
    ''' </summary>
    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' dsk_change1 is folded into dsk_change so a single flag decides below.
        If dsk_change1 = True Then
            dsk_change = True
        Else

        End If
        ' Cancels the close and sets sluiten before handing over to Dsk_is_changed, so the close
        ' request is not lost.
        If dsk_change = True Then
            e.Cancel = True '  prevent closing
            sluiten = True
            Dsk_is_changed()
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Sets the start layout: no file is open, the side list and picture are hidden, and only the
    ''' open and the two new-disk labels are enabled. Then it fills ListBox1 with the intro text.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        file_is_opened = False

        maaklabels()

        ' Restores the narrow single-list layout. The same size and visibility settings are
        ' repeated wherever the side list must disappear.
        ListBox1.Size = New Point(608, 570)   'listbox brief
        ListBox2.Visible = False
        PictureBox6.Visible = False

        CheckBox1.Location = New Point(10, 684)
        CheckBox2.Location = New Point(130, 684)
        CheckBox3.Location = New Point(309, 684)

        CheckBox1.Visible = False
        CheckBox2.Visible = False
        CheckBox3.Visible = False

        ' Only these three actions make sense before a disk is loaded. gebruikdsk and lbl_enab
        ' enable the others later.
        lbl(OP).Enabled = True
        lbl(NP).Enabled = True
        lbl(NT).Enabled = True
        Gebruiken()
        ' Joins langestr to itself six times, so its length becomes six times what it was before.
        langestr = langestr & langestr & langestr & langestr & langestr & langestr

        sluiten = False
        dsk_change = False
        ' Starts with no pending changes and the default conversion radio button, so closing right
        ' after start is not blocked.
        radio10_aan()

        ListBox1.Items.Add("")
        ListBox1.Items.Add("I made this program to work more easily with the P-code system on an emulator")
        ListBox1.Items.Add("of the TI99 / 4 computer. Anyone who thinks this program is useful for him too, ")
        ListBox1.Items.Add("can use this program for free. ")
        ListBox1.Items.Add("Despite many tests, it is of course possible that the program does not do, ")
        ListBox1.Items.Add("what you would like it to do. I cannot be held accountable for this. But you can let")
        ListBox1.Items.Add("me know, so I might be able to find a solution.")
        ListBox1.Items.Add("This program is made in Visual Basic. Problems, bugs or suggestions can be ")
        ListBox1.Items.Add("sent to: pcodetool@mail.example This is also the address for the latest version.")
        ListBox1.Items.Add("")
        ListBox1.Items.Add("Without the info at the website of Hank Verhoeven, ucsd-psystem-fs.sourceforge.net/ ")
        ListBox1.Items.Add("i would not have been able to make this program. I thank him for this.")

    End Sub
    ''' <summary>
    ''' Every action label shares this handler. The previously chosen label is turned back to
    ''' RoyalBlue, the clicked one is marked MediumBlue, and the colour scan below recovers its
    ''' index into welke.
    ''' </summary>
    Private Sub Label0_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Label0.MouseUp, _
    Label1.MouseUp, Label2.MouseUp, Label3.MouseUp, Label4.MouseUp, Label5.MouseUp, Label6.MouseUp, Label7.MouseUp, Label8.MouseUp, _
    Label9.MouseUp, Label10.MouseUp, Label11.MouseUp, Label12.MouseUp, Label13.MouseUp, Label14.MouseUp, _
    Label15.MouseUp, Label16.MouseUp   'zet kleur van label op blauw, 
        'en klik op knop leidt dus tot andere kleur
        lbl(welke).BackColor = Color.RoyalBlue

        ' sender is late-bound here, which Option Strict Off allows.
        sender.backcolor = Color.MediumBlue  'sender is de aangeklikte lbl

        'welke is de knop
        'zoek welke label blauw is op aangeklikte;geef label nummer
        Dim T As Integer
        ' The label whose colour is MediumBlue gives the index. After the loop, welke holds the
        ' last matching index from 0 to NT+2.
        For T = 0 To NT + 2
            If lbl(T).BackColor = Color.MediumBlue Then welke = T
        Next

        ' Actions read TextBox23 as a number, so an empty box is reset to 0 before any of them
        ' runs.
        If TextBox23.Text = "" Then TextBox23.Text = 0 'soms niet gevuld?
        ' Dispatches on the label index. The named constants pick the actions, and 15 and 16 are
        ' handled by their plain numbers.
        Select Case welke
            Case OP
                openfile()
            Case SA
                savefile()
            Case MP
                Save_as()
            Case DA
                NewDiskDate()
            Case VB
                viewbl()
            Case EF
                expFDR()
            Case SF
                saveFDR()
            Case GP
                get_pcode()
            Case GT
                getTxt()
            Case GD
                getData()
            Case DM
                MakeDup()
            Case Ch
                Crunch()
            Case NP
                NewPDisc()
            Case ST
                showTI()
            Case NT
                NewTIDisc()
            ' Reloads the file that is currently open, discarding edits that exist only in memory.
            Case 15
                disk_name = geopendfile
                leesopnieuw()
            ' Writes back to the same file that was opened and then clears the change flag, so
            ' closing is no longer blocked.
            Case 16 'resave
                file_out = geopendfile
                resave()
                dsk_change = False

        End Select
    End Sub
    ''' <summary>
    ''' Opens a new disk file, unless unsaved changes exist. In that case Dsk_is_changed runs
    ''' instead, and the current disk stays loaded.
    ''' </summary>
    Private Sub openfile()
        TextBox15.Visible = False
        Gebruiken()
        emptyflag = False
        Explore = False
        ' Merges the secondary change flag exactly as the closing handler does.
        If dsk_change1 = True Then
            dsk_change = True
        Else

        End If
        If dsk_change = True Then
            Dsk_is_changed()
        Else
            openf()
            gebruikdsk()
        End If

        ' Resets the radio buttons and the picture position whichever branch ran. On TI disks the
        ' content checkboxes and the side list are hidden again.
        Radio7.Checked = False 'defaults
        Radio8.Checked = False
        PictureBox6.Location = New Point(12, 669)
        If tiD = True Then
            CheckBox2.Visible = False
            CheckBox3.Visible = False
            CheckBox1.Visible = False
            ListBox1.Size = New Point(608, 570)   'listbox brief
            ListBox2.Visible = False
            PictureBox6.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Applies the result of a load. On success it fills buff and enables the labels that fit the
    ''' detected disk type. On failure it clears every disk field and leaves only the save-file and
    ''' new-disk labels enabled.
    ''' </summary>
    Private Sub gebruikdsk()
        ' An unreadable or oversized file also counts as not loaded, even if loadstatus was left
        ' True.
        If filestatus = False Then loadstatus = False
        If loadstatus = True Then

            file_is_opened = True
            ' geopendfile remembers the loaded file, which labels 15 (reload) and 16 (resave) use
            ' later.
            geopendfile = disk_name 'openfile is naam van disk
            vulBuff()
            txt_filenaam.Text = disk_name
            dsknameExt = disk_name
            ListBox2.Items.Clear()
            CheckBox2.Checked = False
            If tiD = True Then
                CheckBox2.Visible = False
                CheckBox3.Visible = False
                CheckBox1.Visible = False
                ListBox1.Size = New Point(608, 570)  'listbox brief
                ListBox2.Visible = False
                PictureBox6.Visible = False
            End If
            CheckBox2.Text = "Show content"
            lbl(SA).Enabled = True
            lbl(DA).Enabled = True
            lbl(VB).Enabled = True
            lbl(EF).Enabled = True
            lbl(SF).Enabled = True
            lbl(GP).Enabled = True
            lbl(GT).Enabled = True
            lbl(GD).Enabled = True
            lbl(DM).Enabled = True
            lbl(Ch).Enabled = False
            lbl(NP).Enabled = True
            lbl(ST).Enabled = True
            lbl(NT).Enabled = True
            lbl(15).Enabled = True
            lbl(16).Enabled = True

            'listbox center 
            If PDisk Then
                showFDR()
                Label66.Visible = True
                TextBox2.Visible = True
                CheckBox1.Visible = True
                CheckBox2.Visible = True
                ' disc_sizeP is always half the sector count. For example, 720 sectors give 360.
                disc_sizeP = disc_size \ 2
                ' For a track image, vulBuff resets disc_sizeReal to 0, so the sector count found
                ' while unpacking is shown instead.
                If disc_sizeReal > disc_size Then
                    imageSect = disc_sizeReal.ToString & " sectors"
                Else
                    imageSect = disc_size.ToString & " sectors"
                End If
                lbl(VB).Text = "View block"
                tiD = False
                CheckBox2.Text = "Show content"
                help_sector = "View the P-code disk, block by block"
                CheckBox2.Location = New Point(130, 684)
                lbl(MP).Enabled = True
            Else
                ' A TI disk without a P-code directory gets the sector-level actions only. The
                ' P-code block, file and crunch actions are disabled.
                If tiD = True Then
                    lbl(SF).Enabled = True
                    lbl(DA).Enabled = False
                    lbl(EF).Enabled = False
                    lbl(GP).Enabled = False
                    lbl(GT).Enabled = False
                    lbl(GD).Enabled = False
                    lbl(Ch).Enabled = False
                    lbl(DM).Enabled = False
                    lbl(MP).Enabled = True
                    lbl(VB).Text = "View sector"
                    ShowTIfdr()
                    ti_disk_info()
                    tiD = True
                    CheckBox2.Text = "Show sector"
                    CheckBox2.Visible = False
                    CheckBox3.Visible = False
                    CheckBox1.Visible = False
                    ListBox1.Size = New Point(608, 570)  'listbox brief
                    ListBox2.Visible = False
                    PictureBox6.Visible = False
                    help_sector = "View the disk, sector by sector"
                    CheckBox2.Location = New Point(130, 684)
                End If
            End If

            'if disk empty, ch available
            If emptyflag Then
                ' Crunch is offered only when emptyflag was set during the load.
                lbl(Ch).Enabled = True
            Else
                lbl(Ch).Enabled = False
            End If
            Label21.Visible = False
            Label22.Visible = True
            TextBox23.Visible = True
            TextBox23.Text = 0
            CheckBox2.Checked = False

            Gebruiken()
            dsk_change = False
            radio10_aan()
        Else
            ' Load failed: blanks every disk info field, so nothing from an earlier disk stays
            ' visible.
            txt_filenaam.Text = ""
            dsknameExt = ""
            txtDiskName.Text = ""
            TextBox7.Text = ""
            TextBox2.Text = ""
            TextBox8.Text = ""
            TextBox9.Text = ""
            TextBox10.Text = ""
            TextBox12.Text = ""
            TextBox11.Text = ""

            lbl(MP).Enabled = False
            lbl(SA).Enabled = False
            lbl(DA).Enabled = False
            lbl(VB).Enabled = False
            lbl(EF).Enabled = False
            lbl(SF).Enabled = True
            lbl(GP).Enabled = False
            lbl(GT).Enabled = False
            lbl(GD).Enabled = False
            lbl(DM).Enabled = False
            lbl(Ch).Enabled = False
            lbl(NP).Enabled = True
            lbl(ST).Enabled = False
            lbl(NT).Enabled = True
            CheckBox2.Visible = False
            CheckBox3.Visible = False
            CheckBox1.Visible = False

            ListBox1.Size = New Point(608, 570)   'listbox brief
            ListBox2.Visible = False
            PictureBox6.Visible = False

            Gebruiken()
            ListBox1.Items.Clear()

        End If

        ' NoDsk is set by vulBuff when the image is neither a P-code disk nor a TI disk. It
        ' overrides both branches above, leaving only the new-disk actions.
        If NoDsk = True Then
            lbl_enab() : Gebruiken()
        End If
    End Sub
    ''' <summary>
    ''' Disables every disk-specific label except the two new-disk actions, and blanks the info
    ''' fields and the list.
    ''' </summary>
    Private Sub lbl_enab()
        lbl(SA).Enabled = False
        lbl(MP).Enabled = False
        lbl(DA).Enabled = False
        lbl(VB).Enabled = False
        lbl(EF).Enabled = False
        lbl(SF).Enabled = False
        lbl(GP).Enabled = False
        lbl(GT).Enabled = False
        lbl(GD).Enabled = False
        lbl(Ch).Enabled = False
        lbl(ST).Enabled = False
        lbl(DM).Enabled = False
        lbl(15).Enabled = False
        lbl(16).Enabled = False
        lbl(NT).Enabled = True
        lbl(NP).Enabled = True
        TextBox23.Visible = False
        Label22.Visible = False
        emptyflag = False
        txtDiskName.Text = ""
        TextBox2.Text = ""
        TextBox9.Text = ""
        TextBox12.Text = ""
        TextBox7.Text = ""
        TextBox8.Text = ""
        TextBox10.Text = ""
        TextBox11.Text = ""
        ListBox1.Items.Clear()
        Gebruiken()
    End Sub

    ''' <summary>
    ''' Loads disk_name into inbuff and then refreshes the form through gebruikdsk.
    ''' </summary>
    Private Sub leesopnieuw()
        Try
            ' The file is opened read-only but shares write access, so a file held open by another
            ' program can still be read.
            Using fs As New System.IO.FileStream(disk_name, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)

                length_dsk = fs.Length

                filestatus = True
                loadstatus = True
                ' An empty file fails both flags, so gebruikdsk treats it as not loaded.
                If length_dsk = 0 Then
                    loadstatus = False
                    filestatus = False
                    MessageBox.Show("File is empty")
                End If

                ' 602112 bytes is the size of inbuff and buff, so a larger file is rejected rather
                ' than read past the buffer.
                If length_dsk > 602112 Then
                    filestatus = False
                    MessageBox.Show("File too big")
                Else
                    If filestatus = True Then
                        fs.Read(inbuff, 0, length_dsk)
                        myfileinfo = New System.IO.FileInfo(disk_name)
                    End If

                End If
                fs.Close()
            End Using
        Catch ex As Exception
            ' Only a locked-file IO error gets a message. Any other exception is swallowed, and
            ' gebruikdsk still runs with whatever flag values are current.
            If TypeOf ex Is System.IO.IOException AndAlso IsFileLocked(ex) Then
                MessageBox.Show("File is in use by other program. Close this program first to get acces to this file.")
            End If
        End Try

        ' Runs even after an error, so the labels always match the load flags.
        gebruikdsk()

        Radio7.Checked = False 'defaults
        Radio8.Checked = False

        CheckBox1.Visible = True 'defaults
        CheckBox2.Visible = True
        If tiD = True Then
            CheckBox2.Visible = False
            CheckBox3.Visible = False
            CheckBox1.Visible = False
            ListBox1.Size = New Point(608, 570)  'listbox brief
            ListBox2.Visible = False
            PictureBox6.Visible = False
        End If
        ' The LOADED label shows only when the load succeeded. Timer1 is started with a 2000 ms
        ' interval right after.
        Label29.Visible = loadstatus
        Label29.Text = "LOADED"
        Timer1.Interval = 2000
        Timer1.Start()

    End Sub

    ''' <summary>
    ''' Fills buff from inbuff. It first decides whether the file is a track image or a sector
    ''' image, then scores the header bytes to classify the disk as TI or not.
    ''' </summary>
    Private Sub vulBuff()
        'vul buff()
        Dim T As Integer
        Dim count As Integer = 0
        Dim N As Long

        ' buff is reallocated to the full 602112-byte capacity, so every byte past the copied data
        ' is 0.
        ReDim buff(602112)
        Dim X As Integer = 0
        image_dsk = False
        Dim Q As Boolean = False
        disc_sizeReal = 0
        ' Searches inbuff from index 1 for the first byte equal to 254. If none is found by index
        ' 256, X ends at 257.
        Do
            X = X + 1
            If X > 256 Then Q = True
            If inbuff(X) = 254 Then Q = True
        Loop Until Q = True

        ' A track image needs the marker inside the first 256 bytes, followed by the exact bytes
        ' 0,0,0,1,247,247. That gives count = 6. The first test assigns count instead of adding to
        ' it, so count starts fresh.
        If X < 256 Then
            If inbuff(X + 1) = 0 Then count = 1
            If inbuff(X + 2) = 0 Then count = count + 1
            If inbuff(X + 3) = 0 Then count = count + 1
            If inbuff(X + 4) = 1 Then count = count + 1
            If inbuff(X + 5) = 247 Then count = count + 1
            If inbuff(X + 6) = 247 Then count = count + 1

            If count = 6 Then
                image_dsk = True  'track_image
                image_2_dsk()
                image = "Track Image"
                image1 = image
                imageSect = disc_size.ToString & " sectors"

            Else


                'Disc is sector image, copy inbuff to buff
                For N = 0 To length_dsk - 1
                    ' Sector images are copied unchanged, byte for byte.
                    buff(N) = inbuff(N)
                Next N
                ' After the loop N equals length_dsk, so disc_size is the byte length divided by
                ' 256. For example, 184320 bytes give 720 sectors.
                disc_size = N \ 256
                disc_size2 = disc_size
                disc_sizeReal = disc_size
                disc_sizeP = disc_size \ 2
                image = "Sector Image"
                image1 = image
                imageSect = disc_size.ToString & " sectors"

            End If
        Else
            ' No marker was found near the start, so the file is handled as a plain sector image,
            ' exactly as in the branch above.
            For N = 0 To length_dsk - 1
                buff(N) = inbuff(N)
            Next N
            disc_size = N \ 256
            disc_sizeReal = disc_size
            disc_size2 = disc_size
            disc_sizeP = disc_size \ 2
            image = "Sector Image"
            image1 = image
            imageSect = disc_size.ToString & " sectors"
        End If

        '--- 
        T = 0
        ' Scores the header bytes. Each of the eight plain tests adds 1, and a zero at byte 18 or
        ' 19 adds 20. A full match of the eight tests gives T = 8.
        If (buff(1) < 128 And buff(1) > 31) Then T = T + 1
        If buff(12) = 9 Or buff(12) = 18 Then T = T + 1
        If buff(13) = 68 Then T = T + 1
        If buff(14) = 83 Then T = T + 1
        If buff(15) = 75 Then T = T + 1
        If buff(16) = 32 Or buff(16) = 80 Or buff(16) = 0 Then T = T + 1
        If buff(18) = 1 Or buff(18) = 2 Then T = T + 1
        If buff(19) = 1 Or buff(19) = 2 Then T = T + 1
        If buff(18) = 0 Then T = T + 20  'trackdisk
        If buff(19) = 0 Then T = T + 20  'trackdisk

        NoTI_dsk = False
        ' A score under 8 marks the image as not TI. At 8 or above, tiD is set.
        If T < 8 Then
            NoTI_dsk = True
            image = "Not a TI-Disk"
            Radio10.Text = "Keep alien image"
        Else
            NoTI_dsk = False
            tiD = True
            Radio10.Text = "Do not change image"
        End If

        ' A score above 8 is again treated as not TI, except for 46. That value is only reached
        ' when the first six tests pass and bytes 18 and 19 are both zero (6 + 20 + 20).
        If T > 8 Then NoTI_dsk = True
        If T = 46 Then
            NoTI_dsk = False
            tiD = True
            Radio10.Text = "Do not change image"
        End If
        ' CheckPDisk must run after buff is filled, because PDisk is read right after.
        CheckPDisk() 'need to know if Fdr is there
        ' NoDsk is set here but never cleared in this routine, so it stays True from an earlier
        ' load until it is reset somewhere else.
        If PDisk = False And NoTI_dsk = True Then NoDsk = True
        Label2.Text = "Save as " & image & vbCrLf & imageSect
    End Sub
    ''' <summary>
    ''' Unpacks a track image in inbuff into sector order in buff. Each sector's record gives its
    ''' track, side and record number, which fix where its 256 data bytes go.
    ''' </summary>
    Private Sub image_2_dsk() 'maakt buff() exact als image
        Dim N As Long, M As Integer, tracknr As Integer, sdsk As Integer, gtrack As Integer, recnr As Integer
        Dim wspace As Long
        Dim stop_track As Boolean = False
        Dim backcount As Integer = 0

        'eerst testen of der eliminations zijn
        If inbuff(3) = 78 Then  'double dens; hi of low density deter pos 3
            ' Byte 3 equal to 78 selects 18 sectors per track. Anything else selects 9.
            sect_track = 18
            double_den = True
        Else
            sect_track = 9
            double_den = False
        End If

        ' disc_size is recounted from scratch: one is added per sector copied.
        N = 0
        disc_size = 0

        ' Walks inbuff byte by byte and handles a sector record each time a 254 byte is met.
        Do Until stop_track = True
            If inbuff(N) = 254 Then
                N = N + 1

                ' The walk stops before a record that could not hold its header and 256 data bytes
                ' within the file.
                If N + 278 > length_dsk Then stop_track = True
                If stop_track = False Then
                    ' The three bytes after the marker are the track, the side and the record
                    ' number.
                    tracknr = inbuff(N) : sdsk = inbuff(N + 1) : recnr = inbuff(N + 2)
                    ' Side 0 keeps its track number and sets backcount. Side 1 counts backwards
                    ' from it. With backcount 39, side-1 track 39 gives 40 and track 0 gives 79.
                    If sdsk = 0 Then
                        gtrack = tracknr 'gtrack= track
                        backcount = tracknr
                    Else
                        gtrack = (backcount - tracknr) + backcount + 1 'gtrack= track
                    End If

                    ' The target offset is (track × sectors per track + record) × 256. For
                    ' example, track 2, record 3 at 9 per track gives 21 × 256 = 5376.
                    wspace = gtrack * sect_track   'sect-track =9
                    wspace = wspace + recnr
                    wspace = wspace * 256  'wspace= physical position in buff()
                    ' A sector that would land past the file length ends the unpack.
                    If wspace + 256 > length_dsk Then stop_track = True

                    ' Skips the rest of the header, then scans forward to the 251 byte. The 256
                    ' data bytes start right after it.
                    N = N + 6

                    If stop_track = False Then
                        Do Until inbuff(N) = 251
                            N = N + 1
                        Loop
                        M = 1

                        ' Copies the 256 data bytes. M runs from 1 to 256 and ends at 257.
                        Do
                            buff(wspace) = inbuff(N + M)
                            wspace = wspace + 1
                            M = M + 1
                        Loop Until M > 256
                        ' disc_size counts sectors actually found, not the file size divided by
                        ' 256.
                        disc_size += 1

                        ' Moves past the data and six more bytes, so the search continues after
                        ' this record.
                        N = N + M : N = N + 6
                    End If
                End If
            End If
            ' Also stops when fewer than 256 bytes remain, so a trailing partial record is never
            ' read.
            N = N + 1
            If N + 256 > length_dsk Then stop_track = True
        Loop
        disc_size2 = disc_size
        disc_sizeP = disc_size \ 2
        imageSect = disc_size.ToString & " sectors"
    End Sub

    ''' <summary>
    ''' Rebuilds inbuff, the bytes that will be written out, from buff. Which conversion runs
    ''' depends on the radio buttons, disc_size and the image type. Space becomes False when a
    ''' shrink is impossible, and then inbuff is left untouched.
    ''' </summary>
    Private Sub vul_inBuff()
        'trackdisk schrijven als buff() sectordisk is

        '16 combinations; sector disk is initial 720 (or machine is double_den(action not active)
        Space = True 'can we create this image
        ' Input is a combined code: the radio choice (0 to 3), plus 10 for 720 sectors or 20 for
        ' 1440, plus 100 for a track or non-TI image. Radio11 and Radio12 replace it with 401 or
        ' 402.
        Dim Input As Integer
        'change to buff() action is active;
        If Radio10.Checked = True Or NwPc = True Or NwTi = True Then
            'twee manieren: keep = 1, alleen verplaatsen Track -> buff
            If image_dsk = True Then
                ' When the image is kept, a track image gets its sectors written back into the
                ' existing track layout in inbuff.
                dsk_2_image()
            Else
                'copy direct sector to buff
                For N As Long = 0 To length_dsk - 1
                    ' A sector image is copied back as it is.
                    inbuff(N) = buff(N)
                Next
            End If
        Else
            'keep verschilt voor PC- en TI-Disk
            'keep = 0 -> S720, keep=13 verplaatsen Track->Sector 720 trackdisk
            Input = 0
            ' Each later radio test overrides the earlier one, so the last checked of Radio8,
            ' Radio9 and Radio13 wins.
            If Radio8.Checked = True Then Input = 1 'keep 720; verplaatsen
            If Radio9.Checked = True Then Input = 2 'keep 1440
            If Radio13.Checked = True Then Input = 3  'trackdisk -> sector disk
            ' Only the exact sizes 720 and 1440 add to the code. Any other size leaves it
            ' unchanged.
            If disc_size = 720 Then Input += 10 'keep, zelfde slagen
            If disc_size = 1440 Then Input += 20
            'shrink positief testen
            If image_dsk = True Or NoTI_dsk = True Then Input += 100
            'turn around
            If Radio11.Checked = True Then Input = 401
            ' Radio12 is tested last, so it wins over Radio11 if both are checked.
            If Radio12.Checked = True Then Input = 402
            'Shrink actions
            '0 = keep 720 bij SD720 (alles buff sector)-> keep; 10 = keep SD1440-> NaarSector720; 20 Track720
            '1 = move 720 bij SD720-> alles buff sector naar buff track
            '2 = move 1440 bij SD720-> NaarSector1440
            Select Case Input
                ' 110 is a track or non-TI image of 720 sectors with no choice made. Only the size
                ' fields are set, so the final copy writes buff as a 720-sector image.
                Case 110                                                  'immediate device en disk
                    image_dsk = False : image1 = "Sector Image"
                    disc_size2 = 720 : disc_size = disc_size2
                    disc_sizeP = disc_size2 \ 2
                    length_dsk = 184320  '720*256
                    imageSect = disc_size.ToString & " sectors"
                ' No choice made, with a size other than 720 or 1440: the image is reset to 720
                ' sectors.
                Case 0, 100
                        image_dsk = False 'heeft dan al sector image, dubbel
                        NaarSector(720) 'maakt alleen buff sector, geen naarinbuff
                        image1 = "Sector Image"
                ' Move to a 720-sector track image. NaarSector lays out buff first, then
                ' naar720Track builds the track form.
                Case 1, 11, 101 'verplaatsen
                        NaarSector(720) 'maak buff sector
                        image_dsk = True : naar720Track()
                        image1 = "Track Image"
                ' 122 is a 1440-sector track or non-TI image with 'keep 1440' chosen. Only the
                ' size fields change.
                Case 122 'beiden hetzelfde; laat als naarsector1440 niet omgezet wordt
                        image_dsk = False : image1 = "Sector Image"
                        disc_size2 = 1440 : disc_size = disc_size2
                        disc_sizeP = disc_size2 \ 2
                        imageSect = disc_size.ToString & " sectors"
                        length_dsk = 368640
                ' For example, 'keep 1440' on a 720-sector TI sector disk gives 2 + 10 = 12, which
                ' enlarges the image to 1440 sectors.
                Case 2, 12, 102, 112
                        image_dsk = False : NaarSector(1440) 'zet om in 1440 sector
                ' A 1440-sector disk with no choice made is shrunk to 720 sectors, but only if
                ' keep720 finds enough room.
                Case 20 'kijken of we disk kunnen krimpen
                        keep720()
                        If Space = True Then NaarSector(720)
                ' Radio13 on a 1440-sector sector disk gives 3 + 20 = 23, which builds a
                ' 1440-sector track image.
                Case 23 'maak trackdisk 1440
                        NaarSector(1440) : image_dsk = True : naar1440Track()
                        image = "Track Image" : image1 = image 'erna naar inbuff schrijven
                ' Radio11 and Radio12 force a 720- or 1440-sector sector image, whatever the
                ' current format.
                Case 401
                        image_dsk = False : image1 = "Sector Image"
                        disc_size = 720 : NaarSector(disc_size)
                        disc_size2 = disc_size
                        disc_sizeP = disc_size2 \ 2
                        imageSect = disc_size.ToString & " sectors"
                Case 402
                        image_dsk = False : image1 = "Sector Image"
                        disc_size = 1440 : NaarSector(disc_size)
                        disc_size2 = disc_size
                        disc_sizeP = disc_size2 \ 2
                        imageSect = disc_size.ToString & " sectors"
            End Select
            ' The final copy runs only when Space allows it, so a failed shrink leaves inbuff as
            ' it was.
            If Space = True Then
                image = image1 'disc(buff sector) naar disk(inbuff) conversie laatste
                If image_dsk = True Then
                    dsk_2_image() 'buff track naar inbuff sector
                Else
                    'buff -> inbuff sector 
                    ReDim inbuff(602112)
                    ' The bound is length_dsk itself, so the copy includes one byte past the image
                    ' length.
                    For N As Long = 0 To length_dsk
                        inbuff(N) = buff(N)
                    Next
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' DS is the new size in sectors; the callers here pass 720 or 1440.
    ''' </summary>
    Private Sub NaarSector(ByVal DS As Integer)
        ' Resizes the disk to DS sectors. Old contents are copied into an &HE5-filled inbuff, buff
        ' is cleared, and the first 256×DS bytes are copied back. Then the size fields in the
        ' header are rewritten.
        image_dsk = False
        ' Fills all of inbuff with &HE5, so any sector that had no data before is filled with that
        ' byte.
        ReDim inbuff(602112)
        For T As Integer = 0 To 602112
            inbuff(T) = &HE5
        Next
        ' Copies the old length_dsk bytes, which must still hold the old size at this point.
        For N As Long = 0 To length_dsk - 1
            inbuff(N) = buff(N)
        Next
        ReDim buff(602112)

        ' For a non-TI image, the first 512 bytes are not copied here. They come from
        ' plaatsinhoudTI and plaatsinhoudPC, which run right before this copy.
        If NoTI_dsk = True Then
            TextBox3.Text = "TI"
            plaatsinhoudTI()
            plaatsinhoudPC()
            For N As Long = 512 To 256 * DS - 1  '512 omzetten alleen het eerst begin
                buff(N) = inbuff(N)
            Next
        Else
            For N As Long = 0 To 256 * DS - 1
                buff(N) = inbuff(N)
            Next
        End If
        ' length_dsk is set from DS only after the copies above; the copies back to buff run to
        ' the new size, so a grown disk keeps the &HE5 fill.
        length_dsk = 256 * DS
        image = "Sector Image"
        image1 = image
        disc_size2 = DS : disc_size = disc_size2
        disc_sizeP = disc_size2 \ 2
        imageSect = disc_size.ToString & " sectors"
        ' P-code disks also get the half-size value, for example 720 for 1440 sectors, written at
        ' 1038. When the directory is duplicated (dupdir), it is written at 3086 as well.
        If tiD = False Then
            putWord(1038, disc_sizeP) : If dupdir = True Then putWord(3086, disc_sizeP)
        End If
        ' Writes the header fields that vulBuff scores. 720 sectors give byte 12 = 9, and 1440
        ' give 18. Byte 18 is 2, and byte 19 is 1 or 2.
        putWord(10, DS)
        buff(12) = DS \ 80
        buff(18) = 2 : buff(19) = 1
        If DS = 1440 Then buff(19) = 2
    End Sub
    ''' <summary>
    ''' Converts the sector layout in buff to a 720-sector track image through MakeTrack, then sets
    ''' the fixed track-image length and stores disc_size at offset 10.
    ''' </summary>
    Private Sub naar720Track() 'sector720 to track; verplaats
        MakeTrack()
        length_dsk = 260240
        putWord(10, disc_size)
    End Sub
    ''' <summary>
    ''' Does the same as naar720Track for 1440 sectors, using MakeTrack1440 and its own fixed
    ''' length.
    ''' </summary>
    Private Sub naar1440Track()
        MakeTrack1440()
        length_dsk = 549760
        putWord(10, disc_size)
    End Sub
    ''' <summary>
    ''' Crunches the disk first, then requires totLFblks to be at least 360. If it is 300, for
    ''' example, the message asks for 60 blocks to be removed, and Space stays False.
    ''' </summary>
    Private Sub keep720()
        'shrink disk
        Crunch()
        Space = True
        If totLFblks < 360 Then
            Space = False
            Dim blksFree As Integer = 360 - totLFblks
            MessageBox.Show("WARNING: There is not enough free space to shrink the disc, please remove " & blksFree & " blocks of files")
        End If
    End Sub
    ''' <summary>
    ''' Does the reverse of image_2_dsk. Each 256-byte sector in buff is written into the data field
    ''' of the matching record in inbuff. inbuff must therefore still hold the track image layout,
    ''' and every byte between the data fields keeps its value.
    ''' </summary>
    Private Sub dsk_2_image()
        'moet geen naarinbuff, maar direct schrijven
        Dim N As Long, M As Integer, tracknr As Integer, sdsk As Integer, gtrack As Integer, recnr As Integer
        Dim wspace As Long
        Dim stop_track As Boolean = False
        Dim backcount As Integer = 0

        N = 0
        'eerst testen of der eliminations zijn
        If inbuff(3) = 78 Then  'double dens; hi of low density deter pos 3
            ' Sectors per track come from byte 3 again, exactly as when the image was unpacked, so
            ' the offsets match.
            sect_track = 18
            double_den = True
        Else
            sect_track = 9
            double_den = False
        End If
        ' Walks the records exactly as image_2_dsk does.
        Do Until stop_track = True
            If inbuff(N) = 254 Then
                N = N + 1
                ' A record too near the end of the file stops the walk before its header is read.
                If N + 278 > length_dsk Then stop_track = True
                If stop_track = False Then
                    'gtrack *256*9 + recnr*256 =disc_image
                    'getrack; lees eerste 3 bytes, byte4 is sector
                    tracknr = inbuff(N) : sdsk = inbuff(N + 1) : recnr = inbuff(N + 2)
                    ' Same side and track numbering as image_2_dsk. With backcount 39, side 1
                    ' track 0 gives track 79.
                    If sdsk = 0 Then
                        gtrack = tracknr 'gtrack= track
                        backcount = tracknr
                    Else
                        gtrack = (backcount - tracknr) + backcount + 1 'gtrack= track
                    End If
                    ' Same offset formula: (track × sectors per track + record) × 256.
                    wspace = gtrack * sect_track   'sect-track =9
                    wspace = wspace + recnr
                    wspace = wspace * 256  'wspace= physical position in buff()
                    N = N + 6 'one plus 5 from adr, bytes ofor recordtag and adr
                    ' Finds the 251 byte. The sector data is written right after it.
                    Do Until inbuff(N) = 251
                        N = N + 1
                    Loop
                    ' Here the bounds check comes after the scan, so a data field that runs past
                    ' the end is skipped, not written.
                    If N + 256 > length_dsk Then stop_track = True
                    If stop_track = False Then
                        M = 1
                        Do
                            ' Copies 256 bytes from buff into the record's data area.
                            inbuff(N + M) = buff(wspace)
                            wspace = wspace + 1 'volgende track
                            M = M + 1
                        Loop Until M > 256
                    End If
                    ' M still holds 257 from an earlier record, or its initial 0 if no copy has
                    ' happened yet. That value decides how far N moves past the record.
                    N = N + M : N = N + 6
                End If
            End If
            N = N + 1
            If N + 256 > length_dsk Then stop_track = True
        Loop

    End Sub

    ''' <summary>
    ''' Writes the current disk through Savef, then shows the directory again only if savestatus
    ''' reports success.
    ''' </summary>
    Private Sub savefile()
        verwijder_medium()
        ' A P-code disk's directory is written back into buff before saving.
        If PDisk = True Then backFDR()
        savestatus = False
        Savef()
        dsk_change = False
        radio10_aan()

        ' Only a successful save redraws the directory. The change flag above is cleared whether
        ' or not the save succeeded.
        If savestatus = True Then
            If PDisk = True Then
                showFDR()
            Else
                ShowTIfdr()
            End If

            CheckBox2.Checked = False 'listbox 2 invisible
        End If

    End Sub


End Class
