' Gathers what is read back from one device into a single object: a feature set, many sub-records
' (factory, network, VLAN, Wi-Fi, failover, video, version, hardware and others), two file-store
' and two encryption records, lists of cards, VM entries and certificates, a set of daemon names,
' and copies of the four dbToolData values. Object-typed members start as Nothing and are only
' filled when a caller assigns them, so a reader must check each one before use. Each getter
' returns the stored reference itself, so changing a returned list or sub-record also changes this
' object.
Namespace DataItems

  Public Class dbVerifyInfo

#Region "Constructor"
    Public Sub New()
    End Sub
#End Region

#Region "Properties"
    Private _MacNum As String = ""
    ''' <summary>
    ''' Nothing sets the type's default value: a null reference if FeatureSet is a class, or its
    ''' zero or empty value if it is an enum or structure.
    ''' </summary>
    Private _FeatSet As VoipDeviceInfo.FeatureSet = Nothing
    Private _FactoryVals As dbFactory = Nothing
    Private _NetVals As dbNetwork = Nothing
    Private _VlanVals As dbVLAN = Nothing
    Private _WiFiVals As dbWiFi = Nothing
    Private _FailoverVals As dbFailover = Nothing
    Private _VideoVals As dbVideoSupport = Nothing
    Private _VersionInfo As dbVersionInfo = Nothing
    Private _ICData As dbICData = Nothing
    Private _HWSettings As dbHWSettings = Nothing
    ''' <summary>
    ''' SacRec and CpuInfo have the same dbFileStore type, so only the property name tells the two
    ''' records apart.
    ''' </summary>
    Private _SacRec As dbFileStore = Nothing
    Private _CpuInfo As dbFileStore = Nothing
    ''' <summary>
    ''' EncryptActive and EncryptFile also share one type, so the compiler will not catch a swap
    ''' when they are assigned.
    ''' </summary>
    Private _EncryptActive As dbEncryptComms = Nothing
    Private _EncryptFile As dbEncryptComms = Nothing
    ''' <summary>
    ''' The lists and the set start as Nothing, not empty, so a For Each or a Count on one that was
    ''' never assigned throws; assign a new collection before adding items.
    ''' </summary>
    Private _SerialCards As List(Of Integer) = Nothing
    Private _VMInfo As List(Of dbVMInfo) = Nothing
    Private _DevCerts As List(Of dbManagedFile) = Nothing
    ''' <summary>
    ''' A HashSet drops duplicate names without error, and lookups are case-sensitive unless the set
    ''' was built with a different comparer.
    ''' </summary>
    Private _KnownDaemons As HashSet(Of String) = Nothing
    ''' <summary>
    ''' Starts as an empty string like the other text fields, unlike the object fields above, which
    ''' start as Nothing.
    ''' </summary>
    Private _TimeRev As String = ""
    ' Support fields for dbToolData
    Private _LastUpdateName As String = ""
    ''' <summary>
    ''' These fields share names, types and defaults with the fields of dbToolData, so values can be
    ''' copied one for one between the two records.
    ''' </summary>
    Private _LastUpdateTime As String = ""
    Private _ResetRequired As Boolean = False
    Private _SecureStamp As String = ""

    Public Property MacNum() As String
      Get
        Return _MacNum
      End Get
      Set(ByVal value As String)
        _MacNum = value
      End Set
    End Property

    Public Property FeatSet As VoipDeviceInfo.FeatureSet
      Get
        Return _FeatSet
      End Get
      Set(value As VoipDeviceInfo.FeatureSet)
        _FeatSet = value
      End Set
    End Property

    Public Property FactoryVals As dbFactory
      Get
        Return _FactoryVals
      End Get
      Set(value As dbFactory)
        _FactoryVals = value
      End Set
    End Property

    Public Property NetVals As dbNetwork
      Get
        Return _NetVals
      End Get
      Set(value As dbNetwork)
        _NetVals = value
      End Set
    End Property

    Public Property VlanVals As dbVLAN
      Get
        Return _VlanVals
      End Get
      Set(value As dbVLAN)
        _VlanVals = value
      End Set
    End Property

    Public Property WiFiVals As dbWiFi
      Get
        Return _WiFiVals
      End Get
      Set(value As dbWiFi)
        _WiFiVals = value
      End Set
    End Property

    Public Property FailoverVals As dbFailover
      Get
        Return _FailoverVals
      End Get
      Set(value As dbFailover)
        _FailoverVals = value
      End Set
    End Property

    Public Property VideoVals As dbVideoSupport
      Get
        Return _VideoVals
      End Get
      Set(value As dbVideoSupport)
        _VideoVals = value
      End Set
    End Property

    Public Property VersionInfo As dbVersionInfo
      Get
        Return _VersionInfo
      End Get
      Set(value As dbVersionInfo)
        _VersionInfo = value
      End Set
    End Property

    Public Property ICData As dbICData
      Get
        Return _ICData
      End Get
      Set(value As dbICData)
        _ICData = value
      End Set
    End Property

    Public Property HWSettings As dbHWSettings
      Get
        Return _HWSettings
      End Get
      Set(value As dbHWSettings)
        _HWSettings = value
      End Set
    End Property

    Public Property SacRec As dbFileStore
      Get
        Return _SacRec
      End Get
      Set(value As dbFileStore)
        _SacRec = value
      End Set
    End Property

    Public Property CpuInfo As dbFileStore
      Get
        Return _CpuInfo
      End Get
      Set(value As dbFileStore)
        _CpuInfo = value
      End Set
    End Property

    Public Property EncryptActive As dbEncryptComms
      Get
        Return _EncryptActive
      End Get
      Set(value As dbEncryptComms)
        _EncryptActive = value
      End Set
    End Property

    Public Property EncryptFile As dbEncryptComms
      Get
        Return _EncryptFile
      End Get
      Set(value As dbEncryptComms)
        _EncryptFile = value
      End Set
    End Property

    Public Property SerialCards As List(Of Integer)
      Get
        Return _SerialCards
      End Get
      Set(value As List(Of Integer))
        _SerialCards = value
      End Set
    End Property

    Public Property VMInfo As List(Of dbVMInfo)
      Get
        Return _VMInfo
      End Get
      Set(value As List(Of dbVMInfo))
        _VMInfo = value
      End Set
    End Property

    Public Property DevCerts As List(Of dbManagedFile)
      Get
        Return _DevCerts
      End Get
      Set(value As List(Of dbManagedFile))
        _DevCerts = value
      End Set
    End Property

    ''' <summary>
    ''' The setter stores the caller's set by reference, so afterwards the caller and this object
    ''' share one instance.
    ''' </summary>
    Public Property KnownDaemons As HashSet(Of String)
      Get
        Return _KnownDaemons
      End Get
      Set(value As HashSet(Of String))
        _KnownDaemons = value
      End Set
    End Property

    Public Property TimeRev As String
      Get
        Return _TimeRev
      End Get
      Set(value As String)
        _TimeRev = value
      End Set
    End Property

    Public Property LastUpdateName As String
      Get
        Return _LastUpdateName
      End Get
      Set(value As String)
        _LastUpdateName = value
      End Set
    End Property

    Public Property LastUpdateTime As String
      Get
        Return _LastUpdateTime
      End Get
      Set(value As String)
        _LastUpdateTime = value
      End Set
    End Property

    Public Property ResetRequired As Boolean
      Get
        Return _ResetRequired
      End Get
      Set(value As Boolean)
        _ResetRequired = value
      End Set
    End Property

    Public Property SecureStamp As String
      Get
        Return _SecureStamp
      End Get
      Set(value As String)
        _SecureStamp = value
      End Set
    End Property


#End Region

  End Class

End Namespace
