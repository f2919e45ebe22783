Imports System.Data.Common
Imports VoipDataAccess.DataSupport.MiscSupport

Public Class AccessHost : Implements IDisposable

    Public Const DEF_SYNCH_MODE As SynchModes = SynchModes.Full
    Public Const DEF_JOURNAL_MODE As JournalModes = JournalModes.Delete

    Private m_Disposed As Boolean = False

    Private m_DatabasePath As String = ""
    Private m_DatabasePassword As String = ""
    Private m_StopEvents As Boolean = False
    ''' <summary>
    ''' Random 'SP' prefix of the current main transaction. Savepoint names append '_' and
    ''' m_NextSaveNum, and single-mode IDs append '_0'.
    ''' </summary>
    Private m_BaseTransID As String = ""
    ''' <summary>
    ''' ID handed out by the latest Begin. An empty value means no savepoint or single transaction
    ''' is outstanding, and Begin requires that before it starts another.
    ''' </summary>
    Private m_ActiveTransID As String = ""
    ''' <summary>
    ''' Suffix for the next savepoint name. It is reset to 1 whenever a main transaction is set up
    ''' or torn down.
    ''' </summary>
    Private m_NextSaveNum As Integer = 0
    ''' <summary>
    ''' Created lazily by Transaction_GetNewBaseID and kept for the life of the instance.
    ''' </summary>
    Private m_TransRng As Random = Nothing
    ''' <summary>
    ''' Deferred DataChanged flags. Main covers changes to publish when the main transaction
    ''' commits. Temp covers changes made inside the current savepoint, and is promoted to Main only
    ''' when that savepoint is released.
    ''' </summary>
    Private m_MainNeedChanged As Boolean = False
    Private m_TempNeedChanged As Boolean = False
    ''' <summary>
    ''' True from a successful Transaction_MultiBegin on SQLite until the Transaction_Destroy that
    ''' follows MultiEnd, Flush or a main commit or rollback.
    ''' </summary>
    Private m_MultiTransActive As Boolean = False
    Private m_Conn As System.Data.Common.DbConnection = Nothing
    ''' <summary>
    ''' The one open DbTransaction, shared by single and multi mode. The command factories attach it
    ''' to each command, so all statements join it.
    ''' </summary>
    Private m_Trans As System.Data.Common.DbTransaction = Nothing
    Private m_SynchMode As SynchModes = DEF_SYNCH_MODE
    Private m_JournalMode As JournalModes = DEF_JOURNAL_MODE
    ''' <summary>
    ''' Any value other than MSAccess is handled by the SQLite branches throughout the class.
    ''' </summary>
    Private m_Provider As DataCommon.DataProviders = DataCommon.DataProviders.SQLite
    Public Event DataChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal DBPath As String, ByVal DBPasswd As String)
        Me.New(DBPath, DBPasswd, DataCommon.DataProviders.SQLite, False)
    End Sub
    Public Sub New(ByVal DBPath As String, ByVal DBPasswd As String, ByVal DBProvider As DataCommon.DataProviders)
        Me.New(DBPath, DBPasswd, DBProvider, False)
    End Sub
    ''' <summary>
    ''' NoEvents starts the instance with DataChanged suppressed. The connection is not opened here;
    ''' Connect must be called.
    ''' </summary>
    Public Sub New(ByVal DBPath As String, ByVal DBPasswd As String, ByVal DBProvider As DataCommon.DataProviders, NoEvents As Boolean)
        MyBase.New()
        m_DatabasePath = DBPath
        m_DatabasePassword = DBPasswd
        m_Provider = DBProvider
        m_StopEvents = NoEvents
    End Sub

    ''' <summary>
    ''' The flag is set before Disconnect, so a repeated Dispose does nothing. Disconnect commits
    ''' any open transaction, so disposing keeps pending work rather than discarding it. Errors are
    ''' swallowed.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            If (m_Disposed = False) Then
                m_Disposed = True
                Me.Disconnect()
            End If
        Catch ex As Exception
            'do nothing
        End Try
    End Sub

#Region "   Public Properties"

    ''' <summary>
    ''' Empty when no Begin is outstanding. Otherwise it holds the ID that Commit or Rollback must
    ''' receive, e.g. 'SP4821_2' in multi mode.
    ''' </summary>
    Public ReadOnly Property ActiveTransID() As String
        Get
            Return m_ActiveTransID
        End Get
    End Property
    ''' <summary>
    ''' The setter silently ignores the value while a connection object exists, even a closed one,
    ''' because Connect is the only reader of the path.
    ''' </summary>
    Public Property DatabasePath() As String
        Get
            Return m_DatabasePath
        End Get
        Set(ByVal Value As String)
            If (m_Conn Is Nothing) Then
                m_DatabasePath = Value
            End If
        End Set
    End Property
    Public Property DatabasePassword() As String
        Get
            Return m_DatabasePassword
        End Get
        Set(ByVal Value As String)
            If (m_Conn Is Nothing) Then
                m_DatabasePassword = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Values outside the enum are dropped by IsDefined, and changes while a connection exists are
    ''' ignored, so a new mode only takes effect at the next Connect after Disconnect.
    ''' </summary>
    Public Property JournalMode() As JournalModes
        Get
            Return m_JournalMode
        End Get
        Set(ByVal value As JournalModes)
            If (m_Conn Is Nothing) Then
                If [Enum].IsDefined(GetType(JournalModes), value) = True Then
                    m_JournalMode = value
                End If
            End If
        End Set
    End Property
    Public Property SynchMode() As SynchModes
        Get
            Return m_SynchMode
        End Get
        Set(ByVal value As SynchModes)
            If (m_Conn Is Nothing) Then
                If [Enum].IsDefined(GetType(SynchModes), value) = True Then
                    m_SynchMode = value
                End If
            End If
        End Set
    End Property
    Public Property Provider() As DataCommon.DataProviders
        Get
            Return m_Provider
        End Get
        Set(ByVal Value As DataCommon.DataProviders)
            If (m_Conn Is Nothing) Then
                If [Enum].IsDefined(GetType(DataCommon.DataProviders), Value) = True Then
                    m_Provider = Value
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Unlike the other settings, this can change while connected. While it is True, DataChanged is
    ''' neither raised nor queued for a later commit.
    ''' </summary>
    Public Property StopEvents() As Boolean
        Get
            Return m_StopEvents
        End Get
        Set(ByVal Value As Boolean)
            m_StopEvents = Value
        End Set
    End Property

#End Region

#Region "   Public DB Connections"

    Public Function Connect() As Boolean
        Dim BuildOk As Boolean = False
        Dim strSQL As String = ""
        Try
            ' Disconnect first commits and closes any previous connection, so calling Connect
            ' twice reopens cleanly instead of keeping the old connection.
            If (Me.Disconnect() = True) Then
                ' An empty path gives False without an exception.
                If (Len(m_DatabasePath) > 0) Then
                    Dim strConnect As String = Me.BuildConnectString(m_DatabasePath, m_DatabasePassword)
                    If (strConnect.Length > 0) Then
                        Select Case m_Provider
                            Case DataCommon.DataProviders.MSAccess
                                m_Conn = New System.Data.OleDb.OleDbConnection(strConnect)
                                m_Conn.Open()
                                BuildOk = True
                            Case Else
                                m_Conn = New System.Data.SQLite.SQLiteConnection(strConnect)
                                m_Conn.Open()
                                'enable foreign keys ASAP who cares about speed
                                strSQL = "PRAGMA foreign_keys=ON"
                                ' SQLite keeps foreign_keys per connection, so it must be enabled
                                ' again after every open.
                                Me.PerformCommand(strSQL)
                                If (m_SynchMode <> SynchModes.Full) Then
                                    Me.SynchMode_SetMode(m_SynchMode)
                                End If
                                ' NotSet leaves the database's own journal mode in place. The
                                ' default Delete is sent on every open.
                                If (m_JournalMode <> JournalModes.NotSet) Then
                                    Me.JournalMode_SetMode(m_JournalMode)
                                End If
                                BuildOk = True
                        End Select
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            If (BuildOk = False) Then
                Me.Disconnect()
            End If
        End Try
        Return BuildOk
    End Function

    ''' <summary>
    ''' Tries both Close and Dispose even if the commit or Close throws, and reports True once the
    ''' reference is cleared. Errors are only traced.
    ''' </summary>
    Public Function Disconnect() As Boolean
        Try
            ' Commits, rather than rolls back, any open main transaction, including a multi-mode
            ' one with unreleased savepoints, before closing.
            Me.Transaction_Flush()
            If (Me.m_Conn IsNot Nothing) Then
                Me.m_Conn.Close()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
        Try
            If (Me.m_Conn IsNot Nothing) Then
                Me.m_Conn.Dispose()
                Me.m_Conn = Nothing
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
        If (Me.m_Conn Is Nothing) Then
            'cleaned up ok if we have no connection object reference
            Return True
        Else
            'still thinks connection object exists? impossible?
            Return False
        End If
    End Function

    ''' <summary>
    ''' True only for an existing connection in the Open state. A connection that was created but is
    ''' closed or broken gives False.
    ''' </summary>
    Public Function IsConnected() As Boolean
        Dim MatchOk As Boolean = False

        Try
            If (Not Me.m_Conn Is Nothing) Then
                If (Me.m_Conn.State = ConnectionState.Open) Then
                    Return True
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try

        Return MatchOk
    End Function

    ''' <summary>
    ''' The MSAccess string targets the Jet 4.0 OLE DB provider and adds the password only when one
    ''' is given. The SQLite string sets format version 3 and does not include the password.
    ''' </summary>
    Private Function BuildConnectString(ByVal DBPath As String, ByVal DBPasswd As String) As String
        Dim strConnect As String
        Try
            Select Case m_Provider
                Case DataCommon.DataProviders.MSAccess
                    strConnect = "Provider=Microsoft.Jet.OLEDB.4.0;" & _
                                       "Data Source=" & DBPath & ";"
                    If Len(DBPasswd) > 0 Then
                        strConnect = strConnect & _
                                     "Jet OLEDB:Database Password=" & DBPasswd & ";"
                    End If
                Case Else
                    strConnect = "Data Source=" & DBPath & ";" & _
                                       "Version=3;"
            End Select
            Return strConnect
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns False for non-SQLite providers, while any transaction is open, or when not
    ''' connected. SQLite cannot run VACUUM inside a transaction, which is why an open m_Trans
    ''' blocks it.
    ''' </summary>
    Public Function PerformVacuum() As Boolean
        PerformVacuum = False
        Try
            If (m_Provider = DataCommon.DataProviders.SQLite) Then
                If (Me.m_Trans Is Nothing) Then
                    If (IsConnected() = True) Then
                        PerformCommand("VACUUM")
                        PerformVacuum = True
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Creates and disposes an unopened SQLite connection and reads its ServerVersion. There is no
    ''' Try here, so anything the property throws reaches the caller.
    ''' </summary>
    Public Sub PreloadProviders()
        Using tstSQLiteConn As New System.Data.SQLite.SQLiteConnection
            Dim resVer = tstSQLiteConn.ServerVersion

        End Using
    End Sub

