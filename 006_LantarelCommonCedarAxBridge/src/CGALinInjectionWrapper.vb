' Wraps a late-bound COM injection record and exposes its CEMS response, reference value,
' injection time and gas level as typed .NET properties. Each getter presets an empty result
' (Nothing or UNKNOWN), reads the COM member, and converts it only if it passes a type check. Any
' exception goes to MessageRaising with a code unique to that accessor. Each setter maps the .NET
' "no value" form, an empty Nullable or UNKNOWN, onto what it writes to COM. The wrapped object,
' fixed at construction, is the only state.
Option Explicit On
Imports Lantarel.Common.General

Public Class CGALinInjectionWrapper

    ''' <summary>
    ''' Wrapped COM object that every property resolves its members against at run time; Friend so
    ''' other types in the assembly can reach it.
    ''' </summary>
    Friend mcomCGALinInjWrapper As Object

    ''' <summary>
    ''' Private parameterless constructor, so a wrapper can't be created without a COM object.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Rejects Nothing up front so the wrapper isn't built around a null reference.
    ''' </summary>
    Public Sub New(ByVal obj As Object)
        If obj Is Nothing Then Throw New ArgumentNullException
        mcomCGALinInjWrapper = obj
    End Sub
#Region "CEMS Response"
    Public Property CEMSResponse() As Nullable(Of Decimal)
        Get
            ' Preset so that a non-numeric value or a failed call yields an empty Nullable; e.g.
            ' "12.5" converts to 12.5, while "abc" leaves Nothing.
            CEMSResponse = Nothing
            Try
                Dim obj As Object = mcomCGALinInjWrapper.CEMSResponse
                If IsNumeric(obj) Then
                    CEMSResponse = CDec(obj)
                End If
            Catch ex As System.Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0107", "Failed late bound call.", ex.Message)
            End Try
        End Get
        Set(ByVal value As Nullable(Of Decimal))
            Try
                ' An empty Nullable is written as Nothing, so COM receives no number at all.
                If value.HasValue Then
                    mcomCGALinInjWrapper.CEMSResponse = value.Value
                Else
                    mcomCGALinInjWrapper.CEMSResponse = Nothing
                End If
            Catch ex As System.Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0108", "Failed late bound call.", ex.Message)
            End Try
        End Set
    End Property
#End Region
#Region "Reference Value"
    Public Property ReferenceValue() As Nullable(Of Decimal)
        Get
            ReferenceValue = Nothing
            Try
                Dim obj As Object = mcomCGALinInjWrapper.ReferenceValue
                If IsNumeric(obj) Then
                    ReferenceValue = CDec(obj)
                End If
            Catch ex As System.Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0109", "Failed late bound call.", ex.Message)
            End Try
        End Get
        Set(ByVal value As Nullable(Of Decimal))
            Try
                If value.HasValue Then
                    mcomCGALinInjWrapper.ReferenceValue = value.Value
                Else
                    mcomCGALinInjWrapper.ReferenceValue = Nothing
                End If
            Catch ex As System.Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0110", "Failed late bound call.", ex.Message)
            End Try
        End Set
    End Property
#End Region
#Region "Injection Time"
    Public Property InjectionTime() As Nullable(Of Date)
        Get
            InjectionTime = Nothing
            Try
                Dim obj As Object = mcomCGALinInjWrapper.InjectionTime
                ' IsDate guards CDate, so a value that isn't a date comes back as an empty
                ' Nullable instead of raising.
                If IsDate(obj) Then
                    InjectionTime = CDate(obj)
                End If
            Catch ex As System.Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0111", "Failed late bound call.", ex.Message)
            End Try
        End Get
        Set(ByVal value As Nullable(Of Date))
            Try
                If value.HasValue Then
                    mcomCGALinInjWrapper.InjectionTime = value.Value
                Else
                    mcomCGALinInjWrapper.InjectionTime = Nothing
                End If
            Catch ex As System.Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0112", "Failed late bound call.", ex.Message)
            End Try
        End Set
    End Property
#End Region
#Region "Gas Level"
    Public Property GasLevelCode() As CGALinGasLevelEnum
        Get
            GasLevelCode = CGALinGasLevelEnum.UNKNOWN
            Try
                ' Enum.IsDefined with a string matches exact member names only, so a numeric
                ' string such as "2", or a name in other casing, fails the check and the result
                ' stays UNKNOWN rather than Parse raising.
                Dim Level As String = CStr(mcomCGALinInjWrapper.GasLevel)
                If [Enum].IsDefined(GetType(CGALinGasLevelEnum), Level) Then
                    GasLevelCode = CType([Enum].Parse(GetType(CGALinGasLevelEnum), Level), CGALinGasLevelEnum)
                End If
            Catch ex As System.Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0113", "Failed late bound call.", ex.Message)
            End Try
        End Get
        Set(ByVal value As CGALinGasLevelEnum)
            Try
                ' UNKNOWN is stored as ""; reading "" back fails the IsDefined check above and
                ' yields UNKNOWN again, so the round trip holds. Other members are stored by name
                ' via ToString.
                If value <> CGALinGasLevelEnum.UNKNOWN Then
                    mcomCGALinInjWrapper.GasLevel = value.ToString
                Else
                    mcomCGALinInjWrapper.GasLevel = ""
                End If
            Catch ex As System.Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0114", "Failed late bound call.", ex.Message)
            End Try
        End Set
    End Property
#End Region


End Class
