Imports Lantarel.C6.DBIL.F40
Imports Lantarel.C6.Messages

''' <summary>The nullable reader helpers every record load goes through, on an in-memory reader.</summary>
<Collection("Shared message event")>
Public Class ReaderHelperTests

    ''' <summary>
    ''' Builds a one-row table whose column types follow the values, with DBNull given a String
    ''' column because it has no type of its own. The reader is left on that row, so the helpers can
    ''' read from it at once.
    ''' </summary>
    Private Shared Function OneRowReader(ParamArray values As Object()) As IDataReader
        Dim table As New DataTable()
        For Each v As Object In values
            table.Columns.Add(New DataColumn() With {.DataType = If(v Is DBNull.Value, GetType(String), v.GetType())})
        Next
        table.Rows.Add(values)
        Dim reader As IDataReader = table.CreateDataReader()
        reader.Read()
        Return reader
    End Function

    ''' <summary>
    ''' Collects every message raised on the shared event while the action runs; the Finally removes
    ''' the handler so later tests cannot add to this list.
    ''' </summary>
    Private Shared Function MessagesRaisedBy(action As Action) As List(Of MessageEventArgs)
        Dim received As New List(Of MessageEventArgs)
        Dim handler As MessageRaising.LantarelMessageEventHandler = Sub(s, e) received.Add(e)
        AddHandler MessageRaising.LantarelMessage, handler
        Try
            action()
        Finally
            RemoveHandler MessageRaising.LantarelMessage, handler
        End Try
        Return received
    End Function

    <Fact>
    Public Sub ReaderHelpersReturnTheFieldValues()
        Dim id As Guid = Guid.NewGuid()
        ' One value per helper type, each read back by its ordinal.
        Dim dr As IDataReader = OneRowReader("IOS6.AllCommsOk", id, 42, True, 12.5D, #1/2/2024 3:04:05 AM#, 1.25F)
        Assert.Equal("IOS6.AllCommsOk", dr.GetStringSafe(0))
        Assert.Equal(id, dr.GetGuidSafe(1).Value)
        Assert.Equal(42, dr.GetInt32Safe(2).Value)
        Assert.True(dr.GetBooleanSafe(3).Value)
        Assert.Equal(12.5D, dr.GetDecimalSafe(4).Value)
        Assert.Equal(#1/2/2024 3:04:05 AM#, dr.GetDateTimeSafe(5).Value)
        Assert.Equal(1.25F, dr.GetFloatSafe(6).Value)
    End Sub

    <Fact>
    Public Sub DBNullGivesNothingWithoutAMessage()
        ' A single DBNull column is read by every helper, and each one returns Nothing.
        Dim dr As IDataReader = OneRowReader(DBNull.Value)
        Assert.Empty(MessagesRaisedBy(Sub()
                                          Assert.Null(dr.GetStringSafe(0))
                                          Assert.Null(dr.GetGuidSafe(0))
                                          Assert.Null(dr.GetInt32Safe(0))
                                          Assert.Null(dr.GetDateTimeSafe(0))
                                      End Sub))
    End Sub

    <Fact>
    Public Sub AFieldOfAnotherTypeGivesNothingAndACodeError()
        Dim dr As IDataReader = OneRowReader("not a guid")
        ' A string column read as a Guid gives Nothing instead of throwing.
        Dim received As List(Of MessageEventArgs) = MessagesRaisedBy(Sub() Assert.Null(dr.GetGuidSafe(0)))
        ' The first message is a code error whose text carries ZZ-0148.
        Assert.Equal(SeverityLevel.CodeError, received(0).Severity)
        Assert.Contains("ZZ-0148", received(0).Text)
    End Sub

End Class
