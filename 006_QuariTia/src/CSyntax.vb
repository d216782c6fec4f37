' Works out which kind of database an ODBC DSN points to by reading the DSN's registry entry,
' first under the current user and then under the local machine, and matching its Driver value
' (plus the FIL value for the shared file-based driver). CheckODBCType runs the detectors in a
' fixed order and stops at the first match. The detector that matches sets one boolean flag, and
' that flag later decides which identifier quote characters GetEnclosingCharacters returns and how
' FormatTableName wraps a table name. The flags start False, and nothing in the class sets them
' back to False, so reusing one instance for several DSNs can leave more than one flag set. The
' iSeries detector and ReadiSeriesConfiguration also capture the DSN's Database value, and the
' provider type and DSN credentials come from the inherited CInherits members.
Imports System.Data.Common
Imports System.Data.Odbc
Imports System.IO
Imports System.Runtime.InteropServices.Marshal
Imports System.Text
Imports log4net
Imports Microsoft.Win32

Public Class CSyntax

    Inherits CInherits
#Region " Class Level Variables "

    ''' <summary>
    ''' Set only by SetOdbcData, which assigns it a factory-created ODBC connection and opens it.
    ''' </summary>
    Private _conn As DbConnection = Nothing
    ''' <summary>
    ''' Stays Nothing until SetOdbcData succeeds, and OdbcCmdBldr returns whatever is here.
    ''' </summary>
    Private _ocmd As OdbcCommandBuilder = Nothing
    Private _log As ILog = LogManager.GetLogger(GetType(CSyntax))

#End Region


#Region " Class Level Properties "

    ''' <summary>
    ''' Filled from the DSN's Database registry value by IsiSeriesAS400 or ReadiSeriesConfiguration.
    ''' It can become Nothing when that value is absent, because CStr of a missing value gives
    ''' Nothing.
    ''' </summary>
    Private _databaseName As String = ""
    ''' <summary>
    ''' One detection flag per database kind. Only the matching Is* method sets its flag to True,
    ''' and GetEnclosingCharacters and FormatTableName read these flags.
    ''' </summary>
    Private _sqlServer As Boolean = False
    Private _access As Boolean = False
    Private _excel As Boolean = False
    Private _text As Boolean = False
    Private _mySQL As Boolean = False
    Private _as400 As Boolean = False
    Private _oracle As Boolean = False

    Public ReadOnly Property iSeriesDatabase() As String
        Get
            Return _databaseName
        End Get
    End Property

    Public ReadOnly Property SQLServerODBC() As Boolean
        Get
            Return _sqlServer
        End Get
    End Property

    Public ReadOnly Property AccessODBC() As Boolean
        Get
            Return _access
        End Get
    End Property

    Public ReadOnly Property ExcelODBC() As Boolean
        Get
            Return _excel
        End Get
    End Property

    Public ReadOnly Property TextODBC() As Boolean
        Get
            Return _text
        End Get
    End Property

    Public ReadOnly Property MySQLODBC() As Boolean
        Get
            Return _mySQL
        End Get
    End Property

    Public ReadOnly Property AS400ODBC() As Boolean
        Get
            Return _as400
        End Get
    End Property

    Public ReadOnly Property OracleODBC() As Boolean
        Get
            Return _oracle
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing unless SetOdbcData has run and succeeded.
    ''' </summary>
    Public ReadOnly Property OdbcCmdBldr() As OdbcCommandBuilder
        Get
            Return _ocmd
        End Get
    End Property

#End Region


#Region " Constructors "

    Public Sub New()

    End Sub

    Public Sub New(ByVal connectionType As ConnectionType)

        Connection_Provider_Type = connectionType

    End Sub

    ''' <summary>
    ''' Runs detection right away, so the flags are ready before GetEnclosingCharacters or
    ''' FormatTableName is called.
    ''' </summary>
    Public Sub New(ByVal dsnName As String, ByVal connectionType As ConnectionType)

        Connection_Provider_Type = connectionType
        CheckODBCType(dsnName)

    End Sub

#End Region


