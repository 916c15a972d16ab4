Imports System.Data
Imports System.Data.SqlClient
Imports RenleTro.CabineTRACK.AWC

''' <summary>
''' CHNNUM_COMM is the only member; it numbers the channel of a station's messages.
''' </summary>
Public NotInheritable Class AppConst
    ''' <summary>The session channel that carries a station's messages.</summary>
    Public Const CHNNUM_COMM As Integer = 1
End Class

''' <summary>Item base procedures and their columns.</summary>
Public NotInheritable Class RFIDConstants
    ''' <summary>
    ''' The field-name constants below are spelled like the RFIDItemBaseRecord properties they fill,
    ''' one for one.
    ''' </summary>
    Public Const ProcNameGetItemBaseRecord As String = "spGetItemBaseRecord"
    Public Const ProcNameGetItemBaseTable As String = "spGetItemBaseTable"
    Public Const NtItemBaseRecFldItemBase As String = "ItemBase"
    Public Const NtItemBaseRecFldDescription As String = "Description"
    Public Const NtItemBaseRecFldLength As String = "Length"
    Public Const NtItemBaseRecFldWidth As String = "Width"
    Public Const NtItemBaseRecFldThickness As String = "Thickness"
    Public Const NtItemBaseRecFldSpecies As String = "Species"
    Public Const NtItemBaseRecFldSpeciesCharacteristic As String = "SpeciesCharacteristic"
    Public Const NtItemBaseRecFldExteriorColor As String = "ExteriorColor"
    Public Const NtItemBaseRecFldFinishingCharacteristic As String = "FinishingCharacteristic"
    Public Const NtItemBaseRecFldStyle As String = "Style"
    Public Const NtItemBaseRecFldInsertProfile As String = "InsertProfile"
    Public Const NtItemBaseRecFldInsertCharacteristic As String = "InsertCharacteristic"
    Public Const NtItemBaseRecFldInsertLength As String = "InsertLength"
    Public Const NtItemBaseRecFldInsertWidth As String = "InsertWidth"
    Public Const NtItemBaseRecFldInsertThickness As String = "InsertThickness"
    Public Const NtItemBaseRecFldProductGroup As String = "ProductGroup"
    Public Const NtItemBaseRecFldSubType1 As String = "SubType1"
    Public Const NtItemBaseRecFldPickLocation As String = "PickLocation"
End Class

''' <summary>Station configuration columns.</summary>
Public NotInheritable Class CustomConstants
    ''' <summary>
    ''' Column names differ from StationConfig's property names in places: StationName fills Name,
    ''' IPAddress fills StationIpAddress, and DoNotMonitorAfterHours matches its property.
    ''' </summary>
    Public Const NtStationConfigFldName As String = "StationName"
    Public Const NtStationConfigFldDescription As String = "Description"
    Public Const NtStationConfigFldIPAddress As String = "IPAddress"
    Public Const NtStationConfigFldLocationID As String = "LocationID"
    Public Const NtStationConfigFldStationID As String = "StationID"
    Public Const NtStationConfigFldStationAlias As String = "StationAlias"
    Public Const NtStationConfigFldAlarmNotificationsActive As String = "AlarmNotificationsActive"
    Public Const NtStationConfigFldDoNotMonitorAfterHr As String = "DoNotMonitorAfterHours"
    Public Const NtStationConfigFldGroupName As String = "GroupName"
    Public Const NtStationConfigFldTagActivityMin As String = "TagActivityMin"
    Public Const NtStationConfigFldTagActivityMax As String = "TagActivityMax"
    Public Const NtStationConfigFldTagActivityTimePeriod As String = "TagActivityTimePeriod"
End Class

