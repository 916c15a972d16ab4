Option Strict On
Option Explicit On
Option Infer Off

Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports RenleTro
Imports RenleTro.Threading
Imports RenleTro.Utility
Imports RenleTro.NAAP
Imports RenleTro.CabineTRACK.AWC

Public Class StationManager
	Inherits ThreadManager

#Region "   Constructors"

	'MANAGER SINGLETON
    Protected Shared mStnMgr As New StationManager()

    'CONSTRUCTOR
    Public Sub New()
        MyBase.New()
    End Sub

#End Region

#Region "   Properties"

	'MANAGER CONSTANTS
	Private Const TIMEOUT_MS As Integer = 50000
	Private Const TIMEOUT_SHORT_MS As Integer = 45000

	'MANAGER SINGLETON
	Public Shared Function GetInstance() As StationManager
		Return (mStnMgr)
	End Function

	'EXTERNAL ACCESS TO A COPY OF THE STATION LIST
	Public Function GetStationList() As System.Collections.Generic.List(Of CabineTRACKHostLibrary.StationInfo)
		Dim lstCopy As System.Collections.Generic.List(Of CabineTRACKHostLibrary.StationInfo)

		lstCopy = New System.Collections.Generic.List(Of CabineTRACKHostLibrary.StationInfo)
		' THE RETURNED LIST IS A SEPARATE LIST, SO CALLERS CAN ADD OR REMOVE ENTRIES WITHOUT
		' CHANGING THE MANAGER'S LIST. IT IS COPIED UNDER THE LIST'S LOCK, AS THE RELOAD CHANGES IT.
		SyncLock (mStnInfoList)
			lstCopy.AddRange(mStnInfoList)
		End SyncLock

		Return (lstCopy)

	End Function

	'REQUEST A RELOAD OF THE STATION LIST
	Public Sub UpdateStationList()
		' ONLY SIGNALS THE MANAGER THREAD. THE RELOAD RUNS THERE LATER, NOT ON THE CALLER'S
		' THREAD.
		mUpdateStationList.Set()
	End Sub

	'MANAGER NAME 
	Public Overrides ReadOnly Property Name() As String
		Get
			Return ("StationManager")
		End Get
	End Property

	'MANAGER IV VARIABLES: THREAD CONTROL
	Protected mShutdownInProgress As Boolean

	'MANAGER IV VARIABLES: DATABASE OBJECTS
	Protected mRFIDExportDBMgr As RFIDExportDBManager

	'MANAGER IV VARIABLES: STATION LIST
	Protected mStnInfoList As New System.Collections.Generic.List(Of CabineTRACKHostLibrary.StationInfo)

	'MANAGER IV VARIABLES: INBOUND DATA LISTENERS
	Protected mTcpListener As TcpListener
	Protected mNAAPListener As Listener

	'MANAGER IV VARIABLES: EVENT HANDLING
	Protected mUpdateStationList As New System.Threading.ManualResetEvent(False)
	Protected mCheckForIdleStationsEvent As New System.Threading.ManualResetEvent(False)
	Protected mCheckForIdleStationsTimer As System.Timers.Timer

	'MANAGER IV VARIABLES: INBOUND DATA QUEUE
	Protected mDataQueue As BlockingQueue(Of Object)

#End Region

#Region "	Events"

	'EVENT: STATION STATE CHANGES
    Public Event StationChanged As CabineTRACKHostLibrary.StationChangedDelegate

	'EVENT: RFID DUPLICATE TAG
    Public Event DuplicateTagProduced As CabineTRACKHostLibrary.DuplicateTagProducedDelegate

#End Region

#Region "	Manager Thread"

	'THREAD MAIN
	Protected Overrides Sub ThreadMain()

		Dim DoneFlag, ShutdownFlag As Boolean

		'MANAGER EVENT HANDLING
		Const WI_MAX As Integer = 3

		Dim eveWaits As WaitHandle()

		DoneFlag = False
		ShutdownFlag = False

		'EXECUTE THREAD INITIALIZATION
		While (DoneFlag = False) And (ShutdownFlag = False)
			DoneFlag = InitManager()
			If (DoneFlag = False) Then
				' INITIALIZATION IS RETRIED AFTER EACH SHUTDOWNDELAY WAIT UNTIL IT SUCCEEDS OR A
				' SHUTDOWN IS SIGNALLED.
				If (MyBase.mThreadShutdownEvent.WaitOne(ShutdownDelay, False)) Then
					ShutdownFlag = True
				End If
			End If
		End While

		'SET UP EVENT HANDLING
		ReDim eveWaits(WI_MAX)
		' THE IF/ELSEIF CHAIN BELOW SETS PRIORITY: QUEUED DATA FIRST, THEN A LIST RELOAD, THEN THE
		' IDLE CHECK, THEN SHUTDOWN. SHUTDOWN IS ONLY NOTICED ONCE THE QUEUE IS EMPTY AND NO OTHER
		' EVENT IS SET. WAITANY ONLY WAKES THE LOOP; ITS INDEX IS NOT USED, BECAUSE EACH PASS
		' RE-TESTS THE HANDLES IN THIS ORDER.
		eveWaits(0) = mDataQueue.DataEvent					'A
		eveWaits(1) = mUpdateStationList					'B
		eveWaits(2) = Me.mCheckForIdleStationsEvent			'HOUSEKEEPING 1
		eveWaits(3) = MyBase.mThreadShutdownEvent			'Z

		'THREAD LOOP
		While (ShutdownFlag = False)

			'EXECUTE THREAD WORK WHILE DATA IS RECEIVED
			If (mDataQueue.DataAvailable) Then

				'PROCESS THE NEXT DATA PACKET (FROM: A)
				OnDataPacketReceived(mDataQueue.Dequeue())

			ElseIf (mUpdateStationList.WaitOne(0, False)) Then

				'UPDATE THE STATION LIST (FROM: B)
				mUpdateStationList.Reset()
				' THE EVENT IS MANUAL-RESET AND WAS RESET BEFORE THE RELOAD. A REQUEST THAT
				' ARRIVES DURING THE RELOAD SETS IT AGAIN AND CAUSES ONE MORE PASS. WITHOUT THE
				' RESET THE LOOP WOULD RELOAD ON EVERY PASS.
				ResetAllStations()

			ElseIf (Me.mCheckForIdleStationsEvent.WaitOne(0, False)) Then

				'CHECK FOR IDLE STATIONS (FROM: HOUSEKEEPING 1)
				mCheckForIdleStationsEvent.Reset()
				CheckForIdleStations()

			ElseIf (MyBase.mThreadShutdownEvent.WaitOne(0, False)) Then

				'SHUTDOWN REQUESTED (FROM: Z)
				ShutdownFlag = True
				Exit While

			Else

				'WAIT FOR THE NEXT EVENT
				WaitHandle.WaitAny(eveWaits)

			End If
		End While

		'EXECUTE THREAD SHUTDOWN
		ShutdownManager()

	End Sub

