' Stores and reads job data: a job's header row in JOBINFO, its notes in JOBNOTES, its contacts in
' JOBCONTACTS, and per-device fault flags in LEDCTRL, keyed by MacNum. The add/edit methods read
' the matching row through a data adapter, loading the schema first. They then either build a new
' row or change the found one, and let a command builder generate the insert or update that
' PerformUpdate runs. Deletes, existence checks and targeted updates build SQL text and pass it to
' PerformCommand or ExecuteIntQuery. JobInfo_GetFull joins the header, notes and contacts into one
' record, and every method catches exceptions, writes them to Trace and reports failure through
' its Boolean result.
Imports System.Data.Common
Imports System.Data.SQLite

Imports VoipDataAccess.DataSupport
Imports VoipDataAccess.DataItems

Partial Public Class BaseAccess
    Inherits AccessHost


    ''' <summary>
    ''' Copies every contact field from the record into the row by column name, for both new and
    ''' existing rows in JobContacts_AddEdit. Returns False if either argument is Nothing or if a
    ''' column assignment throws; in that case the row may already be partly filled.
    ''' </summary>
    Private Function JobContacts_SetRowValues(ByRef dbRow As DataRow, ByRef ContactRec As DataItems.dbContactJob) As Boolean
        Dim bReturn As Boolean

        Try

            bReturn = False

            If ((dbRow IsNot Nothing) And (ContactRec IsNot Nothing)) Then

                ' JobNum and ContactType together identify the contact row, matching the WHERE
                ' clause JobContacts_AddEdit uses to find it.
                dbRow.Item("JobNum") = ContactRec.JobNum
                dbRow.Item("ContactType") = ContactRec.ContactType

                dbRow.Item("ContactID") = ContactRec.ContactID
                dbRow.Item("Company") = ContactRec.Company
                dbRow.Item("Addr1") = ContactRec.Addr1
                dbRow.Item("Addr2") = ContactRec.Addr2
                dbRow.Item("Addr3") = ContactRec.Addr3
                dbRow.Item("City") = ContactRec.City
                dbRow.Item("State") = ContactRec.State
                dbRow.Item("Country") = ContactRec.Country
                dbRow.Item("ZipCode") = ContactRec.ZipCode
                dbRow.Item("MainPhone") = ContactRec.MainPhone
                dbRow.Item("MainMail") = ContactRec.MainMail
                dbRow.Item("Website") = ContactRec.Website
                dbRow.Item("BusName") = ContactRec.BusName
                dbRow.Item("BusPhone") = ContactRec.BusPhone
                dbRow.Item("BusMobile") = ContactRec.BusMobile
                dbRow.Item("BusMail") = ContactRec.BusMail
                dbRow.Item("TechName") = ContactRec.TechName
                dbRow.Item("TechPhone") = ContactRec.TechPhone
                dbRow.Item("TechMobile") = ContactRec.TechMobile
                dbRow.Item("TechMail") = ContactRec.TechMail

                bReturn = True

            End If

            Return bReturn

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
            Return bReturn

        End Try

    End Function

    ''' <summary>
    ''' Inserts or updates the one contact row for the record's JobNum and ContactType. A JobNum of
    ''' zero or less returns False without touching the database. A failed copy or a thrown
    ''' exception also returns False; otherwise the result is True once PerformUpdate has run.
    ''' </summary>
    Public Function JobContacts_AddEdit(ContactRec As DataItems.dbContactJob) As Boolean
        Dim bReturn As Boolean
        Dim sSql As String
        Dim bNewRec As Boolean

        Try

            bReturn = True

            If (ContactRec.JobNum <= 0) Then

                bReturn = False

            Else

                ' The lookup key is the pair (JobNum, ContactType), so this method keeps at most
                ' one contact per type for each job. For example, JobNum 12 with ContactType 2
                ' either edits that pair's row or creates it.
                sSql = "SELECT * FROM JOBCONTACTS" & " WHERE (JobNum=" & ContactRec.JobNum & ")" & " AND (ContactType=" & ContactRec.ContactType & ")"

                Using dbTable As New DataTable("JOBCONTACTS")

                    Using dbAdapter As DbDataAdapter = GetDbDataAdapter(sSql)

                        ' FillSchema runs before Fill so the table carries the source column types
                        ' and key information. The command builder needs that key to generate an
                        ' update, and NewRow then gets properly typed columns.
                        dbAdapter.FillSchema(dbTable, SchemaType.Source)
                        dbAdapter.Fill(dbTable)

                        Dim dbRow As DataRow

                        ' No match means a new row: NewRow creates it detached, and it joins the
                        ' table only further down, after its values are set.
                        If (dbTable.Rows.Count = 0) Then

                            bNewRec = True
                            dbRow = dbTable.NewRow()

                        Else

                            dbRow = dbTable.Rows(0)

                        End If

                        ' If the copy fails, nothing is written and the new row is never added to
                        ' the table.
                        If (Not JobContacts_SetRowValues(dbRow, ContactRec)) Then

                            bReturn = False

                        Else

                            ' The command builder derives the insert or update SQL from the
                            ' adapter's SELECT, and only the command this row's state needs is
                            ' attached.
                            Using dbComm As DbCommandBuilder = GetDbCommandBuilder(dbAdapter)

                                If (bNewRec) Then

                                    ' Adding the row marks it Added so the adapter inserts it. An
                                    ' existing row edited in place is already Modified and needs
                                    ' no Add.
                                    dbTable.Rows.Add(dbRow)
                                    dbAdapter.InsertCommand = dbComm.GetInsertCommand

                                Else

                                    dbAdapter.UpdateCommand = dbComm.GetUpdateCommand

                                End If

                                ' The True result depends on PerformUpdate completing without
                                ' throwing; its own return value is not consulted.
                                PerformUpdate(dbAdapter, dbTable)

                            End Using

                        End If

                    End Using

                End Using

            End If

            Return bReturn

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Removes every contact of every job and returns True unless the command throws.
    ''' </summary>
    Public Function JobContacts_DeleteAll() As Boolean
        Dim sCommand As String

        Try

            sCommand = "DELETE FROM JOBCONTACTS"

            PerformCommand(sCommand)

            Return True

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Deletes the contact for one (JobNum, ContactType) pair. The affected count is ignored, so
    ''' True comes back even when no row matched.
    ''' </summary>
    Public Function JobContacts_Delete(JobNum As Integer, ContactType As Integer) As Boolean
        Dim sCommand As String

        Try

            sCommand = "DELETE FROM JOBCONTACTS WHERE (JobNum=" & JobNum & ") AND (ContactType=" & ContactType & ")"

            PerformCommand(sCommand)

            Return True

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' True when at least one contact of any type exists for the job; if an exception occurs the
    ''' result stays False.
    ''' </summary>
    Public Function JobContacts_Exists(JobNum As Integer) As Boolean
        Dim bReturn As Boolean
        Dim sSql As String
        Dim iCount As Integer

        Try

            bReturn = False

            sSql = "SELECT COUNT(*) FROM JOBCONTACTS" & " WHERE (JobNum=" & JobNum & ")"

            iCount = ExecuteIntQuery(sSql)

            If (iCount > 0) Then
                bReturn = True
            End If

            Return bReturn

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
            Return bReturn

        End Try

    End Function

    ''' <summary>
    ''' Loads all contacts for a job, ordered by ContactType, into a new list that replaces whatever
    ''' the caller passed. A row JobContacts_GetRowValues cannot convert is skipped and makes the
    ''' result False, but the remaining rows are still read. So a False result can come with a
    ''' partly filled list, while a job with no contacts gives an empty list and True.
    ''' </summary>
    Public Function JobContacts_GetAll(JobNum As Integer, ByRef ContactRecs As List(Of DataItems.dbContactJob)) As Boolean
        Dim bReturn As Boolean
        Dim sSql As String
        Dim ContactRec As DataItems.dbContactJob

        Try

            bReturn = True

            ContactRecs = New List(Of DataItems.dbContactJob)

            sSql = "SELECT * FROM JOBCONTACTS WHERE (JobNum=" & JobNum & ") ORDER BY ContactType"

            Using dbTable As DataTable = FillDataTable("JOBCONTACTS", sSql)

                For Each dbRow As DataRow In dbTable.Rows

                    ContactRec = New DataItems.dbContactJob

                    If (JobContacts_GetRowValues(dbRow, ContactRec)) Then
                        ContactRecs.Add(ContactRec)
                    Else
                        bReturn = False
                    End If

                Next

            End Using

            Return bReturn

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Inserts or updates the JOBINFO header row for the record's JobNum, using the same read,
    ''' change and write sequence as the contact and notes editors. A JobNum of zero or less returns
    ''' False with no database access.
    ''' </summary>
    Public Function JobInfo_AddEdit(InfoRec As DataItems.dbJobInfo) As Boolean
        Dim bReturn As Boolean
        Dim iJobNum As Integer
        Dim sSql As String
        Dim bNewRec As Boolean

        Try

            bReturn = True

            iJobNum = InfoRec.JobNum

            If (iJobNum <= 0) Then

                bReturn = False

            Else

                sSql = "SELECT * FROM JOBINFO WHERE (JobNum=" & iJobNum & ")"

                Using dbTable As New DataTable("JOBINFO")

                    Using dbAdapter As DbDataAdapter = GetDbDataAdapter(sSql)

                        dbAdapter.FillSchema(dbTable, SchemaType.Source)
                        dbAdapter.Fill(dbTable)

                        Dim dbRow As DataRow

                        If (dbTable.Rows.Count = 0) Then

                            bNewRec = True
                            dbRow = dbTable.NewRow()

                            ' JobNum is set only on a new row; a found row already carries it from
                            ' the WHERE match.
                            dbRow.Item("JobNum") = iJobNum

                        Else

                            dbRow = dbTable.Rows(0)

                        End If

                        ' These three fields are written for new and existing rows alike, so an
                        ' edit also overwrites the last-upload values.
                        dbRow.Item("JobName") = InfoRec.JobName
                        dbRow.Item("LastUploadName") = InfoRec.LastUploadName
                        dbRow.Item("LastUploadTime") = InfoRec.LastUploadTime

                        Using dbComm As DbCommandBuilder = GetDbCommandBuilder(dbAdapter)

                            If (bNewRec) Then

                                dbTable.Rows.Add(dbRow)
                                dbAdapter.InsertCommand = dbComm.GetInsertCommand

                            Else

                                dbAdapter.UpdateCommand = dbComm.GetUpdateCommand

                            End If

                            PerformUpdate(dbAdapter, dbTable)

                        End Using

                    End Using

                End Using

            End If

            Return bReturn

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Empties the whole JOBINFO table; notes and contacts are cleared by their own DeleteAll
    ''' methods.
    ''' </summary>
    Public Function JobInfo_DeleteAll() As Boolean
        Dim sCommand As String

        Try

            sCommand = "DELETE FROM JOBINFO"

            PerformCommand(sCommand)

            Return True

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' A COUNT(*) above zero means the header row exists; an exception leaves the result False.
    ''' </summary>
    Public Function JobInfo_Exists(JobNum As Integer) As Boolean
        Dim bReturn As Boolean
        Dim sSql As String
        Dim iCount As Integer

        Try

            bReturn = False

            sSql = "SELECT COUNT(*) FROM JOBINFO WHERE (JobNum=" & JobNum & ")"

            iCount = ExecuteIntQuery(sSql)

            If (iCount > 0) Then
                bReturn = True
            End If

            Return bReturn

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
            Return bReturn

        End Try

    End Function

    ''' <summary>
    ''' Builds one combined job record from three reads in a fixed order: header, then notes, then
    ''' contacts. Each step runs only while the earlier ones have succeeded, so the first failure
    ''' stops the rest. A missing header row fails the whole call, but missing notes do not, because
    ''' JobNotes_GetItem reports success with empty notes. When the result is False, the Finally
    ''' block sets FullRec to Nothing.
    ''' </summary>
    Public Function JobInfo_GetFull(JobNum As Integer, ByRef FullRec As DataItems.dbJobFull) As Boolean
        Dim bReturn As Boolean
        Dim InfoRec As DataItems.dbJobInfo = Nothing
        Dim NotesRec As DataItems.dbJobNotes = Nothing
        Dim ContactRecs As List(Of DataItems.dbContactJob) = Nothing

        Try

            bReturn = True

            ' FullRec is created first so the steps below can fill it field by field.
            FullRec = New DataItems.dbJobFull

            If (bReturn) Then

                If (Not JobInfo_GetItem(JobNum, InfoRec)) Then

                    bReturn = False

                Else

                    FullRec.JobNum = InfoRec.JobNum
                    FullRec.JobName = InfoRec.JobName

                    FullRec.LastUploadName = InfoRec.LastUploadName
                    FullRec.LastUploadTime = InfoRec.LastUploadTime

                End If

            End If

            If (bReturn) Then

                ' JobNotes_GetItem returns True with default notes when the job has no JOBNOTES
                ' row.
                If (Not JobNotes_GetItem(JobNum, NotesRec)) Then

                    bReturn = False

                ElseIf (NotesRec IsNot Nothing) Then

                    FullRec.JobNotes = NotesRec.JobNotes

                End If

            End If

            If (bReturn) Then

                ' The contact list is attached as it is; an empty list still counts as success.
                If (Not JobContacts_GetAll(JobNum, ContactRecs)) Then

                    bReturn = False

                Else

                    FullRec.JobContacts = ContactRecs

                End If

            End If

            Return bReturn

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
            Return False

        Finally

            ' Runs after the Return value is set, yet it still replaces the ByRef argument the
            ' caller sees.
            If (Not bReturn) Then
                FullRec = Nothing
            End If

        End Try

    End Function

    ''' <summary>
    ''' Reads the header row for one JobNum. Returns True with a new record only when a row exists
    ''' and every column converts to its property. Otherwise it returns False with InfoRec set to
    ''' Nothing.
    ''' </summary>
    Public Function JobInfo_GetItem(JobNum As Integer, ByRef InfoRec As DataItems.dbJobInfo) As Boolean
        Dim bReturn As Boolean
        Dim sSql As String

        Try

            ' Cleared first so a value the caller passed in never survives a miss.
            InfoRec = Nothing

            sSql = "SELECT * FROM JOBINFO WHERE (JobNum=" & JobNum & ")"

            Using dbTable As DataTable = FillDataTable("JOBINFO", sSql)

                If (dbTable.Rows.Count > 0) Then

                    Dim dbRow As DataRow = dbTable.Rows(0)

                    InfoRec = New DataItems.dbJobInfo

                    InfoRec.JobNum = dbRow.Item("JobNum")
                    InfoRec.JobName = dbRow.Item("JobName")
                    InfoRec.LastUploadName = dbRow.Item("LastUploadName")
                    InfoRec.LastUploadTime = dbRow.Item("LastUploadTime")

                    bReturn = True

                End If

            End Using

            Return bReturn

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
            Return bReturn

        Finally

            ' Ensures a half-filled record is thrown away if a later column assignment throws.
            If (Not bReturn) Then
                InfoRec = Nothing
            End If

        End Try

    End Function

    ''' <summary>
    ''' Overwrites only the two last-upload columns of an existing job and never inserts a row. Both
    ''' values go through MiscSupport.FixString before being quoted into the SQL, and the time is
    ''' stored as the text given. Returns True only when PerformCommand returns exactly 1, so an
    ''' unknown JobNum gives False.
    ''' </summary>
    Public Function JobInfo_SetLastUpload(JobNum As Integer, LastUploadName As String, LastUploadTime As String) As Boolean
        Dim bReturn As Boolean
        Dim sCommand As String
        Dim iReturn As Integer

        Try

            bReturn = False

            sCommand = "UPDATE JOBINFO" & " SET LastUploadName='" & MiscSupport.FixString(LastUploadName) & "'" & ", LastUploadTime='" & MiscSupport.FixString(LastUploadTime) & "'" & " WHERE (JobNum=" & JobNum & ")"

            iReturn = PerformCommand(sCommand)

            If (iReturn = 1) Then

                bReturn = True

            End If

            Return bReturn

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
            Return bReturn

        End Try

    End Function

    ''' <summary>
    ''' Inserts or updates the one JOBNOTES row for the record's JobNum, with the same schema,
    ''' new-or-found and command-builder steps as JobInfo_AddEdit. Apart from the key on insert,
    ''' only the JobNotes text is written.
    ''' </summary>
    Public Function JobNotes_AddEdit(NotesRec As DataItems.dbJobNotes) As Boolean
        Dim bReturn As Boolean
        Dim iJobNum As Integer
        Dim sSql As String
        Dim bNewRec As Boolean

        Try

            bReturn = True

            iJobNum = NotesRec.JobNum

            If (iJobNum <= 0) Then

                bReturn = False

            Else

                sSql = "SELECT * FROM JOBNOTES WHERE (JobNum=" & iJobNum & ")"

                Using dbTable As New DataTable("JOBNOTES")

                    Using dbAdapter As DbDataAdapter = GetDbDataAdapter(sSql)

                        dbAdapter.FillSchema(dbTable, SchemaType.Source)
                        dbAdapter.Fill(dbTable)

                        Dim dbRow As DataRow

                        If (dbTable.Rows.Count = 0) Then

                            bNewRec = True
                            dbRow = dbTable.NewRow()

                            dbRow.Item("JobNum") = iJobNum

                        Else

                            dbRow = dbTable.Rows(0)

                        End If

                        dbRow.Item("JobNotes") = NotesRec.JobNotes

                        Using dbComm As DbCommandBuilder = GetDbCommandBuilder(dbAdapter)

                            If (bNewRec) Then

                                dbTable.Rows.Add(dbRow)
                                dbAdapter.InsertCommand = dbComm.GetInsertCommand

                            Else

                                dbAdapter.UpdateCommand = dbComm.GetUpdateCommand

                            End If

                            PerformUpdate(dbAdapter, dbTable)

                        End Using

                    End Using

                End Using

            End If

            Return bReturn

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Clears the notes of every job; True unless the command throws.
    ''' </summary>
    Public Function JobNotes_DeleteAll() As Boolean
        Dim sCommand As String

        Try

            sCommand = "DELETE FROM JOBNOTES"

            PerformCommand(sCommand)

            Return True

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Removes the notes row for one job, and returns True even when none existed.
    ''' </summary>
    Public Function JobNotes_Delete(JobNum As Integer) As Boolean
        Dim sCommand As String

        Try

            sCommand = "DELETE FROM JOBNOTES WHERE JobNum=" & JobNum

            PerformCommand(sCommand)

            Return True

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Returns a record keyed to the requested JobNum whenever the query runs. If a JOBNOTES row
    ''' exists its text is copied in; otherwise JobNotes keeps its default. True means the query
    ''' ran, not that notes were found; False comes only from an exception.
    ''' </summary>
    Public Function JobNotes_GetItem(JobNum As Integer, ByRef NotesRec As DataItems.dbJobNotes) As Boolean
        Dim bReturn As Boolean
        Dim sSql As String

        Try

            NotesRec = New DataItems.dbJobNotes

            NotesRec.JobNum = JobNum

            sSql = "SELECT * FROM JOBNOTES WHERE (JobNum=" & JobNum & ")"

            Using dbTable As DataTable = FillDataTable("JOBNOTES", sSql)

                If (dbTable.Rows.Count > 0) Then

                    Dim dbRow As DataRow = dbTable.Rows(0)

                    NotesRec.JobNotes = dbRow.Item("JobNotes")

                End If

                bReturn = True

            End Using

            Return bReturn

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
            Return bReturn

        End Try

    End Function

    ''' <summary>
    ''' Copies the three LEDCTRL columns into the record; returns False if either argument is
    ''' Nothing or a conversion throws.
    ''' </summary>
    Private Function LedCtrl_GetRowValues(ByRef dbRow As DataRow, ByRef Rec As DataItems.dbLedCtrl) As Boolean
        Dim bReturn As Boolean

        Try

            bReturn = False

            If ((dbRow IsNot Nothing) And (Rec IsNot Nothing)) Then

                Rec.MacNum = dbRow.Item("MacNum")
                Rec.SpeakerFault = dbRow.Item("SpeakerFault")
                Rec.LineFault = dbRow.Item("LineFault")

                bReturn = True

            End If

            Return bReturn

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
            Return bReturn

        End Try

    End Function

    ''' <summary>
    ''' Counterpart of LedCtrl_GetRowValues, writing the record back into a row for LedCtrl_AddEdit.
    ''' </summary>
    Private Function LedCtrl_SetRowValues(ByRef dbRow As DataRow, ByRef Rec As DataItems.dbLedCtrl) As Boolean
        Dim bReturn As Boolean

        Try

            bReturn = False

            If ((dbRow IsNot Nothing) And (Rec IsNot Nothing)) Then

                dbRow.Item("MacNum") = Rec.MacNum
                dbRow.Item("SpeakerFault") = Rec.SpeakerFault
                dbRow.Item("LineFault") = Rec.LineFault

                bReturn = True

            End If

            Return bReturn

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
            Return bReturn

        End Try

    End Function

    ''' <summary>
    ''' Plain insert with no existence check; LedCtrl_AddEdit is the insert-or-update path. Succeeds
    ''' only when exactly one row is inserted, and any database error is caught and returns False.
    ''' </summary>
    Public Function LedCtrl_Add(Rec As DataItems.dbLedCtrl) As Boolean
        Dim bReturn As Boolean
        Dim sSql As String
        Dim iAdded As Integer

        Try

            bReturn = False

            ' With positional ? placeholders, the Add calls below must stay in the same order as
            ' the column list.
            sSql = "INSERT INTO LEDCTRL ([MacNum], [SpeakerFault], [LineFault]) VALUES (?,?,?)"

            Using dbComm As DbCommand = GetDbCommand(sSql)

                dbComm.Parameters.Clear()

                dbComm.Parameters.Add(GetDbParameter("@MacNum", Rec.MacNum))
                dbComm.Parameters.Add(GetDbParameter("@SpeakerFault", Rec.SpeakerFault))
                dbComm.Parameters.Add(GetDbParameter("@LineFault", Rec.LineFault))

                iAdded = PerformCommand(dbComm)

                If (iAdded = 1) Then

                    bReturn = True

                End If

            End Using

            Return bReturn

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
            Return bReturn

        End Try

    End Function

    ''' <summary>
    ''' Inserts or updates one LEDCTRL row keyed by MacNum. Len returns 0 for both Nothing and an
    ''' empty string, so either is rejected with False before any query runs.
    ''' </summary>
    Public Function LedCtrl_AddEdit(Rec As DataItems.dbLedCtrl) As Boolean
        Dim bReturn As Boolean
        Dim sSql As String
        Dim bNewRec As Boolean

        Try

            bReturn = True

            If (Len(Rec.MacNum) = 0) Then

                bReturn = False

            Else

                ' MacNum goes through MiscSupport.FixString before it is quoted into the lookup.
                sSql = "SELECT * FROM LEDCTRL" & " WHERE (MacNum='" & MiscSupport.FixString(Rec.MacNum) & "')"

                Using dbTable As New DataTable("LEDCTRL")

                    Using dbAdapter As DbDataAdapter = GetDbDataAdapter(sSql)

                        dbAdapter.FillSchema(dbTable, SchemaType.Source)
                        dbAdapter.Fill(dbTable)

                        Dim dbRow As DataRow

                        If (dbTable.Rows.Count = 0) Then

                            bNewRec = True
                            dbRow = dbTable.NewRow()

                        Else

                            dbRow = dbTable.Rows(0)

                        End If

                        ' If the copy fails, nothing is written and a new row is never added.
                        If (Not LedCtrl_SetRowValues(dbRow, Rec)) Then

                            bReturn = False

                        Else

                            Using dbComm As DbCommandBuilder = GetDbCommandBuilder(dbAdapter)

                                If (bNewRec) Then

                                    dbTable.Rows.Add(dbRow)
                                    ' Only the command for this row's state is built: insert for
                                    ' the newly added row, update for the found one.
                                    dbAdapter.InsertCommand = dbComm.GetInsertCommand()

                                Else

                                    dbAdapter.UpdateCommand = dbComm.GetUpdateCommand()

                                End If

                                PerformUpdate(dbAdapter, dbTable)

                            End Using

                        End If

                    End Using

                End Using

            End If

            Return bReturn

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Deletes the row for one MacNum. The result only says whether the command ran without an
    ''' exception, while RecsChanged says whether any row was removed. So a missing MacNum gives
    ''' True with RecsChanged False.
    ''' </summary>
    Public Function LedCtrl_Delete(MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        Dim bReturn As Boolean
        Dim sCommand As String
        Dim iReturn As Integer

        Try

            bReturn = False

            RecsChanged = False

            sCommand = "DELETE FROM LEDCTRL WHERE (MacNum='" & MiscSupport.FixString(MacNum) & "')"

            iReturn = PerformCommand(sCommand)

            If (iReturn > 0) Then
                RecsChanged = True
            End If

            bReturn = True

            Return bReturn

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
            Return bReturn

        End Try

    End Function

    ''' <summary>
    ''' True when at least one LEDCTRL row has this MacNum; on an exception the result stays False.
    ''' </summary>
    Public Function LedCtrl_Exists(MacNum As String) As Boolean
        Dim bReturn As Boolean = False
        Dim sSql As String
        Dim iCount As Integer

        Try

            sSql = "SELECT COUNT(*) FROM LEDCTRL WHERE (MacNum='" & MiscSupport.FixString(MacNum) & "')"

            iCount = ExecuteIntQuery(sSql)
            If (iCount > 0) Then bReturn = True

            Return bReturn

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
            Return bReturn

        End Try

    End Function

    ''' <summary>
    ''' Rec is replaced only when a row is found. On a miss it keeps whatever the caller passed and
    ''' the result is False, so callers must check the result before using Rec.
    ''' </summary>
    Public Function LedCtrl_GetItem(MacNum As String, ByRef Rec As DataItems.dbLedCtrl) As Boolean
        Dim bReturn As Boolean
        Dim sSql As String

        Try

            sSql = "SELECT * FROM LEDCTRL WHERE (MacNum='" & MiscSupport.FixString(MacNum) & "')"

            Using dbTable As DataTable = FillDataTable("LEDCTRL", sSql)

                If (dbTable.Rows.Count > 0) Then

                    Dim dbRow As DataRow = dbTable.Rows(0)
                    Rec = New dbLedCtrl

                    If (LedCtrl_GetRowValues(dbRow, Rec)) Then
                        bReturn = True
                    End If

                End If

            End Using

            Return bReturn

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
            Return bReturn

        End Try

    End Function

    ''' <summary>
    ''' Writes both fault flags for one MacNum, but the WHERE clause matches only when at least one
    ''' stored flag differs, so RecsChanged means a value really changed. Example: stored
    ''' SpeakerFault 0 and LineFault 1; a record with 0 and 1 updates no row and leaves RecsChanged
    ''' False. A record with 1 and 1 updates one row and sets it True. An unknown MacNum also gives
    ''' True with RecsChanged False.
    ''' </summary>
    Public Function LedCtrl_Update(Rec As DataItems.dbLedCtrl, ByRef RecsChanged As Boolean) As Boolean
        Dim bReturn As Boolean
        Dim sCommand As String
        Dim iReturn As Integer

        Try

            bReturn = False

            RecsChanged = False

            sCommand = "UPDATE LEDCTRL SET SpeakerFault=" & Rec.SpeakerFault & ", LineFault=" & Rec.LineFault & " WHERE (MacNum='" & MiscSupport.FixString(Rec.MacNum) & "') AND ((SpeakerFault <> " & Rec.SpeakerFault & ") OR (LineFault <> " & Rec.LineFault & "))"

            iReturn = PerformCommand(sCommand)

            ' Any affected row counts as a change; the method still returns True when none was
            ' affected.
            If (iReturn > 0) Then RecsChanged = True

            bReturn = True

            Return bReturn

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function

End Class
