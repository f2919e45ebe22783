' Device stand-in (not part of the product): plays a hardware device of the suite on a loopback
' address so that the main program and CAPDebugger can be run without devices.
'
' MiniShell: a very small shell that understands the command lines the suite's VoipShell
' (CommandShell.vb) sends to a device: lists with ; && || &, ( ) groups, for/if, quoting, $? and
' $name, * and ? in the last part of a path, redirections (> >> 2> 2>&1 <), and the commands
' echo, cat, readlink, cd, find, ln -sf, rm, mkdir -p, cp -f (one or more sources),
' tar -x[z][m]f file -C dir, sync, sleep, test/[ ], passwd, sh, true, false, break, reboot,
' poweroff, and device scripts (files in the device folder, run by this shell). `sh` of the
' tool's certificate request file (csr_gen.ini) makes the device's request (MakeCertRequest).
' Every path is a device path mapped into the device's folder (StandInDevice.LocalPath): nothing
' is read or written outside that folder; tar only extracts plain files and folders.

Imports ICSharpCode.SharpZipLib.GZip
Imports ICSharpCode.SharpZipLib.Tar

''' <summary>
''' Runs command lines in a small shell: Execute tokenizes a line, ShellParser builds a tree of
''' lists, and-or chains, groups, for and if nodes and simple commands, and RunList and RunNode walk
''' that tree, expanding each word only when its command runs and mapping every path through the
''' device's LocalPath. Shared state is the current folder, the variables, the positional list
''' swapped in per script, and the break and exit flags. Unlike a POSIX shell, there is no
''' name=value assignment, so such a word is reported as not found (127), and scripts run in this
''' same object, so a cd inside one stays in effect for the caller.
''' </summary>
Public Class MiniShell

    Private Const MAX_SLEEP_SECS As Integer = 10
    'certificate request: the fields the tool uploads, the request it fetches from the same
    'folder, the device's private key
    Private Const CSR_INFO_FILE As String = "csr_gen.ini"
    Private Const CSR_FILE As String = "devicecert.csr"
    Private Const CSR_KEY_FILE As String = "/data/devicecert.key"

    Private ReadOnly m_Device As StandInDevice
    Private ReadOnly m_ReadInput As Func(Of String)
    Private ReadOnly m_Vars As New Dictionary(Of String, String)
    Private m_Positional As New List(Of String)
    Private m_Break As Boolean

    Public Property CurrentDir As String = "/"
    Public Property ExitRequested As Boolean

    ''' <summary>
    ''' ReadInput gives the next line the user typed (for passwd); Nothing when there is none.
    ''' </summary>
    Public Sub New(ByVal Device As StandInDevice, ByVal ReadInput As Func(Of String))
        m_Device = Device
        m_ReadInput = ReadInput
        m_Vars("?") = "0"
    End Sub

    ''' <summary>
    ''' Runs one command line; returns its exit status.
    ''' </summary>
    Public Function Execute(ByVal Line As String, ByVal Output As TextWriter) As Integer
        Dim Status As Integer
        Try
            Dim Parser As New ShellParser(Tokenize(Line))
            Dim Tree As ListNode = Parser.ParseAll()
            Status = RunList(Tree, Output, Output)
        Catch ex As Exception
            Output.Write("sh: " & ex.Message & vbLf)
            Status = 2
        End Try
        m_Vars("?") = CStr(Status)
        Output.Flush()
        Return Status
    End Function

#Region " Tokens "

    Private Class Token
        Public IsOp As Boolean
        Public Text As String
        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

    Private Shared ReadOnly Ops() As String = {"2>&1", "2>>", "2>", "&&", "||", ">>", ";", "&", "|", "(", ")", "<", ">"}

    ''' <summary>
    ''' Splits a line into words (kept raw, with their quotes, for expansion when they run) and
    ''' operators.
    ''' </summary>
    Private Shared Function Tokenize(ByVal Line As String) As List(Of Token)
        Dim Tokens As New List(Of Token)
        Dim Word As New StringBuilder
        Dim Pos As Integer = 0

        Dim Flush = Sub()
                        If Word.Length > 0 Then Tokens.Add(New Token With {.Text = Word.ToString})
                        Word.Clear()
                    End Sub

        Do While Pos < Line.Length
            Dim C As Char = Line(Pos)
            If C = "'"c Then
                Dim EndPos As Integer = Line.IndexOf("'"c, Pos + 1)
                If EndPos < 0 Then Throw New FormatException("unterminated quoted string")
                Word.Append(Line, Pos, EndPos - Pos + 1)
                Pos = EndPos + 1
            ElseIf C = """"c Then
                Dim EndPos As Integer = Pos + 1
                Do While EndPos < Line.Length AndAlso Line(EndPos) <> """"c
                    If Line(EndPos) = "\"c Then EndPos += 1
                    EndPos += 1
                Loop
                If EndPos >= Line.Length Then Throw New FormatException("unterminated quoted string")
                Word.Append(Line, Pos, EndPos - Pos + 1)
                Pos = EndPos + 1
            ElseIf C = "\"c AndAlso Pos + 1 < Line.Length Then
                Word.Append(Line, Pos, 2)
                Pos += 2
            ElseIf C = " "c OrElse C = ControlChars.Tab Then
                Flush()
                Pos += 1
            ElseIf C = ControlChars.Cr OrElse C = ControlChars.Lf Then
                Flush()
                Tokens.Add(New Token With {.IsOp = True, .Text = ";"})
                Pos += 1
            ElseIf C = "#"c AndAlso Word.Length = 0 Then
                Dim EndPos As Integer = Line.IndexOf(ControlChars.Lf, Pos)
                Pos = If(EndPos < 0, Line.Length, EndPos)
            Else
                Dim Op As String = Nothing
                For Each Candidate As String In Ops
                    If String.CompareOrdinal(Line, Pos, Candidate, 0, Candidate.Length) = 0 Then
                        'a leading 2 is an operator only at the start of a word
                        If Candidate.StartsWith("2") AndAlso Word.Length > 0 Then Continue For
                        Op = Candidate
                        Exit For
                    End If
                Next
                If Op Is Nothing Then
                    Word.Append(C)
                    Pos += 1
                Else
                    Flush()
                    Tokens.Add(New Token With {.IsOp = True, .Text = Op})
                    Pos += Op.Length
                End If
            End If
        Loop
        Flush()
        Return Tokens
    End Function

#End Region

#Region " Syntax tree "

    Private MustInherit Class Node
        Public Redirects As New List(Of KeyValuePair(Of String, String))
    End Class

    Private Class ListNode : Inherits Node
        Public Items As New List(Of KeyValuePair(Of Node, Boolean))   'node, runs in background
    End Class

    Private Class AndOrNode : Inherits Node
        Public First As Node
        Public Rest As New List(Of KeyValuePair(Of String, Node))
    End Class

    Private Class SimpleNode : Inherits Node
        Public Words As New List(Of String)
    End Class

    Private Class GroupNode : Inherits Node
        Public Body As ListNode
    End Class

    Private Class ForNode : Inherits Node
        Public VarName As String
        Public Words As New List(Of String)
        Public Body As ListNode
    End Class

    Private Class IfNode : Inherits Node
        Public Condition As ListNode
        Public ThenPart As ListNode
        Public ElsePart As ListNode
    End Class

    Private Class ShellParser
        Private ReadOnly m_Tokens As List(Of Token)
        Private m_Pos As Integer

        Public Sub New(ByVal Tokens As List(Of Token))
            m_Tokens = Tokens
        End Sub

        Public Function ParseAll() As ListNode
            Dim Result As ListNode = ParseList(New String() {})
            If m_Pos < m_Tokens.Count Then Throw New FormatException("syntax error near '" & m_Tokens(m_Pos).Text & "'")
            Return Result
        End Function

        Private Function Peek() As Token
            Return If(m_Pos < m_Tokens.Count, m_Tokens(m_Pos), Nothing)
        End Function

        Private Function IsOp(ByVal Text As String) As Boolean
            Return Peek() IsNot Nothing AndAlso Peek().IsOp AndAlso Peek().Text = Text
        End Function

        Private Function IsWord(ByVal Text As String) As Boolean
            Return Peek() IsNot Nothing AndAlso Not Peek().IsOp AndAlso Peek().Text = Text
        End Function

        Private Sub Expect(ByVal Text As String)
            If Peek() Is Nothing OrElse Peek().Text <> Text Then Throw New FormatException("syntax error: '" & Text & "' expected")
            m_Pos += 1
        End Sub

        Private Function ParseList(ByVal StopWords() As String) As ListNode
            Dim Result As New ListNode
            Do
                Do While IsOp(";")
                    m_Pos += 1
                Loop
                If Peek() Is Nothing OrElse IsOp(")") Then Exit Do
                If Not Peek().IsOp AndAlso StopWords.Contains(Peek().Text) Then Exit Do
                Dim Item As Node = ParseAndOr()
                Dim Background As Boolean = IsOp("&")
                If Background OrElse IsOp(";") Then
                    m_Pos += 1
                ElseIf Peek() IsNot Nothing AndAlso Not IsOp(")") Then
                    Throw New FormatException("syntax error near '" & Peek().Text & "'")
                End If
                Result.Items.Add(New KeyValuePair(Of Node, Boolean)(Item, Background))
            Loop
            Return Result
        End Function

        Private Function ParseAndOr() As Node
            Dim Result As New AndOrNode With {.First = ParseCommand()}
            Do While IsOp("&&") OrElse IsOp("||")
                Dim Op As String = Peek().Text
                m_Pos += 1
                Result.Rest.Add(New KeyValuePair(Of String, Node)(Op, ParseCommand()))
            Loop
            Return Result
        End Function

        Private Function ParseCommand() As Node
            Dim Result As Node
            If IsOp("(") Then
                m_Pos += 1
                Result = New GroupNode With {.Body = ParseList(New String() {})}
                Expect(")")
            ElseIf IsWord("for") Then
                m_Pos += 1
                Dim Loop_ As New ForNode With {.VarName = Peek().Text}
                m_Pos += 1
                Expect("in")
                Do While Peek() IsNot Nothing AndAlso Not Peek().IsOp
                    Loop_.Words.Add(Peek().Text)
                    m_Pos += 1
                Loop
                Expect(";")
                Expect("do")
                Loop_.Body = ParseList(New String() {"done"})
                Expect("done")
                Result = Loop_
            ElseIf IsWord("if") Then
                m_Pos += 1
                Dim Cond As New IfNode With {.Condition = ParseList(New String() {"then"})}
                Expect("then")
                Cond.ThenPart = ParseList(New String() {"else", "fi"})
                If IsWord("else") Then
                    m_Pos += 1
                    Cond.ElsePart = ParseList(New String() {"fi"})
                End If
                Expect("fi")
                Result = Cond
            Else
                Dim Simple As New SimpleNode
                Do While Peek() IsNot Nothing
                    If Not Peek().IsOp Then
                        Simple.Words.Add(Peek().Text)
                        m_Pos += 1
                    ElseIf Not ParseRedirect(Simple) Then
                        Exit Do
                    End If
                Loop
                If Simple.Words.Count = 0 AndAlso Simple.Redirects.Count = 0 Then
                    Throw New FormatException("syntax error near '" & If(Peek() Is Nothing, "end of line", Peek().Text) & "'")
                End If
                Return Simple
            End If
            Do While ParseRedirect(Result)
            Loop
            Return Result
        End Function

        Private Function ParseRedirect(ByVal Target As Node) As Boolean
            If Peek() Is Nothing OrElse Not Peek().IsOp Then Return False
            Dim Op As String = Peek().Text
            Select Case Op
                Case "2>&1"
                    m_Pos += 1
                    Target.Redirects.Add(New KeyValuePair(Of String, String)(Op, ""))
                    Return True
                Case ">", ">>", "<", "2>", "2>>"
                    m_Pos += 1
                    If Peek() Is Nothing OrElse Peek().IsOp Then Throw New FormatException("syntax error: file name expected after " & Op)
                    Target.Redirects.Add(New KeyValuePair(Of String, String)(Op, Peek().Text))
                    m_Pos += 1
                    Return True
                Case "|"
                    ' A POSIX shell joins the commands with a pipe; here any | rejects the whole
                    ' line while it is parsed, so nothing on it runs.
                    Throw New FormatException("pipes are not supported")
            End Select
            Return False
        End Function
    End Class

#End Region

#Region " Running "

    Private Function RunList(ByVal List As ListNode, ByVal Out As TextWriter, ByVal Err As TextWriter) As Integer
        Dim Status As Integer = 0
        For Each Item As KeyValuePair(Of Node, Boolean) In List.Items
            If m_Break OrElse ExitRequested Then Exit For
            If Item.Value Then
                Dim Work As Node = Item.Key
                Dim Worker As New Thread(Sub()
                                             Try
                                                 ' Unlike a POSIX shell, where a background job still
                                                 ' writes to the terminal, its output and errors are
                                                 ' dropped here.
                                                 RunNode(Work, TextWriter.Null, TextWriter.Null)
                                             Catch ex As Exception
                                                 Console.WriteLine("[{0}] background: {1}", m_Device.Name, ex.Message)
                                             End Try
                                         End Sub) With {.IsBackground = True}
                Worker.Start()
                Status = 0
            Else
                Status = RunNode(Item.Key, Out, Err)
            End If
            m_Vars("?") = CStr(Status)
        Next
        Return Status
    End Function

    Private Function RunNode(ByVal Item As Node, ByVal Out As TextWriter, ByVal Err As TextWriter) As Integer
        Dim Captures As New List(Of Tuple(Of StringWriter, String, Boolean))
        Dim Status As Integer

        For Each Redirect As KeyValuePair(Of String, String) In Item.Redirects
            Dim Target As String = If(Redirect.Value.Length > 0, Expand(Redirect.Value), "")
            Select Case Redirect.Key
                Case "2>&1"
                    Err = Out
                Case "<"
                    'input is never read from files here
                Case ">", ">>", "2>", "2>>"
                    Dim Writer As TextWriter = TextWriter.Null
                    If Target <> "/dev/null" Then
                        Dim Capture As New StringWriter
                        Captures.Add(Tuple.Create(Capture, Target, Redirect.Key.EndsWith(">>")))
                        Writer = Capture
                    End If
                    If Redirect.Key.StartsWith("2") Then Err = Writer Else Out = Writer
            End Select
        Next

        If TypeOf Item Is ListNode Then
            Status = RunList(DirectCast(Item, ListNode), Out, Err)
        ElseIf TypeOf Item Is GroupNode Then
            Status = RunList(DirectCast(Item, GroupNode).Body, Out, Err)
        ElseIf TypeOf Item Is AndOrNode Then
            Dim Chain As AndOrNode = DirectCast(Item, AndOrNode)
            Status = RunNode(Chain.First, Out, Err)
            For Each Part As KeyValuePair(Of String, Node) In Chain.Rest
                If m_Break OrElse ExitRequested Then Exit For
                m_Vars("?") = CStr(Status)
                If (Part.Key = "&&") = (Status = 0) Then Status = RunNode(Part.Value, Out, Err)
            Next
        ElseIf TypeOf Item Is ForNode Then
            Dim Loop_ As ForNode = DirectCast(Item, ForNode)
            Status = 0
            For Each Word As String In Loop_.Words.SelectMany(Function(Raw) ExpandWord(Raw))
                m_Vars(Loop_.VarName) = Word
                Status = RunList(Loop_.Body, Out, Err)
                If m_Break Then
                    m_Break = False
                    Exit For
                End If
            Next
        ElseIf TypeOf Item Is IfNode Then
            Dim Cond As IfNode = DirectCast(Item, IfNode)
            If RunList(Cond.Condition, Out, Err) = 0 Then
                Status = RunList(Cond.ThenPart, Out, Err)
            ElseIf Cond.ElsePart IsNot Nothing Then
                Status = RunList(Cond.ElsePart, Out, Err)
            End If
        Else
            Dim Simple As SimpleNode = DirectCast(Item, SimpleNode)
            Status = RunCommand(Simple.Words.SelectMany(Function(Word) ExpandWord(Word)).ToList, Out, Err)
        End If

        ' A POSIX shell opens and truncates the file before the command starts; here the text is
        ' written only after the node ends, so cat f > f keeps f's text, where sh would leave f
        ' empty.
        For Each Capture As Tuple(Of StringWriter, String, Boolean) In Captures
            Dim FilePath As String = m_Device.LocalPath(Capture.Item2, CurrentDir)
            If Capture.Item3 Then
                File.AppendAllText(FilePath, Capture.Item1.ToString)
            Else
                File.WriteAllText(FilePath, Capture.Item1.ToString)
            End If
        Next
        Return Status
    End Function

    ''' <summary>
    ''' Removes the quotes of a word and puts in the values of $?, $name, ${name} and $1..$9.
    ''' </summary>
    Private Function Expand(ByVal Raw As String) As String
        Return ExpandCore(Raw, New StringBuilder, False)
    End Function

    ''' <summary>
    ''' A word as the arguments it gives: an unquoted * or ? in its last part is matched against
    ''' the names in its folder (sorted; names starting with a dot only when the pattern does);
    ''' without a match the word stays as it is.
    ''' </summary>
    Private Function ExpandWord(ByVal Raw As String) As List(Of String)
        Dim Pattern As New StringBuilder
        Dim Glob As Boolean
        Dim Text As String = ExpandCore(Raw, Pattern, Glob)
        If Not Glob Then Return New List(Of String) From {Text}
        Dim Slash As Integer = Text.LastIndexOf("/"c)
        Dim DirPart As String = If(Slash >= 0, Text.Substring(0, Slash + 1), "")
        Dim LocalDir As String = Local(If(DirPart.Length = 0, ".", DirPart))
        Dim Matches As New List(Of String)
        If Directory.Exists(LocalDir) Then
            Dim Rx As New RegularExpressions.Regex("\A" & Pattern.ToString & "\z")
            Dim DotOk As Boolean = Text.Substring(Slash + 1).StartsWith(".")
            For Each Entry As String In Directory.GetFileSystemEntries(LocalDir)
                If LocalDir = m_Device.Folder AndAlso IsStandInFile(Entry) Then Continue For
                Dim Name As String = Path.GetFileName(Entry)
                If (DotOk OrElse Not Name.StartsWith(".")) AndAlso Rx.IsMatch(DirPart & Name) Then Matches.Add(DirPart & Name)
            Next
        End If
        If Matches.Count = 0 Then Return New List(Of String) From {Text}
        Matches.Sort(StringComparer.Ordinal)
        Return Matches
    End Function

    ''' <summary>
    ''' Expands Raw; Pattern receives the word as a regular expression in which only the unquoted
    ''' * and ? are wildcards, and Glob tells whether there was one.
    ''' </summary>
    Private Function ExpandCore(ByVal Raw As String, ByVal Pattern As StringBuilder, ByRef Glob As Boolean) As String
        Dim Result As New StringBuilder
        Dim Pos As Integer = 0
        Dim InDouble As Boolean = False
        Dim Literal = Sub(Text As String)
                          Result.Append(Text)
                          Pattern.Append(RegularExpressions.Regex.Escape(Text))
                      End Sub
        Do While Pos < Raw.Length
            Dim C As Char = Raw(Pos)
            If C = "'"c AndAlso Not InDouble Then
                Dim EndPos As Integer = Raw.IndexOf("'"c, Pos + 1)
                Literal(Raw.Substring(Pos + 1, EndPos - Pos - 1))
                Pos = EndPos + 1
            ElseIf C = """"c Then
                InDouble = Not InDouble
                Pos += 1
            ElseIf C = "\"c AndAlso Pos + 1 < Raw.Length Then
                If InDouble AndAlso "$`""\".IndexOf(Raw(Pos + 1)) < 0 Then Literal(C)
                Literal(Raw(Pos + 1))
                Pos += 2
            ElseIf C = "$"c AndAlso Pos + 1 < Raw.Length Then
                Dim Name As String
                Dim Next_ As Char = Raw(Pos + 1)
                If Next_ = "?"c OrElse Char.IsDigit(Next_) Then
                    Name = Next_
                    Pos += 2
                ElseIf Next_ = "{"c Then
                    Dim EndPos As Integer = Raw.IndexOf("}"c, Pos)
                    Name = Raw.Substring(Pos + 2, EndPos - Pos - 2)
                    Pos = EndPos + 1
                Else
                    Dim EndPos As Integer = Pos + 1
                    Do While EndPos < Raw.Length AndAlso (Char.IsLetterOrDigit(Raw(EndPos)) OrElse Raw(EndPos) = "_"c)
                        EndPos += 1
                    Loop
                    Name = Raw.Substring(Pos + 1, EndPos - Pos - 1)
                    Pos = EndPos
                    If Name.Length = 0 Then Literal("$")
                End If
                ' The value goes in as one literal piece: unlike a POSIX shell, an unquoted $x
                ' holding spaces stays one argument, and a * in it is not matched against file
                ' names.
                Literal(VarValue(Name))
            ElseIf (C = "*"c OrElse C = "?"c) AndAlso Not InDouble Then
                Result.Append(C)
                Pattern.Append(If(C = "*"c, "[^/]*", "[^/]"))
                Glob = True
                Pos += 1
            Else
                Literal(C)
                Pos += 1
            End If
        Loop
        Return Result.ToString
    End Function

    Private Function VarValue(ByVal Name As String) As String
        Dim Value As String = Nothing
        Dim Index As Integer
        If Name.Length = 0 Then Return ""
        If Integer.TryParse(Name, Index) Then Return If(Index >= 1 AndAlso Index <= m_Positional.Count, m_Positional(Index - 1), "")
        If m_Vars.TryGetValue(Name, Value) Then Return Value
        Return ""
    End Function

#End Region

#Region " Commands "

    Private Function Local(ByVal DevicePath As String) As String
        Return m_Device.LocalPath(DevicePath, CurrentDir)
    End Function

    Private Function RunCommand(ByVal Args As List(Of String), ByVal Out As TextWriter, ByVal Err As TextWriter) As Integer
        If Args.Count = 0 Then Return 0
        Dim Name As String = Args(0)
        Dim BaseName As String = Name.Substring(Name.LastIndexOf("/"c) + 1)
        Try
            Select Case BaseName
                Case "echo"
                    ' Every argument is printed as given, so echo -n prints -n and still ends the
                    ' line, where a shell's echo leaves the newline out.
                    Out.Write(String.Join(" ", Args.Skip(1)) & vbLf)
                    Return 0
                Case "true", "sync"
                    Return 0
                Case "false"
                    Return 1
                Case "break"
                    m_Break = True
                    Return 0
                Case "exit"
                    ExitRequested = True
                    Return If(Args.Count > 1, CInt(Val(Args(1))), CInt(Val(VarValue("?"))))
                Case "cd"
                    Dim Target As String = StandInDevice.NormalizeDevicePath(If(Args.Count > 1, Args(1), "/"), CurrentDir)
                    If Not Directory.Exists(m_Device.LocalPath(Target)) Then
                        Err.Write("sh: cd: can't cd to " & If(Args.Count > 1, Args(1), "/") & vbLf)
                        Return 2
                    End If
                    CurrentDir = Target
                    Return 0
                Case "cat"
                    Dim Status As Integer = 0
                    ' With no file names nothing is written and the status is 0, where cat would
                    ' read standard input.
                    For Each Item As String In Args.Skip(1)
                        If File.Exists(Local(Item)) Then
                            Out.Write(File.ReadAllText(Local(Item)))
                        Else
                            Err.Write("cat: can't open '" & Item & "': No such file or directory" & vbLf)
                            Status = 1
                        End If
                    Next
                    Return Status
                Case "readlink"
                    Dim Target As String = ReadLink(Args.Last)
                    If Target Is Nothing Then Return 1
                    Out.Write(Target & vbLf)
                    Return 0
                Case "find"
                    Return Find(Args, Out, Err)
                Case "ln"
                    Return MakeLink(Args, Err)
                Case "rm"
                    Return Remove(Args, Err)
                Case "mkdir"
                    ' CreateDirectory makes missing parents and accepts an existing folder, so
                    ' this behaves like mkdir -p even without -p; mkdir without -p fails in both
                    ' cases.
                    For Each Item As String In Args.Skip(1).Where(Function(Arg) Not Arg.StartsWith("-"))
                        Directory.CreateDirectory(Local(Item))
                    Next
                    Return 0
                Case "cp"
                    Return Copy(Args, Err)
                Case "tar"
                    Return Tar(Args, Err)
                Case "sleep"
                    ' At most MAX_SLEEP_SECS seconds pass: sleep 30 waits 10 here, where sleep
                    ' waits the full time; CInt rounds, so sleep 0.5 waits 0.
                    Thread.Sleep(Math.Min(CInt(Val(If(Args.Count > 1, Args(1), "0"))), MAX_SLEEP_SECS) * 1000)
                    Return 0
                Case "[", "test"
                    Dim Words As List(Of String) = Args.Skip(1).ToList
                    If BaseName = "[" Then
                        If Words.Count = 0 OrElse Words.Last <> "]" Then
                            Err.Write("[: missing ]" & vbLf)
                            Return 2
                        End If
                        Words.RemoveAt(Words.Count - 1)
                    End If
                    Return If(Test(Words), 0, 1)
                Case "passwd"
                    Return ChangePassword(If(Args.Count > 1, Args(1), m_Device.UserName), Out, Err)
                Case "reboot", "poweroff", "halt"
                    m_Device.Log("shell: " & String.Join(" ", Args))
                    ' Nothing is shut down: each of the three commands only logs, and Restarted is
                    ' called only when the first word is exactly reboot, not a path ending in it.
                    If Args(0) = "reboot" Then m_Device.Restarted()
                    Return 0
                Case "sh"
                    ' Words after the command become $1 onward, whereas sh -c puts the first of
                    ' them in $0 and only the rest in $1 onward.
                    If Args.Count > 2 AndAlso Args(1) = "-c" Then Return RunText(Args(2), Args.Skip(3).ToList, Out, Err)
                    If Args.Count < 2 Then Return 0
                    If Path.GetFileName(Args(1)) = CSR_INFO_FILE Then Return MakeCertRequest(Args(1), Err)
                    Return RunScript(Args(1), Args.Skip(2).ToList, Out, Err)
            End Select

            'a file of the device is run as a script of this shell
            If Name.Contains("/"c) AndAlso File.Exists(Local(Name)) Then Return RunScript(Name, Args.Skip(1).ToList, Out, Err)
            Err.Write("sh: " & Name & ": not found" & vbLf)
            Return 127
        Catch ex As Exception
            Err.Write(Name & ": " & ex.Message & vbLf)
            Return 1
        End Try
    End Function

    Private Function RunScript(ByVal ScriptPath As String, ByVal Params As List(Of String), ByVal Out As TextWriter, ByVal Err As TextWriter) As Integer
        If Not File.Exists(Local(ScriptPath)) Then
            Err.Write("sh: can't open '" & ScriptPath & "': No such file or directory" & vbLf)
            Return 127
        End If
        m_Device.Log(String.Format("shell: script {0} {1}", ScriptPath, String.Join(" ", Params)))
        Return RunText(File.ReadAllText(Local(ScriptPath)), Params, Out, Err)
    End Function

    Private Function RunText(ByVal Text As String, ByVal Params As List(Of String), ByVal Out As TextWriter, ByVal Err As TextWriter) As Integer
        Dim Saved As List(Of String) = m_Positional
        Try
            m_Positional = Params
            Return RunList(New ShellParser(Tokenize(Text)).ParseAll(), Out, Err)
        Finally
            m_Positional = Saved
            ExitRequested = False
        End Try
    End Function

    ''' <summary>
    ''' The device's certificate signing request: from the fields of the tool's csr_gen.ini
    ''' (CN, O, OU, L, ST, C; SAN a list of names or addresses) openssl makes a new key
    ''' (CSR_KEY_FILE) and the request, written as devicecert.csr beside the ini file. The fields
    ''' reach openssl as its configuration on standard input.
    ''' </summary>
    Private Function MakeCertRequest(ByVal IniPath As String, ByVal Err As TextWriter) As Integer
        Dim Subject As New StringBuilder
        Dim AltNames As New List(Of String)
        Dim Escape = Function(Text As String) RegularExpressions.Regex.Replace(Text, "[\\$#""']", "\$0")
        For Each Line As String In File.ReadAllLines(Local(IniPath))
            Dim EqPos As Integer = Line.IndexOf("="c)
            If EqPos <= 0 Then Continue For
            Dim Key As String = Line.Substring(0, EqPos).Trim.ToUpperInvariant
            Dim Value As String = Line.Substring(EqPos + 1).Trim
            If Value.Length = 0 Then Continue For
            If Key = "SAN" Then
                For Each Name As String In Value.Split(New Char() {","c, ";"c, " "c}, StringSplitOptions.RemoveEmptyEntries)
                    Dim Addr As IPAddress = Nothing
                    AltNames.Add(If(Name.Contains(":"c), Name, If(IPAddress.TryParse(Name, Addr), "IP:", "DNS:") & Name))
                Next
            ElseIf {"CN", "O", "OU", "L", "ST", "C"}.Contains(Key) Then
                Subject.Append(Key & " = " & Escape(Value) & vbLf)
            End If
        Next
        Dim Config As String = "[req]" & vbLf & "prompt = no" & vbLf & "distinguished_name = dn" & vbLf &
                               If(AltNames.Count > 0, "req_extensions = ext" & vbLf, "") & "[dn]" & vbLf & Subject.ToString &
                               If(AltNames.Count > 0, "[ext]" & vbLf & "subjectAltName = " & Escape(String.Join(",", AltNames)) & vbLf, "")
        Dim RequestPath As String = IniPath.Substring(0, IniPath.LastIndexOf("/"c) + 1) & CSR_FILE
        Dim Arguments As String = String.Format("req -new -newkey rsa:2048 -nodes -keyout ""{0}"" -out ""{1}"" -config /dev/stdin",
                                                Local(CSR_KEY_FILE), Local(RequestPath))
        Dim Info As New ProcessStartInfo("openssl", Arguments) With {.UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardError = True}
        Using Openssl As Process = Process.Start(Info)
            Openssl.StandardInput.Write(Config)
            Openssl.StandardInput.Close()
            Dim Errors As String = Openssl.StandardError.ReadToEnd
            Openssl.WaitForExit()
            m_Device.Log(String.Format("certificate request {0} for {1}{2}: exit {3}", RequestPath, Subject.ToString.Replace(vbLf, "; "),
                                       If(AltNames.Count > 0, "SAN " & String.Join(",", AltNames), ""), Openssl.ExitCode))
            If Openssl.ExitCode <> 0 Then Err.Write(Errors)
            Return Openssl.ExitCode
        End Using
    End Function

    Private Function Test(ByVal Words As List(Of String)) As Boolean
        If Words.Count > 0 AndAlso Words(0) = "!" Then Return Not Test(Words.Skip(1).ToList)
        If Words.Count = 0 Then Return False
        If Words.Count = 1 Then Return Words(0).Length > 0
        If Words.Count = 3 AndAlso Words(1) = "=" Then Return Words(0) = Words(2)
        If Words.Count = 3 AndAlso Words(1) = "!=" Then Return Words(0) <> Words(2)
        Dim Target As String = Words(1)
        Select Case Words(0)
            Case "-n" : Return Target.Length > 0
            Case "-z" : Return Target.Length = 0
            ' -x only checks that the file exists; test -x also needs execute permission.
            Case "-f", "-x" : Return File.Exists(Local(Target))
            Case "-s" : Return File.Exists(Local(Target)) AndAlso New FileInfo(Local(Target)).Length > 0
            Case "-d" : Return Directory.Exists(Local(Target))
            Case "-e" : Return File.Exists(Local(Target)) OrElse Directory.Exists(Local(Target))
        End Select
        ' Any other form, such as [ 3 -lt 5 ] or tests joined with -a or -o, is false here (status
        ' 1), whereas test compares the numbers or combines the tests.
        Return False
    End Function

    ''' <summary>
    ''' find DIR -type f: the files below DIR, as DIR/relative/path.
    ''' </summary>
    Private Function Find(ByVal Args As List(Of String), ByVal Out As TextWriter, ByVal Err As TextWriter) As Integer
        Dim Start As String = If(Args.Count > 1 AndAlso Not Args(1).StartsWith("-"), Args(1), ".")
        Dim Root As String = Local(Start)
        If Not Directory.Exists(Root) Then
            Err.Write("find: " & Start & ": No such file or directory" & vbLf)
            Return 1
        End If
        For Each Item As String In Directory.GetFiles(Root, "*", SearchOption.AllDirectories).OrderBy(Function(Name) Name, StringComparer.Ordinal)
            If Root = m_Device.Folder AndAlso IsStandInFile(Item) Then Continue For
            Out.Write(Start.TrimEnd("/"c) & "/" & Item.Substring(Root.Length + 1).Replace(Path.DirectorySeparatorChar, "/"c) & vbLf)
        Next
        Return 0
    End Function

    Private Function IsStandInFile(ByVal LocalFile As String) As Boolean
        Dim Name As String = Path.GetFileName(LocalFile)
        Return Path.GetDirectoryName(LocalFile) = m_Device.Folder AndAlso
            (Name = StandInDevice.SETTINGS_FILE OrElse Name = StandInDevice.LOG_FILE OrElse Name = StandInDevice.LINKS_FILE)
    End Function

    ''' <summary>
    ''' ln -sf TARGET LINK: the link becomes a copy of the target, and the link's target is kept
    ''' in the folder's .links file for readlink (no real links are made).
    ''' </summary>
    Private Function MakeLink(ByVal Args As List(Of String), ByVal Err As TextWriter) As Integer
        Dim Names As List(Of String) = Args.Skip(1).Where(Function(Arg) Not Arg.StartsWith("-")).ToList
        If Names.Count <> 2 Then
            Err.Write("ln: usage: ln -sf TARGET LINK" & vbLf)
            Return 1
        End If
        Dim LinkPath As String = StandInDevice.NormalizeDevicePath(Names(1), CurrentDir)
        Dim TargetPath As String = StandInDevice.NormalizeDevicePath(Names(0), LinkPath.Substring(0, LinkPath.LastIndexOf("/"c) + 1))
        If File.Exists(Local(TargetPath)) Then File.Copy(Local(TargetPath), Local(LinkPath), True)
        Dim LinksFile As String = Path.Combine(m_Device.Folder, StandInDevice.LINKS_FILE)
        Dim Lines As New List(Of String)
        If File.Exists(LinksFile) Then Lines.AddRange(File.ReadAllLines(LinksFile).Where(Function(Line) Not Line.StartsWith(LinkPath & " -> ")))
        Lines.Add(LinkPath & " -> " & Names(0))
        File.WriteAllLines(LinksFile, Lines)
        m_Device.Log(String.Format("shell: ln -sf {0} {1}", Names(0), LinkPath))
        Return 0
    End Function

    Private Function ReadLink(ByVal LinkName As String) As String
        Dim LinkPath As String = StandInDevice.NormalizeDevicePath(LinkName, CurrentDir)
        Dim LinksFile As String = Path.Combine(m_Device.Folder, StandInDevice.LINKS_FILE)
        If Not File.Exists(LinksFile) Then Return Nothing
        For Each Line As String In File.ReadAllLines(LinksFile)
            If Line.StartsWith(LinkPath & " -> ") Then Return Line.Substring(LinkPath.Length + 4)
        Next
        Return Nothing
    End Function

    Private Function Remove(ByVal Args As List(Of String), ByVal Err As TextWriter) As Integer
        Dim Flags As String = String.Concat(Args.Skip(1).Where(Function(Arg) Arg.StartsWith("-")))
        Dim Status As Integer = 0
        For Each Item As String In Args.Skip(1).Where(Function(Arg) Not Arg.StartsWith("-"))
            Dim Target As String = Local(Item)
            If Target = m_Device.Folder Then
                Err.Write("rm: refusing to remove '/'" & vbLf)
                Status = 1
            ElseIf Directory.Exists(Target) Then
                ' Only a lower-case r removes folders, so rm -R reports a directory, where rm
                ' accepts -R as well.
                If Flags.Contains("r") Then
                    Directory.Delete(Target, True)
                Else
                    Err.Write("rm: '" & Item & "' is a directory" & vbLf)
                    Status = 1
                End If
            ElseIf File.Exists(Target) Then
                File.Delete(Target)
            ElseIf Not Flags.Contains("f") Then
                Err.Write("rm: can't remove '" & Item & "': No such file or directory" & vbLf)
                Status = 1
            End If
        Next
        Return Status
    End Function

    ''' <summary>
    ''' cp [-f] SOURCE... DEST: with several sources DEST is a folder.
    ''' </summary>
    Private Function Copy(ByVal Args As List(Of String), ByVal Err As TextWriter) As Integer
        Dim Names As List(Of String) = Args.Skip(1).Where(Function(Arg) Not Arg.StartsWith("-")).ToList
        If Names.Count < 2 Then
            Err.Write("cp: usage: cp -f SOURCE... DEST" & vbLf)
            Return 1
        End If
        Dim Dest As String = Local(Names.Last)
        If Names.Count > 2 AndAlso Not Directory.Exists(Dest) Then
            Err.Write("cp: '" & Names.Last & "' is not a directory" & vbLf)
            Return 1
        End If
        Dim Status As Integer = 0
        For Each Name As String In Names.Take(Names.Count - 1)
            Dim Source As String = Local(Name)
            If Not File.Exists(Source) Then
                Err.Write("cp: can't stat '" & Name & "': No such file or directory" & vbLf)
                Status = 1
                Continue For
            End If
            File.Copy(Source, If(Directory.Exists(Dest), Path.Combine(Dest, Path.GetFileName(Source)), Dest), True)
            m_Device.Log(String.Format("shell: cp {0} {1}", Name, Names.Last))
        Next
        Return Status
    End Function

    ''' <summary>
    ''' tar -x[z][m]f ARCHIVE [-C DIR]: extracts the plain files and folders of the archive below
    ''' DIR of the device (links and special files are left out). Without m the files keep the
    ''' archive's times.
    ''' </summary>
    Private Function Tar(ByVal Args As List(Of String), ByVal Err As TextWriter) As Integer
        Dim Flags As String = ""
        Dim Archive As String = Nothing
        Dim TargetDir As String = CurrentDir
        Dim Index As Integer = 1
        Do While Index < Args.Count
            Dim Arg As String = Args(Index)
            If Arg = "-C" AndAlso Index + 1 < Args.Count Then
                TargetDir = StandInDevice.NormalizeDevicePath(Args(Index + 1), CurrentDir)
                Index += 2
                Continue Do
            End If
            If Archive Is Nothing AndAlso Flags.Length = 0 Then
                Flags = Arg.TrimStart("-"c)
                If Flags.Contains("f") AndAlso Index + 1 < Args.Count Then
                    Archive = Args(Index + 1)
                    Index += 1
                End If
            End If
            Index += 1
        Loop
        If Not Flags.Contains("x") OrElse Archive Is Nothing Then
            Err.Write("tar: only -x[z][m]f ARCHIVE [-C DIR] is understood here" & vbLf)
            Return 1
        End If
        If Not File.Exists(Local(Archive)) Then
            Err.Write("tar: can't open '" & Archive & "': No such file or directory" & vbLf)
            Return 1
        End If

        Dim Count As Integer = 0
        Using Source As FileStream = File.OpenRead(Local(Archive))
            Dim Input As Stream = Source
            If Flags.Contains("z") Then Input = New GZipInputStream(Source)
            Using Reader As New TarInputStream(Input, Encoding.UTF8)
                Dim Entry As TarEntry = Reader.GetNextEntry()
                Do While Entry IsNot Nothing
                    Dim DevicePath As String = StandInDevice.NormalizeDevicePath(Entry.Name, TargetDir)
                    Dim Target As String = m_Device.LocalPath(DevicePath)
                    Dim Kind As Byte = Entry.TarHeader.TypeFlag
                    If Entry.IsDirectory Then
                        Directory.CreateDirectory(Target)
                    ElseIf (Kind = TarHeader.LF_NORMAL OrElse Kind = TarHeader.LF_OLDNORM) AndAlso Target <> m_Device.Folder Then
                        Directory.CreateDirectory(Path.GetDirectoryName(Target))
                        Using Output As FileStream = File.Create(Target)
                            Reader.CopyEntryContents(Output)
                        End Using
                        If Not Flags.Contains("m") Then File.SetLastWriteTime(Target, Entry.ModTime)
                        Count += 1
                    Else
                        Err.Write("tar: " & Entry.Name & ": not a plain file, left out" & vbLf)
                    End If
                    Entry = Reader.GetNextEntry()
                Loop
            End Using
        End Using
        m_Device.Log(String.Format("shell: tar extracted {0} files of {1} into {2}", Count, Archive, TargetDir))
        Return 0
    End Function

    ''' <summary>
    ''' passwd [USER]: asks for the new password twice (and first for the current one when
    ''' standin.ini has PasswdAsksCurrent=1), then keeps it in standin.ini.
    ''' </summary>
    Private Function ChangePassword(ByVal User As String, ByVal Out As TextWriter, ByVal Err As TextWriter) As Integer
        If m_Device.GetValue("PasswdAsksCurrent") = "1" Then
            Out.Write("Current password: ")
            Out.Flush()
            If Not m_Device.CheckPassword(m_ReadInput(), False) Then
                Err.Write("passwd: incorrect password" & vbLf)
                Return 1
            End If
        End If
        Out.Write("New password: ")
        Out.Flush()
        Dim First As String = m_ReadInput()
        Out.Write(vbLf & "Retype new password: ")
        Out.Flush()
        Dim Second As String = m_ReadInput()
        Out.Write(vbLf)
        If String.IsNullOrEmpty(First) OrElse First <> Second Then
            Err.Write("passwd: passwords don't match" & vbLf)
            Return 1
        End If
        m_Device.TakePassword(First)
        m_Device.Log("shell: passwd " & User & " (password changed)")
        Out.Write("passwd: password for " & User & " changed by " & m_Device.UserName & vbLf)
        Return 0
    End Function

#End Region

End Class
