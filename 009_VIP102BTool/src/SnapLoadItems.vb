' Friend enumeration numbering seven item kinds from 1, so zero matches none.
Option Strict On
Friend Enum SnapLoadItems
    JobInfo = 1
    ''' <summary>
    ''' Later members count up from JobInfo: Devices is 2, IgnoreList 7.
    ''' </summary>
    Devices
    ScopeDefs
    Security
    Subnets
    NetOptions
    IgnoreList
End Enum
