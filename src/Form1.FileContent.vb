' Shows and converts the contents of a disk image held in the byte array buff. The checkboxes, the
' arrow labels and TextBox23 pick either a file's block range or a single block or sector.
' plaatsContent lays out the two list boxes and Showcontent fills ListBox2 with a hex and
' character dump, while plaatsText and showtext show a text file's lines instead. To add a file,
' maak_PTekst or maak_pdata turn wnBuf into tBuf and maakblocks packs text into 1024-byte pages in
' txbuf; dir_voegin or dir_voegin_dat then write the blocks into buff and a 26-byte directory
' entry through changedir. saveTx and savedat go the other way, decoding a file's blocks into
' txtbuf and setting txtbuf_lng, while the shared flags tiD, blockdispl and Explore choose between
' sector view and block view and between captions.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form



    ''' <summary>
    ''' Checking shows the selected file's blocks as a hex dump; unchecking collapses ListBox1 back
    ''' to full height and hides ListBox2. Outside sector mode (tiD false) it also leaves
    ''' block-by-block mode, which is why the arrow and TextBox23 handlers set blockdispl only after
    ''' setting CheckBox2.Checked.
    ''' </summary>
    Private Sub CheckBox2_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox2.CheckedChanged

        'This procedure begins/stops the showing of the char and hex-representation of a given block
        'on the right hand side in ListBox 2

        If Not tiD Then blockdispl = False

        Dim blnr As Integer
        ' Rows of ListBox1 map to index SelectedIndex + 1 of longblocks, shortblocks and longkind,
        ' so the first row uses index 1.
        blnr = ListBox1.SelectedIndex + 1
        ' Characters 5 to 20 of the selected row become the caption Showcontent uses when not in
        ' block mode.
        selecteditem = Mid(ListBox1.SelectedItem, 5, 16)
        ListBox2.Items.Clear()

        If CheckBox2.Checked Then

            ' we gone doen it
            If CheckBox1.Checked Then        'if you check the Long dirview, you can show the contents also
                ' Column 0 holds the first block and column 1 the last block of the file, as
                ' Showcontent walks from the one to the other.
                plaatsContent(longblocks(blnr, 0), longblocks(blnr, 1))
            Else
                plaatsContent(shortblocks(blnr, 0), shortblocks(blnr, 1))
            End If

            ' Only TEXT files offer the text view of CheckBox3, and only outside sector mode.
            If longkind(blnr) = "TEXT" Then
                If Not tiD Then CheckBox3.Visible = True
            End If
        Else
            'there is no charview
            CheckBox3.Checked = False
            CheckBox2.Text = "Show content"
            ListBox1.Size = New System.Drawing.Point(608, 570)
            ListBox2.Visible = False
            PictureBox6.Visible = False
            ' In sector mode the file controls are hidden as well, leaving only the sector
            ' browser.
            If tiD Then
                CheckBox2.Visible = False
                CheckBox3.Visible = False
                CheckBox1.Visible = False
                ListBox1.Size = New System.Drawing.Point(608, 570)
                ListBox2.Visible = False
                PictureBox6.Visible = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Splits the form between ListBox1 and ListBox2 and then dumps blocks b to e; with CheckBox2
    ''' unchecked it restores the single full-height list instead. CheckBox2 must be set before the
    ''' call, because its state picks the branch.
    ''' </summary>
    Private Sub plaatsContent(b As Integer, e As Integer)

        'This procedure rearranges the content of de listbox1 and 2  for the charviewing of au block

        Dim lb2 As Integer

        If tiD Then
            ' In sector mode ListBox1 keeps 220 more pixels, taken from ListBox2: 320 and 260 high
            ' instead of 100 and 480.
            lb2 = 220

        Else
            lb2 = 0
        End If

        If CheckBox2.Checked Then
            ListBox1.Size = New System.Drawing.Point(608, 100 + lb2)
            ListBox2.Visible = True
            PictureBox6.Visible = True

            ' Top 204 + lb2 plus height 480 - lb2 always ends at y 684, the row where the three
            ' checkboxes sit, whatever lb2 is.
            ListBox2.Size = New System.Drawing.Point(608, 474 - lb2 + 6)
            ListBox2.Location = New System.Drawing.Point(10, 204 + lb2)
            CheckBox1.Location = New System.Drawing.Point(10, 684)
            CheckBox2.Location = New System.Drawing.Point(130, 684)
            CheckBox3.Location = New System.Drawing.Point(454, 684)
            ' Scrolls so the selected row sits second from the top of the shrunken ListBox1.
            ListBox1.TopIndex = ListBox1.SelectedIndex - 1
            Showcontent(b, e)
        Else
            ListBox1.Size = New System.Drawing.Point(608, 570)
            ListBox2.Visible = False
            PictureBox6.Visible = False
            CheckBox1.Location = New System.Drawing.Point(10, 684)
            CheckBox2.Location = New System.Drawing.Point(130, 684)
            CheckBox3.Location = New System.Drawing.Point(454, 684)
            CheckBox2.Text = "Show content"
        End If

    End Sub


    ''' <summary>
    ''' Writes a hex and character dump of units beginBl to eindBl into ListBox2, one header line
    ''' per unit and one line per 16 bytes. A unit is a 256-byte sector in sector mode and a
    ''' 512-byte block otherwise, and its bytes are read from buff at unit number times unit size.
    ''' </summary>
    Private Sub Showcontent(beginBl As Integer, eindBl As Integer)
        Dim tekst As String = ""
        Dim tk2 As String = ""
        Dim tk4 As String = ""
        htxt = ""
        Dim a As Integer
        Dim beginpos As Integer

        Dim pb As Integer
        Dim lgth As Integer

        a = beginBl
        ListBox2.Items.Clear()
        tk4 = ""
        ' Caption precedence: block mode uses TextBox23, otherwise the file name row; Explore and
        ' then sector mode override both, and an empty result falls back to the disk block number.
        If blockdispl Then tk4 = "Blocknr " + TextBox23.Text Else tk4 = selecteditem

        If Explore Then tk4 = " Blocknr 0"
        If tiD Then
            pb = 256 - 16
            lgth = 256
            tk4 = "sector " & TextBox23.Text
            Label20.Text = "View the disk, sector by sector"
            CheckBox2.Location = New System.Drawing.Point(130, 684)
        Else
            pb = 512 - 16
            lgth = 512
            Label20.Text = "View the P-code disk, block by block"
            CheckBox2.Location = New System.Drawing.Point(130, 684)
        End If

        If tk4 = "" Then tk4 = "Diskblocknr: " + TextBox23.Text
        CheckBox2.Text = "Showing content of: " + tk4

        ' A begin of 999999 or more leaves ListBox2 empty after the caption is set.
        If beginBl >= 999999 Then Return

        Dim i As Integer


        For i = beginBl To eindBl

            If blockdispl Then
                If tiD Then
                    ListBox2.Items.Add("Disksector: " & i)
                Else
                    ' A block spans two 256-byte sectors: block 5 is sectors 10 and 11.
                    ListBox2.Items.Add("Diskblocknr: " & i & " ( = Disksector " & i * 2 & " en " & i * 2 + 1 & " )")
                End If

            Else
                ' In file view each block also gets its number relative to the file's first block,
                ' starting at 0.
                ListBox2.Items.Add("Diskblocknr: " + i.ToString + "  Filebloknr: " + (i - beginBl).ToString)
            End If

            ' Byte offset of the unit in buff; a counts up with i, so it equals beginBl plus the
            ' units already dumped.
            beginpos = a * lgth

            For b = 0 To pb Step 16

                tk4 = ""
                ' The offset is padded and cut to six hex digits: block 3, row 16 is 3*512+16 =
                ' 1552, shown as 000610.
                tk2 = "000000" & Hex(b + beginpos)
                tekst = Mid(tk2, tk2.Length - 5, 6) & "  "

                For c = 0 To 15

                    ' Bytes below 20 or above 126 are shown as a dot in the character column.
                    If buff(c + b + beginpos) < 20 Or buff(c + b + beginpos) > 126 Then
                        tk4 = tk4 + "."
                    Else
                        tk4 = tk4 + Chr(buff(c + b + beginpos))

                    End If
                    ' Each byte gives two lower-case hex digits, made upper case by UCase below,
                    ' which touches only the hex part of the line.
                    tk2 = "00" & buff(c + b + beginpos).ToString("x")
                    tekst += Mid(tk2, tk2.Length - 1, 2)
                    ' A space after every odd index groups the hex in byte pairs, and after byte 7
                    ' a '_' marks the middle of the row in both columns.
                    If (c And 1) = 1 Then tekst = tekst + " "
                    If c = 7 Then
                        tekst = tekst & "_ "
                        tk4 = tk4 & "_"
                    End If

                Next

                tekst = UCase(tekst)
                ListBox2.Items.Add(tekst & "    " & tk4)
            Next
            a = a + 1
        Next
        ListBox2.Items.Add("")
    End Sub


    ''' <summary>
    ''' Checking switches ListBox2 to the decoded text of the selected file; unchecking rebuilds the
    ''' hex dump of the same block range.
    ''' </summary>
    Private Sub CheckBox3_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox3.CheckedChanged

        'This procedure begins/stops the showing of the text (length < 80 chars) of a given block
        'on the right hand side in ListBox 2

        Dim blnr As Integer
        If CheckBox3.Checked Then
            PictureBox6.Visible = False
            ' Setting CheckBox2 first runs its handler, which may lay out and fill the hex dump;
            ' plaatsText afterwards replaces it, so the text view wins.
            CheckBox2.Checked = True
            blnr = ListBox1.SelectedIndex + 1
            selecteditem = Mid(ListBox1.SelectedItem, 5, 16)
            ListBox2.Items.Clear()
            plaatsText()
        Else
            blnr = ListBox1.SelectedIndex + 1
            selecteditem = Mid(ListBox1.SelectedItem, 5, 16)
            ListBox2.Items.Clear()
            If CheckBox1.Checked Then        'if you check the Long dirview, you can show the contents also
                plaatsContent(longblocks(blnr, 0), longblocks(blnr, 1))
            Else
                plaatsContent(shortblocks(blnr, 0), shortblocks(blnr, 1))
            End If
        End If
    End Sub


    ''' <summary>
    ''' Uses the same split as plaatsContent without sector mode, leaving ListBox2's location as
    ''' last set, and fills ListBox2 through showtext; in both branches TextBox23 is reset to 0.
    ''' </summary>
    Private Sub plaatsText()

        'This procedure rearranges the content of de listbox1 and 2  for the textviewing of au block

        If CheckBox3.Checked And Not tiD Then
            PictureBox6.Visible = False
            ListBox1.Size = New System.Drawing.Point(608, 100)
            ListBox2.Visible = True
            ListBox2.Size = New System.Drawing.Point(608, 480)

            CheckBox1.Location = New System.Drawing.Point(10, 684)
            CheckBox2.Location = New System.Drawing.Point(130, 684)
            CheckBox3.Location = New System.Drawing.Point(454, 684)
            ListBox1.TopIndex = ListBox1.SelectedIndex - 1
            showtext()

        Else
            ListBox1.Size = New System.Drawing.Point(608, 570)
            ListBox2.Visible = False
            PictureBox6.Visible = False
            CheckBox1.Location = New System.Drawing.Point(10, 684)
            CheckBox2.Location = New System.Drawing.Point(130, 684)
            CheckBox3.Location = New System.Drawing.Point(454, 684)
            CheckBox2.Text = "Show content"

        End If
        TextBox23.Text = "0"
    End Sub

    ''' <summary>
    ''' Decodes the text blocks of the file between van and tot into lines of ListBox2 and ends with
    ''' an underline three characters longer than the longest line.
    ''' </summary>
    Private Sub showtext()

        Dim mx As Integer = 0
        If CheckBox3.Visible = True And CheckBox3.Checked = True Then

            'This procedure shows a single text block in the right listbox
            PictureBox6.Visible = False
            Dim a As Integer
            Dim b As Integer

            Dim tekst As String

            ListBox2.Items.Clear()

            ' The first two blocks of a text file are its header (see Tekst_voorblock), so display
            ' starts at block van + 2; b is the last byte of block tot.
            a = van + 2
            a = a * 512
            b = (tot + 1) * 512 - 1

            tekst = ""
            For c = a To b
                ' Printable bytes 32 to 126 are kept, byte 13 ends a line, byte 16 takes the next
                ' byte as an indent, and byte 0 and all others are dropped; text after the last 13
                ' is not shown.
                Select Case buff(c)
                    Case 32 To 126
                        tekst = tekst + Chr(buff(c))

                    Case 13
                        ' Lines are cut to 80 characters before they are listed and measured.
                        tekst = Mid(tekst, 1, 80)
                        ListBox2.Items.Add(tekst)
                        If Len(tekst) > mx Then mx = Len(tekst)
                        tekst = ""

                    Case 16
                        ' The byte after 16 is an indent of that value minus 32: 16 then 37 adds
                        ' five spaces, and 32 adds none. Either way c skips that byte; after a
                        ' byte below 32 nothing is skipped and that byte is read on its own.
                        If buff(c + 1) = 32 Then
                            c = c + 1 ' do nothing
                        ElseIf buff(c + 1) > 32 Then
                            tekst = tekst + Mid("                                         ", 1, buff(c + 1) - 32)
                            c = c + 1
                        End If

                    Case 0

                    Case Else
                End Select
            Next

            ListBox2.Items.Add(Mid("________________________________________________________________________________________________________________________", 1, mx + 3))
        End If


    End Sub

    ''' <summary>
    ''' Like showtext but writes to txtbuf: each 13 becomes the pair 13, 10, and the indent after 16
    ''' becomes count minus 32 spaces, with no 80-character cut and text after the last 13 kept.
    ''' </summary>
    Private Sub saveTx()
        'This procedure saves the content of a choosen text block into Buffer txtbuf()
        'and terminates the line with chr(10) instead of chr(13)
        'the bytecount of the block is indicated with txtbuf_lng

        Dim a As Integer
        Dim b As Integer
        a = van + 2
        a = a * 512
        b = (tot + 1) * 512 - 1

        ' txtbuf is replaced with 400001 zeroed bytes on every call; txtbuf_lng, not the array
        ' size, tells how much is used.
        ReDim txtbuf(400000)

        Dim txtbuf_count As Integer = -1

        For c = a To b

            Select Case buff(c)

                Case 32 To 126
                    txtbuf_count += 1
                    txtbuf(txtbuf_count) = buff(c)

                Case 13

                    txtbuf_count += 1
                    txtbuf(txtbuf_count) = 13
                    txtbuf_count += 1
                    txtbuf(txtbuf_count) = 10

                Case 16
                    If buff(c + 1) = 32 Then
                        c = c + 1 ' do nothing
                    Else
                        ' The loop runs from 33 to the count, so 37 gives five spaces; a count
                        ' below 33 gives none, and the count byte is skipped in both cases.
                        For d = 33 To buff(c + 1)
                            txtbuf_count += 1
                            txtbuf(txtbuf_count) = 32
                        Next
                        c = c + 1
                    End If

                Case 0
                Case Else
            End Select
        Next

        txtbuf_lng = txtbuf_count + 1
    End Sub

    ''' <summary>
    ''' Encodes a data file's blocks van to tot as text in txtbuf, from its first block on, with no
    ''' header skip as for text files.
    ''' </summary>
    Private Sub savedat()
        'This procedure saves the content of a choosen data block into Buffer txtbuf()
        'and terminates the line with chr(10) instead of chr(13)
        'the bytecount of the block is indicated with txtbuf_lng

        Dim a As Integer
        Dim b As Integer
        a = van
        a = a * 512
        ' b starts one past the last byte of block tot; the loop below steps it back to the last
        ' non-zero byte, so trailing zero padding is not written.
        b = (tot + 1) * 512

        ReDim txtbuf(400000)

        Dim txtbuf_count As Integer = -1

        Dim tx1 As String


        Do
            b -= 1

        Loop Until buff(b) <> 0

        For d = a To b
            Select Case buff(d)

                ' Bytes 32 to 127 but "[" are copied as they are; every other byte is written as
                ' its decimal value in brackets, e.g. 5 becomes "[5]", 200 "[200]" and "[" "[91]",
                ' the form maak_pdata reads back.
                Case 32 To 90, 92 To 127

                    txtbuf_count += 1
                    txtbuf(txtbuf_count) = buff(d)

                Case Else
                    txtbuf_count += 1
                    txtbuf(txtbuf_count) = 91
                    tx1 = buff(d).ToString
                    For e = 1 To Len(tx1)
                        txtbuf_count += 1
                        txtbuf(txtbuf_count) = Asc(Mid(tx1, e, 1))
                    Next
                    txtbuf_count += 1
                    txtbuf(txtbuf_count) = 93

            End Select
        Next

        txtbuf_lng = txtbuf_count + 1

    End Sub

    ''' <summary>
    ''' Turns the plain text in wnBuf from wnBegin to wnEnd - 1 into tBuf, from index 1 on, in the
    ''' line form showtext reads: each line opens with 16 and an indent byte of 32 plus the indent,
    ''' and ends with 13. RFlag marks the start of a line and p4 counts the characters placed on it;
    ''' a line holds at most 79 characters, the rest of a longer source line being skipped. endtxt
    ''' ends as the index of the last byte.
    ''' </summary>
    Private Sub maak_PTekst()


        'This procedute toms the first byte sequence of 10 D 20 20 20 ...  into 10 13 20 20 20....
        'where everthin to the next 10 D characters must fit the linzelengte
        'but there is one problem in converting from .txt-textrange to Ptext. When a teksstring goes over a blockborder 
        'the next text may not start with a space.

        Dim p3 As Integer = 0
        Dim p4 As Integer = 0
        Dim opv As Byte


        'RFlag True means: the next character will be the  first of that block

        RFlag = True


        length_file = 0
        Dim i As Integer
        For i = wnBegin To wnEnd - 1


            opv = wnBuf(i)

            Select Case opv

                Case 33 To 126
                    ' A line starting with a printable character gets 16 and 32, no indent.
                    If RFlag Then
                        p3 += 1                 '16
                        tBuf(p3) = 16
                        p3 += 1                 'spc
                        tBuf(p3) = 32           ' tel

                    End If

                    RFlag = False

                    p3 += 1
                    p4 += 1

                    tBuf(p3) = wnBuf(i)
                    ' At 79 characters the line is closed and the source is skipped up to its 13,
                    ' which the For step then passes over.
                    If p4 = 79 Then
                        p3 += 1
                        tBuf(p3) = 13
                        RFlag = True
                        p4 = 0
                        i += 1
                        Do Until wnBuf(i) = 13 Or i > wnEnd
                            i += 1
                        Loop

                    End If

                Case 9              'TAB
                    If RFlag Then
                        ' Leading blanks become the indent: a tab counts 2 and a space 1 on top of
                        ' 32. Tab, space, 'x' gives 34 + 1 = 35, an indent of three spaces. At the
                        ' first printable byte i steps back one so the For step lands on it.
                        Dim tel As Byte = 34
                        i += 1
                        Dim ff As Boolean = False
                        Dim j As Byte
                        Do Until ff Or i > wnEnd
                            j = wnBuf(i)
                            Select Case j
                                Case 33 To 126
                                    ff = True
                                    i -= 1
                                Case 9
                                    tel += 2
                                    i += 1
                                Case 32
                                    i += 1
                                    tel += 1
                                Case 13
                                    ' A line of only blanks gets indent 32, and i steps back so
                                    ' the 13 is handled next and the empty line is still closed.
                                    tel = 32
                                    i -= 1
                                    ff = True
                                Case Else
                                    i += 1 ' dropped, like other control bytes
                            End Select
                        Loop
                        ' An indent value above 77 is dropped to 32, no indent.
                        If tel > 77 Then tel = 32
                        p3 += 1                 '16
                        tBuf(p3) = 16
                        p3 += 1                 'spc
                        tBuf(p3) = tel           ' tel
                        RFlag = False

                    ElseIf p4 > 76 Then
                        p3 += 1
                        tBuf(p3) = 13
                        RFlag = True
                        p4 = 0
                        Do Until wnBuf(i) = 13 Or i > wnEnd - 1
                            i += 1
                        Loop
                    Else
                        p3 += 1
                        tBuf(p3) = 32
                        p3 += 1
                        tBuf(p3) = 32
                        p4 += 2
                    End If

                Case 32
                    If RFlag Then
                        ' The same indent count as for a tab, starting at 33 for this first space.
                        Dim tel As Byte = 33
                        i += 1
                        Dim ff As Boolean = False
                        Dim j As Byte
                        Do Until ff Or i > wnEnd - 1
                            j = wnBuf(i)
                            Select Case j
                                Case 33 To 126
                                    ff = True
                                    i -= 1
                                Case 9
                                    tel += 2
                                    i += 1
                                Case 32
                                    i += 1
                                    tel += 1
                                Case 13
                                    tel = 32
                                    i -= 1
                                    ff = True
                                Case Else
                                    i += 1 ' dropped, like other control bytes
                            End Select
                        Loop

                        If tel > 77 Then tel = 32
                        p3 += 1                 '16
                        tBuf(p3) = 16
                        p3 += 1                 'spc                        
                        tBuf(p3) = tel           ' tel
                        RFlag = False

                    ElseIf p4 > 77 Then
                        p3 += 1
                        tBuf(p3) = 13
                        RFlag = True
                        p4 = 0
                        i += 1
                        Do Until wnBuf(i) = 13 Or i > wnEnd - 1
                            i += 1
                        Loop
                    Else
                        p3 += 1
                        tBuf(p3) = 32
                        p4 += 1

                    End If

                Case 13
                    p3 += 1
                    tBuf(p3) = 13
                    RFlag = True
                    p4 = 0
                    ' The byte after 13 is skipped, taking the LF of a CR LF pair.
                    i += 1
                Case 0
                Case Else
            End Select

        Next
        ' A trailing byte 11 is dropped, and the text always ends with 13.
        If tBuf(p3) = 11 Then
            tBuf(p3) = 0
            p3 -= 1
        End If
        If tBuf(p3) <> 13 Then
            p3 += 1
            tBuf(p3) = 13
        End If

        endtxt = p3
        ' Zeros after the end mean maakblocks, which copies up to endtxt + 1, reads zeros past the
        ' text.
        For i = endtxt + 1 To endtxt + 1024
            tBuf(i) = 0
        Next

    End Sub
    ''' <summary>
    ''' Reverses the encoding of savedat: wnBuf from 0 to wnEnd - 1 goes to tBuf from index 0,
    ''' printable bytes as they are and bracketed decimals as the byte they name, so A[13]B gives
    ''' 65, 13, 66. Bytes outside 32 to 127, such as line ends, are dropped. It then pads tBuf to
    ''' whole 512-byte blocks and sets aantalblocks and endtxt for datablock.
    ''' </summary>
    Private Sub maak_pdata()

        Dim p3 As Integer = -1


        Dim wnkey As Byte


        For i = 0 To wnEnd - 1

            wnkey = wnBuf(i)
            Select Case wnkey

                Case 32 To 90
                    p3 += 1
                    tBuf(p3) = wnBuf(i)
                Case 92 To 127
                    p3 += 1
                    tBuf(p3) = wnBuf(i)

                Case 91             '"[" spc "]" of "[" spc 3 spc "]" of "[" spc 21 spc "]" of "[" spc chr(98) spc "]"
                    Dim wx As Boolean = False
                    Dim Waarde As Byte

                    'bv. [23]

                    If i + 2 < wnEnd Then
                        If wnBuf(i + 2) = 93 Then
                            Waarde = wnBuf(i + 1)
                            If Waarde >= 48 And Waarde <= 57 Then
                                p3 += 1
                                tBuf(p3) = wnBuf(i + 1) - 48
                                i += 2
                                wx = True
                            End If
                        End If
                    End If

                    If Not wx And i + 3 < wnEnd Then
                        If wnBuf(i + 3) = 93 Then
                            Dim ddd As String = Chr(wnBuf(i + 1)) + Chr(wnBuf(i + 2))
                            If Integer.TryParse(ddd, Waarde) Then
                                wx = True
                                p3 += 1
                                tBuf(p3) = Waarde
                                i += 3

                            End If
                        End If
                    End If

                    If Not wx And i + 4 < wnEnd Then
                        If wnBuf(i + 4) = 93 Then
                            Dim ddd As String = Chr(wnBuf(i + 1)) + Chr(wnBuf(i + 2)) + Chr(wnBuf(i + 3))
                            Dim waarde2 As Integer
                            If Integer.TryParse(ddd, waarde2) Then
                                If waarde2 >= 0 And waarde2 <= 255 Then
                                    wx = True
                                    p3 += 1
                                    tBuf(p3) = waarde2
                                    i += 4
                                End If
                            End If
                        End If
                        ' A '[' that fits no form is copied as is, when at least four bytes follow
                        ' it.
                        If Not wx Then
                            p3 += 1
                            tBuf(p3) = wnBuf(i)
                        End If
                    End If

                Case Else
            End Select

        Next

        Dim w As Integer
        ' p3 is the index of the last byte, so p3 \ 512 + 1 blocks hold the data: p3 = 599 gives 2
        ' blocks, zero padding up to index 1025 and endtxt 1024, the byte count datablock copies.
        w = p3 \ 512
        aantalblocks = w
        w = p3 Mod 512
        If w >= 0 Then
            aantalblocks += 1
            For i = w To 512
                p3 += 1
                tBuf(p3) = 0
            Next
            endtxt = aantalblocks * 512
        End If

    End Sub

    ''' <summary>
    ''' Copies the line-form text in tBuf from index 1 into txbuf in 1024-byte pages, two blocks
    ''' each, without splitting a line across pages. Each page takes the text up to the last 13
    ''' within its next 1024 bytes and is zero-filled; the final page takes what is left.
    ''' aantalblocks starts at 4, the two header blocks plus the last page, and grows by 2 per
    ''' earlier page.
    ''' </summary>
    Private Sub maakblocks()
        Dim i As Integer
        Dim txbufPnt As Integer
        Dim tBufEndPnt As Integer
        Dim tBufPnt As Integer
        Dim tBufBegPnt As Integer

        tBufEndPnt = 1024
        tBufPnt = tBufEndPnt - 1
        txbufPnt = 1
        aantalblocks = 4
        tBufBegPnt = 1
        Dim writing As Boolean

        writing = False

        Do Until writing

            ' When the remaining text ends before the page's candidate end, it all fits: it is
            ' copied and the page zeroed.
            If (endtxt - tBufPnt) < 0 Then

                For i = tBufBegPnt To endtxt + 1
                    txbuf(txbufPnt) = tBuf(i)
                    txbufPnt += 1
                Next
                Do Until txbufPnt = tBufEndPnt + 1
                    txbuf(txbufPnt) = 0
                    txbufPnt += 1
                Loop
                writing = True
                endtxt = tBufEndPnt

            Else
                ' Walks back to the last line end in reach; a page must contain a 13 for this to
                ' stop.
                Do Until tBuf(tBufPnt) = 13
                    tBufPnt = tBufPnt - 1
                Loop

                For i = tBufBegPnt To tBufPnt
                    txbuf(txbufPnt) = tBuf(i)
                    txbufPnt += 1
                Next
                tBufPnt += 1
                tBufBegPnt = tBufPnt

                Do Until txbufPnt > tBufEndPnt
                    txbuf(txbufPnt) = 0
                    txbufPnt += 1
                Loop
                tBufEndPnt += 1024
                ' The next candidate end lies 1023 bytes after the new start, a page of 1024
                ' bytes.
                tBufPnt = tBufPnt + 1023
                aantalblocks += 2
            End If
        Loop
        ' endtxt becomes the last txbuf index used, which tekstblock copies through.
        endtxt = tBufEndPnt
    End Sub

    ''' <summary>
    ''' Adds a text file: its blocks start where the previous entry's file ends, and the directory
    ''' gets a new 26-byte entry.
    ''' </summary>
    Private Sub dir_voegin()
        Dim aantal As Integer
        Dim blok As Integer
        Dim blockpointer As Integer


        ' Entries are 26 bytes from byte 1024, so entry NumFiles + 1 is the new one and aantal -
        ' 24 is the end-block word of entry NumFiles, written there by changedir as b + c. With
        ' NumFiles 3, aantal is 1128 and the start block comes from 1104.
        aantal = (NumFiles + 1) * 26 + 1024
        blok = getWord(aantal - 24)
        ' blockpointer is one byte before the start block; a start block of 0 gives -1 and nothing
        ' is written.
        blockpointer = (blok * 512) - 1

        If blockpointer > 0 Then
            ' The header goes first, then the text 1024 bytes further on, then the entry recording
            ' the block count set by maakblocks.
            Tekst_voorblock(blockpointer)

            tekstblock(blockpointer)
            changedir(aantal, blok, aantalblocks, 3)
            NumFiles += 1
            ' The file count is kept as a word at byte 1040 as well as in NumFiles.
            putWord(1040, NumFiles)

        End If

    End Sub

    ''' <summary>
    ''' Same as dir_voegin for data: no header blocks, the bytes from maak_pdata, and kind word 5
    ''' instead of 3.
    ''' </summary>
    Private Sub dir_voegin_dat()
        Dim aantal As Integer
        Dim blok As Integer
        Dim blockpointer As Integer

        aantal = (NumFiles + 1) * 26 + 1024
        blok = getWord(aantal - 24)
        blockpointer = (blok * 512) - 1


        If blockpointer > 0 Then

            datablock(blockpointer)
            changedir(aantal, blok, aantalblocks, 5)
            NumFiles += 1
            putWord(1040, NumFiles)

        End If

    End Sub
    ''' <summary>
    ''' Cuts filename to 10 characters, replaces spaces with '_', then appends two digits until
    ''' name.TEXT matches none of PFName(0) to PFName(NumFiles). 'MY FILE' becomes MY_FILE, or
    ''' MY_FILE01 if MY_FILE.TEXT exists; a 10-character name keeps 8 and takes 01, 02 and so on.
    ''' The result ends in .TEXT.
    ''' </summary>
    Private Sub getNewName()
        Dim klaar As Boolean = False
        Dim q As Byte = 1
        filename = Mid(filename, 1, 10)
        filename = filename.Replace(" ", "_")

        Do Until klaar
            Dim Numstr As String = q.ToString("00")
            Dim gevonden As Boolean = False

            For i = 0 To NumFiles
                If filename & ".TEXT" = PFName(i) Then
                    gevonden = True
                End If
            Next

            If gevonden Then
                If Len(filename) < 9 Then
                    filename += Numstr
                Else
                    filename = Mid(filename, 1, 8) + Numstr
                    q += 1
                    Numstr = q.ToString("00")
                End If
            Else
                klaar = True
            End If
        Loop
        filename += ".TEXT"

    End Sub

    ''' <summary>
    ''' Writes the two header blocks of a text file: 1024 bytes cleared from a, then fixed values
    ''' and two copies of today's date at offsets from a + 1.
    ''' </summary>
    Private Sub Tekst_voorblock(a As Integer)

        For i = a To a + 1023
            buff(i) = 0
        Next

        a += 1

        For i = 225 To 258 Step 2
            buff(a + i) = 1
        Next

        buff(a + 1) = 2
        buff(a + 261) = 1
        buff(a + 265) = 79
        buff(a + 267) = 5
        buff(a + 269) = 94

        get_now_date(a + 270)
        get_now_date(a + 272)
        buff(a + 275) = 0

    End Sub

    Private Sub tekstblock(a As Integer)

        ' txbuf index k lands at a + 1024 + k, so with a one byte before the start block,
        ' txbuf(1), the first text byte, is the first byte after the header.
        a += 1024
        For i = 0 To endtxt
            buff(a) = txbuf(i)
            a += 1
        Next

    End Sub

    ''' <summary>
    ''' a is incremented before each write, so tBuf(0) lands at the start block and endtxt bytes are
    ''' copied.
    ''' </summary>
    Private Sub datablock(a As Integer)

        For i = 0 To endtxt - 1
            a += 1
            buff(a) = tBuf(i)

        Next

    End Sub
    ''' <summary>
    ''' Fills the 26-byte directory entry at a: start block b, end block b + c, kind d, name at a +
    ''' 6, the word 512 at a + 22 and today's date at a + 24, and stamps the date at 1044. With
    ''' dupdir set the same is written 2048 bytes further on, 3092 being 1044 + 2048.
    ''' </summary>
    Private Sub changedir(a As Integer, b As Integer, c As Integer, d As Byte)

        get_now_date(1044)
        putWord(a, b)
        putWord(a + 2, b + c)
        putWord(a + 4, d)
        putName(filename, a + 6)
        putWord(a + 22, 512)
        get_now_date(a + 24)

        If dupdir Then
            a += 2048
            get_now_date(3092)
            putWord(a, b)
            putWord(a + 2, b + c)
            putWord(a + 4, d)
            putName(filename, a + 6)
            putWord(a + 22, 512)
            get_now_date(a + 24)
        End If

    End Sub

    ''' <summary>
    ''' Passes offset a with today's year, month and day to ptDate.
    ''' </summary>
    Private Sub get_now_date(a As Integer)


        Dim b As Integer
        Dim c As Integer
        Dim d As Integer

        b = DateTime.Now.Year
        c = DateTime.Now.Month
        d = DateTime.Now.Day

        ptDate(a, b, c, d)

    End Sub

    ''' <summary>
    ''' Steps TextBox23 back one block or sector and dumps it; Label21 hides at 0 and Label22 hides
    ''' at the last unit. Non-numeric text is first restored from oldTB23, and the arithmetic on it
    ''' relies on implicit string conversion.
    ''' </summary>
    Private Sub Label21_Click(sender As Object, e As EventArgs) Handles Label21.Click


        ListBox1.ClearSelected()
        If Not IsNumeric(TextBox23.Text) Then TextBox23.Text = oldTB23
        TextBox23.Text -= 1
        ' The label last highlighted goes back to RoyalBlue and label VB becomes the highlighted
        ' one.
        lbl(welke).BackColor = Color.RoyalBlue
        lbl(VB).BackColor = Color.MediumBlue
        welke = VB

        Dim di_size As Integer

        ' The upper limit is disc_size in sector mode and disc_sizeP in block mode.
        If tiD Then
            di_size = disc_size
        Else
            di_size = disc_sizeP
        End If

        If TextBox23.Text > di_size - 2 Then
            Label22.Visible = False
        Else
            Label22.Visible = True
        End If

        If TextBox23.Text < 0 Then
            TextBox23.Text = 0
        End If


        If TextBox23.Text < 1 Then
            Label21.Visible = False
        Else
            Label21.Visible = True
        End If
        If tiD Then CheckBox2.Visible = True
        ' Checking CheckBox2 may run its handler, which can clear blockdispl, so blockdispl is set
        ' only afterwards.
        CheckBox2.Checked = True

        blockdispl = True
        plaatsContent(TextBox23.Text, TextBox23.Text)
    End Sub

    ''' <summary>
    ''' Steps forward one unit, clamped to the last one, di_size - 1.
    ''' </summary>
    Private Sub Label22_Click(sender As Object, e As EventArgs) Handles Label22.Click



        ListBox1.ClearSelected()
        If Not IsNumeric(TextBox23.Text) Then TextBox23.Text = oldTB23
        TextBox23.Text += 1

        lbl(welke).BackColor = Color.RoyalBlue
        lbl(VB).BackColor = Color.MediumBlue
        welke = VB

        Dim di_size As Integer

        If tiD Then
            di_size = disc_size
        Else
            di_size = disc_sizeP
        End If

        If TextBox23.Text > di_size - 1 Then
            TextBox23.Text = di_size - 1
        End If

        If TextBox23.Text < 1 Then
            Label21.Visible = False
        Else
            Label21.Visible = True
        End If
        If TextBox23.Text > di_size - 2 Then
            Label22.Visible = False
        Else
            Label22.Visible = True
        End If
        If tiD Then CheckBox2.Visible = True
        CheckBox2.Checked = True
        blockdispl = True
        plaatsContent(TextBox23.Text, TextBox23.Text)

    End Sub

    ''' <summary>
    ''' Shows the unit typed in TextBox23 on every key release. Text that does not convert is
    ''' replaced by oldTB23, empty text shows unit 0, and values out of range are clamped to 0 or
    ''' di_size - 1, with the arrow labels set from the typed value.
    ''' </summary>
    Private Sub TextBox23_KeyUp(sender As Object, e As KeyEventArgs) Handles TextBox23.KeyUp
        ListBox1.ClearSelected()
        Dim dgt As Integer
        Dim di_size As Integer

        If TextBox23.Text <> "" Then
            Try
                dgt = Convert.ToInt32(TextBox23.Text)
            Catch ex As Exception
                TextBox23.Text = oldTB23
                dgt = Convert.ToInt32(TextBox23.Text)

            End Try
        End If


        If tiD Then
            di_size = disc_size
        Else
            di_size = disc_sizeP
        End If
        If tiD Then CheckBox2.Visible = True


        CheckBox2.Checked = True
        ListBox2.Items.Clear()
        blockdispl = True
        lbl(welke).BackColor = Color.RoyalBlue
        lbl(VB).BackColor = Color.MediumBlue
        welke = VB

        If dgt < 0 Then
            TextBox23.Text = 0
        End If

        If dgt >= di_size Then
            TextBox23.Text = di_size - 1
        End If

        If dgt < 1 Then
            Label21.Visible = False
        Else
            Label21.Visible = True
        End If
        If dgt > di_size - 2 Then
            Label22.Visible = False
        Else
            Label22.Visible = True
        End If



        If TextBox23.Text <> "" Then
            plaatsContent(TextBox23.Text, TextBox23.Text)
        Else
            plaatsContent(0, 0)
        End If

        ' oldTB23 keeps the last accepted entry for the restores above and in the arrow handlers.
        If TextBox23.Text <> "" Then
            oldTB23 = TextBox23.Text
        Else
            oldTB23 = 0
        End If
    End Sub

    ''' <summary>
    ''' Returns the bytes at a and a + 1 as four upper-case hex digits and a space, in that order:
    ''' 0A and FF give '0AFF '.
    ''' </summary>
    Private Function mk_hexstr(a As Integer)
        Dim wrk As String
        Dim tk4 As String

        wrk = "00" & buff(a).ToString("X")
        tk4 = Mid(wrk, wrk.Length - 1, 2)
        wrk = "00" & buff(a + 1).ToString("X")
        tk4 += Mid(wrk, wrk.Length - 1, 2)

        Return tk4 + " "
    End Function

End Class
