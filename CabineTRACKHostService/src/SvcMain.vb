Imports CabineTRACKHostLibrary
Imports RenleTro
Imports Westwind.Utilities.Configuration
Imports System.ServiceModel
Imports System.Configuration

<System.ComponentModel.DesignerCategory("Code")> _
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class SvcMain
    Inherits System.ServiceProcess.ServiceBase

    Public Const EVENTLOGGER_SOURCE As String = "CabineTRACKHost"
    Public Const EVENTLOGGER_LOGNAME As String = "CabineTRACK"

    Protected mSysMgr As SystemManager
    Protected mUIHost, mClientHost As ServiceHost

    Private components As System.ComponentModel.IContainer

    Public Sub New()
        MyBase.New()

        InitializeComponent()
        Me.EventLog.Log = EVENTLOGGER_LOGNAME
        Me.EventLog.Source = EVENTLOGGER_SOURCE
        ' The source is created only when missing; an existing source stays with the log it is
        ' already registered to.
        If Not System.Diagnostics.EventLog.SourceExists(EVENTLOGGER_SOURCE) Then
            System.Diagnostics.EventLog.CreateEventSource(EVENTLOGGER_SOURCE, EVENTLOGGER_LOGNAME)
        End If
        ' Caps the log at 4096 KB, which is 4 MB, and writes the setting only when it differs.
        ' An event log that keeps no size policy (Mono's) refuses the setting.
        If Me.EventLog.MaximumKilobytes <> 4096 Then
            Try
                Me.EventLog.MaximumKilobytes = 4096
            Catch ex As NotSupportedException
            End Try
        End If
    End Sub

    Protected Overrides Sub OnStart(ByVal args() As String)
        ' Add code here to start your service. Start() must set
        ' the service's status to running.
        Me.EventLog.WriteEntry("Service Starting", EventLogEntryType.Information)

        ' Force GC collection immediately
        Memory.CollectGarbage()

        Logger.Log(Logger.LogLevel.DEBUG_DETAILED_DIAGNOSTIC, "Loading configuration from {0}", AppDomain.CurrentDomain.SetupInformation.ApplicationBase, AppDomain.CurrentDomain.SetupInformation.ConfigurationFile)
        If App.Configuration.Read() Then
            Logger.SetInstance(New DBEventLogger(Logger.LogLevel.DEBUG_HIGH_LEVEL_DIAGNOSTIC, New Logger(Logger.LogLevel.DEBUG_HIGH_LEVEL_DIAGNOSTIC, EVENTLOGGER_SOURCE, EVENTLOGGER_LOGNAME)))
        Else
            Logger.SetInstance(New Logger(Logger.LogLevel.DEBUG_HIGH_LEVEL_DIAGNOSTIC, EVENTLOGGER_SOURCE, EVENTLOGGER_LOGNAME))
        End If

        mSysMgr = SystemManager.GetInstance()

        ' Create the console's service
        mUIHost = New ServiceHost(GetType(CabineTRACKHostService))

        ' Open the host to start accepting connections
        mUIHost.Open()

        ' Construct network-connected data access service
        mClientHost = New ServiceHost(GetType(CabineTRACKData))

        ' Open the host to start accepting connections
        mClientHost.Open()

        ' The manager thread starts after both hosts are open, so calls can arrive before
        ' InitManager runs; the shared accessors return defaults until then.
        mSysMgr.StartThread()
    End Sub

    Protected Overrides Sub OnStop()
        ' Add code here to perform any tear-down necessary to stop your service.
        Me.EventLog.WriteEntry("Service Stopping", EventLogEntryType.Information)

        ' Stop the service if it was previously running
        ' This call is system-blocking until the termination is complete
        mSysMgr.Stop(System.Threading.Timeout.Infinite)

        ' Close our own service host, if it doesn't get closed by SCM automatically
        mUIHost.Close()
        mClientHost.Close()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    <MTAThread()> _
    Public Shared Sub Main()
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New SvcMain}
        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ServiceName = "CabineTRACKHost"
    End Sub
End Class

Public Class SystemManager
    Inherits RenleTro.Threading.ThreadManager

