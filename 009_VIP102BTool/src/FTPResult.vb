Friend Class FTPResult
  Inherits VoipShell.ShellResult

  'New variables not part o f ShellResults
  Public Property WasVerified As Boolean = False
  Public Property PasswdWasDefault As Boolean = False

  Public Overrides ReadOnly Property ValidAutoSecurity As Boolean
    Get
      ' An unsecured request overrides verification, so auto security is valid only when verified.
      If RequestUnsecure Then
        'A secure device could only be reached unsecurely and the user has yet to approve it
        Return False
      Else
        Return WasVerified
      End If
    End Get
  End Property

  Public Overrides Sub Reset()
    MyBase.Reset()
    'Reset all our new variables to their values from New()
    Me.WasVerified = False
    Me.PasswdWasDefault = False
  End Sub

  Public Function Clone() As FTPResult
    ' Shallow copy through MemberwiseClone, so any reference-type fields inherited from
    ' ShellResult are shared with the original.
    Return DirectCast(Me.MemberwiseClone(), FTPResult)
  End Function

End Class
