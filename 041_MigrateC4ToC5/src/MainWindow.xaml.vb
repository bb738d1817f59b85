' Runs a WPF window that builds SQL migration scripts from .cec, .ceu and .ced source files and
' converts IO settings. For the config and user files, the checked boxes become a list of
' TableImportInfo entries that is passed to ImportCedarConfigSqlScriptCreator.GetScript, and the
' result or any error ends up in MessagesTextBox. For the data file,
' ImportCedarDataSqlScriptCreator.GetScript returns the script into SqlScriptTextBox_DataDB, and
' it can be saved from there. While the data script or the IO conversion runs, a temporary handler
' on MessageRaising.LantarelMessage copies each raised message into MessagesTextBox. The Site ID
' box is shared by every path and flashes while it is empty.
Imports System.IO
Imports System.Text
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports MigrateC4ToC5.ImportCedarDataSqlScriptCreator
Imports System.Collections.Specialized
Imports System.Windows.Media.Animation

''' <summary>
''' Interaction logic for MainWindow.xaml
''' </summary>
Partial Public Class MainWindow
    Inherits Window

    Private Sub IncreaseFontSize_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles IncreaseFontSize.Click
        ' Scaling the window's FontSize rescales every child that inherits it rather than setting
        ' its own; 1.25 here and 0.8 below cancel out, so 12 goes to 15 and back to 12.
        Me.FontSize = Me.FontSize * 1.25
    End Sub

    Private Sub DecreaseFontSize_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles DecreaseFontSize.Click
        Me.FontSize = Me.FontSize * 0.8
    End Sub

    ''' <summary>
    ''' Turns the radio buttons and check boxes into the flag set for the data script, then shows
    ''' the returned script; nothing is written to disk until the Save button is used.
    ''' </summary>
    Private Sub GenerateSqlScriptButton_DataDB_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles GenerateSqlScriptButton_DataDB.Click
        Dim startDate As DateTime? = Nothing
        Dim endDate As DateTime? = Nothing
        Dim shortTermOnly As Boolean
        Dim importCalRange As Boolean
        Dim importAllCals As Boolean

        ' The Site ID is required before anything else, and the message goes into the script box
        ' rather than the messages box.
        If String.IsNullOrEmpty(SiteIdTextBox.Text) Then
            SqlScriptTextBox_DataDB.Text = "-- Site ID is missing."
            Return
        End If

        ' Cleared so that a failure below cannot leave an earlier script showing as if it were
        ' current.
        SqlScriptTextBox_DataDB.Text = ""

        Dim tempDate As DateTime
        ' Both dates are optional: text that does not parse in the current culture leaves the
        ' value as Nothing, and that Nothing is passed on unchanged.
        If Date.TryParse(FromTextBox.Text, tempDate) Then
            startDate = tempDate
        End If

        If Date.TryParse(ToTextBox.Text, tempDate) Then
            endDate = tempDate
        End If

        Dim importLongTermAvg As Boolean = CBool(LongAvgSqlCheckBox.IsChecked)
        Dim importShortTermAvg As Boolean = CBool(ShortAvgSqlCheckBox.IsChecked)

        ' Each import mode sets its own pair of flags: date range from SQL gives shortTermOnly
        ' False with importCalRange True, all from SQL gives True/True, and all from the other
        ' source gives True/False. If no radio button is checked, all three flags keep their
        ' default False.
        If CBool(ImportDateRangeFromSQLRadioButton.IsChecked) Then
            shortTermOnly = False
            importCalRange = True
        ElseIf CBool(ImportAllFromSQLRadioButton.IsChecked) Then
            shortTermOnly = True
            importCalRange = True
        ElseIf CBool(ImportAllFromAccessRadioButton.IsChecked) Then
            shortTermOnly = True
            importCalRange = False
        ElseIf CBool(ImportCalRangeFromAccessRadioButton.IsChecked) Then
            ' The calibration-range mode is the only one that sets importAllCals, and it also
            ' overrides both averaging check boxes to False, whatever the user ticked.
            importAllCals = True
            shortTermOnly = False
            importCalRange = False
            importLongTermAvg = False
            importShortTermAvg = False
        End If

        MessagesTextBox.Text = Nothing
        ' The handler is attached only for this one call, so messages raised during generation are
        ' appended here, and repeated clicks do not stack duplicate handlers once it is removed
        ' below.
        AddHandler MessageRaising.LantarelMessage, AddressOf HandleLantarelMessageDuringScriptGeneration

        ' Arguments are positional, so their order must match GetScript's parameter list exactly;
        ' the Site ID is upper-cased before it is passed.
        SqlScriptTextBox_DataDB.Text = ImportCedarDataSqlScriptCreator.GetScript( _
             DatadbFilenameTextbox.Text, _
             SqlDatabaseNameTextBox.Text, _
             importLongTermAvg, _
             CBool(DailyCalsSqlCheckBox.IsChecked), _
             CBool(CgaLinearitySqlCheckBox.IsChecked), _
             CBool(ExcursionSqlCheckBox.IsChecked), _
             CBool(CemsDowntimeSqlCheckBox.IsChecked), _
             ConfigDBConnStringForC5DI2TextBox.Text, _
             DataDBConnStringForC5DI2TextBox.Text, _
             SqlDatabaseShortTermNameTextBox.Text, _
             importShortTermAvg, _
             startDate, _
             endDate, _
             UCase(SiteIdTextBox.Text), _
             CBool(SqlServer64BitCheckBox.IsChecked), _
             shortTermOnly, _
             importCalRange, _
             TempDBFolderTextBox.Text, _
             DataDBShortTermConnStringForC5DI2TextBox.Text, _
             importAllCals, _
             SqlDatabaseCalibrationNameTextBox.Text, _
             CBool(BackupDatabasesCheckBox.IsChecked), _
             CBool(DeleteExistingDataCheckBox.IsChecked) _
             )

        RemoveHandler MessageRaising.LantarelMessage, AddressOf HandleLantarelMessageDuringScriptGeneration
    End Sub

    ''' <summary>
    ''' Shared by the data-script generation and the IO conversion; each message is appended on its
    ''' own line, so the box accumulates messages until the caller resets it.
    ''' </summary>
    Private Sub HandleLantarelMessageDuringScriptGeneration(sender As Object, e As MessageEventArgs)
        MessagesTextBox.Text &= e.TextAndSeverity & vbCrLf
    End Sub

    Private Sub GenerateSqlScriptButton_ConfigDB_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles GenerateSqlScriptButton_ConfigDB.Click
        GenerateSqlScriptForConfigDB()
    End Sub

    ''' <summary>
    ''' Builds the config-file script: it can first read the Site ID out of the source file, then
    ''' collects one or more TableImportInfo entries per checked box and writes the script text into
    ''' MessagesTextBox.
    ''' </summary>
    Private Sub GenerateSqlScriptForConfigDB()
        Dim sqlFilename As String = Nothing
        Dim sbScript As New StringBuilder

        MessagesTextBox.Text = ""

        ' When this box is checked, the Site ID read from the source file replaces whatever the
        ' user typed, which also stops the empty-box flashing through TextChanged. An empty result
        ' aborts with the returned error message.
        If ConfigDBCheckBox_LoadC5SiteID.IsChecked Then 'change settings from C4 to C5 in the source file
            Dim siteID As String = Nothing
            Dim errorMessage As String = Nothing
            siteID = ImportCedarConfigSqlScriptCreator.LoadC5SiteIDFromC4ConfigDB(ConfigDbFilenameTextbox.Text, errorMessage)
            If String.IsNullOrEmpty(siteID) Then
                MessagesTextBox.Text = "-- " & errorMessage
                Return
            Else
                SiteIdTextBox.Text = siteID
            End If
        End If

        ' SqlScriptTextBox_ConfigDB holds the output filename, not script text; both it and the
        ' Site ID must be non-empty before any script is built.
        If String.IsNullOrEmpty(SiteIdTextBox.Text) Then
            MessagesTextBox.Text = "-- Site ID is missing."
        ElseIf String.IsNullOrEmpty(SqlScriptTextBox_ConfigDB.Text) Then
            MessagesTextBox.Text = "-- Output filename is missing."
            Exit Sub
        Else
            sqlFilename = SqlScriptTextBox_ConfigDB.Text
            Dim success As Boolean

            Try
                ' The wait cursor is set inside the Try so that the Finally block always restores
                ' it.
                Mouse.OverrideCursor = Cursors.Wait

                ' Entries are added in the order of the checks below, and that order is the order
                ' handed to GetScript.
                Dim tables As New List(Of TableImportInfo)

                If ConfigDBCheckBox_IO2Device.IsChecked() Then
                    tables.Add(New TableImportInfo With {.SourceTablename = "IO2Device", .ConfigClass = "C5IODEVICE"})
                End If
                If ConfigDBCheckBox_IO6Device.IsChecked() Then
                    tables.Add(New TableImportInfo With {.SourceTablename = "IO6Device", .ConfigClass = "C6IODEVICE"})
                End If
                If ConfigDBCheckBox_ParameterDefFull.IsChecked() Then
                    ' The full ParameterDef import is the only entry that sets
                    ' ImportParameterDefUsingHelperExe.
                    tables.Add(New TableImportInfo With {.SourceTablename = "ParameterDef", .ConfigClass = "C5PARAMETERDEF",
                                                         .ImportParameterDefUsingHelperExe = True})
                End If
                If ConfigDBCheckBox_ConfigOptionsLookup.IsChecked() Then
                    tables.Add(New TableImportInfo With {.SourceTablename = "~ConfigOptionsLookup~", .ConfigClass = "C5LOOKUP"})
                End If
                If ConfigDBCheckBox_BreezeECMPS.IsChecked() Then
                    tables.Add(New TableImportInfo With {.SourceTablename = "BreezeECMPS", .ConfigClass = "C5BREEZEECMPS"})
                End If
                If ConfigDBCheckBox_IO2Block.IsChecked() Then
                    tables.Add(New TableImportInfo With {.SourceTablename = "IO2Block", .ConfigClass = "C5IOBLOCK"})
                End If
                If ConfigDBCheckBox_IO2Channel.IsChecked() Then
                    tables.Add(New TableImportInfo With {.SourceTablename = "IO2Channel", .ConfigClass = "C5IOCHANNEL"})
                End If
                If ConfigDBCheckBox_IO6Channel.IsChecked() Then
                    ' The four min/max fields are listed as needing custom treatment, while every
                    ' other IO6Channel field is given no special handling here.
                    tables.Add(New TableImportInfo With {.SourceTablename = "IO6Channel", .ConfigClass = "C6IOCHANNEL", .SourceFieldsWithCustomTreatment = New List(Of String)(New String() {"HWMin", "HWMax", "DASMin", "DASMax"})})
                End If
                If ConfigDBCheckBox_OPCDef.IsChecked() Then
                    tables.Add(New TableImportInfo With {.SourceTablename = "OPCDef", .ConfigClass = "C5OPCDEF"})
                End If
                ' The simple ParameterDef entry is added only when the full one is not, so
                ' ParameterDef appears at most once even if both boxes are somehow checked.
                ' IsChecked is nullable, and an If treats a Nothing result as False.
                If ConfigDBCheckBox_ParameterDefSimple.IsChecked And Not ConfigDBCheckBox_ParameterDefFull.IsChecked Then
                    tables.Add(New TableImportInfo With {.SourceTablename = "ParameterDef", .ConfigClass = "C5PARAMETERDEF", .SourceFieldsToIgnore = New List(Of String)(New String() {"CoarseReportInterval", "RelationshipName1*", "IntervalType1*"})})
                End If
                If ConfigDBCheckBox_ProcessAndMonitorCodes.IsChecked Then
                    tables.Add(New TableImportInfo With {.SourceTablename = "ProcessAndMonitorCodes", .ConfigClass = "C5PROCESSANDMONITORCODES", .SourceFieldsToIgnore = New List(Of String)(New String() {"Applicable"})})
                End If
                If ConfigDBCheckBox_ReasonsAndActions.IsChecked Then
                    tables.Add(New TableImportInfo With {.SourceTablename = "ReasonsAndActions", .ConfigClass = "C5REASONSANDACTIONS"})
                End If
                If ConfigDBCheckBox_RptDef2.IsChecked Then
                    ' Checking RptDef2 adds two entries: first a DeleteOnly entry for the cached
                    ' class, then the parent/child import that links RptDef2Items to RptDef2
                    ' through ReportID.
                    tables.Add(New TableImportInfo With {.SourceTablename = "Audit template reports cache", .ConfigClass = "C5RPTDEF2CACHED", .DeleteOnly = True})
                    tables.Add(New TableImportInfo With {.SourceTablename = "RptDef2", .ConfigClass = "C5RPTDEF2", .ChildTablename = "RptDef2Items", .ChildForeignKeyField = "ReportID", .ParentKeyField = "ReportID", .ChildBaseNodeName = "RptDef2Item"})
                End If
                If ConfigDBCheckBox_RptDef2Custom.IsChecked() Then
                    tables.Add(New TableImportInfo With {.SourceTablename = "RptDef2Custom", .ConfigClass = "C5RPTDEF2CUSTOM", .SourceFieldsToIgnore = New List(Of String)(New String() {"CmdLineForPreview", "CmdLineForPrint", "PreviewTimeout", "PrintTimeout"}), .SourceFieldsWithCustomTreatment = New List(Of String)(New String() {"FileExtension", "CmdLineForSaveAs"})})
                End If
                If ConfigDBCheckBox_UIView.IsChecked() Then
                    ' UIView is imported with its UIViewControl children, joined on ViewID, and
                    ' ShowOnStartup is left out.
                    tables.Add(New TableImportInfo With {.SourceTablename = "UIView", .ConfigClass = "C5UIVIEW", .SourceFieldsToIgnore = New List(Of String)(New String() {"ShowOnStartup"}), .ChildTablename = "UIViewControl", .ChildForeignKeyField = "ViewID", .ParentKeyField = "ViewID", .ChildBaseNodeName = "UIViewControl"})
                End If
                If ConfigDBCheckBox_AlbertaER2.IsChecked() Then
                    ' Like RptDef2, this pairs a DeleteOnly entry for the older class with the
                    ' import of the newer table.
                    tables.Add(New TableImportInfo With {.SourceTablename = "Obsolete AlbertaER records", .ConfigClass = "C5ALBERTAER", .DeleteOnly = True})
                    tables.Add(New TableImportInfo With {.SourceTablename = "AlbertaER2", .ConfigClass = "C5ALBERTAER2"})
                End If
                If ConfigDBCheckBox_AlbertaER2Ambient.IsChecked() Then
                    tables.Add(New TableImportInfo With {.SourceTablename = "AlbertaER2Ambient", .ConfigClass = "C5ALBERTAER2AMBIENT"})
                End If
                If ConfigDBCheckBox_NJEEMPR.IsChecked() Then
                    tables.Add(New TableImportInfo With {.SourceTablename = "NJEEMPR", .ConfigClass = "C5NJEEMPR"})
                End If
                If ConfigDBCheckBox_PaDEPEDR.IsChecked() Then
                    tables.Add(New TableImportInfo With {.SourceTablename = "PaDEPEDR", .ConfigClass = "C5PADEPEDR"})
                End If
                If ConfigDBCheckBox_RECLAIM.IsChecked() Then
                    tables.Add(New TableImportInfo With {.SourceTablename = "Reclaim", .ConfigClass = "C5RECLAIM"})
                End If
                If ConfigDBCheckBox_UDAQER.IsChecked() Then
                    tables.Add(New TableImportInfo With {.SourceTablename = "UDAQER", .ConfigClass = "C5UDAQER"})
                End If
                If ConfigDBCheckBox_EADReport.IsChecked() Then
                    tables.Add(New TableImportInfo With {.SourceTablename = "EADReport", .ConfigClass = "C5EADREPORT"})
                End If

                ' The literal "ConfigData" is what separates this call from the user-file one,
                ' which passes "UserConfigData" along with its own source file and database name.
                success = ImportCedarConfigSqlScriptCreator.GetScript(sbScript, _
                        sqlFilename, _
                        UCase(SiteIdTextBox.Text), _
                        ConfigDbFilenameTextbox.Text, _
                        SqlConfigDatabaseNameTextBox.Text, _
                        "ConfigData", _
                        tables,
                        ConfigDBCheckBox_IncludeDeleteAll.IsChecked)
                ' On failure a warning banner is put at the very start of whatever script text was
                ' produced, so it appears above the script.
                If Not success Then
                    sbScript.Insert(0, "-- ERROR. SCRIPT MAY NOT HAVE GENERATED SUCCESSFULLY." & Environment.NewLine & Environment.NewLine)
                End If
            Catch ex As Exception
                MessagesTextBox.Text &= ex.Message & Environment.NewLine
            Finally
                ' This runs even after an exception, so any partial script that was built is still
                ' shown after the exception message.
                MessagesTextBox.Text &= sbScript.ToString()
                Mouse.OverrideCursor = Nothing
            End Try
        End If
    End Sub

    Private Sub ConfigDB_SelectAll_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles ConfigDB_SelectAll.Click
        SetConfigDBCheckboxes(True)
    End Sub

    Private Sub ConfigDB_UnselectAll_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles ConfigDB_UnselectAll.Click
        SetConfigDBCheckboxes(False)
    End Sub

    ''' <summary>
    ''' Sets every config-table box at once. Because Simple is set before Full, Select All ends with
    ''' Full checked: checking Full raises its Checked handler, which clears Simple again.
    ''' </summary>
    Private Sub SetConfigDBCheckboxes(ByVal isChecked As Boolean)
        ConfigDBCheckBox_BreezeECMPS.IsChecked = isChecked
        ConfigDBCheckBox_IO2Block.IsChecked = isChecked
        ConfigDBCheckBox_IO2Channel.IsChecked = isChecked
        ConfigDBCheckBox_IO2Device.IsChecked = isChecked
        ConfigDBCheckBox_IO6Channel.IsChecked = isChecked
        ConfigDBCheckBox_IO6Device.IsChecked = isChecked
        ConfigDBCheckBox_OPCDef.IsChecked = isChecked
        ConfigDBCheckBox_ParameterDefSimple.IsChecked = isChecked
        ConfigDBCheckBox_ParameterDefFull.IsChecked = isChecked
        ConfigDBCheckBox_ProcessAndMonitorCodes.IsChecked = isChecked
        ConfigDBCheckBox_ReasonsAndActions.IsChecked = isChecked
        ConfigDBCheckBox_RptDef2.IsChecked = isChecked
        ConfigDBCheckBox_RptDef2Custom.IsChecked = isChecked
        ConfigDBCheckBox_UIView.IsChecked = isChecked
        ConfigDBCheckBox_ConfigOptionsLookup.IsChecked = isChecked
        ConfigDBCheckBox_AlbertaER2.IsChecked = isChecked
        ConfigDBCheckBox_AlbertaER2Ambient.IsChecked = isChecked
        ConfigDBCheckBox_NJEEMPR.IsChecked = isChecked
        ConfigDBCheckBox_PaDEPEDR.IsChecked = isChecked
        ConfigDBCheckBox_RECLAIM.IsChecked = isChecked
        ConfigDBCheckBox_UDAQER.IsChecked = isChecked
        ConfigDBCheckBox_EADReport.IsChecked = isChecked
    End Sub


    Private Sub GenerateSqlScriptButton_UserDB_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles GenerateSqlScriptButton_UserDB.Click
        GenerateSqlScriptForUserDB()
    End Sub

    ''' <summary>
    ''' Same flow as the config-file script, but for the .ceu source, with a smaller table set and
    ''' the "UserConfigData" target.
    ''' </summary>
    Private Sub GenerateSqlScriptForUserDB()
        Dim sqlFilename As String = Nothing
        Dim sbScript As New StringBuilder

        MessagesTextBox.Text = ""

        If String.IsNullOrEmpty(SiteIdTextBox.Text) Then
            MessagesTextBox.Text = "-- Site ID is missing."
        ElseIf String.IsNullOrEmpty(SqlScriptTextBox_UserDB.Text) Then
            MessagesTextBox.Text = "-- Output filename is missing."
            Exit Sub
        Else
            sqlFilename = SqlScriptTextBox_UserDB.Text
            Dim success As Boolean

            Try
                Mouse.OverrideCursor = Cursors.Wait

                Dim tables As New List(Of TableImportInfo)

                If UserDBCheckBox_AnalyzerConstants.IsChecked() Then
                    tables.Add(New TableImportInfo With {.SourceTablename = "AnalyzerConstants", .ConfigClass = "C5ANALYZERCONSTANTS", _
                                                         .SourceFieldsToIgnore = New List(Of String)(New String() {"IsAPF"})})
                End If
                If UserDBCheckBox_AutoReports2.IsChecked() Then
                    tables.Add(New TableImportInfo With {.SourceTablename = "AutoReports2", .ConfigClass = "C5AUTOREPORTS2", _
                                                         .SourceFieldsToIgnore = New List(Of String)(New String() {"PrinterName", "Action"}), _
                                                         .SourceFieldsWithCustomTreatment = New List(Of String)(New String() {"Targets"})})
                End If
                If UserDBCheckBox_ConstantsLookup.IsChecked() Then
                    ' ConstantsLookup is split across two config classes by a SQL Server filter on
                    ' the first character of ItemName: "Flow" gives LEFT "F", ISNUMERIC 0, so it
                    ' goes to C5LOOKUP, while "5ABC" gives "5", ISNUMERIC 1, so it goes to
                    ' C5LOOKUP-PID.
                    tables.Add(New TableImportInfo With {.SourceTablename = "ConstantsLookup", .ConfigClass = "C5LOOKUP", .SqlWhereClause = "ISNUMERIC(LEFT([ItemName],1))=0"})
                    tables.Add(New TableImportInfo With {.SourceTablename = "ConstantsLookup", .ConfigClass = "C5LOOKUP-PID", .SqlWhereClause = "ISNUMERIC(LEFT([ItemName],1))<>0"})
                End If
                If UserDBCheckBox_ReasonsAndActions.IsChecked() Then
                    tables.Add(New TableImportInfo With {.SourceTablename = "ReasonsAndActions", .ConfigClass = "C5REASONSANDACTIONS"})
                End If
                If UserDBCheckBox_RptDef2.IsChecked() Then
                    tables.Add(New TableImportInfo With {.SourceTablename = "Audit template reports cache", .ConfigClass = "C5RPTDEF2CACHED", .DeleteOnly = True})
                    ' This is the same delete-then-import pair of entries that the config-file
                    ' RptDef2 box adds.
                    tables.Add(New TableImportInfo With {.SourceTablename = "RptDef2", .ConfigClass = "C5RPTDEF2", .ChildTablename = "RptDef2Items", .ChildForeignKeyField = "ReportID", .ParentKeyField = "ReportID", .ChildBaseNodeName = "RptDef2Item"})
                End If

                success = ImportCedarConfigSqlScriptCreator.GetScript(sbScript, _
                        sqlFilename, _
                        UCase(SiteIdTextBox.Text), _
                        UserdbFilenameTextbox.Text, _
                        SqlUserDatabaseNameTextBox.Text, _
                        "UserConfigData", _
                        tables,
                        UserDBCheckBox_IncludeDeleteAll.IsChecked)
                ' As in the config path, the warning banner is put in front of whatever script
                ' text was produced.
                If Not success Then
                    sbScript.Insert(0, "-- ERROR. SCRIPT MAY NOT HAVE GENERATED SUCCESSFULLY." & Environment.NewLine & Environment.NewLine)
                End If
            Catch ex As Exception
                MessagesTextBox.Text &= ex.Message & Environment.NewLine
            Finally
                ' This runs whether or not GetScript threw, so the script text built so far always
                ' reaches the messages box.
                MessagesTextBox.Text &= sbScript.ToString()
                Mouse.OverrideCursor = Nothing
            End Try
        End If
    End Sub

    Private Sub UserDB_UnselectAll_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles UserDB_UnselectAll.Click
        SetUserDBCheckboxes(False)
    End Sub

    Private Sub UserDB_SelectAll_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles UserDB_SelectAll.Click
        SetUserDBCheckboxes(True)
    End Sub

    Private Sub SetUserDBCheckboxes(ByVal isChecked As Boolean)
        UserDBCheckBox_AnalyzerConstants.IsChecked = isChecked
        UserDBCheckBox_AutoReports2.IsChecked = isChecked
        UserDBCheckBox_ConstantsLookup.IsChecked = isChecked
        UserDBCheckBox_ReasonsAndActions.IsChecked = isChecked
        UserDBCheckBox_RptDef2.IsChecked = isChecked
    End Sub

    Private Sub SiteIdTextBox_TextChanged(sender As Object, e As System.Windows.Controls.TextChangedEventArgs) Handles SiteIdTextBox.TextChanged
        FlashSiteIDTextBoxIfNecessary()
    End Sub

    ''' <summary>
    ''' Called on load as well as on TextChanged, because an empty box at startup never raises
    ''' TextChanged. FindResource throws if the storyboard resource is missing.
    ''' </summary>
    Private Sub FlashSiteIDTextBoxIfNecessary()
        If String.IsNullOrEmpty(SiteIdTextBox.Text) Then    'make SiteIdTextBox background flash red if user has not entered a value
            CType(Me.FindResource("SiteIdBackcolorStoryboard"), Storyboard).Begin()
        Else
            CType(Me.FindResource("SiteIdBackcolorStoryboard"), Storyboard).Stop()
        End If
    End Sub

    Private Sub LongAvgSqlCheckBox_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles LongAvgSqlCheckBox.Click
        UpdateSqlDIWrapperLongShortMethodVisibility()
    End Sub

    Private Sub ShortAvgSqlCheckBox_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles ShortAvgSqlCheckBox.Click
        UpdateSqlDIWrapperLongShortMethodVisibility()
    End Sub

    Private Sub DailyCalsSqlCheckBox_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles DailyCalsSqlCheckBox.Click
        UpdateSqlDIWrapperLongShortMethodVisibility()
    End Sub

    ''' <summary>
    ''' The long/short method grid applies to long averages, short averages and daily calibrations,
    ''' so it is shown while any of the three is checked.
    ''' </summary>
    Private Sub UpdateSqlDIWrapperLongShortMethodVisibility()
        If LongAvgSqlCheckBox.IsChecked OrElse ShortAvgSqlCheckBox.IsChecked OrElse DailyCalsSqlCheckBox.IsChecked Then
            LongShortMethodGrid.Visibility = Windows.Visibility.Visible
        Else
            LongShortMethodGrid.Visibility = Windows.Visibility.Collapsed
        End If
    End Sub

    Private Sub ExcursionSqlCheckBox_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles ExcursionSqlCheckBox.Click
        UpdateSqlDIWrapperConnectionStringsVisibility()
    End Sub

    Private Sub CemsDowntimeSqlCheckBox_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles CemsDowntimeSqlCheckBox.Click
        UpdateSqlDIWrapperConnectionStringsVisibility()
    End Sub

    ''' <summary>
    ''' The warning and the extra connection-string fields are shown together and hidden together,
    ''' driven only by the excursion and downtime boxes.
    ''' </summary>
    Private Sub UpdateSqlDIWrapperConnectionStringsVisibility()
        If ExcursionSqlCheckBox.IsChecked OrElse CemsDowntimeSqlCheckBox.IsChecked Then
            OccurrenceImportWarning2.Visibility = Windows.Visibility.Visible
            DIConnectionStringsGrid2.Visibility = Windows.Visibility.Visible
        Else
            OccurrenceImportWarning2.Visibility = Windows.Visibility.Collapsed
            DIConnectionStringsGrid2.Visibility = Windows.Visibility.Collapsed
        End If
    End Sub

    Private Sub BrowseForConfigDB_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles BrowseForConfigDB.Click
        Dim openFileDialogBox As New Microsoft.Win32.OpenFileDialog
        openFileDialogBox.CheckFileExists = True

        ' The dialog opens in the current file's folder when that file or its folder exists;
        ' otherwise the dialog picks its own starting folder.
        If File.Exists(ConfigDbFilenameTextbox.Text) OrElse Directory.Exists(Path.GetDirectoryName(ConfigDbFilenameTextbox.Text)) Then
            openFileDialogBox.InitialDirectory = Path.GetDirectoryName(ConfigDbFilenameTextbox.Text)
        End If

        ' The name is cleared so the dialog does not pre-fill a previous choice; the textbox
        ' changes only if the user confirms.
        openFileDialogBox.FileName = ""
        openFileDialogBox.DefaultExt = ".cec"
        openFileDialogBox.Filter = "Cedar configuration files (.cec)|*.cec|All files|*.*"
        If openFileDialogBox.ShowDialog() = True Then
            ConfigDbFilenameTextbox.Text = openFileDialogBox.FileName
        End If
    End Sub

    Private Sub BrowseForUserDBButton_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles BrowseForUserDBButton.Click
        Dim openFileDialogBox As New Microsoft.Win32.OpenFileDialog
        openFileDialogBox.CheckFileExists = True

        If File.Exists(UserdbFilenameTextbox.Text) OrElse Directory.Exists(Path.GetDirectoryName(UserdbFilenameTextbox.Text)) Then
            openFileDialogBox.InitialDirectory = Path.GetDirectoryName(UserdbFilenameTextbox.Text)
        End If

        openFileDialogBox.FileName = ""
        openFileDialogBox.DefaultExt = ".ceu"
        openFileDialogBox.Filter = "Cedar user settings files (.ceu)|*.ceu|All files|*.*"
        If openFileDialogBox.ShowDialog() = True Then
            UserdbFilenameTextbox.Text = openFileDialogBox.FileName
        End If
    End Sub


    Private Sub BrowseForDataDBButton_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles BrowseForDataDBButton.Click
        Dim openFileDialogBox As New Microsoft.Win32.OpenFileDialog
        openFileDialogBox.CheckFileExists = True

        If File.Exists(DatadbFilenameTextbox.Text) OrElse Directory.Exists(Path.GetDirectoryName(DatadbFilenameTextbox.Text)) Then
            openFileDialogBox.InitialDirectory = Path.GetDirectoryName(DatadbFilenameTextbox.Text)
        End If

        openFileDialogBox.FileName = ""
        openFileDialogBox.DefaultExt = ".ced"
        openFileDialogBox.Filter = "Cedar database files (.ced)|*.ced|All files|*.*"
        If openFileDialogBox.ShowDialog() = True Then
            DatadbFilenameTextbox.Text = openFileDialogBox.FileName
        End If
    End Sub

    ''' <summary>
    ''' Offers a suggested output name built from the Site ID and the checked data types, but only
    ''' when the source data file exists; otherwise the name starts blank.
    ''' </summary>
    Private Sub SaveSqlScriptButton_DataDB_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles SaveSqlScriptButton_DataDB.Click
        Dim saveFileDialog As New Microsoft.Win32.SaveFileDialog
        saveFileDialog.CheckFileExists = False

        If File.Exists(DatadbFilenameTextbox.Text) OrElse Directory.Exists(Path.GetDirectoryName(DatadbFilenameTextbox.Text)) Then
            saveFileDialog.InitialDirectory = Path.GetDirectoryName(DatadbFilenameTextbox.Text)
        End If

        saveFileDialog.FileName = String.Empty

        If File.Exists(DatadbFilenameTextbox.Text) Then
            Dim s As String = ""
            ' Each checked type adds a tag, with "+" between tags: Site ID "ABC" with LongAvg and
            ' Cals checked suggests "ABC DataDB LongAvg+Cals.sql". The Site ID is used as typed,
            ' not upper-cased.
            If LongAvgSqlCheckBox.IsChecked Then
                If Not String.IsNullOrEmpty(s) Then s &= "+"
                s &= "LongAvg"
            End If
            If ShortAvgSqlCheckBox.IsChecked Then
                If Not String.IsNullOrEmpty(s) Then s &= "+"
                s &= "ShortAvg"
            End If
            If DailyCalsSqlCheckBox.IsChecked Then
                If Not String.IsNullOrEmpty(s) Then s &= "+"
                s &= "Cals"
            End If
            If CgaLinearitySqlCheckBox.IsChecked Then
                If Not String.IsNullOrEmpty(s) Then s &= "+"
                s &= "CgaLin"
            End If
            If ExcursionSqlCheckBox.IsChecked Then
                If Not String.IsNullOrEmpty(s) Then s &= "+"
                s &= "Exc"
            End If
            If CemsDowntimeSqlCheckBox.IsChecked Then
                If Not String.IsNullOrEmpty(s) Then s &= "+"
                s &= "Down"
            End If

            saveFileDialog.FileName = String.Format("{0} DataDB {1}.sql", SiteIdTextBox.Text, s)
        End If

        saveFileDialog.DefaultExt = ".sql"
        saveFileDialog.Filter = "SQL scripts (.sql)|*.sql|Text files (.txt)|*.txt|All files|*.*"
        If saveFileDialog.ShowDialog() = True Then
            ' The script saved is whatever is currently in SqlScriptTextBox_DataDB, including any
            ' edits made after generation.
            SaveScriptToFile(SqlScriptTextBox_DataDB.Text, saveFileDialog.FileName)
        End If
    End Sub

    ''' <summary>
    ''' An empty script means nothing has been generated yet, so the user is told to generate first
    ''' and no file is written. File.WriteAllText replaces any existing file.
    ''' </summary>
    Private Sub SaveScriptToFile(script As String, filename As String)
        If String.IsNullOrEmpty(script) Then
            MsgBox("Generate the script first, and then save.", MsgBoxStyle.Information, My.Application.Info.ProductName)
        Else
            Try
                Mouse.OverrideCursor = Cursors.Wait
                File.WriteAllText(filename, script)
            Catch ex As Exception
                MsgBox(String.Format("Error. Could not write to '{0}'. {1}", filename, ex.Message), MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
            Finally
                Mouse.OverrideCursor = Nothing
            End Try
        End If
    End Sub

    'The TextBox control does not support dragging and dropping files on it. Tunneling event to the rescue !
    Private Sub FilenameTextbox_PreviewDragEnter(sender As Object, e As DragEventArgs) Handles UserdbFilenameTextbox.PreviewDragEnter, DatadbFilenameTextbox.PreviewDragEnter, IOSConfigDbFilenameTextbox.PreviewDragEnter, ConfigDbFilenameTextbox.PreviewDragEnter
        ' Only file drops are accepted: the effect becomes Copy for a file list and None for
        ' anything else, such as dragged text.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effects = DragDropEffects.Copy
        Else
            e.Effects = DragDropEffects.None
        End If
    End Sub
    Private Sub FilenameTextbox_PreviewDragOver(sender As Object, e As DragEventArgs) Handles UserdbFilenameTextbox.PreviewDragOver, DatadbFilenameTextbox.PreviewDragOver, IOSConfigDbFilenameTextbox.PreviewDragOver, ConfigDbFilenameTextbox.PreviewDragOver
        ' Marking PreviewDragOver as handled stops the TextBox's own drag handling from rejecting
        ' the file drop before the Drop event is raised.
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Shared by all four filename boxes. Only the first dropped file is used, and the box is
    ''' cleared first, so an empty drop list leaves it empty. Failures such as a failed cast are
    ''' shown in a message box.
    ''' </summary>
    Private Sub FilenameTextbox_Drop(sender As Object, e As DragEventArgs) Handles UserdbFilenameTextbox.Drop, DatadbFilenameTextbox.Drop, IOSConfigDbFilenameTextbox.Drop, ConfigDbFilenameTextbox.Drop
        Dim tb As TextBox
        Dim fdData As DataObject
        Dim files As StringCollection
        Try
            tb = CType(sender, TextBox)
            fdData = CType(e.Data, DataObject)

            If fdData IsNot Nothing AndAlso fdData.ContainsFileDropList() Then
                tb.Text = String.Empty
                files = fdData.GetFileDropList()
                If files.Count >= 1 Then
                    tb.Text = files.Item(0)
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
        End Try
    End Sub

    ''' <summary>
    ''' Resets the messages box, collects LantarelMessage output during the conversion, then appends
    ''' the returned error message, which may be empty.
    ''' </summary>
    Private Sub IOS_Convert_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles IOS_Convert.Click
        MessagesTextBox.Text = Nothing
        AddHandler MessageRaising.LantarelMessage, AddressOf HandleLantarelMessageDuringScriptGeneration
        Dim errorMessage As String = Nothing

        Dim success As Boolean = ConversionRoutinesIOS.ConvertIOS2toIOS6(IOSConfigDbFilenameTextbox.Text, errorMessage)
        MessagesTextBox.Text &= errorMessage

        RemoveHandler MessageRaising.LantarelMessage, AddressOf HandleLantarelMessageDuringScriptGeneration
    End Sub

    Private Sub MainWindow_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        CheckForCedarDBOnCommandLine()
        FlashSiteIDTextBoxIfNecessary()
    End Sub

    ''' <summary>
    ''' Exactly two arguments means the program path plus one file; the extension is upper-cased, so
    ''' ".cec" and ".CEC" both match. Setting a filename box here also fires its TextChanged
    ''' handler, which fills in the output name for .cec and .ceu files.
    ''' </summary>
    Private Sub CheckForCedarDBOnCommandLine()
        'check command line to see if a CEC, CEU, or CED file was passed in
        Dim commandLine() As String = Environment.GetCommandLineArgs
        Dim filename As String
        Dim extension As String
        If commandLine.Length = 2 Then
            filename = commandLine(1)
            If Not String.IsNullOrEmpty(filename) AndAlso Path.HasExtension(filename) Then
                extension = Path.GetExtension(filename)
                If Not String.IsNullOrEmpty(extension) Then
                    Select Case extension.ToUpper()
                        Case ".CEC"
                            ExpanderConfigDB.BringIntoView()
                            ExpanderConfigDB.IsExpanded = True
                            ConfigDbFilenameTextbox.Text = filename
                            ' Focus failures are swallowed so that a startup file argument can
                            ' never stop the window from loading.
                            Try
                                GenerateSqlScriptButton_ConfigDB.Focus()
                            Catch
                            End Try
                        Case ".CEU"
                            ExpanderUserDB.BringIntoView()
                            ExpanderUserDB.IsExpanded = True
                            UserdbFilenameTextbox.Text = filename
                            Try
                                SiteIdTextBox.Focus()
                            Catch
                            End Try
                        Case ".CED"
                            ExpanderDataDB.BringIntoView()
                            ExpanderDataDB.IsExpanded = True
                            DatadbFilenameTextbox.Text = filename
                            Try
                                SiteIdTextBox.Focus()
                            Catch
                            End Try
                    End Select
                End If
            End If
        End If
    End Sub

    Private Sub ConfigDBCheckBox_ParameterDefFull_Checked(winSender As Object, winE As RoutedEventArgs) Handles ConfigDBCheckBox_ParameterDefFull.Checked
        ' Checked can be raised during InitializeComponent when IsChecked is set in markup, before
        ' both fields are assigned, so the handler exits while either field is still Nothing.
        If ConfigDBCheckBox_ParameterDefFull Is Nothing OrElse ConfigDBCheckBox_ParameterDefSimple Is Nothing Then
            Exit Sub
        End If

        ' The two ParameterDef boxes exclude each other: checking one clears the other. Unchecking
        ' does not change the other box, so both may end up unchecked.
        If ConfigDBCheckBox_ParameterDefFull.IsChecked Then
            ConfigDBCheckBox_ParameterDefSimple.IsChecked = False
        End If
    End Sub

    Private Sub ConfigDBCheckBox_ParameterDefSimple_Checked(winSender As Object, winE As RoutedEventArgs) Handles ConfigDBCheckBox_ParameterDefSimple.Checked
        If ConfigDBCheckBox_ParameterDefFull Is Nothing OrElse ConfigDBCheckBox_ParameterDefSimple Is Nothing Then
            Exit Sub
        End If

        If ConfigDBCheckBox_ParameterDefSimple.IsChecked Then
            ConfigDBCheckBox_ParameterDefFull.IsChecked = False
        End If
    End Sub

    Private Sub ConfigDbFilenameTextbox_TextChanged(sender As Object, e As System.Windows.Controls.TextChangedEventArgs) Handles ConfigDbFilenameTextbox.TextChanged
        UpdateOutputFilenameTextbox(ConfigDbFilenameTextbox, SqlScriptTextBox_ConfigDB)
    End Sub

    Private Sub UserdbFilenameTextbox_TextChanged(sender As Object, e As System.Windows.Controls.TextChangedEventArgs) Handles UserdbFilenameTextbox.TextChanged
        UpdateOutputFilenameTextbox(UserdbFilenameTextbox, SqlScriptTextBox_UserDB)
    End Sub

    ''' <summary>
    ''' Derives "&lt;source name&gt;_CONVERT_yyyyMMdd_HHmmss.sql" in the source file's folder, so
    ''' every edit to the source box yields a fresh timestamped name. An empty source clears the
    ''' output box, and a path the Path methods reject leaves the previous output name in place.
    ''' </summary>
    Private Sub UpdateOutputFilenameTextbox(ByVal sourceFileTextbox As TextBox, ByVal outputFileTextbox As TextBox)
        Dim filename As String = sourceFileTextbox.Text
        If String.IsNullOrEmpty(filename) Then
            outputFileTextbox.Text = String.Empty
            Exit Sub
        End If

        Try
            outputFileTextbox.Text = Path.Combine( _
                    Path.GetDirectoryName(filename), _
                    String.Concat(Path.GetFileNameWithoutExtension(filename), "_CONVERT_", DateTime.Now.ToString("yyyyMMdd"), "_", DateTime.Now.ToString("HHmmss"), ".sql"))

        Catch ex As Exception
            'ignore
        End Try
    End Sub

    Private Sub OpenScriptFileButton_ConfigDB_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles OpenScriptFileButton_ConfigDB.Click
        ShellOpenFile(SqlScriptTextBox_ConfigDB.Text)
    End Sub

    Private Sub OpenScriptFileButton_UserDB_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles OpenScriptFileButton_UserDB.Click
        ShellOpenFile(SqlScriptTextBox_UserDB.Text)
    End Sub

    ''' <summary>
    ''' Opens the file through the shell, so the application registered for its extension is used;
    ''' nothing happens for an empty name, and a missing file is reported instead of started.
    ''' </summary>
    Private Sub ShellOpenFile(ByVal filename As String)
        If String.IsNullOrEmpty(filename) Then
            Exit Sub
        End If

        If File.Exists(filename) Then
            Try
                Dim startInfo As New ProcessStartInfo()
                startInfo.UseShellExecute = True
                startInfo.FileName = filename
                Process.Start(startInfo)
            Catch ex As Exception
                MsgBox("Cannot open file. " & ex.Message, MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
            End Try
        Else
            MsgBox("File does not exist.", MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
        End If
    End Sub

    ''' <summary>
    ''' Runs when any of the four import-mode radio buttons becomes checked. The two SQL modes force
    ''' the delete box on but leave it editable; the other two clear and disable it. The Nothing
    ''' check covers calls during window initialization.
    ''' </summary>
    Private Sub EnableDisableDeleteOption() Handles ImportDateRangeFromSQLRadioButton.Checked, ImportAllFromSQLRadioButton.Checked, _
        ImportAllFromAccessRadioButton.Checked, ImportCalRangeFromAccessRadioButton.Checked
        'don't allow import of cal, but leave existing data in place. Force delete existing data
        If Not (DeleteExistingDataCheckBox Is Nothing) Then
            If ImportDateRangeFromSQLRadioButton.IsChecked OrElse ImportAllFromSQLRadioButton.IsChecked Then
                DeleteExistingDataCheckBox.IsChecked = True
                DeleteExistingDataCheckBox.IsEnabled = True
            Else
                DeleteExistingDataCheckBox.IsChecked = False
                DeleteExistingDataCheckBox.IsEnabled = False
            End If
        End If
    End Sub

End Class
