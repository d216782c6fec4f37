''' <summary>
''' Keeps a table of value translations, each pairing an internal value and its display text with a
''' value on the data source, and loads candidate values from both sides. LoadMCMColumnValues reads
''' default values from vwODBCDefaultValues, filtered by the import or export table and column.
''' LoadServerColumnValues reads the distinct values of one column from the configured data source
''' and uses CSyntax for identifier quoting. UpdateTranslationsTable appends rows and assigns the
''' table to the inherited ColumnTranslationsTable, and ClearTranslationsTable empties it. Both
''' loaders return Nothing when the query gives no table or no rows.
''' </summary>
Public Class CTranslation

    Inherits CInherits

#Region " Class Level Variables "

    ''' <summary>
    ''' Created in the constructor with the schema from CreateTranslationsTableStructure, and
    ''' assigned to ColumnTranslationsTable on each update.
    ''' </summary>
    Private _translationsTable As DataTable = Nothing

#End Region


#Region " Constructors "

    Public Sub New()
        _translationsTable = CreateTranslationsTableStructure()
    End Sub

#End Region


#Region " Public Methods "

    ''' <summary>
    ''' The export flag chooses between the Export_* and Import_* filter columns. Single quotes are
    ''' doubled for the SQL literal, so O'Brien becomes 'O''Brien'. Rows come back sorted by
    ''' G2_Friendly_Value_VC.
    ''' </summary>
    Public Function LoadMCMColumnValues(ByVal mcmTableName As String, ByVal mcmColumnName As String, ByVal export As Boolean) As DataSet

        Dim ds As DataSet = Nothing
        Dim serverData As CServerData = Nothing

        Try

            serverData = New CServerData(True, "")

            If export Then

                ds = serverData.GetDataSet("SELECT * FROM vwODBCDefaultValues WHERE " & _
                                       "Export_Table_Name_VC = '" & Replace(mcmTableName, "'", "''") & "' AND " & _
                                       "Export_Column_Name_VC = '" & Replace(mcmColumnName, "'", "''") & "' " & _
                                       "ORDER BY G2_Friendly_Value_VC")

            Else

                ds = serverData.GetDataSet("SELECT * FROM vwODBCDefaultValues WHERE " & _
                                       "Import_Table_Name_VC = '" & Replace(mcmTableName, "'", "''") & "' AND " & _
                                       "Import_Column_Name_VC = '" & Replace(mcmColumnName, "'", "''") & "' " & _
                                       "ORDER BY G2_Friendly_Value_VC")

            End If

            If ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then

                Return ds

            Else

                Return Nothing

            End If

        Catch ex As Exception

            Throw

        Finally

            serverData = Nothing

            If Not ds Is Nothing Then

                ds.Dispose()
                ds = Nothing

            End If

        End Try

    End Function

    Public Function LoadServerColumnValues(ByVal serverTableName As String, ByVal serverColumnName As String) As DataSet

        Dim syntax As CSyntax = Nothing
        Dim serverData As CServerData = Nothing
        Dim ds As DataSet = Nothing
        Dim begChar As String = ""
        Dim endChar As String = ""

        Try

            ' Built without a DSN check, so every detection flag stays False. ODBC therefore gets
            ' double quotes, and FormatTableName never takes its text-file branch.
            syntax = New CSyntax()
            syntax.Connection_DSN_Name = Connection_DSN_Name
            syntax.Connection_Provider_Type = Connection_Provider_Type

            ' Every connection setting is copied across, so the query runs against the same source
            ' that this object describes.
            serverData = New CServerData(False, "")

            With serverData

                .Connection_Provider_Type = Connection_Provider_Type
                .Connection_DSN_Name = Connection_DSN_Name
                .Connection_DSN_User = Connection_DSN_User
                .Connection_DSN_Password = Connection_DSN_Password
                .Connection_SQL_Catalog = Connection_SQL_Catalog
                .Connection_SQL_Data_Source = Connection_SQL_Data_Source
                .Connection_SQL_Integrated_Security = Connection_SQL_Integrated_Security
                .Connection_SQL_Password = Connection_SQL_Password
                .Connection_SQL_User = Connection_SQL_User

            End With

            syntax.GetEnclosingCharacters(begChar:=begChar, endChar:=endChar)

            Dim quotedColumnName As String = begChar & Replace(serverColumnName, endChar, endChar & endChar) & endChar

            ' For example, table LIB.FILE and column NAME give SELECT DISTINCT(LIB."FILE"."NAME")
            ' FROM LIB."FILE" ORDER BY "NAME".
            ds = serverData.GetDataSet("SELECT DISTINCT(" & syntax.FormatTableName(tableName:=serverTableName, begChar:=begChar, endChar:=endChar) & "." & quotedColumnName & ") FROM " & syntax.FormatTableName(tableName:=serverTableName, begChar:=begChar, endChar:=endChar, fullTextFileName:=True) & " ORDER BY " & quotedColumnName)

            If ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then

                Return ds

            Else

                Return Nothing

            End If

        Catch ex As Exception

            Throw

        Finally

            serverData = Nothing

            If Not ds Is Nothing Then

                ds.Dispose()
                ds = Nothing

            End If

        End Try

    End Function

    Public Sub ClearTranslationsTable()

        Try

            ' Removes the rows but keeps the columns.
            _translationsTable.Rows.Clear()

        Catch ex As Exception

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Values are trimmed before they are stored. A Nothing argument makes Trim throw before the
    ''' row is added, and FM_ID is left as DBNull.
    ''' </summary>
    Public Sub UpdateTranslationsTable(ByVal mcmDisplayValue As String, ByVal mcmInternalValue As String, ByVal serverValue As String)

        Dim row As DataRow = Nothing

        Try

            row = _translationsTable.NewRow()

            With row

                .Item("CT_MCM_Value_VC") = mcmInternalValue.Trim()
                .Item("CT_MCM_Display_Value_VC") = mcmDisplayValue.Trim()
                .Item("CT_Server_Value_VC") = serverValue.Trim()

            End With

            _translationsTable.Rows.Add(row)

            ' Reassigned after each row is added, so ColumnTranslationsTable is set once the first
            ' row exists.
            ColumnTranslationsTable = _translationsTable

        Catch ex As Exception

            Throw

        Finally

            row = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' Shared schema of one Integer key column, FM_ID, and three String value columns, which
    ''' UpdateTranslationsTable fills by name.
    ''' </summary>
    Public Shared Function CreateTranslationsTableStructure() As DataTable

        Dim dtTranslations As DataTable = Nothing

        Try

            dtTranslations = New DataTable()

            With dtTranslations

                .Columns.Add("FM_ID", GetType(Integer))
                .Columns.Add("CT_MCM_Value_VC", GetType(String))
                .Columns.Add("CT_MCM_Display_Value_VC", GetType(String))
                .Columns.Add("CT_Server_Value_VC", GetType(String))

            End With

            Return dtTranslations

        Catch ex As Exception

            Throw

        End Try

    End Function

#End Region


End Class
