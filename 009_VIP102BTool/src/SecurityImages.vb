''' <summary>
''' Builds the icon list for security-related items and maps item kinds to positions in it.
''' CreateImageList adds seven images in the same order for both sizes, so the integer constants
''' name positions that are valid in either list. The index functions return one of those positions,
''' choosing the globe slot when the super source or super destination flag is set. Large lists use
''' GuiScaler's 32 by 32 size and small lists its 16 by 16 size.
''' </summary>
Class SecurityImages

    Public Const Blank As Integer = 0
    Public Const Star As Integer = 1
    Public Const Globe As Integer = 2
    Public Const User As Integer = 3
    Public Const Audio As Integer = 4
    Public Const ChnlSrc As Integer = 5
    Public Const ChnlDst As Integer = 6

    ''' <summary>
    ''' Returns Nothing instead of throwing if creating the list or loading any resource fails, so
    ''' callers must check for Nothing before assigning the result to a control.
    ''' </summary>
    Public Shared Function CreateImageList(ByVal UseLargeImages As Boolean) As ImageList

        Dim newList As ImageList = Nothing

        Try
            newList = New ImageList

            newList.ColorDepth = ColorDepth.Depth32Bit
            newList.TransparentColor = Color.Transparent

            ' The add order in both branches must match the constants above, because the returned
            ' indexes point into this list by position.
            If UseLargeImages = True Then
                newList.ImageSize = New Size(GuiScaler.LARGE_IMAGE_WIDTH, GuiScaler.LARGE_IMAGE_HEIGHT)
                newList.Images.Add(My.Resources.BlankIconLarge)
                newList.Images.Add(My.Resources.StarLarge)
                newList.Images.Add(My.Resources.GlobeLarge)
                newList.Images.Add(My.Resources.UserLarge)
                newList.Images.Add(My.Resources.SoundLarge)
                newList.Images.Add(My.Resources.PhoneWhiteLarge)
                newList.Images.Add(My.Resources.CellPhoneLarge)
            Else
                newList.ImageSize = New Size(GuiScaler.SMALL_IMAGE_WIDTH, GuiScaler.SMALL_IMAGE_HEIGHT)
                newList.Images.Add(My.Resources.BlankIconSmall)
                newList.Images.Add(My.Resources.StarSmall)
                newList.Images.Add(My.Resources.GlobeSmall)
                newList.Images.Add(My.Resources.UserSmall)
                newList.Images.Add(My.Resources.SoundSmall)
                newList.Images.Add(My.Resources.PhoneWhiteSmall)
                newList.Images.Add(My.Resources.CellPhoneSmall)
            End If

        Catch exp As Exception
            newList = Nothing
            Trace.WriteLine(exp.ToString())
        End Try

        Return newList
    End Function

    ''' <summary>
    ''' The returned numbers are literal positions that match the constants; for example, a true
    ''' flag gives 2 (the globe slot) and false gives 3 (the user slot).
    ''' </summary>
    Public Shared Function GetUserIndex(ByVal SuperSource As Boolean) As Integer
        If SuperSource = True Then
            Return 2
        Else
            Return 3
        End If
    End Function

    Public Shared Function GetChnlSrcIndex(ByVal SuperSource As Boolean) As Integer
        If SuperSource = True Then
            Return 2
        Else
            Return 5
        End If
    End Function

    Public Shared Function GetChnlDstIndex(ByVal SuperDest As Boolean) As Integer
        If SuperDest = True Then
            Return 2                ' with Super Dest, Globe icon is shown and chnl dsts are not
        Else
            Return 6
        End If
    End Function

    Public Shared Function GetAudioIndex(ByVal SuperDest As Boolean) As Integer
        If SuperDest = True Then            'if superdest, globe is the icon used
            Return 2
        Else
            Return 4
        End If
    End Function

End Class