#End Region

#Region "	Manager IV Sub-Functions"

	'MANAGER INITIALIZATION
	Protected Function InitManager() As Boolean

		Dim RetFlag As Boolean

		'INITIALIZE THE COMPLETION FLAG
		RetFlag = False

		'LOG THE INITIALIZATION EVENT
		Logger.Log(RenleTro.Logger.LogLevel.Info, "Initializing Station Manager", New Object() {})

		'CREATE THE CONCURRENT QUEUE
		mDataQueue = New BlockingQueue(Of Object)(0)

		'INITIALIZE THE STATION LIST
		If (InitializeAllStations() = False) Then

			'SET THE CONCURRENT QUEUE TO NOTHING
			mDataQueue = Nothing
			' THE QUEUE IS DROPPED SO THE NEXT RETRY IN THREADMAIN STARTS WITH A NEW ONE.
			RetFlag = False

		Else
			'OBTAIN ACCESS TO THE DATABASE MANAGER
			mRFIDExportDBMgr = RFIDExportDBManager.CreateInstance()
			Call mRFIDExportDBMgr.Initialize()

			'INITIALIZE THE NAAP AND TCP SERVERS
			mNAAPListener = Listener.Create(IPAddress.Any, App.Configuration.ListenPort)
			Call mNAAPListener.Start()
			Call mNAAPListener.BeginAcceptSession(AddressOf mNAAPListener_AsyncCallback, mNAAPListener)
			' THE TCP LISTENER USES THE PORT AFTER THE NAAP PORT. FOR EXAMPLE, LISTENERPORT 5000
			' GIVES NAAP ON 5000 AND TCP ON 5001.
			mTcpListener = New TcpListener(System.Net.IPAddress.Any, App.Configuration.ListenPort + 1)
			mTcpListener.Start()
			Call mTcpListener.BeginAcceptSocket(AddressOf mTcpListener_AsyncCallback, mTcpListener)
			AddHandler CabineTRACKData.ClientStatusUpdate, AddressOf OnStationAWC_ClientStatusUpdated
			AddHandler CabineTRACKData.ClientTagObsReceived, AddressOf OnStationAWC_ClientTagObsReceived
			AddHandler CabineTRACKData.ClientConnectionChanged, AddressOf OnStationAWC_ClientConnectionChange
			AddHandler CabineTRACKData.DuplicateTagProduced, AddressOf OnStationAWC_DuplicateTagProduced

			' THE TIMER ONLY SETS AN EVENT EVERY 60000 MS (ONE MINUTE). THE IDLE CHECK ITSELF RUNS
			' ON THE MANAGER THREAD.
			mCheckForIdleStationsTimer = New System.Timers.Timer(60000)
			mCheckForIdleStationsTimer.AutoReset = True
			mCheckForIdleStationsTimer.Enabled = True
			AddHandler mCheckForIdleStationsTimer.Elapsed, AddressOf mCheckForIdleStationsTimer_Elapsed

			'INITIALIZATION IS COMPLETE
			RetFlag = True

		End If

		'RETURN TO CALLER
		Return (RetFlag)

	End Function

	'MANAGER TERMINATION
	Protected Sub ShutdownManager()

		'SET THE SHUTDOWN FLAG
		mShutdownInProgress = True

		'DETACH THE STATION EVENT HANDLERS
		RemoveHandler CabineTRACKData.ClientStatusUpdate, AddressOf OnStationAWC_ClientStatusUpdated
		' MSHUTDOWNINPROGRESS IS SET FIRST, SO ACCEPT CALLBACKS FIRED WHILE THE LISTENERS CLOSE
		' RETURN WITHOUT ENDING OR RE-ARMING THE ACCEPT.
		RemoveHandler CabineTRACKData.ClientTagObsReceived, AddressOf OnStationAWC_ClientTagObsReceived
		RemoveHandler CabineTRACKData.ClientConnectionChanged, AddressOf OnStationAWC_ClientConnectionChange
		RemoveHandler CabineTRACKData.DuplicateTagProduced, AddressOf OnStationAWC_DuplicateTagProduced

		'STOP THE IDLE CHECK TIMER
		mCheckForIdleStationsTimer.Dispose()

		'TERMINATE THE LISTENERS
		mNAAPListener.Dispose()
		' THE LISTENERS STOP BEFORE THE CONTROLLERS, SO NO NEW CONNECTION IS ACCEPTED WHILE THE
		' STATIONS ARE BEING STOPPED.
		mTcpListener.Stop()

		'STOP THE STATION CONTROLLERS
		Call CloseAllStations()

		'TERMINATE THE DATABASE MANAGER
		mRFIDExportDBMgr.Terminate()

		'REMOVE ALL STATIONS FROM THE LIST
		Call RemoveAllStations()

		'LOG THE TERMINATION EVENT
		Logger.Log(RenleTro.Logger.LogLevel.Info, "Station Manager Terminated", New Object() {})

	End Sub

