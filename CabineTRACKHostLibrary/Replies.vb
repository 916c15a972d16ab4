''' <summary>
''' What the host answers a station with.
''' </summary>
Public Enum ErrorCode
    ''' <summary>
    ''' Values run in declaration order: NoError 0, Failed 1, and so on up to
    ''' Glaze_Pallet_List_Failed 7. IsOkay tests only NoError, so every other value counts as
    ''' failure.
    ''' </summary>
    NoError = 0
    Failed
    Station_IP_Was_Never_Set_By_Client
    Station_Record_Does_Not_Exist
    Client_Duplicate_Tag
    Failed_Add_Tag_Record
    Glaze_Pallet_List_Cannot_Connect
    Glaze_Pallet_List_Failed
End Enum

''' <summary>
''' StationPrefix, a name and Doesnt_Exist join into one text. Example: "Station " &amp; "Press1"
''' &amp; " does not exist." reads "Station Press1 does not exist."
''' </summary>
Public NotInheritable Class ErrorMessage
    Public Const Success As String = "Success"
    Public Const Station_IP_Was_Never_Set_By_Client As String = "The station's address was never set."
    Public Const StationPrefix As String = "Station "
    Public Const Doesnt_Exist As String = " does not exist."
    Public Const Failed_To_Allocate_Duplicate As String = "The tag is already allocated; a duplicate was produced."
    Public Const Failed_To_Log_Tag_Record As String = "The tag record could not be saved."
    Public Const CouldNotConnectToSevfloor As String = "Could not connect to the production floor database."
End Class

''' <summary>The first version's reply.</summary>
Public Class StationReply
    ''' <summary>
    ''' Nothing is defaulted: a new reply has IsError False, and CurrentTime is Date.MinValue until
    ''' set.
    ''' </summary>
    Public Property IsError As Boolean
    Public Property ErrorMsg As String
    Public Property CurrentTime As Date
    Public Property StationName As String
    Public Property StationDescription As String
    Public Property StationIPAddress As String
    Public Property StationAlias As String
End Class

Public Class StationReply_v2
    ''' <summary>
    ''' Because the default is NoError, a new reply already counts as okay, with ErrMsg Nothing
    ''' until Success or Reply sets it.
    ''' </summary>
    Public Property ErrCode As ErrorCode = ErrorCode.NoError
    Public Property ErrMsg As String
    Public Property CurrentTime As Date

    Public ReadOnly Property IsOkay As Boolean
        Get
            Return ErrCode = ErrorCode.NoError
        End Get
    End Property

    ''' <summary>
    ''' Sets the code and text together; CurrentTime is left as it was.
    ''' </summary>
    Public Sub Reply(Code As ErrorCode, Msg As String)
        ErrCode = Code
        ErrMsg = Msg
    End Sub

    Public Sub Success()
        Reply(ErrorCode.NoError, ErrorMessage.Success)
    End Sub
End Class

''' <summary>
''' StationId is UInteger like StationConfig.StationId, where 0 is
''' StationConfig.StationDoesNotExist.
''' </summary>
Public Class StationLogOnReply
    Inherits StationReply_v2

    Public Property Name As String
    Public Property Description As String
    Public Property IPAddress As String
    Public Property StationAlias As String
    Public Property StationId As UInteger
    Public Property PlantCode As Integer
End Class

Public Class ClientStatus
    Public Property UpTime As TimeSpan
    Public Property IsEnabled As Boolean
    Public Property IsRunning As Boolean
    Public Property ReaderOnLine As Boolean
    Public Property SoftwareVersion As String
    Public Property FirmwareVersion As String

    ''' <summary>
    ''' Builds the second-version status from the first version's four arguments; SoftwareVersion
    ''' and FirmwareVersion stay Nothing.
    ''' </summary>
    Public Shared Function NewClientStatus(UpTime As TimeSpan, IsEnabled As Boolean, IsRunning As Boolean, ReaderOnLine As Boolean) As ClientStatus
        Return New ClientStatus With {.UpTime = UpTime, .IsEnabled = IsEnabled, .IsRunning = IsRunning, .ReaderOnLine = ReaderOnLine}
    End Function
