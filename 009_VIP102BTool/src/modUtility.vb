' Shared helpers for a Windows Forms tool that check and normalize user-entered text for device
' settings: IPv4 addresses, subnets and masks, multicast groups, ports, host names, MAC addresses,
' DTMF strings, time zones, MQTT topics and SNMP communities. Whole-string checks (the All... and
' Valid... functions) pair with per-keystroke filters (the Allow..._Only subs), which set a ByRef
' key code to 0 to reject a typed character. Several filters call the same character test as their
' whole-string twin, so typing and final validation agree. Conversion helpers reformat MACs, IPs,
' booleans, time offsets and hex strings, and combo-box helpers select items by value. Most
' routines catch exceptions, write them to Trace and return a fallback value instead of throwing.
Imports VoipDeviceInfo

Module modUtility
    ''' <summary>
    ''' Result category that ValidNetAddress reports through its ByRef argument; None is set at the
    ''' start and stays in place whenever the string is rejected.
    ''' </summary>
    Public Enum IPHOST_TYPE
        None
        IPAddr
        HostName
    End Enum
    ''' <summary>
    ''' Printable ASCII bounds used by the key filters: codes outside 32..126, such as Backspace
    ''' (8), pass through untouched so editing keys keep working, and AllSIPChars rejects any
    ''' character outside this range.
    ''' </summary>
    Public Const FIRST_PRINT_ASCII As Integer = 32
    Public Const LAST_PRINT_ASCII As Integer = 126
    ''' <summary>
    ''' Together with MAC_LENGTH these describe a dash-separated MAC such as 00-1A-2B-3C-4D-5E: six
    ''' two-digit groups plus five separators give 6*2+5 = 17 characters, which ValidMacNum checks
    ''' first.
    ''' </summary>
    Public Const MAC_SEGMENTS As Integer = 6
    Public Const MAC_LENGTH As Integer = 17
    ''' <summary>
    ''' Turns a bare hex fragment of 3 to 12 characters into dash-grouped form, so a partial MAC can
    ''' be compared with dash-separated values; null input, shorter or longer input, or input with
    ''' non-hex characters is returned unchanged, and so is the input if an exception occurs.
    ''' </summary>
    Public Function AdjustMacForSearch(str As String) As String
        Dim newMac As String
        Try
            newMac = str
            ' The AndAlso keeps str.Length from being read when str is Nothing, and the length
            ' floor of 3 also means AllHexDigits never sees an empty string, which it would
            ' accept.
            If (Not str Is Nothing AndAlso (str.Length >= 3 And str.Length <= 12)) Then
                If AllHexDigits(str) Then
                    Dim i As Integer
                    Dim intermediateStr As New System.Text.StringBuilder(20)

                    ' A dash follows every second character except the last, so "1A2B3" becomes
                    ' "1A-2B-3" and "1a2b3c" becomes "1a-2b-3c" with no trailing dash; letter case
                    ' is kept as typed.
                    For i = 1 To str.Length
                        intermediateStr.Append(Mid(str, i, 1))
                        If i < str.Length AndAlso i Mod 2 = 0 Then
                            intermediateStr.Append("-")
                        End If
                    Next i

                    newMac = intermediateStr.ToString
                End If
            End If

            Return newMac

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return str
        End Try
    End Function
    ''' <summary>
    ''' Returns True when every character is an ASCII letter or digit, tested after upper-casing so
    ''' a-z pass too; an empty or null string gives True because Len returns 0 and the loop never
    ''' runs.
    ''' </summary>
    Public Function AllAlphanumeric(ByVal myStr As String) As Boolean

        Try
            Dim i As Integer
            Dim MyChar As Char
            Dim tmpResult As Boolean

            tmpResult = True
            If Len(myStr) > 0 Then
                For i = 1 To Len(myStr)
                    MyChar = UCase(GetChar(myStr, i))
                    If Not ((MyChar >= "0" And MyChar <= "9") Or (MyChar >= "A" And MyChar <= "Z")) Then
                        tmpResult = False
                        Exit For
                    End If
                Next i
            End If

            AllAlphanumeric = tmpResult
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' True when every character is 0-9. Empty or null input is also True, so callers that need at
    ''' least one digit check the length first, as ValidPort, ValidSubnet and ValidCID do.
    ''' </summary>
    Public Function AllDigits(ByVal myStr As String) As Boolean

        Try
            Dim i As Integer
            Dim MyChar As Char
            Dim tmpResult As Boolean

            tmpResult = True
            If Len(myStr) > 0 Then
                For i = 1 To Len(myStr)
                    MyChar = GetChar(myStr, i)
                    If MyChar < "0" Or MyChar > "9" Then
                        tmpResult = False
                        Exit For
                    End If
                Next i
            End If

            AllDigits = tmpResult
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Accepts 0-9, * and #, and a comma only when AllowCommas is set; for example "12*#," passes
    ''' with AllowCommas True and stops at the comma otherwise. Empty input gives True.
    ''' </summary>
    Public Function AllDTMFDigits(ByVal myStr As String, ByVal AllowCommas As Boolean) As Boolean

        Try
            Dim i As Integer
            Dim MyChar As Char
            Dim tmpResult As Boolean

            tmpResult = True
            If Len(myStr) > 0 Then
                For i = 1 To Len(myStr)
                    MyChar = UCase(GetChar(myStr, i))
                    If Not ((MyChar >= "0" And MyChar <= "9") Or (MyChar = "*") Or (MyChar = "#")) And _
                       Not (AllowCommas AndAlso (MyChar = ",")) Then
                        tmpResult = False
                        Exit For
                    End If
                Next i
            End If

            AllDTMFDigits = tmpResult
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Case-insensitive hex test: "0a1F" passes and "0G" stops at G. Empty input gives True, which
    ''' AdjustMacForSearch and ValidMacNum avoid by checking length first.
    ''' </summary>
    Public Function AllHexDigits(ByVal myStr As String) As Boolean

        Try
            Dim i As Integer
            Dim MyChar As Char
            Dim tmpResult As Boolean

            tmpResult = True
            If Len(myStr) > 0 Then
                For i = 1 To Len(myStr)
                    MyChar = UCase(GetChar(myStr, i))
                    If Not ((MyChar >= "0" And MyChar <= "9") Or (MyChar >= "A" And MyChar <= "F")) Then
                        tmpResult = False
                        Exit For
                    End If
                Next i
            End If

            AllHexDigits = tmpResult
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Applies Valid_HostName_Char to each character, the same test Allow_HostNameChars_Only uses
    ''' per key. AllowFull admits dots and AllowUnderscores admits underscores in any position;
    ''' placement rules such as leading hyphens are left to ValidHostNameSection. Empty input gives
    ''' True.
    ''' </summary>
    Public Function AllHostNameChars(ByVal myStr As String, ByVal AllowFull As Boolean, Optional AllowUnderscores As Boolean = False) As Boolean

        Try
            Dim i As Integer
            Dim tmpResult As Boolean

            tmpResult = True
            If Len(myStr) > 0 Then
                For i = 1 To Len(myStr)
                    If Not Valid_HostName_Char(GetChar(myStr, i), AllowFull, AllowUnderscores) Then
                        tmpResult = False
                        Exit For
                    End If
                Next i
            End If

            Return tmpResult

        Catch ex As Exception
            AllHostNameChars = False
            Trace.WriteLine(ex.ToString)
        End Try

    End Function
    ''' <summary>
    ''' Only digits and dots are allowed, with no check of group count, order or value, so "1..999."
    ''' passes; ValidIPString does the full address check.
    ''' </summary>
    Public Function AllIPDigits(ByVal myStr As String) As Boolean

        Try
            Dim i As Integer
            Dim MyChar As Char
            Dim tmpResult As Boolean

            tmpResult = True
            If Len(myStr) > 0 Then
                For i = 1 To Len(myStr)
                    MyChar = GetChar(myStr, i)
                    If (MyChar < "0" Or MyChar > "9") And Not (MyChar = ".") Then
                        tmpResult = False
                        Exit For
                    End If
                Next i
            End If

            AllIPDigits = tmpResult
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Uses the dash separator of the tool format.
    ''' </summary>
    Public Function AllMacChars(myStr As String) As Boolean

        Return AllMacChars(myStr, False)

    End Function
    ''' <summary>
    ''' ForDevice changes the only accepted separator from dash to colon, the same two forms
    ''' FixMacForBox and FixMacForTool convert between. A string that mixes both, such as
    ''' "00:1A-2B", fails in either mode, and only the character set is checked, not grouping or
    ''' length.
    ''' </summary>
    Public Function AllMacChars(myStr As String, ForDevice As Boolean) As Boolean

        Try
            Dim i As Integer
            Dim MyChar As Char
            Dim tmpResult As Boolean
            Dim SeparatorChar As Char

            tmpResult = True
            If ForDevice = True Then
                SeparatorChar = ":"
            Else
                SeparatorChar = "-"
            End If
            If Len(myStr) > 0 Then
                For i = 1 To Len(myStr)
                    MyChar = UCase(GetChar(myStr, i))
                    If Not ((MyChar >= "0" And MyChar <= "9") Or (MyChar >= "A" And MyChar <= "F") Or (MyChar = SeparatorChar)) Then
                        tmpResult = False
                        Exit For
                    End If
                Next i
            End If

            AllMacChars = tmpResult
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' \A and \z anchor the pattern to the whole string, so every character must be a letter,
    ''' digit, slash, underscore or hyphen (the hyphen is literal because it ends the class). The *
    ''' quantifier lets an empty string match, and a null argument makes Match throw, which the
    ''' handler turns into False.
    ''' </summary>
    Public Function AllMQTTTopicChars(str As String) As Boolean

        Try
            Dim regex As Text.RegularExpressions.Regex
            regex = New Text.RegularExpressions.Regex("\A[0-9A-Za-z/_-]*\z")
            Return regex.Match(str).Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Accepts any printable ASCII character, codes 32 to 126 with space included, and rejects @
    ''' unless AllowFull is set; for example "alice@host" passes only with AllowFull True, and a tab
    ''' or accented letter always fails.
    ''' </summary>
    Public Function AllSIPChars(ByVal myStr As String, ByVal AllowFull As Boolean) As Boolean

        Try
            Dim i As Integer
            Dim iAsc As Integer
            Dim MyChar As Char
            Dim tmpResult As Boolean

            tmpResult = True
            If Len(myStr) > 0 Then
                For i = 1 To Len(myStr)
                    MyChar = GetChar(myStr, i)
                    ' AscW gives the UTF-16 code unit, so any character beyond ASCII is above 126
                    ' and rejected.
                    iAsc = AscW(MyChar)
                    If iAsc < FIRST_PRINT_ASCII OrElse iAsc > LAST_PRINT_ASCII OrElse
                                            ((Not AllowFull) AndAlso (MyChar = "@")) Then
                        tmpResult = False
                        Exit For
                    End If
                Next i
            End If

            AllSIPChars = tmpResult
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same per-character loop as AllHostNameChars, delegating to Valid_SNMP_Community_Char so
    ''' letters, digits, hyphen, underscore and dot pass. Empty input gives True.
    ''' </summary>
    Public Function All_SNMP_Community_Chars(myStr As String) As Boolean

        Try
            Dim i As Integer
            Dim tmpResult As Boolean

            tmpResult = True
            If Len(myStr) > 0 Then
                For i = 1 To Len(myStr)
                    If Not Valid_SNMP_Community_Char(GetChar(myStr, i)) Then
                        tmpResult = False
                        Exit For
                    End If
                Next i
            End If

            Return tmpResult

        Catch ex As Exception
            All_SNMP_Community_Chars = False
            Trace.WriteLine(ex.ToString)
        End Try

    End Function
    ''' <summary>
    ''' Same anchored pattern as AllMQTTTopicChars with + added, so "America/New_York" and
    ''' "Etc/GMT+5" pass while a space or colon fails; an empty string matches and null input gives
    ''' False through the handler.
    ''' </summary>
    Public Function AllTimeZoneChars(str As String) As Boolean

        Try
            Dim regex As Text.RegularExpressions.Regex
            regex = New Text.RegularExpressions.Regex("\A[0-9A-Za-z/_+-]*\z")
            Return regex.Match(str).Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Same rule as AllIPDigits: digits and dots in any arrangement, with empty input giving True.
    ''' </summary>
    Public Function AllVersionChars(ByVal myStr As String) As Boolean

        Try
            Dim i As Integer
            Dim MyChar As Char
            Dim tmpResult As Boolean

            tmpResult = True
            If Len(myStr) > 0 Then
                For i = 1 To Len(myStr)
                    MyChar = GetChar(myStr, i)
                    If (MyChar < "0" Or MyChar > "9") And Not (MyChar = ".") Then
                        tmpResult = False
                        Exit For
                    End If
                Next i
            End If

            AllVersionChars = tmpResult
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Key filter for keypress handlers: a printable key that is not a letter or digit has KeyAscii
    ''' set to 0 to mark it as rejected, while codes below 32 or above 126 are left alone so control
    ''' keys such as Backspace still work.
    ''' </summary>
    Public Sub Allow_Alphanumeric_Only(ByRef KeyAscii As Integer)

        Try
            Dim myChar As Char

            If (KeyAscii >= FIRST_PRINT_ASCII) And (KeyAscii <= LAST_PRINT_ASCII) Then
                myChar = UCase(ChrW(KeyAscii))
                If Not ((myChar >= "0" And myChar <= "9") Or _
                   (myChar >= "A" And myChar <= "Z")) Then
                    KeyAscii = 0
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Digits only; unlike the alphanumeric filter no upper-casing is needed, so 'a' (97) becomes 0
    ''' and '5' (53) is kept.
    ''' </summary>
    Public Sub Allow_Digits_Only(ByRef KeyAscii As Integer)

        Try
            Dim myChar As Char

            If (KeyAscii >= FIRST_PRINT_ASCII) And (KeyAscii <= LAST_PRINT_ASCII) Then
                myChar = ChrW(KeyAscii)
                If (myChar < "0" Or myChar > "9") Then
                    KeyAscii = 0
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Mirrors AllDTMFDigits for a single key, so typed input and the final whole-string check
    ''' accept the same characters, including the optional comma.
    ''' </summary>
    Public Sub Allow_DTMFChars_Only(ByRef KeyAscii As Integer, ByVal AllowCommas As Boolean)

        Try
            Dim myChar As Char

            If (KeyAscii >= FIRST_PRINT_ASCII) And (KeyAscii <= LAST_PRINT_ASCII) Then
                myChar = UCase(ChrW(KeyAscii))
                If Not ((myChar >= "0" And myChar <= "9") Or _
                    (myChar = "*") Or (myChar = "#")) And _
                  Not (AllowCommas AndAlso (myChar = ",")) Then
                    KeyAscii = 0
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Hex digits in either case are kept: 'g' (103) becomes 0 while 'f' (102) is upper-cased only
    ''' for the test and left as typed.
    ''' </summary>
    Public Sub Allow_HexDigits_Only(ByRef KeyAscii As Integer)

        Try
            Dim myChar As Char

            If (KeyAscii >= FIRST_PRINT_ASCII) And (KeyAscii <= LAST_PRINT_ASCII) Then
                myChar = UCase(ChrW(KeyAscii))
                If Not ((myChar >= "0" And myChar <= "9") Or _
                   (myChar >= "A" And myChar <= "F")) Then
                    KeyAscii = 0
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Uses Valid_HostName_Char, the test AllHostNameChars applies, so a dot is kept only with
    ''' AllowFull and an underscore only with AllowUnderscores.
    ''' </summary>
    Public Sub Allow_HostNameChars_Only(ByRef KeyAscii As Integer, ByVal AllowFull As Boolean, Optional AllowUnderscores As Boolean = False)

        Try
            If (KeyAscii >= FIRST_PRINT_ASCII) AndAlso (KeyAscii <= LAST_PRINT_ASCII) Then
                If Not (Valid_HostName_Char(ChrW(KeyAscii), AllowFull, AllowUnderscores)) Then
                    KeyAscii = 0
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Digits and dots only, the key-level twin of AllIPDigits.
    ''' </summary>
    Public Sub Allow_IPDigits_Only(ByRef KeyAscii As Integer)

        Try
            Dim myChar As Char

            If (KeyAscii >= FIRST_PRINT_ASCII) And (KeyAscii <= LAST_PRINT_ASCII) Then
                myChar = ChrW(KeyAscii)
                If (myChar < "0" Or myChar > "9") And Not (myChar = ".") Then
                    KeyAscii = 0
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' The separator is chosen the same way as in AllMacChars: ':' is kept only in device format
    ''' and '-' only in tool format, so typing the other separator is blocked.
    ''' </summary>
    Public Sub Allow_MacChars_Only(ByRef KeyAscii As Integer, ForDevice As Boolean)

        Try
            Dim myChar As Char
            Dim SeparatorChar As Char

            If ForDevice Then
                SeparatorChar = ":"
            Else
                SeparatorChar = "-"
            End If
            If (KeyAscii >= FIRST_PRINT_ASCII) AndAlso (KeyAscii <= LAST_PRINT_ASCII) Then
                myChar = UCase(ChrW(KeyAscii))
                If Not ((myChar >= "0" And myChar <= "9") Or _
                   (myChar >= "A" And myChar <= "F") Or _
                   (myChar = SeparatorChar)) Then
                    KeyAscii = 0
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Runs AllMQTTTopicChars on a one-character string, so the key rule always matches the
    ''' whole-string regex.
    ''' </summary>
    Public Sub Allow_MQTT_Topic_Only(ByRef KeyAscii As Integer)

        Try
            If (KeyAscii >= FIRST_PRINT_ASCII) AndAlso (KeyAscii <= LAST_PRINT_ASCII) Then
                If Not (AllMQTTTopicChars(ChrW(KeyAscii).ToString)) Then
                    KeyAscii = 0
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' The only key this can reject is @, and only when AllowFull is False; every other printable
    ''' key is kept, and non-printable codes pass through as in the other filters.
    ''' </summary>
    Public Sub Allow_SIP_Chars_Only(ByRef KeyAscii As Integer, ByVal AllowFull As Boolean)

        Try
            If (KeyAscii >= FIRST_PRINT_ASCII) AndAlso (KeyAscii <= LAST_PRINT_ASCII) Then
                If (Not AllowFull) AndAlso (ChrW(KeyAscii) = "@") Then
                    KeyAscii = 0
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Delegates to Valid_SNMP_Community_Char so typing and All_SNMP_Community_Chars accept the
    ''' same set.
    ''' </summary>
    Public Sub Allow_SNMP_Community_Only(ByRef KeyAscii As Integer)

        Try
            If (KeyAscii >= FIRST_PRINT_ASCII) AndAlso (KeyAscii <= LAST_PRINT_ASCII) Then
                If (Not Valid_SNMP_Community_Char(ChrW(KeyAscii))) Then
                    KeyAscii = 0
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Wraps AllTimeZoneChars on a one-character string, the same way Allow_MQTT_Topic_Only wraps
    ''' the topic check.
    ''' </summary>
    Public Sub Allow_TimeZoneChars_Only(ByRef KeyAscii As Integer)

        Try
            If (KeyAscii >= FIRST_PRINT_ASCII) AndAlso (KeyAscii <= LAST_PRINT_ASCII) Then
                If Not (AllTimeZoneChars(ChrW(KeyAscii).ToString)) Then
                    KeyAscii = 0
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Blocks only commas and double quotes, the two characters FixStringForTool strips; every
    ''' other printable key is kept.
    ''' </summary>
    Public Sub Allow_ToolString_Only(ByRef KeyAscii As Integer)

        Try
            Dim myChar As Char     'used to store character

            If (KeyAscii >= FIRST_PRINT_ASCII) AndAlso (KeyAscii <= LAST_PRINT_ASCII) Then
                myChar = UCase(ChrW(KeyAscii))
                If (myChar = ",") Or (myChar = """") Then
                    KeyAscii = 0
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Encodes True as "1" and False as "0", the exact strings StringToBool reads back.
    ''' </summary>
    Public Function BoolToString(ByVal ourBool As Boolean) As String

        If ourBool Then
            Return "1"
        Else
            Return "0"
        End If
    End Function
    ''' <summary>
    ''' Strict default: only the exact text "1" gives True.
    ''' </summary>
    Public Function StringToBool(ByVal ourStr As String) As Boolean
        Return StringToBool(ourStr, False)
    End Function
    ''' <summary>
    ''' PreferTrue picks which way unknown text falls: with PreferTrue only "0" is False, so "",
    ''' "yes" or Nothing give True; without it only "1" is True. The comparison is exact, so " 1"
    ''' counts as unknown text.
    ''' </summary>
    Public Function StringToBool(ourStr As String, PreferTrue As Boolean) As Boolean

        If PreferTrue Then
            If ourStr = "0" Then
                Return False
            Else
                Return True
            End If
        Else
            If ourStr = "1" Then
                Return True
            Else
                Return False
            End If
        End If

    End Function
    ''' <summary>
    ''' Converts a GDI+ bitmap to a WPF BitmapImage by encoding it as PNG into memory and decoding
    ''' it again; a null input returns Nothing, and any encoding or decoding failure is traced and
    ''' also returns Nothing.
    ''' </summary>
    Public Function ConvertToBitmapImage(dImg As System.Drawing.Bitmap) As System.Windows.Media.Imaging.BitmapImage

        Dim tmpStrm As IO.MemoryStream = Nothing
        Dim bmImg As System.Windows.Media.Imaging.BitmapImage = Nothing
        Try
            If Not dImg Is Nothing Then
                tmpStrm = New IO.MemoryStream
                dImg.Save(tmpStrm, Drawing.Imaging.ImageFormat.Png)
                tmpStrm.Position = 0
                bmImg = New System.Windows.Media.Imaging.BitmapImage
                bmImg.BeginInit()
                ' The decoder gets its own stream made from a copy of the bytes, and OnLoad makes
                ' EndInit read the image fully, so the result does not depend on tmpStrm, which
                ' the Finally block disposes.
                bmImg.StreamSource = New IO.MemoryStream(tmpStrm.ToArray)
                bmImg.CacheOption = System.Windows.Media.Imaging.BitmapCacheOption.OnLoad
                bmImg.EndInit()
            End If
            Return bmImg
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Nothing
        Finally
            If Not tmpStrm Is Nothing Then
                tmpStrm.Dispose()
                tmpStrm = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Clamps ItemValue into MinValue..MaxValue: with bounds 0..59, 70 gives 59 and -5 gives 0. If
    ''' the bounds are reversed (MinValue &gt; MaxValue), the value is returned unchanged.
    ''' </summary>
    Public Function EnforceRangeValue(ItemValue As Integer, MinValue As Integer, MaxValue As Integer) As Integer

        Dim tmpVal As Integer

        tmpVal = ItemValue
        If MinValue <= MaxValue Then
            If ItemValue < MinValue Then
                tmpVal = MinValue
            ElseIf ItemValue > MaxValue Then
                tmpVal = MaxValue
            End If
        End If
        Return tmpVal
    End Function
    ''' <summary>
    ''' Splits a fully qualified name at its first dot: "pc1.example.com" gives HostName "pc1" and
    ''' DomainName "example.com", and a name with no dot is all host. Both outputs are cleared
    ''' first, so a False result leaves them empty, and blank input returns True with both empty.
    ''' </summary>
    Public Function ExtractHostParts(ByVal FullName As String, _
                                     ByRef HostName As String, ByRef DomainName As String) As Boolean

        Try
            Dim DotPos As Integer
            Dim tmpResult As Boolean

            tmpResult = True
            HostName = ""
            DomainName = ""
            FullName = Trim(FullName)
            If Len(FullName) > 0 Then
                DotPos = InStr(FullName, ".")
                ' A leading or trailing dot, as in ".example" or "pc1.", gives False. Only the
                ' first dot is examined, so "pc1..com" passes with DomainName ".com".
                If DotPos = 1 Or DotPos = FullName.Length Then
                    tmpResult = False
                ElseIf DotPos = 0 Then
                    HostName = FullName
                Else
                    HostName = Mid(FullName, 1, DotPos - 1)
                    DomainName = Mid(FullName, DotPos + 1)
                End If
            End If

            Return tmpResult
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function
    Public Function FixIP(ByVal IPAddr As String) As String

        Try
            Dim OctetCount As Integer
            Dim DotPos As Integer
            Dim tmpStr As String
            Dim Octet As String
            Dim tmpIPAddr As String

            tmpIPAddr = ""
            Octet = IPAddr
            For OctetCount = 1 To 4
                If OctetCount = 4 Then
                    tmpStr = Octet
                Else
                    ' For the first three parts the text before the next dot is taken and the rest
                    ' kept for the following pass; the fourth pass uses whatever remains.
                    DotPos = InStr(1, Octet, ".")
                    tmpStr = Mid(Octet, 1, DotPos - 1)
                    Octet = Mid(Octet, DotPos + 1)
                End If
                ' CInt parses the part and the assignment turns the number back into text;
                ' non-numeric text throws and falls to the handler.
                tmpStr = CInt(tmpStr)
                tmpIPAddr = tmpIPAddr & tmpStr
                If OctetCount <> 4 Then
                    tmpIPAddr = tmpIPAddr & "."
                End If
            Next    'OctetCount
            Return tmpIPAddr
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return IPAddr
        End Try
    End Function
    ''' <summary>
    ''' Converts tool format to device format: dashes become colons and letters are upper-cased, so
    ''' "00-1a-2b-3c-4d-5e" becomes "00:1A:2B:3C:4D:5E".
    ''' </summary>
    Public Function FixMacForBox(ByVal MacNum As String) As String

        Try
            MacNum = UCase(Replace(MacNum, "-", ":"))
            Return MacNum
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return MacNum
        End Try

    End Function
    ''' <summary>
    ''' The reverse of FixMacForBox: colons become dashes and letters are upper-cased.
    ''' </summary>
    Public Function FixMacForTool(ByVal MacNum As String) As String

        Try
            MacNum = UCase(Replace(MacNum, ":", "-"))
            Return MacNum
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return MacNum
        End Try

    End Function
    ''' <summary>
    ''' Removes every comma and double quote, then collapses runs of spaces and trims, so ' a,  "b"
    ''' ' becomes "a b". These are the characters Allow_ToolString_Only blocks at the keyboard.
    ''' </summary>
    Public Function FixStringForTool(ByVal ourString As String) As String

        Try
            Return Trim(removeSpace(Replace(Replace(ourString, ",", ""), """", "")))
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return ourString
        End Try
    End Function
    ''' <summary>
    ''' Formats an offset in minutes as a signed hours:minutes string: -330 gives "-05:30", 90 gives
    ''' "+01:30", and 0 gives "00:00" with no sign. If formatting throws, the number itself is
    ''' returned as text.
    ''' </summary>
    Public Function FormatTimeOffset(TimeOffset As Integer) As String

        Try
            Dim tmpStr As String = ""
            Dim Offset As Integer, Hours As Integer, Minutes As Integer

            ' Hours and minutes come from the absolute value, so the sign is applied once to the
            ' whole string instead of to each part.
            Offset = Math.Abs(TimeOffset)
            Hours = Offset \ (60)
            Minutes = Offset Mod (60)
            tmpStr = LeadingZeros(Hours, 2) & ":" & LeadingZeros(Minutes, 2)
            If (TimeOffset > 0) Then
                tmpStr = "+" & tmpStr
            ElseIf TimeOffset < 0 Then
                tmpStr = "-" & tmpStr
            End If
            Return tmpStr
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return TimeOffset
        End Try

    End Function

    ''' <summary>
    ''' Parses hex text into bytes, returns the byte count and replaces ResultArray. Empty input
    ''' returns 0 and leaves ResultArray untouched; a non-hex pair throws, which sets ResultArray to
    ''' Nothing and returns 0.
    ''' </summary>
    Public Function HexStringToByteArray(HexStr As String, ByRef ResultArray() As Byte) As Integer

        Dim ByteCount As Integer
        Try
            Dim i As Integer
            Dim HexByte As String

            ByteCount = 0
            If Len(HexStr) > 0 Then
                ' An odd length gets a leading zero, so "ABC" is read as "0ABC" and yields 0x0A,
                ' 0xBC with a count of 2.
                If Len(HexStr) Mod (2) <> 0 Then
                    HexStr = "0" & HexStr
                End If
                ByteCount = Len(HexStr) \ (2)
                ReDim ResultArray((ByteCount - 1))
                For i = 0 To ByteCount - 1
                    ' Pair i covers 1-based characters 2i+1 and 2i+2; Convert.ToByte with base 16
                    ' accepts the "0x" prefix.
                    HexByte = "0x" & Mid(HexStr, i * 2 + 1, 2)
                    ResultArray(i) = Convert.ToByte(HexByte, 16)
                Next i
            End If
            Return ByteCount

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ResultArray = Nothing
            ByteCount = 0
            Return ByteCount
        End Try
    End Function
    ''' <summary>
    ''' Unlike AllDigits, the + quantifier needs at least one digit, so an empty string is False;
    ''' null input makes Match throw and gives False.
    ''' </summary>
    Public Function IsDigitString(str As String) As Boolean

        Try
            Dim regex As Text.RegularExpressions.Regex
            regex = New Text.RegularExpressions.Regex("\A[0-9]+\z")
            Return regex.Match(str).Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' One optional leading minus, then one or more digits: "-12" and "007" pass, while "+5", "-"
    ''' and "1.0" fail. There is no range check, so text too large for an Integer still passes.
    ''' </summary>
    Public Function IsIntString(str As String) As Boolean

        Try
            Dim regex As Text.RegularExpressions.Regex
            regex = New Text.RegularExpressions.Regex("\A[-]?[0-9]+\z")
            Return regex.Match(str).Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Pads on the left with zeros, then keeps the rightmost numChars characters: ("7", 2) gives
    ''' "07" and ("123", 2) gives "23", so longer input loses its leftmost characters.
    ''' </summary>
    Public Function LeadingZeros(ByVal ourStr As String, ByVal numChars As Byte) As String

        Try
            Return Right(New String("0", numChars) & ourStr, numChars)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return ourStr
        End Try
    End Function
    ''' <summary>
    ''' Sets a DateTimePicker from a four-digit "HHMM" string, falling back to DefaultTime when
    ''' TimeValue is unusable. The first candidate that passes sets the picker to that time today
    ''' and checks it. The result is False whenever any attempt failed, so a bad TimeValue with a
    ''' good default still sets the picker but returns False, and if both fail the picker is not
    ''' changed.
    ''' </summary>
    Public Function LoadTimeField(TimeValue As String, DefaultTime As String, _
                                  ByRef dtpTime As DateTimePicker) As Boolean

        Dim i As Integer
        Dim NewTime As DateTime
        Dim HourVal As Integer, MinVal As Integer
        Dim HourMinStr As String
        Dim UseableData As Boolean
        Dim tmpResult As Boolean

        Try
            tmpResult = True
            For i = 1 To 2
                Try
                    HourMinStr = If(i = 1, TimeValue, DefaultTime) 'note, in security mode, some fields are set to nothing
                    If String.IsNullOrWhiteSpace(HourMinStr) Then
                        tmpResult = False
                    Else
                        HourMinStr = Trim(HourMinStr)
                        ' A candidate must be exactly four digits after trimming, with hours 0-23
                        ' and minutes 0-59: "0930" passes, while "930", "09:30" and "2460" fail.
                        If HourMinStr.Length <> 4 Then
                            tmpResult = False
                        ElseIf Not (IsDigitString(HourMinStr)) Then
                            tmpResult = False
                        Else
                            ' Mid returns text and the assignments convert it, so "0930" gives
                            ' HourVal 9 and MinVal 30.
                            HourVal = Mid(HourMinStr, 1, 2)
                            MinVal = Mid(HourMinStr, 3, 2)
                            If HourVal > 23 Or MinVal > 59 Then
                                tmpResult = False
                            Else
                                ' Built from today's date at midnight plus the hours and minutes,
                                ' so only the time of day carries information.
                                NewTime = DateTime.Now.Date
                                NewTime = DateAdd(DateInterval.Hour, HourVal, NewTime)
                                NewTime = DateAdd(DateInterval.Minute, MinVal, NewTime)
                                dtpTime.Checked = True
                                dtpTime.Value = NewTime

                                UseableData = True
                            End If
                        End If
                    End If
                Catch ex As Exception
                    tmpResult = False
                    Trace.WriteLine(ex.ToString)
                End Try
                ' UseableData is only ever set to True, so the loop stops after the first
                ' candidate that loaded.
                If UseableData Then
                    Exit For
                End If
            Next i  'if we get to here with the new time selection, we are good
            Return tmpResult

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Waits until the clsTimer started here reports an Elapsed value of at least Num, sleeping one
    ''' millisecond per pass and calling Application.DoEvents so pending window messages are handled
    ''' during the wait. Because of DoEvents, other event handlers can run before this sub returns;
    ''' a Num of zero or less returns at once because the local Now starts at 0.
    ''' </summary>
    Public Sub milliseconds(ByVal Num As Integer)
        Dim myTimer As clsTimer
        Dim Now As Integer
        Try
            myTimer = New clsTimer
            myTimer.StartTimer()
            Do While Now < Num
                Threading.Thread.Sleep(1)
                Application.DoEvents()
                Now = myTimer.Elapsed
            Loop
            myTimer = Nothing

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Trims the ends and collapses each run of inner spaces to one by cutting at the first space,
    ''' keeping the word before it and trimming what follows: "a   b  c" becomes "a b c". Null or
    ''' empty input gives "".
    ''' </summary>
    Public Function removeSpace(ByVal ourString As String) As String
        Dim remString As String
        Dim spString As String
        Dim tmpStr As String
        Dim tmpDone As Boolean
        Dim spPos As Integer
        Try
            remString = ""
            spString = ""
            tmpStr = Trim(ourString)
            tmpDone = False
            If Len(tmpStr) > 0 Then
                Do While Not tmpDone
                    spPos = InStr(1, tmpStr, " ")
                    If spPos = 0 Then
                        remString = remString & tmpStr
                        tmpDone = True
                    Else
                        spString = Mid(tmpStr, 1, spPos - 1)
                        remString = remString & spString & " "
                        ' Trimming the remainder removes the rest of a run of spaces before the
                        ' next search, so each gap adds only one space.
                        tmpStr = Trim(Mid(tmpStr, spPos + 1))
                    End If
                Loop
            End If
            Return Trim(remString)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return ourString
        End Try
    End Function
    ''' <summary>
    ''' Convenience overload that discards the index found.
    ''' </summary>
    Public Function SelectComboByValue(ByRef cbo1 As ComboBox, ByVal ItemValue As Integer) As Boolean
        Dim i As Integer
        Try
            SelectComboByValue = SelectComboByValue(cbo1, ItemValue, i)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Selects the first item whose clsItemForList ItemVal equals ItemValue and reports its index;
    ''' with no match SelIndex is -1 and the current selection is left as it was. Every item checked
    ''' must be a clsItemForList, because the CType of any other item throws and the handler returns
    ''' False.
    ''' </summary>
    Public Function SelectComboByValue(ByRef cbo1 As ComboBox, ByVal ItemValue As Integer, ByRef SelIndex As Integer) As Boolean

        Try
            Dim i As Integer     'used for index to list box
            Dim myFlag As Boolean

            myFlag = False
            SelIndex = -1           'default to no selection
            If cbo1.Items.Count > 0 Then
                For i = 0 To cbo1.Items.Count - 1       'loop through all items
                    If ItemValue = CType(cbo1.Items(i), clsItemForList).ItemVal Then
                        cbo1.SelectedIndex = i        'If this item selected sought value, then select this item
                        SelIndex = i
                        myFlag = True
                        Exit For        'if value found, exit sub
                    End If
                Next 'i
            End If

            Return myFlag
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Selects IndexToSelect when it lies within the item list and returns True; an index out of
    ''' range clears the selection to -1. Every other path, including an empty list, reaches the end
    ''' with no Return and yields False, the default Boolean value.
    ''' </summary>
    Public Function SelectComboIndex(cbo As ComboBox, IndexToSelect As Integer) As Boolean

        Try
            If cbo.Items.Count > 0 Then
                If (IndexToSelect >= 0) And (IndexToSelect < cbo.Items.Count) Then
                    cbo.SelectedIndex = IndexToSelect
                    Return True
                Else
                    cbo.SelectedIndex = -1
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Convenience overload that discards the index found.
    ''' </summary>
    Public Function SelectStrComboByValue(ByRef cbo1 As ComboBox, ByVal ItemValue As String) As Boolean
        Dim i As Integer
        Try
            SelectStrComboByValue = SelectStrComboByValue(cbo1, ItemValue, i)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' String version of SelectComboByValue: items must be clsItemForStrList, and matching uses VB
    ''' string equality, which treats Nothing and "" as equal.
    ''' </summary>
    Public Function SelectStrComboByValue(ByRef cbo1 As ComboBox, ByVal ItemValue As String, ByRef SelIndex As Integer) As Boolean

        Try
            Dim i As Integer     'used for index to list box
            Dim myFlag As Boolean

            myFlag = False
            SelIndex = -1           'default to no selection
            If cbo1.Items.Count > 0 Then
                For i = 0 To cbo1.Items.Count - 1       'loop through all items
                    If ItemValue = CType(cbo1.Items(i), clsItemForStrList).ItemVal Then
                        cbo1.SelectedIndex = i        'If this item selected sought value, then select this item
                        SelIndex = i
                        myFlag = True
                        Exit For        'if value found, exit sub
                    End If
                Next 'i
            End If

            Return myFlag
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Convenience overload that discards the index found.
    ''' </summary>
    Public Function SelectComboValue(ByRef cbo1 As ComboBox, ByVal ItemValue As Integer) As Boolean
        Dim i As Integer
        Try
            SelectComboValue = SelectComboValue(cbo1, ItemValue, i)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Matches on each item's display text rather than a stored value: Val reads the leading number
    ''' from ToString, so an item shown as "15 sec" matches ItemValue 15, and an item with no
    ''' leading number reads as 0 and matches ItemValue 0.
    ''' </summary>
    Public Function SelectComboValue(ByRef cbo1 As ComboBox, ByVal ItemValue As Integer, ByRef SelIndex As Integer) As Boolean

        Try
            Dim i As Integer
            Dim myFlag As Boolean

            myFlag = False
            SelIndex = -1           'default to no selection
            If cbo1.Items.Count > 0 Then
                For i = 0 To cbo1.Items.Count - 1       'loop through all items
                    If ItemValue = Val(cbo1.Items(i).ToString) Then
                        cbo1.SelectedIndex = i        'If this item selected sought value, then select this item
                        SelIndex = i
                        myFlag = True
                        Exit For        'if value found, exit sub
                    End If
                Next 'i
            End If

            Return myFlag
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Cuts a string at its first NUL character: "abc" &amp; Chr(0) &amp; "xyz" gives "abc". A NUL
    ''' in the first position, null input and empty input all give "".
    ''' </summary>
    Public Function TrimToNull(ByVal SourceStr As String) As String

        Dim T As Integer
        Dim TmpRet As String

        TmpRet = ""
        If Not String.IsNullOrEmpty(SourceStr) Then
            T = InStr(SourceStr, Chr(0))      'terminating character
            If T = 0 Then
                TmpRet = SourceStr
            ElseIf (T > 1) Then
                TmpRet = Mid(SourceStr, 1, T - 1)    'everything up to the terminating character
            End If
        End If
        Return TmpRet
    End Function
    ''' <summary>
    ''' Checks the pattern ddd-ddd-dddd: the first two dash-separated parts must be exactly three
    ''' digits and the remainder exactly four. "123-456-7890" passes, while "123-4567-890",
    ''' "1234567890" and "123-456-7890-1" fail.
    ''' </summary>
    Public Function ValidCID(ByVal CIDStr As String) As Boolean

        Try
            Dim i As Integer
            Dim CIDPart As String
            Dim DashPos As Integer
            Dim OurCID As String
            Dim tmpOK As Boolean
            Dim tmpResult As Boolean

            tmpResult = False
            OurCID = CIDStr
            For i = 0 To 2
                CIDPart = ""
                tmpOK = False
                If i = 2 Then
                    CIDPart = OurCID
                Else
                    ' No dash, or a dash in the first position, leaves CIDPart empty, which fails
                    ' the length test below and ends the loop.
                    DashPos = InStr(OurCID, "-")
                    If DashPos > 1 Then
                        CIDPart = Mid(OurCID, 1, DashPos - 1)
                        OurCID = Mid(OurCID, DashPos + 1)
                    End If
                End If
                If ((i = 2) And (CIDPart.Length = 4)) Or _
                  ((i <> 2) And (CIDPart.Length = 3)) Then
                    If AllDigits(CIDPart) Then
                        tmpOK = True
                    End If
                End If
                If Not tmpOK Then
                    Exit For
                Else
                    If (i = 2) Then
                        tmpResult = True
                    End If
                End If
            Next i

            Return tmpResult
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Validates one dot-free label of a host or domain name and, on failure, puts a user-facing
    ''' sentence built from FieldDesc in ErrMsg. Checks run in order and stop at the first failure:
    ''' empty label, length limit, allowed characters, then no leading or trailing hyphen. ErrMsg is
    ''' not written when the label passes.
    ''' </summary>
    Public Function ValidHostNameSection(ByVal SecName As String, AddrStyle As DeviceEnums.AddrStyles, _
                                         IsDomainSec As Boolean, ByRef ErrMsg As String, _
                                         Optional FieldDesc As String = "", _
                                         Optional AllowUnderscores As Boolean = False) As Boolean

        Try
            Dim AnsiVal As String
            Dim HostnameRoutine As String
            Dim i As Integer
            Dim tmpResult As Boolean
            Dim MaxLength As Integer

            tmpResult = True
            If String.IsNullOrWhiteSpace(FieldDesc) Then
                ' Without a FieldDesc the message names "Domain Name" or "Host Name" according to
                ' IsDomainSec; a domain label produces text such as "A Domain Name section cannot
                ' contain more than 63 characters.".
                FieldDesc = If(IsDomainSec, "Domain Name", "Host Name")
            End If
            If Len(SecName) = 0 Then
                tmpResult = False
                ErrMsg = String.Format("The {0} that was entered is not valid.", FieldDesc)
                Return tmpResult
            Else
                If IsDomainSec Then
                    HostnameRoutine = String.Format("A {0} section ", FieldDesc)
                Else
                    HostnameRoutine = String.Format("The {0} ", FieldDesc)
                End If
                If tmpResult Then
                    MaxLength = If(AddrStyle = DeviceEnums.AddrStyles.ShortHost, 31, 63) 'Host name section is limited to 63 chars for all but Ipv4. And 31 for Ipv4
                    If Len(SecName) > MaxLength Then
                        tmpResult = False
                        ErrMsg = HostnameRoutine & "cannot contain more than " & MaxLength & " characters."
                    End If
                End If
                If tmpResult Then
                    'we need to check all of the characters
                    For i = 1 To Len(SecName)
                        AnsiVal = UCase(Mid(SecName, i, 1))
                        ' With AllowUnderscores an underscore is allowed only as the first
                        ' character and only when more characters follow: "_sip" passes, while
                        ' "a_b", "__x" and "_" fail. Without it an underscore reaches the general
                        ' test below and is rejected.
                        If (AnsiVal = "_") And AllowUnderscores Then
                            If i > 1 Then
                                tmpResult = False
                                ErrMsg = HostnameRoutine & "can only contain underscores as the first character."
                                Exit For
                            Else
                                If Len(SecName) = 1 Then
                                    tmpResult = False
                                    ErrMsg = HostnameRoutine & "must contain more than just underscore characters."
                                    Exit For
                                End If
                            End If
                        Else
                            ' The label was upper-cased a character at a time, so this single A-Z
                            ' range also accepts lowercase letters.
                            If Not ((AnsiVal >= "0" And AnsiVal <= "9") Or (AnsiVal >= "A" And AnsiVal <= "Z") Or (AnsiVal = "-")) Then
                                tmpResult = False
                                ErrMsg = HostnameRoutine & "can only contain alphanumeric (a-z, A-Z, 0-9) and hyphen ( - ) characters."
                                Exit For
                            End If
                        End If
                    Next i
                End If
                If tmpResult Then
                    'hyphens can not be the first character
                    AnsiVal = UCase(Mid(SecName, 1, 1))
                    If AnsiVal = "-" Then
                        tmpResult = False
                        ErrMsg = HostnameRoutine & "cannot begin with a hyphen character ( - )."
                    End If
                End If
                If tmpResult Then
                    'hyphens can not be the last character
                    AnsiVal = UCase(Mid(SecName, Len(SecName), 1))
                    If AnsiVal = "-" Then
                        tmpResult = False
                        ErrMsg = HostnameRoutine & "must end with an alphanumeric character (a-z, A-Z, 0-9)."
                    End If
                End If
            End If
            Return tmpResult
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Defaults to the restricted range check.
    ''' </summary>
    Public Function ValidIPString(IPAddr As String) As Boolean
        Return ValidIPString(IPAddr, False)
    End Function
    Public Function ValidIPString(IPAddr As String, FullRange As Boolean) As Boolean

        Try
            Dim i As Integer
            Dim octet As String
            Dim val As Integer
            Dim loRange As Integer
            Dim hiRange As Integer
            Dim ValidIP As Boolean
            Dim tmpOK As Boolean
            Dim ourOctets() As String
            Dim octetValue(3) As Integer

            ValidIP = False
            If ValidIPSyntax(IPAddr) Then
                ourOctets = Split(IPAddr, ".")
                If ourOctets.Length = 4 Then
                    'Check to ensure all numbers in each octet are valid, but do not do range checking yet
                    'we will begin by aallowing values in each octet to be from 0 to 255
                    For i = 1 To 4
                        tmpOK = False
                        octet = ourOctets(i - 1)
                        'make sure each octet has from 1 to 3 digits
                        If Not String.IsNullOrWhiteSpace(octet) AndAlso (octet.Length >= 1 And octet.Length <= 3) Then
                            If IsDigitString(octet) Then
                                loRange = 0                         'start out by allowing a full range of values
                                hiRange = 255
                                ' The octet is already known to be one to three digits, so the
                                ' conversion cannot fail and the value is at most 999, which the
                                ' range test catches.
                                val = octet
                                octetValue(i - 1) = val
                                'if we are not doing a full range check, then check IP ranges depending on whether or not we are at the first octet or last octet
                                If Not FullRange Then
                                    'if we are at the first octet, don't allow ip addresses to have a first octet = 0 or 224-255
                                    If (i = 1) Then
                                        loRange = 1             'do not allow first octet of 0
                                        hiRange = 223           'do not allow first octet of first octet to be set from 224 to 255
                                    ElseIf i = 4 Then
                                        ' The fourth-octet limits depend on the first three
                                        ' values, which is why each value is saved in octetValue
                                        ' as the loop runs.
                                        If (octetValue(0) = 1) And (octetValue(1) = 0) And (octetValue(2) = 0) Then
                                            'make sure it isn't 1.0.0.0
                                            loRange = 1
                                            hiRange = 255
                                        ElseIf (octetValue(0) = 223) And (octetValue(1) = 255) And (octetValue(2) = 255) Then
                                            loRange = 0
                                            hiRange = 254               'do not allow last octet of 255
                                        End If
                                    End If
                                End If
                                'The final octet range check
                                If (val >= loRange) And (val <= hiRange) Then
                                    If (i = 1) And (val = 127) Then
                                        tmpOK = False
                                    Else
                                        tmpOK = True
                                    End If
                                End If
                            End If
                        End If
                        If Not tmpOK Then
                            Exit For
                        Else
                            If i = 4 Then
                                ValidIP = True
                            End If
                        End If
                    Next i
                End If
            End If
            Return ValidIP
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Function
    Friend Function ValidIPSyntax(IPAddr As String) As Boolean

        Try
            Dim regex As Text.RegularExpressions.Regex
            regex = New Text.RegularExpressions.Regex("\A\d{1,3}\.\d{1,3}\.\d{1,3}\.\d{1,3}\z")
            Return regex.Match(IPAddr).Success
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Accepts only the 17-character dash form, case-insensitive, so "00-1a-2B-3C-4D-5E" passes
    ''' while the colon form or groups without leading zeros fail.
    ''' </summary>
    Public Function ValidMacNum(ByVal MacNum As String) As Boolean

        Try
            Dim i As Integer
            Dim MacByte As String
            Dim DashPos As Integer
            Dim tmpResult As Boolean

            tmpResult = False
            If Len(MacNum) = MAC_LENGTH Then
                For i = 1 To MAC_SEGMENTS
                    MacByte = ""
                    DashPos = InStr(1, MacNum, "-")
                    ' Each pass needs the next dash exactly at position 3; the two characters
                    ' before it form one byte, and the text after the dash is kept for the next
                    ' pass.
                    If DashPos = 3 Then
                        MacByte = Mid(MacNum, 1, 2)
                        MacNum = Mid(MacNum, 4)
                    ElseIf (DashPos = 0) And (i = MAC_SEGMENTS) Then
                        MacByte = MacNum
                    End If
                    If (Len(MacByte) <> 2) OrElse Not (AllHexDigits(MacByte)) Then
                        Exit For        'MAC isn't valid
                    Else
                        If i = 6 Then
                            tmpResult = True
                        End If
                    End If
                Next i
            End If
            Return tmpResult
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Defaults to the restricted multicast range.
    ''' </summary>
    Public Function ValidMulticast(IPAddr As String) As Boolean

        Dim tmpResult As Boolean

        Try
            tmpResult = ValidMulticast(IPAddr, False)
            Return tmpResult
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return tmpResult
        End Try
    End Function
    Public Function ValidMulticast(IPAddr As String, FullRange As Boolean) As Boolean

        Try
            Dim octet As String
            Dim dotPos As Integer
            Dim tmpVal As Integer
            Dim ourIP As String
            Dim i As Integer
            Dim loRange As Integer
            Dim hiRange As Integer
            Dim tmpResult As Boolean
            Dim firstOctet224 As Boolean
            Dim secondOctet0 As Boolean

            tmpResult = True
            firstOctet224 = False
            secondOctet0 = False
            ourIP = IPAddr
            octet = ""
            For i = 1 To 4
                If i = 4 Then
                    octet = ourIP
                Else
                    dotPos = InStr(ourIP, ".")
                    ' No dot, or a dot in the first position, ends the check. On the fourth pass
                    ' whatever remains must be all digits, so an extra group as in "224.1.2.3.4"
                    ' leaves "3.4", which fails AllDigits.
                    If dotPos > 1 Then
                        octet = Mid(ourIP, 1, dotPos - 1)
                    Else
                        tmpResult = False
                    End If
                End If
                If tmpResult Then
                    If AllDigits(octet) Then
                        If (Len(octet) >= 1) And (Len(octet) <= 3) Then
                            ' These flags record the first two octets so the third pass can apply
                            ' the stricter 224.0. rule.
                            If (i = 1) And (CInt(octet) = 224) Then
                                firstOctet224 = True
                            End If
                            If (i = 2) And (CInt(octet) = 0) Then
                                secondOctet0 = True
                            End If
                            If i = 1 Then
                                loRange = 224           'no lower 224.0.0.1 2nd octet exceptions
                                hiRange = 239
                            ElseIf (i = 3) AndAlso (Not FullRange) AndAlso firstOctet224 AndAlso secondOctet0 Then
                                'if we are checking that in the 3rd octet we do not allow a 0 if we have 224.0.0.1
                                loRange = 1
                                hiRange = 255
                            Else
                                'if fullRange=true or if non 224.0.0.1
                                loRange = 0
                                hiRange = 255
                            End If
                            tmpVal = CInt(octet)
                            If (tmpVal >= loRange) And (tmpVal <= hiRange) Then
                                'OK
                                ourIP = Mid(ourIP, dotPos + 1)
                            Else
                                tmpResult = False
                            End If
                        Else
                            tmpResult = False
                        End If
                    Else
                        tmpResult = False
                    End If
                End If
                If Not tmpResult Then
                    Exit For
                End If
            Next i

            ValidMulticast = tmpResult
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Shortest overload: Unlimited style and no underscores.
    ''' </summary>
    Public Function ValidNetAddress(ByVal AddrStr As String, ByRef AddrType As IPHOST_TYPE) As Boolean
        Return ValidNetAddress(AddrStr, DeviceEnums.AddrStyles.Unlimited, False, AddrType)
    End Function
    ''' <summary>
    ''' Passes the given style with underscores not allowed.
    ''' </summary>
    Public Function ValidNetAddress(ByVal AddrStr As String, ByVal AddrStyle As DeviceEnums.AddrStyles, ByRef AddrType As IPHOST_TYPE) As Boolean
        Return ValidNetAddress(AddrStr, AddrStyle, False, AddrType)
    End Function
    Public Function ValidNetAddress(AddrStr As String, AddrStyle As DeviceEnums.AddrStyles, AllowUnderscores As Boolean, ByRef AddrType As IPHOST_TYPE) As Boolean

        Try
            Dim HostPart As String
            Dim NamePieces() As String
            Dim tmpResult As Boolean
            Dim MaxLength As Integer
            Dim regex As Text.RegularExpressions.Regex

            tmpResult = False
            AddrType = IPHOST_TYPE.None
            If Len(AddrStr) > 0 Then
                'If it is all digits or digits and periods, then it is an IP address, otherwise it is a host name
                regex = New Text.RegularExpressions.Regex("\A\d+\.\d+\.\d+\.\d+\z")
                If regex.Match(AddrStr).Success Then
                    If ValidIPString(AddrStr) Then
                        AddrType = IPHOST_TYPE.IPAddr
                        tmpResult = True            'it is a valid IP address
                    End If
                Else
                    'it is a host name
                    MaxLength = If(AddrStyle = DeviceEnums.AddrStyles.ShortHost, 63, 255) 'If IPV4 then limit is 63 overall, otherwise 255
                    ' Unlimited style, which the two shorter overloads pass, gets the
                    ' 255-character limit.
                    If Len(AddrStr) <= MaxLength Then
                        'we need to cycle through the pieces
                        'first parse into its parts
                        NamePieces = Nothing
                        NamePieces = Split(AddrStr, ".")
                        If NamePieces.Length > 0 Then
                            Dim tmpSection As Boolean
                            tmpSection = True
                            For Each str As String In NamePieces
                                HostPart = String.Empty
                                ' Every label is checked as a domain section with a 31-character
                                ' limit for ShortHost style and 63 otherwise. Empty labels, as in
                                ' "a..b" or the trailing dot of "host.", make the name invalid.
                                ' The error text placed in HostPart is dropped.
                                If Not ValidHostNameSection(str, AddrStyle, True, HostPart,, AllowUnderscores) Then
                                    tmpSection = False
                                    Exit For
                                End If
                            Next
                            If tmpSection Then
                                AddrType = IPHOST_TYPE.HostName
                                tmpResult = True
                            End If
                        End If
                    End If
                End If
            End If
            Return tmpResult
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Defaults to the PORT_MIN lower bound.
    ''' </summary>
    Public Function ValidPort(PortNum As String) As Boolean

        Dim tmpResult As Boolean

        Try
            tmpResult = ValidPort(PortNum, False)
            Return tmpResult
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return tmpResult
        End Try
    End Function
    ''' <summary>
    ''' Requires non-blank, all-digit text, then a range: FullRange allows 1 up to PORT_MAX,
    ''' otherwise PORT_MIN up to PORT_MAX. Leading zeros are accepted, so "0080" reads as 80, and
    ''' digit strings too long for an Integer make CInt throw, which returns False.
    ''' </summary>
    Public Function ValidPort(PortNum As String, FullRange As Boolean) As Boolean

        Try
            Dim tmpResult As Boolean
            Dim tmpPort As Integer

            tmpResult = False
            If Not String.IsNullOrWhiteSpace(PortNum) AndAlso AllDigits(PortNum) Then
                tmpPort = CInt(PortNum)
                If FullRange Then
                    If (tmpPort >= 1) AndAlso (tmpPort <= PORT_MAX) Then
                        tmpResult = True
                    End If
                Else
                    If (tmpPort >= PORT_MIN) AndAlso (tmpPort <= PORT_MAX) Then
                        tmpResult = True
                    End If
                End If
            End If
            Return tmpResult
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Per-character host name rule shared by AllHostNameChars and Allow_HostNameChars_Only: ASCII
    ''' letters, digits and hyphen always pass, a dot needs AllowFull and an underscore needs
    ''' AllowUnderscores. When a dot or underscore is not allowed, no Return runs and the function
    ''' yields False, the default Boolean value.
    ''' </summary>
    Public Function Valid_HostName_Char(ch As Char, AllowFull As Boolean, Optional AllowUnderscores As Boolean = False) As Boolean

        Try
            If (ch >= "0" And ch <= "9") Then
                Return True
            ElseIf (ch >= "a" And ch <= "z") Then
                Return True
            ElseIf (ch >= "A" And ch <= "Z") Then
                Return True
            ElseIf (ch = "-") Then
                Return True
            ElseIf (ch = ".") Then
                If AllowFull Then
                    Return True
                End If
            ElseIf (ch = "_") Then
                If AllowUnderscores Then
                    Return True
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' ASCII letters, digits, hyphen, underscore and dot give True; anything else, including space
    ''' and accented letters, gives False.
    ''' </summary>
    Public Function Valid_SNMP_Community_Char(ch As Char) As Boolean

        Try
            If (ch >= "0" And ch <= "9") Then
                Return True
            ElseIf (ch >= "a" And ch <= "z") Then
                Return True
            ElseIf (ch >= "A" And ch <= "Z") Then
                Return True
            ElseIf (ch = "-" Or ch = "_" Or ch = ".") Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Function
    Public Function ValidSubnet(ByVal ourSubnet As String) As Boolean

        Try
            Dim i As Integer
            Dim octet As String
            Dim val As Integer
            Dim loRange As Integer
            Dim hiRange As Integer
            Dim ValidSub As Boolean
            Dim tmpOK As Boolean
            Dim DotPos As Integer

            ValidSub = False
            For i = 1 To 4
                octet = ""
                tmpOK = False
                If i = 4 Then
                    ' On the last pass whatever text remains is the octet, so an extra group as in
                    ' "10.1.2.3.4" leaves "3.4", which fails AllDigits.
                    octet = ourSubnet
                Else
                    DotPos = InStr(ourSubnet, ".")
                    If DotPos > 1 Then
                        octet = Mid(ourSubnet, 1, DotPos - 1)
                        ourSubnet = Mid(ourSubnet, DotPos + 1)
                    End If
                End If
                If ((Len(octet) >= 1) And (Len(octet) <= 3)) Then
                    If AllDigits(octet) Then
                        If i = 1 Then
                            loRange = 1
                            hiRange = 223
                        Else
                            loRange = 0
                            hiRange = 255
                        End If
                        If (CInt(octet) >= loRange) And (CInt(octet) <= hiRange) Then
                            If i = 1 Then
                                If CInt(octet) <> 127 Then
                                    tmpOK = True
                                End If
                            Else
                                tmpOK = True
                            End If
                        End If
                    End If
                End If
                If Not tmpOK Then
                    Exit For
                Else
                    If i = 4 Then
                        ValidSub = True
                    End If
                End If
            Next i
            Return ValidSub
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    Public Function ValidSubnetMask(ByVal SubnetMask As String) As Boolean

        Try
            Dim i As Integer, j As Integer, k As Integer
            Dim octetStr As String
            Dim octetVal As Integer
            Dim tmpStr As String
            Dim DotPos As Integer
            Dim tmpResult As Boolean
            Dim octet(3) As Integer

            tmpResult = True
            tmpStr = SubnetMask
            For i = 0 To 3
                octetStr = ""
                octetVal = 0
                DotPos = 0
                If i = 3 Then
                    octetStr = tmpStr
                Else
                    ' A missing dot, or a dot in the first position, clears tmpResult and ends the
                    ' first pass early.
                    DotPos = InStr(1, tmpStr, ".")
                    If DotPos > 1 Then
                        octetStr = Mid(tmpStr, 1, DotPos - 1)
                        tmpStr = Mid(tmpStr, DotPos + 1)
                    Else
                        tmpResult = False
                    End If
                End If
                If tmpResult Then
                    If (Len(octetStr) < 1) Or (Len(octetStr) > 3) Then
                        tmpResult = False
                    ElseIf Not (AllDigits(octetStr)) Then
                        tmpResult = False
                    Else
                        octetVal = CInt(octetStr)
                        octet(i) = octetVal
                        ' The first octet may not be 0, and the last may not be 254 or 255; every
                        ' octet must be one of the values whose set bits are contiguous from the
                        ' top: 0, 128, 192, 224, 240, 248, 252, 254 or 255.
                        If (i = 0) And (octetVal = 0) Then
                            tmpResult = False
                        ElseIf (i = 3) And ((octetVal = 254) Or (octetVal = 255)) Then
                            tmpResult = False
                        ElseIf (octetVal <> 0) And (octetVal <> 128) And (octetVal <> 192) And (octetVal <> 224) And _
                               (octetVal <> 240) And (octetVal <> 248) And (octetVal <> 252) And (octetVal <> 254) And _
                               (octetVal <> 255) Then
                            tmpResult = False
                        End If
                    End If
                End If

                If Not tmpResult Then
                    Exit For
                End If
            Next i

            If tmpResult Then
                For i = 1 To 3
                    If octet(i) <> 0 Then
                        For j = 0 To i - 1
                            If octet(j) <> 255 Then
                                tmpResult = False
                                Exit For
                            End If
                        Next j
                    End If
                    If Not tmpResult Then
                        Exit For
                    End If
                Next i
            End If

            If tmpResult Then
                For i = 0 To 2
                    If octet(i) <> 255 Then
                        For j = i + 1 To 3
                            If octet(j) <> 0 Then
                                tmpResult = False
                                Exit For
                            End If
                        Next j
                    End If
                    If Not tmpResult Then
                        Exit For
                    End If
                Next i
            End If

            Return tmpResult
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Blocks until any handle in the array is signaled and returns its index, using
    ''' WaitHandle.WaitAny with no timeout. A null or empty array returns -1 at once. If WaitAny
    ''' throws, for example on more than 64 handles or a disposed handle, or returns an index
    ''' outside the array, the code waits on the first handle instead and returns 0.
    ''' </summary>
    Public Function WaitForDoneHandle(WaitHandles() As System.Threading.WaitHandle) As Integer
        Dim HandleCount As Integer
        Dim WaitIndex As Integer

        HandleCount = 0
        WaitIndex = -1
        Try
            If WaitHandles IsNot Nothing Then
                HandleCount = WaitHandles.Length
                If HandleCount > 0 Then
                    WaitIndex = System.Threading.WaitHandle.WaitAny(WaitHandles)
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Try
            ' This is a separate Try so a failed WaitAny still reaches the fallback; WaitIndex is
            ' set to 0 before WaitOne, so even if WaitOne throws the handler returns 0.
            If (HandleCount > 0) AndAlso ((WaitIndex < 0) Or (WaitIndex >= HandleCount)) Then
                WaitIndex = 0
                WaitHandles(0).WaitOne()
            End If
            Return WaitIndex
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return WaitIndex
        End Try
    End Function
End Module
