' Provides the SQL data-access methods of BaseAccess for four areas: dial-code usage checks,
' per-device email settings, the encryption key cache, and per-device encryption settings. They
' run on inherited helpers for scalar queries, commands, data adapters and table fills. String
' keys in WHERE clauses are mostly embedded after passing through FixString, while inserts and a
' few lookups bind positional '?' parameters. Within the cache, EncryptCache_StoreKey calls
' EncryptCache_GetNextKeyID to choose a KeyID, and EncryptComms_AnyPresent calls
' EncryptCache_Exists. Every public method catches exceptions, writes them to Trace and returns
' its failure value instead of throwing.
Imports System.Data.SQLite
Imports System.Data.Common
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDataAccess.DataSupport.MiscSupport
Imports VoipDeviceInfo
Imports Nortavio.Common
Partial Public Class BaseAccess
    Inherits AccessHost

#Region "DialCodes_UsedByChannel"
    ''' <summary>
    ''' Returns True when DialCode appears in any of up to four tables, probing CHANNELS, CODELIST,
    ''' LOCKDOWN and then STATICCACHE (only when CheckCache is True), and stopping at the first
    ''' table with a match. Example: a code present only in LOCKDOWN gives zero counts for the first
    ''' two tables and a positive count on the third, so True is returned and STATICCACHE is never
    ''' queried. A null, empty or blank DialCode skips all queries and returns False.
    ''' </summary>
    Public Function DialCodes_UsedByChannel(ByVal DialCode As String, ByVal CheckCache As Boolean) As Boolean
        Dim Cmd As String
        Dim ItemType As Integer
        Dim TableName As String
        Dim CondCmd As String
        Dim Addr As Boolean = Nothing

        Try
            ' assume failure
            Addr = False

            ' check
            If (String.IsNullOrWhiteSpace(DialCode) = False) Then

                ' check each table
                For ItemType = 1 To 4

                    ' reset
                    TableName = String.Empty
                    ' CondCmd must be cleared every pass, because only CODELIST sets it and a
                    ' stale value would be appended to the LOCKDOWN or STATICCACHE query.
                    CondCmd = String.Empty

                    ' check
                    If (Addr = False) Then

                        ' define table
                        Select Case ItemType
                            Case 1 : TableName = "CHANNELS"
                            ' CODELIST rows count only when their ItemType is 1, 2 or 3;
                            ' Build_FieldMatchCond turns this list into the extra condition ANDed
                            ' onto the query.
                            Case 2
                                TableName = "CODELIST"
                                Dim ItmList As New List(Of Integer)
                                With ItmList
                                    .Add(1)
                                    .Add(2)
                                    .Add(3)
                                End With
                                CondCmd = Build_FieldMatchCond("ItemType", ItmList)
                            Case 3 : TableName = "LOCKDOWN"
                            Case 4
                                ' With CheckCache False the table name stays empty, so the length
                                ' check below skips the fourth query entirely.
                                If (CheckCache) Then
                                    TableName = "STATICCACHE"
                                Else
                                    TableName = ""
                                End If
                            Case Else : TableName = ""
                        End Select

                        ' check
                        If (TableName.Length > 0) Then
                            ' The dial code is placed inside a quoted SQL literal after FixString,
                            ' unlike the parameter-bound queries elsewhere in this class.
                            Cmd = "SELECT COUNT(*) FROM " & TableName &
                                  " WHERE (DialCode='" & FixString(DialCode) & "')"
                            If (String.IsNullOrWhiteSpace(CondCmd) = False) Then Cmd &= " AND " & CondCmd
                            If (ExecuteIntQuery(Cmd) > 0) Then
                                ' update for address
                                Addr = True
                                ' Leaving the loop on the first hit keeps the remaining tables
                                ' from being queried.
                                Exit For
                            End If
                        End If

                    End If

                Next
            End If

            ' return
            Return Addr
        Catch ex As Exception
            ' A failing query returns whatever Addr held, which is False, because Addr only
            ' becomes True right before the loop exits.
            Trace.WriteLine(ex.ToString)
            Return Addr
        End Try
    End Function
#End Region

#Region "Methods - EMAIL"
    ''' <summary>
    ''' Inserts a new EMAIL row from Rec without checking for an existing MacNum, and returns True
    ''' only when exactly one row is reported written.
    ''' </summary>
    Public Function Email_Add(ByVal Rec As dbEmail) As Boolean
        Dim Cmd As String
        Dim Addr As Boolean = Nothing

        Try
            ' assume failure
            Addr = False

            ' define sql command
            Cmd = "INSERT INTO EMAIL (" &
                  "[MacNum], [UseSSL], [EmailServer], [EmailPort], " &
                  "[Dest1], [Dest2], [Installation], [Location], [ContactEmail], [ContactPhone], [ContactName]" &
                  ") " &
                  "VALUES (?,?,?,?,?,?,?,?,?,?,?)"

            ' write
            Using Cmd2 As DbCommand = GetDbCommand(Cmd)
                ' define parameters
                With Cmd2
                    ' The '?' placeholders are positional, so these parameters must be added in
                    ' the same order as the column list above; the @ names do not decide the
                    ' binding.
                    .Parameters.Clear()
                    .Parameters.Add(GetDbParameter("@MacNum", Rec.MacNum))
                    .Parameters.Add(GetDbParameter("@UseSSL", Rec.UseSSL))
                    .Parameters.Add(GetDbParameter("@EmailServer", Rec.EmailServer))
                    .Parameters.Add(GetDbParameter("@EmailPort", Rec.EmailPort))
                    .Parameters.Add(GetDbParameter("@Dest1", Rec.Dest1))
                    .Parameters.Add(GetDbParameter("@Dest2", Rec.Dest2))
                    .Parameters.Add(GetDbParameter("@Installation", Rec.Installation))
                    .Parameters.Add(GetDbParameter("@Location", Rec.Location))
                    .Parameters.Add(GetDbParameter("@ContactEmail", Rec.ContactEmail))
                    .Parameters.Add(GetDbParameter("@ContactPhone", Rec.ContactPhone))
                    .Parameters.Add(GetDbParameter("@ContactName", Rec.ContactName))
                End With

                ' write record
                If (PerformCommand(Cmd2) = 1) Then Addr = True

            End Using
            Return Addr
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Addr
        End Try
    End Function

    ''' <summary>
    ''' Inserts or updates the single EMAIL row for Rec.MacNum through a data adapter and a command
    ''' builder. A blank MacNum returns False without touching the database. Otherwise True is
    ''' returned once PerformUpdate finishes, because its result is not inspected; only an exception
    ''' makes the result False.
    ''' </summary>
    Public Function Email_AddEdit(ByVal Rec As dbEmail) As Boolean
        Dim Cmd As String
        Dim objDR As DataRow
        Dim FailCode As Boolean
        Dim IsNewRec As Boolean = Nothing

        Try
            ' assume success
            FailCode = True

            ' check
            If (String.IsNullOrWhiteSpace(Rec.MacNum)) Then
                ' fail
                FailCode = False
            Else

                ' sql select command
                Cmd = "SELECT * FROM EMAIL WHERE " &
                      "(MacNum='" & MiscSupport.FixString(Rec.MacNum) & "')"

                ' create sql data adapter
                Using objDT As New DataTable("EMAIL")
                    ' FillSchema runs before Fill so the table carries the source's key
                    ' information, which the command builder needs to generate the UPDATE command.
                    Using objDA As DbDataAdapter = GetDbDataAdapter(Cmd)
                        objDA.FillSchema(objDT, SchemaType.Source)
                        objDA.Fill(objDT)

                        ' add/update record 
                        If (objDT.Rows.Count = 0) Then
                            ' insert new
                            IsNewRec = True
                            ' A new row gets MacNum here, while an existing row keeps its own; the
                            ' shared assignments below apply to both paths.
                            objDR = objDT.NewRow
                            objDR("MacNum") = Rec.MacNum
                        Else
                            ' edit
                            objDR = objDT.Rows(0)
                        End If

                        ' update record
                        objDR("UseSSL") = Rec.UseSSL
                        objDR("EmailServer") = Rec.EmailServer
                        objDR("EmailPort") = Rec.EmailPort
                        objDR("Dest1") = Rec.Dest1
                        objDR("Dest2") = Rec.Dest2
                        objDR("Installation") = Rec.Installation
                        objDR("Location") = Rec.Location
                        objDR("ContactEmail") = Rec.ContactEmail
                        objDR("ContactPhone") = Rec.ContactPhone
                        objDR("ContactName") = Rec.ContactName

                        ' create command builder
                        Using objCB As DbCommandBuilder = GetDbCommandBuilder(objDA)

                            ' create insert command
                            If (IsNewRec) Then
                                ' The new row must be attached to the table before PerformUpdate,
                                ' or the adapter finds no added row to insert.
                                objDT.Rows.Add(objDR)
                                objDA.InsertCommand = objCB.GetInsertCommand
                            Else
                                ' Only the command matching the row state is generated: an
                                ' inserted row needs InsertCommand and an edited row needs
                                ' UpdateCommand.
                                objDA.UpdateCommand = objCB.GetUpdateCommand
                            End If
                            PerformUpdate(objDA, objDT)

                        End Using
                    End Using
                End Using
            End If
            Return FailCode
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns True when at least one EMAIL row has this MacNum; a query error returns False.
    ''' </summary>
    Public Function Email_Exists(ByVal MacNum As String) As Boolean
        Dim Cmd As String
        Dim Addr As Boolean = Nothing

        Try
            ' assume fail
            Addr = False

            ' check
            Cmd = "SELECT COUNT(*) FROM EMAIL WHERE " &
                  "(MacNum='" & MiscSupport.FixString(MacNum) & "')"
            If (ExecuteIntQuery(Cmd) > 0) Then
                ' success
                Addr = True
            End If

            ' return
            Return Addr
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Addr
        End Try
    End Function

    ''' <summary>
    ''' Loads the first EMAIL row for MacNum into Rec and returns True. When no row exists, Rec is
    ''' left exactly as the caller passed it and False is returned.
    ''' </summary>
    Public Function Email_GetItem(ByVal MacNum As String, ByRef Rec As dbEmail) As Boolean
        Dim Cmd As String
        Dim objDT As DataTable
        Dim objDR As DataRow
        Dim Addr As Boolean = Nothing

        Try
            ' defaults
            Addr = False

            ' define sql command
            Cmd = "SELECT * FROM EMAIL WHERE " &
                  "(MacNum='" & MiscSupport.FixString(MacNum) & "')"

            ' execute
            objDT = FillDataTable("EMAIL", Cmd)
            Using objDT
                ' check
                If (objDT.Rows.Count > 0) Then
                    ' get record
                    objDR = objDT.Rows(0)
                    ' load values
                    Rec = New dbEmail
                    ' A NULL column makes CStr, CBool or CInt throw. The catch then returns False,
                    ' but Rec has already been replaced by a partly filled dbEmail.
                    Rec.MacNum = CStr(objDR("MacNum"))
                    Rec.UseSSL = CBool(objDR("UseSSL"))
                    Rec.EmailServer = CStr(objDR("EmailServer"))
                    Rec.EmailPort = CInt(objDR("EmailPort"))
                    Rec.Dest1 = CStr(objDR("Dest1"))
                    Rec.Dest2 = CStr(objDR("Dest2"))
                    Rec.Installation = CStr(objDR("Installation"))
                    Rec.Location = CStr(objDR("Location"))
                    Rec.ContactEmail = CStr(objDR("ContactEmail"))
                    Rec.ContactPhone = CStr(objDR("ContactPhone"))
                    Rec.ContactName = CStr(objDR("ContactName"))
                    Addr = True
                End If
            End Using

            ' return
            Return Addr
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Addr
        End Try
    End Function
