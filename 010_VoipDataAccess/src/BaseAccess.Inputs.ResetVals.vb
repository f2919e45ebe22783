Imports System.Data.SQLite
Imports Nortavio.Common
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport.MiscSupport

Partial Public Class BaseAccess : Inherits AccessHost

#Region "Delete Methods"

    Public Function Inputs_DeleteExtra(MacNum As String, NumInputs As Integer, ByRef RecsChanged As Boolean) As Boolean
        ' ####################################################################################################
        ' # All inputs at or above NumInputs are deleted (must call this from the highest BaseIndex to the lowest
        ' # along with Inputs_DeleteExtraBase.
        ' # RecsChanged indicates if changes occurred.
        ' # Returns True if successful, false if not
        ' ####################################################################################################
        Dim Cmd As String
        Try
            ' RecsChanged is cleared before the command. If PerformCommand throws, the caller sees
            ' False both as the result and in RecsChanged.
            RecsChanged = False

            ' The condition has no BaseIndex term, so one call removes InputNum at or above
            ' NumInputs on every BaseIndex of the device. For example, NumInputs 4 keeps InputNum
            ' 0 to 3 under each BaseIndex and deletes 4 and up.
            Cmd = "DELETE FROM INPUTS WHERE " & _
                  "(MacNum='" & FixString(MacNum) & "') AND " & _
                  "(InputNum >= " & NumInputs & ")"
            If Me.PerformCommand(Cmd) > 0 Then RecsChanged = True

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Public Function Inputs_DeleteExtraBase(MacNum As String, MaxBaseIndex As Integer, ByRef RecsChanged As Boolean) As Boolean
        ' ####################################################################################################
        ' # All inputs with a BaseIndex higher than the specified value are deleted.
        ' # NOTE: Calling function MUST call this function with highest BaseIndex first and then work backwards,
        ' # in addition the loop must call Inputs_DeleteExtra() for each BaseIndex level.
        ' # RecsChanged indicates if changes occurred.
        ' # Returns True if successful, false if not
        ' ####################################################################################################
        Dim Cmd As String
        Try
            RecsChanged = False

            ' Strictly greater than, so MaxBaseIndex itself survives: MaxBaseIndex 1 keeps
            ' BaseIndex 0 and 1 and deletes 2 and up.
            Cmd = "DELETE FROM INPUTS WHERE " & _
                  "(MacNum='" & FixString(MacNum) & "') AND " & _
                  "(BaseIndex > " & MaxBaseIndex & ")"
            If Me.PerformCommand(Cmd) > 0 Then RecsChanged = True

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

#End Region

#Region "Misc Support Methods"

    Public Function Inputs_DisableStndFunction(MacNum As String, Channel As Integer, CurrFunction As Integer, ConfigStyle As InputConfigStyles) As Boolean
        ' ####################################################################################################
        ' # This method checks for inputs with the specified MacNum, channel and function, and resets the
        ' # function to none if it exists.
        ' # Returns True if successful, False otherwise
        ' ####################################################################################################
        Dim Cmd, ChanCond As String
        Dim NoneFunc As Integer
        Try
            ' Configure based on device type
            If (ConfigStyle = InputConfigStyles.StackedModular) Then
                ChanCond = "channel=BaseIndex"
            Else
                ChanCond = "channel=InputNum"
            End If

            ' The none function is held in an Integer so it is written into the SQL as its numeric
            ' value.
            NoneFunc = InputFuncsStnd.NotActive
            ' The WHERE clause is checked against the row as it was before the update. Rows are
            ' therefore picked by their old Channel and function, while channel is rewritten from
            ' BaseIndex or InputNum.
            Cmd = "UPDATE INPUTS SET " & _
                    ChanCond & ", " & _
                    "[type]=" & InputTypes.Unknown & ", " & _
                    "[function]=" & NoneFunc & ", " & _
                    "DestCode='', " & _
                    "SyslogMsg='', " & _
                    "ValAuto='', " & _
                    "ValSec='', " & _
                    "SIPAuto='', " & _
                    "SIPSec='', " & _
                    "SIPFwdRequest='', " & _
                    "StrobeGroup='', " & _
                    "StrobeDuration=0, " & _
                    "AllowCancel=" & FixBool(False) & ", " & _
                    "ValidityDelay=" & 0 & ", " & _
                    "IgnoreBoot=" & FixBool(False) & ", " & _
                    "DNDPriority=0, " & _
                    "DNDDuration=0, " & _
                    "DNDNotify=0, " & _
                    "SMAddress='', " & _
                    "SMToken='', " & _
                    "SMPlaylist='', " & _
                    "SMProtocol=0, " & _
                    "SMValidate=" & FixBool(False) & " " & _
                  "WHERE " & _
                    "(MacNum='" & FixString(MacNum) & "') AND " & _
                    "(Channel=" & Channel & ") AND " & _
                    "([function]=" & CurrFunction & ")"
            ' The affected-row count is ignored, so True is returned even when no input had this
            ' channel and function.
            Me.PerformCommand(Cmd)

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

