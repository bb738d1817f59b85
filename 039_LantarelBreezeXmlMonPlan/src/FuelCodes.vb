Option Strict On
Option Explicit On

''' <summary>
''' Conversions and groupings for monitoring plan fuel codes.
''' </summary>
Public Class FuelCodes

    ''' <summary>
    ''' IsGas looks codes up with Array.IndexOf, which compares exactly and case-sensitively, so
    ''' "bfg" or " BFG" is not gas; Nothing matches no entry and gives False.
    ''' </summary>
    Private Shared ReadOnly GasCodes As String() = {"BFG", "BUT", "CDG", "COG", "DGG", "LFG", "LPG", "NNG", "OGS", "PDG", "PNG", "PRG", "PRP", "RFG", "SRG"}
    Private Shared ReadOnly OilCodes As String() = {"DSL", "OIL", "OOL"}

    Private Sub New()
    End Sub

    Public Shared Function IsGas(ByVal fuelCode As String) As Boolean
        Return Array.IndexOf(GasCodes, fuelCode) >= 0
    End Function

    Public Shared Function IsOil(ByVal fuelCode As String) As Boolean
        Return Array.IndexOf(OilCodes, fuelCode) >= 0
    End Function

    ''' <summary>
    ''' Unlike IsGas and IsOil, the name match is case-insensitive, so "nng" gives FuelCodeType.NNG;
    ''' a null or unknown code comes back as ArgumentException with the parse error as inner
    ''' exception.
    ''' </summary>
    Public Shared Function StringToFuelCodeType(ByVal fuelCode As String) As FuelCodeType
        Try
            Return CType([Enum].Parse(GetType(FuelCodeType), fuelCode, True), FuelCodeType)
        Catch ex As Exception
            Throw New ArgumentException(String.Format("'{0}' is not a valid FuelCodeType. [BXMP-0008]", fuelCode), ex)
        End Try
    End Function

    ''' <summary>
    ''' UnitFuelCodeType has no NFS or MIX, so those codes throw here while StringToFuelCodeType
    ''' accepts them.
    ''' </summary>
    Public Shared Function StringToUnitFuelCodeType(ByVal fuelCode As String) As UnitFuelCodeType
        Try
            Return CType([Enum].Parse(GetType(UnitFuelCodeType), fuelCode, True), UnitFuelCodeType)
        Catch ex As Exception
            Throw New ArgumentException(String.Format("'{0}' is not a valid UnitFuelCodeType. [BXMP-0009]", fuelCode), ex)
        End Try
    End Function

End Class
