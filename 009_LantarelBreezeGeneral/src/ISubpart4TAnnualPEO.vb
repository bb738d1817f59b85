''' <summary>
''' All three members, even the year and output, are strings, so callers must parse and validate
''' them.
''' </summary>
Public Interface ISubpart4TAnnualPEO

    ''' <summary>
    ''' The CEDR Unit ID that this potential electric output data refers to
    ''' </summary>
    Property UnitID As String

    ''' <summary>
    ''' The first year that the unit was online
    ''' </summary>
    Property FirstYear As String

    ''' <summary>
    ''' The potential electric output for this unit
    ''' </summary>
    Property PotentialElectricOutput As String

End Interface
