''' <summary>
''' Values the tool settings store for its own options.
''' </summary>
Friend Class VoipObjs

    ''' <summary>
    ''' FTP transfer mode kept in the network options (FTPMode). clsBoxFTP uses active mode only
    ''' for 1; the defaults store 0 (passive).
    ''' </summary>
    Public Enum FTPModes
        ftpmodePassive = 0
        ftpmodeActive = 1
    End Enum

End Class
