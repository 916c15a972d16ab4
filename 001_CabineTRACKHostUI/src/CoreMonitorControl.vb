Imports CabineTRACKHostLibrary
Imports RenleTro.Threading

Namespace CabineTRACK_Host_UI
''' <summary>
''' The console's link to the monitor service. Not connected yet: Connect reports the link down,
''' and there are no alarms to list or acknowledge.
''' </summary>
Public Class CoreMonitorControl
    Inherits ThreadManager

    Public Delegate Sub ConnectionStatusChangedDelegate(ByVal sender As Object, ByVal connected As Boolean)

    Public Event ConnectionStatusChanged As ConnectionStatusChangedDelegate
    Public Event StationAlarm As StationAlarmDelegate

    Private ReadOnly mEndpointName As String

    Public Sub New(EndpointName As String)
        mEndpointName = EndpointName
    End Sub

    Public Overrides ReadOnly Property Name As String
        Get
            Return "CoreMonitorControl"
        End Get
    End Property

    Public Sub Connect()
        RaiseEvent ConnectionStatusChanged(Me, False)
    End Sub

    Public Function GetAlarms() As List(Of AlarmObservation)
        Return New List(Of AlarmObservation)
    End Function

    Public Function AcknowledgeAlarm(Alarm As AlarmObservation) As Boolean
        Return False
    End Function

    Protected Overrides Sub ThreadMain()
    End Sub

End Class
End Namespace
