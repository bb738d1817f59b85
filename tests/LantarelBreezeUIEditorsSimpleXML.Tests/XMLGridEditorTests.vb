Imports System.IO
Imports System.Reflection
Imports System.Xml.Linq
Imports Lantarel.Breeze.UI.Editors.SimpleXML

''' <summary>
''' XMLGridEditor on a shown form (under Xvfb): an XML file's rows go into the grid and edits go
''' back to the file through WriteXML.
''' </summary>
Public Class XMLGridEditorTests
    Implements IDisposable

    ''' <summary>
    ''' Two facilities: Plant A has two units and Plant B has none, which gives one filled detail
    ''' grid and one empty detail grid.
    ''' </summary>
    Private Const cPlants As String =
        "<Plan><Facility><Name>Plant A</Name><ORIS>1234</ORIS>" &
        "<Unit><UnitID>1</UnitID><Fuel>Coal</Fuel></Unit><Unit><UnitID>2</UnitID><Fuel>Gas</Fuel></Unit></Facility>" &
        "<Facility><Name>Plant B</Name><ORIS>5678</ORIS></Facility></Plan>"

    ''' <summary>
    ''' A new file name for each test instance, so tests never share a file; Dispose deletes the
    ''' file if it was written.
    ''' </summary>
    Private ReadOnly mFile As String = Path.Combine(Path.GetTempPath(), "xmlgrid-" & Guid.NewGuid().ToString("N") & ".xml")
    Private ReadOnly mForm As New Form
    Private ReadOnly mEditor As New XMLGridEditor With {.Dock = DockStyle.Fill}

    ''' <summary>
    ''' The form is shown before any XML is read, so the grid is built on a live window.
    ''' </summary>
    Public Sub New()
        mForm.Controls.Add(mEditor)
        mForm.Show()
    End Sub

    ''' <summary>
    ''' Disposing the form also disposes the editor, which sits in its Controls.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        mForm.Dispose()
        If File.Exists(mFile) Then File.Delete(mFile)
    End Sub

    ''' <summary>
    ''' Single throws unless the editor holds exactly one grid, so a change in the editor's layout
    ''' fails the tests here.
    ''' </summary>
    Private Function Grid() As Xceed.Grid.GridControl
        Return mEditor.Controls.OfType(Of Xceed.Grid.GridControl)().Single()
    End Function

    ''' <summary>
    ''' ReadXml takes a path, so the text goes through the temp file first.
    ''' </summary>
    Private Sub LoadXml(ByVal xml As String)
        File.WriteAllText(mFile, xml)
        mEditor.ReadXml(mFile)
    End Sub

    ''' <summary>
    ''' Writes the editor's current rows over the same temp file and parses them back, so the
    ''' assertions see exactly what a save produces.
    ''' </summary>
    Private Function Saved() As XElement
        mEditor.WriteXML(mFile)
        Return XElement.Load(mFile)
    End Function

    <Fact>
    Public Sub ShowsTheRowsOfTheFileWithTheirChildRows()
        LoadXml(cPlants)
        Dim g = Grid()

        ' Top-level rows are the facilities; the generated Facility_Id key column must be hidden.
        Assert.Equal({"Plant A", "Plant B"}, g.DataRows.Select(Function(r) CStr(r.Cells("Name").Value)))
        Assert.False(g.Columns("Facility_Id").Visible)
        Dim units = g.DataRows(0).DetailGrids.Single()
        Assert.Equal("Unit", units.Title)
        Assert.Equal({"Coal", "Gas"}, units.DataRows.Select(Function(r) CStr(r.Cells("Fuel").Value)))
        ' Plant B has no Unit elements but still gets one detail grid, with no rows.
        Assert.Equal(0, g.DataRows(1).DetailGrids.Single().DataRows.Count)
    End Sub

    <Fact>
    Public Sub WritesEditedCellsBackToTheFile()
        LoadXml(cPlants)
        Dim g = Grid()

        ' One edit in a child row and one in a top-level row; both must reach the saved file, in
        ' document order.
        g.DataRows(0).DetailGrids(0).DataRows(1).Cells("Fuel").Value = "Oil"
        g.DataRows(1).Cells("Name").Value = "Plant C"

        Dim plan = Saved()
        Assert.Equal({"Coal", "Oil"}, plan.Descendants("Fuel").Select(Function(e) e.Value))
        Assert.Equal({"Plant A", "Plant C"}, plan.Elements("Facility").Select(Function(e) e.Element("Name").Value))
    End Sub

    <Fact>
    Public Sub DeleteKeyRemovesTheSelectedRowsOnlyWhenRemovingIsAllowed()
        LoadXml(cPlants)
        Dim g = Grid()
        ' Plant B is made both current and selected. The protected OnKeyDown is invoked by
        ' reflection to stand for a Delete key press on the grid.
        g.CurrentRow = g.DataRows(1)
        g.SelectedRows.Add(g.DataRows(1))
        Dim pressDelete = Sub() GetType(Control).GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(g, {New KeyEventArgs(Keys.Delete)})

        ' With removal off, the same key press must leave both rows in place.
        mEditor.AllowRemove = False
        pressDelete()
        Assert.Equal(2, g.DataRows.Count)

        mEditor.AllowRemove = True
        pressDelete()
        Assert.Equal({"Plant A"}, Saved().Elements("Facility").Select(Function(e) e.Element("Name").Value))
        ' After Plant B goes, the current row moves to the row that remains.
        Assert.Same(g.DataRows(0), g.CurrentRow)
    End Sub

    <Fact>
    Public Sub MonitoringPlanRowsOfAStackHangUnderItsLocation()
        ' Two locations, one with UnitData and one with StackPipeData, each holding one method.
        LoadXml("<MonitoringPlan>" &
            "<MonitoringLocationData><UnitData><UnitID>1</UnitID>" &
            "<MonitoringMethodData><ParameterCode>SO2</ParameterCode></MonitoringMethodData></UnitData></MonitoringLocationData>" &
            "<MonitoringLocationData><StackPipeData><StackPipeID>CS1</StackPipeID>" &
            "<MonitoringMethodData><ParameterCode>NOX</ParameterCode></MonitoringMethodData></StackPipeData></MonitoringLocationData>" &
            "</MonitoringPlan>")
        Dim g = Grid()

        ' The root's repeated child becomes the top grid, and its title is that element's name.
        Assert.Equal("MonitoringLocationData", g.Title)
        ' Method rows appear directly under each location's detail grids, although in the file
        ' they sit one level lower, under UnitData or StackPipeData.
        Dim methodsOf = Function(location As Xceed.Grid.DataRow) location.DetailGrids.Single(Function(d) d.Title = "MonitoringMethodData")
        Assert.Equal({"SO2"}, methodsOf(g.DataRows(0)).DataRows.Select(Function(r) CStr(r.Cells("ParameterCode").Value)))
        Assert.Equal({"NOX"}, methodsOf(g.DataRows(1)).DataRows.Select(Function(r) CStr(r.Cells("ParameterCode").Value)))
        ' The key column that links a method to its location is hidden in the stack's method grid
        ' as well.
        Assert.False(methodsOf(g.DataRows(1)).Columns("MonitoringLocationData_Id").Visible)
        ' Saved, each location keeps its own rows.
        Dim plan = Saved()
        ' On save, no method may land at the root, and each location must hold just its own
        ' method: SO2 in the first and NOX in the second.
        Assert.Empty(plan.Elements("MonitoringMethodData"))
        Assert.Equal({"SO2", "NOX"}, plan.Elements("MonitoringLocationData").Select(Function(l) l.Descendants("ParameterCode").Single().Value))
    End Sub

End Class
