Partial Module modUtility

    Public Const REG_KEY_SETTINGS As String = "Settings"


    'extract and return just the FileName portion of the passed FilePath
    Public Function ExtractFileName(ByVal FilePath As String) As String

        Dim lPos As Integer
        Dim sTemp As String

        sTemp = ""

        Try

            If (Len(FilePath) > 0) Then
                'get the position of the last separator (a backslash on Windows)
                lPos = InStrRev(FilePath, IO.Path.DirectorySeparatorChar)
                ' Both checks are needed: no separator gives "" rather than the whole string, and
                ' a trailing separator gives "". Example: "C:\logs\a.txt" has its last backslash
                ' at 8, so the result is "a.txt".
                If ((lPos > 0) And (lPos < Len(FilePath))) Then
                    sTemp = Mid(FilePath, lPos + 1)
                End If
            End If
            'return whatever we have
            ExtractFileName = sTemp
        Catch ex As Exception
            ErrorLog.WriteException(ex)
            ExtractFileName = sTemp
        End Try
    End Function

    Public Function FixPath(ByVal ourPath As String) As String

        Try

            ' An empty path stays empty instead of becoming "\".
            If (Len(ourPath) = 0) Then
                FixPath = ""
            ElseIf (Right(ourPath, 1) = "\") Then
                FixPath = ourPath
            Else
                FixPath = ourPath & "\"
            End If
        Catch ex As Exception
            ErrorLog.WriteException(ex)
            FixPath = ourPath
        End Try
    End Function


    Public Function GetFilePathFromReg(ByVal PathKey As String, ByVal DefaultPath As String) As String

        Dim sTemp As String

        sTemp = ""

        'get the last path from the registry
        Try
            sTemp = Trim(GetSetting(My.Application.Info.Title, REG_KEY_SETTINGS, PathKey, ""))

            'insure that it exists
            If (Len(sTemp) > 0) Then
                If (System.IO.Directory.Exists(sTemp) = True) Then
                    sTemp = FixPath(sTemp)
                Else
                    sTemp = ""
                End If
            End If
        Catch ex As Exception

        End Try

        Try
            'if we don't have a value, use the default value
            If ((Len(sTemp) = 0) And (Len(DefaultPath) > 0)) Then
                ' The default is used as given and is not passed through FixPath, so it may lack a
                ' trailing backslash.
                sTemp = DefaultPath

                'make sure it exists
                If (System.IO.Directory.Exists(sTemp) = False) Then
                    System.IO.Directory.CreateDirectory(sTemp)
                    ' Returns "" when the default folder cannot be created.
                    If (System.IO.Directory.Exists(sTemp) = False) Then
                        sTemp = ""
                    End If
                End If
            End If

            GetFilePathFromReg = sTemp
        Catch ex As Exception
            ErrorLog.WriteException(ex)
            GetFilePathFromReg = ""
        End Try

    End Function


    Public Function RemoveFile(ByVal src As String) As Boolean
        'if the indicated file exists, it's deleted.
        'Returns true if the file didn't exist or if it was deleted successfully.
        'Returns false if the file did exist and if it wasn't deleted successfully.
        Try
            Dim attr As IO.FileAttributes

            ' Returns True when the file is missing, since there is nothing left to remove.
            If System.IO.File.Exists(src) = False Then
                RemoveFile = True
                Exit Function
            End If


            ' File.Delete throws on a read-only file, so the flag is cleared first. A failure here
            ' is ignored, and the delete below decides the result.
            Try
                attr = IO.File.GetAttributes(src)
                If (attr And IO.FileAttributes.ReadOnly) <> 0 Then
                    attr = attr And Not IO.FileAttributes.ReadOnly
                    System.IO.File.SetAttributes(src, attr)
                End If
            Catch ex As Exception

            End Try



            System.IO.File.Delete(src)
            ' Success is judged by whether the file is still there afterwards, not just by Delete
            ' returning.
            If System.IO.File.Exists(src) = True Then
                RemoveFile = False
            Else
                RemoveFile = True
            End If

        Catch ex As Exception
            RemoveFile = False
        End Try
    End Function

    Public Function SaveFilePathToReg(ByVal PathKey As String, ByVal FileName As String) As Boolean
        'save the passed file, but only the auto-calculated Path portion of that file; not the actual FileName portion

        Dim FilePath As String

        Try

            Dim lPos As Integer

            If (Len(FileName) > 0) Then
                'get the position of the last separator (a backslash on Windows)
                lPos = InStrRev(FileName, IO.Path.DirectorySeparatorChar)
                If lPos > 0 Then
                    ' The trailing separator is kept, so "C:\logs\a.txt" saves "C:\logs\". A name
                    ' with no separator saves nothing but still returns True.
                    FilePath = Mid(FileName, 1, lPos)
                    SaveSetting(My.Application.Info.Title, REG_KEY_SETTINGS, PathKey, FilePath)
                End If
            End If

            SaveFilePathToReg = True
        Catch ex As Exception
            ErrorLog.WriteException(ex)
            SaveFilePathToReg = False
        End Try
    End Function

End Module
