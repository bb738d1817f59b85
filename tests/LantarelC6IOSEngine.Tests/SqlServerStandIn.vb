Imports System.IO
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' The SQL Server stand-in (stubs/SqlServer; SqlServer.exe beside the tests) started as the README
''' starts it, on a free port of 127.0.0.1, over the data folder Folder/sql; Folder holds a
''' Cedar5.INI whose DAHS 1 (site S1, DAS1) has its five databases there. Dispose stops and removes it.
''' </summary>
Public Class SqlServerStandIn
    Implements IDisposable

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "sqlstandin-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Port As Integer
    Private ReadOnly mProcess As Process

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(Folder, "sql"))
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Port = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        File.WriteAllLines(Path.Combine(Folder, "Cedar5.INI"), {"[Dahs1]", "SiteID=S1", "DahsComputerName=DAS1", "CedarDir=" & Folder, "LogsDir=" & Folder,
            "SQLAlarms=" & ConnectionString("Alarms"), "SQLConfig=" & ConnectionString("Config"), "SQLData=" & ConnectionString("Data"),
            "SQLDataShortTerm=" & ConnectionString("DataShortTerm"), "SQLRealtime=" & ConnectionString("Realtime")})
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SqlServer.exe")
        mProcess = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" {1} ""{2}""", exe, Port, Path.Combine(Folder, "sql"))) With {
                                 .UseShellExecute = False, .RedirectStandardOutput = True})
        ' Its first line comes once it listens.
        mProcess.StandardOutput.ReadLine()
    End Sub

    Public Function ConnectionString(ByVal database As String) As String
        Return String.Format("Server=127.0.0.1,{0};Database=Cedar5{1};User ID=cedar;Password=cedar;Encrypt=False", Port, database)
    End Function

    ''' <summary>Adds a row ("Name=Value" fields; no tab or line break in the values) to a table file.</summary>
    Public Sub AddRow(ByVal table As String, ParamArray fields As String())
        File.AppendAllText(Path.Combine(Folder, "sql", table & ".txt"), String.Join(vbTab, fields) & vbLf)
    End Sub

    ''' <summary>The rows of a table file, each a dictionary of its fields (values as written, unescaped).</summary>
    Public Function Rows(ByVal table As String) As List(Of Dictionary(Of String, String))
        Dim file As String = Path.Combine(Folder, "sql", table & ".txt")
        If Not IO.File.Exists(file) Then Return New List(Of Dictionary(Of String, String))
        Return IO.File.ReadAllLines(file).Where(Function(line) line <> "").Select(
            Function(line) line.Split(ControlChars.Tab).Where(Function(f) f.Contains("=")).ToDictionary(
                Function(f) f.Substring(0, f.IndexOf("="c)), Function(f) f.Substring(f.IndexOf("="c) + 1))).ToList()
    End Function

    ''' <summary>Rewrites a table file with one more field set in the rows that have fieldName=value.</summary>
    Public Sub SetField(ByVal table As String, ByVal matchName As String, ByVal matchValue As String, ByVal fieldName As String, ByVal value As String)
        Dim file As String = Path.Combine(Folder, "sql", table & ".txt")
        Dim lines As String() = IO.File.ReadAllLines(file).Select(
            Function(line) If(line.Split(ControlChars.Tab).Contains(matchName & "=" & matchValue), line & vbTab & fieldName & "=" & value, line)).ToArray()
        ' A new file put in the old one's place: the stand-in never reads it half written.
        IO.File.WriteAllLines(file & ".test", lines)
        IO.File.Replace(file & ".test", file, Nothing)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mProcess.Kill()
        mProcess.WaitForExit()
        mProcess.Dispose()
        Directory.Delete(Folder, True)
    End Sub
End Class
