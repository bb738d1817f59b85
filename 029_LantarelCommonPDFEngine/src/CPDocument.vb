Imports System.Globalization
Imports System.Threading

''' <summary>A PDF document of CPDocumentPages, written by SaveToFile with the objects of
''' PDFDocumentObjects, a cross-reference table and a trailer.</summary>
Public Class CPDocument
    ''' <summary>The pages, in the order they are written.</summary>
    Public ReadOnly Pages As New CPDocumentPages()
    Private mInfo As New PDFDocumentObjects.PDFBody_Info()

    ''' <summary>Initializes a document; the strings go into its Info dictionary.</summary>
    Public Sub New(ByVal producer As String, ByVal creator As String, ByVal title As String, ByVal subject As String, ByVal keywords As String)
        mInfo.Producer = producer
        mInfo.Creator = creator
        mInfo.Title = title
        mInfo.Subject = subject
        mInfo.Keywords = keywords
    End Sub

    ''' <summary>Numbers every object from 1 (generation 0) and writes the file. One resources
    ''' object on the page tree lists every font the pages use, and each page gets its own content
    ''' stream.</summary>
    Public Sub SaveToFile(ByVal file As String)
        Dim catalog As New PDFDocumentObjects.PDFBody_Catalog()
        Dim tree As New PDFDocumentObjects.PDFBody_Pages()
        Dim res As New PDFDocumentObjects.PDFBody_Resources()
        res.ProcSet = New PDFDocumentObjects.PDFBody_ProcSet()
        catalog.Pages = tree
        tree.Resources = res
        mInfo.CreationDate = Date.Now
        Dim objs As New List(Of PDFDocumentObjects.IPDFBody_IndirectObject) From {catalog, tree, mInfo, res, res.ProcSet}
        For Each pg As CPDocumentPage In Pages
            Dim p As New PDFDocumentObjects.PDFBody_Page()
            p.Parent = tree
            p.MediaBox = pg.MediaBox
            p.Contents = New PDFDocumentObjects.PDFBody_ContentStream()
            p.Contents.ScratchPad = pg
            tree.Pages.Add(p)
            objs.Add(p)
            objs.Add(p.Contents)
            For Each f As PDFCommon.PDFType1Fonts In pg.Texts.FontsUsed()
                If Not res.Fonts.Exists(Function(x) x.FontType = f) Then
                    res.Fonts.Add(New PDFDocumentObjects.PDFBody_Type1Font())
                    res.Fonts(res.Fonts.Count - 1).FontType = f
                    objs.Add(res.Fonts(res.Fonts.Count - 1))
                End If
            Next
        Next
        For i As Integer = 0 To objs.Count - 1
            objs(i).ObjectNumber = i + 1
            objs(i).GenerationNumber = 0
        Next

        ' The objects format their numbers with the current culture, so the invariant one is set
        ' while they are written: a decimal comma would break the file.
        Dim culture As CultureInfo = Thread.CurrentThread.CurrentCulture
        Dim pdf As New System.Text.StringBuilder("%PDF-1.4" & vbCrLf)
        Try
            Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
            For Each o As PDFDocumentObjects.IPDFBody_IndirectObject In objs
                o.XRefOffset = pdf.Length
                pdf.Append(o.ToPDFFormat())
            Next
            ' Each cross-reference entry is exactly 20 bytes: offset, generation, n, CR LF.
            Dim xref As Integer = pdf.Length
            pdf.Append("xref" & vbCrLf & "0 " & (objs.Count + 1).ToString() & vbCrLf & "0000000000 65535 f" & vbCrLf)
            For Each o As PDFDocumentObjects.IPDFBody_IndirectObject In objs
                pdf.Append(String.Format("{0:0000000000} {1:00000} n", o.XRefOffset.Value, o.GenerationNumber.Value) & vbCrLf)
            Next
            pdf.Append("trailer" & vbCrLf)
            pdf.Append(String.Format("<< /Size {0} /Root {1} 0 R /Info {2} 0 R >>", objs.Count + 1, catalog.ObjectNumber.Value, mInfo.ObjectNumber.Value) & vbCrLf)
            pdf.Append("startxref" & vbCrLf & xref.ToString() & vbCrLf & "%%EOF" & vbCrLf)
        Finally
            Thread.CurrentThread.CurrentCulture = culture
        End Try
        ' One byte per character (WinAnsi, as the fonts declare), so offsets and stream lengths
        ' counted in characters are byte counts.
        IO.File.WriteAllBytes(file, System.Text.Encoding.GetEncoding(1252).GetBytes(pdf.ToString()))
    End Sub
End Class

''' <summary>The pages of a CPDocument.</summary>
Public Class CPDocumentPages
    Inherits List(Of CPDocumentPage)
    ''' <summary>Creates a page of the given size and adds it to the list.</summary>
    Public Function AddNew(ByVal mediaBox As PDFCommon.PDFRectangleF) As CPDocumentPage
        Dim pg As New CPDocumentPage(mediaBox)
        Add(pg)
        Return pg
    End Function
End Class

''' <summary>A page: a scratch pad whose objects are drawn on a page of size MediaBox.</summary>
Public Class CPDocumentPage
    Inherits CPMarkingObjects.CPScratchPad
    ''' <summary>Page size in points, with the origin at the lower left.</summary>
    Public MediaBox As PDFCommon.PDFRectangleF

    Public Sub New(ByVal mediaBox As PDFCommon.PDFRectangleF)
        Me.MediaBox = mediaBox
    End Sub

    ''' <summary>Adds clones of every object of the pad, so clearing the pad afterwards leaves the
    ''' page as it is.</summary>
    Public Sub CopyFromScratchPad(ByVal pad As CPMarkingObjects.CPScratchPad)
        pad.Rectangles.ForEach(Sub(r) Rectangles.AddClone(r))
        pad.Lines.ForEach(Sub(l) Lines.AddClone(l))
        pad.Paths.ForEach(Sub(p) Paths.AddClone(p))
        pad.PathImages.ForEach(Sub(i) PathImages.AddClone(i))
        pad.Texts.ForEach(Sub(t) Texts.AddClone(t))
    End Sub
End Class
