Imports Lantarel.Breeze.DataSubst.SimpleWrappers

''' <summary>
''' Keeps one merged monitor data array and a list of status blocks built from it. From these it
''' produces a rolling percent availability for each requested hour: good hours divided by good plus
''' invalid hours. Down hours count in neither total. The window holds at most 8760 counted hours
''' and reaches back at most 26280 indexes from the hour being reported.
''' </summary>
Public Class CDSAvailabilitySummary
    Implements IGetAvailabilities

    ''' <summary>
    ''' Decides the block boundaries and the hour limits. Part75Standard breaks blocks at quarter
    ''' starts only, the two ozone rules also break them at 1 May, and Part75OzoneOnly counts only
    ''' May to September hours.
    ''' </summary>
    Private intAvailRule As CDSDefs.CDSAvailabilityRules = CDSDefs.CDSAvailabilityRules.Part75Standard
    ''' <summary>
    ''' When False, an invalid run is counted whole as soon as its first hour enters the window.
    ''' </summary>
    Private blnUseHourlyAvail As Boolean = True
    ''' <summary>
    ''' Status blocks begin at this date's index, and availability requests before it are refused.
    ''' </summary>
    Private dtmCertDate As DateTime
    Private mdaMonitorArray As New CDSMonitorDataArray("")
    ''' <summary>
    ''' Runs of equal status in index order. This stays Nothing until AddData has built it, and
    ''' every method that reads it needs at least one block.
    ''' </summary>
    Private sbaStatusBlocks() As CDSStatusBlockData
    ''' <summary>
    ''' The format string passed to Format for each output value before it is stored.
    ''' </summary>
    Private strAvailFormat As String = "0.0"

#Region "Constructors"
    Public Sub New()

    End Sub

    Public Sub New(ByVal intNewAvailRule As CDSDefs.CDSAvailabilityRules, ByVal dtmNewCert As DateTime, _
                   Optional ByVal blnUseHourlyAvailabilities As Boolean = True, Optional ByVal strNewFormat As String = "0.0")
        intAvailRule = intNewAvailRule
        blnUseHourlyAvail = blnUseHourlyAvailabilities
        dtmCertDate = dtmNewCert
        strAvailFormat = strNewFormat
    End Sub

#End Region
#Region "Properties"
    ''' <summary>
    ''' Set the rules for calculating availabilities on this unit.  (Part 75, etc.)
    ''' </summary>
    ''' <value>CDSAvailabilityRules enumeration with the rule sets available in this class.</value>
    ''' <returns>CDSAvailabilityRules</returns>
    ''' <remarks>If it does not include hourly availabilities, method invalidates any partial 
    ''' hours of data missing and relies whole hours must be invalid.  If it does include 
    ''' hourly availabilities, every invalid data point is accounted for.</remarks>
    Public Property AvailabilityRule() As CDSDefs.CDSAvailabilityRules
        Get
            Return intAvailRule
        End Get
        Set(ByVal value As CDSDefs.CDSAvailabilityRules)
            intAvailRule = value
        End Set
    End Property
    ''' <summary>
    ''' If True, uses percentages of an hour to determine availabilities.  If False, 
    ''' all valid data must be complete hours.
    ''' </summary>
    ''' <value>Boolean.  True includes hourly data, False uses hours only</value>
    ''' <returns>Boolean</returns>
    ''' <remarks>Setting value to True means that the method will include hourly availabilities.
    ''' When this setting is set to False, it invalidates any partial hours of data missing and relies
    ''' on whole invalid hours for calculations.</remarks>
    Public Property UseHourlyAvailabilities() As Boolean
        Get
            Return blnUseHourlyAvail
        End Get
        Set(ByVal value As Boolean)
            blnUseHourlyAvail = value
        End Set
    End Property
    ''' <summary>
    ''' Certification Date of the unit.
    ''' </summary>
    ''' <value>Date used as a reference for the certification.</value>
    ''' <returns>Date.</returns>
    Public Property CertDate() As Date
        Get
            Return dtmCertDate
        End Get
        Set(ByVal value As Date)
            dtmCertDate = value
        End Set
    End Property
    ''' <summary>
    ''' Read/Write.  Sets a string that is used to format data points.
    ''' </summary>
    ''' <value>String used to define the format of the data points.</value>
    ''' <returns>String.</returns>
    ''' <remarks>This is the same format used in the VisualBasic.Format command.</remarks>
    Public Property FormatString() As String
        Get
            Return strAvailFormat
        End Get
        Set(ByVal value As String)
            ' Only numeric format strings that evaluate to zero, such as "0", "0.0" or "0.00", are
            ' kept. Anything else falls back to "0.0". The constructor stores its format argument
            ' without this check.
            If IsNumeric(value) AndAlso CSng(value) = 0 Then
                strAvailFormat = value
            Else
                strAvailFormat = "0.0"
            End If
        End Set
    End Property
    ''' <summary>
    ''' Read-Only. The earliest date of the data present for the monitor.  If you've used AddData(), 
    ''' it returns the earliest time used there; if you've used Definitions, it returns the StartTime
    ''' property of mdaMonitorArray.
    ''' </summary>
    ''' <value>Nothing; Read-Only</value>
    ''' <returns>Date indicating earliest available data point.</returns>
    Public ReadOnly Property EarliestDataDate() As Date
        Get
            EarliestDataDate = mdaMonitorArray.StartTime()
        End Get
    End Property
    ''' <summary>
    ''' Read-Only.  Returns the latest date of data points present for the monitor. If you've used
    ''' AddData(), it returns the latest time used there; if you've uesd Definitions, it returns
    ''' the value in mdaMonitorArray.EndTime
    ''' </summary>
    ''' <value>Nothing, read-only</value>
    ''' <returns>Date representing latest available data point</returns>
    Public ReadOnly Property LatestDataDate() As Date
        Get
            LatestDataDate = mdaMonitorArray.EndTime()
        End Get
    End Property
