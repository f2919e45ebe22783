' Reads and writes three tables that are keyed by MacNum: IGNORELIST, WEBINTERFACE and WIFI. Reads
' either fill a DataTable through FillDataTable and copy its columns into dbIgnoreList,
' dbWebInterface or dbWiFi objects, or run a COUNT or single-value query through ExecuteIntQuery
' or ExecuteStrQuery. Writes use one of two paths: a data adapter with a command builder for
' add-or-edit, or a single SQL string or parameterized command passed to PerformCommand. Many
' setters add a WHERE test that matches only rows whose value differs, so the affected-row result
' becomes a ByRef "changed" flag. Every method catches exceptions, writes them to Trace, and
' signals failure through its return value instead of throwing.
Imports System.Data.Common
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport

Partial Public Class BaseAccess
Inherits AccessHost

#Region "IGNORELIST Table Functions"

    ''' <summary>
    ''' Merges the given entries into IGNORELIST by adding missing MACs and correcting changed
    ''' names. It never deletes rows. A Nothing or empty list returns True without touching the
    ''' database. Entries with an empty MacNum are skipped. A Nothing MacNum throws inside the Try,
    ''' so the method returns False. Duplicate MACs in the input resolve in order: the first adds
    ''' the row to DT, Find then locates that row for the second, and the second's BoxName wins.
    ''' </summary>
    Public Function IgnoreList_AddEdit(ByVal IgnoreRecs As List(Of dbIgnoreList)) As Boolean
        Try
            Dim Retval As Boolean = True

            If (Not IgnoreRecs Is Nothing) AndAlso (IgnoreRecs.Count > 0) Then

                'get the existing records
                Dim SelectStr As String = "SELECT * FROM IGNORELIST"
                Using DT As New DataTable("IGNORELIST")
                    Using DA As DbDataAdapter = GetDbDataAdapter(SelectStr)
                        ' FillSchema must run before Fill so that DT carries the source primary
                        ' key; Rows.Find below cannot work on a table without a PrimaryKey.
                        DA.FillSchema(DT, SchemaType.Source)
                        DA.Fill(DT)

                        'verify and/or add each entry
                        Dim Rec As DataRow
                        ' One-element key array because the lookup is by the single key column
                        ' MacNum.
                        Dim PK(0) As Object
                        Dim Changed As Boolean = False
                        ' The whole table is loaded once and every entry is searched in memory, so
                        ' this loop makes no database round trips.
                        For Each Entry As dbIgnoreList In IgnoreRecs
                            If (Entry.MacNum.Length > 0) Then
                                PK(0) = Entry.MacNum
                                Rec = DT.Rows.Find(PK)
                                If (Rec Is Nothing) Then
                                    'entry not found, add it
                                    Rec = DT.NewRow
                                    Rec.Item("MacNum") = Entry.MacNum
                                    Rec.Item("BoxName") = Entry.BoxName
                                    DT.Rows.Add(Rec)
                                    Changed = True
                                Else
                                    'make sure the name is the same
                                    If (StrComp(CType(Rec.Item("BoxName"), String), Entry.BoxName, CompareMethod.Binary) <> 0) Then
                                        Rec.Item("BoxName") = Entry.BoxName
                                        Changed = True
                                    End If
                                End If
                            End If
                        Next

                        'update the records, if they changed
                        If (Changed) Then
                            ' Only the insert and update commands are generated, because this loop
                            ' only adds rows or edits BoxName.
                            Using DB As DbCommandBuilder = GetDbCommandBuilder(DA)
                                DA.InsertCommand = DB.GetInsertCommand
                                DA.UpdateCommand = DB.GetUpdateCommand
                                PerformUpdate(DA, DT)
                            End Using
                        End If

                    End Using
                End Using
            End If
            ' Retval is never cleared, so reaching this point always means success.
            Return Retval
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Removes every row. It returns True even when the table was already empty, and False only on
    ''' an exception.
    ''' </summary>
    Public Function IgnoreList_DeleteAll() As Boolean
        Try
            Dim CmdStr As String = "DELETE FROM IGNORELIST"
            PerformCommand(CmdStr)
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Returns True whether or not a row with this MAC existed; only an exception gives False.
    ''' </summary>
    Public Function IgnoreList_DeleteEntry(ByVal MacNum As String) As Boolean
        Try
            Dim CmdStr As String = "DELETE FROM IGNORELIST" & _
                                   " WHERE MacNum='" & FixString(MacNum) & "'"
            PerformCommand(CmdStr)
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' The caller's ByRef list is replaced with a new list before any query runs, so the list the
    ''' caller passed in is never modified. Rows come back sorted by BoxName, then MacNum.
    ''' </summary>
    Public Function IgnoreList_GetAll(ByRef IgnoreRecs As List(Of dbIgnoreList)) As Boolean
        Dim Retval As Boolean = False
        Try
            IgnoreRecs = New List(Of dbIgnoreList)
            Dim SelectStr As String = "SELECT * FROM IGNORELIST ORDER BY BoxName, MacNum"
            ' A NULL MacNum or BoxName makes CStr throw. The exception leaves Retval False and
            ' sends control to the Finally block.
            Using DT As DataTable = FillDataTable("IGNORELIST", SelectStr)
                Dim Rec As DataRow
                Dim NewRec As dbIgnoreList
                For Each Rec In DT.Rows
                    NewRec = New dbIgnoreList
                    NewRec.MacNum = CStr(Rec.Item("MacNum"))
                    NewRec.BoxName = CStr(Rec.Item("BoxName"))
                    IgnoreRecs.Add(NewRec)
                Next
                Retval = True
            End Using
            Return Retval
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' Finally also runs after a successful Return, but Retval is True by then. The clear
            ' happens only when an exception stopped the loop, so the caller never sees a partly
            ' filled list.
            If (Not Retval) Then
                IgnoreRecs.Clear()
            End If
        End Try
        Return Retval
    End Function

    ''' <summary>
    ''' Collects every ignored MAC into a new set; duplicate values collapse into one entry. Unlike
    ''' GetAll, a failure part-way leaves the MACs read so far in the set, alongside the False
    ''' result.
    ''' </summary>
    Public Function IgnoreList_GetMacs(ByRef MacNums As HashSet(Of String)) As Boolean
        Dim Retval As Boolean = False
        Try
            MacNums = New HashSet(Of String)
            Dim SelectStr As String = "SELECT * FROM IGNORELIST"
            Using DT As DataTable = FillDataTable("IGNORELIST", SelectStr)
                Dim Rec As DataRow
                Dim MacNum As String
                For Each Rec In DT.Rows
                    MacNum = CStr(Rec.Item("MacNum"))
                    MacNums.Add(MacNum)
                Next
                Retval = True
            End Using
            Return Retval
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return Retval
    End Function

    ''' <summary>
    ''' True when at least one row matches this MAC. A query error also gives False, so "not
    ''' ignored" and "could not check" look the same to the caller.
    ''' </summary>
    Public Function IgnoreList_GetMacState(ByVal MacNum As String) As Boolean
        Dim Retval As Boolean = False
        Try
            Dim SelectStr As String = "SELECT COUNT(*) FROM IGNORELIST WHERE (MacNum='" & FixString(MacNum) & "')"
            If (ExecuteIntQuery(SelectStr) > 0) Then
                Retval = True
            End If
            Return Retval
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return Retval
    End Function

    ''' <summary>
    ''' Returns 0 on error, the same value an empty table gives.
    ''' </summary>
    Public Function IgnoreList_GetNumEntries() As Integer
        Dim Retval As Integer = 0
        Try
            Dim SelectStr As String = "SELECT COUNT(*) FROM IGNORELIST"
            Retval = ExecuteIntQuery(SelectStr)
            Return Retval
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return Retval
    End Function

