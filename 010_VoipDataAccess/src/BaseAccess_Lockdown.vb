Imports System.Data.Common
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDataAccess.DataSupport.MiscSupport
Imports VoipDeviceInfo

Partial Public Class BaseAccess
  Inherits AccessHost

#Region "Lockdown - Primary Methods"

  Public Function Lockdown_AddForBoxOnLoad(ByVal MacNum As String, ByVal ListRecs As List(Of dbLockdown), ByRef NeedsUpdate As Boolean) As Boolean
    'This method tests to ensure that all records on LockRecs are present on the LOCKDOWN table for the named box.
    Dim SqlStr As String
    Dim NumExisting As Integer    'Number of orphan records on the LOCKDOWN table
    Dim NumInserted As Integer    'Number of records inserted into the LOCKDOWN table for this box
    Dim NumAdded As Integer       'Number of records added to orphan records for this box
    Dim TestMac As Boolean
    Dim AllPresent As Boolean = False

    Try
      NeedsUpdate = False
      NumInserted = 0
      NumAdded = 0
      NumExisting = 0

      'Delete all records on the LOCKDOWN table for the named box before we re-write them for the new box.
      SqlStr = "DELETE FROM LOCKDOWN WHERE MacNum='" & FixString(MacNum) & "'"
      ' This method does not undo this delete if a later step fails. A failure can leave the box
      ' with no rows of its own.
      PerformCommand(SqlStr)

      'Load all orphan records
      SqlStr = "SELECT * FROM LOCKDOWN WHERE MacNum='00-00-00-00-00-00'"
      ' After the delete above, this table holds only orphan rows. Every match found by
      ' DT.Select below is therefore an orphan or a row added earlier in this loop.
      Using DT As New DataTable("LOCKDOWN")
        Using DA As DbDataAdapter = GetDbDataAdapter(SqlStr)
          DA.FillSchema(DT, SchemaType.Source)
          DA.Fill(DT)
          NumExisting = DT.Rows.Count

          If ListRecs Is Nothing Then AllPresent = True
          ' AndAlso keeps Count from being read when ListRecs is Nothing.
          If AllPresent = False AndAlso ListRecs.Count = 0 Then AllPresent = True

          If AllPresent Then
            'There are no records to check or a lockdown condition is not currently active. If there are records in the table that were added while
            '   a condition was active, tell the box to quit resending and when the next database update arrives we will delete these orphan records.
            If NumExisting > 0 Then NeedsUpdate = True
          Else
            'Add any orphan records to the matrix that are not currently present in the list provided.
            For Each LockItem As dbLockdown In ListRecs
              Dim DR() As DataRow = Nothing
              Dim FoundIt As Boolean
              Dim FoundOrphan As DataRow

              'Check if this item is currently in the table
              SqlStr = "(ItemMac='" & FixString(LockItem.ItemMac) & "') AND (ItemIndex=" & LockItem.ItemIndex & ")"
              DR = DT.Select(SqlStr)

              ' No orphan row covers this key, so the box gets a row of its own.
              If DR.Length = 0 Then
                'No records exist for this item, so write the current orphan record permanently into the matrix.
                Dim R As DataRow = DT.NewRow
                R("MacNum") = MacNum
                R("ItemMac") = LockItem.ItemMac
                R("ItemIndex") = LockItem.ItemIndex
                R("DialCode") = LockItem.DialCode
                DT.Rows.Add(R)
                NumInserted += 1
              Else
                'Check if any one of the records are the same as the orphan record or if a dummy record exists
                TestMac = False
                FoundOrphan = Nothing
                For Each TestRow As DataRow In DR
                  If TestRow("MacNum") = "00-00-00-00-00-00" Then
                    FoundOrphan = TestRow
                  ElseIf TestRow("MacNum") = MacNum Then
                    TestMac = True
                    Exit For
                  End If
                Next

                ' An orphan with the same dial code already serves this box, so nothing is
                ' written. Only a different code needs an overriding box row.
                If TestMac = False AndAlso FoundOrphan IsNot Nothing Then
                  'See if the dial codes are different.
                  If FoundOrphan("DialCode") <> LockItem.DialCode Then
                    'Add this item, since it is not the same as that existing on the matrix
                    Dim R As DataRow = DT.NewRow
                    R("MacNum") = MacNum
                    R("ItemMac") = LockItem.ItemMac
                    R("ItemIndex") = LockItem.ItemIndex
                    R("DialCode") = LockItem.DialCode
                    DT.Rows.Add(R)
                    NumAdded += 1
                  End If
                End If
              End If
            Next

            'The relationship between MACs and channels has changed, which may affect other boxes with lockdown conditions.
            ' We don't need to set the box flag a second time later if new records are added.
            If NumInserted > 0 Or NumAdded > 0 Then
              Using DCB As DbCommandBuilder = GetDbCommandBuilder(DA)
                DA.InsertCommand = DCB.GetInsertCommand
                PerformUpdate(DA, DT)
              End Using
            End If

            'The # of phones on the box have changed, so call for an update request
            If NumExisting > 0 AndAlso NumExisting + NumInserted <> ListRecs.Count Then
              NeedsUpdate = True
            End If

            ' This is reached only when the list check and any writes finished without an
            ' exception.
            AllPresent = True
          End If
        End Using
      End Using

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try

    Return AllPresent

  End Function

  Public Function Lockdown_DeleteAll() As Boolean

    Try
      Dim SqlStr As String = "DELETE FROM LOCKDOWN"
      PerformCommand(SqlStr)
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    End Try

    Return True

  End Function

  Public Function Lockdown_DeleteCode(ByVal ItemMac As String, ByVal ItemIndex As Integer, ByVal DialCode As String) As Boolean
    'This method removes the named item from the LOCKDOWN table of the database. It deletes the item from all boxes, 
    '   including the "orphan" device that is used for boxes put into production before this item was entered.

    Dim SqlStr As String
    Dim CondStr As String
    Dim RetVal As Boolean

    Try
      RetVal = True

      'Make sure we have a complete, non-empty key
      If String.IsNullOrWhiteSpace(ItemMac) Or String.IsNullOrWhiteSpace(DialCode) Or ItemIndex < 0 Then Return False

      CondStr = "(LOCKDOWN.ItemMac='" & FixString(ItemMac) & "') AND (LOCKDOWN.ItemIndex=" & ItemIndex & ") AND (LOCKDOWN.DialCode='" & FixString(DialCode) & "')"

      'Update all boxes that have a lockdown condition pointing to the orphan device entry.
      If RetVal Then
        ' This runs before the deletes because the EXISTS test needs the LOCKDOWN rows to still
        ' be present. Boxes that are already flagged are left alone.
        SqlStr = "UPDATE BOXES SET UpdateRequired=" & FixBool(True) & " WHERE " & BoolCond("UpdateRequired", False) &
                 " AND (EXISTS (SELECT MacNum FROM LOCKDOWN WHERE (LOCKDOWN.MacNum=BOXES.MacNum) AND " & CondStr & "))"
        PerformCommand(SqlStr)
      End If

      'Delete all actual boxes for this matrix key.
      If RetVal Then
        ' Box-owned rows go first, so the next delete can only remove orphan rows. Its row count
        ' then tells whether an orphan entry existed.
        SqlStr = "DELETE FROM LOCKDOWN WHERE (MacNum <> '00-00-00-00-00-00') AND " & CondStr
        PerformCommand(SqlStr)
      End If

      'Next, delete all orphan device records on the table for the item being deleted
      If RetVal Then
        SqlStr = "DELETE FROM LOCKDOWN WHERE " & CondStr
        ' An orphan row applies to every box, so removing one flags all LockdownList boxes, not
        ' only those found above.
        If PerformCommand(SqlStr) > 0 Then
          'Set the up flags for other affected boxes. Since there is no channel changed for this particular box, send all updates
          If Boxes_SetUpdateRequiredForDevCondition(DeviceEnums.DevConditionTypes.LockdownList) = False Then RetVal = False
        End If
      End If

    Catch ex As Exception
      RetVal = False
      Trace.WriteLine(ex.ToString)
    End Try

    Return RetVal

  End Function

  Public Function Lockdown_DeleteExtra(ByVal ItemMac As String, ByVal NumItems As Integer, ByRef ChangedMacs As HashSet(Of String)) As Boolean
    'This method removes all lockdown items whose index is >= that indicated by NumItems for the named device

    Dim SqlStr As String
    Dim RetVal As Boolean
    Dim TestMac As String

    Try
      RetVal = True
      ChangedMacs = New HashSet(Of String)

      'Get a list of the lockdown records to remove for the named device
      SqlStr = "SELECT * FROM LOCKDOWN WHERE (ItemMac='" & FixString(ItemMac) & "')"
      ' A NumItems of zero or less removes every row for the item. Example: NumItems 4 keeps
      ' indexes 0 to 3 and removes 4 and above.
      If NumItems > 0 Then
        SqlStr &= " AND (ItemIndex >= " & NumItems & ")"
      End If
      SqlStr &= " ORDER BY MacNum"

      Using DT As New DataTable("LOCKDOWN")
        Using DA As DbDataAdapter = GetDbDataAdapter(SqlStr)
          DA.FillSchema(DT, SchemaType.Source)
          DA.Fill(DT)
          If DT.Rows.Count > 0 Then
            For Each DR As DataRow In DT.Rows
              TestMac = CStr(DR("MacNum"))
              ' The set can include the orphan MacNum when orphan rows are removed.
              If ChangedMacs.Contains(TestMac) = False Then ChangedMacs.Add(TestMac)
              DR.Delete()
            Next

            Using DCB As DbCommandBuilder = GetDbCommandBuilder(DA)
              ' DbCommandBuilder needs the primary key loaded by FillSchema to build the DELETE
              ' command.
              DA.DeleteCommand = DCB.GetDeleteCommand
              PerformUpdate(DA, DT)
            End Using
          End If
        End Using
      End Using
    Catch ex As Exception
      RetVal = False
      Trace.WriteLine(ex.ToString)
    End Try

    Return RetVal

  End Function

  Public Function Lockdown_DeleteFromDevice(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
    'This method deletes all channels for the named device from the LockDown table. It is called as a result
    '   of an update received from a box.

    Dim SqlStr As String

    Try
      RecsChanged = False
      SqlStr = "DELETE FROM LOCKDOWN WHERE (MacNum='" & FixString(MacNum) & "')"

      'Report a change only if there were lockdown records present before
      If PerformCommand(SqlStr) > 0 Then
        RecsChanged = True
      End If

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    End Try

    Return True

  End Function

  Public Function Lockdown_DeleteItems(ByVal ItemMac As String, ByRef ChangedMacs As HashSet(Of String)) As Boolean
    'This method removes the named item from the LOCKDOWN table of the database. It deletes the item from all boxes, 
    '   including the "orphan" device that is used for boxes put into production before this item was entered.

    Dim SqlStr As String
    Dim RetVal As Boolean = False
    Dim TestMac As String

    Try
      ChangedMacs = New HashSet(Of String)

      'Get a list of the lockdown records for the named device
      SqlStr = "SELECT * FROM LOCKDOWN WHERE (ItemMac='" & FixString(ItemMac) & "') ORDER BY MacNum"
      Using DT As New DataTable("LOCKDOWN")
        Using DA As DbDataAdapter = GetDbDataAdapter(SqlStr)
          DA.FillSchema(DT, SchemaType.Source)
          DA.Fill(DT)
          ' No rows counts as success with an empty set. Exit Try still runs the Finally block.
          If DT.Rows.Count = 0 Then
            RetVal = True
            Exit Try
          End If

          For Each DR As DataRow In DT.Rows
            TestMac = CStr(DR("MacNum"))
            If ChangedMacs.Contains(TestMac) = False Then ChangedMacs.Add(TestMac)
            DR.Delete()
          Next

          Using DCB As DbCommandBuilder = GetDbCommandBuilder(DA)
            DA.DeleteCommand = DCB.GetDeleteCommand
            PerformUpdate(DA, DT)
            RetVal = True
          End Using
        End Using
      End Using
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)

    Finally
      If RetVal = False Then
        ' A failed call returns an empty set, so callers never act on a partial list of boxes.
        ChangedMacs.Clear()
      End If
    End Try

    Return RetVal

  End Function

  Public Function Lockdown_DeleteRange(ByVal ItemMac As String, ByVal MinIndex As Integer, ByVal MaxIndex As Integer, ByRef RecsRemoved As Boolean) As Boolean
    'This method deletes indexed items within the specified range for the named item and all associated devices.

    Dim SqlStr As String

    Try
      RecsRemoved = False
      ' Both bounds are inclusive. A MinIndex greater than MaxIndex deletes nothing and still
      ' returns True.
      SqlStr = "DELETE FROM LOCKDOWN WHERE (ItemMac='" & FixString(ItemMac) & "') AND (ItemIndex >= " & MinIndex & ") AND (ItemIndex <= " & MaxIndex & ")"
      If PerformCommand(SqlStr) > 0 Then RecsRemoved = True
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    End Try

    Return True

  End Function

  Public Function Lockdown_GetLargeChannelBoxes(ByVal MacNum As String, ByVal ChannelSize As Integer, ByRef LargeMacs As HashSet(Of String)) As Boolean
    'This method returns a hash set containing the item keys that have channel indexes at or above ChannelSize
    '   for the orphan device or the individual key MacNum.
    Dim SqlStr As String
    Dim ItemMac As String
    Dim RetVal As Boolean

    Try
      RetVal = True
      LargeMacs = New HashSet(Of String)
      ' The set holds ItemMac values, not box MacNums. Rows owned by other boxes are not
      ' considered.
      SqlStr = "SELECT DISTINCT ItemMac FROM LOCKDOWN WHERE (ItemIndex >= " & ChannelSize & ") AND ((MacNum='00-00-00-00-00-00') OR (MacNum='" & FixString(MacNum) & "'))"

      Using DT As DataTable = FillDataTable("LOCKDOWN", SqlStr)
        For Each DR As DataRow In DT.Rows
          ItemMac = CStr(DR("ItemMac"))
          LargeMacs.Add(ItemMac)
        Next
      End Using

    Catch ex As Exception
      RetVal = False
      Trace.WriteLine(ex.ToString)
    End Try

    Return RetVal

  End Function

  Public Function Lockdown_GetMissingRecs(ByVal ItemMac As String, ByRef Recs As List(Of dbLockdown)) As Boolean
    'This method returns a list of Lockdown records that are orphaned because either there is no matching device for the
    '   ItemMac field, or the box is in the Missing state. If ItemMac is non-empty, only records for the named item are checked.
    Dim SqlStr As String
    Dim LD As dbLockdown
    Dim RetVal As Boolean

    Try
      RetVal = True
      Recs = New List(Of dbLockdown)
      ' The LEFT OUTER JOIN with B.MacNum IS Null picks records whose ItemMac has no BOXES row
      ' at all.
      SqlStr = "SELECT A.* FROM LOCKDOWN AS A LEFT OUTER JOIN BOXES AS B ON A.ItemMac=B.MacNum WHERE ((B.MacNum IS Null) OR (B.ScanState=" & CInt(DeviceEnums.ScanStates.StateIgnored) & ")) "
      If String.IsNullOrWhiteSpace(ItemMac) = False Then
        SqlStr &= "AND (A.ItemMac='" & FixString(ItemMac) & "') "
      End If
      SqlStr &= "ORDER BY A.ItemMac, A.ItemIndex, A.MacNum"

      Using DT As DataTable = FillDataTable("LOCKDOWN", SqlStr)
        For Each DR As DataRow In DT.Rows
          LD = New dbLockdown
          LD.MacNum = CStr(DR("MacNum"))
          LD.ItemMac = CStr(DR("ItemMac"))
          LD.ItemIndex = CInt(DR("ItemIndex"))
          LD.DialCode = CStr(DR("DialCode"))
          Recs.Add(LD)
        Next
      End Using

    Catch ex As Exception
      RetVal = False
      Trace.WriteLine(ex.ToString)
    Finally
      ' On failure the list is emptied, so a partial result is never returned.
      If RetVal = False Then Recs.Clear()
    End Try

    Return RetVal

  End Function

  Public Function Lockdown_GetNumRecs(ByVal DummyOnly As Boolean) As Integer
    'This method returns the total number of records on the LOCKDOWN table.
    Dim RetVal As Integer
    Dim SqlStr As String

    Try
      RetVal = 0
      SqlStr = "SELECT COUNT(*) FROM LOCKDOWN"
      If DummyOnly Then SqlStr &= " WHERE (MacNum='00-00-00-00-00-00')"
      ' A failed query returns 0, the same as an empty table.
      RetVal = ExecuteIntQuery(SqlStr)
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try

    Return RetVal

  End Function

  Public Function Lockdown_GetRecs(ByVal MacNum As String, ByRef Recs As List(Of dbLockdown)) As Boolean
    'This is the main method called when a client device loads the lockdown list from the server. It returns records for all the records in the table for
    '   the client asking for it. If we want to add additional lock codes to the system, they will automatically become available to all devices. This allows
    '   us to reconfigure the tables at our end without requiring all units in the field to be retrained.

    Dim RetVal As Boolean
    Dim SqlStr As String
    Dim WriteRec As Boolean
    Dim rec As dbLockdown = Nothing

    Try
      Recs = New List(Of dbLockdown)

      SqlStr = "SELECT * FROM LOCKDOWN WHERE (MacNum='00-00-00-00-00-00') OR (MacNum='" & FixString(MacNum) & "') ORDER BY ItemMac, ItemIndex, MacNum DESC"

      Using DT As DataTable = FillDataTable("LOCKDOWN", SqlStr)
        For Each DR As DataRow In DT.Rows
          WriteRec = True

          ' The ORDER BY keeps all rows for one ItemMac/ItemIndex key next to each other, so
          ' comparing each row with the last record kept is enough to spot a repeat of the same
          ' key.
          If rec IsNot Nothing AndAlso (DR("ItemMac") = rec.ItemMac And DR("ItemIndex") = rec.ItemIndex) Then
            WriteRec = False

            ' A box's own row replaces an orphan row already kept for the same key, whichever of
            ' the two arrives first. The result holds one record per key, and the box's dial
            ' code wins. Example: rows (A,0,box,"12"), (A,0,orphan,"11") and (A,1,orphan,"13")
            ' give (A,0,"12") and (A,1,"13").
            If rec.MacNum <> MacNum AndAlso DR("MacNum") = MacNum Then
              ' The record removed is the one for this key, because it was the last one added.
              Recs.RemoveAt(Recs.Count - 1)
              WriteRec = True
            End If
          End If

          If WriteRec Then
            rec = New dbLockdown
            rec.MacNum = CStr(DR("MacNum"))
            rec.ItemMac = CStr(DR("ItemMac"))
            rec.ItemIndex = CInt(DR("ItemIndex"))
            rec.DialCode = CStr(DR("DialCode"))
            Recs.Add(rec)
          End If
        Next
      End Using

      RetVal = True
    Catch ex As Exception
      RetVal = False
      Trace.WriteLine(ex.ToString)
    End Try

    Return RetVal

  End Function

  Public Function Lockdown_MissingRecsExist() As Boolean
    'This method checks to see if there are any items that are currently orphaned.

    Dim SqlStr As String
    Dim RetVal As Boolean = False

    Try
      ' This counts distinct ItemMac values. A failed query returns False, the same as when
      ' nothing is orphaned.
      SqlStr = "SELECT COUNT(*) FROM (SELECT DISTINCT A.ItemMac FROM LOCKDOWN AS A LEFT OUTER JOIN BOXES AS B ON A.ItemMac=B.MacNum WHERE (B.MacNum IS Null) OR (B.ScanState=" & CInt(DeviceEnums.ScanStates.StateIgnored) & "))"
      If ExecuteIntQuery(SqlStr) > 0 Then RetVal = True

      Return RetVal

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return RetVal
    End Try

  End Function

  Public Function Lockdown_ReplaceDevice(ByVal OldMac As String, ByVal NewMac As String) As Boolean
    Dim SqlStr As String
    Dim NewFixed As String
    Dim OldFixed As String
    Dim RetVal As Boolean
    Dim NeedsUpdate As Boolean
    Dim ChangedMacs As HashSet(Of String) = Nothing

    Try
      RetVal = True
      NeedsUpdate = False
      If String.IsNullOrWhiteSpace(OldMac) Or String.IsNullOrWhiteSpace(NewMac) Then
        Return False
      End If

      OldFixed = FixString(OldMac)
      NewFixed = FixString(NewMac)

      Using cmd As DbCommand = GetDbCommand()
        'Delete all entries for the new device from the table and mark boxes for updates if necessary
        If RetVal Then
          ' Rows already held under NewMac are removed first, so renaming OldMac's rows cannot
          ' add to rows already held for NewMac. NewMac is passed unescaped because
          ' Lockdown_DeleteItems applies FixString itself.
          If Lockdown_DeleteItems(NewMac, ChangedMacs) = False Then
            RetVal = False
          ElseIf ChangedMacs IsNot Nothing AndAlso ChangedMacs.Count > 0 Then
            NeedsUpdate = True
          End If
        End If

        'Change the ItemMac field for the old Mac to the new Mac
        If RetVal Then
          SqlStr = "UPDATE LOCKDOWN SET ItemMac='" & NewFixed & "' WHERE (ItemMac='" & OldFixed & "')"
          cmd.CommandText = SqlStr
          If PerformCommand(cmd) > 0 Then NeedsUpdate = True
        End If

        'Change the MacNum field for the old Mac to the new Mac
        If RetVal Then
          SqlStr = "UPDATE LOCKDOWN SET MacNum='" & NewFixed & "' WHERE (MacNum='" & OldFixed & "')"
          cmd.CommandText = SqlStr
          ' Rows owned by the box only change owner, so their count does not set NeedsUpdate.
          PerformCommand(cmd)
        End If

        'Any change to the LOCKDOWN table requires the LockdownList flag to be reset
        'Set the up flags for other affected boxes. Since there is no channel changed for this particular box, send all updates
        If RetVal Then
          If NeedsUpdate Then
            ' This flags every LockdownList box, not only those in ChangedMacs.
            If Boxes_SetUpdateRequiredForDevCondition(DeviceEnums.DevConditionTypes.LockdownList) = False Then RetVal = False
          End If
        End If
      End Using

    Catch ex As Exception
      RetVal = False
      Trace.WriteLine(ex.ToString)
    End Try

    Return RetVal

  End Function

  Public Function Lockdown_Synchronize() As Boolean

    Dim RecChanges As Boolean
    Dim ChangedDevs As List(Of String) = Nothing
    Dim RetVal As Boolean

    Try
      ' An exception leaves RetVal at its default of False.
      RetVal = Lockdown_Synchronize(String.Empty, -1, ChangedDevs, RecChanges)
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try

    Return RetVal

  End Function

  Public Function Lockdown_Synchronize(ByVal SingleMac As String) As Boolean

    Dim RecChanges As Boolean
    Dim ChangedDevs As List(Of String) = Nothing
    Dim RetVal As Boolean

    Try
      RetVal = Lockdown_Synchronize(SingleMac, -1, ChangedDevs, RecChanges)
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try

    Return RetVal

  End Function

  Public Function Lockdown_Synchronize(ByVal SingleMac As String, ByVal SingleChannel As Integer) As Boolean

    Dim RecChanges As Boolean
    Dim ChangedDevs As List(Of String) = Nothing
    Dim RetVal As Boolean

    Try
      RetVal = Lockdown_Synchronize(SingleMac, SingleChannel, ChangedDevs, RecChanges)
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try

    Return RetVal

  End Function

  Public Function Lockdown_Synchronize(ByVal SingleMac As String, ByRef UpdateBoxes As List(Of String), ByRef ListChanged As Boolean) As Boolean

    Try
      ' If an exception is caught, the function ends without a Return and so yields False.
      Return Lockdown_Synchronize(SingleMac, -1, UpdateBoxes, ListChanged)
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try

  End Function

  Public Function Lockdown_Synchronize(ByVal SingleMac As String, ByVal SingleChannel As Integer, ByRef UpdateBoxes As List(Of String), ByRef ListChanged As Boolean) As Boolean
    'This method is called from the central database server. After a change to the LOCKDOWN table is made, this method ensures that (1) no records exist in the
    '   table for devices not in the DEVICES table, and (2) records exist for each device that has been added, but not yet sent an update to the server. Rather
    '   than just copy the code from the client, we update as efficiently as possible. If only one device is added, we update only that channel count.

    Dim IgnoreBoxes As HashSet(Of String)
    Dim BoxesChanged As Boolean
    Dim RetVal As Boolean
    Dim AllBoxes As List(Of dbBox) = Nothing
    Dim RC As BoxConditions
    Dim BX As dbBox

    Try
      RetVal = True
      ListChanged = False

      'Get a list of all boxes that can be locked down. We do this here to order to support single box synchronization.
      '   This method is used when boxes are added one at a time, such as from the web-based box entry routine.
      UpdateBoxes = New List(Of String)
      RC = New BoxConditions
      RC.UseScanState = True
      RC.ScanState = DeviceEnums.ScanStates.StateLoaded
      RC.DevCondition = DeviceEnums.DevConditionTypes.LockdownList
      ' Only boxes in the StateLoaded scan state with the LockdownList condition are fetched.
      If Boxes_GetAll(AllBoxes, RC) = False Then
        RetVal = False
      ElseIf AllBoxes.Count = 0 Then
        ' If there are no boxes that can be locked down, delete all records remaining on the table.
        If Lockdown_DeleteAll() = False Then
          RetVal = False
        End If
      Else
        'Make a list of all boxes that have not already been added to update map since they last reported
        IgnoreBoxes = New HashSet(Of String)
        For Each BX In AllBoxes
          ' IgnoreBoxes holds the boxes whose UpdateRequired flag is still False.
          If BX.UpdateRequired = False Then IgnoreBoxes.Add(BX.MacNum)
        Next

        'If channels have been deleted from any box, synchronize the table with these updates. Box updates will be added to the UpdateBoxes list.
        If Lockdown_SynchMissingItems(SingleMac, SingleChannel, IgnoreBoxes, UpdateBoxes, BoxesChanged) = False Then
          RetVal = False
        ElseIf BoxesChanged Then
          ListChanged = True
        End If

        'If a box has changed since the last synchronization, update the records for that box. Box updates will be added to the UpdateBoxes list.
        If Lockdown_SynchFoundItems(SingleMac, SingleChannel, IgnoreBoxes, UpdateBoxes, BoxesChanged) = False Then
          RetVal = False
        ElseIf BoxesChanged Then
          ListChanged = True
        End If

        ' UpdateBoxes is emptied when the table did not change, so callers get an empty list and
        ' no box flag is set.
        If ListChanged = False Then
          'If no changes are made to the LOCKDOWN table, remove the IDs of all items added to the system since the last synchronizations so that we do not
          '   redundantly update the same it.
          UpdateBoxes.Clear()
        Else
          'If changes are made, set the update flags for all the boxes that have changed. 
          If Boxes_SetUpdateRequired(True, UpdateBoxes) = False Then
            RetVal = False
          End If
        End If
      End If

    Catch ex As Exception
      RetVal = False
      Trace.WriteLine(ex.ToString)
    End Try

    Return RetVal

  End Function

#End Region

End Class
