Imports System.Globalization

Namespace Lantarel.Breeze.OfficialData

    ''' <summary>
    ''' Reads the fixed-width fields of a flat EDR file line. Positions are 1-based, as in the EDR
    ''' record layouts; a field past the end of the line reads as blank.
    ''' </summary>
    Friend Module EDRFunctions

        ''' <summary>
        ''' The record type code in columns 1-3, or 0 when they are not a number.
        ''' </summary>
        Public Function ParseRTC(ByVal line As String) As Integer
            Return ParseInteger(line, 1, 3).GetValueOrDefault
        End Function

        Public Function ParseString(ByVal line As String, ByVal start As Integer, ByVal length As Integer) As String
            If line Is Nothing OrElse start > line.Length Then Return String.Empty
            Return Mid(line, start, length).Trim
        End Function

        ''' <summary>
        ''' Nothing when the field is blank or not a whole number.
        ''' </summary>
        Public Function ParseInteger(ByVal line As String, ByVal start As Integer, ByVal length As Integer) As Integer?
            Dim value As Integer
            If Integer.TryParse(ParseString(line, start, length), NumberStyles.Integer, CultureInfo.InvariantCulture, value) Then Return value
            Return Nothing
        End Function

        ''' <summary>
        ''' Nothing when the field is blank or not a number.
        ''' </summary>
        Public Function ParseDecimal(ByVal line As String, ByVal start As Integer, ByVal length As Integer) As Decimal?
            Dim value As Decimal
            If Decimal.TryParse(ParseString(line, start, length), NumberStyles.Number, CultureInfo.InvariantCulture, value) Then Return value
            Return Nothing
        End Function

        ''' <summary>
        ''' The hour in the eight columns YYMMDDHH from start; the two-digit year is widened by the
        ''' invariant calendar. Throws when the field is not a valid hour.
        ''' </summary>
        Public Function ParseYYMMDDHH(ByVal line As String, ByVal start As Integer) As Date
            Dim text As String = ParseString(line, start, 8)
            Dim year As Integer = CultureInfo.InvariantCulture.Calendar.ToFourDigitYear(CInt(text.Substring(0, 2)))
            Return New Date(year, CInt(text.Substring(2, 2)), CInt(text.Substring(4, 2)), CInt(text.Substring(6, 2)), 0, 0)
        End Function

    End Module

End Namespace
