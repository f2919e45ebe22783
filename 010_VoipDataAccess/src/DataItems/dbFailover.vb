' Holds a device's failover pairing settings and compares two such records field by field through
' IsEqual.
Option Explicit On
Option Infer Off

Namespace DataItems

Public Class dbFailover

   'CREATE TABLE FailoverSettings(
   '   MacNum TEXT PRIMARY KEY NOT NULL,
   '   IsPrimary INT,
   '   VHID INT,
   '   VirtualIP TEXT,
   '   PeerIP TEXT,
   '   PeerHost TEXT,
   '   DevType INT DEFAULT 0);

   Public Property MacNum As String = ""
   Public Property IsPrimary As Boolean = False
   Public Property VHID As Integer = 0
   Public Property VirtualIP As String = ""
   Public Property PeerIP As String = ""
   Public Property PeerHost As String = ""
   Public Property DevType As Integer = 0


   ''' <summary>
   ''' Returns True only when every compared field matches; with CheckDevType False, records
   ''' differing only in DevType, say 1 and 2, still compare equal.
   ''' </summary>
   Public Function IsEqual( obj As dbFailover, CheckDevType As Boolean ) As Boolean
      Try
         If obj Is Nothing Then Return False
         ' Binary StrComp is case-sensitive, so PeerHost "Node" and "node" differ, while Nothing
         ' and "" compare equal.
         If StrComp( Me.MacNum, obj.MacNum, CompareMethod.Binary ) <> 0 Then Return False
         If Me.IsPrimary <> obj.IsPrimary Then Return False
         If Me.VHID <> obj.VHID Then Return False
         If StrComp( Me.VirtualIP, obj.VirtualIP, CompareMethod.Binary ) <> 0 Then Return False
         If StrComp( Me.PeerIP, obj.PeerIP, CompareMethod.Binary ) <> 0 Then Return False
         If StrComp( Me.PeerHost, obj.PeerHost, CompareMethod.Binary ) <> 0 Then Return False

         If CheckDevType Then
            If Me.DevType <> obj.DevType Then Return False
         End If

         Return True
      Catch ex As Exception
         ' Any exception is traced and reported as not equal.
         Trace.WriteLine( ex.ToString )
         Return False
      End Try
   End Function

End Class

End Namespace
