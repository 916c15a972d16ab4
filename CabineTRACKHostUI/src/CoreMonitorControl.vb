Imports System.ServiceModel
Imports CabineTRACKHostLibrary

Namespace CabineTRACK_Host_UI
''' <summary>
''' The console's link to the monitor service (ICabineTRACKMonitorService). The service's alarms are
''' raised as StationAlarm, on the channel's thread.
''' </summary>
<CallbackBehavior(UseSynchronizationContext:=False, ConcurrencyMode:=ConcurrencyMode.Multiple)>
Public Class CoreMonitorControl
    Inherits ServiceLink(Of ICabineTRACKMonitorService)
    Implements ICabineTRACKMonitorServiceCallback

    Public Event StationAlarm As StationAlarmDelegate

    Public Sub New(EndpointName As String)
        MyBase.New(EndpointName)
    End Sub

    Public Overrides ReadOnly Property Name As String
        Get
            Return "CoreMonitorControl"
        End Get
    End Property

    Public Function GetAlarms() As List(Of AlarmObservation)
        Return mChannel.GetAlarms()
    End Function

    ''' <summary>True when the monitor service accepted the acknowledgement; False too when it can't be reached.</summary>
    Public Function AcknowledgeAlarm(Alarm As AlarmObservation) As Boolean
        Try
            Return mChannel IsNot Nothing AndAlso mChannel.AcknowledgeAlarm(Alarm)
        Catch ex As Exception
            Logger.Log(Logger.LogLevel.Warning, "The monitor service did not take the acknowledgement: {0}", ex.Message)
            Return False
        End Try
    End Function

    Protected Overrides Sub Subscribe()
        mChannel.Subscribe()
    End Sub

    Private Sub OnStationAlarm(Alarm As AlarmObservation) Implements ICabineTRACKMonitorServiceCallback.StationAlarm
        RaiseEvent StationAlarm(Alarm)
    End Sub

End Class
End Namespace
