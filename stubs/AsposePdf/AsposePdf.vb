' Stand-in for the paid PDF library Aspose.Pdf, which cannot be had here. It holds only the members
' PDFFormGen (047) calls and hands the form on to PDFsharp: a template's AcroForm fields are listed
' and filled through PDFsharp and the filled document is saved to a new file; where the system has
' no font that PDFsharp finds, field text is drawn with the fonts PDFsharp ships. The licence calls
' only store what they are given.
Imports PdfSharp.Fonts
Imports PdfSharp.Pdf
Imports PdfSharp.Pdf.AcroForms
Imports PdfSharp.Pdf.IO

Namespace Aspose.Pdf

    Public Class License
        Private mLicenseName As String

        Public Property Embedded As Boolean

        Public Sub SetLicense(ByVal licenseName As String)
            mLicenseName = licenseName
        End Sub
    End Class

End Namespace

Namespace Aspose.Pdf.Facades

    ''' <summary>
    ''' The AcroForm of one PDF file, opened for filling.
    ''' </summary>
    Public Class Form
        Private mDocument As PdfDocument

        Shared Sub New()
            If GlobalFontSettings.FallbackFontResolver Is Nothing Then
                GlobalFontSettings.FallbackFontResolver = New PdfSharp.Snippets.Font.FailsafeFontResolver()
            End If
        End Sub

        Public Sub New(ByVal srcFileName As String)
            mDocument = PdfReader.Open(srcFileName, PdfDocumentOpenMode.Modify)
        End Sub

        ''' <summary>
        ''' The full names of the form's fields (parent names joined with "."); none without a form.
        ''' </summary>
        Public ReadOnly Property FieldNames As String()
            Get
                If mDocument.AcroForm Is Nothing Then Return New String() {}
                Return mDocument.AcroForm.Fields.DescendantNames
            End Get
        End Property

        ''' <summary>
        ''' Sets the value of a text field; False when the form has no text field of that name.
        ''' </summary>
        Public Function FillField(ByVal fieldName As String, ByVal fieldValue As String) As Boolean
            If mDocument.AcroForm Is Nothing Then Return False
            Dim field As PdfTextField = TryCast(mDocument.AcroForm.Fields(fieldName), PdfTextField)
            If field Is Nothing Then Return False
            field.Text = fieldValue
            Return True
        End Function

        Public Sub Save(ByVal destFileName As String)
            mDocument.Save(destFileName)
        End Sub

        Public Sub Close()
            mDocument.Close()
        End Sub
    End Class

End Namespace
