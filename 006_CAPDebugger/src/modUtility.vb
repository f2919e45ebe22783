Option Strict On
Option Explicit On
Option Infer On

Imports System.Net
Imports System.Text.RegularExpressions

Module modUtility
    Public Const MIN_PORT As Integer = 1024
    Public Const MAX_PORT As Integer = 65535

    Public Const EMPTY_IP As String = "0.0.0.0"

    Private Const FIRST_PRINT_ASCII As Integer = 32
    Private Const LAST_PRINT_ASCII As Integer = 126

    ''' <summary>
    ''' An empty string returns True because no character is tested, so callers needing a value must
    ''' check the length separately.
    ''' </summary>
    Public Function AllDigits(ByVal myStr As String) As Boolean
        'Returns True if string contains all digits, False otherwise

        Try
            Dim i As Integer
            Dim ourChr As Char
            Dim myBool As Boolean
            myBool = True
            If Len(myStr) > 0 Then
                For i = 1 To Len(myStr)
                    ourChr = GetChar(myStr, i)
                    If ourChr < "0"c Or ourChr > "9"c Then
                        myBool = False
                        Exit For
                    End If
                Next i
            End If
            AllDigits = myBool
        Catch ex As Exception
            ErrorLog.WriteException(ex)
            AllDigits = False
        End Try
    End Function
    ''' <summary>
    ''' Setting KeyAscii to 0 discards the key. Codes outside 32-126, such as Backspace, pass
    ''' through unchanged so editing keys still work.
    ''' </summary>
    Public Sub Allow_Digits_Only(ByRef KeyAscii As Integer)
        Try
            If KeyAscii >= FIRST_PRINT_ASCII And _
                KeyAscii <= LAST_PRINT_ASCII Then
                Dim ourChr As Char
                ourChr = ChrW(KeyAscii)
                If ourChr < "0"c Or ourChr > "9"c Then
                    KeyAscii = 0
                End If
            End If
        Catch ex As Exception
            ErrorLog.WriteException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Also lets the period through, but does not limit how many periods are typed or what the
    ''' field values are.
    ''' </summary>
    Public Sub Allow_IPDigits_Only(ByRef KeyAscii As Integer)
        Try
            If KeyAscii >= FIRST_PRINT_ASCII And _
                KeyAscii <= LAST_PRINT_ASCII Then
                Dim ourChr As Char
                ourChr = ChrW(KeyAscii)
                If ourChr < "0"c Or ourChr > "9"c Then
                    If ourChr <> "."c Then KeyAscii = 0
                End If
            End If
        Catch ex As Exception
            ErrorLog.WriteException(ex)
        End Try
    End Sub
    Public Function BuildIPSeq(ByVal IPAddr As String) As String
        'Zero-pads IP address fields and returns "sequence" version for sorting
        'Added v1.0d:
        'Takes IP address string, IPAddr, containing 4 1-3 digit fields separated
        'by period characters and zero pads each field to three digits 
        'and returns as one concatenated string. Result is valid only for sorting.

        Try
            Dim i As Integer
            Dim newIP As String
            Dim fieldStr As String

            'Use regular expressions to validate IPAddr string:
            Dim ipRE As New Regex("\A\d{1,3}\.\d{1,3}\.\d{1,3}\.\d{1,3}\Z")

            newIP = ""

            If ipRE.Match(IPAddr).Success Then

                'Input string is properly formatted:
                For i = 1 To 4
                    If i = 4 Then
                        fieldStr = IPAddr
                    Else
                        Dim period As Integer
                        period = InStr(1, IPAddr, ".", CompareMethod.Binary)
                        fieldStr = Mid(IPAddr, 1, period - 1)
                        IPAddr = Mid(IPAddr, period + 1)
                    End If
                    newIP = newIP & LeadingZeros(fieldStr, 3)
                Next i
            End If

            BuildIPSeq = newIP
        Catch ex As Exception
            ErrorLog.WriteException(ex)
            BuildIPSeq = ""
        End Try
    End Function

    Public Function FixIP(ByVal IPAddr As String) As String
        'Re-writes IP address in dotted-quad notation with numbers in the ranges from: 0-255
        'Takes IP address string, IPAddr, containing 4 1-3 digit fields separated
        'by period characters and returns as "fixed" string.

        Try
            Dim i, period As Integer
            Dim newIP As String
            Dim fieldStr As String

            newIP = ""
            fieldStr = ""

            Dim s As String = IPAddr
            For i = 1 To 4
                If i = 4 Then
                    fieldStr = s
                Else
                    period = InStr(1, s, ".", CompareMethod.Binary)
                    fieldStr = Mid(s, 1, period - 1)
                    s = Mid(s, period + 1)
                End If
                ' CInt drops leading zeros. An empty or non-numeric field throws here and goes to
                ' the handler.
                fieldStr = CStr(CInt(fieldStr))

                newIP &= fieldStr
                If i <> 4 Then newIP &= "."
            Next i

            FixIP = newIP
        Catch ex As Exception
            ErrorLog.WriteException(ex)
            FixIP = IPAddr
        End Try
    End Function

    ''' <summary>
    ''' Returns the first IPv4, non-loopback entry in resolver order. Returns "" when there is none
    ''' or when the lookup throws.
    ''' </summary>
    Public Function GetLocalIPAddress() As String
        ' A simple Function to return an IP address for your localhost

        ' Get the first valid IPv4 Address returned
        ' by the Dns ip host resolver.

        'Modified v1.0b - To return first non-loopback address, per suggestions posted
        'at www.vbforums.com:

        Dim ourAddress As String
        Dim j As Integer

        ourAddress = ""

        Try
            Dim myDns = Dns.GetHostEntry(Dns.GetHostName())
            Dim ip As Net.IPAddress

            If myDns.AddressList.Length > 0 Then
                For j = 0 To myDns.AddressList.Length - 1

                    ip = myDns.AddressList(j)

                    'Return first IP address that is not a loopback address:
                    If ip.AddressFamily = Net.Sockets.AddressFamily.InterNetwork Then
                        If Not Net.IPAddress.IsLoopback(ip) Then
                            ourAddress = ip.ToString
                            Exit For
                        End If
                    End If
                Next j
            End If

            GetLocalIPAddress = ourAddress
        Catch ex As Exception
            ErrorLog.WriteException(ex)
            GetLocalIPAddress = ourAddress
        End Try
    End Function
    ''' <summary>
    ''' Nothing and "" are both undefined because Len returns 0 for them. The comparison with
    ''' EMPTY_IP is textual, not numeric.
    ''' </summary>
    Public Function IsDefinedIP(ByVal IPAddr As String) As Boolean
        'Returns True if number in IPAddr parm is not undefined; i.e. > "0.0.0.0":
        Dim ReturnMe As Boolean
        Try
            ReturnMe = False
            If Len(IPAddr) > 0 Then
                If IPAddr <> EMPTY_IP Then ReturnMe = True
            End If

            IsDefinedIP = ReturnMe
        Catch ex As Exception
            ErrorLog.WriteException(ex)
            IsDefinedIP = ReturnMe
        End Try
    End Function
    ''' <summary>
    ''' Example: ("7", 3) gives "007". Longer input keeps only its rightmost characters, so ("1234",
    ''' 3) gives "234".
    ''' </summary>
    Public Function LeadingZeros(ByVal ourStr As String, ByVal numChars As Byte) As String
        'Left pads string with leading zeros so that returned len = numChars:

        Try
            LeadingZeros = Right(New String("0"c, CInt(numChars)) & ourStr, CInt(numChars))
        Catch ex As Exception
            ErrorLog.WriteException(ex)
            LeadingZeros = ourStr
        End Try
    End Function
    ''' <summary>
    ''' Waits at least Num milliseconds while pumping the message queue, so other event handlers can
    ''' run before it returns. A Num of 0 or less returns at once.
    ''' </summary>
    Public Sub milliseconds(ByVal Num As Long)
        Try
            Dim Clock As System.Diagnostics.Stopwatch
            Clock = System.Diagnostics.Stopwatch.StartNew()

            Dim S As Long
            While S < Num
                ' Sleeping 1 ms between polls keeps the loop from spinning a CPU core.
                System.Threading.Thread.Sleep(1)
                System.Windows.Forms.Application.DoEvents()
                S = Clock.ElapsedMilliseconds
            End While
            Clock.Stop()
            Clock = Nothing
        Catch ex As Exception
            ErrorLog.WriteException(ex)
        End Try
    End Sub
    Public Function ValidMulticast(ByVal IPAddr As String) As Boolean

        'Tests validity of multicast address based on guidelines in RFC 3171,
        'found at: http://www.ietf.org/rfc/rfc3171.txt

        Try
            Dim ReturnMe As Boolean
            ReturnMe = True
            Dim i, HiVal, LoVal As Integer
            Dim begVal As Integer
            Dim fieldStr, Buff As String
            Dim FoundE, Found224 As Boolean

            FoundE = False
            Found224 = False

            Buff = IPAddr
            fieldStr = ""

            For i = 1 To 4
                If i <> 4 Then
                    begVal = InStr(Buff, ".", CompareMethod.Binary)
                    ' A begVal of 0 means there is no period and 1 means the field is empty. Both
                    ' fail.
                    If begVal > 1 Then
                        fieldStr = Mid(Buff, 1, begVal - 1)
                    Else
                        ReturnMe = False
                    End If
                Else
                    ' The fourth field is the whole remainder, so an extra period makes AllDigits
                    ' fail.
                    fieldStr = Buff
                End If
                If ReturnMe = True Then
                    If AllDigits(fieldStr) = True Then
                        'Verify that field consists of between 1 and 3 digits:
                        If Len(fieldStr) >= 1 And Len(fieldStr) <= 3 Then
                            'Verify that value is between bounds:

                            'Verify that first value is between 224 and 239 for field 1, or between
                            '0 and 255 for all other fields:

                            'Verify that each subsequent octet is in the range 0 to 255:

                            If i = 1 And CInt(fieldStr) = 224 Then
                                Found224 = True
                            End If
                            If i = 2 And CInt(fieldStr) = 0 Then
                                FoundE = True
                            End If

                            If i = 1 Then
                                LoVal = 224
                                HiVal = 239
                            ElseIf i = 3 And Found224 And FoundE Then
                                LoVal = 1
                                HiVal = 255
                            Else
                                LoVal = 0
                                HiVal = 255
                            End If

                            ' CInt cannot overflow here because the field has already been limited
                            ' to three digits.
                            If CInt(fieldStr) >= LoVal And CInt(fieldStr) <= HiVal Then
                                Buff = Mid(Buff, begVal + 1)
                            Else
                                ReturnMe = False
                            End If
                        Else
                            ReturnMe = False
                        End If
                    Else
                        ReturnMe = False
                    End If
                End If
                If ReturnMe = False Then Exit For
            Next i

            ValidMulticast = ReturnMe
        Catch ex As Exception
            ErrorLog.WriteException(ex)
            ValidMulticast = False
        End Try


    End Function

    ''' <summary>
    ''' True only for an all-digit string in the range 1024-65535, so ports below 1024 are rejected.
    ''' Val returns a Double, so a very long digit string gives False instead of overflowing.
    ''' </summary>
    Public Function ValidPort(ByVal PortNum As String) As Boolean
        Try
            Dim ReturnMe As Boolean
            ReturnMe = False
            If Len(PortNum) > 0 Then
                If AllDigits(PortNum) Then
                    If Val(PortNum) >= MIN_PORT And Val(PortNum) <= MAX_PORT Then ReturnMe = True
                End If
            End If
            ValidPort = ReturnMe
        Catch ex As Exception
            ErrorLog.WriteException(ex)
            ValidPort = False
        End Try
    End Function
End Module
