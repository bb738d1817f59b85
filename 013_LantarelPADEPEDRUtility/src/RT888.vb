Imports Lantarel.Common.General
Imports Lantarel.Common.General.MessageRaising

''' <summary>
''' Represents a note about the latest analyzer cal check test.  This
''' record should be thought of (and kept in the database) as a
''' child of the latest RT418C000.
''' </summary>
Public Class RT888
    Implements IComparable(Of RecordsBase.IRT)
    Implements RecordsBase.IRT

    Private mSourceFilename As String

    ''' <summary>
    ''' Constructor for the RT888 Type record from parts
    ''' </summary>
    Public Sub New()

    End Sub

#Region " Constants "

    Public Const cRTC888 As Integer = 888

    Private Const cRTC As Integer = RT888.cRTC888
    Private Const cRTCString As String = "RT888"
    Private Const cRTLength As Integer = 133

    Private Const cEDRVersion As Decimal = 2D

    ''' <summary>
    ''' Shared, so all instances read the same definitions, filled once by the shared constructor.
    ''' </summary>
    Private Shared mFieldDefs As New RecordFieldUtilities.RTFieldDefs

    Shared Sub New()
        ' The second argument is the field ID used by every Case in this class. It is the 1-based
        ' start position in the record line. Positions and widths chain without gaps: 1+3=4,
        ' 4+4=8, 8+13=21, ... 84+50=134, so the line is 133 characters, matching cRTLength.
        mFieldDefs.Add(New RecordFieldUtilities.RTFieldDef(cRTC, "RTC", False, 1, 3, "Record type code", "I3", RecordFieldUtilities.RTFieldDataTypeEnum.NullableInt32Type, "", "", ""))
        mFieldDefs.Add(New RecordFieldUtilities.RTFieldDef(cRTC, "EDRVersion", False, 4, 4, "EDR Version", "F4.2", RecordFieldUtilities.RTFieldDataTypeEnum.NullableDecimalType, "", "", ""))
        mFieldDefs.Add(New RecordFieldUtilities.RTFieldDef(cRTC, "AnalyzerID", False, 8, 13, "AnalyzerID", "I13", RecordFieldUtilities.RTFieldDataTypeEnum.NullableInt32Type, "", "", ""))
        mFieldDefs.Add(New RecordFieldUtilities.RTFieldDef(cRTC, "TestCompletionDate", False, 21, 8, "TestCompletionDate", "I8", RecordFieldUtilities.RTFieldDataTypeEnum.DateType, "", "", ""))
        mFieldDefs.Add(New RecordFieldUtilities.RTFieldDef(cRTC, "TestID", False, 29, 1, "TestID", "I1", RecordFieldUtilities.RTFieldDataTypeEnum.NullableInt32Type, "", "", ""))
        mFieldDefs.Add(New RecordFieldUtilities.RTFieldDef(cRTC, "LowResultPercentage", False, 30, 5, "LowResultPercentage", "F5.1", RecordFieldUtilities.RTFieldDataTypeEnum.NullableDecimalType, "", "", ""))
        mFieldDefs.Add(New RecordFieldUtilities.RTFieldDef(cRTC, "LowResultUnits", False, 35, 13, "LowResultUnits", "F13.3", RecordFieldUtilities.RTFieldDataTypeEnum.NullableDecimalType, "", "", ""))
        mFieldDefs.Add(New RecordFieldUtilities.RTFieldDef(cRTC, "MidResultPercentage", False, 48, 5, "MidResultPercentage", "F5.1", RecordFieldUtilities.RTFieldDataTypeEnum.NullableDecimalType, "", "", ""))
        mFieldDefs.Add(New RecordFieldUtilities.RTFieldDef(cRTC, "MidResultUnits", False, 53, 13, "MidResultUnits", "F13.3", RecordFieldUtilities.RTFieldDataTypeEnum.NullableDecimalType, "", "", ""))
        mFieldDefs.Add(New RecordFieldUtilities.RTFieldDef(cRTC, "HighResultPercentage", False, 66, 5, "HighResultPercentage", "F5.1", RecordFieldUtilities.RTFieldDataTypeEnum.NullableDecimalType, "", "", ""))
        mFieldDefs.Add(New RecordFieldUtilities.RTFieldDef(cRTC, "HighResultUnits", False, 71, 13, "HighResultUnits", "F13.3", RecordFieldUtilities.RTFieldDataTypeEnum.NullableDecimalType, "", "", ""))
        mFieldDefs.Add(New RecordFieldUtilities.RTFieldDef(cRTC, "Comments", False, 84, 50, "Comments", "A50", RecordFieldUtilities.RTFieldDataTypeEnum.StringType, "", "", ""))
    End Sub
#End Region


    ''' <summary>
    ''' The Record Type Code
    ''' </summary>
    Public ReadOnly Property RTC() As Integer Implements RecordsBase.IRT.RTC
        Get
            Return cRTC
        End Get
    End Property

    ''' <summary>
    ''' EDR Version
    ''' </summary>
    Public ReadOnly Property EDRVersion() As Decimal Implements RecordsBase.IRT.EDRVersion
        Get
            Return RT888.cEDRVersion
        End Get
    End Property

    Private mTestCompletionDate As DateTime

    Private mAnalyzerID As Decimal

    Public Property AnalyzerID() As Decimal
        Get
            Return mAnalyzerID
        End Get
        Set(ByVal Value As Decimal)
            ' AnalyzerID is Decimal, so this uses the decimal overload, limited to 0 through
            ' 9999999999999 (13 digits, the field width). The Boolean result is discarded here; a
            ' rejected value shows only as the raised message and an ID reset to 0.
            SetFieldValue(8, Value)
        End Set
    End Property

    Private mTStamp As DateTime

    Public Property TStamp() As DateTime
        Get
            Return mTStamp
        End Get
        Set(ByVal Value As DateTime)
            ' -1000 is not a start position in the layout, so the timestamp is reachable only
            ' through the date setter and the -1000 case of the string setter. Reads go through
            ' field 21.
            SetFieldValue(-1000, Value)
        End Set
    End Property

    Private mTestID As Integer

    Public Property TestID() As Integer
        Get
            Return mTestID
        End Get
        Set(ByVal Value As Integer)
            ' An out-of-range or null test ID resets the stored value to 0 rather than keeping the
            ' previous one.
            SetFieldValue(29, Value)
        End Set
    End Property


    Private mLowResultPercentage As Nullable(Of Decimal)
    ''' <summary>
    ''' The percentage difference of the low check from the standard
    ''' </summary>
    Public Property LowResultPercentage() As Nullable(Of Decimal)
        Get
            Return mLowResultPercentage
        End Get
        Set(ByVal value As Nullable(Of Decimal))
            SetFieldValue(30, value)
        End Set
    End Property

    Private mLowResultUnits As Decimal

    ''' <summary>
    ''' The units of the low check from the standard
    ''' </summary>
    Public Property LowResultUnits() As Decimal
        Get
            Return mLowResultUnits
        End Get
        Set(ByVal Value As Decimal)
            SetFieldValue(35, Value)
        End Set
    End Property

    Private mMidResultPercentage As Nullable(Of Decimal)

    ''' <summary>
    ''' The percentage difference of the mid check from the standard
    ''' </summary>
    Public Property MidResultPercentage() As Nullable(Of Decimal)
        Get
            Return mMidResultPercentage
        End Get
        Set(ByVal Value As Nullable(Of Decimal))
            SetFieldValue(48, Value)
        End Set
    End Property

    Private mMidResultUnits As Decimal

    ''' <summary>
    ''' The units of the mid check from the standard
    ''' </summary>
    Public Property MidResultUnits() As Decimal
        Get
            Return mMidResultUnits
        End Get
        Set(ByVal Value As Decimal)
            SetFieldValue(53, Value)
        End Set
    End Property

    Private mHighResultPercentage As Nullable(Of Decimal)

    ''' <summary>
    ''' The percentage difference of the high check from the standard
    ''' </summary>
    Public Property HighResultPercentage() As Nullable(Of Decimal)
        Get
            Return mHighResultPercentage
        End Get
        Set(ByVal Value As Nullable(Of Decimal))
            SetFieldValue(66, Value)
        End Set
    End Property


    Private mHighResultUnits As Decimal

    ''' <summary>
    ''' The units of the high check from the standard
    ''' </summary>
    Public Property HighResultUnits() As Decimal
        Get
            Return mHighResultUnits
        End Get
        Set(ByVal Value As Decimal)
            SetFieldValue(71, Value)
        End Set
    End Property

    Private mComments As String

    ''' <summary>
    ''' Comments about the latest analyzer check results
    ''' </summary>
    Public Property Comments() As String
        Get
            Return mComments
        End Get
        Set(ByVal Value As String)
            SetFieldValue(84, Value)
        End Set
    End Property

    ''' <summary>
    ''' Accessor for the Field Meta-Data
    ''' </summary>
    Public ReadOnly Property FieldDefs() As RecordFieldUtilities.RTFieldDefs Implements RecordsBase.IRT.FieldDefs
        <System.Diagnostics.DebuggerStepThroughAttribute()> Get
            Return mFieldDefs
        End Get
    End Property

    ''' <summary>
    ''' Return the field value of a given field.  The fieldID is the starting position
    ''' of the field within tha record string.
    ''' </summary>
    Public ReadOnly Property FieldValueDate(ByVal fieldID As Integer) As Date Implements RecordsBase.IRT.FieldValueDate
        Get
            Select Case fieldID

                Case 21
                    Return mTStamp

                Case Else
                    RaiseMessage(SeverityLevel.Error, "PADEP-0185", "Field '" & fieldID & "' is not a date field.", RT888.cRTCString)
                    Return DateTime.MinValue
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Set the datafield to the given value (make sure the value is legal for
    ''' that field's data type)
    ''' </summary>
    ''' <returns>TRUE if the value was successfully set, else FALSE</returns>
    Public Function SetFieldValue(ByVal fieldID As Integer, ByVal value As Date) As Boolean Implements RecordsBase.IRT.SetFieldValue
        Select Case fieldID
            Case -1000
                mTStamp = value
                Return True

            Case Else
                RaiseMessage(SeverityLevel.Error, "PADEP-0186", "Field '" & fieldID & "' is not a date field.", _
                       cRTCString, "Value=" & value.ToString)
                Return False

        End Select
    End Function

    ''' <summary>
    ''' Return the field value of a given field.  The fieldID is the starting position
    ''' of the field within tha record string.
    ''' </summary>
    Public ReadOnly Property FieldValueInt(ByVal fieldID As Integer) As Nullable(Of Integer) Implements RecordsBase.IRT.FieldValueInt
        Get
            Select Case fieldID
                Case 8
                    If mAnalyzerID <= Integer.MaxValue Then Return CInt(mAnalyzerID)
                    Return Nothing

                Case 21
                    Return CInt(mTStamp.Date.ToString("yyyyMMdd", Globalization.CultureInfo.InvariantCulture))

                Case 29
                    Return Me.TestID

                ' After the message, the property returns Nothing, since no value is assigned on
                ' this path.
                Case Else
                    RaiseMessage(SeverityLevel.Error, "PADEP-0187", "Field '" & fieldID & "' is not an integer field.", _
                        cRTCString, "Src=" & mSourceFilename)

            End Select
        End Get
    End Property

    ''' <summary>
    ''' Set the datafield to the given value (make sure the value is legal for
    ''' that field's data type)
    ''' </summary>
    ''' <returns>TRUE if the value was successfully set, else FALSE</returns>
    Public Function SetFieldValue(ByVal fieldID As Integer, ByVal value As Nullable(Of Integer)) As Boolean Implements RecordsBase.IRT.SetFieldValue
        Select Case fieldID

            Case 8
                If Not value.HasValue Then
                    RaiseMessage(SeverityLevel.Error, "PADEP-0190", "Analyzer ID can not be null")
                    mAnalyzerID = 0
                    Return False

                ElseIf value.Value < 0 Then
                    RaiseMessage(SeverityLevel.Error, "PADEP-0191", "Test ID must be between 1 and 9", value.ToString)
                    mAnalyzerID = 0
                    Return False

                Else
                    mAnalyzerID = CType(value, Decimal)
                    Return True
                End If

            Case 21
                Dim dval As DateTime
                If value.HasValue AndAlso DateTime.TryParseExact(value.Value.ToString("00000000"), "yyyyMMdd", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dval) Then
                    mTStamp = dval
                    Return True
                Else
                    RaiseMessage(SeverityLevel.Error, "PADEP-0192", "Field '" & fieldID & "' is not a valid date.", _
                        cRTCString, "Src=" & mSourceFilename)
                    Return False
                End If

            Case 29
                If Not value.HasValue Then
                    'This cant be null
                    RaiseMessage(SeverityLevel.Error, "PADEP-0188", "Test ID can not be null")
                    mTestID = 0
                    Return False

                ElseIf value.Value < 1 Or value.Value > 9 Then
                    RaiseMessage(SeverityLevel.Error, "PADEP-0189", "Test ID must be between 1 and 9", value.ToString)
                    mTestID = 0
                    Return False

                Else
                    mTestID = CInt(value)
                    Return True
                End If

            Case Else
                RaiseMessage(SeverityLevel.Error, "PADEP-0192", "Field '" & fieldID & "' is not an integer field.", _
                    cRTCString, "Src=" & mSourceFilename)
                Return False

        End Select
    End Function

    ''' <summary>
    ''' Return the field value of a given field.  The fieldID is the starting position
    ''' of the field within tha record string.
    ''' </summary>
    Public ReadOnly Property FieldValueDec(ByVal fieldID As Integer) As Nullable(Of Decimal) Implements RecordsBase.IRT.FieldValueDec
        Get
            Select Case fieldID

                Case mFieldDefs.EDRVersionFieldID
                    Return Me.EDRVersion

                Case 8
                    Return AnalyzerID

                Case 30
                    Return LowResultPercentage

                Case 35
                    Return LowResultUnits

                Case 48
                    Return MidResultPercentage

                Case 53
                    Return MidResultUnits

                Case 66
                    Return HighResultPercentage

                Case 71
                    Return HighResultUnits

                Case Else
                    RaiseMessage(SeverityLevel.Error, "PADEP-0193", "Field '" & fieldID & "' is not a Real field.", cRTCString)
                    Return Nothing

            End Select
        End Get
    End Property

    ''' <summary>
    ''' Set the datafield to the given value (make sure the value is legal for
    ''' that field's data type)
    ''' </summary>
    ''' <returns>TRUE if the value was successfully set, else FALSE</returns>
    Public Function SetFieldValue(ByVal fieldID As Integer, ByVal value As Nullable(Of Decimal)) As Boolean Implements RecordsBase.IRT.SetFieldValue

        Select Case fieldID

            Case 8
                If Not value.HasValue Then
                    RaiseMessage(SeverityLevel.Error, "PADEP-0194", "Analyzer ID can not be null")
                    mAnalyzerID = 0
                    Return False

                ElseIf value.Value < 0 Or value.Value > 9999999999999D Then
                    RaiseMessage(SeverityLevel.Error, "PADEP-0195", "Test ID must be between 1 and 9", value.ToString)
                    mAnalyzerID = 0
                    Return False

                Else
                    mAnalyzerID = value.Value
                    Return True
                End If


            Case 30
                ' Percentages take any value, including Nothing, with no range check.
                mLowResultPercentage = value
                Return True

            Case 35
                If value.HasValue Then
                    ' The value goes through the field's format string and is parsed back, so the
                    ' stored value is what that format renders rather than the raw input; Mid and
                    ' High units do the same.
                    mLowResultUnits = Decimal.Parse(Format(value.Value, Me.FieldDefs(fieldID).VBFormatString))
                    Return True
                Else
                    ' A missing low result is not rejected: 999.9 is stored in its place and True
                    ' is returned, though an error-level message is still raised so the
                    ' substitution shows in the log.
                    mLowResultUnits = 999.9D
                    RaiseMessage(SeverityLevel.Error, "PADEP-0197", "Translating NULL Low reference to 999.9", RT888.cRTCString)
                    Return True
                End If

            Case 48
                'The field can be null
                mMidResultPercentage = value
                Return True

            Case 53
                If value.HasValue Then
                    Me.mMidResultUnits = Decimal.Parse(Format(value.Value, Me.FieldDefs(fieldID).VBFormatString))
                    Return True
                Else
                    RaiseMessage(SeverityLevel.Error, "PADEP-0199", """" & value.ToString & """ is not a valid Mid result.", RT888.cRTCString)
                    Return False
                End If

            Case 66
                'The filed can be null
                mHighResultPercentage = value
                Return True

            Case 71
                If value.HasValue Then
                    mHighResultUnits = Decimal.Parse(Format(value.Value, Me.FieldDefs(fieldID).VBFormatString))
                    Return True
                Else
                    RaiseMessage(SeverityLevel.Error, "PADEP-0201", """" & value.ToString & """ is not a valid High result.", RT888.cRTCString)
                    Return False
                End If

            Case Else
                RaiseMessage(SeverityLevel.Error, "PADEP-0202", "Field '" & fieldID & "' is not a Real field.", _
                       cRTCString, "Value=" & value.ToString)
                Return False

        End Select
    End Function

    ''' <summary>
    ''' Return the field value of a given field.  The fieldID is the starting position
    ''' of the field within tha record string.
    ''' </summary>
    Public ReadOnly Property FieldValueStr(ByVal fieldID As Integer) As String Implements RecordsBase.IRT.FieldValueStr
        Get
            Dim result As String
            Select Case fieldID

                Case mFieldDefs.RTCFieldID
                    result = RT888.cRTC.ToString

                Case mFieldDefs.EDRVersionFieldID
                    result = Me.EDRVersion.ToString

                Case 8
                    result = AnalyzerID.ToString

                Case 21
                    result = TStamp.Date.ToString("yyyyMMdd", Globalization.CultureInfo.InvariantCulture)

                Case 29
                    result = TestID.ToString

                Case 30
                    result = LowResultPercentage.ToString

                Case 35
                    result = LowResultUnits.ToString

                Case 48
                    result = MidResultPercentage.ToString

                Case 53
                    result = MidResultUnits.ToString

                Case 66
                    result = HighResultPercentage.ToString

                Case 71
                    result = HighResultUnits.ToString

                Case 84
                    result = If(Comments, "")

                Case Else
                    RaiseMessage(SeverityLevel.Error, "PADEP-0203", "Field '" & fieldID & "' does not exist.", _
                      RT888.cRTCString)
                    result = ""

            End Select

            ' Text longer than the field is cut on the right: a 15-character value in the 13-wide
            ' AnalyzerID field keeps its first 13 characters.
            If result.Length > FieldDefs(fieldID).FieldWidth Then
                result = result.Substring(0, FieldDefs(fieldID).FieldWidth)
            End If

            Return result
        End Get
    End Property

    ''' <summary>
    ''' Set the datafield to the given value (make sure the value is legal for
    ''' that field's data type)
    ''' </summary>
    ''' <returns>TRUE if the value was successfully set, else FALSE</returns>
    Public Function SetFieldValue(ByVal fieldID As Integer, ByVal value As String) As Boolean Implements RecordsBase.IRT.SetFieldValue

        Select Case fieldID

            Case mFieldDefs.RTCFieldID
                ' Field 1 only checks that the text names this record type; nothing is stored.
                If value = CStr(RT888.cRTC) Then
                    Return True
                Else
                    RaiseMessage(SeverityLevel.Error, "PADEP-0204", "Can't create an RT888 instance from an RT" & value & " record.")
                    Return False
                End If

            Case mFieldDefs.EDRVersionFieldID
                ' The text must parse to the value of cEDRVersion ("2.00" passes). The version can
                ' be changed only by editing cEDRVersion.
                Dim versionValue As Decimal
                If Decimal.TryParse(value, versionValue) AndAlso versionValue = RT888.cEDRVersion Then
                    Return True
                Else
                    RaiseMessage(SeverityLevel.Error, "PADEP-0205", "Version must be changed in code")
                    Return False
                End If

            Case 8
                ' Text that is not an integer becomes 0, which the decimal setter accepts.
                Dim dval As Decimal = 0
                If Not Decimal.TryParse(value, Globalization.NumberStyles.Integer, Globalization.CultureInfo.CurrentCulture, dval) Then dval = 0

                Return Me.SetFieldValue(fieldID, CType(dval, Nullable(Of Decimal)))

            Case 21, 29
                'Force any Integer, or Date fields to be populated
                Dim ival As Integer = 0
                ' Text that is not an integer becomes 0, and the integer setter judges that: 0 is
                ' rejected as a date for field 21 and by the 1 to 9 range for field 29.
                If Not Integer.TryParse(value, ival) Then ival = 0

                Return Me.SetFieldValue(fieldID, CType(ival, Nullable(Of Integer)))

            Case -1000
                Dim tstmp As DateTime = #12:00:00 AM#
                If Not DateTime.TryParse(value, tstmp) Then
                    ' This literal carries no date part, so it equals DateTime.MinValue, and any
                    ' unparseable timestamp is stored as that and reported as not valid.
                    tstmp = #12:00:00 AM#
                    Me.SetFieldValue(fieldID, tstmp)
                    RaiseMessage(SeverityLevel.Error, "PADEP-0192", "Field '" & fieldID & "' is not a valid date.", _
                        cRTCString, "Src=" & mSourceFilename)
                    Return False
                End If

                Return Me.SetFieldValue(fieldID, tstmp)

            Case 30, 35, 48, _
                             53, 66, 71

                Dim dval As Decimal
                If Decimal.TryParse(value, dval) Then
                    Return Me.SetFieldValue(fieldID, CType(dval, Nullable(Of Decimal)))
                Else
                    ' Only fields 30 and 35 accept empty text, becoming Nothing: 30 then stores no
                    ' percentage and 35 stores 999.9. Empty text for 48, 53, 66 or 71 falls
                    ' through to the error below, even though 48 and 66 accept Nothing through the
                    ' decimal setter.
                    If String.IsNullOrEmpty(value) Then
                        If fieldID = 30 _
                                OrElse fieldID = 35 _
                            Then
                            Return Me.SetFieldValue(fieldID, CType(Nothing, Nullable(Of Decimal)))
                        End If
                        'Carry on down to error
                    End If
                    RaiseMessage(SeverityLevel.Error, "PADEP-0206", "Illegal decimal value: '" & value & "'")
                    Return False
                End If

            Case 84
                ' Comments are stored as given; any cut to the 50-character width is left to
                ' formatting.
                Me.mComments = value
                Return True
            Case Else
                RaiseMessage(SeverityLevel.Error, "PADEP-0207", "Field '" & fieldID & "' does not exist.", _
                  cRTCString, "Value=""" & value & """", "Src=" & mSourceFilename)
                Return False

        End Select
    End Function

#Region " IComparable Implementation (for sorting and searching) "

    Public Function CompareTo(ByVal other As RecordsBase.IRT) As Integer Implements IComparable(Of RecordsBase.IRT).CompareTo
        ' Nothing sorts before any record.
        If other Is Nothing Then
            Return 1
        Else
            ' Binary comparison is ordinal, so the sort does not depend on culture.
            Return StrComp(Me.Key, other.Key, CompareMethod.Binary)
        End If
    End Function

#End Region

    Public Function CheckInternalConsistency() As Boolean Implements RecordsBase.IRT.CheckInternalConsistency
        'this assumes that the Set function has it right'

        Return True
    End Function


    Private mLockdownKey As String

    Public ReadOnly Property Key() As String Implements RecordsBase.IKeyed.Key
        Get
            ' Once locked, the key is a snapshot, so later changes to the analyzer, timestamp or
            ' test ID do not move the record in a sorted collection until the lock is cleared.
            If Not (mLockdownKey Is Nothing) Then
                Return mLockdownKey
            End If

            ' The key is "888|", the analyzer ID padded to 13 digits, the timestamp to the hour as
            ' yyyyMMddHH, and the test ID, all joined by "|". For example, analyzer 42 with test 3
            ' gives 888|0000000000042|<yyyyMMddHH>|3. Records for the same analyzer, hour and test
            ' ID share a key.
            Dim sb As New Text.StringBuilder()
            sb.Append(CStr(RT888.cRTC))
            sb.Append("|")
            ' Zero padding to the full field width makes the binary string order used by CompareTo
            ' agree with numeric order for IDs of up to 13 digits.
            sb.Append(Me.mAnalyzerID.ToString("0000000000000"))
            sb.Append("|")
            sb.Append(Me.mTStamp.ToString("yyyyMMddHH"))
            sb.Append("|")
            sb.Append(Me.mTestID.ToString())

            Return sb.ToString()
        End Get
    End Property


    Public Property IsKeyLocked() As Boolean Implements RecordsBase.IKeyed.IsKeyLocked
        Get
            Return (Me.mLockdownKey IsNot Nothing)
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                ' Locking captures the key as it is computed now; unlocking drops the snapshot so
                ' the key follows the fields again.
                Me.mLockdownKey = Me.Key
            Else
                Me.mLockdownKey = Nothing
            End If
        End Set
    End Property

    Public Function AssembleRecordString() As String Implements RecordsBase.IRT.AssembleRecordString
        ' The appends must follow ascending start positions, since each value is placed by order,
        ' not by position. The capacity is the full record length.
        Dim sb As New Text.StringBuilder(RT888.cRTLength)

        sb.Append(RecordFieldUtilities.FormatEDRValue(RT888.cRTC, Me.FieldDefs(mFieldDefs.RTCFieldID).FormatFTN, False))         'Append EDR record type code
        sb.Append(RecordFieldUtilities.FormatEDRValue(Me.EDRVersion, Me.FieldDefs(mFieldDefs.EDRVersionFieldID).FormatFTN)) 'Append EDR version
        sb.Append(RecordFieldUtilities.FormatEDRValue(Me.AnalyzerID, Me.FieldDefs(8).FormatFTN))

        'Append last test date
        sb.Append(RecordFieldUtilities.FormatEDRValue(New Nullable(Of DateTime)(Me.TStamp), Me.FieldDefs(21).FormatFTN, RecordFieldUtilities.EDRDateFieldFormatEnum.YYYYMMDD, False))
        sb.Append(RecordFieldUtilities.FormatEDRValue(Me.TestID, Me.FieldDefs(29).FormatFTN, False))

        sb.Append(RecordFieldUtilities.FormatEDRValue(Me.LowResultPercentage, Me.FieldDefs(30).FormatFTN))
        sb.Append(RecordFieldUtilities.FormatEDRValue(Me.LowResultUnits, Me.FieldDefs(35).FormatFTN))

        sb.Append(RecordFieldUtilities.FormatEDRValue(Me.MidResultPercentage, Me.FieldDefs(48).FormatFTN))
        sb.Append(RecordFieldUtilities.FormatEDRValue(Me.MidResultUnits, Me.FieldDefs(53).FormatFTN))

        sb.Append(RecordFieldUtilities.FormatEDRValue(Me.HighResultPercentage, Me.FieldDefs(66).FormatFTN))
        sb.Append(RecordFieldUtilities.FormatEDRValue(Me.HighResultUnits, Me.FieldDefs(71).FormatFTN))

        sb.Append(RecordFieldUtilities.FormatEDRValue(Me.Comments, Me.FieldDefs(84).FormatFTN))

        Return sb.ToString
    End Function

    Public Function ParseRecordString(ByVal record As String, ByVal sourceFilename As String) As Boolean Implements RecordsBase.IRT.ParseRecordString
        Dim fileMessage As String = ""
        Dim isOK As Boolean = False
        Throw New Exception("BUZZ!")
    End Function
End Class
