' Runs as a console program that fills a PDF form template with report data and saves the result
' as a new PDF. Main loads the Aspose.Pdf license and parses the command line into module fields.
' It then runs DeSerializeFormConfig, LoadData and WriteToPDF in that order, and a failed step
' makes the later ones be skipped. The XML configuration read first supplies both the settings
' that LoadData passes to the data object and the tag names that WriteToPDF matches against the
' template's field names. Success is carried as a Boolean through each step and reported through
' the process exit code, with progress and problem text written to standard error.
Imports System.IO
Imports Lantarel.Common.General

Module CR_Main

    ''' <summary>
    ''' The numeric values become the process exit code and match the list printed by DisplayHelp,
    ''' so callers can tell a handled failure (1) from an unexpected exception (2).
    ''' </summary>
    Public Enum CRExitCode
        Success = 0
        Failure = 1
        Exception = 2
    End Enum

#Region "Constants - Command line arguments"

    ''' <summary>
    ''' Flags without a value are compared whole in ParseCommandLine's Select Case, while the value
    ''' flags (start, end, config, template, report, DAHSID) are matched as prefixes of an argument
    ''' in the form "/name=value".
    ''' </summary>
    Public Const cstrCommandLineArgs_Log As String = "/log"
    Public Const cstrCommandLineArgs_Verbose As String = "/verbose"
    Public Const cstrCommandLineArgs_PauseWhenDone As String = "/pause"
    Public Const cstrCommandLineArgs_Start As String = "/start"
    Public Const cstrCommandLineArgs_End As String = "/end"
    Public Const cstrCommandLineArgs_Config As String = "/config"
    Public Const cstrCommandLineArgs_Template As String = "/template"
    Public Const cstrCommandLineArgs_Report As String = "/report"
    Public Const cstrCommandLineArgs_Help As String = "/?"
    Public Const cstrCommandLineArgs_ExcludableEmmissions As String = "/exc"
    Public Const cstrCommandLineArgs_DAHSID As String = "/DAHSID"

#End Region

#Region "Fields"

    ''' <summary>
    ''' When /start or /end is not given, these keep the default Date value, so both are equal and
    ''' the start-after-end check passes.
    ''' </summary>
    Private mStart As Date
    Private mEnd As Date
    Private mXmlConfig As String
    Private mPdfTemplate As String
    Private mPdfOutputReport As String
    Private mVerboseMsgsEnabled As Boolean
    Private mPauseWhenDone As Boolean
    Private mExcludeExcludables As Boolean
    ''' <summary>
    ''' Stays 0 unless /DAHSID is given, and is passed to the data object's Setup as given.
    ''' </summary>
    Private mDAHSID As Integer

    ''' <summary>
    ''' mConfig is replaced by the object read in DeSerializeFormConfig, so this initial instance
    ''' only matters if deserialization fails and is never used afterwards.
    ''' </summary>
    Dim mConfig As New XDP_Config
    Dim mData As New XDP_Data

