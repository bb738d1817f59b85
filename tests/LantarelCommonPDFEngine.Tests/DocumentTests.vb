Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Lantarel.Common.PDFEngine
Imports Fonts = Lantarel.Common.PDFEngine.PDFCommon.PDFType1Fonts

Public Class DocumentTests

    ' Two pages laid out the way the evaluation and compliance reports do it, with fractional
    ' coordinates so that a decimal comma would show.
    Private Shared Function TwoPageDocument() As CPDocument
        Dim doc As New CPDocument("Breeze", "Breeze", "Range Evaluation", "", "")
        ' The first page is created through Pages.AddNew and the second is built on its own and
        ' handed to Pages.Add, so both ways of adding a page reach the saved file.
        Dim pg As CPDocumentPage = doc.Pages.AddNew(PDFCommon.PDFRectangleF.Letter_Portrait)
        ' The fractional 72.5 is found again in the file as "72.5 700 Td"; under de-DE it would
        ' come out as 72,5 if the writer formatted with the thread culture.
        pg.Texts.AddNew("Range Evaluation", Fonts.Helvetica_Bold, 14).Location = New PointF(72.5F, 700)
        pg.Texts.AddNew("Hours over MEC: 3", Fonts.Helvetica, 10).Location = New PointF(72.5F, 680.25F)
        ' The pad's text and line are placed relative to the pad's own origin and only moved by
        ' TranslatePad before CopyFromScratchPad; the pad is cleared afterwards, yet the text read
        ' back from page 1 must still include its text.
        Dim pad As New CPMarkingObjects.CPScratchPad()
        pad.Texts.Add(New CPMarkingObjects.CPText("Instrument Range: 500", Fonts.Helvetica, 10))
        pad.Lines.AddNew(0, -2, 200, -2)
        pad.TranslatePad(New SizeF(72, 600))
        pg.CopyFromScratchPad(pad)
        pad.Clear()
        pg.Lines.AddNew(54, 72, 558, 72).DashStyle = PDFCommon.CPLineDashStyle.Fine_Dots
        ' The body must hold exactly these four numbers followed by "re B", with the point in
        ' 100.5 kept.
        pg.Rectangles.AddNew(New PDFCommon.PDFRectangleF(100.5F, 100, 20, 50))
        Dim count As New CPMarkingObjects.CPText("42", Fonts.Helvetica, 9)
        count.Orientation = PDFCommon.CPTextOrientation.Rotate_90
        count.Location = New PointF(112, 120)
        pg.Texts.Add(count)

        Dim pg2 As New CPDocumentPage(PDFCommon.PDFRectangleF.Letter_Landscape)
        pg2.Texts.AddNew("Load Evaluation", Fonts.Times_Bold, 14).Location = New PointF(300, 500)
        pg2.Texts.AddNew("Minimum", Fonts.Times_Roman, 10).Location = New PointF(72, 90)
        pg2.Lines.AddNew(72, 72, 720, 72)
        pg2.Rectangles.AddNew(New PDFCommon.PDFRectangleF(200, 72, 32.4F, 80))
        doc.Pages.Add(pg2)
        Return doc
    End Function

    ' Saves under a decimal-comma culture, as a plant PC in Europe would.
    Private Shared Function Save(doc As CPDocument) As String
        ' A GUID in "N" format gives 32 hex digits, so each run writes its own temp file.
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".pdf")
        Dim culture As CultureInfo = Thread.CurrentThread.CurrentCulture
        Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        Try
            doc.SaveToFile(file)
            ' Checked inside the Try: SaveToFile must leave the thread culture as it found it, so
            ' the decimal points asserted later come from the writer's own formatting and not from
            ' a culture switch.
            Assert.Equal("de-DE", Thread.CurrentThread.CurrentCulture.Name)
        Finally
            Thread.CurrentThread.CurrentCulture = culture
        End Try
        Return file
    End Function

    <Fact>
    Public Sub TwoPageDocumentReadsBackWithPdftotext()
        Dim pdfFile As String = Save(TwoPageDocument())
        ' With -layout and "-" as the output name, the extracted text goes to standard output,
        ' which is redirected and read below.
        Dim psi As New ProcessStartInfo("pdftotext", "-layout """ & pdfFile & """ -")
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        psi.RedirectStandardError = True
        Dim text, errors As String
        Using p As Process = Process.Start(psi)
            text = p.StandardOutput.ReadToEnd()
            errors = p.StandardError.ReadToEnd()
            p.WaitForExit()
            Assert.Equal(0, p.ExitCode)
        End Using
        File.Delete(pdfFile)

        ' No repair warnings, and one form feed after each of the two pages.
        Assert.Equal("", errors)
        ' Character 12 is the form feed; two pages, each followed by one, split into three pieces,
        ' the last one empty.
        Dim pages() As String = text.Split(ChrW(12))
        Assert.Equal(3, pages.Length)
        Assert.Contains("Range Evaluation", pages(0))
        Assert.Contains("Hours over MEC: 3", pages(0))
        Assert.Contains("Instrument Range: 500", pages(0))
        Assert.Contains("Load Evaluation", pages(1))
        Assert.Contains("Minimum", pages(1))
        Assert.DoesNotContain("Range Evaluation", pages(1))
    End Sub

    <Fact>
    Public Sub CrossReferenceTablePointsAtEachObject()
        Dim pdfFile As String = Save(TwoPageDocument())
        Dim bytes() As Byte = File.ReadAllBytes(pdfFile)
        File.Delete(pdfFile)
        ' Code page 1252 turns each byte into one character, so string indexes equal the byte
        ' offsets that startxref and the xref entries hold.
        Dim pdf As String = Text.Encoding.GetEncoding(1252).GetString(bytes)

        Dim startxref As Integer = Integer.Parse(Regex.Match(pdf, "startxref\r\n(\d+)\r\n%%EOF").Groups(1).Value)
        ' The startxref value must land exactly on the "xref" keyword and the start of subsection
        ' 0.
        Assert.StartsWith("xref" & vbCrLf & "0 ", pdf.Substring(startxref))
        ' /Size counts the free entry 0 as well, so the 13 listed objects give 14.
        Dim size As Integer = Integer.Parse(Regex.Match(pdf, "/Size (\d+)").Groups(1).Value)
        ' Catalog, page tree, info, resources, procset, 2 x (page, content) and 4 fonts.
        Assert.Equal(14, size)
        ' startxref + 6 skips "xref" and its CRLF; the next CRLF ends the subsection line "0 14",
        ' and the + 2 leaves table at entry 0.
        Dim table As Integer = pdf.IndexOf(vbCrLf, startxref + 6) + 2
        For n As Integer = 1 To size - 1
            ' Each entry is exactly 20 bytes (10-digit offset, space, 5-digit generation, space,
            ' "n", CRLF), so entry n starts at table + 20 * n; the loop starts at 1 because entry
            ' 0 is the free-list head.
            Dim entry As String = pdf.Substring(table + 20 * n, 20)
            Assert.Matches("^\d{10} 00000 n\r\n$", entry)
            ' The offset must point at the start of "n 0 obj", which ties each object number to
            ' the position of its entry.
            Assert.StartsWith(n.ToString() & " 0 obj", pdf.Substring(Integer.Parse(entry.Substring(0, 10))))
        Next
        Dim root As String = Regex.Match(pdf, "/Root (\d+) 0 R").Groups(1).Value
        ' (?m) lets ^ match at any line start, so the /Root reference must name an object whose
        ' dictionary begins with /Type /Catalog.
        Assert.Matches("(?m)^" & root & " 0 obj\r\n<< /Type /Catalog", pdf)

        ' Numbers are written with a decimal point whatever the culture.
        Assert.Contains("100.5 100 20 50 re B", pdf)
        Assert.Contains("72.5 700 Td", pdf)
        ' Only the body before the xref table is checked; a digit, comma, digit there would be a
        ' number written with the de-DE decimal comma.
        Assert.DoesNotMatch("\d,\d", pdf.Substring(0, startxref))
        ' Each content stream's /Length is the byte count between stream and endstream.
        For Each m As Match In Regex.Matches(pdf, "/Length (\d+) >>\r\nstream\r\n")
            ' m.Index + m.Length is the first byte of the stream data, so adding /Length must
            ' reach "endstream" with nothing between; /Length 120 means "endstream" starts 120
            ' characters after the CRLF that follows "stream".
            Assert.Equal("endstream", pdf.Substring(m.Index + m.Length + Integer.Parse(m.Groups(1).Value), 9))
        Next
    End Sub

End Class
