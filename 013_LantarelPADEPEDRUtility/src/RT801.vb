' Models one fixed-width 244-character record of type 801, which holds a facility flag, a facility
' ID and a contact's name, title, company, salutation and first street line. A shared table of
' field definitions is built once. Each field's start column is its field ID, and every getter,
' setter and switch keys on that ID. ParseRecordString cuts a record string into slices by that
' table and feeds each slice through the string SetFieldValue, which stores the value or hands it
' to the typed overloads for validation. AssembleRecordString formats the stored values back in
' column order. Failures raise messages and return False rather than throwing.
Imports Lantarel.PADEPEDRUtility.RecordFieldUtilities
Imports Lantarel.PADEPEDRUtility.RecordsBase
Imports Lantarel.Common.General


Public Class RT801 : Implements IComparable(Of IRT), IRT

#Region "Private Constants and Members"
  ''' <summary>
  ''' Set only by ParseRecordString and used only as context in error messages, so it stays Nothing
  ''' for records built in code.
  ''' </summary>
  Private mSourceFilename As String

  ''' <summary>Record Type Code for records of this type.</summary>
  Public Const cRTC801 As Int32 = 801
  ''' <summary>
  ''' Same value as the public cRTC801. This private copy is the one passed to every field
  ''' definition.
  ''' </summary>
  Private Const cRTC As Int32 = 801
  Private Const cRTCString As String = "RT801"

  ''' <summary>
  ''' Equals the last field's end column: StreetLine1 starts at 195 and is 50 wide, so it ends at
  ''' 244. ParseRecordString pads input to this length.
  ''' </summary>
  Private Const cRTLength As Int32 = 244
  Private Const cEDRVersion As Decimal = 2.00
#End Region

#Region "Constructors"
  ''' <summary> Standard parameterless constructor intialize some fields.</summary>
  Public Sub New()
    ' New instances start with flag "E". The other string fields stay Nothing until set.
    mFacilityFlag = "E"
  End Sub

  ''' <summary>
  ''' Runs once per type, before first use. Each definition's start column doubles as the field ID,
  ''' so the columns here must match the Case labels in the getters and setters. The widths tile
  ''' columns 1 to 244 without gaps: 3+4+1+5+25+1+25+50+50+30+50 = 244.
  ''' </summary>
  Shared Sub New()
    mFieldDefs = New RTFieldDefs()
    mFieldDefs.Add(New RTFieldDef(cRTC, "RTC", False, 1, 3, "Record type code", "I3", RTFieldDataTypeEnum.NullableInt32Type, "", "", ""))
    mFieldDefs.Add(New RTFieldDef(cRTC, "EDRVersion", False, 4, 4, "EDR Version", "F4.2", RTFieldDataTypeEnum.NullableDecimalType, "", "", ""))

    ' The "N|E" argument lists the flag's two allowed values. SetFieldValue itself stores any
    ' string for field 8.
    mFieldDefs.Add(New RTFieldDef(cRTC, "FacilityFlag", False, 8, 1, "Facility Flag", "A1", RTFieldDataTypeEnum.StringType, "", "", "N|E"))
    mFieldDefs.Add(New RTFieldDef(cRTC, "FacilityID", False, 9, 5, "Facility ID", "I5", RTFieldDataTypeEnum.NullableInt32Type, "", "", ""))
    mFieldDefs.Add(New RTFieldDef(cRTC, "FirstName", False, 14, 25, "First Name", "A25", RTFieldDataTypeEnum.StringType, "", "", ""))
    mFieldDefs.Add(New RTFieldDef(cRTC, "MiddleInitial", False, 39, 1, "Middle Initial", "A1", RTFieldDataTypeEnum.StringType, "", "", ""))
    mFieldDefs.Add(New RTFieldDef(cRTC, "LastName", False, 40, 25, "Last Name", "A25", RTFieldDataTypeEnum.StringType, "", "", ""))
    mFieldDefs.Add(New RTFieldDef(cRTC, "Title", False, 65, 50, "Title", "A50", RTFieldDataTypeEnum.StringType, "", "", ""))
    mFieldDefs.Add(New RTFieldDef(cRTC, "CompanyName", False, 115, 50, "CompanyName", "A50", RTFieldDataTypeEnum.StringType, "", "", ""))
    mFieldDefs.Add(New RTFieldDef(cRTC, "Salutation", False, 165, 30, "Salutation", "A30", RTFieldDataTypeEnum.StringType, "", "", ""))
    mFieldDefs.Add(New RTFieldDef(cRTC, "StreetLine1", False, 195, 50, "StreetLine1", "A50", RTFieldDataTypeEnum.StringType, "", "", ""))

  End Sub
#End Region

#Region "Implementation of Public Properties"
  Public ReadOnly Property RTC As Integer Implements IRT.RTC
    ' This property never changes.
    Get
      Return cRTC
    End Get
  End Property

  Public ReadOnly Property EDRVersion As Decimal Implements IRT.EDRVersion
    Get
      Return cEDRVersion
    End Get
  End Property

  Private mFacilityFlag As String
  Public Property FacilityFlag As String
    Get
      Return mFacilityFlag
    End Get
    Set(value As String)
      ' Each string property writes through SetFieldValue by its column ID, so a value set here
      ' and a value parsed from a file take the same path.
      SetFieldValue(8, value)
    End Set
  End Property

  Private mFacilityID As Int32 ' field type 'I'
  ''' <summary>The facility ID as a 5-digit number.  This is actually being passed back and
  ''' forth to AXChem as a string, but it makes more sense to represent it here as a number.</summary>
  Public Property FacilityID As Int32
    Get
      Return mFacilityID
    End Get
    Set(value As Int32)
      ' The Boolean result is dropped. A value outside 0 to 99999 only raises a message and leaves
      ' the previous ID in place.
      SetFieldValue(9, New Int32?(value))
    End Set
  End Property

  Private mFirstName As String
  Public Property FirstName As String
    Get
      Return mFirstName
    End Get
    Set(value As String)
      SetFieldValue(14, value)
    End Set
  End Property

  Private mMiddleInitial As String
  Public Property MiddleInitial As String
    Get
      Return mMiddleInitial
    End Get
    Set(value As String)
      SetFieldValue(39, value)
    End Set
  End Property

  Private mLastName As String
  Public Property LastName As String
    Get
      Return mLastName
    End Get
    Set(value As String)
      SetFieldValue(40, value)
    End Set
  End Property

  Private mTitle As String
  Public Property Title As String
    Get
      Return mTitle
    End Get
    Set(value As String)
      SetFieldValue(65, value)
    End Set
  End Property

  Private mCompanyName As String
  Public Property CompanyName As String
    Get
      Return mCompanyName
    End Get
    Set(value As String)
      SetFieldValue(115, value)
    End Set
  End Property

  Private mSalutation As String
  Public Property Salutation As String
    Get
      Return mSalutation
    End Get
    Set(value As String)
      SetFieldValue(165, value)
    End Set
  End Property

  Private mStreetLine1 As String
  Public Property StreetLine1 As String
    Get
      Return mStreetLine1
    End Get
    Set(value As String)
      SetFieldValue(195, value)
    End Set
  End Property

#End Region

#Region "Implementation of FieldDefs and Values Interface"
  ''' <summary>
  ''' Shared by all instances; the shared constructor fills it once.
  ''' </summary>
  Private Shared mFieldDefs As RTFieldDefs  ' Shared because it applies to all instances.

  Public ReadOnly Property FieldDefs As RTFieldDefs Implements IRT.FieldDefs
    <DebuggerStepThrough()>
    Get
      Return mFieldDefs
    End Get
  End Property

  Public ReadOnly Property FieldValueDate(fieldID As Int32) As Date Implements IRT.FieldValueDate
    Get
      MessageRaising.RaiseMessage(SeverityLevel.Error, "PADEP-0123", "Field '" & fieldID & "' is not a date field.", cRTCString)
      Return Nothing
    End Get
  End Property ' FieldValueDate
  ''' <summary>
  ''' Always fails with a message because no field of this record holds a date.
  ''' </summary>
  Public Function SetFieldValue(fieldID As Int32, value As Date) As Boolean Implements IRT.SetFieldValue
    ' 801 doesn't have any date fields.
    MessageRaising.RaiseMessage(SeverityLevel.Error, "PADEP-0124", "Field '" & fieldID & "' is not a date field.", cRTCString, "Value=" & value.ToString)
    Return False ' Default Value for a failed assignment.
  End Function  'SetFieldValue

  Public ReadOnly Property FieldValueInt(fieldID As Integer) As Integer? Implements IRT.FieldValueInt
    Get
      Select Case fieldID
        ' mFacilityID is a plain Int32, so this returns 0, not Nothing, when no ID was ever set.
        Case 9 : Return mFacilityID
        Case Else
          MessageRaising.RaiseMessage(SeverityLevel.Error, "PADEP-0125", "Field '" & fieldID & "' is not an integer field.", cRTCString)
      End Select 'fieldID
      Return Nothing ' Default Value for a failed assignment.
    End Get
  End Property ' FieldValueInt 
  Public Function SetFieldValue(fieldID As Integer, value As Integer?) As Boolean Implements IRT.SetFieldValue
    Select Case fieldID
      Case 9 ' ID
        ' The range 0 to 99999 is exactly what fits the 5-column "I5" field. A Nothing value fails
        ' here too, as happens when the string overload could not parse its input.
        If value.HasValue AndAlso value.Value >= 0 AndAlso value.Value <= 99999 Then
          mFacilityID = value.Value
          Return True
        Else
          MessageRaising.RaiseMessage(SeverityLevel.Error, "PADEP-0126", """" & value.ToString & """ is not a Facility ID (0-99999).", cRTCString, "FacilityID=" & mFacilityID)
          Return False
        End If
      Case Else
        MessageRaising.RaiseMessage(SeverityLevel.Error, "PADEP-0127", "Field '" & fieldID & "' is not an integer field.", cRTCString, "Src=" & mSourceFilename)
        Return False
    End Select 'fieldID
  End Function ' SetFieldValue(integer?)

  Public ReadOnly Property FieldValueDec(fieldID As Int32) As Decimal? Implements IRT.FieldValueDec
    Get
      ' 801 doesn't have any decimal fields.
      MessageRaising.RaiseMessage(SeverityLevel.Error, "PADEP-0128", "Field '" & fieldID & "' is not a Real field.", cRTCString)
      Return Nothing ' Default Value for a failed assignment.
    End Get
  End Property 'FieldValueDec
  Public Function SetFieldValue(fieldID As Integer, value As Decimal?) As Boolean Implements IRT.SetFieldValue
    ' 801 doesn't have any decimal fields.
    MessageRaising.RaiseMessage(SeverityLevel.Error, "PADEP-0129", "Field '" & fieldID & "' is not a Real field.", cRTCString, "Value=" & value.ToString)
    Return False ' Default Value for a failed assignment.
  End Function ' SetFieldValue(decimal?)

  Public ReadOnly Property FieldValueStr(fieldID As Int32) As String Implements IRT.FieldValueStr
    Get

      Dim result As String

      Select Case fieldID
        ' The type code and version come from the constants, never from parsed data, because the
        ' setters only check those two fields against the constants.
        Case mFieldDefs.RTCFieldID : result = cRTC801.ToString
        Case mFieldDefs.EDRVersionFieldID : result = cEDRVersion.ToString
        Case 8 : result = mFacilityFlag
        Case 9 : result = mFacilityID.ToString
        Case 14 : result = mFirstName
        Case 39 : result = mMiddleInitial
        Case 40 : result = mLastName
        Case 65 : result = mTitle
        Case 115 : result = mCompanyName
        Case 165 : result = mSalutation
        Case 195 : result = mStreetLine1

        Case Else
          MessageRaising.RaiseMessage(SeverityLevel.Error, "PADEP-0130", "Field '" & fieldID & "' does not exist.", cRTCString)
          result = ""
      End Select 'fieldID
      ' Trims to the defined width. For example, a 30-character first name is returned as its
      ' first 25 characters. Nothing passes through unchanged.
      If result IsNot Nothing AndAlso result.Length > FieldDefs(fieldID).FieldWidth Then result = result.Substring(0, FieldDefs(fieldID).FieldWidth)
      Return result
    End Get
  End Property 'FieldValueStr

  Public Function SetFieldValue(fieldID As Integer, value As String) As Boolean Implements IRT.SetFieldValue
    Select Case fieldID
      Case mFieldDefs.RTCFieldID ' RecordType
        ' This is a plain string comparison: "801" passes, but a slice such as " 80" from a
        ' misaligned record fails and names the other type in the message.
        If value = CStr(cRTC801) Then
          Return True
        Else
          MessageRaising.RaiseMessage(SeverityLevel.Error, "PADEP-0131", "Can't create an " & cRTCString & " instance from an RT" & value & " record.")
          Return False
        End If

      Case mFieldDefs.EDRVersionFieldID ' EDR Version
        ' The version text must parse to the value of the constant. A file's version is never
        ' taken from the data.
        Dim ver As Decimal
        ' For example, the slice "2.00" or "2.0 " parses to 2.0, which equals 2.00 as a Decimal,
        ' so it passes. "1.50" fails.
        If Decimal.TryParse(value, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, ver) AndAlso ver = cEDRVersion Then
          Return True
        Else
          MessageRaising.RaiseMessage(SeverityLevel.Error, "PADEP-0132", "Version must be changed in code")
          Return False
        End If
      Case 8 ' FacilityFlag
        mFacilityFlag = value
        Return True

      Case 9 ' ID
        ' Int32.TryParse with default styles accepts surrounding blanks: " 123 " gives 123. An
        ' all-blank slice leaves numOut Nothing, so the integer overload below rejects it with its
        ' range message.
        Dim num As Int32 : Dim numOut As Int32? = Nothing : If Int32.TryParse(value, num) Then numOut = num

        Return SetFieldValue(fieldID, numOut)

      Case 14 ' FirstName
        mFirstName = value
        Return True

      Case 39 ' MiddleInitial
        mMiddleInitial = value
        Return True

      Case 40 ' LastName
        mLastName = value
        Return True

      Case 65 ' Title
        mTitle = value
        Return True

      Case 115 ' CompanyName
        mCompanyName = value
        Return True

      Case 165 ' Salutation
        mSalutation = value
        Return True

      Case 195 ' StreetLine1
        mStreetLine1 = value
        Return True

      Case Else
        MessageRaising.RaiseMessage(SeverityLevel.Error, "PADEP-0133", "Field '" & fieldID & "' does not exist.", cRTCString, "Value=""" & value & """", "Src=" & mSourceFilename)
        Return False
    End Select 'fieldID
  End Function 'SetFieldValue(string)
#End Region ' FieldDefs and FieldValues Interface

#Region "Implementation of IRT"
  Public Function CompareTo(other As IRT) As Integer Implements IComparable(Of IRT).CompareTo
    If other Is Nothing Then
      Return 1
    Else
      ' With a null argument, this instance sorts after it. Otherwise the order follows the keys.
      ' Unlocked RT801 keys are all "801", so two such records compare equal.
      Return StrComp(Key, other.Key)
    End If
  End Function

  Public Function CheckInternalConsistency() As Boolean Implements IRT.CheckInternalConsistency
    ' This field should never happen, because either the record was created from a record string, and everything is consistent,
    ' or it is created from the AXChem result, and the required fields are hard-coded by the programmer.
    Return True
  End Function ' CheckInternalConsistency

  Private mLockdownKey As String

  Public ReadOnly Property Key As String Implements IRT.Key
    Get
      ' Unlocked, the key is the type code 801 converted to the string "801".
      If mLockdownKey IsNot Nothing Then
        Return mLockdownKey
      Else
        Return cRTC801
      End If
    End Get
  End Property

  Public Property IsKeyLocked As Boolean Implements IRT.IsKeyLocked
    Get
      Return (mLockdownKey IsNot Nothing)
    End Get
    Set(value As Boolean)
      If value Then
        ' Locking copies the current key, which for this type is "801". Locking again keeps the
        ' same value, and unlocking clears it.
        mLockdownKey = Key
      Else
        mLockdownKey = Nothing
      End If
    End Set
  End Property
#End Region

#Region "Implementation of Records"
  Public Function AssembleRecordString() As String Implements IRT.AssembleRecordString

    ' Fields are appended one after another with no column positions. Their order must therefore
    ' follow the start columns in the definition table, or fields would shift in the output.
    Dim sb As New System.Text.StringBuilder(cRTLength)

    sb.Append(FormatEDRValue(cRTC801, FieldDefs(mFieldDefs.RTCFieldID).FormatFTN))
    sb.Append(FormatEDRValue(Me.EDRVersion, FieldDefs(mFieldDefs.EDRVersionFieldID).FormatFTN))
    sb.Append(FormatEDRValue(Me.FacilityFlag, FieldDefs(8).FormatFTN))
    sb.Append(FormatEDRValue(Me.FacilityID, FieldDefs(9).FormatFTN, True))
    sb.Append(FormatEDRValue(Me.FirstName, FieldDefs(14).FormatFTN))
    sb.Append(FormatEDRValue(Me.MiddleInitial, FieldDefs(39).FormatFTN))
    sb.Append(FormatEDRValue(Me.LastName, FieldDefs(40).FormatFTN))
    sb.Append(FormatEDRValue(Me.Title, FieldDefs(65).FormatFTN))
    sb.Append(FormatEDRValue(Me.CompanyName, FieldDefs(115).FormatFTN))
    sb.Append(FormatEDRValue(Me.Salutation, FieldDefs(165).FormatFTN))
    sb.Append(FormatEDRValue(Me.StreetLine1, FieldDefs(195).FormatFTN))

    Return sb.ToString
  End Function

  Public Function ParseRecordString(record As String, sourceFilename As String) As Boolean Implements IRT.ParseRecordString
    ' A null record leaves every field as it is and reports success.
    If record Is Nothing Then Return True ' Since the record str is nothing we won't be initializing this object from a string.  That implies that
    ' it is being loaded by AXChem from the DB.  As far as I know, that could have some legitimate reason.

    mSourceFilename = sourceFilename
    Dim def As RTFieldDef
    Dim valueStr As String : Dim result As Boolean = True
    For Each def In mFieldDefs
      If def.StartColumn > 0 And def.DataType <> RTFieldDataTypeEnum.Reserved Then
        ' A record shorter than 244 characters is padded with blanks, since trailing blanks of
        ' empty last fields may have been trimmed.
        valueStr = record.PadRight(cRTLength).Substring(def.StartColumn - 1, def.FieldWidth)
        ' VB's And does not short-circuit, so every field is still parsed and reported even after
        ' an earlier one failed. One bad field still makes the whole result False.
        result = result And SetFieldValue(def.StartColumn, valueStr)
        ' Stops only when the result is already False while handling the column-1 type-code field,
        ' so a record of another type is not parsed any further.
        If result = False And def.StartColumn = 1 Then Exit For
      End If ' Not reserved field in this version of ReportSubmissionRecord.
    Next def
    If result = False Then
      MessageRaising.RaiseMessage(SeverityLevel.Warning, "PADEP-0136", "Record contains invalid field(s).", cRTCString, "Src=" & mSourceFilename, "record=""" & record & """")
    Else
      ' Runs only when every field parsed. Here it always returns True.
      result = CheckInternalConsistency()
    End If
    Return result
  End Function

#End Region

End Class ' RT801
