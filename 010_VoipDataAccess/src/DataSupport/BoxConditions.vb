Option Explicit On
Option Strict On
Option Compare Binary

Imports System.Collections.Generic
Imports VoipDeviceInfo

Namespace DataSupport
    ''' <summary>
    ''' DevCondition and StateCondition are assigned Nothing, which for an enum is its zero value,
    ''' the "not specified" case. SelectedMacs starts as Nothing. When it is set, its default string
    ''' comparer matches MAC numbers case-sensitively.
    ''' </summary>
    Public Class BoxConditions

        Public Sub New()
        End Sub

        ' these two criteria are only used when checking for boxes requiring an update or reset
        ' (both of these cases should be False during a general data query from other programs)
        Public Property UseUpdateRequired As Boolean = False
        Public Property UseResetRequired As Boolean = False
        ''' <summary>
        ''' The Use flags default to False, so a general query applies none of these three criteria.
        ''' </summary>
        Public Property UseScanState As Boolean = False

        ' these identify whether or not the list is showing the specified condition as true or false
        Public Property UpdateRequired As Boolean = True
        ''' <summary>
        ''' These default to True, so turning on a Use flag without setting its value selects boxes
        ''' where the condition is true.
        ''' </summary>
        Public Property ResetRequired As Boolean = True
        Public Property ScanState As Integer = DeviceEnums.ScanStates.StateLoaded

        ' if DevCondition is not zero, then a type of device is specified, else generic devices
        Public Property DevCondition As DeviceEnums.DevConditionTypes = Nothing

        ' if StateCondition is not zero, then a state of device is specified
        Public Property StateCondition As DeviceEnums.StateConditionTypes = Nothing

        ' used to include devices that are marked as ignored
        Public Property IncludeIgnored As Boolean = False

        ' used to list only boxes that have been verified to be compatible hardware (instead of just phantom devices)
        Public Property VerifiedOnly As Boolean = False

        ' use to show only devices that have been updated to some level of required security
        Public Property SecuredOnly As Boolean = False

        ' used to show boxes only, that have been recently data scanned
        Public Property JustScannedOnly As Boolean = False

        ' used to only show items that are not marked as samples
        Public Property ExcludeSample As Boolean = False

        ' selection list for boxes. Will take more priority than other search criteria
        ' should contain boxes given Mac numbers in this list
        Public Property SelectedMacs As HashSet(Of String) = Nothing

    End Class
End Namespace
