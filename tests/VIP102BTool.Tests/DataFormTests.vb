Imports System.IO
Imports System.Windows.Forms
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo.DeviceEnums
Imports Xunit

''' <summary>
''' The data forms on sample devices, as a user works them: each form is shown (its Load reads the
''' data), a value is entered and applied, and a new form shows what was kept.
''' </summary>
<Collection("Program globals")>
Public Class DataFormTests
    Inherits ToolData

    ''' <summary>
    ''' Showing the form runs its Load, which reads the stored data. The form is returned with its
    ''' own type, so a test can open it straight in a Using statement.
    ''' </summary>
    Private Shared Function Shown(Of T As Form)(F As T) As T
        F.Show()
        Return F
    End Function

    ''' <summary>
    ''' Returns every column of the row, the first included, so a row can be compared with an array
    ''' literal.
    ''' </summary>
    Private Shared Function Texts(Item As ListViewItem) As String()
        Return Item.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text).ToArray()
    End Function

    ''' <summary>
    ''' Reads the device record again from the database, so the checks see what the forms stored
    ''' rather than a copy held in memory.
    ''' </summary>
    Private Shared Function GetBox(Mac As String) As dbBox
        Dim BoxRec As dbBox = Nothing
        Assert.True(modVIPTool.dbAccess.Boxes_GetItem(BoxRec, Mac))
        Return BoxRec
    End Function

    <Fact>
    Public Sub ScopeAndCIDRingingListsKeepANewEntry()
        ' The trunk sample gives the CID ringing entry a device to mark; the last check of this
        ' test looks at that mark.
        Dim Trunk As String = ToolData.AddSamples(DeviceTypes.DevTrunk, 1)(0)

        Using F As frmScope = Shown(New frmScope)
            F.txtDesc.Text = "Zone 1" : F.txtAddr1.Text = "239.1.1.1" : F.txtPort1.Text = "5000"
            F.txtAddr2.Text = "239.1.1.2" : F.txtPort2.Text = "5002"
            F.cmdAdd.PerformClick()
        End Using
        Using F As frmScope = Shown(New frmScope)
            ' The second form reads its rows afresh, so this proves the scope was stored. A row
            ' shows its number, its description and each address joined to its port by " : ".
            Assert.Contains({"1", "Zone 1", "239.1.1.1 : 5000", "239.1.1.2 : 5002"}, F.lvScopes.Items.Cast(Of ListViewItem).Select(AddressOf Texts))
        End Using

        ' A CID ringing entry is kept for every device that supports it, which must then be updated.
        Using F As frmCIDRinging = Shown(New frmCIDRinging)
            F.txtFromMin.Text = "555-100-0000" : F.txtFromMax.Text = "555-199-9999" : F.txtDest.Text = "101"
            F.cmdAdd.PerformClick()
        End Using
        Using F As frmCIDRinging = Shown(New frmCIDRinging)
            ' Assert.Single also proves that exactly one range exists after the add.
            Assert.Equal({"555-100-0000", "555-199-9999", "101"}, Texts(Assert.Single(F.lvRanges.Items.Cast(Of ListViewItem))))
        End Using
        Assert.True(GetBox(Trunk).UpdateRequired)
    End Sub

    <Fact>
    Public Sub NetworkDialogsKeepTheirSettings()
        Dim Mac As String = ToolData.AddSamples(DeviceTypes.DevPage, 1)(0)

        ' A new sample device starts with VLAN disabled.
        Using F As frmVLAN = Shown(New frmVLAN With {.MacNum = Mac})
            Assert.True(F.rbDisabled.Checked)
            F.rbStatic.Checked = True : F.txtStaticID.Text = "100"
            F.cmdOK.PerformClick()
            ' The OK click must end with DialogResult OK. The next form then shows whether the
            ' static ID was kept.
            Assert.Equal(DialogResult.OK, F.DialogResult)
        End Using
        Using F As frmVLAN = Shown(New frmVLAN With {.MacNum = Mac})
            Assert.True(F.rbStatic.Checked)
            Assert.Equal("100", F.txtStaticID.Text)
        End Using

        Using F As frmWiFi = Shown(New frmWiFi With {.MacNum = Mac})
            F.txtWiFiSSID.Text = "Site Net"
            F.cmdOK.PerformClick()
            Assert.Equal(DialogResult.OK, F.DialogResult)
        End Using
        Using F As frmWiFi = Shown(New frmWiFi With {.MacNum = Mac})
            Assert.Equal("Site Net", F.txtWiFiSSID.Text)
        End Using
        ' After the VLAN and WiFi changes, the device's record is marked as needing an update.
        Assert.True(GetBox(Mac).UpdateRequired)
    End Sub

    <Fact>
    Public Sub DeviceTabsKeepWhatIsApplied()
        Dim Mac As String = ToolData.AddSamples(DeviceTypes.DevVideoDoor, 1)(0)

        Using F As frmProperties = Shown(New frmProperties With {.MacNum = Mac})
            ' The name box is filled from the device record, so before any edit it matches
            ' BoxName.
            Assert.Equal(GetBox(Mac).BoxName, F.txtName.Text)
            F.txtName.Text = "Front Door" : F.txtComments.Text = "by the lobby"
            F.cmdApply.PerformClick()
        End Using
        Using F As frmProperties = Shown(New frmProperties With {.MacNum = Mac})
            Assert.Equal({"Front Door", "by the lobby"}, {F.txtName.Text, F.txtComments.Text})
        End Using
        ' Apply writes the name into the device record itself, not only into the form's own data.
        Assert.Equal("Front Door", GetBox(Mac).BoxName)

        Using F As frmVideo = Shown(New frmVideo With {.MacNum = Mac})
            F.txtDvrStream.Text = "1" : F.txtDvrDest.Text = "239.2.2.2" : F.txtDvrPort.Text = "6000" : F.txtDvrRtpPload.Text = "100"
            F.cmdApply.PerformClick()
        End Using
        Using F As frmVideo = Shown(New frmVideo With {.MacNum = Mac})
            Assert.Equal({"1", "239.2.2.2", "6000", "100"}, {F.txtDvrStream.Text, F.txtDvrDest.Text, F.txtDvrPort.Text, F.txtDvrRtpPload.Text})
        End Using
    End Sub

    <Fact>
    Public Sub PolycomChannelChangeAfterAFailedSaveShowsTheStoredAddress()
        Dim Mac As String = ToolData.AddSamples(DeviceTypes.DevPage, 1)(0)
        Assert.True(modVIPTool.dbAccess.Polycom_Add(New dbPolycom With {.MacNum = Mac, .PolyEnabled = True, .PolyMCast = "239.1.1.1", .PolyPort = 5000}))

        Using F As frmPolycom = Shown(New frmPolycom With {.MacNum = Mac})
            F.txtAddr.Text = "239.9.9.9" : F.txtPort.Text = "5002"

            ' An open transaction makes the save fail without a message; the user then continues
            ' to channel 2, and the unsaved address is discarded.
            Dim Trans As String = ""
            ' The transaction is opened on the same dbAccess the form uses and stays open until
            ' the rollback below.
            Assert.True(modVIPTool.dbAccess.Transaction_Begin(Trans))
            ' A Windows Forms timer ticks on the UI thread, so it still fires while a modal box
            ' runs its message loop. Every 200 ms it answers Yes on each open form other than F.
            Using Answer As New Timer With {.Interval = 200, .Enabled = True}
                AddHandler Answer.Tick, Sub()
                                            ' ToList copies the list first: setting DialogResult
                                            ' closes a box, which would change OpenForms while it
                                            ' is being enumerated.
                                            For Each Box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(B) B IsNot F).ToList()
                                                Box.DialogResult = DialogResult.Yes
                                            Next
                                        End Sub
                ' The selection change runs its handler, and any question box it raises, before
                ' the call returns. That is why the timer is created first and disposed only
                ' afterwards.
                F.cboChannel.SelectedIndex = 1
            End Using
            ' Rolling back ends the transaction, so the checks below and the data left for Dispose
            ' are not affected by it.
            Assert.True(modVIPTool.dbAccess.Transaction_Rollback(Trans))

            Assert.Equal({"239.1.1.1", "5000"}, {F.txtAddr.Text, F.txtPort.Text})
            ' Apply is disabled because the typed address was discarded and nothing is waiting to
            ' be saved.
            Assert.False(F.cmdApply.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub ContactDefaultsAreKeptInTheAddressBook()
        ' PATH_DATA lies inside this test's own temporary home, so the address book file starts
        ' empty and is deleted in Dispose.
        Dim BookFile As String = Path.Combine(VoipShared.PATH_DATA, "contacts.xml")
        Dim Book As New Contacts.ManagedAddressBook(BookFile)
        Assert.True(Book.AddContact(New dbContactAddress With {.ContactID = "C1", .Company = "Acme Wiring", .Contractor = True}))
        Assert.True(Book.AddContact(New dbContactAddress With {.ContactID = "C2", .Company = "Best Wiring", .Contractor = True}))

        Using F As Contacts.frmContactDefaults = Shown(New Contacts.frmContactDefaults With {.ManagedAB = Book})
            ' The list starts with "(None)" and then lists each contractor, so index 2 selects
            ' "Best Wiring".
            Assert.Equal({"(None)", "Acme Wiring", "Best Wiring"}, F.cboContractor.Items.Cast(Of Object).Select(Function(i) i.ToString).ToArray())
            F.cboContractor.SelectedIndex = 2
            F.cmdOK.PerformClick()
        End Using
        ' A new address book is read from the same file, so the choice must have been written to
        ' disk.
        Using F As Contacts.frmContactDefaults = Shown(New Contacts.frmContactDefaults With {.ManagedAB = New Contacts.ManagedAddressBook(BookFile)})
            Assert.Equal("Best Wiring", F.cboContractor.Text)
            Assert.Equal("(None)", F.cboCustomer.Text)
        End Using
    End Sub

    <Fact>
    Public Sub CopiedFlasherCountMarksTheDestinationForUpdate()
        Dim Macs As List(Of String) = ToolData.AddSamples(DeviceTypes.DevSpkrPlus, 2)
        ' Only the source device has a flasher, and the destination starts without an update mark.
        Assert.True(modVIPTool.dbAccess.Boxes_SetNumFlashers(Macs(0), 1))
        Assert.False(GetBox(Macs(1)).UpdateRequired)

        Using F As frmCopySettings = Shown(New frmCopySettings With {.CopyType = frmCopySettings.CopyTypes.CopyHwOptions, .MacNum = Macs(0)})
            For i As Integer = 0 To F.clbFrom.Items.Count - 1
                ' Only the flasher option is checked; every other hardware option is cleared, so
                ' nothing else is copied.
                F.clbFrom.SetItemChecked(i, DirectCast(F.clbFrom.Items(i), clsItemForList).ItemVal = ItemsToCopy.HwOptionFlasher)
            Next
            F.cmdToAll.PerformClick()
            F.cmdCopy.PerformClick()
            ' The end of the copy shows as cmdContinue becoming visible. The loop pumps messages
            ' so the copy can progress, and gives up after 30 seconds so that the assertions
            ' report the failure.
            Dim Until As Date = Date.Now.AddSeconds(30)
            While Not F.cmdContinue.Visible AndAlso Date.Now < Until
                Application.DoEvents()
            End While
        End Using
        Assert.Equal(1, GetBox(Macs(1)).Flashers)
        Assert.True(GetBox(Macs(1)).UpdateRequired)
    End Sub

    <Fact>
    Public Sub CodeErrorsListsBothDevicesOfASharedDialCode()
        For Each Mac As String In ToolData.AddSamples(DeviceTypes.DevPage, 2)
            Dim Chan As New dbChannel
            modDefaultVIP.InitDefaults(Chan, DeviceTypes.DevPage)
            ' Both devices get dial code 101 on channel 0, which creates a conflict between them.
            Chan.MacNum = Mac : Chan.Channel = 0 : Chan.DialCode = "101"
            Assert.True(modVIPTool.dbAccess.Channels_Add(Chan))
        Next
        Dim Conflicts As List(Of dbCodeItem) = Nothing
        Assert.True(modVIPTool.dbAccess.DialCodes_GetAllConflicts(Conflicts))

        Using F As frmCodeErrors = Shown(New frmCodeErrors With {.ErrorType = frmCodeErrors.CodeErrorTypes.AllConflicts, .InvalidCodes = Conflicts})
            Assert.Equal("The following dial code conflicts have been detected:", F.lblMsg.Text)
            ' Each row's columns are joined with spaces and sorted, because the row order is not
            ' fixed. Stored channel 0 is shown as "Channel 1".
            Assert.Equal({"101 Channel Dial Code : Sample 1 : Channel 1", "101 Channel Dial Code : Sample 2 : Channel 1"},
                         F.lvCodes.Items.Cast(Of ListViewItem).Select(Function(i) String.Join(" ", Texts(i))).OrderBy(Function(s) s).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub GroupWithDisagreeingAddressesLoadsNoMarkerIntoTheAddressBox()
        ' The system's group 101 and a device's copy of it name different multicast addresses.
        Dim Mac As String = ToolData.AddSamples(DeviceTypes.DevPage, 1)(0)
        ' Two rows for group 101: one under MAC 00-00-00-00-00-00, the other under the sample's
        ' MAC (bound as @p0). They share port 5000 but name different addresses.
        RunSql(VoipShared.SYSTEM_DB, "INSERT INTO GROUPS (MacNum, GroupID, GroupName, MulticastAddr, MulticastPort, Priority) " &
               "VALUES ('00-00-00-00-00-00', '101', 'Lobby', '239.1.1.1', 5000, 10), (@p0, '101', 'Lobby', '239.1.1.2', 5000, 10)", Mac)

        Using F As frmGroupCache = Shown(New frmGroupCache)
            F.lvCodes.Items.Cast(Of ListViewItem).Single(Function(i) Texts(i).Contains("101")).Selected = True
            ' The two addresses disagree, so the address box stays empty, while the port box shows
            ' 5000, which both rows agree on.
            Assert.Equal({"", "5000"}, {F.txtMulticastAddr.Text, F.txtMulticastPort.Text})
        End Using
    End Sub

End Class
