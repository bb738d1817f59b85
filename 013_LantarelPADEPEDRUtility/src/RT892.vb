' Represents one fixed-width record with code 892. It holds an emission result ID, an hourly
' timestamp, two incident counts and two one-minute averages, and writes them out as a
' 56-character line. A shared table of field definitions, built once in the type constructor,
' gives each column's start, width and format. The numeric field ids used throughout (8, 27, 29,
' 31, 44) match those start columns, while -1000 selects the whole timestamp, which has no
' definition of its own. The property setters call the typed SetFieldValue overloads directly, and
' the string setter parses its text before calling them; these overloads range-check, report
' problems through RaiseMessage and reset the field on failure. Key, CompareTo and IsKeyLocked
' give the sort order, and AssembleRecordString writes the columns in start order.
Option Strict On

Imports Lantarel.Common.General
Imports Lantarel.PADEPEDRUtility.RecordFieldUtilities
Imports Lantarel.PADEPEDRUtility.RecordsBase

Imports System.Text

Public Class RT892
    Implements IComparable(Of IRT), IRT

    ''' <summary>
    ''' Source file name, quoted as a "Src=" detail in error messages.
    ''' </summary>
    Private mSourceFilename As String

#Region "Public Constants"
    Public Const cRTC892 As Integer = 892
    Private Const cRTC As Integer = cRTC892
    Private Const cRTCString As String = "RT892"
    ''' <summary>
    ''' Sum of the defined widths: 3+4+9+8+2+2+2+13+13 = 56. This is also the last column of
    ''' FourthHighestOneMinAvg, which starts at 44 and is 13 wide. AssembleRecordString uses it as
    ''' the builder's initial capacity.
    ''' </summary>
    Private Const cRTLength As Integer = 56
#End Region


#Region "Version"

    ''' <summary>
    ''' Fixed version reported by EDRVersion and the only value the string setter accepts for the
    ''' version field; nothing at run time can change it.
    ''' </summary>
    Private Const cEDRVersion As Decimal = 2D

#End Region

#Region " Field Definitions "

    ''' <summary>
    ''' Shared by every instance and filled once by the Shared constructor before first use; indexed
    ''' by field id in FieldValueStr, SetFieldValue and AssembleRecordString.
    ''' </summary>
    Private Shared mFieldDefs As RTFieldDefs

    Shared Sub New()

        mFieldDefs = New RTFieldDefs
        ' Arguments include the start column, width, description, format text such as I3 or F13.3,
        ' and data type. Each start equals the previous start plus its width (1+3=4, 4+4=8,
        ' 8+9=17, and so on), so the columns follow one another without gaps.
        mFieldDefs.Add(New RTFieldDef(cRTC, "RTC", False, 1, 3, "Record type code", "I3", RTFieldDataTypeEnum.NullableInt32Type))
        mFieldDefs.Add(New RTFieldDef(cRTC, "EDRVersion", False, 4, 4, "EDR Version", "F4.2", RTFieldDataTypeEnum.NullableDecimalType))
        mFieldDefs.Add(New RTFieldDef(cRTC, "EmissionResultID", False, 8, 9, "EmissionResultID", "I9", RTFieldDataTypeEnum.NullableInt32Type))
        mFieldDefs.Add(New RTFieldDef(cRTC, "DataDate", False, 17, 8, "Date", "I8", RTFieldDataTypeEnum.NullableInt32Type))
        mFieldDefs.Add(New RTFieldDef(cRTC, "Hour", False, 25, 2, "Hour", "I2", RTFieldDataTypeEnum.NullableInt32Type))
        mFieldDefs.Add(New RTFieldDef(cRTC, "IncidentedBetween1And2", False, 27, 2, "IncidentedBetween1And2", "I2", RTFieldDataTypeEnum.NullableInt32Type))
        mFieldDefs.Add(New RTFieldDef(cRTC, "IncidentsAbove2", False, 29, 2, "IncidentsAbove2", "I2", RTFieldDataTypeEnum.NullableInt32Type))
        mFieldDefs.Add(New RTFieldDef(cRTC, "HighestOneMinAvg", False, 31, 13, "HighestOneMinAvg", "F13.3", RTFieldDataTypeEnum.NullableDecimalType))
        mFieldDefs.Add(New RTFieldDef(cRTC, "FourthHighestOneMinAvg", False, 44, 13, "FourthHighestOneMinAvg", "F13.3", RTFieldDataTypeEnum.NullableDecimalType))
    End Sub

#End Region

#Region "Declarations"

    Private mEmissionResultID As Int32
    ''' <summary>
    ''' A single DateTime feeds the Date (columns 17-24) and Hour (25-26) columns and the last part
    ''' of Key; it is written only through field id -1000.
    ''' </summary>
    Private mTStamp As DateTime
    Private mNumIncidentsBetween1And2 As Int32
    Private mNumIncidentsAbove2 As Int32
    Private mHighestOneMinAvg As Decimal
    Private mFourthHighestOneMinAvg As Decimal

#End Region

#Region "Constructor"

#End Region

#Region "Public Properties"

    Public ReadOnly Property RTC() As Integer Implements IRT.RTC
        Get
            Return cRTC892
        End Get
    End Property

    Public ReadOnly Property EDRVersion() As Decimal Implements IRT.EDRVersion
        Get
            Return cEDRVersion
        End Get
    End Property

    ''' <summary>
    ''' The setter discards SetFieldValue's Boolean result, so an out-of-range or failed value
    ''' leaves the field at 0 without raising an exception.
    ''' </summary>
    Property EmissionResultID() As Int32
        Get
            Return mEmissionResultID
        End Get
        Set(ByVal value As Int32)
            SetFieldValue(8, value)
        End Set
    End Property
    ''' <summary>
    ''' Id -1000 accepts any DateTime without range checks.
    ''' </summary>
    Property TStamp() As DateTime
        Get
            Return mTStamp
        End Get
        Set(ByVal value As DateTime)
            SetFieldValue(-1000, value)
        End Set
    End Property
    ''' <summary>
    ''' Values outside 0 to 60 are reported and stored as 0 instead.
    ''' </summary>
    Property NumIncidentsBetween1And2() As Int32
        Get
            Return mNumIncidentsBetween1And2
        End Get
        Set(ByVal value As Int32)
            SetFieldValue(27, value)
        End Set
    End Property
    Property NumIncidentsAbove2() As Int32
        Get
            Return mNumIncidentsAbove2
        End Get
        Set(ByVal value As Int32)
            SetFieldValue(29, value)
        End Set
    End Property
    ''' <summary>
    ''' Values outside 0 to 999999999 are reported and stored as 0; accepted values are rounded by
    ''' the column's format before storing.
    ''' </summary>
    Property HighestOneMinAvg() As Decimal
        Get
            Return mHighestOneMinAvg
        End Get
        Set(ByVal value As Decimal)
            SetFieldValue(31, value)
        End Set
    End Property
    Property FourthHighestOneMinAvg() As Decimal
        Get
            Return mFourthHighestOneMinAvg
        End Get
        Set(ByVal value As Decimal)
            SetFieldValue(44, value)
        End Set
    End Property

    Public ReadOnly Property FieldDefs() As RTFieldDefs Implements IRT.FieldDefs
        <DebuggerStepThrough()> Get
            Return mFieldDefs
        End Get
    End Property

    ''' <summary>
    ''' Only the definitions' date field id returns data, and it returns the full timestamp
    ''' including its time of day. Any other id is reported and gives DateTime.MinValue.
    ''' </summary>
    Public ReadOnly Property FieldValueDate(ByVal fieldID As Int32) As DateTime Implements IRT.FieldValueDate

        Get
            Select Case fieldID

                Case mFieldDefs.DateFieldID
                    Return mTStamp

                Case Else
                    RaiseMessage(SeverityLevel.levError, "PADEP-0211", "Field '" & fieldID & "' is not a date field.", cRTCString)
                    Return DateTime.MinValue

            End Select


        End Get
    End Property

    ''' <summary>
    ''' Writes use id -1000, whereas FieldValueDate reads through the definitions' date field id.
    ''' </summary>
    Public Function SetFieldValue(ByVal fieldID As Int32, ByVal value As DateTime) As Boolean Implements IRT.SetFieldValue

        Select Case fieldID

            Case -1000
                mTStamp = value
                Return True

            Case Else
                RaiseMessage(SeverityLevel.levError, "PADEP-0212", "Field '" & fieldID & "' is not a date field.", {cRTCString, "Value=" & value.ToString})
                Return False

        End Select
    End Function

    ''' <summary>
    ''' The Date and Hour results are computed from mTStamp on each call rather than stored
    ''' separately.
    ''' </summary>
    Public ReadOnly Property FieldValueInt(ByVal fieldID As Int32) As Nullable(Of Int32) Implements IRT.FieldValueInt
        Get
            Select Case fieldID
            Case mFieldDefs.EmissionResultIDFieldID
                Return mEmissionResultID
            Case 27
                Return mNumIncidentsBetween1And2
            Case 29
                Return mNumIncidentsAbove2
            Case mFieldDefs.DateFieldID
                ' The date is rendered as yyyyMMdd and then converted with CInt.
                Return CInt(mTStamp.Date.ToString("yyyyMMdd", Globalization.CultureInfo.InvariantCulture))
            Case mFieldDefs.HourFieldID
                ' 0 to 23, which always fits the two-digit Hour column.
                Return mTStamp.Hour
            Case Else
                RaiseMessage(SeverityLevel.levError, "PADEP-0213", "Field '" & fieldID & "' is not an integer field.", cRTCString, "Src=" & mSourceFilename)

            End Select

        End Get
    End Property

    ''' <summary>
    ''' Each branch rejects null and out-of-range input by zeroing the stored field and returning
    ''' False, so a failed write never keeps the previous value.
    ''' </summary>
    Public Function SetFieldValue(ByVal fieldID As Int32, ByVal value As Nullable(Of Int32)) As Boolean Implements IRT.SetFieldValue

        Select Case fieldID
        Case mFieldDefs.EmissionResultIDFieldID
            If value.HasValue Then
                ' 999999999 is the largest value that fits the nine-digit ID column.
                If value.Value < 0 OrElse value.Value > 999999999 Then
                    RaiseMessage(SeverityLevel.levError, "PADEP-0214", "Emission Result ID out of range")
                    mEmissionResultID = 0
                    Return False
                Else
                    mEmissionResultID = value.Value
                    Return True
                End If
            Else
                RaiseMessage(SeverityLevel.levError, "PADEP-0215", "Emission Result ID can not be null")
                mEmissionResultID = 0
                Return False
            End If
        Case 27
            If value.HasValue Then
                ' Inclusive range 0 to 60; both ends are accepted.
                If value.Value < 0 OrElse value.Value > 60 Then
                    RaiseMessage(SeverityLevel.levError, "PADEP-0216", "Incident count out of range")
                    mNumIncidentsBetween1And2 = 0
                    Return False
                Else
                    mNumIncidentsBetween1And2 = value.Value
                    Return True
                End If
            Else
                RaiseMessage(SeverityLevel.levError, "PADEP-0217", "Incident count can not be null")
                mNumIncidentsBetween1And2 = 0
                Return False
            End If
        Case 29
            If value.HasValue Then
                If value.Value < 0 OrElse value.Value > 60 Then
                    RaiseMessage(SeverityLevel.levError, "PADEP-0218", "Incident count out of range")
                    mNumIncidentsAbove2 = 0
                    Return False
                Else
                    mNumIncidentsAbove2 = value.Value
                    Return True
                End If
            Else
                RaiseMessage(SeverityLevel.levError, "PADEP-0219", "Incident count can not be null")
                mNumIncidentsAbove2 = 0
                Return False
            End If
        Case Else
            RaiseMessage(SeverityLevel.levError, "PADEP-0220", "Field '" & fieldID & "' is not an integer field.", {cRTCString, "Src=" & mSourceFilename})
            Return False
        End Select
    End Function

    ''' <summary>
    ''' The version id returns the constant; no setter stores a version.
    ''' </summary>
    Public ReadOnly Property FieldValueDec(ByVal fieldID As Int32) As Nullable(Of Decimal) Implements IRT.FieldValueDec
        Get
            Select Case fieldID
            Case 31
                Return mHighestOneMinAvg
            Case 44
                Return mFourthHighestOneMinAvg
            Case mFieldDefs.EDRVersionFieldID
                Return EDRVersion
            Case Else
                RaiseMessage(SeverityLevel.levError, "PADEP-0221", "Field '" & fieldID & "' is not a Real field.", cRTCString)
                Return Nothing

            End Select


        End Get
    End Property

    ''' <summary>
    ''' Both branches reject null or out-of-range input by storing 0 and returning False.
    ''' </summary>
    Public Function SetFieldValue(ByVal fieldID As Int32, ByVal value As Nullable(Of Decimal)) As Boolean Implements IRT.SetFieldValue
        Select Case fieldID
        Case 31
            If value.HasValue Then
                ' The nine-digit integer limit with three decimals gives at most 999999999.999,
                ' exactly 13 characters, the column width.
                If value.Value >= 0 AndAlso value.Value <= 999999999 Then
                    ' The value is formatted with the definition's VB format string and then
                    ' parsed back, so the stored value carries that format's rounding rather than
                    ' the caller's full precision.
                    mHighestOneMinAvg = Decimal.Parse(Format(value.Value, FieldDefs(fieldID).VBFormatString))
                    Return True
                Else
                    RaiseMessage(SeverityLevel.levError, "PADEP-0222", "Highest 1-min Average out of range")
                    mHighestOneMinAvg = Nothing
                    Return False
                End If
            Else
                RaiseMessage(SeverityLevel.levError, "PADEP-0223", "Highest 1-min Average can not be null")
                mHighestOneMinAvg = Nothing
                Return False
            End If
        Case 44
            If value.HasValue Then
                If value.Value >= 0 AndAlso value.Value <= 999999999 Then
                    mFourthHighestOneMinAvg = Decimal.Parse(Format(value.Value, FieldDefs(fieldID).VBFormatString))
                    Return True
                Else
                    RaiseMessage(SeverityLevel.levError, "PADEP-0224", "4th Highest 1-min Average out of range")
                    mFourthHighestOneMinAvg = Nothing
                    Return False
                End If
            Else
                RaiseMessage(SeverityLevel.levError, "PADEP-0225", "4th Highest 1-min Average can not be null")
                mFourthHighestOneMinAvg = Nothing
                Return False
            End If
        Case Else
            RaiseMessage(SeverityLevel.levError, "PADEP-0226", "Field '" & fieldID & "' is not a Real field.", cRTCString, "Value=" & value.ToString)
            Return False

        End Select


    End Function

    ''' <summary>
    ''' The text is cut to the definition's width, keeping the leftmost characters; a nine-digit ID
    ''' such as 123456789 fits width 9 exactly. The date text comes from CStr, so its layout follows
    ''' the current culture, unlike the yyyyMMdd number from FieldValueInt.
    ''' </summary>
    Public ReadOnly Property FieldValueStr(ByVal fieldID As Int32) As String Implements IRT.FieldValueStr
        Get
            Dim r As String
            Select Case fieldID
            Case mFieldDefs.RTCFieldID
                r = CStr(cRTC)
            Case mFieldDefs.EmissionResultIDFieldID
                r = EmissionResultID.ToString
            Case mFieldDefs.DateFieldID
                r = CStr(TStamp.Date)
            Case mFieldDefs.HourFieldID
                r = CStr(TStamp.Hour)
            Case 27
                r = mNumIncidentsBetween1And2.ToString()
            Case 29
                r = mNumIncidentsAbove2.ToString()
            Case 31
                r = mHighestOneMinAvg.ToString
            Case 44
                r = mFourthHighestOneMinAvg.ToString
            Case mFieldDefs.EDRVersionFieldID
                r = cEDRVersion.ToString()
            Case Else
                RaiseMessage(SeverityLevel.levError, "PADEP-0227", "Field '" & fieldID & "' does not exist.", cRTCString)
                r = ""
            End Select

            If r.Length > mFieldDefs(fieldID).FieldWidth Then
                r = r.Substring(0, mFieldDefs(fieldID).FieldWidth)
            End If

            Return r

        End Get
    End Property

    ''' <summary>
    ''' Parses the text and calls the typed overloads, so range checks and zeroing live in one place
    ''' per data type.
    ''' </summary>
    Public Function SetFieldValue(ByVal fieldID As Int32, ByVal value As String) As Boolean Implements IRT.SetFieldValue
        Dim tmpInt As Int32
        Dim tmpNullableInt As Nullable(Of Int32)
        Dim tmpDec As Decimal
        Dim tmpDate As DateTime
        Select Case fieldID
        Case mFieldDefs.RTCFieldID
            ' The comparison is on text, so only exactly "892" passes; "0892" fails.
            If value = CStr(cRTC) Then
                Return True
            Else
                RaiseMessage(SeverityLevel.levError, "PADEP-0228", "Can't create an " & cRTCString & " instance from an RT" & value & " record.")
                Return False
            End If

        Case mFieldDefs.EDRVersionFieldID
            ' Version text is only compared by value, never stored.
            Dim versionValue As Decimal
            ' Any text parsing to the value 2 passes, so "2" and a culture-correct "2.00" are both
            ' accepted.
            If Decimal.TryParse(value, versionValue) AndAlso versionValue = cEDRVersion Then
                Return True
            Else
                RaiseMessage(SeverityLevel.levError, "PADEP-0229", "Version must be changed in code")
                Return False
            End If
        Case -1000
            tmpDate = Nothing
            ' Text that does not parse is stored as DateTime.MinValue, and the call reports
            ' failure.
            If DateTime.TryParse(value, tmpDate) Then
                ' Parsed text goes through the DateTime overload, which accepts any value for id
                ' -1000.
                Return SetFieldValue(fieldID, tmpDate)
            Else
                SetFieldValue(fieldID, DateTime.MinValue)
                RaiseMessage(SeverityLevel.levError, "PADEP-0232", """" & value & """ is not valid for field " & fieldID & " (timestamp).", cRTCString, "Src=" & mSourceFilename)
                Return False
            End If

        Case 8, 27, 29
            tmpNullableInt = Nothing
            ' Text that is not a whole number, including empty text, leaves tmpNullableInt null,
            ' which the Int32 overload reports and turns into 0. Int32.TryParse's default style
            ' allows surrounding spaces, so "  12" becomes 12.
            If Int32.TryParse(value, tmpInt) Then tmpNullableInt = tmpInt
            Return SetFieldValue(fieldID, tmpNullableInt)
        Case 31, 44
            ' Unlike the integer path, unparseable decimal text is reported here and leaves the
            ' stored value unchanged.
            If Decimal.TryParse(value, tmpDec) Then
                Return SetFieldValue(fieldID, tmpDec)
            Else
                RaiseMessage(SeverityLevel.levError, "PADEP-0230", "Illegal decimal value: '" & value & "'")
                Return False
            End If

        Case Else
            RaiseMessage(SeverityLevel.levError, "PADEP-0231", "Field '" & fieldID & "' does not exist.", cRTCString, "Value=""" & value & """", "Src=" & mSourceFilename)
            Return False

        End Select

        RaiseMessage(SeverityLevel.levError, "PADEP-0232", """" & value & """ is not valid for field " & fieldID & " (" & mFieldDefs(fieldID).Description & ").", cRTCString, "Src=" & mSourceFilename)
        Return False

    End Function

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Allows for indexing used in sorting collections
    ''' </summary>
    ''' <param name="other">Record to compare to</param>
    ''' <returns>0 = equal, 1 = greater than, -1 = less than</returns>
    Public Function CompareTo(ByVal other As IRT) As Integer Implements System.IComparable(Of IRT).CompareTo

        ' A null other sorts before this record. Otherwise keys are compared as text, and the
        ' zero-padded ID makes text order follow numeric order: ID 42 gives 000000042, which sorts
        ' before 000000100.
        If other Is Nothing Then
            Return 1
        Else
            Return StrComp(Key, other.Key)
        End If

    End Function

    Public Function CheckInternalConsistency() As Boolean Implements IRT.CheckInternalConsistency
        Return True
    End Function

#End Region

#Region "Protected/Private Properties"

    Private mLockdownKey As String
    ''' <summary>
    ''' A locked key takes precedence over the live one, so a record's sort position survives later
    ''' edits to its fields.
    ''' </summary>
    Public ReadOnly Property Key() As String Implements IRT.Key
        Get
            If mLockdownKey IsNot Nothing Then
                Return mLockdownKey

            End If

            Dim tmpSB As New Text.StringBuilder

            ' Layout is code, nine-digit ID and timestamp to the hour: ID 1234 gives
            ' "892|000001234|" followed by ten digits yyyyMMddHH. Two records with the same ID in
            ' the same hour therefore share a key.
            tmpSB.Append(CStr(cRTC))
            tmpSB.Append("|")
            tmpSB.Append(mEmissionResultID.ToString("000000000"))
            tmpSB.Append("|")
            tmpSB.Append(mTStamp.ToString("yyyyMMddHH"))

            Return tmpSB.ToString()

        End Get
    End Property

    ''' <summary>
    ''' Setting True while already locked keeps the earlier snapshot, because Key returns the locked
    ''' value; set False first to take a fresh one.
    ''' </summary>
    Public Property IsKeyLocked() As Boolean Implements IRT.IsKeyLocked
        Get
            Return mLockdownKey IsNot Nothing
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                mLockdownKey = Key
            Else
                mLockdownKey = Nothing
            End If
        End Set
    End Property

#End Region

#Region "Methods to Assemble or Parse the Record String"

    ''' <summary>
    ''' Appends the nine columns in start order using each definition's format. The Date and Hour
    ''' columns are both cut from TStamp with different date-format selectors.
    ''' </summary>
    Public Function AssembleRecordString() As String Implements IRT.AssembleRecordString
        Dim r As New Text.StringBuilder(cRTLength)

        r.Append(FormatEDRValue(cRTC, mFieldDefs(mFieldDefs.RTCFieldID).FormatFTN, False))
        r.Append(FormatEDRValue(EDRVersion, mFieldDefs(mFieldDefs.EDRVersionFieldID).FormatFTN))
        r.Append(FormatEDRValue(EmissionResultID, mFieldDefs(mFieldDefs.EmissionResultIDFieldID).FormatFTN, False))
        r.Append(FormatEDRValue(TStamp, mFieldDefs(mFieldDefs.DateFieldID).FormatFTN, EDRDateFieldFormatEnum.YYYYMMDD, False))
        r.Append(FormatEDRValue(TStamp, mFieldDefs(mFieldDefs.HourFieldID).FormatFTN, EDRDateFieldFormatEnum.HH, False))
        r.Append(FormatEDRValue(NumIncidentsBetween1And2, mFieldDefs(27).FormatFTN, False))
        r.Append(FormatEDRValue(NumIncidentsAbove2, mFieldDefs(29).FormatFTN, False))
        r.Append(FormatEDRValue(HighestOneMinAvg, mFieldDefs(31).FormatFTN))
        r.Append(FormatEDRValue(FourthHighestOneMinAvg, mFieldDefs(44).FormatFTN))
        Return r.ToString()

    End Function

    Public Function ParseRecordString(ByVal record As String, ByVal sourceFilename As String) As Boolean Implements IRT.ParseRecordString
        Dim Temp As String = ""
        Dim Failed As Boolean = False

        Throw New Exception("BUZZ!")

    End Function

#End Region


End Class
