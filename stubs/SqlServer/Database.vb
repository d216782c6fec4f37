' SQL Server stand-in: the SQLite database behind it. A fresh one is built from database/ at the
' repository root (tables/, views/, data/: SQLite scripts run in name order) unless the command
' line names a database file that exists; procedures/ holds one stored procedure per file.
Imports Mono.Data.Sqlite

Friend Module Database
    Private _file As String
    Private ReadOnly _procedures As New Dictionary(Of String, StoredProcedure)(StringComparer.OrdinalIgnoreCase)

    Public Sub Open(ByVal dbFile As String)
        Functions.Register()
        Dim folder As String = FindFolder()
        _file = If(dbFile, Path.Combine(Path.GetTempPath(), "sqlserver-" & Guid.NewGuid().ToString("N") & ".db"))
        ' Without a file name the database is a temporary file, deleted with its -wal and -shm
        ' files at process exit, so unlike SQL Server nothing survives a restart.
        If dbFile Is Nothing Then AddHandler AppDomain.CurrentDomain.ProcessExit, Sub() DeleteFiles()
        If Not File.Exists(_file) Then
            Using conn As SqliteConnection = Connect()
                Using cmd As New SqliteCommand("PRAGMA journal_mode=WAL", conn)
                    cmd.ExecuteNonQuery()
                End Using
                For Each part As String In {"tables", "views", "data"}
                    If Not Directory.Exists(Path.Combine(folder, part)) Then Continue For
                    Dim files As String() = Directory.GetFiles(Path.Combine(folder, part), "*.sql")
                    Array.Sort(files, StringComparer.Ordinal)
                    For Each f As String In files
                        Try
                            Using cmd As New SqliteCommand(File.ReadAllText(f), conn)
                                cmd.ExecuteNonQuery()
                            End Using
                        Catch ex As Exception
                            Throw New InvalidDataException(f & ": " & ex.Message, ex)
                        End Try
                    Next
                Next
            End Using
        End If
        If Directory.Exists(Path.Combine(folder, "procedures")) Then
            For Each f As String In Directory.GetFiles(Path.Combine(folder, "procedures"), "*.sql")
                Dim p As New StoredProcedure(f)
                _procedures(p.Name) = p
            Next
        End If
    End Sub

    Private Sub DeleteFiles()
        For Each f As String In {_file, _file & "-wal", _file & "-shm"}
            If File.Exists(f) Then File.Delete(f)
        Next
    End Sub

    ''' <summary>database/ beside or above the program, or above the current directory.</summary>
    Private Function FindFolder() As String
        For Each start As String In {AppDomain.CurrentDomain.BaseDirectory, Environment.CurrentDirectory}
            Dim d As DirectoryInfo = New DirectoryInfo(start)
            While d IsNot Nothing
                If Directory.Exists(Path.Combine(d.FullName, "database", "tables")) Then Return Path.Combine(d.FullName, "database")
                d = d.Parent
            End While
        Next
        Throw New DirectoryNotFoundException("database/ not found above " & AppDomain.CurrentDomain.BaseDirectory)
    End Function

    Public Function Connect() As SqliteConnection
        Dim conn As New SqliteConnection("Data Source=" & _file & ";Version=3;")
        conn.Open()
        Using cmd As New SqliteCommand("PRAGMA busy_timeout=10000", conn)
            cmd.ExecuteNonQuery()
        End Using
        Return conn
    End Function

    Public Function FindProcedure(ByVal name As String) As StoredProcedure
        Dim key As String = name.Replace("[", "").Replace("]", "")
        ' Only a dbo. prefix is dropped; a name with another schema or a database part, which SQL
        ' Server resolves, is not found here.
        If key.StartsWith("dbo.", StringComparison.OrdinalIgnoreCase) Then key = key.Substring(4)
        Dim p As StoredProcedure = Nothing
        If Not _procedures.TryGetValue(key, p) Then Throw New SqlError(2812, "Could not find stored procedure '" & name & "'.")
        Return p
    End Function
End Module
