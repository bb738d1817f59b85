' Drives an automatic run that produces an XML emissions file. Run reads its options from
' AutoGenEMOptions and loads the facility configuration named in settings. It then settles on a
' quarter, facility and unit, either through SelectQFUDialog or by looking the command-line values
' up in that configuration. GetQFU turns the chosen configuration entries into a UserQFU, which
' feeds both the optional copy of an existing file and the AutoGenEMUI form that does the
' generation. A single goodSoFar flag carries success through the steps, so each step runs only if
' every earlier one passed. Failures are shown in message boxes rather than raised.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Windows.Forms
Imports Lantarel.Common.General
Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.OfficialData.FileScanner


Namespace Lantarel.Breeze.UI
Public Class AutoGenEM

    ''' <summary>
    ''' Private, so the class is used only through its shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns False only when the command line has no /autoEM argument. Every other path returns
    ''' True, including failures shown by message box and exceptions caught below.
    ''' autogenProgressForm is set to the started AutoGenEMUI form only when generation starts;
    ''' otherwise it keeps whatever the caller passed in.
    ''' </summary>
    Public Shared Function Run(ByRef autogenProgressForm As Form) As Boolean
        Try
            Dim goodSoFar As Boolean = True

            ' Nothing here means this is not an automatic-generation run, so nothing else happens,
            ' not even the splash screen.
            Dim opts As AutoGenEMOptions = AutoGenEMOptions.CreateNewFromCmdLine
            If opts Is Nothing Then Return False

            If Constants.IsSplashScreenDeniedOnCmdLine() = False Then
                SplashScreenFunctions.ShowSplashScreen(5000)
            End If

            ' The facility file path must be set and the file must exist before it is parsed
            ' below; either failure stops every later step through goodSoFar.
            If String.IsNullOrEmpty(My.Settings.FacilityFile) Then
                PopupErrorMsgBox("No facility and unit information has been configured. Can't generate XML emissions file. [BUI-0051]")
                goodSoFar = False
            ElseIf IO.File.Exists(My.Settings.FacilityFile) = False Then
                PopupErrorMsgBox(String.Format("Can't find facility configuration file '{0}'. Can't generate XML emissions file. [BUI-0052]", My.Settings.FacilityFile))
                goodSoFar = False
            End If


            ' We want to do the entire user QFU selection ourselves, so we need a persisted 
            ' QFU object.
            Dim configWrapper As New BreezeConfigWrapper
            If goodSoFar = True Then
                If configWrapper.ReadFromFile(My.Settings.FacilityFile, True) = False Then
                    PopupErrorMsgBox(String.Format("Can't load facility configuration file '{0}'. Can't generate XML emissions file. [BUI-0053]", My.Settings.FacilityFile))
                    goodSoFar = False
                End If
            End If

            ' We have four scenarios here:
            '   1. Ask the user for quarter, facility, and unit.
            '   2. Ask the user for quarter and facility.
            '   3. Ask the user for quarter and unit.
            '   4. Ask the user for just the quarter.
            '
            ' The spot this code has to bail out is variable. If the user elects to use the file copy 
            ' instead of generating a new file then we want to bail out after user QFU processing.
            Dim inputQFU As UserQFU = Nothing
            ' The dialog opens if any of quarter, ORIS or unit is missing or out of range on the
            ' command line.
            If goodSoFar = True AndAlso (opts.AskUserForQuarter = True OrElse opts.AskUserForORIS = True OrElse opts.AskUserForUSPID = True) Then
                ' Copying is turned off whenever the user is asked, so an existing file is copied
                ' only for a fully specified command line.
                opts.FileCopyOption = False

                Dim qfuDlg As New SelectQFUDialog
                Dim dt As Date = Nothing
                ' dt stays at the Date default unless a year and a quarter from 1 to 4 were given;
                ' for example, /y=2021 /q=3 preselects the value of FirstDateInQuarter for 2021
                ' quarter 3.
                If opts.Year > 0 AndAlso opts.Quarter >= 1 AndAlso opts.Quarter <= 4 Then dt = opts.FirstDateInQuarter
                qfuDlg.SetQFU(dt, opts.ORIS.GetValueOrDefault, opts.USPID)
                qfuDlg.AllowEditListButton = False
                qfuDlg.AllowQuarterSelection = opts.AskUserForQuarter
                qfuDlg.AllowFacilitySelection = opts.AskUserForORIS
                ' Unit selection is also opened whenever the facility is asked for, so choosing a
                ' facility always comes with choosing a unit.
                qfuDlg.AllowUnitSelection = (opts.AskUserForUSPID OrElse opts.AskUserForORIS)

                If qfuDlg.ShowDialog() = DialogResult.Cancel Then
                    goodSoFar = False
                Else
                    inputQFU = qfuDlg.SelectedQFU
                    If inputQFU Is Nothing Then
                        goodSoFar = False
                    Else
                        ' Only the fields the dialog let the user change are written back into
                        ' opts. QuarterInput is set before YearInput, and because the dialog's
                        ' quarter is positive it does not trigger the relative-quarter shift that
                        ' would overwrite Year. Filename and the copy search read the Year and
                        ' Quarter derived here.
                        If qfuDlg.AllowQuarterSelection Then
                            opts.QuarterInput = CalendarRoutines.GetQuarterNumber(inputQFU.FirstDateInQuarter)
                            opts.YearInput = inputQFU.FirstDateInQuarter.Year
                        End If
                        If qfuDlg.AllowFacilitySelection Then
                            opts.ORIS = inputQFU.ORIS
                        End If
                        If qfuDlg.AllowUnitSelection Then
                            opts.USPID = inputQFU.UnitID
                        End If
                    End If
                End If
                ' Disposed on both branches, whether the user cancelled or made a choice.
                qfuDlg.Dispose()
                qfuDlg = Nothing
            End If


            ' inputQFU is still Nothing here only when no dialog was shown. opts then holds an
            ' ORIS from 1 to 999999, a unit ID of 1 to 6 characters and a valid year and quarter,
            ' so FirstDateInQuarter can build its date.
            If goodSoFar = True AndAlso inputQFU Is Nothing Then
                ' Verify the specified facility
                Dim facility As BreezeConfigFacility = configWrapper.FindFacility(opts.ORIS.GetValueOrDefault)
                If facility Is Nothing Then
                    PopupErrorMsgBox(String.Format("Can't find ORIS '{1}' in facility configuration file '{0}'. Can't generate XML emissions file. [BUI-0054]", My.Settings.FacilityFile, opts.ORIS))
                    goodSoFar = False
                Else

                    ' Verify the specified DAHS config
                    Dim dahsInfo As BreezeConfigFacilityDahsInfo = facility.FindDahsInfo(opts.FirstDateInQuarter)
                    ' A missing DAHS entry clears goodSoFar but does not skip the unit check, so
                    ' both errors can be shown in one run.
                    If dahsInfo Is Nothing Then
                        PopupErrorMsgBox(String.Format("Can't find DAHS info for {2}q{3} for ORIS '{1}' in facility configuration file '{0}'. Can't generate XML emissions file. [BUI-0055]", My.Settings.FacilityFile, opts.ORIS, opts.Year, opts.Quarter))
                        goodSoFar = False
                    End If

                    ' Verify the specified unit
                    Dim unit As BreezeConfigFacilityUnit = Nothing
                    ' Matching ignores case and has no early exit, so if several units share an ID
                    ' the last one is used.
                    For Each aUnit As BreezeConfigFacilityUnit In facility.Units
                        If String.Compare(aUnit.UnitID, opts.USPID, True) = 0 Then
                            unit = aUnit
                        End If
                    Next
                    If unit Is Nothing Then
                        PopupErrorMsgBox(String.Format("Can't find unit '{2}' for ORIS '{1}' in facility configuration file '{0}'. Can't generate XML emissions file. [BUI-0056]", My.Settings.FacilityFile, opts.ORIS, opts.USPID))
                        goodSoFar = False
                    End If

                    ' Set up the inputQFU
                    If goodSoFar = True Then
                        ' GetQFU shows its own error and returns Nothing on failure.
                        inputQFU = GetQFU(opts.FirstDateInQuarter, facility, unit, dahsInfo)
                        If inputQFU Is Nothing Then goodSoFar = False
                    End If

                End If
            End If

            ' If the user has specified the file copy option and we found an existing file then don't generate a new EM file.
            Dim foundExistingFile As Boolean = False
            ' Whenever goodSoFar is still True here, inputQFU is set. FileCopyOption can only be
            ' True when no dialog was shown.
            If goodSoFar = True AndAlso
                opts.FileCopyOption = True Then
                ' The official data folder is searched first, and the candidates folder only when
                ' no matching file was copied from it. Filename is evaluated for each call, so a
                ' {GENDATETIME} token can yield different names in the two calls.
                If FindAndCopyExistingEmFile(inputQFU.OfficialDataFolder(),
                                      opts.ORIS.GetValueOrDefault,
                                      opts.USPID,
                                      opts.Year,
                                      opts.Quarter,
                                      opts.Filename(),
                                      opts.StripXmlComments) = True Then
                    foundExistingFile = True
                ElseIf FindAndCopyExistingEmFile(inputQFU.CandidatesFolder(),
                                          opts.ORIS.GetValueOrDefault,
                                          opts.USPID,
                                          opts.Year,
                                          opts.Quarter,
                                          opts.Filename(),
                                          opts.StripXmlComments) = True Then
                    foundExistingFile = True
                End If
            End If

            ' Hidden before the generation form appears; the Finally block hides it again for the
            ' early-return and exception paths.
            SplashScreenFunctions.HideSplashScreen()

            ' Go for it
            If goodSoFar = True AndAlso foundExistingFile = False Then
                ' Generation starts only when every check passed and no existing file was copied.
                Dim autogenGUI As New AutoGenEMUI
                autogenGUI.Setup(inputQFU, opts.Filename, opts.StripXmlComments)
                autogenGUI.Show()
                autogenGUI.Start()
                ' Hands the running form back to the caller through the ByRef parameter.
                autogenProgressForm = autogenGUI
            End If

        Catch ex As Exception
            ' Any exception is shown as a message and not rethrown, so the function still returns
            ' True after the Finally block.
            PopupErrorMsgBox(ex.Message & " [BUI-0057]")
        Finally
            SplashScreenFunctions.HideSplashScreen()
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Shows an error and returns Nothing if any part of the configuration cannot be read into the
    ''' QFU. SelectQFUDialog builds its QFU here too.
    ''' </summary>
    Friend Shared Function GetQFU(ByVal firstDateInQtr As Date, ByVal facility As BreezeConfigFacility, ByVal unit As BreezeConfigFacilityUnit, ByVal dahsInfo As BreezeConfigFacilityDahsInfo) As UserQFU
        Dim result As New UserQFU
        Try
            result.FirstDateInQuarter = firstDateInQtr
            ' CInt throws if the ORIS value cannot be converted; the Catch below turns that into
            ' an error message and a Nothing result.
            result.ORIS = CInt(facility.ORIS)
            result.FacilityName = facility.FacilityName
            result.UnitID = unit.UnitID
            result.UnitFolder = unit.UnitFolder
            result.MonPlanFileFromUser = unit.UnitMonPlanFile
            result.SubpartTTTTVisible = unit.IsSubpartTTTTEnabled

            ' Each list on the QFU receives each configuration item's Clone2 result rather than
            ' the item itself.
            For Each aUsagePeriod As BreezeConfigFacilityUnitLKAnalyzerUsagePeriod In (unit.LikeKindAnalyzerUsage)
                result.LKAnalyzerUsagePeriods.Add(aUsagePeriod.Clone2)
            Next

            For Each aPeriod As BreezeConfigFacilityUnitDataImportOverridePeriod In (unit.DataImportOverridePeriods)
                result.DataImportOverridePeriods.Add(aPeriod.Clone2)
            Next

            For Each aTTTTUnit As BreezeConfigSubpartTTTTUnit In (unit.SubpartTTTTUnits)
                result.SubpartTTTTUnits.Add(aTTTTUnit.Clone2)
            Next

            result.ConfigDB = dahsInfo.CedarConfigDB
            result.DataDB = dahsInfo.CedarDataDB
            result.UserDB = dahsInfo.CedarUserDB

            ' Without CeDAR 4 database names the data is CeDAR 5's: the site and connections of its
            ' first DAHS (Cedar5.INI).
            If Not result.AccessDBFileDefined Then
                ' Using disposes the wrapper even when its setup fails. If SetupIsOK is False, the
                ' four SQL fields are left unset and the QFU is still returned.
                Using dw As New Common.CedarAxBridge.DIWrapper(0, My.Application.Info.ProductName, Common.CedarAxBridge.COMWrapperVersion.Cedar5Wrapper)
                    If dw.SetupIsOK Then
                        result.SQLSiteID = dw.SelectedDahs_SiteID
                        result.SQLConfigConnection = dw.SelectedDahs_ConfigConnection
                        result.SQLDataConnection = dw.SelectedDahs_DataConnection
                        result.SQLShortTermDataConnection = dw.SelectedDahs_DataShortTermConnection
                    End If
                End Using
            End If

            Return result
        Catch ex As Exception
            PopupErrorMsgBox("Can't load quarter/facility/unit. " & ex.Message & " [BUI-0048]")
            ' Callers treat Nothing as failure; Run stops generation on it.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Looks for an existing EM file with the given year/quarter and copies it to the new destination file.
    ''' </summary>
    Private Shared Function FindAndCopyExistingEmFile(ByVal folderName As String, ByVal oris As Integer, ByVal uspid As String, ByVal year As Integer, ByVal quarter As Integer, ByVal destFilename As String, ByVal stripXmlComments As Boolean) As Boolean
        ' A Nothing scan result counts as no match.
        Dim results As IList(Of FileScanResults) = Lantarel.Breeze.OfficialData.FileScanner.ScanFolder(folderName, False)
        If results Is Nothing Then Return False

        Dim copyList As New List(Of FileScanResults)
        For Each f As FileScanResults In results
            ' A file is kept only if it is emissions data for the same year, quarter and ORIS and
            ' lists the requested unit. A missing EmYear or EmQuarter reads as 0, which never
            ' equals what Run passes here, since copying happens only with a year from 2000 to
            ' 2099 and a quarter from 1 to 4.
            If f.FileType <> ScannedFileType.EMData Then Continue For
            If f.EmYear.GetValueOrDefault <> year Then Continue For
            If f.EmQuarter.GetValueOrDefault <> quarter Then Continue For
            If f.Oris <> oris Then Continue For
            If f.USPIDs.Contains(uspid) = False Then Continue For
            copyList.Add(f)
        Next

        If copyList.Count = 0 Then Return False

        Dim filenameToUse As String = Nothing
        ' With several matches, the most recently written file wins. Because the test is >=, a tie
        ' goes to the file later in the scan order: two files written at the same instant resolve
        ' to the second.
        If copyList.Count = 1 Then
            filenameToUse = copyList(0).Filename
        Else
            ' An exception while reading write times is ignored. filenameToUse keeps the newest
            ' file found before it, or stays Nothing, which makes the function return False below.
            Try
                Dim lastWriteUtc As Date = Date.MinValue
                For Each f As FileScanResults In copyList
                    Dim curLastWriteUtc As Date = IO.File.GetLastWriteTimeUtc(f.Filename)
                    If curLastWriteUtc >= lastWriteUtc Then
                        lastWriteUtc = curLastWriteUtc
                        filenameToUse = f.Filename
                    End If
                Next
            Catch ex As Exception
            End Try
        End If

        If String.IsNullOrEmpty(filenameToUse) Then Return False

        Try
            ' An existing destination file is overwritten. Comments are stripped from the copy
            ' only, never from the source file.
            IO.File.Copy(filenameToUse, destFilename, True)
            If stripXmlComments Then
                StringRoutines.RemoveXmlCommentsFromFile(destFilename)
            End If
            Return True
        Catch ex As Exception
            PopupErrorMsgBox(String.Format("Can't copy '{0}' to '{1}'. {2} [BUI-0049]", filenameToUse, destFilename, ex.Message))
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Every error in this class goes through this call, which passes no owner form and uses the
    ''' product name as the title.
    ''' </summary>
    Private Shared Sub PopupErrorMsgBox(ByVal msg As String)
        MsgBoxMethods.MsgBoxTimeout(CType(Nothing, Form), msg, MsgBoxStyle.Critical, My.Application.Info.ProductName, 30000, MsgBoxResult.Ok)
    End Sub


End Class
End Namespace
