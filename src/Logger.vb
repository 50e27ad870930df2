''' <summary>
''' Appends each error to ErrorLog.txt in the program's folder as a timestamped title line, the
''' message, the stack trace, then a blank line.
''' </summary>
Public Module Logger
    Public Sub WriteToErrorLog(ByVal Msg As String, ByVal Ttl As String, ByVal StackTrace As String)
        Dim Txt As String = String.Format("{0:yyyy-MM-dd HH:mm:ss} {1}{4}{2}{4}{3}{4}{4}", Now, Ttl, Msg, StackTrace, vbCrLf)

        My.Computer.FileSystem.WriteAllText(IO.Path.Combine(My.Application.Info.DirectoryPath, "ErrorLog.txt"), Txt, True)
    End Sub
End Module