#End Region

#Region "	Manager IV Async Callbacks"

    Protected Sub mTcpListener_AsyncCallback(ByVal ar As IAsyncResult)

        Dim list As TcpListener
        Dim sock As Socket

        If (mShutdownInProgress = False) Then

            list = TryCast(ar.AsyncState, TcpListener)

            If (list IsNot Nothing) AndAlso (list.Server IsNot Nothing) Then

                If (list.Server.IsBound) Then

                    Try

                        ' A FAILED ACCEPT IS ONLY LOGGED. THE SEPARATE TRY BELOW STILL RE-ARMS THE
                        ' LISTENER, SO ONE BAD CONNECTION DOES NOT END ACCEPTING. IF RE-ARMING
                        ' FAILS, NO FURTHER CONNECTIONS ARE ACCEPTED ON THIS PORT.
                        sock = list.EndAcceptSocket(ar)
                        NewStationControl(New StationCommXml(sock))

                    Catch ex As Exception

                        Logger.Log(RenleTro.Logger.LogLevel.Error, "Error completing AcceptSocket: {0}", New Object() {ex})

                    End Try

                    Try

                        list.BeginAcceptSocket(AddressOf mTcpListener_AsyncCallback, mTcpListener)

                    Catch ex As Exception

                        Logger.Log(RenleTro.Logger.LogLevel.Error, "Error completing AcceptSocket: {0}", New Object() {ex})

                    End Try

                End If

            End If

        End If

    End Sub

    Protected Sub mNAAPListener_AsyncCallback(ByVal ar As IAsyncResult)

        Dim list As Listener
        Dim sess As Session

        If (mShutdownInProgress = False) Then

            list = TryCast(ar.AsyncState, RenleTro.NAAP.Listener)

            If (list IsNot Nothing) AndAlso (list.Server IsNot Nothing) Then

                If (list.Server.IsBound) Then

                    Try

                        ' AS WITH TCP, ONE FAILED SESSION IS LOGGED AND THE LISTENER IS RE-ARMED
                        ' SEPARATELY.
                        sess = list.EndAcceptSession(ar)
                        NewStationControl(New StationCommNAAPv2(sess))

                    Catch ex As Exception

                        Logger.Log(RenleTro.Logger.LogLevel.Error, "Error completing AcceptSession: {0}", New Object() {ex})

                    End Try

                    Try

                        list.BeginAcceptSession(AddressOf mNAAPListener_AsyncCallback, list)

                    Catch ex As Exception

                        Logger.Log(RenleTro.Logger.LogLevel.Error, "Error completing AcceptSession: {0}", New Object() {ex})

                    End Try

                End If

            End If

        End If

    End Sub

#End Region

#Region "   Manager IV Message Processing: NAAP/TCP Connection Handling"

    'PROCESS A NEW STATION CONNECTION
	Protected Sub NewStationControl(ByVal StnComm As CabineTRACKHostLibrary.StationComm)

		Dim StnInfo As CabineTRACKHostLibrary.StationInfo
		Dim StnCode As String

		Try

			'LOOK UP THE STATION BY THE IP ADDRESS
			StnCode = StnComm.ClientAcct
			' CLIENTACCT IS THE KEY THAT MATCHES A CONNECTION TO A CONFIGURED STATION.
			StnInfo = LookupStationByIPAddress(StnCode)

			'SPECIAL HANDLING FOR NEW STATION
			If (StnInfo IsNot Nothing) Then

				Logger.Log(RenleTro.Logger.LogLevel.Info, "Station Connected: {0}@{1}", New Object() {StnInfo.StnConfig.Name, StnCode})

				'IS THIS A NEW CONNECTION FOR AN ESTABLISHED STATION?
				If (StnInfo.StnCtrl IsNot Nothing) Then

					'NOTIFY THE CONTROLLER THAT THE UNDERLYING CONNECTION HAS CHANGED
					StnInfo.StnCtrl.ConnectionReplaced(StnComm)

				Else

					'IT'S SIMPLY A NEW CONNECTION
					StnInfo.StnCtrl = New CabineTRACKHostLibrary.StationController(StnComm, StnInfo.StnConfig, mDataQueue)
					Call StnInfo.StnCtrl.Initialize()

				End If

			Else

				'THIS STATION CONFIGURATION DOES NOT EXIST. IGNORE
				Call StnComm.Dispose()

			End If

		Catch ex As Exception

			Logger.Log(RenleTro.Logger.LogLevel.Error, "Error introducing new station: {0}", New Object() {ex})

		End Try

	End Sub

#End Region