#End Region


    <STAThread()> _
        Sub Main()

        Const cBoolStartWithSuccess As Boolean = True

        ' Each later step ANDs its result into this flag, so one failure keeps the run marked as
        ' failed even if later steps succeed.
        Dim BoolStillGood As Boolean = cBoolStartWithSuccess

        Try

            ' Set the initial exit code to failure
            Environment.ExitCode = CRExitCode.Failure

            ' Passing Nothing to WriteLine writes just a line break, giving a blank separator
            ' line.
            WriteConsoleMsg(Nothing)
            WriteConsoleMsg(String.Format("Use {0} command line argument for verbose messages.", cstrCommandLineArgs_Verbose))

            'license aspose
            WriteConsoleMsg("Loading component license...")
            ' The license is set before any Aspose form is created in WriteToPDF; if SetLicense
            ' throws, the outer Catch reports CR-0031 and the exit code becomes 2.
            Dim license As New Aspose.Pdf.License
            license.Embedded = True
            license.SetLicense("Aspose.Pdf.lic")

            ' Parse the command line arguments.
            BoolStillGood = (BoolStillGood And ParseCommandLine())

            'Delegate the subroutine that will handle the message events.
            'This subroutine is located in the CRMain module.
            AddHandler MessageRaising.LantarelMessage, AddressOf LantarelMessageEventHandler

            ' When parsing fails, nothing else runs, TearDown is skipped and the exit code stays
            ' Failure.
            If BoolStillGood = True Then

                'If the user did not call the app requesting the help message do the following:
                If Not (String.IsNullOrEmpty(mXmlConfig) Or _
                    String.IsNullOrEmpty(mPdfTemplate) Or _
                    String.IsNullOrEmpty(mPdfOutputReport)) Then

                    ' The three paths are all required; "/?" clears them in ParseCommandLine, and
                    ' leaving any one out also lands in the help branch below.
                    WriteConsoleMsg(String.Format("Loading configuration file {0}...", mXmlConfig))

                    ' If deserialization fails, AndAlso below keeps LoadData from running, and
                    ' WriteToPDF is then skipped the same way.
                    BoolStillGood = (BoolStillGood And DeSerializeFormConfig())

                    'load data using setting derived from xdp config - CeDAR -> matrix
                    If (BoolStillGood AndAlso LoadData()) Then
                        BoolStillGood = True
                    Else
                        BoolStillGood = False
                    End If


                    ' Write CEDAR Data to PDF
                    If (BoolStillGood AndAlso WriteToPDF()) Then
                        BoolStillGood = True
                    Else
                        BoolStillGood = False
                    End If


                    'Check if the outputted pdf file exists.
                    If File.Exists(mPdfOutputReport) = False Then
                        ' The report counts as failed if no output file exists after writing, even
                        ' when every step above returned True; a file left from an earlier run
                        ' would still pass this check.
                        BoolStillGood = False
                    End If


                    ' Print final message
                    If BoolStillGood Then
                        WriteConsoleMsg("Report complete.")
                    Else
                        WriteConsoleMsg("Failed.")
                    End If

                    If mPauseWhenDone Then PauseForUser()
                Else
                    ' DisplayHelp waits for Enter, so a run without the required paths blocks
                    ' until input arrives.
                    DisplayHelp()
                End If

                TearDown()
            End If

            ' Finally, set the Environment.ExitCode to success
            If BoolStillGood Then
                ' Reached only when every step kept the flag True; the help path also gets Success
                ' because parsing returned True.
                Environment.ExitCode = CRExitCode.Success
            End If

        Catch objException As Exception
            ' An exception has occured
            WriteProblemMsg("CR-0031", objException)
            Environment.ExitCode = CRExitCode.Exception
        Finally
            ' Removing the handler in Finally detaches it on every path, including after an
            ' exception.
            RemoveHandler MessageRaising.LantarelMessage, AddressOf LantarelMessageEventHandler

        End Try

    End Sub

