Imports System.Text

Namespace LSSDevice
Public Module LSSDialCodeSupport

#Region "Class Constants"
    'dial code support constants
    Public Const LSS_CODE_LENGTH As Integer = 11
    ''' <summary>
    ''' The endpoint, accessory and address widths (4 + 2 + 5) must add up to LSS_CODE_LENGTH, and
    ''' each MAX must fit its width, or built codes are rejected.
    ''' </summary>
    Public Const LSS_ENDPOINT_MIN As Integer = 1
    Public Const LSS_ENDPOINT_MAX As Integer = 9999
    Public Const LSS_ENDPOINT_LEN As Integer = 4
    Public Const LSS_ACCESSORY_MAIN As Integer = 0
    Public Const LSS_ACCESSORY_MIN As Integer = 1
    Public Const LSS_ACCESSORY_MAX As Integer = 62
    Public Const LSS_ACCESSORY_LEN As Integer = 2
    Public Const LSS_ADDRESS_MIN As Integer = 0
    Public Const LSS_ADDRESS_MAX As Integer = 99999
    Public Const LSS_ADDRESS_LEN As Integer = 5
#End Region

#Region "Public Functions"
    '*******************************************************************************
    'Subroutine:  BuildLSSDialCode
    'Description: Builds an LSS device dial code given all three parts
    'Parameters:  endpoint number, accessory number, address number
    'Returns:     dial code
    '*******************************************************************************
    Public Function BuildLSSDialCode(EndpointNum As Integer, AccessoryNum As Integer, AddressNum As Integer) As String

        ' Any exception is traced and turned into an empty string, so callers must treat "" as
        ' failure.
        Try

            'initialize
            Dim retval As String = ""

            Dim currStr As New StringBuilder(LSSDialCodeSupport.LSS_CODE_LENGTH)

            'validate each part
            If ((EndpointNum >= LSSDialCodeSupport.LSS_ENDPOINT_MIN) And (EndpointNum <= LSSDialCodeSupport.LSS_ENDPOINT_MAX)) AndAlso _
            ((AccessoryNum >= 0) And (AccessoryNum <= LSSDialCodeSupport.LSS_ACCESSORY_MAX)) AndAlso _
            ((AddressNum >= 0) And (AddressNum <= LSSDialCodeSupport.LSS_ADDRESS_MAX)) Then

                'build it
                currStr.Append(CStr(EndpointNum).PadLeft(LSSDialCodeSupport.LSS_ENDPOINT_LEN, "0"c))
                ' Example: endpoint 12, accessory 3, address 45 give "0012" + "03" + "00045" =
                ' "00120300045".
                currStr.Append(CStr(AccessoryNum).PadLeft(LSSDialCodeSupport.LSS_ACCESSORY_LEN, "0"c))
                currStr.Append(CStr(AddressNum).PadLeft(LSSDialCodeSupport.LSS_ADDRESS_LEN, "0"c))

                'if it's correct length then send it back
                If currStr.Length = LSSDialCodeSupport.LSS_CODE_LENGTH Then
                    ' The range checks keep each part within its width, so valid input always
                    ' yields 11 characters here; out-of-range input returns "".
                    retval = currStr.ToString
                End If
            End If

            'return value
            Return retval

        Catch Ex As Exception

            System.Diagnostics.Trace.WriteLine(Ex.ToString)
            Return ""

        End Try

    End Function

    '*******************************************************************************
    'Subroutine:  ParseLSSDialCode
    'Description: Parses an LSS Dial Code into its constituent parts
    'Parameters:  dialcode, endpoint (byref), accessory (byref), address (byref)
    'Returns:     true if succeeded
    '*******************************************************************************
    Public Function ParseLSSDialCode(DialCode As String, ByRef EndpointNum As Integer, ByRef AccessoryNum As Integer, ByRef AddressNum As Integer) As Boolean

        Try

            'initialize
            Dim retval As Boolean = True
            ' Outputs are zeroed first so a False return for null or short input leaves all three
            ' at 0; a conversion failure partway leaves earlier parts set.
            EndpointNum = 0
            AccessoryNum = 0
            AddressNum = 0

            'see if enough length to scan 
            If DialCode Is Nothing Then
                Return False
            End If
            ' Longer input is accepted; characters past the eleventh are ignored.
            If DialCode.Length < LSSDialCodeSupport.LSS_CODE_LENGTH Then
                Return False
            End If

            'process all 3 parts (conversion handles stripping of leading zeroes)
            EndpointNum = Mid(DialCode, 1, LSSDialCodeSupport.LSS_ENDPOINT_LEN)
            ' Mid is 1-based: positions 1-4, 5-6 and 7-11; non-numeric text makes the implicit
            ' Integer conversion throw, which returns False.
            AccessoryNum = Mid(DialCode, LSSDialCodeSupport.LSS_ENDPOINT_LEN + 1, _
                LSSDialCodeSupport.LSS_ACCESSORY_LEN)
            AddressNum = Mid(DialCode, LSSDialCodeSupport.LSS_ENDPOINT_LEN + _
                LSSDialCodeSupport.LSS_ACCESSORY_LEN + 1, LSSDialCodeSupport.LSS_ADDRESS_LEN)

            'return status
            Return retval

        Catch Ex As Exception

            System.Diagnostics.Trace.WriteLine(Ex.ToString)
            Return False

        End Try

    End Function

#End Region

End Module
End Namespace
