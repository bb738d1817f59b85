Imports System.IO
Imports PdfSharp.Pdf
Imports PdfSharp.Pdf.IO

''' <summary>
''' Runs PDFFormGen.exe as the README starts it, against the host data folder of the bridge's
''' TestHost (Cedar5.INI found through CEDAR5_SYSTEM_FOLDER): values written through 006's
''' DIWrapper, occurrences as the stand-in's plain file.
''' </summary>
Public Class FormFillTests
    Implements IDisposable

    ''' <summary>
    ''' The number written through DIWrapper in the fill test as the parameter holding the flow
    ''' value, and the AffectedPID of both occurrence lines there.
    ''' </summary>
    Private Const cFlow As Integer = 308820507
    Private ReadOnly mHost As New TestHost()
    ''' <summary>
    ''' The time the flow value is stored at; it matches the /start=2024-01-01 00:00 passed to the
    ''' program, so the value lies at the very start of the report window.
    ''' </summary>
    Private ReadOnly mStart As New Date(2024, 1, 1, 0, 0, 0)

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Disposing the host after each test lets every test build config, template and report
        ' files in its own fresh Root.
        mHost.Dispose()
    End Sub

    ''' <summary>
    ''' Runs the program, which inherits the host folder setting; returns the exit code and standard output.
    ''' </summary>
    Private Function Run(ByRef output As String, ByVal ParamArray args As String()) As Integer
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PDFFormGen.exe")
        ' Each argument is wrapped in double quotes and joined with spaces, so a path holding
        ' spaces still reaches the program as one argument.
        Dim info As New ProcessStartInfo(exe, String.Join(" ", args.Select(Function(a) """" & a & """")))
        ' Under Mono the executable cannot be started directly, so the current runtime process
        ' becomes the file name and the quoted exe path is put in front of the arguments.
        If Type.GetType("Mono.Runtime") IsNot Nothing Then
            info.Arguments = """" & exe & """ " & info.Arguments
            info.FileName = Process.GetCurrentProcess().MainModule.FileName
        End If
        info.UseShellExecute = False
        info.RedirectStandardInput = True
        info.RedirectStandardOutput = True
        Using p As Process = Process.Start(info)
            ' Closing standard input at once means a program that reads the console gets end of
            ' input instead of waiting forever.
            p.StandardInput.Close()
            ' Standard output is read to its end before WaitForExit; waiting first could hang once
            ' the program fills the output pipe.
            output = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return p.ExitCode
        End Using
    End Function

    ''' <summary>
    ''' A one-page PDF whose AcroForm holds a text field for each name.
    ''' </summary>
    Private Sub MakeTemplate(ByVal fileName As String, ByVal ParamArray names As String())
        Using doc As New PdfDocument()
            Dim page As PdfPage = doc.AddPage()
            Dim fields As New PdfArray(doc)
            Dim annots As New PdfArray(doc)
            For idx As Integer = 0 To names.Length - 1
                ' One dictionary serves as both the text field and its widget annotation, so the
                ' same reference goes into the form's field list and the page's annotations.
                Dim field As New PdfDictionary(doc)
                field.Elements.SetName("/Type", "/Annot")
                field.Elements.SetName("/Subtype", "/Widget")
                field.Elements.SetName("/FT", "/Tx")
                field.Elements.SetString("/T", names(idx))
                ' Each field sits 40 points below the last: the first at y 700, the second at y
                ' 660, all 200 by 20.
                field.Elements("/Rect") = New PdfRectangle(New PdfSharp.Drawing.XRect(50, 700 - 40 * idx, 200, 20))
                ' The dictionary has to be registered as an indirect object before its Reference
                ' is used in the arrays below.
                doc.Internals.AddObject(field)
                ' Fields keep the order of the names, which the assertions rely on when they read
                ' entries by index.
                fields.Elements.Add(field.Reference)
                annots.Elements.Add(field.Reference)
            Next idx
            page.Elements("/Annots") = annots
            Dim form As New PdfDictionary(doc)
            form.Elements("/Fields") = fields
            doc.Internals.AddObject(form)
            ' Attaching the form to the catalog is what makes doc.AcroForm available when the
            ' report is read back.
            doc.Internals.Catalog.Elements("/AcroForm") = form.Reference
            doc.Save(fileName)
        End Using
    End Sub

    <Fact>
    Public Sub FormFieldsAreFilledFromHostData()
        ' The wrapper is disposed before the program starts, so the written value is already
        ' stored when the program reads it.
        Using di As New DIWrapper(1, "test", COMWrapperVersion.Cedar5Wrapper)
            Assert.True(di.SetupIsOK)
            Assert.True(di.Param_WriteValue_String(cFlow, mStart, "1234.5"))
        End Using
        ' Downtimes of the monitor in the host's occurrence file: one whose reason the field's
        ' search words match, one that they don't.
        File.WriteAllLines(Path.Combine(mHost.DataFolder(1), "occurrences.txt"), {
            String.Join(vbTab, "ID=1", "AffectedPID=308820507", "StartDate=2024-01-01T05:00:00", "Duration=135", "HasDowntime=True", "Downtime_PID=308831001", "Downtime_Reason=Scheduled maintenance"),
            String.Join(vbTab, "ID=2", "AffectedPID=308820507", "StartDate=2024-01-01T09:00:00", "Duration=30", "HasDowntime=True", "Downtime_PID=308831001", "Downtime_Reason=Probe failure")})
        ' Both occurrences last longer than zero, but only the first reason contains the search
        ' word Maint, so DT_Maint should count 135 minutes and skip the 30-minute one.
        Dim config As New PDFFormGen.XDP_Config()
        config.Add(New PDFFormGen.XDP_ConfigField("Flow", PDFFormGen.XDP_ConfigField.Field_Type.FTText, "?", "", PDFFormGen.XDP_ConfigField.Source_Code.SCPID, PDFFormGen.XDP_ConfigField.Source_Type.STPID, "[3-088-2-05-07]"))
        config.Add(New PDFFormGen.XDP_ConfigField("DT_Maint", PDFFormGen.XDP_ConfigField.Field_Type.FTText, "?", "HH:MM", PDFFormGen.XDP_ConfigField.Source_Code.SCDowntime, PDFFormGen.XDP_ConfigField.Source_Type.STCalculation, "[3-088-3-10-01];""Maint"""))
        Dim configFile As String = Path.Combine(mHost.Root, "config.xml")
        Using fs As New FileStream(configFile, FileMode.Create)
            Call New Xml.Serialization.XmlSerializer(GetType(PDFFormGen.XDP_Config)).Serialize(fs, config)
        End Using
        Dim template As String = Path.Combine(mHost.Root, "template.pdf")
        Dim report As String = Path.Combine(mHost.Root, "report.pdf")
        MakeTemplate(template, "Unit1_Flow", "Unit1_DT_Maint")

        Dim output As String = Nothing
        ' The window from 00:00 to 23:00 holds both occurrences at 05:00 and 09:00, so the reason
        ' match alone decides which one counts. /DAHSID=1 matches the data folder the occurrence
        ' file was written to.
        Assert.Equal(0, Run(output, "/config=" & configFile, "/template=" & template, "/report=" & report, "/start=2024-01-01 00:00", "/end=2024-01-01 23:00", "/DAHSID=1"))

        ' The fields are read as plain dictionaries, which needs no font.
        Using doc As PdfDocument = PdfReader.Open(report, PdfDocumentOpenMode.Import)
            Dim fields As PdfArray = doc.AcroForm.Elements.GetArray("/Fields")
            Assert.Equal("Unit1_Flow", fields.Elements.GetDictionary(0).Elements.GetString("/T"))
            Assert.Equal("1234.5", fields.Elements.GetDictionary(0).Elements.GetString("/V"))
            ' 135 minutes shown in the HH:MM format is 2 hours and 15 minutes, giving 2:15, with
            ' no leading zero on the hour.
            Assert.Equal("2:15", fields.Elements.GetDictionary(1).Elements.GetString("/V"))
        End Using
    End Sub

    ''' <summary>
    ''' Writes the field list as the program reads it.
    ''' </summary>
    Private Sub WriteConfig(ByVal fileName As String, ByVal ParamArray fields As PDFFormGen.XDP_ConfigField())
        Dim config As New PDFFormGen.XDP_Config()
        For Each field As PDFFormGen.XDP_ConfigField In fields
            config.Add(field)
        Next
        Using fs As New FileStream(fileName, FileMode.Create)
            Call New Xml.Serialization.XmlSerializer(GetType(PDFFormGen.XDP_Config)).Serialize(fs, config)
        End Using
    End Sub

    ''' <summary>
    ''' Returns the /V of the first entry in the form's field list, which is the first name given to
    ''' MakeTemplate.
    ''' </summary>
    Private Function FirstFieldValue(ByVal report As String) As String
        Using doc As PdfDocument = PdfReader.Open(report, PdfDocumentOpenMode.Import)
            Return doc.AcroForm.Elements.GetArray("/Fields").Elements.GetDictionary(0).Elements.GetString("/V")
        End Using
    End Function

    <Fact>
    Public Sub ACalculationWhoseTagNameHoldsAnUnderscoreIsFilled()
        ' A subtraction with one term only fails alone; the other calculation is still filled.
        Dim configFile As String = Path.Combine(mHost.Root, "config.xml")
        ' Diff names NOx_Total as its term, so a tag name with an underscore is read both as a
        ' field name and as a term. The template has no field for Diff.
        WriteConfig(configFile,
            New PDFFormGen.XDP_ConfigField("NOx_Total", PDFFormGen.XDP_ConfigField.Field_Type.FTText, "?", "0.0", PDFFormGen.XDP_ConfigField.Source_Code.SCTagSum, PDFFormGen.XDP_ConfigField.Source_Type.STCalculation, "1;""2|3.5"""),
            New PDFFormGen.XDP_ConfigField("Diff", PDFFormGen.XDP_ConfigField.Field_Type.FTText, "?", "0.0", PDFFormGen.XDP_ConfigField.Source_Code.SCTagSubtract, PDFFormGen.XDP_ConfigField.Source_Type.STCalculation, "2;""NOx_Total"""))
        Dim template As String = Path.Combine(mHost.Root, "template.pdf")
        Dim report As String = Path.Combine(mHost.Root, "report.pdf")
        MakeTemplate(template, "Unit1_NOx_Total")

        Dim output As String = Nothing
        Assert.Equal(0, Run(output, "/config=" & configFile, "/template=" & template, "/report=" & report, "/start=2024-01-01 00:00", "/end=2024-01-01 23:00", "/DAHSID=1"))
        ' 5.5 is 1 + 2 + 3.5: the first term and the two values split on the bar.
        Assert.Equal("5.5", FirstFieldValue(report))
    End Sub

    <Fact>
    Public Sub AFileInAFolderNamedLikeAnotherFlagIsRead()
        ' The folder is named start, the same word as the /start flag, so the config, template and
        ' report paths all contain it. The run passing shows these paths are still read as the
        ' files given.
        Dim folder As String = Path.Combine(mHost.Root, "start")
        Directory.CreateDirectory(folder)
        Dim configFile As String = Path.Combine(folder, "config.xml")
        WriteConfig(configFile,
            New PDFFormGen.XDP_ConfigField("Total", PDFFormGen.XDP_ConfigField.Field_Type.FTText, "?", "0", PDFFormGen.XDP_ConfigField.Source_Code.SCTagSum, PDFFormGen.XDP_ConfigField.Source_Type.STCalculation, "1;""2|3"""))
        Dim template As String = Path.Combine(folder, "template.pdf")
        Dim report As String = Path.Combine(folder, "report.pdf")
        MakeTemplate(template, "Total")

        Dim output As String = Nothing
        Assert.Equal(0, Run(output, "/config=" & configFile, "/template=" & template, "/report=" & report, "/start=2024-01-01 00:00", "/end=2024-01-01 23:00", "/DAHSID=1"))
        ' 1 + 2 + 3 gives 5, shown without a decimal part because the field's format is 0.
        Assert.Equal("5", FirstFieldValue(report))
    End Sub

    <Fact>
    Public Sub HelpIsPrinted()
        Dim output As String = Nothing
        ' Asking for help still exits with code 0, and the usage text goes to standard output,
        ' where Run collects it.
        Assert.Equal(0, Run(output, "/?"))
        Assert.Contains("/template=""FILENAME""  PDF template file.", output)
    End Sub

End Class