#Region "Command line config and parsing"

    ''' <summary>
    ''' Validates command line arguments
    ''' </summary>
    Private Function ParseCommandLine() As Boolean
        Dim BoolStillGood As Boolean = True

        Try

            ' Element 0 of GetCommandLineArgs is the program itself, which is why the parsing loop
            ' starts at 1 while the verbose listing below starts at 0.
            Dim strArgs As String() = Environment.GetCommandLineArgs
            Dim strParam As String
            'Load command line parameters.
            For i As Integer = 1 To strArgs.GetUpperBound(0)

                Select Case strArgs(i)
                    Case cstrCommandLineArgs_Verbose, cstrCommandLineArgs_Log
                        mVerboseMsgsEnabled = True

                    Case cstrCommandLineArgs_PauseWhenDone
                        mPauseWhenDone = True

                    ' Returns at once, so arguments after "/?" are neither parsed nor checked, and
                    ' the date-order check is skipped.
                    Case cstrCommandLineArgs_Help
                        mXmlConfig = Nothing
                        mPdfTemplate = Nothing
                        mPdfOutputReport = Nothing
                        Return True
                    Case cstrCommandLineArgs_ExcludableEmmissions
                        mExcludeExcludables = True
                    ' Value flags are matched at the start of the argument, ignoring case, and the first
                    ' test that matches wins, so the order of these tests matters. The value is
                    ' everything after the first "="; without "=", IndexOf gives -1 and the whole
                    ' argument is taken, so "/start" alone fails as an invalid date.
                    Case Else

                        'Begin date.
                        If strArgs(i).ToUpper.StartsWith(CR_Main.cstrCommandLineArgs_Start.ToUpper) Then
                            ' Example: "/start=01:30" gives IndexOf 6, so Substring(7) yields
                            ' "01:30", which IsDate accepts.
                            strParam = strArgs(i).Substring(strArgs(i).IndexOf("=") + 1)
                            If IsDate(strParam) Then
                                mStart = CDate(strParam)
                            Else
                                WriteProblemMsg(String.Format("CR-0027: invalid start date '{0}'", strParam))
                                BoolStillGood = False
                            End If

                            'End date.
                        ElseIf strArgs(i).ToUpper.StartsWith(CR_Main.cstrCommandLineArgs_End.ToUpper) Then
                            strParam = strArgs(i).Substring(strArgs(i).IndexOf("=") + 1)
                            If IsDate(strParam) Then
                                mEnd = CDate(strParam)
                            Else
                                WriteProblemMsg(String.Format("CR-0028: invalid end date '{0}'", strParam))
                                BoolStillGood = False
                            End If

                            'XML config filename/path.
                        ElseIf strArgs(i).ToUpper.StartsWith(CR_Main.cstrCommandLineArgs_Config.ToUpper) Then
                            mXmlConfig = strArgs(i).Substring(strArgs(i).IndexOf("=") + 1)

                            If Not File.Exists(mXmlConfig) Then
                                BoolStillGood = False
                                WriteProblemMsg(String.Format("CR-0002: Missing xml config file '{0}'", mXmlConfig))
                            End If

                            'PDF config template.
                        ElseIf strArgs(i).ToUpper.StartsWith(CR_Main.cstrCommandLineArgs_Template.ToUpper) Then
                            mPdfTemplate = strArgs(i).Substring(strArgs(i).IndexOf("=") + 1)

                            If Not File.Exists(mPdfTemplate) Then
                                BoolStillGood = False
                                WriteProblemMsg(String.Format("CR-0003: Missing pdf template file '{0}'", mPdfTemplate))
                            End If

                            'Final PDF report output filename.
                        ElseIf strArgs(i).ToUpper.StartsWith(CR_Main.cstrCommandLineArgs_Report.ToUpper) Then
                            mPdfOutputReport = strArgs(i).Substring(strArgs(i).IndexOf("=") + 1)

                            'DAHS ID
                        ElseIf strArgs(i).ToUpper.StartsWith(CR_Main.cstrCommandLineArgs_DAHSID.ToUpper) Then
                            strParam = strArgs(i).Substring(strArgs(i).IndexOf("=") + 1)
                            If IsNumeric(strParam) Then
                                ' IsNumeric accepts values that CInt then changes or rejects:
                                ' "2.5" becomes 2 by banker's rounding, and a number beyond
                                ' Integer range throws in CInt and ends in the CR-0026 catch.
                                mDAHSID = CInt(strParam)
                            Else
                                WriteProblemMsg(String.Format("CR-0029: invalid DAHS ID '{0}'", strParam))
                                BoolStillGood = False
                            End If
                        Else
                            ' Parsing continues after an unknown argument, so every bad argument
                            ' is reported in one run.
                            WriteProblemMsg(String.Format("CR-0004: Unrecognized argument {0}", strArgs(i)))
                            BoolStillGood = False

                        End If
                End Select
            Next

            'Display command line arguments.
            WriteVerboseMsg("===== Command line arguments =====")
            For i As Integer = 0 To strArgs.GetUpperBound(0)
                WriteVerboseMsg("  " + strArgs(i))
            Next
            WriteVerboseMsg("==================================")

            ' Example: a start two hours after the end gives -2 and fails; equal times give 0 and
            ' pass.
            If DateDiff(DateInterval.Hour, mStart, mEnd) < 0 Then
                WriteProblemMsg("CR-0005: 'Start' date is after 'End' date.")
                BoolStillGood = False
            End If

            If BoolStillGood = False Then
                Return False
            Else
                Return True
            End If

        Catch objException As Exception
            ' After this catch the function reaches its end without a Return and so gives False,
            ' the Boolean default.
            WriteProblemMsg("CR-0026", objException)
            BoolStillGood = False
        End Try

    End Function

    ''' <summary>
    ''' Called only on the path where parsing succeeded, after the report or help output.
    ''' </summary>
    Private Sub TearDown()
        mConfig = Nothing
        mData = Nothing
    End Sub


    ''' <summary>
    ''' Setup receives the dates, the deserialized config, the exclusion flag and the DAHS ID; Load
    ''' runs only when Setup returned True.
    ''' </summary>
    Private Function LoadData() As Boolean
        Dim BoolStillGood As Boolean = True

        ' Setup CeDAR
        WriteConsoleMsg("Loading CeDAR...")
        BoolStillGood = (BoolStillGood And mData.Setup(mStart, mEnd, mConfig, mExcludeExcludables, mDAHSID))

        If BoolStillGood Then
            WriteConsoleMsg("Loading data...")
            BoolStillGood = (BoolStillGood And mData.Load())
        End If

        Return BoolStillGood
    End Function

    ''' <summary>
    ''' Opens the PDF template, write to the output file.
    ''' </summary>
    Private Function WriteToPDF() As Boolean
        Dim BoolStillGood As Boolean = True

        Dim objPdfForm As Aspose.Pdf.Facades.Form = Nothing

        ' Load Aspose PDF form
        Try
            ' A failure here is recorded as CR-0040; the field loop and Save that follow then fail
            ' in their own Try blocks and add CR-0041 and CR-0042 messages.
            objPdfForm = New Aspose.Pdf.Facades.Form(mPdfTemplate)
        Catch ex As Exception
            BoolStillGood = False
            WriteProblemMsg("CR-0040", ex)
        End Try


        ' Move through each xdp config tag and look for corresponding 
        ' fields in the PDF
        For Each configfield As XDP_ConfigField In mConfig.ConfigFields
            Try
                ' CeDAR data fields requested  must match PDF template field
                ' name - strName.contains(Configfield.Tagname
                For Each strName As String In objPdfForm.FieldNames
                    ' Matching is a substring test, and only the first template field whose name
                    ' contains the tag is filled. For example, tag "SO2" would fill whichever of
                    ' "Page1.SO2_Total" or "SO2" comes first in FieldNames, and a tag that matches
                    ' no field is silently skipped.
                    If strName.Contains(configfield.TagName) Then
                        ' A False result from FillField marks the whole report as failed but does
                        ' not stop the remaining fields from being filled.
                        BoolStillGood = BoolStillGood And _
                        objPdfForm.FillField(strName, mData.RetrieveDataString(configfield))
                        Exit For
                    End If
                Next

            Catch ex As Exception
                BoolStillGood = False
                WriteProblemMsg("CR-0041", ex)
            End Try
        Next

        Try
            ' Save still runs after field errors, so a partly filled report can be written; Main
            ' then sees the file but the returned False still makes the run fail.
            objPdfForm.Save(mPdfOutputReport)
        Catch ex As Exception
            BoolStillGood = False
            WriteProblemMsg("CR-0042", ex)
        Finally
            If objPdfForm IsNot Nothing Then objPdfForm.Close()
        End Try

        'Return success status
        Return BoolStillGood
    End Function

#Region "XML Deserialization"

    ''' <summary>
    ''' Deserialize the xml configuration file into XmlConfig class.
    ''' </summary>
    Private Function DeSerializeFormConfig() As Boolean
        Dim BoolStillGood As Boolean = True
        Dim fs As FileStream = Nothing
        Dim xS As Xml.Serialization.XmlSerializer

        Try
            'Deserialize XML.
            fs = New FileStream(mXmlConfig, FileMode.Open, FileAccess.Read)
            xS = New Xml.Serialization.XmlSerializer(GetType(XDP_Config))
            ' The XmlSerializer maps the file onto an XDP_Config, whose ConfigFields drive
            ' WriteToPDF and whose settings are handed to the data object.
            mConfig = CType(xS.Deserialize(fs), XDP_Config)

        Catch xmlException As System.Xml.XmlException
            ' Line number and position are printed for XML syntax errors; any other failure is
            ' reported as CR-0008.
            WriteProblemMsg("CR-0007: XML error: " & xmlException.Message & "; linenumber:" & xmlException.LineNumber & "; position:" & xmlException.LinePosition)
            WriteProblemMsg("CR-0030", xmlException)
            BoolStillGood = False
        Catch objException As Exception
            WriteProblemMsg("CR-0008", objException)
            BoolStillGood = False
        Finally
            ' The stream is closed in Finally so the config file is released whether or not
            ' deserialization succeeded.
            If fs IsNot Nothing Then fs.Close()
            fs = Nothing
            xS = Nothing

        End Try

        Return BoolStillGood

    End Function