#End Region

#Region "   Protected DB Functions"

    ''' <summary>
    ''' Returns a command with no text, bound to the current connection (Nothing if not connected)
    ''' and to the open transaction, if any. The caller owns and must dispose it. AllOk is set only
    ''' in the Catch, so on failure the Finally disposes the command and Nothing is returned.
    ''' </summary>
    Protected Friend Function GetDbCommand() As System.Data.Common.DbCommand
        Dim AllOk As Boolean = False
        Dim DBCmd As System.Data.Common.DbCommand = Nothing

        Try
            Select Case m_Provider
                Case DataCommon.DataProviders.MSAccess
                    DBCmd = New System.Data.OleDb.OleDbCommand
                Case Else
                    DBCmd = New System.Data.SQLite.SQLiteCommand
            End Select
            DBCmd.Connection = m_Conn
            If (Me.Transaction_InProgress() = True) Then
                DBCmd.Transaction = m_Trans
            End If
            Return DBCmd
        Catch ex As Exception
            AllOk = True
            Trace.WriteLine(ex.ToString)
        Finally
            If (AllOk = True) Then
                If (DBCmd Is Nothing = False) Then
                    DBCmd.Dispose()
                    DBCmd = Nothing
                End If
            End If
        End Try
        Return DBCmd
    End Function

    ''' <summary>
    ''' Same as the parameterless overload, but with the SQL passed to the provider constructor.
    ''' Every Execute*Query and the string forms of PerformCommand build their commands here.
    ''' </summary>
    Protected Friend Function GetDbCommand(ByVal strSQL As String) As System.Data.Common.DbCommand
        Dim AllOk As Boolean = False
        Dim DBCmd As System.Data.Common.DbCommand = Nothing

        Try
            Select Case m_Provider
                Case DataCommon.DataProviders.MSAccess
                    DBCmd = New System.Data.OleDb.OleDbCommand(strSQL, m_Conn)
                Case Else
                    DBCmd = New System.Data.SQLite.SQLiteCommand(strSQL, m_Conn)
            End Select
            If (Me.Transaction_InProgress() = True) Then
                DBCmd.Transaction = m_Trans
            End If
            Return DBCmd
        Catch ex As Exception
            AllOk = True
            Trace.WriteLine(ex.ToString)
        Finally
            If (AllOk = True) Then
                If (DBCmd Is Nothing = False) Then
                    DBCmd.Dispose()
                    DBCmd = Nothing
                End If
            End If
        End Try
        Return DBCmd
    End Function

    ''' <summary>
    ''' Builds a provider command builder over the adapter so it can generate INSERT, UPDATE and
    ''' DELETE from the adapter's select. ByRef is never used to replace the adapter. On failure the
    ''' builder is disposed and Nothing is returned.
    ''' </summary>
    Protected Friend Function GetDbCommandBuilder(ByRef dbAdapter As System.Data.Common.DbDataAdapter) As System.Data.Common.DbCommandBuilder
        Dim AllOk As Boolean = False
        Dim DBCmd As System.Data.Common.DbCommandBuilder = Nothing

        Try
            Select Case m_Provider
                Case DataCommon.DataProviders.MSAccess
                    DBCmd = New System.Data.OleDb.OleDbCommandBuilder(dbAdapter)
                Case Else
                    DBCmd = New System.Data.SQLite.SQLiteCommandBuilder(dbAdapter)
            End Select

            Return DBCmd
        Catch ex As Exception
            AllOk = True
            Trace.WriteLine(ex.ToString)
        Finally
            If (AllOk = True) Then
                If (DBCmd Is Nothing = False) Then
                    DBCmd.Dispose()
                    DBCmd = Nothing
                End If
            End If
        End Try
        Return DBCmd
    End Function

    ''' <summary>
    ''' Only SelectCommand has the open transaction attached here. The caller owns the adapter;
    ''' FillDataTable disposes it with Using.
    ''' </summary>
    Protected Friend Function GetDbDataAdapter(ByVal strSQL As String) As System.Data.Common.DbDataAdapter
        Dim AllOk As Boolean = False
        Dim Adapter As System.Data.Common.DbDataAdapter = Nothing

        Try
            Select Case m_Provider
                Case DataCommon.DataProviders.MSAccess
                    Adapter = New System.Data.OleDb.OleDbDataAdapter(strSQL, m_Conn)
                Case Else
                    Adapter = New System.Data.SQLite.SQLiteDataAdapter(strSQL, m_Conn)
            End Select
            If (Me.Transaction_InProgress() = True) Then
                Adapter.SelectCommand.Transaction = m_Trans
            End If
            Return Adapter
        Catch ex As Exception
            AllOk = True
            Trace.WriteLine(ex.ToString)
        Finally
            If (AllOk = True) Then
                If (Adapter Is Nothing = False) Then
                    Adapter.Dispose()
                    Adapter = Nothing
                End If
            End If
        End Try
        Return Adapter
    End Function

    ''' <summary>
    ''' Untyped parameter of the class matching m_Provider, for callers that set the name, type and
    ''' value themselves.
    ''' </summary>
    Protected Friend Function GetDbParameter() As System.Data.Common.DbParameter
        Select Case m_Provider
            Case DataCommon.DataProviders.MSAccess
                Return New System.Data.OleDb.OleDbParameter
            Case Else
                Return New System.Data.SQLite.SQLiteParameter
        End Select
    End Function

    ''' <summary>
    ''' OleDb takes the name and value as they are. SQLite gets explicit types for the two cases
    ''' below, and everything else is typed from the value.
    ''' </summary>
    Protected Friend Function GetDbParameter(ByVal name As String, ByVal value As Object) As System.Data.Common.DbParameter
        Select Case m_Provider
            Case DataCommon.DataProviders.MSAccess
                Return New System.Data.OleDb.OleDbParameter(name, value)
            Case Else
                If (TypeOf value Is Byte()) Then
                    'need to manually set DbType.Binary
                    Dim lclParam As New System.Data.SQLite.SQLiteParameter(name, DbType.Binary)
                    lclParam.Value = value
                    Return lclParam
                ElseIf (TypeOf value Is UInteger) Then
                    'force Int64
                    Dim lclParam As New System.Data.SQLite.SQLiteParameter(name, DbType.Int64)
                    lclParam.Value = value
                    Return lclParam
                Else
                    'auto-type assignment
                    Return New System.Data.SQLite.SQLiteParameter(name, value)
                End If

        End Select
    End Function

    ''' <summary>
    ''' ExecuteScalar returns the first column of the first row. No rows (Nothing) and NULL (DBNull)
    ''' both yield False, and a number converts through CType, e.g. 0 to False and 1 to True.
    ''' Exceptions are not caught here.
    ''' </summary>
    Protected Friend Function ExecuteBoolQuery(ByVal strSQL As String) As Boolean
        'safe function for anything but IDENTITY values/statements
        Dim ReturnObj As Object = Nothing
        Dim ReturnVal As Boolean = False
        Using DBCmd As DbCommand = Me.GetDbCommand(strSQL)
            ReturnObj = DBCmd.ExecuteScalar()
            If (ReturnObj Is Nothing = False) Then
                If (IsDBNull(ReturnObj) = False) Then
                    ReturnVal = CType(ReturnObj, Boolean)
                End If
            End If
        End Using
        Return ReturnVal
    End Function

    ''' <summary>
    ''' Gives 0 for no rows or NULL. CType to Integer throws OverflowException for values above
    ''' 2,147,483,647, so larger results need ExecuteObjQuery.
    ''' </summary>
    Protected Friend Function ExecuteIntQuery(ByVal strSQL As String) As Integer
        'safe function for anything but IDENTITY values/statements
        Dim ReturnObj As Object = Nothing
        Dim ReturnVal As Integer = 0
        Using DBCmd As DbCommand = Me.GetDbCommand(strSQL)
            ReturnObj = DBCmd.ExecuteScalar()
            If (ReturnObj Is Nothing = False) Then
                If (IsDBNull(ReturnObj) = False) Then
                    ReturnVal = CType(ReturnObj, Integer)
                End If
            End If
        End Using
        Return ReturnVal
    End Function

    ''' <summary>
    ''' Returns DefaultValue instead of 0 for no rows or NULL. For example, SELECT MAX(ID) on an
    ''' empty table returns NULL and so gives DefaultValue, letting callers tell an empty result
    ''' from a real 0.
    ''' </summary>
    Protected Friend Function ExecuteIntQuery(ByVal strSQL As String, DefaultValue As Integer) As Integer
        'safe function for anything but IDENTITY values/statements
        Dim ReturnObj As Object = Nothing
        Dim ReturnVal As Integer = DefaultValue
        Using DBCmd As DbCommand = Me.GetDbCommand(strSQL)
            ReturnObj = DBCmd.ExecuteScalar()
            If (ReturnObj Is Nothing = False) Then
                If (IsDBNull(ReturnObj) = False) Then
                    ReturnVal = CType(ReturnObj, Integer)
                End If
            End If
        End Using
        Return ReturnVal
    End Function

    ''' <summary>
    ''' Binds the given parameters to this command before executing. A Nothing or empty list runs
    ''' the SQL without parameters, and an empty result gives 0.
    ''' </summary>
    Protected Friend Function ExecuteIntQuery(ByVal strSQL As String, params As List(Of DbParameter)) As Integer
        'safe function for anything but IDENTITY values/statements
        Dim ReturnObj As Object = Nothing
        Dim ReturnVal As Integer = 0
        Using DBCmd As DbCommand = Me.GetDbCommand(strSQL)
            If (params Is Nothing = False) AndAlso (params.Count > 0) Then
                'if we needed to optimize this occasionally you could always keep parameters as a member in AccessHost
                DBCmd.Parameters.AddRange(params.ToArray)
            End If
            ReturnObj = DBCmd.ExecuteScalar()
            If (ReturnObj Is Nothing = False) Then
                If (IsDBNull(ReturnObj) = False) Then
                    ReturnVal = CType(ReturnObj, Integer)
                End If
            End If
        End Using
        Return ReturnVal
    End Function

    ''' <summary>
    ''' Returns the raw scalar with DBNull mapped to Nothing, so callers check for Nothing and
    ''' convert the type themselves.
    ''' </summary>
    Protected Friend Function ExecuteObjQuery(ByVal strSQL As String) As Object
        'safe function for anything but IDENTITY values/statements
        Dim ReturnObj As Object = Nothing
        Dim ReturnVal As Object = Nothing
        Using DBCmd As DbCommand = Me.GetDbCommand(strSQL)
            ReturnObj = DBCmd.ExecuteScalar()
            If (ReturnObj Is Nothing = False) Then
                If (IsDBNull(ReturnObj) = False) Then
                    ReturnVal = ReturnObj
                End If
            End If
        End Using
        Return ReturnVal
    End Function

    ''' <summary>
    ''' Nothing and NULL give String.Empty. Scalars that are not strings, such as numbers, are
    ''' converted by CType, e.g. 42 becomes '42'.
    ''' </summary>
    Protected Friend Function ExecuteStrQuery(ByVal strSQL As String) As String
        'safe function for anything but IDENTITY values/statements
        Dim ReturnObj As Object = Nothing
        Dim ReturnVal As String = String.Empty
        Using DBCmd As DbCommand = Me.GetDbCommand(strSQL)
            ReturnObj = DBCmd.ExecuteScalar()
            If (ReturnObj Is Nothing = False) Then
                If (IsDBNull(ReturnObj) = False) Then
                    ReturnVal = CType(ReturnObj, String)
                End If
            End If
        End Using
        Return ReturnVal
    End Function

    Protected Friend Function FillDataTable(ByVal TableName As String, ByVal strSQL As String) As DataTable
        Return Me.FillDataTable(TableName, strSQL, False)
    End Function

    ''' <summary>
    ''' With FillSchema True, column types and key information are read from the source before the
    ''' rows, so the table carries its primary key; otherwise Fill adds only the columns it finds.
    ''' On failure the partly built table is disposed and the original exception is rethrown to the
    ''' caller.
    ''' </summary>
    Protected Friend Function FillDataTable(ByVal TableName As String, ByVal strSQL As String, ByVal FillSchema As Boolean) As DataTable
        Dim DTable As DataTable = Nothing
        Try
            DTable = New DataTable(TableName)
            Using DAdapter As DbDataAdapter = Me.GetDbDataAdapter(strSQL)
                If FillSchema Then DAdapter.FillSchema(DTable, SchemaType.Source)
                DAdapter.Fill(DTable)
            End Using
            Return DTable
        Catch ex As Exception
            Try
                If (DTable Is Nothing = False) Then
                    DTable.Dispose()
                    DTable = Nothing
                End If
            Catch InnerEx As Exception
            Finally
                Throw ex
            End Try
        End Try
    End Function

    ''' <summary>
    ''' Runs a command that the caller built and still owns. It is not disposed here, which lets
    ''' PerformMultiCommands reuse one command. DataChanged is requested only when at least one row
    ''' was affected.
    ''' </summary>
    Protected Friend Function PerformCommand(ByRef dbCmd As DbCommand) As Integer
        Dim AllOk As Integer = 0

        AllOk = dbCmd.ExecuteNonQuery()
        If (AllOk > 0 And Me.m_StopEvents = False) Then Me.RaiseDataChanged()

        Return AllOk
    End Function

    ''' <summary>
    ''' Builds, runs and disposes a command for the SQL. The row count decides whether DataChanged
    ''' is requested, so an UPDATE that matches no rows returns 0 and raises nothing.
    ''' </summary>
    Protected Friend Function PerformCommand(ByVal strSQL As String) As Integer
        Dim AllOk As Integer = 0

        Using DBCmd As DbCommand = Me.GetDbCommand(strSQL)
            AllOk = DBCmd.ExecuteNonQuery()
            If (AllOk > 0 And Me.m_StopEvents = False) Then Me.RaiseDataChanged()
        End Using

        Return AllOk
    End Function

    ''' <summary>
    ''' Parameterized form of the string overload. The list's parameters are attached to the
    ''' temporary command before it runs.
    ''' </summary>
    Protected Friend Function PerformCommand(ByVal strSQL As String, params As List(Of DbParameter)) As Integer
        Dim AllOk As Integer = 0

        Using DBCmd As DbCommand = Me.GetDbCommand(strSQL)
            If (params Is Nothing = False) AndAlso (params.Count > 0) Then
                'if we needed to optimize this occasionally you could always keep parameters as a member in AccessHost
                DBCmd.Parameters.AddRange(params.ToArray)
            End If
            AllOk = DBCmd.ExecuteNonQuery()
            If (AllOk > 0 And Me.m_StopEvents = False) Then Me.RaiseDataChanged()
        End Using

        Return AllOk
    End Function

    ''' <summary>
    ''' Convenience overload that discards whether any statement changed rows.
    ''' </summary>
    Protected Friend Function PerformMultiCommands(cmds As List(Of String)) As Boolean
        Dim chg As Boolean = False
        Return Me.PerformMultiCommands(cmds, chg)
    End Function

    ''' <summary>
    ''' Runs each non-empty string in order through one reused command, which keeps the open
    ''' transaction attached to all of them. Returns True even when nothing ran. An exception stops
    ''' the loop and propagates, leaving earlier statements executed unless the caller rolls back.
    ''' For example, statements affecting 0, 2 and 0 rows set AnyChanged to True.
    ''' </summary>
    Protected Friend Function PerformMultiCommands(cmds As List(Of String), ByRef AnyChanged As Boolean) As Boolean
        AnyChanged = False
        If (cmds Is Nothing = False) AndAlso (cmds.Count > 0) Then
            Dim AllOk As Integer = 0
            Dim tstSQL As String
            Using DBCmd As DbCommand = Me.GetDbCommand()
                For Each tstSQL In cmds
                    If (tstSQL Is Nothing = False) AndAlso (tstSQL.Length > 0) Then
                        DBCmd.CommandText = tstSQL
                        AllOk = Me.PerformCommand(DBCmd)
                        If (AllOk > 0) Then
                            AnyChanged = True
                        End If
                    End If
                Next
            End Using
        End If

        Return True
    End Function

    ''' <summary>
    ''' Sends the table's pending inserts, updates and deletes through the adapter, then marks every
    ''' row unchanged. If Update throws, AcceptChanges is not reached and the rows keep their
    ''' pending state.
    ''' </summary>
    Protected Friend Function PerformUpdate(ByRef dbAdapter As DbDataAdapter, ByRef dbTable As DataTable) As Integer
        Dim AllOk As Integer = 0

        AllOk = dbAdapter.Update(dbTable)
        If (AllOk > 0 And Me.m_StopEvents = False) Then Me.RaiseDataChanged()
        dbTable.AcceptChanges()

        Return AllOk
    End Function

    ''' <summary>
    ''' Single-row form of PerformUpdate: the row is wrapped in a one-element array so only that row
    ''' is sent. A Nothing row returns 0 without touching the adapter.
    ''' </summary>
    Protected Friend Function PerformRowUpdate(ByRef dbAdapter As DbDataAdapter, ByRef dbRow As DataRow) As Integer
        Dim AllOk As Integer = 0
        Dim Rows(0) As DataRow

        If (dbRow Is Nothing = False) Then
            Rows(0) = dbRow
            AllOk = dbAdapter.Update(Rows)
            If (AllOk > 0 And Me.m_StopEvents = False) Then Me.RaiseDataChanged()
            dbRow.AcceptChanges()
        End If

        Return AllOk
    End Function

#End Region

#Region "   Delayed Event Handlers"

    ''' <summary>
    ''' Outside a transaction the event fires at once, and any stale pending flags are cleared.
    ''' Inside one it is only recorded: in the temp flag when a savepoint is active in multi mode,
    ''' otherwise in the main flag. This way listeners never see changes that a later rollback could
    ''' undo.
    ''' </summary>
    Private Sub RaiseDataChanged()
        Try
            If (Me.m_Trans Is Nothing) Then
                Me.m_MainNeedChanged = False
                Me.m_TempNeedChanged = False
                If (Me.m_StopEvents = False) Then
                    RaiseEvent DataChanged(Me, New EventArgs)
                End If
            Else
                If (Me.m_StopEvents = False) Then
                    If (Me.m_MultiTransActive = True) And (Me.m_ActiveTransID.Length > 0) Then
                        Me.m_TempNeedChanged = True
                    Else
                        Me.m_MainNeedChanged = True
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Called only after a successful main commit. It fires one DataChanged however many changes
    ''' were queued, e.g. five updating statements in one transaction produce a single event.
    ''' </summary>
    Private Sub RaiseChangedOnCommit()
        Try
            If (Me.m_MainNeedChanged = True) Or (Me.m_TempNeedChanged = True) Then
                Me.m_MainNeedChanged = False
                Me.m_TempNeedChanged = False
                If (Me.m_StopEvents = False) Then
                    RaiseEvent DataChanged(Me, New EventArgs)
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

#End Region

#Region "   Single Transactions"

    ''' <summary>
    ''' Resetting in the Finally returns the mode, IDs, counter and pending flags to single mode
    ''' even if disposing the transaction throws. Dropping the flags here is what keeps a
    ''' rolled-back transaction from ever raising DataChanged.
    ''' </summary>
    Private Sub Transaction_Destroy()
        Try
            If (Me.m_Trans Is Nothing = False) Then
                Me.m_Trans.Dispose()
                Me.m_Trans = Nothing
            End If
        Catch ex As Exception
            'do nothing
        Finally
            Me.Transaction_InitMain()
        End Try
    End Sub
    ''' <summary>
    ''' No open transaction counts as success. On success the deferred DataChanged fires. If Commit
    ''' throws, a rollback is attempted, but m_Trans is not cleared here, so callers follow with
    ''' Transaction_Destroy.
    ''' </summary>
    Private Function Transaction_DoMainCommit() As Boolean
        Dim AllOk As Boolean = False
        Try
            If (Me.m_Trans Is Nothing) Then
                'we didn't have a main transaction in progress anyway
                AllOk = True
            Else
                'the main transaction was in progress, commit the changes
                Me.m_Trans.Commit()
                AllOk = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            If (AllOk = True) Then
                Me.RaiseChangedOnCommit()
            Else
                'oops, do a rollback to prevent any code locks
                Me.Transaction_DoMainRollback()
            End If
        End Try
        Return AllOk
    End Function
    ''' <summary>
    ''' Returns False only when Rollback throws. The transaction object is left for
    ''' Transaction_Destroy to dispose.
    ''' </summary>
    Private Function Transaction_DoMainRollback() As Boolean
        Dim AllOk As Boolean = False
        Try
            If (Me.m_Trans Is Nothing = True) Then
                'we didn't have a main transaction in progress anyway
                AllOk = True
            Else
                'the main transaction was in progress, abort the transaction
                Me.m_Trans.Rollback()
                AllOk = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return AllOk
    End Function
    ''' <summary>
    ''' The generator is seeded once from the low 31 bits of the clock ticks. Next(1000, 9999)
    ''' yields 1000 to 9998, so IDs look like 'SP4821', which also serves as a savepoint name
    ''' prefix.
    ''' </summary>
    Private Function Transaction_GetNewBaseID() As String
        If (m_TransRng Is Nothing = True) Then
            Me.m_TransRng = New Random(CInt((Date.Now.Ticks And Integer.MaxValue)))
        End If
        Return "SP" & m_TransRng.Next(1000, 9999)
    End Function
    ''' <summary>
    ''' Full reset used when a main transaction starts or ends. m_NextSaveNum starts at 1, so the
    ''' first savepoint is the base plus '_1'.
    ''' </summary>
    Private Sub Transaction_InitMain()
        Me.Transaction_InitTrack()
        Me.m_MultiTransActive = False
        Me.m_MainNeedChanged = False
        Me.m_NextSaveNum = 1
        Me.m_BaseTransID = ""
    End Sub
    ''' <summary>
    ''' Clears only the current savepoint or single ID and its temp flag. The main transaction and
    ''' the main flag are kept.
    ''' </summary>
    Private Sub Transaction_InitTrack()
        Me.m_ActiveTransID = ""
        Me.m_TempNeedChanged = False
    End Sub

    ' The LSS screens begin without keeping the ID; they end with the parameterless Commit/Rollback.
    Public Function Transaction_Begin() As Boolean
        Dim TransID As String = ""
        Return Me.Transaction_Begin(TransID)
    End Function
    ''' <summary>
    ''' Fails, with False and an empty TransID, when not connected or when an earlier Begin is still
    ''' outstanding, so only one level is tracked at a time. In multi mode it issues a SAVEPOINT
    ''' inside the main transaction; in single mode it opens a new DbTransaction.
    ''' </summary>
    Public Function Transaction_Begin(ByRef TransID As String) As Boolean
        Dim AllOk As Boolean = False
        Try
            TransID = ""

            If (Me.m_Conn Is Nothing = False) Then
                If (Me.m_ActiveTransID.Length = 0) Then
                    If (Me.m_MultiTransActive = True) Then
                        'multi-mode
                        If (Me.m_Trans Is Nothing = False) AndAlso (Me.m_BaseTransID.Length > 0 And Me.m_NextSaveNum > 0 And Me.m_NextSaveNum < Integer.MaxValue) Then
                            Me.Transaction_InitTrack()
                            ' For example, base 'SP4821' with counter 1 gives 'SP4821_1', and the
                            ' next Begin after a commit or rollback gives 'SP4821_2'.
                            Dim SvName As String = Me.m_BaseTransID & "_" & Me.m_NextSaveNum
                            Dim SvCmd As String
                            SvCmd = "SAVEPOINT " & SvName
                            ' The SAVEPOINT runs through PerformCommand, so GetDbCommand attaches
                            ' m_Trans and the statement joins the main transaction.
                            Me.PerformCommand(SvCmd)
                            Me.m_ActiveTransID = SvName
                            TransID = Me.m_ActiveTransID
                            AllOk = True
                            Me.m_NextSaveNum = Me.m_NextSaveNum + 1
                        End If
                    Else
                        'single-mode
                        If (Me.m_Trans Is Nothing = True) Then
                            'and no transaction still going
                            Me.Transaction_InitMain()
                            ' Single mode starts only when no DbTransaction exists. The '_0'
                            ' suffix marks a single-mode ID, e.g. 'SP4821_0'.
                            Dim BaseTrnID As String = Me.Transaction_GetNewBaseID()
                            Dim NewTrnID As String = BaseTrnID & "_0"
                            Me.m_Trans = Me.m_Conn.BeginTransaction()
                            Me.m_BaseTransID = BaseTrnID
                            Me.m_ActiveTransID = NewTrnID
                            TransID = Me.m_ActiveTransID
                            AllOk = True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return AllOk
    End Function
    Public Function Transaction_Commit() As Boolean
        Return Me.Transaction_Commit(Me.m_ActiveTransID)
    End Function
    ''' <summary>
    ''' A mismatched TransID leaves everything unchanged and returns False. With no active ID or no
    ''' transaction, multi mode just clears the tracking, and single mode commits whatever main
    ''' transaction exists.
    ''' </summary>
    Public Function Transaction_Commit(ByVal TransID As String) As Boolean
        Dim CmdStr As String
        Dim NeedMClean As Boolean
        Dim AllOk As Boolean = False
        Try
            If (Me.m_MultiTransActive = True) Then
                'multi-mode
                If (Me.m_ActiveTransID.Length = 0) Or (Me.m_Trans Is Nothing = True) Then
                    'no active transaction
                    Me.Transaction_InitTrack()
                    AllOk = True
                Else
                    If (Me.m_ActiveTransID = TransID) Then
                        'valid active transaction, commit if provided ID matches
                        Try
                            ' RELEASE keeps the savepoint's work inside the main transaction,
                            ' which only Transaction_MultiEnd makes durable. The temp flag is
                            ' promoted so that DataChanged fires at that final commit.
                            CmdStr = "RELEASE " & Me.m_ActiveTransID
                            Me.PerformCommand(CmdStr)
                            If (Me.m_TempNeedChanged = True) And (Me.m_StopEvents = False) Then
                                Me.m_MainNeedChanged = True
                            End If
                            Me.Transaction_InitTrack()
                            AllOk = True
                        Catch ex As Exception
                            Trace.WriteLine(ex.ToString)
                        Finally
                            If (AllOk = False) Then
                                'oops, do a rollback to prevent any code locks
                                Me.Transaction_Rollback(Me.m_ActiveTransID)
                            End If
                        End Try
                    End If
                End If
            Else
                'single-mode
                Try
                    If (Me.m_Trans Is Nothing = True) Then
                        'no main transaction to worry about
                        NeedMClean = True
                    Else
                        If (Me.m_ActiveTransID.Length = 0) Then
                            'no active transaction pending right now
                            NeedMClean = True
                        Else
                            If (Me.m_ActiveTransID = TransID) Then
                                'we're committing the current active transaction in single-mode
                                'this also means that if the main transaction is empty for some reason
                                'committing with no main transaction will instantly clean up active
                                NeedMClean = True
                            End If
                        End If
                    End If
                    If (NeedMClean = True) Then
                        'commit the main transaction
                        AllOk = Me.Transaction_DoMainCommit()
                    End If
                Catch ex As Exception
                    Trace.WriteLine(ex.ToString)
                Finally
                    ' Destroy also runs after a failed commit, since Transaction_DoMainCommit has
                    ' already rolled back. The instance therefore returns to single mode either
                    ' way.
                    If (AllOk = True) Or (NeedMClean = True) Then
                        'clean-up if main commit worked or if main was bad
                        Me.Transaction_Destroy()
                    End If
                End Try
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return AllOk
    End Function
    Public Function Transaction_Rollback() As Boolean
        Return Me.Transaction_Rollback(Me.m_ActiveTransID)
    End Function
    ' The LSS screens pass whether their transaction is open: only an open one is rolled back.
    Public Function Transaction_Rollback(ByVal InTrans As Boolean) As Boolean
        Return (Not InTrans) OrElse Me.Transaction_Rollback()
    End Function
    ''' <summary>
    ''' Mirrors the commit overload. In multi mode, ROLLBACK TO undoes the work since the savepoint
    ''' while the main transaction stays open for Transaction_MultiEnd. Clearing the tracking drops
    ''' the temp flag, so discarded changes never raise DataChanged. A mismatched ID returns False.
    ''' </summary>
    Public Function Transaction_Rollback(ByVal TransID As String) As Boolean
        Dim CmdStr As String
        Dim NeedMClean As Boolean = False
        Dim AllOk As Boolean = False
        Try
            If (Me.m_MultiTransActive = True) Then
                'multi-mode
                If (Me.m_ActiveTransID.Length = 0) Or (Me.m_Trans Is Nothing = True) Then
                    Me.Transaction_InitTrack()
                    AllOk = True
                Else
                    If (Me.m_ActiveTransID = TransID) Then
                        CmdStr = "ROLLBACK TO " & Me.m_ActiveTransID
                        Me.PerformCommand(CmdStr)
                        Me.Transaction_InitTrack()
                        AllOk = True
                    End If
                End If
            Else
                'single-mode
                Try
                    If (Me.m_Trans Is Nothing = True) Then
                        'no main transaction to worry about
                        NeedMClean = True
                    Else
                        If (Me.m_ActiveTransID.Length = 0) Then
                            'no active transaction pending right now
                            NeedMClean = True
                        Else
                            If (Me.m_ActiveTransID = TransID) Then
                                'we're rolling back the current active transaction in single-mode
                                'this also means that if the main transaction is empty for some reason
                                'rolling back with no main transaction will instantly clean up active
                                NeedMClean = True
                            End If
                        End If
                    End If
                    If (NeedMClean = True) Then
                        'roll back the main transaction
                        AllOk = Me.Transaction_DoMainRollback()
                    End If
                Catch ex As Exception
                    Trace.WriteLine(ex.ToString)
                Finally
                    ' Single mode ends the same way as a commit: the main transaction is rolled
                    ' back and destroyed when nothing was active or the ID matched.
                    If (AllOk = True) Or (NeedMClean = True) Then
                        'clean-up if main rollback worked or if main was bad
                        Me.Transaction_Destroy()
                    End If
                End Try
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return AllOk
    End Function
    ''' <summary>
    ''' Commits any main transaction regardless of mode, active ID or unreleased savepoints, then
    ''' resets all tracking.
    ''' </summary>
    Public Sub Transaction_Flush()
        Try
            Me.Transaction_DoMainCommit()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Try
            Me.Transaction_Destroy()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' True for both a single-mode transaction and a multi-mode main transaction, whether or not a
    ''' savepoint is active.
    ''' </summary>
    Public Function Transaction_InProgress() As Boolean
        If (Me.m_Trans Is Nothing = True) Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Savepoints are issued as SQLite statements, so multi mode is enabled only for the SQLite
    ''' provider.
    ''' </summary>
    Public Function Transaction_MultiAllowed() As Boolean
        Transaction_MultiAllowed = False
        Select Case Me.m_Provider
            Case DataCommon.DataProviders.SQLite
                Transaction_MultiAllowed = True
            Case Else
                Transaction_MultiAllowed = False
        End Select
    End Function

    ''' <summary>
    ''' On providers without multi mode it returns True without starting anything, so later Begin
    ''' calls fall back to single-mode transactions. When multi mode is already active, it returns
    ''' True only if the main transaction exists. It fails while a single-mode transaction is open,
    ''' and it opens no savepoint itself; Transaction_Begin does that.
    ''' </summary>
    Public Function Transaction_MultiBegin() As Boolean
        Dim BaseTrnID As String
        Dim DoneOk As Boolean = False

        Try
            If (Me.m_Conn Is Nothing = False) Then
                If (Me.Transaction_MultiAllowed() = False) Then
                    'if not supported always succeeed, no-op
                    DoneOk = True
                Else
                    If (Me.m_MultiTransActive = True) Then
                        'multi-trans mode already enabled, make sure we've set up a main transaction
                        If (Me.m_Trans Is Nothing = False) Then
                            DoneOk = True
                        End If
                    Else
                        'no multi-trans active yet, verify no other transactions in progress
                        If (Me.m_Trans Is Nothing = True) Then
                            'no transaction still going, enable multi and start the machine up
                            'clean up any stray pending evens (which shouldn't happen)
                            Me.Transaction_InitMain()
                            BaseTrnID = Me.Transaction_GetNewBaseID()
                            Me.m_Trans = Me.m_Conn.BeginTransaction()
                            Me.m_MultiTransActive = True
                            Me.m_BaseTransID = BaseTrnID
                            DoneOk = True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return DoneOk
    End Function
    Public Function Transaction_MultiEnd() As Boolean
        Return Me.Transaction_MultiEnd(True)
    End Function
    ''' <summary>
    ''' Commits, raising any deferred DataChanged, or rolls back the main transaction with all its
    ''' savepoints. It then always destroys the transaction, returning the instance to single mode
    ''' even when the commit or rollback failed.
    ''' </summary>
    Public Function Transaction_MultiEnd(ByVal CommitChanges As Boolean) As Boolean
        Dim AllOk As Boolean = False
        Try
            If (CommitChanges = True) Then
                AllOk = Me.Transaction_DoMainCommit()
            Else
                AllOk = Me.Transaction_DoMainRollback()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            'clean it regardless
            Me.Transaction_Destroy()
        End Try
        Return AllOk
    End Function

