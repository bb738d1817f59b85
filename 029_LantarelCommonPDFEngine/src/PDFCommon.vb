' Shared PDF helpers: unit constants, the fourteen standard Type-1 font IDs, a rectangle measured
' in PDF coordinates, escaping for PDF literal strings, and style enums for lines and paths.
' FontFunctions takes the font IDs and turns them into resource tags, PDF base-font names and
' system fonts.
#Region "General Utilities Class"
Public Module PDFCommon

    Public Enum PDFConversionConstants
        ''' <summary>
        ''' One inch is 72 points, and with 20 twips per point one inch is 1440 twips.
        ''' </summary>
        CP_PointsPerInch = 72
        CP_TwipsPerPoint = 20
    End Enum

    ''' <summary>
    ''' IDs run from 0 to 13 without gaps. AliasIDForFontID formats the number as two digits, so
    ''' Font_TimesB (9) becomes "F09" and Font_Ding (13) becomes "F13".
    ''' </summary>
    Public Enum PDFType1Fonts
        Font_Courier = 0
        Font_CourierB = 1
        Font_CourierI = 2
        Font_CourierBI = 3
        Font_Helvetica = 4
        Font_HelveticaB = 5
        Font_HelveticaI = 6
        Font_HelveticaBI = 7
        Font_Times = 8
        Font_TimesB = 9
        Font_TimesI = 10
        Font_TimesBI = 11
        Font_Symbol = 12
        Font_Ding = 13
        ''' <summary>
        ''' These aliases reuse existing values and add no fonts, so a Select Case on them lands in
        ''' the same branch as the Font_ names.
        ''' </summary>
        Courier = Font_Courier
        Helvetica = Font_Helvetica
        Helvetica_Bold = Font_HelveticaB
        Times_Roman = Font_Times
        Times_Bold = Font_TimesB
    End Enum

    ''' <summary>Structure for PDF rectangle defined in terms of PDF coordinate system.</summary>
    ''' <remarks>Methods of defining rectangle clockwise relative toupper left are used instead of methods defined in VB's Rectangle structure.</remarks>
    Public Structure PDFRectangleF
        ''' <summary>
        ''' Y grows upward, so Location is the lower-left corner: Bottom returns Location.Y and Top
        ''' adds Height to it.
        ''' </summary>
        Public Location As PointF
        Public Size As SizeF

        ''' <summary>
        ''' Letter paper of 8.5 by 11 inches becomes 612 by 792 points in portrait, and 792 by 612
        ''' in landscape.
        ''' </summary>
        Public Shared ReadOnly Letter_Landscape As New PDFRectangleF(0, 0, PDFConversionConstants.CP_PointsPerInch * 11, PDFConversionConstants.CP_PointsPerInch * 8.5)
        Public Shared ReadOnly Letter_Portrait As New PDFRectangleF(0, 0, PDFConversionConstants.CP_PointsPerInch * 8.5, PDFConversionConstants.CP_PointsPerInch * 11)
        ''' <summary>
        ''' Left at its default, so every field is zero; IsEmpty is True and it equals New
        ''' PDFRectangleF(0, 0, 0, 0).
        ''' </summary>
        Public Shared ReadOnly Empty As PDFRectangleF

        Public Property X() As Single
            Get
                Return Location.X
            End Get
            Set(ByVal value As Single)
                Location.X = value
            End Set
        End Property
        Public Property Y() As Single
            Get
                Return Location.Y
            End Get
            Set(ByVal value As Single)
                Location.Y = value
            End Set
        End Property
        Public Property Width() As Single
            Get
                Return Size.Width
            End Get
            Set(ByVal value As Single)
                Size.Width = value
            End Set
        End Property
        Public Property Height() As Single
            Get
                Return Size.Height
            End Get
            Set(ByVal value As Single)
                Size.Height = value
            End Set
        End Property

        Public ReadOnly Property Bottom() As Single
            Get
                Return Location.Y
            End Get
        End Property
        ''' <summary>
        ''' Example: (0, 0, 612, 792) gives Top 792 and Bottom 0.
        ''' </summary>
        Public ReadOnly Property Top() As Single
            Get
                Return Location.Y + Size.Height
            End Get
        End Property
        Public ReadOnly Property Left() As Single
            Get
                Return Location.X
            End Get
        End Property
        Public ReadOnly Property Right() As Single
            Get
                Return Location.X + Size.Width
            End Get
        End Property

        Public Sub New(ByVal loc As PointF, ByVal sz As SizeF)
            Me.Location = loc
            Me.Size = sz
        End Sub
        ''' <summary>
        ''' Goes through the properties, which write into Location and Size, so both construction
        ''' forms fill the same two fields.
        ''' </summary>
        Public Sub New(ByVal x As Single, ByVal y As Single, ByVal width As Single, ByVal height As Single)
            Me.X = x
            Me.Y = y
            Me.Width = width
            Me.Height = height
        End Sub

        Public Shared Operator <>(ByVal left As PDFRectangleF, ByVal right As PDFRectangleF) As Boolean
            Return Not (left = right)
        End Operator
        ''' <summary>
        ''' Compares the four Single values exactly, with no tolerance, so values that differ only
        ''' by rounding are unequal.
        ''' </summary>
        Public Shared Operator =(ByVal left As PDFRectangleF, ByVal right As PDFRectangleF) As Boolean
            Return ((left.X = right.X) AndAlso (left.Y = right.Y) AndAlso (left.Width = right.Width) AndAlso (left.Height = right.Height))
        End Operator

        Public ReadOnly Property IsEmpty() As Boolean
            Get
                ' Only a zero width and a zero height together count as empty; a rectangle of
                ' width 0 and height 10 is not empty.
                Return (Me.Width = 0 And Me.Height = 0)
            End Get
        End Property
    End Structure

    ''' <summary>Because strings in a PDF can contain line break/return etc characters we must
    ''' 'escape' the ones we need to use for the string encapsulation and add in our own
    ''' characters where needed to complete the PDF string.</summary>
    Public Function EscapePDFCharacters(ByVal txt As String) As String
        Dim retTxt As String

        ' Backslashes must be doubled first; otherwise the backslashes added before parentheses
        ' would be doubled again, turning "a(b" into "a\\(b" instead of "a\(b".
        retTxt = txt.Replace("\", "\\")
        retTxt = retTxt.Replace("(", "\(")
        retTxt = retTxt.Replace(")", "\)")

        Return retTxt
    End Function

    ''' <summary>Determine whether a string contains characters that change the position when printed by PDFUI or UI.</summary>
    Public Function StringUsesPositionalCharacters(ByVal txt As String) As Boolean
        ' Returns False for Nothing or an empty string, and True as soon as any of carriage
        ' return, line feed, backspace, form feed, tab or vertical tab appears.
        Return Not String.IsNullOrEmpty(txt) AndAlso (txt.Contains(ControlChars.Cr) OrElse txt.Contains(ControlChars.Lf) OrElse txt.Contains(ControlChars.Back) OrElse txt.Contains(ControlChars.FormFeed) OrElse txt.Contains(ControlChars.Tab) OrElse txt.Contains(ControlChars.VerticalTab))
    End Function

