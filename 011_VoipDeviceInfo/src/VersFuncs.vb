Public Class VersFuncs

    ''' <summary>
    ''' Builds a version object
    ''' </summary>
    ''' <param name="VersMajor"></param>
    ''' <param name="VersMinor"></param>
    ''' <param name="VersBuild"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Shared Function BuildVersion(ByVal VersMajor As Integer, ByVal VersMinor As Integer, ByVal VersBuild As Integer) As Version
        Dim objVers As Version = Nothing

        Try

            ' A negative major or minor falls through to the default version 0.0.0, and a negative
            ' build is clamped to 0. For example, (1, 2, -5) gives 1.2.0.
            If VersMajor >= 0 And VersMinor >= 0 Then
                VersBuild = Math.Max(VersBuild, 0)
                objVers = New Version(VersMajor, VersMinor, VersBuild)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' Runs even after an exception, so the result is never Nothing.
            If objVers Is Nothing Then
                objVers = DefaultVersion()
            End If
        End Try

        Return objVers

    End Function

    ''' <summary>
    ''' Typical default version
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Shared Function DefaultVersion() As Version
        Return New Version(0, 0, 0)
    End Function

    ''' <summary>
    ''' Tests whether the given version object meets a specific requirement
    ''' Does not round the build number on the end or allow a trailing build of zero
    ''' </summary>
    ''' <param name="VersObj"></param>
    ''' <param name="VersRequire"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Shared Function MeetsVersion(ByVal VersObj As Version, ByVal VersRequire As Version) As Boolean
        Return MeetsVersion(VersObj, VersRequire, False)
    End Function

    ''' <summary>
    ''' Tests whether the given version object meets a specific requirement
    ''' Allows for a special case in which the requirement specifies a third
    ''' for a fourth level at is rounded up at the next level
    ''' </summary>
    ''' <param name="VersObj"></param>
    ''' <param name="VersRequire">The version being compare with the main object. If none is specified, then no check is made, just true returned</param>
    ''' <param name="AllowBuildRounding">If true, then if the required version object looks like 2.6.0, then anything greater than 2.5.0 is true, since it rounds to 2.6</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Shared Function MeetsVersion(ByVal VersObj As Version, ByVal VersRequire As Version, ByVal AllowBuildRounding As Boolean) As Boolean
        ' Build values of -1, which Version uses when the build is not given, are treated as 0
        ' below, so 2.5 and 2.5.0 compare the same. Revision is never compared.
        Dim VersBuild As Integer
        Dim VersBuildReq As Integer

        Try
            MeetsVersion = False
            If VersObj IsNot Nothing Then
                ' A missing requirement is always met, but a missing version never meets anything.
                If VersRequire Is Nothing Then
                    MeetsVersion = True
                Else
                    If VersObj.Major > VersRequire.Major Then
                        MeetsVersion = True
                    ElseIf VersObj.Major = VersRequire.Major And VersObj.Minor > VersRequire.Minor Then
                        MeetsVersion = True
                    Else
                        'We actually need to test the build number
                        VersBuild = Math.Max(VersObj.Build, 0)
                        VersBuildReq = Math.Max(VersRequire.Build, 0)
                        If VersObj.Major = VersRequire.Major And VersObj.Minor = VersRequire.Minor And VersBuild >= VersBuildReq Then
                            'Yes. check the majors and builds
                            MeetsVersion = True
                        ElseIf AllowBuildRounding AndAlso VersObj.Major = VersRequire.Major AndAlso (VersBuild > 0 And VersBuildReq = 0) AndAlso VersObj.Minor + 1 = VersRequire.Minor Then
                            '2.5.2.2345 meets. 2.5.0.0=2.5 meets 2.6
                            MeetsVersion = True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Function

    ''' <summary>
    ''' Do they have the right software to view and edit the group multicast (below 2.3 it's buggy)?
    ''' </summary>
    ''' <param name="VersObj"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Shared Function ProperToolForGroupMulticast(ByVal VersObj As Version) As Boolean
        Dim bAllow As Boolean

        ' A Nothing argument throws inside the Try and returns False from the Catch.
        Try
            bAllow = False
            ' True from 2.3 upward, including 3.0, whatever the minor number.
            If VersObj.Major > 2 Then
                bAllow = True
            ElseIf VersObj.Major = 2 And VersObj.Minor >= 3 Then
                bAllow = True
            End If

            ProperToolForGroupMulticast = bAllow
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return bAllow
        End Try

    End Function

    ''' <summary>
    ''' Is the version set to a valid value, versus default?
    ''' </summary>
    ''' <param name="VersObj"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Shared Function VersionIsDefined(ByVal VersObj As Version) As Boolean
        VersionIsDefined = False
        Try

            If VersObj IsNot Nothing Then
                If VersObj.Major > 0 Or VersObj.Minor > 0 Or VersObj.Build > 0 Then
                    VersionIsDefined = True
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Function

    ''' <summary>
    ''' Is the first version newer than the second version?
    ''' </summary>
    ''' <param name="Vers1"></param>
    ''' <param name="Vers2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Shared Function VersionIsNewer(ByVal Vers1 As Version, ByVal Vers2 As Version) As Boolean
        Dim VersBuild1 As Integer
        Dim VersBuild2 As Integer

        VersionIsNewer = False
        Try
            ' If either side is Nothing the result is False, not an error.
            If Vers1 IsNot Nothing And Vers2 IsNot Nothing Then
                If Vers1.Major > Vers2.Major Then
                    VersionIsNewer = True
                ElseIf Vers1.Major = Vers2.Major And Vers1.Minor > Vers2.Minor Then
                    VersionIsNewer = True
                Else
                    'We actually need to test the build number
                    VersBuild1 = Math.Max(Vers1.Build, 0)
                    VersBuild2 = Math.Max(Vers2.Build, 0)
                    If Vers1.Major = Vers2.Major And Vers1.Minor = Vers2.Minor And VersBuild1 > VersBuild2 Then
                        'Yes. check the majors and builds
                        VersionIsNewer = True
                    End If
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Do the versions match
    ''' (NOTE: The version is set -1 for uknown)
    ''' </summary>
    ''' <param name="Vers1"></param>
    ''' <param name="Vers2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Shared Function VersionMatches(ByVal Vers1 As Version, ByVal Vers2 As Version) As Boolean
        Dim VersBuild1 As Integer
        Dim VersBuild2 As Integer

        VersionMatches = False
        Try
            If Vers1 IsNot Nothing And Vers2 IsNot Nothing Then
                'We actually need to test the build number
                VersBuild1 = Math.Max(Vers1.Build, 0)
                VersBuild2 = Math.Max(Vers2.Build, 0)
                If Vers1.Major = Vers2.Major And Vers1.Minor = Vers2.Minor And VersBuild1 = VersBuild2 Then
                    'Yes. check the majors and builds
                    VersionMatches = True
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Function

End Class
