' Manages the security ID tables: each secure source (a port or another type) gets an integer ID,
' and per-destination permissions are stored as rows of 64-bit maps in which bit (ID Mod 64) of
' map number (ID \ 64) stands for that ID. The SecureIDS routines hand out, read, flag and delete
' these IDs and size the map arrays from the largest ID present. The SecurePorts routines create
' or edit a port's record, allocating a new ID through SecureIDS_GetNext and SecureIDS_Add when
' the port is new. They also rewrite every channel and group map bit belonging to a device's ports
' and then stamp the affected devices through SecureBoxes_SetSecureStamp. Most routines trace any
' exception and report failure through a Boolean or 0 result instead of rethrowing.
Imports System.Data.Common
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo.DeviceEnums

Partial Public Class BaseAccess
    Inherits AccessHost

#Region "SecureIDS_ Functions & Subs"

    ''' <summary>
    ''' Builds two parallel bitmap arrays from every SecureIDs row: AllMaps gets a bit for each
    ''' defined ID and SuperMaps a bit only for IDs flagged SuperSource. Both arrays are sized to
    ''' hold the highest ID. On any failure both ByRef arrays are set to Nothing, so callers must
    ''' check the result before indexing them.
    ''' </summary>
    Private Function SecureIDS_BuildSourceMaps(ByRef AllMaps() As ULong, _
                                               ByRef SuperMaps() As ULong) As Boolean

        ' Tracks failure across the Try so the Finally block can clear both output arrays whenever
        ' the function ends with False.
        Dim Retval As Boolean

        Try
            Retval = True

            Dim Sql As String

            '############################################################
            Sql = "SELECT * FROM SECUREIDS ORDER BY SecureID"
            '############################################################

            Using IDTable As DataTable = FillDataTable("SECUREIDS", Sql)
                'Determine the size needed for source maps based on
                'the maximum ID in the SecureIDs table

                Dim NumRecs As Integer = IDTable.Rows.Count

                ' The query is ordered by SecureID, so the last row holds the largest ID. With no
                ' rows the maximum is taken as 7, which still yields one map.
                Dim MaxID As Integer
                If NumRecs = 0 Then
                    MaxID = 7
                Else
                    MaxID = CInt(IDTable.Rows(NumRecs - 1)("SecureID"))
                End If
                ' IDs run from 0 to MaxID, so MaxID + 1 bits are needed; for example a maximum of
                ' 130 gives 131 IDs.
                Dim NumIDs As Integer = MaxID + 1

                ' Rounds the bit count up to whole 64-bit maps, so 131 IDs give 131 \ 64 = 2 with
                ' a remainder and therefore 3 maps, while exactly 128 IDs give 2.
                Dim NumMaps As Integer
                If (NumIDs Mod 64) = 0 Then
                    NumMaps = NumIDs \ 64
                Else
                    NumMaps = (NumIDs \ 64) + 1
                End If

                ' Zero maps only occurs when the maximum ID is negative; the arrays are then left
                ' unsized and the result is False.
                If NumMaps <= 0 Then
                    Retval = False
                Else
                    ReDim AllMaps(NumMaps - 1)
                    ReDim SuperMaps(NumMaps - 1)
                End If

                ' The bounds test inside the loop keeps a row from indexing past the arrays, which
                ' also covers the case where they were never sized.
                If NumRecs > 0 Then
                    'Fill the maps based on the values stored in the
                    'SecureIDs records

                    Dim ID, MapNum, MapPos As Integer
                    Dim MapVal As ULong
                    Dim IsSuper As Boolean

                    ' Each ID sets exactly one bit, so rows are OR-ed in and a repeated ID leaves
                    ' the maps unchanged.
                    For Each IDRow As DataRow In IDTable.Rows
                        ID = CInt(IDRow.Item("SecureID"))
                        IsSuper = CBool(IDRow.Item("SuperSource"))
                        ' For example ID 70 falls in map 1 at position 6.
                        MapNum = ID \ 64
                        MapPos = ID Mod 64
                        If (MapNum < 0) Or (MapNum >= NumMaps) Then
                            Retval = False
                        Else
                            ' 2 ^ MapPos is computed as a Double and converted to the single-bit
                            ' mask, so position 6 gives 64.
                            MapVal = CULng(2 ^ MapPos)
                            AllMaps(MapNum) = AllMaps(MapNum) Or MapVal
                            If IsSuper Then
                                SuperMaps(MapNum) = SuperMaps(MapNum) Or MapVal
                            End If
                        End If
                    Next
                End If

            End Using

            Return Retval
        Catch ex As Exception
            Retval = False
            System.Diagnostics.Trace.WriteLine(ex.ToString())
            Return False
        Finally
            ' Runs after either Return, so a False result from the range checks or from the Catch
            ' always leaves both arrays as Nothing.
            If Not Retval Then
                AllMaps = Nothing
                SuperMaps = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Deletes every SecureIDs row of the given type, matching on the enum's integer value. Returns
    ''' True even if no rows matched; only an exception gives False.
    ''' </summary>
    Public Function SecureIDS_DeleteType(ByVal SecureType As SecureTypes) As Boolean

        Try
            'Execute a SQL command to delete the records of the specified type from the
            'SecureIDs table

            Dim Sql As String = "DELETE FROM SECUREIDS WHERE SecureType=" & CInt(SecureType)
            PerformCommand(Sql)
            Return True
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString())
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes the single SecureIDs row for the ID; referencing port or user rows are not touched
    ''' here. Returns True whether or not a row existed.
    ''' </summary>
    Public Function SecureIDS_DeleteID(ByVal SecureID As Integer) As Boolean

        Try
            'Execute a SQL command to delete the record at the specified ID from the
            'SecureIDs table

            Dim Sql As String = "DELETE FROM SECUREIDS WHERE SecureID=" & SecureID
            PerformCommand(Sql)
            Return True
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString())
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Removes IDs that neither a SecurePorts nor a SecureUsers row refers to, using two correlated
    ''' NOT EXISTS subqueries. RecsChanged reports whether at least one row was deleted.
    ''' </summary>
    Private Function SecureIDS_DeleteUnused(ByRef RecsChanged As Boolean) As Boolean

        'Deletes any entries from the SecureIDs table that are no longer referenced
        'by SecurePorts or SecureUsers records.

        'NOTE: This should ONLY be called as part of a transaction

        Try
            ' Reset first so a failure before the delete still reports that nothing changed.
            RecsChanged = False

            'Delete all entries from the IDs table that are no longer
            'referenced by SecurePorts or SecureUsers entries

            Dim Sql As String

            '###############################################################################
            Sql = "DELETE FROM SECUREIDS " & _
                  "WHERE " & _
                  "(NOT EXISTS (SELECT B.* FROM SECUREPORTS AS B " & _
                               "WHERE (B.SecureID=SECUREIDS.SecureID))) AND " & _
                  "(NOT EXISTS (SELECT C.* FROM SECUREUSERS AS C " & _
                               "WHERE (C.SecureID=SECUREIDS.SecureID)))"
            '###############################################################################

            If PerformCommand(Sql) > 0 Then RecsChanged = True

            Return True
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString())
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns the next free SecureID at or above SECURE_SRC_FIRST_ID, or 0 when none can be
    ''' chosen. The first ID is tried directly; otherwise the search looks for the first defined ID
    ''' whose successor is not defined.
    ''' </summary>
    Public Function SecureIDS_GetNext() As Integer

        Dim Retval As Integer = 0

        Try
            Dim Sql As String

            'Determine if 8 is available as a SecureID, this should be the most common scenario

            Sql = "SELECT SecureID FROM SECUREIDS WHERE (SecureID=" & VoipDeviceInfo.DeviceConstants.SECURE_SRC_FIRST_ID & ")"
            ' A result of 0 is read as no row, meaning the first source ID is still unused.
            If ExecuteIntQuery(Sql) = 0 Then
                'ID 8 is not defined yet so use it
                Retval = VoipDeviceInfo.DeviceConstants.SECURE_SRC_FIRST_ID
            Else
                'Determine which ID is available for use. This will be the ID following the
                'lowest defined ID that has no successor, provided that ID is greater than 7.

                Sql = "SELECT A.SecureID " & _
                         "FROM SECUREIDS AS A " & _
                         "WHERE NOT EXISTS " & _
                         "(SELECT B.SecureID FROM SECUREIDS AS B " & _
                           "WHERE (B.SecureID=(A.SecureID + 1))) " & _
                           "ORDER BY A.SecureID"

                Dim NewID As Integer

                ' Rows are ordered ascending, so the lowest ID without a successor is listed
                ' first; with IDs 8, 9, 10 and 12 the candidates are 10 and 12, and 10 + 1 = 11 is
                ' returned.
                NewID = ExecuteIntQuery(Sql)
                ' If the lowest ID without a successor is below SECURE_SRC_FIRST_ID, for example a
                ' defined 3 with no 4, the result stays 0 and no ID is allocated.
                If NewID >= VoipDeviceInfo.DeviceConstants.SECURE_SRC_FIRST_ID Then
                    Retval = NewID + 1
                End If
            End If

            Return Retval
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString())
            Return Retval
        End Try

    End Function

    ''' <summary>
    ''' Returns how many 64-bit maps are needed to hold the largest defined ID, using the same
    ''' sizing rule as SecureIDS_BuildSourceMaps, or 0 on exception.
    ''' </summary>
    Public Function SecureIDS_GetNumMaps() As Integer

        Dim Retval As Integer = 0

        Try
            'Executing SQL in the SecureIDS table will return the largest defined ID

            Dim MaxID As Integer
            Dim NumIDs As Integer
            Dim Sql As String
            Dim NumMaps As Integer

            Sql = "SELECT MAX(SecureID) FROM SECUREIDS"
            MaxID = ExecuteIntQuery(Sql)
            ' A maximum of 0 is treated like an empty table and raised to 7 so that at least one
            ' map is reported.
            If MaxID = 0 Then MaxID = 7
            NumIDs = MaxID + 1
            ' Rounds up to whole maps, so a maximum ID of 63 gives 64 IDs and 1 map, while 64
            ' gives 65 IDs and 2 maps.
            If (NumIDs Mod 64) = 0 Then
                NumMaps = NumIDs \ 64
            Else
                NumMaps = (NumIDs \ 64) + 1
            End If
            ' Clamps the negative count that a negative maximum ID could produce.
            If NumMaps < 0 Then NumMaps = 0

            Return NumMaps
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString())
            Return Retval
        End Try

    End Function

    ''' <summary>
    ''' Reads one SecureIDs row into a new dbSecureID. When the ID is not found, IDRec is left as
    ''' passed in and the result is False.
    ''' </summary>
    Public Function SecureIDS_GetItem(ByVal SecureID As Integer, _
                                      ByRef IDRec As dbSecureID) As Boolean

        Dim Retval As Boolean = False

        Try
            Dim Sql As String

            '############################################################################
            Sql = "SELECT * FROM SECUREIDS WHERE (SecureID=" & SecureID & ")"
            '############################################################################

            Dim DR As DataRow
            Using DT As DataTable = FillDataTable("SECUREIDS", Sql)
                ' The ID is the lookup key, so only the first row is read.
                If DT.Rows.Count > 0 Then
                    DR = DT.Rows(0)
                    IDRec = New dbSecureID
                    IDRec.SecureID = CInt(DR("SecureID"))
                    IDRec.SecureType = CInt(DR("SecureType"))
                    IDRec.SuperSource = CBool(DR("SuperSource"))
                    Retval = True
                End If

            End Using

            Return Retval
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString())
            Return Retval
        End Try

    End Function

    ''' <summary>
    ''' Returns every SecureIDs row as a dbSecureID in ascending ID order, or only the super-source
    ''' rows when SuperOnly is True.
    ''' </summary>
    Public Function SecureIDS_GetAll(ByVal SuperOnly As Boolean, _
                                     ByRef IDRecs As List(Of dbSecureID)) As Boolean

        Dim Retval As Boolean = False

        Try
            Dim Sql As String

            ' The list is replaced before the query runs, so an empty table gives an empty list
            ' with True, and an exception may leave a partly filled list with False.
            IDRecs = New List(Of dbSecureID)

            If SuperOnly Then
                Sql = "SELECT * FROM SECUREIDS WHERE " & MiscSupport.BoolCond("SuperSource", True) & _
                      " ORDER BY SecureID"
            Else
                Sql = "SELECT * FROM SECUREIDS ORDER BY SecureID"
            End If

            Dim DR As DataRow
            Dim Rec As dbSecureID
            Using DT As DataTable = FillDataTable("SECUREIDS", Sql)
                For Each DR In DT.Rows
                    Rec = New dbSecureID
                    Rec.SecureID = CInt(DR("SecureID"))
                    Rec.SecureType = CInt(DR("SecureType"))
                    Rec.SuperSource = CBool(DR("SuperSource"))
                    IDRecs.Add(Rec)
                Next
                ' Reaching this point means the read succeeded, even if no rows were returned.
                Retval = True
            End Using

            Return Retval
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString())
            Return Retval
        End Try

    End Function

    ''' <summary>
    ''' Sets the SuperSource flag of one ID. Returns True when the flag now has the requested value,
    ''' and sets RecsChanged only when the row was actually rewritten.
    ''' </summary>
    Public Function SecureIDS_SetSuperSource(ByVal SecureID As Integer, _
                                             ByVal SuperSource As Boolean, _
                                             ByRef RecsChanged As Boolean) As Boolean

        Dim Retval As Boolean = False

        Try
            RecsChanged = False
            Dim Sql As String

            '#####################################################################################################
            Sql = "UPDATE SECUREIDS " & _
                  "SET SuperSource=" & MiscSupport.FixBool(SuperSource) & " " & _
                  "WHERE (SecureID=" & SecureID & ") AND " & MiscSupport.BoolCond("SuperSource", Not SuperSource)
            '#####################################################################################################

            Dim RecsAffected As Integer = PerformCommand(Sql)

            ' The WHERE clause only matches a row whose flag differs from the requested value, so
            ' exactly one affected row means the flag really changed.
            If RecsAffected = 1 Then
                'Record successfully changed
                Retval = True
                RecsChanged = True
            Else
                ' No row was updated, so a count check tells whether the row already had the value
                ' (True) or does not exist (False).
                Sql = "SELECT COUNT(*) FROM SECUREIDS WHERE (SecureID=" & SecureID & ")"
                If ExecuteIntQuery(Sql) > 0 Then
                    'This means that the value was already set so the record was not re-written
                    Retval = True
                Else
                    'This means that the record was deleted
                End If
            End If

            Return Retval
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString())
            Return Retval
        End Try

    End Function

#End Region

#Region "SecurePorts_ Functions & Subs"

    ''' <summary>
    ''' Inserts or updates the SecurePorts row keyed by MacNum and Channel and returns the port's
    ''' SecureID through the ByRef argument. A new port first gets a fresh ID recorded in SecureIDs
    ''' as a Port type, carrying the record's SuperSource flag. For an existing port only
    ''' AllowOverride, RequireID and UserOverPort are rewritten, and its stored ID is returned.
    ''' </summary>
    Public Function SecurePorts_AddEdit(ByVal PortRec As dbSecurePort, _
                                        ByRef SecureID As Integer) As Boolean

        'Creates or re-writes a record in the SecurePorts table based on the contents
        'of the passed port record.

        Try
            Dim Retval As Boolean = True

            ' The ID stays 0 if the lookup fails or no free ID is found.
            SecureID = 0

            Dim Sql As String

            '############################################################################
            Sql = "SELECT * FROM SECUREPORTS " & _
                  "WHERE " & _
                  "(MacNum='" & MiscSupport.FixString(PortRec.MacNum) & "') AND " & _
                  "(Channel=" & PortRec.Channel & ")"
            '############################################################################

            Using SP_Table As DataTable = New DataTable("SECUREPORTS")
                ' The schema is loaded before the data so the table carries the source key
                ' columns, which the command builder needs to generate the insert or update
                ' command.
                Using SP_DA As DbDataAdapter = GetDbDataAdapter(Sql)

                    'Fill the data adapter schema so the key can be set for the new table created above
                    SP_DA.FillSchema(SP_Table, SchemaType.Source)

                    'Fill the table, there should be one record if the port exists in this table
                    SP_DA.Fill(SP_Table)

                    Dim AddingPort As Boolean = False
                    ' No matching row means the port is new and needs both an ID and a new
                    ' SecurePorts row.
                    If SP_Table.Rows.Count = 0 Then
                        'We are adding a port to the table
                        AddingPort = True

                        'Get the ID that will be used by this port
                        SecureID = SecureIDS_GetNext()

                        ' SecureIDS_GetNext returns 0 when it cannot pick an ID, which lands here
                        ' and stops the insert.
                        If SecureID < VoipDeviceInfo.DeviceConstants.SECURE_SRC_FIRST_ID Then
                            'Unable to get an ID to use for this port
                            Retval = False
                        Else
                            'Add the ID to the SecureIDS table
                            Dim IDRec As New dbSecureID
                            IDRec.SecureID = SecureID
                            ' Marks the ID as belonging to a port so SecureIDS_DeleteType can
                            ' later remove port IDs by type.
                            IDRec.SecureType = SecureTypes.Port 'This signifies that the ID is a port
                            IDRec.SuperSource = PortRec.SuperSource

                            ' If the ID row cannot be added, no SecurePorts row is written,
                            ' because everything below depends on Retval.
                            If Not SecureIDS_Add(IDRec) Then Retval = False
                        End If
                    End If

                    If Retval Then
                        'Add a new row for the port if necessary and fill the key and other relevant fields

                        Dim DBRow As DataRow

                        ' Key fields are only filled for a new row; an existing row keeps its
                        ' MacNum, Channel and SecureID.
                        If AddingPort Then
                            DBRow = SP_Table.NewRow
                            DBRow("MacNum") = PortRec.MacNum
                            DBRow("Channel") = PortRec.Channel
                            DBRow("SecureID") = SecureID
                        Else
                            'Use the existing row to update the table
                            DBRow = SP_Table.Rows(0)
                            ' Returns the port's existing ID to the caller in place of the 0 set
                            ' at the start.
                            SecureID = CInt(DBRow("SecureID"))
                        End If

                        'Set the values in the dbRow based on the passed port record
                        DBRow("AllowOverride") = PortRec.AllowOverride
                        DBRow("RequireID") = PortRec.RequireID
                        DBRow("UserOverPort") = PortRec.UserOverPort

                        ' The row is attached only after all its fields are set, so the adapter
                        ' sees it as a complete added row.
                        If AddingPort Then SP_Table.Rows.Add(DBRow)

                        'Create a command builder for the data adapter so the update command will
                        'be automatically generated
                        Using DBCB As DbCommandBuilder = GetDbCommandBuilder(SP_DA)
                            ' Only the command matching the row state is generated: an insert for
                            ' the added row or an update for the modified one.
                            If AddingPort Then
                                SP_DA.InsertCommand = DBCB.GetInsertCommand()
                            Else
                                SP_DA.UpdateCommand = DBCB.GetUpdateCommand()
                            End If

                            'Update the datatable using the dataadapter
                            PerformUpdate(SP_DA, SP_Table)
                        End Using
                    End If

                End Using
            End Using

            Return Retval
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString())
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Recomputes the bit of every secure port on the given device in all channel and group maps.
    ''' With SettingDefaults False each such bit is cleared. With SettingDefaults True a bit is set
    ''' for a super-source port in every map, and for other ports only in maps of destinations
    ''' flagged SuperDest, and cleared elsewhere. Changed maps are written back and the affected
    ''' devices get new secure stamps. RecsChanged reports whether any map table was written.
    ''' </summary>
    Public Function SecurePorts_ClearDeviceMaps(ByVal MacNum As String, _
                                                ByVal SettingDefaults As Boolean, _
                                                ByRef RecsChanged As Boolean) As Boolean

        'Clears all secure port maps for all ports on a specified Subnet device. This
        'routine should be called when a device is deleted from the system.

        Try
            ' Stays True unless stamping fails; a device with no secure ports returns True without
            ' touching any map.
            Dim Retval As Boolean = True

            RecsChanged = False

            '##################################################################
            Dim PortTName As String = "SECUREPORTS"
            Dim ChannelMapTName As String = "SECURECHANNELMAPS"
            Dim GroupMapTName As String = "SECUREGROUPMAPS"
            Dim ChannelTName As String = "SECURECHANNELS"
            Dim GroupTName As String = "SECUREGROUPS"
            '##################################################################

            'The idea is that we will get the list of ports belonging to the specified device, then
            'update the bits of their IDs in the channel and group maps

            Dim ChanMapRecs() As DataRow
            Dim GroupMapRecs() As DataRow

            Dim Sql As String
            Dim MapNum, MapPos As Integer
            Dim Map, NewMap, MapVal As ULong
            Dim IsSuper As Boolean
            ' Separate flags let each map table be written back only when at least one of its rows
            ' changed.
            Dim PortChanChanged As Boolean = False
            Dim GroupChanged As Boolean = False
            Dim SetRec As Boolean

            '##################################################################################
            Sql = "SELECT A.*, B.SuperSource " & _
                  "FROM SECUREPORTS AS A INNER JOIN SECUREIDS AS B ON A.SecureID=B.SecureID " & _
                  "WHERE (A.MacNum='" & MiscSupport.FixString(MacNum) & "') ORDER BY A.SecureID"
            '##################################################################################

            Using SecTables As New DataSet
                ' The join supplies each port's SuperSource flag from SecureIDs, which decides
                ' whether the port's bit goes into every map when defaults are set.
                Using DA_Ports As DbDataAdapter = GetDbDataAdapter(Sql)
                    DA_Ports.FillSchema(SecTables, SchemaType.Source, PortTName)
                    DA_Ports.Fill(SecTables, PortTName)

                    If SecTables.Tables(PortTName).Rows.Count > 0 Then
                        'There are secure ports defined for this device
                        Dim DevMacs As New HashSet(Of String)
                        Dim SetChans As New HashSet(Of String)
                        Dim SetGroups As New HashSet(Of String)

                        ' All channel and group map rows are loaded, since any destination may
                        ' hold a bit for one of this device's ports.
                        Dim DSrc_ChanSQL As String = "SELECT * FROM SECURECHANNELMAPS " & _
                                                     "ORDER BY MacNum, Channel, MapNum"

                        Dim DSrc_GroupSQL As String = "SELECT * FROM SECUREGROUPMAPS " & _
                                                      "ORDER BY GroupID, MapNum"

                        Using DA_ChanMaps As DbDataAdapter = GetDbDataAdapter(DSrc_ChanSQL)
                            Using DA_GroupMaps As DbDataAdapter = GetDbDataAdapter(DSrc_GroupSQL)

                                DA_ChanMaps.FillSchema(SecTables, SchemaType.Source, ChannelMapTName)
                                DA_ChanMaps.Fill(SecTables, ChannelMapTName)

                                DA_GroupMaps.FillSchema(SecTables, SchemaType.Source, GroupMapTName)
                                DA_GroupMaps.Fill(SecTables, GroupMapTName)

                                ' The SuperDest channel list is only needed when defaults are
                                ' being set and there are channel maps to change.
                                If SettingDefaults And (SecTables.Tables(ChannelMapTName).Rows.Count > 0) Then
                                    'We have port map records and we are setting/clearing defaults. Fill the
                                    'set of destinations to set

                                    Dim DChanSQL As String = "SELECT * FROM SECURECHANNELS " & _
                                                             "WHERE " & MiscSupport.BoolCond("SuperDest", True) & " " & _
                                                             "ORDER BY MacNum, Channel"

                                    Using DA_Chans As DbDataAdapter = GetDbDataAdapter(DChanSQL)
                                        DA_Chans.FillSchema(SecTables, SchemaType.Source, ChannelTName)
                                        DA_Chans.Fill(SecTables, ChannelTName)

                                        Dim DevMac, Desc As String
                                        Dim Channel As Integer
                                        For Each ChanRec As DataRow In SecTables.Tables(ChannelTName).Rows
                                            DevMac = CStr(ChanRec("MacNum"))
                                            Channel = CInt(ChanRec("Channel"))
                                            ' Channels are keyed as MacNum;Channel, the same form
                                            ' built from each map row below, so one set lookup
                                            ' matches both fields.
                                            Desc = DevMac & ";" & Channel
                                            SetChans.Add(Desc)
                                        Next

                                    End Using
                                End If

                                ' Group destinations are keyed by GroupID alone.
                                If SettingDefaults And (SecTables.Tables(GroupMapTName).Rows.Count > 0) Then
                                    'We have group map records and we are setting/clearing defaults. Fill the
                                    'set of destinations to set

                                    Dim DGroupSQL As String = "SELECT * FROM SECUREGROUPS " & _
                                                             "WHERE " & MiscSupport.BoolCond("SuperDest", True) & " " & _
                                                             "ORDER BY GroupID"

                                    Using DA_Groups As DbDataAdapter = GetDbDataAdapter(DGroupSQL)
                                        DA_Groups.FillSchema(SecTables, SchemaType.Source, GroupTName)
                                        DA_Groups.Fill(SecTables, GroupTName)

                                        Dim GroupID As String
                                        For Each GroupRec As DataRow In SecTables.Tables(GroupTName).Rows
                                            GroupID = CStr(GroupRec("GroupID"))
                                            SetGroups.Add(GroupID)
                                        Next

                                    End Using
                                End If

                                ' Each port touches only the map rows whose MapNum holds its bit;
                                ' the other map rows cannot contain that ID.
                                For Each PortRec As DataRow In SecTables.Tables(PortTName).Rows
                                    'Set the appropriate bit in the map based on the value of the super source
                                    'flag for the port/camera combination

                                    IsSuper = CBool(PortRec("SuperSource"))
                                    Dim ID As Integer = CInt(PortRec("SecureID"))
                                    ' For example ID 75 lies in map 1 at position 11, with mask
                                    ' 2048.
                                    MapNum = ID \ 64
                                    MapPos = ID Mod 64
                                    MapVal = CULng(2 ^ MapPos)

                                    'Re-write the port channel maps by this port
                                    If SecTables.Tables(ChannelMapTName).Rows.Count > 0 Then
                                        ' Rows are selected in memory from the loaded table, so
                                        ' the changes stay in the DataSet until the adapter update
                                        ' below.
                                        ChanMapRecs = Nothing

                                        '########################################################################
                                        Sql = "MapNum=" & MapNum
                                        '########################################################################

                                        ChanMapRecs = SecTables.Tables(ChannelMapTName).Select(Sql)

                                        If ChanMapRecs.Length > 0 Then
                                            Dim Ind As Integer
                                            For Ind = 0 To ChanMapRecs.Length - 1
                                                SetRec = False
                                                Dim ChanMapRec As DataRow = ChanMapRecs(Ind)

                                                Dim ChanMac As String = CStr(ChanMapRec("MacNum"))
                                                Dim Channel As Integer = CInt(ChanMapRec("Channel"))
                                                ' The row's current 64-bit map as read through
                                                ' Security_ReadMap; the new value is compared
                                                ' against it to detect a real change.
                                                Map = Security_ReadMap(ChanMapRec)

                                                ' SetRec stays False when defaults are not being
                                                ' set, so the port's bit is cleared from every map
                                                ' in that case.
                                                If SettingDefaults Then
                                                    If IsSuper Then
                                                        'Setting defaults, these ports will be added to all map sets
                                                        SetRec = True
                                                    Else
                                                        Dim ChannelDesc As String = ChanMac & ";" & Channel
                                                        If SetChans.Contains(ChannelDesc) Then
                                                            'Setting defaults and port channel is in the set of destinations
                                                            SetRec = True
                                                        End If
                                                    End If
                                                End If

                                                ' Only this port's bit is touched; all other bits in
                                                ' the map are kept as they were.
                                                If SetRec Then
                                                    NewMap = Map Or MapVal
                                                Else
                                                    'Not setting defaults or the port channel is NOT in the set of destinations
                                                    NewMap = Map And Not (MapVal)
                                                End If

                                                ' Unchanged rows are skipped, so neither the update
                                                ' nor the stamp happens for maps that already had
                                                ' the wanted bit.
                                                If Map <> NewMap Then
                                                    'Write the new map into the datarow
                                                    Security_WriteMap(ChanMapRec, NewMap)
                                                    PortChanChanged = True

                                                    'Determine if the device is in the list of devices (physical ones)
                                                    'containing modified records. If not, add it
                                                    If Not DevMacs.Contains(ChanMac) Then
                                                        ' For channel maps the stamped device is the
                                                        ' destination's MacNum taken from the map row.
                                                        DevMacs.Add(ChanMac)
                                                    End If
                                                End If
                                            Next
                                        End If
                                    End If

                                    'Re-write the group id maps by this port
                                    If SecTables.Tables(GroupMapTName).Rows.Count > 0 Then
                                        ' Same MapNum selection as for channel maps, applied to
                                        ' the group map table.
                                        GroupMapRecs = Nothing

                                        '########################################################################
                                        Sql = "MapNum=" & MapNum
                                        '########################################################################

                                        GroupMapRecs = SecTables.Tables(GroupMapTName).Select(Sql)

                                        If GroupMapRecs.Length > 0 Then
                                            Dim Ind As Integer
                                            For Ind = 0 To GroupMapRecs.Length - 1
                                                SetRec = False
                                                Dim GroupMapRec As DataRow = GroupMapRecs(Ind)

                                                Map = Security_ReadMap(GroupMapRec)

                                                If SettingDefaults Then
                                                    If IsSuper Then
                                                        'Setting defaults, these ports will be added to all map sets
                                                        SetRec = True
                                                    Else
                                                        ' A group's destination status depends only on its
                                                        ' GroupID.
                                                        Dim GroupID As String = CStr(GroupMapRec("GroupID"))
                                                        If SetGroups.Contains(GroupID) Then
                                                            'Setting defaults and port groupid is in the set of destinations
                                                            SetRec = True
                                                        End If
                                                    End If
                                                End If

                                                If SetRec Then
                                                    NewMap = Map Or MapVal
                                                Else
                                                    'Not setting defaults or the port groupid is NOT in the set of destinations
                                                    NewMap = Map And Not (MapVal)
                                                End If

                                                If Map <> NewMap Then
                                                    'Write the new map into the datarow
                                                    Security_WriteMap(GroupMapRec, NewMap)
                                                    GroupChanged = True

                                                    'Determine if the device is in the list of devices (physical ones)
                                                    'containing modified records. If not, add it
                                                    If Not DevMacs.Contains(MacNum) Then
                                                        ' For group maps the stamped device is the port's
                                                        ' own MacNum, since a group row carries no device
                                                        ' address.
                                                        DevMacs.Add(MacNum)
                                                    End If
                                                End If
                                            Next
                                        End If
                                    End If
                                Next

                                ' Write-back happens once per table after all ports are processed,
                                ' so a single update sends every modified row.
                                If PortChanChanged Then
                                    Using DBCB As DbCommandBuilder = GetDbCommandBuilder(DA_ChanMaps)
                                        DA_ChanMaps.UpdateCommand = DBCB.GetUpdateCommand()
                                        PerformUpdate(DA_ChanMaps, SecTables.Tables(ChannelMapTName))
                                        RecsChanged = True
                                    End Using
                                End If

                                ' The group map table is written separately with its own adapter
                                ' and generated update command.
                                If GroupChanged Then
                                    Using DBCB As DbCommandBuilder = GetDbCommandBuilder(DA_GroupMaps)
                                        DA_GroupMaps.UpdateCommand = DBCB.GetUpdateCommand()
                                        PerformUpdate(DA_GroupMaps, SecTables.Tables(GroupMapTName))
                                        RecsChanged = True
                                    End Using
                                End If

                                'Set the securestamps in the SecureBoxes table for the devices with modified maps
                                If Not SecureBoxes_SetSecureStamp(DevMacs) Then
                                    ' Stamping is attempted even when no map changed, and its
                                    ' failure makes the whole call return False.
                                    Retval = False
                                End If
                            End Using

                        End Using
                    End If

                End Using

            End Using

            Return Retval
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString())
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes every SecurePorts row for the device; the IDs those rows used stay in SecureIDs, and
    ''' SecureIDS_DeleteUnused can remove them later. RecsRemoved tells whether any row was deleted.
    ''' </summary>
    Public Function SecurePorts_Delete(ByVal MacNum As String, _
                                       ByRef RecsRemoved As Boolean) As Boolean

        'This routine simply deletes all port entries for the specifed mac. ID entries for the
        'deleted ports are handled in the calling routine

        Try
            RecsRemoved = False

            ' The MAC string goes through MiscSupport.FixString before being placed between quotes
            ' in the SQL text.
            Dim Sql As String = "DELETE FROM SECUREPORTS WHERE (MacNum='" & MiscSupport.FixString(MacNum) & "')"
            If PerformCommand(Sql) > 0 Then RecsRemoved = True

            Return True
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString())
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Reads one port into a new dbSecurePort, joining in the device's BoxName, the ID's
    ''' SuperSource flag and the channel Description. PortRec is left unchanged and the result is
    ''' False when no row matches.
    ''' </summary>
    Public Function SecurePorts_GetItem(ByVal MacNum As String, _
                                        ByVal Channel As Integer, _
                                        ByRef PortRec As dbSecurePort) As Boolean

        Dim Retval As Boolean = False

        Try
            Dim Sql As String

            '###########################################################################################################################################
            Sql = "SELECT A.*, B.BoxName, C.SuperSource, D.Description " & _
                  "FROM ((SECUREPORTS AS A INNER JOIN SECUREBOXES AS B ON B.MacNum=A.MacNum) " & _
                        "INNER JOIN SECUREIDS AS C ON C.SecureID=A.SecureID) " & _
                        "LEFT OUTER JOIN CHANNELS AS D ON ((D.MacNum=A.MacNum) AND (D.Channel=A.Channel)) " & _
                  "WHERE (A.MacNum='" & MiscSupport.FixString(MacNum) & "') AND (A.Channel=" & Channel & ")"
            '###########################################################################################################################################

            Dim DR As DataRow
            ' The inner joins mean a port with no SECUREBOXES row or no SECUREIDS row is not
            ' found. The outer join to CHANNELS means a missing description still returns the
            ' port.
            Using DT As DataTable = FillDataTable("SECUREPORTS", Sql)
                If DT.Rows.Count > 0 Then
                    DR = DT.Rows(0)
                    PortRec = New dbSecurePort
                    PortRec.MacNum = CStr(DR("MacNum"))
                    PortRec.Channel = CInt(DR("Channel"))
                    PortRec.SecureID = CInt(DR("SecureID"))
                    PortRec.AllowOverride = CBool(DR("AllowOverride"))
                    PortRec.RequireID = CBool(DR("RequireID"))
                    PortRec.UserOverPort = CBool(DR("UserOverPort"))
                    PortRec.SuperSource = CBool(DR("SuperSource"))
                    PortRec.BoxName = CStr(DR("BoxName"))
                    ' A channel with no CHANNELS row gives a null Description, which is stored as
                    ' an empty string.
                    If IsDBNull(DR("Description")) Then
                        PortRec.Description = ""
                    Else
                        PortRec.Description = CStr(DR("Description"))
                    End If

                    Retval = True
                End If

            End Using

            Return Retval
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString())
            Return Retval
        End Try

    End Function

    ''' <summary>
    ''' Returns the SecureID stored for the port, or 0 on exception.
    ''' </summary>
    Public Function SecurePorts_GetID(ByVal MacNum As String, _
                                      ByVal Channel As Integer) As Integer

        Dim Retval As Integer = 0

        Try
            Dim Sql As String

            Sql = "SELECT SecureID FROM SECUREPORTS " & _
                  "WHERE (MacNum='" & MiscSupport.FixString(MacNum) & "') AND (Channel=" & Channel & ")"

            ' When no port matches, the result is whatever ExecuteIntQuery gives for no row;
            ' SecureIDS_GetNext reads that value as 0.
            Retval = ExecuteIntQuery(Sql)

            Return Retval
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString())
            Return Retval
        End Try

    End Function

#End Region

End Class
