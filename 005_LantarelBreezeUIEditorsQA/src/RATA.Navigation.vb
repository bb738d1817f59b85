' Drives the RATA editor's navigation: each toolbar button carries one data element in its Tag,
' and checking a button picks the panel to show and tells listeners what is now in view. A click
' first validates pending edits, then unchecks every other button and checks the clicked one; that
' check fires the check-state handler, which hides all panels, shows and fills the matching one,
' and raises RATAElementNavigationChanged. The Selected* properties read the checked button's Tag
' and the first selected grid row's Tag, climbing from child grids to parent rows where needed.
' Failures are shown in a message box and also raised through MessageRaising, each with its own
' code.
Imports Lantarel.Common.General
Imports Lantarel.Breeze.UI.Editors.QA.Common

Imports Lantarel.Breeze.XmlQACert
Imports Lantarel.Breeze.XmlMonPlan
Imports System.Windows.Forms
Imports Xceed.Grid

Namespace Lantarel.Breeze.UI.Editors.QA
Partial Public Class RATA
    Inherits System.Windows.Forms.UserControl
    Implements IQATestDataView

#Region " Selection Events "
    ''' <summary>
    ''' Text box that holds a nullable Date as text, written with Format and read back by a general
    ''' date parse.
    ''' </summary>
    Private Class TimeTextBox
        Inherits System.Windows.Forms.TextBox

        Public Format As String

        Public Sub New()
            ' With AutoSize off, the box's height can be set freely instead of following its font.
            AutoSize = False
        End Sub
        Public Sub New(ByVal timeformat As String)
            AutoSize = False
            Format = timeformat
        End Sub
        ''' <summary>
        ''' Reading never uses Format: any text IsDate accepts is converted by CDate under the
        ''' current culture, and any other text, including empty, gives Nothing. Setting Nothing
        ''' clears the text.
        ''' </summary>
        Public Property Time() As Nullable(Of Date)
            Get
                If IsDate(Me.Text) Then
                    Return CDate(Me.Text)
                Else
                    Return Nothing
                End If
            End Get
            Set(ByVal value As Nullable(Of Date))
                If value.HasValue Then
                    Me.Text = value.Value.ToString(Format)
                Else
                    Me.Text = ""
                End If
            End Set
        End Property
    End Class


#Region " Navigation to Parent UI Control for updating other controls "

    ''' <summary>
    ''' Tells listeners which kind of element RATAElement holds; each value pairs with one Tag type
    ''' tested in the check-state handler below.
    ''' </summary>
    Public Enum RATANavigationLevelEnum As Integer
        RATAData
        RATASummaryData
        RATARunData
        TestQualicationData
        PGVPData
    End Enum

    ''' <summary>
    ''' Read-only payload for RATAElementNavigationChanged; all four values are fixed by the Friend
    ''' constructor, so only code in this assembly can build one.
    ''' </summary>
    Public Class RATAElementNaviationArgs
        Inherits EventArgs

        Private mTest As TestSummaryData
        Private mSystem As MonitoringSystemData
        Private mNavLevel As RATANavigationLevelEnum
        ''' <summary>
        ''' Typed as Object because its type follows NavigationLevel: RATAData, RATASummaryData,
        ''' List(Of RATARunData), TestQualificationData or List(Of ProtocolGasData).
        ''' </summary>
        Private mRATAElement As Object

        ReadOnly Property NavigationLevel() As RATANavigationLevelEnum
            Get
                Return mNavLevel
            End Get
        End Property
        ReadOnly Property TestSummaryData() As TestSummaryData
            Get
                Return mTest
            End Get
        End Property
        ReadOnly Property MonitoringSystem() As MonitoringSystemData
            Get
                Return mSystem
            End Get
        End Property
        ReadOnly Property RATAElement() As Object
            Get
                Return mRATAElement
            End Get
        End Property

        Private Sub New()
            'Force use of parameterized constructor.
        End Sub
        Friend Sub New(ByVal lvl As RATANavigationLevelEnum, ByVal test As TestSummaryData, ByVal element As Object, ByVal sys As MonitoringSystemData)
            mTest = test
            mNavLevel = lvl
            mRATAElement = element
            mSystem = sys
        End Sub

    End Class

    Public Delegate Sub RATAElementNavigationChangedEventHandler(ByVal sender As Object, ByVal e As RATAElementNaviationArgs)

    ''' <summary>
    ''' Raised on every panel switch and, for type P systems, on run-grid row changes.
    ''' </summary>
    Public Event RATAElementNavigationChanged As RATAElementNavigationChangedEventHandler

