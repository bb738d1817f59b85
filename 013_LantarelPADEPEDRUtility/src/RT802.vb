' Represents one fixed-width, 220-character type-802 record that holds a facility's address and
' contact details, and converts between that text and typed fields. A shared table of field
' definitions, built once by the shared constructor, gives each field's starting column, width and
' format. The starting column also serves as the field ID passed to every getter and setter.
' ParseRecordString cuts the text into slices using those definitions and passes each slice to the
' string SetFieldValue, which checks it and sends numeric fields on to the Integer? overload.
' AssembleRecordString rebuilds the text in column order from the properties, and Key with
' IsKeyLocked gives CompareTo its ordering.
Imports System.Text
Imports Lantarel.Common.General
Imports Lantarel.Common.General.MessageRaising
Imports Lantarel.PADEPEDRUtility.RecordsBase
Imports Lantarel.PADEPEDRUtility.RecordFieldUtilities

Public Class RT802
    Implements IRT

    ''' <summary>
    ''' Name of the data source given to the last ParseRecordString call; it only tags error
    ''' messages and stays Nothing until a parse runs.
    ''' </summary>
    Private mSourceFilename As String

    ' Constants
    Public Const cRTC802 As Integer = cRTC
    Private Const cRTC As Integer = 802
    Private Const cRTCString As String = "RT802"
    ''' <summary>
    ''' SubmittalType starts at column 220 and is one wide, so this length also serves as that
    ''' field's ID.
    ''' </summary>
    Private Const cRTLength As Integer = 220

    ''' <summary>
    ''' Shared by every instance and filled once by the shared constructor; FieldDefs(n) is looked
    ''' up by a field's starting column throughout this class.
    ''' </summary>
    Private Shared mFieldDefs As RTFieldDefs
    ''' <summary>
    ''' The fixed version this class writes; an incoming EDRVersion field is only checked against
    ''' it, never stored.
    ''' </summary>
    Private Const cEDRVersion As Decimal = 2D

    ' Fields
    Private mFacilityID As Integer

    ''' <summary>
    ''' The "E" defaults here and in mSubmittalType are written out by AssembleRecordString unless a
    ''' parse or a setter replaces them.
    ''' </summary>
    Private mFacilityFlag As String = "E"
    Private mStreetLine2 As String
    Private mCity As String
    Private mStateCode As String
    Private mZipCode As Integer
    Private mPhoneNumber As String
    Private mFaxNumber As String
    Private mEmailAddress As String
    Private mSubmittalType As String = "E"

    ' Constructors
    Shared Sub New()
        ' Definitions are added in column order, and ParseRecordString walks them in that order,
        ' so the record-type field is checked before any other field is read. Columns and widths
        ' cover 1 through 220 without gaps: StreetLine2 spans 14–63, City 64–113, EmailAddress
        ' 145–219.
        mFieldDefs = New RTFieldDefs()
        mFieldDefs.Add(New RTFieldDef(cRTC802, "RTC", _
            False, 1, 3, "Record type code", _
            "I3", RTFieldDataTypeEnum.NullableInt32Type))

        mFieldDefs.Add(New RTFieldDef(cRTC802, "EDRVersion", _
            False, 4, 4, "EDR Version", "F4.2", RTFieldDataTypeEnum.NullableDecimalType))

        mFieldDefs.Add(New RTFieldDef(cRTC802, "FacilityFlag", _
            False, 8, 1, "Facility Flag", _
            "A1", RTFieldDataTypeEnum.StringType))
        mFieldDefs.Add(New RTFieldDef(cRTC802, "FacilityID", _
            False, 9, 5, "Facility ID", _
            "I5", RTFieldDataTypeEnum.NullableInt32Type))
        mFieldDefs.Add(New RTFieldDef(cRTC802, "StreetLine2", _
            False, 14, 50, "StreetLine2", _
            "A50", RTFieldDataTypeEnum.StringType))
        mFieldDefs.Add(New RTFieldDef(cRTC802, "City", _
            False, 64, 50, "City", _
            "A50", RTFieldDataTypeEnum.StringType))
        mFieldDefs.Add(New RTFieldDef(cRTC802, "StateCode", _
            False, 114, 2, "StateCode", _
            "A2", RTFieldDataTypeEnum.StringType))
        mFieldDefs.Add(New RTFieldDef(cRTC802, "ZipCode", _
            False, 116, 9, "ZipCode", _
            "I9", RTFieldDataTypeEnum.NullableInt32Type))
        mFieldDefs.Add(New RTFieldDef(cRTC802, "PhoneNumber", _
            False, 125, 10, "PhoneNumber", _
            "A10", RTFieldDataTypeEnum.StringType))
        mFieldDefs.Add(New RTFieldDef(cRTC802, "FaxNumber", _
            False, 135, 10, "FaxNumber", _
            "A10", RTFieldDataTypeEnum.StringType))
        mFieldDefs.Add(New RTFieldDef(cRTC802, "EmailAddress", _
            False, 145, 75, "EmailAddress", _
            "A75", RTFieldDataTypeEnum.StringType))

        ' A record must be at least cRTLength characters long for parsing to reach this last
        ' one-character field.
        mFieldDefs.Add(New RTFieldDef(cRTC802, "SubmittalType", _
            False, cRTLength, 1, "SubmittalType", _
            "A1", RTFieldDataTypeEnum.StringType))

    End Sub

    ' Properties
    Public ReadOnly Property RTC() As Integer Implements IRT.RTC
        Get
            Return cRTC
        End Get
    End Property

    Public ReadOnly Property EDRVersion() As Decimal Implements IRT.EDRVersion
        Get
            Return cEDRVersion
        End Get
    End Property

    Public Property FacilityFlag() As String
        Get
            FacilityFlag = mFacilityFlag
        End Get
        Set(ByVal FacilityFlagIn As String)
            ' Setters go through SetFieldValue with the field's start column, so assigning a
            ' property gets the same checks as parsing. The Boolean result is discarded, so a
            ' rejected value leaves the old value, or the reset value for phone and fax, in place.
            SetFieldValue(8, FacilityFlagIn)
        End Set
    End Property

    Public Property FacilityID() As Integer
        Get
            FacilityID = mFacilityID
        End Get
        Set(ByVal FacilityIDIn As Integer)
            ' Wrapping the value in Integer? selects the integer overload, which enforces the
            ' 0–99999 range.
            SetFieldValue(9, New Integer?(FacilityIDIn))
        End Set
    End Property

    Public Property StreetLine2() As String
        Get
            StreetLine2 = mStreetLine2
        End Get
        Set(ByVal StreetLine2In As String)
            SetFieldValue(14, StreetLine2In)
        End Set
    End Property

    Public Property City() As String
        Get
            City = mCity
        End Get
        Set(ByVal CityIn As String)
            SetFieldValue(64, CityIn)
        End Set
    End Property

    Public Property StateCode() As String
        Get
            StateCode = mStateCode
        End Get
        Set(ByVal StateCodesIn As String)
            SetFieldValue(114, StateCodesIn)
        End Set
    End Property

    Public Property ZipCode() As Integer
        Get
            ZipCode = mZipCode
        End Get
        Set(ByVal ZipCodesIn As Integer)
            ' A five-digit value is widened here too: setting ZipCode = 17101 stores it and reads
            ' it back as 171010000.
            SetFieldValue(116, New Integer?(ZipCodesIn))
        End Set
    End Property

    Public Property PhoneNumber() As String
        Get
            PhoneNumber = mPhoneNumber
        End Get
        Set(ByVal PhoneNumberIn As String)
            SetFieldValue(125, PhoneNumberIn)
        End Set
    End Property

    Public Property FaxNumber() As String
        Get
            FaxNumber = mFaxNumber
        End Get
        Set(ByVal FaxNumberIn As String)
            SetFieldValue(135, FaxNumberIn)
        End Set
    End Property

    Public Property EmailAddress() As String
        Get
            EmailAddress = mEmailAddress
        End Get
        Set(ByVal EmailAddressIn As String)
            SetFieldValue(145, EmailAddressIn)
        End Set
    End Property

    Public Property SubmittalType() As String
        Get
            SubmittalType = mSubmittalType
        End Get
        Set(ByVal SubmittalTypesIn As String)
            SetFieldValue(cRTLength, SubmittalTypesIn)
        End Set
    End Property

    ' -------------------------- BEGIN IRT SECTION -------------------------------
    Public ReadOnly Property FieldDefs() As RTFieldDefs Implements IRT.FieldDefs
        <DebuggerStepThrough()> _
        Get
            Return mFieldDefs
        End Get
    End Property

    Public ReadOnly Property FieldValueDate(ByVal fieldID As Integer) As Date Implements IRT.FieldValueDate
        Get
            ' No field in this record is a date, so every ID is reported as an error and the
            ' default Date is returned.
            RaiseMessage(SeverityLevel.Error, "PADEP-0137", "Field '" & fieldID & "' is not a date field.", cRTCString, "Src=" & mSourceFilename)
            Return Nothing
        End Get
    End Property

    Public Function SetFieldValue(ByVal fieldID As Integer, ByVal value As Date) As Boolean Implements IRT.SetFieldValue
        RaiseMessage(SeverityLevel.Error, "PADEP-0138", "Field '" & fieldID & "' is not a date field.", cRTCString, "Value=" & value.ToString, "Src=" & mSourceFilename)
        Return False
    End Function

    Public ReadOnly Property FieldValueInt(ByVal fieldID As Integer) As Integer? Implements IRT.FieldValueInt
        Get
            ' Only FacilityID (9) and ZipCode (116) are integers; an unset field reads back as 0
            ' rather than Nothing because the backing fields are plain Integers.
            Select Case fieldID
                Case 9
                    Return mFacilityID
                Case 116
                    Return mZipCode
                Case Else
                    RaiseMessage(SeverityLevel.Error, "PADEP-0139", "Field '" & fieldID & "' is not an integer field.", cRTCString, "Src=" & mSourceFilename)
                    Return Nothing
            End Select
        End Get
    End Property

    Public Function SetFieldValue(ByVal fieldID As Integer, ByVal newValue As Integer?) As Boolean Implements IRT.SetFieldValue
        Select Case fieldID
            Case 9
                ' Nothing fails the HasValue test before .Value is read, so non-numeric text
                ' passed in through the string overload lands in the error branch. On failure the
                ' stored ID is unchanged and is shown in the message.
                If (newValue.HasValue AndAlso newValue.Value >= 0) AndAlso newValue.Value <= 99999 Then
                    mFacilityID = newValue.Value
                    Return True
                Else
                    RaiseMessage(SeverityLevel.Error, "PADEP-0140", """" & newValue.ToString & """ is not a Facility ID (0-99999).", cRTCString, "FacilityID=" & mFacilityID)
                    Return False
                End If
            Case 116
                'This allows both a 5 digit and a nine digit zipcode. If a Numeric value less than 99999 is provided assume its needs to be *10000 to get it fullwidth 
                If (newValue.HasValue AndAlso newValue.Value >= 10000) AndAlso newValue.Value <= 999999999 Then
                    ' Values from 10000 to 99999 are treated as ZIP-only and multiplied by 10000,
                    ' e.g. 19104 becomes 191040000, which stays well inside Integer range. Values
                    ' from 100000 to 999999999 are stored as given. Anything below 10000 is
                    ' rejected, including text like "01234", which parses to 1234.
                    If newValue.Value <= 99999 Then
                        mZipCode = newValue.Value
                        mZipCode = newValue.Value * 10000
                        Return True
                    Else
                        mZipCode = newValue.Value
                        Return True
                    End If
                Else
                    RaiseMessage(SeverityLevel.Error, "PADEP-0141", """" & newValue.ToString & """ is not a valid zip code and zip code +4 (10000-999999999).", cRTCString, "Zip Code=" & mZipCode)
                    Return False
                End If
            Case Else
                RaiseMessage(SeverityLevel.Error, "PADEP-0142", "Field '" & fieldID & "' is not an integer field.", cRTCString, "Src=" & mSourceFilename)
                Return False
        End Select
    End Function

    Public ReadOnly Property FieldValueDec(ByVal fieldID As Integer) As Decimal? Implements IRT.FieldValueDec
        Get
            ' The only decimal field, EDRVersion, is constant, so reading or writing any field as
            ' a decimal reports an error.
            RaiseMessage(SeverityLevel.Error, "PADEP-0143", "Field '" & fieldID & "' is not a Real field.", cRTCString, "Src=" & mSourceFilename)
            Return Nothing
        End Get
    End Property

    Public Function SetFieldValue(ByVal fieldID As Integer, ByVal newValue As Decimal?) As Boolean Implements IRT.SetFieldValue
        RaiseMessage(SeverityLevel.Error, "PADEP-0144", "Field '" & fieldID & "' is not a Real field.", cRTCString, "Value=" & newValue.ToString, "Src=" & mSourceFilename)
        Return False
    End Function

    Public ReadOnly Property FieldValueStr(ByVal fieldID As Integer) As String Implements IRT.FieldValueStr
        Get
            Dim tmpString As String
            Select Case fieldID
                ' The record type comes back as "802", and numeric fields come back as plain
                ' ToString text, e.g. ZipCode 171010000 gives "171010000".
                Case mFieldDefs.RTCFieldID
                    tmpString = cRTC.ToString
                Case 8
                    tmpString = mFacilityFlag
                Case 9
                    tmpString = mFacilityID.ToString
                Case 14
                    tmpString = mStreetLine2
                Case 64
                    tmpString = mCity
                Case 114
                    tmpString = mStateCode
                Case 116
                    tmpString = mZipCode.ToString
                Case 125
                    tmpString = mPhoneNumber
                Case 135
                    tmpString = mFaxNumber
                Case 145
                    tmpString = mEmailAddress
                Case cRTLength
                    tmpString = mSubmittalType
                Case Else
                    RaiseMessage(SeverityLevel.Error, "PADEP-0145", "Field '" & fieldID & "' does not exist.", cRTCString, "Src=" & mSourceFilename)
                    tmpString = ""
            End Select
            ' Trims to the defined width, e.g. a 60-character city comes back as its first 50
            ' characters; Nothing passes through unchanged.
            If tmpString IsNot Nothing AndAlso tmpString.Length > FieldDefs(fieldID).FieldWidth Then
                tmpString = tmpString.Substring(0, FieldDefs(fieldID).FieldWidth)
            End If
            Return tmpString
        End Get
    End Property

    Public Function SetFieldValue(ByVal fieldID As Integer, ByVal valueIn As String) As Boolean Implements IRT.SetFieldValue
        Select Case fieldID
            ' The record-type and version slices are only compared with the constants and never
            ' stored, so an instance stays type 802 version 2. A slice such as "801" fails here,
            ' and ParseRecordString then stops reading.
            Case mFieldDefs.RTCFieldID
                'Dont allow breaking of the code by allowing someone to set the record type.
                If valueIn = CStr(cRTC) Then
                    Return True
                Else
                    RaiseMessage(SeverityLevel.Error, "PADEP-0146", "Can't create an RT802 instance from an RT" & valueIn & " record.", "Src=" & mSourceFilename)
                    Return False
                End If
            Case mFieldDefs.EDRVersionFieldID
                'Dont allow breaking of the code by allowing someone to set the EDR Version
                Dim tempDec As Decimal
                ' Any text that parses to 2, such as "2.00" or "2.0", passes, because Decimal
                ' equality ignores trailing zeros.
                If Decimal.TryParse(valueIn, tempDec) AndAlso tempDec = cEDRVersion Then
                    Return True
                Else
                    RaiseMessage(SeverityLevel.Error, "PADEP-0147", "Version must be changed in code")
                    Return False
                End If
            Case 8
                ' Text fields are stored exactly as sliced, including trailing pad spaces, and are
                ' not checked.
                mFacilityFlag = valueIn
                Return True
            Case 9
                Dim tempInt As Integer
                Dim tempNull As Integer? = Nothing
                ' Integer.TryParse accepts leading and trailing spaces. A blank or non-numeric
                ' slice leaves tempNull as Nothing, which the integer overload then rejects with
                ' its range message.
                If Integer.TryParse(valueIn, tempInt) = True Then
                    tempNull = tempInt
                End If
                Return SetFieldValue(fieldID, tempNull)
            Case 14
                mStreetLine2 = valueIn
                Return True
            Case 64
                mCity = valueIn
                Return True
            Case 114
                mStateCode = valueIn
                Return True
            Case 116
                Dim tempInt As Integer
                Dim tempNull As Integer? = Nothing
                If Integer.TryParse(valueIn, tempInt) = True Then
                    tempNull = tempInt
                End If
                Return SetFieldValue(fieldID, tempNull)
            Case 125
                Dim iCheck As Long
                ' A valid phone number is exactly ten digits with a nonzero first digit, e.g.
                ' 7175551234. Anything else clears the field to empty and returns False, so a
                ' blank phone slice always counts as an error.
                If Long.TryParse(valueIn, iCheck) Then
                    If (iCheck < 1000000000 OrElse iCheck > 9999999999) Then
                        RaiseMessage(SeverityLevel.Error, "PADEP-0148", "Field '" & fieldID & "' is not a valid phone number.", cRTCString, "Value=""" & valueIn & """")
                        mPhoneNumber = ""
                        Return False
                    Else
                        mPhoneNumber = valueIn
                        Return True
                    End If
                Else
                    RaiseMessage(SeverityLevel.Error, "PADEP-0149", "Field '" & fieldID & "' must be a number.", cRTCString, "Value=""" & valueIn & """")
                    mPhoneNumber = ""
                    Return False
                End If
            Case 135
                Dim iCheck As Long
                ' Fax uses the same ten-digit range as phone but falls back to ten zeros instead
                ' of empty. An all-blank slice returns True, so a missing fax number does not fail
                ' the parse, while a missing phone number does.
                If Long.TryParse(valueIn, iCheck) Then
                    If (iCheck < 1000000000 OrElse iCheck > 9999999999) Then
                        RaiseMessage(SeverityLevel.Error, "PADEP-0150", "'" & valueIn & "' is not a valid fax number.", cRTCString, "Value=""" & valueIn & """")
                        mFaxNumber = "0000000000"
                        Return False
                    Else
                        mFaxNumber = valueIn
                        Return True
                    End If
                Else
                    mFaxNumber = "0000000000"
                    If String.IsNullOrEmpty(Trim(valueIn)) Then
                        Return True
                    Else
                        RaiseMessage(SeverityLevel.Error, "PADEP-0151", "Field '" & fieldID & "' must be a number.", cRTCString, "Value=""" & valueIn & """")
                        Return False
                    End If
                End If
            Case 145
                mEmailAddress = valueIn
                Return True
            Case Else
                RaiseMessage(SeverityLevel.Error, "PADEP-0152", "Field '" & fieldID & "' does not exist.", cRTCString, "Value=""" & valueIn & """")
                Return False
        End Select
    End Function

    ' -------------------------- BEGIN ICOMPARABLE SECTION -------------------------------
    Public Function CompareTo(ByVal other As IRT) As Integer Implements System.IComparable(Of IRT).CompareTo  'Return less than 0 if object comes before other, 0 if equal, greater than 0 if object comes after other
        ' Ordering uses Key with a binary string comparison, so unlocked RT802 records all compare
        ' equal as "802".
        If other Is Nothing Then
            Return 1  'Non-null object is greater than null object.
        Else
            Return StrComp(Key, other.Key, CompareMethod.Binary)
        End If
    End Function

    Public Function CheckInternalConsistency() As Boolean Implements IRT.CheckInternalConsistency
        ' No cross-field rules are enforced; ParseRecordString calls this only when every field
        ' was set successfully.
        Return True
    End Function

    Public ReadOnly Property Key() As String Implements RecordsBase.IRT.Key
        Get
            ' While locked, Key returns the snapshot taken at lock time instead of the record-type
            ' code.
            If mLockdownKey IsNot Nothing Then
                Return mLockdownKey
            Else
                Return CStr(cRTC)
            End If
        End Get
    End Property

    Private mLockdownKey As String = Nothing
    Public Property IsKeyLocked() As Boolean Implements RecordsBase.IRT.IsKeyLocked
        Get
            Return mLockdownKey IsNot Nothing
        End Get
        Set(ByVal LockOrUnlock As Boolean)
            If LockOrUnlock Then
                ' Key is read before mLockdownKey is assigned, so locking an already locked record
                ' keeps the earlier snapshot.
                mLockdownKey = Key
            Else
                mLockdownKey = Nothing
            End If
        End Set
    End Property


    'Recordstring = the RT802 string record that needs to be parsed.
    ' RecordString is expected that it contains all info needed to fill the record
    'datasource is a string that contains infor about where the data came from. Used for error reporting.
    ' this should be the file name, or a string "standard" or similar string that indicates the
    ' string came from code.
    ' Each record parse can read only the substring that contains the record infor from longer strings
    ' that contain more than one record.
    ' Parse() clears the existing record data on entry and sets the record to the results of the parse of recordstring.
    Public Function ParseRecordString(ByVal record As String, ByVal sourceFilename As String) As Boolean Implements RecordsBase.IRT.ParseRecordString
        ' A Nothing record returns True without touching any state, including mSourceFilename.
        If record Is Nothing Then Return True 'allow blank lines in the parameter file.

        mSourceFilename = sourceFilename 'Save the file name for future error reporting.

        Dim retValue As Boolean = True
        For Each fieldDef As RTFieldDef In mFieldDefs
            'basic consistency checks.
            If fieldDef.StartColumn > 0 And fieldDef.DataType <> RTFieldDataTypeEnum.Reserved Then
                ' Substring throws ArgumentOutOfRangeException when the record is shorter than a
                ' field's end column, so callers must supply at least 220 characters. Longer
                ' strings are fine, since only the defined columns are read.
                Dim s As String = record.Substring(fieldDef.StartColumn - 1, fieldDef.FieldWidth)
                ' The non-short-circuit And means SetFieldValue still runs for every field after
                ' an earlier failure, so each bad field raises its own message.
                retValue = retValue And SetFieldValue(fieldDef.StartColumn, s)
                ' Only a failure on the column-1 record-type field stops the loop; because it is
                ' the first definition, retValue can only be False there because of that field.
                If retValue = False And fieldDef.StartColumn = 1 Then 'bad RTC. wrong type of record trying to be parsed.
                    Exit For
                End If
            End If
        Next
        ' A failed parse raises one summary warning with the full record text and skips the
        ' consistency check.
        If retValue = False Then
            RaiseMessage(SeverityLevel.Warning, "PADEP-0155", "Record contains invalid field(s).", cRTCString, "Src=" & mSourceFilename, "record=""" & record & """")
        Else
            retValue = CheckInternalConsistency()
        End If
        Return retValue
    End Function

    ' AssembleRecordString takes all of the fields currently contained in the record and generates
    ' a string that can be easily parsed with the the ParseRecordString() function, above.
    Public Function AssembleRecordString() As String Implements RecordsBase.IRT.AssembleRecordString
        ' Pieces are appended in column order, matching the field definitions, so the output lines
        ' up with the slices ParseRecordString reads.
        Dim HoldRecordStringB As New StringBuilder(cRTLength)
        ' Each value is formatted with its definition's format string (I3, F4.2, A50 and so on),
        ' so output formatting comes from the same table used for parsing.
        HoldRecordStringB.Append(FormatEDRValue(cRTC, FieldDefs(mFieldDefs.RTCFieldID).FormatFTN, False))
        HoldRecordStringB.Append(FormatEDRValue(Me.EDRVersion, FieldDefs(mFieldDefs.EDRVersionFieldID).FormatFTN))
        HoldRecordStringB.Append(FormatEDRValue(Me.FacilityFlag, FieldDefs(8).FormatFTN))
        HoldRecordStringB.Append(FormatEDRValue(Me.FacilityID, FieldDefs(9).FormatFTN, True))
        HoldRecordStringB.Append(FormatEDRValue(Me.StreetLine2, FieldDefs(14).FormatFTN))
        HoldRecordStringB.Append(FormatEDRValue(Me.City, FieldDefs(64).FormatFTN))
        HoldRecordStringB.Append(FormatEDRValue(Me.StateCode, FieldDefs(114).FormatFTN))
        HoldRecordStringB.Append(FormatEDRValue(Me.ZipCode, FieldDefs(116).FormatFTN, True))
        HoldRecordStringB.Append(FormatEDRValue(Me.PhoneNumber, FieldDefs(125).FormatFTN))
        HoldRecordStringB.Append(FormatEDRValue(Me.FaxNumber, FieldDefs(135).FormatFTN))
        HoldRecordStringB.Append(FormatEDRValue(Me.EmailAddress, FieldDefs(145).FormatFTN))
        HoldRecordStringB.Append(FormatEDRValue(Me.SubmittalType, FieldDefs(cRTLength).FormatFTN))
        Return HoldRecordStringB.ToString
    End Function

    ' -------------------------- END IRT SECTION -------------------------------
End Class
