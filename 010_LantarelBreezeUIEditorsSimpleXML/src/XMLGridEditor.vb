' Shows a DataSet loaded from XML as an Xceed master grid with nested, collapsible detail grids,
' one per child relation, and writes the edited data back to XML. ReadXml fills the shared
' mDataSet, and LoadDataIntoGrid then binds the master table and builds the detail grid templates
' recursively. AllowAdd, AllowEdit and AllowRemove control the insertion rows, read-only state and
' Delete key handling. The filename form of ReadXml first runs ModifyDataSet, which rebuilds the
' DataSet so monitoring child tables hang off MonitoringLocationData. When isQFU is set, two known
' first-level detail grids get fixed column widths and browse buttons that fill cells from file or
' folder dialogs.
Imports System.ComponentModel

Public Class XMLGridEditor

	''' <summary>
	''' Default colours copied into every slot of TitleRowBackcolors and InsertionRowBackcolors by
	''' the constructor.
	''' </summary>
	Private ReadOnly cDefaultTitleRowBackcolor As Color = Color.PaleGreen
	Private ReadOnly cDefaultInsertionRowBackcolor As Color = Color.Azure

	Public Sub New()

		' This call is required by the Windows Form Designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.
		Clear()

		Dim i As Integer
		' Assign default backcolor for titlerows
		For i = 0 To TitleRowBackcolors.Length - 1
			TitleRowBackcolors(i) = cDefaultTitleRowBackcolor
		Next
		' Assign default backcolor for insertion rows
		For i = 0 To InsertionRowBackcolors.Length - 1
			InsertionRowBackcolors(i) = cDefaultInsertionRowBackcolor
		Next
	End Sub

	''' <summary>
	''' Resets the grid and replaces the DataSet; without this, a second ReadXml reads into the
	''' existing DataSet and keeps the earlier tables and rows.
	''' </summary>
	Public Sub Clear()
		GridControl1.Clear()
		GridControl1.DataRowTemplate.AutoHeightMode = Xceed.Grid.AutoHeightMode.RowHeight
		mDataSet = New DataSet
	End Sub

	Private mAllowAdd As Boolean = True
	<DefaultValue(True)> _
	Public Property AllowAdd() As Boolean
		Get
			Return mAllowAdd
		End Get
		Set(ByVal value As Boolean)
			' Only a real change touches the grid, so setting the same value twice cannot add or
			' remove rows.
			If value <> mAllowAdd Then
				If value Then
					' BeginInit/EndInit bracket the change so the grid applies the footer edits
					' across all templates as one update.
					GridControl1.BeginInit()
					Me.AddInsertionRows(Me.GridControl1.FooterRows, Me.GridControl1.DetailGridTemplates)
					GridControl1.EndInit()
				Else
					GridControl1.BeginInit()
					Me.RemoveInsertionRows(Me.GridControl1.FooterRows, Me.GridControl1.DetailGridTemplates)
					GridControl1.EndInit()
				End If
			End If

			' Stored after the grid update; LoadDataIntoGrid and InitDetailGrids read this flag
			' when they later build new insertion rows.
			mAllowAdd = value
		End Set
	End Property

	''' <summary>
	''' Adds at most one InsertionRow to a footer list and then walks every nested detail grid
	''' template recursively, so the whole template tree can accept new rows.
	''' </summary>
	Private Sub AddInsertionRows(ByVal footerRows As Xceed.Grid.Collections.RowList, ByVal detailGridTemplates As Xceed.Grid.Collections.DetailGridList)
		Dim containsInsertionRow As Boolean = False

		Dim nRows As Integer = footerRows.Count
		For i As Integer = 0 To nRows - 1
			If TypeOf footerRows(i) Is Xceed.Grid.InsertionRow Then
				containsInsertionRow = True
				Exit For
			End If
		Next i

		' The scan above prevents duplicates; a footer that already has an InsertionRow is left as
		' it is.
		If containsInsertionRow = False Then
			footerRows.Add(New Xceed.Grid.InsertionRow)
		End If

		Dim detailGridTemplate As Xceed.Grid.DetailGrid
		For Each detailGridTemplate In detailGridTemplates
			Me.AddInsertionRows(detailGridTemplate.FooterRows, detailGridTemplate.DetailGridTemplates)
		Next
	End Sub

	''' <summary>
	''' Removes every InsertionRow from a footer list, not just the first, and then recurses into
	''' nested templates.
	''' </summary>
	Private Sub RemoveInsertionRows(ByVal footerRows As Xceed.Grid.Collections.RowList, ByVal detailGridTemplates As Xceed.Grid.Collections.DetailGridList)
		Dim foundInsertionRow As Boolean
		Dim nRows As Integer
		' The scan restarts after each RemoveAt because removal shifts later indices; the loop
		' ends when a full pass finds nothing or the list is empty.
		Do
			foundInsertionRow = False
			nRows = footerRows.Count
			For i As Integer = 0 To nRows - 1
				If TypeOf footerRows(i) Is Xceed.Grid.InsertionRow Then
					footerRows.RemoveAt(i)
					foundInsertionRow = True
					Exit For
				End If
			Next i
		Loop While foundInsertionRow AndAlso footerRows.Count > 0

		Dim detailGridTemplate As Xceed.Grid.DetailGrid
		For Each detailGridTemplate In detailGridTemplates
			Me.RemoveInsertionRows(detailGridTemplate.FooterRows, detailGridTemplate.DetailGridTemplates)
		Next
	End Sub


	''' <summary>
	''' Has no backing field; it maps directly to the grid's ReadOnly flag, inverted.
	''' </summary>
	<DefaultValue(True)> _
	Public Property AllowEdit() As Boolean
		Get
			Return Not GridControl1.ReadOnly
		End Get
		Set(ByVal value As Boolean)
			GridControl1.ReadOnly = Not value
		End Set
	End Property

	''' <summary>
	''' Only read by the Delete key handler; setting it changes nothing in the grid itself.
	''' </summary>
	Private mAllowRemove As Boolean = True
	<DefaultValue(True)> _
	Public Property AllowRemove() As Boolean
		Get
			Return mAllowRemove
		End Get
		Set(ByVal value As Boolean)
			mAllowRemove = value
		End Set
	End Property

	''' <summary>
	''' Both arrays hold 12 colours indexed by tree depth; public so callers can change them before
	''' data is loaded, because ApplyStylesheet reads them only during LoadDataIntoGrid.
	''' </summary>
	Public TitleRowBackcolors(11) As Color
	Public InsertionRowBackcolors(11) As Color

	''' <summary>
	''' The single DataSet behind the grid; ReadXml fills it, LoadDataIntoGrid binds to it and
	''' WriteXML saves it.
	''' </summary>
	Protected mDataSet As DataSet

	' ReadXml just redirects directly into dataset.
	' After this method is called, you want to either call WriteXML or LoadDataIntoGrid.
	Public Sub ReadXml(ByVal reader As System.Xml.XmlReader, Optional ByVal mode As Data.XmlReadMode = XmlReadMode.InferSchema, Optional ByVal dataMember As String = Nothing)
		' Reads into the existing DataSet and immediately rebuilds the grid; an unknown or empty
		' dataMember falls back to the first table.
		mDataSet.ReadXml(reader, mode)
		LoadDataIntoGrid(dataMember)
	End Sub
	Public Sub ReadXml(ByVal stream As System.IO.Stream, Optional ByVal mode As Data.XmlReadMode = XmlReadMode.InferSchema, Optional ByVal dataMember As String = Nothing)
		mDataSet.ReadXml(stream, mode)
		LoadDataIntoGrid(dataMember)
	End Sub
	Public Sub ReadXml(ByVal reader As System.IO.TextReader, Optional ByVal mode As Data.XmlReadMode = XmlReadMode.InferSchema, Optional ByVal dataMember As String = Nothing, Optional ByVal isQFU As Boolean = False)
		mDataSet.ReadXml(reader, mode)
		LoadDataIntoGrid(dataMember, isQFU)
	End Sub
	Public Sub ReadXml(ByVal filename As String, Optional ByVal mode As Data.XmlReadMode = XmlReadMode.InferSchema, Optional ByVal dataMember As String = Nothing, Optional ByVal isQFU As Boolean = False)
		' Only this overload restructures the data; if ModifyDataSet fails, the grid is not
		' reloaded and the previous grid contents stay on screen.
		mDataSet.ReadXml(filename, mode)
		If ModifyDataSet(mDataSet) Then LoadDataIntoGrid(dataMember, isQFU)
	End Sub

	''' <summary>
	''' Builds a copy of the DataSet in which each listed monitoring child table gets a hidden
	''' MonitoringLocationData_Id, filled from the parent UnitData or StackPipeData row. Relations
	''' keyed on UnitData_Id or StackPipeData_Id are rebuilt on that column. ByRef lets the new
	''' DataSet replace the caller's variable (mDataSet) on success. Returns False after showing a
	''' message when any step throws.
	''' </summary>
	Private Function ModifyDataSet(ByRef ds As DataSet) As Boolean
		Dim actionSuccessful As Boolean = True

		Try
			' Without a StackPipeData table nothing is rebuilt and the DataSet is kept as read,
			' which counts as success.
			If Not ds.Tables.Contains("StackPipeData") Then
				Return actionSuccessful
			End If

			Dim old_dt As DataTable
			Dim old_dr As DataRow
			Dim oldRelation As DataRelation

			Dim new_ds As DataSet
			Dim new_dt As DataTable
			Dim new_dc As DataColumn
			Dim new_dr As DataRow
			Dim newRelation As DataRelation

			Dim tableName As String = ""
			' Maps a UnitData_Id or StackPipeData_Id, as text, to its MonitoringLocationData_Id; a
			' duplicate id makes Add throw, which lands in the Catch.
			Dim unitDataEntries As New Dictionary(Of String, Integer)
			Dim pipeDataEntries As New Dictionary(Of String, Integer)

			If ds.Tables.Contains("UnitData") Then
				old_dt = ds.Tables("UnitData")
				For Each old_dr In old_dt.Rows
					unitDataEntries.Add(old_dr.Item("UnitData_Id").ToString(), CInt(old_dr.Item("MonitoringLocationData_Id")))
				Next
			End If

			old_dt = ds.Tables("StackPipeData")
			For Each old_dr In old_dt.Rows
				pipeDataEntries.Add(old_dr.Item("StackPipeData_Id").ToString(), CInt(old_dr.Item("MonitoringLocationData_Id")))
			Next

			new_ds = New DataSet(ds.DataSetName)

			' Copies each table's columns (name, type, null rule and XML mapping only) and its
			' rows; keys, constraints and relations are not copied, and relations are added later.
			For Each old_dt In ds.Tables
				new_dt = New DataTable(old_dt.TableName)

				For Each old_dc As DataColumn In old_dt.Columns
					new_dc = New DataColumn(old_dc.ColumnName, old_dc.DataType)
					new_dc.AllowDBNull = old_dc.AllowDBNull
					new_dc.ColumnMapping = old_dc.ColumnMapping
					new_dt.Columns.Add(new_dc)
				Next

				For Each old_dr In old_dt.Rows
					new_dr = new_dt.NewRow()
					For i As Integer = 0 To old_dr.Table.Columns.Count - 1
						' Null cells are skipped, so they keep the new row's default, which is
						' DBNull for these plain columns.
						If Not old_dr.IsNull(i) Then
							new_dr(i) = old_dr(i)
						End If
					Next
					new_dt.Rows.Add(new_dr)
				Next

				new_ds.Tables.Add(new_dt)
			Next
			' Marks all copied rows as unchanged, so the copy starts with no pending edits.
			new_ds.AcceptChanges()

			If new_ds.Tables.Contains("UnitData") Then
				new_dt = new_ds.Tables("UnitData")
				' Hidden, nullable id columns with no values, so each of the two parent tables has
				' a column under the other parent's id name.
				new_dc = New DataColumn("StackPipeData_Id", GetType(String))
				new_dc.ColumnMapping = MappingType.Hidden
				new_dc.AllowDBNull = True
				new_dt.Columns.Add(new_dc)
			End If

			If new_ds.Tables.Contains("StackPipeData") Then
				new_dt = new_ds.Tables("StackPipeData")
				new_dc = New DataColumn("UnitData_Id", GetType(String))
				new_dc.ColumnMapping = MappingType.Hidden
				new_dc.AllowDBNull = True
				new_dt.Columns.Add(new_dc)
			End If

			' Steps through the 13 child table names that are linked to a monitoring location;
			' names missing from the DataSet are skipped.
			For i As Integer = 0 To 12
				Select Case i
					Case 0
						tableName = "MonitoringLocationAttribData"
					Case 1
						tableName = "MonitoringMethodData"
					Case 2
						tableName = "MonitoringFormulaData"
					Case 3
						tableName = "MonitoringDefaultData"
					Case 4
						tableName = "MonitoringQualificationData"
					Case 5
						tableName = "MonitoringSystemData"
					Case 6
						tableName = "ComponentData"
					Case 7
						tableName = "MonitoringSpanData"
					Case 8
						tableName = "RectangularDuctWAF"
					Case 9
						tableName = "MonitoringLoadData"
					Case 10
						tableName = "UnitCapacityData"
					Case 11
						tableName = "UnitControlData"
					Case 12
						tableName = "UnitFuelData"
				End Select

				If new_ds.Tables.Contains(tableName) Then
					new_dt = new_ds.Tables(tableName)
					new_dc = New DataColumn("MonitoringLocationData_Id", GetType(Integer))
					new_dc.ColumnMapping = MappingType.Hidden
					new_dt.Columns.Add(new_dc)

					For Each new_dr In new_dt.Rows
						' A row with a StackPipeData_Id takes its location id from the
						' StackPipeData lookup, and any other row uses its UnitData_Id. For
						' example, a row with StackPipeData_Id "5" and a StackPipeData row 5 whose
						' MonitoringLocationData_Id is 2 gets 2. An id with no match throws
						' KeyNotFoundException.
						If new_dr.Table.Columns.Contains("StackPipeData_Id") AndAlso Not new_dr.IsNull("StackPipeData_Id") Then
							new_dr("MonitoringLocationData_Id") = pipeDataEntries(new_dr("StackPipeData_Id").ToString())
						Else
							new_dr("MonitoringLocationData_Id") = unitDataEntries(new_dr("UnitData_Id").ToString())
						End If
					Next
				End If
			Next

			' Turned off before relations are added, so the keys and constraints those relations
			' create are not checked against the copied rows.
			new_ds.EnforceConstraints = False

			For Each oldRelation In ds.Relations
				newRelation = Nothing

				' Only the first column of each relation is examined and copied; relations on
				' other columns are rebuilt one column to one column.
				If oldRelation.ParentColumns(0).ColumnName = "UnitData_Id" OrElse oldRelation.ParentColumns(0).ColumnName = "StackPipeData_Id" Then
					Dim parentColumns As New List(Of DataColumn)
					Dim childColumns As New List(Of DataColumn)

					parentColumns.Add(new_ds.Tables("MonitoringLocationData").Columns("MonitoringLocationData_Id"))
					childColumns.Add(new_ds.Tables(oldRelation.ChildTable.TableName).Columns("MonitoringLocationData_Id"))

					' Relations whose parent is StackPipeData are dropped. Those from UnitData are
					' re-pointed, for example UnitData to UnitFuelData becoming
					' MonitoringLocationData_Id on MonitoringLocationData to
					' MonitoringLocationData_Id on UnitFuelData.
					If oldRelation.ParentTable.TableName <> "StackPipeData" Then
						newRelation = New DataRelation(oldRelation.RelationName, parentColumns.ToArray(), childColumns.ToArray())
					End If
				Else
					newRelation = New DataRelation(oldRelation.RelationName, new_ds.Tables(oldRelation.ParentTable.TableName).Columns(oldRelation.ParentColumns(0).ColumnName), new_ds.Tables(oldRelation.ChildTable.TableName).Columns(oldRelation.ChildColumns(0).ColumnName))
				End If

				If Not newRelation Is Nothing Then
					' Nested is kept so the XML written later has the same element nesting for the
					' remaining relations.
					newRelation.Nested = oldRelation.Nested
					new_ds.Relations.Add(newRelation)
				End If
			Next

			new_ds.AcceptChanges()

			' Replaces the caller's reference only here, after every step has succeeded; on an
			' exception the original DataSet is kept.
			ds = new_ds

		Catch ex As Exception
			MsgBox("Can't setup detail grids. " & ex.Message, MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
			' Acts on the original DataSet, since the new one is discarded on failure.
			ds.RejectChanges()
			actionSuccessful = False
		End Try

		Return actionSuccessful
	End Function

	''' <summary>
	''' Rebuilds the whole grid from mDataSet: picks the master table, adds header and insertion
	''' rows, binds, hides Hidden-mapped columns, builds detail templates and applies colours. Each
	''' exit after BeginInit calls EndInit.
	''' </summary>
	Protected Sub LoadDataIntoGrid(ByVal dataMemberForGrid As String, Optional ByVal isQFU As Boolean = False)

		GridControl1.Clear()

		' With no DataSet or no tables the grid is just left empty.
		If mDataSet Is Nothing OrElse mDataSet.Tables.Count = 0 Then
			Return
		End If

		Dim masterTableName As String = dataMemberForGrid

		' Set default dataMember if necessary.
		If String.IsNullOrEmpty(dataMemberForGrid) OrElse mDataSet.Tables.IndexOf(dataMemberForGrid) < 0 Then
			masterTableName = mDataSet.Tables(0).TableName
		End If

		' Add a row to display the name of the grid.
		GridControl1.BeginInit()
		GridControl1.FixedHeaderRows.Add(New Xceed.Grid.TextRow(masterTableName))
		GridControl1.FixedHeaderRows.Add(New Xceed.Grid.ColumnManagerRow)
		' Uses the AllowAdd flag at load time; changing AllowAdd later goes through
		' AddInsertionRows and RemoveInsertionRows instead.
		If Me.AllowAdd = True Then
			GridControl1.FooterRows.Add(New Xceed.Grid.InsertionRow)
		End If

		Try
			GridControl1.Title = masterTableName
			GridControl1.SetDataBinding(mDataSet, masterTableName)
			' Hidden columns (including the ones ModifyDataSet adds) stay bound but are not shown.
			HideHiddenColumns(Me.GridControl1.Columns, mDataSet.Tables(masterTableName))

		Catch ex As Exception
			MsgBox("Can't select DataTable '" & masterTableName & "'. " & ex.Message, MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
			GridControl1.EndInit()
			Return
		End Try

		Try
			' We need to create the detail grid templates.
			GridControl1.SynchronizeDetailGrids = True
			InitDetailGrids(mDataSet.Tables(masterTableName), GridControl1, Nothing, isQFU)
			GridControl1.UpdateDetailGrids()
			ApplyStylesheet()
		Catch ex As Exception
			MsgBox("Can't setup detail grids. " & ex.Message, MsgBoxStyle.Exclamation, My.Application.Info.ProductName)

			GridControl1.EndInit()
			Return
		End Try

		GridControl1.EndInit()
	End Sub

	' Set default properties that apply to every DataTable.
	Private Sub InitDetailGrids(ByVal masterTable As DataTable, ByVal masterGrid As Xceed.Grid.GridControl, ByVal parentDetailGrid As Xceed.Grid.DetailGrid, Optional ByVal isQFU As Boolean = False)

		For Each r As DataRelation In masterTable.ChildRelations
			' The data member is a path from the DataSet: "Facility.Facility_Unit" at the first
			' level, and at deeper levels the parent detail grid's path plus the relation name,
			' for example "Facility.Facility_Unit.Unit_Fuel".
			Dim parentPropertyPath As String = r.ParentTable.TableName & "." & r.RelationName
			If parentDetailGrid IsNot Nothing Then
				parentPropertyPath = (parentDetailGrid.DataMember & "." & r.RelationName)
			End If

			Dim d As New Xceed.Grid.DetailGrid
			d.SetDataBinding(mDataSet, parentPropertyPath)

			' Add a row to display the name of the grid.
			Dim titleRow As New Xceed.Grid.TextRow(r.ChildTable.TableName)
			titleRow.ShowTreeLine = False
			d.HeaderRows.Add(titleRow)

			' Add a ColumnManagerRow so that we can see the column's header.
			d.HeaderRows.Add(New Xceed.Grid.ColumnManagerRow)

			If Me.AllowAdd = True Then
				' Add a InsertionRow in the FooterRows collection so that we can
				' insert a row.
				d.FooterRows.Add(New Xceed.Grid.InsertionRow)
			End If

			d.Collapsed = True
			d.Title = r.ChildTable.TableName
			d.DataRowTemplate.AutoHeightMode = Xceed.Grid.AutoHeightMode.RowHeight


			' First-level templates attach to the master grid and deeper ones to their parent
			' template; the recursive call passes Nothing for masterGrid, so only one target
			' applies.
			If parentDetailGrid IsNot Nothing Then
				parentDetailGrid.DetailGridTemplates.Add(d)
			ElseIf masterGrid IsNot Nothing Then
				masterGrid.DetailGridTemplates.Add(d)
			End If

			If (isQFU = True) Then
				Me.InitDetailGrids_QFU(d)
			End If

			Me.HideHiddenColumns(d.Columns, r.ChildTable)

			Me.InitDetailGrids(r.ChildTable, Nothing, d)
		Next
	End Sub

	''' <summary>
	''' Hides each grid column whose DataColumn has MappingType.Hidden; the grid column is looked up
	''' by the DataColumn name.
	''' </summary>
	Private Sub HideHiddenColumns(ByVal gridColumns As Xceed.Grid.Collections.ColumnList, ByVal table As DataTable)
		Dim c As DataColumn
		For Each c In table.Columns
			If c.ColumnMapping = MappingType.Hidden Then
				gridColumns(c.ColumnName).Visible = False
			End If
		Next
	End Sub

	' WriteXML just redirects directly into dataset.
	Public Sub WriteXML(ByVal stream As System.IO.Stream, Optional ByVal mode As Data.XmlWriteMode = XmlWriteMode.IgnoreSchema)
		' DataSet.WriteXml leaves out Hidden-mapped columns, so the id columns added by
		' ModifyDataSet are not written; IgnoreSchema writes data without an inline schema.
		mDataSet.WriteXml(stream, mode)
	End Sub
	Public Sub WriteXML(ByVal writer As System.IO.TextWriter, Optional ByVal mode As Data.XmlWriteMode = XmlWriteMode.IgnoreSchema)
		mDataSet.WriteXml(writer, mode)
	End Sub
	Public Sub WriteXML(ByVal writer As System.Xml.XmlWriter, Optional ByVal mode As Data.XmlWriteMode = XmlWriteMode.IgnoreSchema)
		mDataSet.WriteXml(writer, mode)
	End Sub
	Public Sub WriteXML(ByVal filename As String, Optional ByVal mode As Data.XmlWriteMode = XmlWriteMode.IgnoreSchema)
		mDataSet.WriteXml(filename, mode)
	End Sub


	' Expands all detail grids in the GridControl.
	Public Sub Expand()
		Dim dr As Xceed.Grid.DataRow
		For Each dr In GridControl1.DataRows
			Dim dg As Xceed.Grid.DetailGrid
			For Each dg In dr.DetailGrids
				dg.Expand()
			Next dg
		Next dr
	End Sub

	Private Sub GridControl1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles GridControl1.KeyDown
		' Or evaluates both sides; any key other than Delete, or AllowRemove being False, ends the
		' handler.
		If e.KeyData <> Keys.Delete Or Me.AllowRemove = False Then
			Exit Sub
		End If

		' Gets the binding list behind the master grid's data source; a fixed-size list or a
		' source that is not an IBindingList means rows cannot be removed.
		Dim CM As CurrencyManager = CType(IIf(TypeOf Me.GridControl1.BindingContext(Me.GridControl1.DataSource, Me.GridControl1.DataMember) Is CurrencyManager, Me.GridControl1.BindingContext(Me.GridControl1.DataSource, Me.GridControl1.DataMember), Nothing), CurrencyManager)
		Dim IBL As IBindingList = CType(IIf(TypeOf CM.List Is IBindingList, CM.List, Nothing), IBindingList)

		If IBL Is Nothing OrElse IBL.IsFixedSize Then
			Exit Sub
		End If

		Try
			' Walks the selection backwards so removing a row does not shift the indices of the
			' rows still to be visited; non-data rows such as headers are skipped.
			For i As Integer = Me.GridControl1.SelectedRows.Count - 1 To 0 Step -1
				If TypeOf GridControl1.SelectedRows(i) Is Xceed.Grid.DataRow Then
					Me.GridControl1.SelectedRows(i).Remove()
				End If
			Next
		Catch ex As InvalidOperationException
			System.Windows.Forms.MessageBox.Show(ex.Message, "Deletion error")
		End Try

		' Deletion of selected row exposes next row in grid - select it purely for visual deletion effect
		If Me.GridControl1.CurrentRow.CanBeSelected Then
			Me.GridControl1.SelectedRows.Add(Me.GridControl1.CurrentRow)
		End If

	End Sub


	''' <summary>
	''' Builds one stylesheet for the master grid, with bold headers and depth 0 colours, then
	''' reuses it for the detail levels at depth 1 and below.
	''' </summary>
	Private Sub ApplyStylesheet()
		Dim sheet As Xceed.Grid.StyleSheet = New Xceed.Grid.StyleSheet()

		sheet.FixedHeader.BackColor = TitleRowBackcolors(0)
		sheet.FixedHeader.Font = New Font(Me.GridControl1.Font, FontStyle.Bold)

		sheet.GridHeader.BackColor = TitleRowBackcolors(0)
		sheet.GridHeader.Font = New Font(Me.GridControl1.Font, FontStyle.Bold)

		sheet.ColumnManagerRow.Font = New Font(Me.GridControl1.Font, FontStyle.Bold)

		sheet.InsertionRow.BackColor = InsertionRowBackcolors(0)

		GridControl1.ApplyStyleSheet(sheet)

		Me.ApplyStylesheetToDetailGrid(sheet, Me.GridControl1.DetailGridTemplates, 1)
	End Sub

	''' <summary>
	''' Applies the stylesheet to each template at this depth and recurses into nested templates
	''' with depth plus one.
	''' </summary>
	Private Sub ApplyStylesheetToDetailGrid(ByVal sheet As Xceed.Grid.StyleSheet, ByVal grids As Xceed.Grid.Collections.DetailGridList, ByVal treeDepth As Integer)
		'Assign titlerow backcolor
		If treeDepth <= Me.TitleRowBackcolors.Length - 1 Then
			sheet.FixedHeader.BackColor = TitleRowBackcolors(treeDepth)
			sheet.GridHeader.BackColor = TitleRowBackcolors(treeDepth)
		End If

		'Assign insertionrow backcolor
		If treeDepth <= Me.InsertionRowBackcolors.Length - 1 Then
			sheet.InsertionRow.BackColor = InsertionRowBackcolors(treeDepth)
		End If

		' The recursive call below changes the shared sheet, so this level's colours are saved
		' here and restored before each sibling.
		Dim fixedHeaderBackColor As Color = sheet.FixedHeader.BackColor
		Dim gridHeaderBackColor As Color = sheet.GridHeader.BackColor
		Dim insertionRowBackColor As Color = sheet.InsertionRow.BackColor

		For Each detailGrid As Xceed.Grid.DetailGrid In grids
			sheet.FixedHeader.BackColor = fixedHeaderBackColor
			sheet.GridHeader.BackColor = gridHeaderBackColor
			sheet.InsertionRow.BackColor = insertionRowBackColor
			detailGrid.ApplyStyleSheet(sheet)

			'When this detailgrid contains detailgrids, invoke this method recursively
			If detailGrid.DetailGridTemplates.Count > 0 Then
				Me.ApplyStylesheetToDetailGrid(sheet, detailGrid.DetailGridTemplates, treeDepth + 1)
			End If
		Next
	End Sub

	''' <summary>
	''' Only the two detail paths named here get custom columns; every other template is left
	''' unchanged.
	''' </summary>
	Private Sub InitDetailGrids_QFU(ByVal detailGridTemplate As Xceed.Grid.DetailGrid)

		If (detailGridTemplate.DataMember = "Facility.Facility_Unit") Then 'Temporary remedy for deciding which child tables require connect to file explorer window.
			Me.InitDetailGrids_QFU_UnitDetailGrid(detailGridTemplate)

		ElseIf (detailGridTemplate.DataMember = "Facility.Facility_DahsInfo") Then
			Me.InitDetailGrids_QFU_DahsInfoDetailGrid(detailGridTemplate)

		End If
	End Sub

	''' <summary>
	''' Cells are addressed by position in the data row template, so this needs at least three
	''' columns in the bound table; the second column gets a folder browser and the third a file
	''' browser.
	''' </summary>
	Private Sub InitDetailGrids_QFU_UnitDetailGrid(ByVal detailGridTemplate As Xceed.Grid.DetailGrid)
		CType(detailGridTemplate.DataRowTemplate, Xceed.Grid.CellRow).Cells(0).ParentColumn.Width = 60
		CType(detailGridTemplate.DataRowTemplate, Xceed.Grid.CellRow).Cells(1).ParentColumn.Width = 200
		CType(detailGridTemplate.DataRowTemplate, Xceed.Grid.CellRow).Cells(2).ParentColumn.Width = 200
		Me.AddFolderBrowserForCell(CType(detailGridTemplate.DataRowTemplate, Xceed.Grid.CellRow).Cells(1))
		Me.AddFileBrowserForCell(CType(detailGridTemplate.DataRowTemplate, Xceed.Grid.CellRow).Cells(2))

	End Sub

	''' <summary>
	''' Needs at least five columns; the third, fourth and fifth get file browsers.
	''' </summary>
	Private Sub InitDetailGrids_QFU_DahsInfoDetailGrid(ByVal detailGridTemplate As Xceed.Grid.DetailGrid)
		CType(detailGridTemplate.DataRowTemplate, Xceed.Grid.CellRow).Cells(0).ParentColumn.Width = 60
		CType(detailGridTemplate.DataRowTemplate, Xceed.Grid.CellRow).Cells(1).ParentColumn.Width = 60
		CType(detailGridTemplate.DataRowTemplate, Xceed.Grid.CellRow).Cells(2).ParentColumn.Width = 200
		CType(detailGridTemplate.DataRowTemplate, Xceed.Grid.CellRow).Cells(3).ParentColumn.Width = 200
		CType(detailGridTemplate.DataRowTemplate, Xceed.Grid.CellRow).Cells(4).ParentColumn.Width = 200
		Me.AddFileBrowserForCell(CType(detailGridTemplate.DataRowTemplate, Xceed.Grid.CellRow).Cells(2))
		Me.AddFileBrowserForCell(CType(detailGridTemplate.DataRowTemplate, Xceed.Grid.CellRow).Cells(3))
		Me.AddFileBrowserForCell(CType(detailGridTemplate.DataRowTemplate, Xceed.Grid.CellRow).Cells(4))
	End Sub

	''' <summary>
	''' Makes a single-line text box with a "..." side button and uses the same instance for the
	''' editor and the viewer, so the cell shows the button even when not in edit mode.
	''' </summary>
	Private Sub AddFileBrowserForCell(ByVal c As Xceed.Grid.Cell)
		Dim TextBox As New Xceed.Editors.WinTextBox(Xceed.Editors.EnhancedBorderStyle.None)
		TextBox.TextBoxArea.WordWrap = True
		TextBox.TextBoxArea.Multiline = False
		TextBox.TextBoxArea.AcceptsReturn = False
		Dim button As New Xceed.Editors.WinButton("...")
		button.Height = 20
		button.Width = 20
		TextBox.SideButtons.Add(button)

		Dim Editor As New Xceed.Grid.Editors.TextEditor(TextBox)
		Dim Viewer As New Xceed.Grid.Viewers.TextViewer(TextBox)

		' The Click handler is attached only while the editor is active and removed when it
		' deactivates, so one editing session never has more than one Click handler.
		AddHandler Editor.ActivatingControl, AddressOf FilenameEditorManager_ActivatingControl
		AddHandler Editor.DeactivatingControl, AddressOf FilenameEditorManager_DeactivatingControl
		AddHandler Editor.QueryFittedHeight, AddressOf FilenameEditorManager_QueryFittedHeight
		AddHandler Viewer.QueryFittedHeight, AddressOf FilenameViewerManager_QueryFittedHeight
		AddHandler Viewer.QueryFittedWidth, AddressOf FilenameViewerManager_QueryFittedWidth

		c.CellEditorManager = Editor
		c.CellViewerManager = Viewer
	End Sub

	Private Sub FilenameEditorManager_ActivatingControl(ByVal sender As System.Object, ByVal e As Xceed.Grid.Editors.CellEditorEventArgs)
		AddHandler CType(CType(e.Control, Xceed.Editors.WinTextBox).SideButtons(0), Xceed.Editors.WinButton).Click, AddressOf browseForFileButton_Click
	End Sub

	Private Sub FilenameEditorManager_DeactivatingControl(ByVal sender As System.Object, ByVal e As Xceed.Grid.Editors.CellEditorEventArgs)
		RemoveHandler CType(CType(e.Control, Xceed.Editors.WinTextBox).SideButtons(0), Xceed.Editors.WinButton).Click, AddressOf browseForFileButton_Click
	End Sub

	Private Sub FilenameEditorManager_QueryFittedHeight(ByVal sender As System.Object, ByVal e As Xceed.Grid.Editors.QueryEditorFittedHeightEventArgs)
		e.FittedHeight = 20
	End Sub

	Private Sub FilenameViewerManager_QueryFittedHeight(ByVal sender As System.Object, ByVal e As Xceed.Grid.Viewers.QueryViewerFittedHeightEventArgs)
		e.FittedHeight = 20
	End Sub

	Private Sub FilenameViewerManager_QueryFittedWidth(ByVal sender As System.Object, ByVal e As Xceed.Grid.Viewers.QueryViewerFittedWidthEventArgs)
		' Adds the 20-pixel button width to the width the viewer asks for its text.
		e.FittedWidth += 20
	End Sub

	Private Sub browseForFileButton_Click(ByVal sender As Object, ByVal e As EventArgs)
		' The button's parent is the text box it was added to as a side button, so its text can be
		' set from here.
		Dim TextBox As Xceed.Editors.WinTextBox = CType(CType(sender, Xceed.Editors.WinButton).Parent, Xceed.Editors.WinTextBox)

		If Me.OpenFileDialog1.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
			' Only an OK result changes the cell; cancelling leaves the text as it was.
			TextBox.TextBoxArea.Text = Me.OpenFileDialog1.FileName
		End If
	End Sub

	''' <summary>
	''' Same layout as AddFileBrowserForCell, but the button opens the folder dialog instead of the
	''' file dialog.
	''' </summary>
	Private Sub AddFolderBrowserForCell(ByVal c As Xceed.Grid.Cell)

		Dim TextBox As New Xceed.Editors.WinTextBox(Xceed.Editors.EnhancedBorderStyle.None)

		TextBox.TextBoxArea.WordWrap = True
		TextBox.TextBoxArea.Multiline = False
		TextBox.TextBoxArea.AcceptsReturn = False

		Dim button As New Xceed.Editors.WinButton("...")
		button.Height = 20
		button.Width = 20
		TextBox.SideButtons.Add(button)

		Dim Editor As New Xceed.Grid.Editors.TextEditor(TextBox)
		Dim Viewer As New Xceed.Grid.Viewers.TextViewer(TextBox)

		AddHandler Editor.ActivatingControl, AddressOf FoldernameEditorManager_ActivatingControl
		AddHandler Editor.DeactivatingControl, AddressOf FoldernameEditorManager_DeactivatingControl
		AddHandler Editor.QueryFittedHeight, AddressOf FoldernameEditorManager_QueryFittedHeight
		AddHandler Viewer.QueryFittedHeight, AddressOf FoldernameViewerManager_QueryFittedHeight
		AddHandler Viewer.QueryFittedWidth, AddressOf FoldernameViewerManager_QueryFittedWidth

		c.CellEditorManager = Editor
		c.CellViewerManager = Viewer
	End Sub

	''' <summary>
	''' Same attach and detach pairing as the filename editor, with the folder Click handler.
	''' </summary>
	Private Sub FoldernameEditorManager_ActivatingControl(ByVal sender As System.Object, ByVal e As Xceed.Grid.Editors.CellEditorEventArgs)
		AddHandler CType(CType(e.Control, Xceed.Editors.WinTextBox).SideButtons(0), Xceed.Editors.WinButton).Click, AddressOf browseForFolderButton_Click
	End Sub

	Private Sub FoldernameEditorManager_DeactivatingControl(ByVal sender As System.Object, ByVal e As Xceed.Grid.Editors.CellEditorEventArgs)
		RemoveHandler CType(CType(e.Control, Xceed.Editors.WinTextBox).SideButtons(0), Xceed.Editors.WinButton).Click, AddressOf browseForFolderButton_Click
	End Sub

	Private Sub FoldernameEditorManager_QueryFittedHeight(ByVal sender As System.Object, ByVal e As Xceed.Grid.Editors.QueryEditorFittedHeightEventArgs)
		e.FittedHeight = 20
	End Sub

	Private Sub FoldernameViewerManager_QueryFittedHeight(ByVal sender As System.Object, ByVal e As Xceed.Grid.Viewers.QueryViewerFittedHeightEventArgs)
		e.FittedHeight = 20
	End Sub

	Private Sub FoldernameViewerManager_QueryFittedWidth(ByVal sender As System.Object, ByVal e As Xceed.Grid.Viewers.QueryViewerFittedWidthEventArgs)
		' Adds the 20-pixel button width, as for the filename viewer.
		e.FittedWidth += 20
	End Sub

	Private Sub browseForFolderButton_Click(ByVal sender As Object, ByVal e As EventArgs)
		Dim TextBox As Xceed.Editors.WinTextBox = CType(CType(sender, Xceed.Editors.WinButton).Parent, Xceed.Editors.WinTextBox)

		If Me.FolderBrowserDialog1.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
			' Only an OK result writes the chosen folder path into the cell.
			TextBox.TextBoxArea.Text = Me.FolderBrowserDialog1.SelectedPath
		End If
	End Sub

End Class
