Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing

''' <summary>The worker class that handles the font conversions.</summary>
Module FontFunctions

    'declare the graphics globally to conserve resources.  Graphics object is disposed 
    'when the setup count returns to zero. 
    Private mGraphic As Graphics

    'declare the Type1Fonts object globally to conserve resources.
    'The Type1FontBases class can look up the font base in each 
    'variable when getting a type-1 font. 
    Private mGraphicContainer As New Type1FontGraphics


    'track the number of Setup graphics (ie. places graphics object using these functions)
    'avoid having to setup and tear down graphics object for each number of actions being
    'done in the same time mode. Important to have no negative results from this.
    Private mSetUpCount As Long = 0


    ''' <summary>Prepare the graphic class for printing.</summary>
    Public Sub SetUpGraphics()
        ' The graphics object is created whenever none exists. Nested setups reuse it and only
        ' raise the count.
        If mGraphic Is Nothing Then
            'instantiate graphic object
            mGraphic = mGraphicContainer.CreateGraphics
            ' Point units make every measurement come out in points, the PDF unit.
            mGraphic.PageUnit = GraphicsUnit.Point
        End If
        mSetUpCount += 1
        ' Keeps the count at 1 or more after a setup, even if it had gone negative.
        If mSetUpCount < 1 Then
            mSetUpCount = 1
        End If
    End Sub

    ''' <summary>Tear down the graphic class after printing completes once the setup count has reached zero.</summary>
    ''' <remarks>Only when every setup has been matched by a tear down is the graphic class torn-down.</remarks>
    Public Sub TearDownGraphics()
        ' Each SetUpGraphics needs one matching call here. Extra calls only reset the count to
        ' zero.
        mSetUpCount -= 1
        If mSetUpCount <= 0 Then
            If mGraphic IsNot Nothing Then mGraphic.Dispose()
            mGraphic = Nothing
            mSetUpCount = 0
        End If
    End Sub

    ''' <summary>When the font graphics function container is closed release the graphic class
    ''' because the graphics object can't stay active if it or its container is closed.</summary>
    Friend Sub GraphicsFormClosed()
        If mGraphic IsNot Nothing Then mGraphic.Dispose()
        mGraphic = Nothing
    End Sub

    ''' <summary>Get a standardized font identification tag from the data type-1 font ID constant passed.</summary>
    ''' <param name="fntID">Data type-1 font constant to look up and return the dictionary tag for.</param>
    Public Function AliasIDForFontID(ByVal fntID As PDFCommon.PDFType1Fonts) As String
        ' Two-digit alias from the enum value. Example: Font_TimesB (9) gives F09 and Font_Ding
        ' (13) gives F13.
        Return String.Format("F{0:00}", CInt(fntID))
    End Function

    ''' <summary>Get a standardized font name from the data type-1 enumerator.</summary>
    ''' <param name="fntID">Data type-1 font constant to look up and return the name for.</param>
    Public Function Type1PDFNameForFontID(ByVal fntID As PDFCommon.PDFType1Fonts) As String
        ' Returns an empty string for any value not in PDFType1Fonts.
        Select Case fntID
            Case PDFCommon.PDFType1Fonts.Font_Helvetica
                Return "Helvetica"
            Case PDFCommon.PDFType1Fonts.Font_HelveticaB
                Return "Helvetica-Bold"
            Case PDFCommon.PDFType1Fonts.Font_HelveticaI
                Return "Helvetica-Oblique"
            Case PDFCommon.PDFType1Fonts.Font_HelveticaBI
                Return "Helvetica-BoldOblique"
            Case PDFCommon.PDFType1Fonts.Font_Courier
                Return "Courier"
            Case PDFCommon.PDFType1Fonts.Font_CourierB
                Return "Courier-Bold"
            Case PDFCommon.PDFType1Fonts.Font_CourierI
                Return "Courier-Oblique"
            Case PDFCommon.PDFType1Fonts.Font_CourierBI
                Return "Courier-BoldOblique"
            Case PDFCommon.PDFType1Fonts.Font_Times
                Return "Times-Roman"
            Case PDFCommon.PDFType1Fonts.Font_TimesB
                Return "Times-Bold"
            Case PDFCommon.PDFType1Fonts.Font_TimesI
                Return "Times-Italic"
            Case PDFCommon.PDFType1Fonts.Font_TimesBI
                Return "Times-BoldItalic"
            Case PDFCommon.PDFType1Fonts.Font_Symbol
                Return "Symbol"
            Case PDFCommon.PDFType1Fonts.Font_Ding
                Return "ZapfDingbats"
            Case Else
                Return ""
        End Select
    End Function


