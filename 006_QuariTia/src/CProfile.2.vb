Imports System.Data.SqlClient

Partial Public Class CProfile
    Inherits CInherits


#Region "Private Fields"

#End Region


#Region "Insert Methods"

    ''' <summary>
    ''' Inserts every row of ColumnTranslationsTable into DI_Column_Translations_T under
    ''' Fields_Mapped_ID, inside _transaction.
    ''' </summary>
    Public Function InsertColumnTranslations() As Boolean
        Dim translationTable As DataTable                   'The translations table that contains the translations for a field
        Dim data As DataSet = Nothing                       'A data set to hold the table temporarily in order to push it to the DB
        Dim sqlCommand As SqlCommand = Nothing              'sql command to load the adapter and command builder
        Dim adapater As SqlDataAdapter = Nothing            'The adapter is used to push the dataset to the DB
        Dim cmdBuilder As SqlCommandBuilder = Nothing       'The command builder automatically generates insert/update/select commands for the adapter

        translationTable = Nothing

        Try
            'Set the fields mapped ID of each translation then add the table to the data set in order to push it to the DB
            translationTable = ColumnTranslationsTable

            ' Every row is stamped with the current Fields_Mapped_ID so all translations link to
            ' the mapping being saved.
            For Each row As DataRow In translationTable.Rows
                row("FM_ID") = Fields_Mapped_ID
            Next

            data = New DataSet
            ' The name must equal the source table passed to Update below, or Update fails to find
            ' it.
            translationTable.TableName = "TranslationsTable"
            ' DataSet.Tables.Add throws if the table already belongs to another DataSet, so
            ' ColumnTranslationsTable must not be held by one.
            data.Tables.Add(translationTable)

            'We do not use the DI_Translations_T data table in this circumstance because we never have
            '   the case where we want multiple insert commands for it.  We insert the entire table one
            '   table at a time so we need to select all the translation for a field_mapped set in order
            '   to insert them all together
            sqlCommand = New SqlCommand
            sqlCommand.Connection = _connection
            sqlCommand.Transaction = _transaction
            ' The WHERE clause only shapes the SELECT the command builder reads for its column
            ' list; inserted rows take FM_ID from the loop above.
            sqlCommand.CommandText = "SELECT FM_ID, CT_MCM_Value_VC, CT_MCM_Display_Value_VC, CT_Server_Value_VC " & _
                                     "FROM DI_Column_Translations_T " & _
                                     "WHERE FM_ID = " & Fields_Mapped_ID
            adapater = New SqlDataAdapter(sqlCommand)
            cmdBuilder = New SqlCommandBuilder(adapater)
            ' Update sends each row by its RowState. Rows in the Added state become INSERTs that
            ' the command builder derives from the SELECT above, so the table's column names must
            ' match those four columns. An empty table sends nothing.
            adapater.Update(data, "TranslationsTable")

            Return True

        Catch ex As Exception
            ' The exception is rethrown unchanged and, unlike the other methods here, is not
            ' logged, so the caller must report it.
            Throw
        Finally
            If translationTable IsNot Nothing Then
                translationTable.Dispose()
                translationTable = Nothing
            End If

            If data IsNot Nothing Then
                data.Dispose()
                data = Nothing
            End If

            If sqlCommand IsNot Nothing Then
                sqlCommand.Dispose()
                sqlCommand = Nothing
            End If

            If cmdBuilder IsNot Nothing Then
                cmdBuilder.Dispose()
                cmdBuilder = Nothing
            End If

            If adapater IsNot Nothing Then
                adapater.Dispose()
                adapater = Nothing
            End If
        End Try

    End Function
    ''' <summary>
    ''' Saves the profile. With _editMode set it updates the row with Profile_ID; otherwise it
    ''' inserts a new profile and stores its generated key in Profile_ID. Returns True or throws.
    ''' With nonTransaction the write runs on its own connection without a transaction, so it takes
    ''' effect at once and RollbackTransaction cannot undo it.
    ''' </summary>
    Public Function InsertProfile(Optional ByVal nonTransaction As Boolean = False) As Boolean
        Dim cmd As SqlCommand = Nothing              'The command to add the profile to the DB
        Dim newConnection As SqlConnection = Nothing 'The new connection if necessary for the insert
        Dim data As DataSet = Nothing                'Dataset and adapter needed if an insert takes place
        Dim adapter As SqlDataAdapter = Nothing

        Dim query As String = ""        'The query to execute against the DB

        Try

            cmd = New SqlCommand
            If _editMode Then

                'Update an existing profile 
                'Set our update query
                query = "UPDATE DI_Profiles_T " & _
                        "SET Profile_Name_VC = @name, Profile_Desc_VC = @desc, Event_ID = @eventID " & _
                        "WHERE Profile_ID = @profileID"
                ' A name over 100 characters is cut to 100 by SqlClient to fit the parameter size
                ' rather than rejected.
                cmd.CommandText = query

                'Add our parameters for the update
                cmd.Parameters.Add("@name", SqlDbType.VarChar, 100)
                cmd.Parameters.Add("@desc", SqlDbType.Text)
                cmd.Parameters.Add("@eventID", SqlDbType.Int)
                cmd.Parameters.Add("@profileID", SqlDbType.Int)

                'Check to see if we are supposed to use a different connection then the native connection
                If nonTransaction Then
                    newConnection = CType(_localData.EstablishConnection, SqlConnection)
                    cmd.Connection = newConnection
                Else
                    cmd.Connection = _connection
                    ' A command on a connection with a pending local transaction must carry that
                    ' transaction, or SqlClient refuses to run it.
                    cmd.Transaction = _transaction
                End If


                'Set the parameter values
                cmd.Parameters("@name").Value = Profile_Name
                cmd.Parameters("@desc").Value = Profile_Description
                cmd.Parameters("@eventID").Value = Event_ID
                cmd.Parameters("@profileID").Value = Profile_ID

                'Issue the query
                cmd.ExecuteNonQuery()

            Else
                'Inserting a new profile
                'Set our insert query
                query = "INSERT INTO DI_Profiles_T" & _
                        " (Profile_Name_VC,Profile_Desc_VC,Event_ID,Active_BT) VALUES(@name,@desc,@eventID,@active)" & vbNewLine & _
                        "SELECT @@Identity"
                ' The batch returns the new key as a one-row result; if the insert generates 42,
                ' Fill yields a single row holding 42 and Profile_ID becomes 42.
                cmd.CommandText = query
                'Add our parameters for the insert
                cmd.Parameters.Add("@name", SqlDbType.VarChar, 100)
                cmd.Parameters.Add("@desc", SqlDbType.Text)
                cmd.Parameters.Add("@eventID", SqlDbType.Int)
                cmd.Parameters.Add("@active", SqlDbType.Bit)
                'Check to see if we are supposed to use a different connection then the native connection
                If nonTransaction = True Then
                    newConnection = CType(_localData.EstablishConnection, SqlConnection)
                    cmd.Connection = newConnection
                Else
                    cmd.Connection = _connection
                    cmd.Transaction = _transaction
                End If
                'Set the parameter values
                cmd.Parameters("@name").Value = Profile_Name
                cmd.Parameters("@desc").Value = Profile_Description
                cmd.Parameters("@eventID").Value = Event_ID
                ' New profiles always start inactive; the update branch leaves Active_BT
                ' untouched.
                cmd.Parameters("@active").Value = False
                'Set the data set and the adapter

                adapter = New SqlDataAdapter(cmd)
                data = New DataSet
                'Fill the data set
                adapter.Fill(data)

                'Set the profile ID equal to the ID in the data set returned by the query (SELECT @@Identity)
                Profile_ID = data.Tables(0).Rows(0).Item(0)
            End If

            Return True

        Catch ex As Exception
            ' The original exception goes only to the log; callers get a generic message with no
            ' inner exception, so the database error text does not reach them.
            _error.LogError(ex, EventLogEntryType.Error, False)
            Throw New Exception("An error has occurred while processing your request." & vbCrLf & _
                                "Please try again or check the event viewer for additional information.")
        Finally
            If cmd IsNot Nothing Then cmd.Dispose()
            If data IsNot Nothing Then data.Dispose()
            If adapter IsNot Nothing Then adapter.Dispose()
            If newConnection IsNot Nothing Then
                newConnection.Close()
                newConnection.Dispose()
                newConnection = Nothing
            End If
        End Try

    End Function
    ''' <summary>
    ''' Removes the DI_Profiles_T row for Profile_ID inside _transaction, so BeginTransaction must
    ''' have run first.
    ''' </summary>
    Public Function DeleteProfile() As Boolean
        Dim cmd As SqlCommand = Nothing                  'The command to delete the profile from the DB
        Dim query As String = ""                        'The query we will use to delete from the DB

        Try

            cmd = New SqlCommand

            'Delete the profile
            'Set our delete query
            query = "DELETE FROM DI_Profiles_T " & _
                    "WHERE Profile_ID = @id"
            cmd.CommandText = query

            'Add our parameters for the delete
            cmd.Parameters.Add("@id", SqlDbType.Int)

            cmd.Connection = _connection
            cmd.Transaction = _transaction

            'Set the parameter values
            cmd.Parameters("@id").Value = Profile_ID

            'Issue the query
            cmd.ExecuteNonQuery()

            Return True

        Catch ex As Exception
            _error.LogError(ex, EventLogEntryType.Error, False)
            Throw New Exception("An error has occurred while processing your request." & vbCrLf & _
                                "Please try again or check the event viewer for additional information.")
        Finally
            If Not cmd Is Nothing Then cmd.Dispose()

        End Try

    End Function
    ''' <summary>
    ''' Links Action_ID, Connection_ID and Profile_ID, so those must already hold existing keys, for
    ''' example from InsertProfile and InsertConnection. The generated key goes to
    ''' Assigned_Action_ID, which InsertRelationship, InsertPrimaryKey, InsertQuery and the Assign
    ''' methods read.
    ''' </summary>
    Public Function InsertAction() As Boolean
        Dim cmd As SqlCommand = Nothing                 'The command to add the action to the DB
        Dim data As DataSet = Nothing                   'Dataset and adapter needed for insertion
        Dim adapter As SqlDataAdapter = Nothing
        Dim query As String = ""                        'The query we will use to insert into the DB

        Try

            cmd = New SqlCommand
            'Insert the action into the DB
            'Set our insert query
            query = "INSERT INTO DI_Assigned_Actions_T" & _
                    " (Action_ID,Connection_ID,Profile_ID) VALUES(@actionID,@connectionID,@profileID)" & vbNewLine & _
                    "SELECT @@Identity"
            cmd.CommandText = query
            'Add our parameters for the insert
            cmd.Parameters.Add("@actionID", SqlDbType.Int)
            cmd.Parameters.Add("@connectionID", SqlDbType.Int)
            cmd.Parameters.Add("@profileID", SqlDbType.Int)

            cmd.Connection = _connection
            cmd.Transaction = _transaction

            'Set the parameter values
            cmd.Parameters("@actionID").Value = Action_ID
            cmd.Parameters("@connectionID").Value = Connection_ID
            cmd.Parameters("@profileID").Value = Profile_ID
            'Set the data set and the adapter
            adapter = New SqlDataAdapter(cmd)
            data = New DataSet
            'Fill the data set
            adapter.Fill(data)

            'Set the assigned action ID equal to the ID in the data set returned by the query (SELECT @@Identity)
            Assigned_Action_ID = data.Tables(0).Rows(0).Item(0)

            Return True

        Catch ex As Exception
            _error.LogError(ex, EventLogEntryType.Error, False)
            Throw New Exception("An error has occurred while processing your request." & vbCrLf & _
                                "Please try again or check the event viewer for additional information.")
        Finally
            If cmd IsNot Nothing Then cmd.Dispose()
            If data IsNot Nothing Then data.Dispose()
            If adapter IsNot Nothing Then adapter.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Deletes only the DI_Assigned_Actions_T row; rows keyed by the same AA_ID in the
    ''' relationship, primary key and query tables are removed by their own Delete methods.
    ''' </summary>
    Public Function DeleteAction() As Boolean
        Dim cmd As SqlCommand = Nothing                 'The command to remove an assigned action from the DB
        Dim query As String = ""                        'The query we will use to delete from the DB

        Try

            cmd = New SqlCommand

            'Delete the assigned action from the DB
            'Set our delete query
            query = "DELETE FROM DI_Assigned_Actions_T " & _
                    "WHERE AA_ID = @id"
            cmd.CommandText = query

            'Add our parameters for the delete
            cmd.Parameters.Add("@id", SqlDbType.Int)

            cmd.Connection = _connection
            cmd.Transaction = _transaction

            'Set the parameter values
            cmd.Parameters("@id").Value = Assigned_Action_ID

            'Issue the query
            cmd.ExecuteNonQuery()

            Return True

        Catch ex As Exception
            _error.LogError(ex, EventLogEntryType.Error, False)
            Throw New Exception("An error has occurred while processing your request." & vbCrLf & _
                                "Please try again or check the event viewer for additional information.")
        Finally
            If Not cmd Is Nothing Then cmd.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Stores source connection settings and puts the generated key in Connection_ID for
    ''' InsertAction. With nonTransaction the row is written on a separate connection, committed at
    ''' once, and that connection is closed in Finally.
    ''' </summary>
    Public Function InsertConnection(Optional ByVal nonTransaction As Boolean = False) As Boolean
        Dim connect As SqlConnection = Nothing          'The connection if necessary
        Dim cmd As SqlCommand = Nothing                 'The command to insert the connection into the DB
        Dim data As DataSet = Nothing                   'Dataset and adapter necessary for insertion
        Dim adapter As SqlDataAdapter = Nothing
        Dim query As String = ""                        'The query we will use to insert into the DB


        Try

            cmd = New SqlCommand

            'Insert the connection into the DB
            'Set our insert query
            query = "INSERT INTO DI_Connections_T (Connection_Provider_Type_IN,Connection_DSN_Name_VC,Connection_DSN_User_VC" & _
                    ",Connection_DSN_Password_VC,Connection_SQL_Name_VC,Connection_SQL_Catalog_VC,Connection_SQL_Data_Source_VC" & _
                    ",Connection_SQL_User_ID_VC,Connection_SQL_Password_VC,Connection_SQL_Integrated_Security_BT)" & _
                    " VALUES(@Provider,@dsnName,@dsnUser,@dsnPass,@sqlName,@sqlCat,@sqlDat,@sqlUser,@sqlPass,@sqlIntegrated)" & vbNewLine & _
                    "SELECT @@Identity"
            cmd.CommandText = query

            'Add our parameters for the insert
            cmd.Parameters.Add("@Provider", SqlDbType.Int)
            ' Each VarChar(50) value longer than 50 characters, the passwords included, is cut to
            ' 50 by SqlClient.
            cmd.Parameters.Add("@dsnName", SqlDbType.VarChar, 50)
            cmd.Parameters.Add("@dsnUser", SqlDbType.VarChar, 50)
            cmd.Parameters.Add("@dsnPass", SqlDbType.VarChar, 50)
            cmd.Parameters.Add("@sqlName", SqlDbType.VarChar, 50)
            cmd.Parameters.Add("@sqlCat", SqlDbType.VarChar, 50)
            cmd.Parameters.Add("@sqlDat", SqlDbType.VarChar, 50)
            cmd.Parameters.Add("@sqlUser", SqlDbType.VarChar, 50)
            cmd.Parameters.Add("@sqlPass", SqlDbType.VarChar, 50)
            cmd.Parameters.Add("@sqlIntegrated", SqlDbType.Bit)

            'Check to see if we should do the insert without a transaction
            If nonTransaction = True Then
                connect = CType(_localData.EstablishConnection, SqlConnection)
                cmd.Connection = connect
            Else
                cmd.Connection = _connection
                cmd.Transaction = _transaction
            End If

            'Set the parameter values
            cmd.Parameters("@Provider").Value = Connection_Provider_Type
            cmd.Parameters("@dsnName").Value = Connection_DSN_Name
            cmd.Parameters("@dsnUser").Value = Connection_DSN_User
            cmd.Parameters("@dsnPass").Value = Connection_DSN_Password
            cmd.Parameters("@sqlName").Value = Connection_SQL_Name
            cmd.Parameters("@sqlCat").Value = Connection_SQL_Catalog
            cmd.Parameters("@sqlDat").Value = Connection_SQL_Data_Source
            cmd.Parameters("@sqlUser").Value = Connection_SQL_User
            cmd.Parameters("@sqlPass").Value = Connection_SQL_Password
            cmd.Parameters("@sqlIntegrated").Value = Connection_SQL_Integrated_Security
            'Set the data set and the adapter
            adapter = New SqlDataAdapter(cmd)
            data = New DataSet
            'Fill the data set
            adapter.Fill(data)

            'Set the connection ID equal to the ID in the data set returned by the query (SELECT @@Identity)
            Connection_ID = data.Tables(0).Rows(0).Item(0)

            Return True
        Catch ex As Exception
            _error.LogError(ex, EventLogEntryType.Error, False)
            Throw New Exception("An error has occurred while processing your request." & vbCrLf & _
                                "Please try again or check the event viewer for additional information.")
        Finally
            If Not connect Is Nothing Then
                connect.Close()
                connect.Dispose()
                connect = Nothing
            End If
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
            If Not data Is Nothing Then
                data.Dispose()
                data = Nothing
            End If
            If Not adapter Is Nothing Then
                adapter.Dispose()
                adapter = Nothing
            End If
        End Try


    End Function
    ''' <summary>
    ''' Rewrites every column of the row with Connection_ID. With nonTransaction it runs on a
    ''' separate connection that commits at once.
    ''' </summary>
    Public Function UpdateConnection(Optional ByVal nonTransaction As Boolean = False) As Boolean
        Dim newConnection As SqlConnection = Nothing    'The connection if necessary
        Dim cmd As SqlCommand = Nothing                 'The command to update the connection in the DB
        Dim data As DataSet = Nothing                   'Dataset and adapter necessary for the update
        Dim adapter As SqlDataAdapter = Nothing
        Dim query As String = ""                        'The query we will use to update the DB

        Try

            cmd = New SqlCommand

            'Update the connection in the DB
            'Set our update query
            query = "UPDATE DI_Connections_T WITH (READPAST)" & _
                    " SET Connection_Provider_Type_IN = @Provider," & _
                    "Connection_DSN_Name_VC = @dsnName," & _
                    "Connection_DSN_User_VC = @dsnUser," & _
                    "Connection_DSN_Password_VC = @dsnPass," & _
                    "Connection_SQL_Name_VC = @sqlName," & _
                    "Connection_SQL_Catalog_VC = @sqlCat," & _
                    "Connection_SQL_Data_Source_VC = @sqlDat," & _
                    "Connection_SQL_User_ID_VC = @sqlUser," & _
                    "Connection_SQL_Password_VC = @sqlPass," & _
                    "Connection_SQL_Integrated_Security_BT = @sqlIntegrated" & _
                    " WHERE Connection_ID = @conID"
            ' READPAST makes SQL Server skip a row locked by another transaction, so a locked row
            ' is left unchanged and no error is raised.
            cmd.CommandText = query

            'Add our parameters for the update
            cmd.Parameters.Add("@conID", SqlDbType.Int)
            cmd.Parameters.Add("@Provider", SqlDbType.Int)
            cmd.Parameters.Add("@dsnName", SqlDbType.VarChar, 50)
            cmd.Parameters.Add("@dsnUser", SqlDbType.VarChar, 50)
            cmd.Parameters.Add("@dsnPass", SqlDbType.VarChar, 50)
            cmd.Parameters.Add("@sqlName", SqlDbType.VarChar, 50)
            cmd.Parameters.Add("@sqlCat", SqlDbType.VarChar, 50)
            cmd.Parameters.Add("@sqlDat", SqlDbType.VarChar, 50)
            cmd.Parameters.Add("@sqlUser", SqlDbType.VarChar, 50)
            cmd.Parameters.Add("@sqlPass", SqlDbType.VarChar, 50)
            cmd.Parameters.Add("@sqlIntegrated", SqlDbType.Bit)

            'Check to see if we should do the update without a transaction
            If nonTransaction = True Then
                newConnection = CType(_localData.EstablishConnection, SqlConnection)
                cmd.Connection = newConnection
            Else
                cmd.Connection = _connection
                cmd.Transaction = _transaction
            End If


            'Set the parameter values
            cmd.Parameters("@conID").Value = Connection_ID
            cmd.Parameters("@Provider").Value = Connection_Provider_Type
            cmd.Parameters("@dsnName").Value = Connection_DSN_Name
            cmd.Parameters("@dsnUser").Value = Connection_DSN_User
            cmd.Parameters("@dsnPass").Value = Connection_DSN_Password
            cmd.Parameters("@sqlName").Value = Connection_SQL_Name
            cmd.Parameters("@sqlCat").Value = Connection_SQL_Catalog
            cmd.Parameters("@sqlDat").Value = Connection_SQL_Data_Source
            cmd.Parameters("@sqlUser").Value = Connection_SQL_User
            cmd.Parameters("@sqlPass").Value = Connection_SQL_Password
            cmd.Parameters("@sqlIntegrated").Value = Connection_SQL_Integrated_Security
            'Set the data set and the adapter
            adapter = New SqlDataAdapter(cmd)
            ' Fill only executes the UPDATE here; no result set comes back, so the data set stays
            ' empty.
            data = New DataSet
            'Fill the data set
            adapter.Fill(data)

            Return True
        Catch ex As Exception
            _error.LogError(ex, EventLogEntryType.Error, False)
            Throw New Exception("An error has occurred while processing your request." & vbCrLf & _
                                "Please try again or check the event viewer for additional information.")
        Finally
            If Not newConnection Is Nothing Then
                newConnection.Close()
                newConnection.Dispose()
                newConnection = Nothing
            End If
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
            If Not data Is Nothing Then
                data.Dispose()
                data = Nothing
            End If
            If Not adapter Is Nothing Then
                adapter.Dispose()
                adapter = Nothing
            End If
        End Try


    End Function
    ''' <summary>
    ''' Returns False without deleting when the connection is still tied to a profile. The delete
    ''' always runs on its own connection outside _transaction, so it commits at once and
    ''' RollbackTransaction cannot undo it.
    ''' </summary>
    Public Function DeleteConnection() As Boolean
        Dim newConnection As SqlConnection = Nothing    'The connection used for the delete
        Dim cmd As SqlCommand = Nothing                 'The command to delete the connection from the DB
        Dim query As String = ""

        Try

            'Check to see if the connection is tied to a profile.  If it is, we can't get rid of it.
            If IsConnectionTiedToAProfile(Connection_ID) = True Then Return False

            cmd = New SqlCommand

            'Delete the connection from the DB
            'Set our delete query
            query = "DELETE FROM DI_Connections_T WITH (READPAST)" & _
                    " WHERE Connection_ID = @id"
            ' As in UpdateConnection, READPAST skips a locked row, and the method still returns
            ' True.
            cmd.CommandText = query

            'Add our parameters for the delete
            cmd.Parameters.Add("@id", SqlDbType.Int)

            'Open a new connection
            newConnection = CType(_localData.EstablishConnection, SqlConnection)
            cmd.Connection = newConnection

            'Set the parameter values
            cmd.Parameters("@id").Value = Connection_ID
            'Issue the query to delete the connection
            cmd.ExecuteNonQuery()

            Return True
        Catch ex As Exception
            _error.LogError(ex, EventLogEntryType.Error, False)
            Throw New Exception("An error has occurred while processing your request." & vbCrLf & _
                                    "Please try again or check the event viewer for additional information.")
        Finally
            If Not newConnection Is Nothing Then
                ' Dispose also closes the connection.
                newConnection.Dispose()
                newConnection = Nothing
            End If

            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
        End Try

    End Function
    ''' <summary>
    ''' Writes one key relationship for Assigned_Action_ID from the Key_ properties. Fill only runs
    ''' the INSERT, which returns no rows.
    ''' </summary>
    Public Function InsertRelationship() As Boolean
        Dim cmd As SqlCommand = Nothing                 'The command that will insert the relationship to the DB
        Dim data As DataSet = Nothing                   'The data set and adapter needed to insert
        Dim adapter As SqlDataAdapter = Nothing
        Dim query As String = ""

        Try
            cmd = New SqlCommand

            'Insert the relationships that were set up during profile creation
            'Set the query that will insert the relationships
            query = "INSERT INTO DI_Relationships_T (AA_ID,KI_From_Table_VC,KI_From_Key_VC,KI_From_Type_VC" & _
                    ",KI_To_Table_VC,KI_To_Key_VC,KI_To_Type_VC)" & _
                    "VALUES(@aid,@ftable,@fkey,@ftype,@ttable,@tkey,@ttype)"
            cmd.CommandText = query

            'Set up the parameters
            cmd.Parameters.Add("@aid", SqlDbType.Int)
            cmd.Parameters.Add("@ftable", SqlDbType.VarChar, 50)
            cmd.Parameters.Add("@fkey", SqlDbType.VarChar, 50)
            cmd.Parameters.Add("@ftype", SqlDbType.VarChar, 50)
            cmd.Parameters.Add("@ttable", SqlDbType.VarChar, 50)
            cmd.Parameters.Add("@tkey", SqlDbType.VarChar, 50)
            cmd.Parameters.Add("@ttype", SqlDbType.VarChar, 50)
            cmd.Connection = _connection
            cmd.Transaction = _transaction

            'Set the parameter values
            cmd.Parameters("@aid").Value = Assigned_Action_ID
            cmd.Parameters("@ftable").Value = Key_From_Table
            cmd.Parameters("@fkey").Value = Key_From_Field
            cmd.Parameters("@ftype").Value = Key_From_Data_Type
            cmd.Parameters("@ttable").Value = Key_To_Table
            cmd.Parameters("@tkey").Value = Key_To_Field
            cmd.Parameters("@ttype").Value = Key_To_Data_Type
            'Set the data set and the adapter
            adapter = New SqlDataAdapter(cmd)
            data = New DataSet
            'Fill the data set
            adapter.Fill(data)

            Return True

        Catch ex As Exception
            _error.LogError(ex, EventLogEntryType.Error, False)
            Throw New Exception("An error has occurred while processing your request." & vbCrLf & _
                                "Please try again or check the event viewer for additional information.")
        Finally
            If Not cmd Is Nothing Then cmd.Dispose()
            If Not data Is Nothing Then data.Dispose()
            If Not adapter Is Nothing Then adapter.Dispose()
        End Try

    End Function
    Public Function DeleteRelationships() As Boolean
        Dim cmd As SqlCommand = Nothing                 'The command that will delete the relationship to the DB
        Dim query As String = ""

        Try
            cmd = New SqlCommand

            'Delete the relationships of the assigned action
            'Set the query that will delete the relationships
            query = "DELETE FROM DI_Relationships_T " & _
                    "WHERE AA_ID = @id"
            cmd.CommandText = query

            'Set up the parameters
            cmd.Parameters.Add("@id", SqlDbType.Int)
            cmd.Connection = _connection
            cmd.Transaction = _transaction

            'Set the parameter values
            cmd.Parameters("@id").Value = Assigned_Action_ID
            'Issue the query
            cmd.ExecuteNonQuery()

            Return True

        Catch ex As Exception
            _error.LogError(ex, EventLogEntryType.Error, False)
            Throw New Exception("An error has occurred while processing your request." & vbCrLf & _
                                "Please try again or check the event viewer for additional information.")
        Finally
            If Not cmd Is Nothing Then cmd.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Replaces the primary key rows of Assigned_Action_ID: earlier rows for that action are
    ''' deleted first on the same transaction, so after each call only the latest values remain.
    ''' When Assigned_Action_ID is 0 or less the delete is skipped.
    ''' </summary>
    Public Function InsertPrimaryKey() As Boolean
        Dim cmd As SqlCommand = Nothing                 'The command to insert the primary key to the DB
        Dim query As String = ""


        Try
            cmd = New SqlCommand
            'The primary key is the only one that creates a situation where somebody can come in here more than once
            '   for a single action.  It is possible for more than 1 field to be mapped to one primary key.
            '   Therefore, ALL instance of this specific primary key must be deleted from the DB before we
            '   insert a new one.
            'IN ADDITION: We also need to delete any previous instance of the primary key if we are coming in here even once
            '   since we are doing a tuned update on every save of the projec

            If Assigned_Action_ID > 0 Then DeletePrimaryKey()

            'Set the query to insert the primary key
            query = "INSERT INTO DI_Primary_Key_T (AA_ID,PK_Table_Name_VC,PK_Column_Name_VC,PK_Column_Type_VC" & _
                    ",UK_Table_Name_VC,UK_Column_Name_VC,UK_Column_Type_VC)" & _
                    "VALUES(@id,@pkTable,@pkColumn,@pkType,@ukTable,@ukColumn,@ukType)"
            ' If DeletePrimaryKey above fails, the error is logged there and again by the Catch
            ' below before the generic message is thrown.
            cmd.CommandText = query
            'Set up the parameters
            cmd.Parameters.Add("@id", SqlDbType.Int)
            cmd.Parameters.Add("@pkTable", SqlDbType.VarChar, 50)
            cmd.Parameters.Add("@pkColumn", SqlDbType.VarChar, 50)
            cmd.Parameters.Add("@pkType", SqlDbType.VarChar, 50)
            cmd.Parameters.Add("@ukTable", SqlDbType.VarChar, 50)
            cmd.Parameters.Add("@ukColumn", SqlDbType.VarChar, 50)
            cmd.Parameters.Add("@ukType", SqlDbType.VarChar, 50)
            'Set the parameter values
            cmd.Parameters("@id").Value = Assigned_Action_ID
            cmd.Parameters("@pkTable").Value = Primary_Table_Name
            cmd.Parameters("@pkColumn").Value = Primary_Column_Name
            cmd.Parameters("@pkType").Value = Primary_Column_Type
            cmd.Parameters("@ukTable").Value = UpdateKey_TableName
            cmd.Parameters("@ukColumn").Value = UpdateKey_ColumnName
            cmd.Parameters("@ukType").Value = UpdateKey_ColumnType
            cmd.Connection = _connection
            cmd.Transaction = _transaction
            'Issue the query
            cmd.ExecuteNonQuery()

            Return True

        Catch ex As Exception
            _error.LogError(ex, EventLogEntryType.Error, False)
            Throw New Exception("An error has occurred while processing your request." & vbCrLf & _
                                "Please try again or check the event viewer for additional information.")
        Finally
            If Not cmd Is Nothing Then cmd.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Removes every primary key row for Assigned_Action_ID; with none present nothing changes.
    ''' </summary>
    Public Function DeletePrimaryKey() As Boolean
        Dim cmd As SqlCommand = Nothing                 'The command to delete the primary key from the DB
        Dim query As String = ""


        Try
            cmd = New SqlCommand
            'Set the query to delete the primary key
            query = "DELETE FROM DI_Primary_Key_T " & _
                    "WHERE AA_ID = @id"
            cmd.CommandText = query
            'Set up the parameters
            cmd.Parameters.Add("@id", SqlDbType.Int)
            cmd.Connection = _connection
            cmd.Transaction = _transaction
            'Set the parameter values
            cmd.Parameters("@id").Value = Assigned_Action_ID
            'Issue the query
            cmd.ExecuteNonQuery()

            Return True

        Catch ex As Exception
            _error.LogError(ex, EventLogEntryType.Error, False)
            Throw New Exception("An error has occurred while processing your request." & vbCrLf & _
                                "Please try again or check the event viewer for additional information.")
        Finally
            If Not cmd Is Nothing Then cmd.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Stores the select, insert and update statements for Assigned_Action_ID. Text parameters
    ''' carry no size, so the statements are not cut.
    ''' </summary>
    Public Function InsertQuery() As Boolean
        Dim cmd As SqlCommand = Nothing                 'The command to insert the query to the DB
        Dim query As String = ""


        Try
            cmd = New SqlCommand

            'Set the query to insert the query
            query = "INSERT INTO DI_Query_T (AA_ID,SELECT_SQL_TX, INSERT_SQL_TX, UPDATE_SQL_TX)" & _
                    "VALUES(@id,@select,@insert,@update)"
            cmd.CommandText = query
            'Set up the parameters
            cmd.Parameters.Add("@id", SqlDbType.Int)
            cmd.Parameters.Add("@select", SqlDbType.Text)
            cmd.Parameters.Add("@insert", SqlDbType.Text)
            cmd.Parameters.Add("@update", SqlDbType.Text)
            cmd.Connection = _connection
            cmd.Transaction = _transaction
            'Set the parameter values
            cmd.Parameters("@id").Value = Assigned_Action_ID
            cmd.Parameters("@select").Value = Select_Query
            cmd.Parameters("@insert").Value = Insert_Query
            cmd.Parameters("@update").Value = Update_Query
            'Issue the query
            cmd.ExecuteNonQuery()

            Return True

        Catch ex As Exception
            _error.LogError(ex, EventLogEntryType.Error, False)
            Throw New Exception("An error has occurred while processing your request." & vbCrLf & _
                                "Please try again or check the event viewer for additional information.")
        Finally
            If Not cmd Is Nothing Then cmd.Dispose()

        End Try

    End Function
    ''' <summary>
    ''' Removes every stored query row for Assigned_Action_ID.
    ''' </summary>
    Public Function DeleteQuery() As Boolean
        Dim cmd As SqlCommand = Nothing                 'The command to delete the query from the DB
        Dim query As String = ""


        Try
            cmd = New SqlCommand
            'Set the query to delete the query
            query = "DELETE FROM DI_Query_T " & _
                    "WHERE AA_ID = @id"
            cmd.CommandText = query
            'Set up the parameters
            cmd.Parameters.Add("@id", SqlDbType.Int)
            cmd.Connection = _connection
            cmd.Transaction = _transaction
            'Set the parameter values
            cmd.Parameters("@id").Value = Assigned_Action_ID
            'Issue the query
            cmd.ExecuteNonQuery()

            Return True

        Catch ex As Exception
            _error.LogError(ex, EventLogEntryType.Error, False)
            Throw New Exception("An error has occurred while processing your request." & vbCrLf & _
                                "Please try again or check the event viewer for additional information.")
        Finally
            If Not cmd Is Nothing Then cmd.Dispose()
        End Try


    End Function

    ''' <summary>
    ''' Does nothing before BeginTransaction. Writes made with nonTransaction or by DeleteConnection
    ''' are on other connections and are not rolled back.
    ''' </summary>
    Public Sub RollbackTransaction()
        If Not _transaction Is Nothing Then _transaction.Rollback()
    End Sub
    ''' <summary>
    ''' Replaces _connection with a new one from _localData. Calling it after BeginTransaction would
    ''' leave _transaction on a different connection than the commands use, and SqlClient would then
    ''' refuse to run them.
    ''' </summary>
    Public Sub EstablishConnection()
        _connection = CType(_localData.EstablishConnection, SqlConnection)
    End Sub
    ''' <summary>
    ''' SqlConnection.BeginTransaction needs an open connection, so EstablishConnection must return
    ''' one already open. Each call starts a fresh connection and transaction.
    ''' </summary>
    Public Sub BeginTransaction()
        EstablishConnection()
        _transaction = _connection.BeginTransaction(IsolationLevel.ReadCommitted)
    End Sub
    ''' <summary>
    ''' Throws if BeginTransaction has not run, since _transaction is still Nothing.
    ''' </summary>
    Public Sub CommitTransaction()
        _transaction.Commit()
    End Sub
    ''' <summary>
    ''' Queues the relationship in memory only; nothing is written to the database here. The table
    ''' is created on first use.
    ''' </summary>
    Public Sub AssignRelationship()
        Dim newRow As DataRow = Nothing             'Row for new relation

        Try
            If _assignedRelationsTable Is Nothing Then CreateRelationsTable()

            'Create a new row and add it to the table of relationships
            newRow = _assignedRelationsTable.NewRow
            ' Assigned_Action_ID is read now, so it must already hold the action's key.
            newRow("AA_ID") = Assigned_Action_ID
            newRow("KI_From_Table_VC") = Key_From_Table
            newRow("KI_From_Key_VC") = Key_From_Field
            newRow("KI_From_Type_VC") = Key_From_Data_Type
            newRow("KI_To_Table_VC") = Key_To_Table
            newRow("KI_To_Key_VC") = Key_To_Field
            newRow("KI_To_Type_VC") = Key_To_Data_Type
            _assignedRelationsTable.Rows.Add(newRow)
        Catch ex As Exception
            _error.LogError(ex, EventLogEntryType.Error, False)
            Throw New Exception("An error has occurred while processing your request." & vbCrLf & _
                                "Please try again or check the event viewer for additional information.")
        End Try
    End Sub
    ''' <summary>
    ''' Queues one field mapping in memory for Fields_Mapped_ID and Assigned_Action_ID, with
    ''' translationsTable put in its Translations column. No database write happens here.
    ''' </summary>
    Public Sub AssignMapping(Optional ByVal translationsTable As DataTable = Nothing)
        Dim newRow As DataRow = Nothing                 'Row for new mapping

        Try
            If _fieldsMappedForAction Is Nothing Then CreateMappedForActionTable()
            'Create a new row and add it to the table of assigned mapping
            newRow = _fieldsMappedForAction.NewRow

            newRow("FM_ID") = Fields_Mapped_ID
            newRow("AA_ID") = Assigned_Action_ID
            newRow("FromTable") = Fields_FromTable
            newRow("FromField") = Fields_FromField
            newRow("FromType") = Fields_FromType
            newRow("ToTable") = Fields_ToTable
            newRow("ToField") = Fields_ToField
            newRow("ToType") = Fields_ToType
            newRow("MapType") = Fields_Map_Type
            newRow("Imports") = CS_ImportNamespaces
            newRow("MainMethod") = CS_MainMethod
            newRow("SupportingMethods") = CS_SupportingMethods
            newRow("FixedValue") = FixedValue
            newRow("Translations") = translationsTable

            _fieldsMappedForAction.Rows.Add(newRow)

        Catch ex As Exception
            _error.LogError(ex, EventLogEntryType.Error, False)
            Throw New Exception("An error has occurred while processing your request." & vbCrLf & _
                                "Please try again or check the event viewer for additional information.")
        End Try
    End Sub
#End Region


End Class
