Option Strict On
Option Explicit On
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

Friend Class frmAbout
    Inherits System.Windows.Forms.Form

    Private Sub frmAbout_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Try
            Me.Text = "About " & My.Application.Info.Title

            lblTitle.Text = My.Application.Info.Title
            lblCopyright.Text = My.Application.Info.Copyright

            Dim Vers As String = My.Application.Info.Version.ToString

            lblVersion.Text = "Version:  " & Vers
            lblDisclaimer.Text = "Warning:  This computer program is protected by copyright law and international treaties.  Unauthorized reproduction or distribution of this program, or any portion of it, may result in severe civil and criminal penalties, and will be prosecuted to the maximum extent possible under the law."

            lblFramework.Text = GetFrameworkCaption()

        Catch ex As Exception
            ErrorLog.WriteException(ex)
        End Try

    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Try
            Me.Close()
        Catch ex As Exception
            ErrorLog.WriteException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Starts from Environment.Version as major.minor.build. Runtime 4 may swap in the registry
    ''' Version value, and runtimes below 4 may get a service pack suffix. Any exception gives an
    ''' empty string.
    ''' </summary>
    Private Function GetFrameworkCaption() As String

        Dim RetVal As String
        Dim Revision As Integer
        Dim Version As Version

        Dim sKeyName As String
        Dim sKeyValue As String
        Dim MyNetKey As RegistryKey = Nothing

        Try

            Version = Environment.Version

            RetVal = "Microsoft .NET Framework " & Version.Major & "." & Version.Minor & "." & Version.Build

            ' A major version above 4 takes neither branch and keeps the base caption.
            If Version.Major = 4 Then


                'New registry key for .NET 4:
                'HKEY_LOCAL_MACHINE\Software\Microsoft\NET Framework Setup\NDP\v4\Full
                'Version=4.0.30319'
                sKeyName = "Software\Microsoft\NET Framework Setup\NDP\v4\Full"

                MyNetKey = Registry.LocalMachine.OpenSubKey(sKeyName)

                If Not MyNetKey Is Nothing Then

                    sKeyValue = CStr(MyNetKey.GetValue("Version", ""))
                    ' A missing or blank value, or one not starting with "4", keeps the
                    ' Environment.Version caption.
                    If Not String.IsNullOrWhiteSpace(sKeyValue) AndAlso sKeyValue.StartsWith("4") Then
                        RetVal = "Microsoft .NET Framework " & sKeyValue
                    End If
                End If

            ElseIf Version.Major < 4 Then

                ' For runtime 2.0.50727 this opens NDP\v2.0.50727, and an SP value of 1 yields
                ' "Microsoft .NET Framework 2.0.50727 SP1".
                sKeyName = "Software\Microsoft\NET Framework Setup\NDP\v" & Version.Major & "." & Version.Minor & "." & Version.Build
                MyNetKey = Registry.LocalMachine.OpenSubKey(sKeyName)

                If Not MyNetKey Is Nothing Then


                    Revision = CInt(MyNetKey.GetValue("SP", 0))
                    If Revision > 0 Then
                        RetVal = RetVal & " SP" & Revision
                    End If

                End If

            End If

            GetFrameworkCaption = RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            GetFrameworkCaption = ""
        Finally
            ' Closing here releases the key whether or not reading it threw.
            If Not MyNetKey Is Nothing Then
                MyNetKey.Close()
            End If
        End Try

    End Function

End Class
