' Holds one fixed-width EDR record of type 880: an emission result ID, a timestamp and a PDF name.
' It converts the record between typed values, strings and one assembled line. A shared set of
' field definitions is built once in the type constructor, and every getter and SetFieldValue
' overload picks its field by comparing the field ID against those definitions' IDs. String input
' is checked and passed on to the typed overloads, and AssembleRecordString writes the fields in
' definition order. Key joins the type code, the zero-padded ID and the hour-level timestamp for
' sorting, and IsKeyLocked can freeze that key.
Imports Lantarel.Common.General
Imports System.Text

Public Class RT880
    Implements RecordsBase.IRT

    ''' <summary>
    ''' This field appears only in the text of raised messages, to name the source file; nothing
    ''' shown here assigns it.
    ''' </summary>
    Private mSourceFilename As String


    ' (Emission Result ID, Unique Timestamp)

    Public Const cRTC880 As Integer = 880
    ''' <summary>
    ''' RTC returns this private copy, which holds the same value as the public cRTC880.
    ''' </summary>
    Private Const cRTC As Integer = 880

    Private Const cRTCString As String = "RT880"
    ''' <summary>
    ''' The field widths add up to this length (3+4+9+8+25 = 49), and it is used as the starting
    ''' capacity of the builder in AssembleRecordString.
    ''' </summary>
    Private Const cRTLength As Integer = 49
    ''' <summary>
    ''' This is the only version accepted when a version string is set, and the version written to
    ''' every assembled record.
    ''' </summary>
    Private Const cEDRVersion As Decimal = 2D

    ''' <summary>
    ''' These definitions are shared by every instance, so changing a definition affects all RT880
    ''' records at once.
    ''' </summary>
    Private Shared mFieldDefs As RecordFieldUtilities.RTFieldDefs

    Shared Sub New()
        'Creates the field definitions
        mFieldDefs = New RecordFieldUtilities.RTFieldDefs()
        ' The two integers lay the fields end to end: 1+3 = 4, 4+4 = 8, 8+9 = 17, 17+8 = 25, and
        ' 25+25 ends the record at column 49.
        mFieldDefs.Add(New RecordFieldUtilities.RTFieldDef(RT880.cRTC880, "RTC", False, 1, 3, "Record type code", "I3", _
        RecordFieldUtilities.RTFieldDataTypeEnum.NullableInt32Type, "", "", ""))
        mFieldDefs.Add(New RecordFieldUtilities.RTFieldDef(RT880.cRTC880, "EDRVersion", False, 4, 4, "EDR Version", "F4.2", _
        RecordFieldUtilities.RTFieldDataTypeEnum.NullableDecimalType, "", "", ""))
        mFieldDefs.Add(New RecordFieldUtilities.RTFieldDef(RT880.cRTC880, "EmissionResultID", False, 8, 9, "EmissionResultID", "I9", _
        RecordFieldUtilities.RTFieldDataTypeEnum.NullableInt32Type, "", "", ""))
        mFieldDefs.Add(New RecordFieldUtilities.RTFieldDef(RT880.cRTC880, "FirstDayofReport", False, 17, 8, "FirstDayofReport", "I8", _
        RecordFieldUtilities.RTFieldDataTypeEnum.NullableInt32Type, "YYYYMMDD", "", ""))
        mFieldDefs.Add(New RecordFieldUtilities.RTFieldDef(RT880.cRTC880, "NameofPDF", False, 25, 25, "NameofPDF", "A25", _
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
    ''' <summary>
    ''' The setter goes through the validating integer overload, so an ID over nine digits resets
    ''' the stored ID to 0 instead of keeping the old value.
    ''' </summary>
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
    ''' The setter passes the DateTime through the date overload unchanged, hours and minutes
    ''' included.
    ''' </summary>
    Public Property TStamp() As DateTime
        Get
            Return mTStamp
        End Get
        Set(ByVal value As DateTime)
            SetFieldValue(mFieldDefs.DateFieldID, value)
        End Set
    End Property

    Private mNameofPDF As String
    ''' <summary>
    ''' The setter uses the string overload, which stores the text as given without trimming or
    ''' truncating it.
    ''' </summary>
    Public Property NameofPDF() As String
        Get
            Return mNameofPDF
        End Get
        Set(ByVal value As String)
            SetFieldValue(mFieldDefs.NameofPDFFieldID, value)
        End Set
    End Property

    Public ReadOnly Property FieldDefs() As RecordFieldUtilities.RTFieldDefs Implements RecordsBase.IRT.FieldDefs
        <System.Diagnostics.DebuggerStepThrough()> _
        Get
            Return mFieldDefs
        End Get
    End Property

    ''' <summary>
    ''' Only the date field ID returns the timestamp; any other ID raises a fatal message and
    ''' returns Date.MinValue.
    ''' </summary>
    Public ReadOnly Property FieldValueDate(ByVal fieldID As Integer) As DateTime Implements RecordsBase.IRT.FieldValueDate
        Get
            Select Case fieldID
                Case mFieldDefs.DateFieldID
                    Return mTStamp
                Case Else
                    RaiseMessage(SeverityLevel.FatalError, "PADEP-0156", "Field '" & fieldID & "' is not a date field.", cRTCString)
                    Return Date.MinValue
            End Select
        End Get
    End Property

    ''' <summary>
    ''' No check is applied to the date value itself, so Date.MinValue is accepted like any other
    ''' value.
    ''' </summary>
    Public Function SetFieldValue(ByVal fieldID As Integer, ByVal value As DateTime) As Boolean Implements RecordsBase.IRT.SetFieldValue
        Select Case fieldID
            Case mFieldDefs.DateFieldID
                mTStamp = value
                Return True
            Case Else
                RaiseMessage(SeverityLevel.FatalError, "PADEP-0157", "Field '" & fieldID & "' is not a date field.", cRTCString, "Value=" & value.ToString)
                Return False
        End Select
    End Function

    ''' <summary>
    ''' If no case matches, the message is raised and the getter ends without a Return, so the
    ''' caller receives Nothing.
    ''' </summary>
    Public ReadOnly Property FieldValueInt(ByVal fieldID As Integer) As Integer? Implements RecordsBase.IRT.FieldValueInt
        Get
            Select Case fieldID
                Case mFieldDefs.EmissionResultIDFieldID
            
                    Return mEmissionResultID
                Case mFieldDefs.DateFieldID
                    ' Only the day is kept and the hour is dropped, so the result is an
                    ' eight-digit integer such as yyyyMMdd read as a number.
                    Return Integer.Parse(mTStamp.Date.ToString("yyyyMMdd"))

                Case Else
                    RaiseMessage(SeverityLevel.FatalError, "PADEP-0158", "Field '" & fieldID & "' is not an integer field.", cRTCString, "Src=" & mSourceFilename)
            End Select
        End Get
    End Property

    ''' <summary>
    ''' A rejected value resets the ID to 0, so after a failure the ID reads as 0 rather than its
    ''' previous value.
    ''' </summary>
    Public Function SetFieldValue(ByVal fieldID As Integer, ByVal value As Integer?) As Boolean Implements RecordsBase.IRT.SetFieldValue
        Select Case fieldID
            Case mFieldDefs.EmissionResultIDFieldID

                If Not value.HasValue Then
                    RaiseMessage(SeverityLevel.FatalError, "PADEP-0159", "Emission Result ID can not be null")
                    mEmissionResultID = 0
                    Return False
                End If

                ' 1,000,000,000 fails this check, while 999,999,999 and negative numbers pass it
                ' and are stored.
                If value.Value > 999999999 Then
                    RaiseMessage(SeverityLevel.FatalError, "PADEP-0160", "Emission Result ID can not be more than 9 digits")
                    mEmissionResultID = 0
                    Return False
                End If

                mEmissionResultID = value.Value
                Return True

            Case Else
                RaiseMessage(SeverityLevel.FatalError, "PADEP-0161", "Field '" & fieldID & "' is not an integer field.", cRTCString, "Src=" & mSourceFilename)
                Return False
        End Select
    End Function


    ''' <summary>
    ''' The record has no decimal fields, so every ID raises the message and returns Nothing.
    ''' </summary>
    Public ReadOnly Property FieldValueDec(ByVal fieldID As Integer) As Decimal? Implements RecordsBase.IRT.FieldValueDec
        Get
            Select Case fieldID
                ' Currently no decimal fields in this RT
                Case Else
            End Select
            RaiseMessage(SeverityLevel.FatalError, "PADEP-0162", "Field '" & fieldID & "' is not a Real field.", cRTCString)
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Every field ID is rejected, because the record has no decimal fields.
    ''' </summary>
    Public Function SetFieldValue(ByVal fieldID As Integer, ByVal value As Decimal?) As Boolean Implements RecordsBase.IRT.SetFieldValue
        Select Case fieldID
            Case Else
                RaiseMessage(SeverityLevel.FatalError, "PADEP-0163", "Field '" & fieldID & "' is not a Real field.", cRTCString, "Value=" & value.ToString)
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Each field is turned into text and then cut to the width in its field definition; an unknown
    ''' ID raises a message and yields an empty string.
    ''' </summary>
    Public ReadOnly Property FieldValueStr(ByVal fieldID As Integer) As String Implements RecordsBase.IRT.FieldValueStr
        Get
            Dim val As String
            Select Case fieldID
                Case mFieldDefs.RTCFieldID
                    val = cRTC880.ToString
                Case mFieldDefs.EDRVersionFieldID
                    val = cEDRVersion.ToString

                Case -1000
                    val = mTStamp

                Case mFieldDefs.EmissionResultIDFieldID
                    val = (EmissionResultID).ToString
                Case mFieldDefs.DateFieldID
                    ' The timestamp gives ten characters here, so when the definition's width is
                    ' shorter, only the leading digits survive the truncation below.
                    val = mTStamp.ToString("yyyyMMddHH")
                Case mFieldDefs.NameofPDFFieldID
                    ' A PDF name that was never set reads back as an empty string rather than
                    ' Nothing.
                    val = If(mNameofPDF, "")

                Case Else
                    RaiseMessage(SeverityLevel.FatalError, "PADEP-0164", "Field '" & fieldID & "' does not exist.", cRTCString)
                    val = ""
            End Select
            ' Because these fields happen to start on a byte boundary, we can truncate the input right here rather than doing it in all sort of different places
            If val.Length > FieldDefs(fieldID).FieldWidth Then val = val.Substring(0, FieldDefs(fieldID).FieldWidth)
            Return val
        End Get
    End Property


    ''' <summary>
    ''' Field-level text input comes through here; the cases that can be converted hand off to the
    ''' typed overloads, which do the remaining checks.
    ''' </summary>
    Public Function SetFieldValue(ByVal fieldID As Integer, ByVal value As String) As Boolean Implements RecordsBase.IRT.SetFieldValue
        Select Case fieldID
            Case mFieldDefs.RTCFieldID
                ' Only the exact text "880" passes; padded text such as " 880" is rejected.
                If value = CStr(cRTC880) Then Return True

                RaiseMessage(SeverityLevel.FatalError, "PADEP-0165", "Can't create an RT880 instance from an RT" & value & " record.")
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
                ' Decimal equality ignores scale, so "2", "2.0" and "2.00" are all accepted.
                If Decimal.TryParse(value, versionValue) AndAlso versionValue = cEDRVersion Then Return True

                RaiseMessage(SeverityLevel.FatalError, "PADEP-0166", "Version must be changed in code")
                Return False

            Case mFieldDefs.EmissionResultIDFieldID
                Dim eID As Integer
                Dim iEmissionResultID As Integer? = Nothing

                ' If the text does not parse, the ID stays Nothing, and the integer overload then
                ' raises the null-ID message and stores 0.
                If Integer.TryParse(value, eID) Then
                    iEmissionResultID = eID
                End If

                Return SetFieldValue(fieldID, iEmissionResultID)


            Case mFieldDefs.DateFieldID
                Dim d As Date

                If Date.TryParse(value, d) Then
                    Return SetFieldValue(fieldID, d)
                Else
                    ' A failed date parse still stores Date.MinValue, then leaves the Select and
                    ' reaches the closing message below, which returns False.
                    SetFieldValue(fieldID, Date.MinValue)
                End If


            Case mFieldDefs.NameofPDFFieldID
                mNameofPDF = value
                Return True

            Case Else
                RaiseMessage(SeverityLevel.FatalError, "PADEP-0167", "Field '" & fieldID & "' does not exist.", cRTCString, "Value=""" & value & """", "Src=" & mSourceFilename)
                Return False
        End Select
        ' Only a date string that fails to parse reaches this point; every other case returns
        ' inside the Select.
        RaiseMessage(SeverityLevel.FatalError, "PADEP-0168", """" & value & """ is not valid for field " & fieldID & " (" & mFieldDefs(fieldID).Description & ").", cRTCString, "Src=" & mSourceFilename)
        Return False
    End Function

    ''' <summary>
    ''' A null other sorts before this record. Keys are compared as strings, and the zero-padded ID
    ''' makes string order match numeric order within one record type.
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
    ''' The key has the form 880|ID|timestamp. For example, ID 42 becomes 880|000000042| followed by
    ''' the ten-digit year-month-day-hour stamp, so minutes are ignored.
    ''' </summary>
    Public ReadOnly Property Key() As String Implements RecordsBase.IRT.Key
        Get
            If mLockdownKey IsNot Nothing Then Return mLockdownKey

            Dim sb As New StringBuilder
            sb.Append(cRTC880)
            sb.Append("|")
            sb.Append(mEmissionResultID.ToString("000000000"))
            sb.Append("|")
            sb.Append(mTStamp.ToString("yyyyMMddHH"))
            Return sb.ToString
        End Get
    End Property

    ''' <summary>
    ''' Setting this to True captures the current key. Later changes to the ID or timestamp then no
    ''' longer change Key or sort order, until the lock is set to False.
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
    ''' The fields are appended in the same order as their definitions, each formatted by its
    ''' FTN-style code, so the column positions follow the widths declared in the type constructor.
    ''' </summary>
    Public Function AssembleRecordString() As String Implements RecordsBase.IRT.AssembleRecordString
        Dim sb As New StringBuilder(cRTLength)

        sb.Append(RecordFieldUtilities.FormatEDRValue(cRTC880, FieldDefs(mFieldDefs.RTCFieldID).FormatFTN))
        sb.Append(RecordFieldUtilities.FormatEDRValue(cEDRVersion, FieldDefs(mFieldDefs.EDRVersionFieldID).FormatFTN))
        sb.Append(RecordFieldUtilities.FormatEDRValue(mEmissionResultID, FieldDefs(mFieldDefs.EmissionResultIDFieldID).FormatFTN))
        ' The timestamp is written as YYYYMMDD only, so its hour does not appear in the assembled
        ' line, although it is still part of Key.
        sb.Append(RecordFieldUtilities.FormatEDRValue(mTStamp, FieldDefs(mFieldDefs.DateFieldID).FormatFTN, RecordFieldUtilities.EDRDateFieldFormatEnum.YYYYMMDD))
        sb.Append(RecordFieldUtilities.FormatEDRValue(mNameofPDF, FieldDefs(mFieldDefs.NameofPDFFieldID).FormatFTN))

        Return sb.ToString()
    End Function

    Public Function ParseRecordString(ByVal record As String, ByVal sourceFilename As String) As Boolean Implements RecordsBase.IRT.ParseRecordString
        Dim sErrorText As String = ""
        Dim b As Boolean = False
        Throw New Exception("BUZZ!")
    End Function

End Class
