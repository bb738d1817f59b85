Imports Lantarel.PADEPEDRUtility

''' <summary>
''' Record fields set from text, as a record read back from a file sets them.
''' </summary>
Public Class RecordFieldTests

    <Fact>
    Public Sub RecordTimestampThatIsNoDateIsReportedAsFailure()
        Dim rt As New RT892()
        Assert.True(rt.SetFieldValue(-1000, "2021-07-01 13:00"))
        Assert.False(rt.SetFieldValue(-1000, "not a date"))
        Dim rt888 As New RT888()
        Assert.True(rt888.SetFieldValue(-1000, "2021-07-01 13:00"))
        Assert.False(rt888.SetFieldValue(-1000, "not a date"))
    End Sub

End Class
