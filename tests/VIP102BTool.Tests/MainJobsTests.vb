Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo.DeviceEnums
Imports Xunit

''' <summary>
''' frmMaine's file jobs on sample devices, through the members its menu handlers call: a saved
''' snapshot opened again, the CSV export and Remove All Devices. The main form is made but not
''' shown; its tree is filled as the window's would be.
''' </summary>
<Collection("Program globals")>
Public Class MainJobsTests
    Inherits ToolData

    Private ReadOnly m_Main As New frmMaine
    Private ReadOnly m_File As String = Path.Combine(Path.GetTempPath(), "mainjob_" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        ' The window's Load sets up the tree and lists; its start screen is not wanted here.
        modVIPTool.PASS_TRACK = New clsPassTrack(modVIPTool.DEVINFO.GetAllDefaultPasswords())
        CallMain("frmMaine_Load", m_Main, EventArgs.Empty)
        m_Main.TimerStartup.Enabled = False
    End Sub

    Public Overrides Sub Dispose()
        m_Main.Dispose()
        MyBase.Dispose()
        If File.Exists(m_File) Then File.Delete(m_File)
    End Sub

    Private Function CallMain(Name As String, ParamArray Args As Object()) As Object
        Return GetType(frmMaine).GetMethod(Name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(m_Main, Args)
    End Function

    ''' <summary>Runs a menu handler; the question it asks is answered Yes, as the user would.</summary>
    Private Sub CallMainAnsweringYes(Name As String)
        Using Answer As New Timer With {.Interval = 200, .Enabled = True}
            AddHandler Answer.Tick, Sub()
                                        For Each Box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(F) F IsNot m_Main).ToList()
                                            Box.DialogResult = DialogResult.Yes
                                        Next
                                    End Sub
            CallMain(Name, m_Main, EventArgs.Empty)
        End Using
    End Sub

    Private Shared Function BoxMacs() As HashSet(Of String)
        Dim Macs As HashSet(Of String) = Nothing
        Assert.True(modVIPTool.dbAccess.Boxes_GetMacs(Macs, New BoxConditions With {.IncludeIgnored = True}))
        Return Macs
    End Function

    ''' <summary>MACs of the box nodes in the main form's tree.</summary>
    Private Function TreeMacs() As HashSet(Of String)
        Dim Macs As New HashSet(Of String)
        Dim Walk As Action(Of TreeNodeCollection) = Nothing
        Walk = Sub(Nodes)
                   For Each Node As TreeNode In Nodes
                       If Node.Name.StartsWith("B") Then Macs.Add(Node.Name.Substring(1))
                       Walk(Node.Nodes)
                   Next
               End Sub
        Walk(m_Main.treeHW.Nodes)
        Return Macs
    End Function

    <Fact>
    Public Sub SavedSnapshotOpensAgainWithTheSameDevices()
        ' A new job; the snapshot's name stands for the one the user picks in Save's file dialog.
        Assert.True(CBool(CallMain("PerformNewFile", False)))
        Dim Macs As New HashSet(Of String)(ToolData.AddSamples(DeviceTypes.DevPage, 2))
        GetType(frmMaine).GetField("m_SnapshotFile", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(m_Main, m_File)
        Assert.True(CBool(CallMain("PerformSaveSnapshot", False, False, "")))

        ' New clears the job; opening the snapshot brings its devices back, in the tree too.
        Assert.True(CBool(CallMain("PerformNewFile", False)))
        Assert.Empty(BoxMacs())
        Assert.True(CBool(CallMain("PerformOpenFile", False, m_File)))
        Assert.True(BoxMacs().SetEquals(Macs))
        Assert.True(TreeMacs().SetEquals(Macs))
    End Sub

    <Fact>
    Public Sub CsvExportHasARowForEachSampleDevice()
        Dim Macs As List(Of String) = ToolData.AddSamples(DeviceTypes.DevPage, 2)

        ' Export to CSV writes the file the user picks through clsFileWriter.
        Assert.True(New clsFileWriter().ExportToCSVFile(m_File))

        Dim Rows As String() = File.ReadAllLines(m_File)
        Assert.Equal(3, Rows.Length)
        Assert.StartsWith("MacNum,BoxName,IPAddress,TypeID,", Rows(0))
        For Each Mac As String In Macs
            Assert.Single(Rows, Function(Row) Row.StartsWith(Mac & ",") AndAlso Row.Contains(",127.0.0."))
        Next
    End Sub

    <Fact>
    Public Sub RemoveAllLeavesNoBoxes()
        ToolData.AddSamples(DeviceTypes.DevPage, 2)
        m_Main.RefreshDisplay(True, True, True, True)
        Assert.Equal(2, TreeMacs().Count)

        CallMainAnsweringYes("mnuRemoveAll_Click")

        Assert.Empty(BoxMacs())
        Assert.Empty(TreeMacs())
    End Sub

    <Fact>
    Public Sub RemoveAllToolPasswordsLeavesOnlyTheFactoryDefault()
        ' A remembered main password, an extra one a device accepted and one no device accepted.
        Dim Track As clsPassTrack = modVIPTool.PASS_TRACK
        Track.InitFromFiles(Path.Combine(VoipShared.PATH_DATA, "VIP102Info.txt"), Path.Combine(VoipShared.PATH_DATA, "VIP102Info_Backup.txt"),
                            Path.Combine(VoipShared.PATH_DATA, "VIP102Info_Change.txt"))
        Assert.True(Track.UpdateToolPassword("main-pw", True))
        Track.AddExtraPasswd("accepted-pw")
        Track.SetPasswdUsed(False, "accepted-pw")
        Track.AddExtraPasswd("unused-pw")

        CallMainAnsweringYes("mnuPasswdRemove_Click")

        Assert.Equal({"factory-pw"}, Track.GetPasswdsAsStrings("factory-pw"))
    End Sub

End Class