#Region "	Manager Station Lists"

	'PULL THE STATION LIST FROM THE DATABASE
	Protected Function InitializeAllStations() As Boolean

		Dim StnInfo As CabineTRACKHostLibrary.StationInfo
		Dim StnList As System.Collections.Generic.List(Of CabineTRACKHostLibrary.StationConfig)
		Dim StnConfig As CabineTRACKHostLibrary.StationConfig

		'ASSUME FAILURE
		Dim RetVal As Boolean = False

		Try

			'LOAD THE STATION LIST FROM THE DB
			StnList = DBManager.GetStationList
			If (StnList.Count > 0) Then

				' THE LIST IS REPLACED ONLY WHEN THE DATABASE RETURNS AT LEAST ONE STATION. AN
				' EMPTY RESULT KEEPS THE CURRENT LIST AND STILL REPORTS SUCCESS.
				mStnInfoList = New System.Collections.Generic.List(Of CabineTRACKHostLibrary.StationInfo)

				For Each StnConfig In StnList

					'ADD THEM TO THE LOCAL LIST
					StnInfo = New CabineTRACKHostLibrary.StationInfo(StnConfig)
					mStnInfoList.Add(StnInfo)
					RaiseEvent StationChanged(CabineTRACKHostLibrary.StationEventType.StationAdded, StnInfo)

				Next

				'RETURN SUCCESS
				RetVal = True

			Else

				'THERE ARE NO STATIONS TO LOAD
				RetVal = True

			End If

		Catch ex As System.Exception

			Logger.Log(RenleTro.Logger.LogLevel.Error, "Error getting list of stations: {0}", New Object() {ex})
			RetVal = False

		End Try

		'RETURN TO CALLER
		Return (RetVal)

	End Function

	'RESET THE STATION LIST TO MATCH THE DATABASE
	Protected Sub ResetAllStations()

		Dim StnList As System.Collections.Generic.List(Of CabineTRACKHostLibrary.StationConfig)
		Dim RemoveStationList As System.Collections.Generic.List(Of CabineTRACKHostLibrary.StationInfo)
		Dim NewStationInfo As CabineTRACKHostLibrary.StationInfo

		Try

			'LOAD THE STATION LIST FROM THE DB
			SyncLock (mStnInfoList)

				' THE DATABASE READ HAPPENS WHILE THE LIST IS LOCKED. LOOKUPS FROM ACCEPT
				' CALLBACKS AND STATION CLIENT EVENTS WAIT UNTIL THE WHOLE RECONCILE FINISHES.
				StnList = DBManager.GetStationList
				' RECONCILES IN THREE PASSES KEYED ON CLIENTACCT: UPDATE MATCHES, REMOVE ENTRIES
				' MISSING FROM THE DATABASE, THEN ADD NEW ONES. REMOVALS ARE COLLECTED FIRST
				' BECAUSE REMOVING FROM A LIST DURING FOR EACH THROWS INVALIDOPERATIONEXCEPTION.
				RemoveStationList = New System.Collections.Generic.List(Of CabineTRACKHostLibrary.StationInfo)

				'LOOK THROUGH THE CURRENT STATION LIST
				For Each StnInfo As CabineTRACKHostLibrary.StationInfo In mStnInfoList

					Dim StnFound As Boolean = False

					'LOOK THROUGH THE LATEST LIST
					For Each StnConfig As CabineTRACKHostLibrary.StationConfig In StnList

						'SEE IF THE CURRENT ENTRY IS IN THE NEW LIST
						If (StnConfig.ClientAcct = StnInfo.StnConfig.ClientAcct) Then

							' FIELDS ARE COPIED AND STATIONCHANGED IS RAISED ONLY WHEN COPYCONFIG
							' RETURNS TRUE. EITHER WAY THE ENTRY COUNTS AS FOUND AND IS KEPT.
							If (CabineTRACKHostLibrary.StationConfig.CopyConfig(StnConfig, StnInfo.StnConfig) = True) Then

								'UPDATE THE LOCAL STATION OBJECT
								StnInfo.StnConfig.Name = StnConfig.Name
								StnInfo.StnConfig.Description = StnConfig.Description
								StnInfo.StnConfig.StationAlias = StnConfig.StationAlias
								StnInfo.StnConfig.AlarmNotificationsActive = StnConfig.AlarmNotificationsActive
								StnInfo.StnConfig.DoNotMonitorAfterHours = StnConfig.DoNotMonitorAfterHours
								StnInfo.StnConfig.GroupName = StnConfig.GroupName
								StnInfo.StnConfig.TagActivityMin = StnConfig.TagActivityMin
								StnInfo.StnConfig.TagActivityMax = StnConfig.TagActivityMax
								StnInfo.StnConfig.TagActivityTimePeriod = StnConfig.TagActivityTimePeriod

								'UPDATE THE CONTROLLER OBJECT
								If (StnInfo.StnCtrl IsNot Nothing) Then
									Call StnInfo.StnCtrl.ConfigurationReplaced(StnInfo.StnConfig)
								End If

								'NOTIFY OBSERVERS OF THE STATION CHANGE
								RaiseEvent StationChanged(CabineTRACKHostLibrary.StationEventType.StationChanged, StnInfo)

							End If

							'DON'T LOOK FURTHER
							StnFound = True
							Exit For

						End If

					Next

					'CHECK THE FOUND FLAG
					If (StnFound = False) Then

						'MARK THIS ENTRY FOR REMOVAL
						RemoveStationList.Add(StnInfo)

					End If

				Next

				'REMOVE INVALID STATIONS FROM THE LOCAL LIST
				For Each StnInfo As CabineTRACKHostLibrary.StationInfo In RemoveStationList

					'REMOVE THIS ENTRY FROM THE LIST
					If (StnInfo.StnCtrl IsNot Nothing) Then
						' THE CONTROLLER IS TERMINATED AND DETACHED BEFORE THE ENTRY LEAVES THE
						' LIST, SO NO CONTROLLER IS LEFT RUNNING WITHOUT AN ENTRY.
						Call StnInfo.StnCtrl.Terminate()
						StnInfo.StnCtrl = Nothing
					End If
					mStnInfoList.Remove(StnInfo)
					RaiseEvent StationChanged(CabineTRACKHostLibrary.StationEventType.StationRemoved, StnInfo)

				Next

				'CHECK FOR NEW STATIONS
				For Each StnConfig As CabineTRACKHostLibrary.StationConfig In StnList

					'ASSUME FAILURE TO FIND A MATCH
					Dim StationFound As Boolean = False

					'FIND THE MATCHING STATION ENTRY
					For Each StnInfo As CabineTRACKHostLibrary.StationInfo In mStnInfoList

						'SEE IF THIS IS THE SAME STATION OBJECT
						If (StnConfig.ClientAcct = StnInfo.StnConfig.ClientAcct) Then
							' THIS PASS RUNS AFTER THE REMOVALS, SO EACH DATABASE ENTRY IS MATCHED
							' ONLY AGAINST STATIONS THAT WERE KEPT.
							StationFound = True
							Exit For
						End If

					Next

					'CHECK THE FOUND FLAG
					If (StationFound = False) Then

						'ADD THIS TO THE STATION LIST
						NewStationInfo = New CabineTRACKHostLibrary.StationInfo(StnConfig)
						mStnInfoList.Add(NewStationInfo)
						RaiseEvent StationChanged(CabineTRACKHostLibrary.StationEventType.StationAdded, NewStationInfo)

					End If

				Next

			End SyncLock

		Catch ex As System.Exception

			Logger.Log(RenleTro.Logger.LogLevel.Error, "Error checking for idle stations: {0}", New Object() {ex})

		End Try

	End Sub

	'STOP ALL THE STATION CONTROLLERS IN PREPARATION TO SHUT DOWN THE SERVICE
	Protected Sub CloseAllStations()

		Try

			SyncLock (mStnInfoList)

				For Each StnInfo As CabineTRACKHostLibrary.StationInfo In mStnInfoList

					If (StnInfo.StnCtrl IsNot Nothing) Then

						Logger.Log(RenleTro.Logger.LogLevel.Verbose, "Controller Disposed: {0}", _
							New Object() {StnInfo.StnCtrl.StationCode})
						' EACH STOP MAY WAIT UP TO TIMEOUT_MS (50 SECONDS) WHILE THE LIST IS
						' LOCKED. WITH THREE CONTROLLERS THIS CAN TAKE UP TO 150 SECONDS. STATIONS
						' WITHOUT A CONTROLLER ARE SKIPPED.
						StnInfo.StnCtrl.Stop(TIMEOUT_MS)

					End If

				Next

			End SyncLock

		Catch ex As System.Exception

			Logger.Log(RenleTro.Logger.LogLevel.Error, "Error closing stations: {0}", New Object() {ex})

		End Try

	End Sub

	'DROP ALL THE STATIONS IN PREPARATION TO SHUT DOWN THE SERVICE
	Protected Sub RemoveAllStations()

		SyncLock (mStnInfoList)

			'RAISE THE STATION REMOVE EVENT
			While (mStnInfoList.Count > 0)

				'REMOVE EACH STATION
				RaiseEvent StationChanged(CabineTRACKHostLibrary.StationEventType.StationRemoved, mStnInfoList(0))
				' THE EVENT IS RAISED BEFORE THE REMOVAL, SO LISTENERS STILL FIND THE STATION IN
				' THE LIST. REMOVING INDEX 0 EACH TIME EMPTIES THE LIST.
				mStnInfoList.RemoveAt(0)

			End While

		End SyncLock

	End Sub

