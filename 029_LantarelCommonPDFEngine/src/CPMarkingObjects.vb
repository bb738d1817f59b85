Option Explicit On
Option Strict On

''' <summary>
''' Members of a Module are reachable without qualifying them by the module name, so these classes
''' can be named directly inside the namespace.
''' </summary>
Public Module CPMarkingObjects
' ===============================================================
' CPScratchPad classes
' ===============================================================

#Region " Marking Objects "

    ''' <summary> Marking Object classes. </summary>
    Public Class CPScratchPad
        ''' <summary>Initializes a CPScratchPad object.</summary>
        Public Sub New()
            ' This runs for every new pad, before any of its collections is used.
            FontFunctions.SetUpGraphics()
        End Sub
        ''' <summary>
        ''' ReadOnly fixes which list each field refers to; the lists' contents can still be changed
        ''' freely.
        ''' </summary>
        Public Readonly Rectangles As New CPRectangles()
        Public Readonly Lines As New CPLines()
        Public Readonly Paths As New CPPaths()
        Public Readonly PathImages As New CPPathImages()
        Public Readonly Texts As New CPTexts()
        ''' <summary>Summarizes the dimensions of the CPScratchPad. Paths, and Path Images 
        ''' are included using the rectangle that encloses vertices or image corners.
        ''' <p/> If all object collections are empty, Empty is returned.</summary>
        ''' <param name="includeDescent">If true, do not ignore the text descent.</param>
        ''' <returns>Singular rectangle that best summarizes the portion of collection at origin.</returns>
        Public Function GetDimensions(Optional ByVal includeDescent As Boolean = False) As PDFCommon.PDFRectangleF
            ' The four sentinels start inverted: x1 and y2 sit at the largest Single and x2 and y1
            ' at the most negative, so the first coordinate seen replaces each one. Here y1 is the
            ' running top, the largest Y, and y2 the running bottom, the smallest Y. This follows
            ' a Y-up convention, matching TranslatePad, where a positive offset moves things up.
            Dim x1 As Single = Single.MaxValue
            Dim x2 As Single = Single.MinValue
            Dim y1 As Single = Single.MinValue
            Dim y2 As Single = Single.MaxValue

            ' We need to find a "bounding box" of sorts that takes into consideration
            ' the maximum and minimum coordinates occupied by the rectangles:
            For Each cr In Rectangles
                ' Top is compared against the running maximum Y, and Bottom against the running
                ' minimum Y. Border width is not added to the rectangle's edges.
                If cr.Rectangle.Top > y1 Then
                    y1 = cr.Rectangle.Top
                End If
                If cr.Rectangle.Bottom < y2 Then
                    y2 = cr.Rectangle.Bottom
                End If
                If cr.Rectangle.Left < x1 Then
                    x1 = cr.Rectangle.Left
                End If
                If cr.Rectangle.Right > x2 Then
                    x2 = cr.Rectangle.Right
                End If
            Next cr

            ' We need to do the same with the lines:
            For Each ln In Lines
                ' Both endpoints are tested on both axes, because either end may be the higher or
                ' the more leftward one. Stroke width and cap style are not added, so the bounds
                ' follow the centreline endpoints only.
                If ln.StartPosition.Y > y1 Then
                    y1 = ln.StartPosition.Y
                End If
                If ln.EndPosition.Y > y1 Then
                    y1 = ln.EndPosition.Y
                End If
                If ln.StartPosition.Y < y2 Then
                    y2 = ln.StartPosition.Y
                End If
                If ln.EndPosition.Y < y2 Then
                    y2 = ln.EndPosition.Y
                End If

                If ln.StartPosition.X < x1 Then
                    x1 = ln.StartPosition.X
                End If
                If ln.EndPosition.X < x1 Then
                    x1 = ln.EndPosition.X
                End If
                If ln.StartPosition.X > x2 Then
                    x2 = ln.StartPosition.X
                End If
                If ln.EndPosition.X > x2 Then
                    x2 = ln.EndPosition.X
                End If
            Next ln

            For Each pth In Paths
                ' Only the vertices count. A path with no points adds nothing, and stroke width,
                ' joins and miter limit are not added.
                For Each pt In pth.PathPoints
                    If pt.Y > y1 Then
                        y1 = pt.Y
                    End If
                    If pt.Y < y2 Then
                        y2 = pt.Y
                    End If

                    If pt.X < x1 Then
                        x1 = pt.X
                    End If
                    If pt.X > x2 Then
                        x2 = pt.X
                    End If
                Next pt
            Next pth

            For Each img In PathImages
                ' Images are treated as a square of side ImageSize centred on ImageCenter, so each
                ' edge lies half the size from the centre. For example, centre (5, 5) with size 10
                ' spans 0 to 10 on both axes. Line width is not added.
                Dim sz As Single = img.ImageSize / 2
                If img.ImageCenter.Y + sz > y1 Then
                    y1 = img.ImageCenter.Y + sz
                End If
                If img.ImageCenter.Y - sz < y2 Then
                    y2 = img.ImageCenter.Y - sz
                End If

                If img.ImageCenter.X + sz > x2 Then
                    x2 = img.ImageCenter.X + sz
                End If
                If img.ImageCenter.X - sz < x1 Then
                    x1 = img.ImageCenter.X - sz
                End If
            Next img

            ' Every CPText contributes its Location, even one whose text is empty. That includes a
            ' placeholder from CPTexts.AddNew(), which sits at (0, 0) with zero width and
            ' stretches the bounds to reach that point.
            For Each cpt In Texts
                ' The three cases place the text box differently around Location, with Ascent
                ' always measured away from Location and Descent toward the other side. An
                ' orientation value not listed here adds nothing to the bounds.
                Select Case cpt.Orientation

                    Case PDFCommon.CPTextOrientation.LeftToRight
                        ' With left-to-right text, Location is on the baseline. The top is the
                        ' baseline plus Ascent: for example, Y = 2 with Ascent = 9 gives a top of
                        ' 11.
                        If cpt.Location.Y + cpt.Ascent > y1 Then
                            y1 = cpt.Location.Y + cpt.Ascent
                        End If
                        ' This following if-else statement was introduced to allow CPText descenders to be taken into consideration- if wanted.
                        If includeDescent = True Then
                            ' The descender hangs below the baseline. With Y = 2 and Descent = 3,
                            ' the bottom becomes -1 instead of 2.
                            If cpt.Location.Y - cpt.Descent < y2 Then
                                y2 = cpt.Location.Y - cpt.Descent
                            End If
                        ElseIf cpt.Location.Y < y2 Then
                            ' Without includeDescent the baseline counts as the bottom, so
                            ' descenders fall outside the returned rectangle.
                            y2 = cpt.Location.Y
                        End If
                        If cpt.Location.X < x1 Then
                            x1 = cpt.Location.X
                        End If
                        ' I think the width is a piece of junk, here, but.....
                        If cpt.Location.X + cpt.TextSize.Width > x2 Then
                            ' Only TextSize.Width is used; TextSize.Height plays no part in the
                            ' bounds for any orientation. For example, X = 1 with Width = 40 gives
                            ' a right edge of 41.
                            x2 = cpt.Location.X + cpt.TextSize.Width
                        End If

                    Case PDFCommon.CPTextOrientation.TopToBottom
                        ' Top-to-bottom text runs downward from Location. Location.Y is therefore
                        ' the top, and the text ends Width below it.
                        If cpt.Location.Y > y1 Then
                            y1 = cpt.Location.Y
                        End If
                        ' For example, Y = 50 with Width = 40 gives a bottom of 10.
                        If cpt.Location.Y - cpt.TextSize.Width < y2 Then
                            y2 = cpt.Location.Y - cpt.TextSize.Width
                        End If

                        ' For top-to-bottom text, Ascent extends to the right of Location.X,
                        ' toward +X.
                        If cpt.Location.X + cpt.Ascent > x2 Then
                            x2 = cpt.Location.X + cpt.Ascent
                        End If
                        ' This if-else statement was also introduced to allow CPText descenders to be taken into consideration - if wanted.
                        If includeDescent = True Then
                            ' Here Descent extends to the left of Location.X, the side opposite
                            ' the ascent.
                            If cpt.Location.X - cpt.Descent < x1 Then
                                x1 = cpt.Location.X - cpt.Descent
                            End If
                        ElseIf cpt.Location.X < x1 Then
                            x1 = cpt.Location.X
                        End If

                    Case PDFCommon.CPTextOrientation.BottomToTop
                        ' Bottom-to-top text runs upward from Location. Location.Y is therefore
                        ' the bottom, and the text ends Width above it.
                        If cpt.Location.Y + cpt.TextSize.Width > y1 Then
                            y1 = cpt.Location.Y + cpt.TextSize.Width
                        End If
                        If cpt.Location.Y < y2 Then
                            y2 = cpt.Location.Y
                        End If

                        ' For bottom-to-top text, Ascent extends to the left of Location.X, toward
                        ' -X, which mirrors the top-to-bottom case.
                        If cpt.Location.X - cpt.Ascent < x1 Then
                            x1 = cpt.Location.X - cpt.Ascent
                        End If
                        ' This if- else statement made to allow CPText descenders to be included in 
                        ' the size and location calculations - if wanted.
                        If includeDescent = True Then
                            ' Here Descent extends to the right of Location.X.
                            If cpt.Location.X + cpt.Descent > x2 Then
                                x2 = cpt.Location.X + cpt.Descent
                            End If
                        ElseIf cpt.Location.X > x2 Then
                            x2 = cpt.Location.X
                        End If
                    End Select
                Next cpt

            ' If any direction is messed up then we don't have an answer.
            If x1 > x2 Then
                ' No object has updated the x sentinels, so x1 still holds Single.MaxValue and x2
                ' Single.MinValue. This happens when every collection is empty, or holds only
                ' paths with no points. Only the x pair is tested, because every object that
                ' contributes anything updates x1 and x2 in the same pass as y1 and y2.
                Return (PDFCommon.PDFRectangleF.Empty)
            End If
            ' The result is anchored at its lower-left corner: the smallest X and the smallest Y
            ' (y2). For example, x1 = 1, x2 = 41, y1 = 11 and y2 = 2 give location (1, 2) and size
            ' 40 x 9.
            Dim loc As New PointF(x1, y2)

            Dim height As Single = y1 - y2
            ' A negative height is clamped to zero, so the result never has a negative size. The
            ' location stays at y2.
            If height < 0 Then
                height = 0
            End If
            Dim width As Single = x2 - x1
            ' A negative width is clamped the same way.
            If width < 0 Then
                width = 0
            End If

            Return New PDFCommon.PDFRectangleF(loc, New SizeF(width, height))
        End Function
        ''' <summary>Moves every object in the scratchpad a specified number of units
        ''' on the x-axis, and on the y-axis.</summary>
        ''' <param name="offset">Distance to translate; positive values shift up or right, 
        ''' negatives shift down or left.</param>
        Public Sub TranslatePad(ByVal offset As SizeF)
            For Each rec In Rectangles
                ' Rectangle and Location are fields, so this assignment changes the stored
                ' rectangle in place.
                rec.Rectangle.Location += offset
            Next rec
            For Each ln In Lines
                ' Both ends move by the same offset, so the line keeps its length and direction.
                ln.StartPosition += offset
                ln.EndPosition += offset
            Next ln
            For Each pth In Paths
                ' A PointF is a value type, so each list entry is replaced.
                For i As Integer = 0 To pth.PathPoints.Count - 1
                    pth.PathPoints(i) += offset
                Next i
            Next pth
            For Each pic In PathImages
                ' Only the centre moves; ImageSize is unchanged.
                pic.ImageCenter += offset
            Next pic
            For Each t In Texts
                ' Only Location moves; the cached text metrics do not depend on position and need
                ' no refresh.
                t.Location += offset
            Next t
        End Sub
        ''' <summary>Translates pad so that lowest edge of GetDimensions aligns with the X-axis.</summary>
        ''' <remarks>Only moves along Y-axis. Only moves if necessary.</remarks>
        Public Sub MoveToXAxis()
            ' Bounds are taken without descent, so the text baseline, not the descender, is what
            ' lands on y = 0.
            Dim dimensions As PDFCommon.PDFRectangleF = GetDimensions()
            ' An empty pad has nothing to move. When the bottom is already exactly zero, the pad
            ' is left untouched.
            If Not dimensions.IsEmpty AndAlso dimensions.Y <> 0F Then
                ' Only Y changes. For example, a bottom edge at 7.5 moves down by 7.5, and one at
                ' -2 moves up by 2.
                TranslatePad(New SizeF(0, -dimensions.Y))
            End If
        End Sub
        ''' <summary>Clears the scratchpad of all objects and collections.</summary>
        Public Sub Clear()
            ' The collections are ReadOnly fields and are emptied in place, so references to them
            ' held elsewhere stay valid and see the empty lists.
            Rectangles.Clear()
            Lines.Clear()
            Paths.Clear()
            PathImages.Clear()
            Texts.Clear()
        End Sub
    End Class

