' Holds the settings of one paging input on an 848 as plain properties, identified by MacNum
' together with InputNum, and builds a control code string from the destination fields.
Imports VoipDeviceInfo

Namespace DataItems

   ''' <summary>
   ''' Represents a single MCAST/Paging system input on an 848(T/AT)
   ''' </summary>
   ''' <remarks></remarks>
   Public Class dbInput848

      Property MacNum As String = ""
      Property InputNum As Integer = 0

      Property Description As String = ""
      Property Priority As String = ""
      Property SendState As String = ""
      Property GroupHandshake As Boolean = False

      Property DestCode As String = ""
      Property DestRelay As Integer = 0
      Property DestGroup As Boolean = False
      ''' <summary>
      ''' Assigning Nothing gives the enum its zero value.
      ''' </summary>
      Property DestFormat As VoipDeviceInfo.DeviceEnums.CodeMapFormats = Nothing

      Property ResendInterval As Integer = 0
      Property ResendCheck As Integer = 0
      Property BootDelay As Integer = 0
      Property ValidityDelay As Integer = 0

      Property SIPActiveTime As Integer = 0
      Property VPHActiveTime As Integer = 0
      Property BaseActiveTime As Integer = 0

      Property CtlMode As Integer = 0
      Property DeactivateMode As Integer = 0

      ReadOnly Property ControlCodeString As String
         Get
            Try
               Dim rVal As String = ""
               ' An empty or whitespace DestCode gives "". A group destination returns the code
               ' alone. Otherwise the relay number is appended, so DestCode "12" with DestRelay 3
               ' gives "12-3".
               If Not String.IsNullOrWhiteSpace(_DestCode) Then
                  If _DestGroup Then
                     rVal = _DestCode
                  Else
                     rVal = _DestCode & "-" & _DestRelay
                  End If
               End If
               Return rVal
            Catch ex As Exception
               Return ""
            End Try
         End Get
      End Property

   End Class

End Namespace
