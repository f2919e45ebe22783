' Reads a device's settings files into fresh table records for sign display, hourly brightness,
' countdown timer, SNMP and threat levels. Each reader fills a new record with defaults, resolves
' the file path through GetFullPath and then reads `key=value` lines, splitting at the first `=`.
' Keys are matched in lower case, and keys it does not know are ignored. The brightness and
' threat-level readers take sets of hour or index IDs already loaded by earlier calls, and they
' add default rows only for IDs that neither those calls nor the file supplied. Every reader
' traces any exception, returns False, and closes its stream in Finally.
Option Strict On
Option Explicit On
Option Infer Off
Imports System.IO
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataTypes
Imports VoipDeviceInfo.DeviceEnums

Partial Friend Class clsFileReader

    ''' <summary>
    ''' Reads brightness data from file, returns defaults for missing hours for the device type, does not apply to builds without timebased brightness.
    ''' If the device is part of a multi read then specify the hour IDs that should be skipped in the LoadedHours parameter.
    ''' </summary>
    ''' <param name="ReadVals">Standard filereader settings.</param>
    ''' <param name="LoadedHours">Hash set of hour IDs that have already been loaded.</param>
    ''' <param name="SignRec">DBSign Table record to be populated.</param>
    ''' <param name="BrightRecs">Array of DBSignBrightness Table records stored in a list, will be populated.</param>
    ''' <returns>True if successful.</returns>
    ''' <remarks>
    ''' ReadVals.VersObj must be set before calling this method. This method supports reading of multiple
    ''' devices from one file, but due to the design of the interface this function is very rarely used.
    ''' This version supports featuresets.
    ''' </remarks>
    Private Function ReadMultiSignDisplay(ByRef ReadVals As clsReadVals, ByRef LoadedHours As HashSet(Of Integer),
                          ByRef SignRec As dbSign, ByRef BrightRecs As List(Of dbSignBrightness)) As Boolean

        ' Declared outside the Try so that Finally can close the stream even when reading throws
        ' partway through the file.
        Dim InFile As StreamReader = Nothing

        Try

            Dim RetVal As Boolean = True

            Dim MacNum As String = ReadVals.MacNum
            Dim DevType As Integer = ReadVals.DevType
            Dim VersObj As Version = ReadVals.VersObj
            Dim FeatSet As VoipDeviceInfo.FeatureSet = ReadVals.FeatSet
            ' MaxBright drives both the record defaults and the default level of every hour row
            ' created in the fill-in pass below.
            Dim MaxBright As Integer = DEVINFO(DevType).GetSignMaxBrightness(FeatSet)
            ' When this is true, a full set of hourly brightness rows is produced even if the file
            ' holds no hour keys.
            Dim UseBrightness As Boolean = DEVINFO(DevType).Sign_TimedBrightness.HasFeature(FeatSet, VersObj)

            ' SignRec is ByRef, so the caller's variable gets this new object and any record
            ' passed in is discarded.
            SignRec = New dbSign

            ' Defaults are applied before parsing so that keys missing from the file keep their
            ' default values.
            InitDefaults(SignRec, MaxBright)

            'Required record identifier
            SignRec.MacNum = MacNum

            'SignBrightness rows
            BrightRecs = New List(Of dbSignBrightness)

            Dim HourVals As SignHours

            ' TempHours holds hours added during this call and LoadedHours holds hours from
            ' earlier calls. Checking both keeps each hour to one row, and the first occurrence in
            ' the file wins over later duplicates.
            Dim TempHours As New HashSet(Of Integer)

            ' A Nothing set is replaced by an empty one that the caller also receives. This method
            ' only reads LoadedHours and adds nothing to it, since hours loaded here are tracked
            ' in TempHours.
            If LoadedHours Is Nothing Then LoadedHours = New HashSet(Of Integer)

            Dim Fname As String = DataFiles.GetFileName(VoipFiles.Sign)

            Fname = Me.GetFullPath(ReadVals, Fname)

            ' A missing file is not an error: the record keeps its defaults and the code still
            ' reaches the hour fill-in pass.
            If System.IO.File.Exists(Fname) Then

                Dim vLine As String
                Dim vCount As Integer
                Dim vName As String
                Dim vTemp As String

                InFile = System.IO.File.OpenText(Fname)

                Do While InFile.Peek <> -1

                    vName = ""
                    vTemp = ""

                    vLine = InFile.ReadLine

                    If Not String.IsNullOrWhiteSpace(vLine) Then

                        ' InStr is 1-based and finds the first `=`. For "brightness=80" it returns
                        ' 11, giving the name "brightness" and the value "80". A result of 0 (no
                        ' `=`) or 1 (empty key) fails the next test, and the line is skipped.
                        vCount = InStr(vLine, "=", CompareMethod.Binary)

                        If vCount > 1 Then

                            ' The key is lowercased but not trimmed, so "brightness =80" yields
                            ' "brightness " and does not match the named cases.
                            vName = LCase(Mid(vLine, 1, vCount - 1))

                            ' If `=` is the last character the value stays empty and the line is
                            ' dropped. Otherwise the value is everything after the first `=`,
                            ' trimmed, so later `=` signs belong to the value.
                            If vCount < vLine.Length Then
                                vTemp = Trim(Mid(vLine, vCount + 1))
                            End If

                            If Not String.IsNullOrWhiteSpace(vName) And Not String.IsNullOrWhiteSpace(vTemp) Then

                                Select Case vName

                                    ' Val reads the leading numeric part and gives 0 for
                                    ' non-numeric text, so "80abc" gives 80. CInt then rounds, so
                                    ' "7.6" gives 8. A value beyond Integer range throws
                                    ' OverflowException, which ends the read with False.
                                    Case "brightness" : SignRec.MaxBrightness = CInt(Val(vTemp))
                                    Case "minbrightness" : SignRec.MinBrightness = CInt(Val(vTemp))
                                    Case "clockcolor" : SignRec.ClockColor = CInt(Val(vTemp))
                                    Case "lowraw" : SignRec.LowRaw = CInt(Val(vTemp))
                                    Case "highraw" : SignRec.HighRaw = CInt(Val(vTemp))
                                    Case "ignorelight" : SignRec.IgnoreLight = StringToBool(vTemp)

                                        'Added I101N/I103N version 2.0.0
                                    Case "ecomode" : SignRec.EcoMode = StringToBool(vTemp)
                                    Case "clockformat" : SignRec.ClockFormat = CInt(Val(vTemp))
                                    Case "textcolor" : SignRec.TextColor = CInt(Val(vTemp))
                                    Case "ecominutes" : SignRec.EcoMinutes = CInt(Val(vTemp))
                                    Case "language" : SignRec.Language = CInt(Val(vTemp))

                                    Case "timedbrightness" : SignRec.TimedBrightness = StringToBool(vTemp)

                                    ' Any other key is tried as a SignHours name, which turns
                                    ' lines such as an hour name with a level into brightness
                                    ' rows.
                                    Case Else

                                        '2023-04-19: Updated to skip digit named brightness overrides.
                                        If Not IsDigitString(vName) AndAlso Not vName.Contains(",") Then
                                            ' The ignore-case flag is redundant here because vName
                                            ' is already lowercased, but it keeps matching
                                            ' independent of the enum's casing.
                                            If [Enum].TryParse(vName, True, HourVals) Then
                                                If Not LoadedHours.Contains(HourVals) AndAlso Not TempHours.Contains(HourVals) Then
                                                    ' A value that fails IsDigitString adds no row here,
                                                    ' so that hour gets the default level in the fill-in
                                                    ' pass. The level is stored without any range check.
                                                    If IsDigitString(vTemp) Then
                                                        Dim BriRec As New dbSignBrightness
                                                        BriRec.MacNum = MacNum
                                                        BriRec.HourID = CInt(HourVals)
                                                        BriRec.BrightLevel = CInt(vTemp)
                                                        BrightRecs.Add(BriRec)
                                                        TempHours.Add(HourVals)
                                                    End If
                                                End If
                                            End If
                                        End If

                                End Select

                            End If

                        End If

                    End If

                Loop

            End If


            ' Fill-in runs if the feature is present or if the file supplied at least one hour.
            ' For example, with the feature off and one hour in the file, that hour is kept and
            ' every other hour gets a default row. With the feature off and no hours in the file,
            ' BrightRecs stays empty.
            If UseBrightness Or BrightRecs.Count > 0 Then

                Dim Arr As Array = [Enum].GetValues(GetType(SignHours))

                If Arr IsNot Nothing Then

                    For Each HourVals In Arr

                        ' Hours from earlier calls or already read from this file are skipped, so
                        ' each SignHours value appears at most once across LoadedHours and
                        ' BrightRecs.
                        If Not LoadedHours.Contains(HourVals) AndAlso Not TempHours.Contains(HourVals) Then

                            Dim BriRec As New dbSignBrightness
                            BriRec.MacNum = MacNum
                            BriRec.HourID = CInt(HourVals)
                            SetDefaultLevel(BriRec, MaxBright)
                            BrightRecs.Add(BriRec)
                            TempHours.Add(HourVals)

                        End If

                    Next

                End If

            End If

            ' RetVal is never changed, so the result is False only when an exception is caught.
            Return RetVal

        Catch ex As Exception

            ' SignRec and BrightRecs may hold partly populated data when this path returns False.
            Trace.WriteLine(ex.ToString)
            Return False

        Finally

            ' Finally also runs after the Return statements inside the Try, so the file is closed
            ' on every exit path.
            If Not InFile Is Nothing Then
                InFile.Close()
                InFile = Nothing
            End If

        End Try

    End Function


    ''' <summary>
    ''' Reads countdown timer configuration from file, returns defaults for missing values, auto detects presence of countdown timer.
    ''' </summary>
    ''' <param name="ReadVals">Standard filereader settings.</param>
    ''' <param name="Rec">DBCountdown Table object to be populated.</param>
    ''' <returns>True if successful.</returns>
    ''' <remarks>
    ''' ReadVals.VersObj must be set before calling this method. This method supports reading of multiple
    ''' devices from one file, but due to the design of the interface this function is very rarely used.
    ''' This version supports featuresets.
    ''' </remarks>
    Private Function ReadMultiCountdown(ByRef ReadVals As clsReadVals, ByRef Rec As dbCountdown) As Boolean

        ' Held outside the Try so that Finally can close it after a failure.
        Dim InFile As StreamReader = Nothing

        Try

            Dim RetVal As Boolean = True

            Dim MacNum As String = ReadVals.MacNum

            ' Rec is ByRef, so the caller's variable is replaced by this new, defaulted record.
            Rec = New dbCountdown

            InitDefaults(Rec)

            'Required record identifier
            Rec.MacNum = MacNum

            Dim Fname As String = DataFiles.GetFileName(VoipFiles.Countdown)

            Fname = Me.GetFullPath(ReadVals, Fname)

            ' Without the file, the defaulted record is returned with True, which is how a device
            ' lacking a countdown timer ends up with default settings.
            If System.IO.File.Exists(Fname) Then

                Dim vLine As String
                Dim vCount As Integer
                Dim vName As String
                Dim vTemp As String

                InFile = System.IO.File.OpenText(Fname)

                Do While InFile.Peek <> -1

                    vName = ""
                    vTemp = ""

                    vLine = InFile.ReadLine

                    If Not String.IsNullOrWhiteSpace(vLine) Then

                        vCount = InStr(vLine, "=", CompareMethod.Binary)

                        If vCount > 1 Then

                            vName = LCase(Mid(vLine, 1, vCount - 1))

                            If vCount < vLine.Length Then
                                vTemp = Trim(Mid(vLine, vCount + 1))
                            End If

                            ' Only the value is tested here. The key is at least one character
                            ' because vCount > 1, and keys not in the list below are ignored.
                            If Not String.IsNullOrWhiteSpace(vTemp) Then

                                Select Case vName
                                    ' Numeric fields use Val then CInt: "30s" gives 30, text with
                                    ' no leading number gives 0, and an out-of-range number throws
                                    ' and makes the method return False.
                                    Case "countdownseconds" : Rec.DownSeconds = CInt(Val(vTemp))
                                    Case "countdownincrement" : Rec.DownIncrement = CInt(Val(vTemp))
                                    Case "countdownminimum" : Rec.DownMinimum = CInt(Val(vTemp))
                                    Case "countdownmaximum" : Rec.DownMaximum = CInt(Val(vTemp))
                                    Case "countdowngonegative" : Rec.DownGoNegative = StringToBool(vTemp)
                                    Case "countdownmaxnegative" : Rec.DownMaxNegative = CInt(Val(vTemp))
                                    Case "countdownwarn" : Rec.DownWarn = CInt(Val(vTemp))
                                    Case "countdownverbosity" : Rec.DownVerbosity = CInt(Val(vTemp))
                                    Case "countdownbuzzzero" : Rec.DownBuzzZero = StringToBool(vTemp)
                                    Case "countdownpriority" : Rec.DownPriority = CInt(Val(vTemp))
                                    Case "countupmax" : Rec.CountUpMax = CInt(Val(vTemp))
                                    Case "countuproll" : Rec.CountUpRoll = StringToBool(vTemp)

                                End Select

                            End If

                        End If

                    End If

                Loop

            End If

            ' True whenever no exception occurred, whether or not the file existed or matched any
            ' key.
            Return RetVal

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
            Return False

        Finally

            If Not InFile Is Nothing Then
                InFile.Close()
                InFile = Nothing
            End If

        End Try

    End Function


    ''' <summary>
    ''' Reads SNMP conguration data from file, returns defaults for missing values.
    ''' </summary>
    ''' <param name="ReadVals">Standard filereader settings.</param>
    ''' <param name="Rec">DBSNMP Table object to be populated.</param>
    ''' <returns>True if successful.</returns>
    ''' <remarks>
    ''' ReadVals.VersObj must be set before calling this method. This method supports reading of multiple
    ''' devices from one file, but due to the design of the interface this function is very rarely used.
    ''' </remarks>
    Private Function ReadMultiSNMP(ByRef ReadVals As clsReadVals, ByRef Rec As dbSNMP) As Boolean

        ' Kept outside the Try for the Finally cleanup.
        Dim InFile As StreamReader = Nothing

        Try

            Dim RetVal As Boolean = True

            Dim MacNum As String = ReadVals.MacNum

            ' The caller's record is replaced, so fields it held before the call are lost.
            Rec = New dbSNMP

            InitDefaults(Rec)

            Rec.MacNum = MacNum

            Dim Fname As String = DataFiles.GetFileName(VoipFiles.SNMP)

            Fname = Me.GetFullPath(ReadVals, Fname)

            ' A missing SNMP file leaves the defaulted record and still returns True.
            If System.IO.File.Exists(Fname) Then

                Dim vLine As String
                Dim vCount As Integer
                Dim vName As String
                Dim vTemp As String

                InFile = System.IO.File.OpenText(Fname)

                Do While InFile.Peek <> -1

                    vName = ""
                    vTemp = ""

                    vLine = InFile.ReadLine

                    If Not String.IsNullOrWhiteSpace(vLine) Then

                        vCount = InStr(vLine, "=", CompareMethod.Binary)

                        If vCount > 1 Then

                            vName = LCase(Mid(vLine, 1, vCount - 1))

                            If vCount < vLine.Length Then
                                vTemp = Trim(Mid(vLine, vCount + 1))
                            End If

                            If Not String.IsNullOrWhiteSpace(vTemp) Then

                                Select Case vName
                                    Case "snmpenabled" : Rec.SnmpEnabled = StringToBool(vTemp)
                                    Case "snmpport" : Rec.SnmpPort = CInt(Val(vTemp))
                                    ' The community string is stored as the trimmed raw text,
                                    ' while location and contact are stored Base64-encoded and
                                    ' decoded through DataHelper.
                                    Case "snmpcommunity" : Rec.SnmpCommunity = vTemp
                                    Case "syslocation" : Rec.SysLocation = DataHelper.DecodeBase64String(vTemp)
                                    Case "syscontact" : Rec.SysContact = DataHelper.DecodeBase64String(vTemp)

                                End Select

                            End If

                        End If

                    End If

                Loop

            End If

            ' Only an exception, including a failed decode or number conversion, produces False.
            Return RetVal

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
            Return False

        Finally

            If Not InFile Is Nothing Then
                InFile.Close()
                InFile = Nothing
            End If

        End Try

    End Function


    ''' <summary>
    ''' Reads threat level records and associated group info from file, it can also optionally detect index values from multiple calls to this
    ''' method.  It creates default threat levels only for indexes in IndexVals that were not loaded, IndexVals should contain 'used' indexes across multiple calls to this method.
    ''' </summary>
    ''' <param name="ReadVals">Standard filereader settings.</param>
    ''' <param name="MainRecs">List that stores the populated threat level records.</param>
    ''' <param name="GroupRecs">List that stores the populated group records.</param>
    ''' <param name="IndexVals">HashSet that must contain the already 'used' index values.</param>
    ''' <returns>True if successful.</returns>
    ''' <remarks>
    ''' ReadVals.VersObj must be set before calling this method. This method supports reading of multiple
    ''' devices from one file, but due to the design of the interface this function is very rarely used.
    ''' This method should be used instead of the Single Threat counterpart to support loading multiple devices.
    ''' </remarks>
    Private Function ReadMultiThreatLevels(ByRef ReadVals As clsReadVals, ByRef MainRecs As List(Of dbThreatLevel),
                    ByRef GroupRecs As List(Of dbThreatGroup), IndexVals As HashSet(Of Integer)) As Boolean

        ' Kept outside the Try so the stream is closed in Finally on any exit.
        Dim InFile As StreamReader = Nothing

        Try

            Dim RetVal As Boolean = True

            Dim MacNum As String = ReadVals.MacNum
            ' When MissingOnly is set, the `g` group keys are not parsed, so no group records are
            ' produced.
            Dim MissingOnly As Boolean = ReadVals.MissingOnly

            ' Both ByRef lists are replaced, so the caller's earlier contents are not kept.
            MainRecs = New List(Of dbThreatLevel)
            GroupRecs = New List(Of dbThreatGroup)

            Dim ilev As dbThreatLevel
            Dim dgrp As dbThreatGroup

            ' TempIndex holds the indexes committed during this call. GrpTemp holds the distinct
            ' group IDs collected for the current section and is cleared at each section boundary.
            Dim TempIndex As New HashSet(Of Integer)
            Dim GrpTemp As New HashSet(Of String)

            ' With an empty IndexVals nothing is read and both lists come back empty. A Nothing
            ' IndexVals throws here and the method returns False.
            If IndexVals.Count > 0 Then

                Dim vLine As String
                Dim vCount As Integer
                Dim vName As String
                Dim vTemp As String

                Dim TLIopen As Boolean = False

                Dim tindex As Integer
                Dim GroupName As String

                ilev = Nothing
                ' Prefix of group keys such as "g3=12", where the digits after the prefix only
                ' number the entry and the value is the group ID.
                Const STLI As String = "g"
                Dim vIndex As String

                Dim Fname As String = DataFiles.GetFileName(VoipFiles.ThreatLevels)

                Fname = Me.GetFullPath(ReadVals, Fname)

                If System.IO.File.Exists(Fname) Then

                    InFile = System.IO.File.OpenText(Fname)

                    Do While InFile.Peek <> -1

                        vName = ""
                        vTemp = ""

                        vLine = InFile.ReadLine

                        If Not String.IsNullOrWhiteSpace(vLine) Then

                            ' Any header line closes the current section. A section with an
                            ' accepted index is committed together with its groups, and a new
                            ' section opens only for "[TLI]". The header is not trimmed, so "[TLI]
                            ' " does not open one.
                            If vLine.StartsWith("[") Then

                                If Not ilev Is Nothing Then
                                    If ilev.ItemIndex >= 0 Then
                                        MainRecs.Add(ilev)
                                        TempIndex.Add(ilev.ItemIndex)
                                        'Add missing group records to the list.
                                        For Each GroupName In GrpTemp
                                            dgrp = New dbThreatGroup
                                            dgrp.MacNum = MacNum
                                            dgrp.ItemIndex = ilev.ItemIndex
                                            dgrp.GroupID = GroupName
                                            GroupRecs.Add(dgrp)
                                        Next
                                    End If
                                End If

                                GrpTemp.Clear()

                                TLIopen = False
                                ilev = Nothing
                                If UCase(vLine) = "[TLI]" Then
                                    TLIopen = True
                                    ilev = New dbThreatLevel
                                    InitDefaults(ilev)
                                    ilev.MacNum = MacNum
                                    ' An ItemIndex of -1 marks a section whose index has not yet
                                    ' been accepted. The section is committed only if an index key
                                    ' later sets a valid value.
                                    ilev.ItemIndex = -1
                                End If

                            Else

                                ' Keys outside a TLI section, or in a section already rejected,
                                ' are ignored.
                                If TLIopen And Not ilev Is Nothing Then

                                    vCount = InStr(vLine, "=", CompareMethod.Binary)

                                    If vCount > 1 Then

                                        vName = LCase(Mid(vLine, 1, vCount - 1))

                                        If vCount < Len(vLine) Then
                                            vTemp = Trim(Mid(vLine, vCount + 1))
                                        End If

                                        If Not String.IsNullOrWhiteSpace(vTemp) Then

                                            Select Case vName

                                                ' Only the first accepted index key counts. An index
                                                ' is accepted only if it is in IndexVals and was not
                                                ' committed earlier in this call. With IndexVals
                                                ' {1,2}, a section with index=2 is kept, and a later
                                                ' section with index=2 is rejected.
                                                Case "index"
                                                    If ilev.ItemIndex < 0 Then

                                                        If vTemp.Length > 0 AndAlso IsDigitString(vTemp) Then
                                                            tindex = CInt(vTemp)
                                                            If IndexVals.Contains(tindex) AndAlso Not TempIndex.Contains(tindex) Then
                                                                ilev.ItemIndex = tindex
                                                            End If
                                                        End If

                                                        ' A rejected index drops the whole section. Keys
                                                        ' read before it are lost, and because ilev is
                                                        ' Nothing, the section's remaining keys are skipped.
                                                        If ilev.ItemIndex < 0 Then
                                                            ilev = Nothing
                                                            GrpTemp.Clear()
                                                        End If

                                                    End If

                                                Case "description" : ilev.Description = vTemp
                                                Case "minpriority"
                                                    If IsDigitString(vTemp) Then
                                                        tindex = CInt(vTemp)
                                                        ' Non-digit priority text leaves the default. Digit
                                                        ' text is passed to EnforceRangeValue with the
                                                        ' bounds 0 and 99.
                                                        ilev.MinPriority = EnforceRangeValue(tindex, 0, 99)
                                                    End If
                                                Case "maxpriority"
                                                    If IsDigitString(vTemp) Then
                                                        tindex = CInt(vTemp)
                                                        ilev.MaxPriority = EnforceRangeValue(tindex, 0, 99)
                                                    End If
                                                Case "useaudio" : ilev.UseAudio = StringToBool(vTemp)
                                                Case "usetext" : ilev.UseText = StringToBool(vTemp)
                                                Case "blink" : ilev.Blink = StringToBool(vTemp)
                                                Case "cleargroup" : ilev.ClearGroup = vTemp
                                                ' The value is discarded, so the number of group
                                                ' records comes only from the `g` keys found. An
                                                ' out-of-range value still throws here and ends the
                                                ' read with False.
                                                Case "numgroups" : tindex = CInt(Val(vTemp)) 'Ignored.

                                                 'Missing Only Setting
                                                Case Else

                                                    If Not MissingOnly Then

                                                        If vName.StartsWith(STLI) Then

                                                            If CheckForBaseNameTag(vName, STLI) Then

                                                                ' For "g3=12", vIndex is "3" and "12" is collected
                                                                ' as a group ID. tindex is only scratch here, so
                                                                ' overwriting it does not touch the ItemIndex
                                                                ' already set.
                                                                vIndex = Mid(vName, STLI.Length + 1)

                                                                If IsDigitString(vIndex) Then
                                                                    tindex = CInt(vIndex)
                                                                    If IsDigitString(vTemp) Then
                                                                        ' The HashSet collapses duplicate group IDs within a
                                                                        ' section, so each produces one group record.
                                                                        If Not GrpTemp.Contains(vTemp) Then GrpTemp.Add(vTemp)
                                                                    End If
                                                                End If

                                                            End If

                                                        End If

                                                    End If

                                            End Select

                                        End If

                                    End If

                                End If

                            End If

                        End If

                    Loop

                    ' The final section has no following header, so it is committed here. Without
                    ' this step the last section in the file would be lost.
                    If Not ilev Is Nothing Then
                        If ilev.ItemIndex >= 0 Then
                            MainRecs.Add(ilev)
                            TempIndex.Add(ilev.ItemIndex)
                            'Add missing group records to the list.
                            For Each GroupName In GrpTemp
                                dgrp = New dbThreatGroup
                                dgrp.MacNum = MacNum
                                dgrp.ItemIndex = ilev.ItemIndex
                                dgrp.GroupID = GroupName
                                GroupRecs.Add(dgrp)
                            Next
                        End If
                    End If

                End If

                ' Every requested index not loaded from the file gets a defaulted record with no
                ' groups. For example, with IndexVals {1,2,3} and a file holding valid sections 1
                ' and 3, a default record is added for 2.
                For Each tindex In IndexVals
                    If Not TempIndex.Contains(tindex) Then
                        ilev = New dbThreatLevel
                        InitDefaults(ilev)
                        ilev.MacNum = MacNum
                        ilev.ItemIndex = tindex
                        MainRecs.Add(ilev)
                        TempIndex.Add(tindex)
                    End If
                Next

            End If

            ' True unless an exception was caught, even if the file was missing and every record
            ' is a default.
            Return RetVal

        Catch ex As Exception

            ' MainRecs and GroupRecs may hold the sections committed before the failure.
            Trace.WriteLine(ex.ToString)
            Return False

        Finally

            If Not InFile Is Nothing Then
                InFile.Close()
                InFile = Nothing
            End If

        End Try

    End Function

End Class
