' Implements the WCF contract ICabineTRACKData, which reader stations call to log on and off,
' report status, log tag observations and read item-base and glaze-pallet data from SQL Server.
' Each station-facing call first takes the caller's IP address from the WCF operation context and
' looks it up through GetStationData. It goes further only when a station record comes back.
' Station activity is published through four Shared events, so one subscriber hears calls handled
' by every service instance, and its handlers run synchronously on the request thread before the
' reply goes out. The non-_v2 methods either wrap their _v2 partner or repeat its logic with the
' older StationReply shape.
Imports RenleTro.CabineTRACK.AWC
Imports CabineTRACKHostLibrary
Imports System.Data.SqlClient
Imports System.ServiceModel
Imports System.ServiceModel.Channels
Imports Westwind.Utilities
Imports RenleTro

Public Class CabineTRACKData
	Implements ICabineTRACKData

	''' <summary>
	''' The delegate signatures fix what subscribers receive: the calling station's IP string first,
	''' then the status values or the observation.
	''' </summary>
	Public Delegate Sub ClientConnectionChangeDelegate(ByVal StationIP As String, ByVal IsLoggedOn As Boolean)
	Public Delegate Sub ClientStatusUpdatedDelegate(ByVal StationIP As String, ByVal UpTime As TimeSpan, ByVal IsEnabled As Boolean, ByVal IsRunning As Boolean, ByVal ReaderOnLine As Boolean, ByVal SoftwareVer As String, ByVal FirmwareVer As String)
	Public Delegate Sub ClientTagObsReceivedDelegate(ByVal StationIP As String, ByVal TagObs As TagObservation)
	Public Delegate Sub DuplicateTagProducedDelegate(ByVal StationIP As String, ByVal TagObs As TagObservation)

	''' <summary>
	''' These events are Shared, so handlers attach to the class rather than to an instance.
	''' RaiseEvent calls them synchronously, so a slow handler delays the reply to the station.
	''' </summary>
	Public Shared Event ClientStatusUpdate As ClientStatusUpdatedDelegate
	Public Shared Event ClientTagObsReceived As ClientTagObsReceivedDelegate
	Public Shared Event ClientConnectionChanged As ClientConnectionChangeDelegate
	Public Shared Event DuplicateTagProduced As DuplicateTagProducedDelegate

	''' <summary>
	''' Runs the item-base stored procedure for one item base and maps the first row only. With no
	''' matching row it returns the empty record created on the first line, not Nothing, so callers
	''' must test its fields to detect a miss.
	''' </summary>
	Public Function GetItemBaseRecord(ItemBase As String) As RFIDItemBaseRecord Implements ICabineTRACKData.GetItemBaseRecord
		Dim ibr As New RFIDItemBaseRecord
		Using conn As New SqlConnection(ConfigHelper.GetDefaultConnectionString())
			Using cmd As New SqlCommand(RFIDConstants.ProcNameGetItemBaseRecord, conn)
				cmd.CommandType = CommandType.StoredProcedure
				cmd.Parameters.AddWithValue(RFIDConstants.NtItemBaseRecFldItemBase, ItemBase)
				conn.Open()
				' The reader, command and connection are nested in Using blocks, so all three are
				' disposed in reverse order even if a column read throws.
				Using dr As SqlDataReader = cmd.ExecuteReader
					If dr.Read Then
						ibr = New RFIDItemBaseRecord With
								{
									.ItemBase = ValueHelper.GetString(dr.Item(RFIDConstants.NtItemBaseRecFldItemBase)),
									.Description = ValueHelper.GetString(dr.Item(RFIDConstants.NtItemBaseRecFldDescription)),
									.Length = ValueHelper.GetDecimal(dr.Item(RFIDConstants.NtItemBaseRecFldLength)),
									.Width = ValueHelper.GetDecimal(dr.Item(RFIDConstants.NtItemBaseRecFldWidth)),
									.Thickness = ValueHelper.GetDecimal(dr.Item(RFIDConstants.NtItemBaseRecFldThickness)),
									.Species = ValueHelper.GetString(dr.Item(RFIDConstants.NtItemBaseRecFldSpecies)),
									.SpeciesCharacteristic = ValueHelper.GetString(dr.Item(RFIDConstants.NtItemBaseRecFldSpeciesCharacteristic)),
									.ExteriorColor = ValueHelper.GetString(dr.Item(RFIDConstants.NtItemBaseRecFldExteriorColor)),
									.FinishingCharacteristic = ValueHelper.GetString(dr.Item(RFIDConstants.NtItemBaseRecFldFinishingCharacteristic)),
									.Style = ValueHelper.GetString(dr.Item(RFIDConstants.NtItemBaseRecFldStyle)),
									.InsertProfile = ValueHelper.GetString(dr.Item(RFIDConstants.NtItemBaseRecFldInsertProfile)),
									.InsertCharacteristic = ValueHelper.GetString(dr.Item(RFIDConstants.NtItemBaseRecFldInsertCharacteristic)),
									.InsertLength = ValueHelper.GetDecimal(dr.Item(RFIDConstants.NtItemBaseRecFldInsertLength)),
									.InsertWidth = ValueHelper.GetDecimal(dr.Item(RFIDConstants.NtItemBaseRecFldInsertWidth)),
									.InsertThickness = ValueHelper.GetDecimal(dr.Item(RFIDConstants.NtItemBaseRecFldInsertThickness)),
									.ProductGroup = ValueHelper.GetString(dr.Item(RFIDConstants.NtItemBaseRecFldProductGroup)),
									.SubType1 = ValueHelper.GetString(dr.Item(RFIDConstants.NtItemBaseRecFldSubType1)),
									.PickLocation = ValueHelper.GetString(dr.Item(RFIDConstants.NtItemBaseRecFldPickLocation))
								}
					End If
				End Using
			End Using
		End Using
		Return ibr
	End Function


	''' <summary>
	''' Reads every row of the item-base procedure into ItemBaseMasterList in the order the
	''' procedure returns them. An empty result gives a table with an empty list.
	''' </summary>
	Public Function GetItemBaseTable() As ItemBaseTable Implements ICabineTRACKData.GetItemBaseTable
		Dim ibt As New ItemBaseTable
		Using conn As New SqlConnection(ConfigHelper.GetDefaultConnectionString())
			Using cmd As New SqlCommand(RFIDConstants.ProcNameGetItemBaseTable, conn)
				conn.Open()
				Using dr As SqlDataReader = cmd.ExecuteReader
					While dr.Read
						Dim ibr As New RFIDItemBaseRecord With
							{
								.ItemBase = ValueHelper.GetString(dr.Item(RFIDConstants.NtItemBaseRecFldItemBase)),
								.Description = ValueHelper.GetString(dr.Item(RFIDConstants.NtItemBaseRecFldDescription)),
								.Length = ValueHelper.GetDecimal(dr.Item(RFIDConstants.NtItemBaseRecFldLength)),
								.Width = ValueHelper.GetDecimal(dr.Item(RFIDConstants.NtItemBaseRecFldWidth)),
								.Thickness = ValueHelper.GetDecimal(dr.Item(RFIDConstants.NtItemBaseRecFldThickness)),
								.Species = ValueHelper.GetString(dr.Item(RFIDConstants.NtItemBaseRecFldSpecies)),
								.SpeciesCharacteristic = ValueHelper.GetString(dr.Item(RFIDConstants.NtItemBaseRecFldSpeciesCharacteristic)),
								.ExteriorColor = ValueHelper.GetString(dr.Item(RFIDConstants.NtItemBaseRecFldExteriorColor)),
								.FinishingCharacteristic = ValueHelper.GetString(dr.Item(RFIDConstants.NtItemBaseRecFldFinishingCharacteristic)),
								.Style = ValueHelper.GetString(dr.Item(RFIDConstants.NtItemBaseRecFldStyle)),
								.InsertProfile = ValueHelper.GetString(dr.Item(RFIDConstants.NtItemBaseRecFldInsertProfile)),
								.InsertCharacteristic = ValueHelper.GetString(dr.Item(RFIDConstants.NtItemBaseRecFldInsertCharacteristic)),
								.InsertLength = ValueHelper.GetDecimal(dr.Item(RFIDConstants.NtItemBaseRecFldInsertLength)),
								.InsertWidth = ValueHelper.GetDecimal(dr.Item(RFIDConstants.NtItemBaseRecFldInsertWidth)),
								.InsertThickness = ValueHelper.GetDecimal(dr.Item(RFIDConstants.NtItemBaseRecFldInsertThickness)),
								.ProductGroup = ValueHelper.GetString(dr.Item(RFIDConstants.NtItemBaseRecFldProductGroup)),
								.SubType1 = ValueHelper.GetString(dr.Item(RFIDConstants.NtItemBaseRecFldSubType1)),
								.PickLocation = ValueHelper.GetString(dr.Item(RFIDConstants.NtItemBaseRecFldPickLocation))
							}
						ibt.ItemBaseMasterList.Add(ibr)
					End While
				End Using
			End Using
		End Using
		Return ibt
	End Function
	''' <summary>
	''' Runs the same procedure as GetItemBaseTable but keeps only the item-base column of each row.
	''' </summary>
	Public Function GetAllItemBaseNumbers() As List(Of String) Implements ICabineTRACKData.GetAllItemBaseNumbers
		'Worker function for TAG utility.  Returns all the itembase numbers as a listing that can easily be looped through to build the labels.
		Dim ltrRetval As List(Of String) = New List(Of String)
		Using conn As SqlConnection = New SqlConnection(ConfigHelper.GetDefaultConnectionString())
			Using cmd As SqlCommand = New SqlCommand(RFIDConstants.ProcNameGetItemBaseTable, conn)
				conn.Open()
				Using dr As SqlDataReader = cmd.ExecuteReader

					While dr.Read
						ltrRetval.Add(ValueHelper.GetString(dr.Item(RFIDConstants.NtItemBaseRecFldItemBase)))
					End While
				End Using
			End Using
		End Using
		Return ltrRetval
	End Function

	Public Function GetVersion() As String Implements ICabineTRACKData.GetVersion
		Return My.Application.Info.Version.ToString
	End Function

	''' <summary>
	''' The reply starts as NoError/Success. An unknown station overwrites it with
	''' Station_Record_Does_Not_Exist and raises no event. A known station gets a fresh
	''' StationReply_v2 and raises ClientStatusUpdate with the status fields.
	''' </summary>
	Public Function SetStationStatus_v2(ByVal Status As ClientStatus) As StationReply_v2 Implements ICabineTRACKData.SetStationStatus_v2
		Dim strStationIp As String = GetClientIpAddress()
		Dim strrRetVal As StationReply_v2 = ReplyFactory.NewStationReply_v2(ErrorCode.NoError, ErrorMessage.Success)

		' The lookup key is the caller's network address, so a station is identified by where the
		' call comes from, not by anything inside Status.
		Dim stcCurr As StationConfig = GetStationData(strStationIp)
		If stcCurr IsNot Nothing Then
			If stcCurr.StationId = StationConfig.StationDoesNotExist Then
				strrRetVal.ErrCode = ErrorCode.Station_Record_Does_Not_Exist
				strrRetVal.ErrMsg = ErrorMessage.StationPrefix & strStationIp & ErrorMessage.Doesnt_Exist
			Else
				strrRetVal = New StationReply_v2()

				RaiseEvent ClientStatusUpdate(strStationIp, Status.UpTime, Status.IsEnabled, Status.IsRunning, Status.ReaderOnLine, Status.SoftwareVersion, Status.FirmwareVersion)
			End If
		End If

		' CurrentTime is stamped on every path, so the station always receives the host's clock.
		strrRetVal.CurrentTime = Date.Now
		Return strrRetVal
	End Function

	''' <summary>
	''' Handles the older status call by wrapping its four values in a ClientStatus and running the
	''' _v2 logic. The reply is then converted back to the older StationReply shape, so both
	''' versions keep the same rules.
	''' </summary>
	Public Function SetStationStatus(UpTime As TimeSpan, IsEnabled As Boolean, IsRunning As Boolean, ReaderOnLine As Boolean) As StationReply Implements ICabineTRACKData.SetStationStatus
		Dim csCurr As ClientStatus = ClientStatus.NewClientStatus(UpTime, IsEnabled, IsRunning, ReaderOnLine)
		Return CabTrackFactory.GetStationReply(SetStationStatus_v2(csCurr))
	End Function

	''' <summary>
	''' Steps for a known station: set the display name, check for a duplicate when the tag is being
	''' loaded, raise ClientTagObsReceived, then save. An unknown station gets
	''' Station_Record_Does_Not_Exist, and no event or save happens.
	''' </summary>
	Public Function LogTagObservation_v2(TagObs As TagObservation) As StationReply_v2 Implements ICabineTRACKData.LogTagObservation_v2
		Dim strStationIp As String = GetClientIpAddress()
		Dim strrRetVal As StationReply_v2 = ReplyFactory.NewStationReply_v2(ErrorCode.NoError, ErrorMessage.Success)

		Dim stcCurr As StationConfig = GetStationData(strStationIp)
		If stcCurr IsNot Nothing Then
			If stcCurr.StationId = StationConfig.StationDoesNotExist Then
				strrRetVal.ErrCode = ErrorCode.Station_Record_Does_Not_Exist
				strrRetVal.ErrMsg = ErrorMessage.StationPrefix & strStationIp & ErrorMessage.Doesnt_Exist
			Else

				' The alias wins over the configured name whenever it holds a non-blank value. The
				' chosen name is what AddTagRecord writes as the reader name.
				If String.IsNullOrWhiteSpace(stcCurr.StationAlias) = False Then
					TagObs.StationName = stcCurr.StationAlias
				Else
					TagObs.StationName = stcCurr.Name
				End If

				'First see if the tag was already allocated to a station.
				If TagObs.ObsType = TagObservation.ObservationType.TagLoadRequest Then
					' Only TagLoadRequest observations are checked. A true result, meaning the
					' allocation procedure touched rows, marks the reply Client_Duplicate_Tag, but
					' the observation is still raised and saved below.
					If AllocateDuplicateTag(TagObs.Tag) Then
						strrRetVal.ErrCode = ErrorCode.Client_Duplicate_Tag
						strrRetVal.ErrMsg = ErrorMessage.Failed_To_Allocate_Duplicate
						'Fire an event indicating a duplicate has been produced.
						RaiseEvent DuplicateTagProduced(strStationIp, TagObs)
					End If
				End If

				'Now that we've processed through a tagloadrequest, fire the tag received event.
				RaiseEvent ClientTagObsReceived(strStationIp, TagObs)

				'Save the tag.
				If AddTagRecord(TagObs) Then
					'Keep the duplicate tag error if one was produced.
					If strrRetVal.ErrCode <> ErrorCode.Client_Duplicate_Tag Then
						strrRetVal.ErrCode = ErrorCode.NoError
						strrRetVal.ErrMsg = Nothing
					End If
				Else
					strrRetVal.ErrCode = ErrorCode.Failed_Add_Tag_Record
					strrRetVal.ErrMsg = ErrorMessage.Failed_To_Log_Tag_Record
				End If
			End If
		End If
		strrRetVal.CurrentTime = Date.Now
		Return strrRetVal
	End Function



	''' <summary>
	''' Older entry point: the _v2 logic runs in full, and only the reply is converted to
	''' StationReply.
	''' </summary>
	Public Function LogTagObservation(TagObs As TagObservation) As StationReply Implements ICabineTRACKData.LogTagObservation
		Return CabTrackFactory.GetStationReply(LogTagObservation_v2(TagObs))
	End Function
	''' <summary>
	''' Builds the parameters for the tag-observation insert command from CabTrackFactory and
	''' executes it. It returns True only when the affected-row count matches the expected count.
	''' Any exception is logged at Info level and gives False, so callers never see the exception
	''' itself.
	''' </summary>
	Private Function AddTagRecord(tagObs As TagObservation) As Boolean

		Dim bolRetVal As Boolean = False
		Dim strReturnMsg As String = ""
		Dim intObsCount As Integer = 1

		Try
			Using conn As New SqlClient.SqlConnection(ConfigHelper.GetDefaultConnectionString())
				Using cmd As SqlClient.SqlCommand = CabTrackFactory.AddTagObservationCommandParams()
					cmd.Parameters.Add(CabTrackFactory.GetDateTime2Param(ParamNameObsTime, tagObs.Timestamp))
					cmd.Parameters.Add(CabTrackFactory.GetBigIntParam(ParamNameTagUniqueId, GetLong(tagObs.Tag)))

					' When the observation has no tag object, every tag-derived column is sent as
					' DBNull instead of being read from a null reference.
					If tagObs.Tag IsNot Nothing Then
						cmd.Parameters.Add(CabTrackFactory.GetSmallIntParam(ParamNameTagEnvironmentID, GetUShort(tagObs.Tag.EnvironmentId)))
						cmd.Parameters.Add(CabTrackFactory.GetSmallIntParam(ParamNamePollingProfileID, GetUShort(tagObs.Tag.PollId)))
						cmd.Parameters.Add(CabTrackFactory.GetIntParam(ParamNameTagAFI, GetInt(tagObs.Tag.AFI), chkForgiving:=True))
						cmd.Parameters.Add(CabTrackFactory.GetNVarCharParam(ParamNameTagPartNo, GetString(tagObs.Tag.PartNo)))
						cmd.Parameters.Add(CabTrackFactory.GetIntParam(ParamNameTagSerialNo, GetUInt(tagObs.Tag.SerialNo), chkForgiving:=True))
						cmd.Parameters.Add(CabTrackFactory.GetTinyIntParam(ParamNameTagPaletteSize, GetByte(tagObs.Tag.PaletteSize), chkForgiving:=True))
						cmd.Parameters.Add(CabTrackFactory.GetTinyIntParam(ParamNameTagDSFID, GetByte(tagObs.Tag.DSFID), chkForgiving:=True))
						cmd.Parameters.Add(CabTrackFactory.GetIntParam(ParamNameTagMfdID, GetInt(tagObs.Tag.MfdId), chkForgiving:=True))
					Else
						cmd.Parameters.Add(CabTrackFactory.GetSmallIntParam(ParamNameTagEnvironmentID, DBNull.Value))
						cmd.Parameters.Add(CabTrackFactory.GetSmallIntParam(ParamNamePollingProfileID, DBNull.Value))
						cmd.Parameters.Add(CabTrackFactory.GetIntParam(ParamNameTagAFI, DBNull.Value, chkForgiving:=True))
						cmd.Parameters.Add(CabTrackFactory.GetNVarCharParam(ParamNameTagPartNo, DBNull.Value))
						cmd.Parameters.Add(CabTrackFactory.GetIntParam(ParamNameTagSerialNo, DBNull.Value, chkForgiving:=True))
						cmd.Parameters.Add(CabTrackFactory.GetTinyIntParam(ParamNameTagPaletteSize, DBNull.Value, chkForgiving:=True))
						cmd.Parameters.Add(CabTrackFactory.GetTinyIntParam(ParamNameTagDSFID, DBNull.Value, chkForgiving:=True))
						cmd.Parameters.Add(CabTrackFactory.GetIntParam(ParamNameTagMfdID, DBNull.Value, chkForgiving:=True))
					End If

					cmd.Parameters.Add(CabTrackFactory.GetNVarCharParam(ParamNameReaderName, tagObs.StationName))
					cmd.Parameters.Add(CabTrackFactory.GetNVarCharParam(ParamNameReaderId, tagObs.ReaderId))
					cmd.Parameters.Add(CabTrackFactory.GetIntParam(ParamNameAntenna, tagObs.Antenna, chkForgiving:=True))
					cmd.Parameters.Add(CabTrackFactory.GetSmallIntParam(ParamNameObsType, GetUShort(tagObs.ObsType), chkForgiving:=True))
					cmd.Parameters.Add(CabTrackFactory.GetNVarCharParam(ParamNameLocation, tagObs.Location, chkForgiving:=True))
					cmd.Parameters.Add(CabTrackFactory.GetNVarCharParam(ParamNameUserId, tagObs.UserId, chkForgiving:=True))

					cmd.Parameters.Add(CabTrackFactory.GetUIntParam(ParamNameLocationCode, tagObs.LocationCode, chkForgiving:=True))

					cmd.Parameters.Add(CabTrackFactory.GetNVarCharParam(ParamNameDefectCode, tagObs.DefectCode, chkForgiving:=True))

					cmd.Parameters.Add(CabTrackFactory.GetNVarCharParam(ParamNameComment, tagObs.Comment, chkForgiving:=True))

					cmd.Parameters.Add(CabTrackFactory.GetBooleanParam(ParamNameProviderBasedScrap, tagObs.ProviderBasedScrap))
					cmd.Parameters.Add(CabTrackFactory.GetIntParam(ParamNameGroupId, tagObs.GroupId, chkForgiving:=True))

					cmd.Parameters.Add(CabTrackFactory.GetUShortParam(ParamNameCode3, tagObs.Code3, chkForgiving:=True))
					cmd.Parameters.Add(CabTrackFactory.GetUShortParam(ParamNameCode4, tagObs.Code4, chkForgiving:=True))

					' SubCodes is sent as a structured (table-valued) parameter, so all sub-code
					' rows travel in the same command as the observation.
					cmd.Parameters.Add(CabTrackFactory.GetStructuredParam(ParamNameAwcCodeFlags, tagObs.SubCodes))

					strReturnMsg = "Add tag record failed.  A count: "

					' Each sub-code adds one expected row. For example, three sub-codes raise
					' intObsCount from 1 to 4, and ExecuteNonQuery must then report exactly 4
					' rows.
					If tagObs.SubCodes IsNot Nothing AndAlso tagObs.SubCodes.Count > 0 Then
						intObsCount += tagObs.SubCodes.Count
						strReturnMsg = String.Format("{0} SubCode List: ", strReturnMsg)
						For Each cccCurr As TagObservation.AWCCodeFlag In tagObs.SubCodes
							strReturnMsg = String.Format("{0} {1}", strReturnMsg, String.Format("Code1:{0} Code2:{1} Flag1:{2}", GetUShort(cccCurr.Code1, chkForgiving:=True), GetUShort(cccCurr.Code2, chkForgiving:=True), GetBoolean(cccCurr.Flag1)))
						Next
						strReturnMsg = String.Format("{0} CurOC {1} AddedOC {2}", strReturnMsg, intObsCount, intObsCount - tagObs.SubCodes.Count)
					End If

					' The factory command is built without a connection, so it is attached here
					' just before opening.
					cmd.Connection = conn
					conn.Open()
					' The save counts as successful only when the rows reported equal the observation
					' row plus the sub-code count. With no sub-codes that count is 1.
					bolRetVal = cmd.ExecuteNonQuery() = intObsCount
				End Using

			End Using
		Catch ex As Exception
			' Failures are logged at Info rather than Error level; the caller reports the failure
			' to the station through the reply code.
			Logger.Log(Logger.LogLevel.Info, PROCESSING_EXCEPTION_OCCURED_F1, ex)
		End Try

		If bolRetVal = False AndAlso strReturnMsg Is Nothing Then
			strReturnMsg = String.Format("Reader: {0}, TagID: {1}, Datetime: {2}  tag failed to be added. Process running on Unknown. No reason available", tagObs.StationName, tagObs.Tag.UniqueIdHex, tagObs.Timestamp)
		End If

		Return bolRetVal

	End Function
	''' <summary>
	''' Runs the duplicate-allocation procedure with the tag's identifying fields. A positive
	''' affected-row count means a duplicate was allocated. A database error is logged and counts as
	''' no duplicate, because the row count stays 0.
	''' </summary>
	Private Function AllocateDuplicateTag(tag As IAWCTag) As Boolean
		Dim intRowCount As Integer = 0

		Try
			Using conn As New SqlClient.SqlConnection(ConfigHelper.GetDefaultConnectionString())
				Using cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(ProcNameAllocateDuplicateTag, conn)
					cmd.CommandType = CommandType.StoredProcedure
					cmd.Parameters.Add(GetSmallIntParam(ParamNameEnvironmentID, GetUShort(tag.EnvironmentId)))
					cmd.Parameters.Add(GetSmallIntParam(ParamNamePollingProfileID, GetUShort(tag.PollId)))
					cmd.Parameters.Add(GetIntParam(ParamNameTagAFI, GetInt(tag.AFI)))
					cmd.Parameters.Add(GetNVarCharParam(ParamNameTagPartNo, tag.PartNo))
					cmd.Parameters.Add(GetIntParam(ParamNameTagSerialNo, GetUInt(tag.SerialNo), chkForgiving:=True))
					cmd.Parameters.Add(GetSmallIntParam(ParamNameTagMfdID, GetInt(tag.MfdId)))
					conn.Open()
					intRowCount = cmd.ExecuteNonQuery()
				End Using
			End Using
		Catch ex As Exception
			Logger.Log(Logger.LogLevel.Error, PROCESSING_EXCEPTION_OCCURED_F1, ex)
		End Try

		'This is to allow for the decision point as to whether or not to attempt to allocate tags.
		Return intRowCount > 0

	End Function
	''' <summary>
	''' The reply starts as an error carrying the "IP never set" message. An unknown station swaps
	''' in a "does not exist" message, and a known station clears the error.
	''' </summary>
	Public Function StationLogOff() As StationReply Implements ICabineTRACKData.StationLogOff
		Dim strStationIp As String = GetClientIpAddress()
		Dim strrRetVal As StationReply = MultiReaderFactory.NewStationReply(ErrorMessage.Station_IP_Was_Never_Set_By_Client)

		Dim stcCurr As StationConfig = GetStationData(strStationIp)
		If stcCurr IsNot Nothing Then
			If stcCurr.StationId = StationConfig.StationDoesNotExist Then
				strrRetVal.ErrorMsg = ErrorMessage.StationPrefix & strStationIp & ErrorMessage.Doesnt_Exist
			Else

				strrRetVal.IsError = False
				strrRetVal.ErrorMsg = Nothing
			End If
		End If
		' ClientConnectionChanged(ip, False) is raised on every path, even for an unknown station,
		' so subscribers always mark the caller as disconnected.
		RaiseEvent ClientConnectionChanged(strStationIp, False)
		strrRetVal.CurrentTime = Date.Now
		Return strrRetVal
	End Function
	''' <summary>
	''' The reply starts as Station_IP_Was_Never_Set_By_Client. A known station fills in its name,
	''' description, address, alias, id and the configured plant code.
	''' </summary>
	Public Function StationLogOn_v2() As StationLogOnReply Implements ICabineTRACKData.StationLogOn_v2
		Dim strStationIp As String = GetClientIpAddress()
		Dim strrRetVal As StationLogOnReply = ReplyFactory.NewStationLogOnReply(ErrorCode.Station_IP_Was_Never_Set_By_Client, ErrorMessage.Station_IP_Was_Never_Set_By_Client)

		Dim stcCurr As StationConfig = GetStationData(strStationIp)
		If stcCurr IsNot Nothing Then
			If stcCurr.StationId = StationConfig.StationDoesNotExist Then
				strrRetVal.ErrCode = ErrorCode.Station_Record_Does_Not_Exist
				strrRetVal.ErrMsg = ErrorMessage.StationPrefix & strStationIp & ErrorMessage.Doesnt_Exist
			Else

				strrRetVal.ErrCode = ErrorCode.NoError
				strrRetVal.ErrMsg = Nothing
				strrRetVal.Name = stcCurr.Name
				strrRetVal.Description = stcCurr.Description
				' GetIP is given the whole StationConfig rather than the caller's address, so the
				' reply carries the configured station address.
				strrRetVal.IPAddress = GetIP(stcCurr)
				strrRetVal.StationAlias = stcCurr.StationAlias
				strrRetVal.StationId = stcCurr.StationId

				strrRetVal.PlantCode = App.Configuration.PlantCode

			End If
		End If
		' The connection event reports logged on only when the reply ended without an error, so a
		' failed lookup is announced as not logged on.
		RaiseEvent ClientConnectionChanged(strStationIp, strrRetVal.IsOkay = True)
		strrRetVal.CurrentTime = Date.Now
		Return strrRetVal
	End Function

	''' <summary>
	''' Older log-on: the same lookup as StationLogOn_v2, with fewer fields and without station id
	''' or plant code. IsError decides what the connection event reports.
	''' </summary>
	Public Function StationLogOn() As StationReply Implements ICabineTRACKData.StationLogOn
		Dim strStationIp As String = GetClientIpAddress()
		Dim strrRetVal As StationReply = MultiReaderFactory.NewStationReply(ErrorMessage.Station_IP_Was_Never_Set_By_Client)

		Dim stcCurr As StationConfig = GetStationData(strStationIp)
		If stcCurr IsNot Nothing Then
			If stcCurr.StationId = StationConfig.StationDoesNotExist Then
				strrRetVal.ErrorMsg = ErrorMessage.StationPrefix & strStationIp & ErrorMessage.Doesnt_Exist
			Else

				strrRetVal.IsError = False
				strrRetVal.ErrorMsg = Nothing
				strrRetVal.StationName = stcCurr.Name
				strrRetVal.StationDescription = stcCurr.Description
				strrRetVal.StationIPAddress = GetIP(stcCurr)
				strrRetVal.StationAlias = stcCurr.StationAlias
			End If
		End If
		RaiseEvent ClientConnectionChanged(strStationIp, strrRetVal.IsError = False)
		strrRetVal.CurrentTime = Date.Now
		Return strrRetVal
	End Function

	''' <summary>
	''' Reads a glaze pallet's item rows from the separate floor database connection string and
	''' merges rows that share a pallet and item base. It also logs how long the whole call took.
	''' </summary>
	Public Function GetGlazePalletByPalletID(PalletID As String) As GlazePalletListResponse Implements ICabineTRACKData.GetGlazePalletByPalletID
		Dim stpw As Stopwatch = Stopwatch.StartNew()
		Dim strStationIp As String = GetClientIpAddress()
		' The reply starts as Failed. Only Success() after a complete read marks it good, so any
		' early exit leaves a failure code.
		Dim rrRetval As GlazePalletListResponse = ReplyFactory.NewGlazePalletItemListResponse(ErrorCode.Failed, ErrorMessage.Success)

		Try
			Using conn As SqlClient.SqlConnection = New SqlClient.SqlConnection(ConfigHelper.GetSevFloorConnectionString)
				Dim strCommandText As String = ""
				' TryOpenConnection writes its error text into strCommandText, and the same
				' variable later holds each column name.
				If TryOpenConnection(conn, strCommandText) = True Then
					Using cmd = New SqlClient.SqlCommand(ProcNameGlazePalletGet, conn)
						cmd.CommandType = CommandType.StoredProcedure
						cmd.Parameters.Add(ParamPalletID, SqlDbType.NVarChar).Value = PalletID

						Using dr As SqlClient.SqlDataReader = cmd.ExecuteReader
							While dr.Read
								Dim ibrCurr As GlazePalletItemRecord = New GlazePalletItemRecord

								' Columns are matched by name, so the procedure's column order
								' does not matter, unknown columns are ignored, and a missing
								' column leaves that property at its default.
								For i As Integer = 0 To dr.FieldCount - 1
									strCommandText = dr.GetName(i)
									Select Case strCommandText
										Case GlazePalletItemRecord.FldPalletID
											'Initializes this pallet record item.PalletId.
											ibrCurr.PalletID = ValueHelper.GetString(dr.Item(i))
										Case RFIDConstants.NtItemBaseRecFldItemBase
											'Initializes this pallet record item.ItemBase.
											ibrCurr.ItemBase = ValueHelper.GetString(dr.Item(i))
										Case GlazePalletItemRecord.FldColor
											'Initializes this pallet record item.Color
											ibrCurr.Color = ValueHelper.GetString(dr.Item(i))
										Case GlazePalletItemRecord.FldOrderNo
											'Initializes this pallet record item.OrderNo
											ibrCurr.OrderNo = ValueHelper.GetString(dr.Item(i))
										Case GlazePalletItemRecord.FldQuantity
											'Initializes this pallet record item.Quantity
											ibrCurr.Quantity = ValueHelper.GetInt(dr.Item(i))
										Case GlazePalletItemRecord.FldParentItemBase
											'Initializes this pallet record item.ParentItemBase
											ibrCurr.ParentItemBase = ValueHelper.GetString(dr.Item(i))
										Case RFIDConstants.NtItemBaseRecFldLength
											'Initializes this pallet record item.Length
											ibrCurr.Length = ValueHelper.GetDecimal(dr.Item(i))
										Case RFIDConstants.NtItemBaseRecFldWidth
											'Initializes this pallet record item.Width
											ibrCurr.Width = ValueHelper.GetDecimal(dr.Item(i))
										Case RFIDConstants.NtItemBaseRecFldStyle
											'Initializes this pallet record item.Style
											ibrCurr.Style = ValueHelper.GetString(dr.Item(i))
										Case RFIDConstants.NtItemBaseRecFldProductGroup
											'Initializes this pallet record item.ProductGroup
											ibrCurr.ProductGroup = ValueHelper.GetString(dr.Item(i))
										Case GlazePalletItemRecord.FldModularDetailCharacteristics
											'Initializes this pallet record item.ModularDetailCharacteristics
											ibrCurr.ModularDetailCharacteristics = ValueHelper.GetString(dr.Item(i))
										Case GlazePalletItemRecord.FldProcessCode
											'Initializes this pallet record item.ProcessCode
											ibrCurr.ProcessCode = CType(ValueHelper.GetInt(dr.Item(i)), Byte)
									End Select
								Next
								' This is a linear search of the list built so far. For example,
								' rows (P1, A, qty 2) and (P1, A, qty 3) become one record with
								' quantity 5, which keeps the first row's other fields such as
								' Color and OrderNo.
								Dim blnAdded As Boolean = False
								For Each ipgCurr As GlazePalletItemRecord In rrRetval.GlazePalletList
									If ipgCurr.PalletID = ibrCurr.PalletID Then
										If ipgCurr.ItemBase = ibrCurr.ItemBase Then
											'Same pallet and item base, merge the quantity.
											ipgCurr.Quantity += ibrCurr.Quantity
											blnAdded = True
											Exit For
										End If
									End If
								Next
								If blnAdded = False Then
									rrRetval.GlazePalletList.Add(ibrCurr)
								End If
							End While
						End Using
					End Using
					rrRetval.Success()
				Else
					rrRetval.Reply(ErrorCode.Glaze_Pallet_List_Cannot_Connect, ErrorMessage.CouldNotConnectToSevfloor)
				End If
			End Using
		Catch ex As Exception
			' The exception message goes back to the station, and the full exception is logged.
			rrRetval.Reply(ErrorCode.Glaze_Pallet_List_Failed, ex.Message)
			Logger.Log(Logger.LogLevel.Error, PROCESSING_EXCEPTION_OCCURED_F1, ex)
		End Try
		stpw.Stop()
		' This line runs after both success and failure, so the log always shows the pallet code,
		' records found, calling station and elapsed milliseconds.
		Logger.Log(Logger.LogLevel.Info, "Looking for glaze pallet with code: {0} Found record total: {1} Station: {2} Time to Process: {3} milliseconds.", PalletID, rrRetval.GlazePalletList.Count, strStationIp, stpw.ElapsedMilliseconds)
		Return rrRetval
	End Function

	''' <summary>
	''' The ULong id goes to the BIGINT parameter bit for bit, as the tag's id was saved. A database
	''' error returns 0, the same as a tag with no repairs.
	''' </summary>
	Public Function GetTagRepairCount(TagUniqueId As ULong) As Integer Implements ICabineTRACKData.GetTagRepairCount
		Dim strStationIP As String = GetClientIpAddress()
		Dim intRetVal As Integer = 0
		Try
			Using conn As SqlConnection = New SqlConnection(ConfigHelper.GetDefaultConnectionString())
				Using cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(ProcNameFindAllAwcCodeFlags, conn)
					cmd.CommandType = CommandType.StoredProcedure
					cmd.Parameters.AddWithValue(ParamNameTagUniqueId, GetLong(TagUniqueId))
					conn.Open()
					' If the procedure returns no rows, ExecuteScalar gives Nothing and CInt turns
					' it into 0. A DBNull result throws InvalidCastException, which the Catch
					' turns into 0 as well.
					intRetVal = CInt(cmd.ExecuteScalar)
				End Using
			End Using
		Catch ex As Exception
			Logger.Log(Logger.LogLevel.Error, PROCESSING_EXCEPTION_OCCURED_F1, ex)
		End Try
		Return intRetVal
	End Function

	''' <summary>
	''' Looks up a station through the name-or-FQDN procedure; the callers pass the client IP. Only
	''' the first row is used. When nothing matches, a default StationConfig is returned instead of
	''' Nothing, and callers tell the cases apart by comparing StationId with
	''' StationConfig.StationDoesNotExist.
	''' </summary>
	Private Function GetStationData(stationIdentifier As String) As StationConfig

		Dim scfRetVal As StationConfig = Nothing

		Using cnn As SqlConnection = New SqlClient.SqlConnection(ConfigHelper.GetDefaultConnectionString)
			Using cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(ProcNameGetStationConfigFromStationNameOrFqdn, cnn)
				cmd.CommandType = CommandType.StoredProcedure
				cmd.Parameters.Add(ParamNameRFIDHostStationData, SqlDbType.NVarChar, ParamSizeStationName).Value = stationIdentifier
				cnn.Open()
				Using dr As SqlClient.SqlDataReader = cmd.ExecuteReader
					If dr.Read Then
						' chkForgiving is passed only for IP address, alias and group name, so
						' those columns may be null. The other columns are read without it.
						scfRetVal = New StationConfig With {
						.Name = GetString(dr.Item(CustomConstants.NtStationConfigFldName)),
						.StationIpAddress = GetString(dr.Item(CustomConstants.NtStationConfigFldIPAddress), chkForgiving:=True),
						.Description = GetString(dr.Item(CustomConstants.NtStationConfigFldDescription)),
						.LocationId = GetUInt(dr.Item(CustomConstants.NtStationConfigFldLocationID)),
						.StationId = GetUInt(dr.Item(CustomConstants.NtStationConfigFldStationID)),
						.StationAlias = GetString(dr.Item(CustomConstants.NtStationConfigFldStationAlias), chkForgiving:=True),
						.AlarmNotificationsActive = GetBoolean(dr.Item(CustomConstants.NtStationConfigFldAlarmNotificationsActive)),
						.DoNotMonitorAfterHours = GetBoolean(dr.Item(CustomConstants.NtStationConfigFldDoNotMonitorAfterHr)),
						.GroupName = GetString(dr.Item(CustomConstants.NtStationConfigFldGroupName), chkForgiving:=True),
						.TagActivityMin = GetInt(dr.Item(CustomConstants.NtStationConfigFldTagActivityMin)),
						.TagActivityMax = GetInt(dr.Item(CustomConstants.NtStationConfigFldTagActivityMax)),
						.TagActivityTimePeriod = GetInt(dr.Item(CustomConstants.NtStationConfigFldTagActivityTimePeriod))
						}
					Else
						scfRetVal = New StationConfig
					End If
				End Using
			End Using
		End Using
		Return scfRetVal
	End Function

	''' <summary>
	''' Opens and disposes a connection only to prove that the connection string works. The error
	''' text is discarded, and only the Boolean is returned.
	''' </summary>
	Friend Shared Function TestConnection(connectionString As String) As Boolean
		Dim bolRetVal As Boolean = False
		Using conn As SqlConnection = New SqlConnection(connectionString)
			bolRetVal = TryOpenConnection(conn)
		End Using
		Return bolRetVal
	End Function

	''' <summary>
	''' On success the connection is left open, and the caller owns closing it, as the Using in
	''' GetGlazePalletByPalletID does. On failure the formatted exception goes both to the ByRef
	''' errorMessage and to the log.
	''' </summary>
	Friend Shared Function TryOpenConnection(connection As SqlConnection, Optional ByRef errorMessage As String = "") As Boolean
		Dim bolRetVal As Boolean = False
		Try
			connection.Open()
			bolRetVal = connection.State = ConnectionState.Open
		Catch ex As Exception
			bolRetVal = False
			errorMessage = Logger.FormatLogString(ex)
			Logger.Log(Logger.LogLevel.Error, PROCESSING_EXCEPTION_OCCURED_F1, Logger.FormatLogString(ex))
		End Try
		Return bolRetVal
	End Function
	''' <summary>
	''' Works only inside a WCF operation, where OperationContext.Current is set. Outside one, or
	''' when the property is not a RemoteEndpointMessageProperty, the call throws a
	''' NullReferenceException.
	''' </summary>
	Friend Shared Function GetClientIpAddress() As String
		Return TryCast(OperationContext.Current.IncomingMessageProperties(RemoteEndpointMessageProperty.Name), RemoteEndpointMessageProperty).Address
	End Function
End Class
