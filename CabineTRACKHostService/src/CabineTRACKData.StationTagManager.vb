Imports RenleTro.CabineTRACK.AWC

Partial Public Class CabineTRACKData

    ''' <summary>Minutes between attempts to reach a database that went off line.</summary>
    Public Const DataBaseReconnectTimeInMinutes As Integer = 5

    ''' <summary>
    ''' Records the tags that socket stations report, in the CabineTRACK database.
    ''' </summary>
    Public NotInheritable Class StationTagManager

        ''' <summary>
        ''' True when the tag, by its EPC in hex, is already in the database: a duplicate.
        ''' </summary>
        Public Shared Function AddEntry(EpcString As String) As Boolean
            Dim UniqueId As ULong
            If ULong.TryParse(EpcString, Globalization.NumberStyles.HexNumber, Nothing, UniqueId) Then
                Return DBManager.IsTagDuplicate(UniqueId)
            End If
            Return False
        End Function

        Public Shared Function AddObservation(TagObs As TagObservation) As Boolean
            Return DBManager.InsertTagObservation(TagObs)
        End Function

    End Class

End Class
