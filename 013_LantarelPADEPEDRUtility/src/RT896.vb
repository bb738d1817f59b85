' Describes the column layout of a 56-character record with code 896 and wires it into the same
' IRT contract that RT892 uses. The Shared constructor defines nine columns with the same starts
' and widths as the 892 layout (1, 4, 8, 17, 25, 27, 29, 31, 44). Of the field accessors, only the
' record-type code is handled: FieldValueStr returns it and the string setter checks it. Every
' typed getter and setter reports an error through RaiseMessage and returns a default or False.
' Key, CompareTo and IsKeyLocked follow the same lock-then-compare scheme as RT892.
Option Strict On

Imports Lantarel.Common.General
Imports Lantarel.PADEPEDRUtility.RecordFieldUtilities
Imports Lantarel.PADEPEDRUtility.RecordsBase

Imports System.Text

Public Class RT896
    Implements IComparable(Of IRT), IRT

    ''' <summary>
    ''' Source file name, quoted as a "Src=" detail in error messages.
    ''' </summary>
    Private mSourceFilename As String

#Region "Public Constants"
    Public Const cRTC896 As Integer = 896
    Private Const cRTC As Integer = cRTC896
    Private Const cRTCString As String = "RT896"
    ''' <summary>
    ''' Matches the defined widths: the last column starts at 44 and is 13 wide, ending at 44+13-1 =
    ''' 56.
    ''' </summary>
    Private Const cRTLength As Integer = 56
#End Region


#Region "Version"

    ''' <summary>
    ''' Fixed version reported by EDRVersion; nothing at run time changes it.
    ''' </summary>
    Private Const cEDRVersion As Decimal = 2D

#End Region

#Region " Field Definitions "

    ''' <summary>
    ''' Shared by every instance, filled once by the Shared constructor, and indexed by field id in
    ''' FieldValueStr.
    ''' </summary>
    Private Shared mFieldDefs As RTFieldDefs

    Shared Sub New()

        mFieldDefs = New RTFieldDefs
        ' Starts and widths tile columns 1 to 56 without gaps, each start being the previous start
        ' plus its width.
        mFieldDefs.Add(New RTFieldDef(cRTC, "RTC", False, 1, 3, "Record type code", "I3", RTFieldDataTypeEnum.NullableInt32Type))
        mFieldDefs.Add(New RTFieldDef(cRTC, "EDRVersion", False, 4, 4, "EDR Version", "F4.2", RTFieldDataTypeEnum.NullableDecimalType))
        mFieldDefs.Add(New RTFieldDef(cRTC, "EmissionResultID", False, 8, 9, "EmissionResultID", "I9", RTFieldDataTypeEnum.NullableInt32Type))
        mFieldDefs.Add(New RTFieldDef(cRTC, "DataDate", False, 17, 8, "Date", "I8", RTFieldDataTypeEnum.NullableInt32Type))
        mFieldDefs.Add(New RTFieldDef(cRTC, "Hour", False, 25, 2, "Hour", "I2", RTFieldDataTypeEnum.NullableInt32Type))
        mFieldDefs.Add(New RTFieldDef(cRTC, "MinofFirstIncident", False, 27, 2, "MinofFirstIncident", "I2", RTFieldDataTypeEnum.NullableInt32Type))
        mFieldDefs.Add(New RTFieldDef(cRTC, "MininHourofIncident", False, 29, 2, "MininHourofIncident", "I2", RTFieldDataTypeEnum.NullableInt32Type))
        mFieldDefs.Add(New RTFieldDef(cRTC, "AvgTemp", False, 31, 13, "AvgTemp", "F13.3", RTFieldDataTypeEnum.NullableDecimalType))
        mFieldDefs.Add(New RTFieldDef(cRTC, "LowestTemp", False, 44, 13, "LowestTemp", "F13.3", RTFieldDataTypeEnum.NullableDecimalType))
    End Sub

#End Region

#Region "Declarations"

    Private mEmissionResultID As Int32
    Private mDate As Int32
    Private mHour As Int32
    Private mMinofFirstIncident As Int32
    Private mNumberofMininHourofIncident As Int32
    Private mAvgTemp As Double
    Private mLowestTemp As Double


#End Region

#Region "Constructor"

#End Region

