''' <summary>
''' Builds the body of a PDF file as text, one indirect object per class, each written as "N G obj
''' ... endobj" with CRLF line ends. Objects point to each other by "N G R" references, so every
''' object and every object it refers to must have its ObjectNumber and GenerationNumber assigned
''' before ToPDFFormat is called; otherwise it throws. The expected tree is catalog to page tree to
''' pages, with pages linking a resources object (proc set and Type1 fonts) and a content stream.
''' The content stream turns shapes and text held in a scratch pad into PDF drawing operators. It
''' keeps the last emitted graphics state in fields so that repeated colour, width, cap, dash, join
''' and miter settings are written only when they change.
''' </summary>
Public Module PDFDocumentObjects

    ''' <summary>
    ''' Common base for every body object: it carries the numbers used to reference and locate the
    ''' object, and a type tag that each subclass sets in its constructor.
    ''' </summary>
    Public MustInherit Class IPDFBody_IndirectObject

        Public Enum DocObjectType
            Unknown
            Catalog
            Pages
            Page
            ContentStream
            Info
            ProcSet
            Resource
            Font
        End Enum

        ''' <summary>
        ''' Stays Unknown unless a subclass constructor overwrites it; ObjectType exposes it
        ''' read-only.
        ''' </summary>
        Protected mObjType As DocObjectType = DocObjectType.Unknown

        ''' <summary>
        ''' Both numbers stay Nothing until the caller assigns them; every ToPDFFormat below checks
        ''' them first and throws if either is missing.
        ''' </summary>
        Public ObjectNumber As Integer? = Nothing
        Public GenerationNumber As Integer? = Nothing
        Public XRefOffset As Integer? = Nothing
        Public ReadOnly Property ObjectType() As DocObjectType
            Get
                Return mObjType
            End Get
        End Property

        ''' <summary>
        ''' Returns the complete object text including the "obj" header and the trailing "endobj"
        ''' plus CRLF, so results can be concatenated directly.
        ''' </summary>
        Public MustOverride Function ToPDFFormat() As String
    End Class

    ''' <summary>
    ''' Document root, written as a Catalog dictionary that references the page tree.
    ''' </summary>
    Public Class PDFBody_Catalog
        Inherits IPDFBody_IndirectObject

        Public Pages As PDFBody_Pages
        Public Sub New()
            mObjType = DocObjectType.Catalog
        End Sub

        Public Overrides Function ToPDFFormat() As String
            ' Order of checks: own numbers, then presence of Pages, then Pages' numbers, because
            ' the output embeds all four values.
            If ObjectNumber Is Nothing OrElse GenerationNumber Is Nothing Then Throw New Exception("Error in serializing PDFCatalog, object numbers not set.")
            If Pages Is Nothing Then Throw New Exception("Error in serializing PDFCatalog, No pages specified.")
            If Pages.ObjectNumber Is Nothing OrElse Pages.GenerationNumber Is Nothing Then Throw New Exception("Error in serializing PDFCatalog, PDFPage object numbers not set.")

            Dim ret As String = ""

            ret &= String.Format("{0} {1} obj", ObjectNumber, GenerationNumber) & vbCrLf
            ' The viewer preference /CenterWindow true is always written; there is no member to
            ' turn it off.
            ret &= String.Format("<< /Type /Catalog /Pages {0} {1} R /ViewerPreferences << /CenterWindow true >> >>", Pages.ObjectNumber, Pages.GenerationNumber)
            ret &= vbCrLf
            ret &= "endobj"
            ret &= vbCrLf

            Return ret
        End Function
    End Class

    ''' <summary>
    ''' Page tree node that lists its child pages in /Kids and can give them shared attributes.
    ''' </summary>
    Public Class PDFBody_Pages
        Inherits IPDFBody_IndirectObject

        ''' <summary>
        ''' Nothing means no /Rotate entry is written.
        ''' </summary>
        Private mRotate? As Integer = Nothing ' /Rotate
        Public Property Rotate() As Integer?
            Get
                Return mRotate
            End Get
            Set(ByVal value As Integer?)
                ' Only multiples of 90 are accepted: 180 and -90 pass because their remainder is
                ' 0, while 45 throws ArgumentException before the field is changed.
                If value IsNot Nothing Then
                    If value Mod 90 <> 0 Then Throw New ArgumentException
                End If
                mRotate = value
            End Set
        End Property

        ''' <summary>
        ''' Child pages in output order; each must already have its numbers, or serialization stops
        ''' at the first one without them.
        ''' </summary>
        Public Pages As New List(Of PDFBody_Page)
        Public MediaBox As PDFCommon.PDFRectangleF
        Public CropBox As PDFCommon.PDFRectangleF
        Public Resources As PDFBody_Resources

        Public Sub New()
            mObjType = DocObjectType.Pages
        End Sub

        Public Overrides Function ToPDFFormat() As String
            If ObjectNumber Is Nothing OrElse GenerationNumber Is Nothing Then Throw New Exception("Error in serializing PDFPages, object numbers not set.")

            Dim KidsString As String = ""
            ' Builds "a b R" references joined by single spaces, e.g. two pages numbered 4 0 and 6
            ' 0 give "[4 0 R 6 0 R]"; an empty list gives "[]".
            If Pages IsNot Nothing Then
                For Each p As PDFBody_Page In Pages
                    If p.ObjectNumber Is Nothing OrElse p.GenerationNumber Is Nothing Then Throw New Exception("Error in serializing PDFPages, PDFPage object numbers not set.")

                    If Not String.IsNullOrEmpty(KidsString) Then
                        KidsString &= " "
                    End If
                    KidsString &= String.Format("{0} {1} R", p.ObjectNumber, p.GenerationNumber)
                Next
            End If
            KidsString = "[" & KidsString & "]"

            ' Resources is optional here, but when present its numbers are needed for the
            ' reference written further down.
            If Resources IsNot Nothing Then
                If Resources.ObjectNumber Is Nothing OrElse Resources.GenerationNumber Is Nothing Then Throw New Exception("Error in serializeing PDFPages, PDFResources object numbers not set.")
            End If

            Dim ret As String = String.Format("{0} {1} obj", ObjectNumber, GenerationNumber)
            ret &= vbCrLf

            ret &= "<< /Type /Pages /Kids " & KidsString
            ' /Count is the number of items in the Pages list, so it matches the number of /Kids
            ' references written above.
            ret &= " /Count " & Pages.Count.ToString

            If Resources IsNot Nothing Then
                ret &= String.Format(" /Resources {0} {1} R", Resources.ObjectNumber, Resources.GenerationNumber)
            End If
            ' Each box is written only when its IsEmpty reports false, with values in the order X,
            ' Y, Width, Height.
            If Not MediaBox.IsEmpty Then
                ret &= String.Format(" /MediaBox [{0} {1} {2} {3}]", MediaBox.X, MediaBox.Y, MediaBox.Width, MediaBox.Height)
            End If
            If Not CropBox.IsEmpty Then
                ret &= String.Format(" /CropBox [{0} {1} {2} {3}]", CropBox.X, CropBox.Y, CropBox.Width, CropBox.Height)
            End If
            If Rotate IsNot Nothing Then
                ret &= String.Format(" /Rotate {0}", Rotate)
            End If
            ret &= " >>" & vbCrLf
            ret &= "endobj"
            ret &= vbCrLf

            Return ret
        End Function
    End Class

    ''' <summary>
    ''' Single page object; it refers back to its parent page tree and optionally to resources and
    ''' content.
    ''' </summary>
    Public Class PDFBody_Page
        Inherits IPDFBody_IndirectObject

        ''' <summary>
        ''' This field is Public, so it can be assigned directly without the multiple-of-90 check
        ''' that the Rotate setter performs.
        ''' </summary>
        Public mRotate As Integer? = Nothing ' /Rotate
        Public Property Rotate() As Integer?
            Get
                Return mRotate
            End Get
            Set(ByVal value As Integer?)
                ' Same rule as the page tree: a non-multiple of 90 throws and leaves the old value
                ' in place.
                If value IsNot Nothing Then
                    If value Mod 90 <> 0 Then Throw New ArgumentException
                End If
                mRotate = value
            End Set
        End Property

        Public Parent As PDFBody_Pages
        Public MediaBox As PDFCommon.PDFRectangleF
        Public CropBox As PDFCommon.PDFRectangleF
        Public Resources As PDFBody_Resources
        Public Contents As PDFBody_ContentStream

        Public Sub New()
            mObjType = DocObjectType.Page
        End Sub

        Public Overrides Function ToPDFFormat() As String
            If ObjectNumber Is Nothing OrElse GenerationNumber Is Nothing Then Throw New Exception("Error in serializing PDFPage, object numbers not set.")
            ' A page cannot be written without a parent, since /Parent is a required part of the
            ' output.
            If Parent Is Nothing Then Throw New Exception("Error in serializing PDFPage, PDFPages is not present.")
            If Parent.ObjectNumber Is Nothing OrElse Parent.GenerationNumber Is Nothing Then Throw New Exception("Error in serializing PDFPage, PDFPages object numbers not set.")
            ' Contents and Resources are optional; they are checked for numbers only when set, and
            ' they are written only when set.
            If Contents IsNot Nothing Then
                If Contents.ObjectNumber Is Nothing OrElse Contents.GenerationNumber Is Nothing Then Throw New Exception("Error in serializeing PDFPage, PDFContents object numbers not set.")
            End If
            If Resources IsNot Nothing Then
                If Resources.ObjectNumber Is Nothing OrElse Resources.GenerationNumber Is Nothing Then Throw New Exception("Error in serializeing PDFPage, PDFResources object numbers not set.")
            End If

            Dim ret As String = String.Format("{0} {1} obj", ObjectNumber, GenerationNumber)
            ret &= vbCrLf

            ret &= String.Format("<< /Type /Page /Parent {0} {1} R", Parent.ObjectNumber, Parent.GenerationNumber)
            If Resources IsNot Nothing Then
                ret &= String.Format(" /Resources {0} {1} R", Resources.ObjectNumber, Resources.GenerationNumber)
            End If
            If Contents IsNot Nothing Then
                ret &= String.Format(" /Contents {0} {1} R", Contents.ObjectNumber, Contents.GenerationNumber)
            End If
            ' Page-level boxes and rotation follow the same omission rules as in PDFBody_Pages.
            If Not MediaBox.IsEmpty Then
                ret &= String.Format(" /MediaBox [{0} {1} {2} {3}]", MediaBox.X, MediaBox.Y, MediaBox.Width, MediaBox.Height)
            End If
            If Not CropBox.IsEmpty Then
                ret &= String.Format(" /CropBox [{0} {1} {2} {3}]", CropBox.X, CropBox.Y, CropBox.Width, CropBox.Height)
            End If
            If Rotate IsNot Nothing Then
                ret &= String.Format(" /Rotate {0}", Rotate)
            End If
            ret &= " >>" & vbCrLf
            ret &= "endobj"
            ret &= vbCrLf

            Return ret
        End Function
    End Class

    ''' <summary>
    ''' Document information dictionary; each text field is written only when non-empty.
    ''' </summary>
    Public Class PDFBody_Info
        Inherits IPDFBody_IndirectObject

        Private mAuthor As String
        Private mProducer As String
        Private mCreator As String
        Private mTitle As String
        Private mSubject As String
        Private mKeyWords As String

        ''' <summary>
        ''' Every setter rejects a value for which PDFCommon.StringUsesPositionalCharacters is true,
        ''' by throwing ArgumentException and keeping the old value.
        ''' </summary>
        Public Property Author() As String
            Get
                Return mAuthor
            End Get
            Set(ByVal value As String)
                If PDFCommon.StringUsesPositionalCharacters(value) Then Throw New ArgumentException
                mAuthor = value
            End Set
        End Property
        Public Property Producer() As String
            Get
                Return mProducer
            End Get
            Set(ByVal value As String)
                If PDFCommon.StringUsesPositionalCharacters(value) Then Throw New ArgumentException
                mProducer = value
            End Set
        End Property
        Public Property Creator() As String
            Get
                Return mCreator
            End Get
            Set(ByVal value As String)
                If PDFCommon.StringUsesPositionalCharacters(value) Then Throw New ArgumentException
                mCreator = value
            End Set
        End Property
        Public Property Title() As String
            Get
                Return mTitle
            End Get
            Set(ByVal value As String)
                If PDFCommon.StringUsesPositionalCharacters(value) Then Throw New ArgumentException
                mTitle = value
            End Set
        End Property
        Public Property Subject() As String
            Get
                Return mSubject
            End Get
            Set(ByVal value As String)
                If PDFCommon.StringUsesPositionalCharacters(value) Then Throw New ArgumentException
                mSubject = value
            End Set
        End Property
        Public Property Keywords() As String
            Get
                Return mKeyWords
            End Get
            Set(ByVal value As String)
                If PDFCommon.StringUsesPositionalCharacters(value) Then Throw New ArgumentException
                mKeyWords = value
            End Set
        End Property
        ''' <summary>
        ''' Optional timestamp; Nothing omits /CreationDate.
        ''' </summary>
        Public CreationDate As System.DateTime?

        Public Sub New()
            mObjType = DocObjectType.Info
        End Sub


        Public Overrides Function ToPDFFormat() As String
            If ObjectNumber Is Nothing OrElse GenerationNumber Is Nothing Then Throw New Exception("Error in serializing PDFInfo, object numbers not set.")

            Dim ret As String = String.Format("{0} {1} obj", ObjectNumber, GenerationNumber)
            ret &= vbCrLf
            ret &= "<<"
            ' Each string is passed through PDFCommon.EscapePDFCharacters before it is placed
            ' inside parentheses as a literal string. Null and empty values are both skipped.
            If Not String.IsNullOrEmpty(Author) Then
                ret &= String.Format(" /Author ({0})", PDFCommon.EscapePDFCharacters(Author))
            End If
            If CreationDate IsNot Nothing Then
                ' Writes "D:" followed by fourteen zero-padded digits, year(4) month day hour
                ' minute second; for example month 3 and minute 5 become "03" and "05". No
                ' time-zone suffix is added.
                ret &= String.Format(" /CreationDate (D:{0:0000}{1:00}{2:00}{3:00}{4:00}{5:00})", CreationDate.Value.Year, CreationDate.Value.Month, CreationDate.Value.Day, CreationDate.Value.Hour, CreationDate.Value.Minute, CreationDate.Value.Second)
            End If
            If Not String.IsNullOrEmpty(Creator) Then
                ret &= String.Format(" /Creator ({0})", PDFCommon.EscapePDFCharacters(Creator))
            End If
            If Not String.IsNullOrEmpty(Producer) Then
                ret &= String.Format(" /Producer ({0})", PDFCommon.EscapePDFCharacters(Producer))
            End If
            If Not String.IsNullOrEmpty(Title) Then
                ret &= String.Format(" /Title ({0})", PDFCommon.EscapePDFCharacters(Title))
            End If
            If Not String.IsNullOrEmpty(Subject) Then
                ret &= String.Format(" /Subject ({0})", PDFCommon.EscapePDFCharacters(Subject))
            End If
            If Not String.IsNullOrEmpty(Keywords) Then
                ret &= String.Format(" /Keywords ({0})", PDFCommon.EscapePDFCharacters(Keywords))
            End If
            ret &= " >>" & vbCrLf
            ret &= "endobj"
            ret &= vbCrLf

            Return ret
        End Function
    End Class

    ''' <summary>
    ''' Procedure set object whose content is the fixed array [ /PDF /Text ].
    ''' </summary>
    Public Class PDFBody_ProcSet
        Inherits IPDFBody_IndirectObject

        Public Sub New()
            mObjType = DocObjectType.ProcSet
        End Sub

        Public Overrides Function ToPDFFormat() As String
            ' The exception text names PDFInfo although this is the proc set object.
            If ObjectNumber Is Nothing OrElse GenerationNumber Is Nothing Then Throw New Exception("Error in serializing PDFInfo, object numbers not set.")

            Dim ret As String = String.Format("{0} {1} obj", ObjectNumber, GenerationNumber)
            ret &= vbCrLf
            ret &= "[ /PDF /Text ]"
            ret &= vbCrLf
            ret &= "endobj"
            ret &= vbCrLf

            Return ret
        End Function

    End Class

    ''' <summary>
    ''' Standard Type1 font resource; the font defaults to Helvetica.
    ''' </summary>
    Public Class PDFBody_Type1Font
        Inherits IPDFBody_IndirectObject

        Public FontType As PDFCommon.PDFType1Fonts = PDFCommon.PDFType1Fonts.Font_Helvetica
        Public Sub New()
            mObjType = DocObjectType.Font
        End Sub

        Public Overrides Function ToPDFFormat() As String
            If ObjectNumber Is Nothing OrElse GenerationNumber Is Nothing Then Throw New Exception("Error in serializing PDFFont, object numbers not set.")

            Dim ret As String = String.Format("{0} {1} obj", ObjectNumber, GenerationNumber)
            ret &= vbCrLf
            ret &= "<<"
            ret &= " /Type /Font /Subtype /Type1"
            ' BaseFont comes from the font's Type1 name and /Name from its alias. The alias is the
            ' same one that Resources and the text operators use to refer to this font.
            ret &= String.Format(" /BaseFont /{0}", FontFunctions.Type1PDFNameForFontID(FontType))
            ret &= String.Format(" /Name /{0}", FontFunctions.AliasIDForFontID(FontType))
            ' WinAnsiEncoding is always written, so text drawn with this font is interpreted under
            ' that encoding.
            ret &= " /Encoding /WinAnsiEncoding"
            ret &= " >>" & vbCrLf
            ret &= "endobj"
            ret &= vbCrLf

            Return ret
        End Function
    End Class

    ''' <summary>
    ''' Resource dictionary that a page or page tree points to; it links the proc set and names each
    ''' font by its alias.
    ''' </summary>
    Public Class PDFBody_Resources
        Inherits IPDFBody_IndirectObject

        Public ProcSet As PDFBody_ProcSet
        Public Fonts As New List(Of PDFBody_Type1Font)

        Public Sub New()
            mObjType = DocObjectType.Resource
        End Sub

        Public Overrides Function ToPDFFormat() As String
            If ObjectNumber Is Nothing OrElse GenerationNumber Is Nothing Then Throw New Exception("Error in serializing PDFResources, object numbers not set.")

            Dim FontSerialization As String = ""
            If Fonts IsNot Nothing Then
                ' Builds "/alias N G R" entries separated by spaces; a font without numbers throws
                ' before any output is returned.
                For Each f As PDFBody_Type1Font In Fonts
                    If f.ObjectNumber Is Nothing OrElse f.GenerationNumber Is Nothing Then Throw New Exception("Error in serializing PDFResources, PDFFont object numbers not set.")

                    If Not String.IsNullOrEmpty(FontSerialization) Then
                        FontSerialization &= " "
                    End If
                    FontSerialization &= String.Format("/{0} {1} {2} R", FontFunctions.AliasIDForFontID(f.FontType), f.ObjectNumber, f.GenerationNumber)
                Next
            End If

            ' With no fonts (or a Nothing list) this gives "<<  >>" with two spaces, which is the
            ' exact text tested below to leave out /Font.
            FontSerialization = "<< " & FontSerialization & " >>"


            ' ProcSet is required and is checked only after the font loop, so a font numbering
            ' error is reported first.
            If ProcSet Is Nothing Then Throw New Exception("Error in serializeing PDFResources, PDFProcSet is not present.")
            If ProcSet.ObjectNumber Is Nothing OrElse ProcSet.GenerationNumber Is Nothing Then Throw New Exception("Error in serializeing PDFResources, PDFProcSet object numbers not set.")

            Dim ret As String = String.Format("{0} {1} obj", ObjectNumber, GenerationNumber)
            ret &= vbCrLf
            ret &= String.Format("<< /ProcSet {0} {1} R", ProcSet.ObjectNumber, ProcSet.GenerationNumber)
            ' Relies on the exact empty form built above; changing the spacing in that
            ' concatenation would make an empty /Font dictionary appear.
            If FontSerialization <> "<<  >>" Then
                ret &= " /Font " & FontSerialization
            End If
            ret &= " >>" & vbCrLf
            ret &= "endobj"
            ret &= vbCrLf

            Return ret
        End Function
    End Class

    ''' <summary>
    ''' Page content stream whose drawing operators are generated from the scratch pad's shape and
    ''' text collections.
    ''' </summary>
    Public Class PDFBody_ContentStream
        Inherits IPDFBody_IndirectObject

        Public ScratchPad As New CPMarkingObjects.CPScratchPad

        Public Sub New()
            mObjType = DocObjectType.ContentStream
        End Sub

        Public Overrides Function ToPDFFormat() As String
            If ObjectNumber Is Nothing OrElse GenerationNumber Is Nothing Then Throw New Exception("Error in serializing PDFContentStream, object numbers not set.")

            Dim ret As String = String.Format("{0} {1} obj", ObjectNumber, GenerationNumber) & vbCrLf
            Dim contentString As String = ""
            ' Fixed drawing order: rectangles, lines, paths, marker images, then text, so later
            ' groups paint over earlier ones. The graphics-state cache fields are shared across
            ' these steps, so the order also decides which state changes are emitted.
            contentString &= RectangleMarkups()
            contentString &= LineMarkups()
            contentString &= PathMarkups()
            contentString &= PathImageMarkups()
            contentString &= TextMarkups()
            ' /Length is the character count of contentString, which includes each CRLF that ends
            ' a drawing line; the stream data sits between "stream"+CRLF and "endstream".
            ret &= String.Format("<< /Length {0} >>", contentString.Length) & vbCrLf
            ret &= "stream" & vbCrLf
            ret &= contentString
            ret &= "endstream" & vbCrLf
            ret &= "endobj"
            ret &= vbCrLf

            Return ret
        End Function

        ''' <summary>
        ''' Last emitted graphics state. Width and miter start at -2 and colours at Color.Empty, so
        ''' the first shape normally forces those operators. These fields persist on the instance
        ''' across ToPDFFormat calls, so a second call starts from the state the first call left.
        ''' </summary>
        Private mPrevWidth As Single = -2
        Private mPrevColor As Color = Color.Empty
        Private mPrevBorder As Color = Color.Empty
        Private mprevFill As Color = Color.Empty
        ''' <summary>
        ''' Cap, dash and join start at ButtEnd, Solid and Miter, so a first shape that uses these
        ''' values writes no J, d or j operator.
        ''' </summary>
        Private mprevCap As PDFCommon.CPLineCapStyle = PDFCommon.CPLineCapStyle.ButtEnd
        Private mprevDash As PDFCommon.CPLineDashStyle = PDFCommon.CPLineDashStyle.Solid
        Private mprevJoin As PDFCommon.CPPathJoinStyle = PDFCommon.CPPathJoinStyle.Miter
        Private mprevMiter As Single = -2

        ''' <summary>
        ''' Separate stroke (RG/G) and fill (rg/g) colours. Each channel is scaled from 0–255 to 0–1
        ''' and rounded to two places; for example 128/255 = 0.50196 rounds to 0.5. When all three
        ''' channels are equal, the shorter grey operator is used.
        ''' </summary>
        Private Function SetColorMarkup(ByVal strokeColor As Color, ByVal fillColor As Color) As String
            Dim ret As String = ""

            Dim rRed As Double = Math.Round(strokeColor.R / 255, 2)
            Dim rGreen As Double = Math.Round(strokeColor.G / 255, 2)
            Dim rBlue As Double = Math.Round(strokeColor.B / 255, 2)
            Dim fRed As Double = Math.Round(fillColor.R / 255, 2)
            Dim fGreen As Double = Math.Round(fillColor.G / 255, 2)
            Dim fBlue As Double = Math.Round(fillColor.B / 255, 2)

            If rRed = rGreen AndAlso rRed = rBlue Then
                ' For example, stroke (64,64,64) gives "0.25 G", while (255,0,0) gives "1 0 0 RG".
                ret = String.Format("{0} G", rRed)
            Else
                ret = String.Format("{0} {1} {2} RG", rRed, rGreen, rBlue)
            End If

            If fRed = fGreen AndAlso fRed = fBlue Then
                ret &= String.Format(" {0} g", fRed)
            Else
                ret &= String.Format(" {0} {1} {2} rg", fRed, fGreen, fBlue)
            End If

            Return ret
        End Function

        ''' <summary>
        ''' One colour for both stroke and fill, so lines, paths, markers and text share a single
        ''' cached colour (mPrevColor).
        ''' </summary>
        Private Function SetColorMarkup(ByVal strokeColor As Color) As String
            Dim ret As String = ""

            Dim rRed As Double = Math.Round(strokeColor.R / 255, 2)
            Dim rGreen As Double = Math.Round(strokeColor.G / 255, 2)
            Dim rBlue As Double = Math.Round(strokeColor.B / 255, 2)

            If rRed = rGreen AndAlso rRed = rBlue Then
                ret = String.Format("{0} G {0} g", rRed)
            Else
                ret = String.Format("{0} {1} {2} RG {0} {1} {2} rg", rRed, rGreen, rBlue)
            End If

            Return ret
        End Function

        ''' <summary>
        ''' Sets the line width; the value is written as the Single formats.
        ''' </summary>
        Private Function SetPenMarkupWidth(ByVal width As Single) As String
            Return String.Format("{0} w", width)
        End Function

        Private Function SetPenMarkupCap(ByVal cap As PDFCommon.CPLineCapStyle) As String
            ' Writes the enum's integer value as the J operand, which relies on the enum values
            ' being the cap codes the operator expects.
            Return String.Format("{0} J", CInt(cap))
        End Function

        ''' <summary>
        ''' Each dash style maps to a fixed on/off array with phase 0; any unlisted value falls back
        ''' to the solid "[] 0 d".
        ''' </summary>
        Private Function SetPenMarkupDash(ByVal dash As PDFCommon.CPLineDashStyle) As String
            Dim ret As String

            Select Case dash
                Case PDFCommon.CPLineDashStyle.Solid
                    ret = "[] 0 d"
                Case PDFCommon.CPLineDashStyle.ShortDashes
                    ret = "[3 3] 0 d"
                Case PDFCommon.CPLineDashStyle.MediumDashes
                    ret = "[7 6] 0 d"
                Case PDFCommon.CPLineDashStyle.LongDashes
                    ret = "[12 10] 0 d"
                Case Else
                    ret = "[] 0 d"
            End Select

            Return ret
        End Function

        Private Function SetPenMarkupJoin(ByVal join As PDFCommon.CPPathJoinStyle) As String
            ' Like the cap, the join enum's integer value is written directly as the j operand.
            Return String.Format("{0} j", CInt(join))
        End Function

        Private Function SetPenMarkupMiter(ByVal miter As Single) As String
            Return String.Format("{0} M", miter)
        End Function

        ''' <summary>
        ''' Rectangles track border and fill in their own cache fields and never set the dash, cap
        ''' or join, so they are drawn with whatever dash, cap and join are current.
        ''' </summary>
        Private Function RectangleMarkups() As String
            If ScratchPad Is Nothing OrElse ScratchPad.Rectangles Is Nothing OrElse ScratchPad.Rectangles.Count = 0 Then Return ""
            Dim ret As String = ""

            For Each rect As CPMarkingObjects.CPRectangle In ScratchPad.Rectangles
                ' A change in either colour rewrites both, because SetColorMarkup always emits
                ' stroke and fill together.
                If rect.BorderColor <> mPrevBorder OrElse rect.FillColor <> mprevFill Then
                    ret &= SetColorMarkup(rect.BorderColor, rect.FillColor) & " "
                    mPrevBorder = rect.BorderColor
                    mprevFill = rect.FillColor
                End If
                If rect.BorderWidth <> mPrevWidth Then
                    ret &= SetPenMarkupWidth(rect.BorderWidth) & " "
                    mPrevWidth = rect.BorderWidth
                End If
                ' "re" appends a rectangle from X, Y, Width, Height and "B" fills and strokes it,
                ' giving a filled box with a border.
                ret &= String.Format("{0} {1} {2} {3} re B", rect.Rectangle.X, rect.Rectangle.Y, rect.Rectangle.Width, rect.Rectangle.Height) & vbCrLf
                rect = Nothing
            Next

            Return ret
        End Function

        ''' <summary>
        ''' Each line is emitted as a move-to and line-to followed by a stroke, after any changed
        ''' colour, cap, dash or width settings.
        ''' </summary>
        Private Function LineMarkups() As String
            If ScratchPad Is Nothing OrElse ScratchPad.Lines Is Nothing OrElse ScratchPad.Lines.Count = 0 Then Return ""

            Dim ret As String = ""
            For Each line As CPMarkingObjects.CPLine In ScratchPad.Lines

                ' Compares against mPrevColor, which the rectangle step does not update, so the
                ' first line always writes its colour unless that colour equals Color.Empty.
                If line.Color <> mPrevColor Then
                    ret &= SetColorMarkup(line.Color) & " "
                    mPrevColor = line.Color
                End If
                If line.CapStyle <> mprevCap Then
                    ret &= SetPenMarkupCap(line.CapStyle) & " "
                    mprevCap = line.CapStyle
                End If
                If line.DashStyle <> mprevDash Then
                    ret &= SetPenMarkupDash(line.DashStyle) & " "
                    mprevDash = line.DashStyle
                End If
                If line.Width <> mPrevWidth Then
                    ret &= SetPenMarkupWidth(line.Width) & " "
                    mPrevWidth = line.Width
                End If
                ' For example, a line from (10,20) to (30,40) gives "10 20 m 30 40 l S".
                ret &= String.Format("{0} {1} m {2} {3} l S", line.StartPosition.X, line.StartPosition.Y, line.EndPosition.X, line.EndPosition.Y) & vbCrLf
                line = Nothing
            Next

            Return ret
        End Function

        ''' <summary>
        ''' Polylines with their own join and miter limits; the state operators are written even for
        ''' paths that are then skipped for having too few points.
        ''' </summary>
        Private Function PathMarkups() As String
            If ScratchPad Is Nothing OrElse ScratchPad.Paths Is Nothing OrElse ScratchPad.Paths.Count = 0 Then Return ""

            Dim ret As String = ""
            For Each path As CPMarkingObjects.CPPath In ScratchPad.Paths
                With path
                    If .Color <> mPrevColor Then
                        ret &= SetColorMarkup(.Color) & " "
                        mPrevColor = .Color
                    End If
                    If .CapStyle <> mprevCap Then
                        ret &= SetPenMarkupCap(.CapStyle) & " "
                        mprevCap = .CapStyle
                    End If
                    If .JoinStyle <> mprevJoin Then
                        ret &= SetPenMarkupJoin(.JoinStyle) & " "
                        mprevJoin = .JoinStyle
                    End If
                    If .MiterLimit <> mprevMiter Then
                        ret &= SetPenMarkupMiter(.MiterLimit) & " "
                        mprevMiter = .MiterLimit
                    End If
                    If .DashStyle <> mprevDash Then
                        ret &= SetPenMarkupDash(.DashStyle) & " "
                        mprevDash = .DashStyle
                    End If
                    If .Width <> mPrevWidth Then
                        ret &= SetPenMarkupWidth(.Width) & " "
                        mPrevWidth = .Width
                    End If
                    ' A path is drawn only with three or more points; a two-point path produces no
                    ' segments. For three points the output is "x0 y0 m x1 y1 l x2 y2 l  S", with
                    ' a double space before S.
                    If .PathPoints.Count > 2 Then
                        ret &= String.Format("{0} {1} m ", .PathPoints(0).X, .PathPoints(0).Y)
                        For ij As Integer = 1 To path.PathPoints.Count - 1
                            ret &= String.Format("{0} {1} l ", .PathPoints(ij).X, .PathPoints(ij).Y)
                        Next
                        ret &= " S" & vbCrLf
                    End If
                End With
            Next

            Return ret
        End Function

        ''' <summary>
        ''' Draws small markers centred on ImageCenter with side length ImageSize, using half the
        ''' size (x) as the offset from the centre.
        ''' </summary>
        Private Function PathImageMarkups() As String
            If ScratchPad Is Nothing OrElse ScratchPad.PathImages Is Nothing OrElse ScratchPad.PathImages.Count = 0 Then Return ""
            Dim ret As String = ""
            Dim x As Single

            For Each pimg As CPMarkingObjects.CPPathImage In ScratchPad.PathImages

                If pimg.JoinStyle <> mprevJoin Then
                    ret &= SetPenMarkupJoin(pimg.JoinStyle) & " "
                    mprevJoin = pimg.JoinStyle
                End If
                If pimg.CapStyle <> mprevCap Then
                    ret &= SetPenMarkupCap(pimg.CapStyle) & " "
                    mprevCap = pimg.CapStyle
                End If
                If pimg.LineWidth <> mPrevWidth Then
                    ret &= SetPenMarkupWidth(pimg.LineWidth) & " "
                    mPrevWidth = pimg.LineWidth
                End If
                If pimg.Color <> mPrevColor Then
                    ret &= SetColorMarkup(pimg.Color) & " "
                    mPrevColor = pimg.Color
                End If

                ' Example: ImageSize 4 gives x = 2, so a Cross at (10,20) is "8 22 m 12 18 l S 8
                ' 18 m 12 22 l S", two diagonals stroked separately.
                x = pimg.ImageSize / 2
                Select Case pimg.ImageType
                    Case PDFCommon.CPPathImageType.Cross
                        ret &= String.Format("{0} {1} m {2} {3} l S {4} {5} m {6} {7} l S", pimg.ImageCenter.X - x, pimg.ImageCenter.Y + x, pimg.ImageCenter.X + x, pimg.ImageCenter.Y - x, pimg.ImageCenter.X - x, pimg.ImageCenter.Y - x, pimg.ImageCenter.X + x, pimg.ImageCenter.Y + x) & vbCrLf
                    ' Plus draws one horizontal and one vertical stroke through the centre, each
                    ' 2x long.
                    Case PDFCommon.CPPathImageType.Plus
                        ret &= String.Format("{0} {1} m {2} {3} l S {4} {5} m {6} {7} l S", pimg.ImageCenter.X - x, pimg.ImageCenter.Y, pimg.ImageCenter.X + x, pimg.ImageCenter.Y, pimg.ImageCenter.X, pimg.ImageCenter.Y + x, pimg.ImageCenter.X, pimg.ImageCenter.Y - x) & vbCrLf
                    ' Square traces the four corners clockwise from top-left; "s" closes and
                    ' strokes, whereas FilledSquare's "b" closes, fills and strokes in the shared
                    ' colour.
                    Case PDFCommon.CPPathImageType.Square
                        ret &= String.Format("{0} {1} m {2} {3} l {4} {5} l {6} {7} l s", pimg.ImageCenter.X - x, pimg.ImageCenter.Y + x, pimg.ImageCenter.X + x, pimg.ImageCenter.Y + x, pimg.ImageCenter.X + x, pimg.ImageCenter.Y - x, pimg.ImageCenter.X - x, pimg.ImageCenter.Y - x) & vbCrLf
                    Case PDFCommon.CPPathImageType.FilledSquare
                        ret &= String.Format("{0} {1} m {2} {3} l {4} {5} l {6} {7} l b", pimg.ImageCenter.X - x, pimg.ImageCenter.Y + x, pimg.ImageCenter.X + x, pimg.ImageCenter.Y + x, pimg.ImageCenter.X + x, pimg.ImageCenter.Y - x, pimg.ImageCenter.X - x, pimg.ImageCenter.Y - x) & vbCrLf
                    ' Diamond visits the left, top, right and bottom points; its filled variant
                    ' differs only by ending with "b".
                    Case PDFCommon.CPPathImageType.Diamond
                        ret &= String.Format("{0} {1} m {2} {3} l {4} {5} l {6} {7} l s", pimg.ImageCenter.X - x, pimg.ImageCenter.Y, pimg.ImageCenter.X, pimg.ImageCenter.Y + x, pimg.ImageCenter.X + x, pimg.ImageCenter.Y, pimg.ImageCenter.X, pimg.ImageCenter.Y - x) & vbCrLf
                    Case PDFCommon.CPPathImageType.FilledDiamond
                        ret &= String.Format("{0} {1} m {2} {3} l {4} {5} l {6} {7} l b", pimg.ImageCenter.X - x, pimg.ImageCenter.Y, pimg.ImageCenter.X, pimg.ImageCenter.Y + x, pimg.ImageCenter.X + x, pimg.ImageCenter.Y, pimg.ImageCenter.X, pimg.ImageCenter.Y - x) & vbCrLf
                End Select

                pimg = Nothing
            Next

            Return ret
        End Function

        ''' <summary>
        ''' All text sits inside a single BT/ET block. Font and size are tracked in locals, so the
        ''' first non-empty text always writes Tf, while colour uses the shared instance cache.
        ''' </summary>
        Private Function TextMarkups() As String
            If ScratchPad Is Nothing OrElse ScratchPad.Texts Is Nothing OrElse ScratchPad.Texts.Count = 0 Then Return ""

            Dim ret As String = ""
            Dim prevFontType As PDFCommon.PDFType1Fonts? = Nothing
            Dim prevFontSize As Single = -1
            Dim prevLoc As PointF = PointF.Empty
            Dim offset As SizeF = SizeF.Empty

            ret &= "BT" & vbCrLf
            For Each txt As CPMarkingObjects.CPText In ScratchPad.Texts

                ' Null or empty texts are skipped entirely and change no state.
                If Not String.IsNullOrEmpty(txt.Text) Then
                    If mPrevColor <> txt.Color Then
                        ret &= SetColorMarkup(txt.Color) & " "
                        mPrevColor = txt.Color
                    End If
                    If prevFontType Is Nothing OrElse prevFontType <> txt.FontID OrElse prevFontSize <> txt.FontSize Then
                        ' The alias must match a /Font entry in the page's resources, which use
                        ' the same AliasIDForFontID mapping, so each FontID drawn needs a matching
                        ' PDFBody_Type1Font there.
                        ret &= String.Format("/{0} {1} Tf ", FontFunctions.AliasIDForFontID(txt.FontID), txt.FontSize)
                        prevFontSize = txt.FontSize
                        prevFontType = txt.FontID
                    End If
                    ' Rotated text sets an absolute text matrix, rotated 90 degrees one way or the
                    ' other. Left-to-right text instead moves relative to the previous
                    ' left-to-right position with Td.
                    Select Case txt.Orientation
                        Case PDFCommon.CPTextOrientation.BottomToTop
                            ret &= String.Format("0 1 -1 0 {0} {1} Tm ", Math.Round(txt.Location.X, 3), Math.Round(txt.Location.Y, 3))
                        Case PDFCommon.CPTextOrientation.TopToBottom
                            ret &= String.Format("0 -1 1 0 {0} {1} Tm ", Math.Round(txt.Location.X, 3), Math.Round(txt.Location.Y, 3))
                        Case PDFCommon.CPTextOrientation.LeftToRight
                            ' Td offsets are relative to the previous line start, so the
                            ' difference from prevLoc is written. For example, (100,700) after the
                            ' origin gives "100 700 Td", then (100,686) gives "0 -14 Td".
                            offset.Width = CSng(Math.Round(txt.Location.X - prevLoc.X, 3))
                            offset.Height = CSng(Math.Round(txt.Location.Y - prevLoc.Y, 3))
                            ret &= String.Format("{0} {1} Td ", offset.Width, offset.Height)
                            ' Advances prevLoc by the rounded offset, so rounding drift does not
                            ' build up between the written Td values and the tracked position.
                            prevLoc = prevLoc + offset
                    End Select

                    ret &= String.Format("({0}) Tj", PDFCommon.EscapePDFCharacters(txt.Text))
                    Select Case txt.Orientation
                        ' After rotated text the matrix goes back to identity and prevLoc back to
                        ' the origin, keeping the next Td offset consistent with the reset
                        ' position.
                        Case PDFCommon.CPTextOrientation.BottomToTop, PDFCommon.CPTextOrientation.TopToBottom
                            ret &= " 1 0 0 1 0 0 Tm"
                            prevLoc = PointF.Empty
                    End Select
                    ret &= vbCrLf
                End If

                txt = Nothing
            Next

            ' ET closes the text block even if every text was skipped, so the output can be just
            ' "BT" and "ET" lines.
            ret &= "ET" & vbCrLf
            Return ret
        End Function
    End Class

End Module