#End Region

#Region "Get Methods"

    ''' <summary>
    ''' Each row goes through Inputs_GetRowValues, and one failed row fails the whole call.
    ''' </summary>
    Public Function Inputs_GetAll(MacNum As String, ByRef InputRecs As List(Of dbInput)) As Boolean
        ' ####################################################################################################
        ' # Gets all INPUTS table entries for the specified MacNum.  If the MacNum is empty all recs are
        ' # returned.  Only boxes with a ScanState of scanmatch are selected.
        ' # Results are stored in InputRecs.
        ' # Returns True if successful, False otherwise
        ' ####################################################################################################
        Dim Cmd As String
        Dim Success As Boolean

        Try
            Success = True
            InputRecs = New List(Of dbInput)

            ' The inner join drops inputs whose device row is missing or whose ScanState is not
            ' StateLoaded.
            Cmd = "SELECT A.* FROM INPUTS AS A INNER JOIN " & _
                    "BOXES AS B ON A.MacNum=B.MacNum " & _
                  "WHERE " & _
                    "(B.ScanState=" & ScanStates.StateLoaded & ") "
            ' A MacNum of Nothing throws here and is returned as False with an empty list. An
            ' empty MacNum selects every scan-matched device.
            If (MacNum.Length > 0) Then
                Cmd = Cmd & "AND (A.MacNum='" & FixString(MacNum) & "') " & _
                            "ORDER BY A.BaseIndex, A.InputNum"
            Else
                ' Across devices, rows are grouped by BoxName first, and MacNum keeps two boxes
                ' with the same name from interleaving.
                Cmd = Cmd & "ORDER BY B.BoxName, A.MacNum, A.BaseIndex, A.InputNum"
            End If
            Using DT As DataTable = Me.FillDataTable("INPUTS", Cmd)
                Dim RowInputRec As DataRow
                Dim NewInputRec As dbInput
                For Each RowInputRec In DT.Rows
                    NewInputRec = New dbInput
                    If (Me.Inputs_GetRowValues(RowInputRec, NewInputRec)) Then
                        InputRecs.Add(NewInputRec)
                    Else
                        Success = False
                    End If
                Next
            End Using

            Return Success

        Catch ex As Exception
            Success = False
            Trace.WriteLine(ex.ToString)
            Return False

        Finally
            ' Finally runs after the return value is set but still empties the caller's list. Any
            ' row that fails to load therefore yields False and no records, never a partial set.
            If ((Not Success) AndAlso (Not InputRecs Is Nothing)) Then InputRecs.Clear()
        End Try
    End Function
    ''' <summary>
    ''' Unlike the list overload, this one does not join BOXES, so it returns the device's inputs
    ''' whatever its ScanState. A repeated BaseIndex/InputNum pair makes the inner Add throw, and
    ''' the caller then gets False and an empty dictionary.
    ''' </summary>
    Public Function Inputs_GetAll(MacNum As String, ByRef Recs As Dictionary(Of Integer, Dictionary(Of Integer, dbInput))) As Boolean
        ' ####################################################################################################
        ' # Gets all INPUTS records for the specified MacNum.
        ' ####################################################################################################
        Dim Cmd As String
        Dim Success As Boolean

        Try
            Success = True
            ' Results are grouped as BaseIndex, then InputNum, then record. An inner dictionary
            ' exists only for a BaseIndex that has at least one loaded row.
            Recs = New Dictionary(Of Integer, Dictionary(Of Integer, dbInput))

            Cmd = "SELECT * FROM INPUTS " & _
                  "WHERE " & _
                    "(MacNum='" & FixString(MacNum) & "') " & _
                  "ORDER BY BaseIndex, InputNum"
            Using DT As DataTable = Me.FillDataTable("INPUTS", Cmd)
                Dim BaseIndex, InputNum As Integer
                Dim RowRec As DataRow
                Dim NewRec As dbInput
                For Each RowRec In DT.Rows
                    ' The keys are read before the row is converted. A NULL BaseIndex or InputNum
                    ' throws here and fails the whole call.
                    BaseIndex = CType(RowRec("BaseIndex"), Integer)
                    InputNum = CType(RowRec("InputNum"), Integer)
                    NewRec = New dbInput
                    If (Not Me.Inputs_GetRowValues(RowRec, NewRec)) Then
                        Success = False
                    Else
                        If (Not Recs.ContainsKey(BaseIndex)) Then Recs.Add(BaseIndex, New Dictionary(Of Integer, dbInput))
                        Recs(BaseIndex).Add(InputNum, NewRec)
                    End If
                Next
            End Using

            Return Success

        Catch ex As Exception
            Success = False
            Trace.WriteLine(ex.ToString)
            Return False

        Finally
            ' On any failure the outer dictionary is cleared, so the caller never receives a
            ' partial set.
            If ((Not Success) AndAlso (Not Recs Is Nothing)) Then Recs.Clear()
        End Try
    End Function
    Public Function Inputs_GetAll(MacNum As String, BaseIndex As Integer, ByRef Recs As Dictionary(Of Integer, dbInput)) As Boolean
        ' ####################################################################################################
        ' # Gets all INPUTS records for the specified MacNum and BaseIndex in InputNum order.
        ' ####################################################################################################
        Dim Cmd As String
        Dim InputNum As Integer
        Dim Success As Boolean

        Try
            Success = True
            Recs = New Dictionary(Of Integer, dbInput)

            Cmd = "SELECT * FROM INPUTS " & _
                  "WHERE " & _
                    "(MacNum='" & FixString(MacNum) & "') AND " & _
                    "(BaseIndex=" & BaseIndex & ") " & _
                  "ORDER BY InputNum"
            Using DT As DataTable = Me.FillDataTable("INPUTS", Cmd)
                Dim RowRec As DataRow
                Dim NewRec As dbInput
                ' A repeated InputNum keeps the first row read and skips the rest without failing.
                ' The nested overload fails on the same case.
                For Each RowRec In DT.Rows
                    InputNum = CType(RowRec("InputNum"), Integer)
                    If (Not Recs.ContainsKey(InputNum)) Then
                        NewRec = New dbInput
                        If (Not Me.Inputs_GetRowValues(RowRec, NewRec)) Then
                            Success = False
                        Else
                            Recs.Add(InputNum, NewRec)
                        End If
                    End If
                Next
            End Using

        Catch ex As Exception
            Success = False
            Trace.WriteLine(ex.ToString)

        Finally
            ' The return comes after the Try block, so the cleared, empty dictionary is what the
            ' caller sees on failure.
            If ((Not Success) AndAlso (Not Recs Is Nothing)) Then Recs.Clear()
        End Try

        Return Success
    End Function

    Public Function Inputs_GetItem(ByRef InputRec As dbInput, MacNum As String, BaseIndex As Integer, InputNum As Integer) As Boolean
        ' ####################################################################################################
        ' # Retrieves a single InputRec if it exists.  The record is returned in InputRec.  If
        ' # a record is found this method returns true, otherwise false is returned.
        ' ####################################################################################################
        Dim Cmd As String
        Dim Success As Boolean

        Try
            Cmd = "SELECT * FROM INPUTS " & _
                  "WHERE " & _
                    "(MacNum='" & FixString(MacNum) & "') AND " & _
                    "(BaseIndex=" & BaseIndex & ") AND " & _
                    "(InputNum=" & InputNum & ")"
            Using DT As DataTable = Me.FillDataTable("INPUTS", Cmd)
                ' When no row exists, InputRec is left as the caller passed it and False is
                ' returned. When the row fails to load, InputRec is a new record and False is
                ' returned.
                If (DT.Rows.Count > 0) Then
                    Dim R As DataRow = DT.Rows(0)
                    InputRec = New dbInput
                    If (Me.Inputs_GetRowValues(R, InputRec)) Then
                        Success = True
                    End If
                End If
            End Using

            Return Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Success
        End Try
    End Function

    ''' <summary>
    ''' The first array index is BaseIndex and the second is InputNum. An input with no row stays
    ''' False.
    ''' </summary>
    Public Function Inputs_GetLoadedFlags(MacNum As String, NumInputChannels As Integer, NumInputs As Integer, ByRef Flags As Boolean(,)) As Boolean
        ' ####################################################################################################
        ' # Gets a two dimensional array of input flags, where the first index represents the BaseIndex and 
        ' # second represents the InputNum.  A True value indicates that the specified Input is loaded.
        ' # NOTE: If this method returns True you must clear the Flags array when you are finished with it.
        ' # Returns True if successful, False otherwise.
        ' ####################################################################################################
        Dim Cmd As String
        Dim BaseIndex, InputNum As Integer
        Dim Success As Boolean
        Dim DT As DataTable

        Try
            Success = True
            Flags = Nothing

            ' Validate
            If ((NumInputChannels <= 0) Or (NumInputs <= 0)) Then
                Success = False
            Else
                ' Create array and select all records
                ReDim Flags(0 To NumInputChannels - 1, 0 To NumInputs - 1)
                Cmd = "SELECT BaseIndex, InputNum FROM INPUTS " & _
                        "WHERE " & _
                            "(MacNum='" & FixString(MacNum) & "') " & _
                        "ORDER BY BaseIndex, InputNum"
                ' Only the key columns are selected, since the flags record presence, not
                ' settings.
                DT = Me.FillDataTable("INPUTS", Cmd)
                Try
                    If (DT.Rows.Count > 0) Then
                        For Each Row As DataRow In DT.Rows
                            BaseIndex = CType(Row("BaseIndex"), Integer)
                            InputNum = CType(Row("InputNum"), Integer)
                            ' Rows outside the array bounds are skipped, not treated as errors.
                            ' With NumInputChannels 2 and NumInputs 8, Flags spans (0..1, 0..7),
                            ' and a row with BaseIndex 2 or InputNum 8 is ignored.
                            If (((BaseIndex >= 0) And (BaseIndex < NumInputChannels)) AndAlso ((InputNum >= 0) And (InputNum < NumInputs))) Then
                                Flags(BaseIndex, InputNum) = True
                            End If
                        Next
                    End If
                Finally
                    ' DT is disposed here, not in a Using block, so the array bounds check and the
                    ' loop share one cleanup path.
                    If (Not DT Is Nothing) Then DT.Dispose()
                End Try
            End If

        Catch ex As Exception
            Success = False
            Trace.WriteLine(ex.ToString)
        End Try

        Return Success
    End Function
    ''' <summary>
    ''' The result holds only InputNum values for the one BaseIndex. An empty set with True means no
    ''' inputs are loaded there.
    ''' </summary>
    Public Function Inputs_GetLoadedNums(MacNum As String, BaseIndex As Integer, ByRef InputNums As HashSet(Of Integer)) As Boolean
        ' ####################################################################################################
        ' # Gets a list of input numbers in the InputNum order for the specified MacNum and BaseIndex.  
        ' # Returns True if successful, False otherwise.
        ' ####################################################################################################
        Dim Cmd As String
        Dim InputNum As Integer

        Try
            ' HashSet does not guarantee enumeration order, so the ORDER BY does not carry
            ' through. Use the set for membership tests, not sequence.
            InputNums = New HashSet(Of Integer)

            Cmd = "SELECT InputNum FROM INPUTS " & _
                    "WHERE " & _
                        "(MacNum='" & FixString(MacNum) & "') AND " & _
                        "(BaseIndex=" & BaseIndex & ") " & _
                    "ORDER BY InputNum"
            Using DT As DataTable = Me.FillDataTable("INPUTS", Cmd)
                If (DT.Rows.Count > 0) Then
                    For Each R As DataRow In DT.Rows
                        InputNum = CType(R("InputNum"), Integer)
                        InputNums.Add(InputNum)
                    Next
                End If
            End Using

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Public Function Inputs_GetRange(MacNum As String, BaseIndex As Integer, MinInput As Integer, MaxInput As Integer, ByRef InputRecs As Dictionary(Of Integer, dbInput)) As Boolean
        ' ####################################################################################################
        ' # Gets all input entries for the specified MacNum and BaseIndex where the InputNum is between 
        ' # MinInput and MaxInput.  Results are stored in InputRecs.
        ' # Returns True if successful, False otherwise
        ' ####################################################################################################
        Dim Cmd As String
        Dim Success As Boolean
        Dim InputNum As Integer
        Dim RowInputRec As DataRow
        Dim NewInputRec As dbInput

        Try
            Success = True
            InputRecs = New Dictionary(Of Integer, dbInput)

            ' Both bounds are inclusive: MinInput 2 and MaxInput 5 return InputNum 2, 3, 4 and 5.
            ' MinInput greater than MaxInput returns an empty dictionary and True.
            Cmd = "SELECT * FROM INPUTS " & _
                  "WHERE " & _
                        "(MacNum='" & FixString(MacNum) & "') AND " & _
                        "(BaseIndex=" & BaseIndex & ") AND " & _
                        "(InputNum >= " & MinInput & ") AND " & _
                        "(InputNum <= " & MaxInput & ") " & _
                  "ORDER BY InputNum"
            Using DT As DataTable = Me.FillDataTable("INPUTS", Cmd)
                For Each RowInputRec In DT.Rows
                    NewInputRec = New dbInput
                    InputNum = CType(RowInputRec("InputNum"), Integer)
                    If (Me.Inputs_GetRowValues(RowInputRec, NewInputRec)) Then
                        InputRecs.Add(InputNum, NewInputRec)
                    Else
                        Success = False
                    End If
                Next
            End Using

            Return Success

        Catch ex As Exception
            Success = False
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