#End Region

#Region "   Manager IV Utilities"

	'IDENTIFY A STATION BY IP ADDRESS
	Protected Function LookupStationByIPAddress(ByVal IPAdrs As String) As CabineTRACKHostLibrary.StationInfo

		Try

			'FORMAT THE ADDRESS
			Try

				IPAdrs = System.Net.IPAddress.Parse(IPAdrs).ToString()

			Catch ex As System.Exception

				IPAdrs = System.Net.IPAddress.None.ToString()

			End Try

			'SEE IF THE STATION IS KNOWN
			SyncLock (mStnInfoList)

				For Each StnInfo As CabineTRACKHostLibrary.StationInfo In mStnInfoList

					'SEE IF IT'S AN EXACT MATCH IP ADDRESS
					If (StnInfo.StnConfig.ClientAcct = IPAdrs) Then

						' RETURNING INSIDE SYNCLOCK STILL RELEASES THE LOCK.
						Return (StnInfo)

					End If

				Next

			End SyncLock

		Catch ex As System.Exception

			Logger.Log(RenleTro.Logger.LogLevel.Error, "Error looking up station by address: {0}", New Object() {ex})

		End Try

		'NOPE, NOT A KNOWN STATION
		Return Nothing

	End Function

#End Region

#Region "   Manager IV Message Processing: Station Events"

	''' <summary>
	''' DISPATCHES BY RUNTIME TYPE. ANY OTHER TYPE IS LOGGED AS UNKNOWN, AND NOTHING IS PASSED ON
	''' FOR IT.
	''' </summary>
	Protected Sub OnDataPacketReceived(ByVal DataPkt As Object)

		If (DataPkt IsNot Nothing) Then

			Try

				If (TypeOf DataPkt Is TagObservation) Then

					OnTagObservation(CType(DataPkt, TagObservation))

				ElseIf (TypeOf DataPkt Is CabineTRACKHostLibrary.StationStatusEvent) Then

					OnStationStatusEvent(CType(DataPkt, CabineTRACKHostLibrary.StationStatusEvent))

				Else

					OnUnknownDataPacket(DataPkt)

				End If

			Catch ex As Exception

				Logger.Log(RenleTro.Logger.LogLevel.Error, "Error dispatching data to station: {0}", New Object() {ex})

			End Try

		End If

	End Sub

	Protected Sub OnTagObservation(ByVal TagObs As TagObservation)

		If (TagObs IsNot Nothing) Then

			'TAKE NO LOCKS. JURISDICTION OVER TAGOBSERVATION BELONGS TO THE STATION CONTROLLER

			Try

				'SPECIAL LOGGING HANDLING
				Call LogTagObservation(TagObs)

				'SIGNAL THE DATABASE MANAGER
				mRFIDExportDBMgr.SetNewObservationsAvailable()

			Catch ex As Exception

				Logger.Log(RenleTro.Logger.LogLevel.Error, "Error saving record to external database: {0}", New Object() {ex})

			End Try

		End If

	End Sub


    ''' <summary>
    ''' REACHED FROM THE DATA QUEUE AND FROM ONSTATIONSTATUSUPDATE. STATUS EVENTS FOR UNKNOWN
    ''' STATIONS ARE IGNORED.
    ''' </summary>
    Protected Sub OnStationStatusEvent(ByVal StnStatusEvent As CabineTRACKHostLibrary.StationStatusEvent)

        Dim StnInfo As CabineTRACKHostLibrary.StationInfo

        If (StnStatusEvent IsNot Nothing) Then

			Try

				'GET THE STATION RECORD
				StnInfo = LookupStationByIPAddress(StnStatusEvent.StnConfig.ClientAcct)
				If (StnInfo IsNot Nothing) Then

					'UPDATE THE STATION STATUS AND LOG THE CHANGES
					StnInfo.StnStatus = StnStatusEvent.NewStatus
					LogStationStatusEvent(StnStatusEvent)

					'NOTIFY OBSERVERS OF STATUS CHANGES
					If (StnStatusEvent.IsEnabledChanged Or StnStatusEvent.IsRunningChanged Or StnStatusEvent.ReaderOnLineChanged) Then
						RaiseEvent StationChanged(CabineTRACKHostLibrary.StationEventType.StationStatusChanged, StnInfo)
					End If

					'NOTIFY OBSERVERS OF ONLINE CHANGES
					If (StnStatusEvent.IsOnLineChanged) Then
						RaiseEvent StationChanged(CabineTRACKHostLibrary.StationEventType.StationOnLineChanged, StnInfo)
					End If

					'SEND THE STATUS CHANGE NOTIFICATION
					SendStatusChangedEmail(StnStatusEvent)

				End If

			Catch ex As System.Exception

				Logger.Log(RenleTro.Logger.LogLevel.Error, "Error saving system status to database: {0}", New Object() {ex})

			End Try

		End If

    End Sub

	Protected Sub OnUnknownDataPacket(ByVal DataPkt As Object)

		Dim PktText As String

		If (DataPkt IsNot Nothing) Then

			Try

				'LOG A SHORTENED DESCRIPTION OF THE PACKET
				PktText = DataPkt.ToString()
				' ONLY THE FIRST 256 CHARACTERS ARE LOGGED.
				If (PktText.Length > 256) Then
					PktText = PktText.Substring(0, 256)
				End If
				Logger.Log(RenleTro.Logger.LogLevel.Warning, "Unknown data packet received: {0}", New Object() {PktText})

			Catch ex As Exception

				Logger.Log(RenleTro.Logger.LogLevel.Error, "Error processing unknown data packet: {0}", New Object() {ex})

			End Try

		End If

	End Sub

	Protected Sub LogStationStatusEvent(ByVal StnStatusEvent As CabineTRACKHostLibrary.StationStatusEvent)

		Dim Message As String

		If (StnStatusEvent.IsOnLineChanged) Then
			If (StnStatusEvent.NewStatus.IsOnLine = True) Then
				Message = String.Format("Station {0} is now On-Line", StnStatusEvent.StnConfig.Name)
			Else
				Message = String.Format("Station {0} is now Off-Line", StnStatusEvent.StnConfig.Name)
			End If
			Logger.Log(RenleTro.Logger.LogLevel.Info, Message, New Object() {})
		End If

		If (StnStatusEvent.IsEnabledChanged) Then
			If (StnStatusEvent.NewStatus.IsEnabled = True) Then
				Message = String.Format("Monitoring at Station {0} is now enabled", StnStatusEvent.StnConfig.Name)
			Else
				Message = String.Format("Monitoring at Station {0} is now disabled", StnStatusEvent.StnConfig.Name)
			End If
			Logger.Log(RenleTro.Logger.LogLevel.Info, Message, New Object() {})
		End If

		If (StnStatusEvent.IsRunningChanged) Then
			If (StnStatusEvent.NewStatus.IsRunning = True) Then
				Message = String.Format("Monitoring at Station {0} is now running", StnStatusEvent.StnConfig.Name)
			Else
				Message = String.Format("Monitoring at Station {0} is now stopped", StnStatusEvent.StnConfig.Name)
			End If
			Logger.Log(RenleTro.Logger.LogLevel.Info, Message, New Object() {})
		End If

		If (StnStatusEvent.ReaderOnLineChanged) Then
			If (StnStatusEvent.NewStatus.ReaderIsOnLine = True) Then
				Message = String.Format("RFID Reader Connection at Station {0} is now established", StnStatusEvent.StnConfig.Name)
			Else
				Message = String.Format("RFID Reader Connection at Station {0} is now disconnected", StnStatusEvent.StnConfig.Name)
			End If
			Logger.Log(RenleTro.Logger.LogLevel.Info, Message, New Object() {})
		End If

	End Sub

	Protected Sub SendStatusChangedEmail(ByVal StnStatusEvent As CabineTRACKHostLibrary.StationStatusEvent)

	End Sub

	Protected Sub OnStationStatusUpdate(ByVal StnInfo As CabineTRACKHostLibrary.StationInfo, ByVal NewStnStatus As CabineTRACKHostLibrary.StationStatus)

		Dim StatusChange As CabineTRACKHostLibrary.StationStatusEvent

		' THE STATUS EVENT IS BUILT BEFORE COPYFROM OVERWRITES THE STORED STATUS, SO IT RECEIVES
		' THE OLD STATUS AS WELL AS THE NEW ONE. THE STORED STATUS IS UPDATED WHETHER OR NOT
		' ANYTHING CHANGED.
		If (NewStnStatus IsNot Nothing) Then

			'CREATE A STATUS EVENT 
			StatusChange = New CabineTRACKHostLibrary.StationStatusEvent(StnInfo.StnConfig, StnInfo.StnStatus, NewStnStatus)

			'UPDATE THE BASE STATION OBJECT STATUS
			StnInfo.StnStatus.CopyFrom(NewStnStatus)

			'PROCESS THE STATUS CHANGE
			If (StatusChange.HadChanges) Then
				OnStationStatusEvent(StatusChange)
			End If

		End If

    End Sub

