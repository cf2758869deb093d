Imports System.Reflection
Imports System.Diagnostics
Imports WindowsApplication2

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Reaches Form1 the way the program does: the default instance, shown once, so Form1_Load
''' runs and Module1.lbl points at its labels. Private members are reached by reflection.
''' </summary>
Module Ui
    Private shown As Form1
    Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public

    Private ReadOnly answers As New Queue(Of String)
    Private ReadOnly answerer As New Timer With {.Interval = 30}
    ''' <summary>The texts of the message boxes closed since the last Answer.</summary>
    Public ReadOnly Messages As New List(Of String)

    Function Form() As Form1
        If shown Is Nothing Then
            shown = Global.WindowsApplication2.My.MyProject.Forms.Form1
            shown.Show()
            AddHandler answerer.Tick, AddressOf AnswerDialogs
        End If
        Return shown
    End Function

    ''' <summary>
    ''' Answers the modal dialogs the next call opens, as a user would: each file dialog gets the
    ''' next name typed and its Open/Save button clicked (Cancel for Nothing); each message box is
    ''' noted in Messages and closed.
    ''' </summary>
    Sub Answer(ParamArray fileNames() As String)
        Form()
        answers.Clear() : Messages.Clear()
        For Each n In fileNames : answers.Enqueue(n) : Next
        answerer.Stop() : answerer.Start() ' its ticks come in the modal loops of this thread
    End Sub

    ''' <summary>Writes a file and clicks label n, whose file dialog is answered with it.</summary>
    Sub ClickWithFile(n As Integer, name As String, content() As Byte)
        Dim path As String = TempFile(name)
        File.WriteAllBytes(path, content)
        Answer(path)
        ClickLabel(n)
    End Sub

    ''' <summary>Answers the next file dialog with a new file of this name; returns its path.</summary>
    Function AnswerNew(name As String) As String
        Dim path As String = TempFile(name)
        File.Delete(path)
        Answer(path)
        Return path
    End Function

    Private Sub AnswerDialogs(sender As Object, e As EventArgs)
        For Each open As Form In Application.OpenForms.Cast(Of Form).ToList()
            If open.GetType().Name = "MessageBoxForm" Then
                Messages.Add(CStr(open.GetType().GetField("msgbox_text", Flags).GetValue(open)))
                open.Close()
            End If
        Next
        For Each dlg As FileDialog In {Form().OpenFileDialog1, Form().SaveFileDialog1}
            Dim box = CType(GetType(CommonDialog).GetField("form", Flags).GetValue(dlg), Form)
            If box IsNot Nothing AndAlso box.Visible Then
                Dim name As String = If(answers.Count > 0, answers.Dequeue(), Nothing) ' none asked for: Cancel
                If name IsNot Nothing Then GetType(FileDialog).GetField("fileNameComboBox", Flags).GetValue(dlg).Text = name
                CType(GetType(FileDialog).GetField(If(name Is Nothing, "cancelButton", "openSaveButton"), Flags).GetValue(dlg), Button).PerformClick()
            End If
        Next
    End Sub

    Function Run(name As String, ParamArray args() As Object) As Object
        Dim f As Form1 = Form()
        Dim m As MethodInfo = GetType(Form1).GetMethods(Flags).First(Function(x) x.Name = name AndAlso x.GetParameters().Length = args.Length AndAlso
            x.GetParameters().Zip(args, Function(p, a) a Is Nothing OrElse p.ParameterType.IsInstanceOfType(a)).All(Function(ok) ok))
        Try
            Return m.Invoke(f, args)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    Function GetF(name As String) As Object
        Return GetType(Form1).GetField(name, Flags).GetValue(Form())
    End Function

    Sub SetF(name As String, value As Object)
        GetType(Form1).GetField(name, Flags).SetValue(Form(), value)
    End Sub

    ''' <summary>
    ''' Drops what an earlier test left pending (unsaved changes, open panels, explore mode,
    ''' long listing), as if the user had saved and closed the panels.
    ''' </summary>
    Sub Settle()
        For Each flag In {"dsk_change", "dsk_change1", "sluiten", "NwPc", "NwTi", "Explore", "move1", "Lbl_Mouse"}
            SetF(flag, False)
        Next
        Form().CheckBox1.Checked = False
        Run("mkHide")
        Answer()
    End Sub

    ''' <summary>Clicks menu label n the way a mouse button coming up on it does.</summary>
    Sub ClickLabel(n As Integer)
        Form()
        Run("Label0_MouseUp", Module1.lbl(n), New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
    End Sub

    ''' <summary>The numbers of the menu labels that are enabled.</summary>
    Function EnabledLabels() As Integer()
        Form()
        Return Enumerable.Range(0, 17).Where(Function(n) Module1.lbl(n).Enabled).ToArray()
    End Function

    Function Items(list As ListBox) As List(Of String)
        Return list.Items.Cast(Of Object).Select(Function(o) o.ToString()).ToList()
    End Function

    Function TempFile(name As String) As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "wa2tests")
        System.IO.Directory.CreateDirectory(dir)
        Return Path.Combine(dir, name)
    End Function

    ''' <summary>
    ''' A TI sector image of <paramref name="sectors"/> sectors holding a P-code volume (directory
    ''' at byte 1024, its copy at 3072 with <paramref name="dup"/>) with the files laid one after
    ''' another from the first free block, each after its Gap of empty blocks.
    ''' </summary>
    Function PcodeImage(volume As String, files() As PFile, Optional sectors As Integer = 720, Optional dup As Boolean = False) As Byte()
        Dim b(sectors * 256 - 1) As Byte
        TiHeader(b, "TIDISK", sectors)
        Dim blk As Integer = If(dup, 10, 6)
        b(1027) = CByte(blk)
        PutName(b, 1030, volume)
        PutWord(b, 1038, sectors \ 2)
        b(1041) = CByte(files.Length)
        b(1044) = 50 : b(1045) = 193
        For n = 0 To files.Length - 1
            Dim e As Integer = 1024 + (n + 1) * 26
            Dim f As PFile = files(n)
            blk += f.Gap
            PutWord(b, e, blk) : PutWord(b, e + 2, blk + f.Blocks)
            b(e + 5) = f.Kind
            PutName(b, e + 6, f.Name)
            b(e + 22) = 2 : b(e + 24) = 50 : b(e + 25) = 193
            Array.Copy(f.Data, 0, b, blk * 512, f.Data.Length)
            blk += f.Blocks
        Next
        If dup Then Array.Copy(b, 1024, b, 3072, 26 * (files.Length + 1))
        Return b
    End Function

    ''' <summary>A 720-sector TI disk whose files have their FDR from sector 2 and data from 34 on.</summary>
    Function TiImage(name As String, ParamArray files() As PFile) As Byte()
        Dim b(184319) As Byte
        TiHeader(b, name, 720)
        Dim data As Integer = 34
        For n = 0 To files.Length - 1
            PutWord(b, 256 + n * 2, 2 + n)
            Dim fdr As Integer = (2 + n) * 256
            PutTiName(b, fdr, files(n).Name)
            b(fdr + 12) = files(n).Kind
            PutWord(b, fdr + 14, files(n).Blocks)
            Dim last As Integer = files(n).Blocks - 1
            b(fdr + 28) = CByte(data And 255) : b(fdr + 29) = CByte((data >> 8) Or ((last And 15) << 4)) : b(fdr + 30) = CByte(last >> 4)
            data += files(n).Blocks
        Next
        Return b
    End Function

    Private Sub TiHeader(b() As Byte, name As String, sectors As Integer)
        PutTiName(b, 0, name)
        PutWord(b, 10, sectors)
        b(12) = CByte(If(sectors > 720, 18, 9)) : b(13) = 68 : b(14) = 83 : b(15) = 75 : b(16) = 32 : b(17) = 40
        b(18) = 2 : b(19) = CByte(If(sectors > 720, 2, 1))
    End Sub

    ''' <summary>A TI name: ten bytes, padded with spaces.</summary>
    Private Sub PutTiName(b() As Byte, at As Integer, name As String)
        For i = 0 To 9 : b(at + i) = CByte(AscW((name & "          ")(i))) : Next
    End Sub

    Sub PutWord(b() As Byte, at As Integer, w As Integer)
        b(at) = CByte(w >> 8) : b(at + 1) = CByte(w And 255)
    End Sub

    Private Sub PutName(b() As Byte, at As Integer, name As String)
        b(at) = CByte(name.Length)
        For i = 0 To name.Length - 1 : b(at + 1 + i) = CByte(AscW(name(i))) : Next
    End Sub

    ''' <summary>
    ''' Right-clicks row <paramref name="row"/> of the P-code listing (ListBox1_MouseDown) and
    ''' picks item <paramref name="item"/> of the menu it fills (ListBox3_SelectedIndexChanged).
    ''' </summary>
    Sub FileMenu(row As Integer, item As Integer)
        Dim f As Form1 = Form()
        Dim r As Drawing.Rectangle = f.ListBox1.GetItemRectangle(row)
        Run("ListBox1_MouseDown", f.ListBox1, New MouseEventArgs(MouseButtons.Right, 1, r.X + 5, r.Y + 2, 0))
        f.ListBox3.SelectedIndex = item
    End Sub

    ''' <summary>Writes a P-code image with these files and reloads it.</summary>
    Sub Open(name As String, ParamArray files() As PFile)
        Reload(name, PcodeImage("WORK", files))
    End Sub

    ''' <summary>Writes the image as if opened before and clicks Reload.</summary>
    Sub Reload(name As String, image() As Byte)
        Dim img As String = TempFile(name)
        File.WriteAllBytes(img, image)
        SetF("geopendfile", img)
        ClickLabel(15)
    End Sub

    ''' <summary>A TEXT file's blocks: two header blocks, then the lines in pages of 1024 bytes.</summary>
    Function PText(ParamArray lines() As String) As Byte()
        Dim b As New List(Of Byte)(New Byte(1023) {})
        For Each l In lines
            Dim t As String = l.TrimStart(" "c)
            b.Add(16) : b.Add(CByte(32 + l.Length - t.Length)) : b.AddRange(Bytes(t)) : b.Add(13)
        Next
        Do While b.Count Mod 1024 <> 0 : b.Add(0) : Loop
        Return b.ToArray()
    End Function

    ''' <summary>
    ''' Makes the folder the start command makes, with both names of the Notepad stand-in, and
    ''' puts it first on PATH; the stand-in runs <paramref name="editor"/> on the file.
    ''' </summary>
    Sub NotepadStandIn(editor As String)
        Dim root As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(root, "stubs", "notepad")) : root = Path.GetDirectoryName(root.TrimEnd("/"c)) : Loop
        Dim tools As String = TempFile("notepad")
        System.IO.Directory.CreateDirectory(Path.Combine(tools, "c:", "windows"))
        For Each name In {"c:\\windows\\notepad.exe", "c:/windows/notepad.exe"}
            Process.Start("ln", "-sf " & Path.Combine(root, "stubs", "notepad") & " " & tools & "/" & name).WaitForExit()
        Next
        Dim paths As String = Environment.GetEnvironmentVariable("PATH")
        If Not paths.StartsWith(tools) Then Environment.SetEnvironmentVariable("PATH", tools & ":" & paths)
        Environment.SetEnvironmentVariable("VISUAL", editor)
    End Sub

    ''' <summary>The disk image in memory.</summary>
    Function Disk() As Byte()
        Return CType(GetF("buff"), Byte())
    End Function

    Function Word(b() As Byte, at As Integer) As Integer
        Return b(at) * 256 + b(at + 1)
    End Function

    ''' <summary>First block, end block and kind of the directory entry named so, or Nothing.</summary>
    Function Entry(name As String) As Integer()
        Dim b() As Byte = Disk()
        For n = 1 To Word(b, 1040)
            Dim e As Integer = 1024 + n * 26
            If System.Text.Encoding.ASCII.GetString(b, e + 7, b(e + 6)) = name Then Return {Word(b, e), Word(b, e + 2), b(e + 5)}
        Next
        Return Nothing
    End Function

    Function Bytes(s As String) As Byte()
        Return System.Text.Encoding.ASCII.GetBytes(s)
    End Function
End Module

''' <summary>Each test starts from a settled main window.</summary>
Public MustInherit Class FormTest
    Sub New()
        Ui.Settle()
    End Sub
End Class

''' <summary>A file for the test images: Blocks are sectors on a TI disk, Kind its status byte there.</summary>
Public Class PFile
    Public Name As String, Kind As Byte, Blocks As Integer, Data As Byte(), Gap As Integer
    Sub New(name As String, kind As Byte, blocks As Integer, data As Byte())
        Me.Name = name : Me.Kind = kind : Me.Blocks = blocks : Me.Data = data
    End Sub
End Class
