Imports RenleTro.CabineTRACK.AWC
Imports CabineTRACK_Host_Service

''' <summary>
''' Classes in the same xUnit collection never run in parallel with each other, so these tests do
''' not overlap others in "Host" that use the same tables.
''' </summary>
<Collection("Host")>
Public Class DBManagerTests

    ''' <summary>
    ''' TagId is "T" plus the id, and the TagUniqueId digits are the id itself, so tests can match
    ''' rows either way. Each code C becomes sub-code C/Cx with Flag1 set; with no codes, SubCodes
    ''' stays Nothing.
    ''' </summary>
    Private Shared Function Observation(UniqueId As String, ParamArray Codes As String()) As TagObservation
        Dim Obs As New TagObservation With {.Timestamp = Now, .TagId = "T" & UniqueId, .StationName = "S1", .ReaderId = 1, .Antenna = 2,
            .TagUniqueId = New TagUniqueId With {.Digits = UniqueId, .Len = CUShort(UniqueId.Length)}}
        If Codes.Length > 0 Then
            Obs.SubCodes = New TagObservation.AWCCodeFlagList()
            For Each Code As String In Codes
                Obs.SubCodes.Add(New TagObservation.AWCCodeFlag With {.Code1 = Code, .Code2 = Code & "x", .Flag1 = True})
            Next
        End If
        Return Obs
    End Function

    <Fact>
    Public Sub ATagIsADuplicateOnceItWasObserved()
        Prepare()
        Sql("CabineTRACK", "DELETE FROM TagObservations")
        ' 4711 is checked before and after the insert and 4712 after it, so the test passes only
        ' if the duplicate check matches the stored id, not merely any row in the table.
        Assert.False(DBManager.IsTagDuplicate(4711UL))
        Assert.True(DBManager.InsertTagObservation(Observation("4711")))
        Assert.True(DBManager.IsTagDuplicate(4711UL))
        Assert.False(DBManager.IsTagDuplicate(4712UL))
    End Sub

    <Fact>
    Public Sub UnpostedObservationsComeInOrderWithTheirSubCodesUntilPosted()
        Prepare()
        Sql("CabineTRACK", "DELETE FROM TagObservations")
        Sql("CabineTRACK", "DELETE FROM TagObservationSubCodes")
        Assert.True(DBManager.InsertTagObservation(Observation("1", "A", "B")))
        Assert.True(DBManager.InsertTagObservation(Observation("2")))
        Assert.True(DBManager.InsertTagObservation(Observation("3")))

        Dim Batch As List(Of TagObservation) = Nothing
        ' Asking for 2 of the 3 rows checks both the limit and the insertion order. T1 must carry
        ' both codes in the order given, and T2's SubCodes must stay Nothing rather than an empty
        ' list.
        Assert.True(DBManager.GetUnpostedTagObservations(2, Batch))
        Assert.Equal({"T1", "T2"}, Batch.Select(Function(o) o.TagId))
        Assert.Equal({"A/Ax/True", "B/Bx/True"}, Batch(0).SubCodes.Select(Function(c) c.Code1 & "/" & c.Code2 & "/" & c.Flag1))
        Assert.Null(Batch(1).SubCodes)

        Assert.True(DBManager.UpdateTagObservationPostDate(Batch(0).RecordId))
        ' 999999 is taken as an id no inserted row has, so False shows that the result reports
        ' whether a row was updated.
        Assert.False(DBManager.UpdateTagObservationPostDate(999999))
        Dim NextObs As TagObservation = Nothing
        ' With T1 posted, the next unposted observation must be T2, which shows that posting takes
        ' a row out of the unposted set.
        Assert.True(DBManager.GetNextUnpostedTagObservation(NextObs))
        Assert.Equal("T2", NextObs.TagId)
    End Sub

End Class