#End Region

#Region "   Manager IV Message Processing: Station Client Events"

	Private Sub OnStationAWC_ClientStatusUpdated(ByVal ClientId As String, ByVal TimeSinceLastPoll As TimeSpan, ByVal IsEnabled As Boolean, ByVal IsRunning As Boolean, ByVal ReaderIsOnLine As Boolean, ByVal FriendlyName As String, ByVal StationAlias As String)

		Dim StnInfo As CabineTRACKHostLibrary.StationInfo

		'LOOK UP THE STATION INFO FOR THE CONNECTION
		StnInfo = LookupStationByIPAddress(ClientId)
		If (StnInfo IsNot Nothing) Then

			StnInfo.SetAccessFlag("OnStationStatusUpdate")

			'CLIENT STATUS UPDATE EVENT
			Dim NewStatus As New CabineTRACKHostLibrary.StationStatus(TimeSinceLastPoll, IsEnabled, IsRunning, ReaderIsOnLine, FriendlyName, StationAlias)
			OnStationStatusUpdate(StnInfo, NewStatus)

		End If

	End Sub

	Private Sub OnStationAWC_ClientTagObsReceived(ByVal ClientId As String, ByVal RFTag As RenleTro.CabineTRACK.AWC.TagObservation)

		Dim StnInfo As CabineTRACKHostLibrary.StationInfo

		'LOOK UP THE STATION INFO FOR THE CONNECTION
		StnInfo = LookupStationByIPAddress(ClientId)
		If (StnInfo IsNot Nothing) Then

			StnInfo.SetAccessFlag("OnStationTagObsReceived")

		End If

	End Sub

	Private Sub OnStationAWC_ClientConnectionChange(ByVal ClientId As String, ByVal IsConnecting As Boolean)

		Dim StnInfo As CabineTRACKHostLibrary.StationInfo

		'LOOK UP THE STATION INFO FOR THE CONNECTION
		StnInfo = LookupStationByIPAddress(ClientId)
		If (StnInfo IsNot Nothing) Then

			If (IsConnecting) Then

				'NOTE NEW CLIENT CONNECTED
				StnInfo.ResetStatus()
				' SETTING ISONLINE AFTER RESETSTATUS LEAVES IT TRUE, WHATEVER THE RESET DID.
				StnInfo.StnStatus.IsOnLine = True

			Else

				'NOTE CLIENT DISCONNECTED
				StnInfo.SetNotOnLine()
				StnInfo.StnStatus.IsOnLine = False

			End If

			'KICK AN EVENT NOTIFICATION
			RaiseEvent StationChanged(CabineTRACKHostLibrary.StationEventType.StationChanged, StnInfo)

		End If

	End Sub

	Private Sub OnStationAWC_DuplicateTagProduced(ByVal ClientId As String, ByVal RFTag As RenleTro.CabineTRACK.AWC.TagObservation)

		Logger.Log(RenleTro.Logger.LogLevel.Verbose, "Potential duplicate tag: {0}: {1}", New Object() {ClientId, RFTag.ToString})
		' FORWARDS A DUPLICATE REPORTED BY THE STATION CLIENT TO THE SAME EVENT THAT
		' LOGTAGOBSERVATION RAISES.
		RaiseEvent DuplicateTagProduced(RFTag)

	End Sub

