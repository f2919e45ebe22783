Imports System.IO
Imports ICSharpCode.SharpZipLib.Tar
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo.DeviceEnums
Imports Xunit

''' <summary>
''' An update sends a device its files as one tar that the device unpacks from its root (frmUpdate,
''' clsFileWriter.WriteDataTarFile), so each file must stand in the tar under the storage folder.
''' </summary>
<Collection("Program globals")>
Public Class UpdateTarTests
    Inherits ToolData

    Private ReadOnly m_Tar As String = Path.Combine(Path.GetTempPath(), "update_" & Guid.NewGuid().ToString("N") & ".tar")

    Public Overrides Sub Dispose()
        File.Delete(m_Tar)
        MyBase.Dispose()
    End Sub

    <Fact>
    Public Sub UpdateTarHoldsTheDeviceFilesUnderTheStorageFolder()
        ' A device loaded as a scan loads it, from the files of the stand-in's lobby device.
        Const Mac As String = "00-1A-2B-3C-00-02"
        Dim DevPath As String = frmScan.GetDevicePath(Mac)
        Dim Devices As String = Path.Combine(Path.GetDirectoryName(GetType(UpdateTarTests).Assembly.Location), "..", "..", "..", "..", "stubs", "DeviceStandIn", "devices")
        For Each FileName As String In Directory.GetFiles(Path.Combine(Devices, "lobby", "data"))
            File.Copy(FileName, DevPath & Path.GetFileName(FileName))
        Next
        Assert.True(modVIPTool.dbAccess.Boxes_AddEdit(New List(Of dbBox) From {New dbBox With {.MacNum = Mac, .IPAddr = "127.0.0.2",
            .DevType = DeviceTypes.DevPage, .ScanState = ScanStates.StateVersOK, .SoftwareMajor = 5, .SoftwareMinor = 2}}, False))
        Assert.True(New clsFileReader().ReadAllFilesIntoDB(Mac, DevPath, False, True, False, False, Nothing, False))

        Dim Result As WriteFilesResult = New clsFileWriter().WriteDataTarFile(Mac, DevPath, True, "/data", m_Tar, "root", Nothing)

        Assert.True(Result.Result)
        Dim Entries As New Dictionary(Of String, String)
        Using Tar As New TarInputStream(File.OpenRead(m_Tar), Text.Encoding.UTF8)
            Dim Entry As TarEntry = Tar.GetNextEntry()
            Do While Entry IsNot Nothing
                Using Content As New MemoryStream
                    Tar.CopyEntryContents(Content)
                    Entries(Entry.Name) = Text.Encoding.UTF8.GetString(Content.ToArray())
                End Using
                Entry = Tar.GetNextEntry()
            Loop
        End Using
        Assert.All(Entries.Keys, Sub(Name) Assert.StartsWith("data/", Name))
        Assert.Contains("boxname=Lobby Paging", Entries("data/system.ini"))
    End Sub

End Class
