' Turns values into the fixed-width text fields of PA DEP EDR records, driven by FTN format
' specifiers such as "I4", "A10" or "F6.2". RTFieldDef holds one field's layout (start column,
' width, type and FTN format) and derives a VB format string from its FTN format at construction.
' RTFieldDefs is a list of these definitions that can be searched by start column. The
' FormatEDRValue overloads format text, dates, integers or decimals; a null value becomes an
' all-space field of the FTN width. Field widths come from private FTN helpers: "I" and "A" widths
' are the digits after the letter, while "F" formats come from a fixed table that also yields the
' VB pattern.
Imports Lantarel.Common.General
Imports Lantarel.Common.General.MessageRaising
Imports Lantarel.Common.General.CalendarRoutines

Public Module RecordFieldUtilities

    ''' <summary>
    ''' Describes one record field: where it starts, how wide it is, how its value is typed and
    ''' formatted, and optionally which values it may hold. All state is set in the constructor and
    ''' exposed read-only.
    ''' </summary>
    Public Class RTFieldDef
        Private mRTC As Integer
        Private mDBFieldName As String
        Private mDBIsInKey As Boolean
        Private mStartColumn As Integer
        Private mFieldWidth As Integer
        Private mDescription As String
        Private mMeasUnits As String
        Private mFormatFTN As String            ' FTN field description format string; used to derive VBFormatString.
        Private mDataType As RTFieldDataTypeEnum
        Private mValidValuesDescription As String
        ''' <summary>
        ''' Stays Nothing unless a non-empty ValidValuesString was given.
        ''' </summary>
        Private mValidValuesCollection As Specialized.StringCollection
        Private mVBFormatString As String

        ''' <summary>
        ''' DBFieldName is the only string argument turned from Nothing into ""; FormatFTN and
        ''' ValidValuesString are read through .Length, so they must not be Nothing (the optional
        ''' ValidValuesString defaults to "").
        ''' </summary>
        Public Sub New(ByVal RTC As Integer, _
        ByVal DBFieldName As String, ByVal DBIsInKey As Boolean, _
        ByVal StartColumn As Integer, ByVal FieldWidth As Integer, ByVal Description As String, _
        ByVal FormatFTN As String, ByVal DataType As RecordFieldUtilities.RTFieldDataTypeEnum, _
        Optional ByVal MeasUnits As String = "", Optional ByVal ValidValuesDescription As String = "", _
        Optional ByVal ValidValuesString As String = "")

            If DBFieldName Is Nothing Then DBFieldName = ""

            mRTC = RTC
            mDBFieldName = DBFieldName
            mDBIsInKey = DBIsInKey
            mStartColumn = StartColumn
            mFieldWidth = FieldWidth
            mDescription = Description
            mFormatFTN = FormatFTN
            mDataType = DataType
            mMeasUnits = MeasUnits
            mValidValuesDescription = ValidValuesDescription
            ' The pipe-separated list is split as given, so "A|B|C" gives three entries and "A||B"
            ' keeps an empty entry between the two.
            If ValidValuesString.Length > 0 Then
                mValidValuesCollection = New Specialized.StringCollection
                mValidValuesCollection.AddRange(ValidValuesString.Split("|"c))
            End If

            Dim ftnFieldWidth As Integer, i As Integer
            ' Only F formats produce a non-empty VB format string; the width computed here is not
            ' stored, so mFieldWidth keeps the value passed in.
            If FormatFTN.Length > 0 Then
                GetFieldWidthAndFormatStringForFTNFormat(FormatFTN, ftnFieldWidth, mVBFormatString)
            End If

            ' These width checks run only in debug builds, since Debug.Assert is conditional on
            ' DEBUG. DateType widths are not checked, and Unknown or Reserved trip the assertion.
            Select Case DataType
                Case RTFieldDataTypeEnum.NullableInt32Type
                    Debug.Assert((Me.FieldWidth >= 1) _
                        AndAlso (Me.FieldWidth <= 10))
                Case RTFieldDataTypeEnum.NullableDecimalType
                    Debug.Assert((Me.FieldWidth >= 2) _
                        AndAlso (Me.FieldWidth <= 13))
                Case RTFieldDataTypeEnum.StringType
                    ' String fields may be 1 to 50 characters wide, or exactly 80.
                    Debug.Assert((Me.FieldWidth >= 1) _
                        AndAlso ((Me.FieldWidth <= 50) Or (Me.FieldWidth = 80)))
                Case RTFieldDataTypeEnum.DateType
                Case Else
                    Debug.Assert(False)
            End Select

            Dim c As Char
            For i = 0 To DBFieldName.Length - 1
                c = DBFieldName.Chars(i)
            Next i
        End Sub

        Public ReadOnly Property RTC() As Integer
            <DebuggerStepThrough()> _
            Get
                Return mRTC
            End Get
        End Property

        Public ReadOnly Property DBFieldName() As String
            <DebuggerStepThrough()> _
            Get
                Return mDBFieldName
            End Get
        End Property

        Public ReadOnly Property DBIsInKey() As Boolean
            <DebuggerStepThrough()> _
            Get
                Return mDBIsInKey
            End Get
        End Property

        Public ReadOnly Property StartColumn() As Integer
            <DebuggerStepThrough()> _
            Get
                Return mStartColumn
            End Get
        End Property

        Public ReadOnly Property FieldWidth() As Integer
            <DebuggerStepThrough()> _
            Get
                Return mFieldWidth
            End Get
        End Property

        Public ReadOnly Property Description() As String
            <DebuggerStepThrough()> _
            Get
                Return mDescription
            End Get
        End Property

        Public ReadOnly Property FormatFTN() As String
            <DebuggerStepThrough()> _
            Get
                Return mFormatFTN
            End Get
        End Property

        Public ReadOnly Property DataType() As RTFieldDataTypeEnum
            <DebuggerStepThrough()> _
            Get
                Return mDataType
            End Get
        End Property

        Public ReadOnly Property MeasUnits() As String
            <DebuggerStepThrough()> _
            Get
                Return mMeasUnits
            End Get
        End Property

        Public ReadOnly Property ValidValuesDescription() As String
            <DebuggerStepThrough()> _
            Get
                Return mValidValuesDescription
            End Get
        End Property

        Public ReadOnly Property ValidValues() As Specialized.StringCollection
            <DebuggerStepThrough()> _
            Get
                ' Nothing when no valid values were given, so callers must check before iterating.
                Return mValidValuesCollection
            End Get
        End Property

        Public ReadOnly Property VBFormatString() As String
            <DebuggerStepThrough()> _
            Get
                Return mVBFormatString
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A list of field definitions for a record type.
    ''' </summary>
    Public Class RTFieldDefs
        Inherits Generic.List(Of RTFieldDef)

        ' Field IDs (start columns) that RT880, RT884 and RT892 name; every record type has the first two.
        Public Const RTCFieldID As Integer = 1
        Public Const EDRVersionFieldID As Integer = 4
        Public Const EmissionResultIDFieldID As Integer = 8
        Public Const DateFieldID As Integer = 17
        Public Const NameofPDFFieldID As Integer = 25
        ''' <summary>
        ''' Shares start column 25 with NameofPDFFieldID, so ItemByStartColumn(25) returns whichever
        ''' of the two fields comes first in the list.
        ''' </summary>
        Public Const HourFieldID As Integer = 25
        Public Const HourValueFieldID As Integer = 27
        Public Const PCFieldID As Integer = 40
        Public Const MCFieldID As Integer = 42
        Public Const MODCFieldID As Integer = 44

        ''' <summary>
        ''' Linear search that returns the first definition whose StartColumn matches, so with
        ''' duplicates list order decides; it throws ArgumentOutOfRangeException when nothing
        ''' matches. As the default integer property it hides List.Item, so defs(25) looks up start
        ''' column 25, not list position 25.
        ''' </summary>
        Default Public Overloads ReadOnly Property ItemByStartColumn(ByVal startColumn As Integer) As RTFieldDef
            Get
                For Each rtfieldDef As RTFieldDef In Me
                    If rtfieldDef.StartColumn = startColumn Then Return rtfieldDef
                Next rtfieldDef
                Throw New ArgumentOutOfRangeException("startColumn", _
                    "No FieldDef with StartColumn=" & startColumn & " exists in the collection [TRH-0021]")
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Output layouts for date and time fields; the date overload of FormatEDRValue pairs each one
    ''' with a single FTN format: YYYY with I4, YYYYMMDD with I8, YYMMDD with I6, HH with I2, HHMM
    ''' with I4 and QYYYY with I5.
    ''' </summary>
    Public Enum EDRDateFieldFormatEnum
        YYYY
        YYYYMMDD
        YYMMDD
        HH
        HHMM
        QYYYY
    End Enum

    ''' <summary>
    ''' Field value types; the RTFieldDef constructor applies debug width limits to the integer,
    ''' decimal and string types and accepts DateType without a check.
    ''' </summary>
    Public Enum RTFieldDataTypeEnum
        Unknown
        NullableInt32Type
        NullableDecimalType
        StringType
        DateType
        Reserved
    End Enum


    '''<summary>
    '''Formats the string value as a fixed length EDR string for PA DEP EDR record field.
    '''</summary>
    '''<param name="text">The text.</param>
    '''<param name="formatFTN">The format FTN.</param>
    '''<returns>Fixed length EDR string for PA DEP EDR record field.</returns>
    ''' <remarks>
    ''' The text string is right padded with spaces or truncated if needed such that its total length including symbols
    ''' is equal to that specified by the FTN format specifier.
    ''' </remarks>
    Public Function FormatEDRValue(ByVal text As String, _
            ByVal formatFTN As String) As String

        ' The width is the number after the first letter, e.g. "A10" gives 10. So "ABC" becomes
        ' "ABC" plus seven spaces, longer text is cut to its first 10 characters, and Nothing
        ' becomes ten spaces.
        Return PadEDRString(text, GetFieldWidthForFTNFormatIorA(formatFTN))

    End Function


    '''<summary>
    '''Formats the System.Nullable(Of DateTime) value 'dtm' as a fixed length EDR date string for PA DEP EDR record field based on the
    '''input FTN format and output date format.
    '''</summary>
    '''<param name="dtm"></param>
    '''<param name="formatFTN"></param>
    '''<param name="dateFormat">The output date format.</param>
    '''<param name="allowDatesBefore1993" defaultValue="False">Is date formatting allowed for dates before 1993?</param>
    '''<returns>The Fixed length EDR date string for PA DEP EDR record field based on the
    '''input FTN format and output date format.</returns>
    ''' <remarks>
    '''For PA DEP EDR files (transfer format type "F" or "I"), the year is required only for dates 1993-AD and the quarter is required only for DEC and PH dates 1993-AD.
    '''Dates between 1946 and 1992 AD are permitted only with the TRC of 62 (LRP) or 67 (HSCA).
    '''Dates before 1946 AD are not permitted.  <see href="http://www.cpo.state.pa.us/edr/edrftnlist.htm">PA DEP Transfer Format Notification List</see>
    ''' </remarks>
    Public Function FormatEDRValue(ByVal dtm As Nullable(Of Date), _
            ByVal formatFTN As String, ByVal dateFormat As EDRDateFieldFormatEnum, _
            Optional ByVal allowDatesBefore1993 As Boolean = False) As String

        If Not dtm.HasValue OrElse dtm.Value = System.DateTime.MinValue Then _
            Return (New String(" ", GetFieldWidthForFTNFormatIorA(formatFTN)))

        Select Case dateFormat
            Case EDRDateFieldFormatEnum.YYYY
                ' A format mismatch is only reported; if RaiseMessage returns, the date is still
                ' written in the chosen layout, whatever width the FTN format gives.
                If formatFTN <> "I4" Then _
                    RaiseMessage(SeverityLevel.Error, "TRH-0022", _
                    "FTN format string """ & formatFTN & """ is inconsistent with ""YYYY"".")
                ' Years before 1993 become blanks unless the caller allows them, e.g. 1992-12-31
                ' with "I4" gives four spaces.
                If Not allowDatesBefore1993 AndAlso (dtm.Value.Year < 1993) Then _
                    Return (New String(" ", GetFieldWidthForFTNFormatIorA(formatFTN)))
                Return Format(dtm.Value, "yyyy")

            Case EDRDateFieldFormatEnum.YYYYMMDD
                If formatFTN <> "I8" Then _
                    RaiseMessage(SeverityLevel.Error, "TRH-0023", _
                    "FTN format string """ & formatFTN & """ is inconsistent with ""YYYYMMDD"".")
                If Not allowDatesBefore1993 AndAlso (dtm.Value.Year < 1993) Then _
                    Return (New String(" ", GetFieldWidthForFTNFormatIorA(formatFTN)))
                ' Example: 7 March 1995 gives "19950307".
                Return Format(dtm.Value, "yyyyMMdd")

            Case EDRDateFieldFormatEnum.YYMMDD
                If formatFTN <> "I6" Then _
                    RaiseMessage(SeverityLevel.Error, "TRH-0024", _
                    "FTN format string """ & formatFTN & """ is inconsistent with ""YYMMDD"".")
                If Not allowDatesBefore1993 AndAlso (dtm.Value.Year < 1993) Then _
                    Return (New String(" ", GetFieldWidthForFTNFormatIorA(formatFTN)))
                ' Only the last two digits of the year are written, so 9 January 2005 gives
                ' "050109".
                Return Format(dtm.Value, "yyMMdd")

            Case EDRDateFieldFormatEnum.HH
                If formatFTN <> "I2" Then _
                    RaiseMessage(SeverityLevel.Error, "TRH-0025", _
                    "FTN format string """ & formatFTN & """ is inconsistent with ""HH"".")
                ' The hour and hour-minute layouts skip the 1993 check because they carry no year;
                ' 14:05 gives "14" here and "1405" in the HHMM case.
                Return Format(dtm.Value, "HH")

            Case EDRDateFieldFormatEnum.HHMM
                If formatFTN <> "I4" Then _
                    RaiseMessage(SeverityLevel.Error, "TRH-0026", _
                    "FTN format string """ & formatFTN & """ is inconsistent with ""HHMM"".")
                Return Format(dtm.Value, "HHmm")

            Case EDRDateFieldFormatEnum.QYYYY
                If formatFTN <> "I5" Then _
                    RaiseMessage(SeverityLevel.Error, "TRH-0027", _
                    "FTN format string """ & formatFTN & """ is inconsistent with ""QYYYY"".")
                If Not allowDatesBefore1993 AndAlso (dtm.Value.Year < 1993) Then _
                    Return (New String(" ", GetFieldWidthForFTNFormatIorA(formatFTN)))
                ' The quarter number from GetQuarterNumber is followed by the four-digit year; the
                ' I5 width leaves one character for the quarter.
                Return GetQuarterNumber(dtm.Value) & Format(dtm.Value, "yyyy")
            Case Else
                RaiseMessage(SeverityLevel.Error, "TRH-0028", _
                        "Invalid date format '" & dateFormat & "'.")
                ' An unknown layout returns Nothing rather than a padded field.
                Return Nothing
        End Select
    End Function


    ''' <summary>
    ''' A null integer becomes spaces of the width from GetFieldWidthForFTNFormat, so "I3" gives
    ''' three spaces and "F6.2" six; a format with any other first letter gives width 0 and so an
    ''' empty string.
    ''' </summary>
    Public Function FormatEDRValue(ByVal int As Nullable(Of Integer), _
            ByVal formatFTN As String, Optional ByVal leftFillWithZeros As Boolean = False) As String

        If Not int.HasValue Then Return (New String(" ", GetFieldWidthForFTNFormat(formatFTN)))

        Return FormatEDRValue(int.Value, formatFTN, leftFillWithZeros)

    End Function


    Public Function FormatEDRValue(ByVal number As Integer, ByVal formatFTN As String, Optional ByVal leftFillWithZeros As Boolean = False) As String

        If String.IsNullOrEmpty(formatFTN) Then
            RaiseMessage(SeverityLevel.Error, "TRH-0029", _
                    "Format string is not valid for formatting a number.")
            Return Nothing
        End If

        Select Case formatFTN.Chars(0)
            Case "F"c
                ' The integer is widened to Decimal here, so 5 with "F5.1" gives "  5.0".
                Return PadEDRStringDecimal(number, formatFTN)

            Case "I"c
                Dim fieldWidth As Integer = GetFieldWidthForFTNFormatIorA(formatFTN)
                Dim s As String = number
                If (s.Length = fieldWidth) Then Return s
                If (s.Length < fieldWidth) Then
                    If leftFillWithZeros Then
                        ' The sign is removed before zero-filling and put back in front, so -42
                        ' with "I5" gives "-0042" rather than zeros ahead of the minus sign;
                        ' without zero fill the result would be "  -42".
                        If number < 0 Then Return "-" & s.Substring(1).PadLeft(fieldWidth - 1, "0"c)
                        Return s.PadLeft(fieldWidth, "0"c)
                    Else
                        Return s.PadLeft(fieldWidth)
                    End If
                End If
                ' A number that is too wide is not cut, because cutting would change the value;
                ' e.g. 123456 with "I4" gives "####" after the warning.
                If (s.Length > fieldWidth) Then
                    'Raise warning since string is truncated
                    RaiseMessage(SeverityLevel.Warning, "TRH-0030", _
                        "Value is too wide for field.", _
                        New String() {"Number=" & number, _
                            "FormatFTN=" & formatFTN})
                    Return (New String("#", fieldWidth))
                End If
                Return Nothing
            Case Else
                RaiseMessage(SeverityLevel.Error, "TRH-0031", _
                        "Format string """ & formatFTN & """ is not valid for formatting a number.")
                Return Nothing
        End Select
    End Function


    Public Function FormatEDRValue(ByVal real As Nullable(Of Decimal), _
            ByVal formatFTN As String) As String

        ' A null decimal becomes spaces, as in the nullable integer overload; a present value goes
        ' on to the Decimal overload below.
        If Not real.HasValue Then Return (New String(" ", GetFieldWidthForFTNFormat(formatFTN)))

        Return (FormatEDRValue(real.Value, formatFTN))
    End Function


    Public Function FormatEDRValue(ByVal number As Decimal, _
            ByVal formatFTN As String) As String

        If String.IsNullOrEmpty(formatFTN) Then
            RaiseMessage(SeverityLevel.Error, "TRH-0032", _
                    "Format string is not valid for formatting a number.")
            Return Nothing
        End If

        Select Case formatFTN.Chars(0)
            Case "F"c
                Return PadEDRStringDecimal(number, formatFTN)

                'The "F" type is used for Real value types.  However, integer values
                'are exported using "I" type formats and stored in DecimalType fields
                'in the resolved table.
            Case "I"c
                Dim fieldWidth As Integer = CInt(formatFTN.Substring(1))
                ' Math.Round on a Decimal rounds halves to the even neighbour, so 12.5 with "I4"
                ' gives "  12" and 13.5 gives "  14".
                Dim s As String = CStr(Math.Round(number))
                If (s.Length = fieldWidth) Then Return s
                If (s.Length < fieldWidth) Then
                    Return s.PadLeft(fieldWidth)
                End If
                If (s.Length > fieldWidth) Then
                    'Raise warning since string is truncated
                    RaiseMessage(SeverityLevel.Warning, "TRH-0033", _
                        "Value is too wide for field.", _
                        New String() {"Number=" & number, _
                            "FormatFTN=" & formatFTN})
                    Return (New String("#", fieldWidth))
                End If
                Return Nothing

            Case Else
                RaiseMessage(SeverityLevel.Error, "TRH-0034", _
                        "Format string """ & formatFTN & """ is not valid for formatting a number.")
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Needs a non-empty string, because Chars(0) of an empty string throws; unknown first letters
    ''' give width 0.
    ''' </summary>
    Private Function GetFieldWidthForFTNFormat(ByVal formatFTN As String) As Integer
        If (formatFTN.Chars(0) = "I"c) OrElse (formatFTN.Chars(0) = "A"c) Then
            Return GetFieldWidthForFTNFormatIorA(formatFTN)
        ElseIf (formatFTN.Chars(0) = "F"c) Then
            Return GetFieldWidthForFTNFormatF(formatFTN)
        Else
            Return 0
        End If
    End Function

    Private Sub GetFieldWidthAndFormatStringForFTNFormat(ByVal formatFTN As String, _
    ByRef fieldWidth As Integer, ByRef vbFormatString As String)
        fieldWidth = 0
        vbFormatString = ""
        If Not String.IsNullOrEmpty(formatFTN) Then
            If (formatFTN.Chars(0) = "I"c) Or _
                (formatFTN.Chars(0) = "A"c) Then
                fieldWidth = GetFieldWidthForFTNFormatIorA(formatFTN)
            ElseIf formatFTN.Chars(0) = "F"c Then
                fieldWidth = GetFieldWidthForFTNFormatF(formatFTN, vbFormatString)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads everything after the first letter as the width, e.g. "I8" gives 8; the rest must be
    ''' something CInt can convert, or the conversion throws.
    ''' </summary>
    Private Function GetFieldWidthForFTNFormatIorA(ByVal formatFTN As String) As Integer

        Return CInt(formatFTN.Substring(1))
    End Function

    ''' <summary>
    ''' Only the listed F formats are known. The number before the dot is the total width and the
    ''' number after it is the count of decimal places in the VB pattern, e.g. "F8.3" gives width 8
    ''' and "0.000". Any other format is reported and yields width 0 and an empty pattern.
    ''' </summary>
    Private Function GetFieldWidthForFTNFormatF(ByVal formatFTN As String, Optional ByRef vbFormatString As String = "") As Integer

        Select Case formatFTN
            Case "F5.1"
                vbFormatString = "0.0"
                Return 5
            Case "F6.1"
                vbFormatString = "0.0"
                Return 6
            Case "F10.1"
                vbFormatString = "0.0"
                Return 10
            Case "F4.2"
                vbFormatString = "0.00"
                Return 4
            Case "F7.1"
                vbFormatString = "0.0"
                Return 7
            Case "F13.3"
                vbFormatString = "0.000"
                Return 13
            Case "F8.1"
                vbFormatString = "0.0"
                Return 8
            Case "F6.3"
                vbFormatString = "0.000"
                Return 6
            Case "F7.5"
                vbFormatString = "0.00000"
                Return 7
            Case "F8.5"
                vbFormatString = "0.00000"
                Return 8
            Case "F5.2"
                vbFormatString = "0.00"
                Return 5
            Case "F4.1"
                vbFormatString = "0.0"
                Return 4
            Case "F9.1"
                vbFormatString = "0.0"
                Return 9
            Case "F6.2"
                vbFormatString = "0.00"
                Return 6
            Case "F7.2"
                vbFormatString = "0.00"
                Return 7
            Case "F11.2"
                vbFormatString = "0.00"
                Return 11
            Case "F5.3"
                vbFormatString = "0.000"
                Return 5
            Case "F8.3"
                vbFormatString = "0.000"
                Return 8
            Case "F6.4"
                vbFormatString = "0.0000"
                Return 6
            Case "F8.6"
                vbFormatString = "0.000000"
                Return 8
            Case "F8.2"
                vbFormatString = "0.00"
                Return 8
            Case "F9.2"
                vbFormatString = "0.00"
                Return 9
            Case "F10.2"
                vbFormatString = "0.00"
                Return 10
            Case "F7.3"
                vbFormatString = "0.000"
                Return 7
            Case "F9.3"
                vbFormatString = "0.000"
                Return 9
            Case "F10.3"
                vbFormatString = "0.000"
                Return 10
            Case "F11.3"
                vbFormatString = "0.000"
                Return 11
            Case "F12.3"
                vbFormatString = "0.000"
                Return 12
            Case "F7.4"
                vbFormatString = "0.0000"
                Return 7
            Case "F8.4"
                vbFormatString = "0.0000"
                Return 8
            Case "F9.4"
                vbFormatString = "0.0000"
                Return 9
            Case "F10.4"
                vbFormatString = "0.0000"
                Return 10
            Case "F9.5"
                vbFormatString = "0.00000"
                Return 9
            Case "F10.5"
                vbFormatString = "0.00000"
                Return 10
            Case "F9.6"
                vbFormatString = "0.000000"
                Return 9
            Case "F10.6"
                vbFormatString = "0.000000"
                Return 10
            Case Else
                RaiseMessage(SeverityLevel.Error, "TRH-0038", _
                        "Unrecognized format string """ & formatFTN & """.")
                vbFormatString = ""
                Return 0
        End Select
    End Function


    ''' <summary>
    ''' Fits text into exactly width characters. Nothing becomes spaces and longer text is cut from
    ''' the right. Shorter text is padded with spaces on the right by default, or on the left when
    ''' alignLeft is False. Widths below 1 are reported and give an empty string.
    ''' </summary>
    Private Function PadEDRString(ByVal text As String, _
            ByVal width As Integer, Optional ByVal alignLeft As Boolean = True) As String

        If (width < 1) Then
            RaiseMessage(SeverityLevel.Error, "TRH-0039", _
                    "Illegal field width '" & width & "'.")
            Return ""
        End If
        If (text Is Nothing) Then
            Return (New String(" ", width))
        ElseIf (text.Length = width) Then
            Return text
        ElseIf (text.Length > width) Then
            Return (text.Substring(0, width))
        Else
            If alignLeft Then
                Return (text.PadRight(width))
            Else
                Return (text.PadLeft(width))
            End If
        End If

    End Function

    ''' <summary>
    ''' Formats with the F table's pattern and right-aligns the result; e.g. 3.14159 with "F6.2"
    ''' becomes "3.14" and then "  3.14".
    ''' </summary>
    Private Function PadEDRStringDecimal(ByVal value As Decimal, ByVal formatFTN As String) As String

        Dim vbFormatString As String = Nothing
        Dim fieldWidth As Integer = GetFieldWidthForFTNFormatF(formatFTN, vbFormatString)
        Dim s As String = Format(value, vbFormatString)

        If (s.Length < fieldWidth) Then
            s = s.PadLeft(fieldWidth)
        ElseIf (s.Length > fieldWidth) Then
            ' Overflow fills the field with "#"; e.g. 12345.678 with "F7.2" formats as "12345.68",
            ' one character too long, and gives "#######". For an unrecognised format the width is
            ' 0, so any formatted text is longer than that and the result is an empty string.
            s = ""
            s = s.PadLeft(fieldWidth, "#")
        End If

        Return s
    End Function

End Module