#Region " Public Methods "

    ''' <summary>
    ''' Returns True as soon as one detector recognises the DSN, leaving that detector's flag set.
    ''' Order matters: a DSN whose Jet driver has a FIL containing ACCESS sets _access, and the
    ''' Excel and Text checks never run. The detectors rethrow registry failures as a generic
    ''' exception, and the catch here turns them into False.
    ''' </summary>
    Public Function CheckODBCType(ByVal dsnName As String) As Boolean

        Try

            ' In VB, Nothing compares equal to String.Empty, so a null name also returns False
            ' here.
            If dsnName = String.Empty Then Return False

            If (IsSQLServer(dsnName)) Then

                _log.Debug("SQL Server")
                Return True

            ElseIf IsAccess(dsnName) Then

                _log.Debug("MS Access")
                Return True

            ElseIf IsExcel(dsnName) Then

                _log.Debug("MS Excel")
                Return True

            ElseIf IsText(dsnName) Then

                _log.Debug("Text/CSV")
                Return True

            ElseIf IsMySQL(dsnName) Then

                _log.Debug("MySQL")
                Return True

            ElseIf IsiSeriesAS400(dsnName) Then

                _log.Debug("iSeries")
                Return True

            ElseIf IsOracle(dsnName) Then

                _log.Debug("Oracle")
                Return True

            Else
                ' No detector matched, so no flag was set and the callers fall back to double
                ' quotes.
                Return False

            End If

        Catch ex As Exception

            _log.Error("CSyntax.CheckODBCType", ex)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Returns the quote pair through the ByRef arguments. For ODBC the result depends on the
    ''' detection flags, so CheckODBCType, or the constructor that takes a DSN, must run first. If
    ''' the provider type matches no Case, both arguments keep the values the caller passed in.
    ''' </summary>
    Public Sub GetEnclosingCharacters(ByRef begChar As String, ByRef endChar As String)

        Try

            Select Case Connection_Provider_Type

                Case ConnectionType.Odbc

                    ' Select Case True takes the first flag that is True, so the bracket kinds win
                    ' over MySQL if several flags are set.
                    Select Case True

                        Case _access, _text, _excel

                            begChar = "["
                            endChar = "]"

                        Case _mySQL

                            begChar = "`"
                            endChar = "`"

                        Case Else

                            ' Covers SQL Server, iSeries, Oracle and any DSN that was never
                            ' detected.
                            begChar = Chr(34)
                            endChar = Chr(34)

                    End Select

                ' OLE DB and SqlClient connections always get double quotes, whatever the flags
                ' say.
                Case ConnectionType.OleDB

                    begChar = Chr(34)
                    endChar = Chr(34)

                Case ConnectionType.SQLClient

                    begChar = Chr(34)
                    endChar = Chr(34)

            End Select

        Catch ex As Exception

            _log.Error("CSyntax.GetEnclosingCharacters", ex)

            'throw to allow removal of excess code
            Throw New Exception("An error has occurred while processing your request." & vbCrLf & _
                                     "Please try again or check the event viewer for additional information.")

        End Try

    End Sub

#End Region


#Region " Database Specific Methods "

    ''' <summary>
    ''' Looks for SQLSRV32 or SQLNCLI anywhere in the uppercased Driver value. For example, a Driver
    ''' path ending in sqlsrv32.dll uppercases to contain SQLSRV32 and matches. The other detectors
    ''' use the same two-hive lookup.
    ''' </summary>
    Public Function IsSQLServer(ByVal dsnName As String) As Boolean

        Dim Driver As String = String.Empty
        Dim currentUserRegistryKey As RegistryKey = Nothing
        Dim localMachineRegistryKey As RegistryKey = Nothing
        Dim odbcIniKey As RegistryKey = Nothing
        ' The same relative key is opened under both hives. A Nothing dsnName fails at Trim below
        ' and comes out as the generic exception from the catch.
        Dim dsnRegistryKey As String = "SOFTWARE\ODBC\ODBC.INI\" & dsnName

        Try

            If dsnName.Trim() = String.Empty Then Return False

            ' User DSNs are checked first. If the user entry exists but does not match, the
            ' machine entry with the same name is still checked.
            currentUserRegistryKey = Registry.CurrentUser
            odbcIniKey = currentUserRegistryKey.OpenSubKey(dsnRegistryKey)
            If Not odbcIniKey Is Nothing Then

                Driver = CStr(odbcIniKey.GetValue("Driver"))
                If Not Driver Is Nothing Then

                    If Driver.ToUpper().IndexOf("SQLSRV32") > -1 Or Driver.ToUpper().IndexOf("SQLNCLI") > -1 Then

                        _sqlServer = True
                        Return _sqlServer

                    End If

                End If

            End If

            ' The user key is closed before the variable is reused, so the Finally block only has
            ' to close the last key opened.
            If Not odbcIniKey Is Nothing Then odbcIniKey.Close()
            odbcIniKey = Nothing
            localMachineRegistryKey = Registry.LocalMachine
            odbcIniKey = localMachineRegistryKey.OpenSubKey(dsnRegistryKey)
            If Not odbcIniKey Is Nothing Then

                Driver = CStr(odbcIniKey.GetValue("Driver"))
                If Not Driver Is Nothing Then

                    If Driver.ToUpper().IndexOf("SQLSRV32") > -1 Or Driver.ToUpper().IndexOf("SQLNCLI") > -1 Then

                        _sqlServer = True
                        Return _sqlServer

                    End If

                End If

            End If

            ' Neither hive matched, so _sqlServer keeps its previous value.
            Return False

        Catch ex As Exception

            ' Only the log keeps the real exception. Callers get a generic message, which
            ' CheckODBCType catches and turns into False.
            _log.Error("CSyntax.IsSQLServer", ex)

            'throw to allow removal of excess code
            Throw New Exception("An error has occurred while processing your request." & vbCrLf & _
                                     "Please try again or check the event viewer for additional information.")

        Finally

            ' Each registry handle opened here is closed, on success and on failure alike.
            If Not odbcIniKey Is Nothing Then odbcIniKey.Close()
            If Not currentUserRegistryKey Is Nothing Then currentUserRegistryKey.Close()
            If Not localMachineRegistryKey Is Nothing Then localMachineRegistryKey.Close()

        End Try

    End Function

    ''' <summary>
    ''' The Jet (ODBCJT32) and ACE (ACEODBC) drivers serve several file formats, so a driver match
    ''' alone is not enough and the FIL value must contain ACCESS. For example, FIL "MS Access;"
    ''' matches, while "Excel 8.0;" does not.
    ''' </summary>
    Public Function IsAccess(ByVal dsnName As String) As Boolean

        Dim Driver As String = ""
        Dim currentUserRegistryKey As RegistryKey = Nothing
        Dim localMachineRegistryKey As RegistryKey = Nothing
        Dim odbcIniKey As RegistryKey = Nothing
        Dim dsnRegistryKey As String = "SOFTWARE\ODBC\ODBC.INI\" & dsnName

        Try

            If dsnName.Trim() = "" Then Return False

            ' This named DSN returns True without reading the registry and without setting
            ' _access, so GetEnclosingCharacters will not give it brackets.
            If dsnName.Trim() = "dsnDBISample" Then Return True

            currentUserRegistryKey = Registry.CurrentUser
            odbcIniKey = currentUserRegistryKey.OpenSubKey(dsnRegistryKey)
            If Not odbcIniKey Is Nothing Then

                Driver = CStr(odbcIniKey.GetValue("Driver"))
                If Not Driver Is Nothing Then

                    If Driver.ToUpper().IndexOf("ODBCJT32") > -1 Or Driver.ToUpper().IndexOf("ACEODBC") > -1 Then

                        ' FIL is read only after the driver matched. A missing FIL gives Nothing,
                        ' and the method moves on to the machine hive.
                        Dim fileName As String = CStr(odbcIniKey.GetValue("FIL"))

                        If Not fileName Is Nothing Then

                            If fileName.ToUpper().Contains("ACCESS") Then

                                _access = True
                                Return _access

                            End If

                        End If

                    End If

                End If

            End If

            If Not odbcIniKey Is Nothing Then odbcIniKey.Close()
            odbcIniKey = Nothing
            localMachineRegistryKey = Registry.LocalMachine
            odbcIniKey = localMachineRegistryKey.OpenSubKey(dsnRegistryKey)
            If Not odbcIniKey Is Nothing Then

                Driver = CStr(odbcIniKey.GetValue("Driver"))
                If Not Driver Is Nothing Then

                    If Driver.ToUpper().IndexOf("ODBCJT32") > -1 Or Driver.ToUpper().IndexOf("ACEODBC") > -1 Then

                        Dim fileName As String = CStr(odbcIniKey.GetValue("FIL"))

                        If Not fileName Is Nothing Then

                            If fileName.ToUpper().Contains("ACCESS") Then

                                _access = True
                                Return _access

                            End If

                        End If

                    End If

                End If

            End If

            Return False

        Catch ex As Exception

            _log.Error("CSyntax.IsAccess", ex)

            'throw to allow removal of excess code
            Throw New Exception("An error has occurred while processing your request." & vbCrLf & _
                                     "Please try again or check the event viewer for additional information.")

        Finally

            If Not odbcIniKey Is Nothing Then odbcIniKey.Close()
            If Not currentUserRegistryKey Is Nothing Then currentUserRegistryKey.Close()
            If Not localMachineRegistryKey Is Nothing Then localMachineRegistryKey.Close()

        End Try

    End Function

    ''' <summary>
    ''' Same lookup as IsAccess, but the FIL value must contain EXCEL.
    ''' </summary>
    Public Function IsExcel(ByVal dsnName As String) As Boolean

        Dim Driver As String = ""
        Dim currentUserRegistryKey As RegistryKey = Nothing
        Dim localMachineRegistryKey As RegistryKey = Nothing
        Dim odbcIniKey As RegistryKey = Nothing
        Dim dsnRegistryKey As String = "SOFTWARE\ODBC\ODBC.INI\" & dsnName

        Try

            If dsnName.Trim() = "" Then Return False

            currentUserRegistryKey = Registry.CurrentUser
            odbcIniKey = currentUserRegistryKey.OpenSubKey(dsnRegistryKey)
            If Not odbcIniKey Is Nothing Then

                Driver = CStr(odbcIniKey.GetValue("Driver"))
                If Not Driver Is Nothing Then

                    If Driver.ToUpper().IndexOf("ODBCJT32") > -1 Or Driver.ToUpper().IndexOf("ACEODBC") > -1 Then

                        Dim fileName As String = CStr(odbcIniKey.GetValue("FIL"))

                        If Not fileName Is Nothing Then

                            If fileName.ToUpper().Contains("EXCEL") Then

                                _excel = True
                                Return _excel

                            End If

                        End If

                    End If

                End If

            End If

            If Not odbcIniKey Is Nothing Then odbcIniKey.Close()
            odbcIniKey = Nothing
            localMachineRegistryKey = Registry.LocalMachine
            odbcIniKey = localMachineRegistryKey.OpenSubKey(dsnRegistryKey)
            If Not odbcIniKey Is Nothing Then

                Driver = CStr(odbcIniKey.GetValue("Driver"))
                If Not Driver Is Nothing Then

                    If Driver.ToUpper().IndexOf("ODBCJT32") > -1 Or Driver.ToUpper().IndexOf("ACEODBC") > -1 Then

                        Dim fileName As String = CStr(odbcIniKey.GetValue("FIL"))

                        If Not fileName Is Nothing Then

                            If fileName.ToUpper().Contains("EXCEL") Then

                                _excel = True
                                Return _excel

                            End If

                        End If

                    End If

                End If

            End If

            Return False

        Catch ex As Exception

            _log.Error("CSyntax.IsExcel", ex)

            'throw to allow removal of excess code
            Throw New Exception("An error has occurred while processing your request." & vbCrLf & _
                                     "Please try again or check the event viewer for additional information.")

        Finally

            If Not odbcIniKey Is Nothing Then odbcIniKey.Close()
            If Not currentUserRegistryKey Is Nothing Then currentUserRegistryKey.Close()
            If Not localMachineRegistryKey Is Nothing Then localMachineRegistryKey.Close()

        End Try

    End Function

    ''' <summary>
    ''' Unlike the Access and Excel checks, only the ODBCJT32 driver is accepted here, not ACEODBC,
    ''' and FIL must contain TEXT.
    ''' </summary>
    Public Function IsText(ByVal dsnName As String) As Boolean

        Dim Driver As String = ""
        Dim currentUserRegistryKey As RegistryKey = Nothing
        Dim localMachineRegistryKey As RegistryKey = Nothing
        Dim odbcIniKey As RegistryKey = Nothing
        Dim dsnRegistryKey As String = "SOFTWARE\ODBC\ODBC.INI\" & dsnName

        Try

            If dsnName.Trim() = "" Then Return False

            currentUserRegistryKey = Registry.CurrentUser
            odbcIniKey = currentUserRegistryKey.OpenSubKey(dsnRegistryKey)
            If Not odbcIniKey Is Nothing Then

                Driver = CStr(odbcIniKey.GetValue("Driver"))
                If Not Driver Is Nothing Then

                    ' An ACE-driver text DSN does not match here and ends with no flag set.
                    If Driver.ToUpper().IndexOf("ODBCJT32") > -1 Then

                        Dim fileName As String = CStr(odbcIniKey.GetValue("FIL"))

                        If Not fileName Is Nothing Then

                            If fileName.ToUpper().Contains("TEXT") Then

                                _text = True
                                Return _text

                            End If

                        End If

                    End If

                End If

            End If

            If Not odbcIniKey Is Nothing Then odbcIniKey.Close()
            odbcIniKey = Nothing
            localMachineRegistryKey = Registry.LocalMachine
            odbcIniKey = localMachineRegistryKey.OpenSubKey(dsnRegistryKey)
            If Not odbcIniKey Is Nothing Then

                Driver = CStr(odbcIniKey.GetValue("Driver"))
                If Not Driver Is Nothing Then

                    If Driver.ToUpper().IndexOf("ODBCJT32") > -1 Then

                        Dim fileName As String = CStr(odbcIniKey.GetValue("FIL"))

                        If Not fileName Is Nothing Then

                            If fileName.ToUpper().Contains("TEXT") Then

                                _text = True
                                Return _text

                            End If

                        End If

                    End If

                End If

            End If

            Return False

        Catch ex As Exception

            _log.Error("CSyntax.IsText", ex)

            'throw to allow removal of excess code
            Throw New Exception("An error has occurred while processing your request." & vbCrLf & _
                                     "Please try again or check the event viewer for additional information.")

        Finally

            If Not odbcIniKey Is Nothing Then odbcIniKey.Close()
            If Not currentUserRegistryKey Is Nothing Then currentUserRegistryKey.Close()
            If Not localMachineRegistryKey Is Nothing Then localMachineRegistryKey.Close()

        End Try

    End Function

    ''' <summary>
    ''' Matches when the uppercased Driver value contains MYODBC. No FIL check is done.
    ''' </summary>
    Public Function IsMySQL(ByVal dsnName As String) As Boolean

        Dim Driver As String = ""
        Dim currentUserRegistryKey As RegistryKey = Nothing
        Dim localMachineRegistryKey As RegistryKey = Nothing
        Dim odbcIniKey As RegistryKey = Nothing
        Dim dsnRegistryKey As String = "SOFTWARE\ODBC\ODBC.INI\" & dsnName

        Try

            If dsnName.Trim() = "" Then Return False

            currentUserRegistryKey = Registry.CurrentUser
            odbcIniKey = currentUserRegistryKey.OpenSubKey(dsnRegistryKey)
            If Not odbcIniKey Is Nothing Then

                Driver = CStr(odbcIniKey.GetValue("Driver"))
                If Not Driver Is Nothing Then

                    If Driver.ToUpper().IndexOf("MYODBC") > -1 Then

                        _mySQL = True
                        Return _mySQL

                    End If

                End If

            End If

            If Not odbcIniKey Is Nothing Then odbcIniKey.Close()
            odbcIniKey = Nothing
            localMachineRegistryKey = Registry.LocalMachine
            odbcIniKey = localMachineRegistryKey.OpenSubKey(dsnRegistryKey)
            If Not odbcIniKey Is Nothing Then

                Driver = CStr(odbcIniKey.GetValue("Driver"))
                If Not Driver Is Nothing Then

                    If Driver.ToUpper().IndexOf("MYODBC") > -1 Then

                        _mySQL = True
                        Return _mySQL

                    End If

                End If

            End If

            Return False

        Catch ex As Exception

            _log.Error("CSyntax.IsMySQL", ex)

            'throw to allow removal of excess code
            Throw New Exception("An error has occurred while processing your request." & vbCrLf & _
                                     "Please try again or check the event viewer for additional information.")

        Finally

            If Not odbcIniKey Is Nothing Then odbcIniKey.Close()
            If Not currentUserRegistryKey Is Nothing Then currentUserRegistryKey.Close()
            If Not localMachineRegistryKey Is Nothing Then localMachineRegistryKey.Close()

        End Try

    End Function

    ''' <summary>
    ''' Matches on CWBODBC in the Driver value. Before returning True it also stores that hive's
    ''' Database value in _databaseName.
    ''' </summary>
    Public Function IsiSeriesAS400(ByVal dsnName As String) As Boolean

        Dim Driver As String = ""
        Dim currentUserRegistryKey As RegistryKey = Nothing
        Dim localMachineRegistryKey As RegistryKey = Nothing
        Dim odbcIniKey As RegistryKey = Nothing
        Dim dsnRegistryKey As String = "SOFTWARE\ODBC\ODBC.INI\" & dsnName

        Try

            If dsnName.Trim() = "" Then Return False

            currentUserRegistryKey = Registry.CurrentUser
            odbcIniKey = currentUserRegistryKey.OpenSubKey(dsnRegistryKey)
            If Not odbcIniKey Is Nothing Then

                Driver = CStr(odbcIniKey.GetValue("Driver"))
                If Not Driver Is Nothing Then

                    If Driver.ToUpper().IndexOf("CWBODBC") > -1 Then

                        ' The value is captured from the same hive that matched, and it may be
                        ' Nothing.
                        _databaseName = CStr(odbcIniKey.GetValue("Database"))
                        _as400 = True
                        Return _as400

                    End If

                End If

            End If

            If Not odbcIniKey Is Nothing Then odbcIniKey.Close()
            odbcIniKey = Nothing
            localMachineRegistryKey = Registry.LocalMachine
            odbcIniKey = localMachineRegistryKey.OpenSubKey(dsnRegistryKey)
            If Not odbcIniKey Is Nothing Then

                Driver = CStr(odbcIniKey.GetValue("Driver"))
                If Not Driver Is Nothing Then

                    If Driver.ToUpper().IndexOf("CWBODBC") > -1 Then

                        _databaseName = CStr(odbcIniKey.GetValue("Database"))
                        _as400 = True
                        Return _as400

                    End If

                End If

            End If

            Return False

        Catch ex As Exception

            _log.Error("CSyntax.IsiSeriesAS400", ex)

            'throw to allow removal of excess code
            Throw New Exception("An error has occurred while processing your request." & vbCrLf & _
                                     "Please try again or check the event viewer for additional information.")

        Finally

            If Not odbcIniKey Is Nothing Then odbcIniKey.Close()
            If Not currentUserRegistryKey Is Nothing Then currentUserRegistryKey.Close()
            If Not localMachineRegistryKey Is Nothing Then localMachineRegistryKey.Close()

        End Try

    End Function

    ''' <summary>
    ''' Matches when the Driver value contains either SQORA32 or MSORCL32.
    ''' </summary>
    Public Function IsOracle(ByVal dsnName As String) As Boolean

        Dim Driver As String = ""
        Dim currentUserRegistryKey As RegistryKey = Nothing
        Dim localMachineRegistryKey As RegistryKey = Nothing
        Dim odbcIniKey As RegistryKey = Nothing
        Dim dsnRegistryKey As String = "SOFTWARE\ODBC\ODBC.INI\" & dsnName

        Try

            If dsnName.Trim() = "" Then Return False

            currentUserRegistryKey = Registry.CurrentUser
            odbcIniKey = currentUserRegistryKey.OpenSubKey(dsnRegistryKey)
            If Not odbcIniKey Is Nothing Then

                Driver = CStr(odbcIniKey.GetValue("Driver"))
                If Not Driver Is Nothing Then

                    If Driver.ToUpper().IndexOf("SQORA32") > -1 Or Driver.ToUpper().IndexOf("MSORCL32") > -1 Then

                        _oracle = True
                        Return _oracle

                    End If

                End If

            End If

            If Not odbcIniKey Is Nothing Then odbcIniKey.Close()
            odbcIniKey = Nothing
            localMachineRegistryKey = Registry.LocalMachine
            odbcIniKey = localMachineRegistryKey.OpenSubKey(dsnRegistryKey)
            If Not odbcIniKey Is Nothing Then

                Driver = CStr(odbcIniKey.GetValue("Driver"))
                If Not Driver Is Nothing Then

                    If Driver.ToUpper().IndexOf("SQORA32") > -1 Or Driver.ToUpper().IndexOf("MSORCL32") > -1 Then

                        _oracle = True
                        Return _oracle

                    End If

                End If

            End If

            Return False

        Catch ex As Exception

            _log.Error("CSyntax.IsOracle", ex)

            'throw to allow removal of excess code
            Throw New Exception("An error has occurred while processing your request." & vbCrLf & _
                                     "Please try again or check the event viewer for additional information.")

        Finally

            If Not odbcIniKey Is Nothing Then odbcIniKey.Close()
            If Not currentUserRegistryKey Is Nothing Then currentUserRegistryKey.Close()
            If Not localMachineRegistryKey Is Nothing Then localMachineRegistryKey.Close()

        End Try

    End Function

    ''' <summary>
    ''' Reads only the Database value and does not check the driver. Returns True when a non-blank
    ''' value is found in either hive, trying the user hive first.
    ''' </summary>
    Public Function ReadiSeriesConfiguration(ByVal dsnName As String) As Boolean

        Dim currentUserRegistryKey As RegistryKey = Nothing
        Dim localMachineRegistryKey As RegistryKey = Nothing
        Dim odbcIniKey As RegistryKey = Nothing
        Dim dsnRegistryKey As String = "SOFTWARE\ODBC\ODBC.INI\" & dsnName

        Try

            If dsnName.Trim() = "" Then Return False

            currentUserRegistryKey = Registry.CurrentUser
            odbcIniKey = currentUserRegistryKey.OpenSubKey(dsnRegistryKey)
            If Not odbcIniKey Is Nothing Then

                ' _databaseName is overwritten even when the value is blank. After a False result
                ' it holds whatever was read last, which may be Nothing.
                _databaseName = CStr(odbcIniKey.GetValue("Database"))

                If Not _databaseName Is Nothing AndAlso _databaseName.Trim() <> "" Then Return True

            End If

            If Not odbcIniKey Is Nothing Then odbcIniKey.Close()
            odbcIniKey = Nothing
            localMachineRegistryKey = Registry.LocalMachine
            odbcIniKey = localMachineRegistryKey.OpenSubKey(dsnRegistryKey)
            If Not odbcIniKey Is Nothing Then

                _databaseName = CStr(odbcIniKey.GetValue("Database"))

                If Not _databaseName Is Nothing AndAlso _databaseName.Trim() <> "" Then Return True

            End If

            Return False

        Catch ex As Exception

            _log.Error("CSyntax.ReadiSeriesConfiguration", ex)

            'throw to allow removal of excess code
            Throw New Exception("An error has occurred while processing your request." & vbCrLf & _
                                     "Please try again or check the event viewer for additional information.")

        Finally

            If Not odbcIniKey Is Nothing Then odbcIniKey.Close()
            If Not currentUserRegistryKey Is Nothing Then currentUserRegistryKey.Close()
            If Not localMachineRegistryKey Is Nothing Then localMachineRegistryKey.Close()

        End Try

    End Function

    ''' <summary>
    ''' Wraps a table name in the given quote pair and doubles any endChar inside the name. For
    ''' example, with brackets, "My]Tab" becomes "[My]]Tab]". For a text DSN, "orders.csv" becomes
    ''' "[orders]", or "[orders.csv]" when fullTextFileName is True. Otherwise "LIB.FILE" becomes
    ''' LIB."FILE", where only the part after the first dot is wrapped.
    ''' </summary>
    Public Function FormatTableName(ByVal tableName As String, ByVal begChar As String, ByVal endChar As String, Optional ByVal fullTextFileName As Boolean = False) As String

        Dim formattedTableName As String = ""

        Try

            'replace text/csv file's extension with blank if included
            If _text Then

                ' Only this branch reads fullTextFileName, and only _text selects it.
                If fullTextFileName Then

                    formattedTableName = begChar & Replace(tableName, endChar, endChar & endChar) & endChar

                Else

                    ' A text name with no dot makes Substring throw, so the catch returns the name
                    ' unformatted.
                    formattedTableName = begChar & Replace(tableName.Substring(0, tableName.IndexOf(".")), endChar, endChar & endChar) & endChar

                End If


            ElseIf tableName.IndexOf(".") >= 0 Then

                'only enclose table name in begin/end char if table name ".":
                'may already be enclosed in begin/end char in DSN.. also for iSeries FILE-name to RECORD-name translations
                formattedTableName = tableName.Substring(0, tableName.IndexOf(".")) & "." & begChar & Replace(tableName.Substring(tableName.IndexOf(".") + 1), endChar, endChar & endChar) & endChar

            Else

                formattedTableName = begChar & Replace(tableName, endChar, endChar & endChar) & endChar

            End If

            _log.Debug("Format Table Name: Unformated [ " & tableName & " ] / " & "Formatted [ " & formattedTableName & " ]")

            Return formattedTableName

        Catch ex As Exception

            _log.Error("CSyntax.FormatTableName", ex)
            ' On any failure the raw name comes back instead of an exception.
            Return tableName

        End Try

    End Function

