' Shared helpers for the database utility: file and folder checks, path and date-range building
' for extract, backup and merge runs, input validation against the known table list, zipping and
' unzipping through the Xceed Zip component, and cleanup of connection strings.
' AllInputsAreValidated relies on DirectoryDoesExist and on the pipe-framed table list in
' DBUtilityConstants. AssembleFullPathForFiles returns paths that still carry the {TABLENAME} or
' SITEID and YYYYMMDD placeholders. The validator and the zip helpers report failure through a
' Boolean result and a ByRef message that ends in a bracketed DBUTILS code.
Option Explicit On

Imports XceedZipLib
Imports System.IO

Public Module DBUtilityFunctions

    Public Function DirectoryDoesExist(ByVal pathName As String) As Boolean
        ' An empty path returns False without touching the file system; a Nothing path throws when
        ' .Length is read.
        If pathName.Length > 0 And Directory.Exists(pathName) Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function FileDoesExist(ByVal filePath As String) As Boolean
        If filePath.Length > 0 And File.Exists(filePath) Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function FileSize(ByVal filePath As String) As Long
        Dim fi As FileInfo

        ' A missing file and an empty path both return 0, so a zero result does not distinguish an
        ' empty file from an absent one.
        If filePath.Length > 0 And File.Exists(filePath) Then
            fi = New FileInfo(filePath)
            Return fi.Length
        Else
            Return 0
        End If
    End Function

    Public Function FileNameWithoutPath(ByVal FullPath As String) As String
        Return Path.GetFileName(FullPath).ToString
    End Function

    Public Function DirectoryFromFileFullPath(ByVal FullPath As String) As String
        Dim strTemp As String
        Dim strFileNameWithoutPath As String

        strTemp = ""

        strFileNameWithoutPath = ""
        strFileNameWithoutPath = FileNameWithoutPath(FullPath).Trim

        ' Removes the file name and the one separator before it. For 'C:\x\a.dat' the name is 5
        ' characters, so 10 - 6 = 4 characters remain, giving 'C:\x'. A path that ends in a
        ' separator has an empty file name, so only that last character is removed.
        strTemp = FullPath.Substring(0, FullPath.Trim.Length - (strFileNameWithoutPath.Length + 1))

        Return strTemp
    End Function

    Public Function AllInputsAreValidated(ByVal directory As String, ByVal fileName As String, ByVal startDate As Date, ByVal endDate As Date,
                                           ByVal tableNameCollection As Collection, Optional ByVal ForOneDayBackup As Boolean = False, _
                                           Optional ByRef message As String = "",
                                           Optional ByRef listOfTablesReturned As String = "") As Boolean

        Dim singleTableIsValidated, notValidated As Boolean
        Dim lngIndex As Long
        Dim lngCountOfTableNames As Long
        Dim blnAllValidated As Boolean
        Dim tableName As String
        Dim strTablesValidated As String

        singleTableIsValidated = True
        notValidated = False
        lngIndex = 0
        blnAllValidated = True
        strTablesValidated = ""
        tableName = ""

        Try
            ' A Date always formats to non-empty text, so in practice only an empty directory or
            ' file name fails this test; a Nothing string throws and ends in the Catch with
            ' DBUTILS-018.
            If directory.Length > 0 And fileName.Length > 0 _
                And startDate.ToString.Length > 0 And endDate.ToString.Length > 0 Then

                If DirectoryDoesExist(directory) Then

                    ' The end must be at least one whole second after the start; equal or reversed
                    ' dates fail.
                    If DateDiff(DateInterval.Second, startDate, endDate) > 0 Then

                        If tableNameCollection IsNot Nothing Then

                            lngCountOfTableNames = tableNameCollection.Count

                            ' Collection indexes are 1-based. Every name is checked even after a
                            ' failure, so message ends up describing the last invalid table.
                            For lngIndex = 1 To lngCountOfTableNames
                                ' The pipes make the substring test match whole names only:
                                ' '|DATAPOINTS|' is found, but '|POINTS|' is not.
                                tableName = "|" & tableNameCollection(Index:=lngIndex).ToString.ToUpper & "|"

                                If InStr(cListOfTablesInCeDAR5Databases, tableName) > 0 Then
                                    If strTablesValidated.Length > 0 Then
                                        strTablesValidated = strTablesValidated & ","
                                    End If
                                    ' Accepted names are collected comma-separated in their
                                    ' original case.
                                    strTablesValidated = strTablesValidated & tableNameCollection(Index:=lngIndex).ToString

                                    blnAllValidated = blnAllValidated And singleTableIsValidated
                                Else
                                    ' And-ing with False keeps the result False for the rest of
                                    ' the loop.
                                    blnAllValidated = blnAllValidated And notValidated
                                    message = "The input table name,'" & tableName & "' is not a valid table name [DBUTILS-021]."
                                End If
                            Next

                            ' The list is written back only when every name passed; an empty
                            ' collection passes and returns an empty list.
                            If blnAllValidated Then
                                listOfTablesReturned = strTablesValidated
                            End If

                            Return blnAllValidated

                        Else
                            ' A missing collection is accepted only for a one-day backup.
                            If ForOneDayBackup Then
                                Return True
                            Else
                                message = "The collection for table names is nothing [DBUTILS-017]."
                                Return False
                            End If
                        End If
                    Else
                        message = "One/both of the date inputs is/are invalid [DBUTILS-016]."
                        Return False
                    End If
                Else
                    message = "The directory, '" & directory & "', does not exist [DBUTILS-019]."
                    Return False
                End If
            Else
                message = "One/some of the inputs(directory,file name, startdate, enddate) is/are blank [DBUTILS-015]."
                Return False
            End If
        Catch ex As Exception
            message = "Unable to validate all inputs, " & ex.Message & " [DBUTILS-018]."

            Return False
        End Try

    End Function

    Public Sub AssembleFullPathForFiles(ByVal fileName As String, ByVal directory As String, ByRef destinationFolderPath As String, ByRef batchFilePath As String,
                                         ByRef genericDataFilePath As String, ByRef genericFormatFilePath As String, Optional ByVal ForBackupOrRestore As Boolean = False)
        Dim dataFileName, formatFileName As String

        dataFileName = ""

        ' Directory 'D:\Out' with fileName 'S1_X' gives the folder 'D:\Out\S1_X' and the batch
        ' file 'D:\Out\S1_X\S1_X.bat'.
        destinationFolderPath = directory & "\" & fileName
        batchFilePath = destinationFolderPath & "\" & fileName & "." & cBatchFileName_FileExtension
        ' cTableExtractFileName_DefaultFormat = "{TABLENAME}"
        If ForBackupOrRestore Then
            ' Backup data paths keep SITEID, YYYYMMDD and {TABLENAME} as literal placeholders, as
            ' in '...\SITEID_YYYYMMDD_{TABLENAME}.dat'.
            dataFileName = cBackupFileName_Format & "." & cTableExtractFileName_FileExtension
        Else
            dataFileName = cTableExtractFileName_DefaultFormat & "." & cTableExtractFileName_FileExtension
        End If
        genericDataFilePath = destinationFolderPath & "\" & dataFileName

        If ForBackupOrRestore Then
            ' The backup format file becomes '...\SITEID_YYYYMMDD_{TABLENAME}_FORMAT.xml', and the
            ' other format file becomes '...\{TABLENAME}_FORMAT.xml'.
            formatFileName = cBackupFileName_Format & "_FORMAT" & "." & cTableFormatFileName_FileExtension
        Else
            formatFileName = cTableFormatFileName_DefaultFormat & "." & cTableFormatFileName_FileExtension
        End If

        genericFormatFilePath = destinationFolderPath & "\" & formatFileName

    End Sub

    Public Sub GetStartDateAndEndDateInStringFormat(ByVal startDate As Date, ByVal endDate As Date, ByVal ForOneDayBackupOrRestore As Boolean,
                               ByRef startDateString As String, ByRef endDateString As String)
        Dim tempDate As Date

        ' One-day mode ignores endDate and covers the whole day of startDate, from its midnight to
        ' the next midnight.
        If ForOneDayBackupOrRestore Then
            tempDate = New Date(year:=startDate.Year, month:=startDate.Month, day:=startDate.Day)
            startDateString = tempDate.ToString(format:=DBUtilityConstants.cDateFormat)

            tempDate = tempDate.AddDays(1)
            endDateString = tempDate.ToString(format:=DBUtilityConstants.cDateFormat)
        Else
            ' Rebuilding the Date from its parts drops milliseconds.
            tempDate = New Date(year:=startDate.Year, month:=startDate.Month, day:=startDate.Day, hour:=startDate.Hour, minute:=startDate.Minute, second:=startDate.Second)
            startDateString = tempDate.ToString(format:=DBUtilityConstants.cDateFormat)

            tempDate = New Date(year:=endDate.Year, month:=endDate.Month, day:=endDate.Day, hour:=endDate.Hour, minute:=endDate.Minute, second:=endDate.Second)

            ' The end string is an exclusive bound for the '< {ENDDATE}' templates. 10:30:59 and
            ' 10:30:00 both move one second, to 10:31:00 and 10:30:01. An exact hour such as
            ' 14:00:00 becomes 15:00:00, and midnight becomes the next day's midnight, so the
            ' whole end day is included.
            If endDate.Second > 0 Or endDate.Minute > 0 Then
                tempDate = tempDate.AddSeconds(1)
            ElseIf endDate.Hour > 0 Then
                tempDate = tempDate.AddHours(1)
            Else
                tempDate = tempDate.AddDays(1)
            End If

            endDateString = tempDate.ToString(format:=DBUtilityConstants.cDateFormat)

        End If

    End Sub

    ''' <summary>
    ''' Sleeps the current thread for the given number of seconds. A seconds value above 2147483
    ''' overflows Integer.
    ''' </summary>
    Public Sub SystemDelay(ByVal seconds As Integer)

        Dim i As Integer = 0
        Dim milliseconds As Integer = 0

        milliseconds = seconds * 1000

        ' Zero or negative seconds skip the sleep.
        If milliseconds > 0 Then
            System.Threading.Thread.Sleep(milliseconds)
        End If

    End Sub

    Public Function ZippingFilesInDestinationFolder(ByVal extractFolderPath As String, ByVal batchFilePath As String, ByVal directory As String, ByVal zipFileName As String,
                                            Optional ByRef msg As String = "") As Boolean

        Dim strZipFilePath As String

        Dim XceedZip1 As XceedZipLib.XceedZip

        strZipFilePath = ""

        XceedZip1 = New XceedZip

        strZipFilePath = directory & "\" & zipFileName


        XceedZip1 = New XceedZip
        XceedZip1.License("YOUR-XCEED-ZIP-LICENSE-KEY")

        ' Entries are stored without folder paths. Every file in the extract folder except the
        ' batch file goes into the zip at directory\zipFileName.
        XceedZip1.PreservePaths = False
        XceedZip1.FilesToProcess = extractFolderPath & "\*"
        XceedZip1.FilesToExclude = batchFilePath
        XceedZip1.ZipFilename = strZipFilePath

        Dim errcode As xcdError = XceedZip1.Zip

        ' Any code other than xcdErrNone counts as failure, and the component's description of
        ' that code goes into msg.
        If Not errcode = xcdError.xcdErrNone Then
            msg = "Error occurred. Description of error: " & XceedZip1.GetErrorDescription(xcdValueType.xcdVTResult, errcode) & " [DBUTILS-029]."
            Return False
        Else
            Return True
        End If
    End Function

