Option Explicit On

Imports System.IO

''' <summary>
''' Holds the tag, interval type, one-day date range and size read from a short-term data file name
''' such as "yyyyMMdd_DataPointsST_23001_1m.dat".
''' </summary>
Friend Class DataPointSTFileItem

    ''' <summary>
    ''' Setup assigns these only after every parsing step has succeeded, except SizeOfFile, which is
    ''' set before the name checks and can hold a value even when Setup returns False.
    ''' </summary>
    Public StartDate As Date
    Public EndDate As Date
    Public TagID As Long
    Public IntervalType As String
    Public SizeOfFile As Long

    Private mFilePath As String
    Private mStartDate As Date
    Private mEndDate As Date
    Private mTagID As Long
    Private mIntervalType As String
    Private mFSize As Long

#Region "Methods"

    ''' <summary>
    ''' A missing file, a name without the table name, a name too short for the date, or a tag that
    ''' is not numeric all return False, because every failure falls into the Catch.
    ''' </summary>
    Public Function Setup(ByVal FilePath As String, Optional ByVal ForRestore As Boolean = False, Optional ByVal siteID As String = "") As Boolean

        ' ---- Purpose: Parse the file name information from the file path for a one day ahead short term data file,
        ' ----          and set the following values-
        ' ----          - StartDate 
        ' ----          - EndDate 
        ' ----          - TagID
        ' ----          - IntervalType
        ' ----          - SizeOfFile
        ' ---- Expect: FilePath to be a full path to a Cedar data file.
        ' ---- Return: True if successful, False if any errors occur.

        Try

            Dim strFileNameWithoutPath As String
            Dim strFileNamePrefix As String

            Dim strStartDateGetFromFileName As String
            Dim strYear, strMonth, strDay As String

            strFileNameWithoutPath = ""
            strFileNamePrefix = ""
            strStartDateGetFromFileName = ""

            strYear = ""
            strMonth = ""
            strDay = ""

            If Not FileDoesExist(filePath:=FilePath) Then
                Return False
            End If

            '----------- get size of file -----
            SizeOfFile = FileSize(filePath:=FilePath)

            strFileNameWithoutPath = FileNameWithoutPath(FullPath:=FilePath)

            '---- Check to ensure the name of the file contains the short term data table name
            If InStr(strFileNameWithoutPath, DBUtilityConstants.cDBTable_DataPointsST) = 0 Then
                Return False
            End If

            If ForRestore Then
                ' For a restore the site ID and one separator come first, so the date starts at
                ' siteID.Length + 1, e.g. index 3 for site ID "S1".
                strStartDateGetFromFileName = strFileNameWithoutPath.Substring(startIndex:=siteID.Length + 1, length:=8)     'yyyymmdd_DataPointsST_23001_1m.dat
            Else
                strStartDateGetFromFileName = strFileNameWithoutPath.Substring(startIndex:=0, length:=8)     'yyyymmdd_DataPointsST_23001_1m.dat
            End If

            strFileNamePrefix = strStartDateGetFromFileName & "_" & DBUtilityConstants.cDBTable_DataPointsST & "_"

            mTagID = CLng(ExtractEnclosedString(strFileNameWithoutPath, strFileNamePrefix, "_", 0, -1, True))
            strFileNamePrefix = strFileNamePrefix & mTagID & "_"

            mIntervalType = ExtractEnclosedString(strFileNameWithoutPath, strFileNamePrefix, ".", 0, -1, True)

            strYear = strStartDateGetFromFileName.Substring(0, 4)
            strMonth = strStartDateGetFromFileName.Substring(4, 2)
            strDay = strStartDateGetFromFileName.Substring(6, 2)

            ' DateSerial carries an out-of-range month or day into the next period, e.g. month 13
            ' becomes January of the following year, so such a name does not fail here.
            Me.StartDate = DateSerial(Year:=CInt(strYear), Month:=CInt(strMonth), Day:=CInt(strDay))
            ' The range ends one second before the next midnight, e.g. 00:00:00 to 23:59:59 of the
            ' same day.
            Me.EndDate = StartDate.AddDays(1).AddSeconds(-1)

            Me.TagID = mTagID
            Me.IntervalType = mIntervalType

            Return True

        Catch ex As Exception
            Return False
        End Try


    End Function

#End Region

End Class
