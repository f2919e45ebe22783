Imports System.Data.SQLite
Imports VoipDeviceInfo
Imports Nortavio.Common.ErrHandler
Imports Nortavio.Common.MsgToolbox

#Region "Device Listing"
#Region "Device Condition Building"

''' <summary>
''' This class provides parameters to override the values for the
''' column fields and the search tables
''' </summary>
Public Class DevConditionParams

	''' <summary>
	''' Default Main table if none is supplied
	''' </summary>
	Public Const DEFAULT_TABLE As String = "BOXES"

	Private _MainTable As String
	''' <summary>
	''' The Main Table being used for this search.
	''' Default is the BOXES table
	''' </summary>
	Public Property MainTable() As String
		Get
			Return _MainTable
		End Get
		Set(ByVal value As String)
			' Values are stored exactly as given, with no fallback to DEFAULT_TABLE. Only the
			' constructors apply defaults.
			_MainTable = value
		End Set
	End Property

	''' <summary>
	''' Default field names. Override these to change to other field names
	''' </summary>
	Private _MacNumField As String
	Public Property MacNumField() As String
		Get
			Return _MacNumField
		End Get
		Set(ByVal value As String)
			_MacNumField = value
		End Set
	End Property
	Private _DevTypeField As String
	Public Property DevTypeField() As String
		Get
			Return _DevTypeField
		End Get
		Set(ByVal value As String)
			_DevTypeField = value
		End Set
	End Property
	Private _VersMajorField As String
	Public Property VersMajorField() As String
		Get
			Return _VersMajorField
		End Get
		Set(ByVal value As String)
			_VersMajorField = value
		End Set
	End Property
	Private _VersMinorField As String
	Public Property VersMinorField() As String
		Get
			Return _VersMinorField
		End Get
		Set(ByVal value As String)
			_VersMinorField = value
		End Set
	End Property
	Private _VersBuildField As String
	Public Property VersBuildField() As String
		Get
			Return _VersBuildField
		End Get
		Set(ByVal value As String)
			_VersBuildField = value
		End Set
	End Property
	Private _ToolMajorField As String
	Public Property ToolMajorField() As String
		Get
			Return _ToolMajorField
		End Get
		Set(ByVal value As String)
			_ToolMajorField = value
		End Set
	End Property
	Private _ToolMinorField As String
	Public Property ToolMinorField() As String
		Get
			Return _ToolMinorField
		End Get
		Set(ByVal value As String)
			_ToolMinorField = value
		End Set
	End Property
	Private _SkipVersion As Boolean
	Public Property SkipVersion() As Boolean
		Get
			Return _SkipVersion
		End Get
		Set(ByVal value As Boolean)
			_SkipVersion = value
		End Set
	End Property
	Private _CondType As DeviceEnums.DevConditionTypes
	Public Property CondType() As DeviceEnums.DevConditionTypes
		Get
			Return _CondType
		End Get
		Set(ByVal value As DeviceEnums.DevConditionTypes)
			_CondType = value
		End Set
	End Property


	''' <summary>
	''' Default constructor
	''' </summary>
	Public Sub New()
		' These default column names are repeated in the next two constructors, so a change to
		' one set must be made in all three.
		MainTable = DEFAULT_TABLE
		MacNumField = "MacNum"
		DevTypeField = "DevType"
		VersMajorField = "SoftwareMajor"
		VersMinorField = "SoftwareMinor"
		VersBuildField = "SoftwareBuild"
		ToolMajorField = "ToolVersMajor"
		ToolMinorField = "ToolVersMinor"
		SkipVersion = False
		CondType = 0
	End Sub

	''' <summary>
	''' Specifies just the type ID (and nothing else). Uses the default table.
	''' </summary>
	Public Sub New(ByVal TypeID As DeviceEnums.DevConditionTypes)
		MainTable = DEFAULT_TABLE
		MacNumField = "MacNum"
		DevTypeField = "DevType"
		VersMajorField = "SoftwareMajor"
		VersMinorField = "SoftwareMinor"
		VersBuildField = "SoftwareBuild"
		ToolMajorField = "ToolVersMajor"
		ToolMinorField = "ToolVersMinor"
		SkipVersion = False
		CondType = 0

		' TypeID replaces the zero CondType assigned just above.
		Me.CondType = TypeID
	End Sub

	''' <summary>
	''' Constructor that accepts both the table string and the ID
	''' </summary>
	Public Sub New(ByVal Table As String, ByVal TypeID As DeviceEnums.DevConditionTypes)
		MainTable = DEFAULT_TABLE
		MacNumField = "MacNum"
		DevTypeField = "DevType"
		VersMajorField = "SoftwareMajor"
		VersMinorField = "SoftwareMinor"
		VersBuildField = "SoftwareBuild"
		ToolMajorField = "ToolVersMajor"
		ToolMinorField = "ToolVersMinor"
		SkipVersion = False
		CondType = 0

		' TypeID replaces the zero CondType assigned just above.
		Me.CondType = TypeID

		' A blank, whitespace-only or Nothing table falls back to DEFAULT_TABLE.
		MainTable = If(String.IsNullOrWhiteSpace(Table), DEFAULT_TABLE, Table)
	End Sub

	''' <summary>
	''' Optional Constructor to specify table and ID and also to omit the version information
	''' </summary>
	Public Sub New(ByVal Table As String, ByVal TypeID As DeviceEnums.DevConditionTypes, ByVal NoVersions As Boolean)
		' Chaining first runs the table/type constructor, which fills in the default field
		' names. SetNoVersions must run after it so that those defaults get cleared rather
		' than restored.
		Me.New(Table, TypeID)
		If NoVersions Then SetNoVersions()
	End Sub

	''' <summary>
	''' Sets all the version fields to "ignore" mode
	''' </summary>
	Public Sub SetNoVersions()
		' This only switches versions off. Setting SkipVersion back to False afterwards leaves
		' the five version field names empty.
		SkipVersion = True
		VersMajorField = ""
		VersMinorField = ""
		VersBuildField = ""
		ToolMajorField = ""
		ToolMinorField = ""
	End Sub

End Class

#End Region

#End Region
