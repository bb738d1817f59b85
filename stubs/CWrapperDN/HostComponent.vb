' STAND-IN: part of a plain replacement for the data-acquisition host's COM servers, which are not
' to be had here. It is not the host: it keeps the host's data in plain text files in one folder,
' the DAHS's CedarDir from Cedar5.INI, so that what one call writes another reads.

Imports System.Globalization
Imports System.IO

''' <summary>
''' What every host component shares: finding the DAHS's data folder through Cedar5.INI, the
''' list of problems the caller collects after each call, and the table files in that folder.
''' A table file holds one row per line, fields separated by tabs, each field Name=Value.
''' </summary>
Public MustInherit Class HostComponent

    Private Const cIniFileName As String = "Cedar5.INI"

    Private mProblems As New List(Of String)
    Private mDahs As Dictionary(Of String, String)
    Private mDahsID As Integer
    Private mFolder As String

    ''' <summary>
    ''' The selected DAHS's Cedar5.INI section, or an empty one when the folder was given directly.
    ''' </summary>
    Protected ReadOnly Property Dahs(ByVal key As String) As String
        Get
            Dim value As String = Nothing
            If mDahs IsNot Nothing AndAlso mDahs.TryGetValue(key, value) Then Return value
            Return ""
        End Get
    End Property

    Protected ReadOnly Property DahsID As Integer
        Get
            Return mDahsID
        End Get
    End Property

    ''' <summary>
    ''' The data folder; Nothing until a setup call has selected a DAHS.
    ''' </summary>
    Protected ReadOnly Property Folder As String
        Get
            Return mFolder
        End Get
    End Property

    Public Function GetAndClearProblemsList() As String
        Dim list As String = String.Join(vbTab, mProblems)
        mProblems.Clear()
        Return list
    End Function

    Protected Sub AddProblem(ByVal text As String)
        mProblems.Add(text)
    End Sub

    Public Sub Teardown()
        mDahs = Nothing
        mFolder = Nothing
        mDahsID = 0
    End Sub

#Region "Cedar5.INI"

    ''' <summary>
    ''' Cedar5.INI is looked for where the host looks: in the folder named by the environment
    ''' variable CEDAR5_SYSTEM_FOLDER, else in the program's folder, and then in each parent folder.
    ''' </summary>
    Private Shared Function FindIni() As String
        Dim dir As String = Environment.GetEnvironmentVariable("CEDAR5_SYSTEM_FOLDER")
        If String.IsNullOrEmpty(dir) OrElse Not Directory.Exists(dir) Then
            dir = If(File.Exists(dir), Path.GetDirectoryName(dir), AppDomain.CurrentDomain.BaseDirectory)
        End If
        Do While Not String.IsNullOrEmpty(dir)
            Dim candidate As String = Path.Combine(dir, cIniFileName)
            If File.Exists(candidate) Then Return candidate
            dir = Path.GetDirectoryName(dir)
        Loop
        Return Nothing
    End Function

    ''' <summary>
    ''' The DahsN sections that name a SiteID, by DAHS number, each with its keys (any case).
    ''' </summary>
    Protected Shared Function ReadDahsSections() As SortedDictionary(Of Integer, Dictionary(Of String, String))
        Dim result As New SortedDictionary(Of Integer, Dictionary(Of String, String))
        Dim iniFile As String = FindIni()
        If iniFile Is Nothing Then Return result

        Dim section As Dictionary(Of String, String) = Nothing
        For Each rawLine As String In File.ReadAllLines(iniFile)
            Dim line As String = rawLine.Trim()
            If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                Dim name As String = line.Substring(1, line.Length - 2).Trim()
                Dim number As Integer
                section = Nothing
                If name.StartsWith("Dahs", StringComparison.OrdinalIgnoreCase) AndAlso Integer.TryParse(name.Substring(4), number) Then
                    section = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                    section("DahsID") = CStr(number)
                    result(number) = section
                End If
            ElseIf section IsNot Nothing AndAlso line.Contains("=") AndAlso Not line.StartsWith(";") Then
                Dim cut As Integer = line.IndexOf("="c)
                Dim value As String = line.Substring(cut + 1).Trim()
                ' A relative CedarDir is taken from the INI file's folder.
                If line.Substring(0, cut).Trim().Equals("CedarDir", StringComparison.OrdinalIgnoreCase) AndAlso value <> "" Then
                    value = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(iniFile), value))
                End If
                section(line.Substring(0, cut).Trim()) = value
            End If
        Next rawLine

        For Each number As Integer In New List(Of Integer)(result.Keys)
            If Not result(number).ContainsKey("SiteID") OrElse result(number)("SiteID") = "" Then result.Remove(number)
        Next number
        Return result
    End Function

    ''' <summary>
    ''' Selects a DAHS of Cedar5.INI by number; 0 selects the lowest numbered one.
    ''' </summary>
    Protected Function SelectDahs(ByVal dahsNumber As Integer) As Boolean
        Dim sections = ReadDahsSections()
        If dahsNumber = 0 AndAlso sections.Count > 0 Then dahsNumber = sections.Keys.First()
        If Not sections.ContainsKey(dahsNumber) Then
            AddProblem(String.Format("DAHS {0} is not defined in {1}.", dahsNumber, cIniFileName))
            Return False
        End If
        Return UseDahs(sections(dahsNumber))
    End Function

    ''' <summary>
    ''' Selects the DAHS of Cedar5.INI whose SiteID this is.
    ''' </summary>
    Protected Function SelectSite(ByVal siteID As String) As Boolean
        For Each section In ReadDahsSections().Values
            If String.Equals(section("SiteID"), siteID, StringComparison.OrdinalIgnoreCase) Then Return UseDahs(section)
        Next section
        AddProblem(String.Format("Site '{0}' is not defined in {1}.", siteID, cIniFileName))
        Return False
    End Function

    Private Function UseDahs(ByVal section As Dictionary(Of String, String)) As Boolean
        If Not section.ContainsKey("CedarDir") OrElse section("CedarDir") = "" Then
            AddProblem(String.Format("DAHS {0} has no CedarDir in {1}.", section("DahsID"), cIniFileName))
            Return False
        End If
        mDahs = section
        mDahsID = CInt(section("DahsID"))
        Return UseFolder(section("CedarDir"))
    End Function

    ''' <summary>
    ''' Uses a folder directly, as a version 4 database name does: its folder holds the data.
    ''' </summary>
    Protected Function UseFolder(ByVal dataFolder As String) As Boolean
        If Not Directory.Exists(dataFolder) Then
            AddProblem(String.Format("Data folder '{0}' does not exist.", dataFolder))
            Return False
        End If
        mFolder = dataFolder
        Return True
    End Function

#End Region

#Region "Table files"

    ''' <summary>
    ''' A field of a row; "" when the row does not have it.
    ''' </summary>
    Protected Shared Function Field(ByVal row As Dictionary(Of String, String), ByVal name As String) As String
        Dim value As String = Nothing
        Return If(row.TryGetValue(name, value), value, "")
    End Function

    Protected Function TablePath(ByVal tableName As String) As String
        Return Path.Combine(mFolder, tableName & ".txt")
    End Function

    Protected Function ReadRows(ByVal tableName As String) As List(Of Dictionary(Of String, String))
        Dim rows As New List(Of Dictionary(Of String, String))
        Dim fileName As String = TablePath(tableName)
        If Not File.Exists(fileName) Then Return rows
        For Each line As String In File.ReadAllLines(fileName)
            If line.Trim() = "" Then Continue For
            Dim row As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each field As String In line.Split(ControlChars.Tab)
                Dim cut As Integer = field.IndexOf("="c)
                If cut > 0 Then row(field.Substring(0, cut)) = Unescape(field.Substring(cut + 1))
            Next field
            rows.Add(row)
        Next line
        Return rows
    End Function

    Protected Sub WriteRows(ByVal tableName As String, ByVal rows As IEnumerable(Of Dictionary(Of String, String)))
        Dim fileName As String = TablePath(tableName)
        Directory.CreateDirectory(Path.GetDirectoryName(fileName))
        Dim lines As New List(Of String)
        For Each row In rows
            lines.Add(String.Join(vbTab, row.Select(Function(f) f.Key & "=" & Escape(f.Value))))
        Next row
        File.WriteAllLines(fileName, lines)
    End Sub

    Private Shared Function Escape(ByVal text As String) As String
        Return text.Replace("\", "\\").Replace(vbTab, "\t").Replace(vbCr, "\r").Replace(vbLf, "\n")
    End Function

    Private Shared Function Unescape(ByVal text As String) As String
        Dim sb As New System.Text.StringBuilder
        Dim idx As Integer = 0
        Do While idx < text.Length
            If text(idx) = "\"c AndAlso idx + 1 < text.Length Then
                idx += 1
                Select Case text(idx)
                    Case "t"c : sb.Append(vbTab)
                    Case "r"c : sb.Append(vbCr)
                    Case "n"c : sb.Append(vbLf)
                    Case Else : sb.Append(text(idx))
                End Select
            Else
                sb.Append(text(idx))
            End If
            idx += 1
        Loop
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Saves a record: a new one (RecordID 0) gets the next free ID, an old one replaces its row.
    ''' </summary>
    Protected Sub SaveRecord(ByVal tableName As String, ByVal rec As HostRecord)
        Dim rows = ReadRows(tableName)
        If rec.RecordID = 0 Then
            rec.RecordID = 1 + rows.Select(Function(r) CInt(r("ID"))).DefaultIfEmpty(0).Max()
        End If
        rows.RemoveAll(Function(r) CInt(r("ID")) = rec.RecordID)
        rows.Add(rec.ToRow())
        WriteRows(tableName, rows.OrderBy(Function(r) CInt(r("ID"))))
    End Sub

    Protected Function DeleteRecord(ByVal tableName As String, ByVal rec As HostRecord) As Boolean
        Dim rows = ReadRows(tableName)
        If rec Is Nothing OrElse rows.RemoveAll(Function(r) CInt(r("ID")) = rec.RecordID) = 0 Then Return False
        WriteRows(tableName, rows)
        Return True
    End Function

    Protected Function LoadRecords(Of T As {HostRecord, New})(ByVal tableName As String) As List(Of T)
        Dim list As New List(Of T)
        For Each row In ReadRows(tableName)
            Dim rec As New T
            rec.FromRow(row)
            list.Add(rec)
        Next row
        Return list
    End Function

#End Region

    Protected Shared ReadOnly Invariant As CultureInfo = CultureInfo.InvariantCulture

End Class
