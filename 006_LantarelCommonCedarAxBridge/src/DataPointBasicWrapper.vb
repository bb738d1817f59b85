' Wraps a late-bound COM data point and exposes its timestamp, numeric value, MC code and two XML
' payloads as .NET properties. For NValue and MC, the COM object has a separate null flag
' (IsNValueNull, IsMCNull) and a dedicated null-setting method. The getters check the flag before
' reading the value, and the setters call the null method for an empty Nullable instead of writing
' a value. Exceptions from any late-bound call are caught and passed to MessageRaising with a
' per-accessor code. MC also raises warnings for codes outside MCEnum but still passes them
' through.
Option Explicit On
Imports Lantarel.Common.General
Imports Lantarel.Common.General.MCFunctions


Public Class DataPointBasicWrapper

    ''' <summary>
    ''' Wrapped COM data point that every property here calls late-bound.
    ''' </summary>
    Friend mcomDPSWrapper As Object

    Private Sub New()
    End Sub

    Public Sub New(ByVal obj As Object)
        If obj Is Nothing Then Throw New ArgumentNullException
        mcomDPSWrapper = obj
    End Sub

#Region "TS stamp"
    ''' <summary>
    ''' Read-only with no preset result. If CDate fails, the catch doesn't assign it, so the
    ''' property yields the default Date value, midnight on 1 January 0001.
    ''' </summary>
    Public ReadOnly Property TStamp As Date
        Get
            Try
                TStamp = CDate(mcomDPSWrapper.TStamp)
            Catch ex As System.Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0332", "Failed late bound call.", ex.Message)
            End Try
        End Get
    End Property
#End Region
#Region "NValue"
    '*NOTE* Following code supports tri-state concept of datapoint arch. and fails there use by 
    '.Net Clients
    Public Property NValue() As [Nullable](Of Decimal)
        Get
            NValue = Nothing
            Try
                ' AndAlso stops before NValue is read when the null flag is set. Otherwise NValue
                ' is fetched twice, once for IsNumeric and once for CDec.
                If Not mcomDPSWrapper.IsNValueNull AndAlso IsNumeric(mcomDPSWrapper.NValue) Then
                    NValue = CDec(mcomDPSWrapper.NValue)
                End If
            Catch ex As System.Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0333", "Failed late bound call.", ex.Message)
            End Try
        End Get
        Set(ByVal value As [Nullable](Of Decimal))
            Try
                If Not value.HasValue Then
                    ' An empty Nullable goes through the COM null method instead of writing
                    ' Nothing, pairing with the IsNValueNull check in the getter.
                    mcomDPSWrapper.SetNValueToNull()
                Else
                    mcomDPSWrapper.NValue = value.Value
                End If
            Catch ex As System.Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0334", "Failed late bound call.", ex.Message)
            End Try
        End Set
    End Property
#End Region
#Region "Mc Enum"
    '*NOTE* Following code supports tri-state concept of datapoint arch. and fails there use by 
    '.Net Clients
    Public Property MC() As [Nullable](Of MCEnum)
        Get
            MC = Nothing
            Try
                Dim mcCode As Nullable(Of Integer) = Nothing
                ' A set null flag or a non-numeric value leaves mcCode empty, so MC returns
                ' Nothing.
                If Not mcomDPSWrapper.IsMCNull AndAlso IsNumeric(mcomDPSWrapper.MC) Then mcCode = CInt(mcomDPSWrapper.MC)
                If mcCode.HasValue Then
                    ' An undefined code is only warned about, not rejected: an integer with no
                    ' MCEnum member still comes back cast to MCEnum, so callers can't assume a
                    ' named member.
                    If Not [Enum].IsDefined(GetType(Lantarel.Common.General.MCFunctions.MCEnum), mcCode.Value) Then
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "CCAXB-0342", String.Format("Attempting to read the undefined MC {0}.", mcCode.Value))
                    End If
                    MC = mcCode.Value
                End If
            Catch ex As System.Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0335", "Failed late bound call.", ex.Message)
            End Try
        End Get
        Set(ByVal value As [Nullable](Of MCEnum))
            Try
                If Not value.HasValue Then
                    mcomDPSWrapper.SetMCToNull()
                Else
                    ' Writing follows the same rule: the warning is raised, then the undefined
                    ' value is still stored.
                    If Not [Enum].IsDefined(GetType(Lantarel.Common.General.MCFunctions.MCEnum), value.Value) Then
                        MessageRaising.RaiseMessage(SeverityLevel.Warning, "CCAXB-0336", String.Format("Attempting to set an undefined MC {0}.", value.Value))
                    End If
                    mcomDPSWrapper.MC = value.Value
                End If

            Catch ex As System.Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0337", "Failed late bound call.", ex.Message)
            End Try
        End Set
    End Property
#End Region
#Region "OccDataXML"
    Public Property OccDataXML() As String
        Get
            OccDataXML = ""
            Try
                ' The XML is handled as an opaque string in both directions, with no parsing or
                ' validation here.
                OccDataXML = CStr(mcomDPSWrapper.OccDataXML)
            Catch ex As System.Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0338", "Failed late bound call.", ex.Message)
            End Try
        End Get
        Set(ByVal value As String)
            Try
                mcomDPSWrapper.OccDataXML = value
            Catch ex As System.Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0339", "Failed late bound call.", ex.Message)
            End Try
        End Set
    End Property
#End Region
#Region "XValueXML"
    Public Property XValueXML() As String
        Get
            XValueXML = ""
            Try
                ' As with OccDataXML, a value CStr can't convert is reported and the preset empty
                ' string remains the result.
                XValueXML = CStr(mcomDPSWrapper.XValueXML)
            Catch ex As System.Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0340", "Failed late bound call.", ex.Message)
            End Try
        End Get
        Set(ByVal value As String)
            Try
                mcomDPSWrapper.XValueXML = value
            Catch ex As System.Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0341", "Failed late bound call.", ex.Message)
            End Try
        End Set
    End Property
#End Region

End Class
