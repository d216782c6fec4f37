' Reads a connection string from an INI file, decrypting it when it lacks the text "Data Source",
' and copies catalog, server and credentials onto the caller's object. A path passed in is
' remembered in _connFilePath, so later calls with no path reuse it. With neither, the fixed
' default path is read.
Imports log4net.Config

Module MGlobal
    ' The INI path last handed to CMDI or CProfile; the classes that open their own connection with
    ' no path (CScripting, CTranslation, CMapping, CConnectionMgr, CExisting, CSecurity) read it too.
    Private _connFilePath As String = ""

    Public Const FRIENDLY_MESSAGE As String = "An error has occurred while processing your request." & ControlChars.CrLf & _
              "Please try again or check the event viewer for additional information."

    ''' <summary>
    ''' localData is late-bound, so each property it is given is resolved at run time. Returns True
    ''' on success; any exception is rethrown after the streams are closed.
    ''' </summary>
    Public Function EstablishG2Connection(ByRef localData As Object, Optional connFilePath As String = "") As Boolean
        Dim MCMG2IniFile As String = "C:\MCMG2\MCMG2.INI"
        Dim MCMG2FileStream As System.IO.FileStream = Nothing
        Dim MCMG2StreamReader As System.IO.StreamReader = Nothing
        Dim UserSQLConnection As String = ""
        Dim UserSQLConnectionParts() As String
        Dim oEncryption As EllaNex.CEncryption

        Try
            'Open MCMG2.INI
            If connFilePath.Trim.Length > 0 Then
                MCMG2IniFile = connFilePath
                _connFilePath = connFilePath
            ElseIf _connFilePath.Length > 0 Then
                MCMG2IniFile = _connFilePath
            End If

            MCMG2FileStream = IO.File.OpenRead(MCMG2IniFile)
            MCMG2StreamReader = New IO.StreamReader(MCMG2FileStream)

            'Establish Connection String for log on CDataSourcePELTETIX
            'And capture User
            UserSQLConnection = MCMG2StreamReader.ReadToEnd

            ' The whole file is one string: plain text is recognised only by this substring, and
            ' anything else is decrypted.
            If Not UserSQLConnection.Contains("Data Source") Then
                oEncryption = New EllaNex.CEncryption
                UserSQLConnection = oEncryption.DecryptData(UserSQLConnection)
            End If


            ' Fields are read by position, not by key. For example, "X;User
            ' ID=u;Password=p;Initial Catalog=c;Data Source=s" takes the Else branch and gives
            ' user u, password p, catalog c and source s. Too few parts raises
            ' IndexOutOfRangeException.
            UserSQLConnectionParts = UserSQLConnection.Split(";"c)

            If UserSQLConnectionParts(1) = "Integrated Security=SSPI" Then
                With localData
                    .Connection_Provider_Type = CInherits.ConnectionType.SQLClient
                    .Connection_SQL_Catalog = UserSQLConnectionParts(3).Replace("Initial Catalog=", Nothing)
                    .Connection_SQL_Data_Source = UserSQLConnectionParts(4).Replace("Data Source=", Nothing)
                    .Connection_SQL_Integrated_Security = True
                    .Connection_SQL_Password = ""
                    .Connection_SQL_User = ""
                End With
            Else
                With localData
                    .Connection_Provider_Type = CInherits.ConnectionType.SQLClient
                    .Connection_SQL_Catalog = UserSQLConnectionParts(4).Replace("Initial Catalog=", Nothing)
                    .Connection_SQL_Data_Source = UserSQLConnectionParts(5).Replace("Data Source=", Nothing)
                    .Connection_SQL_Integrated_Security = False
                    .Connection_SQL_Password = UserSQLConnectionParts(3).Replace("Password=", Nothing)
                    .Connection_SQL_User = UserSQLConnectionParts(2).Replace("User ID=", Nothing)
                End With
            End If
            Return True

        Catch ex As Exception
            Throw
        Finally
            ' Closing the reader also closes the stream it wraps.
            If Not MCMG2StreamReader Is Nothing Then
                MCMG2StreamReader.Close()
                MCMG2StreamReader.Dispose()
            End If
            If Not MCMG2FileStream Is Nothing Then
                MCMG2FileStream.Close()
                MCMG2FileStream.Dispose()
            End If
        End Try
    End Function

End Module