#Region "Enumerators for Line Caps and End Caps and stuff"

    ''' <summary>
    ''' Rotate_90 and VerticalAsian are aliases that both equal BottomToTop (2).
    ''' </summary>
    Public Enum CPTextOrientation
        LeftToRight = 0
        TopToBottom = 1
        BottomToTop = 2
        Rotate_90 = BottomToTop
        VerticalAsian = BottomToTop
    End Enum

    ''' <summary>
    ''' Dot and Fine_Dots both equal ShortDashes (3), so they draw the same way.
    ''' </summary>
    Public Enum CPLineDashStyle
        Solid = 0
        LongDashes = 1
        MediumDashes = 2
        ShortDashes = 3
        Dot = ShortDashes
        Fine_Dots = ShortDashes
    End Enum

    Public Enum CPLineCapStyle
        ''' <summary>
        ''' ButtEnd is 0, which is also what an uninitialized field of this type holds, so it acts
        ''' as the default.
        ''' </summary>
        ButtEnd = 0 'Default
        RoundEnd = 1
        ProjectingEnd = 2
    End Enum

    Public Enum CPPathJoinStyle
        Miter = 0 'Default
        Round = 1
        Bevel = 2
    End Enum

    Public Enum CPPathImageType
        Cross = 0
        Plus = 1
        Square = 2
        FilledSquare = 3
        Diamond = 4
        FilledDiamond = 5
    End Enum

#End Region

End Module

#End Region
