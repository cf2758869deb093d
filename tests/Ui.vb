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

    Private Sub AnswerDialogs(sender As Object, e As EventArgs)
        For Each open As Form In Application.OpenForms.Cast(Of Form).ToList()
            If open.GetType().Name = "MessageBoxForm" Then
                Messages.Add(CStr(open.GetType().GetField("msgbox_text", Flags).GetValue(open)))
                open.Close()
            End If
        Next
        For Each dlg As FileDialog In {Form().OpenFileDialog1, Form().SaveFileDialog1}
            Dim box = CType(GetType(CommonDialog).GetField("form", Flags).GetValue(dlg), Form)
            If box IsNot Nothing AndAlso box.Visible AndAlso answers.Count > 0 Then
                Dim name As String = answers.Dequeue()
                If name IsNot Nothing Then GetType(FileDialog).GetField("fileNameComboBox", Flags).GetValue(dlg).Text = name
                CType(GetType(FileDialog).GetField(If(name Is Nothing, "cancelButton", "openSaveButton"), Flags).GetValue(dlg), Button).PerformClick()
            End If
        Next
    End Sub

    Function Run(name As String, ParamArray args() As Object) As Object
        Dim f As Form1 = Form()
        Dim m As MethodInfo = GetType(Form1).GetMethods(Flags).First(Function(x) x.Name = name AndAlso x.GetParameters().Length = args.Length)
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

    ''' <summary>Clicks menu label n the way a mouse button coming up on it does.</summary>
    Sub ClickLabel(n As Integer)
        Form()
        Run("Label0_MouseUp", Module1.lbl(n), New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
    End Sub

    Function Items(list As ListBox) As List(Of String)
        Return list.Items.Cast(Of Object).Select(Function(o) o.ToString()).ToList()
    End Function

    Function TempFile(name As String) As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "wa2tests")
        System.IO.Directory.CreateDirectory(dir)
        Return Path.Combine(dir, name)
    End Function

    ''' <summary>
    ''' A 720-sector TI sector image holding a P-code volume (directory at byte 1024, no
    ''' duplicate) with the given files laid one after another from block 6.
    ''' </summary>
    Function PcodeImage(volume As String, ParamArray files() As PFile) As Byte()
        Dim b(184319) As Byte
        Dim head As String = "TIDISK    "
        For i = 0 To 9 : b(i) = CByte(AscW(head(i))) : Next
        b(10) = 2 : b(11) = 208 : b(12) = 9 : b(13) = 68 : b(14) = 83 : b(15) = 75 : b(16) = 32 : b(17) = 40 : b(18) = 2 : b(19) = 1
        b(1027) = 6
        PutName(b, 1030, volume)
        b(1038) = 1 : b(1039) = 104
        b(1041) = CByte(files.Length)
        b(1044) = 50 : b(1045) = 193
        Dim blk As Integer = 6
        For n = 0 To files.Length - 1
            Dim e As Integer = 1024 + (n + 1) * 26
            Dim f As PFile = files(n)
            b(e) = 0 : b(e + 1) = CByte(blk)
            b(e + 2) = 0 : b(e + 3) = CByte(blk + f.Blocks)
            b(e + 5) = f.Kind
            PutName(b, e + 6, f.Name)
            b(e + 22) = 2 : b(e + 24) = 50 : b(e + 25) = 193
            Array.Copy(f.Data, 0, b, blk * 512, f.Data.Length)
            blk += f.Blocks
        Next
        Return b
    End Function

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

    ''' <summary>Writes a P-code image with these files and reloads it as job 3 does.</summary>
    Sub Open(name As String, ParamArray files() As PFile)
        Dim img As String = TempFile(name)
        File.WriteAllBytes(img, PcodeImage("WORK", files))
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

    Function Bytes(s As String) As Byte()
        Return System.Text.Encoding.ASCII.GetBytes(s)
    End Function
End Module

Public Class PFile
    Public Name As String, Kind As Byte, Blocks As Integer, Data As Byte()
    Sub New(name As String, kind As Byte, blocks As Integer, data As Byte())
        Me.Name = name : Me.Kind = kind : Me.Blocks = blocks : Me.Data = data
    End Sub
End Class
