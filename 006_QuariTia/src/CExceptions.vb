'The class will log all Exceptions into the Event Viwer.
Public Class CExceptions


#Region " Methods "

    Public Sub LogError(ByVal ex As Exception, ByVal eventType As EventLogEntryType, ByVal notifySupervisor As Boolean)

        Dim NewDelegate As New ErrorDelegate(AddressOf LogAndNotify)
        ' BeginInvoke runs LogAndNotify on a thread-pool thread and returns at once. EndInvoke is
        ' never called, so nothing raised there reaches the caller.
        NewDelegate.BeginInvoke(ex, eventType, notifySupervisor, Nothing, NewDelegate)

    End Sub


    Public Delegate Sub ErrorDelegate(ByVal ex As Exception, ByVal eventType As EventLogEntryType, ByVal notifySupervisor As Boolean)

    'logs the error message in the Event Viwer.  If a supervisor is to be notified, then call Notify.
    Private Sub LogAndNotify(ByVal ex As Exception, ByVal eventType As EventLogEntryType, ByVal notifySupervisor As Boolean)

        LogInEventViewer(ex, eventType)

        If notifySupervisor = True Then
            Notify(ex, eventType)
        End If

    End Sub


    'Writes messages to the System Log.
    Private Sub LogInEventViewer(ByVal ex As Exception, ByVal eventType As EventLogEntryType)

        Try

            Dim msg As String = ""

            ' SourceExists and CreateEventSource need administrative rights. Any failure is
            ' swallowed below, and then no entry is written.
            If Not System.Diagnostics.EventLog.SourceExists("MCMG2") Then
                System.Diagnostics.EventLog.CreateEventSource("MCM", "MCMG2")
            End If

            msg = "Message: " & ex.Message & vbCrLf & vbCrLf & "Stack: " & ex.StackTrace

            System.Diagnostics.EventLog.WriteEntry("MCM", msg, eventType, 1000)

        Catch ex2 As Exception
            'catch any errors
        End Try

    End Sub


    Private Sub Notify(ByVal ex As Exception, ByVal eventType As EventLogEntryType)
    End Sub

#End Region

End Class