#Region "Unzipping Function"
    ' This function unzips the files to the destination folder
    Public Function UnzippingFiles(ByVal ZipFilePath As String, ByVal FolderPath As String,
                                    Optional ByRef msg As String = "") As Boolean
        Dim XceedZip1 As New XceedZipLib.XceedZip

        XceedZip1.License("YOUR-XCEED-ZIP-LICENSE-KEY")

        ' Folder paths are not restored, so all entries land directly in FolderPath.
        XceedZip1.PreservePaths = False

        XceedZip1.UnzipToFolder = FolderPath

        XceedZip1.ZipFilename = ZipFilePath

        ' Unzip a file
        Dim errCode As XceedZipLib.xcdError = XceedZip1.Unzip

        If errCode <> xcdError.xcdErrNone Then
            msg = "Failed to unzip the file and merging data from this file stops. Description of error: " & _
                  XceedZip1.GetErrorDescription(XceedZipLib.xcdValueType.xcdVTResult, errCode) & " [DBUTILS-054]."
            Return False
        Else
            Return True
        End If

    End Function
#End Region


    Public Function BuildConnectionString(ByVal connStringFromIniFile As String) As String
        Dim i As Integer
        Dim tempConnStringArry() As String
        Dim retString As String

        retString = ""

        ' Drops each segment that contains 'Provider' or 'DataTypeCompatibility', matched
        ' case-insensitively anywhere in the segment, and keeps the rest in order; an empty input
        ' returns an empty string.
        If connStringFromIniFile.Length > 0 Then
            tempConnStringArry = connStringFromIniFile.Split(";")

            For i = LBound(tempConnStringArry) To UBound(tempConnStringArry)
                ' The separator is added before the keep test, so a dropped segment after the
                ' first kept one leaves an empty segment: 'Server=S;Provider=P;Database=D' becomes
                ' 'Server=S;;Database=D', while a leading 'Provider=P;' drops without a trace.
                If retString.Length > 0 Then
                    retString = retString & ";"
                End If

                If InStr(UCase(tempConnStringArry(i)), UCase("Provider")) = 0 And _
                   InStr(UCase(tempConnStringArry(i)), UCase("DataTypeCompatibility")) = 0 Then
                    retString = retString & tempConnStringArry(i)
                End If
            Next
        End If

        Return retString
    End Function


End Module