#End Region

    Public Sub DisplayHelp()
        ' Help text goes to standard output, unlike the progress and problem messages, which go to
        ' standard error.
        Console.WriteLine("Generates CeDAR custom PDF reports.")
        Console.WriteLine()
        Console.WriteLine("[/verbose] [/exc] [/start=#DATETIME#] [/end=#DATETIME#] ")
        Console.WriteLine("[/template=""FILENAME""] [/config=""FILENAME""] [/report=""FILENAME""] [/DAHSID=INTEGER]")
        Console.WriteLine(" ")
        Console.WriteLine("/start=#DATETIME#     Start date/time for report.")
        Console.WriteLine("/end=#DATETIME#       End date/time for report.")
        Console.WriteLine("/template=""FILENAME""  PDF template file.")
        Console.WriteLine("/config=""FILENAME""    XML configuration file.")
        Console.WriteLine("/report=""FILENAME""    Completed report filename.")
        Console.WriteLine("/log                  Enables logging.")
        Console.WriteLine("/exc                  Excludes excludable excess emissions and downtimes.")
        Console.WriteLine("/DAHSID=INTEGER       Sets the DAHSID for this report")
        Console.WriteLine("/?                    Displays this help screen.")
        Console.WriteLine()
        Console.WriteLine("Exit codes:")
        Console.WriteLine("   0: Success")
        Console.WriteLine("   1: Failed")
        Console.WriteLine("   2: Failed with exception (error)")
        Console.WriteLine()
        Console.WriteLine("Press enter to continue")
        Console.ReadLine()
    End Sub
