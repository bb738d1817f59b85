Namespace Global.Lantarel.BreezeGhgXmlModel

    ''' <summary>
    ''' Unit types offered by AddNewUnit. The values are the numeric Tags of its radio buttons:
    ''' 75xx are Part 75 units, the others are plain Subpart C units.
    ''' </summary>
    Public Enum BreezeGhgUnitType
        Unknown = 0
        SingleUnit_Tier2_EqC2a = 1200
        SingleUnit_Tier4 = 1400
        Part75_Part98SubpartD_G4 = 7500
        Part75_Part98SubpartD_CEMS = 7501
        Part75_Part98SubpartD_LME = 7502
        Part75_Part98SubpartD_G1 = 7503
        Part75_SubpartCType6_LME = 7540
        Part75_SubpartCType6_GasOilOnly = 7541
        Part75_SubpartCType6_MonitorCO2AndFlow = 7542
    End Enum

    Public Module BreezeGhgUnitTypeFunctions

        ''' <summary>
        ''' True for the types whose unit is named by its Part 75 ORIS and unit/stack/pipe ID.
        ''' </summary>
        Public Function IsPart75UnitType(ByVal unitType As BreezeGhgUnitType) As Boolean
            Select Case unitType
                Case BreezeGhgUnitType.Part75_Part98SubpartD_G4, BreezeGhgUnitType.Part75_Part98SubpartD_CEMS,
                     BreezeGhgUnitType.Part75_Part98SubpartD_LME, BreezeGhgUnitType.Part75_Part98SubpartD_G1,
                     BreezeGhgUnitType.Part75_SubpartCType6_LME, BreezeGhgUnitType.Part75_SubpartCType6_GasOilOnly,
                     BreezeGhgUnitType.Part75_SubpartCType6_MonitorCO2AndFlow
                    Return True
                Case Else
                    Return False
            End Select
        End Function

    End Module

End Namespace
