Imports System.IO
Imports System.Net.NetworkInformation
Imports System.Drawing
Imports System.Threading
Imports System.Windows.Forms
Imports System.Data.OleDb

<ComClass("3c0865c1-740e-43f9-9924-710a8c087806", "56be7b20-6a47-4bd0-97e5-a8a1861c58d8", "984be60d-c344-4883-8c4f-bf24646b8425")> _
Public Class CG2SQLMonitor

    '   Class ID, Interface ID, and Event ID for COM Interop (Do not edit above this line)
    Public Const ClassId As String = "3c0865c1-740e-43f9-9924-710a8c087806"

    Public Const InterfaceId As String = "56be7b20-6a47-4bd0-97e5-a8a1861c58d8"

    Public Const EventsId As String = "984be60d-c344-4883-8c4f-bf24646b8425"

    Dim mstrPingStatus As String        'Ping Status...OK!
    Dim mstrPingDuration As String      'Ping Duration
    Dim mblnConnected As Boolean        'Flag for network connection
    Dim mblnThreadAlive As Boolean      'Flag to determine if thread is alive
    Dim mintEveryMillisecond As Integer
    Dim mintCounter As Integer
    Dim mobjNotifyIcon As System.Windows.Forms.NotifyIcon
    Dim mobjThread As System.Threading.Thread

    Public ReadOnly Property PingStatus() As String
        Get
            PingStatus = mstrPingStatus
        End Get
    End Property
    Public ReadOnly Property PingDuration() As String
        Get
            PingDuration = mstrPingDuration
        End Get
    End Property

    Private WithEvents mobjPing As Ping      'PING SERVER
    Private mobjReply As PingReply           'PING REPLY FROM SERVER

    Dim mstrConnectionString As String

    'Set our connection string
    Public WriteOnly Property ConnectionString() As String
        Set(ByVal value As String)
            mstrConnectionString = value
        End Set
    End Property

    'Set Connection Up
    Public Property IsConnectionUp() As Boolean
        Get
            IsConnectionUp = mblnConnected
        End Get
        Set(ByVal value As Boolean)
            mblnConnected = value
            SystemTrayIcon()
        End Set
    End Property

    'Checks to see if Network Connection exists
    Public ReadOnly Property IsNetworkUp() As Boolean
        Get
            Return System.Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable()
        End Get
    End Property

    'Checks thread state to see if Connection Monitor thread is still alive
    Public ReadOnly Property IsThreadAlive() As Boolean
        Get
            IsThreadAlive = mobjThread.IsAlive()
        End Get
    End Property

    'Set milliseconds between each connection test
    Public WriteOnly Property EveryMilliseconds() As Integer
        Set(ByVal value As Integer)
            mintEveryMillisecond = value
        End Set
    End Property

    'Start Monitor
    Public Function BeginConnectionMonitor() As Boolean
        Try
            Call PrimaryCheck()
            '   ENSURE THAT THREAD HAS NOT BEEN ALREADY CREATED<INITIALIZED>
            If mobjThread IsNot Nothing Then
                '   IF THREAD HAS BEEN CREATED CHECK IF THREAD IS ALIVE
                If mobjThread.IsAlive = True Then
                    Debug.Print("Thread is already alive.")
                    Return True
                End If
            End If

            '   Initialize thread!
            mobjThread = New Thread(AddressOf BeginTest)
            mobjThread.Name = "SQLConnect"
            mobjThread.Priority = ThreadPriority.BelowNormal
            mobjThread.Start()
            Return True
        Catch ex As Exception
            Dim objError As New CErrorLog
            objError.ErrorMsgLog("BeginConnectionMonitor", "CSQLConnect", ex.Message, ex.StackTrace)
            objError = Nothing
            Return False
        End Try
    End Function

    'end monitor
    Public Sub EndMonitor()
        '   CLOSE CONNECTION MONITOR
        Try
            '   We want to make sure the connection is set
            mblnConnected = False   'set connection marker/flag to False

            '   Lets abort the thread
            If Not IsNothing(mobjThread) Then mobjThread.Abort()
        Catch ex As ThreadAbortException

        End Try

        '   REMOVE ICON FROM SYSTEM TRAY
        Call RemoveIcon()

    End Sub

    'Ping server!
    Public Function PingHost(ByVal Host As String) As Boolean
        Dim mblnPingSuccess As Boolean
        Try
            mobjPing = New Ping        'Ping Host
            mobjReply = mobjPing.Send(Trim(Host))
            If mobjReply.Status = IPStatus.Success Then
                mstrPingStatus = mobjReply.Status.ToString
                mstrPingDuration = mobjReply.RoundtripTime.ToString
                mblnPingSuccess = True
            Else
                mblnPingSuccess = False
            End If
            '   Unload control
            mobjPing.Dispose()
            '   Return
            Return mblnPingSuccess

        Catch ex As Exception
            '   Log Error
            Dim objError As New CErrorLog
            objError.ErrorMsgLog("PingHost", "CNetwork", ex.Message, ex.StackTrace)
            objError = Nothing

            Return False
        End Try
    End Function

    'PRIMARY CHECK <TESTS CONNECTION ONE TIME!> 
    'NEXT IS  WHILE CONNECTION LOOP LISTED BELOW IN BeginTest() FUNCTION
    Private Function PrimaryCheck() As Boolean
        Try
            Dim strNetworkLoc As String = ""           'For outside of LAN
            '   FIRST LETS GET SERVER NAME
            '   get servername
            Call GetServerName(strNetworkLoc)
            If UCase(My.Computer.Name) <> UCase(strNetworkLoc) Then
                '   LETS CHECK SQL CONNECTION...WHILE ON LAN
                Call TestSQLConnection()
            Else
                mblnConnected = False
            End If

            Debug.Print("Ending Primary Check")

        Catch ex As Exception
            Dim objError As New CErrorLog
            objError.ErrorMsgLog("PrimaryCheck", "CSQLConnect", ex.Message, ex.StackTrace)
            objError = Nothing
            mblnConnected = False
        End Try
        Return mblnConnected
    End Function

    'THIS IS WHERE THE REAL MONITOR <THREADED> CAN EXECUTE
    'METHOD IS VIRTUALLY PRIVATE
    Private Sub BeginTest(ByVal state As Object)
        Dim intCounter As Integer   'Flag to determine proper stop/start
        Dim strNetworkLoc As String             'For outside of LAN
        Try
            intCounter = 0
            Do Until intCounter = 1
                '   CHECK IF MCMG2.INI LOCATION EXISTS!
                '   Should be: "C:\MCMG2\MCMG2.INI"
                If File.Exists("C:\MCMG2\MCMG2.INI") = False Then
                    '   INI File cannot be found!
                    '   Log Error
                    '   FOR NOW ONLY LOG THIS A FEW TIMES SO THE LOOP DOES NOT FLOOD THE LOG
                    If mintCounter <= 10 Then
                        Dim objError As New CErrorLog
                        objError.ErrorMsgLog("TestConnection", "CSQLConnect", "No MCMG2.INI file can be found!", "")
                        objError = Nothing
                        mintCounter = mintCounter + 1
                    End If

                    mblnConnected = False
                Else
                    '   get servername
                    strNetworkLoc = ""
                    Call GetServerName(strNetworkLoc)
                    If UCase(My.Computer.Name) <> UCase(strNetworkLoc) Then
                        '   IF NOT LOCAL SERVER ...THEN BEGIN CHECK 

                        '   CHECK FOR NETWORK CONNECTION
                        If System.Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable() = True Then
                            '   LETS CHECK SQL CONNECTION...WHILE ON LAN
                            Call TestSQLConnection()
                        Else
                            '   no network connection apparently!
                            mblnConnected = False
                        End If
                        '  End of server Name Check
                    Else
                        mblnConnected = False
                    End If
                End If
                '   SYSTEM TRAY UPDATE 
                Call SystemTrayIcon()

                '   Instantiate Thread Sleep/Waiting period
                System.Threading.Thread.Sleep(mintEveryMillisecond)
            Loop
        Catch ex As Exception
            Dim objError As New CErrorLog
            objError.ErrorMsgLog("BeginTest", "CSQLConnect", ex.Message, ex.StackTrace)
            objError = Nothing
            mblnConnected = False
        End Try
    End Sub

    'Opens and closes a connection to see if the database server can be reached
    Private Sub TestSQLConnection()
        Try
            Dim cnPrimaryCheck As OleDbConnection
            cnPrimaryCheck = New OleDbConnection
            cnPrimaryCheck.ConnectionString = mstrConnectionString            ' your SQLDB file
            cnPrimaryCheck.Open()
            cnPrimaryCheck.Close()
            cnPrimaryCheck.Dispose()
            mblnConnected = True                            'set Flag to True!

        Catch ex As Exception
            mblnConnected = False
        End Try
    End Sub

    '   ---------------  HELPER METHODS ----------------


    '   Function to get the servername from the connection string
    '
    Private Function GetServerName(Optional ByRef strServerName As String = "") As String
        Try
            Dim vA() As String         'Split Array
            vA = Split(mstrConnectionString, ";")
            If Trim(UCase(vA(1))) = "INTEGRATED SECURITY=SSPI" Then
                strServerName = Replace(vA(4), "Data Source=", "")
                'remove vbcrlf
                strServerName = Replace(strServerName, vbCrLf, "")
            Else
                strServerName = Replace(vA(5), "Data Source=", "")
                strServerName = Replace(strServerName, vbCrLf, "")
            End If

            Return Replace(mstrConnectionString, vbCrLf, "")
        Catch ex As Exception
            Dim objError As New CErrorLog
            objError.ErrorMsgLog("GetConnectionString", "CSQLConnect", ex.Message, ex.StackTrace)
            objError = Nothing
            Return ""
        End Try
    End Function

    'SYSTEM TRAY ICON...This bad boy create Network/Connection Icon in System tray
    Private Function SystemTrayIcon() As Boolean
        Try
            If IsNothing(mobjNotifyIcon) Then mobjNotifyIcon = New NotifyIcon
            If mblnConnected = False Then
                mobjNotifyIcon.Icon = New Icon("C:\MCMG2\fif\Icons\TRFFC10C.ICO")    '<- disconnected green with red dot<Please show alertness>
                If NetworkInterface.GetIsNetworkAvailable() = False Then
                    mobjNotifyIcon.Text = "G2 Network not available"
                Else
                    mobjNotifyIcon.Text = "G2 Server - Not Connected"
                End If
            Else 'connected 
                mobjNotifyIcon.Icon = New Icon("C:\MCMG2\fif\Icons\TRFFC10A.ICO")    '<- connected screen with green
                mobjNotifyIcon.Text = "G2 Server -  Connected"

            End If
            mobjNotifyIcon.Visible = True
            Return True
        Catch ex As Exception
            Dim objError As New CErrorLog
            objError.ErrorMsgLog("SystemTrayIcon", "CSQLConnect", ex.Message, ex.StackTrace)
            objError = Nothing
            Return False
        End Try
    End Function

    '   REMOVE ICON FROM SYSTEM TRAY
    '   Allows icon object to be disposed of at the end of your program.
    Private Function RemoveIcon() As Boolean
        Try
            If IsNothing(mobjNotifyIcon) Then Return True
            mobjNotifyIcon.Visible = False
            mobjNotifyIcon.Dispose()                    'Get rid of it now.
            mobjNotifyIcon = Nothing
            Application.DoEvents()                      'Perform events
            Return True
        Catch ex As Exception
            Dim objError As New CErrorLog
            objError.ErrorMsgLog("SystemTrayIcon", "CSQLConnect", ex.Message, ex.StackTrace)
            objError = Nothing
            Return False
        End Try
    End Function
End Class