#End Region

#Region "Write to console/log"

    <Diagnostics.DebuggerStepThrough()> _
    Public Sub WriteVerboseMsg(ByVal strMsg As String)
        ' Messages sent before ParseCommandLine sets the flag are dropped even when /verbose is
        ' given later on the command line.
        If mVerboseMsgsEnabled Then Console.Error.WriteLine(strMsg)
    End Sub

    <Diagnostics.DebuggerStepThrough()> _
    Public Sub WriteProblemMsg(ByVal strMsg As String)
        Console.Error.WriteLine(strMsg)
    End Sub

    <Diagnostics.DebuggerStepThrough()> _
    Public Sub WriteProblemMsg(ByVal strLocation As String, ByVal ex As Exception)
        ' With an empty location, only the exception's full ToString text is written, without the
        ' short "location: message" line.
        If Not String.IsNullOrEmpty(strLocation) Then
            Console.Error.Write(strLocation)
            Console.Error.Write(": ")
            Console.Error.WriteLine(ex.Message)
        End If
        Console.Error.WriteLine(ex.ToString())
    End Sub

    <Diagnostics.DebuggerStepThrough()> _
    Public Sub WriteConsoleMsg(ByVal strMsg As String)
        Console.Error.WriteLine(strMsg)
    End Sub

    <Diagnostics.DebuggerStepThrough()> _
    Private Sub PauseForUser()
        Console.Error.WriteLine("Press enter to continue...")
        Console.ReadLine()
    End Sub

    ' Processes message from CEMS component(s).  Can be added in respective class
    '  or centrally handled here.
    Private Sub LantarelMessageEventHandler(ByVal sender As Object, ByVal e As MessageEventArgs)
        ' Exception and Error severities, or any message flagged IsError, are always shown;
        ' everything else appears only with /verbose or /log.
        If (e.Severity = SeverityLevel.Exception _
                    OrElse e.Severity = SeverityLevel.Error _
                    OrElse e.IsError) Then
            WriteProblemMsg(e.TextAndSeverity)
        Else
            WriteVerboseMsg(e.TextAndSeverity)
        End If
    End Sub


#End Region

End Module
