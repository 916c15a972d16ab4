Namespace My.Resources

    ''' <summary>The UIStrings resources (UIStrings.resx).</summary>
    Friend Module UIStrings
        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("UIStrings", GetType(UIStrings).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property LogDirectoryName As String
            Get
                Return ResourceManager.GetString("LogDirectoryName")
            End Get
        End Property

        Friend ReadOnly Property EventLogFile_Debug As String
            Get
                Return ResourceManager.GetString("EventLogFile_Debug")
            End Get
        End Property

        Friend ReadOnly Property EventLogFile_Error As String
            Get
                Return ResourceManager.GetString("EventLogFile_Error")
            End Get
        End Property

        Friend ReadOnly Property EventLogFile_NameFormat As String
            Get
                Return ResourceManager.GetString("EventLogFile_NameFormat")
            End Get
        End Property

        Friend ReadOnly Property Sql_StationSelAll As String
            Get
                Return ResourceManager.GetString("Sql_StationSelAll")
            End Get
        End Property

        Friend ReadOnly Property Sql_StationSelAll_KeyCommonName As String
            Get
                Return ResourceManager.GetString("Sql_StationSelAll_KeyCommonName")
            End Get
        End Property

        Friend ReadOnly Property Sql_StationSelAll_KeyDescription As String
            Get
                Return ResourceManager.GetString("Sql_StationSelAll_KeyDescription")
            End Get
        End Property

        Friend ReadOnly Property Sql_StationSelAll_KeyIPAddress As String
            Get
                Return ResourceManager.GetString("Sql_StationSelAll_KeyIPAddress")
            End Get
        End Property

        Friend ReadOnly Property Sql_StationSelAll_KeyStationStatus As String
            Get
                Return ResourceManager.GetString("Sql_StationSelAll_KeyStationStatus")
            End Get
        End Property

        Friend ReadOnly Property Sql_StationSelAll_KeyStationID As String
            Get
                Return ResourceManager.GetString("Sql_StationSelAll_KeyStationID")
            End Get
        End Property

        Friend ReadOnly Property Sql_StationSelAll_KeyStationAlias As String
            Get
                Return ResourceManager.GetString("Sql_StationSelAll_KeyStationAlias")
            End Get
        End Property

        Friend ReadOnly Property Sql_StationSelAll_KeyAlarmNotifications As String
            Get
                Return ResourceManager.GetString("Sql_StationSelAll_KeyAlarmNotifications")
            End Get
        End Property

        Friend ReadOnly Property Sql_StationSelAll_KeyDoNotMonitorAfterHours As String
            Get
                Return ResourceManager.GetString("Sql_StationSelAll_KeyDoNotMonitorAfterHours")
            End Get
        End Property

        Friend ReadOnly Property Sql_StationSelAll_KeyGroupName As String
            Get
                Return ResourceManager.GetString("Sql_StationSelAll_KeyGroupName")
            End Get
        End Property

        Friend ReadOnly Property Sql_StationSelAll_KeyTagActivityMin As String
            Get
                Return ResourceManager.GetString("Sql_StationSelAll_KeyTagActivityMin")
            End Get
        End Property

        Friend ReadOnly Property Sql_StationSelAll_KeyTagActivityMax As String
            Get
                Return ResourceManager.GetString("Sql_StationSelAll_KeyTagActivityMax")
            End Get
        End Property

        Friend ReadOnly Property Sql_StationSelAll_KeyTagActivityTimePrd As String
            Get
                Return ResourceManager.GetString("Sql_StationSelAll_KeyTagActivityTimePrd")
            End Get
        End Property

        Friend ReadOnly Property Sql_StationIns As String
            Get
                Return ResourceManager.GetString("Sql_StationIns")
            End Get
        End Property

        Friend ReadOnly Property Sql_StationUpd As String
            Get
                Return ResourceManager.GetString("Sql_StationUpd")
            End Get
        End Property

        Friend ReadOnly Property Sql_StationDel As String
            Get
                Return ResourceManager.GetString("Sql_StationDel")
            End Get
        End Property

        Friend ReadOnly Property Sql_StationDel_ParamStationName As String
            Get
                Return ResourceManager.GetString("Sql_StationDel_ParamStationName")
            End Get
        End Property

        Friend ReadOnly Property ParamName_Station_Name As String
            Get
                Return ResourceManager.GetString("ParamName_Station_Name")
            End Get
        End Property

        Friend ReadOnly Property ParamName_Station_Description As String
            Get
                Return ResourceManager.GetString("ParamName_Station_Description")
            End Get
        End Property

        Friend ReadOnly Property ParamName_Station_IPAddress As String
            Get
                Return ResourceManager.GetString("ParamName_Station_IPAddress")
            End Get
        End Property

        Friend ReadOnly Property ParamName_Station_Status As String
            Get
                Return ResourceManager.GetString("ParamName_Station_Status")
            End Get
        End Property

        Friend ReadOnly Property ParamName_Station_ID As String
            Get
                Return ResourceManager.GetString("ParamName_Station_ID")
            End Get
        End Property

        Friend ReadOnly Property ParamName_Station_Alias As String
            Get
                Return ResourceManager.GetString("ParamName_Station_Alias")
            End Get
        End Property

        Friend ReadOnly Property ParamName_Station_AlarmNotifications As String
            Get
                Return ResourceManager.GetString("ParamName_Station_AlarmNotifications")
            End Get
        End Property

        Friend ReadOnly Property ParamName_Station_NoMonitorAfterHours As String
            Get
                Return ResourceManager.GetString("ParamName_Station_NoMonitorAfterHours")
            End Get
        End Property

        Friend ReadOnly Property ParamName_Station_GroupName As String
            Get
                Return ResourceManager.GetString("ParamName_Station_GroupName")
            End Get
        End Property

        Friend ReadOnly Property ParamName_Station_ActivityMin As String
            Get
                Return ResourceManager.GetString("ParamName_Station_ActivityMin")
            End Get
        End Property

        Friend ReadOnly Property ParamName_Station_ActivityMax As String
            Get
                Return ResourceManager.GetString("ParamName_Station_ActivityMax")
            End Get
        End Property

        Friend ReadOnly Property ParamName_Station_ActivityPeriod As String
            Get
                Return ResourceManager.GetString("ParamName_Station_ActivityPeriod")
            End Get
        End Property

        Friend ReadOnly Property Sql_LogEventIns As String
            Get
                Return ResourceManager.GetString("Sql_LogEventIns")
            End Get
        End Property

        Friend ReadOnly Property Sql_LogEventIns_ParamName_Timestamp As String
            Get
                Return ResourceManager.GetString("Sql_LogEventIns_ParamName_Timestamp")
            End Get
        End Property

        Friend ReadOnly Property Sql_LogEventIns_ParamName_Level As String
            Get
                Return ResourceManager.GetString("Sql_LogEventIns_ParamName_Level")
            End Get
        End Property

        Friend ReadOnly Property Sql_LogEventIns_ParamName_Message As String
            Get
                Return ResourceManager.GetString("Sql_LogEventIns_ParamName_Message")
            End Get
        End Property

        Friend ReadOnly Property Sql_TagObsUpd_PostDate As String
            Get
                Return ResourceManager.GetString("Sql_TagObsUpd_PostDate")
            End Get
        End Property

        Friend ReadOnly Property Sql_TagObsUpd_PostDate_ParamPostDate As String
            Get
                Return ResourceManager.GetString("Sql_TagObsUpd_PostDate_ParamPostDate")
            End Get
        End Property

        Friend ReadOnly Property Sql_TagObsUpd_PostDate_ParamRecId As String
            Get
                Return ResourceManager.GetString("Sql_TagObsUpd_PostDate_ParamRecId")
            End Get
        End Property

        Friend ReadOnly Property LogMsg_Exc_StationsLoadFailed As String
            Get
                Return ResourceManager.GetString("LogMsg_Exc_StationsLoadFailed")
            End Get
        End Property

        Friend ReadOnly Property LogMsg_Exc_StationUpdateFailed As String
            Get
                Return ResourceManager.GetString("LogMsg_Exc_StationUpdateFailed")
            End Get
        End Property

        Friend ReadOnly Property LogMsg_Exc_StationInsertFailed As String
            Get
                Return ResourceManager.GetString("LogMsg_Exc_StationInsertFailed")
            End Get
        End Property

        Friend ReadOnly Property LogMsg_Exc_StationDeleteFailed As String
            Get
                Return ResourceManager.GetString("LogMsg_Exc_StationDeleteFailed")
            End Get
        End Property

        Friend ReadOnly Property LogMsg_Exc_LogEventFailed As String
            Get
                Return ResourceManager.GetString("LogMsg_Exc_LogEventFailed")
            End Get
        End Property

        Friend ReadOnly Property LogMsg_Exc_TagObsPostDateUpdateFailed As String
            Get
                Return ResourceManager.GetString("LogMsg_Exc_TagObsPostDateUpdateFailed")
            End Get
        End Property

        Friend ReadOnly Property LogMsg_Exc_LogEventFileWriteFailed As String
            Get
                Return ResourceManager.GetString("LogMsg_Exc_LogEventFileWriteFailed")
            End Get
        End Property

        Friend ReadOnly Property LogMsg_Info_DBConfigChanged As String
            Get
                Return ResourceManager.GetString("LogMsg_Info_DBConfigChanged")
            End Get
        End Property
    End Module
End Namespace
