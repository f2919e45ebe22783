' Provides a dialog that copies or moves every relay schedule event of one device from a source
' relay to a destination relay. MacNum must be set before the form loads, because Load calls
' LoadData, which uses it to read the device record, take the event limit from the device's
' features and fill both relay lists through FillRelayControls. The Copy and Move handlers check
' the choices and ask the user to confirm. They then do all database writes, including the
' device's update-required flag, in one transaction. After a commit that changed rows, they set
' AnyChanged, notify the main form and close with OK.
Option Explicit On

Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

Friend Class frmSchedTransfer
  Inherits System.Windows.Forms.Form

#Region " Properties "
  ''' <summary>
  ''' Device key passed to every dbAccess call in this form; it must be assigned through MacNum
  ''' before Load runs.
  ''' </summary>
  Private m_MacNum As String = ""
  ''' <summary>
  ''' Limit on the total schedule events across all relays of the device. LoadData resets it to 100
  ''' and may replace it from the device features; only Copy checks it, because a move leaves the
  ''' total unchanged.
  ''' </summary>
  Private m_MaxEvents As Integer = 100

  ''' <summary>
  ''' True only after a committed copy or move that changed rows; Load's Finally resets it to False.
  ''' </summary>
  Public Property AnyChanged() As Boolean
#End Region

  ''' <summary>
  ''' Any load error is logged and swallowed, so the dialog still opens, with Copy and Move disabled
  ''' when no source relay was listed.
  ''' </summary>
  Private Sub frmSchedTransfer_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    Try

      Me.Icon = My.Resources.BoxGray

      LoadData()

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    Finally
      Me.AnyChanged = False
    End Try

  End Sub   'HANDLES MyBase.Load

  Public Property MacNum() As String
    Get
      Return m_MacNum
    End Get
    Set(value As String)
      m_MacNum = value
    End Set
  End Property   'MacNum

  Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

    Try
      Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try

  End Sub   'CMDCANCEL.CLICK

  ''' <summary>
  ''' Copies the source relay's events as new rows on the destination relay, optionally clearing the
  ''' destination first, after checking that the device total would stay within m_MaxEvents.
  ''' </summary>
  Private Sub cmdCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCopy.Click

    Dim bSuccess As Boolean = True

    Dim zErrMsg As String = ""

    Dim dbEvent As dbRelaySchedule
    Dim NewID As Integer

    Dim SchedList As List(Of dbRelaySchedule) = Nothing

    Dim NumMoved As Integer = 0
    Dim SourceRelay As Integer
    Dim DestRelay As Integer
    Dim NumCopied As Integer

    Dim SourceEvents As Integer
    Dim DestEvents As Integer
    Dim TotalEvents As Integer

    Dim DelFirst As Boolean

    Dim DeletedDest As Boolean
    Dim AnyChanged As Boolean

    Dim InUpdate As Boolean

    Try

      bSuccess = True
      NumMoved = 0

      DelFirst = Me.chkDelete.Checked

      ' -1 marks "no selection"; ItemVal is the zero-based relay index, so messages show it plus
      ' one.
      If Me.cboSource.SelectedItem Is Nothing Then
        SourceRelay = -1
      Else
        SourceRelay = DirectCast(Me.cboSource.SelectedItem, clsItemForList).ItemVal
      End If

      If Me.cboDest.SelectedItem Is Nothing Then
        DestRelay = -1
      Else
        DestRelay = DirectCast(Me.cboDest.SelectedItem, clsItemForList).ItemVal
      End If

      If SourceRelay < 0 Or DestRelay < 0 Then
        bSuccess = False
        MsgBox("Relays selections are required for both values.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Invalid Selection")
        Exit Try
      End If

      If SourceRelay = DestRelay Then
        bSuccess = False
        MsgBox("Source and Destination Relays must be different.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Invalid Selection")
        Exit Try
      End If

      ' Three counts feed the limit check: the device total plus the counts on the source and
      ' destination relays.
      TotalEvents = dbAccess.RelaySchedule_GetNumEvents(m_MacNum)
      SourceEvents = dbAccess.RelaySchedule_GetNumEvents(m_MacNum, SourceRelay)
      DestEvents = dbAccess.RelaySchedule_GetNumEvents(m_MacNum, DestRelay)

      If SourceEvents = 0 Then
        bSuccess = False
        MsgBox(String.Format("There are no events on Relay {0} to copy.", SourceRelay + 1), MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "No Events Present")
        Exit Try
      End If

      ' NumCopied holds the projected device total, not a count of copied events. Example: total
      ' 90, destination 20, source 15 gives 90-20+15=85 with delete (fits 100), but 90+15=105
      ' without (rejected).
      If DelFirst Then
        NumCopied = TotalEvents - DestEvents + SourceEvents
      Else
        NumCopied = TotalEvents + SourceEvents
      End If

      If NumCopied > m_MaxEvents Then
        bSuccess = False
        MsgBox(String.Format("The events cannot be copied because the max of {0} total schedule events would be exceeded.", m_MaxEvents), MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Too Many Events")
        Exit Try
      End If

      If MsgBox(String.Format("Copy all events from Relay {0} to Relay {1}?", SourceRelay + 1, DestRelay + 1), MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question, "Copy Events") <> MsgBoxResult.Yes Then
        Exit Try
      End If

      ' Marks that the user confirmed; Finally shows a result message only in that case, since the
      ' earlier exits either showed their own message or were declined.
      InUpdate = True

      Cursor = Cursors.WaitCursor

      If Not dbAccess.Transaction_Begin(zErrMsg) Then
        bSuccess = False
        Exit Try
      End If

      If bSuccess Then
        ' The source events are read before the destination is cleared. The count must equal
        ' SourceEvents, so the rows copied are the ones the limit check counted.
        If Not dbAccess.RelaySchedule_GetAll(m_MacNum, SourceRelay, SchedList) Then
          bSuccess = False
        ElseIf SchedList Is Nothing Then
          bSuccess = False
        ElseIf SchedList.Count <> SourceEvents Then
          bSuccess = False
        End If
      End If   'IF bSuccess THEN

      If bSuccess Then
        If DelFirst Then
          ' DeletedDest reports whether any destination rows were removed; only then does the
          ' delete count as a change.
          If Not dbAccess.RelaySchedule_DeleteRelay(m_MacNum, DestRelay, DeletedDest) Then
            bSuccess = False
          Else
            If DeletedDest Then
              AnyChanged = True
            End If
          End If
        End If   'IF DELFIRST THEN
      End If   'IF bSuccess THEN

      If bSuccess Then
        ' Each loaded record is reused as the new row: it gets a fresh ID and the destination
        ' relay, then is added, so the source rows stay in place. An ID of 0 is treated as
        ' failure.
        For Each dbEvent In SchedList

          NewID = dbAccess.RelaySchedule_GetNextID(m_MacNum)

          If NewID = 0 Then
            bSuccess = False
            Exit For
          End If

          dbEvent.EventID = NewID
          dbEvent.RelayNum = DestRelay

          If Not dbAccess.RelaySchedule_Add(dbEvent) Then
            bSuccess = False
            Exit For
          End If

          AnyChanged = True
          NumMoved += 1

        Next dbEvent
      End If   'IF bSuccess THEN

      If bSuccess Then
        If AnyChanged Then
          ' Flagging the device inside the same transaction makes the flag and the schedule change
          ' commit or roll back together.
          If Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) Then
            bSuccess = False
          End If
        End If   'IF AnyChanged THEN
      End If   'IF bSuccess THEN

      ' Any failed step undoes every write made since Transaction_Begin; Finally then reports the
      ' error.
      If Not bSuccess Then
        dbAccess.Transaction_Rollback()
        Exit Try
      End If

      If Not dbAccess.Transaction_Commit() Then
        bSuccess = False
      End If

      If Not bSuccess Then
        Exit Try
      End If

      ' The form flag and main-form notification happen only after a successful commit, so a
      ' rolled-back attempt never marks the device as changed.
      If AnyChanged Then
        Me.AnyChanged = True
        frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
      End If

    Catch ex As Exception
      bSuccess = False
      dbAccess.Transaction_Rollback(zErrMsg)
      Trace.WriteLine(ex.ToString)
    Finally
      ' Runs on every exit path. The cursor is always restored; the result message appears only
      ' after confirmation.
      Cursor = Cursors.Default

      If InUpdate Then
        If bSuccess Then
          MsgBox(String.Format("Copy complete.  {0} events were copied.", NumMoved), MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, "Copy Complete")
          ' Setting DialogResult closes the modal dialog with OK.
          Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Else
          MsgBox("Errors occurred while copying the events.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Data Error")
        End If
      End If
    End Try

  End Sub   'CMDCOPY.CLICK

  ''' <summary>
  ''' Moves the source relay's events to the destination relay in one database call, optionally
  ''' clearing the destination first; there is no limit check because the device total does not
  ''' change.
  ''' </summary>
  Private Sub cmdMove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMove.Click

    Dim bSuccess As Boolean = True

    Dim zErrMsg As String = ""

    Dim NumMoved As Integer = 0
    Dim SourceRelay As Integer
    Dim DestRelay As Integer

    Dim DelFirst As Boolean

    Dim DeletedDest As Boolean
    Dim AnyChanged As Boolean

    Dim InUpdate As Boolean

    Try

      bSuccess = True
      NumMoved = 0

      DelFirst = Me.chkDelete.Checked

      If Me.cboSource.SelectedItem Is Nothing Then
        SourceRelay = -1
      Else
        SourceRelay = DirectCast(Me.cboSource.SelectedItem, clsItemForList).ItemVal
      End If

      If Me.cboDest.SelectedItem Is Nothing Then
        DestRelay = -1
      Else
        DestRelay = DirectCast(Me.cboDest.SelectedItem, clsItemForList).ItemVal
      End If

      If SourceRelay < 0 Or DestRelay < 0 Then
        bSuccess = False
        MsgBox("Relays selections are required for both values.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Invalid Selection")
        Exit Try
      End If

      If SourceRelay = DestRelay Then
        bSuccess = False
        MsgBox("Source and Destination Relays must be different.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Invalid Selection")
        Exit Try
      End If

      ' Only the source count matters here; the destination and total counts are not needed
      ' without a limit check.
      If dbAccess.RelaySchedule_GetNumEvents(m_MacNum, SourceRelay) = 0 Then
        bSuccess = False
        MsgBox(String.Format("There are no events on Relay {0} to move.", SourceRelay + 1), MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "No Events Present")
        Exit Try
      End If

      If MsgBox(String.Format("Move all events from Relay {0} to Relay {1}?", SourceRelay + 1, DestRelay + 1), MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question, "Move Events") <> MsgBoxResult.Yes Then
        Exit Try
      End If

      InUpdate = True

      Cursor = Cursors.WaitCursor

      If Not dbAccess.Transaction_Begin(zErrMsg) Then
        bSuccess = False
        Exit Try
      End If

      If bSuccess Then
        If DelFirst Then
          If Not dbAccess.RelaySchedule_DeleteRelay(m_MacNum, DestRelay, DeletedDest) Then
            bSuccess = False
          Else
            If DeletedDest Then
              AnyChanged = True
            End If
          End If
        End If   'IF DELFIRST THEN
      End If   'IF bSuccess THEN

      If bSuccess Then
        ' ChangeRelay reassigns the source events in place and reports how many were changed
        ' through NumMoved, the number shown in the success message.
        If Not dbAccess.RelaySchedule_ChangeRelay(m_MacNum, SourceRelay, DestRelay, NumMoved) Then
          bSuccess = False
        Else
          If NumMoved > 0 Then
            AnyChanged = True
          End If
        End If
      End If   'IF bSuccess THEN

      If bSuccess Then
        If AnyChanged Then
          If Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) Then
            bSuccess = False
          End If
        End If   'IF AnyChanged THEN
      End If   'IF bSuccess THEN

      If Not bSuccess Then
        dbAccess.Transaction_Rollback()
        Exit Try
      End If

      If Not dbAccess.Transaction_Commit() Then
        bSuccess = False
      End If

      If Not bSuccess Then
        Exit Try
      End If

      If AnyChanged Then
        Me.AnyChanged = True
        frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
      End If

    Catch ex As Exception
      bSuccess = False
      dbAccess.Transaction_Rollback(zErrMsg)
      Trace.WriteLine(ex.ToString)
    Finally
      Cursor = Cursors.Default

      If InUpdate Then
        If bSuccess Then
          MsgBox(String.Format("Move complete.  {0} events were moved.", NumMoved), MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, "Move Complete")
          Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Else
          MsgBox("Errors occurred while moving the events.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Data Error")
        End If
      End If
    End Try

  End Sub   'CMDMOVE.CLICK

  ''' <summary>
  ''' Fills the destination list with every relay and the source list with only the relays that have
  ''' schedule entries, both labelled the same way. It returns False if either lookup fails or an
  ''' exception occurs.
  ''' </summary>
  Private Function FillRelayControls(ByVal NumRelays As Integer, ByVal RelayStyle As RelayStyles) As Boolean

    Dim bSuccess As Boolean

    Dim RNum As Integer
    Dim RVal As Integer
    Dim zText As String

    Dim SchedRelays As HashSet(Of Integer) = Nothing
    Dim AllRelays As Dictionary(Of Integer, dbRelay) = Nothing

    Dim rly As dbRelay = Nothing

    Try

      bSuccess = True

      ' BeginUpdate suppresses redraw while the lists are rebuilt; the matching EndUpdate calls
      ' are in Finally, so they always run.
      Me.cboSource.BeginUpdate()
      Me.cboDest.BeginUpdate()

      Me.cboSource.Items.Clear()
      Me.cboDest.Items.Clear()

      If NumRelays > 0 Then

        ' A failed lookup only marks the result False; the loop still runs, and a Nothing
        ' collection is handled inside it.
        If Not dbAccess.Relays_GetAll(AllRelays, m_MacNum) Then
          bSuccess = False
        End If

        If Not dbAccess.RelaySchedule_GetUsedRelays(m_MacNum, SchedRelays) Then
          bSuccess = False
        End If

        ' RNum is the one-based number shown to the user; RVal is the zero-based key used in the
        ' collections and stored in each list item.
        For RNum = 1 To NumRelays

          rly = Nothing

          RVal = RNum - 1

          ' Example labels for relay 3: a schedule relay described as Pump gives "3 - ( Pump )"; a
          ' schedule relay with a blank description gives "3"; a relay that is missing or not a
          ' schedule relay gives "3 - ( Non-Schedule Relay )".
          zText = "( Non-Schedule Relay )"

          If Not AllRelays Is Nothing AndAlso AllRelays.TryGetValue(RVal, rly) Then
            If DeviceInfo.IsScheduleRelay(RelayStyle, rly.RelayFunction) Then
              If String.IsNullOrWhiteSpace(rly.Description) Then
                zText = String.Empty
              Else
                zText = String.Format("( {0} )", rly.Description)
              End If
            End If
          End If

          If String.IsNullOrWhiteSpace(zText) Then
            zText = CStr(RNum)
          Else
            zText = String.Format("{0} - {1}", RNum, zText)
          End If

          Me.cboDest.Items.Add(New clsItemForList(RVal, zText))

          If SchedRelays IsNot Nothing Then
            If SchedRelays.Contains(RVal) Then
              Me.cboSource.Items.Add(New clsItemForList(RVal, zText))
            End If
          End If

        Next RNum
      End If

    Catch ex As Exception
      bSuccess = False
      Trace.WriteLine(ex.ToString)
    Finally
      Me.cboSource.EndUpdate()
      Me.cboDest.EndUpdate()

      ' Selects the first entry as the default; an empty source list leaves SelectedItem Nothing,
      ' which the handlers treat as -1.
      If Me.cboSource.Items.Count > 0 Then
        Me.cboSource.SelectedIndex = 0
      End If

      If Me.cboDest.Items.Count > 0 Then
        Me.cboDest.SelectedIndex = 0
      End If
    End Try

    Return bSuccess

  End Function   'FILLRELAYCONTROLS

  ''' <summary>
  ''' Reads the device record, sets the event limit and fills the relay lists, returning False if
  ''' any step fails.
  ''' </summary>
  Private Function LoadData() As Boolean

    Dim bSuccess As Boolean

    Dim bb As dbBox = Nothing
    Dim DevType As Integer
    Dim NumRelays As Integer
    Dim RelayStyle As RelayStyles = Nothing

    Dim fs As FeatureSet = Nothing

    Try

      bSuccess = True

      ' Resets the default each time so an earlier value cannot carry over when the device lacks
      ' the feature.
      m_MaxEvents = 100

      RelayStyle = 0

      If Not dbAccess.Boxes_GetItem(bb, m_MacNum) Then
        bSuccess = False
      Else
        DevType = bb.DevType
        NumRelays = bb.Relays

        RelayStyle = DEVINFO(DevType).RelayStyle

        ' Only the features of the relay-schedule group are requested for this device.
        Dim RelayFeatures As List(Of FeatureTypes) = DeviceInfo.GetFeatureTypesForGroup(FeatureGroups.RelaySchedule)

        If Not dbAccess.Features_GetDeviceSet(fs, m_MacNum, RelayFeatures, False) Then
          bSuccess = False
        ElseIf Not fs Is Nothing Then
          ' The device feature overrides the default limit only when the device supports
          ' RelaySched_Events.
          If fs.Supports(FeatureTypes.RelaySched_Events) Then
            m_MaxEvents = fs(FeatureTypes.RelaySched_Events).FeatData
          End If
        End If

        ' Runs even if the feature lookup failed, in which case the default limit of 100 stays.
        If Not Me.FillRelayControls(NumRelays, RelayStyle) Then
          bSuccess = False
        End If
      End If

    Catch ex As Exception
      bSuccess = False
      Trace.WriteLine(ex.ToString)
    Finally
      ' In Finally, so the buttons are set even after an exception; they are enabled only when at
      ' least one relay has events to transfer.
      If Me.cboSource.Items.Count > 0 Then
        Me.cmdCopy.Enabled = True
        Me.cmdMove.Enabled = True
      Else
        Me.cmdCopy.Enabled = False
        Me.cmdMove.Enabled = False
      End If
    End Try

    Return bSuccess

  End Function   'LOADDATA

End Class   'frmSchedTransfer (Form)