#Region "Do Conversions Among Fonts Methods"

    'keeps track of the most recently requested font according to font type and size,
    'so that it can be recycled when the same font is requested again.
    Private mLastCalledFontID As PDFCommon.PDFType1Fonts = PDFCommon.PDFType1Fonts.Font_Ding
    Private mLastCalledFont As System.Drawing.Font = Nothing


    ''' <summary>This function returns the system font based on the font and point
    ''' size passed in to the function.  The font is built from a clone of the
    ''' font base held by the graphic container.</summary>
    ''' <param name="type">An enumerator denoting the font type.</param>
    ''' <param name="size">The font size from 1-72</param>
    ''' <returns>Returns the matching font, or Nothing if the font type is not supported.</returns>
    ''' <remarks>The most recently requested font is returned again when the
    ''' same type and size are requested.</remarks>
    Public Function GetFont(ByVal type As PDFCommon.PDFType1Fonts, ByVal size As Single) As Font
        Dim masterFont As Font = Nothing
        Dim styleBit As FontStyle = FontStyle.Regular

        'check the last called font and see if we can recycle that font
        If (mLastCalledFont IsNot Nothing) AndAlso (mLastCalledFontID = type) AndAlso (mLastCalledFont.Size = size) Then
            Return mLastCalledFont
        End If

        'if we get here then find the font type to get
        'call the cloned copy back from the graphic holder
        Select Case type
            Case PDFCommon.PDFType1Fonts.Font_Courier
                masterFont = mGraphicContainer.CourierFontClone
            Case PDFCommon.PDFType1Fonts.Font_Helvetica
                masterFont = mGraphicContainer.ArialFontClone
            Case PDFCommon.PDFType1Fonts.Font_Times
                masterFont = mGraphicContainer.TimesFontClone
            Case PDFCommon.PDFType1Fonts.Font_CourierB
                masterFont = mGraphicContainer.CourierFontClone
                styleBit = FontStyle.Bold
            Case PDFCommon.PDFType1Fonts.Font_CourierI
                masterFont = mGraphicContainer.CourierFontClone
                styleBit = FontStyle.Italic
            Case PDFCommon.PDFType1Fonts.Font_CourierBI
                masterFont = mGraphicContainer.CourierFontClone
                styleBit = FontStyle.Bold Or FontStyle.Italic
            Case PDFCommon.PDFType1Fonts.Font_HelveticaB
                masterFont = mGraphicContainer.ArialFontClone
                styleBit = FontStyle.Bold
            Case PDFCommon.PDFType1Fonts.Font_HelveticaI
                masterFont = mGraphicContainer.ArialFontClone
                styleBit = FontStyle.Italic
            Case PDFCommon.PDFType1Fonts.Font_HelveticaBI
                masterFont = mGraphicContainer.ArialFontClone
                styleBit = FontStyle.Bold Or FontStyle.Italic
            Case PDFCommon.PDFType1Fonts.Font_TimesB
                masterFont = mGraphicContainer.TimesFontClone
                styleBit = FontStyle.Bold
            Case PDFCommon.PDFType1Fonts.Font_TimesI
                masterFont = mGraphicContainer.TimesFontClone
                styleBit = FontStyle.Italic
            Case PDFCommon.PDFType1Fonts.Font_TimesBI
                masterFont = mGraphicContainer.TimesFontClone
                styleBit = FontStyle.Bold Or FontStyle.Italic
            Case PDFCommon.PDFType1Fonts.Font_Symbol
                masterFont = mGraphicContainer.SymbolFontClone
            Case PDFCommon.PDFType1Fonts.Font_Ding
                masterFont = mGraphicContainer.WingDingFontClone
        End Select

        mLastCalledFontID = type
        ' An unsupported type clears the cache and returns Nothing.
        If masterFont Is Nothing Then
            mLastCalledFont = Nothing
        Else
            ' The base font's unit (points) is kept, so size is in points.
            mLastCalledFont = New Font(masterFont.FontFamily, size, styleBit, masterFont.Unit)
        End If
        Return mLastCalledFont
    End Function

