' Stand-in for Xceed's commercial Zip COM library (XceedZipLib), written for this project from
' what 033's DBUtilityFunctions calls: zip the files of one folder, unzip into one folder. The
' work is handed on to System.IO.Compression (ZipFile / ZipArchive). License only stores the key.
Imports System.IO
Imports System.IO.Compression

Namespace XceedZipLib

    Public Enum xcdError
        xcdErrNone = 0
        xcdErrFailed = 1
    End Enum

    Public Enum xcdValueType
        xcdVTResult = 0
    End Enum

    Public Class XceedZip
        Private mLicenseKey As String
        Private mLastError As String = ""

        ''' <summary>Entries are stored and extracted by file name only when False.</summary>
        Public Property PreservePaths As Boolean = True
        ''' <summary>A folder and file pattern, e.g. "C:\Data\*".</summary>
        Public Property FilesToProcess As String = ""
        ''' <summary>A file (full path) left out of the zip.</summary>
        Public Property FilesToExclude As String = ""
        Public Property ZipFilename As String = ""
        Public Property UnzipToFolder As String = ""

        Public Sub License(ByVal key As String)
            mLicenseKey = key
        End Sub

        ''' <summary>Adds the files named by FilesToProcess, less FilesToExclude, to ZipFilename.</summary>
        Public Function Zip() As xcdError
            Try
                Dim folder As String = Path.GetDirectoryName(FilesToProcess)
                Dim files As New List(Of String)
                For Each f As String In Directory.GetFiles(folder, Path.GetFileName(FilesToProcess))
                    If Not IsExcluded(f) Then files.Add(f)
                Next
                If files.Count = 0 Then Return Fail("Nothing to zip in '" & FilesToProcess & "'.")
                Using archive As ZipArchive = ZipFile.Open(ZipFilename, ZipArchiveMode.Update)
                    For Each f As String In files
                        Dim entryName As String = If(PreservePaths, f.Substring(Path.GetPathRoot(f).Length), Path.GetFileName(f)).Replace("\"c, "/"c)
                        Dim existing As ZipArchiveEntry = archive.GetEntry(entryName)
                        If existing IsNot Nothing Then existing.Delete()
                        archive.CreateEntryFromFile(f, entryName)
                    Next
                End Using
                Return xcdError.xcdErrNone
            Catch ex As Exception
                Return Fail(ex.Message)
            End Try
        End Function

        ''' <summary>Extracts every entry of ZipFilename into UnzipToFolder, replacing files already there.</summary>
        Public Function Unzip() As xcdError
            Try
                Using archive As ZipArchive = ZipFile.OpenRead(ZipFilename)
                    For Each entry As ZipArchiveEntry In archive.Entries
                        If entry.Name.Length = 0 Then Continue For
                        Dim target As String = Path.Combine(UnzipToFolder, If(PreservePaths, entry.FullName, entry.Name))
                        Directory.CreateDirectory(Path.GetDirectoryName(target))
                        entry.ExtractToFile(target, True)
                    Next
                End Using
                Return xcdError.xcdErrNone
            Catch ex As Exception
                Return Fail(ex.Message)
            End Try
        End Function

        Public Function GetErrorDescription(ByVal valueType As xcdValueType, ByVal code As xcdError) As String
            If code = xcdError.xcdErrNone Then Return "No error."
            Return mLastError
        End Function

        Private Function IsExcluded(ByVal file As String) As Boolean
            If String.IsNullOrEmpty(FilesToExclude) Then Return False
            Return String.Equals(Path.GetFullPath(file), Path.GetFullPath(FilesToExclude), StringComparison.OrdinalIgnoreCase)
        End Function

        Private Function Fail(ByVal message As String) As xcdError
            mLastError = message
            Return xcdError.xcdErrFailed
        End Function
    End Class

End Namespace