#End Region

#Region "   Manager IV Message Processing: Station Time Management"

    Protected Sub CheckForIdleStations()

		Dim TimeNow As DateTime
		Dim TimeLastConnected As DateTime

		Try

			'CHECK FOR IDLE STATIONS
			TimeNow = DateTime.Now
			' IDLE MEANS NO TRANSMISSION FOR AN HOUR. AT 10:30 THE CUTOFF IS 09:30, SO A
			' LASTTXTIME OF 09:30 OR EARLIER IS MARKED OFF-LINE. THIS CHECK RUNS EVERY MINUTE, BUT
			' ONSTATIONSTATUSEVENT ONLY FIRES WHEN THE STATUS REALLY CHANGES.
			TimeLastConnected = TimeNow.AddHours(-1)

			'CHECK EACH STATION SEPARATELY
			SyncLock (mStnInfoList)

				For Each StnInfo As CabineTRACKHostLibrary.StationInfo In mStnInfoList

					'CHECK FOR A NEW MESSAGE FROM A STATION
					If (StnInfo.StnCtrl Is Nothing) Then
						' ONLY STATIONS WITHOUT A CONTROLLER ARE CHECKED. DATETIME.MINVALUE MEANS
						' THE STATION NEVER TRANSMITTED, SO IT IS SKIPPED.
						If (StnInfo.LastTxTime <> DateTime.MinValue) Then
							If (DateTime.Compare(StnInfo.LastTxTime, TimeLastConnected) <= 0) Then

								Dim StnStatus As New CabineTRACKHostLibrary.StationStatus

								' A SEPARATE STATUS OBJECT IS BUILT SO THE STORED STATUS IS STILL
								' UNCHANGED WHEN ONSTATIONSTATUSUPDATE COMPARES OLD AND NEW.
								StnStatus.CopyFrom(StnInfo.StnStatus)
								StnStatus.IsOnLine = False
								OnStationStatusUpdate(StnInfo, StnStatus)

							End If
						End If
					End If

				Next

			End SyncLock

		Catch ex As System.Exception

			Logger.Log(RenleTro.Logger.LogLevel.Error, "Error checking for idle stations: {0}", New Object() {ex})

		End Try

	End Sub