#End Region

#Region "Get String Size and Substring Size Methods"

    ''' <summary>Return the size of a string in the given font.</summary>
    ''' <param name="fnt">Font to print string with.</param>
    ''' <param name="txt">Text to be printed.</param>
    Public Function GetStringSize(ByVal fnt As Font, ByVal txt As String) As SizeF
        Dim retSize As SizeF = SizeF.Empty

        ' Returns before any graphics setup, so empty text costs nothing.
        If String.IsNullOrEmpty(txt) Then
            Return SizeF.Empty
        End If

        SetUpGraphics()

        'determine size of string and find array marking string measurements.
        Dim strSize As SizeF = mGraphic.MeasureString(txt, fnt)
        Dim strRect As New RectangleF(0, 0, strSize.Width, strSize.Height)
        Dim newFormat As StringFormat = StringFormat.GenericDefault
        Dim newRange() As CharacterRange = {New CharacterRange(0, txt.Length)}
        newFormat.SetMeasurableCharacterRanges(newRange)
        Dim allRanges() As Region = mGraphic.MeasureCharacterRanges(txt, fnt, strRect, newFormat)
        If allRanges IsNot Nothing AndAlso allRanges.Length > 0 Then
            retSize = allRanges(0).GetBounds(mGraphic).Size
        End If
        If allRanges IsNot Nothing Then
            For Each rgn As Region In allRanges
                rgn.Dispose()
            Next
        End If

        TearDownGraphics()
        Return retSize
    End Function


    ''' <summary>Return the size of a sub string in the given font.</summary>
    ''' <param name="fnt">Font to print string with.</param>
    ''' <param name="txt">Text to be printed.</param>
    ''' <param name="startPos">First character to be measured.</param>
    ''' <param name="endPos">Last character to be measured.</param>
    Public Function GetSubstringSize(ByVal fnt As Font, ByVal txt As String, ByVal startPos As Integer, ByVal endPos As Integer) As SizeF
        Dim retSize As SizeF = SizeF.Empty

        If String.IsNullOrEmpty(txt) Then
            ' Unlike GetStringSize, empty text is an error here.
            Throw New ArgumentNullException
        End If

        'check bounds.
        If startPos < 0 OrElse startPos >= txt.Length OrElse endPos < 0 OrElse endPos >= txt.Length OrElse endPos < startPos Then
            Throw New ArgumentOutOfRangeException
        End If

        SetUpGraphics()

        'determine size of string and find array marking string measurements.
        Dim strSize As SizeF = mGraphic.MeasureString(txt, fnt)
        Dim strRect As New RectangleF(0, 0, strSize.Width, strSize.Height)
        Dim newFormat As StringFormat = StringFormat.GenericDefault
        ' Inclusive end gives the count. Example: startPos 2 and endPos 4 give CharacterRange(2,
        ' 3).
        Dim newRange() As CharacterRange = {New CharacterRange(startPos, endPos - startPos + 1)}
        newFormat.SetMeasurableCharacterRanges(newRange)
        Dim allRanges() As Region = mGraphic.MeasureCharacterRanges(txt, fnt, strRect, newFormat)
        If allRanges IsNot Nothing AndAlso allRanges.Length > 0 Then
            ' Only the size of the substring's bounds is returned; its offset within the string is
            ' discarded.
            retSize = allRanges(0).GetBounds(mGraphic).Size
        End If
        If allRanges IsNot Nothing Then
            For Each rgn As Region In allRanges
                rgn.Dispose()
            Next
        End If


        TearDownGraphics()
        Return retSize
    End Function

#End Region

End Module
