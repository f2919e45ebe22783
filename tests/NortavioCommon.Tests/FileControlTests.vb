Imports System.IO
Imports Nortavio.Common
Imports Xunit

Public Class FileControlTests
    Implements IDisposable

    ''' <summary>
    ''' The folder is only named here. Tests create it as needed, and Dispose removes it with
    ''' everything inside.
    ''' </summary>
    Private ReadOnly m_Dir As String = Path.Combine(Path.GetTempPath(), "fc_" & Guid.NewGuid().ToString("N"))

    Public Sub Dispose() Implements IDisposable.Dispose
        FileControl.RemoveFullPath(m_Dir)
    End Sub

    <Fact>
    Public Sub CopyReplacesAReadOnlyTargetOnlyWhenAllowed()
        ' EnsurePathExists creates m_Dir and its sub folder in one call.
        Assert.True(FileControl.EnsurePathExists(Path.Combine(m_Dir, "sub")))
        Dim Src As String = Path.Combine(m_Dir, "a.txt")
        Dim Dst As String = Path.Combine(m_Dir, "sub", "b.txt")
        File.WriteAllText(Src, "new")
        File.WriteAllText(Dst, "old")
        File.SetAttributes(Dst, FileAttributes.ReadOnly)

        ' With False as the third argument, a read-only target stays untouched and the copy fails.
        ' The two-argument call replaces it. Copying a file onto itself returns False.
        Assert.False(FileControl.CopyFile(Src, Dst, False))
        Assert.Equal("old", File.ReadAllText(Dst))
        Assert.True(FileControl.CopyFile(Src, Dst))
        Assert.Equal("new", File.ReadAllText(Dst))
        Assert.False(FileControl.CopyFile(Src, Src))
    End Sub

    <Fact>
    Public Sub CopyOrMoveOntoTheSameFileByAnotherSpellingKeepsIt()
        Assert.True(FileControl.EnsurePathExists(Path.Combine(m_Dir, "sub")))
        Dim Src As String = Path.Combine(m_Dir, "a.txt")
        ' sub\..\a.txt names the same file as Src under another spelling.
        Dim SameFile As String = Path.Combine(m_Dir, "sub", "..", "a.txt")
        File.WriteAllText(Src, "only copy")

        ' A copy onto the same file returns False, while a move returns True. Both leave the only
        ' copy and its text in place.
        Assert.False(FileControl.CopyFile(SameFile, Src))
        Assert.True(FileControl.MoveFile(SameFile, Src))
        Assert.Equal("only copy", File.ReadAllText(Src))
    End Sub

    <Fact>
    Public Sub RemoveFileAndClearReadOnly()
        Directory.CreateDirectory(m_Dir)
        Dim F As String = Path.Combine(m_Dir, "ro.txt")
        File.WriteAllText(F, "x")
        File.SetAttributes(F, FileAttributes.ReadOnly)
        ' With False, a read-only file is not removed. After ClearReadOnly the default call
        ' removes it.
        Assert.False(FileControl.RemoveFile(F, False))
        Assert.True(FileControl.ClearReadOnly(F))
        Assert.False(FileControl.FileIsReadOnly(F))
        Assert.True(FileControl.RemoveFile(F))
        Assert.False(File.Exists(F))
        ' A file that is gone counts as removed, but has no attribute to clear.
        Assert.True(FileControl.RemoveFile(F))
        Assert.False(FileControl.ClearReadOnly(F))
        ' The folder removal is checked here too, and Dispose then runs on a folder already gone.
        FileControl.RemoveFullPath(m_Dir)
        Assert.False(Directory.Exists(m_Dir))
    End Sub
End Class
