''' <summary>
''' Hands out copies of the fonts held by five members, one per base face. GetFont in FontFunctions
''' reads a copy and builds a new Font from its family and unit, adding the size and style it was
''' asked for.
''' </summary>
Public Class Type1FontGraphics


#Region "Type1FontBases Class Accessor Methods for Font Base Feed"
    Public ReadOnly Property CourierFontClone() As Font
        Get
            ' Clone returns a new Font, so callers can change or dispose it without touching the
            ' held one.
            Return CType(lblCourierFont.Font.Clone(), Font)
        End Get
    End Property
    Public ReadOnly Property ArialFontClone() As Font
        Get
            Return CType(lblArialFont.Font.Clone(), Font)
        End Get
    End Property
    Public ReadOnly Property TimesFontClone() As Font
        Get
            Return CType(lblTimesFont.Font.Clone(), Font)
        End Get
    End Property
    Public ReadOnly Property SymbolFontClone() As Font
        Get
            Return CType(lblSymbolFont.Font.Clone(), Font)
        End Get
    End Property
    Public ReadOnly Property WingDingFontClone() As Font
        Get
            Return CType(lblDingFont.Font.Clone(), Font)
        End Get
    End Property


#End Region

End Class
