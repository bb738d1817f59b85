Option Explicit On
Option Strict On

''' <summary>
''' Nullable readers: DBNull gives Nothing, and the typed getter runs only when the field is not
''' DBNull. Any exception, from the read or the null check, goes to RaiseMessage as a CodeError; if
''' that returns, the result is Nothing.
''' </summary>
Module ZZIDbDataReaderExtensions

    'These routines are used to access Data Reader values.  If reader cannot
    'convert DB value to target type a severe error message is raised.
    <DebuggerStepThrough(), Runtime.CompilerServices.Extension()> _
    Public Function GetGuidSafe(ByVal dr As IDataReader, ByVal fieldIndex As Integer) As Guid?
        ' No initializer, so result starts as Nothing (HasValue False), and both the DBNull branch
        ' and a throw inside GetGuid leave it that way.
        Dim result As Guid?

        Try
            ' The typed getters are not meant to read DBNull fields, so this check must come
            ' before them.
            If Not dr.IsDBNull(fieldIndex) Then
                result = dr.GetGuid(fieldIndex)
            End If

        Catch ex As Exception
            ' Each getter raises its own code, ZZ-0148 here, so a logged message shows which
            ' getter failed, and the text gives the ordinal passed in, not a column name.
            RaiseMessage(SeverityLevel.CodeError, "ZZ-0148", _
                         String.Format("Field {0} cannot be converted to Guid.", fieldIndex), ex)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' The Extension attribute lets callers write dr.GetStringSafe(i), and DebuggerStepThrough
    ''' makes the debugger step over these bodies.
    ''' </summary>
    <DebuggerStepThrough(), Runtime.CompilerServices.Extension()> _
    Public Function GetStringSafe(ByVal dr As IDataReader, ByVal fieldIndex As Integer) As String
        ' String is a reference type, so a DBNull field yields Nothing rather than an empty
        ' string, and callers that concatenate or call methods on the result must allow for that.
        Dim result As String

        Try
            If Not dr.IsDBNull(fieldIndex) Then
                result = dr.GetString(fieldIndex)
            End If

        Catch ex As Exception
            RaiseMessage(SeverityLevel.CodeError, "ZZ-0149", _
                              String.Format("Field {0} cannot be converted to String.", fieldIndex), ex)
        End Try


        ' Nothing comes back both for a null field and for a failed read once RaiseMessage
        ' returns, so the result alone cannot tell the two apart.
        Return result
    End Function

    <DebuggerStepThrough(), Runtime.CompilerServices.Extension()> _
    Public Function GetInt32Safe(ByVal dr As IDataReader, ByVal fieldIndex As Integer) As Integer?

        Dim result As Integer?

        Try
            If Not dr.IsDBNull(fieldIndex) Then
                ' Whether a column of another numeric type is accepted by GetInt32 is up to the
                ' provider, and a refusal ends up in the Catch.
                result = dr.GetInt32(fieldIndex)
            End If

        Catch ex As Exception
            RaiseMessage(SeverityLevel.CodeError, "ZZ-0150", _
                              String.Format("Field {0} cannot be converted to Int32.", fieldIndex), ex)
        End Try


        Return result
    End Function

    <DebuggerStepThrough(), Runtime.CompilerServices.Extension()> _
    Public Function GetBooleanSafe(ByVal dr As IDataReader, ByVal fieldIndex As Integer) As Boolean?
        ' Boolean? lets Nothing mean null apart from False, so callers need HasValue or
        ' GetValueOrDefault to choose.
        Dim result As Boolean?

        Try
            If Not dr.IsDBNull(fieldIndex) Then
                result = dr.GetBoolean(fieldIndex)
            End If

        Catch ex As Exception
            RaiseMessage(SeverityLevel.CodeError, "ZZ-0163", _
                           String.Format("Field {0} cannot be converted to Boolean.", fieldIndex), ex)
        End Try

        Return result
    End Function

    <DebuggerStepThrough(), Runtime.CompilerServices.Extension()> _
    Public Function GetFloatSafe(ByVal dr As IDataReader, ByVal fieldIndex As Integer) As Single?
        Dim result As Single?

        Try
            If Not dr.IsDBNull(fieldIndex) Then
                ' GetFloat returns Single, the type the message text calls Float.
                result = dr.GetFloat(fieldIndex)
            End If

        Catch ex As Exception
            RaiseMessage(SeverityLevel.CodeError, "ZZ-0164", _
                           String.Format("Field {0} cannot be converted to Float.", fieldIndex), ex)
        End Try

        Return result
    End Function

    <DebuggerStepThrough(), Runtime.CompilerServices.Extension()> _
    Public Function GetDecimalSafe(ByVal dr As IDataReader, ByVal fieldIndex As Integer) As Decimal?
        Dim result As Decimal?

        Try
            If Not dr.IsDBNull(fieldIndex) Then
                ' The nullable result keeps a null amount distinct from zero.
                result = dr.GetDecimal(fieldIndex)
            End If

        Catch ex As Exception
            RaiseMessage(SeverityLevel.CodeError, "ZZ-0151", _
                           String.Format("Field {0} cannot be converted to Decimal.", fieldIndex), ex)
        End Try

        Return result
    End Function

    <DebuggerStepThrough(), Runtime.CompilerServices.Extension()> _
    Public Function GetDateTimeSafe(ByVal dr As IDataReader, ByVal fieldIndex As Integer) As Date?
        Dim result As Date?

        Try
            If Not dr.IsDBNull(fieldIndex) Then
                ' Date is the Visual Basic name for DateTime, so the GetDateTime result assigns
                ' without conversion.
                result = dr.GetDateTime(fieldIndex)
            End If

        Catch ex As Exception
            RaiseMessage(SeverityLevel.CodeError, "ZZ-0152", _
                           String.Format("Field {0} cannot be converted to Date.", fieldIndex), ex)
        End Try

        Return result
    End Function

End Module
