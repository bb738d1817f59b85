Imports System.IO

''' <summary>
''' A host data folder made for one test: Cedar5.INI naming DAHS 1 (site PLANT1) and 2 (site
''' PLANT2), found through CEDAR5_SYSTEM_FOLDER, and their data folders. Messages raised
''' meanwhile are kept in Messages.
''' </summary>
Public Class TestHost
    Implements IDisposable

    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "cab-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Messages As New List(Of MessageEventArgs)
    Private ReadOnly mHandler As MessageRaising.LantarelMessageEventHandler = Sub(s, e) Messages.Add(e)

    Public Sub New()
        Directory.CreateDirectory(DataFolder(1))
        Directory.CreateDirectory(DataFolder(2))
        File.WriteAllLines(Path.Combine(Root, "Cedar5.INI"), {
            "[Dahs1]", "SiteID=PLANT1", "DahsComputerName=localhost", "CedarDir=plant1",
            "SQLConfig=Data Source=plant1;Catalog=config", "SQLData=Data Source=plant1;Catalog=data",
            "[Dahs2]", "SiteID=PLANT2", "DahsComputerName=localhost", "CedarDir=plant2"})
        Environment.SetEnvironmentVariable("CEDAR5_SYSTEM_FOLDER", Root)
        AddHandler MessageRaising.LantarelMessage, mHandler
    End Sub

    Public Function DataFolder(ByVal dahs As Integer) As String
        Return Path.Combine(Root, "plant" & dahs)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        RemoveHandler MessageRaising.LantarelMessage, mHandler
        Environment.SetEnvironmentVariable("CEDAR5_SYSTEM_FOLDER", Nothing)
        Directory.Delete(Root, True)
    End Sub
End Class
