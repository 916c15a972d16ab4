Imports System.ServiceModel
Imports CabineTRACKHostLibrary

Namespace CabineTRACK_Host_UI
''' <summary>
''' The console's link to the host service (ICabineTRACKHostService). The service's callbacks are
''' raised as StationChanged, on the channel's thread.
''' </summary>
<CallbackBehavior(UseSynchronizationContext:=False, ConcurrencyMode:=ConcurrencyMode.Multiple)>
Public Class CoreUIControl
    Inherits ServiceLink(Of ICabineTRACKHostService)
    Implements ICabineTRACKHostServiceCallback

    Public Event StationChanged As StationChangedDelegate

    Public Sub New(EndpointName As String)
        MyBase.New(EndpointName)
    End Sub

    Public Overrides ReadOnly Property Name As String
        Get
            Return "CoreUIControl"
        End Get
    End Property

    Public Function GetStations() As List(Of StationInfo)
        Return mChannel.GetAllStations()
    End Function

    ''' <summary>Raises every station again as updated.</summary>
    Public Sub Refresh()
        For Each Station As StationInfo In GetStations()
            RaiseEvent StationChanged(StationEventType.Updated, Station)
        Next
    End Sub

    ''' <summary>Subscribes to the station changes, or ends the subscription.</summary>
    Public Sub SetActive(Active As Boolean)
        If Active Then mChannel.Subscribe() Else mChannel.Unsubscribe()
    End Sub

    ''' <summary>Tells the host service to reload its station list from the database.</summary>
    Public Function UpdateStationList() As Boolean
        Return mChannel.UpdateStationList()
    End Function

    ''' <summary>Has the host service copy the snapshot tables now.</summary>
    Public Sub ForceSnapshotRefresh()
        mChannel.ForceSnapshotRefresh()
    End Sub

    ''' <summary>Sets the host service's log level; the service refuses a level outside Debug to Fatal.</summary>
    Public Sub SetLogLevel(Level As Integer)
        mChannel.SetLogLevel(Level)
    End Sub

    Protected Overrides Sub Subscribe()
        SetActive(True)
    End Sub

    Private Sub OnStationChanged(EventType As StationEventType, StnInfo As StationInfo) Implements ICabineTRACKHostServiceCallback.StationChanged
        RaiseEvent StationChanged(EventType, StnInfo)
    End Sub

    Private Sub OnDuplicateTagProduced(TagObs As RenleTro.CabineTRACK.AWC.TagObservation) Implements ICabineTRACKHostServiceCallback.DuplicateTagProduced
        Logger.Log(Logger.LogLevel.Warning, "Duplicate tag produced: {0}", TagObs.TagId)
    End Sub

End Class
End Namespace
