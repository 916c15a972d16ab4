' Stand-in for the maker's tag library (RenleTro.CabineTRACK.AWC, RenleTro.RFID.EPCglobal.TDS): the
' tag observation a reader station reports and the tag it saw, with only the members this project
' calls. Plain classes, so the WCF data contract serializer carries them as they are.
Namespace RenleTro.RFID.EPCglobal.TDS

    ''' <summary>An EPC tag identity.</summary>
    Public Class EPCEncoding
        Public Property UniqueId As ULong

        Public ReadOnly Property UniqueIdHex As String
            Get
                Return UniqueId.ToString("X16")
            End Get
        End Property
    End Class

End Namespace

Namespace RenleTro.CabineTRACK.AWC

    Public Interface IAWCTag
        ReadOnly Property UniqueId As ULong
        ReadOnly Property UniqueIdHex As String
        ReadOnly Property EnvironmentId As UShort
        ReadOnly Property PollId As UShort
        ReadOnly Property AFI As Integer
        ReadOnly Property PartNo As String
        ReadOnly Property SerialNo As UInteger
        ReadOnly Property PaletteSize As Byte
        ReadOnly Property DSFID As Byte
        ReadOnly Property MfdId As Integer
        ReadOnly Property MilitaryRFID As String
        ReadOnly Property RFID96 As String
        ReadOnly Property TagId As String
        ReadOnly Property FullQRCode As String
        ReadOnly Property ShortQRCode As String
        ReadOnly Property MfrCode As Short
        ReadOnly Property PlantCode As Short
        ReadOnly Property StationId As Short
        ReadOnly Property ShiftDate As Date
        ReadOnly Property Shift As Short
        ReadOnly Property SerialNumber As Integer
        ReadOnly Property ItemNumber As String
    End Interface

    ''' <summary>A cabinet tag: its EPC identity and the fields read from its memory.</summary>
    Public Class AWCTag
        Inherits RFID.EPCglobal.TDS.EPCEncoding
        Implements IAWCTag

        Public Property EnvironmentId As UShort Implements IAWCTag.EnvironmentId
        Public Property PollId As UShort Implements IAWCTag.PollId
        Public Property AFI As Integer Implements IAWCTag.AFI
        Public Property PartNo As String Implements IAWCTag.PartNo
        Public Property SerialNo As UInteger Implements IAWCTag.SerialNo
        Public Property PaletteSize As Byte Implements IAWCTag.PaletteSize
        Public Property DSFID As Byte Implements IAWCTag.DSFID
        Public Property MfdId As Integer Implements IAWCTag.MfdId
        Public Property MilitaryRFID As String Implements IAWCTag.MilitaryRFID
        Public Property RFID96 As String Implements IAWCTag.RFID96
        Public Property TagId As String Implements IAWCTag.TagId
        Public Property FullQRCode As String Implements IAWCTag.FullQRCode
        Public Property ShortQRCode As String Implements IAWCTag.ShortQRCode
        Public Property MfrCode As Short Implements IAWCTag.MfrCode
        Public Property PlantCode As Short Implements IAWCTag.PlantCode
        Public Property StationId As Short Implements IAWCTag.StationId
        Public Property ShiftDate As Date Implements IAWCTag.ShiftDate
        Public Property Shift As Short Implements IAWCTag.Shift
        Public Property SerialNumber As Integer Implements IAWCTag.SerialNumber
        Public Property ItemNumber As String Implements IAWCTag.ItemNumber

        Private ReadOnly Property IAWCTag_UniqueId As ULong Implements IAWCTag.UniqueId
            Get
                Return UniqueId
            End Get
        End Property

        Private ReadOnly Property IAWCTag_UniqueIdHex As String Implements IAWCTag.UniqueIdHex
            Get
                Return UniqueIdHex
            End Get
        End Property
    End Class

    ''' <summary>Where a tag's unique id starts in its number, how long it is, and its digits.</summary>
    Public Class TagUniqueId
        Public Property Start As UShort
        Public Property Len As UShort
        Public Property Digits As String
    End Class

    Public Class TagObservation

        Public Enum ObservationType
            None = 0
            Sensed
            EnteredRange
            ExitedRange
            Disabled
            Malfunction
            Connected
            Disconnected
            Unknown
            TagLoadRequest
        End Enum

        Public Class AWCCodeFlag
            Public Property Code1 As String
            Public Property Code2 As String
            Public Property Flag1 As Boolean
        End Class

        Public Class AWCCodeFlagList
            Inherits List(Of AWCCodeFlag)
        End Class

        Public Property RecordId As Long
        Public Property Timestamp As Date
        Public Property ObsType As ObservationType
        Public Property Tag As AWCTag
        Public Property TagId As String
        Public Property TagUniqueId As TagUniqueId
        Public Property StationName As String
        Public Property ReaderId As Short
        Public Property Antenna As Short
        Public Property SubscriptionID As Integer
        Public Property Location As String
        Public Property UserId As String
        Public Property LocationCode As String
        Public Property DefectCode As String
        Public Property Comment As String
        Public Property ProviderBasedScrap As Boolean
        Public Property GroupId As String
        Public Property Code3 As String
        Public Property Code4 As String
        Public Property SubCodes As AWCCodeFlagList

        ''' <summary>The tag's EPC in hex, or the tag id when no tag was read.</summary>
        Public ReadOnly Property EpcString As String
            Get
                Return If(Tag IsNot Nothing, Tag.UniqueIdHex, TagId)
            End Get
        End Property

        ''' <summary>The record type letter(s) of the observation's type; anything else counts as sensed.</summary>
        Public Shared Function GetAWCRecordTypeForLegacyRecordType(TagObs As TagObservation) As String
            Select Case TagObs.ObsType
                Case ObservationType.EnteredRange : Return "E"
                Case ObservationType.ExitedRange : Return "X"
                Case ObservationType.Disabled : Return "D"
                Case ObservationType.Malfunction : Return "M"
                Case ObservationType.Connected : Return "N"
                Case ObservationType.Disconnected : Return "DN"
                Case ObservationType.Unknown : Return "U"
                Case ObservationType.None : Return ""
                Case Else : Return "S"
            End Select
        End Function

        Public Shared Function GetAWCSubCodeFlagForLegacySubCodeFlag(Legacy As AWCCodeFlag) As AWCCodeFlag
            Return New AWCCodeFlag With {.Code1 = Legacy.Code1, .Code2 = Legacy.Code2, .Flag1 = Legacy.Flag1}
        End Function

        Public Overrides Function ToString() As String
            Return String.Format("{0:yyyy-MM-dd HH:mm:ss} {1} {2} {3}", Timestamp, ObsType, EpcString, StationName)
        End Function

    End Class

End Namespace
