' Rebuilds the IO6Channel table of a Jet/OLE DB configuration database from the IO2Device,
' IO2Block and IO2Channel tables. ConvertIOS2toIOS6 loads each source table into private record
' classes and turns blocks, then channels, into IOS6ChannelRecord entries in one dictionary keyed
' by ChannelID. It then deletes every IO6Channel row and inserts the dictionary's records through
' one reused parameterised command. Each helper opens and closes its own connection, and all of
' them write progress and exception text into the same StringBuilder, which becomes the caller's
' message.
Imports System.Data
Imports System.Data.OleDb
Imports System.Text

''' <summary>
''' Has only shared members and keeps no state between calls; the working data lives in locals of
''' ConvertIOS2toIOS6 and is passed down to the helpers.
''' </summary>
Public Class ConversionRoutinesIOS

    ''' <summary>
    ''' One row of IO2Device. The block conversion uses it only to choose whether a header block's
    ''' address is remapped.
    ''' </summary>
    Private Class IOS2DeviceRecord
        ''' <summary>
        ''' Dictionary key in LoadIOS2Devices; a missing database value becomes 0 through
        ''' GetValueOrDefault.
        ''' </summary>
        Public Property DeviceID As Integer
        Public Property DeviceName As String
        ''' <summary>
        ''' Compared with "ASGESRTP" when deciding on the address remap in
        ''' CreateIOS6ChannelsForIOS2Blocks.
        ''' </summary>
        Public Property DriverName As String
        Public Property PLCType As String
        Public Property Connection As String
        Public Property WatchdogTimeout As Integer?
        ''' <summary>
        ''' Filled from the Failover column.
        ''' </summary>
        Public Property FailoverConfig As String
    End Class

    ''' <summary>
    ''' One row of IO2Block. Each block becomes one IO6Channel record.
    ''' </summary>
    Private Class IOS2BlockRecord
        Public Property BlockID As Integer
        Public Property BlockName As String
        Public Property DeviceID As Integer
        ''' <summary>
        ''' Filled from the DataType column and copied into both HWDataType and DASDataType.
        ''' </summary>
        Public Property DataTypeName As String
        Public Property DataAddress As String
        Public Property DataQty As Integer?
        ''' <summary>
        ''' Read as a count that the conversion multiplies by 1000 to get RefreshRate.
        ''' </summary>
        Public Property RefreshInterval As Integer?
        Public Property Disabled As Boolean
        ''' <summary>
        ''' When present, it overrides BlockID as the new record's ChannelID.
        ''' </summary>
        Public Property ImplicitChannelID As Integer?
    End Class

    ''' <summary>
    ''' One row of IO2Channel. Each channel becomes one IO6Channel record after the blocks are
    ''' converted.
    ''' </summary>
    Private Class IOS2ChannelRecord
        Public Property ChannelID As Integer
        Public Property ChannelName As String
        Public Property DeviceID As Integer
        Public Property DataAddress As String
        Public Property RawDataTypeName As String
        ''' <summary>
        ''' Raw and result ranges are read as Single and later become the Decimal scaling fields.
        ''' </summary>
        Public Property RawMin As Single?
        Public Property RawMax As Single?
        Public Property ResultDataTypeName As String
        Public Property ResultMin As Single?
        Public Property ResultMax As Single?
        ''' <summary>
        ''' Its text drives the write flag, the CALHDR decision and the leading part of the new
        ''' Attributes value.
        ''' </summary>
        Public Property SpecialAttribute As String
        ''' <summary>
        ''' Decides whether the new record gets HWQty 1 and a RefreshRate, or neither.
        ''' </summary>
        Public Property Standalone As Boolean
        ''' <summary>
        ''' Filled from the RefreshInterval column, but only used when Standalone is True.
        ''' </summary>
        Public Property StandaloneRefreshInterval As Integer?
        ''' <summary>
        ''' Kept as text; the conversion sets the new UnitID only when this parses as an Integer.
        ''' </summary>
        Public Property UnitID As String
    End Class

    ''' <summary>
    ''' Target row for IO6Channel, one property per inserted column. Nullable values left without a
    ''' value are written as DBNull by SetParamValue.
    ''' </summary>
    Private Class IOS6ChannelRecord
        Public Property ChannelID As Integer
        Public Property ChannelName As String
        Public Property DeviceID As Integer
        Public Property HWAddress As String
        Public Property HWQty As Integer?
        ''' <summary>
        ''' Neither conversion sets HWBit, so this column always receives DBNull.
        ''' </summary>
        Public Property HWBit As Integer?
        Public Property HWDataType As String
        ''' <summary>
        ''' Copied from the source data type name without any translation.
        ''' </summary>
        Public Property DASDataType As String
        ''' <summary>
        ''' In the same unit as the source interval multiplied by 1000, e.g. 5 becomes 5000.
        ''' </summary>
        Public Property RefreshRate As Integer?
        Public Property HWRead As Boolean?
        Public Property HWWrite As Boolean?
        ''' <summary>
        ''' Either a fixed tag for blocks, or the source SpecialAttribute with ";VMC" and ";CALHDR"
        ''' appended for channels.
        ''' </summary>
        Public Property Attributes As String
        Public Property UnitID As Integer?
        ''' <summary>
        ''' Derived from ChannelID, or from the unit number for some VMC channels, and can carry a
        ''' "VMC" suffix.
        ''' </summary>
        Public Property GroupNumber As String
        ''' <summary>
        ''' Filled from the Single source range by a text round trip, so the decimal matches the
        ''' Single's printed form.
        ''' </summary>
        Public Property ScalingHWMin As Decimal?
        Public Property ScalingHWMax As Decimal?
        Public Property ScalingDASMin As Decimal?
        Public Property ScalingDASMax As Decimal?
    End Class

    ''' <summary>
    ''' Returns True once every step has run, even if some loads or the insert reported an error
    ''' into the message; only an exception escaping a step gives False. resultsMsg is set in
    ''' Finally, so it holds the full log on both paths.
    ''' </summary>
    Public Shared Function ConvertIOS2toIOS6(configdbFilename As String, ByRef resultsMsg As String) As Boolean
        Dim sbMsgs As New StringBuilder()
        resultsMsg = String.Empty
        ' Shared by both conversion steps. Blocks are added first, so a channel whose ChannelID
        ' matches an existing block's ID is skipped and logged. For example, a block with
        ' ImplicitChannelID 5 blocks channel 5.
        Dim ios6Channels As New Dictionary(Of Integer, IOS6ChannelRecord)()

        Try
            sbMsgs.AppendLine("Loading IOS2Device records...")
            ' Devices are only consulted by the block conversion, which checks for Nothing itself.
            ' A failed load still lets blocks convert, just without the address remap.
            Dim ios2Devices As IDictionary(Of Integer, IOS2DeviceRecord) = LoadIOS2Devices(configdbFilename, sbMsgs)
            If ios2Devices IsNot Nothing Then
                sbMsgs.AppendLine(String.Format("Loaded {0} IOS2Device records.", ios2Devices.Count))
            End If

            sbMsgs.AppendLine("Loading IO2Block records...")
            Dim ios2Blocks As IList(Of IOS2BlockRecord) = LoadIOS2Blocks(configdbFilename, sbMsgs)
            If ios2Blocks IsNot Nothing Then
                sbMsgs.AppendLine(String.Format("Loaded {0} IO2Block records.", ios2Blocks.Count))
            End If
            ' Runs before the channel conversion; that order decides which record wins a shared
            ' ID.
            CreateIOS6ChannelsForIOS2Blocks(ios2Devices, ios2Blocks, ios6Channels, sbMsgs)

            sbMsgs.AppendLine()
            sbMsgs.AppendLine("Loading IO2Channel records...")
            Dim ios2Channels As IList(Of IOS2ChannelRecord) = LoadIOS2Channels(configdbFilename, sbMsgs)
            If ios2Channels IsNot Nothing Then
                sbMsgs.AppendLine(String.Format("Loaded {0} IO2Channel records.", ios2Channels.Count))
            End If
            CreateIOS6ChannelsForIOS2Channels(ios2Channels, ios6Channels, sbMsgs)

            sbMsgs.AppendLine()
            sbMsgs.AppendLine("Deleting existing IO6Channel records...")
            ' Runs only after both conversions have finished in memory, so the table is cleared
            ' right before the refill. A failed delete shows up as a count of 0.
            Dim deleteCount As Integer = DeleteIOS6Channels(configdbFilename, sbMsgs)
            sbMsgs.AppendLine(String.Format("Deleted {0} IO6Channel records.", deleteCount))

            sbMsgs.AppendLine()
            sbMsgs.AppendLine("Creating new IO6Channel records...")
            ' Insert failure doesn't change this method's return value; it appears in the log as
            ' the exception text and a created count of 0.
            Dim insertSuccess As Boolean = InsertIOS6ChannelRecords(configdbFilename, ios6Channels.Values, sbMsgs)
            Dim insertCount As Integer = 0
            If insertSuccess Then
                ' Counts the dictionary, which excludes records dropped as duplicate IDs.
                insertCount = ios6Channels.Count
            End If
            sbMsgs.AppendLine(String.Format("Created {0} IO6Channel records.", insertCount))

            Return True

        Catch ex As Exception
            sbMsgs.Append("EXCEPTION: ")
            sbMsgs.AppendLine(ex.Message)
            Return False
        Finally
            resultsMsg = sbMsgs.ToString
        End Try
    End Function

    ''' <summary>
    ''' Returns the devices keyed by DeviceID, or Nothing when the connection or reader isn't
    ''' available or any exception occurs. In the exception case the message is appended to sbMsgs.
    ''' </summary>
    Private Shared Function LoadIOS2Devices(configdbFilename As String, sbMsgs As StringBuilder) As IDictionary(Of Integer, IOS2DeviceRecord)
        Dim dict As New Dictionary(Of Integer, IOS2DeviceRecord)
        Dim cn As IDbConnection = Nothing
        Try
            ' Each loader opens its own connection and closes it in Finally, so the loaders are
            ' independent of one another.
            cn = MSJetDB.OpenDB(configdbFilename)
            If cn Is Nothing Then Return Nothing
            Dim sql As String = "SELECT DeviceID, DeviceName, DriverName, PLCType, [Connection], WatchdogTimeout, Failover FROM IO2Device;"
            ' Column ordinals below follow the SELECT list, so adding or reordering columns here
            ' means renumbering every Get call.
            Using rdr As IDataReader = MSJetDB.GetDataReader(cn, sql)
                If rdr Is Nothing Then Return Nothing
                While rdr.Read
                    Dim rec As New IOS2DeviceRecord()
                    ' A null DeviceID becomes 0, so two devices without IDs would collide on key
                    ' 0.
                    rec.DeviceID = rdr.GetInt32Safe(0).GetValueOrDefault
                    rec.DeviceName = rdr.GetStringSafe(1)
                    rec.DriverName = rdr.GetStringSafe(2)
                    rec.PLCType = rdr.GetStringSafe(3)
                    rec.Connection = rdr.GetStringSafe(4)
                    rec.WatchdogTimeout = rdr.GetInt32Safe(5)
                    rec.FailoverConfig = rdr.GetStringSafe(6)

                    ' Dictionary.Add throws on a repeated DeviceID; the Catch then discards every
                    ' device loaded so far and returns Nothing.
                    dict.Add(rec.DeviceID, rec)
                End While
            End Using
        Catch ex As Exception
            sbMsgs.Append("EXCEPTION: ")
            sbMsgs.AppendLine(ex.Message)
            Return Nothing
        Finally
            If cn IsNot Nothing Then cn.Close()
        End Try
        Return dict
    End Function

    ''' <summary>
    ''' Returns all IO2Block rows in reader order, or Nothing on a missing connection, a missing
    ''' reader or any exception. Block order later decides which of two blocks with the same
    ''' resulting ChannelID is kept.
    ''' </summary>
    Private Shared Function LoadIOS2Blocks(configdbFilename As String, sbMsgs As StringBuilder) As IList(Of IOS2BlockRecord)
        Dim list As New List(Of IOS2BlockRecord)()
        Dim cn As IDbConnection = Nothing
        Try
            cn = MSJetDB.OpenDB(configdbFilename)
            If cn Is Nothing Then Return Nothing
            ' DataType is selected before RefreshInterval, so ordinal 5 is the type name and 6 is
            ' the interval.
            Dim sql As String = "SELECT BlockID, BlockName, DeviceID, DataAddress, DataQty, DataType, RefreshInterval, Disabled, ImplicitChannelID FROM IO2Block;"
            Using rdr As IDataReader = MSJetDB.GetDataReader(cn, sql)
                If rdr Is Nothing Then Return Nothing
                While rdr.Read
                    Dim rec As New IOS2BlockRecord()
                    rec.BlockID = rdr.GetInt32Safe(0).GetValueOrDefault
                    rec.BlockName = rdr.GetStringSafe(1)
                    rec.DeviceID = rdr.GetInt32Safe(2).GetValueOrDefault
                    rec.DataAddress = rdr.GetStringSafe(3)
                    rec.DataQty = rdr.GetInt32Safe(4)
                    rec.DataTypeName = rdr.GetStringSafe(5)
                    rec.RefreshInterval = rdr.GetInt32Safe(6)
                    ' A null Disabled reads as False. The flag is stored but the conversion does
                    ' not check it, so disabled blocks are converted too.
                    rec.Disabled = rdr.GetBooleanSafe(7).GetValueOrDefault
                    rec.ImplicitChannelID = rdr.GetInt32Safe(8)

                    list.Add(rec)
                End While
            End Using
        Catch ex As Exception
            sbMsgs.Append("EXCEPTION: ")
            sbMsgs.AppendLine(ex.Message)
            Return Nothing
        Finally
            If cn IsNot Nothing Then cn.Close()
        End Try
        Return list
    End Function

    ''' <summary>
    ''' Returns all IO2Channel rows in reader order, or Nothing on failure, in the same way as
    ''' LoadIOS2Blocks.
    ''' </summary>
    Private Shared Function LoadIOS2Channels(configdbFilename As String, sbMsgs As StringBuilder) As IList(Of IOS2ChannelRecord)
        Dim list As New List(Of IOS2ChannelRecord)()
        Dim cn As IDbConnection = Nothing
        Try
            cn = MSJetDB.OpenDB(configdbFilename)
            If cn Is Nothing Then Return Nothing
            ' RefreshInterval comes before Standalone here, so ordinal 11 is the interval and 12
            ' the flag. UnitID isn't in this list.
            Dim sql As String = "SELECT ChannelID, ChannelName, DeviceID, DataAddress, RawDataType, RawMin, RawMax, ResultDataType, ResultMin, ResultMax, " & _
                "SpecialAttribute, RefreshInterval, Standalone FROM IO2Channel;"
            Using rdr As IDataReader = MSJetDB.GetDataReader(cn, sql)
                If rdr Is Nothing Then Return Nothing
                While rdr.Read
                    Dim rec As New IOS2ChannelRecord()
                    rec.ChannelID = rdr.GetInt32Safe(0).GetValueOrDefault
                    rec.ChannelName = rdr.GetStringSafe(1)
                    rec.DeviceID = rdr.GetInt32Safe(2).GetValueOrDefault
                    rec.DataAddress = rdr.GetStringSafe(3)
                    rec.RawDataTypeName = rdr.GetStringSafe(4)
                    ' GetFloatSafe results stay nullable so the scaling fields are set only when
                    ' the source has a value.
                    rec.RawMin = rdr.GetFloatSafe(5)
                    rec.RawMax = rdr.GetFloatSafe(6)
                    rec.ResultDataTypeName = rdr.GetStringSafe(7)
                    rec.ResultMin = rdr.GetFloatSafe(8)
                    rec.ResultMax = rdr.GetFloatSafe(9)
                    rec.SpecialAttribute = rdr.GetStringSafe(10)
                    rec.StandaloneRefreshInterval = rdr.GetInt32Safe(11)
                    rec.Standalone = rdr.GetBooleanSafe(12).GetValueOrDefault

                    list.Add(rec)
                End While
            End Using
        Catch ex As Exception
            sbMsgs.Append("EXCEPTION: ")
            sbMsgs.AppendLine(ex.Message)
            Return Nothing
        Finally
            If cn IsNot Nothing Then cn.Close()
        End Try
        Return list
    End Function

    ''' <summary>
    ''' Returns the number of rows ExecuteNonQuery reports as deleted. It returns 0 when no
    ''' connection opens or when the command throws, in which case the exception text is logged.
    ''' </summary>
    Private Shared Function DeleteIOS6Channels(configdbFilename As String, sbMsgs As StringBuilder) As Integer
        Dim cn As IDbConnection = Nothing
        Dim count As Integer = 0
        Try
            cn = MSJetDB.OpenDB(configdbFilename)
            If cn Is Nothing Then Return count
            ' Jet SQL accepts the DELETE * form; no WHERE clause, so every IO6Channel row goes.
            Dim sql As String = "DELETE * FROM IO6Channel;"
            Dim cmd As IDbCommand = cn.CreateCommand
            cmd.CommandType = CommandType.Text
            cmd.CommandText = sql
            count = cmd.ExecuteNonQuery()
            Return count
        Catch ex As Exception
            sbMsgs.Append("EXCEPTION: ")
            sbMsgs.AppendLine(ex.Message)
            Return count
        Finally
            If cn IsNot Nothing Then cn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Maps each block to one IOS6ChannelRecord and adds it to ios6Channels unless that ChannelID
    ''' is already taken. It returns True in every path that completes. ios2Devices may be Nothing;
    ''' then no address remap happens.
    ''' </summary>
    Private Shared Function CreateIOS6ChannelsForIOS2Blocks(ios2Devices As IDictionary(Of Integer, IOS2DeviceRecord), _
                                                            ios2Blocks As IList(Of IOS2BlockRecord), ios6Channels As Dictionary(Of Integer, IOS6ChannelRecord), sbMsgs As StringBuilder) As Boolean
        Using en As IEnumerator(Of IOS2BlockRecord) = ios2Blocks.GetEnumerator()
            While en.MoveNext
                Dim block As IOS2BlockRecord = en.Current
                Dim ch As New IOS6ChannelRecord()

                With ch
                    If block.ImplicitChannelID.HasValue Then
                        ' For example, ImplicitChannelID 7001 on block 12 gives ChannelID 7001;
                        ' without it the record gets ChannelID 12.
                        .ChannelID = block.ImplicitChannelID.GetValueOrDefault
                    Else
                        .ChannelID = block.BlockID
                    End If

                    .ChannelName = block.BlockName
                    .DeviceID = block.DeviceID
                    .HWAddress = block.DataAddress
                    ' Blocks keep their source quantity, unlike channels, whose quantity is either
                    ' 1 or null.
                    .HWQty = block.DataQty
                    .HWDataType = block.DataTypeName
                    .DASDataType = block.DataTypeName

                    If block.RefreshInterval.HasValue Then
                        ' A null interval leaves RefreshRate null, which is inserted as DBNull; 2
                        ' becomes 2000.
                        .RefreshRate = block.RefreshInterval.GetValueOrDefault * 1000
                    End If
                    ' Blocks are always read-only in the new table.
                    .HWRead = True
                    .HWWrite = False
                    ' A block is its own group, e.g. ChannelID 12 gives group "12".
                    .GroupNumber = .ChannelID.ToString

                    Dim isCEmData As Boolean = False
                    Dim isHeaderBlock As Boolean = False
                    Dim isCalHistoryBlock As Boolean = False
                    Dim isVMCHeaderBlock As Boolean = False
                    Dim isJulianHeaderBlock As Boolean = False
                    ' Only addresses that start with "CEmData" and also contain "CemsInfo",
                    ' ignoring case, count; "X.CEmData.CemsInfo" fails because IndexOf must be 0.
                    If Not String.IsNullOrEmpty(block.DataAddress) AndAlso block.DataAddress.IndexOf("CEmData", StringComparison.InvariantCultureIgnoreCase) = 0 AndAlso block.DataAddress.IndexOf("CemsInfo", StringComparison.InvariantCultureIgnoreCase) >= 0 Then
                        isCEmData = True
                    End If
                    If isCEmData Then
                        ' This tag is overwritten below when the block is also a header block.
                        .Attributes = "VMC"
                    End If

                    ' Any block whose name contains "HDR" in any case is a header, whatever its
                    ' address.
                    If Not String.IsNullOrEmpty(block.BlockName) AndAlso block.BlockName.IndexOf("HDR", StringComparison.InvariantCultureIgnoreCase) >= 0 Then
                        isHeaderBlock = True
                    End If
                    If isHeaderBlock Then
                        ' CalHistory wins over Julian, and it is checked on the address first and
                        ' then on a "Cals" name.
                        If Not String.IsNullOrEmpty(block.DataAddress) AndAlso block.DataAddress.IndexOf("CalHistory", StringComparison.InvariantCultureIgnoreCase) >= 0 Then
                            isCalHistoryBlock = True
                        ElseIf Not String.IsNullOrEmpty(block.BlockName) AndAlso block.BlockName.IndexOf("Cals", StringComparison.InvariantCultureIgnoreCase) >= 0 Then
                            isCalHistoryBlock = True
                        End If
                        If Not isCalHistoryBlock Then
                            If Not String.IsNullOrEmpty(block.DataAddress) AndAlso block.DataAddress.IndexOf("Julian", StringComparison.InvariantCultureIgnoreCase) >= 0 Then
                                isJulianHeaderBlock = True
                            ElseIf Not String.IsNullOrEmpty(block.BlockName) AndAlso block.BlockName.IndexOf("Julian", StringComparison.InvariantCultureIgnoreCase) >= 0 Then
                                isJulianHeaderBlock = True
                            End If
                        End If
                        ' A header that is neither calibration history nor Julian is a VMC header.
                        ' For example, "Unit1 HDR" with no CalHistory, Cals or Julian text gives
                        ' VMCHDR.
                        isVMCHeaderBlock = Not (isJulianHeaderBlock OrElse isCalHistoryBlock)
                    End If

                    ' Header tags replace any earlier "VMC" value rather than being appended to
                    ' it.
                    If isHeaderBlock Then
                        If isCalHistoryBlock Then
                            .Attributes = "CALHDR"
                        ElseIf isVMCHeaderBlock Then
                            .Attributes = "VMCHDR"
                        ElseIf isJulianHeaderBlock Then
                            .Attributes = "JULIANHDR"
                        Else
                            .Attributes = "HDR"
                        End If
                    End If

                    ' The remap applies only to Julian and VMC headers on a device found by
                    ' DeviceID whose driver is "ASGESRTP" or whose PLC type is "GEPAC";
                    ' calibration headers keep their address.
                    If (isJulianHeaderBlock OrElse isVMCHeaderBlock) AndAlso ios2Devices IsNot Nothing Then
                        Dim dev As IOS2DeviceRecord = Nothing
                        If ios2Devices.TryGetValue(.DeviceID, dev) Then
                            If dev.DriverName = "ASGESRTP" OrElse dev.PLCType = "GEPAC" Then
                                ' The upper-cased copy makes the comparisons below
                                ' case-insensitive while the other addresses stay untouched.
                                Dim addr As String = .HWAddress.ToUpper
                                If addr = "CHISTORYJULIANMINUTES[0]" Then
                                    .HWAddress = "%W101"

                                ElseIf addr = "CHISTORY[0].CEMSINFOVALUES[0]" Then
                                    ' History indexes 0 through 35 each map to a fixed address
                                    ' 11000 higher than the one before; any other address keeps
                                    ' its original text.
                                    .HWAddress = "%W21001"
                                ElseIf addr = "CHISTORY[1].CEMSINFOVALUES[0]" Then
                                    .HWAddress = "%W32001"
                                ElseIf addr = "CHISTORY[2].CEMSINFOVALUES[0]" Then
                                    .HWAddress = "%W43001"
                                ElseIf addr = "CHISTORY[3].CEMSINFOVALUES[0]" Then
                                    .HWAddress = "%W54001"
                                ElseIf addr = "CHISTORY[4].CEMSINFOVALUES[0]" Then
                                    .HWAddress = "%W65001"
                                ElseIf addr = "CHISTORY[5].CEMSINFOVALUES[0]" Then
                                    .HWAddress = "%W76001"
                                ElseIf addr = "CHISTORY[6].CEMSINFOVALUES[0]" Then
                                    .HWAddress = "%W87001"
                                ElseIf addr = "CHISTORY[7].CEMSINFOVALUES[0]" Then
                                    .HWAddress = "%W98001"
                                ElseIf addr = "CHISTORY[8].CEMSINFOVALUES[0]" Then
                                    .HWAddress = "%W109001"
                                ElseIf addr = "CHISTORY[9].CEMSINFOVALUES[0]" Then
                                    .HWAddress = "%W120001"
                                ElseIf addr = "CHISTORY[10].CEMSINFOVALUES[0]" Then
                                    .HWAddress = "%W131001"
                                ElseIf addr = "CHISTORY[11].CEMSINFOVALUES[0]" Then
                                    .HWAddress = "%W142001"
                                ElseIf addr = "CHISTORY[12].CEMSINFOVALUES[0]" Then
                                    .HWAddress = "%W153001"
                                ElseIf addr = "CHISTORY[13].CEMSINFOVALUES[0]" Then
                                    .HWAddress = "%W164001"
                                ElseIf addr = "CHISTORY[14].CEMSINFOVALUES[0]" Then
                                    .HWAddress = "%W175001"
                                ElseIf addr = "CHISTORY[15].CEMSINFOVALUES[0]" Then
                                    .HWAddress = "%W186001"
                                ElseIf addr = "CHISTORY[16].CEMSINFOVALUES[0]" Then
                                    .HWAddress = "%W197001"
                                ElseIf addr = "CHISTORY[17].CEMSINFOVALUES[0]" Then
                                    .HWAddress = "%W208001"
                                ElseIf addr = "CHISTORY[18].CEMSINFOVALUES[0]" Then
                                    .HWAddress = "%W219001"
                                ElseIf addr = "CHISTORY[19].CEMSINFOVALUES[0]" Then
                                    .HWAddress = "%W230001"
                                ElseIf addr = "CHISTORY[20].CEMSINFOVALUES[0]" Then
                                    .HWAddress = "%W241001"
                                ElseIf addr = "CHISTORY[21].CEMSINFOVALUES[0]" Then
                                    .HWAddress = "%W252001"
                                ElseIf addr = "CHISTORY[22].CEMSINFOVALUES[0]" Then
                                    .HWAddress = "%W263001"
                                ElseIf addr = "CHISTORY[23].CEMSINFOVALUES[0]" Then
                                    .HWAddress = "%W274001"
                                ElseIf addr = "CHISTORY[24].CEMSINFOVALUES[0]" Then
                                    .HWAddress = "%W285001"
                                ElseIf addr = "CHISTORY[25].CEMSINFOVALUES[0]" Then
                                    .HWAddress = "%W296001"
                                ElseIf addr = "CHISTORY[26].CEMSINFOVALUES[0]" Then
                                    .HWAddress = "%W307001"
                                ElseIf addr = "CHISTORY[27].CEMSINFOVALUES[0]" Then
                                    .HWAddress = "%W318001"
                                ElseIf addr = "CHISTORY[28].CEMSINFOVALUES[0]" Then
                                    .HWAddress = "%W329001"
                                ElseIf addr = "CHISTORY[29].CEMSINFOVALUES[0]" Then
                                    .HWAddress = "%W340001"
                                ElseIf addr = "CHISTORY[30].CEMSINFOVALUES[0]" Then
                                    .HWAddress = "%W351001"
                                ElseIf addr = "CHISTORY[31].CEMSINFOVALUES[0]" Then
                                    .HWAddress = "%W362001"
                                ElseIf addr = "CHISTORY[32].CEMSINFOVALUES[0]" Then
                                    .HWAddress = "%W373001"
                                ElseIf addr = "CHISTORY[33].CEMSINFOVALUES[0]" Then
                                    .HWAddress = "%W384001"
                                ElseIf addr = "CHISTORY[34].CEMSINFOVALUES[0]" Then
                                    .HWAddress = "%W395001"
                                ElseIf addr = "CHISTORY[35].CEMSINFOVALUES[0]" Then
                                    .HWAddress = "%W406001"
                                End If
                            End If
                        End If
                    End If

                End With

                ' The first record with a given ID stays, and later ones are only reported, so a
                ' duplicate never throws here.
                If Not ios6Channels.ContainsKey(ch.ChannelID) Then
                    ios6Channels.Add(ch.ChannelID, ch)
                Else
                    ' The same ID fills both placeholders, so the message names the converted
                    ' record's ChannelID rather than its BlockID.
                    sbMsgs.AppendLine(String.Format("Cannot convert block {0}. A block with ID {0} already exists.", ch.ChannelID))
                End If
            End While
        End Using
        Return True
    End Function

    ''' <summary>
    ''' Maps each IO2Channel row to an IOS6ChannelRecord, deciding the write flag, group number,
    ''' scaling and attribute tags from name, address and attribute text. Records whose ID is
    ''' already in ios6Channels, including IDs taken by blocks, are logged and skipped. It returns
    ''' True in every path that completes.
    ''' </summary>
    Private Shared Function CreateIOS6ChannelsForIOS2Channels(ios2Channels As IList(Of IOS2ChannelRecord), ios6Channels As Dictionary(Of Integer, IOS6ChannelRecord), sbMsgs As StringBuilder) As Boolean
        Using en As IEnumerator(Of IOS2ChannelRecord) = ios2Channels.GetEnumerator()
            While en.MoveNext
                Dim chan As IOS2ChannelRecord = en.Current
                Dim ch As New IOS6ChannelRecord()

                Dim isEraseProgBlock As Boolean = False
                Dim isCalHistoryVMC As Boolean = False

                ' An ERASEHDR attribute prevents the CALHDR tag below, even when the channel looks
                ' like calibration history.
                If Not String.IsNullOrEmpty(chan.SpecialAttribute) AndAlso chan.SpecialAttribute.IndexOf("ERASEHDR", StringComparison.InvariantCultureIgnoreCase) >= 0 Then
                    isEraseProgBlock = True
                End If
                ' A CalHistory address or a "Day 1" to "Day 9" name, in any case, marks
                ' calibration history. The name test is a substring match, so "Day 12" also
                ' matches.
                If Not String.IsNullOrEmpty(chan.DataAddress) AndAlso chan.DataAddress.IndexOf("CalHistory", StringComparison.InvariantCultureIgnoreCase) >= 0 Then
                    isCalHistoryVMC = True
                ElseIf Not String.IsNullOrEmpty(chan.ChannelName) AndAlso (chan.ChannelName.IndexOf("Day 1", StringComparison.InvariantCultureIgnoreCase) >= 0 OrElse _
                                                                           chan.ChannelName.IndexOf("Day 2", StringComparison.InvariantCultureIgnoreCase) >= 0 OrElse _
                                                                           chan.ChannelName.IndexOf("Day 3", StringComparison.InvariantCultureIgnoreCase) >= 0 OrElse _
                                                                           chan.ChannelName.IndexOf("Day 4", StringComparison.InvariantCultureIgnoreCase) >= 0 OrElse _
                                                                           chan.ChannelName.IndexOf("Day 5", StringComparison.InvariantCultureIgnoreCase) >= 0 OrElse _
                                                                           chan.ChannelName.IndexOf("Day 6", StringComparison.InvariantCultureIgnoreCase) >= 0 OrElse _
                                                                           chan.ChannelName.IndexOf("Day 7", StringComparison.InvariantCultureIgnoreCase) >= 0 OrElse _
                                                                           chan.ChannelName.IndexOf("Day 8", StringComparison.InvariantCultureIgnoreCase) >= 0 OrElse _
                                                                           chan.ChannelName.IndexOf("Day 9", StringComparison.InvariantCultureIgnoreCase) >= 0) Then
                    isCalHistoryVMC = True
                End If

                With ch
                    ' Channels keep their own ID, so only a clash with a block ID or a repeated
                    ' channel ID drops them.
                    .ChannelID = chan.ChannelID
                    .ChannelName = chan.ChannelName
                    .DeviceID = chan.DeviceID
                    .HWAddress = chan.DataAddress

                    If chan.Standalone Then
                        ' Standalone channels read one value themselves; the others get a null
                        ' quantity and refresh rate.
                        .HWQty = 1
                    Else
                        .HWQty = Nothing
                    End If
                    .HWDataType = chan.RawDataTypeName
                    .DASDataType = chan.ResultDataTypeName

                    If chan.Standalone Then
                        ' A missing interval reads as 0 here, e.g. null gives 0 and 3 gives 3000.
                        .RefreshRate = chan.StandaloneRefreshInterval.GetValueOrDefault * 1000
                        ' Only calibration-history channels may keep a 0 rate. For example, a
                        ' standalone "Flow" channel with interval 0 gets 10000.
                        If (.RefreshRate.GetValueOrDefault = 0) AndAlso Not isCalHistoryVMC Then
                            .RefreshRate = 10000  ' Getting a 0 value for a standalone channel won't work, so set to something.  Please check.
                        End If
                    Else
                        .RefreshRate = Nothing
                    End If
                    ' Every channel is readable; only the write flag varies.
                    .HWRead = True

                    Dim canWrite As Boolean = False
                    ' Three checks in turn can allow writing: name phrases, then address
                    ' fragments, then attribute keywords. Any one match is enough.
                    If Not String.IsNullOrEmpty(chan.ChannelName) AndAlso (chan.ChannelName.IndexOf("To PLC", StringComparison.InvariantCultureIgnoreCase) >= 0 OrElse _
                                                                           chan.ChannelName.IndexOf("Setpoint", StringComparison.InvariantCultureIgnoreCase) >= 0 OrElse _
                                                                           chan.ChannelName.IndexOf("Setting", StringComparison.InvariantCultureIgnoreCase) >= 0 OrElse _
                                                                           chan.ChannelName.IndexOf("Ref Value", StringComparison.InvariantCultureIgnoreCase) >= 0) Then
                        canWrite = True
                    ElseIf Not String.IsNullOrEmpty(chan.DataAddress) AndAlso (chan.DataAddress.IndexOf(".User", StringComparison.InvariantCultureIgnoreCase) >= 0 OrElse _
                                                                               chan.DataAddress.IndexOf("SysIOButtonInput", StringComparison.InvariantCultureIgnoreCase) >= 0 OrElse _
                                                                               chan.DataAddress.IndexOf("CPLC.Input", StringComparison.InvariantCultureIgnoreCase) >= 0) Then
                        canWrite = True
                    ElseIf Not String.IsNullOrEmpty(chan.SpecialAttribute) AndAlso (chan.SpecialAttribute.IndexOf("WRITE", StringComparison.InvariantCultureIgnoreCase) >= 0 OrElse _
                                                                                    chan.SpecialAttribute.IndexOf("SETCLOCK", StringComparison.InvariantCultureIgnoreCase) >= 0 OrElse _
                                                                                    chan.SpecialAttribute.IndexOf("ERASEHDR", StringComparison.InvariantCultureIgnoreCase) >= 0) Then
                        canWrite = True
                    End If
                    ' Checked last, so an attribute starting with ALARM turns writing off even if
                    ' an earlier test turned it on, e.g. "ALARM WRITE" gives False.
                    If Not String.IsNullOrEmpty(chan.SpecialAttribute) AndAlso chan.SpecialAttribute.StartsWith("ALARM", StringComparison.InvariantCultureIgnoreCase) Then
                        canWrite = False
                    End If

                    .HWWrite = canWrite

                    Dim parsedUnitID As Integer = 0
                    ' TryParse fails on Nothing or non-numeric text, leaving UnitID null and
                    ' parsedUnitID 0, which the group number logic below relies on.
                    If Integer.TryParse(chan.UnitID, parsedUnitID) Then
                        .UnitID = parsedUnitID
                    End If

                    Dim isVMCChannel As Boolean = False
                    ' IDs from 10000 to 99999 whose last four digits are 1000–1999 are VMC
                    ' channels grouped by their ten-thousands. For example, 21500 has 1500 as its
                    ' remainder, giving group "20000VMC".
                    If (Not (chan.ChannelID < 10000 OrElse chan.ChannelID > 99999)) AndAlso ((chan.ChannelID Mod 10000) >= 1000 AndAlso (chan.ChannelID Mod 10000) <= 1999) Then
                        isVMCChannel = True
                        .GroupNumber = String.Concat((chan.ChannelID - (chan.ChannelID Mod 10000)).ToString(), "VMC")
                    ElseIf Not String.IsNullOrEmpty(chan.DataAddress) AndAlso (chan.DataAddress.IndexOf("CEmData", StringComparison.InvariantCultureIgnoreCase) = 0 _
                        OrElse chan.DataAddress.IndexOf("CProcessCode", StringComparison.InvariantCultureIgnoreCase) = 0) _
                        AndAlso chan.DataAddress.IndexOf("CemsInfo", StringComparison.InvariantCultureIgnoreCase) >= 0 Then
                        isVMCChannel = True
                        If parsedUnitID <> 0 Then
                            ' A parsed unit 3 gives "3VMC". Without a unit, the first character of
                            ' the ID is used instead, so channel 4512 gives "4VMC".
                            .GroupNumber = String.Concat(parsedUnitID.ToString, "VMC")
                        Else
                            .GroupNumber = String.Concat(.ChannelID.ToString().ToCharArray()(0), "VMC")
                        End If
                    Else
                        ' Other channels are grouped by hundreds, e.g. 2345 gives "2300" and 57
                        ' gives "0".
                        .GroupNumber = (chan.ChannelID - (chan.ChannelID Mod 100)).ToString()
                    End If

                    If chan.RawMin.HasValue Then
                        ' Going through ToString keeps the Single's short printed form, so 0.1F
                        ' becomes 0.1D and not its longer binary expansion. Both the formatting
                        ' and the conversion back to Decimal follow the current culture.
                        .ScalingHWMin = CType((chan.RawMin.Value.ToString()), Decimal)
                    End If
                    If chan.RawMax.HasValue Then
                        .ScalingHWMax = CType((chan.RawMax.Value.ToString()), Decimal)
                    End If
                    If chan.ResultMin.HasValue Then
                        .ScalingDASMin = CType((chan.ResultMin.Value.ToString()), Decimal)
                    End If
                    If chan.ResultMax.HasValue Then
                        .ScalingDASMax = CType((chan.ResultMax.Value.ToString()), Decimal)
                    End If
                    .Attributes = chan.SpecialAttribute
                    ' Normalising to an empty string lets the Length tests below run without a
                    ' null check.
                    If String.IsNullOrEmpty(.Attributes) Then .Attributes = String.Empty

                    If isVMCChannel Then
                        If Not .Attributes.Length = 0 Then
                            ' Tags are joined with ";". For example, "WRITE" becomes "WRITE;VMC",
                            ' and an empty attribute becomes just "VMC".
                            .Attributes = String.Concat(.Attributes, ";")
                        End If
                        .Attributes = String.Concat(.Attributes, "VMC")
                    End If

                    ' A channel can get both tags, e.g. "WRITE;VMC;CALHDR", but never CALHDR when
                    ' ERASEHDR is present.
                    If Not isEraseProgBlock AndAlso isCalHistoryVMC Then
                        If Not .Attributes.Length = 0 Then
                            .Attributes = String.Concat(.Attributes, ";")
                        End If
                        .Attributes = String.Concat(.Attributes, "CALHDR")
                    End If
                End With

                If Not ios6Channels.ContainsKey(ch.ChannelID) Then
                    ios6Channels.Add(ch.ChannelID, ch)
                Else
                    ' Reported and skipped like duplicate blocks; the first record with that ID
                    ' stays.
                    sbMsgs.AppendLine(String.Format("Cannot convert channel {0}. A block with ID {0} already exists.", ch.ChannelID))
                End If
            End While
        End Using
        Return True
    End Function

    ''' <summary>
    ''' Inserts every record through one prepared command, setting the parameter values again for
    ''' each row. It returns False when no connection opens or when an insert throws; rows inserted
    ''' before the failing one remain, because no transaction wraps the loop.
    ''' </summary>
    Private Shared Function InsertIOS6ChannelRecords(configdbFilename As String, ios6Channels As IEnumerable(Of IOS6ChannelRecord), sbMsgs As StringBuilder) As Boolean
        ' Holds the ID of the record being inserted so the exception message can name the row that
        ' failed.
        Dim channelID As Integer = 0
        Dim cn As OleDbConnection = Nothing
        Try
            cn = MSJetDB.OpenDB(configdbFilename)
            If cn Is Nothing Then Return False

            ' create the command object
            Dim sql As String = "INSERT INTO [IO6Channel] (ChannelID, ChannelName, DeviceID, HWAddress, HWQty, HWBit, HWDataType, DASDataType, RefreshRate, " & _
                "HWRead, HWWrite, Attributes, UnitID, GroupNumber, ScalingHWMin, ScalingHWMax, ScalingDASMin, ScalingDASMax) VALUES " & _
                "(@channelID, @channelName, @deviceID, @hwAddress, @hwQty, @hwBit, @hwDataType, @dasDataType, @refreshRate, @hwRead, @hwWrite, @attributes, @unitID, @groupNumber, " & _
                "@hwMin, @hwMax, @dasMin, @dasmax);"
            Using cmd As OleDbCommand = New OleDbCommand(sql, cn)
                ' OLE DB binds these parameters by position, not by name, so the order of
                ' these Add calls must follow the VALUES list exactly.
                Dim channelIDParam As OleDbParameter = cmd.Parameters.Add("@channelID", OleDbType.Integer)
                Dim channelNameParam As OleDbParameter = cmd.Parameters.Add("@channelID", OleDbType.VarChar, 100)
                Dim deviceIDParam As OleDbParameter = cmd.Parameters.Add("@deviceID", OleDbType.Integer)
                Dim hwAddressParam As OleDbParameter = cmd.Parameters.Add("@hwAddress", OleDbType.VarChar, 200)
                Dim hwQtyParam As OleDbParameter = cmd.Parameters.Add("@hwQty", OleDbType.Integer)
                ' Only the nullable columns are flagged; SetParamValue supplies DBNull for them
                ' when the record has no value.
                hwQtyParam.IsNullable = True
                Dim hwBitParam As OleDbParameter = cmd.Parameters.Add("@hwBit", OleDbType.SmallInt)
                hwBitParam.IsNullable = True
                Dim hwDataTypeParam As OleDbParameter = cmd.Parameters.Add("@hwDataType", OleDbType.VarChar, 30)
                Dim dasDataTypeParam As OleDbParameter = cmd.Parameters.Add("@dasDataType", OleDbType.VarChar, 30)
                Dim refreshRateParam As OleDbParameter = cmd.Parameters.Add("@refreshRate", OleDbType.Integer)
                refreshRateParam.IsNullable = True
                Dim hwReadParam As OleDbParameter = cmd.Parameters.Add("@hwRead", OleDbType.Boolean)
                Dim hwWriteParam As OleDbParameter = cmd.Parameters.Add("@hwWrite", OleDbType.Boolean)
                ' Lengths here limit text sizes, e.g. 30 for attributes and 10 for the group
                ' number, so longer values such as a long VMC group tag need room in these sizes.
                Dim attributesParam As OleDbParameter = cmd.Parameters.Add("@attributes", OleDbType.VarChar, 30)
                ' The Integer? UnitID is bound to a text parameter, so the number is written into
                ' a VarChar column.
                Dim unitIDParam As OleDbParameter = cmd.Parameters.Add("@unitID", OleDbType.VarChar, 10)
                Dim groupNumberParam As OleDbParameter = cmd.Parameters.Add("@groupNumber", OleDbType.VarChar, 10)
                ' The Decimal scaling values are bound as Single, so they go back to single
                ' precision on insert.
                Dim hwMinParam As OleDbParameter = cmd.Parameters.Add("@hwMin", OleDbType.Single)
                hwMinParam.IsNullable = True
                Dim hwMaxParam As OleDbParameter = cmd.Parameters.Add("@hwMax", OleDbType.Single)
                hwMaxParam.IsNullable = True
                Dim dasMinParam As OleDbParameter = cmd.Parameters.Add("@dasMin", OleDbType.Single)
                dasMinParam.IsNullable = True
                Dim dasMaxParam As OleDbParameter = cmd.Parameters.Add("@dasmax", OleDbType.Single)
                dasMaxParam.IsNullable = True

                ' insert the records
                Using en As IEnumerator(Of IOS6ChannelRecord) = ios6Channels.GetEnumerator()
                    While en.MoveNext
                        Dim ch As IOS6ChannelRecord = en.Current
                        ' Set before the parameters so a failure in any of them reports the right
                        ' channel.
                        channelID = ch.ChannelID

                        SetParamValue(channelIDParam, ch.ChannelID)
                        SetParamValue(channelNameParam, ch.ChannelName)
                        SetParamValue(deviceIDParam, ch.DeviceID)
                        SetParamValue(hwAddressParam, ch.HWAddress)
                        ' A Nullable without a value boxes to Nothing when passed as Object, so
                        ' SetParamValue writes DBNull for it.
                        SetParamValue(hwQtyParam, ch.HWQty)
                        SetParamValue(hwBitParam, ch.HWBit)
                        SetParamValue(hwDataTypeParam, ch.HWDataType)
                        SetParamValue(dasDataTypeParam, ch.DASDataType)
                        SetParamValue(refreshRateParam, ch.RefreshRate)
                        ' A missing flag is written as False rather than null.
                        SetParamValue(hwReadParam, ch.HWRead.GetValueOrDefault)
                        SetParamValue(hwWriteParam, ch.HWWrite.GetValueOrDefault)
                        SetParamValue(attributesParam, ch.Attributes)
                        SetParamValue(unitIDParam, ch.UnitID)
                        SetParamValue(groupNumberParam, ch.GroupNumber)
                        SetParamValue(hwMinParam, ch.ScalingHWMin)
                        SetParamValue(hwMaxParam, ch.ScalingHWMax)
                        SetParamValue(dasMinParam, ch.ScalingDASMin)
                        SetParamValue(dasMaxParam, ch.ScalingDASMax)

                        ' Each record is one separate insert; an exception leaves the loop and the
                        ' rest are not tried.
                        cmd.ExecuteNonQuery()
                    End While
                End Using
            End Using
        Catch ex As Exception
            sbMsgs.Append(String.Format("Channel {0}: ", channelID))
            sbMsgs.Append("EXCEPTION: ")
            sbMsgs.AppendLine(ex.Message)
            Return False
        Finally
            If cn IsNot Nothing Then cn.Close()
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Writes DBNull for Nothing and for empty strings, and the value itself otherwise. An empty
    ''' ChannelName or Attributes therefore becomes NULL rather than "".
    ''' </summary>
    Private Shared Sub SetParamValue(p As OleDbParameter, v As Object)
        If v Is Nothing Then
            p.Value = DBNull.Value
        ElseIf TypeOf v Is String AndAlso String.IsNullOrEmpty(v.ToString) Then
            p.Value = DBNull.Value
        Else
            p.Value = v
        End If
    End Sub

End Class
