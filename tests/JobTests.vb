Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports Xunit

' Runs the built UCTOFTP2.exe under mono the way the accounting program starts it (DISPLAY from xvfb-run).
Public Class JobTests
    Implements IDisposable
    ''' <summary>
    ''' Four directories above the test binaries' folder; Built expects the src and stubs project
    ''' folders directly beneath it.
    ''' </summary>
    Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "../../../.."))
    ''' <summary>
    ''' A new temporary folder for each test instance; every process started through Mono runs in
    ''' it, so aktftp.log is written here.
    ''' </summary>
    ReadOnly Work As String = Directory.CreateTempSubdirectory("uctoftp2").FullName
    ''' <summary>
    ''' The {wwww} folder inside Work, where UCTOFTP2 is expected to save aktftp.exe.
    ''' </summary>
    ReadOnly Wwww As String = Directory.CreateDirectory(Path.Combine(Work, "{wwww}")).FullName

    Sub Dispose() Implements IDisposable.Dispose
        ' Recursive delete, which also removes downloaded files and the log.
        Directory.Delete(Work, True)
    End Sub

    Shared Function Built(project As String, name As String) As String
        Return Path.Combine(Root, project, "bin/Debug/net48", name)
    End Function

    ''' <summary>
    ''' MONO_IOMAP=all lets mono resolve Windows-style paths such as {wwww}\aktftp.exe; an empty
    ''' proxy is the default.
    ''' </summary>
    Function Mono(exe As String, args As String, Optional proxy As String = "") As Process
        Dim info As New ProcessStartInfo("mono", """" & exe & """ " & args) With {.WorkingDirectory = Work}
        info.Environment("MONO_IOMAP") = "all"
        info.Environment("http_proxy") = proxy
        Return Process.Start(info)
    End Function

    ''' <summary>
    ''' Returns the trimmed standard output, which is empty when a search finds no window.
    ''' </summary>
    Shared Function Xdotool(args As String) As String
        Using p As Process = Process.Start(New ProcessStartInfo("xdotool", args) With {.RedirectStandardOutput = True, .RedirectStandardError = True})
            Dim output As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return output.Trim()
        End Using
    End Function

    <Fact>
    Sub NoArgumentsShowsErrorMessageAndExitsWithZero()
        Using program As Process = Mono(Built("src", "UCTOFTP2.exe"), "")
            Assert.True(AnswerMessageBox(program), "no message box titled UCTOFTP2 appeared")
            Assert.Equal(0, program.ExitCode)
            ' A run without arguments must leave {wwww} empty.
            Assert.Empty(Directory.GetFileSystemEntries(Wwww))
        End Using
    End Sub

    ' Presses Return on the message box titled UCTOFTP2 until the program ends, or ends it after 60 s; tells whether the box appeared.
    Shared Function AnswerMessageBox(program As Process) As Boolean
        Dim shown As Boolean = False
        Dim deadline As Date = Date.Now.AddSeconds(60)
        Do Until program.WaitForExit(500) OrElse Date.Now > deadline
            ' A search can list several window ids, one per line; only the first gets the key.
            Dim window As String = Xdotool("search --name UCTOFTP2").Split(CChar(vbLf))(0)
            If window <> "" Then
                shown = True
                Xdotool("key --window " & window & " Return")
            End If
        Loop
        ' Kill(True) also ends child processes.
        If Not program.HasExited Then program.Kill(True)
        program.WaitForExit()
        Return shown
    End Function

    <Fact>
    Sub DownloadSavesStartsUpdateAndExitsWithOne()
        ' The server maps URL paths onto Work/www, so this file is served at
        ' /DOWNLOAD/2025/aktftp.exe.
        Dim served As String = Directory.CreateDirectory(Path.Combine(Work, "www/DOWNLOAD/2025")).FullName
        Dim update As Byte() = File.ReadAllBytes(Built("stubs/aktftp", "aktftp.exe"))
        File.WriteAllBytes(Path.Combine(served, "aktftp.exe"), update)
        ' The placeholder has update.Length + 1001 zero bytes, so the later equality check proves
        ' it was replaced, not appended to.
        File.WriteAllBytes(Path.Combine(Wwww, "aktftp.exe"), New Byte(update.Length + 1000) {})
        ' Port 0 makes the system choose a free port; the listener is stopped so the server can
        ' bind it.
        Dim free As New TcpListener(IPAddress.Loopback, 0)
        free.Start()
        Dim port As Integer = CType(free.LocalEndpoint, IPEndPoint).Port
        free.Stop()
        Using server As Process = Mono(Built("stubs/UpdateServer", "UpdateServer.exe"), """" & Path.Combine(Work, "www") & """ " & port)
            Try
                ' The download must not start before the server accepts connections.
                Within(30, Function() Listening(port))
                Using program As Process = Mono(Built("src", "UCTOFTP2.exe"), "2025/ " & update.Length, "http://127.0.0.1:" & port)
                    Dim ended As Boolean = program.WaitForExit(60000)
                    If Not ended Then program.Kill(True)
                    Assert.True(ended, "UCTOFTP2 did not end")
                    ' The expected exit code after a successful download and start is 1.
                    Assert.Equal(1, program.ExitCode)
                End Using
                Assert.Equal(update, File.ReadAllBytes(Path.Combine(Wwww, "aktftp.exe")))
                Assert.True(Within(30, Function() File.Exists(Path.Combine(Work, "aktftp.log"))), "aktftp.exe was not started")
                ' Without {wwww}, saving must fail, and the program must show a message and exit
                ' with 0.
                Directory.Delete(Wwww, True)
                Using program As Process = Mono(Built("src", "UCTOFTP2.exe"), "2025/ " & update.Length, "http://127.0.0.1:" & port)
                    Assert.True(AnswerMessageBox(program), "no error message when {wwww}\aktftp.exe can't be saved")
                    Assert.Equal(0, program.ExitCode)
                End Using
            Finally
                ' This runs even when an assertion fails, so the server never outlives the test.
                server.Kill(True)
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Polls every 200 ms and returns a final check, so a condition met exactly at the deadline
    ''' still counts.
    ''' </summary>
    Shared Function Within(seconds As Integer, condition As Func(Of Boolean)) As Boolean
        Dim deadline As Date = Date.Now.AddSeconds(seconds)
        Do Until condition() OrElse Date.Now > deadline
            Threading.Thread.Sleep(200)
        Loop
        Return condition()
    End Function

    Shared Function Listening(port As Integer) As Boolean
        Try
            Using client As New TcpClient("127.0.0.1", port)
                Return True
            End Using
        Catch ex As SocketException
            ' A refused connection means the server is not listening yet.
            Return False
        End Try
    End Function
End Class
