Imports System.Collections
Imports System.Reflection
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums
Imports Xunit

''' <summary>
''' The device types of a fresh database: DEVTYPES holds every DeviceTypes value, and Add Sample
''' Devices offers each type a sample may be made of, under the type's description.
''' </summary>
<Collection("Program globals")>
Public Class DeviceTypesTests
    Inherits ToolData

    <Fact>
    Public Sub FreshDatabaseHoldsEveryDeviceType()
        Dim Types As Dictionary(Of Integer, dbDevType) = Nothing
        Assert.True(modVIPTool.dbAccess.DevTypes_GetAll(Types))
        For Each DevType As Integer In [Enum].GetValues(GetType(DeviceTypes))
            Assert.False(String.IsNullOrWhiteSpace(Types(DevType).Description), CType(DevType, DeviceTypes).ToString)
        Next
        Assert.Equal([Enum].GetValues(GetType(DeviceTypes)).Length, Types.Count)
    End Sub

    <Fact>
    Public Sub AddSampleDevicesOffersTheVisibleTypes()
        Dim Offered As New Dictionary(Of Integer, String)
        ' Its Load fills the list of all devices, as the Device menu opens it.
        Using F As New frmAddSampleDevices
            F.Show()
            For Each Item As Object In CType(GetType(frmAddSampleDevices).GetField("m_Items", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(F), IEnumerable)
                Offered.Add(CInt(Item.GetType.GetProperty("DevType").GetValue(Item)), CStr(Item.GetType.GetProperty("Description").GetValue(Item)))
            Next
        End Using

        For Each DevType As Integer In [Enum].GetValues(GetType(DeviceTypes))
            Dim Feats As DeviceFeatures = modVIPTool.DEVINFO(DevType)
            Assert.Equal(Feats.DeviceVisible AndAlso Not Feats.HideSample, Offered.ContainsKey(DevType))
        Next
        Assert.Equal("Page", Offered(DeviceTypes.DevPage))
        Assert.Equal("One-Way Speaker Plus InformaCast", Offered(DeviceTypes.DevOWSpkrPlusIC))
    End Sub

End Class