#End Region

#Region " CPText "

    ''' <summary>This class is a representation of a string of text (by means of CPFontIDs) 
    ''' that has been drawn into an imaginary rectangle, for the
    ''' purpose of defining how that text should be placed and printed on the PDF page.
    ''' This class is used only by the PDFEngine object.</summary>
    Public Class CPText
        Implements ICloneable
        ''' <summary>Initializes a new instance of the CPText class.</summary>
        Public Sub New()
        End Sub
        ''' <summary>Initializes a new instance of the CPText class with the specified
        ''' font and size.</summary>
        ''' <param name="txt">String to use as text.</param>
        ''' <param name="fntID">Font ID to use.</param>
        ''' <param name="fntSize">Font size to use. Do not pass a negative value; Do not pass
        ''' a value smaller than four, or greater than 250. Raises ArgumentOutOfRangeException.</param>
        ''' <remarks>Type One fonts are not immutable, so embedding special characters
        ''' in strings may effect the quality of font rendering, including offset and character
        ''' placement. These characters include newline, former newline, vertical tab, backspace,
        ''' tab, form feed, line feed, carriage return, and undefined.</remarks>
        Public Sub New(ByVal txt As String, ByVal fntID As PDFCommon.PDFType1Fonts, ByVal fntSize As Single)
            ' The text is checked before the size, so a string with positional characters throws
            ' ArgumentException even when the size is also out of range.
            If PDFCommon.StringUsesPositionalCharacters(txt) Then
                Throw New ArgumentException()
            End If
            ' The accepted range is inclusive: 4 and 250 are both valid. This is the same rule the
            ' FontSize setter applies.
            If (fntSize < 4) OrElse (fntSize > 250F) Then
                Throw New ArgumentOutOfRangeException()
            End If
            ' Fields are assigned only after both checks pass.
            mText = txt
            mFontSize = fntSize
            mFontID = fntID
            ' Metrics are measured once here, after text, size and font are all set, so the
            ' measurement uses the final values.
            SetTextSizes()
        End Sub
        Private mText As String = ""
        Private mFontID As PDFCommon.PDFType1Fonts = PDFCommon.PDFType1Fonts.Font_Helvetica
        Private mFontSize As Single = 12
        Private mTextSize As SizeF = SizeF.Empty
        Private mLineHeight As Single = 0
        Private mAscent As Single = 0
        Private mDescent As Single = 0
        ''' <summary>Gets and sets the text string of the current instance. Setting the text
        ''' element recalculates the TextSize and LineHeight properties.</summary>
        ''' <remarks>Type One fonts are not immutable, so embedding special characters
        ''' in strings may effect the quality of font rendering, including offset and character
        ''' placement. These characters include newline, former newline, vertical tab, backspace,
        ''' tab, form feed, line feed, carriage return, and undefined.</remarks>
        ''' <exception cref="ArgumentException">Thrown when an attempt is made to assign a text string containing positional characters.</exception>
        Public Property Text() As String
            Get
                Return mText
            End Get
            Set(ByVal value As String)
                ' The check comes before the assignment, so a rejected value leaves the previous
                ' text and metrics in place.
                If PDFCommon.StringUsesPositionalCharacters(value) Then
                    Throw New ArgumentException()
                End If
                mText = value
                ' Every change to text, font or size re-measures. A caller setting all three
                ' through the properties measures three times, whereas the three-argument
                ' constructor measures once.
                SetTextSizes()
            End Set
        End Property
        ''' <summary>Gets and sets the font ID of the current instance. Setting
        ''' the font ID recalculates the TextSize and LineHeight properties.</summary>
        Public Property FontID() As PDFCommon.PDFType1Fonts
            Get
                Return mFontID
            End Get
            Set(ByVal value As PDFCommon.PDFType1Fonts)
                ' No range check applies to the font ID; any value is stored and measured.
                mFontID = value
                SetTextSizes()
            End Set
        End Property
        ''' <summary>Gets and sets the font size of the current instance. Setting the fontSize
        ''' recalculates the TextSize and LineHeight properties.</summary>
        ''' <remarks> Do not pass a negative value; Do not pass
        ''' a value smaller than four, or greater than 250. Raises ArgumentOutOfRangeException.</remarks>
        ''' <exception cref="ArgumentOutOfRangeException">Raised when attempt is made to set font size out of bounds.</exception>
        Public Property FontSize() As Single
            Get
                Return mFontSize
            End Get
            Set(ByVal value As Single)
                ' The accepted range is 4 to 250 inclusive; a rejected value leaves the size and
                ' metrics unchanged.
                If value < 4 OrElse value > 250F Then
                    Throw New ArgumentOutOfRangeException()
                End If
                mFontSize = value
                SetTextSizes()
            End Set
        End Property

        ''' <summary>Gets the line height of the current font face.</summary>
        ReadOnly Property LineHeight() As Single
            Get
                Return mLineHeight
            End Get
        End Property
        ''' <summary>Gets the ascender of the current font face.</summary>
        ReadOnly Property Ascent() As Single
            Get
                Return mAscent
            End Get
        End Property
        ''' <summary>Gets the descender of the current font face.</summary>
        ReadOnly Property Descent() As Single
            Get
                Return mDescent
            End Get
        End Property
        ''' <summary>Gets the internal leading of the current font face.</summary>
        ReadOnly Property InternalLeading() As Single
            Get
                ' This is the point size minus the cell ascent and descent. With size 12, Ascent
                ' 9.6 and Descent 2.4, it gives 0.
                Return mFontSize - mAscent - mDescent
            End Get
        End Property
        ''' <summary>Gets the external leading of the current font face.</summary>
        ReadOnly Property ExternalLeading() As Single
            Get
                ' This is the line height minus the cell ascent and descent. With line height
                ' 13.8, Ascent 9.6 and Descent 2.4, it gives 1.8.
                Return mLineHeight - mAscent - mDescent
            End Get
        End Property
        ''' <summary>Gets the size of the text string, using the current font.</summary>
        ReadOnly Property TextSize() As SizeF
            Get
                ' SizeF is a structure, so callers receive a value, and changing it never alters
                ' the stored size.
                Return New SizeF(mTextSize)
            End Get
        End Property
        ''' <summary>Gets or sets the Color of the text string.</summary>
        Public Color As Color = System.Drawing.Color.Black
        ''' <summary>Gets or sets the Location of the text within an imaginary rectangle.
        ''' The location is the Lower-Left point of the text's smallest enclosing rectangle.</summary>
        Public Location As New PointF(0F, 0F)
        ''' <summary>Gets or sets the text's Orientation. The default is left to right
        ''' (the Location represents the lower-left corner).</summary>
        Public Orientation As PDFCommon.CPTextOrientation = PDFCommon.CPTextOrientation.LeftToRight
        ''' <summary>Gets or sets application defined data.</summary>
        Public Tag As Object = Nothing
        ''' <summary>Returns the measured size of a substring of the text, using the current font.</summary>
        ''' <param name="startPos">Index of first character to measure.</param>
        ''' <param name="endPos">Index of last character to measure.</param>
        Public Function SubstringSize(ByVal startPos As Integer, ByVal endPos As Integer) As SizeF
            ' Empty or null text yields SizeF.Empty without looking up a font.
            If String.IsNullOrEmpty(mText) Then
                Return SizeF.Empty
            End If
            ' startPos and endPos are passed through unchanged and are not range-checked here;
            ' both are character indexes into Text.
            Return FontFunctions.GetSubstringSize(FontFunctions.GetFont(mFontID, mFontSize), mText, startPos, endPos)
        End Function
        ''' <summary>Sets fields relating to text size and descent. Called when properties
        ''' relating to text are updated.</summary>
        Private Sub SetTextSizes()
            ' Null and empty text are both handled here without creating a font. Only TextSize is
            ' reset; LineHeight, Ascent and Descent keep whatever values they last held. On a new
            ' instance they keep their initial zeros.
            If String.IsNullOrEmpty(mText) Then
                mTextSize = SizeF.Empty
            Else
                Dim f As Font = FontFunctions.GetFont(mFontID, mFontSize)
                Dim ff As FontFamily = f.FontFamily
                Dim s As SizeF = FontFunctions.GetStringSize(f, mText)

                ' Prevent compound rounding error:
                mLineHeight = CSng((CDbl(ff.GetLineSpacing(f.Style)) / CDbl(ff.GetEmHeight(f.Style))) * CDbl(mFontSize))
                ' With a cell descent of 200 on an em of 1000 at size 12, Descent = 2.4.
                mDescent = CSng((CDbl(ff.GetCellDescent(f.Style)) / CDbl(ff.GetEmHeight(f.Style))) * CDbl(mFontSize))
                ' With a cell ascent of 800 on an em of 1000 at size 12, Ascent = 9.6.
                mAscent = CSng((CDbl(ff.GetCellAscent(f.Style)) / CDbl(ff.GetEmHeight(f.Style))) * CDbl(mFontSize))

                ' The measured size comes from FontFunctions.GetStringSize, not from the family
                ' metrics above. Its height need not equal LineHeight.
                mTextSize.Height = s.Height
                mTextSize.Width = s.Width
            End If
        End Sub
        ''' <summary>Duplicates the
        ''' current instance of CPText as a new instance.</summary>
        ''' <returns>Reference to a new instance of CPText with all data fields equaling
        ''' current instance.</returns>
        Public Function Clone() As Object Implements System.ICloneable.Clone
            ' Fields are copied directly rather than through the properties, so the clone skips
            ' validation and re-measuring and keeps exactly the same cached metrics.
            Dim c As New CPText()
            c.mText = mText
            c.mFontID = mFontID
            c.mFontSize = mFontSize
            c.mTextSize.Height = mTextSize.Height
            c.mTextSize.Width = mTextSize.Width

            c.Color = Me.Color
            ' Location is a field, so its members can be set one by one on the new instance.
            c.Location.X = Me.Location.X
            c.Location.Y = Me.Location.Y
            c.Orientation = Me.Orientation
            c.mLineHeight = Me.mLineHeight
            c.mAscent = Me.mAscent
            c.mDescent = Me.mDescent
            ' Tag is copied as a reference, so the clone and the original share the same tag
            ' object.
            c.Tag = Me.Tag
            Return c
        End Function
    End Class
    ''' <summary>Represents a collection of CPText objects. Provides methods used to
    ''' create instances of and add CPTexts to the collection.</summary>
    Public Class CPTexts
        Inherits List(Of CPText)
        ''' <summary>Initializes a new instance of the CPTexts class.</summary>
        Public Sub New()
        End Sub
        ''' <summary>Creates a new instance of CPText, and adds it to the list.</summary>
        ''' <returns>Newly created instance of CPText.</returns>
        Public Function AddNew() As CPText
            ' This bypasses the validating constructor. The new text is empty, uses Helvetica at
            ' size 12, and has zero metrics until Text, FontID or FontSize is set.
            Dim txt As New CPText()
            Add(txt)
            Return txt
        End Function
        ''' <summary>Creates a new instance of CPText based on passed values,
        ''' and adds it to the list.</summary>
        ''' <param name="txt">String to use as text.</param>
        ''' <param name="fntID">Font ID to use.</param>
        ''' <param name="fntSize">Font size to use. Do not pass a negative value; Do not pass
        ''' a value smaller than four, or greater than 250. Raises ArgumentOutOfRangeException.</param>
        ''' <returns>Newly created instance of CPText.</returns>
        ''' <remarks>Type One fonts are not immutable, so embedding special characters
        ''' in strings may effect the quality of font rendering, including offset and character
        ''' placement. These characters include newline, former newline, vertical tab, backspace,
        ''' tab, form feed, line feed, carriage return, and undefined.</remarks>
        Public Function AddNew(ByVal txt As String, ByVal fntID As PDFCommon.PDFType1Fonts, _
         ByVal fntSize As Single) As CPText
            Dim t As New CPText(txt, fntID, fntSize)
            Add(t)
            Return t
        End Function
        ''' <summary>Creates a new instance of CPText based on passed values,
        ''' and adds it to the list.</summary>
        ''' <param name="txt">String to use as text.</param>
        ''' <param name="fntID">Font ID to use.</param>
        ''' <param name="fntSize">Font size to use. Do not pass a negative value; Do not pass
        ''' a value smaller than four, or greater than 250. Raises ArgumentOutOfRangeException.</param>
        ''' <param name="col">Color to use.</param>
        ''' <returns>Newly created instance of CPText.</returns>
        ''' <remarks>Type One fonts are not immutable, so embedding special characters
        ''' in strings may effect the quality of font rendering, including offset and character
        ''' placement. These characters include newline, former newline, vertical tab, backspace,
        ''' tab, form feed, line feed, carriage return, and undefined.</remarks>
        Public Function AddNew(ByVal txt As String, ByVal fntID As PDFCommon.PDFType1Fonts, _
         ByVal fntSize As Single, ByVal col As Color) As CPText
            ' The shorter overloads fill in defaults: a location of (0, 0), black, and
            ' left-to-right.
            Return AddNew(txt, fntID, fntSize, PointF.Empty, col, PDFCommon.CPTextOrientation.LeftToRight)
        End Function
        ''' <summary>Creates a new instance of CPText based on passed values,
        ''' and adds it to the list.</summary>
        ''' <param name="txt">String to use as text.</param>
        ''' <param name="fntID">Font ID to use.</param>
        ''' <param name="fntSize">Font size to use. Do not pass a negative value; Do not pass
        ''' a value smaller than four, or greater than 250. Raises ArgumentOutOfRangeException.</param>
        ''' <param name="orient">Text orientation to use.</param>
        ''' <returns>Newly created instance of CPText.</returns>
        ''' <remarks>Type One fonts are not immutable, so embedding special characters
        ''' in strings may effect the quality of font rendering, including offset and character
        ''' placement. These characters include newline, former newline, vertical tab, backspace,
        ''' tab, form feed, line feed, carriage return, and undefined.</remarks>
        Public Function AddNew(ByVal txt As String, ByVal fntID As PDFCommon.PDFType1Fonts, _
         ByVal fntSize As Single, ByVal orient As PDFCommon.CPTextOrientation) As CPText
            Return AddNew(txt, fntID, fntSize, PointF.Empty, Color.Black, orient)
        End Function
        ''' <summary>Creates a new instance of CPText based on passed values,
        ''' and adds it to the list.</summary>
        ''' <param name="txt">String to use as text.</param>
        ''' <param name="fntID">Font ID to use.</param>
        ''' <param name="fntSize">Font size to use. Do not pass a negative value; Do not pass
        ''' a value smaller than four, or greater than 250. Raises ArgumentOutOfRangeException.</param>
        ''' <param name="orient">Text orientation to use.</param>
        ''' <param name="col">Color to use.</param>
        ''' <returns>Newly created instance of CPText.</returns>
        ''' <remarks>Type One fonts are not immutable, so embedding special characters
        ''' in strings may effect the quality of font rendering, including offset and character
        ''' placement. These characters include newline, former newline, vertical tab, backspace,
        ''' tab, form feed, line feed, carriage return, and undefined.</remarks>
        Public Function AddNew(ByVal txt As String, ByVal fntID As PDFCommon.PDFType1Fonts, _
         ByVal fntSize As Single, ByVal col As Color, _
         ByVal orient As PDFCommon.CPTextOrientation) As CPText
            Return AddNew(txt, fntID, fntSize, PointF.Empty, col, orient)
        End Function
        ''' <summary>Creates a new instance of CPText based on passed values,
        ''' and adds it to the list.</summary>
        ''' <param name="txt">String to use as text.</param>
        ''' <param name="fntID">Font ID to use.</param>
        ''' <param name="fntSize">Font size to use. Do not pass a negative value; Do not pass
        ''' a value smaller than four, or greater than 250. Raises ArgumentOutOfRangeException.</param>
        ''' <param name="loc">Location to use.</param>
        ''' <returns>Newly created instance of CPText.</returns>
        ''' <remarks>Type One fonts are not immutable, so embedding special characters
        ''' in strings may effect the quality of font rendering, including offset and character
        ''' placement. These characters include newline, former newline, vertical tab, backspace,
        ''' tab, form feed, line feed, carriage return, and undefined.</remarks>
        Public Function AddNew(ByVal txt As String, ByVal fntID As PDFCommon.PDFType1Fonts, _
         ByVal fntSize As Single, ByVal loc As PointF) As CPText
            Return AddNew(txt, fntID, fntSize, loc, Color.Black, PDFCommon.CPTextOrientation.LeftToRight)
        End Function
        ''' <summary>Creates a new instance of CPText based on passed values,
        ''' and adds it to the list.</summary>
        ''' <param name="txt">String to use as text.</param>
        ''' <param name="fntID">Font ID to use.</param>
        ''' <param name="fntSize">Font size to use. Do not pass a negative value; Do not pass
        ''' a value smaller than four, or greater than 250. Raises ArgumentOutOfRangeException.</param>
        ''' <param name="bottom">Bottom position</param>
        ''' <param name="left">Left position</param>
        ''' <returns>Newly created instance of CPText.</returns>
        ''' <remarks>Type One fonts are not immutable, so embedding special characters
        ''' in strings may effect the quality of font rendering, including offset and character
        ''' placement. These characters include newline, former newline, vertical tab, backspace,
        ''' tab, form feed, line feed, carriage return, and undefined.</remarks>
        Public Function AddNew(ByVal txt As String, ByVal fntID As PDFCommon.PDFType1Fonts, _
         ByVal fntSize As Single, ByVal bottom As Single, ByVal left As Single) As CPText
            Return AddNew(txt, fntID, fntSize, left, bottom, Color.Black, PDFCommon.CPTextOrientation.LeftToRight)
        End Function
        ''' <summary>Creates a new instance of CPText based on passed values,
        ''' and adds it to the list.</summary>
        ''' <param name="txt">String to use as text.</param>
        ''' <param name="fntID">Font ID to use.</param>
        ''' <param name="fntSize">Font size to use. Do not pass a negative value; Do not pass
        ''' a value smaller than four, or greater than 250. Raises ArgumentOutOfRangeException.</param>
        ''' <param name="loc">Location to use.</param>
        ''' <param name="col">Color to use.</param>
        ''' <returns>Newly created instance of CPText.</returns>
        ''' <remarks>Type One fonts are not immutable, so embedding special characters
        ''' in strings may effect the quality of font rendering, including offset and character
        ''' placement. These characters include newline, former newline, vertical tab, backspace,
        ''' tab, form feed, line feed, carriage return, and undefined.</remarks>
        Public Function AddNew(ByVal txt As String, ByVal fntID As PDFCommon.PDFType1Fonts, _
         ByVal fntSize As Single, ByVal loc As PointF, ByVal col As Color) As CPText
            Return AddNew(txt, fntID, fntSize, loc, col, PDFCommon.CPTextOrientation.LeftToRight)
        End Function
        ''' <summary>Creates a new instance of CPText based on passed values,
        ''' and adds it to the list.</summary>
        ''' <param name="txt">String to use as text.</param>
        ''' <param name="fntID">Font ID to use.</param>
        ''' <param name="fntSize">Font size to use. Do not pass a negative value; Do not pass
        ''' a value smaller than four, or greater than 250. Raises ArgumentOutOfRangeException.</param>
        ''' <param name="bottom">Bottom position</param>
        ''' <param name="left">Left position</param>
        ''' <param name="col">Color to use.</param>
        ''' <returns>Newly created instance of CPText.</returns>
        ''' <remarks>Type One fonts are not immutable, so embedding special characters
        ''' in strings may effect the quality of font rendering, including offset and character
        ''' placement. These characters include newline, former newline, vertical tab, backspace,
        ''' tab, form feed, line feed, carriage return, and undefined.</remarks>
        Public Function AddNew(ByVal txt As String, ByVal fntID As PDFCommon.PDFType1Fonts, _
         ByVal fntSize As Single, ByVal bottom As Single, ByVal left As Single, _
         ByVal col As Color) As CPText
            Return AddNew(txt, fntID, fntSize, left, bottom, col, PDFCommon.CPTextOrientation.LeftToRight)
        End Function

        ''' <summary>Creates a new instance of CPText based on passed values,
        ''' and adds it to the list.</summary>
        ''' <param name="txt">String to use as text.</param>
        ''' <param name="fntID">Font ID to use.</param>
        ''' <param name="fntSize">Font size to use.Do not pass a negative value; Do not pass
        ''' a value smaller than four, or greater than 250. Raises ArgumentOutOfRangeException.</param>
        ''' <param name="col">Color to use.</param>
        ''' <param name="orient">Text orientation to use.</param>
        ''' <param name="loc">Location to use.</param>
        ''' <returns>Newly created instance of CPText.</returns>
        ''' <remarks>Type One fonts are not immutable, so embedding special characters
        ''' in strings may effect the quality of font rendering, including offset and character
        ''' placement. These characters include newline, former newline, vertical tab, backspace,
        ''' tab, form feed, line feed, carriage return, and undefined.</remarks>
        Public Function AddNew(ByVal txt As String, ByVal fntID As PDFCommon.PDFType1Fonts, _
         ByVal fntSize As Single, ByVal loc As PointF, ByVal col As Color, _
         ByVal orient As PDFCommon.CPTextOrientation) As CPText
            ' The constructor validates text and size before anything else happens. Add runs last,
            ' so a rejected argument leaves the list unchanged.
            Dim t As New CPText(txt, fntID, fntSize)
            t.Location = loc
            t.Color = col
            t.Orientation = orient
            Add(t)
            Return t
        End Function
        ''' <summary>Creates a new instance of CPText based on passed values,
        ''' and adds it to the list.</summary>
        ''' <param name="txt">String to use as text.</param>
        ''' <param name="fntID">Font ID to use.</param>
        ''' <param name="fntSize">Font size to use. Do not pass a negative value; Do not pass
        ''' a value smaller than four, or greater than 250. Raises ArgumentOutOfRangeException.</param>
        ''' <param name="left">Location of left edge.</param>
        ''' <param name="bottom">Location of bottom edge.</param>
        ''' <param name="col">Color to use.</param>
        ''' <param name="orient">Text orientation to use.</param>
        ''' <returns>Newly created instance of CPText.</returns>
        ''' <remarks>Type One fonts are not immutable, so embedding special characters
        ''' in strings may effect the quality of font rendering, including offset and character
        ''' placement. These characters include newline, former newline, vertical tab, backspace,
        ''' tab, form feed, line feed, carriage return, and undefined.</remarks>
        Public Function AddNew(ByVal txt As String, ByVal fntID As PDFCommon.PDFType1Fonts, _
         ByVal fntSize As Single, ByVal left As Single, ByVal bottom As Single, ByVal col As Color, _
         ByVal orient As PDFCommon.CPTextOrientation) As CPText
            ' Add runs only after the constructor succeeds, so an invalid argument never adds an
            ' entry.
            Dim t As New CPText(txt, fntID, fntSize)
            t.Location.X = left
            t.Location.Y = bottom
            t.Color = col
            t.Orientation = orient
            Add(t)
            Return t
        End Function
        ''' <summary>Adds a clone of CPText to the list.</summary>
        ''' <param name="txt">CPText to clone.</param>
        ''' <returns>A clone of the passed text.</returns>
        ''' <exception cref="ArgumentNullException">Thrown when the passed reference is Nothing.</exception>
        Public Function AddClone(ByVal txt As CPText) As CPText
            ' Checking first makes a Nothing argument raise ArgumentNullException rather than
            ' failing inside Clone.
            If txt Is Nothing Then
                Throw New ArgumentNullException()
            End If
            ' Clone always returns a CPText, so the cast does not yield Nothing here.
            Dim t As CPText = TryCast(txt.Clone(), CPText)
            Add(t)
            Return t
        End Function
        ''' <summary>Returns a List of PDFType1Fonts used in the current instances of CPText.</summary>
        ''' <returns>Collection of PDFType1Fonts used in the instance.</returns>
        Public Function FontsUsed() As List(Of PDFCommon.PDFType1Fonts)
            ' Each font appears once, in the order it is first used. An empty list, or one holding
            ' only Nothing entries, returns an empty list rather than Nothing.
            Dim usedFonts As New List(Of PDFCommon.PDFType1Fonts)()
            For Each t In Me
                ' List(Of CPText) accepts Nothing entries, so they are skipped here.
                If t IsNot Nothing Then
                    If Not usedFonts.Contains(t.FontID) Then
                        usedFonts.Add(t.FontID)
                    End If
                End If
            Next t
            Return usedFonts
        End Function
    End Class

