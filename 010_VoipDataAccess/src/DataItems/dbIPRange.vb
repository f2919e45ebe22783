Namespace DataItems
   ''' <summary>
   ''' The range of IP addresses to search during a network scan
   ''' </summary>
   ''' <remarks></remarks>
   Public Class dbIPRange
      Implements ICloneable

#Region " Properties "

      ''' <summary>
      ''' ID of the database record (primary key)
      ''' </summary>
      ''' <value></value>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Property SubnetID As Integer = 0
      ''' <summary>
      ''' ID of this range within the database
      ''' </summary>
      ''' <value></value>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Property RangeID As Integer = 0
      ''' <summary>
      ''' The uint representation of the IP address that marks the start of this scan range (or Network)
      ''' </summary>
      ''' <value></value>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Property MinAddress As UInteger = 0
      ''' <summary>
      ''' The uint representation of the IP address that marks the end of this scan range (or Network)
      ''' </summary>
      ''' <value></value>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Property MaxAddress As UInteger = 0

      Property ScanPrimary As Boolean = False
      Property ScanSecondary As Boolean = False
      Property ScanRouter As Boolean = False

      ReadOnly Property IsValidRange As Boolean
         Get
            ' A zero at either end counts as unset, so such a range is invalid even when Min <=
            ' Max.
            If MinAddress > 0 And MaxAddress > 0 Then
               If MinAddress <= MaxAddress Then Return True
            End If
            Return False
         End Get
      End Property

      ReadOnly Property TotalNumAddresses As Long
         Get
            Try
               If Me.IsValidRange Then
                  ' The subtraction is done in UInteger before widening. Min <= Max is checked
                  ' first, so it cannot wrap. Min 10 and Max 20 give 11, and one address gives 1.
                  Return CLng(MaxAddress - MinAddress) + 1
               End If
            Catch ex As Exception
               Trace.WriteLine(ex.ToString)
            End Try
         End Get
      End Property

      ''' <summary>
      ''' Unlike IsValidRange, this accepts zero bounds. A reversed range matches nothing.
      ''' </summary>
      Public Function InRange(value As UInteger) As Boolean
         If MinAddress <= MaxAddress Then
            If value >= MinAddress And value <= MaxAddress Then Return True
         End If
         Return False
      End Function

#End Region

#Region " ICloneable "

      Private Function Clone1() As Object Implements ICloneable.Clone
         Return Clone()
      End Function
      ''' <summary>
      ''' Every field is a value type, so the shallow copy shares no state with the original.
      ''' </summary>
      Public Function Clone() As dbIPRange
         Return DirectCast(MemberwiseClone(), dbIPRange)
      End Function

#End Region

   End Class
End Namespace
