' Device stand-in (not part of the product): plays hardware devices of the suite on loopback
' addresses so that the main program and CAPDebugger can be run without devices.
'
' Usage: mono DeviceStandIn.exe DEVICE_FOLDER [DEVICE_FOLDER ...]
' Each folder holds standin.ini (see devices/*/standin.ini) and the device's files. Each device
' listens on its own loopback address (IPAddr of standin.ini, 127.0.0.x): the UDP setup port, the
' Telnet command line and the TCP file port. FTP is served per device by ftp_server.py (started by
' start.sh). Runs until stopped (Ctrl+C or kill).

Module Program

    Public Function Main(ByVal Args() As String) As Integer
        Dim Parts As New List(Of IDisposable)
        If Args.Length = 0 Then
            Console.WriteLine("usage: mono DeviceStandIn.exe DEVICE_FOLDER [DEVICE_FOLDER ...]")
            Return 1
        End If

        Try
            For Each Folder As String In Args
                Dim Device As New StandInDevice(Folder)
                Dim Setup As New SetupPort(Device)
                Parts.Add(Setup)
                Setup.Start()
                If Device.GetInt("TelnetPort", 23) > 0 Then
                    Dim Telnet As New TelnetServer(Device)
                    Parts.Add(Telnet)
                    Telnet.Start()
                End If
                If Device.GetInt("TcpFilePort", 4120) > 0 Then
                    Dim Files As New TcpFileServer(Device)
                    Parts.Add(Files)
                    Files.Start()
                End If
                Console.WriteLine("[{0}] {1} ({2}, type {3}, MAC {4}) on {5}: setup port {6}, telnet {7}, tcp files {8}",
                                  Device.Name, Device.BoxName, Device.GetValue("Model"), Device.GetValue("DevType"), Device.MacNum,
                                  Device.IPAddr, Device.GetInt("SetupPort", 4097), Device.GetInt("TelnetPort", 23), Device.GetInt("TcpFilePort", 4120))
            Next
        Catch ex As Exception
            Console.WriteLine("DeviceStandIn: " & ex.Message)
            For Each Part As IDisposable In Parts
                Part.Dispose()
            Next
            Return 2
        End Try

        Dim Done As New ManualResetEvent(False)
        AddHandler Console.CancelKeyPress, Sub(sender, e)
                                               e.Cancel = True
                                               Done.Set()
                                           End Sub
        Console.WriteLine("DeviceStandIn: running, Ctrl+C stops")
        Done.WaitOne()
        For Each Part As IDisposable In Parts
            Part.Dispose()
        Next
        Return 0
    End Function

    ''' <summary>
    ''' The address a device listens on; only loopback addresses (127.0.0.0/8) are accepted.
    ''' </summary>
    Public Function LoopbackAddress(ByVal Text As String) As IPAddress
        Dim Addr As IPAddress = Nothing
        If Not IPAddress.TryParse(If(Text, "").Trim, Addr) OrElse Not IPAddress.IsLoopback(Addr) OrElse
           Addr.AddressFamily <> AddressFamily.InterNetwork Then
            Throw New ArgumentException("IPAddr must be a loopback address (127.0.0.x), not '" & Text & "'")
        End If
        Return Addr
    End Function

End Module
