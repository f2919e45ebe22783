Option Explicit On
Option Strict On
Option Compare Binary

Namespace DataSupport
    Friend Class DataConvert

        ' returns high 32 bits of 64 bit value
        Friend Shared Function GetHigh32(value As ULong) As UInt32
            ' The shift drops the low half, so the result always fits and CUInt cannot overflow.
            ' &H100000002 gives 1.
            Return CUInt(value >> 32)
        End Function

        ' returns low 32 bits of 64 bit value
        Friend Shared Function GetLow32(value As ULong) As UInt32
            ' Masking keeps only the low half. &H100000002 gives 2.
            Return CUInt(value And UInt32.MaxValue)
        End Function

        ' use 32 bits each to form a 64 bit value
        Friend Shared Function GetUInt64(HighVal As UInt32, LowVal As UInt32) As ULong
            ' Widen before shifting, because VB masks a shift of a 32-bit value by 32 down to a
            ' shift of 0. GetUInt64(1, 2) gives &H100000002.
            Dim highPart As ULong = HighVal
            Dim lowPart As ULong = LowVal
            Return (highPart << 32) Or lowPart
        End Function

    End Class
End Namespace