#End Region

#Region "   Manager IV Message Processing: Station Handling"

#Region "    Data Logging Routines"

	'LOG A TAG OBSERVATION EVENT
	Protected Sub LogTagObservation(ByVal TagObs As TagObservation)

		If (TagObs IsNot Nothing) Then

			Try

				'QUICK CHECK UP FRONT
				If (TagObs.ObsType = TagObservation.ObservationType.Sensed) Then

                    'CHECK FOR A DUPLICATE TAG
                    If (CabineTRACKData.StationTagManager.AddEntry(TagObs.EpcString)) Then
                        Logger.Log(RenleTro.Logger.LogLevel.Warning, "Duplicate tag {0}", New Object() {TagObs.ToString})
                        RaiseEvent DuplicateTagProduced(TagObs)
                    End If

                End If

				'RECORD THE OBSERVATION
				Call CabineTRACKData.StationTagManager.AddObservation(TagObs)

			Catch ex As System.Exception

				Logger.Log(RenleTro.Logger.LogLevel.Error, "Error logging received tag: {0}", New Object() {ex})

			End Try

		End If

	End Sub

	'LEGACY - CONVERT AN OBSERVATION TYPE TO A DATABASE RECORD TYPE
	<System.Obsolete("Redundant Function: TagObservation.ObsTypeAsChar()")> _
	Protected Function ConvertObsTypeToRecordType(ByVal ObsType As TagObservation.ObservationType) As String

		' DISCONNECTED MAPS TO TWO CHARACTERS ("DN") AND NONE MAPS TO AN EMPTY STRING. ANY VALUE
		' NOT LISTED IS TREATED AS SENSED.
		Select Case (ObsType)

			Case TagObservation.ObservationType.Sensed
				Return ("S")
			Case TagObservation.ObservationType.EnteredRange
				Return ("E")
			Case TagObservation.ObservationType.ExitedRange
				Return ("X")
			Case TagObservation.ObservationType.Disabled
				Return ("D")
			Case TagObservation.ObservationType.Malfunction
				Return ("M")
			Case TagObservation.ObservationType.Connected
				Return ("N")
			Case TagObservation.ObservationType.Disconnected
				Return ("DN")
			Case TagObservation.ObservationType.Unknown
				Return ("U")
			Case TagObservation.ObservationType.None
				Return ("")
			Case Else
				Return ("S")

		End Select

	End Function

	'REALTIME DATABASE MAINTENANCE
	Private Function UpdateTimeSpan(ByVal TagCode As String, ByVal DBManager As RenleTro.Data.SqlConnectionManager, ByVal dataStatement As String, ByRef WasConnected As Boolean, ByRef LastConnectTime As DateTime) As Boolean

		Dim UpdateResult As Boolean

		If (DBManager.IsConnected = False) Then

			'LOG THE CONNECTION ATTEMPT
			If (WasConnected) Then
				Logger.Log(RenleTro.Logger.LogLevel.Verbose, "Attempt Connection to Database: {0}", New Object() {TagCode})
			End If

			Dim TimeNow As DateTime = DateTime.Now
			Dim TimeSinceReconnect As TimeSpan = TimeNow.Subtract(LastConnectTime)
			' RECONNECT ATTEMPTS ARE SPACED BY DATABASERECONNECTTIMEINMINUTES. WITH A 5 MINUTE
			' SETTING AND A LAST ATTEMPT AT 10:00, THE NEXT ATTEMPT IS AFTER 10:05.
			' LASTCONNECTTIME IS RESET AFTER EVERY ATTEMPT.
			If (TimeSinceReconnect.TotalMinutes > CabineTRACKData.DataBaseReconnectTimeInMinutes) Then

				'CALL THE DATABASE 
				Call DBManager.setParameterValue(dataStatement, 0)
				Dim IsNowConnected As Boolean = DBManager.IsConnected

				'MANAGE THE CONNECTION LOG
				If (WasConnected) Then

					If (IsNowConnected) Then
						Logger.Log(RenleTro.Logger.LogLevel.Warning, "Database connection {0} is back on line.", New Object() {TagCode})
					Else
						Logger.Log(RenleTro.Logger.LogLevel.Warning, "Database connection {0} has gone off line.", New Object() {TagCode})
					End If

				End If

				'SET THE NEW CONNECTION STATUS
				WasConnected = IsNowConnected
				LastConnectTime = DateTime.Now

			End If

		Else

			'THE CONNECTION IS UP
			WasConnected = True

		End If

		Return (UpdateResult)

	End Function

#End Region

#Region "    Station Status Handling"

	'EVENT HANDLER
	Private Sub mCheckForIdleStationsTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)

		mCheckForIdleStationsEvent.Set()

	End Sub

#End Region

#End Region

End Class