#End Region

#Region "Methods - ENCRYPTION"
    ''' <summary>
    ''' Stores an encryption key in the cache and returns its KeyID, or 0 when nothing is stored. A
    ''' null Rec, or a blank EncryptKey or EncryptGroup, returns 0 at once. An existing key returns
    ''' its current KeyID without changing its group. A new key gets the ID from
    ''' EncryptCache_GetNextKeyID and is inserted with all five columns.
    ''' </summary>
    Public Function EncryptCache_StoreKey(ByVal Rec As dbEncryptCache, ByVal SynchRetain As Boolean) As Integer
        Dim Cmd As String
        Dim Cmd2 As List(Of DbParameter)
        Dim KeyID_In As Integer
        Dim KeyID_New As Integer
        Dim Addr As Integer = 0

        Try
            ' check
            If (Rec Is Nothing) OrElse
               (String.IsNullOrWhiteSpace(Rec.EncryptKey)) OrElse
               (String.IsNullOrWhiteSpace(Rec.EncryptGroup)) Then
                Return 0
            End If

            ' check if the key is already cached
            Cmd = "SELECT KeyID FROM ENCRYPTCACHE WHERE (EncryptKey=?)"
            Cmd2 = New List(Of DbParameter)
            Cmd2.Add(GetDbParameter("@EncryptKey", Rec.EncryptKey))
            ' The key is looked up by a bound parameter, and a result of 0 is treated as "not
            ' cached".
            KeyID_In = ExecuteIntQuery(Cmd, Cmd2)

            ' check existing key
            If (KeyID_In > 0) Then

                ' use existing key id
                Addr = KeyID_In

                ' Promotion only ever goes from volatile to retained, and only when both
                ' SynchRetain and Rec.RetainKey are True; a cached retained key is never demoted
                ' here.
                If (SynchRetain = True) And (Rec.RetainKey = True) Then
                    ' reset volatile key, to retained key
                    Cmd = "UPDATE ENCRYPTCACHE SET " &
                           "RetainKey=" & FixBool(True) & " " &
                           "WHERE KeyID=" & Addr
                    PerformCommand(Cmd)
                End If

            Else
                ' get new key id
                KeyID_New = EncryptCache_GetNextKeyID()
                ' A next ID of 0 means EncryptCache_GetNextKeyID failed or found no slot, so
                ' nothing is inserted and 0 is returned.
                If (KeyID_New > 0) Then

                    ' insert new encryptkey in this group
                    Cmd = "INSERT INTO ENCRYPTCACHE (" &
                          "[KeyID], [EncryptKey], [EncryptGroup], [RetainKey], [LastAssigned]" &
                          ") " &
                          "VALUES (?,?,?,?,?)"
                    Using Cmd2obj As DbCommand = GetDbCommand(Cmd)
                        With Cmd2obj
                            .Parameters.Clear()
                            .Parameters.Add(GetDbParameter("@KeyID", KeyID_New))
                            .Parameters.Add(GetDbParameter("@EncryptKey", Rec.EncryptKey))
                            .Parameters.Add(GetDbParameter("@EncryptGroup", Rec.EncryptGroup))
                            .Parameters.Add(GetDbParameter("@RetainKey", Rec.RetainKey))
                            .Parameters.Add(GetDbParameter("@LastAssigned", Rec.LastAssigned))
                        End With

                        ' write record
                        If (PerformCommand(Cmd2obj) = 1) Then
                            ' store success
                            Addr = KeyID_New
                        End If

                    End Using
                End If
            End If

            ' return
            Return Addr
        Catch ex As Exception
            ' An exception after a successful lookup returns the KeyID already assigned to Addr,
            ' not 0.
            Trace.WriteLine(ex.ToString)
            Return Addr
        End Try
    End Function

    ''' <summary>
    ''' Clears the key cache. With DeleteRetained True every row goes; otherwise only rows whose
    ''' RetainKey is False are removed. True is returned even when no rows matched.
    ''' </summary>
    Public Function EncryptCache_DeleteAll(ByVal DeleteRetained As Boolean) As Boolean
        Dim Cmd As String

        Try
            If (DeleteRetained) Then
                Cmd = "DELETE FROM ENCRYPTCACHE"
            Else
                Cmd = "DELETE FROM ENCRYPTCACHE " &
                      "WHERE " & BoolCond("RetainKey", False)
            End If
            PerformCommand(Cmd)
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reports whether any cache row exists; VolatileOnly narrows the count to rows with RetainKey
    ''' False.
    ''' </summary>
    Public Function EncryptCache_Exists(ByVal VolatileOnly As Boolean) As Boolean
        Dim Cmd As String
        Dim Addr As Boolean = Nothing

        Try
            ' check
            Cmd = "SELECT COUNT(*) FROM ENCRYPTCACHE"
            If (VolatileOnly) Then
                Cmd &= " WHERE " & BoolCond("RetainKey", False)
            End If
            If (ExecuteIntQuery(Cmd) > 0) Then Addr = True

            ' return
            Return Addr
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Addr
        End Try
    End Function

    ''' <summary>
    ''' Keeps at most one cache row flagged LastAssigned. The flag is cleared from every row first,
    ''' then set on KeyID. A KeyID of 0 just clears the flag and returns True. An unknown KeyID
    ''' leaves every row cleared and returns False.
    ''' </summary>
    Public Function EncryptCache_FlagLastAssigned(ByVal KeyID As Integer) As Boolean
        Dim Cmd As String
        Dim Addr As Boolean = Nothing

        Try

            ' clear flag from all
            Cmd = "UPDATE ENCRYPTCACHE SET " &
                  "LastAssigned=" & FixBool(False)
            ' The clearing step must run before setting the new flag, or an earlier flagged row
            ' would remain flagged alongside the new one.
            PerformCommand(Cmd)

            ' check
            If (KeyID = 0) Then
                ' done
                Addr = True
            Else
                ' set last assigned flag
                Cmd = "UPDATE ENCRYPTCACHE SET " &
                      "LastAssigned=" & FixBool(True) & " " &
                      "WHERE KeyID=" & KeyID
                If (PerformCommand(Cmd) > 0) Then Addr = True
            End If

            ' return
            Return Addr
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Addr
        End Try
    End Function

    ''' <summary>
    ''' Replaces Recs with a new list of every cache row in KeyID order and returns True. Because
    ''' the list is created before the query, a failure returns False with Recs empty or partly
    ''' filled.
    ''' </summary>
    Public Function EncryptCache_GetAll(ByRef Recs As List(Of dbEncryptCache)) As Boolean
        Dim Cmd As String
        Dim objDT As DataTable
        Dim objDR As DataRow
        Dim Rec As dbEncryptCache
        Dim Addr As Boolean

        Try
            ' assume success
            Addr = True

            ' create recordset
            Recs = New List(Of dbEncryptCache)

            ' fill data table
            Cmd = "SELECT * FROM ENCRYPTCACHE " &
                  "ORDER BY KeyID"
            objDT = FillDataTable("ENCRYPTCACHE", Cmd)
            Using objDT
                For Each objDR In objDT.Rows

                    ' get record
                    Rec = New dbEncryptCache
                    Rec.KeyID = CInt(objDR("KeyID"))
                    Rec.EncryptKey = CStr(objDR("EncryptKey"))
                    Rec.EncryptGroup = CStr(objDR("EncryptGroup"))
                    Rec.RetainKey = CBool(objDR("RetainKey"))
                    Rec.LastAssigned = CBool(objDR("LastAssigned"))

                    ' save
                    Recs.Add(Rec)

                Next
            End Using

            ' return
            Return Addr
        Catch ex As Exception
            Addr = False
            Trace.WriteLine(ex.ToString)
            Return Addr
        End Try
    End Function

    ''' <summary>
    ''' Replaces Keys with the distinct cache keys ordered by KeyID. As in EncryptCache_GetAll, the
    ''' list is created first, so a failure leaves it empty or partly filled.
    ''' </summary>
    Public Function EncryptCache_GetAllKeys(ByRef Keys As List(Of String)) As Boolean
        Dim Cmd As String
        Dim EncryptKey As String
        Dim objDT As DataTable
        Dim objDR As DataRow
        Dim Addr As Boolean

        Try
            ' assume success
            Addr = True

            ' create recordset
            Keys = New List(Of String)

            ' fill data table
            Cmd = "SELECT DISTINCT EncryptKey FROM ENCRYPTCACHE " &
                  "ORDER BY KeyID"
            objDT = FillDataTable("ENCRYPTCACHE", Cmd)
            Using objDT
                For Each objDR In objDT.Rows

                    ' get record
                    EncryptKey = CStr(objDR("EncryptKey"))

                    ' save
                    Keys.Add(EncryptKey)

                Next
            End Using

            ' return
            Return Addr
        Catch ex As Exception
            Addr = False
            Trace.WriteLine(ex.ToString)
            Return Addr
        End Try
    End Function

    ''' <summary>
    ''' Returns an EncryptKey stored under EncryptGroup, or String.Empty on error. With several rows
    ''' in the group, the query has no ORDER BY, so which key comes back is not fixed.
    ''' </summary>
    Public Function EncryptCache_GetKeyFromGroup(ByVal EncryptGroup As String) As String
        Dim Cmd As String
        Dim Addr As String = String.Empty

        Try
            ' get existing key, if any
            Cmd = "SELECT EncryptKey FROM ENCRYPTCACHE " &
                  "WHERE (EncryptGroup='" & FixString(EncryptGroup) & "')"
            Addr = ExecuteStrQuery(Cmd)

            ' return
            Return Addr
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Addr
        End Try
    End Function

    ''' <summary>
    ''' Picks the KeyID for a new cache row and returns 0 on error. If no row has KeyID 1, the
    ''' answer is 1. Otherwise the second query lists, in ascending order, each KeyID whose
    ''' successor (KeyID + 1) is absent. The integer read from that result plus 1 becomes the next
    ''' ID. Example: keys 1, 2 and 4 list 2 and 4, the first value is 2, and 3 is returned to fill
    ''' the gap.
    ''' </summary>
    Public Function EncryptCache_GetNextKeyID() As Integer
        Dim Cmd As String
        Dim IDs_Count As Integer
        Dim NextID As Integer = Nothing

        Try
            ' assume nothing found
            NextID = 0

            ' check for entry #1
            Cmd = "SELECT KeyID FROM ENCRYPTCACHE " &
                  "WHERE KeyID=" & 1
            IDs_Count = ExecuteIntQuery(Cmd)
            ' Despite its name, IDs_Count holds a KeyID read from the query, so 0 here stands for
            ' "KeyID 1 not found".
            If (IDs_Count = 0) Then
                ' nothing present
                NextID = 1
            Else

                ' load key ids
                Cmd = "SELECT A.KeyID FROM ENCRYPTCACHE AS A " &
                      "WHERE NOT EXISTS " &
                      "(SELECT B.KeyID FROM ENCRYPTCACHE AS B " &
                      "WHERE (B.KeyID=(A.KeyID + 1))) " &
                      "ORDER BY A.KeyID"
                IDs_Count = ExecuteIntQuery(Cmd)

                ' check
                If (IDs_Count >= 1) Then
                    ' A result below 1 leaves NextID at 0, which EncryptCache_StoreKey treats as
                    ' "do not insert".
                    NextID = IDs_Count + 1
                End If

            End If

            ' return
            Return NextID
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return NextID
        End Try
    End Function

    ''' <summary>
    ''' Returns True when EncryptGroup is already held by a cache row with a different key. Example:
    ''' a row (keyA, group1) makes the call with keyB and group1 return True, while keyA and group1
    ''' returns False.
    ''' </summary>
    Public Function EncryptCache_GroupExists(ByVal EncryptKey As String, ByVal EncryptGroup As String) As Boolean
        Dim Cmd As String
        Dim Cmd2 As List(Of DbParameter)
        Dim Addr As Boolean = Nothing

        Try
            Cmd = "SELECT COUNT(*) FROM ENCRYPTCACHE WHERE " &
                  "(EncryptKey <> ?) AND " &
                  "(EncryptGroup=?)"
            Cmd2 = New List(Of DbParameter)
            Cmd2.Add(GetDbParameter("@EncryptKey", EncryptKey))
            Cmd2.Add(GetDbParameter("@EncryptGroup", EncryptGroup))
            If (ExecuteIntQuery(Cmd, Cmd2) > 0) Then Addr = True
            Return Addr
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Addr
        End Try
    End Function

    ''' <summary>
    ''' Sets RetainKey on one cache row, which can also demote it to volatile; an unknown KeyID
    ''' updates nothing and returns False.
    ''' </summary>
    Public Function EncryptCache_SetRetainKey(ByVal KeyID As Integer, ByVal RetainKey As Boolean) As Boolean
        Dim Cmd As String
        Dim Addr As Boolean = Nothing

        Try
            Cmd = "UPDATE ENCRYPTCACHE SET " &
                  "RetainKey=" & FixBool(RetainKey) & " " &
                  "WHERE KeyID=" & KeyID
            If (PerformCommand(Cmd) > 0) Then Addr = True
            Return Addr
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Addr
        End Try
    End Function
