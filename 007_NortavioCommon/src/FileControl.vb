Option Strict On
Imports System.IO

Public Module FileControl

    Public Function CopyFile(ByVal src As String, ByVal dest As String) As Boolean
        Dim IsOkay As Boolean = False
        Try
            IsOkay = CopyFile(src, dest, True)
            Return IsOkay
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function CopyFile(ByVal src As String, ByVal dest As String, _
                byVal ReplaceReadOnly As Boolean) As Boolean
        Dim IsOkay As Boolean = False
        Try
            ' already know these print the same file.
            If StrComp(Path.GetFullPath(src), Path.GetFullPath(dest), CompareMethod.Text) = 0 Then ' comparison should be case insensive
                IsOkay = False
                Exit Try
            End If

            ' A missing source returns False and leaves dest untouched.
            If (File.Exists(src)) Then
                ' The copy goes to a temporary file beside dest first, so a failed copy leaves dest
                ' as it was; a read-only dest with ReplaceReadOnly False makes this return False.
                Dim tmp As String = dest & "." & System.Guid.NewGuid().ToString("N") & ".tmp"
                Try
                    File.Copy(src, tmp)
                    If (RemoveFile(dest, ReplaceReadOnly)) Then
                        ' At this point the dst file will have been removed.
                        File.Move(tmp, dest)
                        ' Success is judged by dest existing afterwards, not by the copy call alone.
                        IsOkay = File.Exists(dest)
                    End If
                Finally
                    If File.Exists(tmp) Then RemoveFile(tmp, True)
                End Try
            End If
            Return IsOkay
        Catch ex As Exception
            Return IsOkay
        End Try
    End Function

    Public Function EnsurePathExists(ByVal DirPath As String) As Boolean
        Dim bRetVal As Boolean
        Try
            bRetVal = False
            ' Nothing or "" returns False rather than creating anything.
            If (DirPath Is Nothing) OrElse (DirPath.Length <= 0) Then
                Exit Try
            End If
            If Directory.Exists(DirPath) Then
                bRetVal = True
            Else
                ' CreateDirectory also builds any missing parent folders; the result is rechecked
                ' below.
                Directory.CreateDirectory(DirPath)
                If Directory.Exists(DirPath) Then
                    bRetVal = True
                End If
            End If
            Return bRetVal
        Catch ex As Exception
            Return bRetVal
        End Try
    End Function

    Public Function FileIsReadOnly(ByVal FileName As String) As Boolean
        Dim Attr As FileAttributes
        Dim bRetVal As Boolean = False
        Try
            ' An empty name or a missing file returns False, so False does not prove the file is
            ' writable.
            If Len(FileName) > 0 Then
                If File.Exists(FileName) Then
                    Attr = File.GetAttributes(FileName)
                    If (Attr And FileAttributes.ReadOnly) <> 0 Then
                        bRetVal = True
                    End If
                End If
            End If
            Return bRetVal
        Catch ex As Exception
            Return bRetVal
        End Try
    End Function

    Public Function FixPath(ByVal ourPath As String) As String
        Dim strChr As String
        Dim iLen As Integer
        Try
            iLen = Len(ourPath)
            ' Empty input stays "" rather than becoming "\", which would point at a drive root.
            If iLen = 0 Then Return ""
            strChr = Right(ourPath, 1)
            If strChr = "\" Then
                Return ourPath       ' This routine not needed.
            End If
            ' Only a backslash is checked, so "C:\Data" becomes "C:\Data\" but "C:\Data/" becomes
            ' "C:\Data/\".
            Return ourPath & "\"
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return ourPath
        End Try
    End Function

    ''' <summary>
    ''' The two-argument form always clears a read-only flag on dest.
    ''' </summary>
    Public Function MoveFile(ByVal src As String, ByVal dest As String) As Boolean
        Dim IsOkay As Boolean = False
        Try
            IsOkay = MoveFile(src, dest, True)
            Return IsOkay
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function MoveFile(ByVal src As String, ByVal dest As String, _
                             ByVal ReplaceReadOnly As Boolean) As Boolean
        Dim IsOkay As Boolean = False
        Try
            ' already know these print the same file.
            If StrComp(Path.GetFullPath(src), Path.GetFullPath(dest), CompareMethod.Text) = 0 Then ' comparison should be case insensive
                ' Unlike CopyFile, a move onto the same path counts as success and nothing moves.
                IsOkay = True
                Return IsOkay
            End If

            If (File.Exists(src)) Then
                ' File.Move throws if dest exists, so dest must be gone first.
                If (RemoveFile(dest, ReplaceReadOnly)) Then
                    ' At this point the dst file will have been removed.
                    File.Move(src, dest)
                    IsOkay = File.Exists(dest)
                End If
            End If
            Return IsOkay
        Catch ex As Exception
            Return IsOkay
        End Try
    End Function

    Public Function RemoveFile(ByVal src As String) As Boolean
        Dim IsOkay As Boolean = False
        Try
            IsOkay = RemoveFile(src, True) ' Override the read only attrinute .
            Return IsOkay
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function RemoveFile(ByVal src As String, ByVal RemoveReadOnly As Boolean) As Boolean
        Dim bRetVal As Boolean
        Dim bWriteable As Boolean
        Dim Attr As FileAttributes
        Try
            bRetVal = False
            bWriteable = True
            ' A missing file counts as removed, so callers can call this before every copy or
            ' move.
            If Not File.Exists(src) Then
                bRetVal = True ' The file is gone.
                Return bRetVal
            End If

            ' check for read only.
            Try
                ' Attribute errors are ignored here and the delete is still attempted.
                Attr = File.GetAttributes(src)
                If (Attr And FileAttributes.ReadOnly) <> 0 Then ' The file is readonly.
                    If RemoveReadOnly Then
                        Attr = Attr And Not FileAttributes.ReadOnly
                        File.SetAttributes(src, Attr)
                    Else
                        ' A read-only file with RemoveReadOnly False returns False without any
                        ' delete.
                        bWriteable = False ' attempt to delete will fail.
                    End If
                End If
            Catch
            End Try

            If bWriteable Then
                File.Delete(src)
                If Not File.Exists(src) Then bRetVal = True
            End If
            Return bRetVal
        Catch ex As Exception
            Return bRetVal
        End Try
    End Function

    ' Clears the read-only attribute of a file; a missing file returns False.
    Public Function ClearReadOnly(ByVal FileName As String) As Boolean
        Try
            If Not File.Exists(FileName) Then Return False
            File.SetAttributes(FileName, File.GetAttributes(FileName) And Not FileAttributes.ReadOnly)
            Return Not FileIsReadOnly(FileName)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ' Routine to clear a directory and all subdirectories.
    Public Sub RemoveFullPath(ByVal TargetDir As String)
        Dim Files() As String
        Dim TmpPath As String
        Try
            Dim bHadError As Boolean = False
            If Directory.Exists(TargetDir) Then
                Try
                    ' Attempt to just delete everything.
                    Directory.Delete(TargetDir, True)
                Catch ex1 As IO.IOException ' could not delete for any reason.
                    bHadError = True
                Catch ex1 As UnauthorizedAccessException ' probably a readonly file.
                    bHadError = True
                Catch ex1 As Exception ' Something else went wrong.
                    bHadError = False
                End Try
                ' Fallback clears read-only files one by one, recurses into subfolders, then
                ' retries the whole delete; all errors are swallowed, so the caller cannot tell if
                ' the tree is gone.
                If bHadError Then
                    ' OK.  Something was read only or locked.
                    Try
                        ' remove any files from this area.
                        Files = Directory.GetFiles(TargetDir)
                        For Each TmpPath In Files
                            RemoveFile(TmpPath, True)
                        Next
                    Catch ex2 As Exception
                    End Try
                    Try
                        ' Remove any sub folders.
                        Files = Directory.GetDirectories(TargetDir)
                        For Each TmpPath In Files
                            RemoveFullPath(TmpPath)
                        Next
                    Catch ex2 As Exception
                    End Try
                    Try
                        ' assume that this area has no more files in it.
                        Threading.Thread.Sleep(5)
                        Directory.Delete(TargetDir, True)
                    Catch ex2 As Exception
                    End Try
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

End Module
