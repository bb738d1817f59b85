' Builds, parses, formats and checks PIDs, which are integers packing five decimal fields (unit,
' parameter group, time type, regs, group item) at fixed decimal offsets, and wraps a late-bound
' COM object that produces occurrence-report XML. PIDFunctions is stateless: StrToPID and
' AssemblePID both end in IsPID, and GetPIDPart is the inverse of AssemblePID's arithmetic.
' RG2OccRptDataWrapper creates its COM object by ProgID and calls Setup on it in its constructor,
' and calls Teardown in Dispose. After each COM call it drains the object's problem list into
' RaiseMessage. GetDetailData parses the returned XML into OccInfo items held in an
' OccInfoCollection.
Imports Lantarel.Common.General
Imports System.Xml

''' <summary>
''' Shared helpers only; every PID is an Integer laid out as UU-GGG-T-RR-II, where UU is the unit,
''' GGG the parameter group, T the time type, RR the regs and II the group item.
''' </summary>
Public Class PIDFunctions
    ''' <summary>
    ''' Upper bound for the unit field in AssemblePID and ChangePIDUnit; AssembleUnitPID also uses
    ''' it to decide whether its argument is a unit number or a whole PID.
    ''' </summary>
    Public Const cMaxUnitNumber As Integer = 19  ' Largest Unit Number allowed. Does not apply to MTN

    ''' <summary>
    ''' Dashes are literal, so 1234516789 formats as "12-345-1-67-89", and the smallest PID 100000
    ''' formats as "0-001-0-00-00".
    ''' </summary>
    Private Const cPIDFormat As String = "#0-000-0-00-00"
    ''' <summary>
    ''' Ten digit places with a suppressed leading zero, so 100000 gives "000100000" and 1234516789
    ''' gives "1234516789".
    ''' </summary>
    Private Const cPIDShortFormat As String = "#000000000"
    ''' <summary>
    ''' Unit 0, parameter group 1, all other fields 0; this is also the value AssembleUnitPID
    ''' returns for unit 0.
    ''' </summary>
    Private Const cSmallestPID As Integer = 100000
    ''' <summary>
    ''' Equals the largest value AssemblePID can produce (19*100000000 + 999*100000 + 9*10000 +
    ''' 99*100 + 99), which still fits in a 32-bit Integer.
    ''' </summary>
    Private Const cLargestPID As Integer = 1999999999   ' First digit is always 1

    ''' <summary>
    ''' Decimal weight of each field: PID = unit*100000000 + group*100000 + timeType*10000 +
    ''' regs*100 + item.
    ''' </summary>
    Private Const cPIDOffset_Unit As Integer = 100000000
    Private Const cPIDOffset_ParamGroup As Integer = 100000
    Private Const cPIDOffset_TimeType As Integer = 10000
    Private Const cPIDOffset_Regs As Integer = 100
    Private Const cPIDOffset_GroupItem As Integer = 1

    ''' <summary>
    ''' Number of digits StrToPID reads for each field, scanning from the right-hand end of the
    ''' string.
    ''' </summary>
    Private Const cPIDSize_Unit As Integer = 2
    Private Const cPIDSize_ParamGroup As Integer = 3
    Private Const cPIDSize_TimeType As Integer = 1
    Private Const cPIDSize_Regs As Integer = 2
    Private Const cPIDSize_GroupItem As Integer = 2

    ''' <summary>
    ''' The values only select a case in GetPIDPart and are neither digit counts nor positions; the
    ''' aliases share their targets' values, so UnitID and UnitNum pick the unit case.
    ''' </summary>
    Public Enum PIDPartEnum
        PIDPart_Unit = 1            ' Two digits
        PIDPart_ParamGroup = 2      ' Three digits
        PIDPart_TimeType = 5        ' One digit
        PIDPart_Regs = 4            ' Two digits
        PIDPart_GroupItem = 3       ' Two digits
        UnitID = PIDPart_Unit
        UnitNum = PIDPart_Unit
        TimeInterval_ = PIDPart_TimeType
    End Enum

    ''' <summary>
    ''' IsPID accepts exactly these time-type digits, so a PID whose time-type digit is 5, 6 or 9 is
    ''' rejected.
    ''' </summary>
    Public Enum PIDTimeTypeEnum
        PIDTimeType_None = 0
        PIDTimeType_RT = 1
        PIDTimeType_ShortAvg = 2
        PIDTimeType_LongAvg = 3
        PIDTimeType_DerivedAvg = 4
        PIDTimeType_InFreqRT7 = 7
        PIDTimeType_InFreqRT8 = 8
        PIDTimeTypeMin = PIDTimeType_None
        PIDTimeTypeMax = PIDTimeType_InFreqRT8
    End Enum

    ' Return 0 if there's a problem
    ' if lookForBrackets is True, we look for the string between a pair of brackets before we attempt to convert it.
    ' This is needed because parameters in DI messages have embedded PIDs.
    '
    <DebuggerStepThrough()> Public Shared Function StrToPID(ByVal sourceString As String, Optional ByVal lookForBrackets As Boolean = False) As Integer
        Dim pid As Integer
        Dim groupItem As Integer
        Dim regs As Integer
        Dim timeType As Integer
        Dim paramGroup As Integer
        Dim unitNumber As Integer

        ' When IsStringNZ holds for the input, the function returns 0 without parsing.
        If IsStringNZ(sourceString) Then Return 0

        sourceString = sourceString.Trim()
        If lookForBrackets Then
            ' Narrows the text to the part inside the brackets; a result that does not start with
            ' a digit is blanked so that no fields parse from it.
            sourceString = ExtractEnclosedString(sourceString, "["c, "]"c, 0, True)
            ' NOTE: we don't want to treat Arm params (24 and up)
            If sourceString.Length > 0 AndAlso Not Char.IsDigit(sourceString.Chars(0)) Then sourceString = ""
        End If

        ' The order matters: each call removes the characters it reads from the end of
        ' sourceString, so fields are taken right to left. For "12-345-1-67-89" the calls yield
        ' 89, 67, 1, 345 and 12, skipping each dash they meet before digits.
        groupItem = ExtractPIDPartFromStr(sourceString, cPIDSize_GroupItem)
        regs = ExtractPIDPartFromStr(sourceString, cPIDSize_Regs)
        timeType = ExtractPIDPartFromStr(sourceString, cPIDSize_TimeType)
        paramGroup = ExtractPIDPartFromStr(sourceString, cPIDSize_ParamGroup)
        unitNumber = ExtractPIDPartFromStr(sourceString, cPIDSize_Unit)       ' should be unit number

        ' A field with no digits comes back as -1, so a string such as "345-1-67-89", which has no
        ' unit, gives 0.
        If unitNumber <> -1 AndAlso paramGroup <> -1 AndAlso groupItem <> -1 AndAlso regs <> -1 AndAlso timeType <> -1 Then
            pid = AssemblePID(unitNumber, paramGroup, timeType, regs, groupItem)
            ' AssemblePID already returns 0 for a bad result; this repeats the IsPID check so that
            ' 0 is the single failure value.
            If Not IsPID(pid) Then
                pid = 0
            End If
        Else
            pid = 0
        End If


        Return pid

    End Function


    ''' <summary>
    ''' Reads one field from the right-hand end of pidString, which is passed ByRef and shortened by
    ''' each character examined, including the non-digit that ends the field. Non-digits before the
    ''' first digit are discarded. Returns -1 when no digit is found before the string runs out.
    ''' </summary>
    Private Shared Function ExtractPIDPartFromStr(ByRef pidString As String, ByVal maxDigits As Integer) As Integer
        Dim found As Boolean
        Dim foundDigit As Boolean
        Dim partValue As Integer
        Dim counter As Integer
        Dim curChar As Char

        ' The loop below reads the last character, so this guard comes first.
        If IsStringNZ(pidString) Then Return -1

        Do
            curChar = pidString.Chars(pidString.Length - 1)
            If Char.IsDigit(curChar) Then
                ' Digits arrive from least significant upward: reading "345" from the right gives
                ' 5*1 + 4*10 + 3*100 = 345.
                partValue = partValue + (AscW(curChar) - AscW("0"c)) * CInt(Math.Pow(10, counter))
                foundDigit = True
                counter = counter + 1
                If counter = maxDigits Then found = True
            ElseIf counter > 0 Then
                found = True ' if we already found digits and we've found a non-digit, we've found the number
            End If

            ' The character just tested is dropped whatever it was, so the next field's scan
            ' starts past the separator.
            pidString = pidString.Substring(0, pidString.Length - 1)

            If pidString = "" Then found = True
        Loop Until found

        ' Distinguishes a field with no digits from a genuine zero such as "00".
        If Not foundDigit Then partValue = -1
        ExtractPIDPartFromStr = partValue
    End Function

    ''' <summary>
    ''' Returns the dashed UU-GGG-T-RR-II form for a valid PID and an empty string otherwise.
    ''' </summary>
    <DebuggerStepThrough()> Public Shared Function PIDToStr(ByVal pid As Integer) As String
        ' Return an empty string if there's a problem
        '
        If IsPID(pid) Then
            PIDToStr = Format(pid, cPIDFormat)
        Else
            PIDToStr = ""
        End If
    End Function

    <DebuggerStepThrough()> Public Shared Function PIDToShortStr(ByVal pid As Integer) As String
        '
        ' Return an empty string if there's a problem
        '
        If IsPID(pid) Then
            Return Format(pid, cPIDShortFormat)
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Accepts either a unit number or a full PID; any value above cMaxUnitNumber is treated as a
    ''' PID and its unit is taken from it. Returns the unit-level PID (group 1, other fields 0).
    ''' </summary>
    <DebuggerStepThrough()> Public Shared Function AssembleUnitPID(ByVal pidOrUnit As Integer) As Integer
        '
        ' Return 0 if there's a problem
        '
        If pidOrUnit > cMaxUnitNumber Then pidOrUnit = GetPIDPart(pidOrUnit, PIDFunctions.PIDPartEnum.PIDPart_Unit)
        ' For 1234516789 the unit is 12, giving 12*100000000 + 1*100000 = 1200100000; a negative
        ' input fails AssemblePID's range check and gives 0.
        Return AssemblePID(pidOrUnit, 1, 0, 0, 0)
    End Function

    ''' <summary>
    ''' Validates each field against its digit width, combines them with the offset constants and
    ''' returns 0 on any range failure or when the combined value fails IsPID.
    ''' </summary>
    <DebuggerStepThrough()> Public Shared Function AssemblePID(ByVal inputUnit As Integer, _
                                                               ByVal inputParamGroup As Integer, _
                                                               ByVal inputTimeType As Integer, _
                                                               ByVal inputRegs As Integer, _
                                                               ByVal inputGroupItem As Integer) As Integer
        '
        ' Return 0 if there's a problem
        '
        Dim tempPID As Integer
        Dim ingredientsOK As Boolean

        ingredientsOK = True

        ' Unit 0..19, group 0..999, item and regs 0..99, time type 0..9; because of these bounds
        ' the sum below cannot exceed cLargestPID or overflow.
        If inputUnit < 0 OrElse inputUnit > cMaxUnitNumber Then
            ingredientsOK = False
        ElseIf inputParamGroup < 0 OrElse inputParamGroup >= 1000 Then
            ingredientsOK = False
        ElseIf inputGroupItem < 0 OrElse inputGroupItem >= cPIDOffset_Regs Then
            ingredientsOK = False
        ElseIf inputRegs < 0 OrElse inputRegs >= cPIDOffset_Regs Then
            ingredientsOK = False
        ElseIf inputTimeType < 0 OrElse inputTimeType >= 10 Then
            ingredientsOK = False
        End If

        ' If all the ingredients for the PID are good, assemble it.  This does no testing on the 
        ' PID itself.
        '
        If ingredientsOK = True Then
            ' For (12, 345, 1, 67, 89) this gives 1200000000 + 34500000 + 10000 + 6700 + 89 =
            ' 1234516789.
            tempPID = (inputUnit * cPIDOffset_Unit) + (inputParamGroup * cPIDOffset_ParamGroup) _
                        + (inputTimeType * cPIDOffset_TimeType) + (inputRegs * cPIDOffset_Regs) _
                        + (inputGroupItem * cPIDOffset_GroupItem)
            ' In-range fields can still fail here, for example (0, 0, 1, 2, 3) gives 10203, which
            ' is below cSmallestPID, or time type 5 is not an accepted digit.
            If Not PIDFunctions.IsPID(tempPID) Then
                tempPID = 0
            End If
        Else
            tempPID = 0

        End If

        AssemblePID = tempPID

    End Function


    ''' <summary>
    ''' Reverses AssemblePID's arithmetic with integer division and Mod; for 1234516789 it gives
    ''' unit 12, group 345, time type 1, regs 67 and item 89. A pidPart matching none of the cases
    ''' returns 0, the Function default.
    ''' </summary>
    <DebuggerStepThrough()> Public Shared Function GetPIDPart(ByVal pid As Integer, ByVal pidPart As PIDFunctions.PIDPartEnum) As Integer

        Select Case pidPart
            Case PIDFunctions.PIDPartEnum.PIDPart_Unit
                Return pid \ cPIDOffset_Unit
            Case PIDFunctions.PIDPartEnum.PIDPart_TimeType
                Return (pid Mod cPIDOffset_ParamGroup) \ cPIDOffset_TimeType
            Case PIDFunctions.PIDPartEnum.PIDPart_Regs
                Return (pid Mod cPIDOffset_TimeType) \ cPIDOffset_Regs
            Case PIDFunctions.PIDPartEnum.PIDPart_GroupItem
                Return pid Mod cPIDOffset_Regs
            Case PIDFunctions.PIDPartEnum.PIDPart_ParamGroup
                Return (pid Mod cPIDOffset_Unit) \ cPIDOffset_ParamGroup
        End Select

    End Function

    ''' <summary>
    ''' A PID must lie within cSmallestPID..cLargestPID and carry a time-type digit listed in
    ''' PIDTimeTypeEnum; no other field is checked.
    ''' </summary>
    <DebuggerStepThrough()> Public Shared Function IsPID(ByVal pid As Integer) As Boolean

        If pid < cSmallestPID OrElse pid > cLargestPID Then
            Return False
        End If

        Dim timeType As Integer

        timeType = GetPIDPart(pid, PIDFunctions.PIDPartEnum.PIDPart_TimeType)

        If timeType <> PIDTimeTypeEnum.PIDTimeType_None _
        AndAlso timeType <> PIDTimeTypeEnum.PIDTimeType_RT _
        AndAlso timeType <> PIDTimeTypeEnum.PIDTimeType_ShortAvg _
        AndAlso timeType <> PIDTimeTypeEnum.PIDTimeType_LongAvg _
        AndAlso timeType <> PIDTimeTypeEnum.PIDTimeType_DerivedAvg _
        AndAlso timeType <> PIDTimeTypeEnum.PIDTimeType_InFreqRT7 _
        AndAlso timeType <> PIDTimeTypeEnum.PIDTimeType_InFreqRT8 Then

            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Valid exactly when StrToPID can parse the text into a non-zero PID, so it applies the same
    ''' bracket handling.
    ''' </summary>
    <DebuggerStepThrough()> Public Shared Function IsPID(ByVal pid As String, Optional ByVal lookForBrackets As Boolean = False) As Boolean
        Return (StrToPID(pid, lookForBrackets) <> 0)
    End Function

    ''' <summary>
    ''' Moves the PID to newUnitNumber only when it currently belongs to oldUnitNumber; a PID of 0
    ''' or a PID from any other unit is returned unchanged.
    ''' </summary>
    <DebuggerStepThrough()> Public Shared Function ChangePIDUnitUsingSrcAndDestUnitNumbers(ByVal pid As Integer, _
                                                                                           ByVal oldUnitNumber As Integer, _
                                                                                           ByVal newUnitNumber As Integer) As Integer
        ' safety check.  5/4/11
        If pid = 0 Then Return pid

        If GetPIDPart(pid, PIDFunctions.PIDPartEnum.PIDPart_Unit) = oldUnitNumber Then
            Return ChangePIDUnit(pid, newUnitNumber)
        Else
            Return pid
        End If
    End Function

    ''' <summary>
    ''' Replaces only the unit digits and leaves the lower eight digits as they were; the result is
    ''' not passed through IsPID.
    ''' </summary>
    <DebuggerStepThrough()> Public Shared Function ChangePIDUnit(ByVal pid As Integer, _
                                                                 ByVal newUnitNumber As Integer) As Integer
        '
        ' Return the input pid is there's a problem
        '
        If newUnitNumber < 0 OrElse newUnitNumber > cMaxUnitNumber Then Return pid

        ' For 1234516789 and new unit 3: 34516789 + 300000000 = 334516789.
        Return (pid Mod cPIDOffset_Unit) + (newUnitNumber * cPIDOffset_Unit)

    End Function


    ''' <summary>
    ''' True only for parameter groups 401, 405, 409 and 430; the other fields are ignored.
    ''' </summary>
    <DebuggerStepThrough()> Public Shared Function IsPIDGroupForOpTime(ByVal pid As Integer) As Boolean
        Select Case PIDFunctions.GetPIDPart(pid, PIDFunctions.PIDPartEnum.PIDPart_ParamGroup)
            Case 430, _
                  405, _
                    401, _
                    409
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' True only when the parameter group is 88.
    ''' </summary>
    <DebuggerStepThrough()> Public Shared Function IsPIDGroupForPC(ByVal pid As Integer) As Boolean
        Select Case PIDFunctions.GetPIDPart(pid, PIDFunctions.PIDPartEnum.PIDPart_ParamGroup)
            Case 88
                Return True
            Case Else
                Return False
        End Select
    End Function

End Class

''' <summary>
''' Owns one late-bound COM object for its lifetime: the object is created and set up in New and
''' torn down in Dispose. Problems the object queues are forwarded through RaiseMessage after every
''' call into it.
''' </summary>
Public Class RG2OccRptDataWrapper
    Implements IDisposable

    Private mIsDisposed As Boolean

    ''' <summary>
    ''' Typed as Object, so every member call on it is late-bound and resolved at run time; Nothing
    ''' means creation or setup failed, or the object has been torn down.
    ''' </summary>
    Private mRG2OIDWrapperCOM As Object
    Private mWrapperVersion As COMWrapperVersion

    ''' <summary>
    ''' Creates the COM object for the requested wrapper version and calls Setup(dahsID) on it. On
    ''' any failure the object is dropped, so callers should check SetupIsOK before use.
    ''' </summary>
    Public Sub New(Optional ByVal dahsID As Integer = 0, Optional ByVal version As COMWrapperVersion = COMWrapperVersion.Cedar4Wrapper)
        Dim IsOK As Boolean

        mWrapperVersion = version

        ' A version other than the two handled here leaves the COM object as Nothing, so SetupIsOK
        ' reports False.
        If version = COMWrapperVersion.Cedar5Wrapper Then
            Try
                mRG2OIDWrapperCOM = CreateObject("C5WrapperDN.RG2OccRptDataWrapper")
            Catch e As Exception
                mRG2OIDWrapperCOM = Nothing
                RaiseMessage(SeverityLevel.SevereError, "CCAXB-0348", "Can't create COM object C5WrapperDN.RG2OccRptDataWrapper.", e.Message)
            End Try
        ElseIf version = COMWrapperVersion.Cedar4Wrapper Then
            Try
                mRG2OIDWrapperCOM = CreateObject("CWrapperDN.RG2OccRptDataWrapper")
            Catch e As Exception
                mRG2OIDWrapperCOM = Nothing
                RaiseMessage(SeverityLevel.SevereError, "CCAXB-0068", "Can't create COM object CWrapperDN.RG2OccRptDataWrapper.", e.Message)
            End Try
        End If

        If mRG2OIDWrapperCOM Is Nothing Then
            '
            ' nothing else to do
            '
        Else
            Try
                IsOK = mRG2OIDWrapperCOM.Setup(dahsID)
            Catch e As Exception
                RaiseMessage(SeverityLevel.SevereError, "CCAXB-0069", "Can't setup RG2OccRptDataWrapper.", e.Message)
                IsOK = False
            End Try

            ' Runs before the IsOK test so that messages queued during a failed Setup are reported
            ' before Teardown.
            ProcessNewDIMessages()

            If Not IsOK Then
                ' Teardown is called outside a Try, so an exception it throws leaves the
                ' constructor.
                mRG2OIDWrapperCOM.Teardown()
                mRG2OIDWrapperCOM = Nothing

                RaiseMessage(SeverityLevel.SevereError, "CCAXB-0070", "Can't setup RG2OccRptDataWrapper.")
            End If
        End If

    End Sub

    ''' <summary>
    ''' True while a set-up COM object is held; after Dispose, or after a failed creation or Setup,
    ''' it is False.
    ''' </summary>
    Public ReadOnly Property SetupIsOK() As Boolean
        Get
            Return (Me.mRG2OIDWrapperCOM IsNot Nothing)
        End Get
    End Property

    Public ReadOnly Property COMVersion() As COMWrapperVersion
        Get
            Return mWrapperVersion
        End Get
    End Property

    ''' <summary>
    ''' Drains pending messages and then calls Teardown on the COM object. A Teardown failure is
    ''' only reported, and the reference is released either way.
    ''' </summary>
    Private Sub Cleanup()

        If mRG2OIDWrapperCOM IsNot Nothing Then   ' we need this in case Setup failed (see Sub New)
            ProcessNewDIMessages()

            Try
                mRG2OIDWrapperCOM.Teardown()
            Catch e As Exception
                RaiseMessage(SeverityLevel.SevereError, "CCAXB-0071", "Can't teardown RG2OccRptDataWrapper.", e.Message)
            End Try

            mRG2OIDWrapperCOM = Nothing
        End If

    End Sub

#Region " IDisposable Support "

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        If Not mIsDisposed Then
            Cleanup()

            ' Take yourself off the Finalization queue 
            ' to prevent finalization code for this object
            ' from executing a second time.
            GC.SuppressFinalize(Me)

            ' Set after Cleanup because ProcessNewDIMessages returns early once mIsDisposed is
            ' True, and Cleanup still needs it to drain messages.
            mIsDisposed = True
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Fetches the COM object's problem list as one tab-separated string and raises each entry at
    ''' SeverityLevel.Command with an empty message code. It does nothing after Dispose or when no
    ''' COM object is held.
    ''' </summary>
    Private Sub ProcessNewDIMessages()
        If mIsDisposed OrElse mRG2OIDWrapperCOM Is Nothing Then Exit Sub

        Dim diMessagesContents As String
        Dim diMessages As String()
        Dim i As Integer

        Try
            diMessagesContents = mRG2OIDWrapperCOM.GetAndClearProblemsList
            ' When IsStringNZ holds for the returned text, there is nothing to split and the sub
            ' returns.
            If IsStringNZ(diMessagesContents) Then Exit Sub
        Catch e As Exception
            RaiseMessage(SeverityLevel.SevereError, "CCAXB-0072", "Can't get DI messages.", e.Message)
            Exit Sub
        End Try

        diMessages = diMessagesContents.Split(ControlChars.Tab)

        For i = 0 To diMessages.GetUpperBound(0)
            RaiseMessage(SeverityLevel.Command, "", diMessages(i))
        Next

    End Sub

    ''' <summary>
    ''' Bit flags that are passed unchanged to the COM object's GetDetailData; combine members with
    ''' Or.
    ''' </summary>
    <Flags()> Public Enum DiscreteOptionsEnum     ' like flags
        DOOcc_ExcessRpt = 1
        DOOcc_DowntimeRpt = 2

        DOOcc_SummaryOnly = 4
        DOOcc_SummaryPlusDetail = 8
        DOOcc_DetailOnly = 16

        DOOcc_PrintExcludes = 32
        DOOcc_CombineConsecutive = 64
        DOOcc_PagePerParam = 128

        DOOcc_LogConflicts = 256

        DOOcc_EpisodeRpt = 512

        DOOcc_PrintDuration = 1024
        DOOcc_RestartAtMidnight = 2048

        ' 047's spellings: downtime (DT) and exceedance summaries, with excludable states left out or kept.
        dtXNot_Performing_Scheduled_Service_Diagnostic_Audit_Calibration_Calibration_Before_Calibration_Zer = DOOcc_DowntimeRpt Or DOOcc_DetailOnly Or DOOcc_PrintExcludes Or DOOcc_CombineConsecutive
        ''' <summary>
        ''' Value 2+16+64 = 82, the same as the member above without DOOcc_PrintExcludes (the member
        ''' above is 114).
        ''' </summary>
        dtAllDiscreteStates_Before_Calibration_Zer = DOOcc_DowntimeRpt Or DOOcc_DetailOnly Or DOOcc_CombineConsecutive
        ''' <summary>
        ''' Value 1+16+32+64 = 113.
        ''' </summary>
        dtXNot_Performing_Scheduled_Service_Diagnostic_Audit_Calibration_Calibration = DOOcc_ExcessRpt Or DOOcc_DetailOnly Or DOOcc_PrintExcludes Or DOOcc_CombineConsecutive
        ''' <summary>
        ''' Value 1+16+64 = 81, the same as the member above without DOOcc_PrintExcludes.
        ''' </summary>
        dtAllDiscreteStates = DOOcc_ExcessRpt Or DOOcc_DetailOnly Or DOOcc_CombineConsecutive
    End Enum

    ''' <summary>
    ''' Asks the COM object for the occurrence report XML and collects each OccInfo element into
    ''' detailData. Returns False only when the COM call fails or reports failure; XML read errors
    ''' are reported but still return True with whatever items were read.
    ''' </summary>
    Public Function GetDetailData(ByVal occurrencePID As Integer, _
                                    ByVal startDate As Date, _
                                    ByVal numberOfRptIntervals As Integer, _
                                    ByVal discreteOptions As DiscreteOptionsEnum, _
                                    ByRef detailData As OccInfoCollection) As Boolean

        Dim IsOK As Boolean
        Dim occInfoReport As String = ""

        ' Assigned before the COM call, so callers receive an empty collection rather than Nothing
        ' whenever the method returns False.
        detailData = New OccInfoCollection()
        Dim RG2XmlRd As XmlTextReader        ' Reads in report XML
        Try
            ' With no COM object held (setup failed or disposed), this late-bound call throws, the
            ' Catch reports it, and the method returns False.
            IsOK = mRG2OIDWrapperCOM.GetDetailData(occurrencePID, startDate, numberOfRptIntervals, discreteOptions, occInfoReport)
        Catch e As Exception
            RaiseMessage(SeverityLevel.SevereError, "CCAXB-0073", "RG2OIDWrapper.GetDetailData failed.", e.Message)
            IsOK = False
        End Try

        ProcessNewDIMessages()

        If Not IsOK Then
            'that's it, if the report was not calculated, don't do anything else
            Return False
        End If

        '       get the occ info report into a stream and have an XML text reader parse it

        RG2XmlRd = New XmlTextReader(ConvertStringToStream(occInfoReport))
        ' The reader resolves no external resources such as DTDs or entities.
        RG2XmlRd.XmlResolver = Nothing
        RG2XmlRd.WhitespaceHandling = WhitespaceHandling.None

        '       We have the stream ready.  Position to the first element 
        RG2XmlRd.MoveToContent()

        '       advance the reader, collecting each OccInfo element
        While RG2XmlRd.ReadState = ReadState.Interactive
            'Check each element found
            If RG2XmlRd.IsStartElement(OccInfo.cXMLElementName) Then
                ' The OccInfo constructor reads through the element's end tag, and the Read in the
                ' next pass moves past it.
                detailData.Add(New OccInfo(RG2XmlRd))
            ElseIf RG2XmlRd.IsStartElement() AndAlso RG2XmlRd.Depth > 0 Then
                ' Skips the entire subtree of an element that is not OccInfo, so OccInfo elements
                ' nested inside it are not collected; the root element at depth 0 is entered
                ' instead.
                RG2XmlRd.Skip()
            Else
                RG2XmlRd.Read()
            End If
            ' An Error read state also ends the loop, so this message is raised at most once.
            If RG2XmlRd.ReadState = ReadState.Error Then
                RaiseMessage(SeverityLevel.SevereError, "CCAXB-0074", "Error encountered while reading OccInfo XML", "LineNumber=" & RG2XmlRd.LineNumber)
            End If
        End While
        Return True
    End Function

    Private Function ConvertStringToStream(ByVal s As String) As IO.MemoryStream
        ' Encodes the string as UTF-16 little-endian bytes without a byte order mark, and the
        ' XmlTextReader detects that encoding from the bytes.
        Dim stream As New IO.MemoryStream(New System.Text.UnicodeEncoding().GetBytes(s))
        stream.Seek(0, IO.SeekOrigin.Begin)
        Return stream

    End Function

    ''' <summary>
    ''' One occurrence row from the report XML; fields not present in the element keep their
    ''' defaults.
    ''' </summary>
    Public Class OccInfo
        Friend Const cXMLElementName As String = "OccInfo"
        Public AffectedPID As Integer
        Public ParameterName As String
        Public OccurrencePID As Integer
        Public StartTime As Date
        Public Period As Integer
        ''' <summary>
        ''' DurationText formats this value as hours and minutes.
        ''' </summary>
        Public Duration As Integer                      ' in minutes
        Public DurationSuffixText As String
        Public ReasonText As String
        Public ActionText As String
        Public Excluded As Boolean
        Public ValueAvg As String
        Public ValueSum As String
        Public ValueMin As String
        Public ValueMax As String
        Public ValueLimit As String

        Public Sub New()
            '
            ' This constructor is provided so configuration files can be deserialized.
            '
        End Sub

        ''' <summary>
        ''' Expects the reader to be on an OccInfo start element and reads its children by local
        ''' name until the matching end tag, leaving the reader there. When a child repeats, the
        ''' last value read wins. Text that CInt or CDate cannot convert throws out of the
        ''' constructor, and CDate parses using the current culture.
        ''' </summary>
        Public Sub New(ByVal reader As XmlTextReader)
            'New occurrence
            Dim tagText As String
            'Read until end of file or the end of this occurrence

            While reader.Read()
                Select Case reader.NodeType
                    Case XmlNodeType.Element
                        tagText = reader.LocalName
                        Select Case tagText
                            Case "AffectedPID"
                                AffectedPID = CInt(reader.ReadString)
                            Case "ParameterName"
                                ParameterName = reader.ReadString
                            Case "OccurrencePID"
                                OccurrencePID = CInt(reader.ReadString)
                            Case "StartTime"
                                StartTime = CDate(reader.ReadString)
                            Case "Period"
                                Period = CInt(reader.ReadString)
                            Case "Duration"
                                Duration = CInt(reader.ReadString)
                            Case "DurationSuffixText", "DurationPostfixText"  ' for backwards compat with XML
                                DurationSuffixText = reader.ReadString
                            Case "ReasonText"
                                ReasonText = reader.ReadString
                            Case "ActionText"
                                ActionText = reader.ReadString
                            Case "Excluded"
                                ' Any non-zero integer means excluded; "0" means included.
                                Excluded = (CInt(reader.ReadString) <> 0)
                            Case "ValueAvg"
                                ValueAvg = reader.ReadString
                            Case "ValueSum"
                                ValueSum = reader.ReadString
                            Case "ValueMin"
                                ValueMin = reader.ReadString
                            Case "ValueMax"
                                ValueMax = reader.ReadString
                            Case "ValueLimit"
                                ValueLimit = reader.ReadString
                            Case Else
                                ' An unknown child with content is read through to its own end tag
                                ' so that its inner elements are not mistaken for fields.
                                If Not reader.IsEmptyElement Then
                                    Dim skipDepth As Integer = reader.Depth
                                    Do While reader.Read() AndAlso Not (reader.NodeType = XmlNodeType.EndElement AndAlso reader.Depth = skipDepth)
                                    Loop
                                End If
                        End Select
                    Case XmlNodeType.EndElement
                        'See if end of occurrence element
                        If reader.LocalName = cXMLElementName Then
                            Exit While
                        End If
                End Select
            End While
        End Sub

        ''' <summary>
        ''' Formats Duration in minutes as words: 0 or less gives "0", 45 gives "45 minutes", 120
        ''' gives "2 hours", 61 gives "1 hour, 1 minute" and 135 gives "2 hours, 15 minutes". A
        ''' non-empty DurationSuffixText is appended after a space.
        ''' </summary>
        Public Function DurationText() As String
            Dim text As String

            If Duration <= 0 Then
                text = "0"
            ElseIf Duration < 60 Then
                If Duration = 1 Then
                    text = "1 minute"
                Else
                    text = Duration & " minutes"
                End If
            ElseIf Duration Mod 60 = 0 Then
                If Duration = 60 Then
                    text = "1 hour"
                Else
                    text = (Duration \ 60) & " hours"
                End If
            Else
                ' Integer division gives the whole hours; Mod 60 below gives the leftover minutes.
                If Duration \ 60 = 1 Then
                    text = "1 hour, "
                Else
                    text = (Duration \ 60) & " hours, "
                End If
                If Duration Mod 60 = 1 Then
                    text &= "1 minute"
                Else
                    text &= (Duration Mod 60) & " minutes"
                End If
            End If

            If Not String.IsNullOrEmpty(DurationSuffixText) Then
                text = text & " " & DurationSuffixText
            End If
            Return text
        End Function
    End Class


    ''' <summary>
    ''' Untyped list built on CollectionBase; items come back as Object through the base class and
    ''' must be cast to OccInfo.
    ''' </summary>
    Public Class OccInfoCollection
        Inherits CollectionBase
        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub Add(ByVal oc As OccInfo)
            InnerList.Add(oc)
        End Sub
    End Class
End Class
