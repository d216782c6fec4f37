' Runs one transaction on the class's shared connection. BeginTransaction opens a connection if
' needed and starts the transaction. CommitTransaction or RollBackTransaction then end it, and
' both release the transaction and connection through DisposeTransaction, so BeginTransaction must
' come first.
Imports System.Data.SqlClient

#Region " CG2Transaction Class  "
Partial Public Class CG2Transaction


#Region " Transaction Methods "

    Public Sub BeginTransaction()
        Try
            ' Any state other than Closed, including Broken, keeps the existing connection.
            If Not _connection Is Nothing AndAlso _
               Not _connection.State = ConnectionState.Closed Then

            Else
                BuildConnectionString()
                OpenConnection()
            End If
            _transaction = _connection.BeginTransaction()
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Sub RollBackTransaction()
        Try
            _transaction.Rollback()
        Catch ex As Exception
            Throw
        Finally
            ' Runs even when Rollback throws, so the connection is always released.
            DisposeTransaction()
        End Try
    End Sub

    Public Sub CommitTransaction()
        Try
            _transaction.Commit()

            ' Skipped if Commit throws, leaving the transaction open for a rollback.
            DisposeTransaction()
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Sub DisposeTransaction()
        Try
            If Not _transaction Is Nothing Then
                _transaction.Dispose()
                _transaction = Nothing
            End If

            If Not _connection Is Nothing Then
                _connection.Close()
                _connection.Dispose()
                _connection = Nothing
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region

End Class
#End Region
