Imports System.Runtime.Serialization

''' <summary>
''' A station as configured in the database. The station is known by its address: ClientAcct and
''' StationIpAddress are one value.
''' </summary>
Public Class StationConfig
    Public Const StationDoesNotExist As UInteger = 0

    Public Property Name As String
    Public Property Description As String
    Public Property StationIpAddress As String
    Public Property LocationId As UInteger
    Public Property StationId As UInteger = StationDoesNotExist
    Public Property StationAlias As String
    Public Property StationStatus As String
    Public Property AlarmNotificationsActive As Boolean
    Public Property DoNotMonitorAfterHours As Boolean
    Public Property GroupName As String
    Public Property TagActivityMin As Integer
    Public Property TagActivityMax As Integer
    Public Property TagActivityTimePeriod As Integer

    <IgnoreDataMember()>
    Public Property ClientAcct As String
        Get
            Return StationIpAddress
        End Get
        Set(value As String)
            StationIpAddress = value
        End Set
    End Property

    ''' <summary>The station's name: its key, as the console's grid keeps it.</summary>
    Public Overrides Function ToString() As String
        Return Name
    End Function

    ''' <summary>
    ''' Copies every setting of Src into Dst; True when any of them differed.
    ''' </summary>
    Public Shared Function CopyConfig(Src As StationConfig, Dst As StationConfig) As Boolean
        Dim Changed As Boolean = Src.Name <> Dst.Name OrElse Src.Description <> Dst.Description OrElse
            Src.StationIpAddress <> Dst.StationIpAddress OrElse Src.LocationId <> Dst.LocationId OrElse
            Src.StationId <> Dst.StationId OrElse Src.StationAlias <> Dst.StationAlias OrElse
            Src.StationStatus <> Dst.StationStatus OrElse Src.AlarmNotificationsActive <> Dst.AlarmNotificationsActive OrElse
            Src.DoNotMonitorAfterHours <> Dst.DoNotMonitorAfterHours OrElse Src.GroupName <> Dst.GroupName OrElse
            Src.TagActivityMin <> Dst.TagActivityMin OrElse Src.TagActivityMax <> Dst.TagActivityMax OrElse
            Src.TagActivityTimePeriod <> Dst.TagActivityTimePeriod
        With Dst
            .Name = Src.Name
            .Description = Src.Description
            .StationIpAddress = Src.StationIpAddress
            .LocationId = Src.LocationId
            .StationId = Src.StationId
            .StationAlias = Src.StationAlias
            .StationStatus = Src.StationStatus
            .AlarmNotificationsActive = Src.AlarmNotificationsActive
            .DoNotMonitorAfterHours = Src.DoNotMonitorAfterHours
            .GroupName = Src.GroupName
            .TagActivityMin = Src.TagActivityMin
            .TagActivityMax = Src.TagActivityMax
            .TagActivityTimePeriod = Src.TagActivityTimePeriod
        End With
        Return Changed
    End Function
End Class

''' <summary>
''' What a station last reported. A status built from a station's report is on-line.
''' </summary>
Public Class StationStatus
    Public Property IsOnLine As Boolean
    Public Property IsEnabled As Boolean
    Public Property IsRunning As Boolean
    Public Property ReaderIsOnLine As Boolean
    Public Property TimeSinceLastPoll As TimeSpan
    Public Property FriendlyName As String
    Public Property StationAlias As String

    Public Sub New()
    End Sub

    Public Sub New(TimeSinceLastPoll As TimeSpan, IsEnabled As Boolean, IsRunning As Boolean, ReaderIsOnLine As Boolean, FriendlyName As String, StationAlias As String)
        Me.IsOnLine = True
        Me.TimeSinceLastPoll = TimeSinceLastPoll
        Me.IsEnabled = IsEnabled
        Me.IsRunning = IsRunning
        Me.ReaderIsOnLine = ReaderIsOnLine
        Me.FriendlyName = FriendlyName
        Me.StationAlias = StationAlias
    End Sub

    Public Sub CopyFrom(Other As StationStatus)
        IsOnLine = Other.IsOnLine
        IsEnabled = Other.IsEnabled
        IsRunning = Other.IsRunning
        ReaderIsOnLine = Other.ReaderIsOnLine
        TimeSinceLastPoll = Other.TimeSinceLastPoll
        FriendlyName = Other.FriendlyName
        StationAlias = Other.StationAlias
    End Sub
End Class

''' <summary>
''' A change of a station's status; the differences are taken when it is made.
''' </summary>
Public Class StationStatusEvent
    Public ReadOnly StnConfig As StationConfig
    Public ReadOnly NewStatus As StationStatus
    Public ReadOnly IsOnLineChanged, IsEnabledChanged, IsRunningChanged, ReaderOnLineChanged As Boolean

    Public Sub New(StnConfig As StationConfig, OldStatus As StationStatus, NewStatus As StationStatus)
        Me.StnConfig = StnConfig
        Me.NewStatus = NewStatus
        IsOnLineChanged = OldStatus.IsOnLine <> NewStatus.IsOnLine
        IsEnabledChanged = OldStatus.IsEnabled <> NewStatus.IsEnabled
        IsRunningChanged = OldStatus.IsRunning <> NewStatus.IsRunning
        ReaderOnLineChanged = OldStatus.ReaderIsOnLine <> NewStatus.ReaderIsOnLine
    End Sub

    Public ReadOnly Property HadChanges As Boolean
        Get
            Return IsOnLineChanged OrElse IsEnabledChanged OrElse IsRunningChanged OrElse ReaderOnLineChanged
        End Get
    End Property
End Class

''' <summary>
''' A station known to the host: its settings, its last status and, while connected, its controller.
''' </summary>
<DataContract()>
Public Class StationInfo
    <DataMember()> Public Property StnConfig As StationConfig
    <DataMember()> Public Property StnStatus As StationStatus = New StationStatus()
    <DataMember()> Public Property LastTxTime As Date = Date.MinValue
    Public Property StnCtrl As StationController

    Public Sub New(StnConfig As StationConfig)
        Me.StnConfig = StnConfig
    End Sub

    ''' <summary>The station's key: its configuration's text.</summary>
    Public ReadOnly Property StnID As String
        Get
            Return StnConfig.ToString()
        End Get
    End Property

    ''' <summary>True while the station is linked (on-line).</summary>
    Public ReadOnly Property StnEnabled As Boolean
        Get
            Return StnStatus IsNot Nothing AndAlso StnStatus.IsOnLine
        End Get
    End Property

    ''' <summary>Notes that the station was heard from.</summary>
    Public Sub SetAccessFlag(Source As String)
        LastTxTime = Now
    End Sub

    Public Sub ResetStatus()
        StnStatus = New StationStatus()
    End Sub

    Public Sub SetNotOnLine()
        StnStatus.IsOnLine = False
    End Sub
End Class
