Imports System.Data.SqlClient

''' <summary>
''' Accounts in a user's account profile, read through the connection that CData builds.
''' </summary>
Public Class CAccounts
    Private log As log4net.ILog = log4net.LogManager.GetLogger(GetType(CAccounts))
    Private _localData As CData = Nothing

    Public Sub New(ByVal connectionFilePath As String)
        _localData = New CData(connectionFilePath)
    End Sub

    ''' <summary>
    ''' True when the user's account profile holds exactly one account; its number and name are
    ''' handed back. With none or several the ByRef values are left as they are.
    ''' </summary>
    Public Function CheckForOneAccountInProfile(ByVal userName As String, ByRef acctNumber As String, ByRef acctName As String) As Boolean
        Dim conn As SqlConnection = Nothing
        Dim cmd As SqlCommand = Nothing
        Dim da As SqlDataAdapter = Nothing
        Dim dt As New DataTable

        Try
            _localData.BuildConnectionString()
            conn = New SqlConnection(_localData.ConnectionString)
            cmd = New SqlCommand("SELECT Acct_Number_VC, Acct_Name_VC FROM vwProfileDBIAccountByUser WHERE User_Name_VC = @UserName", conn)
            cmd.Parameters.AddWithValue("@UserName", If(userName, String.Empty))
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            If dt.Rows.Count <> 1 Then Return False

            acctNumber = dt.Rows(0)("Acct_Number_VC").ToString()
            acctName = dt.Rows(0)("Acct_Name_VC").ToString()
            Return True

        Catch ex As Exception
            log.Error("CAccounts.CheckForOneAccountInProfile", ex)
            Throw
        Finally
            If da IsNot Nothing Then da.Dispose()
            If cmd IsNot Nothing Then cmd.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
            dt.Dispose()
        End Try
    End Function

End Class