#End Region

#Region " CPLine "

    ''' <summary>This class is a representation of a line ("brush stroke") 
    ''' between two contact points.
    ''' This class is used only by the PDFEngine object.</summary>
    Public Class CPLine
        Implements ICloneable
        ''' <summary>Initializes a new instance of the CPLine class.</summary>
        Public Sub New()
        End Sub
        ''' <summary>Initializes a new instance of the CPLine class with line ends as specified.</summary>
        ''' <param name="p1">P1</param>
        ''' <param name="p2">P2</param>
        Public Sub New(ByVal p1 As PointF, ByVal p2 As PointF)
            StartPosition = p1
            EndPosition = p2
        End Sub
        ''' <summary>Initializes a new instance of the CPLine class with line ends as specified.</summary>
        ''' <param name="x1">The X coordinate of the starting point.</param>
        ''' <param name="y1">The Y coordinate of the starting point.</param>
        ''' <param name="x2">The X coordinate of the ending point.</param>
        ''' <param name="y2">The Y coordinate of the ending point.</param>
        Public Sub New(ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single)
            ' StartPosition and EndPosition are fields, so their coordinates can be set
            ' individually.
            StartPosition.X = x1
            StartPosition.Y = y1
            EndPosition.X = x2
            EndPosition.Y = y2
        End Sub
        ''' <summary>Initializes a new instance of the CPLine class with line ends and width as specified.</summary>
        ''' <param name="p1">P1</param>
        ''' <param name="p2">P2</param>
        ''' <param name="width">The width in inches of the line. Do not pass a value negative 
        ''' or less than 1/1000 of an inch; Do not pass a value greater than 
        ''' 15 inches. Raises ArgumentOutOfRangeException.</param>
        Public Sub New(ByVal p1 As PointF, ByVal p2 As PointF, ByVal width As Single)
            ' Width goes through the property after the endpoints are set, so an out-of-range
            ' width throws from within the constructor.
            Me.New(p1, p2)
            Me.Width = width
        End Sub
        ''' <summary>Initializes a new instance of the CPLine class with line ends and width as specified.</summary>
        ''' <param name="x1">The X coordinate of the starting point.</param>
        ''' <param name="y1">The Y coordinate of the starting point.</param>
        ''' <param name="x2">The X coordinate of the ending point.</param>
        ''' <param name="y2">The Y coordinate of the ending point.</param>
        ''' <param name="width">The width in inches of the line. Do not pass a value negative 
        ''' or less than 1/1000 of an inch; Do not pass a value greater than 
        ''' 15 inches. Raises ArgumentOutOfRangeException.</param>
        Public Sub New(ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single, ByVal width As Single)
            Me.New(x1, y1, x2, y2)
            Me.Width = width
        End Sub
        ''' <summary>Initializes a new instance of the CPLine class with line ends, width, and color as specified.</summary>
        ''' <param name="p1">P1</param>
        ''' <param name="p2">P2</param>
        ''' <param name="width">The width in inches of the line. Do not pass a value negative 
        ''' or less than 1/1000 of an inch; Do not pass a value greater than 
        ''' 15 inches. Raises ArgumentOutOfRangeException.</param>
        ''' <param name="color">The color of the line.</param>
        Public Sub New(ByVal p1 As PointF, ByVal p2 As PointF, ByVal width As Single, ByVal color As Color)
            Me.New(p1, p2, width)
            Me.Color = color
        End Sub
        ''' <summary>Initializes a new instance of the CPLine class with line ends, width, and color as specified.</summary>
        ''' <param name="x1">The X coordinate of the starting point.</param>
        ''' <param name="y1">The Y coordinate of the starting point.</param>
        ''' <param name="x2">The X coordinate of the ending point.</param>
        ''' <param name="y2">The Y coordinate of the ending point.</param>
        ''' <param name="width">The width in inches of the line. Do not pass a value negative 
        ''' or less than 1/1000 of an inch; Do not pass a value greater than 
        ''' 15 inches. Raises ArgumentOutOfRangeException.</param>
        ''' <param name="color">The color of the line.</param>
        Public Sub New(ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single, ByVal width As Single, ByVal color As Color)
            Me.New(x1, y1, x2, y2, width)
            Me.Color = color
        End Sub
        ''' <summary>Width of the line. Do not pass a value negative 
        ''' or less than 1/1000 of an inch; Do not pass a value greater than 
        ''' 15 inches. Raises ArgumentOutOfRangeException.</summary>
        Public Property Width() As Single
            Get
                Return mWidth
            End Get
            Set(ByVal value As Single)
                ' Zero is rejected and 15 is accepted, so the valid range is greater than 0 up to
                ' 15 inclusive.
                If value <= 0 OrElse value > 15 Then
                    Throw New ArgumentOutOfRangeException()
                End If
                mWidth = value
            End Set
        End Property
        Private mWidth As Single = 1
        ''' <summary>StartPosition of the Line.</summary>
        Public StartPosition As PointF = PointF.Empty
        ''' <summary>EndPosition of the Line.</summary>
        Public EndPosition As PointF = PointF.Empty
        ''' <summary>Color of the Line.</summary>
        Public Color As Color = Drawing.Color.Black
        ''' <summary>End cap style of the Line. This property does not need to be specified.
        ''' ButtEnd is the default</summary>
        Public CapStyle As PDFCommon.CPLineCapStyle = PDFCommon.CPLineCapStyle.ButtEnd
        ''' <summary>Style of the Line. This property does not need to be specified.
        ''' Solid is the default</summary>
        Public DashStyle As PDFCommon.CPLineDashStyle = PDFCommon.CPLineDashStyle.Solid
        ''' <summary>Creates a duplicated instance of the line.</summary>
        ''' <returns>New identical instance of the specified line.</returns>
        Public Function Clone() As Object Implements System.ICloneable.Clone
            ' Rebuilding through the constructor passes Width through its validation again. The
            ' value was already accepted once, so the call succeeds.
            Dim L As New CPLine(StartPosition.X, StartPosition.Y, EndPosition.X, EndPosition.Y, Width, Color)
            L.DashStyle = DashStyle
            L.CapStyle = CapStyle
            Return L
        End Function
    End Class
    ''' <summary>Represents a collection of CPLine objects. Provides methods used to 
    ''' create instances of and add CPLines to the collection.</summary>
    Public Class CPLines
        Inherits List(Of CPLine)
        ''' <summary>Initializes a new instance of the CPLines class.</summary>
        Public Sub New()
        End Sub
        ''' <summary>Creates a new instance of CPLine, and adds it to the list.</summary>
        ''' <returns>Newly created instance of CPLine.</returns>
        Public Function AddNew() As CPLine
            Dim l As New CPLine()
            Add(l)
            Return l
        End Function
        ''' <summary>Creates a new instance of CPLine based on passed values,
        ''' and adds it to the list.</summary>
        ''' <param name="p1">Start position.</param>
        ''' <param name="p2">End position.</param>
        ''' <returns>Newly created instance of CPLine.</returns>
        Public Function AddNew(ByVal p1 As PointF, ByVal p2 As PointF) As CPLine
            Return AddNew(p1, p2, Color.Black)
        End Function
        ''' <summary>Creates a new instance of CPLine based on passed values,
        ''' and adds it to the list.</summary>
        ''' <param name="p1">Start position.</param>
        ''' <param name="p2">End position.</param>
        ''' <param name="col">Color to use.</param>
        ''' <returns>Newly created instance of CPLine.</returns>
        Public Function AddNew(ByVal p1 As PointF, ByVal p2 As PointF, ByVal col As Color) As CPLine
            ' Lines added through CPLines always get width 1; use Width afterwards or AddClone to
            ' get another width.
            Dim l As New CPLine(p1, p2, 1, col)
            Add(l)
            Return l
        End Function
        ''' <summary>Creates a new instance of CPline based on passed values,
        ''' and adds it to the list.</summary>
        ''' <param name="x1">The X coordinate of the starting point.</param>
        ''' <param name="y1">The Y coordinate of the starting point.</param>
        ''' <param name="x2">The X coordinate of the ending point.</param>
        ''' <param name="y2">The Y coordinate of the ending point.</param>
        ''' <returns>Newly created instance of CPline.</returns>
        Public Function AddNew(ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single) As CPLine
            Return AddNew(New PointF(x1, y1), New PointF(x2, y2))
        End Function

        ''' <summary>Creates a new instance of CPLine based on passed values,
        ''' and adds it to the list.</summary>
        ''' <param name="x1">The X coordinate of the starting point.</param>
        ''' <param name="y1">The Y coordinate of the starting point.</param>
        ''' <param name="x2">The X coordinate of the ending point.</param>
        ''' <param name="y2">The Y coordinate of the ending point.</param>
        ''' <param name="col">Color to use.</param>
        ''' <returns>Newly created instance of CPLine.</returns>
        Public Function AddNew(ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single, ByVal col As Color) As CPLine
            Return AddNew(New PointF(x1, y1), New PointF(x2, y2), col)
        End Function
        ''' <summary>Adds a clone of CPLine to the current instance of CPLines.</summary>
        ''' <param name="line">CPLine to clone and add.</param>
        ''' <returns>A reference to the cloned instance of CPLine.</returns>
        ''' <exception cref="ArgumentNullException">Thrown when passed reference is Nothing.</exception>
        Public Function AddClone(ByVal line As CPLine) As CPLine
            If line Is Nothing Then
                Throw New ArgumentNullException()
            End If
            ' Clone always returns a CPLine, so the cast does not yield Nothing.
            Dim l As CPLine = TryCast(line.Clone(), CPLine)
            Add(l)
            Return l
        End Function
    End Class

#End Region

#Region " CPRectangle "

    'Collection Class Definitions
    ''' <summary>Represents the rectangle class. This class is used only by the PDFEngine object.</summary>
    Public Class CPRectangle
        Implements ICloneable
        ''' <summary>Initializes a new instance of the CPRectangle class.</summary>
        Public Sub New()
        End Sub
        ''' <summary>Initializes a new instance of the CPRectangle class
        ''' with coordinates and size from PDFRectangle.</summary>
        ''' <param name="rec">The PDFRectangle coordinates and size to use</param>
        Public Sub New(ByVal rec As PDFCommon.PDFRectangleF)
            ' The rectangle is stored as given. No border width check applies, and the border
            ' width stays at its default of 1.
            Me.Rectangle = rec
        End Sub
        ''' <summary>Initializes a new instance of the CPRectangle class with the specified rectangle.
        ''' The location will be converted to lower left corner.</summary>
        ''' <param name="x">The X coordinate of one corner of the rectangle.</param>
        ''' <param name="y">The Y-coordinate of one corner of the rectangle.</param>
        ''' <param name="rwidth">The width of the rectangle.</param>
        ''' <param name="rheight">The height of the rectangle.</param>
        Public Sub New(ByVal x As Single, ByVal y As Single, ByVal rwidth As Single, ByVal rheight As Single)
            Me.Rectangle = New PDFCommon.PDFRectangleF(x, y, rwidth, rheight)
        End Sub
        ''' <summary>Initializes a new instance of the CPRectangle class with the specified rectangle,
        ''' and border width, set in inches. The location will be converted to lower left corner.</summary>
        ''' <param name="rec">PDFRectangleF to use.</param>
        ''' <param name="bwidth">The width in inches of the border. Do not pass a value negative 
        ''' or less than 1/1000 of an inch; Do not pass a value greater than  
        ''' 15 inches. Raises ArgumentOutOfRangeException.</param>
        Public Sub New(ByVal rec As PDFCommon.PDFRectangleF, ByVal bwidth As Single)
            Me.New(rec)
            Me.BorderWidth = bwidth
        End Sub
        ''' <summary>Initializes a new instance of the CPRectangle class with the specified rectangle
        ''' and border width, set in inches. The location will be converted to lower left corner.</summary>
        ''' <param name="x">The X coordinate of one corner of the rectangle.</param>
        ''' <param name="y">The Y coordinate of one corner of the rectangle.</param>
        ''' <param name="rwidth">The width of the rectangle.</param>
        ''' <param name="rheight">The height of the rectangle.</param>
        ''' <param name="bwidth">The width in inches of the border. Do not pass a value negative 
        ''' or less than 1/1000 of an inch; Do not pass a value greater than 
        ''' 15 inches. Raises ArgumentOutOfRangeException.</param>
        Public Sub New(ByVal x As Single, ByVal y As Single, ByVal rwidth As Single, ByVal rheight As Single, ByVal bwidth As Single)
            Me.New(x, y, rwidth, rheight)
            Me.BorderWidth = bwidth
        End Sub

        ''' <summary>Initializes a new instance of the CPRectangle class with the specified rectangle,
        ''' border width and color, and fill color, with borderwidth specified in inches.
        ''' The location will be converted to lower left corner.</summary>
        ''' <param name="rec">PDFRectangleF to use.</param>
        ''' <param name="bwidth">The width in inches of the border. Do not pass a value negative 
        ''' or less than 1/1000 of an inch; Do not pass a value greater than  
        ''' 15 inches. Raises ArgumentOutOfRangeException.</param>
        ''' <param name="bcolor">The color of the border. Use Transparent if no border color is needed.</param>
        ''' <param name="fcolor">The color to fill the rectangle with. Use Transparent if no fill color is needed.</param>
        Public Sub New(ByVal rec As PDFCommon.PDFRectangleF, ByVal bwidth As Single, ByVal bcolor As Color, ByVal fcolor As Color)
            Me.New(rec, bwidth)
            Me.BorderColor = bcolor
            Me.FillColor = fcolor
        End Sub

        ''' <summary>Initializes a new instance of the CPRectangle class with the specified rectangle,
        ''' border width and color, and fill color, with borderwidth specified in inches.
        ''' The location will be converted to lower left corner.</summary>
        ''' <param name="x">The X coordinate of one corner of the rectangle.</param>
        ''' <param name="y">The Y coordinate of one corner of the rectangle.</param>
        ''' <param name="rwidth">The width of the rectangle.</param>
        ''' <param name="rheight">The height of the rectangle.</param>
        ''' <param name="bwidth">The width in inches of the border. Do not pass a value negative 
        ''' or less than 1/1000 of an inch; Do not pass a value greater than 
        ''' 15 inches. Raises ArgumentOutOfRangeException.</param>
        ''' <param name="bcolor">The color of the border. Use Transparent if no border color is needed.</param>
        ''' <param name="fcolor">The color to fill the rectangle with. Use Transparent if no fill color is needed.</param>
        Public Sub New(ByVal x As Single, ByVal y As Single, ByVal rwidth As Single, ByVal rheight As Single, ByVal bwidth As Single, ByVal bcolor As Color, ByVal fcolor As Color)
            Me.New(x, y, rwidth, rheight, bwidth)
            Me.BorderColor = bcolor
            Me.FillColor = fcolor
        End Sub

        ''' <summary>Width in inches of the rectangle's border. Do not pass a value negative 
        ''' or less than one thousandth of an inch; Do not pass a value greater than 
        ''' 15 inches. Raises ArgumentOutOfRangeException.</summary>
        Public Property BorderWidth() As Single
            Get
                Return mBorderWidth
            End Get
            Set(ByVal value As Single)
                ' Zero is rejected and 15 is accepted, as with line widths.
                If value <= 0 OrElse value > 15 Then
                    Throw New ArgumentOutOfRangeException()
                End If
                mBorderWidth = value
            End Set
        End Property
        Private mBorderWidth As Single = 1

        ''' <summary>Corners of the rectangle.</summary>
        Public Rectangle As PDFCommon.PDFRectangleF = PDFCommon.PDFRectangleF.Empty
        ''' <summary>Color of the rectangle's border. Use Transparent for no border. <p/>
        ''' Default is Black.</summary>
        Public BorderColor As Color = Drawing.Color.Black
        ''' <summary>Color used to fill the rectangle. Use Transparent for no fill. <p/>
        ''' Default is LightGray.</summary>
        Public FillColor As Color = Drawing.Color.LightGray
        ''' <summary>Creates a clone of the current instance of CPRectangle.</summary>
        ''' <returns>New identical instance of the specified rectangle.</returns>
        Public Function Clone() As Object Implements System.ICloneable.Clone
            ' The clone is rebuilt through the full constructor, so the border width is validated
            ' again and the two colours are copied.
            Return New CPRectangle(Rectangle.X, Rectangle.Y, Rectangle.Width, Rectangle.Height, BorderWidth, BorderColor, FillColor)
        End Function
    End Class
    ''' <summary>Represents a collection of CPRectangle objects. Provides methods used to
    ''' create instances of and add CPRectangles to the collection.</summary>
    Public Class CPRectangles
        Inherits List(Of CPRectangle)
        ''' <summary>Initializes a new instance of the CPRectangles class.</summary>
        Public Sub New()
        End Sub
        ''' <summary>Creates a new instance of CPRectangle and adds it to the list.</summary>
        ''' <returns>Newly created instance of CPRectangle.</returns>
        Public Function AddNew() As CPRectangle
            Dim r As New CPRectangle()
            Add(r)
            Return r
        End Function
        ''' <summary>Creates a new instance of CPRectangle and adds it to the list.</summary>
        ''' <param name="rec">PDFRectangleF to use.</param>
        ''' <returns>Newly created instance of CPRectangle.</returns>
        Public Function AddNew(ByVal rec As PDFCommon.PDFRectangleF) As CPRectangle
            Dim r As New CPRectangle(rec)
            Add(r)
            Return r
        End Function
        ''' <summary>Adds a clone of CPRectangle to the current instance of CPRectangles.</summary>
        ''' <param name="rec">CPRectangle to clone and add.</param>
        ''' <returns>A reference to the cloned instance of CPRectangle.</returns>
        ''' <exception cref="ArgumentNullException">Thrown when passed reference is Nothing.</exception>
        Public Function AddClone(ByVal rec As CPRectangle) As CPRectangle
            If rec Is Nothing Then
                Throw New ArgumentNullException()
            End If
            ' Clone always returns a CPRectangle, so the cast does not yield Nothing.
            Dim r As CPRectangle = TryCast(rec.Clone(), CPRectangle)
            Add(r)
            Return r
        End Function
    End Class
