' Shows the stored configuration of the device identified by MacNum and lets the user keep those
' values. On load, LoadData calls ReadCfgFromData, which gathers the configuration text, box
' record and feature set from the database. It writes the text to a temporary file and has
' clsFileReader parse it into a main record and a server list. LoadToControls then displays these.
' MacNum must be set before the form loads; after it closes, the caller reads StoreSettings,
' MainData and ServerData.
Option Explicit On
Option Strict On

Imports Nortavio.Common
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo

Friend Class frmICActive
    ''' <summary>
    ''' Device key used for every database lookup and passed to the file reader; empty until the
    ''' MacNum property is set.
    ''' </summary>
    Private m_MacNum As String
    ''' <summary>
    ''' Becomes True only when the user confirms Save; closing any other way leaves it False.
    ''' </summary>
    Public Property StoreSettings As Boolean = False
    ''' <summary>
    ''' Stays Nothing unless the whole load chain succeeds, so a caller can test it before using the
    ''' data.
    ''' </summary>
    Public Property MainData As dbICMain = Nothing
    Public Property ServerData As List(Of dbICServer) = Nothing

    Private Sub frmICActive_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' Reset on every load so a value left over from an earlier showing is discarded.
            StoreSettings = False
            Icon = My.Resources.BoxGray

            ' The Finally block restores the default cursor even if LoadData throws.
            Cursor = Cursors.WaitCursor

            ' The Boolean result is not used here, because LoadData itself enables Save and shows
            ' the error label.
            LoadData()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    Public Property MacNum() As String
        Get
            Return m_MacNum
        End Get
        Set(ByVal Value As String)
            m_MacNum = Value
        End Set
    End Property

    ''' <summary>
    ''' Closes without touching StoreSettings, so the caller sees False.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click

        Try

            Me.Close()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdSave_Click(sender As Object, e As EventArgs) Handles cmdSave.Click

        Try

            If (MsgBox("The values shown here will be saved as static settings instead of being obtained dynamically in the future.  Do you want to continue?", _
               MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.Exclamation, _
               "Save As Static Settings") = MsgBoxResult.Yes) Then

                ' Set before Close so the caller sees it once the dialog returns.
                StoreSettings = True
                Me.Close()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '---------------------------------------------------------------------------------
    Private Function LoadData() As Boolean
        ' Results go into locals first, and the public properties are assigned only after every
        ' check below passes.
        Dim myMainData As dbICMain = Nothing
        Dim myServerData As List(Of dbICServer) = Nothing

        Try
            LoadData = True

            ' Cleared up front so a failed reload cannot leave stale data from a previous load.
            MainData = Nothing
            ServerData = Nothing

            lblErrorMsg.ForeColor = FAIL_COLOR
            lblErrorMsg.Visible = False
            cmdSave.Enabled = False

            ' Checks run in order, and an empty server list also counts as failure: if parsing
            ' returns zero servers, Save stays disabled and the error label shows.
            If (ReadCfgFromData(myMainData, myServerData) = False) Then
                LoadData = False

            ElseIf ((myMainData Is Nothing) Or (myServerData Is Nothing)) Then
                ' Error has already been reported
                LoadData = False
            ElseIf (myServerData.Count = 0) Then
                LoadData = False
            ElseIf (LoadToControls(myMainData, myServerData) = False) Then
                LoadData = False
            Else
                MainData = myMainData
                ServerData = myServerData
            End If

        Catch ex As Exception
            LoadData = False
            Trace.WriteLine(ex.ToString())

        Finally
            ' Runs after the Catch as well, so Save and the error label always match the final
            ' result.
            cmdSave.Enabled = LoadData
            lblErrorMsg.Visible = Not LoadData
        End Try
    End Function

    Private Function LoadToControls(ByVal MainRec As VoipDataAccess.DataItems.dbICMain, _
                                    ByVal ServerRecs As List(Of VoipDataAccess.DataItems.dbICServer)) As Boolean
        Dim myGridRow As DataGridViewRow

        Try
            ' A failing row sets False but the loop goes on, so the remaining servers are still
            ' shown while LoadData treats the load as failed.
            LoadToControls = True   ' Assume success to start

            txtRegInt.Text = CStr(MainRec.RegIntervalSec)
            txtKeepAlive.Text = CStr(MainRec.CapKeepAlive)

            ' Cleared so repeated loads do not append duplicate rows.
            dg1.Rows.Clear()
            If (ServerRecs IsNot Nothing) Then
                For Each ServerRec As dbICServer In ServerRecs
                    Try
                        myGridRow = New DataGridViewRow
                        ' CreateCells builds one cell per dg1 column, so the col*.Index values
                        ' address the right cells whatever the display order.
                        myGridRow.CreateCells(dg1)

                        myGridRow.Cells(colServer.Index).Value = ServerRec.ServerAddress
                        myGridRow.Cells(colPort.Index).Value = ServerRec.ServerPort
                        myGridRow.Cells(colPrefix.Index).Value = ServerRec.Prefix

                        dg1.Rows.Add(myGridRow)

                    Catch ex As Exception
                        LoadToControls = False
                        Trace.WriteLine(ex.ToString)
                    End Try
                Next
            End If

        Catch ex As Exception
            LoadToControls = False
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Outputs are reset to Nothing first, so on any failure the caller gets Nothing rather than
    ''' partial values.
    ''' </summary>
    Private Function ReadCfgFromData(ByRef MainRec As dbICMain, _
                                     ByRef ServerRecs As List(Of dbICServer)) As Boolean
        Dim myDevType As Integer
        Dim myVer As Version
        Dim TempName As String = Nothing
        Dim TempFile As IO.StreamWriter = Nothing
        Dim FeatList As List(Of DeviceEnums.FeatureTypes)
        Dim BoxFeatures As FeatureSet = Nothing
        Dim ICRec As dbICData = Nothing
        Dim BoxRec As dbBox = Nothing

        Try
            ReadCfgFromData = True   ' Assume success to start
            MainRec = Nothing
            ServerRecs = Nothing

            ' Load the InformaCast Configuration
            If (dbAccess.ICData_GetItem(m_MacNum, ICRec) = False) Then
                ' Error has already been handled
                ReadCfgFromData = False

            ElseIf (String.IsNullOrWhiteSpace(ICRec.CfgData) = True) Then
                ReadCfgFromData = False

            ElseIf (dbAccess.Boxes_GetItem(BoxRec, m_MacNum) = False) Then
                ' Error has already been handled
                ReadCfgFromData = False

            Else
                ' Only feature types of this one group are requested for the device's feature set.
                FeatList = DeviceInfo.GetFeatureTypesForGroup(DeviceEnums.FeatureGroups.InformaCast)
                If (dbAccess.Features_GetDeviceSet(BoxFeatures, m_MacNum, FeatList, False) = False) Then
                    ' Error has already been handled
                    ReadCfgFromData = False

                Else
                    ' Device type and firmware version from the box record tell the reader how to
                    ' interpret the file.
                    myDevType = BoxRec.DevType
                    myVer = BoxRec.GetVersion()

                    Try
                        ' GetTempFileName creates an empty file, and CreateText then overwrites
                        ' it.
                        TempName = IO.Path.GetTempFileName()
                        TempFile = IO.File.CreateText(TempName)
                        TempFile.NewLine = vbLf
                        TempFile.Write(ICRec.CfgData)

                        ' The writer is flushed and closed before the reader opens the file by
                        ' name, so the content is complete and the file is not held open.
                        TempFile.Flush()
                        TempFile.Close()
                        ' Cleared so the Finally below does not close the writer a second time.
                        TempFile = Nothing

                    Catch ex As Exception
                        ReadCfgFromData = False
                        Trace.WriteLine(ex.ToString)

                    Finally
                        ' Reached with a live writer only when Write or Flush threw.
                        If (TempFile IsNot Nothing) Then
                            TempFile.Close()
                            TempFile = Nothing
                        End If
                    End Try

                    ' Read the configuration file data
                    If (ReadCfgFromData = True) Then
                        ' The reader gets the file path rather than the text, and fills MainRec
                        ' and ServerRecs through ByRef.
                        If (New clsFileReader().ReadInformaCastServerCfg(m_MacNum, _
                                                                         TempName, _
                                                                         myDevType, _
                                                                         BoxFeatures, _
                                                                         myVer, _
                                                                         MainRec, _
                                                                         ServerRecs) = False) Then
                            ' Error has already been handled
                            ReadCfgFromData = False
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            ReadCfgFromData = False
            Trace.WriteLine(ex.ToString)

        Finally
            ' The temp file is deleted on every path, including parse failure; if an earlier
            ' lookup failed, TempName is still Nothing and there is nothing to remove.
            If (TempName IsNot Nothing) Then
                FileControl.RemoveFile(TempName)    ' Remove the file
            End If
        End Try
    End Function

End Class
