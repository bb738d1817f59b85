' A Windows Forms main window that gathers a target Cedar database, an XML filename, per-parameter
' PIDs and factors, and up to three calibration rows, then passes them to a DataLoader.
' GetNewDataLoader fills in only the target-database settings, based on the version radio button.
' LoadData and the two multiplier buttons each build a fresh loader from it and add their own
' fields. Messages from the shared MessageRaising event, and any caught exception, go through
' RaiseMsg into one MessageWindow that Ctrl+M brings forward. Dragging files in fills the XML
' filename box and the Cedar 4 database boxes.
Imports Lantarel.Common.CedarAxBridge
Imports System.IO
Imports Lantarel.Common.General


Public Class frmMain

    ''' <summary>
    ''' Created once with the form and reused by every message call; ShowMsgWindow is what makes it
    ''' visible.
    ''' </summary>
    Private mMsgWindow As New MessageWindow

    Public Sub New()
        InitializeComponent()
        ' The handler is attached after InitializeComponent and is not detached in this class.
        ' Messages can come from any thread, which RaiseMsg handles by marshaling to the UI
        ' thread.
        AddHandler MessageRaising.LantarelMessage, AddressOf LantarelMessageEventHandler
    End Sub


    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Lay the cedar DB panels on top of each other.
        Cedar4Panel.Location = Cedar5Panel.Location
    End Sub


    ''' <summary>
    ''' Accepts only file drops, and only while the box is editable. ANDing with AllowedEffect gives
    ''' None when the drag source does not allow copying.
    ''' </summary>
    Private Sub CedarDB_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles txtC4UserDB.DragEnter, txtC4DataDB.DragEnter, txtC4ConfigDB.DragEnter
        Dim theTextBox As TextBox = CType(sender, TextBox)

        If Not theTextBox.ReadOnly Then
            If e.Data.GetDataPresent(DataFormats.FileDrop, True) Then
                e.Effect = e.AllowedEffect And DragDropEffects.Copy
            End If
        End If
    End Sub

    Private Sub CedarDB_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles txtC4UserDB.DragDrop, txtC4DataDB.DragDrop, txtC4ConfigDB.DragDrop
        Dim theTextBox As TextBox = CType(sender, TextBox)

        If e.Data.GetDataPresent(DataFormats.FileDrop, True) Then
            Dim filePaths() As String = CType(e.Data.GetData(DataFormats.FileDrop, True), String())

            ' A single file goes into whichever box it was dropped on, whatever its extension.
            ' Several files are routed by extension instead: dropping a.cec and b.ceu sets the
            ' config and user boxes, and other extensions are ignored. Later files with the same
            ' extension overwrite earlier ones.
            If filePaths.GetUpperBound(0) = 0 Then
                theTextBox.Text = filePaths(0)
            Else
                Dim extension As String
                Dim index As Integer
                For index = 0 To filePaths.GetUpperBound(0)
                    extension = Path.GetExtension(filePaths(index)).ToLower

                    ' Path.GetExtension includes the dot, so "X.CEC" becomes ".cec" and then
                    ' "cec". A file with no extension gives an empty string, which matches no
                    ' case.
                    If extension.Length > 0 Then extension = extension.Substring(1) 'Strip off the leading dot

                    Select Case extension
                        Case "cec"
                            txtC4ConfigDB.Text = filePaths(index)
                        Case "ced"
                            txtC4DataDB.Text = filePaths(index)
                        Case "ceu"
                            txtC4UserDB.Text = filePaths(index)
                    End Select
                Next
            End If
        End If
    End Sub

    Private Sub txtEDRFile_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles txtFilename.DragEnter
        If Not txtFilename.ReadOnly Then
            If e.Data.GetDataPresent(DataFormats.FileDrop, True) Then
                e.Effect = e.AllowedEffect And DragDropEffects.Copy
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only the first path is used when several files are dropped.
    ''' </summary>
    Private Sub txtEDRFile_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles txtFilename.DragDrop
        ' In the handler, set the TextBox's Text property.
        If e.Data.GetDataPresent(DataFormats.FileDrop, True) Then
            Dim filePaths() As String = CType(e.Data.GetData(DataFormats.FileDrop, True), String())

            txtFilename.Text = filePaths(0)
        End If
    End Sub


    ''' <summary>
    ''' These delegates match the two RaiseMsg overloads, so Invoke can call the same overload again
    ''' on the UI thread.
    ''' </summary>
    Private Delegate Sub RaiseMsgCallback1(ByVal msg As String)
    Private Delegate Sub RaiseMsgCallback2(ByVal msg As String, ByVal textColor As Color)

    Public Sub RaiseMsg(ByVal msg As String)
        ' From a worker thread, Invoke blocks until the UI thread has run this method again; on
        ' that second call InvokeRequired is False and the entry is added.
        If Me.InvokeRequired Then
            Dim d As New RaiseMsgCallback1(AddressOf RaiseMsg)
            Me.Invoke(d, New Object() {msg})
        Else
            If mMsgWindow IsNot Nothing Then
                mMsgWindow.AddEntry(msg)
            End If
        End If
    End Sub

    Public Sub RaiseMsg(ByVal msg As String, ByVal textColor As Color)
        If Me.InvokeRequired Then
            Dim d As New RaiseMsgCallback2(AddressOf RaiseMsg)
            Me.Invoke(d, New Object() {msg, textColor})
        Else
            If mMsgWindow IsNot Nothing Then
                mMsgWindow.AddEntry(msg, textColor)
            End If
        End If
    End Sub

    Public Sub ClearMsgWindow()
        If mMsgWindow IsNot Nothing Then
            mMsgWindow.ClearMessages()
        End If
    End Sub

    ''' <summary>
    ''' BringToFront follows Show so that a window already open behind the form comes to the top.
    ''' </summary>
    Public Sub ShowMsgWindow()
        If mMsgWindow IsNot Nothing Then
            mMsgWindow.Show()
            mMsgWindow.BringToFront()
        End If
    End Sub

    Private Sub LantarelMessageEventHandler(ByVal sender As Object, ByVal e As Lantarel.Common.General.MessageEventArgs)
        With e
            ' Any severity whose value is at or below Error, including Error itself, is shown in
            ' red; all other severities use the default color.
            If .Severity <= SeverityEnum.Error Then
                RaiseMsg(.TextAndSeverity, Color.Red)
            Else
                RaiseMsg(.TextAndSeverity)
            End If
        End With
    End Sub

    Private Sub Main_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Only plain Ctrl+M counts, so Ctrl+Shift+M and Ctrl+Alt+M are ignored. Setting Handled
        ' stops further processing of the key.
        If e.KeyCode = Keys.M AndAlso e.Control AndAlso Not e.Alt AndAlso Not e.Shift Then
            e.Handled = True
            ShowMsgWindow()
        End If
    End Sub

    Private Sub buttonLoadData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonLoadData.Click
        LoadData()
    End Sub

    ''' <summary>
    ''' Sets only the target-database settings: three file paths for Cedar 4, or a site ID and three
    ''' connection strings otherwise. Whenever C4 is not checked, the Cedar 5 branch is taken.
    ''' Callers add the rest.
    ''' </summary>
    Private Function GetNewDataLoader() As DataLoader
        Dim dl As New DataLoader

        If C4RadioButton.Checked Then
            dl.CedarVersionToTarget = DataLoader.CedarTargetVersionEnum.Cedar4
            dl.Cedar4ConfigDB = txtC4ConfigDB.Text
            dl.Cedar4DataDB = txtC4DataDB.Text
            dl.Cedar4UserDB = txtC4UserDB.Text
        Else
            dl.CedarVersionToTarget = DataLoader.CedarTargetVersionEnum.Cedar5
            dl.Cedar5SiteID = txtC5SiteID.Text
            dl.Cedar5ConfigDBConnectionString = txtC5ConfigDBConnection.Text
            dl.Cedar5DataDBConnectionString = txtC5DataDBConnection.Text
            dl.Cedar5DataDBDotNetConnectionString = txtC5DataDBDotNetConnection.Text
        End If

        Return dl
    End Function

    ''' <summary>
    ''' All parsing sits inside the Try, so a CDec or CInt on empty or non-numeric text throws and
    ''' is reported instead of crashing. The Finally clears the wait cursor on both paths.
    ''' </summary>
    Private Sub LoadData()
        Me.UseWaitCursor = True
        Try

        Dim dl As DataLoader = GetNewDataLoader()

        dl.XMLFilename = txtFilename.Text
        dl.USPID = txtUnitID.Text

        ' Each checked parameter gets a label, a PID parsed from its box, and a factor, which is 0
        ' where the form has no factor field. Unchecked parameters keep whatever state the new
        ' loader gave them.
        If chkSO2ppm.Checked Then
            dl.SO2Info.Init("SO2 ppm", PIDFunctions.StrToPID(txtSO2ppmPID.Text, False), 0)
        End If

        If chkNOxppm.Checked Then
            dl.NOxInfo.Init("NOx ppm", PIDFunctions.StrToPID(txtNOxppmPID.Text, False), 0)
        End If

        If chkCO2.Checked Then
            dl.CO2Info.Init("%CO2", PIDFunctions.StrToPID(txtCO2DiluentPID.Text, False), 0)
        End If

        If chkO2Dry.Checked Then
            dl.O2DryInfo.Init("%O2 dry", PIDFunctions.StrToPID(txtO2DryPID.Text, False), 0)
        End If

        If chkO2Wet.Checked Then
            dl.O2WetInfo.Init("%O2 wet", PIDFunctions.StrToPID(txtO2WetPID.Text, False), 0)
        End If

        If chkMoisture.Checked Then
            dl.MoistureInfo.Init("Moisture", PIDFunctions.StrToPID(txtMoisturePID.Text, False), 0)
        End If

        If chkStackFlow.Checked Then
            dl.StackFlowInfo.Init("Stack flow", PIDFunctions.StrToPID(txtStackFlowPID.Text, False), CDec(txtStackFlowFactor.Text))
        End If

        If chkUnitLoad.Checked Then
            dl.UnitLoadInfo.Init("Unit load", PIDFunctions.StrToPID(txtUnitLoadPID.Text, False), 0)
        End If

        If chkUnitOpTime.Checked Then
            dl.UnitOpTimeInfo.Init("Unit op time", PIDFunctions.StrToPID(txtUnitOpTimePID.Text, False), 0)
        End If

        ' ADFuelCode is set before the fuel Init calls because their labels are built from it; for
        ' example, code "NG" gives "NG vol flow".
        dl.ADFuelCode = txtADFuelCode.Text
        If chkADFuelOpTime.Checked Then
            dl.ADFuelOpTimeInfo.Init(String.Format("{0} op time", dl.ADFuelCode), PIDFunctions.StrToPID(txtADFuelOpTimePID.Text, False), 0)
        End If
        If chkADFuelVolFlow.Checked Then
            dl.ADFuelVolFlowInfo.Init(String.Format("{0} vol flow", dl.ADFuelCode), PIDFunctions.StrToPID(txtADFuelVolFlowPID.Text, False), CDec(txtADFuelVolFlowFactor.Text))
        End If
        If chkADFuelMassFlow.Checked Then
            dl.ADFuelMassFlowInfo.Init(String.Format("{0} mass flow", dl.ADFuelCode), PIDFunctions.StrToPID(txtADFuelMassFlowPID.Text, False), CDec(txtADFuelMassFlowFactor.Text))
        End If
        If chkADFuelGCV.Checked Then
            dl.ADFuelGCVInfo.Init(String.Format("{0} GCV", dl.ADFuelCode), PIDFunctions.StrToPID(txtADFuelGCVPID.Text, False), CDec(txtADFuelGCVFactor.Text))
        End If
        If chkADFuelDensity.Checked Then
            dl.ADFuelDensityInfo.Init(String.Format("{0} density", dl.ADFuelCode), PIDFunctions.StrToPID(txtADFuelDensityPID.Text, False), 0)
        End If

        ' isC5 comes from the loader, so it matches the radio choice made in GetNewDataLoader.
        ' Each calibration row always parses its minutes field, so that field must hold an integer
        ' even when targeting Cedar 4, or the load stops in the Catch.
        Dim isC5 As Boolean = dl.CedarVersionToTarget = DataLoader.CedarTargetVersionEnum.Cedar5
        If chkCal1.Checked Then
            dl.CalItems.Add(New DataLoader.OneCalItem(txtCalCID1.Text, txtCalSpan1.Text, CDec(txtCalInstSpan1.Text), CDec(txtCalAllowableDrift1.Text), PIDFunctions.StrToPID(txtCalPIDZero1.Text, False), PIDFunctions.StrToPID(txtCalPIDSpan1.Text, False), CInt(txtC5CalMinutesToAdd1.Text), isC5))
        End If
        If chkCal2.Checked Then
            dl.CalItems.Add(New DataLoader.OneCalItem(txtCalCID2.Text, txtCalSpan2.Text, CDec(txtCalInstSpan2.Text), CDec(txtCalAllowableDrift2.Text), PIDFunctions.StrToPID(txtCalPIDZero2.Text, False), PIDFunctions.StrToPID(txtCalPIDSpan2.Text, False), CInt(txtC5CalMinutesToAdd2.Text), isC5))
        End If
        If chkCal3.Checked Then
            dl.CalItems.Add(New DataLoader.OneCalItem(txtCalCID3.Text, txtCalSpan3.Text, CDec(txtCalInstSpan3.Text), CDec(txtCalAllowableDrift3.Text), PIDFunctions.StrToPID(txtCalPIDZero3.Text, False), PIDFunctions.StrToPID(txtCalPIDSpan3.Text, False), CInt(txtC5CalMinutesToAdd3.Text), isC5))
        End If

        ' Load runs only after every field has been set; any parsing error earlier skips it
        ' entirely.
        dl.Load(True)

        Catch ex As Exception
            ' Shows the window as well as logging, so the failure is visible even if the window
            ' was hidden.
            RaiseMsg(ex.Message, Color.Red)
            ShowMsgWindow()
        Finally
            Me.UseWaitCursor = False
        End Try
    End Sub

    ''' <summary>
    ''' Builds a loader with only the target settings and the volume-flow parameter, then asks it
    ''' for a multiplier. The current factor text must still parse as a decimal first. The box is
    ''' overwritten only when a value comes back.
    ''' </summary>
    Private Sub buttonGetVolFlowUOMFromCedar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonGetVolFlowUOMFromCedar.Click
        Me.UseWaitCursor = True
        Try

        Dim dl As DataLoader = GetNewDataLoader()
        dl.ADFuelCode = txtADFuelCode.Text
        dl.ADFuelVolFlowInfo.Init(String.Format("{0} vol flow", dl.ADFuelCode), PIDFunctions.StrToPID(txtADFuelVolFlowPID.Text, False), CDec(txtADFuelVolFlowFactor.Text))
        Dim volFlowMultiplier As Nullable(Of Decimal) = dl.FindGasFlowMultiplier(True)
        If volFlowMultiplier.HasValue Then
            txtADFuelVolFlowFactor.Text = volFlowMultiplier.ToString
        End If

        Catch ex As Exception
            RaiseMsg(ex.Message, Color.Red)
            ShowMsgWindow()
        Finally
            Me.UseWaitCursor = False
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the volume-flow button, but for GCV; the factor box is left unchanged when
    ''' no multiplier is returned.
    ''' </summary>
    Private Sub buttonGetGCVUOMFromCedar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonGetGCVUOMFromCedar.Click
        Me.UseWaitCursor = True
        Try

        Dim dl As DataLoader = GetNewDataLoader()
        dl.ADFuelCode = txtADFuelCode.Text
        dl.ADFuelGCVInfo.Init(String.Format("{0} GCV", dl.ADFuelCode), PIDFunctions.StrToPID(txtADFuelGCVPID.Text, False), CDec(txtADFuelGCVFactor.Text))
        Dim gcvMultiplier As Nullable(Of Decimal) = dl.FindGCVMultiplier(True)
        If gcvMultiplier.HasValue Then
            txtADFuelGCVFactor.Text = gcvMultiplier.ToString
        End If

        Catch ex As Exception
            RaiseMsg(ex.Message, Color.Red)
            ShowMsgWindow()
        Finally
            Me.UseWaitCursor = False
        End Try
    End Sub

    ''' <summary>
    ''' Switching versions fires CheckedChanged on both buttons. Each call sets both panels from the
    ''' current state, so the result is the same whichever fires first. Because the panels share one
    ''' location from Load, only the selected version's fields are visible.
    ''' </summary>
    Private Sub CedarVersionRadioButtons_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles C4RadioButton.CheckedChanged, C5RadioButton.CheckedChanged
        Cedar4Panel.Visible = C4RadioButton.Checked
        Cedar5Panel.Visible = C5RadioButton.Checked
    End Sub
End Class
