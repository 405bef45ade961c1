' Stand-in for the update program aktftp.exe that UCTOFTP2 downloads and starts: it only notes that it was started.
Module Program
    Sub Main()
        IO.File.AppendAllText("aktftp.log", "aktftp started" & Environment.NewLine)
    End Sub
End Module
