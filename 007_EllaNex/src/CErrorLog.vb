Imports System.IO

Class CErrorLog

    ''' <summary>
    ''' An entry is appended only when the log directory already exists; the directory is never
    ''' created. Any failure is swallowed, so logging cannot throw into the caller.
    ''' </summary>
    Public Sub ErrorMsgLog(ByVal strFunction As String, ByVal strModule As String, ByVal strMessage As String, ByVal strStackTrace As String)
        Try
            If Not Directory.Exists("C:\PRIVARIA Intl\ErrorLog\G2\") Then
                Exit Sub
            End If

            Dim strOutput As String
            ' Now is formatted with the current culture's date and time settings.
            strOutput = "-----------------------------------------------" & vbNewLine & "Date: " & Now & vbNewLine & "Function: " & strFunction & vbNewLine & "Module: " & strModule & vbNewLine & _
            "Message: " & strMessage & vbNewLine & "Trace: " & strStackTrace & vbNewLine
            Using logWriter As StreamWriter = File.AppendText("C:\PRIVARIA Intl\ErrorLog\G2\Error.txt")
                logWriter.Write(strOutput)
                logWriter.Flush()
                logWriter.Close()
            End Using
        Catch ex As Exception
            'Eat up all the errors.
        End Try
    End Sub

End Class
