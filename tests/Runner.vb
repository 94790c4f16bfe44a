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
