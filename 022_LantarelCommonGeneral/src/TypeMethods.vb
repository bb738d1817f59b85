Namespace Lantarel.Common.General
    ''' <summary>
    ''' Methods that operate generically on types.
    ''' </summary>
    Public Class TypeMethods
        ''' <summary>
        ''' The private constructor prevents instances. All members are Shared.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Returns true if v is numeric. v may be any of the following types:
        ''' <list type="bullet">
        ''' <item>System.Double, System.Single, System.Int16, System.Int32, System.Int64, System.Byte.</item>
        ''' <item>System.Decimal.</item>
        ''' <item>TermiteDecimal, TermiteDecimalMC, System.Data.SqlTypes.SqlDecimal </item>
        ''' </list>
        ''' </summary>
        Public Shared Function IsNumeric(ByVal v As Object) As Boolean
            ' The VB IsNumeric also accepts numeric strings such as "12.5", not only numeric
            ' types.
            If Microsoft.VisualBasic.IsNumeric(v) Then
                Return True
            ElseIf TypeOf v Is Lantarel.Common.General.TermiteDecimal AndAlso CType(v, Lantarel.Common.General.TermiteDecimal).HasValue Then
                Return True ' Lantarel.Common.General.TermiteDecimal
            ElseIf (TypeOf v Is Lantarel.Common.General.TermiteDecimalMC) AndAlso CType(v, Lantarel.Common.General.TermiteDecimalMC).HasValue Then
                Return True ' Lantarel.Common.General.TermiteDecimalMC
            ElseIf TypeOf v Is System.Data.SqlTypes.SqlDecimal Then
                Return Not (CType(v, System.Data.SqlTypes.SqlDecimal).IsNull)
            Else
                Return False
            End If
        End Function

    End Class
End Namespace
