' Prepares the program before its main form opens: it creates the error log, chooses a data folder
' and a log file inside it, and then refuses to start a second running copy. Any exception in
' these steps cancels startup and is reported.
Namespace My

    Partial Friend Class MyApplication

        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            Dim CreatedNew As Boolean

            Try
                ErrorLog = New clsLogWriter

                Dim platform As PlatformID = Environment.OSVersion.Platform
                ' Windows 9x-family platforms keep data beside the executable; every other
                ' platform uses a per-user local application data folder.
                If platform = PlatformID.Win32Windows Or platform = PlatformID.Win32S Then
                    PATH_DATA = My.Application.Info.DirectoryPath & System.IO.Path.DirectorySeparatorChar
                Else
                    PATH_DATA = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                                                       "Nortavio", "CAPDebugger") & System.IO.Path.DirectorySeparatorChar
                    If Not System.IO.Directory.Exists(PATH_DATA) Then
                        System.IO.Directory.CreateDirectory(PATH_DATA)
                    End If
                End If

                ' PATH_DATA always ends with a directory separator, so plain concatenation builds
                ' the file path.
                ErrorLog.LogFile = PATH_DATA & "CAPDebugger.log"

                ' Only one copy may run, since each binds the syslog and debug ports.
                AppMutex = New System.Threading.Mutex(False, "NortavioCAPDebuggerMutex", CreatedNew)
                ' CreatedNew is False when another process already holds a mutex of this name.
                ' Setting e.Cancel ends the program before its main form appears.
                If Not CreatedNew Then
                    e.Cancel = True
                    MsgBox(My.Application.Info.Title & " is already running.", MsgBoxStyle.Information, My.Application.Info.Title)
                End If

            Catch ex As Exception
                e.Cancel = True
                ErrorLog.WriteException(ex)
                MsgBox("The program could not be initialized." & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, My.Application.Info.Title)
            End Try
        End Sub

    End Class

End Namespace
