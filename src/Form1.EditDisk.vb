' Edits a disk image held in the byte array buff, where a directory at offset 1024 keeps header
' words in its first 26-byte slot and one 26-byte entry per file after it. Each file entry has a
' start block word at +0, an end block word at +2 and a name at +6, and file data sits in 512-byte
' blocks. The ListBox3 popup menu sends the file in editfile to rename, space insertion, delete,
' export or import, and changes set dsk_change and redraw through showFDR. Space is opened by
' shifting data up from a file's start block and raising the block words of that entry and the
' ones after it. Crunch undoes this for EMPTY gaps, and when dupdir is set it refreshes the
' directory copy 2048 bytes higher. Other handlers normalise names typed after a mouse press, pick
' disk size and save format, and build blank track images in inbuff.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each menu index runs one action on the file in editfile, and cancel closes the menu. The
    ''' order differs by item: delete, text save and text edit call cancel first, while rename and
    ''' editData run before it. In items 4 and 5, wclick picks the action, and a wclick value not
    ''' listed leaves the menu open.
    ''' </summary>
    Private Sub ListBox3_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox3.SelectedIndexChanged
        Select Case ListBox3.SelectedIndex
            Case 0        'rename_file
                rename_file()
                cancel()
            Case 1        'insert p-code
                ' Inserts up to four blocks in front of editfile's data and shifts the entries
                ' from editfile onward.
                Call addspace(editfile)
                cancel()
                dsk_change = True
                showFDR()
            Case 2        'delete file
                cancel()
                deleteFile(editfile)
                dsk_change = True
            Case 3        'save p-code
                cancel()
                save_pcode()
            Case 4        'can edit
                Select Case wclick
                    Case 1
                        cancel()
                    Case 2
                        cancel()
                        saveTxt()
                    Case 3
                        editData()
                        cancel()
                End Select
            Case 5        'text we can edit
                Select Case wclick
                    Case 2
                        cancel()
                        editTxt()
                    Case 3
                        cancel()
                End Select

            Case 6        'hexdump
                cancel()
            Case Else

        End Select
    End Sub

    ''' <summary>
    ''' Does nothing unless fmenu is set, so every path can call it more than once. ListBox1's
    ''' selection and scroll position come back only when lb1_s is above 0, so a saved index of 0 is
    ''' not restored.
    ''' </summary>
    Private Sub cancel()
        If fmenu Then
            ListBox3.Visible = False
            PictureBox3.Visible = False
            If lb1_s > 0 Then
                ListBox1.SelectedIndex = lb1_s
                ListBox1.TopIndex = lb1_top
            End If
            fmenu = False
        End If
    End Sub

    ''' <summary>
    ''' Exports blocks van through tot into txtbuf and hands it to Storepcode under the name read
    ''' from the entry. The layout is the data, then the block count as a high and a low byte, then
    ''' 23 bytes taken from the directory starting at entry offset 4.
    ''' </summary>
    Private Sub save_pcode()
        Dim x, y, z As Integer, k As Integer, bb As Integer, h As Integer
        Dim lbs2 As Integer
        Dim znm As String
        Dim ztot As Integer

        k = 0
        ' Example: van = 40 and tot = 42 give ztot = 3 and y = 1560, and the data bytes run from
        ' 20480 through 22015, which is 1536 bytes.
        ztot = tot + 1 - van
        y = ztot * 512 + 24
        ' ReDim txtbuf(y) makes y + 1 elements. In the example, 1536 data bytes plus 2 count bytes
        ' plus 23 entry bytes end at index 1560, so k finishes at y + 1.
        ReDim txtbuf(y)
        lbs2 = van * 512
        z = (tot + 1) * 512 - 1         'p-code contains the last byte

        For bb = lbs2 To z
            txtbuf(k) = buff(bb)
            k += 1
        Next
        x = ztot >> 8
        txtbuf(k) = x
        k += 1
        x = ztot And 255
        txtbuf(k) = x
        k += 1
        ' x is offset 4 of the entry, and the loop to x + 22 takes 23 bytes.
        x = editfile * 26 + 4 + 1024

        For h = x To x + 22
            txtbuf(k) = buff(h)
            k += 1
        Next
        znm = ReadName(editfile * 26 + 6 + 1024)
        ' y is the data size plus 24. get_pcode reads the count at length_file - 24, which lands
        ' on the first count byte when the stored file holds y bytes.
        Storepcode(y, znm)
        cancel()
    End Sub

    ''' <summary>
    ''' Imports a file written by save_pcode as a new last directory entry. After openpcode fills
    ''' txtbuf and sets loadstatus, the block count and entry bytes come from the trailer, and the
    ''' data goes into the blocks right after the previous last file. The file count at 1040 and
    ''' NumFiles each rise by one.
    ''' </summary>
    Private Sub get_pcode()
        Dim aantal_blocks As Integer
        Dim bt, x, z, xf, lengte, lengte_len As Integer
        Dim lbs As Integer

        openpcode()
        If loadstatus Then
            ' The import reads the 24-byte trailer that save_pcode writes at the end of the file:
            ' the big-endian block count, then bytes 4 to 25 of the old entry, whose name length
            ' (offset 4 of the trailer) must be below 16.
            aantal_blocks = txtbuf(length_file - 24)
            aantal_blocks = aantal_blocks << 8
            aantal_blocks = aantal_blocks + txtbuf(length_file - 23)

            ' bt is trailer byte 4, and save_pcode copied that byte from entry offset 6, where
            ' ReadName reads the name.
            bt = txtbuf(length_file - 20)
            ' Only aantal_blocks > 0 with bt < 16 goes ahead. A zero count means no blocks, and
            ' the message below is shown instead.
            If aantal_blocks > 0 And bt < 16 Then
                ' Check_size must run before the previous entry's end block is read, because it
                ' may call Crunch, which moves data and rewrites block words.
                If Check_size(aantal_blocks, 1) Then

                    NumFiles += 1
                    ' The word at 1040 and NumFiles are each raised by one here.
                    z = getWord(1040)
                    putWord(1040, z + 1)
                    lengte = aantal_blocks
                    xf = NumFiles * 26 + 1024
                    ' xf - 24 is offset 2 of the previous entry, its end block word, so the new
                    ' file starts where that one ends.
                    z = getWord(xf - 24)
                    lbs = z * 512

                    ' Example: previous end 40, aantal_blocks = 3 gives start 40, end 43, and 1536
                    ' bytes copied to offset 20480.
                    putWord(xf, z)
                    putWord(xf + 2, z + lengte)

                    ' Bytes 2 to 23 of the trailer fill entry bytes 4 to 25, so the old name and
                    ' other fields come back with the file.
                    For x = 4 To 25
                        buff(xf + x) = txtbuf(x + length_file - 26)
                    Next

                    ' lengte now counts bytes, so the copy takes only the data at the front of
                    ' txtbuf and leaves out the trailer. xf is reused as the loop counter once the
                    ' entry is written.
                    lengte = lengte * 512
                    lengte_len = lengte - 1
                    For xf = 0 To lengte_len
                        buff(lbs + xf) = txtbuf(xf)
                    Next
                    dsk_change = True


                End If
            Else
                MessageBox.Show("last 26 byte of the file must be the old directory entery"
                  )
            End If
        End If
        ' cancel and showFDR run whether or not the load or the checks succeeded.
        cancel()
        showFDR()

    End Sub
    ''' <summary>
    ''' Moving over PictureBox4 closes an open menu and hides all the save-as choices.
    ''' </summary>
    Private Sub PictureBox4_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox4.MouseMove
        If fmenu Then
            cancel()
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
    ''' <summary>
    ''' Lays out and shows the rename dialog, with TextBox6 prefilled from PFName(editfile). Nothing
    ''' is written to the image until Button3 is clicked, and Button4 hides the dialog without
    ''' writing.
    ''' </summary>
    Private Sub rename_file()
        PictureBox5.Size = New Point(620, 150)
        PictureBox5.Location = New Point(105, 280)
        Lbl_create.Size = New Point(580, 50)
        Lbl_create.Location = New Point(125, 282)
        Lbl_create.BackColor = Color.Silver
        PictureBox2.Size = New Point(620, 150)
        PictureBox2.Location = New Point(108, 283)
        PictureBox5.BringToFront()
        Lbl_create.BringToFront()
        Lbl_create.Text = "Rename P-Code file"

        Button3.Location = New Point(485, 360)
        Button4.Location = New Point(125, 360)
        TextBox6.Location = New Point(252, 330)

        PictureBox5.Visible = True
        Lbl_create.Visible = True
        PictureBox2.Visible = True
        Button3.Visible = True
        Button4.Visible = True
        TextBox6.Visible = True

        Lbl_create.BringToFront()
        Button3.BringToFront()
        Button4.BringToFront()
        TextBox6.BringToFront()
        TextBox6.Text = PFName(editfile)

        showFDR()

    End Sub

    ''' <summary>
    ''' MouseDown sets nm_change, so only text changed after a click in a name box is normalised.
    ''' Text set by code while nm_change is False passes through unchanged.
    ''' </summary>
    Private Sub TextBox4_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TextBox4.MouseDown
        nm_change = True
    End Sub


    ''' <summary>
    ''' On each change, spaces are stripped, the name is upper-cased and stored at offset 1030.
    ''' Setting Text raises TextChanged again, which finds the text already normalised and writes
    ''' the same name. SelectionStart is put back afterwards so the caret stays where the user was
    ''' typing.
    ''' </summary>
    Private Sub TextBox4_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox4.TextChanged
        Dim nm As String
        Dim p As Integer

        If nm_change Then
            p = TextBox4.SelectionStart
            nm = remove_space(TextBox4.Text)
            nm = UCase(nm)
            putName(nm, 1030)
            TextBox4.Text = nm
            TextBox4.SelectionStart = p
        End If
    End Sub


    Private Sub TextBox6_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TextBox6.MouseDown
        nm_change = True
    End Sub

    ''' <summary>
    ''' Normalises the text the same way but writes nothing to buff; Button3_Click stores the name.
    ''' </summary>
    Private Sub TextBox6_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox6.TextChanged
        Dim nm As String
        Dim p As Integer

        If nm_change Then
            p = TextBox6.SelectionStart
            nm = remove_space(TextBox6.Text)
            nm = UCase(nm)
            TextBox6.Text = nm
            TextBox6.SelectionStart = p
        End If

    End Sub
    ''' <summary>
    ''' Writes the name to offset 6 of entry editfile after removing spaces, upper-casing and
    ''' cutting it to 15 characters. For example, "my long program name" becomes "MYLONGPROGRAMNA".
    ''' It then hides the dialog, redraws and closes the menu.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim adr As Integer
        Dim nm As String

        dsk_change = True

        adr = editfile * 26 + 6 + 1024
        nm = remove_space(TextBox6.Text)
        nm = UCase(nm)
        nm = Mid(nm, 1, 15)
        putName(nm, adr)
        PictureBox5.Visible = False
        Lbl_create.Visible = False
        PictureBox2.Visible = False
        Button3.Visible = False
        Button4.Visible = False
        TextBox6.Visible = False
        showFDR()
        cancel()
    End Sub

    ''' <summary>
    ''' Hides the rename dialog and leaves the entry unchanged.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        PictureBox5.Visible = False
        Lbl_create.Visible = False
        PictureBox2.Visible = False
        Button3.Visible = False
        Button4.Visible = False
        TextBox6.Visible = False
    End Sub

    ''' <summary>
    ''' Clearing nm_change on focus loss stops later code writes to the name boxes from being
    ''' normalised or stored.
    ''' </summary>
    Private Sub TextBox2_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox2.LostFocus
        nm_change = False
    End Sub


    Private Sub TextBox2_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TextBox2.MouseDown
        nm_change = True
    End Sub

    ''' <summary>
    ''' Uses the same steps as TextBox4 and also stores the result at offset 1030.
    ''' </summary>
    Private Sub TextBox2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox2.TextChanged
        Dim nm As String
        Dim p As Integer

        If nm_change Then
            p = TextBox2.SelectionStart
            nm = remove_space(TextBox2.Text)
            nm = UCase(nm)
            putName(nm, 1030)
            TextBox2.Text = nm
            TextBox2.SelectionStart = p
        End If

    End Sub

    Private Sub txtDiskName_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDiskName.LostFocus
        nm_change = False
    End Sub


    Private Sub txtDiskName_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtDiskName.MouseDown
        nm_change = True
    End Sub

    ''' <summary>
    ''' Skipped entirely when NoTI_dsk is set. The name is padded with spaces and cut to 10
    ''' characters, then written as character codes to buff(0) through buff(9). For example, "WORK"
    ''' becomes WORK plus six spaces, so any longer old name is fully overwritten.
    ''' </summary>
    Private Sub txtDiskName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDiskName.TextChanged
        Dim nm As String
        Dim p As Integer
        Dim x1 As Integer

        If NoTI_dsk Then
            Exit Sub
        End If

        If nm_change Then
            p = txtDiskName.SelectionStart
            nm = remove_space(txtDiskName.Text)
            nm = UCase(nm)
            txtDiskName.Text = nm
            txtDiskName.SelectionStart = p

            ' Padding guarantees at least 10 characters, so Mid always yields exactly 10.
            nm += "               "

            nm = Mid(nm, 1, 10)

            For x1 = 1 To Len(nm)
                buff(x1 - 1) = Asc(Mid(nm, x1, 1))
            Next

        End If
    End Sub


    ''' <summary>
    ''' Removes only space characters; tabs and other whitespace stay.
    ''' </summary>
    Private Function remove_space(ByVal s As String)
        Return Replace(s, " ", "")
    End Function
    Private Sub TextBox3_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TextBox3.MouseDown
        nm_change = True
    End Sub


    ''' <summary>
    ''' Uses the same steps as TextBox4 and stores the name at offset 1030.
    ''' </summary>
    Private Sub TextBox3_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox3.TextChanged
        Dim nm As String
        Dim p As Integer

        If nm_change Then
            p = TextBox3.SelectionStart

            nm = remove_space(TextBox3.Text)
            nm = UCase(nm)
            putName(nm, 1030)
            TextBox3.Text = nm
            TextBox3.SelectionStart = p
        End If
    End Sub

    ''' <summary>
    ''' Stamps the current date at 1044 and, when there is a duplicate directory, also at 3092,
    ''' which is 1044 + 2048, the same spot in the copy.
    ''' </summary>
    Private Sub NewDiskDate()
        get_now_date(1044)
        If dupdir Then
            get_now_date(3092)
        End If
        cancel()
        showFDR()

    End Sub

    ''' <summary>
    ''' Toggles the duplicate directory at most once per arming, because dup_echo blocks further
    ''' toggles until Label10_Click clears it. The lbl(DM) caption is set from dupdir after the
    ''' toggle, so it names the opposite action.
    ''' </summary>
    Private Sub MakeDup()


        If Not dup_echo Then
            dup_echo = True
            If dupdir Then
                remove_dup()
                dupdir = False
            Else
                MakeDup2()
                dupdir = True
            End If
            If dupdir Then
                lbl(DM).Text = "Remove Dupl. Dir."
            Else
                lbl(DM).Text = "Make Dupl. Dir."
            End If
        End If
        showFDR()

    End Sub

    ''' <summary>
    ''' Puts 6 back into the word at 1026 and clears dupdir before Crunch, so Crunch does not
    ''' refresh the copy at +2048.
    ''' </summary>
    Private Sub remove_dup()
        putWord(1026, 6)

        emptyflag = True
        dupdir = False
        showFDR()
        Crunch()

    End Sub
    ''' <summary>
    ''' Inserts four blocks in front of entry 1's data, then copies bytes 1024-3071 to 3072-5119.
    ''' The word at 1026 becomes 10, which is 5120 / 512, where 6 is 3072 / 512 without a copy.
    ''' </summary>
    Private Sub MakeDup2()
        Dim x As Integer

        If FreeBlocks < 4 Then
            MessageBox.Show(
              "not enough space at disk to make a Duplicate Direction")
            Exit Sub ' nothing made, so the directory keeps its end block 6
        Else
            If lastFreeBlock < 4 Then
                Crunch()
            End If

            ' addspace moves data only when NumFiles is above 0.
            addspace(1)
            putWord(1026, 10) ' before the copy, so the copy carries it too
            For x = 1024 To 1023 + 2048
                buff(x + 2048) = buff(x)
            Next
        End If
        putWord(1026, 10)
        dupdir = True
        lbl(Ch).Enabled = False
        emptyflag = False
    End Sub
    ''' <summary>
    ''' Walks longdir from the last row to the first, so closing a later gap does not shift the
    ''' blocks of gaps still waiting. Each EMPTY row gives its block count and the directory index
    ''' where shifting starts. For example, a gap from block 30 to 33 gives aantal = 4, and the
    ''' files from that index onward move down by 4 blocks.
    ''' </summary>
    Private Sub Crunch()
        Dim aantal As Integer
        Dim naar_sector As Integer
        Dim n As Integer
        Dim dupadr As Integer

        For n = longregels - 1 To 0 Step -1
            If Mid(longdir(n), 1, 20) = "     EMPTY          " Then
                aantal = longblocks(n, 1) - longblocks(n, 0) + 1
                naar_sector = longblocks(n, 2) + 1
                Call move_sector(naar_sector, aantal)
                Call move_adress(naar_sector, aantal)
            End If
        Next
        ' Copies the header plus getWord(1040) entries. With 3 files, 4 × 26 = 104, so bytes 1024
        ' through 1128 go to 3072 through 3176.
        If dupdir Then
            aantal = getWord(1040) + 1
            aantal = aantal * 26
            For dupadr = 1024 To 1024 + aantal
                buff(dupadr + 2048) = buff(dupadr)
            Next
        End If
        ' Crunch clears emptyflag and disables lbl(Ch), the reverse of what addspace sets.
        lbl(Ch).Enabled = False
        emptyflag = False
        showFDR()
        lbl(Ch).BackColor = Color.LightSkyBlue
        lbl(Ch).ForeColor = Color.LightSeaGreen
        emptyflag = False

    End Sub

    ''' <summary>
    ''' Moves every byte from the start block of entry vanaf to the end of the image down by aantal
    ''' blocks. The end is disc_size * 256, for example 720 × 256 = 184320. Example: with start
    ''' block 50 and aantal 4, bytes from 25600 onward go to 23552 onward. This must run before
    ''' move_adress, because it reads the entry's old start block.
    ''' </summary>
    Private Sub move_sector(ByVal vanaf As Integer, ByVal aantal As Integer)
        Dim x1, x2 As Integer
        Dim naar As Integer


        dsk_change = True
        x1 = vanaf * 26 + 1024

        x2 = getWord(x1)
        naar = x2 - aantal

        naar = naar * 512
        vanaf = x2 * 512

        ' The destination stays below the source, so reading upward takes each byte before it can
        ' be overwritten.
        For x2 = vanaf To disc_size * 256 - 1
            buff(naar) = buff(x2)
            naar += 1
        Next
        naar = naar - 1
        ' The freed tail after the last moved byte is refilled with &HEA, the same filler
        ' addspace writes.
        For x2 = naar + 1 To disc_size * 256
            buff(x2) = &HEA
        Next
        ' After a data move, CheckBox2 is unticked, and when tiD is set the extra checkboxes,
        ' ListBox2 and PictureBox6 are hidden and ListBox1 is resized. move_adress and addspace
        ' repeat the same block.
        CheckBox2.Checked = False
        If tiD Then
            CheckBox2.Visible = False
            CheckBox3.Visible = False
            CheckBox1.Visible = False
            ListBox1.Size = New Point(608, 570)
            ListBox2.Visible = False
            PictureBox6.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Lowers the start and end block words of entries vanaf through NumFiles by aantal, keeping
    ''' the directory in step with the bytes move_sector shifted.
    ''' </summary>
    Private Sub move_adress(ByVal vanaf As Integer, ByVal aantal As Integer)
        Dim x1 As Integer
        Dim x3 As Integer
        Dim startsector As Integer
        Dim groot As Integer


        x1 = vanaf * 26 + 1024
        For x3 = vanaf To NumFiles
            startsector = getWord(x1)
            putWord(x1, startsector - aantal)

            groot = getWord(x1 + 2)
            putWord(x1 + 2, groot - aantal)

            x1 = x1 + 26
        Next
        CheckBox2.Checked = False
        If tiD Then
            CheckBox2.Visible = False
            CheckBox3.Visible = False
            CheckBox1.Visible = False
            ListBox1.Size = New Point(608, 570)
            ListBox2.Visible = False
            PictureBox6.Visible = False
        End If
    End Sub


    ''' <summary>
    ''' Opens aantal_blocks blocks at the start of entry vanaf's data by moving everything from
    ''' there up to the last used byte upward. It then adds the count to the block words of entries
    ''' vanaf through NumFiles. Nothing moves when NumFiles is 0 or FreeBlocks is 0.
    ''' </summary>
    Private Sub addspace(ByVal vanaf As Integer)
        'fill space with code $EA

        Dim einde As Integer
        Dim naar As Integer
        Dim x1, x2, x3 As Integer
        Dim groot As Integer
        Dim aantal_blocks As Integer
        Dim aantal As Integer
        Dim startsector As Integer

        aantal_blocks = 4

        If NumFiles > 0 Then
            If FreeBlocks = 0 Then
                MessageBox.Show(
                  "not enough space at disk to insert space"
                  )
            Else

                ' Crunch first gathers the free blocks at the end. If the tail is still short, the
                ' insert shrinks to fit, so lastFreeBlock = 2 gives a two-block insert.
                If lastFreeBlock < aantal_blocks Then
                    Crunch()
                    If lastFreeBlock < aantal_blocks Then
                        aantal_blocks = lastFreeBlock
                    End If

                End If

                dsk_change = True

                ' Sets emptyflag and enables lbl(Ch); Crunch resets both.
                emptyflag = True
                lbl(Ch).Enabled = True

                x1 = vanaf * 26 + 1024

                x2 = getWord(x1)

                ' Example: disc_sizeP = 360, lastFreeBlock = 10 gives naar = 350 * 512 - 1 =
                ' 179199, the last byte in use. Bytes from there down to einde move up by aantal.
                naar = (disc_sizeP - lastFreeBlock) * 512 - 1
                einde = x2 * 512
                aantal = aantal_blocks * 512

                ' Step -1 copies from the top down, so the upward shift never overwrites bytes not
                ' yet moved.
                For x2 = naar To einde Step -1
                    buff(x2 + aantal) = buff(x2)
                Next
                ' The opened gap of aantal_blocks blocks is filled with &HEA before the following
                ' entries are moved up.
                For x2 = einde To einde + aantal - 1
                    buff(x2) = &HEA
                Next

                ' Start and end block words of entry vanaf and all later entries rise by
                ' aantal_blocks blocks.
                For x3 = vanaf To NumFiles
                    startsector = getWord(x1)
                    putWord(x1, startsector + aantal_blocks)

                    groot = getWord(x1 + 2)
                    putWord(x1 + 2, groot + aantal_blocks)

                    x1 = x1 + 26

                Next
            End If
        End If

        CheckBox2.Checked = False
        If tiD Then
            CheckBox2.Visible = False
            CheckBox3.Visible = False
            CheckBox1.Visible = False
            ListBox1.Size = New Point(608, 570)
            ListBox2.Visible = False
            PictureBox6.Visible = False
        End If
        showFDR()

    End Sub
    ''' <summary>
    ''' Works like addspace, except insert_space moves and zeroes the bytes. The block words are
    ''' raised starting at entry editfile rather than at vanaf, and NumFiles is not checked.
    ''' </summary>
    Private Sub addSpace1(ByVal vanaf As Integer)
        Dim x1 As Integer
        Dim x3 As Integer
        Dim startsector As Integer
        Dim stgroot As Integer
        Dim aantal_blocks As Integer


        aantal_blocks = 4
        If FreeBlocks = 0 Then
            MessageBox.Show(
              "not enough space at disk to insert space")
            Return
        End If

        If lastFreeBlock < aantal_blocks Then
            Call Crunch()
            If lastFreeBlock < aantal_blocks Then
                aantal_blocks = lastFreeBlock
            End If
        End If
        Call insert_space(vanaf, aantal_blocks)
        x1 = editfile * 26 + 1024
        For x3 = editfile To NumFiles
            startsector = getWord(x1)
            putWord(x1, startsector + aantal_blocks)

            stgroot = getWord(x1 + 2)
            putWord(x1 + 2, stgroot + aantal_blocks)

            x1 = x1 + 26
        Next
    End Sub

    ''' <summary>
    ''' Moves bytes from block vanaf upward by aantal_blocks blocks, copying downward from the fixed
    ''' offset 184320 (360 × 512), then zeroes the opened blocks. Example: vanaf = 20 and
    ''' aantal_blocks = 4 send byte 182272 to 184320, continuing down to byte 10240 going to 12288.
    ''' Bytes 10240 through 12287 are then cleared.
    ''' </summary>
    Private Sub insert_space(ByVal vanaf As Integer, ByVal aantal_blocks As Integer)



        Dim naar As Integer
        Dim x1, x2, x3 As Integer


        naar = 184320
        x1 = naar - aantal_blocks * 512
        x2 = vanaf * 512
        For x3 = x1 To x2 Step -1
            buff(naar) = buff(x3)
            naar -= 1
        Next

        For x1 = x2 To x2 + aantal_blocks * 512 - 1
            buff(x1) = 0
        Next
    End Sub
    ''' <summary>
    ''' Returns False, after a message, when the count at 1040 is above 77 + df or FreeBlocks is
    ''' below wblock. Both checks run, so both messages can appear. With df = 1, a disk holding 79
    ''' files is refused and one holding 78 passes. When total space is enough but lastFreeBlock is
    ''' short, Crunch runs even if the count check failed.
    ''' </summary>
    Private Function Check_size(ByVal wblock As Integer, ByVal df As Integer) As Boolean
        Dim groot As Integer

        groot = getWord(1040)
        Check_size = True
        If groot > 77 + df Then
            MessageBox.Show(
              "too much files at disk")
            Check_size = False
        End If
        If FreeBlocks < wblock Then
            MessageBox.Show(
             "not enough free space at disk")
            Check_size = False
        Else
            If lastFreeBlock < wblock Then
                Crunch()
            End If
        End If

    End Function
    ''' <summary>
    ''' Each save-format radio stores a format name in image1 and a sector count in imageSect, shows
    ''' them in Label2 and sets dsk_change1. radio10_aan and Button6_Click clear dsk_change1.
    ''' </summary>
    Private Sub radio7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Radio7.Click
        image1 = "Sector Image"
        imageSect = "720 sectoren"
        dsk_change1 = True
        Label2.Text = "Save as " & image1 & vbCrLf & imageSect
    End Sub

    Private Sub radio8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Radio8.Click
        image1 = "Track image"
        imageSect = "720 sectoren"
        Label2.Text = "Save as " & image1 & vbCrLf & imageSect
        dsk_change1 = True
    End Sub

    Private Sub radio9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Radio9.Click
        image1 = "Sector image"
        imageSect = "1440 sectoren"
        Label2.Text = "Save as " & image1 & vbCrLf & imageSect
        dsk_change1 = True
    End Sub

    Private Sub radio10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Radio10.Click
        Call radio10_aan()

    End Sub
    ''' <summary>
    ''' Shows the image's current format from image, not image1, and clears dsk_change1.
    ''' </summary>
    Private Sub radio10_aan()
        Radio10.Checked = True
        Label2.Text = "Save as " & image & vbCrLf & imageSect
        dsk_change1 = False
    End Sub
    Private Sub radio11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Radio11.Click
        image1 = "TI Disk"
        imageSect = "720 sectoren"
        Label2.Text = "Save as " & image1 & vbCrLf & imageSect
        dsk_change1 = True
    End Sub

    Private Sub radio12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Radio12.Click
        image1 = "TI Disk"
        imageSect = "1440 sectoren"
        Label2.Text = "Save as " & image1 & vbCrLf & imageSect
        dsk_change1 = True
    End Sub

    Private Sub radio13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Radio13.Click
        image1 = "Track image"
        imageSect = "1440 sectoren"
        Label2.Text = "Save as " & image1 & vbCrLf & imageSect
        dsk_change1 = True
    End Sub

    ''' <summary>
    ''' Builds a blank two-sided, 40-track image in inbuff, running side 0 tracks 0-39 and then side
    ''' 1. Each track has 9 sectors of 256 &amp;HE5 bytes, and the total length goes into
    ''' length_dsk.
    ''' </summary>
    Private Sub MakeTrack()
        Dim len_dsk As Long
        Dim track, side, s, c, b As Integer
        Dim svt0() As Byte = {0, 7, 5, 3, 1, 8, 6, 4, 2, 6, 4, 2, 0, 7, 5, 3, 1, 8, 3, 1, 8, 6, 4, 2, 0, 7, 5}
        Dim svt1() As Byte = {0, 7, 5, 3, 1, 8, 6, 4, 2, 3, 1, 8, 6, 4, 2, 0, 7, 5, 6, 4, 2, 0, 7, 5, 3, 1, 8}
        Dim lsct As Integer

        ReDim inbuff(1176 * 512)

        len_dsk = 0

        lsct = 0
        For side = 0 To 1
            For track = 0 To 39
                ' Each track is 16 leading zeros plus 9 sectors of 334 bytes and a 231-byte fill,
                ' 3253 bytes in all. 80 tracks make 260240 bytes, which fits in the 602113-element buffer.
                For s = 1 To 16
                    inbuff(len_dsk) = 0
                    len_dsk += 1
                Next
                For c = 0 To 8      'sector
                    'gap1
                    For b = 1 To 6
                        inbuff(len_dsk) = 0
                        len_dsk += 1
                    Next
                    inbuff(len_dsk) = &HFE
                    len_dsk += 1
                    ' Each sector header carries the track, the side and a sector number taken
                    ' from svt0 or svt1.
                    inbuff(len_dsk) = track
                    len_dsk += 1
                    inbuff(len_dsk) = side
                    len_dsk += 1
                    ' lsct runs through the 27 table entries across tracks: track 0 uses entries
                    ' 0-8, track 1 uses 9-17, track 2 uses 18-26, and track 3 starts again at 0.
                    ' It is reset to 0 before side 1.
                    If side = 0 Then
                        inbuff(len_dsk) = svt0(lsct)
                    Else
                        inbuff(len_dsk) = svt1(lsct)
                    End If
                    lsct += 1
                    If lsct > 26 Then
                        lsct = 0
                    End If
                    len_dsk += 1
                    inbuff(len_dsk) = 1
                    len_dsk += 1
                    inbuff(len_dsk) = &HF7
                    len_dsk += 1
                    inbuff(len_dsk) = &HF7
                    len_dsk += 1
                    'gap2
                    For b = 1 To 11
                        inbuff(len_dsk) = &HFF
                        len_dsk += 1
                    Next

                    'gap3
                    For b = 1 To 6
                        inbuff(len_dsk) = 0
                        len_dsk += 1
                    Next

                    'fb
                    inbuff(len_dsk) = &HFB
                    len_dsk += 1

                    'data
                    For b = 1 To &H100
                        inbuff(len_dsk) = &HE5
                        len_dsk += 1
                    Next

                    'crc
                    inbuff(len_dsk) = &HF7
                    len_dsk += 1
                    inbuff(len_dsk) = &HF7
                    len_dsk += 1

                    'gap4
                    For b = 1 To 45
                        inbuff(len_dsk) = &HFF
                        len_dsk += 1
                    Next
                Next
                For b = 1 To 231
                    inbuff(len_dsk) = &HFF
                    len_dsk += 1
                Next
            Next
            lsct = 0
        Next

        length_dsk = len_dsk


    End Sub
    ''' <summary>
    ''' Builds a blank image with 18 sectors per track, using &amp;H4E gap bytes and &amp;HA1 sync
    ''' bytes. Each sector takes 340 bytes, so a track is 40 + 18 × 340 + 712 = 6872 bytes. The 80
    ''' tracks fill 549760 bytes of the 602113-element buffer.
    ''' </summary>
    Private Sub MakeTrack1440()

        Dim len_dsk As Long
        '        letop:if i ever have done it to understand how to build the code in this function
        Dim b, track, side, c, s As Integer
        Dim sector() As Byte = {0, 11, 4, 15, 8, 1, 12, 5, 16, 9, 2, 13, 6, 17, 10, 3, 14, 7}

        Dim ssf, ssv, st As Integer

        ' gaddr  en2->en1->ej->phy->1->
        '-> and filler     fb   00 to 1ff   crc  crc
        ' vast: en2=78  400 R, en1=0 '10R, ej= a1 '3R, phy(FE tr phy cyl).
        ' andere:  en2=78  'als ej en en1 voor...., sector is gevuld met en2=78->4e 1AR


        ssf = 6
        ssv = 0
        st = ssv
        ReDim inbuff(1176 * 512)
        len_dsk = 0
        For side = 0 To 1
            For track = 0 To 39
                For s = 1 To 40
                    inbuff(len_dsk) = &H4E
                    len_dsk += 1
                Next

                For c = 0 To 17     'sector, clock for phy cylinder side getal
                    For b = 1 To 10    'en1 sync
                        inbuff(len_dsk) = &H0
                        len_dsk += 1
                    Next

                    For b = 1 To 3     'ej sync
                        inbuff(len_dsk) = &HA1
                        len_dsk += 1
                    Next

                    inbuff(len_dsk) = &HFE
                    len_dsk += 1

                    inbuff(len_dsk) = track  'dsk cyl
                    len_dsk += 1

                    inbuff(len_dsk) = side  'dsk side
                    len_dsk += 1

                    ' Sector numbers step by 7 modulo 18 from the track's start value. Because 7
                    ' and 18 share no factor, all 18 numbers appear once per track; a start of 0
                    ' gives 0, 7, 14, 3, 10, 17 and so on.
                    inbuff(len_dsk) = st
                    st += 7
                    st = st Mod 18

                    len_dsk += 1
                    inbuff(len_dsk) = 1      'logische lengte fix
                    len_dsk += 1
                    inbuff(len_dsk) = &HF7   'crc1
                    len_dsk += 1
                    inbuff(len_dsk) = &HF7   'crc2
                    len_dsk += 1

                    'gap2
                    For b = 1 To 22
                        inbuff(len_dsk) = &H4E
                        len_dsk += 1
                    Next

                    For b = 1 To 12     'en1 sync
                        inbuff(len_dsk) = &H0
                        len_dsk += 1
                    Next

                    For b = 1 To 3      ' pn sync
                        inbuff(len_dsk) = &HA1
                        len_dsk += 1
                    Next

                    inbuff(len_dsk) = &HFB  '!!!!
                    len_dsk += 1

                    For s = 1 To 256    'data
                        inbuff(len_dsk) = &HE5
                        len_dsk += 1
                    Next

                    'crc
                    inbuff(len_dsk) = &HF7
                    len_dsk += 1
                    inbuff(len_dsk) = &HF7
                    len_dsk += 1

                    For b = 1 To 24      ' crc gap 4e
                        inbuff(len_dsk) = &H4E
                        len_dsk += 1
                    Next

                Next

                For s = 1 To 712        'track gap
                    inbuff(len_dsk) = &H4E
                    len_dsk += 1
                Next
                ' The next track's start value moves by ssf. On side 0 that is 6, giving 0, 6, 12,
                ' 0; after the reset, side 1 uses 3, giving 0, 3, 6 and so on.
                ssv += ssf
                ssv = ssv Mod 18
                st = ssv  '6 andere is 3
            Next
            ssf = 3
            ssv = 0
            st = ssv
        Next
    End Sub

    ''' <summary>
    ''' The save-as choices are hidden when Label_SaveAs loses focus.
    ''' </summary>
    Private Sub Label_SaveAs_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label_SaveAs.Leave
        Radio7.Visible = False
        Radio8.Visible = False
        Radio9.Visible = False
        Radio10.Visible = False
        Radio11.Visible = False
        Radio12.Visible = False
        Radio13.Visible = False
        Label_SaveAs.Visible = False
    End Sub

    ''' <summary>
    ''' Clearing dup_echo allows MakeDup one more toggle.
    ''' </summary>
    Private Sub Label10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label10.Click
        dup_echo = False
    End Sub

    Private Sub Form1_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' Sets disc_size from the clicked button, keeps disc_size2 equal to it and sets disc_sizeP to
    ''' half, the count of 512-byte blocks. For example, Radio2 gives 720 and 360. Label17 shows
    ''' only for 1440 when NwPc is set.
    ''' </summary>
    Private Sub Radio1_MouseClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Radio1.MouseClick, _
    Radio2.MouseClick, Radio3.MouseClick

        ' sender.name is looked up at run time, so the cases must match the control names exactly.
        Select Case sender.name
            Case "Radio1"
                disc_size = 360
                Label17.Visible = False
            Case "Radio2"
                disc_size = 720
                Label17.Visible = False
            Case "Radio3"
                disc_size = 1440
                If NwPc Then
                    Label17.Visible = True
                Else
                    Label17.Visible = False
                End If
        End Select
        disc_size2 = disc_size
        disc_sizeP = disc_size \ 2
    End Sub


    ''' <summary>
    ''' Clears both change flags and calls mkHide. Unless sluiten is set, it builds a new disk
    ''' (makePC when NwPc is set, otherwise makeTI when NwTi is set) or opens a file, and returns.
    ''' Otherwise it exits the application.
    ''' </summary>
    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        dsk_change = False
        dsk_change1 = False
        mkHide()
        If sluiten = False Then
            If NwTi Or NwPc Then
                mkHide()
                nm_change = False
                If NwPc Then
                    makePC()
                Else
                    makeTI()
                End If
            Else
                openfile()
            End If
            Return
        End If
        Application.Exit()
        Me.Close()
    End Sub

    Private Sub RadioButton(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)

    End Sub


    ''' <summary>
    ''' Moving over Label6 hides all the save-as choices.
    ''' </summary>
    Private Sub Label6_mousemove(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label6.MouseMove
        Radio7.Visible = False
        Radio8.Visible = False
        Radio9.Visible = False
        Radio10.Visible = False
        Radio11.Visible = False
        Radio12.Visible = False
        Radio13.Visible = False
        Label_SaveAs.Visible = False
    End Sub

    Private Sub Radio7_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Radio7.CheckedChanged

    End Sub
    ''' <summary>
    ''' Shows msge in Label29. Timer1_Tick later hides and empties the label and stops the timer, so
    ''' one tick ends one message.
    ''' </summary>
    Private Sub shw_mess(ByVal msge As String)
        Label29.Text = msge
        Label29.Visible = True
    End Sub
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Label29.Visible = False
        Timer1.Stop()
        Label29.Text = ""
    End Sub


End Class