#End Region
#Region "Methods"
    ''' <summary>
    ''' This method is provided for importing lb/hr data into the calculations at a later time.
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Function AddData(ByVal mdaData As CDSMonitorDataArray) As Boolean
        Dim blnAns As Boolean      'Answer result to be returned to calling sub.

        'Set the first value if there is no data present.
        If mdaMonitorArray.DataCount = 0 Then
            ' The first merge fixes the start time and interval that every later index refers to.
            mdaMonitorArray.StartTime() = mdaData.StartTime
            mdaMonitorArray.SecondsInterval() = mdaData.SecondsInterval
        End If

        'Merge data into mdaMonitor using the method at the array.
        blnAns = mdaMonitorArray.MergeDataArrays(mdaData)

        ' A failed merge is reported, but the blocks are still rebuilt and False is returned.
        If blnAns = False Then CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "AvailSumm: AddData", "CDS-A001", "Data merge not successful.  Starttime: " & mdaData.StartTime & "Count: " & mdaData.DataCount)

        ' Block indexes point into mdaMonitorArray, so they must be rebuilt after every merge.
        RecalculateStatusBlocks()

        Return blnAns
    End Function

    ''' <summary>
    ''' This method tells you whether or not there is enough data provided to determine percents. You provide it a target date, and then, if the target date is older than the certification date, it checks the time to see if there are enough hours between certification and the target date to make percents.
    ''' </summary>
    ''' <param name="dtmTargetDate">Target Date from which to count hours of non-invalid data.  If this period begins prior to certification date, it is set to prior to certification date.</param>
    ''' <returns>Boolean</returns>
    Public Function HasEnoughData(ByVal dtmTargetDate As Date) As Boolean
        ' Returns True in two cases. The first is when certification is at or after the first
        ' stored hour. The second is when the earliest blocks hold enough counted hours: 8760 good
        ' plus invalid hours, or 3672 in-season hours for the ozone-only rule. Down hours never
        ' count.
        Dim blnAns As Boolean         'Answer to be returned to calling subroutine.

        If mdaMonitorArray.DataCount = 0 Then
            blnAns = False
        Else
            Dim lngTargetIndex = CertIndex()                          'Find certification index.
            ' Certification at or after the first stored hour gives True whatever the target. The
            ' hour counts below run only when the data begins after certification.
            If lngTargetIndex >= 0 Then                               'No need to test other data.
                blnAns = True
            Else                                                    'We also need to find 
                'Set index of target date.
                Dim lngDataHours = mdaMonitorArray.DateToIndex(dtmTargetDate)

                'If datahours is greater than datacount, then we know that we don't have enough data.
                If lngDataHours >= mdaMonitorArray.DataCount Or lngDataHours < 0 Then
                    CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "AvailSumm:  HasEnoughData", _
                                                      "CDS-A002", "Index out of range.  " & dtmTargetDate & " is not between [" _
                                                      & mdaMonitorArray.StartTime & "," & mdaMonitorArray.EndTime & "].")
                    blnAns = False
                Else                                                      'We're inside the range of data.
                    'Test for the hours rule set.  If there are more than 26280 hours of data from the target date, then
                    '  we can return True because we don't need percents.
                    Dim blnHasAllHours As Boolean = False
                    Select Case intAvailRule
                        Case CDSDefs.CDSAvailabilityRules.Part75Standard, _
                             CDSDefs.CDSAvailabilityRules.Part75Ozone, _
                             CDSDefs.CDSAvailabilityRules.Part75OzoneOnly
                            ' The target's index counts the stored intervals before it. 26280 is 3
                            ' × 8760.
                            If lngDataHours >= CDSDefs.CDSMaxLookBackHours Then blnHasAllHours = True
                    End Select

                    If blnHasAllHours Then
                        'We have definitive answer.  There are more than 26280 hours worth of data.
                        blnAns = True
                    Else
                        'We don't have a definitive answer yet.  We'll need to iterate through the array to find it.
                        Select Case intAvailRule
                            Case CDSDefs.CDSAvailabilityRules.Part75Standard, _
                                 CDSDefs.CDSAvailabilityRules.Part75Ozone
                                'We'll need to find the status block in which the target date resides.
                                Dim intBlockCtr As Integer = 0                        'Used for cycling through the blocks.  Starts with 0.
                                Dim blnFoundAns As Boolean = False                    'Used to show we get an answer and loop may end.
                                Dim lngGoodHours As Integer = 0                       'Counter, used to track good hours.
                                Dim lngInvalidHours As Integer = 0                    'Counter, used to track invalid hours.
                                ' The count runs forward from the first block, not backward from
                                ' the target. It stops once good plus invalid hours reach 8760 or
                                ' the blocks run out. At least one block must exist.
                                While blnFoundAns = False
                                    'Select Case based on the validity of the block in question.
                                    Select Case sbaStatusBlocks(intBlockCtr).intValidity
                                        'If it's good, add to Good Hours.
                                        '  If not, then if it's invalid, add to Invalid Hours.
                                        Case CDSDefs.CDSValidityTags.Good
                                            lngGoodHours += sbaStatusBlocks(intBlockCtr).intBlockSize
                                        Case CDSDefs.CDSValidityTags.Invalid
                                            lngInvalidHours += sbaStatusBlocks(intBlockCtr).intBlockSize
                                    End Select

                                    'If, now that we've added a block, we have reach out 8760 hours, then we can exit.
                                    If lngGoodHours + lngInvalidHours >= CDSDefs.CDSP75_NeededOpHours Then
                                        blnFoundAns = True

                                        'Now we need to test if we went over.  To do so, we'll calculate the difference between the end of
                                        '   the block and the last date for which we have incoming data.
                                        Dim lngStartTrimOver As Integer = sbaStatusBlocks(intBlockCtr).intStartIndex + _
                                                                          sbaStatusBlocks(intBlockCtr).intBlockSize - _
                                                                          1 - lngDataHours

                                        'This amount is the amount that needs to be removed from either good or invalid hours.
                                        '  If it's less than 0, then there is no extra data and we don't need to worry about it.
                                        If lngStartTrimOver > 0 Then
                                            Select Case sbaStatusBlocks(intBlockCtr).intValidity
                                                Case CDSDefs.CDSValidityTags.Good
                                                    lngGoodHours -= lngStartTrimOver
                                                Case CDSDefs.CDSValidityTags.Invalid
                                                    lngInvalidHours -= lngStartTrimOver
                                            End Select
                                        End If
                                    Else
                                        'If we aren't there yet, add to the block counter, but make sure that 
                                        '   we haven't reached the end of the blocks.
                                        intBlockCtr += 1
                                        ' Running out of blocks ends the count with whatever total
                                        ' was reached.
                                        If intBlockCtr >= sbaStatusBlocks.Length Then blnFoundAns = True
                                    End If
                                End While

                                'Test to see if there are 8760 hours worth of hours to calculate.
                                If lngGoodHours + lngInvalidHours >= CDSDefs.CDSP75_NeededOpHours Then blnAns = True
                            Case CDSDefs.CDSAvailabilityRules.Part75OzoneOnly
                                'Test to see if we are outside the date range necessary for ozeone availabilities
                                'Do processing.
                                'Initialize results variable.
                                blnAns = False

                                'We'll need to find the status block in which the target date resides.
                                Dim intBlockCtr As Integer = 0                        'Used for cycling through the blocks.  Starts with 0.
                                Dim blnFoundAns As Boolean = False                    'Used to show we get an answer and loop may end.
                                Dim lngGoodHours As Integer = 0                       'Counter, used to track good hours.
                                Dim lngInvalidHours As Integer = 0                    'Counter, used to track invalid hours.
                                While blnFoundAns = False
                                    'Check first the month of the block.
                                    Dim lngMonthOfBlock As Integer = mdaMonitorArray.IndexToDate(sbaStatusBlocks(intBlockCtr).intStartIndex).Month
                                    ' Only blocks that start in May to September count. 3672 is
                                    ' the 153 days of May through September times 24.
                                    If lngMonthOfBlock >= 5 AndAlso lngMonthOfBlock <= 9 Then
                                        'Select Case based on the validity of the block in question.
                                        Select Case sbaStatusBlocks(intBlockCtr).intValidity
                                                'If it's good, add to Good Hours.
                                                '  If not, then if it's invalid, add to Invalid Hours.
                                            Case CDSDefs.CDSValidityTags.Good
                                                lngGoodHours += sbaStatusBlocks(intBlockCtr).intBlockSize
                                            Case CDSDefs.CDSValidityTags.Invalid
                                                lngInvalidHours += sbaStatusBlocks(intBlockCtr).intBlockSize
                                        End Select
                                    End If

                                    'If, now that we've added a block, we have reach out 3672 hours, then we can exit.
                                    If lngGoodHours + lngInvalidHours >= CDSDefs.CDSOzone_NeededOpHours Then
                                        blnFoundAns = True

                                        'Now we need to test if we went over.  To do so, we'll calculate the difference between the end of
                                        '   the block and the last date for which we have incoming data.
                                        Dim lngStartTrimOver As Integer = sbaStatusBlocks(intBlockCtr).intStartIndex + _
                                                                          sbaStatusBlocks(intBlockCtr).intBlockSize - _
                                                                          1 - lngDataHours

                                        'This amount is the amount that needs to be removed from either good or invalid hours.
                                        '  If it's less than 0, then there is no extra data and we don't need to worry about it.
                                        If lngStartTrimOver > 0 AndAlso lngMonthOfBlock >= 5 AndAlso lngMonthOfBlock <= 9 Then
                                            Select Case sbaStatusBlocks(intBlockCtr).intValidity
                                                Case CDSDefs.CDSValidityTags.Good
                                                    lngGoodHours -= lngStartTrimOver
                                                Case CDSDefs.CDSValidityTags.Invalid
                                                    lngInvalidHours -= lngStartTrimOver
                                            End Select
                                        End If
                                    Else
                                        'If we aren't there yet, add to the block counter, but make sure that 
                                        '   we haven't reached the end of the blocks.
                                        intBlockCtr += 1
                                        If intBlockCtr >= sbaStatusBlocks.Length Then blnFoundAns = True
                                    End If
                                End While

                                'Test to see if there are 3672 hours worth of hours to calculate.
                                If lngGoodHours + lngInvalidHours >= CDSDefs.CDSOzone_NeededOpHours Then blnAns = True
                        End Select
                    End If
                End If
            End If
        End If

        HasEnoughData = blnAns
    End Function
    ''' <summary>
    ''' Tells whether there is a newer status block recalculated out and whether or not we're either sure 
    ''' we aren't at the end of a block of invalid data, or if we need to tell the computation across
    ''' both the available and invalid (back to back), to make sure the computation included the entirety
    ''' of each status block.
    ''' </summary>
    Public Function LastBlockIsIncomplete() As Boolean
        'Initialize results variable.
        Dim blnAns = True

        ' Returns True when the data may end part way through an invalid run whose full length is
        ' not yet known. An empty block list also gives True.
        Dim intLastDataBlockIndex = sbaStatusBlocks.Length - 1
        If intLastDataBlockIndex < 0 Then
            blnAns = True
        Else
            'Select Case based on the validity of the block in question.
            Select Case sbaStatusBlocks(intLastDataBlockIndex).intValidity
                    'If we have a good data point in the last data with a number, then we're done and we know we 
                    '   have a complete data set terminating in good data.
                Case CDSDefs.CDSValidityTags.Good
                    ' Data ending on good hours closes every earlier block.
                    blnAns = False

                    'When we find a down block, we need to check to see if the next value is a beginning of the year
                Case CDSDefs.CDSValidityTags.Down
                    Select Case intAvailRule
                        Case CDSDefs.CDSAvailabilityRules.Part75Standard, _
                             CDSDefs.CDSAvailabilityRules.Part75Ozone, _
                             CDSDefs.CDSAvailabilityRules.Part75OzoneOnly
                            ' dtmNext is the hour just after the stored data. When it is hour 0 on
                            ' the 1st of January, April, July or October, or of May under the
                            ' ozone rules, a block would break there anyway. In that case the last
                            ' block is complete.
                            Dim dtmNext = mdaMonitorArray.EndTime().AddSeconds(mdaMonitorArray.SecondsInterval)
                            Dim intDDHH As Integer = dtmNext.Hour()
                            Dim intDDDD As Integer = dtmNext.Day()
                            Dim intDDMM As Integer = dtmNext.Month()

                            'If the next value is midnight on the last day of the quarter, then we can safely 
                            '   move on.
                            If intDDHH = 0 And intDDDD = 1 And _
                                (intDDMM = 1 OrElse intDDMM = 4 OrElse intDDMM = 7 OrElse intDDMM = 10 _
                                OrElse (intDDMM = 5 And intAvailRule <> CDSDefs.CDSAvailabilityRules.Part75Standard)) Then
                                blnAns = False
                            Else

                                'Try to find the value.
                                While intLastDataBlockIndex > 0 AndAlso _
                                                  sbaStatusBlocks(intLastDataBlockIndex).intValidity = _
                                                  CDSDefs.CDSValidityTags.Down
                                    ' Walks back over the trailing down blocks to the block before
                                    ' them. Only an invalid block there makes the result True. A
                                    ' Down result can only come from block 0.
                                    intLastDataBlockIndex -= 1
                                End While

                                'Once found, we need to find out what kind it is and if it is
                                'incomplete data.
                                Select Case sbaStatusBlocks(intLastDataBlockIndex).intValidity
                                    Case CDSDefs.CDSValidityTags.Good, CDSDefs.CDSValidityTags.Down
                                        blnAns = False
                                    Case CDSDefs.CDSValidityTags.Invalid
                                        blnAns = True
                                End Select
                            End If
                    End Select
                    'If the last data block is invalid, then we need to check to see if it 
                    '   could be a full 
                Case CDSDefs.CDSValidityTags.Invalid
                    Select Case intAvailRule
                        Case CDSDefs.CDSAvailabilityRules.Part75Standard, _
                             CDSDefs.CDSAvailabilityRules.Part75Ozone, _
                             CDSDefs.CDSAvailabilityRules.Part75OzoneOnly
                            ' This is the same boundary test for data that ends on invalid hours.
                            ' Any other end hour leaves the result True.
                            Dim dtmNext = mdaMonitorArray.EndTime().AddSeconds(mdaMonitorArray.SecondsInterval)
                            Dim intDDHH As Integer = dtmNext.Hour()
                            Dim intDDDD As Integer = dtmNext.Day()
                            Dim intDDMM As Integer = dtmNext.Month()

                            'If the next value is midnight on the last day of the quarter, then we can safely 
                            '   move on.
                            If intDDHH = 0 And intDDDD = 1 And _
                                (intDDMM = 1 OrElse intDDMM = 4 OrElse intDDMM = 7 OrElse intDDMM = 10 _
                                OrElse (intDDMM = 5 And intAvailRule <> CDSDefs.CDSAvailabilityRules.Part75Standard)) Then
                                blnAns = False
                            End If
                    End Select
            End Select
        End If

        Return blnAns
    End Function
    ''' <summary>
    ''' <para>Returns an array of CDSMonitorData for use in the availabilities portion of the availabilities summary.</para>
    ''' </summary>
    ''' <param name="dtmTargetDate">Target date for the first date represented in the array</param>
    ''' <param name="intDataCount">Total number of data points to be represented in the array</param>
    ''' <returns>CDSMonitorDataArray</returns>
    Public Function GetAvailabilities(ByVal dtmTargetDate As DateTime, ByVal intDataCount As Integer) As CDSMonitorDataArray Implements IGetAvailabilities.GetAvailabilities
        'Initialize results value for availabilities and data count calculations.
        Dim mdaResults As New CDSMonitorDataArray("")
        Dim intGoodHours As Integer = 0
        Dim intInvalidHours As Integer = 0

        'Pointers to the oldest data point still counted in the running totals.
        Dim lngStartFillIndex As Integer = 0
        Dim lngStartFillCount As Integer = 0
        Dim lngStartFillDataPoint As Integer = 0

        'Block and count at which the running totals begin.
        Dim lngAlternateStartIndex As Integer = 0
        Dim lngAlternateBlockCount As Integer = 0

        'First check to see if there is data present.  If there isn't, then throw an error message and return an empty array.
        If mdaMonitorArray Is Nothing OrElse mdaMonitorArray.DataCount = 0 Then
            CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "AvailSumm: GetAvailabilities", _
                                              "CDS-A003", "No data supplied.")
            ' Every refusal below also returns this same unfilled result array.
            Return mdaResults
        End If

        'Now we need to test to see if the certification date is present.  If it isn't and we don't recalculate existing average data
        'to calculate the percents(five-year block), throw an error and return an array.
        Dim intTargetIndex As Integer = mdaMonitorArray.DateToIndex(dtmTargetDate)
        Dim intRequestDataCount As Integer = intDataCount
        ' Status blocks begin at the certification index, so a target before it could not be
        ' placed in any block. Such requests get a warning and an empty array. When certification
        ' precedes the data, CertIndex is -1 and only the range checks below apply.
        If intTargetIndex < CertIndex() Then
            CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Warning, "AvailSumm: GetAvailabilities", _
                                              "CDS-A004", "Requested index is prior to certification.  Certification: " _
                                              & dtmCertDate & " Request: " & dtmTargetDate & ".")
            Return mdaResults
        End If

        'Now we need to test the index range to make sure that it fits within the indexes of the data set.  We'll throw an error and
        'return a blank array if it does not.
        If intTargetIndex < 0 Then
            CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "AvailSumm: GetAvailabilities", _
                                              "CDS-A005", "Index below range.  " & dtmTargetDate & " < " & mdaMonitorArray.StartTime & ".")
            Return mdaResults
        ElseIf intTargetIndex >= mdaMonitorArray.DataCount Then
            CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "AvailSumm: GetAvailabilities", _
                                              "CDS-A006", "Index above range.  " & dtmTargetDate & " > " & mdaMonitorArray.EndTime & ".")
            Return mdaResults
        ElseIf intTargetIndex + intDataCount - 1 >= mdaMonitorArray.DataCount Then
            CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, "AvailSumm: GetAvailabilities", _
                                              "CDS-A007", "Index & Count above range.  " & dtmTargetDate & " to " _
                                              & dtmTargetDate.AddSeconds((intDataCount - 1) * mdaMonitorArray.SecondsInterval) _
                                              & " > " & mdaMonitorArray.EndTime & ".")
            Return mdaResults
        End If

        'Here we check to see whether we have enough data to calculate percentages.
        If HasEnoughData(dtmTargetDate) = False Then
            CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Warning, "AvailSumm: GetAvailabilities", _
                                              "CDS-A008", "Attempting availabilities without supplying enough data.")
        End If

        'Preparing the counters so that, if we attempt to calculate availabilities, we will have them ready.
        '  We'll also determine the earliest invalid hour reference.
        Dim intStartPointerIndex As Integer = FindStatusBlockIndex(dtmTargetDate.AddSeconds((intDataCount - 1) * mdaMonitorArray.SecondsInterval))
        'Initialize return value
        Dim blnIsEarliestInvalidStartTime As Boolean
        Select Case sbaStatusBlocks(intStartPointerIndex).intValidity
            Case CDSDefs.CDSValidityTags.Good
                blnIsEarliestInvalidStartTime = False
            Case CDSDefs.CDSValidityTags.Down
                While intStartPointerIndex > 0 AndAlso _
                  sbaStatusBlocks(intStartPointerIndex).intValidity = CDSDefs.CDSValidityTags.Down
                    intStartPointerIndex -= 1
                End While

                If sbaStatusBlocks(intStartPointerIndex).intValidity = CDSDefs.CDSValidityTags.Invalid Then
                    blnIsEarliestInvalidStartTime = True
                Else
                    blnIsEarliestInvalidStartTime = False
                End If

            Case CDSDefs.CDSValidityTags.Invalid
                blnIsEarliestInvalidStartTime = True
        End Select
        If blnIsEarliestInvalidStartTime = True Then
            While intStartPointerIndex < sbaStatusBlocks.Length AndAlso _
                sbaStatusBlocks(intStartPointerIndex).intValidity <> CDSDefs.CDSValidityTags.Good
                intStartPointerIndex += 1
            End While

            If intStartPointerIndex >= sbaStatusBlocks.Length Then

                'Because we didn't get a result, then we will need to check to see if the last few days are a complete block
                intStartPointerIndex = FindStatusBlockIndex(dtmTargetDate.AddSeconds((intDataCount - 1) * mdaMonitorArray.SecondsInterval))

                ' No good block follows, so the message points at the block of the last requested
                ' hour.
                If LastBlockIsIncomplete() Then
                    CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Warning, "AvailSumm: GetAvailabilities", _
                                                      "CDS-A009", "Data supplied for availabilities ends with invalid data, " & _
                                                      "block size is indeterminate.  Invalid block starting at " _
                                                      & mdaMonitorArray.IndexToDate(sbaStatusBlocks(intStartPointerIndex).intStartIndex) & ".")
                End If
            End If
        End If
        Dim lngFullStartIndex = intTargetIndex

        Dim lngStartIndex As Integer = FindStatusBlockIndex(mdaMonitorArray.IndexToDate(lngFullStartIndex))
        ' This is the offset of the target hour inside its block. For example, a block starting at
        ' index 400 and a target at 403 give 3.
        Dim lngStartBlockCount As Integer = lngFullStartIndex - sbaStatusBlocks(lngStartIndex).intStartIndex


        Select Case intAvailRule
            Case CDSDefs.CDSAvailabilityRules.Part75Standard, CDSDefs.CDSAvailabilityRules.Part75Ozone, _
                 CDSDefs.CDSAvailabilityRules.Part75OzoneOnly
                'Here we determine whether the first data point is an invalid block and we are not using Hourly Availabilities.
                '  We will then need to change things around so that the process necessary for finding the invalid block
                '  happens later on.
                If sbaStatusBlocks(lngStartIndex).intValidity = CDSDefs.CDSValidityTags.Invalid AndAlso blnUseHourlyAvail = False Then
                    lngAlternateStartIndex = FindEndOfInvalidBlockIndex(lngStartIndex, intAvailRule)
                    Dim blnFoundNewStart As Boolean = False

                    'First test to see if we're at the last invalid block.
                    If lngAlternateStartIndex = sbaStatusBlocks.Length - 1 Then
                        'Skip the rest of the loop and assign as start values.
                        blnFoundNewStart = True
                    Else
                        'We also need to check whether we're at the end of the quarter, because we will need a new count set.
                        Dim dtmTestDate As Date = mdaMonitorArray.IndexToDate(sbaStatusBlocks(lngAlternateStartIndex).intStartIndex + _
                                                                                  sbaStatusBlocks(lngAlternateStartIndex).intBlockSize)
                        If dtmTestDate.Hour = 0 AndAlso dtmTestDate.Day = 1 Then
                            Select Case dtmTestDate.Month
                                Case 1, 4, 7, 10
                                    blnFoundNewStart = True
                            End Select
                        End If
                    End If

                    'Now that we've figured out out starting index, we can work our way up to the next lower block.
                    'Iterate upwards until we get to the highest invalid block or a complete invalid block.
                    While blnFoundNewStart = False
                        lngAlternateStartIndex += 1

                        'First test to see if we're at the last invalid block.
                        If lngAlternateStartIndex = sbaStatusBlocks.Length - 1 Then
                            'Skip the rest of the loop and assign as start values.
                            blnFoundNewStart = True
                        ElseIf sbaStatusBlocks(lngAlternateStartIndex).intValidity = CDSDefs.CDSValidityTags.Good Then
                            'Skip the test and assign as start values.
                            blnFoundNewStart = True
                        Else
                            'We also need to check whether we're at the end of the quarter, because we will need a new count set.
                            Dim dtmTestDate As Date = mdaMonitorArray.IndexToDate(sbaStatusBlocks(lngAlternateStartIndex).intStartIndex + _
                                                                                      sbaStatusBlocks(lngAlternateStartIndex).intBlockSize)
                            If dtmTestDate.Hour = 0 AndAlso dtmTestDate.Day = 1 Then
                                Select Case dtmTestDate.Month
                                    Case 1, 4, 7, 10
                                        blnFoundNewStart = True
                                End Select
                            End If
                        End If

                    End While

                    'Now assign the start values.
                    If sbaStatusBlocks(lngAlternateStartIndex).intValidity = CDSDefs.CDSValidityTags.Good Then
                        ' Stopping on a good block places lngFullStartIndex at its first hour.
                        ' Stopping on any other block places it at that block's last hour. For
                        ' example, a block starting at 200 with 5 hours gives 204.
                        lngAlternateBlockCount = 0
                        lngFullStartIndex = sbaStatusBlocks(lngAlternateStartIndex).intStartIndex
                    Else
                        lngAlternateBlockCount = sbaStatusBlocks(lngAlternateStartIndex).intBlockSize - 1
                        lngFullStartIndex = sbaStatusBlocks(lngAlternateStartIndex).intStartIndex + lngAlternateBlockCount
                    End If
                Else
                    ' Otherwise the seed starts at the target's own block and its offset inside
                    ' it.
                    lngAlternateStartIndex = lngStartIndex
                    lngAlternateBlockCount = lngStartBlockCount
                End If
        End Select

        Select Case intAvailRule
            Case CDSDefs.CDSAvailabilityRules.Part75Standard, CDSDefs.CDSAvailabilityRules.Part75Ozone
                Select Case sbaStatusBlocks(lngAlternateStartIndex).intValidity
                    Case CDSDefs.CDSValidityTags.Good
                        ' Seeds the totals with the target hour and the hours before it in the
                        ' same block. For example, an offset of 3 adds 4 hours. A down block adds
                        ' nothing.
                        intGoodHours += lngAlternateBlockCount + 1
                    Case CDSDefs.CDSValidityTags.Invalid
                        intInvalidHours += lngAlternateBlockCount + 1
                End Select

                'Now we need to populate the blocks of data with good and down data until we reach 8760 good hours.
                '  Here we set the start index as the end of the next block.
                '  Then we have to test to see if there's 8760 good hours, and if not, we need to calculate
                '  the precent.
                lngStartFillIndex = lngAlternateStartIndex - 1                   'Start with the previous block.
                Dim blnContinue As Boolean = False                              'Used to control the loop.

                ' The seeded block is block 0, so there is no earlier block to add.
                If lngStartFillIndex < 0 Then
                    'We're out of data.  Test to see if the 
                    blnContinue = True
                    lngStartFillCount = 0
                    lngStartFillIndex = 0

                    'Test to see if there's more than 26280 hours of data.  This should be sufficient to 
                    '   initialize the counter for good and invalid hours.
                    If intTargetIndex - sbaStatusBlocks(lngStartFillIndex).intStartIndex <= CDSDefs.CDSMaxLookBackHours Then
                        'Initialize GoodHours and InvalidHours but break before saving results.
                    Else
                        ' The oldest hours of block 0 are dropped only when the target lies more
                        ' than 26280 indexes past that block's start. For example, a first block
                        ' starting at 0 and a target at 26300 give a count of 20, and 21 hours
                        ' come off the totals.
                        lngStartFillCount = intTargetIndex - sbaStatusBlocks(lngStartFillIndex).intStartIndex - CDSDefs.CDSMaxLookBackHours
                        lngStartFillDataPoint = sbaStatusBlocks(lngStartFillIndex).intStartIndex + lngStartFillCount
                        Select Case sbaStatusBlocks(lngStartFillIndex).intValidity
                            Case CDSDefs.CDSValidityTags.Good
                                intGoodHours -= lngStartFillCount + 1
                            Case CDSDefs.CDSValidityTags.Invalid
                                intInvalidHours -= lngStartFillCount + 1
                        End Select
                    End If
                ElseIf intGoodHours + intInvalidHours >= CDSDefs.CDSP75_NeededOpHours Then
                    blnContinue = True

                    'Bring it back to exactly 8760 hours worth of data.
                    lngStartFillCount = intGoodHours + intInvalidHours - CDSDefs.CDSP75_NeededOpHours
                    lngStartFillDataPoint = sbaStatusBlocks(lngStartFillIndex).intStartIndex + lngStartFillCount - 1

                    'Subtract the bump over from the running totals.
                    Select Case sbaStatusBlocks(lngStartFillIndex).intValidity
                        Case CDSDefs.CDSValidityTags.Good
                            intGoodHours -= lngStartFillCount
                        Case CDSDefs.CDSValidityTags.Invalid
                            intInvalidHours -= lngStartFillCount
                    End Select
                End If

                While blnContinue = False
                    'Add the next block of data.
                    Select Case sbaStatusBlocks(lngStartFillIndex).intValidity
                        Case CDSDefs.CDSValidityTags.Good
                            intGoodHours += sbaStatusBlocks(lngStartFillIndex).intBlockSize
                        Case CDSDefs.CDSValidityTags.Invalid
                            intInvalidHours += sbaStatusBlocks(lngStartFillIndex).intBlockSize
                    End Select

                    'Test to see if we need to truncate the data.  If we have 8760 or more hours of data, then
                    '   we need to.

                    'We should almost never reach this point after the first walkthrough, but we do for the first
                    '   walkthrough.
                    If intGoodHours + intInvalidHours >= CDSDefs.CDSP75_NeededOpHours Then
                        ' The surplus is dropped from the front of the block just added, which
                        ' brings the total back to exactly 8760. For example, 8790 counted hours
                        ' drop 30.
                        blnContinue = True

                        'Bring it back to exactly 8760 hours worth of data.
                        lngStartFillCount = intGoodHours + intInvalidHours - CDSDefs.CDSP75_NeededOpHours
                        lngStartFillDataPoint = sbaStatusBlocks(lngStartFillIndex).intStartIndex + lngStartFillCount - 1

                        'Subtract the bump over from the running totals.
                        Select Case sbaStatusBlocks(lngStartFillIndex).intValidity
                            Case CDSDefs.CDSValidityTags.Good
                                intGoodHours -= lngStartFillCount
                            Case CDSDefs.CDSValidityTags.Invalid
                                intInvalidHours -= lngStartFillCount
                        End Select
                    ElseIf intTargetIndex - sbaStatusBlocks(lngStartFillIndex).intStartIndex >= CDSDefs.CDSMaxLookBackHours Then
                        'Then test to see if the end of the block is more than 
                        blnContinue = True

                        ' Hours more than 26280 indexes before the target are dropped from the
                        ' front of this block. For example, a block starting at 1000 and a target
                        ' at 28000 drop 720.
                        lngStartFillCount = intTargetIndex - sbaStatusBlocks(lngStartFillIndex).intStartIndex - CDSDefs.CDSMaxLookBackHours
                        lngStartFillDataPoint = sbaStatusBlocks(lngStartFillIndex).intStartIndex + lngStartFillCount

                        'Now that we know the amount needed to bring the whole running total to 8760, 
                        '   we can save it, and we can add it to the query.
                        Select Case sbaStatusBlocks(lngStartFillIndex).intValidity
                            Case CDSDefs.CDSValidityTags.Good
                                intGoodHours -= lngStartFillCount
                            Case CDSDefs.CDSValidityTags.Invalid
                                intInvalidHours -= lngStartFillCount
                        End Select
                    Else
                        'If we aren't there yet, add to the block counter, but make sure that 
                        '   we haven't reached the end of the blocks.
                        If lngStartFillIndex = 0 Then
                            ' Block 0 was reached with neither limit met. The whole history is
                            ' kept and the tail sits at the first block's first hour.
                            blnContinue = True
                            lngStartFillCount = 0
                            lngStartFillDataPoint = sbaStatusBlocks(lngStartFillIndex).intStartIndex
                        Else
                            lngStartFillIndex -= 1
                        End If
                    End If
                End While
                'Initialize Counters
            Case CDSDefs.CDSAvailabilityRules.Part75OzoneOnly
                'First, we need to determine whether the start date is in the 
                Dim blnMonthIsInOzoneSeason As Boolean = MonthIsOzoneSeason(mdaMonitorArray.IndexToDate(sbaStatusBlocks(lngAlternateStartIndex).intStartIndex).Month)

                If blnMonthIsInOzoneSeason Then
                    Select Case sbaStatusBlocks(lngAlternateStartIndex).intValidity
                        Case CDSDefs.CDSValidityTags.Good
                            intGoodHours += lngAlternateBlockCount + 1
                        Case CDSDefs.CDSValidityTags.Invalid
                            intInvalidHours += lngAlternateBlockCount + 1
                    End Select
                End If

                'Now we need to populate the blocks of data with good and down data until we reach 3672 good hours.
                '  Here we set the start index as the end of the next block.
                '  Then we have to test to see if there's 3672 good hours, and if not, we need to calculate
                '  the precent.
                lngStartFillIndex = lngAlternateStartIndex - 1                   'Start with the previous block.
                Dim blnContinue As Boolean = False                              'Used to control the loop.

                If lngStartFillIndex < 0 Then
                    'We're out of data.  Test to see if the 
                    blnContinue = True
                    lngStartFillCount = 0
                    lngStartFillIndex = 0

                    'Test to see if there's more than 26280 hours of data.  This should be sufficient to 
                    '   initialize the counter for good and invalid hours.
                    If intTargetIndex - sbaStatusBlocks(lngStartFillIndex).intStartIndex <= CDSDefs.CDSMaxLookBackHours Then
                        'Initialize GoodHours and InvalidHours but break before saving results.
                    Else
                        lngStartFillCount = intTargetIndex - sbaStatusBlocks(lngStartFillIndex).intStartIndex - CDSDefs.CDSMaxLookBackHours
                        lngStartFillDataPoint = sbaStatusBlocks(lngStartFillIndex).intStartIndex + lngStartFillCount
                        Select Case sbaStatusBlocks(lngStartFillIndex).intValidity
                            Case CDSDefs.CDSValidityTags.Good
                                intGoodHours -= lngStartFillCount + 1
                            Case CDSDefs.CDSValidityTags.Invalid
                                intInvalidHours -= lngStartFillCount + 1
                        End Select
                    End If
                ElseIf intGoodHours + intInvalidHours >= CDSDefs.CDSOzone_NeededOpHours Then
                    blnContinue = True

                    'Bring it back to exactly 8760 hours worth of data.
                    lngStartFillCount = intGoodHours + intInvalidHours - CDSDefs.CDSP75_NeededOpHours
                    lngStartFillDataPoint = sbaStatusBlocks(lngStartFillIndex).intStartIndex + lngStartFillCount - 1

                    'Subtract the bump over from the running totals.
                    Select Case sbaStatusBlocks(lngStartFillIndex).intValidity
                        Case CDSDefs.CDSValidityTags.Good
                            intGoodHours -= lngStartFillCount
                        Case CDSDefs.CDSValidityTags.Invalid
                            intInvalidHours -= lngStartFillCount
                    End Select
                End If

                While blnContinue = False
                    'We need to add the block only if it's within the ozone season
                    blnMonthIsInOzoneSeason = MonthIsOzoneSeason(mdaMonitorArray.IndexToDate(sbaStatusBlocks(lngStartFillIndex).intStartIndex).Month)

                    If blnMonthIsInOzoneSeason Then
                        Select Case sbaStatusBlocks(lngStartFillIndex).intValidity
                            Case CDSDefs.CDSValidityTags.Good
                                intGoodHours += sbaStatusBlocks(lngStartFillIndex).intBlockSize
                            Case CDSDefs.CDSValidityTags.Invalid
                                intInvalidHours += sbaStatusBlocks(lngStartFillIndex).intBlockSize
                        End Select
                    End If

                    'Test to see if we need to truncate the data.  If we have 3672 or more hours of data, then
                    '   we need to.

                    'We should almost never reach this point after the first walkthrough, but we do for the first
                    '   walkthrough.
                    If intGoodHours + intInvalidHours >= CDSDefs.CDSOzone_NeededOpHours Then
                        ' This is the same trim as under the standard rule, with 3672 as the
                        ' limit. For example, 3700 counted hours drop 28.
                        blnContinue = True

                        'Bring it back to exactly 3672 hours worth of data.
                        lngStartFillCount = intGoodHours + intInvalidHours - CDSDefs.CDSOzone_NeededOpHours
                        lngStartFillDataPoint = sbaStatusBlocks(lngStartFillIndex).intStartIndex + lngStartFillCount - 1

                        'Subtract the bump over from the running totals.
                        Select Case sbaStatusBlocks(lngStartFillIndex).intValidity
                            Case CDSDefs.CDSValidityTags.Good
                                intGoodHours -= lngStartFillCount
                            Case CDSDefs.CDSValidityTags.Invalid
                                intInvalidHours -= lngStartFillCount
                        End Select
                    ElseIf intTargetIndex - sbaStatusBlocks(lngStartFillIndex).intStartIndex >= CDSDefs.CDSMaxLookBackHours Then
                        'Then test to see if the end of the block is more than 
                        blnContinue = True

                        lngStartFillCount = intTargetIndex - sbaStatusBlocks(lngStartFillIndex).intStartIndex - CDSDefs.CDSMaxLookBackHours
                        lngStartFillDataPoint = sbaStatusBlocks(lngStartFillIndex).intStartIndex + lngStartFillCount

                        'Now that we know the amount needed to bring the whole running total back, 
                        '   we can save it, and we can add it to the query.
                        If blnMonthIsInOzoneSeason Then
                            Select Case sbaStatusBlocks(lngStartFillIndex).intValidity
                                Case CDSDefs.CDSValidityTags.Good
                                    intGoodHours -= lngStartFillCount
                                Case CDSDefs.CDSValidityTags.Invalid
                                    intInvalidHours -= lngStartFillCount
                            End Select
                        End If
                    Else
                        'If we aren't there yet, add to the block counter, but make sure that 
                        '   we haven't reached the end of the blocks.
                        If lngStartFillIndex = 0 Then
                            blnContinue = True
                            lngStartFillCount = 0
                            lngStartFillDataPoint = sbaStatusBlocks(lngStartFillIndex).intStartIndex
                        Else
                            lngStartFillIndex -= 1
                        End If
                    End If
                End While
        End Select


        'Now that we have good and 
        mdaResults.StartTime() = mdaMonitorArray.IndexToDate(intTargetIndex)
        mdaResults.SecondsInterval() = mdaMonitorArray.SecondsInterval
        mdaResults.DataCount = intDataCount

        Dim mdResult As New CDSMonitorData
        Dim dblResult As Double                  'Hold the double percent value here.

        'Make a For-Next Loop for iterating through the number of hours.
        '  Start the loop with the block start index and pointer.
        Select Case intAvailRule
            Case CDSDefs.CDSAvailabilityRules.Part75Standard, CDSDefs.CDSAvailabilityRules.Part75Ozone
                ' Each pass stores the percent for hour intDataHour from the current totals. It
                ' then moves the head one hour forward and updates the totals for that next hour.
                ' So the value stored for an hour covers the window ending at that hour.
                For intDataHour = 0 To intDataCount - 1
                    'Assign values.
                    If intGoodHours + intInvalidHours <> 0 Then
                        ' For example, 8700 good and 60 invalid hours give 870000 / 8760 =
                        ' 99.315..., stored as 99.3 with the "0.0" format. With no counted hours
                        ' at all, the value is 100.
                        dblResult = 100 * intGoodHours / (intGoodHours + intInvalidHours)
                    Else
                        dblResult = 100
                        'NOTE: If this is the case, we may have a problem.
                    End If
                    mdResult = New CDSMonitorData
                    ' Formatting and then parsing back rounds the stored value to the precision of
                    ' strAvailFormat. Both steps use the current culture.
                    mdResult.Value = CDbl(Format(dblResult, strAvailFormat))
                    ' Every output value is tagged Good, whatever the status of the hour it
                    ' describes.
                    mdResult.Validity = CDSDefs.CDSValidityTags.Good

                    'Store the value.
                    mdaResults.StoreByIndex(intDataHour, mdResult)
                    ' Moves the head one hour. At the end of the last block the head stays on that
                    ' block's last hour. Because the requested range lies inside the data, this
                    ' can only happen after the final data hour has been stored.
                    lngStartBlockCount += 1

                    'Test to see if we've reached the end of the block.  Go to the next item.  Test to see if we've reached the end of the array
                    If lngStartBlockCount >= sbaStatusBlocks(lngStartIndex).intBlockSize Then
                        'Go to the next block and set previous values.
                        If lngStartIndex >= sbaStatusBlocks.Length - 1 Then
                            'This was the last block.  Do not increment and set count to last value.
                            lngStartBlockCount -= 1
                        Else
                            'Otherwise, increment the block count and set a new start block to 0 data point.
                            lngStartBlockCount = 0
                            lngStartIndex += 1
                        End If
                    End If

                    'Test to see if we need to remove or add back in the data.  We may need to add data back in,
                    '  even for previously used blocks due to 
                    Dim lngStartDataPoint As Integer = sbaStatusBlocks(lngStartIndex).intStartIndex + lngStartBlockCount
                    Select Case sbaStatusBlocks(lngStartIndex).intValidity
                        Case CDSDefs.CDSValidityTags.Good
                            ' Hours at or before lngFullStartIndex were already counted when the
                            ' totals were seeded, or when an invalid run was taken whole. They are
                            ' skipped here so they are not counted twice.
                            If lngStartDataPoint > lngFullStartIndex Then
                                intGoodHours += 1

                                'Test to see if we must remove back in.
                                If lngStartDataPoint - lngStartFillDataPoint > CDSDefs.CDSMaxLookBackHours Or _
                                    intGoodHours + intInvalidHours > CDSDefs.CDSP75_NeededOpHours Then


                                    'Added based on rare example case.
                                    If sbaStatusBlocks(lngStartFillIndex).intValidity = CDSDefs.CDSValidityTags.Down AndAlso _
                                      intGoodHours + intInvalidHours > CDSDefs.CDSP75_NeededOpHours Then
                                        While lngStartFillIndex < sbaStatusBlocks.Length - 1 AndAlso _
                                            sbaStatusBlocks(lngStartFillIndex).intValidity = CDSDefs.CDSValidityTags.Down
                                            lngStartFillIndex += 1
                                            lngStartFillCount = 0
                                        End While
                                    End If

                                    'Added for rare example
                                    Select Case sbaStatusBlocks(lngStartFillIndex).intValidity
                                        Case CDSDefs.CDSValidityTags.Good
                                            intGoodHours -= 1
                                        Case CDSDefs.CDSValidityTags.Invalid
                                            intInvalidHours -= 1
                                    End Select

                                    lngStartFillCount += 1                                       'Added for rare example.

                                    ' When the tail runs past the end of its block it moves to the
                                    ' next block's first hour. At the last block it stays on that
                                    ' block's last hour.
                                    If lngStartFillCount >= sbaStatusBlocks(lngStartFillIndex).intBlockSize Then
                                        If lngStartFillIndex < sbaStatusBlocks.Length - 1 Then
                                            lngStartFillCount = 0
                                            lngStartFillIndex += 1
                                        Else
                                            lngStartFillCount -= 1
                                        End If
                                    End If
                                    ' This is the tail's data index, which the 26280 span test
                                    ' measures against.
                                    lngStartFillDataPoint = sbaStatusBlocks(lngStartFillIndex).intStartIndex + lngStartFillCount
                                End If
                            End If
                        Case CDSDefs.CDSValidityTags.Invalid
                            If blnUseHourlyAvail Then
                                If lngStartDataPoint > lngFullStartIndex Then
                                    intInvalidHours += 1
                                    'Test to see if we must remove in.
                                    If lngStartDataPoint - lngStartFillDataPoint > CDSDefs.CDSMaxLookBackHours Or _
                                        intGoodHours + intInvalidHours > CDSDefs.CDSP75_NeededOpHours Then


                                        'Added based on rare test case
                                        If sbaStatusBlocks(lngStartFillIndex).intValidity = CDSDefs.CDSValidityTags.Down AndAlso _
                                          intGoodHours + intInvalidHours > CDSDefs.CDSP75_NeededOpHours Then
                                            While lngStartFillIndex < sbaStatusBlocks.Length - 1 AndAlso _
                                                sbaStatusBlocks(lngStartFillIndex).intValidity = CDSDefs.CDSValidityTags.Down
                                                lngStartFillIndex += 1
                                                lngStartFillCount = 0
                                            End While
                                        End If

                                        'Added based on rare test case
                                        Select Case sbaStatusBlocks(lngStartFillIndex).intValidity
                                            Case CDSDefs.CDSValidityTags.Good
                                                intGoodHours -= 1
                                            Case CDSDefs.CDSValidityTags.Invalid
                                                intInvalidHours -= 1
                                        End Select

                                        lngStartFillCount += 1                                       'Added for rare example.

                                        'Added because "while" statement replacing and "if only" statement
                                        If lngStartFillCount >= sbaStatusBlocks(lngStartFillIndex).intBlockSize Then
                                            If lngStartFillIndex < sbaStatusBlocks.Length - 1 Then
                                                lngStartFillCount = 0
                                                lngStartFillIndex += 1
                                            Else
                                                lngStartFillCount -= 1
                                            End If
                                        End If
                                        lngStartFillDataPoint = sbaStatusBlocks(lngStartFillIndex).intStartIndex + lngStartFillCount
                                    End If
                                End If
                            Else
                                ' Without hourly availabilities, the first hour of an invalid
                                ' block pulls in the whole invalid run at once, using the same
                                ' search as the seeding step. The later hours of that run fall at
                                ' or before the new lngFullStartIndex, so the guard above skips
                                ' them.
                                If lngStartDataPoint > lngFullStartIndex Then
                                    lngAlternateStartIndex = FindEndOfInvalidBlockIndex(lngStartIndex, intAvailRule)
                                    Dim blnFoundNewStart As Boolean = False

                                    'First test to see if we're at the last invalid block.
                                    If lngAlternateStartIndex = sbaStatusBlocks.Length - 1 Then
                                        'Skip the rest of the loop and assign as start values.
                                        blnFoundNewStart = True
                                    Else
                                        'We also need to check whether we're at the end of the quarter, because we will need a new count set.
                                        Dim dtmTestDate As Date = mdaMonitorArray.IndexToDate(sbaStatusBlocks(lngAlternateStartIndex).intStartIndex + _
                                                                                                  sbaStatusBlocks(lngAlternateStartIndex).intBlockSize)
                                        If dtmTestDate.Hour = 0 AndAlso dtmTestDate.Day = 1 Then
                                            Select Case dtmTestDate.Month
                                                Case 1, 4, 7, 10
                                                    blnFoundNewStart = True
                                            End Select
                                        End If
                                    End If

                                    'Now that we've figured out out starting index, we can work our way up to the next lower block.
                                    'Iterate upwards until we get to the highest invalid block or a complete invalid block.
                                    While blnFoundNewStart = False
                                        lngAlternateStartIndex += 1

                                        'First test to see if we're at the last invalid block.
                                        If lngAlternateStartIndex = sbaStatusBlocks.Length - 1 Then
                                            'Skip the rest of the loop and assign as start values.
                                            blnFoundNewStart = True
                                        ElseIf sbaStatusBlocks(lngAlternateStartIndex).intValidity = CDSDefs.CDSValidityTags.Good Then
                                            'Skip the test and assign as start values.
                                            blnFoundNewStart = True
                                        Else
                                            'We also need to check whether we're at the end of the quarter, because we will need a new count set.
                                            Dim dtmTestDate As Date = mdaMonitorArray.IndexToDate(sbaStatusBlocks(lngAlternateStartIndex).intStartIndex + _
                                                                                                      sbaStatusBlocks(lngAlternateStartIndex).intBlockSize)
                                            If dtmTestDate.Hour = 0 AndAlso dtmTestDate.Day = 1 Then
                                                Select Case dtmTestDate.Month
                                                    Case 1, 4, 7, 10
                                                        blnFoundNewStart = True
                                                End Select
                                            End If
                                        End If

                                    End While

                                    'Now assign the start values.
                                    If sbaStatusBlocks(lngAlternateStartIndex).intValidity = CDSDefs.CDSValidityTags.Good Then
                                        lngAlternateBlockCount = 0
                                        lngFullStartIndex = sbaStatusBlocks(lngAlternateStartIndex).intStartIndex
                                    Else
                                        lngAlternateBlockCount = sbaStatusBlocks(lngAlternateStartIndex).intBlockSize - 1
                                        lngFullStartIndex = sbaStatusBlocks(lngAlternateStartIndex).intStartIndex + lngAlternateBlockCount
                                    End If

                                    'Now, we need to move ahead and start adding data.
                                    For intBlockCtr As Integer = lngStartIndex To lngAlternateStartIndex
                                        Select Case sbaStatusBlocks(intBlockCtr).intValidity
                                            Case CDSDefs.CDSValidityTags.Good
                                                intGoodHours += 1
                                            Case CDSDefs.CDSValidityTags.Invalid
                                                intInvalidHours += sbaStatusBlocks(intBlockCtr).intBlockSize
                                        End Select
                                    Next

                                    'Then find how much over it goes and trim removing any small data points until
                                    '  all the good hours are under 8760.
                                    While lngFullStartIndex - lngStartFillDataPoint > CDSDefs.CDSMaxLookBackHours Or _
                                        intGoodHours + intInvalidHours > CDSDefs.CDSP75_NeededOpHours
                                        Select Case sbaStatusBlocks(lngStartFillIndex).intValidity
                                            Case CDSDefs.CDSValidityTags.Good
                                                intGoodHours -= 1
                                            Case CDSDefs.CDSValidityTags.Invalid
                                                intInvalidHours -= 1
                                        End Select

                                        lngStartFillCount += 1

                                        If lngStartFillCount >= sbaStatusBlocks(lngStartFillIndex).intBlockSize Then
                                            If lngStartFillIndex < sbaStatusBlocks.Length - 1 Then
                                                lngStartFillCount = 0
                                                lngStartFillIndex += 1
                                            Else
                                                lngStartFillCount -= 1
                                            End If
                                        End If
                                        lngStartFillDataPoint = sbaStatusBlocks(lngStartFillIndex).intStartIndex + lngStartFillCount
                                    End While
                                End If
                            End If
                        ' A down hour adds nothing to the totals, so 8760 cannot be newly
                        ' exceeded. Only the 26280 span can push the tail forward here.
                        Case CDSDefs.CDSValidityTags.Down
                            If lngStartDataPoint > lngFullStartIndex Then
                                If lngStartDataPoint - lngStartFillDataPoint > CDSDefs.CDSMaxLookBackHours Then
                                    Select Case sbaStatusBlocks(lngStartFillIndex).intValidity
                                        Case CDSDefs.CDSValidityTags.Good
                                            intGoodHours -= 1
                                        Case CDSDefs.CDSValidityTags.Invalid
                                            intInvalidHours -= 1
                                    End Select

                                    lngStartFillCount += 1

                                    If lngStartFillCount >= sbaStatusBlocks(lngStartFillIndex).intBlockSize Then
                                        If lngStartFillIndex < sbaStatusBlocks.Length - 1 Then
                                            lngStartFillCount = 0
                                            lngStartFillIndex += 1
                                        Else
                                            lngStartFillCount -= 1
                                        End If
                                    End If
                                    lngStartFillDataPoint = sbaStatusBlocks(lngStartFillIndex).intStartIndex + lngStartFillCount
                                End If
                            End If
                    End Select

                Next
            Case CDSDefs.CDSAvailabilityRules.Part75OzoneOnly
                ' This is the same walk as the loop above, with every addition and removal limited
                ' to hours in blocks that start in the ozone season.
                For intDataHour = 0 To intDataCount - 1
                    'Assign values.
                    If intGoodHours + intInvalidHours <> 0 Then
                        dblResult = 100 * intGoodHours / (intGoodHours + intInvalidHours)
                    Else
                        dblResult = 100
                        'NOTE: If this is the case, we may have a problem.
                    End If
                    mdResult = New CDSMonitorData
                    mdResult.Value = CDbl(Format(dblResult, strAvailFormat))
                    mdResult.Validity = CDSDefs.CDSValidityTags.Good

                    'Store the value.
                    mdaResults.StoreByIndex(intDataHour, mdResult)
                    lngStartBlockCount += 1

                    'Test to see if we've reached the end of the block.  Go to the next item.  Test to see if we've reached the end of the array
                    If lngStartBlockCount >= sbaStatusBlocks(lngStartIndex).intBlockSize Then
                        'Go to the next block and set previous values.
                        If lngStartIndex >= sbaStatusBlocks.Length - 1 Then
                            'This was the last block.  Do not increment and set count to last value.
                            lngStartBlockCount -= 1
                        Else
                            'Otherwise, increment the block count and set a new start block to 0 data point.
                            lngStartBlockCount = 0
                            lngStartIndex += 1
                        End If
                    End If

                    'Test to see if we need to remove or add back in the data.  We may need to add data back in,
                    '  even for previously used blocks due to 
                    Dim lngStartDataPoint As Integer = sbaStatusBlocks(lngStartIndex).intStartIndex + lngStartBlockCount
                    Select Case sbaStatusBlocks(lngStartIndex).intValidity
                        Case CDSDefs.CDSValidityTags.Good
                            If lngStartDataPoint > lngFullStartIndex Then
                                '7/18.  Tested, working version.
                                'First test to see whether we're in the ozone season, as it could have changed from 
                                '   the last block.
                                If MonthIsOzoneSeason(mdaMonitorArray.IndexToDate(sbaStatusBlocks(lngStartIndex).intStartIndex).Month) Then
                                    intGoodHours += 1
                                End If


                                'Test to see if we must remove back in.
                                If lngStartDataPoint - lngStartFillDataPoint > CDSDefs.CDSMaxLookBackHours Or _
                                    intGoodHours + intInvalidHours > CDSDefs.CDSP75_NeededOpHours Then


                                    'Test case version
                                    If sbaStatusBlocks(lngStartFillIndex).intValidity = CDSDefs.CDSValidityTags.Down AndAlso _
                                      intGoodHours + intInvalidHours > CDSDefs.CDSP75_NeededOpHours Then
                                        While lngStartFillIndex < sbaStatusBlocks.Length - 1 AndAlso _
                                            sbaStatusBlocks(lngStartFillIndex).intValidity = CDSDefs.CDSValidityTags.Down
                                            lngStartFillIndex += 1
                                            lngStartFillCount = 0
                                        End While
                                    End If

                                    'And then test to see if we were in the ozone season, as it could have changed from the
                                    '  previous availability period.
                                    If MonthIsOzoneSeason(mdaMonitorArray.IndexToDate(sbaStatusBlocks(lngStartFillIndex).intStartIndex).Month) Then
                                        Select Case sbaStatusBlocks(lngStartFillIndex).intValidity
                                            Case CDSDefs.CDSValidityTags.Good
                                                intGoodHours -= 1
                                            Case CDSDefs.CDSValidityTags.Invalid
                                                intInvalidHours -= 1
                                        End Select
                                    End If

                                    lngStartFillCount += 1                                       'Added for rare example.

                                    If lngStartFillCount >= sbaStatusBlocks(lngStartFillIndex).intBlockSize Then
                                        If lngStartFillIndex < sbaStatusBlocks.Length - 1 Then
                                            lngStartFillCount = 0
                                            lngStartFillIndex += 1
                                        Else
                                            lngStartFillCount -= 1
                                        End If
                                    End If
                                    lngStartFillDataPoint = sbaStatusBlocks(lngStartFillIndex).intStartIndex + lngStartFillCount
                                End If
                            End If
                        Case CDSDefs.CDSValidityTags.Invalid
                            If blnUseHourlyAvail Then
                                'Same test all the way for hourly data.
                                If lngStartDataPoint > lngFullStartIndex Then
                                    '7/18.  Tested, working version.
                                    '7/18.  Bringing in Hourly version.
                                    'First test to see whether we're in the ozone season, as it could have changed from 
                                    '   the last block.
                                    If MonthIsOzoneSeason(mdaMonitorArray.IndexToDate(sbaStatusBlocks(lngStartIndex).intStartIndex).Month) Then
                                        intInvalidHours += 1
                                    End If

                                    'Test to see if we must remove in.
                                    If lngStartDataPoint - lngStartFillDataPoint > CDSDefs.CDSMaxLookBackHours Or _
                                        intGoodHours + intInvalidHours > CDSDefs.CDSP75_NeededOpHours Then


                                        'Adding check to assure available is there.  If the change is later in a block, we need this.
                                        If sbaStatusBlocks(lngStartFillIndex).intValidity = CDSDefs.CDSValidityTags.Down AndAlso _
                                          intGoodHours + intInvalidHours > CDSDefs.CDSP75_NeededOpHours Then
                                            While lngStartFillIndex < sbaStatusBlocks.Length - 1 AndAlso _
                                                sbaStatusBlocks(lngStartFillIndex).intValidity = CDSDefs.CDSValidityTags.Down
                                                lngStartFillIndex += 1
                                                lngStartFillCount = 0
                                            End While
                                        End If

                                        'And then test to see if we were in the ozone season, as it could have changed from the
                                        '  previous availability period.
                                        If MonthIsOzoneSeason(mdaMonitorArray.IndexToDate(sbaStatusBlocks(lngStartFillIndex).intStartIndex).Month) Then
                                            Select Case sbaStatusBlocks(lngStartFillIndex).intValidity
                                                Case CDSDefs.CDSValidityTags.Good
                                                    intGoodHours -= 1
                                                Case CDSDefs.CDSValidityTags.Invalid
                                                    intInvalidHours -= 1
                                            End Select
                                        End If

                                        lngStartFillCount += 1                                       'Added for rare example.

                                        If lngStartFillCount >= sbaStatusBlocks(lngStartFillIndex).intBlockSize Then
                                            If lngStartFillIndex < sbaStatusBlocks.Length - 1 Then
                                                lngStartFillCount = 0
                                                lngStartFillIndex += 1
                                            Else
                                                lngStartFillCount -= 1
                                            End If
                                        End If
                                        lngStartFillDataPoint = sbaStatusBlocks(lngStartFillIndex).intStartIndex + lngStartFillCount
                                    End If
                                End If
                            Else
                                If lngStartDataPoint > lngFullStartIndex Then
                                    lngAlternateStartIndex = FindEndOfInvalidBlockIndex(lngStartIndex, intAvailRule)
                                    Dim blnFoundNewStart As Boolean = False

                                    'First test to see if we're at the last invalid block.
                                    If lngAlternateStartIndex = sbaStatusBlocks.Length - 1 Then
                                        'Skip the rest of the loop and assign as start values.
                                        blnFoundNewStart = True
                                    Else
                                        'We also need to check whether we're at the end of the quarter, because we will need a new count set.
                                        Dim dtmTestDate As Date = mdaMonitorArray.IndexToDate(sbaStatusBlocks(lngAlternateStartIndex).intStartIndex + _
                                                                                                  sbaStatusBlocks(lngAlternateStartIndex).intBlockSize)
                                        If dtmTestDate.Hour = 0 AndAlso dtmTestDate.Day = 1 Then
                                            Select Case dtmTestDate.Month
                                                Case 1, 4, 7, 10
                                                    blnFoundNewStart = True
                                            End Select
                                        End If
                                    End If

                                    'Now that we've figured out out starting index, we can work our way up to the next lower block.
                                    'Iterate upwards until we get to the highest invalid block or a complete invalid block.
                                    While blnFoundNewStart = False
                                        lngAlternateStartIndex += 1

                                        'First test to see if we're at the last invalid block.
                                        If lngAlternateStartIndex = sbaStatusBlocks.Length - 1 Then
                                            'Skip the rest of the loop and assign as start values.
                                            blnFoundNewStart = True
                                        ElseIf sbaStatusBlocks(lngAlternateStartIndex).intValidity = CDSDefs.CDSValidityTags.Good Then
                                            'Skip the test and assign as start values.
                                            blnFoundNewStart = True
                                        Else
                                            'We also need to check whether we're at the end of the quarter, because we will need a new count set.
                                            Dim dtmTestDate As Date = mdaMonitorArray.IndexToDate(sbaStatusBlocks(lngAlternateStartIndex).intStartIndex + _
                                                                                                      sbaStatusBlocks(lngAlternateStartIndex).intBlockSize)
                                            If dtmTestDate.Hour = 0 AndAlso dtmTestDate.Day = 1 Then
                                                Select Case dtmTestDate.Month
                                                    Case 1, 4, 7, 10
                                                        blnFoundNewStart = True
                                                End Select
                                            End If
                                        End If

                                    End While

                                    'Now assign the start values.
                                    If sbaStatusBlocks(lngAlternateStartIndex).intValidity = CDSDefs.CDSValidityTags.Good Then
                                        lngAlternateBlockCount = 0
                                        lngFullStartIndex = sbaStatusBlocks(lngAlternateStartIndex).intStartIndex
                                    Else
                                        lngAlternateBlockCount = sbaStatusBlocks(lngAlternateStartIndex).intBlockSize - 1
                                        lngFullStartIndex = sbaStatusBlocks(lngAlternateStartIndex).intStartIndex + lngAlternateBlockCount
                                    End If

                                    'Now, we need to move ahead and start adding data.
                                    For intBlockCtr As Integer = lngStartIndex To lngAlternateStartIndex
                                        ' Only in-season blocks of the run are added, with the
                                        ' same per-block rules as the standard loop.
                                        If MonthIsOzoneSeason(mdaMonitorArray.IndexToDate(sbaStatusBlocks(intBlockCtr).intStartIndex).Month) Then
                                            Select Case sbaStatusBlocks(intBlockCtr).intValidity
                                                Case CDSDefs.CDSValidityTags.Good
                                                    intGoodHours += 1
                                                Case CDSDefs.CDSValidityTags.Invalid
                                                    intInvalidHours += sbaStatusBlocks(intBlockCtr).intBlockSize
                                            End Select
                                        End If
                                    Next

                                    'Then find how much over it goes and trim removing any small data points until
                                    '  all the good hours are under 8760.
                                    While lngFullStartIndex - lngStartFillDataPoint > CDSDefs.CDSMaxLookBackHours Or _
                                        intGoodHours + intInvalidHours > CDSDefs.CDSP75_NeededOpHours

                                        ' Out-of-season tail hours were never counted, so the tail
                                        ' moves past them without changing the totals.
                                        If MonthIsOzoneSeason(mdaMonitorArray.IndexToDate(sbaStatusBlocks(lngStartFillIndex).intStartIndex).Month) Then
                                            Select Case sbaStatusBlocks(lngStartFillIndex).intValidity
                                                Case CDSDefs.CDSValidityTags.Good
                                                    intGoodHours -= 1
                                                Case CDSDefs.CDSValidityTags.Invalid
                                                    intInvalidHours -= 1
                                            End Select
                                        End If

                                        lngStartFillCount += 1

                                        If lngStartFillCount >= sbaStatusBlocks(lngStartFillIndex).intBlockSize Then
                                            If lngStartFillIndex < sbaStatusBlocks.Length - 1 Then
                                                lngStartFillCount = 0
                                                lngStartFillIndex += 1
                                            Else
                                                lngStartFillCount -= 1
                                            End If
                                        End If
                                        lngStartFillDataPoint = sbaStatusBlocks(lngStartFillIndex).intStartIndex + lngStartFillCount
                                    End While
                                End If
                            End If
                        Case CDSDefs.CDSValidityTags.Down
                            If lngStartDataPoint > lngFullStartIndex Then
                                'Added debug version
                                If lngStartDataPoint - lngStartFillDataPoint > CDSDefs.CDSMaxLookBackHours Then
                                    ' A down head adds nothing here. The tail still advances when
                                    ' the 26280 span is exceeded, and it lowers a total only for
                                    ' in-season blocks.
                                    If MonthIsOzoneSeason(mdaMonitorArray.IndexToDate(sbaStatusBlocks(lngStartFillIndex).intStartIndex).Month) Then
                                        Select Case sbaStatusBlocks(lngStartFillIndex).intValidity
                                            Case CDSDefs.CDSValidityTags.Good
                                                intGoodHours -= 1
                                            Case CDSDefs.CDSValidityTags.Invalid
                                                intInvalidHours -= 1
                                        End Select
                                    End If

                                    lngStartFillCount += 1

                                    If lngStartFillCount >= sbaStatusBlocks(lngStartFillIndex).intBlockSize Then
                                        If lngStartFillIndex < sbaStatusBlocks.Length - 1 Then
                                            lngStartFillCount = 0
                                            lngStartFillIndex += 1
                                        Else
                                            lngStartFillCount -= 1
                                        End If
                                    End If
                                    lngStartFillDataPoint = sbaStatusBlocks(lngStartFillIndex).intStartIndex + lngStartFillCount
                                End If
                            End If
                    End Select

                Next
        End Select

        Return mdaResults
    End Function

    ''' <summary>
    ''' Rebuilds sbaStatusBlocks from the certification index, or from index 0 when certification
    ''' precedes the data, to the end of the data. Each block is a run of hours with one status. A
    ''' block is always cut at hour 0 of the 1st of January, April, July or October, and under the
    ''' two ozone rules also at 1 May. Every index in the blocks refers to mdaMonitorArray, so the
    ''' list must be rebuilt whenever that array changes.
    ''' </summary>
    Private Sub RecalculateStatusBlocks()
        'Determine first the amount to offset the array by to begin with 
        '   certification.
        Dim intDataHoursIndex = CertIndex()
        ' When certification precedes the data, the blocks start at index 0.
        If intDataHoursIndex < 0 Then intDataHoursIndex = 0

        'Initialize counters for status array
        Dim mdDataHours As CDSMonitorData = Nothing
        Dim intStatusBlockIndex = 0

        'Begin the first parsing loop.
        While intDataHoursIndex < mdaMonitorArray.DataCount
            'Retrieve the data for the current hour.
            If mdaMonitorArray.DataCount > 0 Then
                mdDataHours = mdaMonitorArray.RetrieveByIndex(intDataHoursIndex)
                ' An empty slot is replaced with a new CDSMonitorData, so the status test always
                ' has an object to read.
                If mdDataHours Is Nothing Then
                    mdDataHours = New CDSMonitorData
                End If
            End If

            'Revise the array size here.
            ReDim Preserve sbaStatusBlocks(intStatusBlockIndex)

            'Assign the initial [active] block start point and block size.
            sbaStatusBlocks(intStatusBlockIndex).intStartIndex = intDataHoursIndex
            sbaStatusBlocks(intStatusBlockIndex).intBlockSize = 1

            'Determine the validity of the initial data point and set the validity status.
            Select Case mdDataHours.Validity
                Case CDSDefs.CDSValidityTags.Good
                    ' A Good hour that fails IsTagGoodWithNumber opens an Invalid block, so it
                    ' counts against availability rather than for it.
                    If mdDataHours.IsTagGoodWithNumber = True Then
                        sbaStatusBlocks(intStatusBlockIndex).intValidity = CDSDefs.CDSValidityTags.Good
                    Else
                        sbaStatusBlocks(intStatusBlockIndex).intValidity = CDSDefs.CDSValidityTags.Invalid
                    End If
                Case CDSDefs.CDSValidityTags.Down
                    sbaStatusBlocks(intStatusBlockIndex).intValidity = CDSDefs.CDSValidityTags.Down
                Case CDSDefs.CDSValidityTags.Invalid
                    sbaStatusBlocks(intStatusBlockIndex).intValidity = CDSDefs.CDSValidityTags.Invalid
            End Select

            'Initialize the block break boolean variable.
            Dim blnBreakBlock As Boolean = False

            'While the block break boolean variable is false, we'll keep building 
            '   on the block. We will break it when the validity state changes.  When the state
            '   returns to the original, then we will begin a new block.
            While blnBreakBlock = False
                'Increment the data hour.  If we've reached the end of the data
                '   hours, then stop running the method with the Finished Boolean
                '   variable.  When we break the data hours loop, we'll break this Loop.
                intDataHoursIndex += 1
                ' The last block ends with the data.
                If intDataHoursIndex >= mdaMonitorArray.DataCount Then
                    blnBreakBlock = True
                Else

                    'If we aren't at the end of the data hours, then we can add more
                    '   entries and assign a total for those entries.  
                    mdDataHours = mdaMonitorArray.RetrieveByIndex(intDataHoursIndex)
                    If mdDataHours Is Nothing Then
                        mdDataHours = New CDSMonitorData
                    End If

                    'Here we break the block if it doesn't fit into the format of the 
                    '   control block.
                    Select Case sbaStatusBlocks(intStatusBlockIndex).intValidity
                        Case CDSDefs.CDSValidityTags.Good
                            If mdDataHours.IsTagGoodWithNumber = False Then
                                blnBreakBlock = True
                            End If
                        Case CDSDefs.CDSValidityTags.Down
                            If mdDataHours.IsTagDown = False Then
                                blnBreakBlock = True
                            End If
                        Case CDSDefs.CDSValidityTags.Invalid
                            If mdDataHours.IsTagInvalid = False Then
                                blnBreakBlock = True
                            End If
                    End Select

                    'If we need to test for a quarterly break.  We do this by the rule sets.
                    Select Case intAvailRule
                        Case CDSDefs.CDSAvailabilityRules.Part75Standard, _
                             CDSDefs.CDSAvailabilityRules.Part75Ozone, _
                             CDSDefs.CDSAvailabilityRules.Part75OzoneOnly
                            ' The boundary test is on the hour being added, so the first hour of a
                            ' new quarter always opens its own block. Under the ozone rules no
                            ' block crosses 1 May or 1 October. So the month of a block's first
                            ' hour decides whether the whole block lies in the ozone season.
                            If mdaMonitorArray.IndexToDate(intDataHoursIndex).Hour = 0 And _
                                mdaMonitorArray.IndexToDate(intDataHoursIndex).Day = 1 Then

                                'If the hour is the beginning of the month/year, then we'll check for a block
                                'break.
                                Select Case mdaMonitorArray.IndexToDate(intDataHoursIndex).Month
                                    'These cases are to break blocks only.  We've deleted the season tests because
                                    '   the Part 75 Ozone Only rule will set things down automatically.
                                    Case 1, 4, 7, 10
                                        blnBreakBlock = True
                                    Case 5
                                        If intAvailRule <> CDSDefs.CDSAvailabilityRules.Part75Standard Then
                                            blnBreakBlock = True
                                        End If
                                End Select
                            End If
                    End Select

                    'If we've still determined that the block must continue, then add one to the block size, and try again.
                    If blnBreakBlock = False Then
                        sbaStatusBlocks(intStatusBlockIndex).intBlockSize += 1
                    End If

                End If
            End While

            'Increment the status block length counter
            intStatusBlockIndex += 1
        End While
    End Sub

    ''' <summary>
    ''' Returns the index of the block that holds the date. The result is -1 when the date is before
    ''' the data, and sbaStatusBlocks.Length when it is past the end. The backward scan needs the
    ''' date to be at or after the first block's start, that is, not before certification.
    ''' </summary>
    Private Function FindStatusBlockIndex(ByVal dtmTargetDate As Date) As Integer
        'Start by initializing the return value.
        Dim intAns As Integer

        'Now convert the date into an index.
        Dim intTargetIndex As Integer = mdaMonitorArray.DateToIndex(dtmTargetDate)

        'If the index is before the beginning, then we have a problem.  Throw out a
        '  value of -1 and exit method.
        If intTargetIndex < 0 Then
            intAns = -1
            Return intAns
        ElseIf intTargetIndex >= mdaMonitorArray.DataCount Then
            'If it's after an index, then we assign a value unique
            intAns = sbaStatusBlocks.Length
            Return intAns
        End If

        'Initialize counter and begin FindBlockIndex loop.
        Dim intCtr As Integer = sbaStatusBlocks.Length - 1
        ' Blocks are in ascending start order. So the first block from the end whose start is not
        ' after the index is the one that holds it.
        While intTargetIndex < sbaStatusBlocks(intCtr).intStartIndex
            intCtr -= 1
        End While

        'Assign return value and exit.
        intAns = intCtr
        Return intAns
    End Function

    ''' <summary>
    ''' This function returns the first index of the block that has the last sequential invalid block.
    ''' </summary>
    ''' <remarks>This is useful for the instance where data collected does not include 
    ''' partial hours invalid or not.  Because it does not include partial hours invalid,
    ''' it must use whole hours invalid.  Additionally, because NEPSDS has difficulty 
    ''' collecting data at the beginning of a quarter, it returns the first index of the 
    ''' first invalid block before any invalid block at the beginning of the quarter.  
    ''' </remarks>
    Private Function FindEndOfInvalidBlockIndex(ByVal intInvalidIndex As Integer, _
                                                Optional ByVal avrAvailRule As CDSDefs.CDSAvailabilityRules = _
                                                CDSDefs.CDSAvailabilityRules.Part75Standard) As Integer
        'Test for a face case.  If intInvalidIndex is not an invalid block, then we can exit
        '  the system.  We can, instead of an error message, send back the index non-changed.
        '  If it is an invalid block, then we can begin the next step.
        Dim intAns As Integer
        ' For a block that is not invalid, the result is the previous index; index 0 then gives
        ' -1. Otherwise the search goes forward over invalid and down blocks. It stops at a good
        ' block, at the end of the list, or at a block starting on a quarter start (or on 1 May
        ' under Part75OzoneOnly only). It then steps back to the last invalid block in that
        ' stretch. For example, with blocks 3 Invalid, 4 Down, 5 Invalid and 6 Good, index 3 gives
        ' 5.
        Dim intEndIndex, intReturnIndex As Integer
        If sbaStatusBlocks(intInvalidIndex).intValidity = CDSDefs.CDSValidityTags.Invalid Then
            intEndIndex = intInvalidIndex
            intReturnIndex = intInvalidIndex
        Else
            intAns = intInvalidIndex - 1
            Return intAns
        End If

        Select Case avrAvailRule
            Case CDSDefs.CDSAvailabilityRules.Part75Standard, CDSDefs.CDSAvailabilityRules.Part75Ozone, _
                 CDSDefs.CDSAvailabilityRules.Part75OzoneOnly

                'Now test to see whether there are any invalid blocks.  Continue to the last one.
                Dim blnAns As Boolean = False
                Dim dtmNext As DateTime
                Dim intDDHH, intDDDD, intDDMM As Integer
                While blnAns = False
                    'Increment the end ending one block.
                    intEndIndex += 1

                    'If we get to the end of the sbaArray.Length, then exit the loop.
                    '  We then need to change the intEndIndex to reflect this fact.
                    If intEndIndex >= sbaStatusBlocks.Length Then
                        blnAns = True
                        intEndIndex -= 1
                        'If intEndIndex is a good block, then exit the loop.
                    ElseIf sbaStatusBlocks(intEndIndex).intValidity = CDSDefs.CDSValidityTags.Good Then
                        blnAns = True
                        intEndIndex -= 1
                    Else
                        dtmNext = mdaMonitorArray.IndexToDate(sbaStatusBlocks(intEndIndex).intStartIndex)
                        intDDHH = dtmNext.Hour()
                        intDDDD = dtmNext.Day()
                        intDDMM = dtmNext.Month()

                        'If the next value is midnight on the last day of the quarter, then we can safely exit the loop.
                        If intDDHH = 0 And intDDDD = 1 And _
                            (intDDMM = 1 OrElse intDDMM = 4 OrElse intDDMM = 7 OrElse intDDMM = 10 _
                            OrElse (intDDMM = 5 AndAlso avrAvailRule = CDSDefs.CDSAvailabilityRules.Part75OzoneOnly)) Then
                            blnAns = True
                            intEndIndex -= 1
                        End If
                    End If
                End While

                'Try to find the value.
                '  Continue until you've reached a good block or an invalid block (we've solved before
                '    we started if we've hit the end block).
                While intEndIndex > intInvalidIndex AndAlso _
                            sbaStatusBlocks(intEndIndex).intValidity <> CDSDefs.CDSValidityTags.Invalid
                    ' Trailing down blocks are not part of the run. The loop never goes below the
                    ' starting block, which is invalid.
                    intEndIndex -= 1
                End While

                'Once we've found the beginning of the next invalid block, then we can begin.
                intReturnIndex = intEndIndex
        End Select

        'Assign return value and exit
        intAns = intReturnIndex
        Return intAns
    End Function

    ''' <summary>
    ''' Returns -1 when certification precedes the first stored hour, so callers treat the whole
    ''' array as lying after certification.
    ''' </summary>
    Private Function CertIndex() As Integer
        'If it is before certification, then we can handle it safely.
        If dtmCertDate < mdaMonitorArray.StartTime Then
            CertIndex = -1
        Else
            CertIndex = mdaMonitorArray.DateToIndex(dtmCertDate)
        End If
    End Function

    ''' <summary>
    ''' Tests the month and returns True if the month is within the ozone season.
    ''' </summary>
    ''' <param name="intMonth">Integer, 1-12 for the number of the month to test</param>
    Private Function MonthIsOzoneSeason(ByVal intMonth As Integer) As Boolean
        'Switch statement
        Select Case intMonth
            ' May through September inclusive: 31 + 30 + 31 + 31 + 30 = 153 days, or 3672 hours.
            Case 5 To 9
                MonthIsOzoneSeason = True
            Case Else
                MonthIsOzoneSeason = False
        End Select
    End Function

#End Region

End Class
