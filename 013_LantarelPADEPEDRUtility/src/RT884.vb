' Holds one fixed-width EDR record of type 884: an emission result ID, a date and an hour, an
' hourly value, and the PC, MC and MODC codes. It converts the record between typed values,
' strings and one assembled line. The date and hour are kept together in a single DateTime; the
' date and hour fields each replace only their own part, while the special ID -1000 stands for the
' whole timestamp. A shared set of field definitions, built once in the type constructor, drives
' the dispatch of every getter and setter. Text input is parsed and passed on to the typed
' overloads. When assembling, the hourly value is left null if MODC is NV.
Imports Lantarel.Common.General
Imports System.Text
Imports System.Globalization

Public Class RT884
    Implements RecordsBase.IRT

    ''' <summary>
    ''' Used only to name the source file inside raised messages; nothing shown here assigns it.
    ''' </summary>
    Private mSourceFilename As String


    ' (Emission Result ID, Unique Timestamp)

    Public Const cRTC884 As Integer = 884
    Private Const cRTC As Integer = 884

    Private Const cRTCString As String = "RT884"
    ''' <summary>
    ''' The widths add up to 46: 3+4+9+8+2+13+2+2+3. The value is used as the starting capacity of
    ''' the builder.
    ''' </summary>
    Private Const cRTLength As Integer = 46
    ''' <summary>
    ''' This is the only version accepted from text, and the version written to every assembled
    ''' record.
    ''' </summary>
    Private Const cEDRVersion As Decimal = 2D

    Private Shared mFieldDefs As RecordFieldUtilities.RTFieldDefs

    Shared Sub New()
        'Creates the field definitions
        mFieldDefs = New RecordFieldUtilities.RTFieldDefs()
        ' The start positions continue one after another (1, 4, 8, 17, 25, 27, 40, 42, 44), and
        ' the last three-wide field ends at column 46.
        mFieldDefs.Add(New RecordFieldUtilities.RTFieldDef(RT884.cRTC884, "RTC", False, 1, 3, "Record type code", "I3", _
        RecordFieldUtilities.RTFieldDataTypeEnum.NullableInt32Type, "", "", ""))
        mFieldDefs.Add(New RecordFieldUtilities.RTFieldDef(RT884.cRTC884, "EDRVersion", False, 4, 4, "EDR Version", "F4.2", _
        RecordFieldUtilities.RTFieldDataTypeEnum.NullableDecimalType, "", "", ""))
        mFieldDefs.Add(New RecordFieldUtilities.RTFieldDef(RT884.cRTC884, "EmissionResultID", False, 8, 9, "EmissionResultID", "I9", _
        RecordFieldUtilities.RTFieldDataTypeEnum.NullableInt32Type, "", "", ""))
        mFieldDefs.Add(New RecordFieldUtilities.RTFieldDef(RT884.cRTC884, "", False, 17, 8, "Date", "I8", _
        RecordFieldUtilities.RTFieldDataTypeEnum.NullableInt32Type, "YYYYMMDD", "", ""))
        mFieldDefs.Add(New RecordFieldUtilities.RTFieldDef(RT884.cRTC884, "Hour", False, 25, 2, "Hour", "I2", _
        RecordFieldUtilities.RTFieldDataTypeEnum.NullableInt32Type, "HH", "", ""))
        mFieldDefs.Add(New RecordFieldUtilities.RTFieldDef(RT884.cRTC884, "HourValue", False, 27, 13, "HourValue", "F13.3", _
        RecordFieldUtilities.RTFieldDataTypeEnum.NullableDecimalType, "", "", ""))
        mFieldDefs.Add(New RecordFieldUtilities.RTFieldDef(RT884.cRTC884, "PC", False, 40, 2, "PC", "A2", _
        RecordFieldUtilities.RTFieldDataTypeEnum.StringType, "", "", ""))
        ' The allowed MC range and value list are stored in the definition; the MC setter below
        ' only pads the text and does not compare it against them.
        mFieldDefs.Add(New RecordFieldUtilities.RTFieldDef(RT884.cRTC884, "MC", False, 42, 2, "MC", "A2", _
        RecordFieldUtilities.RTFieldDataTypeEnum.StringType, "", "10-21", "10|11|12|13|14|15|16|17|18|19|20|21"))
        mFieldDefs.Add(New RecordFieldUtilities.RTFieldDef(RT884.cRTC884, "MODC", False, 44, 3, "MODC", "A3", _
        RecordFieldUtilities.RTFieldDataTypeEnum.StringType, "", "", ""))
    End Sub

    Public ReadOnly Property RTC() As Integer Implements RecordsBase.IRT.RTC
        Get
            Return cRTC
        End Get
    End Property

    Public ReadOnly Property EDRVersion() As Decimal Implements RecordsBase.IRT.EDRVersion
        Get
            Return cEDRVersion
        End Get
    End Property

    Private mEmissionResultID As Integer
    Public Property EmissionResultID() As Integer
        Get
            Return mEmissionResultID
        End Get
        Set(ByVal value As Integer)
            SetFieldValue(mFieldDefs.EmissionResultIDFieldID, value)
        End Set
    End Property

    Private mTStamp As DateTime
    ''' <summary>
    ''' The setter uses ID -1000, which the DateTime overload accepts as the whole timestamp, so
    ''' both date and hour are replaced.
    ''' </summary>
    Public Property TStamp() As DateTime
        Get
            Return mTStamp
        End Get
        Set(ByVal value As DateTime)
            SetFieldValue(-1000, value)
        End Set
    End Property

    Private mHourValue As Nullable(Of Decimal)
    ''' <summary>
    ''' The setter goes through the decimal overload, which rounds values in range by using the
    ''' field's format string.
    ''' </summary>
    Public Property HourValue() As Nullable(Of Decimal)
        Get
            Return mHourValue
        End Get
        Set(ByVal value As Nullable(Of Decimal))
            SetFieldValue(mFieldDefs.HourValueFieldID, value)
        End Set
    End Property

    Private mPC As String
    ''' <summary>
    ''' The setter uses the string overload, so a one-character code is stored with a leading zero.
    ''' </summary>
    Public Property PC() As String
        Get
            Return mPC
        End Get
        Set(ByVal value As String)
            SetFieldValue(mFieldDefs.PCFieldID, value)
        End Set
    End Property

    Private mMC As String
    ''' <summary>
    ''' Padded the same way as PC, so "5" is stored as "05".
    ''' </summary>
    Public Property MC() As String
        Get
            Return mMC
        End Get
        Set(ByVal value As String)
            SetFieldValue(mFieldDefs.MCFieldID, value)
        End Set
    End Property

    Private mMODC As String
    Public Property MODC() As String
        Get
            Return mMODC
        End Get
        Set(ByVal value As String)
            SetFieldValue(mFieldDefs.MODCFieldID, value)
        End Set
    End Property

    Public ReadOnly Property FieldDefs() As RecordFieldUtilities.RTFieldDefs Implements RecordsBase.IRT.FieldDefs
        <System.Diagnostics.DebuggerStepThrough()> _
        Get
            Return mFieldDefs
        End Get
    End Property

    ''' <summary>
    ''' The date field ID returns the full timestamp including its hour; other IDs raise a message
    ''' and return Date.MinValue.
    ''' </summary>
    Public ReadOnly Property FieldValueDate(ByVal fieldID As Integer) As DateTime Implements RecordsBase.IRT.FieldValueDate
        Get
            Select Case fieldID
                Case mFieldDefs.DateFieldID
                    Return mTStamp
                Case Else
                    RaiseMessage(SeverityLevel.FatalError, "PADEP-0171", "Field '" & fieldID & "' is not a date field.", cRTCString)
                    Return Date.MinValue
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Only -1000 is accepted, so a DateTime cannot be set through the date field ID; the date
    ''' field can be set through its integer and string overloads.
    ''' </summary>
    Public Function SetFieldValue(ByVal fieldID As Integer, ByVal value As DateTime) As Boolean Implements RecordsBase.IRT.SetFieldValue
        Select Case fieldID
            Case -1000
                mTStamp = value
                Return True
            Case Else
                RaiseMessage(SeverityLevel.FatalError, "PADEP-0172", "Field '" & fieldID & "' is not a date field.", cRTCString, "Value=" & value.ToString)
                Return False
        End Select
    End Function

    ''' <summary>
    ''' An unmatched ID raises the message and then falls out of the getter, which returns Nothing.
    ''' </summary>
    Public ReadOnly Property FieldValueInt(ByVal fieldID As Integer) As Integer? Implements RecordsBase.IRT.FieldValueInt
        Get
            Select Case fieldID
                Case mFieldDefs.EmissionResultIDFieldID

                    Return mEmissionResultID
                Case mFieldDefs.DateFieldID
                    ' Using the invariant culture keeps the eight-digit yyyyMMdd number
                    ' independent of the current culture.
                    Return Integer.Parse(mTStamp.Date.ToString("yyyyMMdd", CultureInfo.InvariantCulture))

                Case mFieldDefs.HourFieldID
                    Return mTStamp.Hour

                Case Else
                    RaiseMessage(SeverityLevel.FatalError, "PADEP-0173", "Field '" & fieldID & "' is not an integer field.", cRTCString, "Src=" & mSourceFilename)
            End Select
        End Get
    End Property

    ''' <summary>
    ''' The date and hour cases each change only their own part of the stored timestamp, so the two
    ''' can be set in either order.
    ''' </summary>
    Public Function SetFieldValue(ByVal fieldID As Integer, ByVal value As Integer?) As Boolean Implements RecordsBase.IRT.SetFieldValue
        Select Case fieldID
            Case mFieldDefs.EmissionResultIDFieldID

                If Not value.HasValue Then
                    RaiseMessage(SeverityLevel.FatalError, "PADEP-0174", "Emission Result ID can not be null")
                    mEmissionResultID = 0
                    Return False
                End If

                ' One billion or more is rejected and resets the ID to 0; negative numbers are not
                ' checked here.
                If value.Value > 999999999 Then
                    RaiseMessage(SeverityLevel.FatalError, "PADEP-0175", "Emission Result ID can not be more than 9 digits")
                    mEmissionResultID = 0
                    Return False
                End If

                mEmissionResultID = value.Value
                Return True

            Case mFieldDefs.DateFieldID
                Dim d As Date
                ' The integer is zero-padded to eight digits and must parse exactly as yyyyMMdd; 0
                ' becomes 00000000, fails to parse, and raises the message.
                If value.HasValue AndAlso Date.TryParseExact(value.Value.ToString("00000000"), "yyyyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then
                    ' The new date keeps the existing hour, but any minutes or seconds from the
                    ' old timestamp are dropped.
                    mTStamp = d.AddHours(mTStamp.Hour)
                    Return True
                End If
                RaiseMessage(SeverityLevel.FatalError, "PADEP-0176", "Value is not valid for the date field.", cRTCString, "Src=" & mSourceFilename)
                Return False

            Case mFieldDefs.HourFieldID
                ' Hours 0 through 23 are accepted and 24 is rejected; the new hour replaces the
                ' old time of day on the same date.
                If value.HasValue AndAlso value.Value >= 0 AndAlso value.Value < 24 Then
                    mTStamp = mTStamp.Date.AddHours(value.Value)
                    Return True
                End If
                RaiseMessage(SeverityLevel.FatalError, "PADEP-0176", "Value is not valid for the hour field.", cRTCString, "Src=" & mSourceFilename)
                Return False

            Case Else
                RaiseMessage(SeverityLevel.FatalError, "PADEP-0176", "Field '" & fieldID & "' is not an integer field.", cRTCString, "Src=" & mSourceFilename)
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Besides the hourly value, the constant version is also readable here. Anything else raises
    ''' the message and returns Nothing.
    ''' </summary>
    Public ReadOnly Property FieldValueDec(ByVal fieldID As Integer) As Decimal? Implements RecordsBase.IRT.FieldValueDec
        Get
            Select Case fieldID
                Case mFieldDefs.EDRVersionFieldID
                    Return cEDRVersion
                Case mFieldDefs.HourValueFieldID
                    Return mHourValue
                Case Else
            End Select
            RaiseMessage(SeverityLevel.FatalError, "PADEP-0177", "Field '" & fieldID & "' is not a Real field.", cRTCString)
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Only the hourly value field is accepted. It always returns True, whether or not the value
    ''' was rounded.
    ''' </summary>
    Public Function SetFieldValue(ByVal fieldID As Integer, ByVal value As Decimal?) As Boolean Implements RecordsBase.IRT.SetFieldValue
        Select Case fieldID
            Case mFieldDefs.HourValueFieldID


                ' Ensure we round 
                If value.HasValue AndAlso (value.Value >= 0 AndAlso value.Value < 9999999999D) Then
                    ' The value is formatted with the field's VB format string and parsed back, so
                    ' it is stored with the precision that format produces.
                    mHourValue = Decimal.Parse(Format(value, FieldDefs(fieldID).VBFormatString))
                    Return True
                End If

                ' Null, negative or very large values are stored as given, without rounding.
                mHourValue = value
                Return True

            Case Else
                RaiseMessage(SeverityLevel.FatalError, "PADEP-0178", "Field '" & fieldID & "' is not a Real field.", cRTCString, "Value=" & value.ToString)
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Each field is turned into text and cut to its definition's width. Fields that were never set
    ''' can come back as Nothing, which skips the cut.
    ''' </summary>
    Public ReadOnly Property FieldValueStr(ByVal fieldID As Integer) As String Implements RecordsBase.IRT.FieldValueStr
        Get
            Dim val As String
            Select Case fieldID

                Case mFieldDefs.RTCFieldID
                    val = cRTC884.ToString
                Case mFieldDefs.EDRVersionFieldID
                    val = cEDRVersion.ToString

                Case -1000
                    ' The whole timestamp returns straight away, so the width lookup for this ID
                    ' below is never reached.
                    val = mTStamp
                    Return val

                Case mFieldDefs.EmissionResultIDFieldID
                    val = (EmissionResultID).ToString
                Case mFieldDefs.DateFieldID
                    ' The date's default string form depends on the current culture, and it is
                    ' then cut to the field's eight characters.
                    val = mTStamp.Date.ToString
                Case mFieldDefs.HourFieldID
                    ' The hour is not zero-padded, so 7 reads as "7".
                    val = mTStamp.Hour.ToString

                Case mFieldDefs.HourValueFieldID
                    ' An unset hourly value converts to an empty string.
                    val = mHourValue.ToString

                Case mFieldDefs.MCFieldID

                    val = mMC
                Case mFieldDefs.PCFieldID

                    val = mPC
                Case mFieldDefs.MODCFieldID
                    val = mMODC

                Case Else
                    RaiseMessage(SeverityLevel.FatalError, "PADEP-0179", "Field '" & fieldID & "' does not exist.", cRTCString)
                    Return ""
            End Select
            ' Because these fields happen to start on a byte boundary, we can truncate the input right here rather than doing it in all sort of different places
            If val IsNot Nothing AndAlso val.Length > FieldDefs(fieldID).FieldWidth Then val = val.Substring(0, FieldDefs(fieldID).FieldWidth)
            Return val
        End Get
    End Property

    ''' <summary>
    ''' Field-level text input comes through here. The code fields are stored directly, while
    ''' numeric and date text is parsed and passed on to the typed overloads.
    ''' </summary>
    Public Function SetFieldValue(ByVal fieldID As Integer, ByVal value As String) As Boolean Implements RecordsBase.IRT.SetFieldValue
        Select Case fieldID
            Case mFieldDefs.RTCFieldID
                ' Only the exact text "884" passes.
                If value = CStr(cRTC884) Then Return True

                RaiseMessage(SeverityLevel.FatalError, "PADEP-0180", "Can't create an RT884 instance from an RT" & value & " record.")
                Return False


            Case mFieldDefs.EDRVersionFieldID
                'SetfieldValue only exists to check and make sure that you are not trying to Import 
                'a record with the wrong version number. As things change in the  future, I will expand the0
                'code in RT.vb to handle different versions.
                'I realize this is hackey so bite me.

                ' We are now generating records only in the current accepted EDR format version.
                ' All income records must therefore be in the same version so throw an error
                ' if this conditions is not met.
                Dim versionValue As Decimal
                ' Decimal equality ignores scale, so "2.00" matches the version just as "2" does.
                If Decimal.TryParse(value, versionValue) AndAlso versionValue = cEDRVersion Then Return True

                RaiseMessage(SeverityLevel.FatalError, "PADEP-0181", "Version must be changed in code")
                Return False

            ' Text that does not parse becomes 0. With that value, the ID is stored as 0 and
            ' accepted, the date fails and raises a message, and the hour becomes midnight.
            Case mFieldDefs.EmissionResultIDFieldID, mFieldDefs.DateFieldID, mFieldDefs.HourFieldID

                Dim iValue As Integer = 0
                If Not Integer.TryParse(value, iValue) Then iValue = 0

                ' The Integer argument widens to the nullable-integer overload, which does the
                ' range and date checks.
                Return SetFieldValue(fieldID, iValue)

            Case -1000

                Dim d As Date = Date.MinValue
                ' When parsing fails, the timestamp is still set to Date.MinValue before the
                ' message is raised and False is returned.
                If Date.TryParse(value, d) Then Return SetFieldValue(fieldID, d)
                d = Date.MinValue
                SetFieldValue(fieldID, d)
                RaiseMessage(SeverityLevel.FatalError, "PADEP-0182", """" & value & """ is not valid for field " & fieldID & " (timestamp).", cRTCString, "Src=" & mSourceFilename)
                Return False

            Case mFieldDefs.HourValueFieldID
                Dim decimalValue As Decimal = 0
                ' A parsed decimal goes to the decimal overload; if parsing fails, 0 is stored and
                ' control falls out of the Select to the message below.
                If Decimal.TryParse(value, decimalValue) Then Return SetFieldValue(fieldID, decimalValue)
                decimalValue = 0
                SetFieldValue(fieldID, decimalValue)


            Case mFieldDefs.PCFieldID
                ' A one-character code gets a leading zero, for example "5" becomes "05"; any
                ' other length is stored as given.
                If value.Length = 1 Then
                    mPC = "0" & value
                    Return True
                Else
                    mPC = value
                    Return True
                End If

            Case mFieldDefs.MCFieldID
                ' Padded like PC; a longer MC is kept whole here and only cut when read through
                ' FieldValueStr.
                If value.Length = 1 Then
                    mMC = "0" & value
                    Return True
                Else
                    mMC = value
                    Return True
                End If

            Case mFieldDefs.MODCFieldID
                mMODC = value
                Return True

            Case Else
                RaiseMessage(SeverityLevel.FatalError, "PADEP-0182", "Field '" & fieldID & "' does not exist.", cRTCString, "Value=""" & value & """", "Src=" & mSourceFilename)
                Return False
        End Select
        ' Only hourly value text that fails to parse reaches this point; every other case returns
        ' inside the Select.
        RaiseMessage(SeverityLevel.FatalError, "PADEP-0182", """" & value & """ is not valid for field " & fieldID & " (" & mFieldDefs(fieldID).Description & ").", cRTCString, "Src=" & mSourceFilename)
        Return False
    End Function

    ''' <summary>
    ''' A null other sorts first; otherwise records are ordered by comparing their Key strings.
    ''' </summary>
    Public Function CompareTo(ByVal other As RecordsBase.IRT) As Integer Implements System.IComparable(Of RecordsBase.IRT).CompareTo
        If other Is Nothing Then Return 1

        Return StrComp(Key, other.Key)
    End Function

    Public Function CheckInternalConsistency() As Boolean Implements RecordsBase.IRT.CheckInternalConsistency
        Return True
    End Function


    Private mLockdownKey As String
    ''' <summary>
    ''' Same layout as the RT880 key. Because the stamp includes the hour, the records for one ID
    ''' and day sort by hour.
    ''' </summary>
    Public ReadOnly Property Key() As String Implements RecordsBase.IRT.Key
        Get
            If mLockdownKey IsNot Nothing Then Return mLockdownKey

            Dim sb As New StringBuilder
            sb.Append(cRTC884)
            sb.Append("|")
            sb.Append(mEmissionResultID.ToString("000000000"))
            sb.Append("|")
            sb.Append(mTStamp.ToString("yyyyMMddHH"))
            Return sb.ToString
        End Get
    End Property

    ''' <summary>
    ''' Locking copies the current key, so edits made later do not move the record in any sorted
    ''' order until it is unlocked.
    ''' </summary>
    Public Property IsKeyLocked() As Boolean Implements RecordsBase.IRT.IsKeyLocked
        Get
            Return mLockdownKey IsNot Nothing
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                mLockdownKey = Me.Key
            Else
                mLockdownKey = Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' The fields are appended in definition order using their format codes. Date and hour both
    ''' come from the one timestamp, written once as YYYYMMDD and once as HH.
    ''' </summary>
    Public Function AssembleRecordString() As String Implements RecordsBase.IRT.AssembleRecordString
        Dim sb As New StringBuilder(cRTLength)

        sb.Append(RecordFieldUtilities.FormatEDRValue(cRTC884, FieldDefs(mFieldDefs.RTCFieldID).FormatFTN))
        sb.Append(RecordFieldUtilities.FormatEDRValue(cEDRVersion, FieldDefs(mFieldDefs.EDRVersionFieldID).FormatFTN))
        sb.Append(RecordFieldUtilities.FormatEDRValue(mEmissionResultID, FieldDefs(mFieldDefs.EmissionResultIDFieldID).FormatFTN))
        sb.Append(RecordFieldUtilities.FormatEDRValue(mTStamp, FieldDefs(mFieldDefs.DateFieldID).FormatFTN, RecordFieldUtilities.EDRDateFieldFormatEnum.YYYYMMDD))
        sb.Append(RecordFieldUtilities.FormatEDRValue(mTStamp, FieldDefs(mFieldDefs.HourFieldID).FormatFTN, RecordFieldUtilities.EDRDateFieldFormatEnum.HH))
        'put a null hourValue if NV - No Valid Data.
        Dim hourValue As Nullable(Of Decimal) = Nothing
        With sb
            ' A MODC of "NV", with or without surrounding spaces, writes the hourly value as null;
            ' a missing MODC or any other code writes the stored value.
            If MODC Is Nothing OrElse MODC.Trim <> "NV" Then
                hourValue = mHourValue
            End If

            .Append(RecordFieldUtilities.FormatEDRValue(hourValue, FieldDefs(mFieldDefs.HourValueFieldID).FormatFTN))
            .Append(RecordFieldUtilities.FormatEDRValue(mPC, FieldDefs(mFieldDefs.PCFieldID).FormatFTN))
            .Append(RecordFieldUtilities.FormatEDRValue(mMC, FieldDefs(mFieldDefs.MCFieldID).FormatFTN))
            .Append(RecordFieldUtilities.FormatEDRValue(mMODC, FieldDefs(mFieldDefs.MODCFieldID).FormatFTN))

        End With
        Return sb.ToString()
    End Function

    Public Function ParseRecordString(ByVal record As String, ByVal sourceFilename As String) As Boolean Implements RecordsBase.IRT.ParseRecordString
        Dim sErrorText As String = ""
        Dim b As Boolean = False
        Throw New Exception("BUZZ!")
    End Function

End Class