#End Region

#End Region

#Region " Captuare tool strip button clicking "

    ''' <summary>
    ''' Acts only when a button becomes checked, so unchecking the other buttons in the click
    ''' handler redraws nothing. HideDisplays runs first so that only the panel chosen here stays
    ''' visible. If the Tag matches none of the tested types, every panel stays hidden and no event
    ''' is raised.
    ''' </summary>
    Private Sub NavigationNodeCheckState_Changed(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ctrl As ToolStripButton = TryCast(sender, ToolStripButton)
        If ctrl IsNot Nothing AndAlso ctrl.Checked Then
            Try
                HideDisplays()
                If TypeOf ctrl.Tag Is RATAData Then
                    pnlTestOverview.Visible = True
                    DisplayTestSummary(TryCast(ctrl.Tag, RATAData))
                    ' The args take mtsdTestData and mmsdSystem as they stand at this moment, next
                    ' to the Tag that was just displayed.
                    RaiseEvent RATAElementNavigationChanged(Me, New RATAElementNaviationArgs(RATANavigationLevelEnum.RATAData, mtsdTestData, ctrl.Tag, mmsdSystem))
                ElseIf TypeOf ctrl.Tag Is RATASummaryData Then
                    pnlRATASummary.Visible = True
                    DisplayRATASummary(TryCast(ctrl.Tag, RATASummaryData))
                    RaiseEvent RATAElementNavigationChanged(Me, New RATAElementNaviationArgs(RATANavigationLevelEnum.RATASummaryData, mtsdTestData, ctrl.Tag, mmsdSystem))
                ElseIf TypeOf ctrl.Tag Is List(Of RATARunData) Then
                    pnlRunData.Visible = True
                    DisplayRATARunData(TryCast(ctrl.Tag, List(Of RATARunData)))
                    RaiseEvent RATAElementNavigationChanged(Me, New RATAElementNaviationArgs(RATANavigationLevelEnum.RATARunData, mtsdTestData, ctrl.Tag, mmsdSystem))
                ElseIf TypeOf ctrl.Tag Is TestQualificationData Then
                    pnlTestQualificationData.Visible = True
                    DisplayTestQualification(TryCast(ctrl.Tag, TestQualificationData))
                    RaiseEvent RATAElementNavigationChanged(Me, New RATAElementNaviationArgs(RATANavigationLevelEnum.TestQualicationData, mtsdTestData, ctrl.Tag, mmsdSystem))
                ElseIf TypeOf ctrl.Tag Is List(Of ProtocolGasData) Then
                    ' This branch only makes the panel visible and calls no Display method before
                    ' raising the event.
                    pnlPGVPAETB.Visible = True
                    RaiseEvent RATAElementNavigationChanged(Me, New RATAElementNaviationArgs(RATANavigationLevelEnum.PGVPData, mtsdTestData, ctrl.Tag, mmsdSystem))
                End If
            Catch ex As Exception
                MsgBox("Error in processing navigation state change event:  " & ex.Message, MsgBoxStyle.Critical)
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0151", ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Clicking the button that is already checked does nothing. Validation runs only once test
    ''' data is loaded; OrElse skips ValidateCurrentRowEdit when ValidateChildren already failed,
    ''' and either failure leaves the current panel and button selection as they were.
    ''' </summary>
    Private Sub NavigationNodeButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ctrl As ToolStripButton = TryCast(sender, ToolStripButton)
        If ctrl IsNot Nothing AndAlso ctrl.Checked = False Then
            Try
                If mtsdTestData IsNot Nothing Then
                    If ValidateChildren() = False OrElse ValidateCurrentRowEdit() = False Then
                        Exit Sub
                    End If
                End If

                ' Unchecking the others before checking the clicked one keeps at most one button
                ' checked, which ViewedTestSummaryElement relies on when it takes the first
                ' checked button.
                For Each btn As Object In tsNodeNavigation.Items
                    If TypeOf btn Is ToolStripButton AndAlso btn IsNot sender Then
                        Dim tsb As ToolStripButton = DirectCast(btn, ToolStripButton)
                        If tsb.Checked Then
                            tsb.Checked = False
                        End If
                    End If
                Next

                ctrl.Checked = True     'This call will raise the updating method.
            Catch ex As Exception
                MsgBox("Error in processing navigation click event:  " & ex.Message, MsgBoxStyle.Critical)
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0152", ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Does nothing until both a test and a system are loaded. For a type P system, each change of
    ''' the selected run row raises a RATARunData-level event carrying mLoadedRATAList; other system
    ''' types raise nothing.
    ''' </summary>
    Private Sub xceedRunGrid_SelectedRowsChanged(ByVal sender As Object, ByVal e As EventArgs) Handles xceedRunGrid.SelectedRowsChanged
        If mtsdTestData IsNot Nothing AndAlso mmsdSystem IsNot Nothing Then
            Try
                If mmsdSystem.SystemTypeCode = SystemTypeCodeType.P Then     'get the RATA raw data for the stack
                    RaiseEvent RATAElementNavigationChanged(Me, New RATAElementNaviationArgs(RATANavigationLevelEnum.RATARunData, mtsdTestData, mLoadedRATAList, mmsdSystem))
                End If
            Catch ex As Exception
                MsgBox("Error in processing row change event:  " & ex.Message, MsgBoxStyle.Critical)
                MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0153", ex.Message)
            End Try
        End If
    End Sub
#End Region


    ''' <summary>
    ''' Returns the Tag of the first checked toolbar button, or Nothing when no button is checked;
    ''' every Selected* property below uses this to find out which panel is shown.
    ''' </summary>
    Public ReadOnly Property ViewedTestSummaryElement() As Object
        Get
            Dim tsb As ToolStripButton = Nothing
            For Each item As ToolStripItem In tsNodeNavigation.Items
                Dim btn As ToolStripButton = TryCast(item, ToolStripButton)
                If btn IsNot Nothing AndAlso btn.Checked Then
                    tsb = btn
                    Exit For
                End If
            Next
            If tsb IsNot Nothing Then
                Return tsb.Tag
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing unless the run-data panel is shown. Only the first selected row counts. A
    ''' row tagged RATARunData is returned as is; a FlowRATARunData row sits one grid level below
    ''' its run row, so its parent row's Tag is returned; a RATATraverseData row sits two levels
    ''' below, so the code climbs twice.
    ''' </summary>
    Public ReadOnly Property SelectedRATARunDataElement() As XmlQACert.RATARunData
        Get
            ' Parsed as (TypeOf ... Is ...) = False, so this exits whenever the viewed element is
            ' not a run-data list.
            If TypeOf Me.ViewedTestSummaryElement Is List(Of RATARunData) = False Then
                Return Nothing
            End If

            '   6/8/2009 -- the grid that has the RATA data is the RATA raw data, 1 to 9 
            '   Get the selected row of that grid
            Dim rw As Row = Nothing
            If xceedRunGrid.SelectedRows.Count > 0 Then
                rw = xceedRunGrid.SelectedRows(0)
            Else
                Return Nothing
            End If

            Dim dr As Xceed.Grid.DataRow = Nothing

            '   it is possible that a caller will reach this for every run type, even though
            '   the caller does not manipulate every type of run
            If rw.Tag Is Nothing Then
                Return Nothing
            ElseIf TypeOf rw.Tag Is RATARunData Then
                Return CType(rw.Tag, RATARunData)
            ElseIf TypeOf rw.Tag Is FlowRATARunData Then
                '   the selected row had the flow reference data, navitage to the parent RATARunData by
                '   first getting the datarow the flow is represented in
                dr = TryCast(rw, Xceed.Grid.DataRow)
                If dr IsNot Nothing AndAlso dr.ParentGrid IsNot Nothing AndAlso dr.ParentGrid.ParentDataRow IsNot Nothing Then
                    '   we now need to move to the grid that owns that parent datarow
                    Return TryCast(dr.ParentGrid.ParentDataRow.Tag, RATARunData)
                Else
                    Return Nothing
                End If
            ElseIf TypeOf rw.Tag Is RATATraverseData Then
                dr = TryCast(rw, Xceed.Grid.DataRow)
                If dr IsNot Nothing AndAlso dr.ParentGrid IsNot Nothing AndAlso dr.ParentGrid.ParentDataRow IsNot Nothing Then
                    '   the RATATraverseData and FlowRATATraverseData are stored in a child grid for the RATASummaryData
                    dr = dr.ParentGrid.ParentDataRow
                Else
                    dr = Nothing
                End If
                '   at this point we are at the RATASummaryData datarow we need to get the grid hosting the RATASummaryData rows
                If dr IsNot Nothing AndAlso dr.ParentGrid IsNot Nothing AndAlso dr.ParentGrid.ParentDataRow IsNot Nothing Then
                    Return TryCast(dr.ParentGrid.ParentDataRow.Tag, RATARunData)
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Resolves the flow record for whichever run-grid row is selected, reading the first selected
    ''' row only.
    ''' </summary>
    Public ReadOnly Property SelectedFlowRATARunDataElement() As XmlQACert.FlowRATARunData
        Get
            If TypeOf Me.ViewedTestSummaryElement Is List(Of RATARunData) = False Then
                Return Nothing
            End If

            '   6/8/2009 -- the grid that has the RATA data is the RATA raw data, 1 to 9 
            '   Get the selected row of that grid
            Dim rw As Row = Nothing
            If xceedRunGrid.SelectedRows.Count > 0 Then
                rw = xceedRunGrid.SelectedRows(0)
            Else
                Return Nothing
            End If

            Dim dr As Xceed.Grid.DataRow = Nothing
            If rw.Tag Is Nothing Then
                Return Nothing
            ElseIf TypeOf rw.Tag Is FlowRATARunData Then
                '   this was the row selected on the flow grid
                Return TryCast(rw.Tag, FlowRATARunData)
            ElseIf TypeOf rw.Tag Is RATARunData Then
                ' From a run row, returns that run's FlowRATARunData property, which may itself be
                ' Nothing.
                Dim runData As RATARunData = TryCast(rw.Tag, RATARunData)
                If runData Is Nothing Then
                    Return Nothing
                Else
                    Return runData.FlowRATARunData
                End If
            ElseIf TypeOf rw.Tag Is RATATraverseData Then
                '   the selected row was the grid for the FlowRATATraverseData array
                dr = TryCast(rw, Xceed.Grid.DataRow)
                ' One climb up from a traverse row; TryCast gives Nothing when the parent row's
                ' Tag is not a FlowRATARunData.
                If dr IsNot Nothing AndAlso dr.ParentGrid IsNot Nothing AndAlso dr.ParentGrid.ParentDataRow IsNot Nothing Then
                    '   we now need to move to the grid that owns that parent datarow
                    Return TryCast(dr.ParentGrid.ParentDataRow.Tag, FlowRATARunData)
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Unlike the two properties above, this one does no climbing: only a selected row that is
    ''' itself tagged RATATraverseData gives a result.
    ''' </summary>
    Public ReadOnly Property SelectedRATATraverseDataElement() As RATATraverseData
        Get
            If TypeOf Me.ViewedTestSummaryElement Is List(Of RATARunData) = False Then
                Return Nothing
            End If

            '   The are three grids on the rata "Run Data" screen
            '       Reference Method
            '       RATA raw data
            '       RATATraserve and FlowRATATraverse
            Dim rw As Row = Nothing
            If xceedRunGrid.SelectedRows.Count > 0 Then
                rw = xceedRunGrid.SelectedRows(0)
            Else
                Return Nothing
            End If

            If rw.Tag Is Nothing Then
                Return Nothing
            ElseIf TypeOf rw.Tag Is RATATraverseData Then
                '   We are at the grid with RATATraverseData
                Return CType(rw.Tag, RATATraverseData)
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Reads the xgcPGVP grid, and only while the ProtocolGasData list is the viewed element.
    ''' </summary>
    Public ReadOnly Property SelectedPGVPDataElement() As ProtocolGasData
        Get
            If TypeOf Me.ViewedTestSummaryElement Is List(Of ProtocolGasData) = False Then
                Return Nothing
            End If

            Dim rw As Row = Nothing
            If xgcPGVP.SelectedRows.Count > 0 Then
                rw = xgcPGVP.SelectedRows(0)
            Else
                Return Nothing
            End If

            If rw.Tag Is Nothing Then
                Return Nothing
            ElseIf TypeOf rw.Tag Is ProtocolGasData Then
                '   We are a the grid with ProtocolGasData
                Return CType(rw.Tag, ProtocolGasData)
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Gated on the same viewed element as SelectedPGVPDataElement but reads the separate xgcAETB
    ''' grid, so both can return values at the same time.
    ''' </summary>
    Public ReadOnly Property SelectedAETBDataElement() As AirEmissionTestingData
        Get
            If TypeOf Me.ViewedTestSummaryElement Is List(Of ProtocolGasData) = False Then
                Return Nothing
            End If

            Dim rw As Row = Nothing
            If xgcAETB.SelectedRows.Count > 0 Then
                rw = xgcAETB.SelectedRows(0)
            Else
                Return Nothing
            End If

            If rw.Tag Is Nothing Then
                Return Nothing
            ElseIf TypeOf rw.Tag Is AirEmissionTestingData Then
                '   We are a the grid with AirEmissionTestingData
                Return CType(rw.Tag, AirEmissionTestingData)
            Else
                Return Nothing
            End If
        End Get
    End Property


End Class
End Namespace
