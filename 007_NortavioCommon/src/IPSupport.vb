Option Strict On
Imports System.Net

''' <summary>
''' One subnet mask of the mask lists: the dotted mask and its prefix length.
''' </summary>
Public Class NetMaskDef

    Private m_NetMask As String = ""
    Private m_CIDR As Integer = 0

    Public Sub New(ByVal CIDR As Integer)
        m_CIDR = CIDR
        m_NetMask = IPSupport.UInt32ToIPString(IPSupport.CIDRToUInt32(CIDR))
    End Sub

    Public ReadOnly Property NetMask() As String
        Get
            Return m_NetMask
        End Get
    End Property

    Public ReadOnly Property CIDR() As Integer
        Get
            Return m_CIDR
        End Get
    End Property

    ' The text shown in the mask lists, such as "255.255.255.0 (/24)".
    Public Overrides Function ToString() As String
        Return String.Format("{0} (/{1})", m_NetMask, m_CIDR)
    End Function

End Class

''' <summary>
''' IPv4 address helpers. Addresses as UInt32 hold the first octet in the high byte, so
''' numeric order is address order.
''' </summary>
Public Module IPSupport

    ' Masks offered in the lists: a first octet of 0 and the /31 and /32 masks leave no usable
    ' host range, so the lists run from /1 to /30.
    Private Const MIN_LIST_CIDR As Integer = 1
    Private Const MAX_LIST_CIDR As Integer = 30

    ''' <summary>
    ''' True for four dot-separated groups of one to three ASCII digits, each 0 to 255. Masks
    ''' pass too; no host-address ranges are checked here.
    ''' </summary>
    Public Function ValidIPFormat(ByVal IPAddr As String) As Boolean
        Try
            If IPAddr Is Nothing Then Return False
            If Not Text.RegularExpressions.Regex.IsMatch(IPAddr, "\A[0-9]{1,3}\.[0-9]{1,3}\.[0-9]{1,3}\.[0-9]{1,3}\z") Then
                Return False
            End If
            For Each octet As String In IPAddr.Split("."c)
                If CInt(octet) > 255 Then Return False
            Next
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ' An invalid string returns 0.
    Public Function IPStringToUInt32(ByVal IPAddr As String) As UInt32
        Try
            If Not ValidIPFormat(IPAddr) Then Return 0
            Dim Result As UInt32 = 0
            For Each octet As String In IPAddr.Split("."c)
                Result = (Result << 8) Or CUInt(octet)
            Next
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return 0
        End Try
    End Function

    Public Function UInt32ToIPString(ByVal IPValue As UInt32) As String
        Return String.Format("{0}.{1}.{2}.{3}", (IPValue >> 24) And 255UI, (IPValue >> 16) And 255UI, _
                             (IPValue >> 8) And 255UI, IPValue And 255UI)
    End Function

    ' Nothing or a non-IPv4 address returns 0.
    Public Function IPAddressToUInt32(ByVal Addr As IPAddress) As UInt32
        Try
            If Addr Is Nothing Then Return 0
            Dim Bytes() As Byte = Addr.GetAddressBytes()
            If Bytes.Length <> 4 Then Return 0
            Return (CUInt(Bytes(0)) << 24) Or (CUInt(Bytes(1)) << 16) Or (CUInt(Bytes(2)) << 8) Or CUInt(Bytes(3))
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return 0
        End Try
    End Function

    Private Function UInt32ToIPAddress(ByVal IPValue As UInt32) As IPAddress
        Return IPAddress.Parse(UInt32ToIPString(IPValue))
    End Function

    Friend Function CIDRToUInt32(ByVal CIDR As Integer) As UInt32
        If CIDR <= 0 Then Return 0
        If CIDR >= 32 Then Return UInt32.MaxValue
        Return UInt32.MaxValue << (32 - CIDR)
    End Function

    ''' <summary>
    ''' The prefix length of a dotted mask. A mask whose bits are not one left-aligned run, or a
    ''' string that is no address, returns -1; 0.0.0.0 returns 0.
    ''' </summary>
    Public Function MaskStringToCIDR(ByVal NetMask As String) As Integer
        Try
            If Not ValidIPFormat(NetMask) Then Return -1
            Dim MaskVal As UInt32 = IPStringToUInt32(NetMask)
            Dim CIDR As Integer = 0
            Do While CIDR < 32 AndAlso (MaskVal And (&H80000000UI >> CIDR)) <> 0
                CIDR += 1
            Loop
            If CIDRToUInt32(CIDR) <> MaskVal Then Return -1
            Return CIDR
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return -1
        End Try
    End Function

    Public Function GetAllNetMasks() As List(Of NetMaskDef)
        Dim Masks As New List(Of NetMaskDef)
        For CIDR As Integer = MIN_LIST_CIDR To MAX_LIST_CIDR
            Masks.Add(New NetMaskDef(CIDR))
        Next
        Return Masks
    End Function

    ' The address with all host bits cleared; Nothing when either address is not IPv4.
    Public Function GetNetworkAddress(ByVal Addr As IPAddress, ByVal NetMask As IPAddress) As IPAddress
        Try
            If Addr Is Nothing OrElse NetMask Is Nothing Then Return Nothing
            If Addr.GetAddressBytes().Length <> 4 OrElse NetMask.GetAddressBytes().Length <> 4 Then Return Nothing
            Return UInt32ToIPAddress(IPAddressToUInt32(Addr) And IPAddressToUInt32(NetMask))
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Nothing
        End Try
    End Function

    ' The address with all host bits set; Nothing when either address is not IPv4.
    Public Function GetBroadcastAddress(ByVal Addr As IPAddress, ByVal NetMask As IPAddress) As IPAddress
        Try
            If Addr Is Nothing OrElse NetMask Is Nothing Then Return Nothing
            If Addr.GetAddressBytes().Length <> 4 OrElse NetMask.GetAddressBytes().Length <> 4 Then Return Nothing
            Return UInt32ToIPAddress(IPAddressToUInt32(Addr) Or Not IPAddressToUInt32(NetMask))
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Nothing
        End Try
    End Function

    ' True when both addresses lie in the same network under the mask; any invalid string
    ' returns False.
    Public Function IsSameSubnet(ByVal IPAddr As String, ByVal IPAddr2 As String, ByVal NetMask As String) As Boolean
        Try
            If Not (ValidIPFormat(IPAddr) AndAlso ValidIPFormat(IPAddr2) AndAlso MaskStringToCIDR(NetMask) >= 0) Then
                Return False
            End If
            Dim MaskVal As UInt32 = IPStringToUInt32(NetMask)
            Return (IPStringToUInt32(IPAddr) And MaskVal) = (IPStringToUInt32(IPAddr2) And MaskVal)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Checks an address, mask and optional gateway (Nothing or "" for none) together. The mask
    ''' must be one the lists offer, the address may be neither the network nor the broadcast
    ''' address of its subnet, and a gateway must be another host of that subnet. On False,
    ''' ErrMsg holds the reason.
    ''' </summary>
    Public Function ValidNetworkConfig(ByVal IPAddr As String, ByVal NetMask As String, ByVal Gateway As String, _
                                       ByRef ErrMsg As String) As Boolean
        Try
            ErrMsg = ""
            If Not ValidIPFormat(IPAddr) Then
                ErrMsg = "The IP Address is invalid."
                Return False
            End If
            Dim CIDR As Integer = MaskStringToCIDR(NetMask)
            If CIDR < MIN_LIST_CIDR OrElse CIDR > MAX_LIST_CIDR Then
                ErrMsg = "The Subnet Mask is invalid."
                Return False
            End If

            Dim MaskVal As UInt32 = CIDRToUInt32(CIDR)
            Dim IPVal As UInt32 = IPStringToUInt32(IPAddr)
            Dim HostVal As UInt32 = IPVal And Not MaskVal
            If HostVal = 0 OrElse HostVal = (Not MaskVal) Then
                ErrMsg = String.Format("The IP Address {0} is the network or broadcast address of its subnet with mask {1}.", IPAddr, NetMask)
                Return False
            End If

            If Not String.IsNullOrWhiteSpace(Gateway) Then
                If Not ValidIPFormat(Gateway) Then
                    ErrMsg = "The Gateway IP Address is invalid."
                    Return False
                End If
                Dim GwVal As UInt32 = IPStringToUInt32(Gateway)
                Dim GwHost As UInt32 = GwVal And Not MaskVal
                If (GwVal And MaskVal) <> (IPVal And MaskVal) Then
                    ErrMsg = String.Format("The Gateway {0} is not on the same subnet as the IP Address {1} with mask {2}.", Gateway, IPAddr, NetMask)
                    Return False
                End If
                If GwHost = 0 OrElse GwHost = (Not MaskVal) Then
                    ErrMsg = String.Format("The Gateway {0} is the network or broadcast address of its subnet.", Gateway)
                    Return False
                End If
                If GwVal = IPVal Then
                    ErrMsg = "The Gateway must differ from the IP Address."
                    Return False
                End If
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ErrMsg = ex.Message
            Return False
        End Try
    End Function

End Module
