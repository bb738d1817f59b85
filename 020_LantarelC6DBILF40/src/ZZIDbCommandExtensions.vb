' Extension methods on IDbCommand that create, configure and append a parameter in one call. The
' first two overloads can swap .NET default values (Date.MinValue, integer zero, empty string) for
' DBNull, depending on ZeroValueReplacementOption flags, so the database stores null instead of a
' default-looking value. The third sets precision and scale and passes the value through
' untouched. Each call appends to cmd.Parameters, so call order sets parameter order.
Option Explicit On
Option Strict On

Imports System.Data
Imports System.Runtime.CompilerServices

Module ZZIDbCommandExtensions

    ''' <summary>
    ''' Flags meant to be combined with Or; each method tests its own flag with And against the
    ''' options passed.
    ''' </summary>
    Public Enum ZeroValueReplacementOption
        None = 0

        ReplaceMinDateWithNull = 1
        ReplaceZeroWithNull = 2
        ReplaceEmptyStringWithNull = 4

        ''' <summary>
        ''' &amp;H7 is 1 Or 2 Or 4, turning on all three replacements.
        ''' </summary>
        All = &H7
    End Enum

    ''' <summary>
    ''' Simplify the process of adding parameters to a command.
    ''' </summary>
    <DebuggerStepThrough()>
    <Extension()>
    Public Sub AddNewParameter(cmd As IDbCommand, paramName As String, paramDataType As DbType, paramValue As Object,
                               Optional paramDirection As ParameterDirection = ParameterDirection.Input,
                               Optional replaceOptions As ZeroValueReplacementOption = ZeroValueReplacementOption.ReplaceMinDateWithNull)

        ' Defaults to replacing only MinValue dates, so integer zeros and empty strings pass
        ' through unless the caller widens replaceOptions.
        Dim fld As IDbDataParameter = cmd.CreateParameter
        With fld
            .ParameterName = paramName
            .DbType = paramDataType

            '   Need to handle MinValue dates, ala .net, so that the default value results in Null in the database, otherwise it writes a valid date that is defaulted in the schema
            If 0 <> (replaceOptions And ZeroValueReplacementOption.ReplaceMinDateWithNull) AndAlso
               ((paramDataType = DbType.DateTime OrElse paramDataType = DbType.DateTime2 OrElse paramDataType = DbType.Date)) Then
                ' The date flag is tested first and only for date types; CDate throws
                ' InvalidCastException if the value is DBNull or cannot convert to Date.
                Dim dtToCheck As Date = CDate(paramValue)
                If (dtToCheck = Date.MinValue) Then
                    .Value = DBNull.Value
                Else
                    ' The original object is stored, not the converted date.
                    .Value = paramValue
                End If
            ElseIf 0 <> (replaceOptions And ZeroValueReplacementOption.ReplaceZeroWithNull) AndAlso
                 (paramDataType = DbType.Byte OrElse paramDataType = DbType.Int16 OrElse paramDataType = DbType.Int32 OrElse paramDataType = DbType.Int64 OrElse
                  paramDataType = DbType.SByte OrElse paramDataType = DbType.UInt16 OrElse paramDataType = DbType.UInt32 OrElse paramDataType = DbType.UInt64) Then
                '   Need to handle default integer value, ala .net, so that the value defaults in the database
                Select Case paramDataType
                    ' Each case converts with the matching VB function before comparing. For
                    ' example, an Int32 value 0 with ReplaceZeroWithNull becomes DBNull while 5 is
                    ' stored as 5. An out-of-range value, such as 300 for Byte, throws
                    ' OverflowException.
                    Case DbType.Byte
                        If CByte(paramValue) = 0 Then
                            .Value = DBNull.Value
                        Else
                            .Value = paramValue
                        End If
                    Case DbType.Int16
                        If CShort(paramValue) = 0 Then
                            .Value = DBNull.Value
                        Else
                            .Value = paramValue
                        End If
                    Case DbType.Int32
                        If CInt(paramValue) = 0 Then
                            .Value = DBNull.Value
                        Else
                            .Value = paramValue
                        End If
                    Case DbType.Int64
                        If CLng(paramValue) = 0 Then
                            .Value = DBNull.Value
                        Else
                            .Value = paramValue
                        End If
                    Case DbType.SByte
                        If CSByte(paramValue) = 0 Then
                            .Value = DBNull.Value
                        Else
                            .Value = paramValue
                        End If
                    Case DbType.UInt16
                        If CUShort(paramValue) = 0 Then
                            .Value = DBNull.Value
                        Else
                            .Value = paramValue
                        End If
                    Case DbType.UInt32
                        If CUInt(paramValue) = 0 Then
                            .Value = DBNull.Value
                        Else
                            .Value = paramValue
                        End If
                    Case DbType.UInt64
                        If CULng(paramValue) = 0 Then
                            .Value = DBNull.Value
                        Else
                            .Value = paramValue
                        End If
                    Case Else
                        .Value = paramValue
                End Select
            ElseIf 0 <> (replaceOptions And ZeroValueReplacementOption.ReplaceEmptyStringWithNull) AndAlso
                 (paramDataType = DbType.AnsiString OrElse paramDataType = DbType.AnsiStringFixedLength OrElse paramDataType = DbType.String OrElse paramDataType = DbType.StringFixedLength) Then
                ' Both Nothing and an empty string become DBNull; whitespace-only text such as " "
                ' is kept.
                If paramValue Is Nothing Then
                    .Value = DBNull.Value
                ElseIf String.IsNullOrEmpty(CStr(paramValue)) Then
                    .Value = DBNull.Value
                Else
                    .Value = paramValue
                End If
            Else
                ' Types without an active flag get the value as given, including Nothing.
                .Value = paramValue
            End If
            ' Direction is set after the value in every branch, so output and input-output
            ' parameters also go through the replacement logic above.
            .Direction = paramDirection
        End With
        cmd.Parameters.Add(fld)
    End Sub

    ''' <summary>
    ''' Simplify the process of adding parameters to a command.
    ''' </summary>
    <DebuggerStepThrough()>
    <Extension()>
    Public Sub AddNewParameter(cmd As IDbCommand, paramName As String, paramDataType As DbType, paramSize As Integer, paramValue As Object,
                               Optional paramDirection As ParameterDirection = ParameterDirection.Input,
                               Optional replaceOptions As ZeroValueReplacementOption = ZeroValueReplacementOption.ReplaceEmptyStringWithNull)
        ' This overload also sets Size and defaults to the empty-string replacement. Only string
        ' handling can be enabled here, since the date and zero flags are never tested.
        Dim fld As IDbDataParameter = cmd.CreateParameter
        With fld
            .ParameterName = paramName
            .DbType = paramDataType
            .Size = paramSize
            If 0 <> (replaceOptions And ZeroValueReplacementOption.ReplaceEmptyStringWithNull) AndAlso (paramDataType = DbType.AnsiString OrElse
               paramDataType = DbType.AnsiStringFixedLength OrElse paramDataType = DbType.String OrElse paramDataType = DbType.StringFixedLength) Then
                ' Same rule as the first overload: Nothing or "" becomes DBNull.
                If paramValue Is Nothing Then
                    .Value = DBNull.Value
                ElseIf String.IsNullOrEmpty(CStr(paramValue)) Then
                    .Value = DBNull.Value
                Else
                    .Value = paramValue
                End If
            Else
                .Value = paramValue
            End If
            .Direction = paramDirection
        End With
        cmd.Parameters.Add(fld)
    End Sub

    ''' <summary>
    ''' Simplify the process of adding parameters with precision and scale to a command.
    ''' </summary>
    <DebuggerStepThrough()>
    <Extension()>
    Public Sub AddNewParameter(cmd As IDbCommand, paramName As String, paramDataType As DbType, paramValue As Object, paramPrecision As Byte, paramNumericScale As Byte,
                               Optional paramDirection As ParameterDirection = ParameterDirection.Input)
        ' No replacement applies here: a zero, MinValue or empty value is written exactly as
        ' passed, together with the given precision and scale.
        Dim fld As IDbDataParameter = cmd.CreateParameter
        With fld
            .ParameterName = paramName
            .DbType = paramDataType
            .Precision = paramPrecision
            .Scale = paramNumericScale
            .Value = paramValue
            .Direction = paramDirection
        End With
        cmd.Parameters.Add(fld)
    End Sub

End Module
