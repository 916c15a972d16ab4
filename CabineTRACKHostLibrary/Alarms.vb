''' <summary>
''' An alarm of a station, as the monitor service reports it; built with a key, a user and a time it
''' is the acknowledgement that clears the alarm.
''' </summary>
Public Class AlarmObservation
    Public Enum ObservationType
        Cleared
        HighTemperature
        LowTemperature
        DoorOpen
        PowerLoss
    End Enum

    Public Property Station As String
    Public Property AlarmType As ObservationType
    Public Property User As String
    Public Property Timestamp As Date

    Public Sub New()
    End Sub

    Public Sub New(Station As String, User As String, Timestamp As Date)
        Me.Station = Station
        Me.User = User
        Me.Timestamp = Timestamp
        AlarmType = ObservationType.Cleared
    End Sub
End Class

Public Delegate Sub StationAlarmDelegate(ByVal Alarm As AlarmObservation)
