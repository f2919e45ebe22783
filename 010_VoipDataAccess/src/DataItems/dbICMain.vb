' Plain data holders for per-device settings, each tagged with a MacNum string: a main settings
' record, server entries, keepalive settings, ignore-list entries, input channels and inputs. Most
' classes are property bags whose defaults are empty strings, zero and False. dbICServer adds a
' completeness check and field-by-field equality, and dbIGMP has a similar typed comparison.
' dbInput supports shallow copies and can check or restore an auto-link state, meaning AutoLink is
' set and Channel equals InputNum.
Option Strict On
Option Explicit On 

Namespace DataItems
    Public Class dbICMain
        Public Property MacNum As String = ""
        Public Property ICEnabled As Boolean = False
        Public Property UseServerTime As Boolean = False
        Public Property RegOverride As Boolean = False
        Public Property SlpOverride As Boolean = False
        Public Property DNSSrvSelected As Boolean = False
        Public Property DNSPrimarySrvr As String = ""
        Public Property SlpSrvr As String = ""
        Public Property TftpSrvr As String = ""
        Public Property RegIntervalSec As Integer = 0
        Public Property CapKeepAlive As Integer = 0
        Public Property ConfigSIP As Boolean = False
        Public Property RtpTimeout As Integer = 0
        Public Property ICFont As Integer = 0
        Public Property ICColor As Integer = 0
        Public Property UsePriorityColor As Boolean = False
        Public Property HighPriorityLevel As Integer = 0
    End Class

    ''' <summary>
    ''' Several instances may share one MacNum and differ by ServerID, which is why Equals also
    ''' compares ServerID.
    ''' </summary>
    Public Class dbICServer
        Public Property MacNum As String = ""
        Public Property ServerID As Integer = 0
        Public Property ServerAddress As String = ""
        Public Property ServerPort As Integer = 0
        Public Property Prefix As String = ""

        ''' <summary>
        ''' True only when all three required parts are present, for example port 5060, a non-blank
        ''' address and prefix "x"; a blank or whitespace prefix, or a port of 0 or less, gives
        ''' False.
        ''' </summary>
        Public ReadOnly Property IsDefined As Boolean
            Get
                IsDefined = False
                If ServerPort > 0 Then
                    If Not String.IsNullOrWhiteSpace(ServerAddress) Then
                        If Not String.IsNullOrWhiteSpace(Prefix) Then IsDefined = True
                    End If
                End If
            End Get
        End Property

        ''' <summary>
        ''' Compares all five fields with StrComp for strings and plain comparison for numbers; each
        ''' failed check uses Exit Try to leave the method with the False set first.
        ''' </summary>
        Public Overrides Function Equals(obj As Object) As Boolean
            Try
                Equals = False
                Dim item As dbICServer = TryCast(obj, dbICServer)
                ' Nothing or any object that is not a dbICServer gives False here rather than
                ' throwing.
                If item Is Nothing Then Exit Try
                If StrComp(MacNum, item.MacNum) <> 0 Then Exit Try
                If ServerID <> item.ServerID Then Exit Try
                If StrComp(ServerAddress, item.ServerAddress) <> 0 Then Exit Try
                If ServerPort <> item.ServerPort Then Exit Try
                If StrComp(Prefix, item.Prefix) <> 0 Then Exit Try
                Equals = True
            Catch ex As Exception
            End Try
        End Function
    End Class

    Public Class dbIGMP
        Public Property MacNum As String = ""
        Public Property KAEnabled As Boolean = False
        Public Property KAInterval As Integer = 0
        Public Property KAPort As Integer = 0

        ''' <summary>
        ''' Unlike dbICServer, this takes a typed argument and does not override Equals, so
        ''' collections and default equality checks won't use it. Nothing gives False, as does any
        ''' exception, which is logged to Trace.
        ''' </summary>
        Public Function IsEqual(obj As dbIGMP) As Boolean
            Try
                If obj Is Nothing Then
                    IsEqual = False

                ElseIf StrComp(MacNum, obj.MacNum) <> 0 Then
                    IsEqual = False

                ElseIf KAEnabled <> obj.KAEnabled Then
                    IsEqual = False

                ElseIf KAInterval <> obj.KAInterval Then
                    IsEqual = False

                ElseIf KAPort <> obj.KAPort Then
                    IsEqual = False

                Else
                    IsEqual = True
                End If

            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                IsEqual = False
            End Try
        End Function
    End Class

    Public Class dbIgnoreList
        Public Property MacNum As String = ""
        Public Property BoxName As String = ""
    End Class

    Public Class dbInputChannel
        Public Property MacNum As String = ""
        Public Property BaseIndex As Integer = 0
        Public Property Channel As Integer = 0
        Public Property Supervised As Boolean = False
        Public Property InputConfig As Integer = 0
        Public Property SupLogMsg As String = ""
        Public Property SupRptInterval As Integer = 0
        Public Property SupExtDialCode As String = ""
    End Class

    ''' <summary>
    ''' Channel normally mirrors InputNum while AutoLink is on, and the methods below test and
    ''' restore that pairing.
    ''' </summary>
    Public Class dbInput
        Implements ICloneable

        Public Property MacNum As String = ""
        Public Property BaseIndex As Integer = 0
        Public Property InputNum As Integer = 0
        Public Property Channel As Integer = 0
        Public Property InputType As Integer = 0
        Public Property InputFunction As Integer = 0
        Public Property DestCode As String = ""
        Public Property SyslogMsg As String = ""
        Public Property ValAuto As String = ""
        Public Property ValSec As String = ""
        Public Property SIPAuto As String = ""
        Public Property SIPSec As String = ""
        Public Property Led As Integer = 0
        Public Property ToolFlag As Integer = 0
        Public Property AccessLevel As Integer = 0
        Public Property Supervised As Boolean = False
        Public Property AutoLink As Boolean = False
        Public Property AccessNight As Integer = 0
        Public Property AutoAnswer As Boolean = False
        Public Property VoiceAnnounce As Boolean = False
        Public Property LockMsg As String = ""
        Public Property StrobeGroup As String = ""
        Public Property StrobeDuration As Integer = 0
        Public Property AllowCancel As Boolean = False
        Public Property SIPFwdRequest As String = ""
        Public Property ValidityDelay As Integer = 0
        Public Property IgnoreBoot As Boolean = False
        Public Property DNDPriority As Integer = 0
        Public Property DNDDuration As Integer = 0
        Public Property DNDNotify As Integer = 0
        Public Property SMAddress As String = ""
        Public Property SMToken As String = ""
        Public Property SMPlaylist As String = ""
        Public Property SMProtocol As Integer = 0
        Public Property SMValidate As Boolean = False

        ''' <summary>
        ''' The interface Clone returns the typed Clone's result, so ICloneable callers get the same
        ''' copy.
        ''' </summary>
        Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
            ICloneable_Clone = Clone()
        End Function

        Public Function Clone() As dbInput
            ' MemberwiseClone copies every field; since all are Integer, Boolean or String, and
            ' strings can't be changed in place, editing the copy never changes the original.
            Clone = CType(MemberwiseClone(), dbInput)
        End Function

        ''' <summary>
        ''' Requires both the flag and the pairing; for example AutoLink True, InputNum 3, Channel 5
        ''' gives False. The backing fields _AutoLink, _InputNum and _Channel hold the same values
        ''' as the properties.
        ''' </summary>
        Public Function IsAutoLinked() As Boolean
            Try
                IsAutoLinked = False
                If _AutoLink Then
                    If _InputNum = _Channel Then
                        IsAutoLinked = True
                    End If
                End If
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                IsAutoLinked = False
            End Try
        End Function

        ''' <summary>
        ''' Returns True if any field had to change, which tells the caller the record needs saving.
        ''' Example: AutoLink True, InputNum 3, Channel 5 and InputFunction already equal to the
        ''' default sets Channel to 3 and returns True. Afterward IsAutoLinked returns True.
        ''' </summary>
        Public Function RestoreAutoLink(InputFuncDefault As Integer) As Boolean
            RestoreAutoLink = False
            If Not _AutoLink Then
                _AutoLink = True
                RestoreAutoLink = True
            End If
            ' The three checks run independently with no early exit, so every field is restored
            ' even after an earlier one changed.
            If _Channel <> _InputNum Then
                _Channel = _InputNum
                RestoreAutoLink = True
            End If
            If _InputFunction <> InputFuncDefault Then
                _InputFunction = InputFuncDefault
                RestoreAutoLink = True
            End If
        End Function

    End Class
End Namespace