#Region " Member Declarations "
    ' Singleton instance
    Protected Shared mSysMgr As SystemManager = New SystemManager()

    ''' <summary>
    ''' Shared events let subscribers attach without holding the singleton.
    ''' </summary>
    Public Shared Event StationChanged As StationChangedDelegate
    Public Shared Event DuplicateTagProduced As DuplicateTagProducedDelegate

    ' Station manager
    Protected Shared mStnMgr As StationManager

    ' Data Snapshot Manager
    Protected Shared mDataSnapshotMgr As DataSnapshotManager

    ' Call the base class constructor, which starts the management thread
    Protected Sub New()
        MyBase.New()
    End Sub
#End Region

#Region " Singleton "
    Public Shared Function GetInstance() As SystemManager
        Return mSysMgr
    End Function
#End Region

#Region " Accessors "
    Public Overrides ReadOnly Property Name() As String
        Get
            Return "System Manager"
        End Get
    End Property
#End Region

#Region " Thread Management "
    Protected Overrides Sub ThreadMain()
        ' Initialize
        InitManager()

        ' Primary processing loop
        Dim [Handles]() As System.Threading.WaitHandle = {Me.GetKillHandle()}
        ' WaitAny returns WaitTimeout after each 500 ms slice, so the loop ends only when the kill
        ' handle is signalled, and shutdown runs after that.
        While System.Threading.WaitHandle.WaitAny([Handles], 500) = System.Threading.WaitHandle.WaitTimeout

        End While

        ' Shut down
        ShutdownManager()
    End Sub

    Protected Sub InitManager()
        Logger.Log(Logger.LogLevel.MINOR_ERROR, "Initializing subsystems")

        ' Start up the station manager
        mStnMgr = StationManager.GetInstance()
        ' Handlers are attached before the thread starts and the first list is processed, so
        ' changes from that first pass are forwarded.
        AddHandler mStnMgr.StationChanged, AddressOf mStnMgr_StationChanged
        AddHandler mStnMgr.DuplicateTagProduced, AddressOf mStnMgr_DuplicateTagProduced
        mStnMgr.StartThread()
        mStnMgr.UpdateStationList()

        ' Start the Data Snapshot manager
        mDataSnapshotMgr = New DataSnapshotManager(ConfigHelper.GetSevFloorConnectionString(), ConfigHelper.GetSnapshotConnectionString(), New List(Of String)(App.Configuration.SnapshotTableNames.Split(New Char() {","c})))
        mDataSnapshotMgr.StartThread()
    End Sub

    ''' <summary>
    ''' Callers get an empty list instead of Nothing while the station manager does not yet exist.
    ''' </summary>
    Public Shared Function GetAllStations() As List(Of StationInfo)
        If mStnMgr IsNot Nothing Then
            Return mStnMgr.GetStationList()
        Else
            Return New List(Of StationInfo)
        End If
    End Function

    ''' <summary>
    ''' Does nothing until InitManager has created the snapshot manager.
    ''' </summary>
    Public Shared Sub ForceSnapshot()
        If mDataSnapshotMgr IsNot Nothing Then
            mDataSnapshotMgr.PerformDataSnapshotNow()
        End If
    End Sub

    ' Returns true if a change occurred
    Public Shared Function UpdateStationList() As Boolean
        ' True only means the station manager existed and was asked to reprocess its list.
        If mStnMgr IsNot Nothing Then
            mStnMgr.UpdateStationList()
            Return True
        Else
            Return False
        End If
    End Function

    Protected Sub ShutdownManager()
        Logger.Log(Logger.LogLevel.MINOR_ERROR, "Stopping subsystems...")

        ' Stop all subsystems
        mStnMgr.Dispose()
        mDataSnapshotMgr.Dispose()

        mStnMgr.StopThread(System.Threading.Timeout.Infinite)
        mDataSnapshotMgr.StopThread(System.Threading.Timeout.Infinite)
    End Sub

    Public Sub mStnMgr_StationChanged(ByVal EventType As StationEventType, ByVal StnInfo As CabineTRACKHostLibrary.StationInfo)
        ' RaiseEvent runs subscribers synchronously on the station manager's thread.
        RaiseEvent StationChanged(EventType, StnInfo)
    End Sub

    Private Sub mStnMgr_DuplicateTagProduced(ByVal TagObs As RenleTro.CabineTRACK.AWC.TagObservation)
        RaiseEvent DuplicateTagProduced(TagObs)
    End Sub
#End Region
End Class
