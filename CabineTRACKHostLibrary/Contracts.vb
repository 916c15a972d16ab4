Imports System.ServiceModel
Imports RenleTro.CabineTRACK.AWC

''' <summary>
''' What happened to a station. The console's names stand beside the service's for the same values.
''' </summary>
Public Enum StationEventType
    StationAdded
    StationChanged
    StationRemoved
    StationStatusChanged
    StationOnLineChanged
    ''' <summary>
    ''' Each alias is set to the name it equals, so Added and StationAdded are both 0 and compare
    ''' equal in a Select Case. A member inserted among the first five moves both names together,
    ''' and Enum.ToString on a shared value may return either name.
    ''' </summary>
    Added = StationAdded
    Updated = StationChanged
    Deleted = StationRemoved
    MachineStatusChanged = StationStatusChanged
    EnabledChanged = StationOnLineChanged
End Enum

''' <summary>
''' Same parameters as ICabineTRACKHostServiceCallback.StationChanged, so a handler of this delegate
''' can forward an event straight to a console's callback.
''' </summary>
Public Delegate Sub StationChangedDelegate(ByVal EventType As StationEventType, ByVal StnInfo As StationInfo)
Public Delegate Sub DuplicateTagProducedDelegate(ByVal TagObs As TagObservation)

''' <summary>
''' The host service's contract with its console.
''' </summary>
<ServiceContract(SessionMode:=SessionMode.Required, CallbackContract:=GetType(ICabineTRACKHostServiceCallback))>
Public Interface ICabineTRACKHostService
    ''' <summary>
    ''' SessionMode.Required means the console must use a session-capable binding. The callback
    ''' channel of that session is what StationChanged and DuplicateTagProduced come back on.
    ''' </summary>
    <OperationContract()> Function GetVersion() As String
    <OperationContract()> Sub SetLogLevel(Level As Integer)
    <OperationContract()> Sub Subscribe()
    <OperationContract()> Sub Unsubscribe()
    <OperationContract()> Function GetAllStations() As List(Of StationInfo)
    <OperationContract()> Function UpdateStationList() As Boolean
    <OperationContract()> Sub ForceSnapshotRefresh()
End Interface

Public Interface ICabineTRACKHostServiceCallback
    ''' <summary>
    ''' IsOneWay lets the service send without waiting for the console. Such an operation returns no
    ''' value and reports no fault to the sender.
    ''' </summary>
    <OperationContract(IsOneWay:=True)> Sub StationChanged(EventType As StationEventType, StnInfo As StationInfo)
    <OperationContract(IsOneWay:=True)> Sub DuplicateTagProduced(TagObs As TagObservation)
End Interface

''' <summary>
''' The contract reader stations call; the host finds the station by the caller's address.
''' </summary>
<ServiceContract()>
Public Interface ICabineTRACKData
    ''' <summary>
    ''' The first-version operations answer with StationReply (IsError); their _v2 partners answer
    ''' with a StationReply_v2 that carries an ErrorCode. GetStationReply turns a second-version
    ''' reply into a first-version one.
    ''' </summary>
    <OperationContract()> Function GetVersion() As String
    <OperationContract()> Function StationLogOn() As StationReply
    <OperationContract()> Function StationLogOn_v2() As StationLogOnReply
    <OperationContract()> Function StationLogOff() As StationReply
    <OperationContract()> Function SetStationStatus(UpTime As TimeSpan, IsEnabled As Boolean, IsRunning As Boolean, ReaderOnLine As Boolean) As StationReply
    <OperationContract()> Function SetStationStatus_v2(Status As ClientStatus) As StationReply_v2
    <OperationContract()> Function LogTagObservation(TagObs As TagObservation) As StationReply
    <OperationContract()> Function LogTagObservation_v2(TagObs As TagObservation) As StationReply_v2
    <OperationContract()> Function GetItemBaseRecord(ItemBase As String) As RFIDItemBaseRecord
    <OperationContract()> Function GetItemBaseTable() As ItemBaseTable
    <OperationContract()> Function GetAllItemBaseNumbers() As List(Of String)
    <OperationContract()> Function GetGlazePalletByPalletID(PalletID As String) As GlazePalletListResponse
    ''' <summary>
    ''' The id is unsigned 64-bit; ValueHelper.GetLong maps it bit for bit to a signed Long.
    ''' </summary>
    <OperationContract()> Function GetTagRepairCount(TagUniqueId As ULong) As Integer
End Interface
