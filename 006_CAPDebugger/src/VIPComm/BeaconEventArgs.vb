' Event data that hands one clsBeaconItem to handlers; the constructor stores the item and the
' property lets a handler read or replace it.
Option Strict Off
Option Explicit On
Namespace VIPComm
Friend Class BeaconEventArgs
    Inherits EventArgs

    Private _BeaconItem As clsBeaconItem
    Public Property BeaconItem() As clsBeaconItem
        Get
            Return _BeaconItem
        End Get
        Set(ByVal value As clsBeaconItem)
            _BeaconItem = value
        End Set
    End Property

    Public Sub New(ByVal MyItem As clsBeaconItem)
        Try
            _BeaconItem = MyItem
        Catch ex As Exception
            ErrorLog.WriteException(ex)
        End Try
    End Sub

End Class
End Namespace
