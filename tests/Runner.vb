''' <summary>
''' Runs one test, named on the command line, in this process; with --list it names them all.
''' tests/run.sh starts each test in a process of its own, so each one meets a fresh program.
''' </summary>
Module Runner
    <AttributeUsage(AttributeTargets.Method)>
    Public Class TestAttribute
        Inherits Attribute
    End Class

    Public Sub Check(ByVal condition As Boolean, ByVal what As String)
        If Not condition Then Throw New Exception("check failed: " & what)
    End Sub

    ''' <summary>
    ''' The main window as the program starts it: its default instance, loaded and shown.
    ''' </summary>
    Public Function StartProgram() As frmMain
        Dim f As frmMain = TestComms.My.MyProject.Forms.frmMain
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    ''' <summary>
    ''' Calls one of the form's own event handlers, as the key, click or edit would.
    ''' </summary>
    Public Sub Raise(ByVal target As Object, ByVal handler As String, Optional ByVal e As EventArgs = Nothing)
        target.GetType().GetMethod(handler, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance).Invoke(target, New Object() {target, If(e, EventArgs.Empty)})
    End Sub

    Public Sub Press(ByVal f As Form, ByVal key As Keys)
        Raise(f, f.Name & "_KeyDown", New KeyEventArgs(key))
    End Sub

    ''' <summary>
    ''' A synthetic test (Ctrl+F5), saved; its file.
    ''' </summary>
    Public Function Synthetic(ByVal f As frmMain) As String
        Answer("OK")
        Press(f, Keys.Control Or Keys.F5)
        Return test._filename
    End Function

    ''' <summary>
    ''' Lets the program run (timers, dialogs) until the condition holds, for at most the seconds given.
    ''' </summary>
    Public Sub WaitFor(ByVal condition As Func(Of Boolean), ByVal seconds As Double, ByVal what As String)
        Dim limit As Date = Now.AddSeconds(seconds)
        Do Until condition()
            If Now > limit Then Throw New Exception("timed out waiting for " & what)
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    ''' <summary>
    ''' Names a run for the stand-in dyno to play: rpm up to top over the seconds given, held, then
    ''' down; lost frames where asked.
    ''' </summary>
    Public Sub DynoRun(ByVal top As Single, Optional ByVal seconds As Double = 3, Optional ByVal lost As Integer = 0)
        Dim lines As New List(Of String)
        Dim up As Integer = CInt(seconds / 0.02)
        For i As Integer = 0 To up - 1
            lines.Add(If(i >= up \ 2 And i < up \ 2 + lost, "lost", Str(top * i / up) & ";3.9"))
        Next
        For i As Integer = 0 To 249
            lines.Add(Str(top) & ";3.9")
        Next
        Dim file As String = IO.Path.GetTempFileName()
        IO.File.WriteAllLines(file, lines)
        Environment.SetEnvironmentVariable("SPVIEW50_RUN", file)
    End Sub

    ''' <summary>
    ''' What a command prints.
    ''' </summary>
    Public Function Run(ByVal command As String, ByVal args As String) As String
        Using p As Process = Process.Start(New ProcessStartInfo(command, args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Return p.StandardOutput.ReadToEnd()
        End Using
    End Function

    ''' <summary>
    ''' The texts of the message boxes answered so far.
    ''' </summary>
    Public Shown As New List(Of String)
    ''' <summary>
    ''' The dialogs answered so far.
    ''' </summary>
    Public Dialogs As New List(Of Form)
    Private ReadOnly answers As New Queue(Of String)
    Private WithEvents dialogTimer As New Timer With {.Interval = 100}

    ''' <summary>
    ''' Answers the next dialogs that open, in turn, as a person would: a message box with its
    ''' button ("Yes", "No", "Cancel", "OK"), a file dialog with "file:" and the path, a folder
    ''' dialog with "folder:" and the name of a folder it shows, a window of the program's with
    ''' "click:" and the name of its button, or "close".
    ''' </summary>
    Public Sub Answer(ByVal ParamArray replies() As String)
        For Each r As String In replies
            answers.Enqueue(r)
        Next
        dialogTimer.Start()
    End Sub

    Private Iterator Function AllControls(ByVal parent As Control) As IEnumerable(Of Control)
        For Each c As Control In parent.Controls
            Yield c
            For Each d As Control In AllControls(c)
                Yield d
            Next
        Next
    End Function

    Private Sub Click(ByVal dialog As Form, ByVal text As String)
        For Each b As Button In AllControls(dialog).OfType(Of Button)()
            If b.Text.Replace("&", "") = text Then b.PerformClick() : Exit Sub
        Next
        Throw New Exception("no button " & text)
    End Sub

    Private Sub dialogTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles dialogTimer.Tick
        If answers.Count = 0 Then dialogTimer.Stop() : Exit Sub
        Dim dialog As Form = Nothing
        For Each f As Form In Application.OpenForms
            If f.Modal And f.Visible Then dialog = f
        Next
        If dialog Is Nothing Then Exit Sub
        If Not Dialogs.Contains(dialog) Then Dialogs.Add(dialog)
        Dim reply As String = answers.Dequeue()
        Dim msg As Reflection.FieldInfo = dialog.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        If msg IsNot Nothing Then
            Shown.Add(CStr(msg.GetValue(dialog)))
            Click(dialog, reply)
        ElseIf reply.StartsWith("file:") Then
            AllControls(dialog).OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = reply.Substring(5)
            Click(dialog, If(AllControls(dialog).OfType(Of Button)().Any(Function(b) b.Text = "Save"), "Save", "Open"))
        ElseIf reply.StartsWith("click:") Then
            AllControls(dialog).OfType(Of Button)().First(Function(c) c.Name = reply.Substring(6)).PerformClick()
        ElseIf reply = "close" Then
            dialog.Close()
        ElseIf reply.StartsWith("folder:") Then
            Dim tree As TreeView = AllControls(dialog).OfType(Of TreeView)().First()
            tree.SelectedNode = FindNode(tree.Nodes, reply.Substring(7))
            Click(dialog, "OK")
        Else
            Click(dialog, reply)
        End If
    End Sub

    Private Function FindNode(ByVal nodes As TreeNodeCollection, ByVal text As String) As TreeNode
        For Each n As TreeNode In nodes
            If n.Text = text Then Return n
            Dim found As TreeNode = FindNode(n.Nodes, text)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    Function Main(ByVal args() As String) As Integer
        Dim tests As New Dictionary(Of String, Reflection.MethodInfo)
        For Each t As Type In GetType(Runner).Assembly.GetTypes()
            For Each m As Reflection.MethodInfo In t.GetMethods()
                If m.GetCustomAttributes(GetType(TestAttribute), False).Length > 0 Then tests(t.Name & "." & m.Name) = m
            Next
        Next
        If args.Length = 0 OrElse args(0) = "--list" Then
            For Each name As String In tests.Keys
                Console.WriteLine(name)
            Next
            Return 0
        End If
        Try
            tests(args(0)).Invoke(Nothing, Nothing)
            Return 0
        Catch ex As Exception
            Console.WriteLine(If(ex.InnerException, ex).ToString())
            Return 1
        End Try
    End Function
End Module
