' Opens disk images and text or data files through dialogs, saves the image or a text file, shows
' and explores the directory listing, views a disk block by block or sector by sector, and styles
' the clickable menu labels. The open and save dialogs report success only through their FileOk
' handlers, which set loadstatus or savestatus while ShowDialog runs, so each caller clears that
' flag first and reads it afterwards. Imported or edited text and data pass from wnBuf to txtbuf
' through the conversion routines and must pass Check_size before a directory entry is written.
' Label colours carry state: RoyalBlue idle, Blue hovered, Maroon pressed, MediumBlue for the
' selected label held in welke.
Imports System.IO
Imports System.Runtime.InteropServices

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the "Save disk as" panel. It shows only the radio buttons for the target formats that
    ''' apply to the opened disk and stacks them 25 pixels apart below Label_SaveAs.
    ''' </summary>
    Private Sub Save_as()
        ' A non-TI disk gets just Radio12 and Radio10, with the label sized for two options.
        If NoTI_dsk Then
            Label_SaveAs.Text = "Opened file is not a TI-dsk" & vbCrLf & disc_size2.ToString() & " sectors " & vbCrLf & vbCrLf & "Save disk as:"
            Radio12.Location = New Point(616, van_boven + 68 + 100)
            Radio12.Visible = True
            Radio10.Location = New Point(616, van_boven + 68 + 125)
            Radio10.Visible = True
            Radio10.BringToFront()
            Label_SaveAs.Size = New Point(210, 115)
            Label_SaveAs.Visible = True
        Else
            ' Packs the source kind into one code: +10 for 720, +20 for 1440 and +100 for an image
            ' disk. For example, a 720 image gives 110. Any other size gives 0, or 100 for an
            ' image, and both share the four-option layout.
            Dim z As Integer = 0
            If disc_size = 720 Then z = z + 10
            If disc_size = 1440 Then z = z + 20
            If image_dsk Then z = z + 100
            Select Case z

                Case 0, 100 'source 160 -- 640

                    Radio7.Location = New Point(616, van_boven + 68 + 100)
                    Radio8.Location = New Point(616, van_boven + 68 + 125)
                    Radio9.Location = New Point(616, van_boven + 68 + 150)
                    Radio10.Location = New Point(616, van_boven + 68 + 175)
                    ' The label height grows by 25 per option: 165 for four options, 140 for three
                    ' and 115 for two.
                    Label_SaveAs.Size = New Point(210, 165)
                    Radio7.Visible = True
                    Radio7.BringToFront()
                    Radio8.Visible = True
                    Radio8.BringToFront()

                    Radio9.Visible = True
                    Radio9.BringToFront()
                    Radio10.Visible = True
                    Radio10.BringToFront()
                Case 10 'source als 720; image NO

                    Radio8.Location = New Point(616, van_boven + 68 + 100)
                    Radio9.Location = New Point(616, van_boven + 68 + 125)
                    Radio10.Location = New Point(616, van_boven + 68 + 150)
                    Label_SaveAs.Size = New Point(210, 140)
                    Radio8.Visible = True
                    Radio8.BringToFront()
                    Radio9.Visible = True
                    Radio9.BringToFront()
                    Radio10.Visible = True
                    Radio10.BringToFront()

                Case 110 'source als 720; image yes
                    Radio7.Location = New Point(616, van_boven + 68 + 100)
                    Radio9.Location = New Point(616, van_boven + 68 + 125)
                    Radio10.Location = New Point(616, van_boven + 68 + 150)
                    Label_SaveAs.Size = New Point(210, 140)
                    Radio7.Visible = True
                    Radio7.BringToFront()

                    Radio9.Visible = True
                    Radio9.BringToFront()
                    Radio10.Visible = True
                    Radio10.BringToFront()

                Case 20 'source 2880; image NO
                    Radio7.Location = New Point(616, van_boven + 68 + 100)
                    Radio13.Location = New Point(616, van_boven + 68 + 125)
                    Radio10.Location = New Point(616, van_boven + 68 + 150)
                    Label_SaveAs.Size = New Point(210, 140)

                    Radio7.Visible = True
                    Radio7.BringToFront()

                    Radio13.Visible = True
                    Radio13.BringToFront()

                    Radio10.Visible = True
                    Radio10.BringToFront()

                Case 120 'source 2880; image yes
                    Radio9.Location = New Point(616, van_boven + 68 + 100)
                    Radio10.Location = New Point(616, van_boven + 68 + 125)
                    Label_SaveAs.Size = New Point(210, 115)
                    Radio9.Visible = True
                    Radio9.BringToFront()
                    Radio10.Visible = True
                    Radio10.BringToFront()
            End Select
            Label_SaveAs.Text = "Opened file is" + vbCrLf & image & " " & disc_size2.ToString() & " sectors" & vbCrLf & vbCrLf & "Save disk as:"


        End If
        ' These run on every path, so Radio10 is shown in all cases, including a z value that no
        ' Case matches.
        Label_SaveAs.Visible = True
        Radio10.Visible = True
        Radio10.BringToFront()

    End Sub
    ''' <summary>
    ''' Selects the view label and sets its texts for a sector view (TI disk) or a block view
    ''' (P-code disk). It then clamps the number in TextBox23 to the disk's range and shows that
    ''' block or sector through plaatsContent.
    ''' </summary>
    Private Sub viewbl()
        ListBox1.ClearSelected()
        ' Restores the previously selected label to idle before marking VB as the new selection in
        ' welke.
        lbl(welke).BackColor = Color.RoyalBlue
        lbl(VB).BackColor = Color.MediumBlue
        welke = VB
        If Not tiD Then
            lbl(VB).Text = "View block"
            CheckBox2.Text = "Show content"
            Label20.Text = "View the P-code disk, block by block"
            CheckBox2.Location = New Point(130, 684)
        Else
            lbl(VB).Text = "View sector"
            CheckBox2.Text = "Show sector"
            Label20.Text = "View disk, sector by sector"
            CheckBox2.Location = New Point(130, 684)
        End If
        ' The upper limit comes from the disk type: disc_size sectors for TI, disc_sizeP blocks
        ' otherwise.
        Dim b As Integer
        If tiD Then
            b = disc_size
        Else
            b = disc_sizeP
        End If
        ' toon van de disk, sector bij sector of block bij block
        ' An entry that is no number reverts to the last accepted one, as in TextBox23_KeyUp.
        If Not IsNumeric(TextBox23.Text) Then TextBox23.Text = oldTB23
        ' Clamps into 0..b-1. With b = 360, an entry of 400 becomes 359 and -3 becomes 0.
        If CDbl(TextBox23.Text) > b - 1 Then TextBox23.Text = b - 1
        If CDbl(TextBox23.Text) < 0 Then TextBox23.Text = 0
        ' Label21 (step back) is shown only above the first entry, and Label22 (step forward) only
        ' below the last. At 359 with b = 360, Label22 is hidden.
        If CDbl(TextBox23.Text) > 0 Then
            Label21.Visible = True
        Else
            Label21.Visible = False
        End If
        If CDbl(TextBox23.Text) < (b - 1) Then
            Label22.Visible = True
        Else
            Label22.Visible = False
        End If
        ' CheckBox2 is made visible only for TI disks, but it is checked in both cases.
        If tiD Then CheckBox2.Visible = True
        CheckBox2.Checked = True
        blockdispl = True
        plaatsContent(TextBox23.Text, TextBox23.Text) ' gaat van txtbuf naar listbox1
    End Sub
    ''' <summary>
    ''' Refreshes the directory and fills the list with the long or short listing. The header text
    ''' is matched to the columns of the chosen listing.
    ''' </summary>
    Private Sub showFDR()

        showF()

        If CheckBox1.Checked Then
            Label54.Text = " Nr  Name             Kind  Size      Date   Start End"
            addlist(longdir, longregels)
        ElseIf Not CheckBox1.Checked Then
            Label54.Text = " Nr  Name             Size      Date"
            addlist(shortdir, shortregels)


        End If
    End Sub
    ''' <summary>
    ''' Writes the directory as a text file, using the TI or the P-code routine according to tiD.
    ''' </summary>
    Private Sub saveFDR()
        If tiD Then
            makeTI_FDRtxt() ' aanroepen save DIR as txt-file
        Else
            makeFDRtxt() ' aanroepen save DIR as txt-file
        End If
    End Sub
    ''' <summary>
    ''' Toggles explore mode. It hides the option checkboxes and the side panels and widens ListBox1
    ''' to full size. Entering explore mode calls expFDR2; leaving it restores the label text and
    ''' the normal directory view.
    ''' </summary>
    Private Sub expFDR()
        CheckBox2.Visible = False
        CheckBox3.Visible = False
        CheckBox1.Visible = False
        CheckBox1.Checked = False
        CheckBox2.Checked = False
        CheckBox3.Checked = False
        ListBox1.Size = New Point(608, 570)
        ListBox2.Visible = False
        PictureBox6.Visible = False
        If Not Explore Then
            Explore = True
            expFDR2()
        Else
            Explore = False
            lbl(EF).Text = "Explore FDR"
            showFDR()
            move1 = False
        End If
    End Sub
    ''' <summary>
    ''' Edits the selected text file in Notepad. The file content is written to tmp.txt, Notepad
    ''' runs until it closes, and the result is read back and reconverted. The old directory entry
    ''' is replaced only if Check_size accepts the new size.
    ''' </summary>
    Private Sub editTxt()
        CheckBox2.Checked = False
        If tiD Then
            CheckBox2.Visible = False
            CheckBox3.Visible = False
            CheckBox1.Visible = False
            ListBox1.Size = New Point(608, 570)
            ListBox2.Visible = False
            PictureBox6.Visible = False

        End If

        ' saveTx must run first, because it fills txtbuf and txtbuf_lng, which are written out
        ' below.
        saveTx()

        Dim file_out1 As String
        file_out1 = directory & "\" & "tmp.txt"
        Dim tfile As FileStream
        tfile = New System.IO.FileStream(file_out1, System.IO.FileMode.Create)
        Dim tw As New IO.BinaryWriter(tfile)
        tw.Write(txtbuf, 0, txtbuf_lng)
        tw.Close()

        Dim cmd As ProcessStartInfo
        ' WaitForExit blocks the form until Notepad closes, so the file is read back only after
        ' the user has finished editing.
        cmd = New ProcessStartInfo("c:\windows\notepad.exe", file_out1)
        cmd.UseShellExecute = False
        cmd.CreateNoWindow = True
        Dim p As Process
        p = New Process()
        p.StartInfo = cmd
        p.Start()
        p.WaitForExit()

        ' The edited file is read whole into wnBuf. Unlike openwnf, this path has no 10000-byte
        ' cap on the read.
        Using reader As New BinaryReader(File.OpenRead(file_out1))
            length_file = reader.BaseStream.Length
            wnBuf = reader.ReadBytes(length_file)
            wnEnd = length_file
            reader.Close()
        End Using

        ' The disk is marked changed even when Check_size rejects the result and the directory is
        ' left untouched.
        dsk_change = True
        ' aanroepen maak_pTekst 
        maak_PTekst() ' from wnbuf to txtbuf
        maakblocks()

        ' Deletion comes before insertion, so the edited file takes the place freed by its old
        ' entry. A rejected size skips both steps.
        If Check_size(aantalblocks, 1) Then

            deleteFile(editfile)
            ' opslaan
            dir_voegin()
            'opnieuw schrijven
            showFDR()
        End If
    End Sub
    ''' <summary>
    ''' Removes directory entry f. It decrements the count word at offset 1040 and shifts every
    ''' later 26-byte entry down by 26 bytes, then refreshes the view and calls Crunch.
    ''' </summary>
    Private Sub deleteFile(ByVal f As Integer)
        Dim r, a, stop_sector, start_sector As Integer

        r = getWord(1040)
        putWord(1040, r - 1)

        ' Worked case: with r = 5 and f = 2, the bytes from 1102 to 1180 each move to 26 lower, so
        ' entry 3 overwrites entry 2.
        stop_sector = (r + 1) * 26 + 1024
        ' schuif om de sectoren op
        a = (f + 1)
        start_sector = (a * 26 + 1024)
        For a = start_sector To stop_sector
            buff(a - 26) = buff(a)
        Next
        showF()
        Crunch()


    End Sub
    ''' <summary>
    ''' Saves the current file as a text file: saveTx fills txtbuf, and Storetxt writes its first
    ''' txtbuf_lng bytes through a save dialog.
    ''' </summary>
    Private Sub saveTxt()


        saveTx() ' save as txtfile
        Storetxt(txtbuf_lng) ' from txtbuf to txt file

    End Sub

    ''' <summary>
    ''' Imports a text file as a new disk file. It is read into wnBuf, named with getNewName,
    ''' converted into txtbuf and blocks, and added to the directory if Check_size passes (with 0
    ''' here, where the edit paths pass 1).
    ''' </summary>
    Private Sub getTxt()
        openwnf()
        If loadstatus Then
            getNewName()

            ' massage from wnbuf to txtbuf
            maak_PTekst() ' from wnbuf to txtbuf
            maakblocks()

            If Check_size(aantalblocks, 0) Then
                dir_voegin()
                dsk_change = True
                showFDR()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Imports a data file the same way as getTxt, but uses maak_pdata and dir_voegin_dat. No name
    ''' is asked for and maakblocks is not called.
    ''' </summary>
    Private Sub getData()
        opendataf()
        If loadstatus Then
            ' massage from wnbuf to txtbuf
            maak_pdata() 'from wnbuf to txtbuf
            If Check_size(aantalblocks, 0) Then
                dir_voegin_dat()
                dsk_change = True
                showFDR()

            End If
        End If
    End Sub
    ''' <summary>
    ''' Edits a data file in Notepad along the same path as editTxt. savedat fills txtbuf, and
    ''' maak_pdata converts the edited result before the old entry is replaced.
    ''' </summary>
    Private Sub editData()
        CheckBox2.Checked = False
        ' These are shown here, but on a TI disk the block below hides them again.
        CheckBox1.Visible = True
        CheckBox2.Visible = True

        If tiD Then
            CheckBox2.Visible = False
            CheckBox3.Visible = False
            CheckBox1.Visible = False
            ListBox1.Size = New Point(608, 570)
            ListBox2.Visible = False
            PictureBox6.Visible = False

        End If

        Dim file_out1 As String

        savedat() ' aanroepen save TXT-file
        file_out1 = directory & "\" & "tmp.txt"
        Dim tfile As FileStream
        tfile = New System.IO.FileStream(file_out1, System.IO.FileMode.Create)
        Dim tw As New IO.BinaryWriter(tfile)
        tw.Write(txtbuf, 0, txtbuf_lng)
        tw.Close()

        Dim cmd As ProcessStartInfo
        cmd = New ProcessStartInfo("c:\windows\notepad.exe", file_out1)
        cmd.UseShellExecute = False
        cmd.CreateNoWindow = True
        Dim p As Process
        p = New Process()
        p.StartInfo = cmd
        p.Start()
        p.WaitForExit()

        Using reader As New BinaryReader(File.OpenRead(file_out1))
            length_file = reader.BaseStream.Length
            wnBuf = reader.ReadBytes(length_file)
            wnEnd = length_file
            reader.Close()
        End Using

        dsk_change = True

        maak_pdata() ' from wnBuf to txtbuf

        If Check_size(aantalblocks, 1) Then
            deleteFile(editfile)
            dir_voegin_dat()
            'opnieuw schrijven
            showFDR()
        End If


    End Sub
    ''' <summary>
    ''' Starts a new P-code disk. A pending change flagged in dsk_change1 is carried into
    ''' dsk_change, so Dsk_is_changed handles unsaved work first; otherwise makePC runs at once.
    ''' NwPc is set first so that later code can tell which new-disk request is pending.
    ''' </summary>
    Private Sub NewPDisc()

        emptyflag = False
        If dsk_change1 Then dsk_change = True
        NwPc = True
        If dsk_change Then
            Dsk_is_changed()
        Else
            makePC()
        End If
    End Sub
    ''' <summary>
    ''' Shows the TI directory in explore mode. The disk name is taken from the first 10 bytes of
    ''' buff, one character per byte.
    ''' </summary>
    Private Sub showTI()
        If NoTI_dsk Then Exit Sub
        CheckBox2.Visible = False
        CheckBox3.Visible = False
        CheckBox1.Visible = False
        CheckBox2.Checked = False
        CheckBox1.Checked = False

        ListBox1.Size = New Point(608, 570)
        ListBox2.Visible = False
        PictureBox6.Visible = False
        Explore = True
        move1 = False
        lbl(EF).Text = "Show FDR"
        Dim h As String = ""
        Dim g As Integer = 0
        Do
            h = h & Chr(buff(g))
            g = g + 1
        Loop Until g = 10
        txtDiskName.Text = h
        ShowTIfdr()
    End Sub
    ''' <summary>
    ''' Starts a new TI disk. It follows the same rule as NewPDisc for pending changes, but calls
    ''' makeTI and sets NwTi.
    ''' </summary>
    Private Sub NewTIDisc()
        NwTi = True


        emptyflag = False
        If dsk_change1 Then dsk_change = True
        If dsk_change Then
            Dsk_is_changed()
        Else
            makeTI()
        End If

    End Sub
    ''' <summary>
    ''' Lays out the menu labels in one column, 34 pixels apart. Extra gaps are added at DA (19), VB
    ''' (13) and GP, DM and ST (11 each). All labels start disabled in RoyalBlue with their LabNames
    ''' text.
    ''' </summary>
    Private Sub maaklabels()
        Dim aantal As Integer = 0

        For s = 0 To NT + 2
            ' The gap is added before this label's position is computed, so the label at DA is
            ' itself pushed down 19 pixels, along with every label after it.
            Select Case s
                Case DA
                    aantal = aantal + 19
                Case VB
                    aantal = aantal + 13
                Case GP, DM, ST
                    aantal = aantal + 11
            End Select


            lbl(s).Cursor = Cursors.Default
            lbl(s).Enabled = False
            lbl(s).BackColor = Color.RoyalBlue
            lbl(s).ForeColor = Color.White
            lbl(s).Text = LabNames(s)
            lbl(s).Size = New Point(190, 30)

            ' For example, with van_boven = 0 and s = 2, and no gap reached yet, y = 2*34 + 0 + 34
            ' = 102.
            lbl(s).Location = New Point(633, van_boven + s * 34 + aantal + 34)
        Next

        ' Labels 15 and 16 are then moved into a half-width pair side by side at the top,
        ' overriding the column position set in the loop.
        lbl(15).Size = New Point(93, 30)
        lbl(15).Location = New Point(633, van_boven)
        lbl(16).Size = New Point(93, 30)
        lbl(16).Location = New Point(730, van_boven)
        Label21.Location = New Point(633 + 55, van_boven + 136 + 4 + 34 + 2 + 19)
        Label22.Location = New Point(633 + 124, van_boven + 136 + 4 + 34 + 2 + 19)
        TextBox23.Location = New Point(633 + 72, van_boven + 136 + 0 + 34 + 2 + 19 + 2)
        Label21.Visible = False
        Label22.Visible = False
        TextBox23.Visible = False
        ' The view label is made two lines high and placed with only the 19-pixel gap, so its text
        ' sits at the bottom of the taller box.
        lbl(VB).Size = New Point(190, 43) ' is nu 2 lijnen
        lbl(VB).Location = New Point(633, van_boven + VB * 34 + 0 + 34 + 19)
        lbl(MP).Size = New Point(190, 49)
        lbl(VB).TextAlign = ContentAlignment.BottomCenter


        Label_SaveAs.Location = New Point(613, van_boven + 68 + 34)
        Radio7.Location = New Point(616, van_boven + 68 + 65 + 34)
        Radio8.Location = New Point(616, van_boven + 68 + 90 + 34)
        Radio9.Location = New Point(616, van_boven + 68 + 115 + 34)
        Radio9.Location = New Point(616, van_boven + 68 + 140 + 34)
        Label_SaveAs.Size = New Point(203, 140)

    End Sub
    ''' <summary>
    ''' Marks a pressed label. The previously selected label returns to idle RoyalBlue and the
    ''' clicked one turns Maroon. sender is late bound, so backcolor is resolved at run time.
    ''' </summary>
    Private Sub Label_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
                                            Handles Label1.MouseDown, Label16.MouseDown, Label15.MouseDown, Label14.MouseDown, Label13.MouseDown, Label12.MouseDown, Label11.MouseDown, Label10.MouseDown, Label9.MouseDown, Label8.MouseDown, Label7.MouseDown, Label6.MouseDown, Label4.MouseDown, Label5.MouseDown, Label3.MouseDown, Label2.MouseDown, Label0.MouseDown

        lbl(welke).BackColor = Color.RoyalBlue
        sender.backcolor = Color.Maroon
    End Sub


    Private Sub Label_MouseLeave(ByVal sender As System.Object, ByVal e As EventArgs) _
                        Handles Label1.MouseLeave, Label2.MouseLeave, Label3.MouseLeave, Label4.MouseLeave, Label5.MouseLeave, Label6.MouseLeave, Label7.MouseLeave, Label8.MouseLeave, Label9.MouseLeave, Label10.MouseLeave, Label11.MouseLeave, Label12.MouseLeave, Label13.MouseLeave, Label14.MouseLeave, Label15.MouseLeave, Label16.MouseLeave, Label0.MouseLeave
        ' Both the hover colour and the selected colour MediumBlue fall back to RoyalBlue here.
        ' The help text then returns to the one for welke: help_sector for VB, help(welke) for EF
        ' to SF and NP to NT, and empty otherwise.
        If CType(sender.backcolor, Color) = Color.Blue Or CType(sender.backcolor, Color) = Color.MediumBlue Then sender.backcolor = Color.RoyalBlue ' restore the color back to what it was originally...
        Label20.Text = ""
        Select Case welke
            Case VB
                Label20.Text = help_sector
            Case EF To SF
                Label20.Text = help(welke)
            Case NP To NT
                Label20.Text = help(welke)
        End Select



    End Sub


    ''' <summary>
    ''' Hover effect: only an idle RoyalBlue label turns Blue and shows its help text. Pressed,
    ''' selected and disabled colours are left alone.
    ''' </summary>
    Private Sub Label_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
    Handles Label1.MouseMove, Label2.MouseMove, Label3.MouseMove, Label4.MouseMove, Label5.MouseMove, Label6.MouseMove, Label7.MouseMove, Label8.MouseMove, Label9.MouseMove, Label10.MouseMove, Label11.MouseMove, Label12.MouseMove, Label13.MouseMove, Label14.MouseMove, Label15.MouseMove, Label16.MouseMove, Label0.MouseMove
        If CType(sender.backcolor, Color) = Color.RoyalBlue Then
            sender.backcolor = Color.Blue
            Dim itemnr As Integer
            Try
                ' The index comes from the characters after "Label". For Label12 this gives 12,
                ' and for Label5 Mid returns just "5". The Catch retries with one character when
                ' the two-character slice is not a number.
                itemnr = Convert.ToInt32(Mid(sender.name, 6, 2))
            Catch
                itemnr = Convert.ToInt32(Mid(sender.name, 6, 1))
            End Try
            Label20.Text = help(itemnr)

        End If
    End Sub
    ''' <summary>
    ''' Applies the enabled or disabled look to every label from 0 to NT + 2: enabled labels are
    ''' white on RoyalBlue with a hand cursor, disabled ones are greyed out with the default cursor.
    ''' </summary>
    Private Sub Gebruiken()
        For s = 0 To NT + 2
            If lbl(s).Enabled Then
                lbl(s).BackColor = Color.RoyalBlue
                lbl(s).ForeColor = Color.White
                lbl(s).Cursor = Cursors.Hand
            Else
                lbl(s).BackColor = Color.LightSkyBlue
                lbl(s).ForeColor = Color.LightSeaGreen
                lbl(s).Cursor = Cursors.Default
            End If
        Next
    End Sub
    ''' <summary>
    ''' Masks the HRESULT to its low 16 bits, which hold the Win32 error code. Codes 32 and 33 are
    ''' the Windows sharing-violation and lock-violation errors.
    ''' </summary>
    Private Shared Function IsFileLocked(exception As Exception) As Boolean
        Dim errorCode As Integer = Marshal.GetHRForException(exception) And ((1 << 16) - 1)
        Return errorCode = 32 OrElse errorCode = 33
    End Function
    ''' <summary>
    ''' Asks for a disk image and reads it into inbuff, which holds 602113 bytes. A cancelled dialog
    ''' instead reloads the last opened disk through leesopnieuw.
    ''' </summary>
    Private Sub openf()
        inbuff = New Byte(602112) {}
        NoDsk = False

        loadstatus = False


        OpenFileDialog1.Title = "Please Select a File to open"
        OpenFileDialog1.Filter = "Show DSK-files (*.DSK; *.SVOL; *.FPY)|*.dsk;*.svol;*.fpy|Show all files (*.*)|*.*"
        OpenFileDialog1.FileName = ""
        OpenFileDialog1.ShowDialog()
        ' komt terug met of zonder disk_name
        disk_name = OpenFileDialog1.FileName.ToString()
        ' loadstatus is True only if OpenFileDialog1_FileOk ran during ShowDialog, so it tells an
        ' accepted choice from a cancelled one.
        If loadstatus Then
            Try
                Using reader As New FileStream(disk_name, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                    length_dsk = reader.Length
                    filestatus = True
                    ' An empty file clears loadstatus and filestatus, but it still reaches the
                    ' read below with a length of 0.
                    If length_dsk = 0 Then
                        loadstatus = False
                        filestatus = False
                        MessageBox.Show("File is empty")
                    End If
                    ' Files over 602112 bytes are refused without reading, and geopendfile keeps
                    ' the previous path.
                    If length_dsk > 602112 Then
                        filestatus = False
                        MessageBox.Show("File too big")
                    Else
                        reader.Read(inbuff, 0, length_dsk)

                        myfileinfo = New System.IO.FileInfo(disk_name)
                        geopendfile = disk_name
                    End If
                    reader.Close()

                End Using
            Catch ex As Exception
                ' Only a locked file produces a message; any other exception leaves the previous
                ' state and shows nothing.
                If TypeOf ex Is System.IO.IOException Then
                    If IsFileLocked(ex) Then
                        System.Windows.Forms.MessageBox.Show("File is in use by an other program. Wait until this program is ready with it.")

                    End If
                End If
            End Try
            ListBox1.Items.Clear()
        Else
            ' word opgevangen in leesopnieuw
            disk_name = geopendfile
            filestatus = True
            loadstatus = True
            leesopnieuw()
        End If

        Label66.Visible = False
        TextBox2.Visible = False
        CheckBox1.Visible = False
        CheckBox2.Visible = False
        CheckBox3.Visible = False
    End Sub
    ''' <summary>
    ''' Asks for a text file and loads it into wnBuf, up to 10000 bytes. The bare file name is kept
    ''' upper-cased in filename, and filenameExt keeps the name with its extension.
    ''' </summary>
    Private Sub openwnf()
        loadstatus = False
        wnBuf = New Byte(10000) {}
        OpenFileDialog1.Title = "Please Select a File"
        OpenFileDialog1.Filter = "Show TXT-files (*.TXT)|*.txt|Show all files (*.*)|*.*"
        OpenFileDialog1.FileName = ""
        OpenFileDialog1.ShowDialog()
        ' komt terug met of zonder fil_naam
        If loadstatus Then
            disk_name = OpenFileDialog1.FileName.ToString()
            filenameExt = System.IO.Path.GetFileName(disk_name)
            filename = System.IO.Path.GetFileNameWithoutExtension(disk_name)
            Dim len1 As Integer = Len(filename)
            For i = 1 To len1
                ' Characters above code 95 are shifted down by 32, so "a" (97) becomes "A" (65).
                ' An underscore (95) is kept.
                If Asc(Mid(filename, i, 1)) > 95 Then Mid(filename, i, 1) = Chr(Asc(Mid(filename, i, 1)) - 32)
            Next
            Using reader As New BinaryReader(File.OpenRead(disk_name))
                length_file = reader.BaseStream.Length
                ' When the file is too big, loadstatus is cleared, so the callers skip conversion
                ' and wnBuf stays as the empty buffer created above.
                If length_file > 10000 Then
                    loadstatus = False
                    MessageBox.Show("file too big")
                Else
                    wnBuf = reader.ReadBytes(length_file)
                    wnEnd = length_file
                End If
                reader.Close()

            End Using

        Else
        End If

    End Sub

    ''' <summary>
    ''' Loads a data file into wnBuf in the same way as openwnf, with the same 10000-byte cap and
    ''' upper-cased name.
    ''' </summary>
    Private Sub opendataf()
        loadstatus = False
        wnBuf = New Byte(10000) {}
        OpenFileDialog1.Title = "Please Select a File"
        OpenFileDialog1.Filter = "Show TXT-files (*.DAT)|*.dat|Show all files (*.*)|*.*"
        OpenFileDialog1.FileName = ""
        OpenFileDialog1.ShowDialog()
        ' komt terug met of zonder fil_naam
        If loadstatus Then
            disk_name = OpenFileDialog1.FileName.ToString()
            filenameExt = System.IO.Path.GetFileName(disk_name)
            filename = System.IO.Path.GetFileNameWithoutExtension(disk_name)

            Dim len1 As Integer = Len(filename)
            For i = 1 To len1
                If Asc(Mid(filename, i, 1)) > 95 Then Mid(filename, i, 1) = Chr(Asc(Mid(filename, i, 1)) - 32)
            Next
            Using reader As New BinaryReader(File.OpenRead(disk_name))
                length_file = reader.BaseStream.Length
                If length_file > 10000 Then
                    loadstatus = False
                    MessageBox.Show("file too big")
                Else
                    wnBuf = reader.ReadBytes(length_file)
                    wnEnd = length_file
                End If
                reader.Close()

            End Using

        Else
        End If
    End Sub
    ''' <summary>
    ''' Loads any file straight into txtbuf, up to 180000 bytes, and sets txtEnd to its length. It
    ''' uses the same dialog and name handling as openwnf.
    ''' </summary>
    Private Sub openpcode()
        loadstatus = False
        txtbuf = New Byte(180000) {}
        OpenFileDialog1.Title = "Please Select a File"
        OpenFileDialog1.Filter = "Show all files (*.*)|*.*"
        OpenFileDialog1.FileName = ""
        OpenFileDialog1.ShowDialog()
        ' komt terug met of zonder fil_naam
        If loadstatus Then
            disk_name = OpenFileDialog1.FileName.ToString()
            filenameExt = System.IO.Path.GetFileName(disk_name)
            filename = System.IO.Path.GetFileNameWithoutExtension(disk_name)
            Dim len1 As Integer = Len(filename)
            For i = 1 To len1
                If Asc(Mid(filename, i, 1)) > 95 Then Mid(filename, i, 1) = Chr(Asc(Mid(filename, i, 1)) - 32)
            Next
            Using reader As New BinaryReader(File.OpenRead(disk_name))
                length_file = reader.BaseStream.Length
                If length_file > 180000 Then
                    loadstatus = False
                    MessageBox.Show("file too big")
                Else

                    txtbuf = reader.ReadBytes(length_file)
                    txtEnd = length_file
                End If
                reader.Close()

            End Using
        Else
        End If
    End Sub
    ''' <summary>
    ''' Saves the disk image under a chosen name. The dialog is seeded with the last output path and
    ''' dsknameExt, and resave does the writing. On success the saved disk becomes the current one.
    ''' </summary>
    Private Sub Savef()
        SaveFileDialog1.OverwritePrompt = True
        SaveFileDialog1.InitialDirectory = file_out
        SaveFileDialog1.Title = "Save disk as:"
        SaveFileDialog1.FileName = dsknameExt
        SaveFileDialog1.Filter = "Show DSK files (*.DSK|*.dsk|Show all files (*.*)|*.*"
        savestatus = False

        SaveFileDialog1.ShowDialog()
        If savestatus Then
            file_out = SaveFileDialog1.FileName.ToString()

            ' resave sets Space through vul_inBuff, so Space must not be read before this call.
            resave() ' InBuff as DSK written

            ' open nieuwe disk met dezelfde naam
            If Space Then disk_name = SaveFileDialog1.FileName.ToString()
        End If

        ' Space is checked after resave, which calls vul_inBuff. When Space is set, the saved disk
        ' is read back and its directory is shown for the matching disk type.
        If Space Then
            leesopnieuw()
            If PDisk Then
                showFDR()
            Else
                ShowTIfdr()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Builds the image in inbuff through vul_inBuff. It then writes length_dsk bytes, either by
    ''' truncating an existing file or by creating a new one.
    ''' </summary>
    Private Sub resave()
        vul_inBuff() ' en maak disk

        If Space Then
            txt_filenaam.Text = file_out
            Dim Write As FileStream
            If System.IO.File.Exists(file_out) Then
                Try
                    ' An existing file is opened with write sharing and cut to the new image. If
                    ' another program blocks it, only the message is shown and geopendfile stays
                    ' unchanged.
                    Write = New FileStream(file_out, FileMode.Truncate, FileAccess.Write, FileShare.ReadWrite)
                    Dim Writer As New BinaryWriter(Write)
                    Writer.Write(inbuff, 0, length_dsk)
                    Writer.Close()
                    myfileinfo = New System.IO.FileInfo(file_out)

                    geopendfile = file_out
                    file_is_opened = True

                Catch ex As Exception
                    MsgBox("Disk not saved. Wait until the program, where the disk is opened, is ready and try again.")
                    Space = False

                End Try
            Else

                ' A new file is written without a Try, so errors here are not caught by this
                ' method, and geopendfile is not updated on this path.
                Write = New FileStream(file_out, FileMode.Create)
                Dim Writer As New BinaryWriter(Write)

                Writer.Write(inbuff, 0, length_dsk)
                Writer.Close()

                myfileinfo = New System.IO.FileInfo(file_out)

            End If

        End If
        ' "SAVED" is shown only when Space is still True. Timer1 is started for 2000 ms in every
        ' case.
        Label29.Visible = Space
        Label29.Text = "SAVED"
        Timer1.Interval = 2000
        Timer1.Start()
    End Sub
    ''' <summary>
    ''' Runs inside ShowDialog only when the user accepts a file, and is the only place loadstatus
    ''' is set to True for the open routines.
    ''' </summary>
    Private Sub OpenFileDialog1_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        loadstatus = True
    End Sub

    ''' <summary>
    ''' Same role as the open handler: savestatus turns True only when the save dialog is accepted.
    ''' </summary>
    Private Sub SaveFileDialog1_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles SaveFileDialog1.FileOk
        savestatus = True
    End Sub
    ''' <summary>
    ''' Writes the first z bytes of txtbuf to a file chosen in the save dialog, which is seeded with
    ''' filename. Any write error is shown in full in a message box and nothing else changes.
    ''' </summary>
    Private Sub Storetxt(ByVal z As Integer)
        SaveFileDialog1.OverwritePrompt = True
        SaveFileDialog1.InitialDirectory = file_out
        SaveFileDialog1.Title = "Save text as:"
        SaveFileDialog1.FileName = filename
        SaveFileDialog1.Filter = "Show text files (*.TXT|*.txt|Show all files (*.*)|*.*"
        savestatus = False
        SaveFileDialog1.ShowDialog()
        If savestatus Then
            ' file_out is updated before the write, so a failed write still changes the folder
            ' offered by the next dialog.
            file_out = SaveFileDialog1.FileName.ToString()
            Try


                Dim tfile As FileStream
                tfile = New System.IO.FileStream(file_out, System.IO.FileMode.Create)
                Dim tw As New IO.BinaryWriter(tfile)
                tw.Write(txtbuf, 0, z)
                tw.Close()
            Catch ex As Exception

                MsgBox(ex.ToString)

            End Try
        End If
    End Sub
End Class
