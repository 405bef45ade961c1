Imports System.Net
Imports System.IO

''' <summary>
''' Form that downloads one executable over HTTP into memory, saves it to a fixed local path, starts
''' it and closes the application.
''' </summary>
Public Class UCTOFTP
    Const ERRMSG As String = "Aktualizaci se nepodařilo stáhnout, zkuste to znovu později."

    Const PATHDOWNLOADDIR As String = "http://www.updates.example/DOWNLOAD/"
    Const DOWNLOADNAME As String = "aktftp.exe"
    Const PATHRESULTDIR As String = "{wwww}\"

    Dim fileForDownload As String
    Dim downloadSize As Integer
    Dim fileForResult As String = PATHRESULTDIR & DOWNLOADNAME
    Dim outputBytes() As Byte = {}
    Dim someErr As Boolean = False
    Dim setExitCode As Boolean


    ''' <summary>
    ''' Everything runs synchronously while the form loads. Exit code 1 is set only after the
    ''' downloaded file was written and started.
    ''' </summary>
    Private Sub UCTOFTP_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Show()
        MainProgram()
        If setExitCode Then Environment.ExitCode = 1
        Application.Exit()
    End Sub

    Private Sub MainProgram()
        Try
            Dim commArgs As String() = Environment.GetCommandLineArgs()
            ' Argument 1 is placed between the base URL and the file name, and argument 2 is the
            ' expected size in bytes. A missing argument or a non-numeric size throws, and the
            ' catch below turns that into the error message.
            fileForDownload = PATHDOWNLOADDIR & commArgs(1) & DOWNLOADNAME
            downloadSize = CInt(commArgs(2))
            FetchDataFromWeb()
        Catch ex As Exception
            someErr = True
        Finally
            Try
                ' Any earlier copy is deleted even when the download failed.
                If My.Computer.FileSystem.FileExists(fileForResult) Then
                    My.Computer.FileSystem.DeleteFile(fileForResult)
                End If
                If someErr = False Then
                    WriteOutput()
                    Process.Start(fileForResult)
                    setExitCode = True
                End If
            Catch ex As Exception
                someErr = True
            End Try
            ' Either catch can set someErr, so one message covers both download and write/start
            ' failures.
            If someErr = True Then
                MsgBox(ERRMSG, MsgBoxStyle.ApplicationModal + MsgBoxStyle.Information, "HLÁŠENÍ PROGRAMU UCTOFTP2...")
            End If
        End Try
    End Sub

    Public Sub FetchDataFromWeb()
        Dim request As WebRequest = WebRequest.Create(fileForDownload)
        Using response As HttpWebResponse = CType(request.GetResponse(), HttpWebResponse)
            Using responseStream As Stream = response.GetResponseStream()
                Using outputStream As New MemoryStream()
                    ' On any other status, outputBytes keeps its empty initial value.
                    If response.StatusCode = HttpStatusCode.OK Then

                        Dim buffer(4096) As Byte
                        Dim bytesRead As Integer
                        Do
                            ' For example, 2048 of 8192 bytes shows 25%. With a size of 0, the
                            ' division gives NaN or infinity, CInt throws, and the caller reports
                            ' an error.
                            infoDownload.Text = String.Format("Stahuji aktualizační program: {0}%", CInt((outputStream.Length / downloadSize) * 100))
                            ' The loop runs on the UI thread, so DoEvents lets the label repaint.
                            Application.DoEvents()
                            bytesRead = responseStream.Read(buffer, 0, 4096)
                            If bytesRead > 0 Then
                                outputStream.Write(buffer, 0, bytesRead)
                            End If
                        Loop While bytesRead > 0

                        outputBytes = outputStream.ToArray()
                    End If
                End Using
            End Using
        End Using
    End Sub

    Public Sub WriteOutput()
        ' False overwrites rather than appends.
        My.Computer.FileSystem.WriteAllBytes(fileForResult, outputBytes, False)
    End Sub
End Class