#End Region

#Region " CPPath "
    ''' <summary>This class is a representation of a sequence of lines with the same 
    ''' width and color on the PDF page. This is essentially a polyline.
    ''' The last point in the array must be connected to the first point in the
    ''' array. This allows for the creation of arcs and polygons that will not always
    ''' be created perfectly by use of the CPLines class. Use the CPLines class
    ''' when all lines do not have the same width or color. This class is used only 
    ''' by the PDFEngine oject.</summary>
    Public Class CPPath
        Implements ICloneable
        ''' <summary>Initializes a new instance of the CPPath class.</summary>
        Public Sub New()
        End Sub
        ''' <summary>Width of the line. Do not pass a value negative 
        ''' or less than one thousandth of an inch; Do not pass a value greater than 
        ''' 15 inches. Raises ArgumentOutOfRangeException.</summary>
        Public Property Width() As Single
            Get
                Return mWidth
            End Get
            Set(ByVal value As Single)
                ' Zero is rejected and 15 is accepted, as with line widths.
                If value <= 0 OrElse value > 15 Then
                    Throw New ArgumentOutOfRangeException()
                End If
                mWidth = value
            End Set
        End Property
        Private mWidth As Single = 1
        ''' <summary>Gets or sets the specified miter limit of this Pen object.</summary>
        Public Property MiterLimit() As Single
            Get
                Return mMiterLimit
            End Get
            Set(ByVal value As Single)
                ' The miter limit uses the same range as the width: greater than 0 up to 15
                ' inclusive. The default of 12 falls within it.
                If value <= 0 OrElse value > 15 Then
                    Throw New ArgumentOutOfRangeException()
                End If
                mMiterLimit = value
            End Set
        End Property
        Private mMiterLimit As Single = 12.0F
        ''' <summary>End cap style of the path.
        ''' Default is ProjectingEnd.</summary>
        Public CapStyle As PDFCommon.CPLineCapStyle = PDFCommon.CPLineCapStyle.ProjectingEnd
        ''' <summary>Style of the Line. Default is Solid.</summary>
        Public DashStyle As PDFCommon.CPLineDashStyle = PDFCommon.CPLineDashStyle.Solid
        ''' <summary>Style of joins on the path. Default is Round.</summary>
        Public JoinStyle As PDFCommon.CPPathJoinStyle = PDFCommon.CPPathJoinStyle.Round
        ''' <summary>Color of the path. Default is Black.</summary>
        Public Color As Color = Drawing.Color.Black
        ''' <summary>Holds the points that compose the path. The last point in the array must be
        ''' connected to the first point in the array. Default is an empty PointF List.</summary>
        Public ReadOnly PathPoints As New List(Of PointF)()
        ''' <summary>Creates a duplicated instance of the path.</summary>
        ''' <returns>A new identical instance of the specified path.</returns>
        Public Function Clone() As Object Implements System.ICloneable.Clone
            ' Width and miter limit are copied straight into their fields, since the source values
            ' have already passed validation.
            Dim c As New CPPath()
            c.CapStyle = Me.CapStyle
            c.Color = Me.Color
            c.DashStyle = Me.DashStyle
            c.JoinStyle = Me.JoinStyle
            c.mMiterLimit = Me.mMiterLimit
            c.mWidth = Me.mWidth
            ' Points are copied one by one into the clone's own list. PointF is a structure, so
            ' moving the clone's points never moves the original's.
            For Each pp In PathPoints
                c.PathPoints.Add(pp)
            Next pp
            Return c
        End Function
    End Class
    ''' <summary>Represents a collection of CPPath objects. Provides methods used to
    ''' create instances of and add CPPaths to the collection.</summary>
    Public Class CPPaths
        Inherits List(Of CPPath)
        ''' <summary>Initializes a new instance of the CPPaths class.</summary>
        Public Sub New()
        End Sub
        ''' <summary>Creates a new instance of CPPath, and adds it to the list.</summary>
        ''' <returns>Newly created instance of CPPath.</returns>
        Public Function AddNew() As CPPath
            Dim t As New CPPath()
            Add(t)
            Return t
        End Function
        ''' <summary>Adds a clone of CPPath to the current instance of CPPaths.</summary>
        ''' <param name="path">CPPath to clone and add.</param>
        ''' <returns>A reference to the cloned instance of CPPath.</returns>
        ''' <exception cref="ArgumentNullException">Thrown when passed reference is Nothing.</exception>
        Public Function AddClone(ByVal path As CPPath) As CPPath
            If path Is Nothing Then
                Throw New ArgumentNullException()
            End If
            ' Clone always returns a CPPath, so the cast does not yield Nothing.
            Dim p As CPPath = TryCast(path.Clone(), CPPath)
            Add(p)
            Return p
        End Function
    End Class
