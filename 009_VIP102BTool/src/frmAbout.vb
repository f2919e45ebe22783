Option Strict Off
Option Explicit On
Friend Class frmAbout

    Private Sub frmAbout_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Try
            Me.Icon = My.Resources.BoxGray
            Me.Text = "About " & WhoAmITitle
            lblTitle.Text = WhoAmITitle

            lblCopyright.Text = My.Application.Info.Copyright

            lblVersion.Text = "Version:  " & WhoAmIVers.ToString

            lblDisclaimer.Text = "Warning:  This computer program is protected by copyright law and international treaties.  Unauthorized reproduction or distribution of this program, or any portion of it, may result in severe civil and criminal penalties, and will be prosecuted to the maximum extent possible under the law."

            Dim s As String = GetDateReleased()
            ' An empty release date leaves the label blank instead of showing the prefix with
            ' nothing after it.
            If s.Length = 0 Then
                lblDateReleased.Text = ""
            Else
                lblDateReleased.Text = "Date Released:  " & s
            End If

            lblFramework.Text = GetFrameworkCaption()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Try
            Me.Close()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Builds "Microsoft .NET Framework major.minor.build" from Environment.Version, then refines
    ''' it from the registry for major version 4 or below; a major version above 4 keeps the plain
    ''' caption, and any exception returns an empty string.
    ''' </summary>
    Private Function GetFrameworkCaption() As String
        Dim retval As String
        Dim sKeyName As String
        Dim oMCURegKey As Microsoft.Win32.RegistryKey = Nothing
        Dim oRoot As Microsoft.Win32.RegistryKey
        Dim iSP As Integer
        Dim sTemp As String

        Try
            Dim ver As System.Version = Environment.Version
            retval = "Microsoft .NET Framework " & ver.Major & "." & ver.Minor & "." & ver.Build

            If ver.Major = 4 Then
                ' With Visual Studio .Net 2019, this doesn't work because there is no SP for .NET 4+. Instead, it appears 
                ' that you look for the version in: 
                '   HKLM\Software\Microsoft\NET Framework Setup\NDP\v4\Full
                ' The version value is in the "Version" value.
                oRoot = Microsoft.Win32.Registry.LocalMachine
                sKeyName = "Software\Microsoft\NET Framework Setup\NDP\v4\Full"
                oMCURegKey = oRoot.OpenSubKey(sKeyName)
                If Not (oMCURegKey Is Nothing) Then
                    sTemp = CType(oMCURegKey.GetValue("Version", ""), String)
                    ' The registry value is used only when it is not blank and starts with "4";
                    ' otherwise the caption from Environment.Version stays.
                    If (Not String.IsNullOrWhiteSpace(sTemp)) AndAlso sTemp.StartsWith("4") Then
                        retval = "Microsoft .NET Framework " & sTemp
                    End If
                End If
            ElseIf ver.Major < 4 Then
                oRoot = Microsoft.Win32.Registry.LocalMachine
                ' The key name is built from the full runtime version; a missing SP value defaults
                ' to 0 and leaves the caption as it is, while SP 1 appends " SP1".
                sKeyName = "Software\Microsoft\NET Framework Setup\NDP\v" & ver.Major & "." & ver.Minor & "." & ver.Build
                oMCURegKey = oRoot.OpenSubKey(sKeyName)
                If Not (oMCURegKey Is Nothing) Then
                    iSP = CType(oMCURegKey.GetValue("SP", 0), Integer)
                    If iSP > 0 Then
                        retval = retval & " SP" & iSP
                    End If
                End If
            End If

            Return retval

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return ""

        Finally
            ' Closes whichever subkey was opened, on success and after an exception alike; the
            ' LocalMachine root itself is not closed here.
            If Not (oMCURegKey Is Nothing) Then oMCURegKey.Close()
        End Try


    End Function

End Class
