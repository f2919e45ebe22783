Namespace Contacts
    Friend Module ContactSupport
        'Provides VIP-102B contact types

        'Enumations
        Public Enum ContactTypes
            ''' <summary>
            ''' None = 0 is the value an unassigned ContactTypes variable holds.
            ''' </summary>
            None = 0
            Contractor = 1
            Customer = 2
            Support = 3
        End Enum


        ''' <summary>
        ''' Values are implicit, 0 through 4, so NotLoaded is the default state.
        ''' </summary>
        Public Enum AddrBookStates
            NotLoaded  'indicates no file seen, we know nothing about it 
            LoadDone   'file has been read and parsed 
            NewerFile  'a new (or updated) file has been seen 
            NotPresent 'directory or file currently not present 
            InvalidFile 'found but content isn't syntactically a valid address book
        End Enum

        Public Enum JobExportItems
            JobInfo = 1
            Snapshot = 2
            DeviceList = 3
            INIFiles = 4
            LogFiles = 5
            ToolPassword = 6
        End Enum


        'Strings used on display to designate contact type flag settings
        Public Const DEF_JOB_NUM As Integer = 1
        ''' <summary>
        ''' Tags sort as D, X, Z. An ascending sort on the tag column therefore lists saved defaults
        ''' first, then other flagged members, then unflagged rows.
        ''' </summary>
        Private Const DEF_FLAG As String = "D"
        Private Const MEM_FLAG As String = "X"
        Private Const BLANK_TAG As String = "Z"

        Public Function GetContactDesc(ByVal ContactType As ContactTypes) As String
            'Used on delete item confirmation 

            Select Case ContactType
                Case ContactTypes.Contractor
                    Return "Contractor"
                Case ContactTypes.Customer
                    Return "Customer"
                Case ContactTypes.Support
                    Return "Support"
                ' None and any unknown value are shown with the generic word "Contact".
                Case Else
                    Return "Contact"
            End Select
        End Function

        Public Sub GetListTypeStrings(ByVal Item As VoipDataAccess.DataItems.dbContactAddress, _
                                        ByVal ContactType As ContactTypes, _
                                        ByVal Defaults As DefaultContacts, _
                                        ByRef FlagString As String, _
                                        ByRef TagString As String)
            'Used in listview control to designate listview column contents and sort strings

            Try
                'Determine the status of the desired flag
                Dim ID As String = ""
                Dim flagIsSet As Boolean

                If Item Is Nothing Then
                    ID = ""
                    flagIsSet = False

                Else
                    ID = Item.ContactID
                    ' ContactTypes.None matches no case, so flagIsSet stays False and the row
                    ' shows blank.
                    Select Case ContactType
                        Case ContactTypes.Contractor
                            flagIsSet = Item.Contractor
                        Case ContactTypes.Customer
                            flagIsSet = Item.Customer
                        Case ContactTypes.Support
                            flagIsSet = Item.Support
                    End Select
                End If

                If flagIsSet Then

                    ' Without saved defaults a flagged item can only show as a member, never as
                    ' the default.
                    If Defaults Is Nothing Then
                        FlagString = MEM_FLAG
                    Else
                        'Flag was set - check for saved default
                        If Defaults.IsDefaultItem(ID, ContactType) Then
                            FlagString = DEF_FLAG
                        Else
                            FlagString = MEM_FLAG
                        End If
                    End If

                    TagString = FlagString  'there are no cross references needed

                Else
                    ' Unflagged rows get BLANK_TAG rather than "" so they sort after both flags
                    ' instead of ahead of them.
                    FlagString = ""
                    TagString = BLANK_TAG
                End If

            Catch ex As Exception
                System.Diagnostics.Trace.WriteLine(ex.ToString)
                ' Both ByRef outputs are reset on error so the row never keeps values from an
                ' earlier call.
                FlagString = ""
                TagString = BLANK_TAG
            End Try

        End Sub

        'Methods related to UTC timestamps for contact info 

        Public Function GetUtcTimeString(ByVal UtcTimeStamp As DateTime) As String
            'Returns a string containing a UTC time formated value  for incoming value assumed to be UTC time 
            'Format is exactly: xxxx-xx-xx xx:xx:xxZ
            Return UtcTimeStamp.ToString("u", System.Globalization.CultureInfo.InvariantCulture)
        End Function

        Public Function IsContactType(ByVal Item As VoipDataAccess.DataItems.dbContactAddress, _
                                      ByVal ContactType As ContactTypes) As Boolean
            'Returns true if the matches the spec type AND is an Address type entity (has address item acces) 

            Try
                IsContactType = False  'FAIL case for safety

                ' None returns True without reading Item, so it is True even for a Nothing item.
                ' For the other types a Nothing item throws, and the catch leaves the result
                ' False.
                Select Case ContactType
                    Case ContactTypes.Contractor
                        IsContactType = Item.Contractor
                    Case ContactTypes.Customer
                        IsContactType = Item.Customer
                    Case ContactTypes.Support
                        IsContactType = Item.Support
                    Case ContactTypes.None
                        IsContactType = True
                End Select

            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try

        End Function

        Public Function SetContactType(ByVal Item As VoipDataAccess.DataItems.dbContactAddress, _
                                       ByVal ContactType As ContactTypes) As Boolean
            'Sets the contact type of the specified item to a specific contact type - 
            'item is changed but NOT SAVED - you'll need to do that elsewhere.

            Try
                SetContactType = False  'FAIL case for safety

                ' Flags are only ever set here, never cleared, so an item can build up several
                ' roles. None changes nothing and returns False.
                Select Case ContactType
                    Case ContactTypes.Contractor
                        Item.Contractor = True
                        SetContactType = True
                    Case ContactTypes.Customer
                        Item.Customer = True
                        SetContactType = True
                    Case ContactTypes.Support
                        Item.Support = True
                        SetContactType = True
                End Select

            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try

        End Function

        Public Function TryParseUtcTimeString(ByVal TimeString As String, ByRef UtcTimeStamp As DateTime) As Boolean
            'Tries to convert the incoming string of the form: xxxx-xx-xx xx:xx:xxz to a date
            'Always returns UtcTimeStamp value in UTC (zulu) kind

            Try
                TryParseUtcTimeString = False   'default to FAIL case
                ' On every failure path the output stays Nothing, which is DateTime.MinValue.
                UtcTimeStamp = Nothing

                Dim tStamp As DateTime
                'Microsoft docs preferred method for reading in UTC time string 
                If TimeString IsNot Nothing Then
                    If TimeString.Length > 0 Then
                        ' The "u" pattern needs the space between date and time and the trailing
                        ' Z. AllowWhiteSpaces only lets extra spaces through, and parsing does not
                        ' shift the clock time.
                        If DateTime.TryParseExact(TimeString, "u", _
                                                  System.Globalization.CultureInfo.InvariantCulture, _
                                                  System.Globalization.DateTimeStyles.AllowWhiteSpaces, _
                                                  tStamp) Then
                            ' SpecifyKind only relabels the value as Utc, so the time read from
                            ' the string is kept unchanged.
                            UtcTimeStamp = DateTime.SpecifyKind(tStamp, DateTimeKind.Utc)
                            TryParseUtcTimeString = True  'we have a good value
                        End If
                    End If
                End If

            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try

        End Function


    End Module

End Namespace
