Imports System.IO
Imports System.IO.File
Imports System.Threading

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses attach to these controls; assigning a new object to one of
    ''' these fields moves its handlers to the new object.
    ''' </summary>
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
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
    Friend WithEvents txt_filenaam As System.Windows.Forms.TextBox
    Friend WithEvents Label51 As System.Windows.Forms.Label
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents txtDiskName As System.Windows.Forms.TextBox
    Friend WithEvents Label52 As System.Windows.Forms.Label
    Friend WithEvents Label53 As System.Windows.Forms.Label
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents Label54 As System.Windows.Forms.Label
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox3 As System.Windows.Forms.CheckBox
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
    Friend WithEvents Radio7 As System.Windows.Forms.RadioButton
    Friend WithEvents Radio8 As System.Windows.Forms.RadioButton
    Friend WithEvents Radio9 As System.Windows.Forms.RadioButton
    Friend WithEvents Radio10 As System.Windows.Forms.RadioButton
    Friend WithEvents Radio11 As System.Windows.Forms.RadioButton
    Friend WithEvents Radio12 As System.Windows.Forms.RadioButton
    Friend WithEvents Radio13 As System.Windows.Forms.RadioButton
    Friend WithEvents PictureBox6 As System.Windows.Forms.PictureBox
    ''' <summary>
    ''' A Windows Forms Timer raises Tick on the UI thread, so its handler may touch controls
    ''' directly, and it keeps firing for as long as it is enabled.
    ''' </summary>
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents TextBox15 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox16 As System.Windows.Forms.TextBox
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
    Dim van_boven As Integer
    Dim totLFblks As Integer

End Class