#End Region

#Region "   Database Options"

    Private Function JournalMode_SetMode(ByVal Mode As JournalModes) As Boolean
        'returns true only if whole function succeeded without errors
        Dim strMode As String = ""
        Dim OptCmd As String
        Dim AllOk As Boolean = False

        Try
            If (Me.IsConnected() = True) AndAlso (Me.JournalMode_Supported() = True) Then
                Select Case Mode
                    Case JournalModes.Delete
                        strMode = "DELETE"
                    Case JournalModes.Persist
                        strMode = "PERSIST"
                    Case JournalModes.Truncate
                        strMode = "TRUNCATE"
                    Case JournalModes.Memory
                        'faster, no log file but not recoverable
                        strMode = "MEMORY"
                    Case JournalModes.Wal
                        strMode = "WAL"
                End Select
                If (strMode.Length > 0) Then
                    OptCmd = "PRAGMA journal_mode=" & strMode
                    Me.PerformCommand(OptCmd)
                    AllOk = True
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return AllOk
    End Function

    Private Function JournalMode_Supported() As Boolean
        JournalMode_Supported = False

        'only SQLite databases support journal mode options
        Select Case Me.m_Provider
            Case DataCommon.DataProviders.SQLite
                JournalMode_Supported = True
            Case Else
                JournalMode_Supported = False
        End Select

    End Function

    Private Function SynchMode_SetMode(ByVal Mode As SynchModes) As Boolean
        'returns true only if whole function succeeded without errors
        Dim strMode As String = ""
        Dim OptCmd As String
        Dim AllOk As Boolean = False

        Try
            If (Me.IsConnected() = True) AndAlso (Me.SynchMode_Supported() = True) Then
                Select Case Mode
                    Case SynchModes.Off
                        strMode = "OFF"
                    Case SynchModes.Normal
                        strMode = "NORMAL"
                    Case SynchModes.Full
                        strMode = "FULL"
                End Select
                If (strMode.Length > 0) Then
                    OptCmd = "PRAGMA synchronous=" & strMode
                    Me.PerformCommand(OptCmd)
                    AllOk = True
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return AllOk
    End Function

    Private Function SynchMode_Supported() As Boolean
        SynchMode_Supported = False

        'only SQLite databases support sync mode options
        Select Case Me.m_Provider
            Case DataCommon.DataProviders.SQLite
                SynchMode_Supported = True
            Case Else
                SynchMode_Supported = False
        End Select

    End Function

#End Region

#Region "   Database Logging"
    ''' <summary>
    ''' Writes one row to the DBLOG table and returns True only when exactly one row was inserted.
    ''' Null or whitespace messages are skipped with False. A failure such as a missing table is
    ''' traced and gives False. Inside a transaction the insert joins it, and its DataChanged is
    ''' deferred.
    ''' </summary>
    Public Function DBLog_Add(msgType As DataCommon.LogMsgTypes, msgStr As String) As Boolean
        Dim retVal As Boolean = False
        Try
            If (String.IsNullOrWhiteSpace(msgStr) = False) Then
                ' For OleDb the ? placeholders are filled by position, so the order in which the
                ' parameters are added below must match the column list.
                Dim strSQL As String = "INSERT INTO DBLOG ([MsgType],[Message]) VALUES (?,?)"
                Using tstCmd As DbCommand = Me.GetDbCommand(strSQL)
                    tstCmd.Parameters.Add(Me.GetDbParameter("@MsgType", msgType))
                    tstCmd.Parameters.Add(Me.GetDbParameter("@Message", msgStr))
                    If (Me.PerformCommand(tstCmd) = 1) Then retVal = True
                End Using
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return retVal
    End Function
#End Region


End Class