#Region "Public Properties"

    Public ReadOnly Property RTC() As Integer Implements IRT.RTC
        Get
            Return cRTC896
        End Get
    End Property

    Public ReadOnly Property EDRVersion() As Decimal Implements IRT.EDRVersion
        Get
            Return cEDRVersion
        End Get
    End Property



    Public ReadOnly Property FieldDefs() As RTFieldDefs Implements IRT.FieldDefs
        <DebuggerStepThrough()> Get
            Return mFieldDefs
        End Get
    End Property

    ''' <summary>
    ''' No column is treated as a date here, so every id is reported as an error and
    ''' DateTime.MinValue is returned.
    ''' </summary>
    Public ReadOnly Property FieldValueDate(ByVal fieldID As Int32) As DateTime Implements IRT.FieldValueDate

        Get
            RaiseMessage(SeverityLevel.levError, "PADEP-0235", "Field '" & fieldID & "' is not a date field.", cRTCString)
            Return DateTime.MinValue

        End Get
    End Property

    ''' <summary>
    ''' Rejects every id, putting the offered value into the message, and returns False.
    ''' </summary>
    Public Function SetFieldValue(ByVal fieldID As Int32, ByVal value As DateTime) As Boolean Implements IRT.SetFieldValue

        RaiseMessage(SeverityLevel.levError, "PADEP-0236", "Field '" & fieldID & "' is not a date field.", {cRTCString, "Value=" & value.ToString})
        Return False

    End Function

    Public ReadOnly Property FieldValueInt(ByVal fieldID As Int32) As Nullable(Of Int32) Implements IRT.FieldValueInt
        Get

            RaiseMessage(SeverityLevel.levError, "PADEP-0237", "Field '" & fieldID & "' is not an integer field.", cRTCString, "Src=" & mSourceFilename)

        End Get
    End Property

    Public Function SetFieldValue(ByVal fieldID As Int32, ByVal value As Nullable(Of Int32)) As Boolean Implements IRT.SetFieldValue

        RaiseMessage(SeverityLevel.levError, "PADEP-0238", "Field '" & fieldID & "' is not an integer field.", {cRTCString, "Src=" & mSourceFilename})
        Return False
    End Function

    ''' <summary>
    ''' Every id is reported as not a Real field and yields a null result.
    ''' </summary>
    Public ReadOnly Property FieldValueDec(ByVal fieldID As Int32) As Nullable(Of Decimal) Implements IRT.FieldValueDec
        Get

            RaiseMessage(SeverityLevel.levError, "PADEP-0239", "Field '" & fieldID & "' is not a Real field.", cRTCString)
            Return Nothing

        End Get
    End Property

    ''' <summary>
    ''' Rejects every id, including the value's text in the message, and returns False.
    ''' </summary>
    Public Function SetFieldValue(ByVal fieldID As Int32, ByVal value As Nullable(Of Decimal)) As Boolean Implements IRT.SetFieldValue
        RaiseMessage(SeverityLevel.levError, "PADEP-0240", "Field '" & fieldID & "' is not a Real field.", cRTCString, "Value=" & value.ToString)
        Return False

    End Function

    ''' <summary>
    ''' Only the record-type id yields text ("896"). Other ids are reported and give an empty
    ''' string, which the width check below leaves as it is.
    ''' </summary>
    Public ReadOnly Property FieldValueStr(ByVal fieldID As Int32) As String Implements IRT.FieldValueStr
        Get
            Dim r As String
            Select Case fieldID
            Case mFieldDefs.RTCFieldID
                r = cRTC.ToString()
            Case Else
                RaiseMessage(SeverityLevel.levError, "PADEP-0241", "Field '" & fieldID & "' does not exist.", cRTCString)
                r = ""
            End Select

            If r.Length > mFieldDefs(fieldID).FieldWidth Then
                r = r.Substring(0, mFieldDefs(fieldID).FieldWidth)
            End If

            Return r

        End Get
    End Property

    Public Function SetFieldValue(ByVal fieldID As Int32, ByVal value As String) As Boolean Implements IRT.SetFieldValue
        Select Case fieldID
        Case mFieldDefs.RTCFieldID
            ' The comparison is on text, so only exactly "896" passes; any other code is reported
            ' as a mismatched record type.
            If value = CStr(cRTC) Then
                Return True
            Else
                RaiseMessage(SeverityLevel.levError, "PADEP-0242", "Can't create an " & cRTCString & " instance from an RT" & value & " record.")
                Return False
            End If

        Case Else
            RaiseMessage(SeverityLevel.levError, "PADEP-0243", "Field '" & fieldID & "' does not exist.", cRTCString, "Value=""" & value & """", "Src=" & mSourceFilename)
            Return False

        End Select


    End Function

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Allows for indexing used in sorting collections
    ''' </summary>
    ''' <param name="other">Record to compare to</param>
    ''' <returns>0 = equal, 1 = greater than, -1 = less than</returns>
    Public Function CompareTo(ByVal other As IRT) As Integer Implements System.IComparable(Of IRT).CompareTo

        ' A null other sorts before this record; otherwise the keys are compared as text.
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
    Public ReadOnly Property Key() As String Implements IRT.Key
        Get
            ' A locked key takes precedence over the freshly built one.
            If mLockdownKey IsNot Nothing Then
                Return mLockdownKey

            End If

            Dim tmpSB As New Text.StringBuilder


            Return tmpSB.ToString()

        End Get
    End Property

    ''' <summary>
    ''' Setting True while already locked keeps the earlier snapshot, because Key returns the locked
    ''' value.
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
    ''' Writes only the three-character code, although the builder's capacity is sized for the full
    ''' 56 characters.
    ''' </summary>
    Public Function AssembleRecordString() As String Implements IRT.AssembleRecordString
        Dim r As New Text.StringBuilder(cRTLength)

        r.Append(CStr(cRTC896))
        Return r.ToString()

    End Function

    Public Function ParseRecordString(ByVal record As String, ByVal sourceFilename As String) As Boolean Implements IRT.ParseRecordString
        Dim Temp As String = ""
        Dim Failed As Boolean = False

        Throw New Exception("BUZZ!")

    End Function

#End Region


End Class
