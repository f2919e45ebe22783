''' <summary>
''' Stores the earliest firmware version (major, minor, build) at which one feature type becomes
''' available. Its setters clamp negative parts to zero and map undefined feature types to Unknown.
''' An all-zero version counts as blank: FeaturePossible and the version-based HasFeature checks
''' return False for it. The HasFeature overloads answer by comparing a firmware version against the
''' stored one, by looking the feature type up in a FeatureSet or set of supported types, or both;
''' they return True when either test passes and False on null or failing input.
''' </summary>
Public Class FeatureVers
   Implements ICloneable
   'This class contains a version number to use for any feature/function version number.
   'Each feature/function in a device model is represented by a FeatureVers object to
   'indicate the earliest version of firmware that the feature/function is available in.

   Private m_FeatVersMajor As Integer = 0
   Private m_FeatVersMinor As Integer = 0
   Private m_FeatVersBuild As Integer = 0
   Private m_FeatType As DeviceEnums.FeatureTypes = DeviceEnums.FeatureTypes.Unknown
   Public Sub New()
      'Blank feature version number (no version difference required)
      m_FeatVersMajor = 0
      m_FeatVersMinor = 0
      m_FeatVersBuild = 0
   End Sub
   ''' <summary>
   ''' Only the type is set; the version stays blank, so version checks return False until a
   ''' SetVersion call.
   ''' </summary>
   Public Sub New(fType As DeviceEnums.FeatureTypes)
      FeatType = fType
   End Sub
   Public Sub New(fType As DeviceEnums.FeatureTypes, VersObj As Version)
      FeatType = fType
      SetVersion(VersObj)
   End Sub
   Public Sub New(fType As DeviceEnums.FeatureTypes, VersMajor As Integer,
                  VersMinor As Integer, VersBuild As Integer)
      FeatType = fType
      SetVersion(VersMajor, VersMinor, VersBuild)
   End Sub
   Public Sub New(VersMajor As Integer, VersMinor As Integer)
      SetVersion(VersMajor, VersMinor)
   End Sub
   Public Sub New(VersMajor As Integer, VersMinor As Integer, VersBuild As Integer)
      SetVersion(VersMajor, VersMinor, VersBuild)
   End Sub
   Public Sub New(VersObj As Version)
      SetVersion(VersObj)
   End Sub
   Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
      Return Clone()
   End Function
   Public Function Clone() As FeatureVers
      Return DirectCast(MemberwiseClone(), FeatureVers)
   End Function
   Public Property FeatType() As DeviceEnums.FeatureTypes
      Get
         Return m_FeatType
      End Get
      Set(value As DeviceEnums.FeatureTypes)
         ' An integer cast to the enum that matches no defined member is stored as Unknown, which
         ' makes every type-based HasFeature return False.
         If ([Enum].IsDefined(GetType(DeviceEnums.FeatureTypes), value)) Then
            m_FeatType = value
         Else
            m_FeatType = DeviceEnums.FeatureTypes.Unknown
         End If
      End Set
   End Property
   Public Property FeatVersMajor() As Integer
      Get
         Return m_FeatVersMajor
      End Get
      Set(value As Integer)
         ' Negative parts are stored as zero; the minor and build setters below follow the same
         ' rule.
         If (value >= 0) Then
            m_FeatVersMajor = value
         Else
            m_FeatVersMajor = 0
         End If
      End Set
   End Property
   Public Property FeatVersMinor() As Integer
      Get
         Return m_FeatVersMinor
      End Get
      Set(value As Integer)
         If (value >= 0) Then
            m_FeatVersMinor = value
         Else
            m_FeatVersMinor = 0
         End If
      End Set
   End Property
   Public Property FeatVersBuild() As Integer
      Get
         Return m_FeatVersBuild
      End Get
      Set(value As Integer)
         If (value >= 0) Then
            m_FeatVersBuild = value
         Else
            m_FeatVersBuild = 0
         End If
      End Set
   End Property
   ''' <summary>
   ''' Rounds a build-level start up to the next minor, for example 2.3.5 becomes 2.4.0, so firmware
   ''' 2.3.x no longer qualifies; a version with build 0 is left as it is.
   ''' </summary>
   Public Sub EnforceNoBuild()
      Try
         'Convert .Build to .Minor to allow feature to "start" until after .Build firmware...
         'Check for greater than zero to prevent error when building
         If (m_FeatVersBuild > 0) Then
            m_FeatVersBuild = 0
            ' At Integer.MaxValue the minor stays put instead of overflowing, but the build is
            ' still cleared.
            If (m_FeatVersMinor < Integer.MaxValue) Then
               m_FeatVersMinor = m_FeatVersMinor + 1
            End If
         End If
      Catch ex As Exception

      End Try
   End Sub
   Public Function FeaturePossible() As Boolean
      Dim Result As Boolean = False
      Try
         If (m_FeatVersMajor > 0 Or m_FeatVersMinor > 0 Or m_FeatVersBuild > 0) Then
            Result = True
         End If
      Catch ex As Exception

      End Try
      Return Result
   End Function
   Public Function GetVersion() As Version
      Return VersFuncs.BuildVersion(m_FeatVersMajor, m_FeatVersMinor, m_FeatVersBuild)
   End Function
   Public Function HasFeature(FeatSet As FeatureSet) As Boolean
      Dim Result As Boolean = False
      Try
         If (FeatSet IsNot Nothing) Then
            If (m_FeatType <> DeviceEnums.FeatureTypes.Unknown) Then
               If (FeatSet.Count > 0) Then
                  Result = FeatSet.Supports(m_FeatType)
               End If
            End If
         End If
      Catch ex As Exception

      End Try
      Return Result
   End Function

   ''' <summary>
   ''' The version test runs first; the feature set is only consulted when the firmware version is
   ''' too old or blank.
   ''' </summary>
   Public Function HasFeature(FeatSet As FeatureSet, VersObj As Version) As Boolean
      Dim Result As Boolean = False
      Try
         If (Not Result) Then
            If (HasFeature(VersObj)) Then
               Result = True
            End If
         End If
         If (Not Result) Then
            If (HasFeature(FeatSet)) Then
               Result = True
            End If
         End If
      Catch ex As Exception

      End Try
      Return Result
   End Function

   ''' <summary>
   ''' Same rule as the FeatureSet overload, but against a precomputed set such as
   ''' FeatureSet.SupportedTypes, which already leaves out unsupported types.
   ''' </summary>
   Public Function HasFeature(SupportedTypes As HashSet(Of DeviceEnums.FeatureTypes)) As Boolean
      Dim Result As Boolean = False
      Try
         If (SupportedTypes IsNot Nothing) Then
            If (m_FeatType <> DeviceEnums.FeatureTypes.Unknown) Then
               If (SupportedTypes.Contains(m_FeatType)) Then
                  Result = True
               End If
            End If
         End If
      Catch ex As Exception

      End Try
      Return Result
   End Function

   Public Function HasFeature(SupportedTypes As HashSet(Of DeviceEnums.FeatureTypes), VersObj As Version) As Boolean
      Dim Result As Boolean = False
      Try
         If (Not Result) Then
            If (HasFeature(VersObj)) Then
               Result = True
            End If
         End If
         If (Not Result) Then
            If (HasFeature(SupportedTypes)) Then
               Result = True
            End If
         End If
      Catch ex As Exception

      End Try
      Return Result
   End Function

   ''' <summary>
   ''' A Version built from only major and minor reports Build as -1; the overload below lifts that
   ''' to 0 before comparing.
   ''' </summary>
   Public Function HasFeature(VersObj As Version) As Boolean
      'Returns true if a given firmware version has the feature/function.
      Dim Result As Boolean = False
      Try
         If (VersObj IsNot Nothing) Then
            Result = HasFeature(VersObj.Major, VersObj.Minor, VersObj.Build)
         End If
      Catch ex As Exception

      End Try
      Return Result
   End Function
   Public Function HasFeature(VersMajor As Integer, VersMinor As Integer, VersBuild As Integer) As Boolean
      'Returns true if a given firmware version has the feature/function.
      Dim Result As Boolean = False
      Try
         'Check "blank" feature version number first (False when no parts are defined)
         If (m_FeatVersMajor > 0 Or m_FeatVersMinor > 0 Or m_FeatVersBuild > 0) Then
            'A feature version number is defined.
            'Check the maximum:
            VersBuild = Math.Max(VersBuild, 0)
            'Now check:
            If (VersMajor >= 0 And VersMinor >= 0 And VersBuild >= 0) Then
               ' Compared part by part: with a stored 2.3.5, firmware 3.0.0 and 2.4.0 pass, 2.3.5
               ' passes on the equal build, and 2.3.4 fails. Any negative major or minor part
               ' fails.
               If (VersMajor > m_FeatVersMajor) Then
                  Result = True
               ElseIf (VersMajor = m_FeatVersMajor And VersMinor > m_FeatVersMinor) Then
                  Result = True
               ElseIf (VersMajor = m_FeatVersMajor And VersMinor = m_FeatVersMinor And VersBuild >= m_FeatVersBuild) Then
                  Result = True
               End If
            End If
         End If
      Catch ex As Exception

      End Try
      Return Result
   End Function
   ''' <summary>
   ''' 0.1.0 is the smallest non-blank version, so any firmware at 0.1 or later passes.
   ''' </summary>
   Public Sub SetAllVersion()
      'Use this to set a version so any version will have a feature.
      'Use for any model-specific feature/function.
      FeatVersMajor = 0
      FeatVersMinor = 1
      FeatVersBuild = 0
   End Sub
   Public Sub SetNoVersion()
      'Blank feature version number (no version difference required)
      FeatVersMajor = 0
      FeatVersMinor = 0
      FeatVersBuild = 0
   End Sub
   Public Sub SetVersion(VersMajor As Integer, VersMinor As Integer)
      FeatVersMajor = VersMajor
      FeatVersMinor = VersMinor
      FeatVersBuild = 0
   End Sub
   Public Sub SetVersion(VersMajor As Integer, VersMinor As Integer, VersBuild As Integer)
      FeatVersMajor = VersMajor
      FeatVersMinor = VersMinor
      FeatVersBuild = VersBuild
   End Sub
   ''' <summary>
   ''' A null Version clears to blank, and a Version without a build part stores build 0 because its
   ''' -1 is clamped by the setter.
   ''' </summary>
   Public Sub SetVersion(VersObj As Version)
      If (VersObj Is Nothing) Then
         FeatVersMajor = 0
         FeatVersMinor = 0
         FeatVersBuild = 0
      Else
         FeatVersMajor = VersObj.Major
         FeatVersMinor = VersObj.Minor
         FeatVersBuild = VersObj.Build
      End If
   End Sub

End Class