#End Region


#Region " Generate Syntax Methods "

    ''' <summary>
    ''' Builds a connection and a command builder through the provider factory, opens the connection
    ''' with GetDSNConnection's string, and keeps the command builder in _ocmd. A failure is only
    ''' logged, which can leave _conn created but not opened, or _ocmd still Nothing.
    ''' </summary>
    Private Sub SetOdbcData()

        Try

            Dim _connFactory As DbProviderFactory = DbProviderFactories.GetFactory("System.Data.Odbc")

            Dim _cmdBldr As DbCommandBuilder = _connFactory.CreateCommandBuilder()

            _conn = _connFactory.CreateConnection()

            _conn.ConnectionString = GetDSNConnection()
            _conn.Open()

            ' The cast holds because the System.Data.Odbc factory creates OdbcCommandBuilder
            ' instances.
            _ocmd = CType(_cmdBldr, OdbcCommandBuilder)

        Catch ex As Exception

            _log.Error("CSyntax.SetOdbcData", ex)

        End Try

    End Sub

    ''' <summary>
    ''' Builds "DSN=name", adding UID and PWD only when they are non-blank. For example, name Sales,
    ''' user u and a blank password give "DSN=Sales;UID=u". Blank credentials are not trimmed into
    ''' the string, they are left out entirely.
    ''' </summary>
    Private Function GetDSNConnection() As String

        Try

            Dim connection As New System.Text.StringBuilder()

            connection.Append("DSN=")
            connection.Append(Connection_DSN_Name)

            If Connection_DSN_User.Trim() <> String.Empty Then

                connection.Append(";UID=")
                connection.Append(Connection_DSN_User)

            End If

            If Connection_DSN_Password.Trim() <> String.Empty Then

                connection.Append(";PWD=")
                connection.Append(Connection_DSN_Password)

            End If

            ' Checked after the string is built, so this named DSN always gets a fixed file DSN
            ' string, whatever the user and password are.
            If Connection_DSN_Name = "dsnDBISample" Then Return "FILEDSN=C:\PRIVARIA Intl\Dlls\DALINK\dsnDBISample.dsn;UID=;PWD="

            Return connection.ToString()

        Catch ex As Exception

            _log.Error("CSyntax.GetDSNConnection", ex)

            ' Rethrows the original exception, unlike the detectors, which throw a generic one.
            Throw

        End Try

    End Function

#End Region


End Class