''' <summary>
''' Reads values that may be Nothing or DBNull, which give the type's default. A value that does not
''' convert throws, or with chkForgiving gives the default.
''' </summary>
Public Module ValueHelper

    ''' <summary>
    ''' Return Nothing in a generic function yields T's default: 0 for numbers, False for Boolean,
    ''' Nothing for String. The exception filter runs before unwinding, so without chkForgiving the
    ''' conversion's own exception reaches the caller unchanged. Example: GetInt(DBNull.Value) gives
    ''' 0; GetInt("abc") throws FormatException; GetInt("abc", True) gives 0.
    ''' </summary>
    Private Function Coerce(Of T)(Value As Object, chkForgiving As Boolean, Conv As Func(Of Object, T)) As T
        If Value Is Nothing OrElse IsDBNull(Value) Then Return Nothing
        Try
            Return Conv(Value)
        Catch ex As Exception When chkForgiving
            Return Nothing
        End Try
    End Function

    Public Function GetString(Value As Object, Optional chkForgiving As Boolean = False) As String
        Return Coerce(Value, chkForgiving, Function(v) System.Convert.ToString(v))
    End Function

    ''' <summary>
    ''' A string parses under the current culture, so "1,5" may read as 1.5 or as 15 depending on
    ''' the machine.
    ''' </summary>
    Public Function GetDecimal(Value As Object, Optional chkForgiving As Boolean = False) As Decimal
        Return Coerce(Value, chkForgiving, Function(v) System.Convert.ToDecimal(v))
    End Function

    ''' <summary>
    ''' From a string only "True" or "False" (any case) convert, so "1" throws or, when forgiving,
    ''' gives False. A number converts by zero test: 1 gives True, 0 gives False.
    ''' </summary>
    Public Function GetBoolean(Value As Object, Optional chkForgiving As Boolean = False) As Boolean
        Return Coerce(Value, chkForgiving, Function(v) System.Convert.ToBoolean(v))
    End Function

    ''' <summary>
    ''' Out of range throws OverflowException: 256 or -1 fails. When forgiving the result is 0,
    ''' which cannot be told from a real 0.
    ''' </summary>
    Public Function GetByte(Value As Object, Optional chkForgiving As Boolean = False) As Byte
        Return Coerce(Value, chkForgiving, Function(v) System.Convert.ToByte(v))
    End Function

    ''' <summary>
    ''' Range 0 to 65535; -1 overflows.
    ''' </summary>
    Public Function GetUShort(Value As Object, Optional chkForgiving As Boolean = False) As UShort
        Return Coerce(Value, chkForgiving, Function(v) System.Convert.ToUInt16(v))
    End Function

    Public Function GetInt(Value As Object, Optional chkForgiving As Boolean = False) As Integer
        Return Coerce(Value, chkForgiving, Function(v) System.Convert.ToInt32(v))
    End Function

    ''' <summary>
    ''' Range 0 to 4294967295; negative values overflow.
    ''' </summary>
    Public Function GetUInt(Value As Object, Optional chkForgiving As Boolean = False) As UInteger
        Return Coerce(Value, chkForgiving, Function(v) System.Convert.ToUInt32(v))
    End Function

    ''' <summary>A tag gives its unique id; a 64-bit unsigned id goes bit for bit, so one with its top bit set fits too.</summary>
    Public Function GetLong(Value As Object, Optional chkForgiving As Boolean = False) As Long
        ' The tag is unwrapped first so that its id, if it is a ULong, then takes the bit-for-bit
        ' path on the next line.
        If TypeOf Value Is IAWCTag Then Value = DirectCast(Value, IAWCTag).UniqueId
        ' Convert.ToInt64 on a ULong above Long.MaxValue overflows, so the bytes are reinterpreted
        ' instead. Example: &HFFFFFFFFFFFFFFFF becomes -1, and 2^63 becomes Long.MinValue.
        If TypeOf Value Is ULong Then Value = BitConverter.ToInt64(BitConverter.GetBytes(CULng(Value)), 0)
        Return Coerce(Value, chkForgiving, Function(v) System.Convert.ToInt64(v))
    End Function

End Module

''' <summary>
''' Procedure and parameter names of the station contract, and the parameters it builds. Nothing
''' and DBNull go as NULL; a value that does not convert throws, or with chkForgiving goes as NULL.
''' </summary>
Public Module CabTrackFactory

    ''' <summary>
    ''' A format string with one placeholder, {0}, for the exception text.
    ''' </summary>
    Public Const PROCESSING_EXCEPTION_OCCURED_F1 As String = "Processing exception occurred: {0}"

    Public Const ProcNameAddTagObservation As String = "spAddTagObservation"
    Public Const ProcNameAllocateDuplicateTag As String = "spAllocateDuplicateTag"
    Public Const ProcNameFindAllAwcCodeFlags As String = "spFindAllAwcCodeFlags"
    Public Const ProcNameGetStationConfigFromStationNameOrFqdn As String = "spGetStationConfigFromStationNameOrFqdn"
    Public Const ProcNameGlazePalletGet As String = "spGlazePalletGet"

    Public Const ParamSizeStationName As Integer = 100
    Public Const ParamNameRFIDHostStationData As String = "@StationNameOrFqdn"
    Public Const ParamPalletID As String = "@PalletID"
    Public Const ParamNameObsTime As String = "@ObsTime"
    Public Const ParamNameObsType As String = "@ObsType"
    Public Const ParamNameTagUniqueId As String = "@TagUniqueId"
    Public Const ParamNameEnvironmentID As String = "@EnvironmentID"
    Public Const ParamNameTagEnvironmentID As String = "@TagEnvironmentID"
    Public Const ParamNamePollingProfileID As String = "@PollingProfileID"
    Public Const ParamNameTagAFI As String = "@TagAFI"
    Public Const ParamNameTagPartNo As String = "@TagPartNo"
    Public Const ParamNameTagSerialNo As String = "@TagSerialNo"
    Public Const ParamNameTagPaletteSize As String = "@TagPaletteSize"
    Public Const ParamNameTagDSFID As String = "@TagDSFID"
    Public Const ParamNameTagMfdID As String = "@TagMfdID"
    Public Const ParamNameReaderName As String = "@ReaderName"
    Public Const ParamNameReaderId As String = "@ReaderId"
    Public Const ParamNameAntenna As String = "@Antenna"
    Public Const ParamNameLocation As String = "@Location"
    Public Const ParamNameUserId As String = "@UserId"
    Public Const ParamNameLocationCode As String = "@LocationCode"
    Public Const ParamNameDefectCode As String = "@DefectCode"
    Public Const ParamNameComment As String = "@Comment"
    Public Const ParamNameProviderBasedScrap As String = "@ProviderBasedScrap"
    Public Const ParamNameGroupId As String = "@GroupId"
    Public Const ParamNameCode3 As String = "@Code3"
    Public Const ParamNameCode4 As String = "@Code4"
    Public Const ParamNameAwcCodeFlags As String = "@AwcCodeFlags"

    ''' <summary>
    ''' The SqlDbType is fixed here, so the server type does not follow the .NET type of Value.
    ''' Unlike ValueHelper, Nothing, DBNull or, when forgiving, a failed conversion are sent as NULL
    ''' rather than a default. No Size is set.
    ''' </summary>
    Private Function MakeParam(Name As String, Type As SqlDbType, Value As Object, chkForgiving As Boolean, Conv As Func(Of Object, Object)) As SqlParameter
        Dim Param As New SqlParameter(Name, Type)
        If Value Is Nothing OrElse IsDBNull(Value) Then
            Param.Value = DBNull.Value
        Else
            Try
                Param.Value = Conv(Value)
            Catch ex As Exception When chkForgiving
                Param.Value = DBNull.Value
            End Try
        End If
        Return Param
    End Function

    Public Function GetNVarCharParam(Name As String, Value As Object, Optional chkForgiving As Boolean = False) As SqlParameter
        Return MakeParam(Name, SqlDbType.NVarChar, Value, chkForgiving, Function(v) System.Convert.ToString(v))
    End Function

    ''' <summary>
    ''' As with GetBoolean, the string "1" does not convert; when forgiving it is sent as NULL.
    ''' </summary>
    Public Function GetBooleanParam(Name As String, Value As Object, Optional chkForgiving As Boolean = False) As SqlParameter
        Return MakeParam(Name, SqlDbType.Bit, Value, chkForgiving, Function(v) System.Convert.ToBoolean(v))
    End Function

    Public Function GetTinyIntParam(Name As String, Value As Object, Optional chkForgiving As Boolean = False) As SqlParameter
        Return MakeParam(Name, SqlDbType.TinyInt, Value, chkForgiving, Function(v) System.Convert.ToByte(v))
    End Function

    ''' <summary>
    ''' SmallInt holds -32768 to 32767; 40000 overflows Int16 and throws, or when forgiving sends
    ''' NULL.
    ''' </summary>
    Public Function GetSmallIntParam(Name As String, Value As Object, Optional chkForgiving As Boolean = False) As SqlParameter
        Return MakeParam(Name, SqlDbType.SmallInt, Value, chkForgiving, Function(v) System.Convert.ToInt16(v))
    End Function

    ''' <summary>
    ''' A UShort reaches 65535, past SmallInt's top, so it is checked as UInt16 and sent widened to
    ''' Int. Example: 40000 goes as Int 40000; -1 fails the UInt16 check.
    ''' </summary>
    Public Function GetUShortParam(Name As String, Value As Object, Optional chkForgiving As Boolean = False) As SqlParameter
        Return MakeParam(Name, SqlDbType.Int, Value, chkForgiving, Function(v) CInt(System.Convert.ToUInt16(v)))
    End Function

    Public Function GetIntParam(Name As String, Value As Object, Optional chkForgiving As Boolean = False) As SqlParameter
        Return MakeParam(Name, SqlDbType.Int, Value, chkForgiving, Function(v) System.Convert.ToInt32(v))
    End Function

    ''' <summary>
    ''' A UInteger reaches 4294967295, past Int's top, so it is checked as UInt32 and sent as
    ''' BigInt.
    ''' </summary>
    Public Function GetUIntParam(Name As String, Value As Object, Optional chkForgiving As Boolean = False) As SqlParameter
        Return MakeParam(Name, SqlDbType.BigInt, Value, chkForgiving, Function(v) CLng(System.Convert.ToUInt32(v)))
    End Function

    ''' <summary>
    ''' Here a ULong above Long.MaxValue overflows and throws, whereas ValueHelper.GetLong
    ''' reinterprets it bit for bit.
    ''' </summary>
    Public Function GetBigIntParam(Name As String, Value As Object, Optional chkForgiving As Boolean = False) As SqlParameter
        Return MakeParam(Name, SqlDbType.BigInt, Value, chkForgiving, Function(v) System.Convert.ToInt64(v))
    End Function

    ''' <summary>
    ''' DateTime2 spans years 1 to 9999, so Date.MinValue fits where SQL datetime would not. A
    ''' string parses under the current culture.
    ''' </summary>
    Public Function GetDateTime2Param(Name As String, Value As Object, Optional chkForgiving As Boolean = False) As SqlParameter
        Return MakeParam(Name, SqlDbType.DateTime2, Value, chkForgiving, Function(v) System.Convert.ToDateTime(v))
    End Function

    ''' <summary>A table-valued parameter of sub-codes (Code1, Code2, Flag1); Nothing sends no rows.</summary>
    Public Function GetStructuredParam(Name As String, CodeFlags As IEnumerable(Of TagObservation.AWCCodeFlag)) As SqlParameter
        ' A table-valued parameter is matched to the server's table type by column position, so
        ' the order Code1, Code2, Flag1 and these types must match AwcCodeFlagList there. When
        ' CodeFlags is Nothing, an empty table is sent, not NULL.
        Dim Table As New DataTable()
        Table.Columns.Add("Code1", GetType(String))
        Table.Columns.Add("Code2", GetType(String))
        Table.Columns.Add("Flag1", GetType(Boolean))
        If CodeFlags IsNot Nothing Then
            For Each CodeFlag In CodeFlags
                Table.Rows.Add(CodeFlag.Code1, CodeFlag.Code2, CodeFlag.Flag1)
            Next
        End If
        ' TypeName names the server-side table type the rows are sent as.
        Return New SqlParameter(Name, SqlDbType.Structured) With {.Value = Table, .TypeName = "AwcCodeFlagList"}
    End Function

    Public Function AddTagObservationCommandParams() As SqlCommand
        ' Only the procedure name and command type are set. Before executing, the caller attaches
        ' a connection and adds each parameter.
        Return New SqlCommand(ProcNameAddTagObservation) With {.CommandType = CommandType.StoredProcedure}
    End Function

    ''' <summary>The first version's reply for a second version's one.</summary>
    Public Function GetStationReply(Reply As StationReply_v2) As StationReply
        ' The ErrorCode number is dropped; only failure or success and the text survive. Example:
        ' Client_Duplicate_Tag becomes IsError True with the same ErrMsg. The station fields of
        ' StationReply stay Nothing.
        Return New StationReply With {.IsError = Not Reply.IsOkay, .ErrorMsg = Reply.ErrMsg, .CurrentTime = Reply.CurrentTime}
    End Function

    Public Function GetIP(Config As StationConfig) As String
        ' StationIpAddress is the same value as ClientAcct, so this is also the station's key.
        Return Config.StationIpAddress
    End Function

End Module
