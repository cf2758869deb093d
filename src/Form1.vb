Imports System.IO
Imports System.IO.File
Imports System.Threading

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' InitializeComponent creates Timer1 with this container, so disposing components also
    ''' disposes the timer and stops its ticks.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' InitializeComponent has to run before the assignments below, because van_boven reads
    ''' ListBox1.Top and ListBox1 is Nothing until InitializeComponent creates it.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        ' Start-up values that Form1_Load and the menu actions read first.
        OP = 0 : SA = 1 : MP = 2 : DA = 3 : VB = 4 : EF = 5 : SF = 6 : GP = 7
        ' Together with the line above, OP through NT get the values 0 to 14 in the order written,
        ' so no two of the fifteen share a value.
        GT = 8 : GD = 9 : DM = 10 : Ch = 11 : NP = 12 : ST = 13 : NT = 14
        ' LabNames has 17 entries, indices 0 to 16, the same count as Label0 to Label16, which
        ' InitializeComponent leaves without Text, Location or Size.
        LabNames = New String() {"Open disk", "Save disk", "Save as", "New disk date", "View block", _
            "Explore FDR", "Save FDR as text", "Get P-code file", "Get text file", "Get data file", _
            "Make Dupl. Dir.", "Crunch", "New P-code disk", "Show TI directory", "New TI disk", "Reload", "Resave"}
        ' help also has 17 entries, and each one describes the LabNames entry at the same index;
        ' inserting an entry into one array without the other shifts every later pairing.
        help = New String() {"Open a disk image (sector or track image)", "Save the disk image as a new file", _
            "Save the disk in another format or size", "Set the date of the P-code disk to today", _
            "View the disk, block by block", "Show the P-code directory in hex", "Save the directory listing as a text file", _
            "Add a P-code file saved with this program", "Add a Windows text file as a TEXT file", _
            "Add a Windows file as a DATA file", "Make or remove the duplicate directory", _
            "Close the gaps between the files", "Create a new P-code disk in a new TI-disk", _
            "Show the TI directory of the disk", "Create a new empty TI-disk", "Read the opened file again", _
            "Save the disk over the opened file"}
        ' Four entries, indices 0 to 3.
        clickOpties = New String() {"Rename file", "Insert space", "Delete file", "Save P-code file to Windows"}
        ' Index 0 is "Jan", so a month number from 1 to 12 needs 1 subtracted before the lookup;
        ' month 3 gives maanden(2), "Mar".
        maanden = New String() {"Jan", "Feb", "Mar", "Apr", "May", "Jun", "Jul", "Aug", "Sep", "Oct", "Nov", "Dec"}
        ' InitializeComponent places ListBox1 at (10, 100), so van_boven starts at 100.
        van_boven = ListBox1.Top
        ' langestr is 20 underscore characters long.
        langestr = "____________________"
        ' GetTempPath returns the folder with a trailing separator, so a file name can be appended
        ' to directory without adding one.
        directory = System.IO.Path.GetTempPath()
        ' An upper bound of 602112 gives each of these four separate arrays 602113 bytes, indices
        ' 0 to 602112; dirbuff, txtbuf and wnBuf are not allocated here and stay Nothing.
        ReDim buff(602112), inbuff(602112), tBuf(602112), txbuf(602112)
        ' All six arrays share the bound 79, 80 slots each, so one index can run across all of
        ' them without going out of range in any.
        ReDim FFBlock(79), LFBlock(79), FKind(79), PFName(79), PBytes(79), Pdate(79)
        ' The long arrays each get 157 rows, indices 0 to 156; longblocks has three columns per
        ' row, indices 0 to 2.
        ReDim longdir(156), longnm(156), longkind(156), longblocks(156, 2)
        ' The short arrays use exactly the same bounds as the long ones above.
        ReDim shortdir(156), shortnm(156), shortkind(156), shortblocks(156, 2)
        ' tidir holds 129 entries, indices 0 to 128.
        ReDim tidir(128)
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Finally makes sure the base Dispose still runs if disposing the container throws.
        Try
            ' disposing is False when the call comes from the finalizer; in that case only the
            ' base class cleans up, and the container is left alone.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' The base Form.Dispose releases the window handle and disposes the child controls in
            ' Controls.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Label0 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.txt_filenaam = New System.Windows.Forms.TextBox()
        Me.Label51 = New System.Windows.Forms.Label()
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.txtDiskName = New System.Windows.Forms.TextBox()
        Me.Label52 = New System.Windows.Forms.Label()
        Me.Label53 = New System.Windows.Forms.Label()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.Label54 = New System.Windows.Forms.Label()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.CheckBox3 = New System.Windows.Forms.CheckBox()
        Me.ListBox2 = New System.Windows.Forms.ListBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.TextBox23 = New System.Windows.Forms.TextBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.TextBox4 = New System.Windows.Forms.TextBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.Lbl_create = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Label66 = New System.Windows.Forms.Label()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.TextBox5 = New System.Windows.Forms.TextBox()
        Me.ListBox3 = New System.Windows.Forms.ListBox()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.PictureBox4 = New System.Windows.Forms.PictureBox()
        Me.PictureBox5 = New System.Windows.Forms.PictureBox()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.TextBox6 = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label_SaveAs = New System.Windows.Forms.Label()
        Me.TextBox7 = New System.Windows.Forms.TextBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.TextBox8 = New System.Windows.Forms.TextBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.TextBox9 = New System.Windows.Forms.TextBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.TextBox10 = New System.Windows.Forms.TextBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.TextBox11 = New System.Windows.Forms.TextBox()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.TextBox12 = New System.Windows.Forms.TextBox()
        Me.Label68 = New System.Windows.Forms.Label()
        Me.Label67 = New System.Windows.Forms.Label()
        Me.Label65 = New System.Windows.Forms.Label()
        Me.TextBox13 = New System.Windows.Forms.TextBox()
        Me.TextBox14 = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Radio1 = New System.Windows.Forms.RadioButton()
        Me.Radio2 = New System.Windows.Forms.RadioButton()
        Me.Radio3 = New System.Windows.Forms.RadioButton()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.Radio7 = New System.Windows.Forms.RadioButton()
        Me.Radio8 = New System.Windows.Forms.RadioButton()
        Me.Radio9 = New System.Windows.Forms.RadioButton()
        Me.Radio10 = New System.Windows.Forms.RadioButton()
        Me.Radio11 = New System.Windows.Forms.RadioButton()
        Me.Radio12 = New System.Windows.Forms.RadioButton()
        Me.Radio13 = New System.Windows.Forms.RadioButton()
        Me.PictureBox6 = New System.Windows.Forms.PictureBox()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Label29 = New System.Windows.Forms.Label()
        Me.TextBox15 = New System.Windows.Forms.TextBox()
        Me.TextBox16 = New System.Windows.Forms.TextBox()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Label0
        '
        Me.Label0.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label0.Name = "Label0"
        Me.Label0.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label1.Name = "Label1"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label2.Name = "Label2"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label3.Name = "Label3"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label4.Name = "Label4"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label5.Name = "Label5"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label6.Name = "Label6"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label7.Name = "Label7"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label8.Name = "Label8"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label9
        '
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label9.Name = "Label9"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label10
        '
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label10.Name = "Label10"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label11.Name = "Label11"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label12.Name = "Label12"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label13
        '
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label13.Name = "Label13"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label14
        '
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label14.Name = "Label14"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label15
        '
        Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label15.Name = "Label15"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label16
        '
        Me.Label16.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label16.Name = "Label16"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label51
        '
        Me.Label51.AutoSize = True
        Me.Label51.Location = New System.Drawing.Point(10, 11)
        Me.Label51.Name = "Label51"
        Me.Label51.Text = "Windows-name:"
        '
        'txt_filenaam
        '
        Me.txt_filenaam.Location = New System.Drawing.Point(105, 8)
        Me.txt_filenaam.Name = "txt_filenaam"
        Me.txt_filenaam.Size = New System.Drawing.Size(513, 20)
        '
        'Label52
        '
        Me.Label52.AutoSize = True
        Me.Label52.Location = New System.Drawing.Point(10, 37)
        Me.Label52.Name = "Label52"
        Me.Label52.Text = "TI-name:"
        '
        'txtDiskName
        '
        Me.txtDiskName.Location = New System.Drawing.Point(105, 34)
        Me.txtDiskName.Name = "txtDiskName"
        Me.txtDiskName.Size = New System.Drawing.Size(90, 20)
        '
        'Label66
        '
        Me.Label66.AutoSize = True
        Me.Label66.Location = New System.Drawing.Point(205, 37)
        Me.Label66.Name = "Label66"
        Me.Label66.Text = "P-Code-name:"
        '
        'TextBox2
        '
        Me.TextBox2.Location = New System.Drawing.Point(305, 34)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(80, 20)
        '
        'Label53
        '
        Me.Label53.AutoSize = True
        Me.Label53.Location = New System.Drawing.Point(395, 37)
        Me.Label53.Name = "Label53"
        Me.Label53.Text = "Sectors:"
        '
        'TextBox7
        '
        Me.TextBox7.Location = New System.Drawing.Point(450, 34)
        Me.TextBox7.Name = "TextBox7"
        Me.TextBox7.Size = New System.Drawing.Size(50, 20)
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(512, 37)
        Me.Label23.Name = "Label23"
        Me.Label23.Text = "Blocks:"
        '
        'TextBox8
        '
        Me.TextBox8.Location = New System.Drawing.Point(565, 34)
        Me.TextBox8.Name = "TextBox8"
        Me.TextBox8.Size = New System.Drawing.Size(53, 20)
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(10, 63)
        Me.Label24.Name = "Label24"
        Me.Label24.Text = "Free blocks:"
        '
        'TextBox9
        '
        Me.TextBox9.Location = New System.Drawing.Point(105, 60)
        Me.TextBox9.Name = "TextBox9"
        Me.TextBox9.Size = New System.Drawing.Size(45, 20)
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(160, 63)
        Me.Label25.Name = "Label25"
        Me.Label25.Text = "Number last free blocks:"
        '
        'TextBox10
        '
        Me.TextBox10.Location = New System.Drawing.Point(305, 60)
        Me.TextBox10.Name = "TextBox10"
        Me.TextBox10.Size = New System.Drawing.Size(45, 20)
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Location = New System.Drawing.Point(360, 63)
        Me.Label26.Name = "Label26"
        Me.Label26.Text = "Number of files:"
        '
        'TextBox11
        '
        Me.TextBox11.Location = New System.Drawing.Point(455, 60)
        Me.TextBox11.Name = "TextBox11"
        Me.TextBox11.Size = New System.Drawing.Size(30, 20)
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Location = New System.Drawing.Point(490, 63)
        Me.Label27.Name = "Label27"
        Me.Label27.Text = "DiskDate:"
        '
        'TextBox12
        '
        Me.TextBox12.Location = New System.Drawing.Point(550, 60)
        Me.TextBox12.Name = "TextBox12"
        Me.TextBox12.Size = New System.Drawing.Size(68, 20)
        '
        'Label54
        '
        Me.Label54.Font = New System.Drawing.Font("Courier New", 8.25!)
        Me.Label54.Location = New System.Drawing.Point(10, 84)
        Me.Label54.Name = "Label54"
        Me.Label54.Size = New System.Drawing.Size(500, 15)
        '
        'Label29
        '
        Me.Label29.BackColor = System.Drawing.Color.Yellow
        Me.Label29.Location = New System.Drawing.Point(520, 82)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(98, 16)
        Me.Label29.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label29.Visible = False
        '
        'ListBox1
        '
        Me.ListBox1.Font = New System.Drawing.Font("Courier New", 8.25!)
        Me.ListBox1.IntegralHeight = False
        Me.ListBox1.Location = New System.Drawing.Point(10, 100)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(608, 570)
        '
        'ListBox2
        '
        Me.ListBox2.Font = New System.Drawing.Font("Courier New", 8.25!)
        Me.ListBox2.IntegralHeight = False
        Me.ListBox2.Location = New System.Drawing.Point(10, 204)
        Me.ListBox2.Name = "ListBox2"
        Me.ListBox2.Size = New System.Drawing.Size(608, 480)
        Me.ListBox2.Visible = False
        '
        'ListBox3
        '
        Me.ListBox3.Location = New System.Drawing.Point(166, 300)
        Me.ListBox3.Name = "ListBox3"
        Me.ListBox3.Size = New System.Drawing.Size(220, 85)
        Me.ListBox3.Visible = False
        '
        'PictureBox3
        '
        Me.PictureBox3.BackColor = System.Drawing.Color.DimGray
        Me.PictureBox3.Location = New System.Drawing.Point(170, 304)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(220, 84)
        Me.PictureBox3.Visible = False
        '
        'TextBox15
        '
        Me.TextBox15.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TextBox15.Location = New System.Drawing.Point(40, 290)
        Me.TextBox15.Name = "TextBox15"
        Me.TextBox15.ReadOnly = True
        Me.TextBox15.TabStop = False
        Me.TextBox15.Size = New System.Drawing.Size(540, 20)
        Me.TextBox15.Text = "Click here to copy the address of the latest version"
        '
        'Label30
        '
        Me.Label30.BackColor = System.Drawing.Color.LightYellow
        Me.Label30.Location = New System.Drawing.Point(40, 314)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(540, 18)
        Me.Label30.Text = "A click puts the address on the clipboard; paste it into your browser"
        Me.Label30.Visible = False
        '
        'TextBox13
        '
        Me.TextBox13.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TextBox13.Location = New System.Drawing.Point(633, 8)
        Me.TextBox13.Name = "TextBox13"
        Me.TextBox13.ReadOnly = True
        Me.TextBox13.TabStop = False
        Me.TextBox13.Size = New System.Drawing.Size(190, 20)
        Me.TextBox13.Text = "Latest version (copy address)"
        '
        'TextBox14
        '
        Me.TextBox14.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TextBox14.Location = New System.Drawing.Point(633, 34)
        Me.TextBox14.Name = "TextBox14"
        Me.TextBox14.ReadOnly = True
        Me.TextBox14.TabStop = False
        Me.TextBox14.Size = New System.Drawing.Size(190, 20)
        Me.TextBox14.Text = "P-code info (copy address)"
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(633, 60)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(190, 36)
        '
        'Label31
        '
        Me.Label31.BackColor = System.Drawing.Color.LightYellow
        Me.Label31.Location = New System.Drawing.Point(633, 60)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(190, 36)
        Me.Label31.Text = "A click puts the address of the P-code file system site on the clipboard"
        Me.Label31.Visible = False
        '
        'Label32
        '
        Me.Label32.BackColor = System.Drawing.Color.LightYellow
        Me.Label32.Location = New System.Drawing.Point(633, 60)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(190, 36)
        Me.Label32.Text = "A click puts the address of the latest version on the clipboard"
        Me.Label32.Visible = False
        '
        'Label21
        '
        Me.Label21.BackColor = System.Drawing.Color.RoyalBlue
        Me.Label21.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label21.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label21.ForeColor = System.Drawing.Color.White
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(16, 18)
        Me.Label21.Text = "<"
        '
        'TextBox23
        '
        Me.TextBox23.Name = "TextBox23"
        Me.TextBox23.Size = New System.Drawing.Size(48, 20)
        Me.TextBox23.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label22
        '
        Me.Label22.BackColor = System.Drawing.Color.RoyalBlue
        Me.Label22.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Label22.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label22.ForeColor = System.Drawing.Color.White
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(16, 18)
        Me.Label22.Text = ">"
        '
        'Label_SaveAs
        '
        Me.Label_SaveAs.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Label_SaveAs.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label_SaveAs.Name = "Label_SaveAs"
        Me.Label_SaveAs.Visible = False
        '
        'Radio7
        '
        Me.Radio7.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Radio7.Name = "Radio7"
        Me.Radio7.Size = New System.Drawing.Size(196, 22)
        Me.Radio7.Text = "Sector image 720 sectors"
        Me.Radio7.Visible = False
        '
        'Radio8
        '
        Me.Radio8.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Radio8.Name = "Radio8"
        Me.Radio8.Size = New System.Drawing.Size(196, 22)
        Me.Radio8.Text = "Track image 720 sectors"
        Me.Radio8.Visible = False
        '
        'Radio9
        '
        Me.Radio9.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Radio9.Name = "Radio9"
        Me.Radio9.Size = New System.Drawing.Size(196, 22)
        Me.Radio9.Text = "Sector image 1440 sectors"
        Me.Radio9.Visible = False
        '
        'Radio10
        '
        Me.Radio10.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Radio10.Name = "Radio10"
        Me.Radio10.Size = New System.Drawing.Size(196, 22)
        Me.Radio10.Text = "Do not change image"
        Me.Radio10.Visible = False
        '
        'Radio11
        '
        Me.Radio11.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Radio11.Name = "Radio11"
        Me.Radio11.Size = New System.Drawing.Size(196, 22)
        Me.Radio11.Text = "TI disk 720 sectors"
        Me.Radio11.Visible = False
        '
        'Radio12
        '
        Me.Radio12.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Radio12.Name = "Radio12"
        Me.Radio12.Size = New System.Drawing.Size(196, 22)
        Me.Radio12.Text = "TI disk 1440 sectors"
        Me.Radio12.Visible = False
        '
        'Radio13
        '
        Me.Radio13.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Radio13.Name = "Radio13"
        Me.Radio13.Size = New System.Drawing.Size(196, 22)
        Me.Radio13.Text = "Track image 1440 sectors"
        Me.Radio13.Visible = False
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(10, 684)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Text = "Long listing"
        '
        'CheckBox2
        '
        Me.CheckBox2.AutoSize = True
        Me.CheckBox2.Location = New System.Drawing.Point(130, 684)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Text = "Show content"
        '
        'CheckBox3
        '
        Me.CheckBox3.AutoSize = True
        Me.CheckBox3.Location = New System.Drawing.Point(309, 684)
        Me.CheckBox3.Name = "CheckBox3"
        Me.CheckBox3.Text = "Show text"
        '
        'PictureBox6
        '
        Me.PictureBox6.BackColor = System.Drawing.Color.LightSkyBlue
        Me.PictureBox6.Location = New System.Drawing.Point(12, 669)
        Me.PictureBox6.Name = "PictureBox6"
        Me.PictureBox6.Size = New System.Drawing.Size(606, 44)
        Me.PictureBox6.Visible = False
        '
        'PictureBox1: the new-disk panel; ViewBox sets its size and place
        '
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Visible = False
        '
        'PictureBox2: the shadow of the panels
        '
        Me.PictureBox2.BackColor = System.Drawing.Color.DimGray
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Visible = False
        '
        'Lbl_create
        '
        Me.Lbl_create.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Bold)
        Me.Lbl_create.Name = "Lbl_create"
        Me.Lbl_create.Size = New System.Drawing.Size(790, 40)
        Me.Lbl_create.Visible = False
        '
        'Label67
        '
        Me.Label67.AutoSize = True
        Me.Label67.Name = "Label67"
        Me.Label67.Text = "TI-name:"
        Me.Label67.Visible = False
        '
        'TextBox3
        '
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Size = New System.Drawing.Size(150, 20)
        Me.TextBox3.Visible = False
        '
        'Label68
        '
        Me.Label68.AutoSize = True
        Me.Label68.Name = "Label68"
        Me.Label68.Text = "P-code name:"
        Me.Label68.Visible = False
        '
        'TextBox4
        '
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Size = New System.Drawing.Size(150, 20)
        Me.TextBox4.Visible = False
        '
        'Label65
        '
        Me.Label65.AutoSize = True
        Me.Label65.Name = "Label65"
        Me.Label65.Text = "Disk size:"
        Me.Label65.Visible = False
        '
        'Radio1
        '
        Me.Radio1.AutoSize = True
        Me.Radio1.Name = "Radio1"
        Me.Radio1.Text = "360 sectors"
        Me.Radio1.Visible = False
        '
        'Radio2
        '
        Me.Radio2.AutoSize = True
        Me.Radio2.Name = "Radio2"
        Me.Radio2.Text = "720 sectors"
        Me.Radio2.Visible = False
        '
        'Radio3
        '
        Me.Radio3.AutoSize = True
        Me.Radio3.Name = "Radio3"
        Me.Radio3.Text = "1440 sectors"
        Me.Radio3.Visible = False
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Name = "Label18"
        Me.Label18.Text = "180 blocks"
        Me.Label18.Visible = False
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Name = "Label19"
        Me.Label19.Text = "360 blocks"
        Me.Label19.Visible = False
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Name = "Label28"
        Me.Label28.Text = "720 blocks"
        Me.Label28.Visible = False
        '
        'Label17
        '
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(370, 30)
        Me.Label17.Text = "1440 sectors need a double-sided, double-density drive"
        Me.Label17.Visible = False
        '
        'Button1
        '
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(120, 30)
        Me.Button1.Text = "Cancel"
        Me.Button1.Visible = False
        '
        'Button2
        '
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(120, 30)
        Me.Button2.Text = "Create"
        Me.Button2.Visible = False
        '
        'Button5
        '
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(120, 30)
        Me.Button5.Text = "Save"
        Me.Button5.Visible = False
        '
        'Button6
        '
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(120, 30)
        Me.Button6.Text = "Discard"
        Me.Button6.Visible = False
        '
        'PictureBox5: the rename panel; rename_file sets its size and place
        '
        Me.PictureBox5.BackColor = System.Drawing.Color.Silver
        Me.PictureBox5.Name = "PictureBox5"
        Me.PictureBox5.Visible = False
        '
        'TextBox6
        '
        Me.TextBox6.Name = "TextBox6"
        Me.TextBox6.Size = New System.Drawing.Size(200, 20)
        Me.TextBox6.Visible = False
        '
        'Button3
        '
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(100, 30)
        Me.Button3.Text = "Rename"
        Me.Button3.Visible = False
        '
        'Button4
        '
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(100, 30)
        Me.Button4.Text = "Cancel"
        Me.Button4.Visible = False
        '
        'TextBox5: takes the focus from the fields that are only shown
        '
        Me.TextBox5.Location = New System.Drawing.Point(-100, -100)
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.Size = New System.Drawing.Size(10, 20)
        '
        'TextBox1
        '
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Visible = False
        '
        'TextBox16
        '
        Me.TextBox16.Name = "TextBox16"
        Me.TextBox16.Visible = False
        '
        'PictureBox4: the background
        '
        Me.PictureBox4.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.Size = New System.Drawing.Size(835, 715)
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'Form1
        '
        Me.ClientSize = New System.Drawing.Size(835, 715)
        ' Added front first: the panels lie over what they cover.
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Button1, Me.Button2, Me.Button5, Me.Button6, _
            Me.Label17, Me.Label18, Me.Label19, Me.Label28, Me.Radio1, Me.Radio2, Me.Radio3, Me.Label65, _
            Me.Label67, Me.TextBox3, Me.Label68, Me.TextBox4, Me.Lbl_create, Me.PictureBox1, _
            Me.Button3, Me.Button4, Me.TextBox6, Me.PictureBox5, Me.PictureBox2, Me.ListBox3, Me.PictureBox3, _
            Me.Radio7, Me.Radio8, Me.Radio9, Me.Radio10, Me.Radio11, Me.Radio12, Me.Radio13, Me.Label_SaveAs, _
            Me.Label21, Me.TextBox23, Me.Label22})
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label0, Me.Label1, Me.Label2, Me.Label3, Me.Label4, Me.Label5, _
            Me.Label6, Me.Label7, Me.Label8, Me.Label9, Me.Label10, Me.Label11, Me.Label12, Me.Label13, Me.Label14, Me.Label15, Me.Label16})
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label30, Me.TextBox15, Me.Label29, _
            Me.CheckBox1, Me.CheckBox2, Me.CheckBox3, Me.PictureBox6, Me.ListBox1, Me.ListBox2, _
            Me.Label31, Me.Label32, Me.Label20, Me.TextBox13, Me.TextBox14, Me.Label54, _
            Me.Label51, Me.txt_filenaam, Me.Label52, Me.txtDiskName, Me.Label66, Me.TextBox2, Me.Label53, Me.TextBox7, _
            Me.Label23, Me.TextBox8, Me.Label24, Me.TextBox9, Me.Label25, Me.TextBox10, Me.Label26, Me.TextBox11, _
            Me.Label27, Me.TextBox12, Me.TextBox5, Me.TextBox1, Me.TextBox16, Me.PictureBox4})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "Form1"
        Me.Text = "TI-99/4A and P-code disk images"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    ''' <summary>
    ''' WithEvents lets Handles clauses attach to these controls; assigning a new object to one of
    ''' these fields moves its handlers to the new object.
    ''' </summary>
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Label0 to Label16 all get the same bold 9-point font and centred text from
    ''' InitializeComponent, and nothing else.
    ''' </summary>
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label0 As System.Windows.Forms.Label
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    ''' <summary>
    ''' txt_filenaam sits at (105, 8) and is 513 pixels wide.
    ''' </summary>
    Friend WithEvents txt_filenaam As System.Windows.Forms.TextBox
    Friend WithEvents Label51 As System.Windows.Forms.Label
    ''' <summary>
    ''' The Courier New font is fixed-width, so padded text lines up in columns; IntegralHeight
    ''' False keeps the exact 570-pixel height instead of rounding it to whole rows.
    ''' </summary>
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents txtDiskName As System.Windows.Forms.TextBox
    Friend WithEvents Label52 As System.Windows.Forms.Label
    Friend WithEvents Label53 As System.Windows.Forms.Label
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents Label54 As System.Windows.Forms.Label
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox3 As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' ListBox2 starts hidden and overlaps the lower part of ListBox1, from y 204 down.
    ''' </summary>
    Friend WithEvents ListBox2 As System.Windows.Forms.ListBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents TextBox23 As System.Windows.Forms.TextBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents Lbl_create As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Label66 As System.Windows.Forms.Label
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    ''' <summary>
    ''' TextBox5 stays visible at (-100, -100), outside the client area, so it can take the focus
    ''' without being seen.
    ''' </summary>
    Friend WithEvents TextBox5 As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents ListBox3 As System.Windows.Forms.ListBox
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox4 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox5 As System.Windows.Forms.PictureBox
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents TextBox6 As System.Windows.Forms.TextBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label_SaveAs As System.Windows.Forms.Label
    Friend WithEvents TextBox7 As System.Windows.Forms.TextBox
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents TextBox8 As System.Windows.Forms.TextBox
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents TextBox9 As System.Windows.Forms.TextBox
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents TextBox10 As System.Windows.Forms.TextBox
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents TextBox11 As System.Windows.Forms.TextBox
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents TextBox12 As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label68 As System.Windows.Forms.Label
    Friend WithEvents Label67 As System.Windows.Forms.Label
    Friend WithEvents Label65 As System.Windows.Forms.Label
    ''' <summary>
    ''' TextBox13 and TextBox14 are read-only with TabStop False, so the Tab key skips them, and
    ''' they show a hand cursor.
    ''' </summary>
    Friend WithEvents TextBox13 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox14 As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Radio2 As System.Windows.Forms.RadioButton
    Friend WithEvents Radio3 As System.Windows.Forms.RadioButton
    Friend WithEvents Radio1 As System.Windows.Forms.RadioButton
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Button6 As System.Windows.Forms.Button
    ''' <summary>
    ''' Radio1 to Radio3 and Radio7 to Radio13 are all direct children of the form, so they form one
    ''' group of ten: checking any one of them unchecks the other nine.
    ''' </summary>
    Friend WithEvents Radio7 As System.Windows.Forms.RadioButton
    Friend WithEvents Radio8 As System.Windows.Forms.RadioButton
    Friend WithEvents Radio9 As System.Windows.Forms.RadioButton
    Friend WithEvents Radio10 As System.Windows.Forms.RadioButton
    Friend WithEvents Radio11 As System.Windows.Forms.RadioButton
    Friend WithEvents Radio12 As System.Windows.Forms.RadioButton
    Friend WithEvents Radio13 As System.Windows.Forms.RadioButton
    ''' <summary>
    ''' PictureBox6 starts hidden; CheckBox1 to CheckBox3 come before it in the Controls list, so
    ''' they lie in front of it when it is shown.
    ''' </summary>
    Friend WithEvents PictureBox6 As System.Windows.Forms.PictureBox
    ''' <summary>
    ''' A Windows Forms Timer raises Tick on the UI thread, so its handler may touch controls
    ''' directly, and it keeps firing for as long as it is enabled.
    ''' </summary>
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    ''' <summary>
    ''' Label29 has a yellow background and starts hidden.
    ''' </summary>
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents TextBox15 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox16 As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Label31 and Label32 have exactly Label20's bounds and come before it in the Controls list,
    ''' so whichever of them is shown covers Label20.
    ''' </summary>
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents Label32 As System.Windows.Forms.Label

    ''' <summary>
    ''' A Microsoft.VisualBasic Collection indexes from 1, unlike the zero-based arrays declared
    ''' below.
    ''' </summary>
    Dim AL As Collection
    Dim tmp As Integer
    Dim welke As Integer
    Dim LabNames() As String
    ''' <summary>
    ''' The constructor does not fill ExtraLab, tekstOpties or dataOpties, so they stay Nothing
    ''' until something assigns them.
    ''' </summary>
    Dim ExtraLab() As String
    Dim clickOpties() As String
    Dim tekstOpties() As String
    Dim dataOpties() As String
    Dim buff() As Byte
    Dim inbuff() As Byte
    Dim dirbuff() As Byte
    Dim dupdir As Boolean
    Dim pos As Integer
    ''' <summary>
    ''' In the same way, dir hides the Dir function everywhere inside this class.
    ''' </summary>
    Dim dir As String
    Dim kopregel1 As String
    Dim kopregel2 As String
    Dim txtbuf() As Byte
    Dim txtEnd As Integer
    Dim regels As Integer
    Dim regbegin As Integer
    Dim regeinde As Integer
    ''' <summary>
    ''' String fields start as Nothing; VB's = operator treats Nothing like "", but calling a member
    ''' such as Length on it throws.
    ''' </summary>
    Dim disk_name As String
    Dim file_name As String
    Dim file_out As String
    ''' <summary>
    ''' Long matches the type of FileInfo.Length, so file sizes past the Integer limit of about 2 GB
    ''' do not overflow when stored here.
    ''' </summary>
    Dim lengte As Long
    Dim loadstatus As Boolean
    Dim filestatus As Boolean
    Dim savestatus As Boolean
    Dim savename As String
    ''' <summary>
    ''' length_dsk and length_file are Long, the same type as FileInfo.Length.
    ''' </summary>
    Dim length_dsk As Long
    Dim length_file As Long
    Dim htxt As String
    Dim disc_size As Integer
    Dim disc_size2 As Integer
    Dim disc_sizeP As Integer
    Dim disc_sizeReal As Integer
    ''' <summary>
    ''' FBlock, NumBlocks, NumFiles and the PBytes elements are Short, which tops out at 32767;
    ''' assigning a larger value throws OverflowException unless integer overflow checks are turned
    ''' off.
    ''' </summary>
    Dim FBlock As Short
    Dim VolName As String
    Dim NumBlocks As Short
    Dim NumFiles As Short
    Dim DiskDate As String

    ''' <summary>
    ''' Arrays declared without bounds stay Nothing until ReDim, so reading Length or an element
    ''' before that throws NullReferenceException.
    ''' </summary>
    Dim FFBlock() As Short
    Dim LFBlock() As Short
    Dim FKind() As String
    Dim PFName() As String
    Dim PBytes() As Short
    Dim Pdate() As String
    Dim regelaantal As Integer
    Dim maanden() As String
    ''' <summary>
    ''' shortdir and longdir have the same bound, 156, as their nm, kind and blocks companions.
    ''' </summary>
    Dim shortdir() As String
    Dim longdir() As String
    ''' <summary>
    ''' ReDim Preserve can change only the last dimension of these two-dimensional arrays; changing
    ''' the first one while keeping the data fails at run time.
    ''' </summary>
    Dim shortblocks(,) As Integer
    Dim longblocks(,) As Integer
    Dim shortnm() As String
    Dim longnm() As String
    Dim longkind() As String
    Dim shortkind() As String
    Dim shortregels As Integer
    Dim longregels As Integer
    Dim tidir() As String
    Dim tiregels As Integer
    Dim emptyflag As Boolean
    Dim selecteditem As String
    Dim van As Integer
    Dim tot As Integer
    ''' <summary>
    ''' The constructor allocates tBuf and txbuf but not wnBuf.
    ''' </summary>
    Dim wnBuf() As Byte
    Dim tBuf() As Byte
    Dim txbuf() As Byte
    Dim wnBegin As Integer
    Dim wnEnd As Integer
    Dim RFlag As Boolean
    Dim endtxt As Integer
    Dim txtbuf_lng As Integer
    ''' <summary>
    ''' Within Form1 this field hides the System.IO.Directory class, because VB names are
    ''' case-insensitive and a member wins over an imported type; write System.IO.Directory to reach
    ''' the class here.
    ''' </summary>
    Dim directory As String

    ''' <summary>
    ''' These are plain Dim fields rather than Const, so the values 0 to 14 set in the constructor
    ''' can still be reassigned.
    ''' </summary>
    Dim OP As Integer
    Dim SA As Integer
    Dim MP As Integer
    Dim DA As Integer
    Dim VB As Integer
    Dim EF As Integer
    Dim SF As Integer
    Dim GP As Integer
    Dim GT As Integer
    Dim GD As Integer
    Dim DM As Integer
    Dim Ch As Integer
    Dim NP As Integer
    Dim ST As Integer
    Dim NT As Integer

    ''' <summary>
    ''' Boolean fields start False until they are assigned.
    ''' </summary>
    Dim blockdispl As Boolean
    Dim color_avail As Boolean
    Dim Lbl_Mouse As Boolean
    Dim Explore As Boolean
    Dim move1 As Boolean
    Dim PDisk As Boolean
    Dim langestr As String
    Dim langsteadd As Integer
    Dim tiD As Boolean
    Dim DSize As Integer
    Dim oldTB23 As Integer
    Dim filename As String
    Dim filenameExt As String
    Dim dsknameExt As String
    Dim aantalblocks As Integer
    Dim editfile As Integer
    Dim dsk_change As Boolean
    Dim dsk_change1 As Boolean
    Dim wclick As Integer
    Dim nm_change As Boolean
    Dim lb1_s As Integer
    Dim lb1_top As Integer
    Dim fmenu As Boolean
    Dim lastFreeBlock As Integer
    Dim FreeBlocks As Integer
    Dim NoTI_dsk As Boolean
    Dim image_dsk As Boolean
    Dim sluiten As Boolean
    Dim image As String
    Dim image1 As String
    Dim imageSect As String
    Dim imageSecTra As String
    Dim dup_echo As Boolean
    Dim help() As String
    Dim help_sector As String
    Dim file_is_opened As Boolean
    ''' <summary>
    ''' A FileInfo caches the file's attributes after its first query until Refresh is called, and
    ''' reading Length throws FileNotFoundException if the file does not exist.
    ''' </summary>
    Dim myfileinfo As System.IO.FileInfo
    Dim NEWmyfileinfo As System.IO.FileInfo
    Dim geopendfile As String
    Dim Top_L1 As Integer
    Dim double_den As Boolean
    Dim sect_track As Integer
    Dim NwTi As Boolean
    Dim NwPc As Boolean
    Dim Nwinbuf As Boolean
    ''' <summary>
    ''' Inside this class Space names this Boolean, so a Space(n) call meant for the string function
    ''' will not compile here unless it is qualified.
    ''' </summary>
    Dim Space As Boolean
    Dim NoDsk As Boolean
    Dim errors As Integer
    ''' <summary>
    ''' The constructor sets van_boven from ListBox1.Top, which is 100.
    ''' </summary>
    Dim van_boven As Integer
    ''' <summary>
    ''' totLFblks starts at 0, like every Integer field here.
    ''' </summary>
    Dim totLFblks As Integer

End Class
