Imports System.ServiceModel

''' <summary>
''' The monitor service's contract with its console: a subscriber gets each new alarm through the
''' StationAlarm callback, lists the open alarms, and acknowledges one to clear it.
''' </summary>
<ServiceContract(SessionMode:=SessionMode.Required, CallbackContract:=GetType(ICabineTRACKMonitorServiceCallback))>
Public Interface ICabineTRACKMonitorService
    <OperationContract()> Sub Subscribe()
    <OperationContract()> Function GetAlarms() As List(Of AlarmObservation)
    ''' <summary>True when the station had an open alarm, which is now cleared.</summary>
    <OperationContract()> Function AcknowledgeAlarm(Alarm As AlarmObservation) As Boolean
End Interface

Public Interface ICabineTRACKMonitorServiceCallback
    <OperationContract(IsOneWay:=True)> Sub StationAlarm(Alarm As AlarmObservation)
End Interface