#End Region

#Region "Reset Values Methods"

    ''' <summary>
    ''' AutoAnswer defaults to True and VoiceAnnounce to False, matching the defaults in
    ''' Inputs_ResetSerialVals.
    ''' </summary>
    Public Function Inputs_ResetAutoAnsVoiceAnn(MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        ' ####################################################################################################
        ' # Resets Auto Answer and Voice Announce for the specified record to their default values.
        ' # RecsChanged indicates if changes occurred.
        ' # Returns True if successful, false if not
        ' ####################################################################################################
        Dim Cmd As String
        Try
            RecsChanged = False

            ' Only rows whose values differ from the defaults are matched, so a nonzero row count
            ' means something really changed. Without the condition every row would count and
            ' RecsChanged would always be True.
            Cmd = "UPDATE INPUTS SET " & _
                        "AutoAnswer=" & FixBool(True) & ", " & _
                        "VoiceAnnounce=" & FixBool(False) & " " & _
                  "WHERE " & _
                        "(MacNum='" & FixString(MacNum) & "') AND " & _
                        "(" & BoolCond("AutoAnswer", False) & " OR " & _
                             BoolCond("VoiceAnnounce", True) & ")"
            If Me.PerformCommand(Cmd) > 0 Then RecsChanged = True

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Public Function Inputs_ResetAutoDestVals(MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        ' ####################################################################################################
        ' # Resets Auto/Unsecure Extension/Destination Extension strings in the database for records 
        ' # with the specified MacNum to their default values.
        ' # RecsChanged indicates if changes occurred.
        ' # Returns True if successful, false if not
        ' ####################################################################################################
        Dim Cmd As String
        Try
            RecsChanged = False

            ' All four strings go back to empty together. A row is touched if any one of them is
            ' non-empty.
            Cmd = "UPDATE INPUTS SET " & _
                        "ValAuto='', " & _
                        "ValSec='', " & _
                        "SIPAuto='', " & _
                        "SIPSec='' " & _
                  "WHERE " & _
                        "(MacNum='" & FixString(MacNum) & "') AND " & _
                            "((ValAuto <> '') OR " & _
                             "(ValSec <> '') OR " & _
                             "(SIPAuto <> '') OR " & _
                             "(SIPSec <> ''))"
            If Me.PerformCommand(Cmd) > 0 Then RecsChanged = True

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Public Function Inputs_ResetAutoLinkVals(MacNum As String, InputFuncDefault As Integer, ByRef RecsChanged As Boolean) As Boolean
        ' ####################################################################################################
        ' # Resets Auto Link, Function and Channel values in the database for records  
        ' # with the specified MacNum to their default values.
        ' # RecsChanged indicates if changes occurred.
        ' # Returns True if successful, false if not
        ' ####################################################################################################
        Dim Cmd As String
        Try
            RecsChanged = False

            ' Channel always goes back to InputNum here, whatever the device's config style. This
            ' differs from Inputs_DisableStndFunction, which uses BaseIndex for stacked modular
            ' devices.
            Cmd = "UPDATE INPUTS SET " & _
                        "AutoLink=" & FixBool(True) & ", " & _
                        "[function]=" & InputFuncDefault & ", " & _
                        "channel=InputNum " & _
                  "WHERE " & _
                        "(MacNum='" & FixString(MacNum) & "') AND " & _
                        "(" & BoolCond("AutoLink", False) & " OR " & _
                             "([function] <> " & InputFuncDefault & ") OR " & _
                             "(channel <> InputNum))"
            If Me.PerformCommand(Cmd) > 0 Then RecsChanged = True

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Public Function Inputs_ResetConfigVals(MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        ' ####################################################################################################
        ' # Resets configuration values that are not affected by the input types or functions.  
        ' # RecsChanged indicates if changes occurred.
        ' # Returns True if successful, false if not
        ' ####################################################################################################
        Dim Cmd As String
        Try
            RecsChanged = False

            ' Led defaults to 0 and ToolFlag to 255. The WHERE clause uses the same numbers, so
            ' the two must be changed together or every row will match.
            Cmd = "UPDATE INPUTS SET " & _
                        "Led=0, " & _
                        "ToolFlag=" & CInt(InputConfigs.Unknown) & " " & _
                  "WHERE " & _
                        "(MacNum='" & FixString(MacNum) & "') AND " & _
                            "((Led <> 0) OR (ToolFlag <> " & CInt(InputConfigs.Unknown) & "))"
            If Me.PerformCommand(Cmd) > 0 Then RecsChanged = True

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Public Function Inputs_ResetDNDVals(MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        ' ####################################################################################################
        ' # Resets DND values in the database for records with the specified MacNum to their default 
        ' # values only if the record is not configured as a DND input.
        ' # RecsChanged indicates if changes occurred.
        ' # Returns True if successful, false if not
        ' ####################################################################################################
        Dim Cmd As String
        Try
            RecsChanged = False

            ' Inputs whose function is DoNotDisturb keep their DND values. All other inputs are
            ' cleared.
            Cmd = "UPDATE INPUTS SET " & _
                        "DNDPriority=0, " & _
                        "DNDDuration=0, " & _
                        "DNDNotify=0 " & _
                  "WHERE " & _
                        "(MacNum='" & FixString(MacNum) & "') AND " & _
                        "([function] <> " & InputFuncsStnd.DoNotDisturb & ") AND " & _
                            "((DNDPriority <> 0) OR " & _
                             "(DNDDuration <> 0) OR " & _
                             "(DNDNotify <> 0))"
            If Me.PerformCommand(Cmd) > 0 Then RecsChanged = True

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Public Function Inputs_ResetExtSuperVals(MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        ' ####################################################################################################
        ' # Resets Extended/Supervised values in the database for records with the specified MacNum 
        ' # to their default values only if the record is not Extended/Supervised.
        ' # RecsChanged indicates if changes occurred.
        ' # Returns True if successful, false if not
        ' ####################################################################################################
        Dim Cmd As String
        Try
            RecsChanged = False

            ' Inputs whose function is ExtSupervision keep DestCode and SyslogMsg. All other inputs are
            ' cleared.
            Cmd = "UPDATE INPUTS SET " & _
                        "DestCode='', " & _
                        "SyslogMsg='' " & _
                  "WHERE " & _
                        "(MacNum='" & FixString(MacNum) & "') AND " & _
                        "([function] <> " & InputFuncsStnd.ExtSupervision & ") AND " & _
                            "((DestCode <> '') OR " & _
                             "(SyslogMsg <> ''))"
            If Me.PerformCommand(Cmd) > 0 Then RecsChanged = True

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Both AccessLevel and AccessNight default to 2, and the WHERE clause repeats that value.
    ''' </summary>
    Public Function Inputs_ResetSerialVals(MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        ' ####################################################################################################
        ' # Resets Access Level and serial related values in the database for records with the specified 
        ' # MacNum to their default values.
        ' # RecsChanged indicates if changes occurred.
        ' # Returns True if successful, false if not
        ' ####################################################################################################
        Dim Cmd As String

        Try
            RecsChanged = False

            ' AutoLink is reset to False here, while Inputs_ResetAutoLinkVals resets it to True.
            ' Whichever runs last decides the stored value. AutoAnswer and VoiceAnnounce get the
            ' same defaults as in Inputs_ResetAutoAnsVoiceAnn.
            Cmd = "UPDATE INPUTS SET " & _
                    "AccessLevel=" & DefaultConstants.DEF_ACCESS_LEVEL & ", " & _
                    "AccessNight=" & DefaultConstants.DEF_ACCESS_LEVEL & ", " & _
                    "Supervised=" & FixBool(False) & ", " & _
                    "AutoLink=" & FixBool(False) & ", " & _
                    "AutoAnswer=" & FixBool(True) & ", " & _
                    "VoiceAnnounce=" & FixBool(False) & " " & _
                  "WHERE " & _
                    "(MacNum='" & FixString(MacNum) & "') AND " & _
                    "((AccessLevel <> " & DefaultConstants.DEF_ACCESS_LEVEL & ") OR " & _
                    "(AccessNight <> " & DefaultConstants.DEF_ACCESS_LEVEL & ") OR " & _
                    BoolCond("Supervised", True) & " OR " & _
                    BoolCond("AutoLink", True) & " OR " & _
                    BoolCond("AutoAnswer", False) & " OR " & _
                    BoolCond("VoiceAnnounce", True) & ")"
            If Me.PerformCommand(Cmd) > 0 Then RecsChanged = True

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Public Function Inputs_ResetSIPFwdRequest(MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        ' ####################################################################################################
        ' # Resets SIP Forwarding Request value in the database for records with the specified MacNum to their 
        ' # default values.
        ' # RecsChanged indicates if changes occurred.
        ' # Returns True if successful, false if not
        ' ####################################################################################################
        Dim Cmd As String
        Try
            RecsChanged = False

            ' Only rows with a non-empty SIPFwdRequest are updated, so RecsChanged reflects real
            ' changes.
            Cmd = "UPDATE INPUTS SET " & _
                        "SIPFwdRequest='' " & _
                  "WHERE " & _
                        "(MacNum='" & FixString(MacNum) & "') AND " & _
                        "(SIPFwdRequest <> '')"
            If Me.PerformCommand(Cmd) > 0 Then RecsChanged = True

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Public Function Inputs_ResetSIPVals(MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        ' ####################################################################################################
        ' # Resets SIP Extension/Destination Extension strings in the database for records with the specified 
        ' # MacNum to their default values.
        ' # RecsChanged indicates if changes occurred.
        ' # Returns True if successful, false if not
        ' ####################################################################################################
        Dim Cmd As String
        Try
            RecsChanged = False

            ' These two fields are a subset of the ones Inputs_ResetAutoDestVals clears. Calling
            ' both gives the same result as calling that method alone.
            Cmd = "UPDATE INPUTS SET " & _
                        "SIPAuto='', " & _
                        "SIPSec='' " & _
                  "WHERE " & _
                        "(MacNum='" & FixString(MacNum) & "') AND " & _
                            "((SIPAuto <> '') OR " & _
                             "(SIPSec <> ''))"
            If Me.PerformCommand(Cmd) > 0 Then RecsChanged = True

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' SMValidate is compared through BoolCond, so its stored form follows FixBool, like the other
    ''' flags.
    ''' </summary>
    Public Function Inputs_ResetSiteManagerVals(MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        ' ####################################################################################################
        ' # Resets SiteManager values in the database for records with the specified 
        ' # MacNum to their default values only if the record is not a SiteManager input.
        ' # RecsChanged indicates if changes occurred.
        ' # Returns True if successful, false if not
        ' ####################################################################################################
        Dim Cmd As String
        Try
            RecsChanged = False

            ' Inputs whose function is SmplrMgr_Unicast keep their SiteManager values. All other
            ' inputs are cleared.
            Cmd = "UPDATE INPUTS SET " & _
                        "SMAddress='', " & _
                        "SMToken='', " & _
                        "SMPlaylist='', " & _
                        "SMProtocol=0, " & _
                        "SMValidate=" & FixBool(False) & " " & _
                  "WHERE " & _
                        "(MacNum='" & FixString(MacNum) & "') AND " & _
                        "([function] <> " & InputFuncsStnd.SiteManager & ") AND " & _
                            "((SMAddress <> '') OR " & _
                             "(SMToken <> '') OR " & _
                             "(SMPlaylist <> '') OR " & _
                             "(SMProtocol <> 0) OR " & _
                              BoolCond("SMValidate", True) & ")"
            If Me.PerformCommand(Cmd) > 0 Then RecsChanged = True

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Public Function Inputs_ResetStndVals(MacNum As String, InputFuncDefault As Integer, ByRef RecsChanged As Boolean) As Boolean
        ' ####################################################################################################
        ' # Calls the overloaded method Inputs_ResetStndVals with a ForFunction of -1 (applies to all 
        ' # functions).  Refer to the overloaded method for details.
        ' ####################################################################################################
        Dim Success As Boolean

        Try
            ' RecsChanged is cleared first, so it is False if the inner call throws before setting
            ' it.
            RecsChanged = False
            ' Both -1 arguments are passed straight to the five-argument overload. If that call
            ' throws, Success is still False when it is returned.
            Success = Inputs_ResetStndVals(MacNum, InputFuncDefault, -1, -1, RecsChanged)
            Return Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Success
        End Try
    End Function
    Public Function Inputs_ResetStndVals(MacNum As String, InputFuncDefault As Integer, ForFunction As Integer, ByRef RecsChanged As Boolean) As Boolean
        ' ####################################################################################################
        ' # Calls the overloaded method Inputs_ResetStndVals with a MinInput of -1 (applies to all inputs).
        ' # Refer to the overloaded method for details.
        ' ####################################################################################################
        Dim Success As Boolean

        Try
            RecsChanged = False
            ' Only MinInput is fixed at -1 here. ForFunction is passed through unchanged.
            Success = Inputs_ResetStndVals(MacNum, InputFuncDefault, ForFunction, -1, RecsChanged)
            Return Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Success
        End Try
    End Function

#End Region

End Class