#End Region

#Region "WEBINTERFACE Table Functions"

    ''' <summary>
    ''' The ? placeholders are positional, so the Add calls below must follow the order of the nine
    ''' columns. The parameter names only label them. Success means exactly one row was inserted.
    ''' </summary>
    Public Function WebInterface_Add(ByVal Rec As dbWebInterface) As Boolean
        Dim RetVal As Boolean = False
        Try
            Dim CmdStr As String = "INSERT INTO WEBINTERFACE ([MacNum], [WebEnabled], [WebLoginDur], [WebUserName], [WebPassword], [WebPassHash], [HttpsFlag], [HttpsOnly], [HttpsCert]) VALUES (?,?,?,?,?,?,?,?,?)"
            Using C As DbCommand = GetDbCommand(CmdStr)
                ' Clears the parameter list so the command carries only the nine values added
                ' here.
                C.Parameters.Clear()
                C.Parameters.Add(GetDbParameter("@MacNum", Rec.MacNum))
                C.Parameters.Add(GetDbParameter("@WebEnabled", Rec.WebEnabled))
                C.Parameters.Add(GetDbParameter("@WebLoginDur", Rec.WebLoginDur))
                C.Parameters.Add(GetDbParameter("@WebUserName", Rec.WebUserName))
                C.Parameters.Add(GetDbParameter("@WebPassword", Rec.WebPassword))
                C.Parameters.Add(GetDbParameter("@WebPassHash", Rec.WebPassHash))
                C.Parameters.Add(GetDbParameter("@HttpsFlag", Rec.HttpsFlag))
                C.Parameters.Add(GetDbParameter("@HttpsOnly", Rec.HttpsOnly))
                C.Parameters.Add(GetDbParameter("@HttpsCert", Rec.HttpsCert))
                If (PerformCommand(C) = 1) Then
                    RetVal = True
                End If
            End Using
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return RetVal
    End Function

    ''' <summary>
    ''' RecsChanged is cleared first so it stays False on every path that deletes nothing. The
    ''' return value means "no error"; RecsChanged tells whether a row was actually removed.
    ''' </summary>
    Public Function WebInterface_Delete(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        Try
            RecsChanged = False
            Dim CmdStr As String = "DELETE FROM WEBINTERFACE WHERE (MacNum='" & FixString(MacNum) & "')"
            If (PerformCommand(CmdStr) > 0) Then
                RecsChanged = True
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' True if WEBINTERFACE holds at least one row of any MAC; errors return False.
    ''' </summary>
    Public Function WebInterface_Exists() As Boolean
        Dim Retval As Boolean = False
        Try
            Dim Str As String = "SELECT COUNT(*) FROM WEBINTERFACE"
            If (ExecuteIntQuery(Str) > 0) Then
                Retval = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return Retval
    End Function

    ''' <summary>
    ''' Overload that checks a single MAC. An error returns False, which looks the same as "no row".
    ''' </summary>
    Public Function WebInterface_Exists(ByVal MacNum As String) As Boolean
        Dim Retval As Boolean = False
        Try
            Dim Str As String = "SELECT COUNT(*) FROM WEBINTERFACE WHERE (MacNum='" & FixString(MacNum) & "')"
            If (ExecuteIntQuery(Str) > 0) Then
                Retval = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return Retval
    End Function

    ''' <summary>
    ''' Returns the stored certificate text for the MAC. An empty string comes back on error, so the
    ''' caller cannot tell an error from an empty certificate.
    ''' </summary>
    Public Function WebInterface_GetHttpsCert(ByVal MacNum As String) As String
        Try
            Dim Str As String = "SELECT HttpsCert FROM WEBINTERFACE WHERE (MacNum='" & FixString(MacNum) & "')"
            Return ExecuteStrQuery(Str)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Rec is assigned only when a row exists; otherwise the caller's Rec is left as it was and
    ''' False is returned.
    ''' </summary>
    Public Function WebInterface_GetItem(ByVal MacNum As String, ByRef Rec As dbWebInterface) As Boolean
        Dim Retval As Boolean = False
        Try
            Dim Str As String = "SELECT * FROM WEBINTERFACE WHERE (MacNum='" & FixString(MacNum) & "')"
            Using DT As DataTable = FillDataTable("WEBINTERFACE", Str)
                If (DT.Rows.Count > 0) Then
                    Dim R As DataRow = DT.Rows(0)
                    ' Rec is replaced before the conversions run. If a column is NULL and a CStr,
                    ' CBool or CInt throws, the caller keeps a partly filled record while the
                    ' method returns False.
                    Rec = New dbWebInterface
                    Rec.MacNum = CStr(R.Item("MacNum"))
                    Rec.WebEnabled = CBool(R.Item("WebEnabled"))
                    Rec.WebLoginDur = CInt(R.Item("WebLoginDur"))
                    Rec.WebUserName = CStr(R.Item("WebUserName"))
                    Rec.WebPassword = CStr(R.Item("WebPassword"))
                    Rec.WebPassHash = CStr(R.Item("WebPassHash"))
                    Rec.HttpsFlag = CBool(R.Item("HttpsFlag"))
                    Rec.HttpsOnly = CBool(R.Item("HttpsOnly"))
                    Rec.HttpsCert = CStr(R.Item("HttpsCert"))
                    Retval = True
                End If
            End Using
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return Retval
    End Function

    ''' <summary>
    ''' Returns True only when the UPDATE reports an affected row. Otherwise execution falls past
    ''' the End Try and the function returns False, the Boolean default, so an unknown MAC and an
    ''' error look alike.
    ''' </summary>
    Public Function WebInterface_SetEnabled(ByVal MacNum As String, ByVal WebEnabled As Boolean) As Boolean
        Try
            Dim CmdStr As String = "UPDATE WEBINTERFACE SET WebEnabled=" & FixBool(WebEnabled) & " " & _
                                   "WHERE (MacNum='" & FixString(MacNum) & "')"
            If (PerformCommand(CmdStr) > 0) Then
                Return True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Switches WebEnabled to NewState for every row and flags the affected loaded boxes for an
    ''' update. AnyChanged is True if either statement affected rows.
    ''' </summary>
    Public Function WebInterface_SetAllEnabled(ByVal NewState As Boolean, ByRef AnyChanged As Boolean) As Boolean
        Try
            ' Retval stays True, so only an exception produces False.
            Dim Retval As Boolean = True
            AnyChanged = False

            'get the boxes to be updated
            Dim CmdStr As String = "UPDATE BOXES SET UpdateRequired=" & FixBool(True) & " " & _
                                   "WHERE " & BoolCond("UpdateRequired", False) & " " & _
                                   "AND (ScanState=" & CInt(VoipDeviceInfo.DeviceEnums.ScanStates.StateLoaded) & ") " & _
                                   "AND (EXISTS " & _
                                   "(SELECT W.MacNum FROM WEBINTERFACE AS W WHERE (W.MacNum=BOXES.MacNum) AND " & BoolCond("W.WebEnabled", Not NewState) & "))"
            If (PerformCommand(CmdStr) > 0) Then
                AnyChanged = True
            End If

            'set gthe enable state
            CmdStr = "UPDATE WEBINTERFACE SET WebEnabled=" & FixBool(NewState) & " " & _
                     "WHERE " & BoolCond("WebEnabled", Not NewState)
            ' Matching only rows at the opposite state means the affected count reflects real
            ' changes. If this statement throws, boxes flagged by the first statement stay flagged
            ' and the method returns False.
            If (PerformCommand(CmdStr) > 0) Then
                AnyChanged = True
            End If
            Return Retval
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Stores a new certificate for one MAC. The return value means "no error"; RecsChanged is True
    ''' only when the stored text actually changed.
    ''' </summary>
    Public Function WebInterface_SetHttpsCert(ByVal MacNum As String, ByVal HttpsCert As String, ByRef RecsChanged As Boolean) As Boolean
        Try
            RecsChanged = False
            ' The processed value is built once and used in both the SET and the inequality test,
            ' so resending the same certificate matches no row.
            Dim UseHttpsCert As String = FixString(HttpsCert)
            Dim CmdStr As String = "UPDATE WEBINTERFACE SET HttpsCert='" & UseHttpsCert & "' " & _
                                   "WHERE (MacNum='" & FixString(MacNum) & "') AND (HttpsCert <> '" & UseHttpsCert & "')"
            If (PerformCommand(CmdStr) > 0) Then
                RecsChanged = True
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function

    Public Function WebInterface_SetHttpsOnly(ByVal MacNum As String, ByVal HttpsOnly As Boolean, ByRef RecsChanged As Boolean) As Boolean
        Try
            RecsChanged = False
            Dim CmdStr As String
            ' Only rows whose HttpsOnly differs from the new value match, so setting the current
            ' value again leaves RecsChanged False.
            CmdStr = "UPDATE WEBINTERFACE SET HttpsOnly=" & FixBool(HttpsOnly) & _
                     " WHERE (MacNum='" & FixString(MacNum) & "') AND " & _
                     BoolCond("HttpsOnly", Not HttpsOnly)
            If (PerformCommand(CmdStr) > 0) Then
                RecsChanged = True
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function

    Public Function WebInterface_SetHttpsVals(ByVal MacNum As String, ByVal HttpsFlag As Boolean, ByVal HttpsOnly As Boolean, ByRef RecsChanged As Boolean) As Boolean
        Try
            RecsChanged = False
            Dim CmdStr As String
            ' Both flags are written, and the row matches if either one differs. Example: stored
            ' HttpsFlag True and HttpsOnly False, called with (True, True): the HttpsOnly test
            ' matches and RecsChanged becomes True. Called with (True, False), neither test
            ' matches, zero rows change, and the method still returns True.
            CmdStr = "UPDATE WEBINTERFACE SET HttpsFlag=" & FixBool(HttpsFlag) & ", HttpsOnly=" & FixBool(HttpsOnly) & " " & _
                     "WHERE (MacNum='" & FixString(MacNum) & "') AND " & _
                     "(" & _
                     BoolCond("HttpsFlag", Not HttpsFlag) & " OR " & _
                     BoolCond("HttpsOnly", Not HttpsOnly) & _
                     ")"
            If (PerformCommand(CmdStr) > 0) Then
                RecsChanged = True
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function

    Public Function WebInterface_SetLoginDur(ByVal MacNum As String, ByVal WebLoginDur As Integer) As Boolean
        Try
            ' The Integer is concatenated as a bare number. As with SetEnabled, no matching row
            ' falls through to the default return value False.
            Dim CmdStr As String = "UPDATE WEBINTERFACE SET WebLoginDur=" & WebLoginDur & " " & _
                                   "WHERE (MacNum='" & FixString(MacNum) & "')"
            If (PerformCommand(CmdStr) > 0) Then
                Return True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    Public Function WebInterface_SetPassHash(ByVal MacNum As String, ByVal WebPassHash As String) As Boolean
        Try
            ' Returns True only when a row for the MAC was updated; no match or an error both end
            ' in the default False.
            Dim CmdStr As String = "UPDATE WEBINTERFACE SET WebPassHash='" & FixString(WebPassHash) & "' " & _
                                   "WHERE (MacNum='" & FixString(MacNum) & "')"
            If (PerformCommand(CmdStr) > 0) Then
                Return True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

#End Region

#Region "WIFI Table Functions"

    ''' <summary>
    ''' As with WebInterface_Add, the eight Add calls must follow the column order of the positional
    ''' placeholders. Success requires exactly one inserted row.
    ''' </summary>
    Public Function WiFi_Add(ByVal Rec As dbWiFi) As Boolean
        Dim RetVal As Boolean = False
        Try
            Dim CmdStr As String = "INSERT INTO WIFI ([MacNum], [IntfConfig], [WiFiAuth], [WiFiSSID], [WiFiPasswd], [APEnabled], [APSSID], [APPasswd]) VALUES (?,?,?,?,?,?,?,?)"
            Using C As DbCommand = GetDbCommand(CmdStr)
                C.Parameters.Clear()
                C.Parameters.Add(GetDbParameter("@MacNum", Rec.MacNum))
                C.Parameters.Add(GetDbParameter("@IntfConfig", Rec.IntfConfig))
                C.Parameters.Add(GetDbParameter("@WiFiAuth", Rec.WiFiAuth))
                C.Parameters.Add(GetDbParameter("@WiFiSSID", Rec.WiFiSSID))
                C.Parameters.Add(GetDbParameter("@WiFiPasswd", Rec.WiFiPasswd))
                C.Parameters.Add(GetDbParameter("@APEnabled", Rec.APEnabled))
                C.Parameters.Add(GetDbParameter("@APSSID", Rec.APSSID))
                C.Parameters.Add(GetDbParameter("@APPasswd", Rec.APPasswd))
                If (PerformCommand(C) = 1) Then
                    RetVal = True
                End If
            End Using
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return RetVal
    End Function

    ''' <summary>
    ''' Inserts or overwrites the WIFI row for Rec.MacNum. A blank or whitespace MacNum returns
    ''' False without any query. A Nothing Rec throws and returns False. Every non-key column is
    ''' rewritten from Rec whether or not it changed.
    ''' </summary>
    Public Function WiFi_AddEdit(ByVal Rec As dbWiFi) As Boolean
        Try
            Dim Retval As Boolean = True
            If (String.IsNullOrWhiteSpace(Rec.MacNum)) Then
                Retval = False
            Else
                Dim SelectStr As String = "SELECT * FROM WIFI WHERE (MacNum='" & FixString(Rec.MacNum) & "')"
                Dim ARec As DataRow
                Dim AddRecord As Boolean = False
                Using DT As New DataTable("WIFI")
                    Using DA As DbDataAdapter = GetDbDataAdapter(SelectStr)
                        ' The schema supplies the key information the command builder needs to
                        ' generate the update command's WHERE clause.
                        DA.FillSchema(DT, SchemaType.Source)
                        DA.Fill(DT)
                        If (DT.Rows.Count = 0) Then
                            AddRecord = True
                            ARec = DT.NewRow
                            ARec.Item("MacNum") = Rec.MacNum
                        Else
                            ' When several rows match, only the first is edited.
                            ARec = DT.Rows(0)
                        End If
                        ARec.Item("IntfConfig") = Rec.IntfConfig
                        ARec.Item("WiFiAuth") = Rec.WiFiAuth
                        ARec.Item("WiFiSSID") = Rec.WiFiSSID
                        ARec.Item("WiFiPasswd") = Rec.WiFiPasswd
                        ARec.Item("APEnabled") = Rec.APEnabled
                        ARec.Item("APSSID") = Rec.APSSID
                        ARec.Item("APPasswd") = Rec.APPasswd

                        Using DB As DbCommandBuilder = GetDbCommandBuilder(DA)
                            If (AddRecord) Then
                                ' The new row is attached only after its fields are set, so the
                                ' adapter sends it as an insert. An existing row is already in DT
                                ' and is sent as a modification, which needs only the update
                                ' command.
                                DT.Rows.Add(ARec)
                                DA.InsertCommand = DB.GetInsertCommand
                            Else
                                DA.UpdateCommand = DB.GetUpdateCommand
                            End If
                            PerformUpdate(DA, DT)
                        End Using
                    End Using
                End Using
            End If

            Return Retval
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Same contract as WebInterface_Delete: True means no error, and RecsChanged tells whether a
    ''' row was removed.
    ''' </summary>
    Public Function WiFi_Delete(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        Try
            RecsChanged = False
            Dim CmdStr As String = "DELETE FROM WIFI WHERE (MacNum='" & FixString(MacNum) & "')"
            If (PerformCommand(CmdStr) > 0) Then
                RecsChanged = True
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' True only when a WIFI row exists for the MAC; errors also return False.
    ''' </summary>
    Public Function WiFi_Exists(ByVal MacNum As String) As Boolean
        Dim Retval As Boolean = False
        Try
            Dim Str As String = "SELECT COUNT(*) FROM WIFI WHERE (MacNum='" & FixString(MacNum) & "')"
            If (ExecuteIntQuery(Str) > 0) Then
                Retval = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return Retval
    End Function

    ''' <summary>
    ''' As with WebInterface_GetItem, Rec is replaced only when a row exists. A NULL column can
    ''' leave it partly filled while the method returns False.
    ''' </summary>
    Public Function WiFi_GetItem(ByVal MacNum As String, ByRef Rec As dbWiFi) As Boolean
        Dim Retval As Boolean = False
        Try
            Dim Str As String = "SELECT * FROM WIFI WHERE (MacNum='" & FixString(MacNum) & "')"
            Using DT As DataTable = FillDataTable("WIFI", Str)
                If (DT.Rows.Count > 0) Then
                    Dim R As DataRow = DT.Rows(0)
                    Rec = New dbWiFi
                    Rec.MacNum = CStr(R.Item("MacNum"))
                    Rec.IntfConfig = CInt(R.Item("IntfConfig"))
                    Rec.WiFiAuth = CInt(R.Item("WiFiAuth"))
                    Rec.WiFiSSID = CStr(R.Item("WiFiSSID"))
                    Rec.WiFiPasswd = CStr(R.Item("WiFiPasswd"))
                    Rec.APEnabled = CBool(R.Item("APEnabled"))
                    Rec.APSSID = CStr(R.Item("APSSID"))
                    Rec.APPasswd = CStr(R.Item("APPasswd"))
                    Retval = True
                End If
            End Using
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return Retval
    End Function

    ''' <summary>
    ''' Puts the access point back to enabled with an empty SSID and password. The WHERE clause
    ''' matches only when at least one of the three differs from that target, so RecsChanged
    ''' reflects a real change. Example: a row that is already enabled with empty strings is left
    ''' alone and RecsChanged stays False.
    ''' </summary>
    Public Function WiFi_ResetAccessPoint(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        Try
            RecsChanged = False
            Dim CmdStr As String = "UPDATE WIFI SET APEnabled=" & FixBool(True) & ", APSSID='', APPasswd=''" & _
                                   " WHERE (MacNum ='" & FixString(MacNum) & "')" & _
                                   " AND (" & BoolCond("APEnabled", False) & " OR" & _
                                   " (APSSID <> '') OR (APPasswd <> ''))"
            ' Any affected row sets the flag; the method returns True whether or not a change was
            ' made.
            If (PerformCommand(CmdStr) > 0) Then RecsChanged = True
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

#End Region

End Class
