' Converts unit-of-measure enum values from the monitoring plan into display strings, and raises a
' warning message for any value it has no mapping for. The two functions differ in what they
' return for an unmapped value: one returns the enum's own text, the other returns Nothing.
Option Explicit On
Option Strict On

Imports Lantarel.Breeze.General
Imports Lantarel.Common.General

Public Class UOMCodes
#Region "Private data"
#End Region 'Private data

#Region "Constructors"
    ''' <summary>
    ''' The private constructor prevents instances, so only the shared functions are used.
    ''' </summary>
    Private Sub New()
    End Sub
#End Region 'Constructors

#Region "Methods"
    Public Shared Function SystemFuelFlowUOMCodeToString(ByVal uom As SystemFuelFlowUOMCodeType?) As String
        ' A missing fuel flow unit returns Nothing without raising any message.
        If Not uom.HasValue Then
            Return Nothing
        End If
        Select Case uom.Value
            Case SystemFuelFlowUOMCodeType.HSCF : Return "100scf/hr"
            Case SystemFuelFlowUOMCodeType.LBHR : Return "lb/hr"
            Case SystemFuelFlowUOMCodeType.GALHR : Return "gal/hr"
            Case SystemFuelFlowUOMCodeType.SCFH : Return "scf/hr"
            Case SystemFuelFlowUOMCodeType.BBLHR : Return "bbl/hr"
            Case SystemFuelFlowUOMCodeType.M3HR : Return "m^3/hr"
            Case Else
                ' For an unmapped value, warning BXMP-0011 carries the value in its parameters,
                ' and the enum's text is still returned so the caller gets a non-null string.
                MessageRaising.RaiseMessage(SeverityLevel.Warning, _
                    "BXMP-0011", _
                    "Unknown fuel flow units of measure.", _
                    New String() {"UOM=" + uom.ToString()})
                Return uom.ToString()
        End Select
    End Function
    Public Shared Function MaxLoadUOMCodeToString(ByVal uom As MaximumLoadUnitsOfMeasureCodeType) As String
        ' The codes used in the MATS XML files are a subset of those in RT5 850 WS
        Select Case uom
            Case MaximumLoadUnitsOfMeasureCodeType.MW : Return "MW"
            Case MaximumLoadUnitsOfMeasureCodeType.KLBHR : Return "klb/hr"
            Case MaximumLoadUnitsOfMeasureCodeType.MMBTUHR : Return "mmbtu/hr"
            Case Else
                ' Unlike the fuel flow case, an unmapped load unit returns Nothing after warning
                ' BXMP-0012, so callers must handle a null result.
                MessageRaising.RaiseMessage(SeverityLevel.Warning, _
                    "BXMP-0012", _
                    "Unknown unit/stack load units of measure.", _
                    New String() {"UOM=" + uom.ToString()})
                Return Nothing
        End Select
    End Function
#End Region 'Methods
End Class
