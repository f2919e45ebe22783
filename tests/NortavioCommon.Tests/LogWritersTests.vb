Imports System.IO
Imports Nortavio.LogWriters
Imports Xunit

Public Class FileStreamWithBackupTests
    <Fact>
    Public Sub RollsOverPastItsLengthAndKeepsItsCountOfBackups()
        Dim Dir As String = Path.Combine(Path.GetTempPath(), "fsb_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Dir)
        Try
            Dim LogFile As String = Path.Combine(Dir, "test.log")
            ' Byte(39) gives 40 bytes.
            Dim Chunk() As Byte = New Byte(39) {}
            ' The file is capped at 100 bytes and keeps 2 backups, opened to append.
            Using Strm As New FileStreamWithBackup(LogFile, 100, 2, FileMode.Append, FileShare.Read)
                ' 40 bytes a write under a 100-byte limit: two writes per file. Letters mark
                ' each write so the files show which writes they hold.
                For Each Mark As Char In "ABCDEFGH"
                    For i As Integer = 0 To Chunk.Length - 1
                        Chunk(i) = CByte(AscW(Mark))
                    Next
                    Strm.Write(Chunk, 0, Chunk.Length)
                    Strm.Flush()
                Next
            End Using
            ' Eight writes of 40 bytes fill four files of two writes each. G and H stay in the
            ' live file, E and F sit in .1, and C and D in .2. A and B are dropped because only 2
            ' backups are kept, so no .3 exists.
            Assert.Equal(New String("G"c, 40) & New String("H"c, 40), File.ReadAllText(LogFile))
            Assert.Equal(New String("E"c, 40) & New String("F"c, 40), File.ReadAllText(Path.Combine(Dir, "test.1.log")))
            Assert.Equal(New String("C"c, 40) & New String("D"c, 40), File.ReadAllText(Path.Combine(Dir, "test.2.log")))
            Assert.False(File.Exists(Path.Combine(Dir, "test.3.log")))
        Finally
            Directory.Delete(Dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub DatedListenerWritesDatedLinesWithBlankLines()
        ' GetTempFileName creates an empty file, so the listener's output is the file's whole
        ' content.
        Dim LogFile As String = Path.GetTempFileName()
        Try
            Using Listener As New DatedTextTraceListener(New FileStreamWithBackup(LogFile, 100000, 1, FileMode.Append, FileShare.Read))
                ' With AddBlankLines on, one WriteLine gives exactly two lines: the dated message
                ' and an empty line.
                Listener.AddBlankLines = True
                Listener.WriteLine("hello")
                Listener.Flush()
            End Using
            Dim Lines() As String = File.ReadAllLines(LogFile)
            Assert.Equal(2, Lines.Length)
            ' The pattern checks only the digit layout, two-two-four and then the time, not which
            ' of the first two fields is day or month.
            Assert.Matches("^\d\d/\d\d/\d{4} \d\d:\d\d:\d\d hello$", Lines(0))
            Assert.Equal("", Lines(1))
        Finally
            File.Delete(LogFile)
        End Try
    End Sub
End Class
