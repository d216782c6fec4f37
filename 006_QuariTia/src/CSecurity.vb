' Exposes licensing checks to COM and .NET callers. Three methods query a hardware key through
' CHASPSecurity, and one reads an encrypted option row from the database. Each key method creates
' a fresh CHASPSecurity and passes it the trimmed key string. IsG2Key and IsDBIAvailable then read
' one character of the returned text, so no state is kept between calls. InitializeKey and
' IsGlobalDBIAvailable turn any exception into False, while IsG2Key and IsDBIAvailable log and
' rethrow.
#Region "Imports"

Imports EllaNex

#End Region

''' <summary>
''' AutoDispatch exposes the public methods to COM clients through late-bound IDispatch calls only.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDispatch)> _
Public Class CSecurity

#Region "   Class level variables"
    Private _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(CSecurity))
#End Region

#Region "   Public methods"

    ''*********************************************************************************
    ''    Description      :  Initialize the HASP Key.
    ''     Returns              :  Boolean : true if HASP Key is initialized successfully.
    ''**********************************************************************************

    Public Function InitializeKey(ByVal PRIVARIAKey As String, ByVal PRIVARIAPass1 As Integer, ByVal PRIVARIAPass2 As Integer) As Boolean
        Dim objHASPSecutiry As CHASPSecurity = Nothing
        Dim CheckKey As String = ""
        Dim Status As Boolean = False

        Try
            objHASPSecutiry = New CHASPSecurity
            ' The trimmed key is passed to CheckForHASP and its result is returned directly. A
            ' Nothing key makes Trim throw, which the catch below turns into False like any other
            ' error.
            Status = objHASPSecutiry.CheckForHASP(PRIVARIAKey.Trim())

            Return Status
        Catch ex As Exception
            _log.Error("An error occurred while Initializing HASP Key.", ex)
            Return False
        Finally
            objHASPSecutiry = Nothing
        End Try
    End Function

    ''*********************************************************************************
    ''    Description      :  check if the key type is G2 key
    ''     Returns              :  Boolean : true if the key is a G2 key
    ''**********************************************************************************

    Public Function IsG2Key(ByVal PRIVARIAKey As String, ByVal PRIVARIAPass1 As Integer, ByVal PRIVARIAPass2 As Integer) As Boolean
        Dim objHASPSecutiry As CHASPSecurity = Nothing
        Dim CheckKey As String = ""

        Try
            objHASPSecutiry = New CHASPSecurity
            ' Reads address 5 of the key; the text is trimmed so the type digit sits at a fixed
            ' index.
            CheckKey = objHASPSecutiry.ReadHASPAddr(5, True, PRIVARIAKey.Trim(), PRIVARIAPass1, PRIVARIAPass2)
            CheckKey = CheckKey.Trim()
            ' The fourth character must be a decimal digit, which is compared with the
            ' PELTETIXSetting values; only Mdig2 counts as a G2 key. A read of "ABC2" uses the
            ' digit 2. A shorter string or a non-digit throws, and that exception is logged and
            ' rethrown.
            Select Case Convert.ToInt32(CheckKey.Substring(3, 1))
                Case CHASPSecurity.PELTETIXSetting.Mdice
                    _log.Warn("DMCe Key")
                    Return False
                Case CHASPSecurity.PELTETIXSetting.PostalConsultant
                    _log.Warn("Postal Consultant (G1)")
                    Return False
                Case CHASPSecurity.PELTETIXSetting.Mdig2
                    _log.Debug("G2 Key")
                    Return True
                Case CHASPSecurity.PELTETIXSetting.PostalManager
                    _log.Warn("Postal Manager Key")
                    Return False
                Case Else
                    _log.Warn("Unknown Key Type")
                    Return False
            End Select
        Catch ex As Exception
            _log.Error("An error has occurred while checking Key Type.", ex)
            Throw
        Finally
            objHASPSecutiry = Nothing
        End Try
    End Function

    ''*********************************************************************************
    ''    Description      :  Check if Database Integration Option is available
    ''     Returns              :  Boolean : true if the option is available on the system
    ''**********************************************************************************

    Public Function IsDBIAvailable(ByVal PRIVARIAKey As String, ByVal PRIVARIAPass1 As Integer, ByVal PRIVARIAPass2 As Integer) As Boolean
        Dim objHASPSecutiry As CHASPSecurity = Nothing
        Dim CheckKey As String = ""

        Try
            objHASPSecutiry = New CHASPSecurity

            ' Address 14 holds the option flag, again as the fourth character after trimming.
            CheckKey = objHASPSecutiry.ReadHASPAddr(14, True, PRIVARIAKey.Trim(), PRIVARIAPass1, PRIVARIAPass2)
            CheckKey = CheckKey.Trim()
            ' The character is compared as text, so only an upper-case F or 0 means unavailable
            ' and 1 means available. Any other character, including a lower-case f, returns False
            ' as undetermined. Fewer than four characters makes Substring throw, and that
            ' exception is rethrown.
            Select Case CheckKey.Substring(3, 1)
                Case "F", "0"
                    _log.Warn("DBI option not available on key.")
                    Return False
                Case "1"
                    _log.Debug("DBI option available on key.")
                    Return True
                Case Else
                    _log.Warn("Unable to determine if DBI option is available.")
                    Return False
            End Select
        Catch ex As Exception
            _log.Error("An error has occurred while checking if DBI is available on this system.", ex)
            Throw
        Finally
            objHASPSecutiry = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads the option row with G2_Option_SI = 4, decrypts its G2_Data_VC value and checks the
    ''' second '^'-separated field. Any failure is logged and reported as False rather than thrown,
    ''' such as a decryption error or a value without '^'.
    ''' </summary>
    Public Function IsGlobalDBIAvailable() As Boolean
        Dim CheckKey As String
        Dim dt As DataTable
        Dim encryption As CEncryption = Nothing
        Dim sd As CServerData = Nothing

        dt = Nothing
        CheckKey = ""

        Try
            sd = New CServerData(True, "")
            dt = sd.GetDataTable("SELECT * FROM G2_Options_T WHERE G2_Option_SI = 4")
            If dt.Rows.Count > 0 Then
                encryption = New CEncryption
                ' Only the first returned row is used, and the decrypted text is trimmed before
                ' splitting.
                CheckKey = encryption.DecryptData(dt.Rows(0)("G2_Data_VC")).Trim()

                Dim tmpAry() As String = CheckKey.Split("^"c)

                ' The field is trimmed and upper-cased before comparing, so a decrypted value of
                ' "abc^ l" yields " l" and counts as available.
                If tmpAry(1).ToUpper.Trim = "L" Then
                    _log.Debug("Global DBI is available.")
                    Return True
                Else
                    _log.Debug("Global DBI is NOT available.")
                End If
            Else
                _log.Debug("No rows returned from G2_Options_T.")
            End If

            Return False
        Catch ex As Exception
            _log.Error("An error has occurred while checking if Global DBI is available on this system.", ex)
            Return False
        Finally
            If Not dt Is Nothing Then
                dt.Dispose()
                dt = Nothing
            End If
            encryption = Nothing
            sd = Nothing
        End Try
    End Function

#End Region

End Class