End Class

Public Class RFIDItemBaseRecord
    Public Property ItemBase As String
    Public Property Description As String
    Public Property Length As Decimal
    Public Property Width As Decimal
    Public Property Thickness As Decimal
    Public Property Species As String
    Public Property SpeciesCharacteristic As String
    Public Property ExteriorColor As String
    Public Property FinishingCharacteristic As String
    Public Property Style As String
    Public Property InsertProfile As String
    Public Property InsertCharacteristic As String
    Public Property InsertLength As Decimal
    Public Property InsertWidth As Decimal
    Public Property InsertThickness As Decimal
    Public Property ProductGroup As String
    Public Property SubType1 As String
    Public Property PickLocation As String
End Class

Public Class ItemBaseTable
    ''' <summary>
    ''' The list is created with the object, so a new table starts empty rather than Nothing.
    ''' </summary>
    Public Property ItemBaseMasterList As New List(Of RFIDItemBaseRecord)
End Class

Public Class GlazePalletItemRecord
    ''' <summary>
    ''' Each constant is spelled like the property it fills.
    ''' </summary>
    Public Const FldPalletID As String = "PalletID"
    Public Const FldColor As String = "Color"
    Public Const FldOrderNo As String = "OrderNo"
    Public Const FldQuantity As String = "Quantity"
    Public Const FldParentItemBase As String = "ParentItemBase"
    Public Const FldModularDetailCharacteristics As String = "ModularDetailCharacteristics"
    Public Const FldProcessCode As String = "ProcessCode"

    Public Property PalletID As String
    Public Property ItemBase As String
    Public Property Color As String
    Public Property OrderNo As String
    Public Property Quantity As Integer
    Public Property ParentItemBase As String
    Public Property Length As Decimal
    Public Property Width As Decimal
    Public Property Style As String
    Public Property ProductGroup As String
    Public Property ModularDetailCharacteristics As String
    ''' <summary>
    ''' A Byte holds 0 to 255.
    ''' </summary>
    Public Property ProcessCode As Byte
End Class

Public Class GlazePalletListResponse
    Inherits StationReply_v2

    ''' <summary>
    ''' Created with the response, so a reply with an error still carries an empty list.
    ''' </summary>
    Public Property GlazePalletList As New List(Of GlazePalletItemRecord)
End Class

Public NotInheritable Class ReplyFactory
    ''' <summary>
    ''' CurrentTime stays Date.MinValue. A reply made with NoError counts as okay whatever Msg says.
    ''' </summary>
    Public Shared Function NewStationReply_v2(Code As ErrorCode, Msg As String) As StationReply_v2
        Return New StationReply_v2 With {.ErrCode = Code, .ErrMsg = Msg}
    End Function

    Public Shared Function NewStationLogOnReply(Code As ErrorCode, Msg As String) As StationLogOnReply
        Return New StationLogOnReply With {.ErrCode = Code, .ErrMsg = Msg}
    End Function

    Public Shared Function NewGlazePalletItemListResponse(Code As ErrorCode, Msg As String) As GlazePalletListResponse
        Return New GlazePalletListResponse With {.ErrCode = Code, .ErrMsg = Msg}
    End Function
End Class

Public NotInheritable Class MultiReaderFactory
    ''' <summary>A first-version reply that reports the given error.</summary>
    Public Shared Function NewStationReply(ErrorMsg As String) As StationReply
        ' Only IsError and ErrorMsg are set; CurrentTime stays Date.MinValue and the station
        ' fields stay Nothing.
        Return New StationReply With {.IsError = True, .ErrorMsg = ErrorMsg}
    End Function
End Class
