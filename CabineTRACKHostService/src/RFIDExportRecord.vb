Imports System.ServiceModel
Imports System.ServiceProcess
Imports RenleTro
Imports RenleTro.CabineTRACK.AWC
Imports RenleTro.RFID.EPCglobal.TDS

''' <summary>
''' Export format for PeltaFen system
''' </summary>
Public Class RFIDExportRecord
    ''' <summary>
    ''' No constructor sets this, so every record, even an empty one, carries this value unless
    ''' it is changed.
    ''' </summary>
    Public TransactionId As Integer = 2008

    Public MfrCode As Short
    Public PlantCode As Short
    Public StationId As Short
    Public ShiftDate As Date
    Public Shift As Short
    Public SerialNumber As Integer
    Public TimeStamp As Date

    Public RecordType As String
    Public ReadLocation As String
    Public ItemNumber As String
    Public GroupId As String
    Public LocationCode As String
    Public DefectCode As String

    Public Flag1 As Boolean
    Public UserId As String
    Public SentDate As Date
    Public Code3 As String
    Public Code4 As String

    ''' <summary>
    ''' No constructor creates this list, so it is Nothing until a caller assigns one.
    ''' </summary>
    Public Detail As List(Of RFIDExportDetail)

    ''' <summary>
    ''' For new, empty record creation
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Construct time-tracking transaction record
    ''' </summary>
    ''' <param name="TimeStamp">Timestamp from observation</param>
    ''' <param name="TagId">Tag ID, encoding to get fields from, if available</param>
    Public Sub New(TimeStamp As Date, TagId As EPCEncoding)
        ' The five string fields are passed as Nothing, so they stay Nothing on a
        ' time-tracking record.
        Me.New(TimeStamp, TagId, Nothing, Nothing, Nothing, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Construct generic transaction record
    ''' </summary>
    ''' <param name="TimeStamp">Record date and (hopefully) timestamp</param>
    ''' <param name="TagId">EPC tag (if any) used to generate the report</param>
    ''' <param name="RecordType">Arbitrary custom record type</param>
    ''' <param name="ReadLocation">Location code of the reader</param>
    ''' <param name="GroupId">Arbitrary group Id (RFID fob?)</param>
    ''' <param name="LocationCode">Data-collection location</param>
    ''' <param name="DefectCode">Rework/Inspection code</param>
    Public Sub New(TimeStamp As Date, TagId As EPCEncoding, RecordType As String, ReadLocation As String, GroupId As String, LocationCode As String, DefectCode As String)

        ' Girth weld AWC:
        MfrCode = 1001
        PlantCode = 20
        StationId = 24
        ShiftDate = #3/30/2018#
        Shift = 14
        SerialNumber = 1
        ItemNumber = ""

        If TagId IsNot Nothing Then
            ' Only tags that implement IAWCTag supply these fields. With no tag, or any other
            ' tag type, the defaults above stay on the record.
            Dim awc = TryCast(TagId, IAWCTag)
            If awc IsNot Nothing Then
                MfrCode = awc.MfrCode
                PlantCode = awc.PlantCode
                StationId = awc.StationId
                ShiftDate = awc.ShiftDate
                Shift = awc.Shift
                SerialNumber = awc.SerialNumber
                ItemNumber = awc.ItemNumber
            End If
        End If

        ' Me is needed because the parameter has the same name as the field and hides it.
        Me.TimeStamp = TimeStamp

        Me.RecordType = RecordType
        Me.ReadLocation = ReadLocation
        Me.GroupId = GroupId
        Me.LocationCode = LocationCode
        Me.DefectCode = DefectCode

        Flag1 = False
        UserId = Nothing
        ' Date is a value type, so Nothing stores its default value (Date.MinValue), not an
        ' empty reference.
        SentDate = Nothing
        Code3 = Nothing
        Code4 = Nothing

    End Sub

    Public ReadOnly Property MfgCode As Short
        Get
            Return MfrCode
        End Get
    End Property
    ''' <summary>
    ''' These are read-only aliases. To change what they return, set LocationCode and
    ''' DefectCode.
    ''' </summary>
    Public ReadOnly Property Code1 As String
        Get
            Return LocationCode
        End Get
    End Property
    Public ReadOnly Property Code2 As String
        Get
            Return DefectCode
        End Get
    End Property

    Public Overrides Function ToString() As String
        ' This returns the type name, not any field values.
        Return MyBase.ToString
    End Function
End Class

''' <summary>
''' Record detail
''' </summary>
Public Class RFIDExportDetail
    Public Code1 As String
    Public Code2 As String
    Public Flag1 As Boolean

    Public Sub New()

    End Sub

    ''' <summary>
    ''' A Nothing argument throws NullReferenceException.
    ''' </summary>
    Public Sub New(ACF As TagObservation.AWCCodeFlag)
        Code1 = ACF.Code1
        Code2 = ACF.Code2
        Flag1 = ACF.Flag1
    End Sub
End Class

''' <summary>
''' A record's detail lines.
''' </summary>
Public Class RFIDExportSubCodePack
    Inherits List(Of RFIDExportDetail)
End Class
