' Holds the settings of an automatic emissions-file run, parsed from the command line by
' CreateNewFromCmdLine, and works out which of them Run must still ask the user for. Year and
' Quarter have no setters of their own. The YearInput and QuarterInput setters derive them,
' including the relative-quarter form of /q. Filename expands tokens in the destination pattern
' from the ORIS, unit, year and quarter as they stand when it is read.
Option Strict On
Option Explicit On
Option Infer Off

Imports Lantarel.Common.General

Namespace Lantarel.Breeze.UI

Public Class AutoGenEMOptions

    ''' <summary>
    ''' Null when no parsable /oris or /o value was given.
    ''' </summary>
    Protected mORIS As Integer?
    Protected mUSPID As String

    ''' <summary>
    ''' Derived by the YearInput and QuarterInput setters; both stay 0 until those setters run.
    ''' </summary>
    Protected mYear As Integer
    Protected mQuarter As Integer

    '' These variables hold the command line input options
    Protected mYearInput As Integer?
    Protected mQuarterInput As Integer?
    Protected mFilenameInput As String
    Protected mFileCopyOption As Boolean
    Protected mStripXmlComments As Boolean

    ''' <summary>
    ''' Returns Nothing unless some argument starts with /autoEM. Arguments are handled in
    ''' command-line order, so a later duplicate overrides an earlier one. Matching is by prefix, so
    ''' /copy or /nocomment followed by other text still switches the option on. Numbers that fail
    ''' to parse are ignored, leaving the earlier value in place.
    ''' </summary>
    Public Shared Function CreateNewFromCmdLine() As AutoGenEMOptions
        Dim isAutoGen As Boolean = False
        Dim result As New AutoGenEMOptions

        For Each a As String In My.Application.CommandLineArgs
            If a.StartsWith("/autoEM", StringComparison.OrdinalIgnoreCase) Then
                isAutoGen = True
            ElseIf a.StartsWith("/oris=", StringComparison.OrdinalIgnoreCase) Then
                Dim oris As Integer
                If Integer.TryParse(a.Remove(0, "/oris=".Length), oris) Then
                    result.ORIS = oris
                End If
            ElseIf a.StartsWith("/o=", StringComparison.OrdinalIgnoreCase) Then
                Dim oris As Integer
                If Integer.TryParse(a.Remove(0, "/o=".Length), oris) Then
                    result.ORIS = oris
                End If
            ElseIf a.StartsWith("/unit=", StringComparison.OrdinalIgnoreCase) Then
                ' Unit IDs are upper-cased here for all three spellings of the unit option.
                result.USPID = a.Remove(0, "/unit=".Length).ToUpper()
            ElseIf a.StartsWith("/uspid=", StringComparison.OrdinalIgnoreCase) Then
                result.USPID = a.Remove(0, "/uspid=".Length).ToUpper()
            ElseIf a.StartsWith("/u=", StringComparison.OrdinalIgnoreCase) Then
                result.USPID = a.Remove(0, "/u=".Length).ToUpper()
            ElseIf a.StartsWith("/year=", StringComparison.OrdinalIgnoreCase) Then
                Dim y As Integer
                If Integer.TryParse(a.Remove(0, "/year=".Length), y) Then
                    result.YearInput = y
                End If
            ElseIf a.StartsWith("/y=", StringComparison.OrdinalIgnoreCase) Then
                Dim y As Integer
                If Integer.TryParse(a.Remove(0, "/y=".Length), y) Then
                    result.YearInput = y
                End If
            ElseIf a.StartsWith("/q=", StringComparison.OrdinalIgnoreCase) Then
                Dim q As Integer
                If Integer.TryParse(a.Remove(0, "/q=".Length), q) Then
                    ' QuarterInput's setter handles zero and negative values as relative quarters.
                    result.QuarterInput = q
                End If
            ElseIf a.StartsWith("/dest=", StringComparison.OrdinalIgnoreCase) Then
                result.FilenameInput = a.Remove(0, "/dest=".Length)
            ElseIf a.StartsWith("/d=", StringComparison.OrdinalIgnoreCase) Then
                result.FilenameInput = a.Remove(0, "/d=".Length)
            ElseIf a.StartsWith("/copy", StringComparison.OrdinalIgnoreCase) Then
                result.FileCopyOption = True
            ElseIf a.StartsWith("/nocomment", StringComparison.OrdinalIgnoreCase) Then
                result.StripXmlComments = True
            End If
        Next

        If isAutoGen = False Then
            result = Nothing
        End If
        Return result
    End Function

    Public Property ORIS As Integer?
        Get
            Return mORIS
        End Get
        Set(value As Integer?)
            mORIS = value
        End Set
    End Property

    Public Property USPID As String
        Get
            Return mUSPID
        End Get
        Set(value As String)
            mUSPID = value
        End Set
    End Property

    Public ReadOnly Property Year As Integer
        Get
            Return mYear
        End Get
    End Property

    Public ReadOnly Property Quarter As Integer
        Get
            Return mQuarter
        End Get
    End Property

    ''' <summary>
    ''' Builds the first day of the quarter's last month and passes it to
    ''' CalendarRoutines.GetFirstDateInQuarter; quarter 2 of 2021 gives June 1, 2021. The Date
    ''' constructor throws when Year or Quarter is out of range, such as 0 before any input was
    ''' parsed.
    ''' </summary>
    Public ReadOnly Property FirstDateInQuarter As Date
        Get
            Return CalendarRoutines.GetFirstDateInQuarter(New Date(mYear, mQuarter * 3, 1))
        End Get
    End Property

    Public Property YearInput As Integer?
        Get
            Return mYearInput
        End Get
        Set(value As Integer?)
            mYearInput = value
            ' A missing value sets Year to 0, which AskUserForQuarter treats as out of range.
            mYear = mYearInput.GetValueOrDefault
        End Set
    End Property

    Public Property QuarterInput As Integer?
        Get
            Return mQuarterInput
        End Get
        Set(value As Integer?)
            mQuarterInput = value
            mQuarter = mQuarterInput.GetValueOrDefault

            ' Zero or a negative value counts back from the current quarter: the first date of the
            ' current quarter is shifted by three months per step, and Year and Quarter are read
            ' from the result. This overwrites Year, so a /y argument placed after /q replaces
            ' that year but keeps the derived quarter.
            If mQuarterInput.HasValue = True AndAlso mQuarterInput.Value <= 0 Then
                Dim d As Date = CalendarRoutines.GetFirstDateInQuarter(Date.Now)
                If mQuarterInput.Value <> 0 Then
                    d = d.AddMonths(mQuarterInput.Value * 3)
                End If
                mYear = d.Year
                mQuarter = CalendarRoutines.GetQuarterNumber(d)
            End If
        End Set
    End Property

    Public ReadOnly Property Filename As String
        Get
            If mFilenameInput Is Nothing Then Return Nothing
            Dim result As String = mFilenameInput
            ' {ORIS} becomes an empty string when ORIS has no value. {YY} is not zero-padded, so
            ' 2005 gives 5. {GENDATETIME} reads Date.Now on every call of this property.
            result = result.Replace("{YYYY}", Year.ToString)
            result = result.Replace("{YY}", (Year Mod 100).ToString)
            result = result.Replace("{Q}", Quarter.ToString)
            result = result.Replace("{ORIS}", ORIS.ToString)
            result = result.Replace("{UNIT}", USPID)
            result = result.Replace("{USPID}", USPID)
            result = result.Replace("{GENDATETIME}", "gen" & Date.Now.ToString("yyyy-MM-dd HH.mm.ss"))
            Return result
        End Get
    End Property

    Public Property FilenameInput As String
        Get
            Return mFilenameInput
        End Get
        Set(ByVal value As String)
            mFilenameInput = value
        End Set
    End Property

    Public Property FileCopyOption() As Boolean
        Get
            Return mFileCopyOption
        End Get
        Set(ByVal value As Boolean)
            mFileCopyOption = value
        End Set
    End Property

    Public Property StripXmlComments() As Boolean
        Get
            Return mStripXmlComments
        End Get
        Set(ByVal value As Boolean)
            mStripXmlComments = value
        End Set
    End Property

    Public ReadOnly Property AskUserForORIS As Boolean
        Get
            ' Valid ORIS values are 1 through 999999; any other value, or no value, makes Run ask.
            If mORIS.HasValue = False Then Return True
            If mORIS.Value <= 0 Then Return True
            If mORIS.Value > 999999 Then Return True
            Return False
        End Get
    End Property

    Public ReadOnly Property AskUserForUSPID As Boolean
        Get
            ' A unit ID must have 1 to 6 characters.
            If String.IsNullOrEmpty(mUSPID) Then Return True
            If mUSPID.Length > 6 Then Return True
            Return False
        End Get
    End Property

    Public ReadOnly Property AskUserForQuarter As Boolean
        Get
            ' Years 2000 through 2099 and quarters 1 through 4 are accepted. This range also keeps
            ' FirstDateInQuarter from throwing when no dialog is shown.
            If mYear < 2000 OrElse mYear >= 2100 Then Return True
            If mQuarter < 1 OrElse mQuarter > 4 Then Return True
            Return False
        End Get
    End Property


End Class

End Namespace
