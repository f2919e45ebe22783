Imports System.Data.Common

Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo


'''**********************************************************************************
''' <summary>
''' Part 29 of the BaseAccess Class.  This class ia a Host for the other Part classes
''' </summary>
''' <remarks></remarks>
Partial Public Class BaseAccess
  Inherits AccessHost

#Region " Class Methods - EncryptComms Table"

  '''*******************************************************************************
  ''' <summary>
  ''' Check if Record exists on the ENCRYPTCOMMS table for this unit
  ''' </summary>
  ''' <param name="MacNum"></param>
  ''' <param name="RecType">EncryptRecTypes</param>
  ''' <returns>Boolean</returns>
  ''' <remarks></remarks>
  Public Function EncryptComms_Exists(ByVal MacNum As String, ByVal RecType As DeviceEnums.EncryptRecTypes) As Boolean

    Dim Exists As Boolean = False
    Dim SQL As String

    Try
      'SET SQL Statement
      SQL = "SELECT COUNT(*) FROM ENCRYPTCOMMS WHERE " &
       "(MacNum='" & FixString(MacNum) & "') AND " &
       "(RecType=" & RecType & ")"

      'Execute
      If (Me.ExecuteIntQuery(SQL) > 0) Then Exists = True

    Catch e As Exception
      Trace.WriteLine(e.ToString())
    End Try

    'return result
    Return Exists

  End Function

  '''********************************************************************************
  ''' <summary>
  ''' Get the Current Active CommServer Key for this Mac Number
  ''' </summary>
  ''' <param name="MacNum"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function EncryptComms_GetActiveKey(ByVal MacNum As String) As String

    Dim SQL As String
    Dim ActiveKey As String = String.Empty

    Try
      'Get Key;  Only Return Key If Encrypt Flag is True
      SQL = "SELECT EncryptKey FROM ENCRYPTCOMMS WHERE " &
              "(MacNum='" & FixString(MacNum) & "') AND " &
              "(RecType=" & DeviceEnums.EncryptRecTypes.CommServer & ") AND " &
              "(EncryptKey <> '') AND " &
              BoolCond("EncryptFlag", True)

      ActiveKey = Me.ExecuteStrQuery(SQL)

      'Check for empty Key;  If empty, check for Device in Cache
      If String.IsNullOrWhiteSpace(ActiveKey) Then

        SQL = "SELECT C.EncryptKey FROM ENCRYPTCACHE AS C WHERE " &
              "(EXISTS " &
              "(SELECT B.MacNum FROM BOXES AS B WHERE (B.MacNum='" & FixString(MacNum) & "') AND " &
              "(B.ScanState <> " & DeviceEnums.ScanStates.StateRemoved & ") AND " &
              "(B.EncryptGroup <> '') AND " &
              "(B.EncryptGroup=C.EncryptGroup)))"

        ActiveKey = Me.ExecuteStrQuery(SQL)
      End If

    Catch E As Exception
      Trace.WriteLine(E.ToString())
    End Try

    ' An empty string means no key was found or a query failed.
    Return ActiveKey

  End Function

  '''********************************************************************************
  ''' <summary>
  ''' Returns All Mac Numbers and Active Keys (Memory CommServer Only) in  From Table and Cache
  ''' </summary>
  ''' <param name="Keys">Return Dictionary Collection of Keys(MacAddress)
  ''' and Values(Encrypt Key)</param>
  ''' <returns>Boolean</returns>
  ''' <remarks></remarks>
  Public Function EncryptComms_GetActiveKeys(ByRef Keys As Dictionary(Of String, String)) As Boolean

    Dim Result As Boolean

    Try
      Result = Me.EncryptComms_GetActiveKeys(False, Keys)

    Catch E As Exception
      Trace.WriteLine(E.ToString())
    End Try

    Return Result

  End Function

  ''' <summary>
  ''' Returns All Mac Numbers and Active Keys (Memory CommServer Only) From Table and Cache
  ''' </summary>
  ''' <param name="Keys">Return Dictionary Collection of Keys(MacAddress)
  ''' and Values(Encrypt Key)</param>
  ''' <returns>Boolean</returns>
  ''' <remarks></remarks>
  Public Function EncryptComms_GetActiveKeys(ByVal LoadedOnly As Boolean, ByRef Keys As Dictionary(Of String, String)) As Boolean

    Dim Result As Boolean = True
    Dim SQL As String
    Dim MacNum As String
    Dim EncryptFlag As Boolean
    Dim Key As String

    Try
      ' Keys is replaced even when the load fails, so a dictionary passed in by the caller is
      ' never filled.
      Keys = New Dictionary(Of String, String)

      'Get Active Keys
      SQL = "SELECT * FROM ENCRYPTCOMMS WHERE " &
            "(RecType=" & DeviceEnums.EncryptRecTypes.CommServer & ") AND " &
            "(EncryptKey <> '') AND " &
            BoolCond("EncryptFlag", True)

      Using Dt As DataTable = FillDataTable("ENCRYPTCOMMS", SQL)

        For Each dr As DataRow In Dt.Rows

          MacNum = CStr(dr("MacNum"))
          EncryptFlag = CBool(dr("EncryptFlag"))
          Key = CStr(dr("EncryptKey"))

          If (EncryptFlag And Not String.IsNullOrWhiteSpace(Key)) Then

            'If not already Added
            If (Not Keys.ContainsKey(MacNum)) Then Keys.Add(MacNum, Key)
          End If
        Next
      End Using

      'Get SQL From Cache
      If (Not LoadedOnly) Then

        SQL = "SELECT B.MacNum, C.EncryptKey FROM BOXES AS B INNER JOIN " &
              "ENCRYPTCACHE AS C ON B.EncryptGroup=C.EncryptGroup " &
              "WHERE (B.ScanState <> " & DeviceEnums.ScanStates.StateRemoved & ") AND " &
              "(B.EncryptGroup <> '')"

        Using Dt As DataTable = FillDataTable("ENCRYPTCACHE", SQL)

          For Each dr As DataRow In Dt.Rows

            MacNum = CStr(dr("MacNum"))
            Key = CStr(dr("EncryptKey"))

            If (Not String.IsNullOrWhiteSpace(Key)) Then

              If (Not Keys.ContainsKey(MacNum)) Then Keys.Add(MacNum, Key)
            End If
          Next
        End Using
      End If

    Catch E As Exception
      ' Keys may hold a partial set when this returns False.
      Result = False
      Trace.WriteLine(E.ToString())
    End Try

    Return Result

  End Function

  '''*******************************************************************************
  ''' <summary>
  ''' Gets a Record from the ENCRYPTCOMMS table for this unit
  ''' </summary>
  ''' <param name="MacNum"></param>
  ''' <param name="RecType">EncryptRecTypes</param>
  ''' <param name="Rec">dbEncryptComms</param>
  ''' <returns>Boolean</returns>
  ''' <remarks></remarks>
  Public Function EncryptComms_GetItem(ByVal MacNum As String, ByVal RecType As DeviceEnums.EncryptRecTypes,
                                        ByRef Rec As dbEncryptComms) As Boolean

    Dim Result As Boolean
    Dim dr As DataRow
    Dim SQL As String

    Try
      'Initialize
      Result = False

      'SET SQL Statement
      SQL = "SELECT * FROM ENCRYPTCOMMS WHERE " &
          "(MacNum='" & FixString(MacNum) & "') AND " &
          "(RecType=" & RecType & ")"
      Using Dt As DataTable = FillDataTable("ENCRYPTCOMMS", SQL)

        ' Only the first row is used. Rec is left as passed in when no row is found.
        If (Dt.Rows.Count > 0) Then

          dr = Dt.Rows(0)
          Rec = New dbEncryptComms
          Rec.MacNum = CStr(dr("MacNum"))
          Rec.RecType = CType(dr("RecType"), DeviceEnums.EncryptRecTypes)
          Rec.EncryptFlag = CBool(dr("EncryptFlag"))
          Rec.EncryptAudio = CBool(dr("EncryptAudio"))
          Rec.EncryptKey = CStr(dr("EncryptKey"))

          'Set OK to True if we get to this point
          Result = True
        End If
      End Using

    Catch e As Exception
      Trace.WriteLine(e.ToString())
    End Try

    'return result
    Return Result

  End Function

  '''******************************************************************************
  ''' <summary>
  ''' Get all Records in the EncryptComms Table for the given Record Type
  ''' </summary>
  ''' <param name="RecType"></param>
  ''' <param name="Recs"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function EncryptComms_GetAllType(ByVal RecType As DeviceEnums.EncryptRecTypes,
                                           ByRef Recs As Dictionary(Of String, dbEncryptComms)) As Boolean

    Dim Result As Boolean = True
    Dim SQL As String
    Dim MacNum As String
    Dim Rec As dbEncryptComms

    Try
      Recs = New Dictionary(Of String, dbEncryptComms)

      'Build SQL
      SQL = "SELECT * FROM ENCRYPTCOMMS WHERE RecType=" & RecType & " ORDER BY MacNum"
      Using Dt As DataTable = FillDataTable("ENCRYPTCOMMS", SQL)

        For Each dr As DataRow In Dt.Rows

          MacNum = CStr(dr("MacNum"))
          Rec = New dbEncryptComms

          'Load Data
          Rec.MacNum = MacNum
          Rec.RecType = CType(dr("RecType"), DeviceEnums.EncryptRecTypes)
          Rec.EncryptFlag = CBool(dr("EncryptFlag"))
          Rec.EncryptAudio = CBool(dr("EncryptAudio"))
          Rec.EncryptKey = CStr(dr("EncryptKey"))

          'Add to Collection
          Recs.Add(MacNum, Rec)
        Next
      End Using

    Catch e As Exception
      Result = False
      Trace.WriteLine(e.ToString())
    End Try

    'return result
    Return Result

  End Function

  '''*******************************************************************************
  ''' <summary>
  ''' Updates a Record in the ENCRYPTCOMMS table for this unit
  ''' </summary>
  ''' <param name="Rec">dbEncryptComms</param>
  ''' <returns>Boolean</returns>
  ''' <remarks></remarks>
  Public Function EncryptComms_Update(ByVal Rec As dbEncryptComms) As Boolean

    Dim Result As Boolean
    Dim SQL As String

    Try
      'Initialize
      Result = False

      'SET SQL Statement
      SQL = "UPDATE ENCRYPTCOMMS SET " &
          "EncryptFlag=?, EncryptAudio=?, " &
          "EncryptKey=? WHERE (MacNum=?) AND (RecType=?)"
      Using cmd As DbCommand = Me.GetDbCommand(SQL)

        'Build Parameters
        With Rec
          ' The SQL uses positional ? markers, so the parameters must be added in the same order
          ' as the markers appear.
          cmd.Parameters.Clear()
          cmd.Parameters.Add(Me.GetDbParameter("@EncryptFlag", .EncryptFlag))
          cmd.Parameters.Add(Me.GetDbParameter("@EncryptAudio", .EncryptAudio))
          cmd.Parameters.Add(Me.GetDbParameter("@EncryptKey", .EncryptKey))
          cmd.Parameters.Add(Me.GetDbParameter("@MacNum", .MacNum))
          cmd.Parameters.Add(Me.GetDbParameter("@RecType", .RecType))
        End With

        'Performan Update
        If (Me.PerformCommand(cmd) = 1) Then Result = True
      End Using

    Catch e As Exception
      Trace.WriteLine(e.ToString())
    End Try

    'return result
    Return Result

  End Function
#End Region

#Region " Class Methods - ExtSuperList Table"

  ''' <summary>
  ''' Stores a box's supervised input list as differences from the dummy rows. NeedsUpdate is set
  ''' when dummy rows exist and the list does not line up with them. Returns False only on an
  ''' exception, and NeedsUpdate may already be True by then.
  ''' </summary>
  Public Function ExtSuperList_AddForBoxOnLoad(ByVal MacNum As String, ByVal ListRecs As List(Of dbExtSuperList),
                                                ByRef NeedsUpdate As Boolean) As Boolean

    Dim Result As Boolean
    Dim SQL As String
    Dim SyslogMsg As String
    Dim Channel As Integer
    Dim TotalRecs As Integer
    Dim NewRecs As Integer
    Dim ChangedRecs As Integer
    Dim ExactFound As Boolean
    Dim SimilarFound As Boolean
    Dim Rec As dbExtSuperList
    Dim nr As DataRow
    Dim Key As DataRow
    Dim FindRows() As DataRow

    Try
      'Initialize
      Result = False
      NeedsUpdate = False
      NewRecs = 0
      ChangedRecs = 0
      TotalRecs = 0

      'Delete any existing Records for MacAddress
      SQL = "DELETE FROM EXTSUPERLIST WHERE MacNum='" & FixString(MacNum) & "'"
      ' Clearing this box's own rows first makes the rows written below a fresh set of differences
      ' from the dummy rows. A list entry identical to its dummy row is not stored for this box,
      ' and ExtSuperList_GetRecs falls back to the dummy row for it.
      Me.PerformCommand(SQL)

      'Check to see if SuperList Table Contains Any Records for this Box
      SQL = "SELECT * FROM EXTSUPERLIST WHERE MacNum='" & "00-00-00-00-00-00" & "'"
      ' Only dummy rows are loaded, so TotalRecs counts dummy rows. Any match found below is
      ' either a dummy row or a row added earlier in this loop.
      Using dt As New DataTable("EXTSUPERLIST"), da As DbDataAdapter = GetDbDataAdapter(SQL)

        ' FillSchema loads the primary key, which the command builder needs to generate the insert
        ' command.
        da.FillSchema(dt, SchemaType.Source)
        da.Fill(dt)

        'Get Number of Recs
        TotalRecs = dt.Rows.Count

        'Check for Empty Inputs List
        If (ListRecs Is Nothing) Then
          Result = True
        ElseIf (ListRecs.Count = 0) Then
          Result = True
        End If

        ' Result doubles as the empty-list flag here. For an empty or Nothing list nothing is
        ' written and ListRecs.Count is never read.
        If (Result = True) Then

          'Check for Empty List
          If (TotalRecs > 0) Then NeedsUpdate = True

        Else 'Scan List

          'Loop Through List and Check for Existing Recs
          For Each Rec In ListRecs

            'Check For Match
            FindRows = Nothing
            SQL = "(ItemMac='" & FixString(Rec.ItemMac) & "') AND " &
                  "(BaseIndex=" & Rec.BaseIndex & ") AND (InputNum=" & Rec.InputNum & ")"
            ' dt.Select also sees rows added earlier in this loop. An entry repeated in ListRecs
            ' matches its own earlier row, sets ExactFound and is not added twice.
            FindRows = dt.Select(SQL)

            'Check for Match
            If (FindRows.Length = 0) Then

              'Add New Rec
              nr = dt.NewRow
              nr("MacNum") = MacNum
              nr("ItemMac") = Rec.ItemMac
              nr("BaseIndex") = Rec.BaseIndex
              nr("InputNum") = Rec.InputNum
              nr("Channel") = Rec.Channel
              nr("SyslogMsg") = Rec.SyslogMsg
              dt.Rows.Add(nr)

              'Increment New Records
              NewRecs += 1
            Else

              'We have a match, reset Counters
              ExactFound = False
              Key = Nothing

              'Check All Matches
              For Each nr In FindRows

                'Check for Key Record
                If (nr("MacNum") = "00-00-00-00-00-00") Then
                  Key = nr

                ElseIf (nr("MacNum") = MacNum) Then
                  ExactFound = True
                  Exit For
                End If
              Next

              'We have processed all Matching records and there is no Exact match
              If (Not ExactFound And Not Key Is Nothing) Then

                SimilarFound = True

                'Compare Other Fields
                Channel = CInt(Key("Channel"))
                SyslogMsg = CStr(Key("SyslogMsg"))

                ' Channel and the case-sensitive SyslogMsg compare are the only fields that decide
                ' a change. An entry equal to its dummy row on both is not written.
                If (Channel <> Rec.Channel) Then
                  SimilarFound = False

                ElseIf (StrComp(SyslogMsg, Rec.SyslogMsg, CompareMethod.Binary) <> 0) Then
                  SimilarFound = False
                End If

                If (Not SimilarFound) Then

                  'Add New Rec
                  nr = dt.NewRow
                  nr("MacNum") = MacNum
                  nr("ItemMac") = Rec.ItemMac
                  nr("BaseIndex") = Rec.BaseIndex
                  nr("InputNum") = Rec.InputNum
                  nr("Channel") = Rec.Channel
                  nr("SyslogMsg") = Rec.SyslogMsg
                  dt.Rows.Add(nr)

                  'Increment Changed Records
                  ChangedRecs += 1
                End If
              End If
            End If
          Next

          'Update DataSet
          If (NewRecs > 0 Or ChangedRecs > 0) Then
            Using cb As DbCommandBuilder = GetDbCommandBuilder(da)
              ' Rows are only ever added here, so only the insert command is built, and only when
              ' something was added.
              da.InsertCommand = cb.GetInsertCommand()

              'Update DataSet
              Me.PerformUpdate(da, dt)
            End Using
          End If

          'If we had Recs but did not add All recs we need to Copy to Memory Collection
          If (TotalRecs > 0) Then
            ' ChangedRecs is not part of this sum. With 10 dummy rows and a 12-entry list holding
            ' 2 new entries, 10 + 2 = 12, so no update. With an 8-entry list and no new entries,
            ' 10 <> 8, so NeedsUpdate is set.
            If ((TotalRecs + NewRecs) <> ListRecs.Count) Then NeedsUpdate = True
          End If

          'We Made it this far
          Result = True
        End If
      End Using

    Catch e As Exception
      Trace.WriteLine(e.ToString())
    End Try

    'return result
    Return Result

  End Function

  ''' <summary>
  ''' Removes every row, dummy rows included. Returns False only on an exception.
  ''' </summary>
  Public Function ExtSuperList_DeleteAll() As Boolean

    Dim Result As Boolean
    Dim SQL As String

    Try
      'Build SQL
      SQL = "DELETE FROM EXTSUPERLIST"
      Me.PerformCommand(SQL)

      'Set OK to True if we get to this point
      Result = True

    Catch e As Exception
      Trace.WriteLine(e.ToString())
      Result = False
    End Try

    'return result
    Return Result

  End Function

  ''' <summary>
  ''' Removes only this box's own rows; dummy rows stay. RecsChanged is set only when at least one
  ''' row was deleted.
  ''' </summary>
  Public Function ExtSuperList_DeleteFromDevice(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean

    Dim Result As Boolean
    Dim SQL As String

    Try
      'Initialize Return
      RecsChanged = False

      'Build SQL
      SQL = "DELETE FROM EXTSUPERLIST WHERE (MacNum='" & FixString(MacNum) & "')"

      'Set OK to True if we get to this point
      If (Me.PerformCommand(SQL) > 0) Then RecsChanged = True

      Result = True

    Catch e As Exception
      Trace.WriteLine(e.ToString())
      Result = False
    End Try

    'return result
    Return Result

  End Function

  Public Function ExtSuperList_DeleteItems(ByVal ItemMac As String, ByRef ChangedMacs As HashSet(Of String)) As Boolean

    Dim Result As Boolean
    Dim dr As DataRow
    Dim SQL As String
    Dim MacNum As String

    Try
      Result = False
      ChangedMacs = New HashSet(Of String)

      'Check to see if SuperList Table Contains Any Records for this Box
      SQL = "SELECT * FROM EXTSUPERLIST WHERE (ItemMac='" & FixString(ItemMac) & "') ORDER BY MacNum"
      Using dt As New DataTable("EXTSUPERLIST"), da As DbDataAdapter = GetDbDataAdapter(SQL)

        ' FillSchema brings in the primary key so the command builder can generate the delete
        ' command for the marked rows.
        da.FillSchema(dt, SchemaType.Source)
        da.Fill(dt)

        'If no Records, We Are Done
        If (dt.Rows.Count = 0) Then
          Result = True

        Else 'Delete All Records for Item
          'Loop Through List and Check for Existing Recs
          For Each dr In dt.Rows

            'Add to Changed List if Unique
            MacNum = CStr(dr("MacNum"))
            ' Each MacNum is kept once, even when a box has several inputs from this item.
            If (Not ChangedMacs.Contains(MacNum)) Then ChangedMacs.Add(MacNum)

            'Mark for Deletion
            dr.Delete()
          Next

          'Configure Delete Command
          Using cb As DbCommandBuilder = GetDbCommandBuilder(da)
            da.DeleteCommand = cb.GetDeleteCommand()

            'Update DataSet
            Me.PerformUpdate(da, dt)
            Result = True
          End Using
        End If
      End Using

    Catch e As Exception
      Trace.WriteLine(e.ToString())
    Finally
      ' Clearing on failure keeps the caller from acting on a partial set of changed boxes. The
      ' set can include the dummy MacNum when dummy rows exist for this item.
      If (Not Result) Then ChangedMacs.Clear()
    End Try

    Return Result

  End Function

  ''' <summary>
  ''' Removes one item's inputs for every box, dummy rows included. Both bounds are inclusive:
  ''' MinInput 1 and MaxInput 4 remove inputs 1 through 4. MinInput above MaxInput removes nothing
  ''' and still returns True.
  ''' </summary>
  Public Function ExtSuperList_DeleteRange(ByVal ItemMac As String, ByVal BaseIndex As Integer,
                                          ByVal MinInput As Integer, ByVal MaxInput As Integer,
                                          ByRef RecsRemoved As Boolean) As Boolean

    Dim Result As Boolean
    Dim SQL As String

    Try
      'Initialize Return
      RecsRemoved = False

      'Build SQL
      SQL = "DELETE FROM EXTSUPERLIST WHERE (ItemMac='" & FixString(ItemMac) & "') " &
        "AND (BaseIndex=" & BaseIndex & ") AND (InputNum >= " & MinInput & ") AND " &
        "(InputNum <= " & MaxInput & ")"

      'Set OK to True if we get to this point
      If (Me.PerformCommand(SQL) > 0) Then RecsRemoved = True

      Result = True

    Catch e As Exception
      Trace.WriteLine(e.ToString())
      Result = False
    End Try

    'return result
    Return Result

  End Function

  Public Function ExtSuperList_GetLargeChannelBoxes(ByVal MacNum As String, ByVal ChannelSize As Integer,
                                                     ByRef LargeMacs As HashSet(Of String)) As Boolean

    Dim Result As Boolean = True
    Dim SQL As String
    Dim Board As String

    Try
      LargeMacs = New HashSet(Of String)

      'Run Query for Key Master Record for this Board
      SQL = "SELECT DISTINCT ItemMac FROM EXTSUPERLIST WHERE (Channel >= " & ChannelSize &
            ") AND ((MacNum='00-00-00-00-00-00') OR (MacNum='" & FixString(MacNum) & "'))"
      Using dt As DataTable = Me.FillDataTable("EXTSUPERLIST", SQL)

        For Each dr As DataRow In dt.Rows

          'Add to Collection
          Board = CStr(dr("ItemMac"))
          LargeMacs.Add(Board)
        Next
      End Using

    Catch e As Exception
      Result = False
      Trace.WriteLine(e.ToString())
    End Try

    Return Result

  End Function

  Public Function ExtSuperList_GetMissingRecs(ByVal ItemMac As String, ByRef Recs As List(Of dbExtSuperList)) As Boolean

    Dim Result As Boolean
    Dim SQL As String
    Dim r As dbExtSuperList

    Try
      Result = True
      Recs = New List(Of dbExtSuperList)

      ' An item counts as missing when it has no BOXES row or its box is in the StateIgnored
      ' state. An empty ItemMac returns missing rows for all items.
      SQL = "SELECT A.* FROM EXTSUPERLIST AS A LEFT OUTER JOIN BOXES AS B ON A.ItemMac=B.MacNum " &
        "WHERE ((B.MacNum IS Null) OR (B.ScanState=" & DeviceEnums.ScanStates.StateIgnored & ")) "
      If (Not String.IsNullOrWhiteSpace(ItemMac)) Then SQL &= "AND (A.ItemMac='" & FixString(ItemMac) & "') "
      SQL &= "ORDER BY A.ItemMac, A.BaseIndex, A.InputNum, A.MacNum"

      Using dt As DataTable = Me.FillDataTable("EXTSUPERLIST", SQL)

        For Each dr As DataRow In dt.Rows

          r = New dbExtSuperList
          r.MacNum = CStr(dr("MacNum"))
          r.ItemMac = CStr(dr("ItemMac"))
          r.BaseIndex = CInt(dr("BaseIndex"))
          r.InputNum = CInt(dr("InputNum"))
          r.Channel = CInt(dr("Channel"))
          r.SyslogMsg = CStr(dr("SyslogMsg"))
          Recs.Add(r)
        Next
      End Using

    Catch e As Exception
      Result = False
      Trace.WriteLine(e.ToString())
    Finally
      ' On failure Recs is emptied rather than left partial.
      If (Not Result) Then Recs.Clear()
    End Try

    Return Result

  End Function

  Public Function ExtSuperList_GetNumRecs(ByVal DummyOnly As Boolean) As Integer

    Dim NumRecs As Integer
    Dim SQL As String

    Try
      'Initialize Outputs
      NumRecs = 0

      'Build SQL String
      SQL = "SELECT COUNT(*) FROM EXTSUPERLIST"
      If (DummyOnly) Then SQL &= " WHERE (MacNum='00-00-00-00-00-00')"

      'Execute
      NumRecs = Me.ExecuteIntQuery(SQL)

    Catch e As Exception
      Trace.WriteLine(e.ToString())
    End Try

    'return result
    Return NumRecs

  End Function

  ''' <summary>
  ''' Get Recs for this Unit.  If No Recs, Return the Dummy Records.
  ''' </summary>
  ''' <param name="MacNum"></param>
  ''' <param name="Recs"></param>
  ''' <returns>Boolean</returns>
  ''' <remarks></remarks>
  Public Function ExtSuperList_GetRecs(ByVal MacNum As String,
                                        ByRef Recs As List(Of dbExtSuperList)) As Boolean

    Dim Result As Boolean
    Dim SQL As String
    Dim AddRec As Boolean
    Dim dr As DataRow
    Dim r As dbExtSuperList = Nothing

    Try
      'Initialize Outputs
      Recs = New List(Of dbExtSuperList)

      'Build SQL String
      SQL = "SELECT * FROM EXTSUPERLIST WHERE (MacNum='00-00-00-00-00-00') " &
            "OR (MacNum='" & FixString(MacNum) & "') " &
            "ORDER BY ItemMac, BaseIndex, InputNum, MacNum DESC"
      Using dt As DataTable = Me.FillDataTable("EXTSUPERLIST", SQL)

        For Each dr In dt.Rows

          'Check Duplicate
          AddRec = True
          ' Rows for the same ItemMac, BaseIndex and InputNum arrive next to each other. Each row
          ' is compared with the last record added, since r changes only when a record is added.
          If (Not (r Is Nothing)) Then

            If (dr("ItemMac") = r.ItemMac) And
               (dr("BaseIndex") = r.BaseIndex) And
               (dr("InputNum") = r.InputNum) Then

              AddRec = False

              'RecOrder (Ascending)  DummyBox, Board Level, Box Level - Override DummyBox
              'Remove Dummy If This Rec matches Board and Not Dummy
              If (r.MacNum <> MacNum) Then
                If (dr("MacNum") = MacNum) Then
                  Recs.RemoveAt(Recs.Count - 1)
                  AddRec = True
                End If
              End If
            End If
          End If

          'Build new Rec for Row
          If (AddRec) Then

            r = New dbExtSuperList
            r.MacNum = CStr(dr("MacNum"))
            r.ItemMac = CStr(dr("ItemMac"))
            r.BaseIndex = CInt(dr("BaseIndex"))
            r.InputNum = CInt(dr("InputNum"))
            r.Channel = CInt(dr("Channel"))
            r.SyslogMsg = CStr(dr("SyslogMsg"))
            Recs.Add(r)
          End If
        Next
      End Using

      Result = True

    Catch e As Exception
      Trace.WriteLine(e.ToString())
      Result = False
    End Try

    'return result
    Return Result

  End Function

#End Region

End Class