#End Region

#Region " CPPathImage "

    ''' <summary>This class is a representation of an image consisting of lines drawn on the PDF
    ''' page. It is used to draw specific lines as simple as X's or complex as Arrows (based
    ''' on data size).
    ''' The purpose of the fields is so that they can be saved in a list associated
    ''' with the marking data.</summary>
    Public Class CPPathImage
        Implements ICloneable
        ''' <summary>Initializes a new instance of the CPPathImage class.</summary>
        Public Sub New()

        End Sub
        ''' <summary>Initializes a new instance of the CPPathImage class.</summary>
        ''' <param name="center">X,Y coordinates of the image center.</param>
        ''' <param name="size">Square measure size of the image. Do not pass a negative 
        ''' value; Do not pass a value greater than 200 inches on either 
        ''' axis. Raises ArgumentOutOfRangeException.</param>
        ''' <param name="type">Image type value from PDFCommon.CPPathImageType enumeration.</param>
        ''' <param name="color">The color of the image.</param>
        Public Sub New(ByVal center As PointF, ByVal size As Single, ByVal type As PDFCommon.CPPathImageType, ByVal color As Color)
            ImageCenter = center
            ' ImageSize is assigned through the property, so a size outside the range throws from
            ' the constructor.
            Me.ImageSize = size
            Me.ImageType = type
            Me.Color = color
        End Sub
        ''' <summary>Initializes a new instance of the CPPathImage class.</summary>
        ''' <param name="centerX">X coordinate of the image center.</param>
        ''' <param name="centerY">Y coordinate of the image center.</param>
        ''' <param name="size">Square measure size of the image. Do not pass a negative 
        ''' value; Do not pass a value greater than 200 inches on either 
        ''' axis. Raises ArgumentOutOfRangeException.</param>
        ''' <param name="type">Image type value from PDFCommon.CPPathImageType enumeration.</param>
        ''' <param name="color">The color of the image.</param>
        Public Sub New(ByVal centerX As Single, ByVal centerY As Single, ByVal size As Single, ByVal type As PDFCommon.CPPathImageType, ByVal color As Color)
            Me.New(New PointF(centerX, centerY), size, type, color)
        End Sub
        ''' <summary>Line width of the image. Do not pass a value negative 
        ''' or less than 1/1000 of an inch; Do not pass a value greater than 
        ''' 15 inches. Raises ArgumentOutOfRangeException.</summary>
        Public Property LineWidth() As Single
            Get
                Return mLineWidth
            End Get
            Set(ByVal value As Single)
                ' Zero is rejected and 15 is accepted, as with other stroke widths.
                If value <= 0 OrElse value > 15F Then
                    Throw New ArgumentOutOfRangeException()
                End If
                mLineWidth = value
            End Set
        End Property
        Private mLineWidth As Single = 1

        ''' <summary>Square measure size of the image. Do not pass a negative 
        ''' value; Do not pass a value greater than 200 inches on either 
        ''' axis. Raises ArgumentOutOfRangeException.</summary>
        Public Property ImageSize() As Single
            Get
                Return mImageSize
            End Get
            Set(ByVal value As Single)
                ' Zero is rejected and 200 is accepted. The size is the full side of the square,
                ' not half of it.
                If value <= 0 OrElse value > 200 Then
                    Throw New ArgumentOutOfRangeException()
                End If
                mImageSize = value
            End Set
        End Property
        Private mImageSize As Single = 10
        ''' <summary>Cap style of marking lines. Default is Butt.</summary>
        Public CapStyle As PDFCommon.CPLineCapStyle = PDFCommon.CPLineCapStyle.ButtEnd
        ''' <summary>Color of the OMR image.</summary>
        Public Color As Color = Drawing.Color.Black
        ''' <summary>Location of the image center in inches, relative to the origin. Default is PointF.Empty.</summary>
        Public ImageCenter As PointF = PointF.Empty
        ''' <summary>Type of image to mark, either a Cross or an OMR arrow from PDFCommon.CPPathImageType.
        ''' Default is Cross.</summary>
        Public ImageType As PDFCommon.CPPathImageType = PDFCommon.CPPathImageType.Cross
        ''' <summary>Style of line joins. Default is Miter.</summary>
        Public JoinStyle As PDFCommon.CPPathJoinStyle = PDFCommon.CPPathJoinStyle.Miter
        ''' <summary>Creates a duplicate instance of the image.</summary>
        ''' <returns>Reference to a separate instance with identical property values.</returns>
        Function Clone() As Object Implements System.ICloneable.Clone
            ' The clone is rebuilt through the constructor, so ImageSize and LineWidth are
            ' validated again; both were accepted before.
            Dim p As New CPPathImage(ImageCenter.X, ImageCenter.Y, ImageSize, ImageType, Color)
            p.LineWidth = LineWidth
            p.CapStyle = CapStyle
            p.JoinStyle = JoinStyle
            Return p
        End Function
    End Class

    ''' <summary>Represents a collection of CPPathImage objects. Provides methods used to
    ''' create instances of and add CPPathImages to the collection.</summary>
    Public Class CPPathImages
        Inherits List(Of CPPathImage)
        ''' <summary>Initializes a new instance of the CPPathImages class.</summary>
        Public Sub New()
        End Sub
        ''' <summary>Creates a new instance of CPPathImage, and adds it to the list.</summary>
        ''' <returns>Newly created instance of CPPathImage.</returns>
        Public Function AddNew() As CPPathImage
            Dim p As New CPPathImage()
            Add(p)
            Return p
        End Function
        ''' <summary>Creates a new instance of CPPathImage based on passed values,
        ''' and adds it to the list.</summary>
        ''' <param name="center">X,Y coordinates of the image center.</param>
        ''' <param name="size">Square measure size of the image. Do not pass a negative 
        ''' value; Do not pass a value greater than 200 inches on either 
        ''' axis. Raises ArgumentOutOfRangeException.</param>
        ''' <param name="type">Image type value from PDFCommon.CPPathImageType enumeration.</param>
        ''' <returns>Newly created instance of CPPathImage.</returns>
        Public Function AddNew(ByVal center As PointF, ByVal size As Single, ByVal type As PDFCommon.CPPathImageType) As CPPathImage
            Return AddNew(center, size, type, Color.Black)
        End Function
        ''' <summary>Creates a new instance of CPPathImage based on passed values,
        ''' and adds it to the list.</summary>
        ''' <param name="centerX">X coordinate the image center.</param>
        ''' <param name="centerY">Y coordinate the image center.</param>
        ''' <param name="size">Square measure size of the image. Do not pass a negative 
        ''' value; Do not pass a value greater than 200 inches on either 
        ''' axis. Raises ArgumentOutOfRangeException.</param>
        ''' <param name="type">Image type value from PDFCommon.CPPathImageType enumeration.</param>
        ''' <returns>Newly created instance of CPPathImage.</returns>
        Public Function AddNew(ByVal centerX As Single, ByVal centerY As Single, ByVal size As Single, ByVal type As PDFCommon.CPPathImageType) As CPPathImage
            Return AddNew(centerX, centerY, size, type, Color.Black)
        End Function
        ''' <summary>Creates a new instance of CPPathImage based on passed values,
        ''' and adds it to the list.</summary>
        ''' <param name="center">X,Y coordinates of the image center.</param>
        ''' <param name="size">Square measure size of the image. Do not pass a negative 
        ''' value; Do not pass a value greater than 200 inches on either 
        ''' axis. Raises ArgumentOutOfRangeException.</param>
        ''' <param name="type">Image type value from PDFCommon.CPPathImageType enumeration.</param>
        ''' <param name="color">The color of the image.</param>
        ''' <returns>Newly created instance of CPPathImage.</returns>
        Public Function AddNew(ByVal center As PointF, ByVal size As Single, ByVal type As PDFCommon.CPPathImageType, ByVal color As Color) As CPPathImage
            ' Images added without an explicit line width get width 1.
            Return AddNew(center, 1, size, type, color)
        End Function
        ''' <summary>Creates a new instance of CPPathImage based on passed values,
        ''' and adds it to the list.</summary>
        ''' <param name="centerX">X coordinate of the image center.</param>
        ''' <param name="centerY">Y coordinate of the image center.</param>
        ''' <param name="size">Square measure size of the image. Do not pass a negative 
        ''' value; Do not pass a value greater than 200 inches on either 
        ''' axis. Raises ArgumentOutOfRangeException.</param>
        ''' <param name="type">Image type value from PDFCommon.CPPathImageType enumeration.</param>
        ''' <param name="color">The color of the image.</param>
        ''' <returns>Newly created instance of CPPathImage.</returns>
        Public Function AddNew(ByVal centerX As Single, ByVal centerY As Single, ByVal size As Single, ByVal type As PDFCommon.CPPathImageType, ByVal color As Color) As CPPathImage
            Return AddNew(centerX, centerY, 1, size, type, color)
        End Function

        ''' <summary>Creates a new instance of CPPathImage based on passed values,
        ''' and adds it to the list.</summary>
        ''' <param name="center">X,Y coordinate of the image center.</param>
        ''' <param name="width">Line width of the image. Do not pass a value negative 
        ''' or less than 1/1000 of an inch; Do not pass a value greater than 
        ''' 15 inches. Raises ArgumentOutOfRangeException.</param>
        ''' <param name="size">Square measure size of the image. Do not pass a negative 
        ''' value; Do not pass a value greater than 200 inches on either 
        ''' axis. Raises ArgumentOutOfRangeException.</param>
        ''' <param name="type">Image type value from PDFCommon.CPPathImageType enumeration.</param>
        ''' <param name="color">The color of the image.</param>
        ''' <returns>Newly created instance of CPPathImage.</returns>
        Public Function AddNew(ByVal center As PointF, ByVal width As Single, ByVal size As Single, ByVal type As PDFCommon.CPPathImageType, ByVal color As Color) As CPPathImage
            ' The constructor validates the size before the line width is set. Add runs last, so
            ' either failure leaves the list unchanged.
            Dim p As New CPPathImage(center, size, type, color)
            p.LineWidth = width
            Add(p)
            Return p
        End Function

        ''' <summary>Creates a new instance of CPPathImage based on passed values,
        ''' and adds it to the list.</summary>
        ''' <param name="centerX">X coordinate of the image center.</param>
        ''' <param name="centerY">Y coordinate of the image center.</param>
        ''' <param name="width">Line width of the image. Do not pass a value negative 
        ''' or less than 1/1000 of an inch; Do not pass a value greater than 
        ''' 15 inches. Raises ArgumentOutOfRangeException.</param>
        ''' <param name="size">Square measure size of the image. Do not pass a negative 
        ''' value; Do not pass a value greater than 200 inches on either 
        ''' axis. Raises ArgumentOutOfRangeException.</param>
        ''' <param name="type">Image type value from PDFCommon.CPPathImageType enumeration.</param>
        ''' <param name="color">The color of the image.</param>
        ''' <returns>Newly created instance of CPPathImage.</returns>
        Public Function AddNew(ByVal centerX As Single, ByVal centerY As Single, ByVal width As Single, ByVal size As Single, ByVal type As PDFCommon.CPPathImageType, ByVal color As Color) As CPPathImage
            Dim p As New CPPathImage(centerX, centerY, size, type, color)
            p.LineWidth = width
            Add(p)
            Return p
        End Function
        ''' <summary>Adds a clone of CPPathImage to the current instance of CPPathImages.</summary>
        ''' <param name="image">CPPathImage to clone and add.</param>
        ''' <returns>A reference to the cloned instance of CPPathImage.</returns>
        ''' <exception cref="ArgumentNullException">Thrown when passed reference is Nothing.</exception>
        Public Function AddClone(ByVal image As CPPathImage) As CPPathImage
            If image Is Nothing Then
                Throw New ArgumentNullException()
            End If
            ' Clone always returns a CPPathImage, so the cast does not yield Nothing.
            Dim p As CPPathImage = TryCast(image.Clone(), CPPathImage)
            Add(p)
            Return p
        End Function
    End Class
#End Region

End Module