#End Region

#Region "Methods - ENCRYPTCOMMS"
    ''' <summary>
    ''' Inserts an ENCRYPTCOMMS row without checking for an existing MacNum and RecType pair, and
    ''' returns True only when exactly one row is written.
    ''' </summary>
    Public Function EncryptComms_Add(ByVal Rec As dbEncryptComms) As Boolean
        Dim Cmd As String
        Dim Addr As Boolean = Nothing

        Try
            ' assume failure
            Addr = False

            ' define sql command
            Cmd = "INSERT INTO ENCRYPTCOMMS (" &
                  "[MacNum], [RecType], [EncryptFlag], [EncryptAudio], [EncryptKey]) " &
                  "VALUES (?,?,?,?,?)"


            ' write
            Using Cmd2 As DbCommand = GetDbCommand(Cmd)
                ' define parameters
                With Cmd2
                    ' The parameter order must follow the column list above, because the '?'
                    ' placeholders bind by position.
                    .Parameters.Clear()
                    .Parameters.Add(GetDbParameter("@MacNum", Rec.MacNum))
                    .Parameters.Add(GetDbParameter("@RecType", Rec.RecType))
                    .Parameters.Add(GetDbParameter("@EncryptFlag", Rec.EncryptFlag))
                    .Parameters.Add(GetDbParameter("@EncryptAudio", Rec.EncryptAudio))
                    .Parameters.Add(GetDbParameter("@EncryptKey", Rec.EncryptKey))
                End With

                ' write record
                If (PerformCommand(Cmd2) = 1) Then Addr = True

            End Using
            Return Addr
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Addr
        End Try
    End Function

    ''' <summary>
    ''' Inserts or updates the ENCRYPTCOMMS row keyed by Rec.MacNum and Rec.RecType, using the same
    ''' adapter and command-builder steps as Email_AddEdit. A blank MacNum returns False. Otherwise
    ''' True is returned whatever PerformUpdate reports.
    ''' </summary>
    Public Function EncryptComms_AddEdit(ByVal Rec As dbEncryptComms) As Boolean
        Dim Cmd As String
        Dim objDR As DataRow
        Dim FailCode As Boolean
        Dim IsNewRec As Boolean = Nothing

        Try
            ' assume success
            FailCode = True

            ' check
            If (String.IsNullOrWhiteSpace(Rec.MacNum)) Then
                ' fail
                FailCode = False
            Else

                ' sql select command
                Cmd = "SELECT * FROM ENCRYPTCOMMS WHERE " &
                      "(MacNum='" & MiscSupport.FixString(Rec.MacNum) & "') AND " &
                      "(RecType=" & Rec.RecType & ")"

                ' create sql data adapter
                Using objDT As New DataTable("ENCRYPTCOMMS")
                    ' FillSchema supplies the key information the command builder needs before
                    ' Fill loads the matching row, if there is one.
                    Using objDA As DbDataAdapter = GetDbDataAdapter(Cmd)
                        objDA.FillSchema(objDT, SchemaType.Source)
                        objDA.Fill(objDT)

                        ' add/update record 
                        If (objDT.Rows.Count = 0) Then
                            ' insert new
                            IsNewRec = True
                            objDR = objDT.NewRow
                            objDR("MacNum") = Rec.MacNum
                        Else
                            ' edit
                            objDR = objDT.Rows(0)
                        End If

                        ' update record
                        objDR("RecType") = Rec.RecType
                        objDR("EncryptFlag") = Rec.EncryptFlag
                        objDR("EncryptAudio") = Rec.EncryptAudio
                        objDR("EncryptKey") = Rec.EncryptKey

                        ' create command builder
                        Using objCB As DbCommandBuilder = GetDbCommandBuilder(objDA)

                            ' create insert command
                            If (IsNewRec) Then
                                ' Adding the new row to the table marks it as added, which is what
                                ' makes PerformUpdate issue the insert.
                                objDT.Rows.Add(objDR)
                                objDA.InsertCommand = objCB.GetInsertCommand
                            Else
                                objDA.UpdateCommand = objCB.GetUpdateCommand
                            End If
                            PerformUpdate(objDA, objDT)

                        End Using
                    End Using
                End Using

            End If
            Return FailCode
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Looks for inconsistent VoIP encryption settings and returns True at the first one found. It
    ''' returns False when no VoIP row has encryption enabled. Rows that differ in EncryptFlag,
    ''' EncryptAudio or EncryptKey count as a conflict. So do loaded boxes that fail the encryption
    ''' device condition, and loaded boxes that meet it but have no VoIP ENCRYPTCOMMS row.
    ''' </summary>
    Public Function EncryptComms_AnyConflicts() As Boolean
        Dim Cmd As String
        Dim RecType As DeviceEnums.EncryptRecTypes
        Dim Conds As String
        Dim Addr As Boolean = Nothing

        Try
            ' assume no conflicts
            Addr = False

            ' reset
            RecType = DeviceEnums.EncryptRecTypes.EncryptVoip

            ' check
            If (EncryptComms_AnyEnabled(RecType) = False) Then Return False
            ' Counting the distinct flag, audio and key combinations detects disagreement.
            ' Example: two devices with different keys give 2 combinations, which is above 1, so
            ' True is returned.
            Cmd = "SELECT COUNT(*) FROM " &
                  "(SELECT DISTINCT EncryptFlag, EncryptAudio, EncryptKey " &
                  "FROM ENCRYPTCOMMS " &
                  "WHERE " &
                  "(RecType=" & RecType & "))"
            If (ExecuteIntQuery(Cmd) > 1) Then Return True

            ' build device condition
            Conds = DevConds_Build(New DevConditionParams("B",
                              DeviceEnums.DevConditionTypes.EncryptComms))
            ' Without a device condition the box checks cannot be built, so the result is no
            ' conflict.
            If (String.IsNullOrWhiteSpace(Conds) = True) Then Return False

            'check for boxes with wrong settings
            Cmd = "SELECT COUNT(*) FROM BOXES AS B " &
                       "WHERE " &
                       "(B.ScanState=" & CInt(DeviceEnums.ScanStates.StateLoaded) & ") AND " &
                       "(NOT " & Conds & ")"
            ' Only boxes whose ScanState is StateLoaded are checked; the condition from
            ' DevConds_Build refers to them through the alias B.
            If (ExecuteIntQuery(Cmd) > 0) Then Return True

            ' check for missing boxes
            Cmd = "SELECT COUNT(*) FROM BOXES AS B " &
                       "WHERE " &
                       "(B.ScanState=" & CInt(DeviceEnums.ScanStates.StateLoaded) & ") AND " &
                       Conds & " AND " &
                       "(NOT EXISTS " &
                       "(SELECT C.MacNum " &
                       "FROM ENCRYPTCOMMS AS C " &
                       "WHERE " &
                       "(C.RecType=" & RecType & ") AND " &
                       "(C.MacNum=B.MacNum)))"
            ' The correlated NOT EXISTS finds loaded boxes that meet the condition but have no
            ' VoIP settings row for their MacNum.
            If (ExecuteIntQuery(Cmd) > 0) Then Return True


            Return Addr
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Addr
        End Try


    End Function

    ''' <summary>
    ''' Returns True when at least one ENCRYPTCOMMS row of the given RecType has EncryptFlag set.
    ''' </summary>
    Public Function EncryptComms_AnyEnabled(ByVal RecType As DeviceEnums.EncryptRecTypes) As Boolean
        Dim Cmd As String
        Dim Addr As Boolean = Nothing

        Try
            ' check
            Cmd = "SELECT COUNT(*) FROM ENCRYPTCOMMS " &
                  "WHERE " &
                  "(RecType=" & RecType & ") AND " &
                  BoolCond("EncryptFlag", True)
            If (ExecuteIntQuery(Cmd) > 0) Then Addr = True

            Return Addr
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Addr
        End Try
    End Function

    ''' <summary>
    ''' Reports whether any encryption data exists anywhere, checking in turn any cache row
    ''' (retained or volatile), any ENCRYPTCOMMS row, any non-ignored box with a nonempty
    ''' EncryptGroup, and any box meeting the encryption device condition. The first positive check
    ''' returns True, and the later ones are skipped.
    ''' </summary>
    Public Function EncryptComms_AnyPresent() As Boolean
        Dim Cmd As String
        Dim Addr As Boolean = Nothing

        Try
            ' check results
            ' --- cache ---
            If (EncryptCache_Exists(False) = True) Then Return True

            ' --- comms ---
            Cmd = "SELECT COUNT(*) FROM ENCRYPTCOMMS"
            If (ExecuteIntQuery(Cmd) > 0) Then Return True

            ' --- boxes ---
            Cmd = "SELECT COUNT(*) FROM BOXES WHERE " &
                  "(EncryptGroup <> '') AND " &
                  "(ScanState <> " & CInt(DeviceEnums.ScanStates.StateIgnored) & ")"
            If (ExecuteIntQuery(Cmd) > 0) Then Return True
            ' This check reaches the same device condition used by EncryptComms_AnyConflicts,
            ' through Boxes_ExistForDevCondition.
            If (Boxes_ExistForDevCondition(DeviceEnums.DevConditionTypes.EncryptComms) = True) Then Return True

            ' fail
            Return False
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Addr
        End Try
    End Function

    ''' <summary>
    ''' Deletes every ENCRYPTCOMMS row for MacNum, whatever its RecType. It returns True unless an
    ''' exception occurs, and sets RecsChanged only when rows were actually removed.
    ''' </summary>
    Public Function EncryptComms_Delete(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        Dim Cmd As String

        Try
            ' reset
            RecsChanged = False

            ' define sql command
            Cmd = "DELETE FROM ENCRYPTCOMMS WHERE " &
                  "(MacNum='" & MiscSupport.FixString(MacNum) & "')"

            ' perform command
            If (PerformCommand(Cmd) > 0) Then
                RecsChanged = True
            End If

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes only the row for MacNum with this RecType, with the same return and RecsChanged
    ''' rules as the other overload.
    ''' </summary>
    Public Function EncryptComms_Delete(ByVal MacNum As String, ByVal RecType As DeviceEnums.EncryptRecTypes, ByRef RecsChanged As Boolean) As Boolean
        Dim Cmd As String

        Try
            ' reset
            RecsChanged = False

            ' define sql command
            Cmd = "DELETE FROM ENCRYPTCOMMS WHERE " &
                  "(MacNum='" & MiscSupport.FixString(MacNum) & "') AND " &
                  "(RecType=" & RecType & ")"

            ' perform command
            If (PerformCommand(Cmd) > 0) Then
                RecsChanged = True
            End If

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function


#End Region

End Class
