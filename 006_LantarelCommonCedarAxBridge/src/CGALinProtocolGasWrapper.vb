' Wraps a late-bound COM bottle record and exposes the cylinder ID, vendor ID, expiration date,
' gas type code and gas level as typed .NET properties. Getters preset an empty result, read and
' convert the COM member, and pass any exception message to MessageRaising with a per-accessor
' code. On write, the expiration property sends an empty Nullable to a dedicated COM null call. On
' read, it maps the OLE zero date back to empty. Gas level uses the same name-based enum mapping
' as the injection wrapper.
Option Explicit On
Imports Lantarel.Common.General

Public Class CGALinProtocolGasWrapper

    ''' <summary>
    ''' Wrapped COM bottle record, the sole target of every late-bound call in this class.
    ''' </summary>
    Friend mcomCGALinBottleRecordWrapper As Object

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Refuses Nothing so each accessor has an object to call.
    ''' </summary>
    Public Sub New(ByVal obj As Object)
        If obj Is Nothing Then Throw New ArgumentNullException
        mcomCGALinBottleRecordWrapper = obj
    End Sub
#Region "Bottle serial number"
    Public Property CylinderID() As String
        Get
            CylinderID = ""
            Try
                ' CStr raises on a value it can't convert, such as DBNull; the catch reports it,
                ' leaving the preset empty string as the result.
                CylinderID = CStr(mcomCGALinBottleRecordWrapper.CylinderID)
            Catch ex As System.Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0115", "Failed late bound call.", ex.Message)
            End Try
        End Get
        Set(ByVal value As String)
            Try
                mcomCGALinBottleRecordWrapper.CylinderID = value
            Catch ex As System.Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0116", "Failed late bound call.", ex.Message)
            End Try
        End Set
    End Property
#End Region
#Region "Vendor Database ID for this Bottle"
    Public Property VendorID() As String
        Get
            VendorID = ""
            Try
                VendorID = CStr(mcomCGALinBottleRecordWrapper.VendorID)
            Catch ex As System.Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0117", "Failed late bound call.", ex.Message)
            End Try
        End Get
        Set(ByVal value As String)
            Try
                mcomCGALinBottleRecordWrapper.VendorID = value
            Catch ex As System.Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0118", "Failed late bound call.", ex.Message)
            End Try
        End Set
    End Property
#End Region
#Region "Expiration Date"
    Public Property ExpirationDate() As Nullable(Of Date)
        Get
            ExpirationDate = Nothing
            Try
                Dim obj As Object = mcomCGALinBottleRecordWrapper.Expiration
                ' Because of this check, a stored 1899-12-30 reads the same as no date: setting
                ' that exact date and reading it back gives an empty Nullable. IsDate also guards
                ' CDate against non-date values.
                If IsDate(obj) AndAlso obj <> Date.FromOADate(0) Then 'Null date of 1899-12-30 interpreted as empty for accomodating .Net code.
                    ExpirationDate = CDate(obj)
                End If
            Catch ex As System.Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0119", "Failed late bound call.", ex.Message)
            End Try
        End Get
        Set(ByVal value As Nullable(Of Date))
            Try
                If value.HasValue Then
                    ' A date is written straight through; the read side above decides whether it
                    ' comes back as empty.
                    mcomCGALinBottleRecordWrapper.Expiration = value.Value
                Else
                    mcomCGALinBottleRecordWrapper.SetCylinderExpirationToNull() 'Need to use this method to distinguish between null expiration and Empty Date value (18991230) of variants in COM.
                End If
            Catch ex As System.Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0120", "Failed late bound call.", ex.Message)
            End Try
        End Set
    End Property
#End Region
#Region "Gas Type Code"
    Public Property GasTypeCode() As String
        Get
            GasTypeCode = ""
            Try
                ' Gas type is passed through as a free string with no validation, unlike the gas
                ' level below.
                GasTypeCode = CStr(mcomCGALinBottleRecordWrapper.GasCode)
            Catch ex As System.Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0121", "Failed late bound call.", ex.Message)
            End Try
        End Get
        Set(ByVal value As String)
            Try
                mcomCGALinBottleRecordWrapper.GasCode = value
            Catch ex As System.Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0122", "Failed late bound call.", ex.Message)
            End Try
        End Set
    End Property
#End Region
#Region "Gas Level Code"
    Public Property GasLevelCode() As CGALinGasLevelEnum
        Get
            GasLevelCode = CGALinGasLevelEnum.UNKNOWN
            Try
                Dim Level As String = CStr(mcomCGALinBottleRecordWrapper.GasLevel)
                ' Only exact member names parse; the "" written for UNKNOWN fails this check and
                ' reads back as UNKNOWN.
                If [Enum].IsDefined(GetType(CGALinGasLevelEnum), Level) Then
                    GasLevelCode = CType([Enum].Parse(GetType(CGALinGasLevelEnum), Level), CGALinGasLevelEnum)
                End If
            Catch ex As System.Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0123", "Failed late bound call.", ex.Message)
            End Try
        End Get
        Set(ByVal value As CGALinGasLevelEnum)
            Try
                ' UNKNOWN is written as "", so no enum name reaches the COM side for an unset
                ' level.
                If value <> CGALinGasLevelEnum.UNKNOWN Then
                    mcomCGALinBottleRecordWrapper.GasLevel = value.ToString
                Else
                    mcomCGALinBottleRecordWrapper.GasLevel = ""
                End If
            Catch ex As System.Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0124", "Failed late bound call.", ex.Message)
            End Try
        End Set
    End Property
#End Region

End Class
