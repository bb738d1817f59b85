Imports System.Globalization
Imports Lantarel.Common.CedarAxBridge

Namespace Lantarel.Breeze.DataImport

    ''' <summary>
    ''' The DataSource text of one Breeze hourly config record, read once. In order: a host PID
    ''' with dashes ("1-405-2-00-01"), a number, a date, a DataSourceConstantEnum name
    ''' ("FROMFUEL"), a comma list of numbers or of texts, else plain text.
    ''' </summary>
    Public Class BreezeHourlyDataSource

        ''' <summary>
        ''' A unit F-factor record that selects Appendix D takes its F-factors from the fuels.
        ''' </summary>
        Public Const AppendixD As DataSourceConstantEnum = DataSourceConstantEnum.FromFuel

        Public ReadOnly Property Text As String
        Public ReadOnly Property Type As DataSourceTypeEnum
        Public ReadOnly Property Constant As DataSourceConstantEnum
        Public ReadOnly Property PID As Integer
        Public ReadOnly Property Number As Decimal
        Public ReadOnly Property [Date] As Date

        Public Sub New(ByVal text As String)
            _Text = If(text, "").Trim()
            Dim inv As CultureInfo = CultureInfo.InvariantCulture
            Dim items As String() = Array.ConvertAll(_Text.Split(","c), Function(s) s.Trim())
            If _Text.Length = 0 Then
                _Type = DataSourceTypeEnum.Unknown
            ElseIf _Text.Contains("-"c) AndAlso PIDFunctions.IsPID(_Text) Then
                _Type = DataSourceTypeEnum.PID
                _PID = PIDFunctions.StrToPID(_Text)
            ElseIf Decimal.TryParse(_Text, NumberStyles.Float, inv, _Number) Then
                _Type = DataSourceTypeEnum.Number
            ElseIf Date.TryParse(_Text, inv, DateTimeStyles.None, _Date) Then
                _Type = DataSourceTypeEnum.Date
            ElseIf items.Length = 1 AndAlso Char.IsLetter(_Text(0)) AndAlso [Enum].TryParse(_Text, True, _Constant) AndAlso _Constant <> DataSourceConstantEnum.None Then
                _Type = DataSourceTypeEnum.Constant
            ElseIf items.Length > 1 Then
                Dim n As Decimal
                _Type = If(Array.TrueForAll(items, Function(s) Decimal.TryParse(s, NumberStyles.Float, inv, n)), DataSourceTypeEnum.NumberList, DataSourceTypeEnum.StringList)
            Else
                _Type = DataSourceTypeEnum.String
            End If
            If _Type <> DataSourceTypeEnum.Constant Then _Constant = DataSourceConstantEnum.None
        End Sub

    End Class

End Namespace
