' Edits the 24 hourly brightness levels of one device, identified by MacNum, which must be set
' before the form loads. On load the device's maximum level and its stored per-hour levels are
' read, and a two-column grid is built: a read-only time column and a combo column of levels from
' 0 to the maximum. The form is then shrunk to fit. The Off, Max and Defaults buttons rewrite
' level cells in bulk, and any cell change sets a dirty flag. OK saves only when that flag is set,
' replacing all of the device's stored rows inside one transaction.
Imports VoipDataAccess
Imports VoipDeviceInfo
Imports VoipDataAccess.DataItems

Friend Class frmTimedBrightness
  Inherits System.Windows.Forms.Form

  ''' <summary>
  ''' Column indexes into each row's Cells; the hour cell's Tag holds the hour number 0-23 that
  ''' saving reads back.
  ''' </summary>
  Private Const COL_HOUR As Integer = 0
  Private Const COL_LEVEL As Integer = 1
  ''' <summary>
  ''' Key used for every database read and write; Load queries by it, so it must be assigned before
  ''' the form is shown.
  ''' </summary>
  Private m_MacNum As String
  ''' <summary>
  ''' Dirty flag set by any cell value change and cleared at the end of LoadData, so rows added
  ''' while loading don't count as edits.
  ''' </summary>
  Private m_InfoChanged As Boolean
  ''' <summary>
  ''' Highest selectable level; 12 until LoadData reads the device's feature value.
  ''' </summary>
  Private m_MaxBrightness As Integer
  ''' <summary>
  ''' Tracks the accumulated scale factor so AdjustFormSize can scale design-time pixel sizes.
  ''' </summary>
  Private m_Scaler As New GuiScaler

  Public Sub New()
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()
  End Sub

  ''' <summary>
  ''' Adjust the GUI scaling
  ''' </summary>
  Protected Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)
    Try
      MyBase.ScaleControl(factor, specified)

      ' Records the factor just applied so later ScaleHeightByCurrent calls match the form's
      ' current scaling.
      m_Scaler.AdjustCurrentFactor(factor)
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

  ''' <summary>
  ''' Initialize the GUI
  ''' </summary>
  Private Sub frmTimedBrightness_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Try
      m_MaxBrightness = 12

      Me.Icon = My.Resources.BoxGray

      ' The result is ignored, so a failed read still shows a grid, with level 0 for any hour not
      ' loaded.
      LoadData()

      ' Must follow LoadData because it measures the last grid row's display rectangle.
      AdjustFormSize()
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

  Public Property MacNum() As String
    Get
      MacNum = m_MacNum
    End Get
    Set(ByVal value As String)
      m_MacNum = value
    End Set
  End Property

  Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
    Try
      Me.Close()
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

  Private Sub cmdAllOff_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAllOff.Click
    Try
      ' Writing cell values raises CellValueChanged, so bulk changes mark the form dirty.
      SetAllLevels(0)
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

  Private Sub cmdAllMax_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAllMax.Click
    Try
      SetAllLevels(m_MaxBrightness)
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

  Private Sub cmdDefaults_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDefaults.Click
    Try
      Dim hourID, oldVal, newVal As Integer
      Dim oDataRow As DataGridViewRow

      ' Pushes any open combo edit into its cell so the value read below is current.
      CommitEdit()

      dg1.SuspendLayout()

      ' One object is reused per row; SetDefaultLevel fills BrightLevel for the current HourID
      ' within the given maximum.
      Dim oBrightness As New VoipDataAccess.DataItems.dbSignBrightness
      oBrightness.MacNum = m_MacNum

      For Each oDataRow In dg1.Rows
        hourID = CInt(oDataRow.Cells(COL_HOUR).Tag)
        oldVal = CInt(oDataRow.Cells(COL_LEVEL).Value)

        oBrightness.HourID = hourID

        'Set a default level for this hour
        Call modDefaultVIP.SetDefaultLevel(oBrightness, m_MaxBrightness)

        newVal = oBrightness.BrightLevel

        ' Only differing cells are written, so the dirty flag is set only if a default actually
        ' changes a level.
        If oldVal <> newVal Then
          oDataRow.Cells(COL_LEVEL).Value = newVal
        End If
      Next
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    Finally
      dg1.ResumeLayout()
    End Try
  End Sub

  Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
    Try
      ' On failure the form stays open so the edits are not lost; SaveData also returns True when
      ' nothing changed, and the form then just closes.
      If SaveData() = False Then
        MsgBox("The Timed Brightness settings could not be saved.", vbExclamation, "Data Error")
      Else
        Me.Close()
      End If
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

  Private Sub dg1_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dg1.CellValueChanged
    Try
      m_InfoChanged = True
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

  Private Sub dg1_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dg1.DataError
    Try
      ' Suppresses the grid's default error dialog, e.g. for a cell value that matches no combo
      ' item.
      e.Cancel = True
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

  Private Sub AdjustFormSize()
    Try
      ' 300 design pixels scaled by the current factor, e.g. a factor of 1.5 gives 450.
      Dim minFormHt As Integer = m_Scaler.ScaleHeightByCurrent(300)
      Dim rectLast As Rectangle
      Dim clientHt, gridHt As Integer

      ' Only the height is constrained; the current width becomes the minimum width.
      Me.MinimumSize = New Size(Me.Width, minFormHt)

      'Adjust the form size so the last datarow in the grid is seen
      If dg1.Rows.Count > 0 Then
        'Determine how much the current form ht needs to be adjusted
        rectLast = dg1.GetCellDisplayRectangle(COL_HOUR, dg1.Rows.Count - 1, False)

        'The cell ht and grid ht should be large enough to display the last row
        If rectLast.Y > 0 And rectLast.Height > 0 Then
          ' Example: grid 400 high, last row at Y 300 with height 22 leaves 78 spare, minus a
          ' scaled 20 gives 58, so the form shrinks by 58 unless that would drop it to the minimum
          ' height or below.
          If rectLast.Y + rectLast.Height < dg1.Height Then
            'How much extra space is there in the grid?
            gridHt = dg1.Height - rectLast.Y - rectLast.Height

            'Account for buttons etc
            gridHt = gridHt - m_Scaler.ScaleHeightByCurrent(20)

            'Adjust the form size
            If gridHt > 0 Then
              clientHt = Me.Height - gridHt
              If clientHt > minFormHt Then
                Me.Height = clientHt
              End If
            End If
          End If
        End If
      End If
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

  Private Sub CommitEdit()
    Try
      'Stop editing the current cell
      dg1.CommitEdit(Nothing)
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

  Private Function LoadData() As Boolean
    Dim retValue As Boolean
    Dim index As Integer
    Dim devType As Integer
    Dim brightLevel As Integer
    Dim brightText As String
    Dim colval As Integer
    Dim hourText As String
    Dim hourValue As Date
    Dim oFeature As FeatureSet
    Dim oDataRow As DataGridViewRow
    Dim oFeatList As List(Of DeviceEnums.FeatureTypes)
    Dim colHour As DataGridViewTextBoxColumn
    Dim colLevel As DataGridViewComboBoxColumn
    Dim oBox As dbBox = Nothing
    Dim dictBright As Dictionary(Of Integer, dbSignBrightness) = Nothing

    retValue = True

    Try
      'Set a default value for max brightness
      m_MaxBrightness = 12

      ' A failed box lookup keeps the default maximum of 12 and returns False, but loading still
      ' continues.
      If dbAccess.Boxes_GetItem(oBox, m_MacNum) = False Then
        retValue = False
      Else
        'Determine the max brightness for this device type
        'Use a local value for signs because we have not set a global value yet.
        oFeature = Nothing
        devType = oBox.DevType
        oFeatList = New List(Of DeviceEnums.FeatureTypes)
        oFeatList.Add(DeviceEnums.FeatureTypes.Sign_MaxBrightness)
        If dbAccess.Features_GetDeviceSet(oFeature, m_MacNum, oFeatList, False) = False Then
          retValue = False
        Else
          ' The device type decides how the feature set maps to a maximum level.
          m_MaxBrightness = DEVINFO(devType).GetSignMaxBrightness(oFeature)
        End If
      End If

      ' Dictionary keyed by hour; hours with no entry display as 0.
      If dbAccess.SignBrightness_GetAll(m_MacNum, dictBright) = False Then
        retValue = False
      End If

      dg1.SuspendLayout()

      dg1.Columns.Clear()
      dg1.AutoGenerateColumns = False
      dg1.AllowUserToResizeRows = False
      dg1.AllowUserToAddRows = False
      dg1.AllowUserToDeleteRows = False
      dg1.MultiSelect = False
      dg1.RowHeadersVisible = False
      dg1.SelectionMode = DataGridViewSelectionMode.CellSelect

      'Override the DataGridView font color
      'Solves the disapearing font weirdness
      dg1.DefaultCellStyle.ForeColor = SystemColors.ControlText
      ' Selection colors equal the normal colors, so a selected cell looks unselected.
      dg1.DefaultCellStyle.SelectionForeColor = SystemColors.ControlText
      dg1.DefaultCellStyle.BackColor = SystemColors.Window
      dg1.DefaultCellStyle.SelectionBackColor = SystemColors.Window
      '-------------------------------------

      'Define the  columns, Time, Brightness levels

      'Limit the column width by setting autosize mode for each column
      colHour = New DataGridViewTextBoxColumn
      colHour.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
      colHour.FillWeight = 40
      colHour.SortMode = DataGridViewColumnSortMode.NotSortable
      colHour.HeaderText = "Time"
      colHour.ValueType = GetType(String)
      colHour.ReadOnly = True
      dg1.Columns.Add(colHour)

      colLevel = New DataGridViewComboBoxColumn
      colLevel.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
      colLevel.FillWeight = 60
      colLevel.SortMode = DataGridViewColumnSortMode.NotSortable
      colLevel.HeaderText = "Brightness Level"
      ' Shows the drop-down arrow only on the current cell.
      colLevel.DisplayStyleForCurrentCellOnly = True
      colLevel.ValueType = GetType(Integer)
      colLevel.DisplayMember = "ItemDesc"
      colLevel.ValueMember = "ItemVal"

      colLevel.Items.Clear()

      ' Items run from 0 to the maximum inclusive, e.g. a maximum of 12 gives 13 items, with the
      ' ends labelled.
      For colval = 0 To m_MaxBrightness
        Select Case colval
          Case 0
            brightText = "0 - Off"

          ' If the maximum is 0, Case 0 matches first and the single item reads "0 - Off".
          Case m_MaxBrightness
            brightText = String.Format("{0} - Max", colval)

          Case Else
            brightText = colval
        End Select

        colLevel.Items.Add(New clsItemForList(colval, brightText))
      Next

      dg1.Columns.Add(colLevel)

      'Create the data rows
      'Add a data row for each hour
      For index = 0 To 23 'Hours
        brightLevel = 0

        If Not dictBright Is Nothing Then
          If dictBright.ContainsKey(index) Then
            brightLevel = dictBright(index).BrightLevel
          End If
        End If

        hourValue = TimeSerial(index, 0, 0)

        ' Twelve-hour text with AM/PM, e.g. index 13 gives "01:00 PM"; the hour itself is kept in
        ' the Tag.
        hourText = String.Format("{0:hh\:mm tt}", hourValue)

        oDataRow = New DataGridViewRow
        oDataRow.CreateCells(dg1)

        'Set the column info
        oDataRow.Cells(COL_HOUR).Value = hourText
        oDataRow.Cells(COL_HOUR).Tag = index

        oDataRow.Cells(COL_LEVEL).Value = brightLevel

        'Add the row to the grid
        dg1.Rows.Add(oDataRow)
      Next
    Catch ex As Exception
      retValue = False
      Trace.WriteLine(ex.ToString)
    Finally
      dg1.ResumeLayout()

      ' In Finally so the flag is cleared even when loading fails partway.
      m_InfoChanged = False
    End Try

    Return retValue
  End Function

  Private Function SaveData() As Boolean
    Dim retValue As Boolean
    Dim hourID As Integer
    Dim brightLevel As Integer
    Dim oDataRow As DataGridViewRow
    Dim bDeleted As Boolean
    Dim trxID As String

    trxID = ""

    Try
      retValue = True

      ' With no rows or columns nothing is saved and True is returned.
      If dg1.Rows.Count > 0 And dg1.Columns.Count > 0 Then
        CommitEdit()

        If m_InfoChanged Then
          Me.Cursor = Cursors.WaitCursor

          Dim oCollection As New List(Of dbSignBrightness)

          For Each oDataRow In dg1.Rows
            hourID = CInt(oDataRow.Cells(COL_HOUR).Tag)
            brightLevel = CInt(oDataRow.Cells(COL_LEVEL).Value)

            'Validate the level value
            If brightLevel < 0 Then
              brightLevel = 0
            ElseIf brightLevel > m_MaxBrightness Then
              brightLevel = m_MaxBrightness
            End If

            ' Rows whose tag is outside 0-23 are skipped rather than saved.
            If hourID >= 0 And hourID <= 23 Then
              'Save the time and brightness level
              Dim oBrightness As New dbSignBrightness
              oBrightness.MacNum = m_MacNum
              oBrightness.HourID = hourID
              oBrightness.BrightLevel = brightLevel

              'Save the data
              oCollection.Add(oBrightness)
            End If
          Next

          ' Delete-all then add-all runs in one transaction, so a failure at any step rolls back
          ' and the stored levels stay as they were.
          If dbAccess.Transaction_Begin(trxID) = False Then
            retValue = False
          Else
            If retValue Then
              If dbAccess.SignBrightness_Delete(m_MacNum, bDeleted) = False Then
                retValue = False
              End If
            End If

            If retValue Then
              If dbAccess.SignBrightness_Add(oCollection) = False Then
                retValue = False
              End If
            End If

            If retValue Then
              ' Flags the device in the database as needing an update; after commit the main form
              ' is told the same.
              If dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) = False Then
                retValue = False
              End If
            End If

            If retValue = False Then
              dbAccess.Transaction_Rollback()
            Else
              If dbAccess.Transaction_Commit = False Then
                retValue = False
              Else
                frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
              End If
            End If
          End If
        End If
      End If
    Catch ex As Exception
      retValue = False
      dbAccess.Transaction_Rollback(trxID)
      Trace.WriteLine(ex.ToString)
    Finally
      ' The cursor is restored on every path, including when nothing was saved.
      Me.Cursor = Cursors.Default
    End Try

    Return retValue
  End Function

  Private Sub SetAllLevels(ByVal NewValue As Integer)
    Try
      Dim oDataRow As DataGridViewRow
      Dim column As Integer

      CommitEdit()

      dg1.SuspendLayout()

      For Each oDataRow In dg1.Rows
        ' Column 1 is the level column, the same as COL_LEVEL.
        column = CInt(oDataRow.Cells(1).Value)
        If column <> NewValue Then
          oDataRow.Cells(1).Value = NewValue
        End If
      Next
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    Finally
      dg1.ResumeLayout()
    End Try
  End Sub
End Class
