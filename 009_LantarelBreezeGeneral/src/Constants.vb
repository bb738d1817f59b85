''' <summary>
''' Fixed lengths for ORIS, unit, formula, CID, MID and fuel-type identifiers, shared as constants.
''' </summary>
Public Class Constants
    Public Const OrisLength As Integer = 6
    Public Const UnitIDLength As Integer = 6
    Public Const FormulaIDLength As Integer = 3
    Public Const CIDLength As Integer = 3
    Public Const MIDLength As Integer = 3
    Public Const FuelTypeLength As Integer = 3
End Class
