Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports Xunit

''' <summary>
''' The Volume Offsets form, the file reader and Sample Page read each stored offset with
''' VolumeOffsets_GetInfo under the priority codes 10, 20, 30, 40 and 50.
''' </summary>
Public Class VolumeOffsetsGetInfoTests
    Inherits DefaultDatabaseCopy

    ''' <summary>Each of the five codes reads its own column: low 1, medium 2, high 3, emergency 4, absolute 5.</summary>
    <Fact>
    Public Sub EachPriorityCodeReadsItsOwnColumn()
        For Each Mac As String In {"FF-FF-FF-00-00-01", "FF-FF-FF-00-00-02"}
            Assert.True(m_Access.Boxes_Add(New dbBox With {.MacNum = Mac}))
            Assert.True(m_Access.VolumeOffsets_Add(New dbVolumeOffsets With {.MacNum = Mac, .VolOffLow = 1, .VolOffMed = 2, .VolOffHigh = 3, .VolOffEmerg = 4, .VolOffAbs = 5}))
        Next

        For Each Code As Integer In {10, 20, 30, 40, 50}
            Dim Offsets(,) As Integer = Nothing
            Dim Count As Integer
            Assert.True(m_Access.VolumeOffsets_GetInfo(Code, Offsets, Count))
            Assert.Equal(1, Count)
            Assert.Equal(Code \ 10, Offsets(0, 0))
            Assert.Equal(2, Offsets(0, 1))
        Next
    End Sub

End Class
