' Removes entries from the local IPv4 ARP cache through the IP Helper API. ClearARPTable calls
' GetIpNetTable twice, first to learn the buffer size and then to fill a byte buffer. It walks the
' returned rows by fixed offsets into a MIB_IPNETROW and passes selected rows to DeleteIpNetEntry.
' Exceptions are written to Trace rather than raised.
Imports System.Runtime.InteropServices

Module modARP

    Private Structure MIB_IPNETROW
        Dim dwIndex As Int32
        Dim dwPhysAddrLen As Int32
        <System.Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=8)> Dim bPhysAddr() As Byte
        Dim dwAddr As Int32
        Dim dwType As Int32
        ''' <summary>
        ''' Initialize the byte array before use
        ''' </summary>
        Public Sub Initialize()
            ' Allocates exactly MAXLEN_PHYSADDR bytes to match the SizeConst marshalling size of
            ' 8.
            ReDim bPhysAddr(MAXLEN_PHYSADDR - 1)
        End Sub
    End Structure

    Private Declare Function DeleteIpNetEntry Lib "Iphlpapi.dll" (ByRef pArpEntry As MIB_IPNETROW) As Integer

    Private Declare Function GetIpNetTable Lib "Iphlpapi.dll" (ByRef pIpNetTable As Byte, ByRef pdwSize As Integer, ByVal bOrder As Integer) As Integer
    Private Const NOERROR As Integer = 0
    Private Const MAXLEN_PHYSADDR As Integer = 8

    Public Sub ClearARPTable()

        Dim buf() As Byte
        Dim size As Integer
        Dim ret As Integer
        Dim num As Integer
        Dim idx As Integer
        Dim row As MIB_IPNETROW

        Try
            ' The first call passes no real buffer; it only writes the required byte count into
            ' size, so its return code is ignored.
            ret = GetIpNetTable(0, size, 0)
            If size > 0 Then
                ReDim buf(size - 1)
                ret = GetIpNetTable(buf(0), size, 0)
                If ret = NOERROR Then
                    ' The buffer begins with a 4-byte row count; each row then spans 24 bytes:
                    ' index, address length, 8 physical-address bytes, IP address and type.
                    num = BitConverter.ToInt32(buf, 0)
                    If num > 0 Then
                        For idx = 0 To num - 1
                            ' Reallocating the array each pass gives BlockCopy an 8-byte
                            ' destination and discards the previous row's address.
                            row.Initialize()
                            row.dwIndex = BitConverter.ToInt32(buf, 4 + 24 * idx)
                            row.dwPhysAddrLen = BitConverter.ToInt32(buf, 8 + 24 * idx)
                            Buffer.BlockCopy(buf, 12 + 24 * idx, row.bPhysAddr, 0, 8)
                            row.dwAddr = BitConverter.ToInt32(buf, 20 + 24 * idx)
                            row.dwType = BitConverter.ToInt32(buf, 24 + 24 * idx)
                            ' Only rows whose type field equals 3 are deleted, and the return code
                            ' of each delete is ignored.
                            If row.dwType = 3 Then
                                DeleteIpNetEntry(row)
                            End If
                        Next
                    End If
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try


    End Sub

End Module
