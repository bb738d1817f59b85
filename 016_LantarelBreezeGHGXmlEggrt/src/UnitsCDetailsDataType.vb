' Adds helpers to a unit record: it pulls a numeric ORIS code out of the unit description text,
' exposes typed views over the shared Item field, and recalculates the unit's annual CO2, CH4 and
' N2O emissions. CalculateType6_ runs the three gas calculations in the order CO2, CH4, N2O. Each
' calculation first resets its own outputs. It then parses string inputs from Part75Details and
' from each entry of TierFuelDetails, raises an error message for each invalid input, and writes
' rounded results back onto those same objects. The CO2 step also copies the unit's
' short-to-metric divisor onto each fuel before converting that fuel's tons.
Imports General = Lantarel.Common.General

Partial Public Class UnitsCDetailsDataType
    ''' <summary>
    ''' Gets the ORIS code from the unit description as a string.
    ''' </summary>
    ''' <remarks>
    ''' It may be better to get the ORIS code from the OrisPlantDataConfig(ThisUnit.PlantCode)
    ''' But you will need to be sure that this program can find the configs. And that may q. 2/4/2014
    ''' </remarks>
    Public Function GetOrisFromUnitDescription_() As String
        ' Any exception thrown while extracting or checking the code is swallowed, so callers see
        ' Nothing rather than an error.
        Try
            Const startDelimiter As String = "ORIS"
            Const endDelimiter As String = ","
            Const startIndex As Integer = 0
            ' The delimiters ask for the text that follows the ORIS marker up to a comma,
            ' searching the unit description from position zero.
            Dim oris As String = General.StringRoutines.ExtractEnclosedString(Me.UnitIdentification.UnitDescription, startDelimiter, endDelimiter, startIndex, -1, True)
            If Not String.IsNullOrEmpty(oris) Then
                oris = oris.Trim
            End If
            ' Only text that trims to a numeric value is returned; empty or non-numeric text falls
            ' through to Nothing.
            If Not String.IsNullOrEmpty(oris) AndAlso IsNumeric(oris) Then
                Return oris
            End If
        Catch ex As Exception
        End Try

        ' Nothing means no usable ORIS code was found, so callers must check for it before use.
        Return Nothing

    End Function
End Class

#Region "CommonPipeDetails"

Partial Public Class UnitsCDetailsDataType

    ''' <summary>
    ''' Item holds one of several detail types. This property returns Item only when it is a
    ''' CommonPipeDetailsDataType and returns Nothing otherwise. Setting the property replaces
    ''' whatever Item held. XmlIgnore keeps this typed view out of XML serialization.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore>
    Public Property CommonPipeDetails_() As CommonPipeDetailsDataType
        Get
            Return If(TypeOf (Item) Is CommonPipeDetailsDataType,
                DirectCast(Item, CommonPipeDetailsDataType), Nothing)
        End Get
        Set(value As CommonPipeDetailsDataType)
            Item = value
        End Set
    End Property

End Class

#End Region

#Region "CommonStackDetails"

Partial Public Class UnitsCDetailsDataType

    ''' <summary>
    ''' Same pattern over Item: reading gives Nothing when Item holds another detail type. Assigning
    ''' here discards any pipe, aggregation or individual details stored in Item.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore>
    Public Property CommonStackDetails_() As CommonStackDataType
        Get
            Return If(TypeOf (Item) Is CommonStackDataType,
                DirectCast(Item, CommonStackDataType), Nothing)
        End Get
        Set(value As CommonStackDataType)
            Item = value
        End Set
    End Property

End Class

#End Region

#Region "SmallUnitAggregationDetails"

Partial Public Class UnitsCDetailsDataType

    ''' <summary>
    ''' Typed view of Item for small-unit aggregation details. It is Nothing unless Item currently
    ''' holds that type.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore>
    Public Property SmallUnitAggregationDetails_() As SmallUnitAggregationDetailsDataType
        Get
            Return If(TypeOf (Item) Is SmallUnitAggregationDetailsDataType,
                DirectCast(Item, SmallUnitAggregationDetailsDataType), Nothing)
        End Get
        Set(value As SmallUnitAggregationDetailsDataType)
            Item = value
        End Set
    End Property

End Class

#End Region

#Region "IndividualUnitDetails"

Partial Public Class UnitsCDetailsDataType

    ''' <summary>
    ''' Typed view of Item for individual unit details. Assigning it overwrites the single shared
    ''' Item slot.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore>
    Public Property IndividualUnitDetails_() As IndividualUnitDetailsDataType
        Get
            Return If(TypeOf (Item) Is IndividualUnitDetailsDataType,
                DirectCast(Item, IndividualUnitDetailsDataType), Nothing)
        End Get
        Set(value As IndividualUnitDetailsDataType)
            Item = value
        End Set
    End Property

End Class

#End Region


Partial Public Class UnitsCDetailsDataType

    ''' <summary>
    ''' Returns True only when all three gas calculations succeed. Errors are reported through
    ''' message raising rather than thrown.
    ''' </summary>
    Public Function CalculateType6_() As Boolean

        Try

            ' And, unlike AndAlso, does not short-circuit, so CH4 and N2O still run and report
            ' their own errors after a CO2 failure.
            Dim result As Boolean  ' Always go for all that you can get 
            result = True
            result = result And Calculate_CO2()
            result = result And Calculate_CH4()
            result = result And Calculate_N2O()
            Return result

        Catch ex As Exception
            ' An unexpected exception is reported with the -0094 code and turns into False.
            ' Outputs already written before the exception are left as they are.
            General.MessageRaising.RaiseMessage(General.SeverityLevel.Error, System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & "-0094", String.Format("An error occurred. {0}", ex.Message), ex)
            Return False ' Something bad happened. We should stop 
        End Try
    End Function

    ''' <summary>
    ''' Sums every fuel's Part 75 annual CO2 short tons, and biogenic fuels separately. It then
    ''' converts both the per-fuel values and the totals to metric tons with the unit's divisor.
    ''' </summary>
    Private Function Calculate_CO2() As Boolean

        Dim success As Boolean = True

        'Makes sure we recalculate everything.
        Part75Details.UIAnnualCO2EmissionsMonitoredLocationShortTons_ = "0"
        Part75Details.UIAnnualBiogenicCO2ShortTons_ = "0"
        Part75Details.AnnualCO2EmissionsMeasuredByPart75Method.CalculatedValue_ = 0
        Part75Details.AnnualCO2EmissionsMeasuredByPart75Method.massUOM = massUOM.MetricTons
        CO2EmissionsAllBiomassFuelsCombined.CalculatedValue = 0
        CO2EmissionsAllBiomassFuelsCombined.massUOM = massUOM.MetricTons

        Dim co2Divisor As Decimal = 0
        ' A bad or non-positive divisor is reported, but the fuel sums are still built. Every
        ' metric conversion below is skipped by its co2Divisor > 0 check, because a failed parse
        ' leaves the divisor at 0.
        If Not Decimal.TryParse(Part75Details.UIShortToMetricTonsDivisor_, co2Divisor) OrElse co2Divisor <= 0 Then
            General.MessageRaising.RaiseMessage(General.SeverityLevel.Error, System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & "-0095", String.Format("Can't calculate CO2 emissions for unit '{0}'. Short to metric tons co2Divisor '{1}' is not valid.", UnitIdentification.UnitName, Part75Details.UIShortToMetricTonsDivisor_))
            success = False
        End If

        If TierFuelDetails Is Nothing Then
            General.MessageRaising.RaiseMessage(General.SeverityLevel.Error, System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & "-0096", String.Format("Can't calculate CO2 emissions for unit '{0}'. No fuels are defined.", UnitIdentification.UnitName))
            success = False
        Else
            'Calculate all fuels annual CO2
            Dim co2SumTons As Decimal = 0
            Dim biogenicCO2SumTons As Decimal = 0
            ' Each fuel's metric value is cleared first, so it stays Nothing if its short tons or
            ' the divisor turn out invalid.
            For Each tierFuelDetail In TierFuelDetails
                tierFuelDetail.Part75FuelDetails.UIAnnualCO2MetricTons_ = Nothing
                ' Copies the unit divisor onto the fuel so fuel-level and unit-level conversions
                ' use the same value.
                tierFuelDetail.Part75FuelDetails.UIShortToMetricTonsDivisor_ = Part75Details.UIShortToMetricTonsDivisor_
                Dim annualCO2Tons As Decimal = 0
                ' For example, 1102.3 short tons with divisor 1.1023 gives 1000 metric tons,
                ' rounded away from zero to CO2_MetricTons places. An unparseable value adds
                ' nothing to the sum and marks the run as failed.
                If Decimal.TryParse(tierFuelDetail.Part75FuelDetails.P75AnnualCO2Tons_, annualCO2Tons) Then
                    co2SumTons += annualCO2Tons
                    If co2Divisor > 0 Then
                        tierFuelDetail.Part75FuelDetails.UIAnnualCO2MetricTons_ = Decimal.Round(annualCO2Tons / co2Divisor, GhgDecimalPlaces.CO2_MetricTons, MidpointRounding.AwayFromZero)
                    End If
                Else
                    General.MessageRaising.RaiseMessage(General.SeverityLevel.Error, System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & "-0097", String.Format("Can't calculate CO2 emissions for unit '{0}'. CO2 short tons value '{1}' is not valid for fuel '{2}'.", UnitIdentification.UnitName, tierFuelDetail.Part75FuelDetails.P75AnnualCO2Tons_, tierFuelDetail.Part75FuelDetails.P75FuelCode_))
                    success = False
                End If

                ' Biogenic fuels count in both the overall total and the biogenic total, since the
                ' same P75AnnualCO2Tons_ string is parsed again here.
                If tierFuelDetail.Part75FuelDetails.IsBiogenicFuel_ Then
                    'Calculate all biogenic fuels CO2
                    Dim biogenicAnnualCO2Tons As Decimal = 0
                    If Decimal.TryParse(tierFuelDetail.Part75FuelDetails.P75AnnualCO2Tons_, biogenicAnnualCO2Tons) Then
                        biogenicCO2SumTons += biogenicAnnualCO2Tons
                    Else
                        General.MessageRaising.RaiseMessage(General.SeverityLevel.Error, System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & "-0000", String.Format("Can't calculate biogenic CO2 emissions for unit '{0}'. CO2 short tons value '{1}' is not valid for fuel '{2}'.", UnitIdentification.UnitName, tierFuelDetail.Part75FuelDetails.P75AnnualCO2Tons_, tierFuelDetail.Part75FuelDetails.P75FuelCode_))
                        success = False
                    End If
                End If
            Next
            ' Unit totals are written even when some fuels failed, so they hold the sum of the
            ' fuels that parsed.
            Part75Details.UIAnnualCO2EmissionsMonitoredLocationShortTons_ = co2SumTons
            Part75Details.UIAnnualBiogenicCO2ShortTons_ = biogenicCO2SumTons
        End If

        If co2Divisor > 0 Then
            ' The short-ton total is read back with CDec and divided. For example, 2204.6 short
            ' tons with divisor 1.1023 gives 2000 metric tons.
            Part75Details.AnnualCO2EmissionsMeasuredByPart75Method.CalculatedValue = Decimal.Round(CDec(Part75Details.UIAnnualCO2EmissionsMonitoredLocationShortTons_) / co2Divisor, GhgDecimalPlaces.CO2_MetricTons, MidpointRounding.AwayFromZero)
            Part75Details.AnnualCO2EmissionsMeasuredByPart75Method.massUOM = massUOM.MetricTons
        End If

        ' The IsNumeric check guards the CDec conversion of the biogenic total.
        If co2Divisor > 0 AndAlso IsNumeric(Part75Details.UIAnnualBiogenicCO2ShortTons_) Then
            CO2EmissionsAllBiomassFuelsCombined.CalculatedValue = Decimal.Round(CDec(Part75Details.UIAnnualBiogenicCO2ShortTons_) / co2Divisor, GhgDecimalPlaces.CO2_MetricTons, MidpointRounding.AwayFromZero)
        End If

        Return success
    End Function

    ''' <summary>
    ''' For each fuel flagged UICalculateCH4AndN2O_, annual CH4 tons are 0.001 × annual heat input ×
    ''' CH4 factor, and the CO2 equivalent is those tons × the CH4-to-CO2e multiplier.
    ''' </summary>
    Private Function Calculate_CH4() As Boolean

        Dim success As Boolean = True

        If TierFuelDetails Is Nothing Then
            General.MessageRaising.RaiseMessage(General.SeverityLevel.Error, System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & "-0084", String.Format("Can't calculate CH4 emissions for unit '{0}'. No fuels are defined.", UnitIdentification.UnitName))
            success = False
        Else
            For Each tierFuelDetail In TierFuelDetails
                ' Fuels not flagged for CH4 get their CO2-equivalent value cleared rather than
                ' left over from an earlier run.
                If Not tierFuelDetail.Part75FuelDetails.UICalculateCH4AndN2O_ Then
                    tierFuelDetail.Part75FuelDetails.CH4EmissionsCO2Equivalent.CalculatedValue = Nothing
                Else
                    Dim success_ As Boolean
                    ' Resets the fuel's outputs before recalculating so that invalid inputs cannot
                    ' leave stale values behind.
                    tierFuelDetail.Part75FuelDetails.CH4EmissionsCO2Equivalent.CalculatedValue = "0"
                    tierFuelDetail.Part75FuelDetails.CH4EmissionsCO2Equivalent.massUOM = massUOM.MetricTons

                    tierFuelDetail.Part75FuelDetails.UICH4AnnualTons_ = Nothing

                    Dim annualHeatInput As Decimal = 0
                    ' An invalid heat input is reported, but the calculation carries on. A failed
                    ' parse leaves the value at 0, so the tons and CO2e come out as 0 rather than
                    ' Nothing.
                    success_ = Decimal.TryParse(tierFuelDetail.Part75FuelDetails.AnnualHeatCombustionInput, annualHeatInput) AndAlso annualHeatInput > 0
                    If Not success_ Then
                        General.MessageRaising.RaiseMessage(General.SeverityLevel.Error, System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & "-0085", String.Format("Can't calculate CH4 emissions for unit '{0}'. Part 75 annual heat input '{1}' is not valid for fuel '{2}'.", UnitIdentification.UnitName, tierFuelDetail.Part75FuelDetails.AnnualHeatCombustionInput, tierFuelDetail.Part75FuelDetails.P75FuelCode_))
                        success = False
                    End If
                    Dim ch4Factor As Decimal = 0
                    ' Only a bad emission factor sets this flag to False. When it does, both the
                    ' annual tons and the CO2e are cleared to Nothing once they have been
                    ' computed.
                    Dim calculateAnnualTons As Boolean = True
                    success_ = Decimal.TryParse(tierFuelDetail.Part75FuelDetails.UICH4EmissionFactor_, ch4Factor) AndAlso ch4Factor > 0
                    If Not success_ Then
                        General.MessageRaising.RaiseMessage(General.SeverityLevel.Error, System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & "-0086", String.Format("Can't calculate CH4 emissions for unit '{0}'. CH4 emission factor '{1}' is not valid for fuel '{2}'.", UnitIdentification.UnitName, tierFuelDetail.Part75FuelDetails.UICH4EmissionFactor_, tierFuelDetail.Part75FuelDetails.P75FuelCode_))
                        success = False
                        calculateAnnualTons = False
                    End If
                    ' The product is taken in Double and converted back to Decimal. For example,
                    ' heat input 50000 with factor 0.0011 gives 0.001 × 50000 × 0.0011 = 0.055
                    ' tons.
                    Dim annualTons As Decimal = Convert.ToDecimal(0.001 * Convert.ToDouble(annualHeatInput) * Convert.ToDouble(ch4Factor))
                    annualTons = Decimal.Round(annualTons, GhgDecimalPlaces.CH4_MetricTons, MidpointRounding.AwayFromZero)
                    tierFuelDetail.Part75FuelDetails.UICH4AnnualTons_ = annualTons
                    If Not calculateAnnualTons Then tierFuelDetail.Part75FuelDetails.UICH4AnnualTons_ = Nothing
                    Dim ch4CO2eMultiplier As Decimal = 0
                    ' A bad multiplier is reported, and because it stays 0 the CO2e below comes
                    ' out as 0.
                    success_ = Decimal.TryParse(tierFuelDetail.Part75FuelDetails.UICH4toCO2eMultiplier_, ch4CO2eMultiplier) AndAlso ch4CO2eMultiplier > 0
                    If Not success_ Then
                        General.MessageRaising.RaiseMessage(General.SeverityLevel.Error, System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & "-0087", String.Format("Can't calculate CH4 emissions for unit '{0}'. CH4 to CO2e multiplier '{1}' is not valid for fuel '{2}'.", UnitIdentification.UnitName, tierFuelDetail.Part75FuelDetails.UICH4toCO2eMultiplier_, tierFuelDetail.Part75FuelDetails.P75FuelCode_))
                        success = False
                    End If
                    ' Decimal.Round without a MidpointRounding argument rounds halves to even,
                    ' unlike the away-from-zero rounding used for the tons. For example, 0.055
                    ' tons × multiplier 25 gives 1.375 before rounding to CO2e_MetricTons places.
                    tierFuelDetail.Part75FuelDetails.CH4EmissionsCO2Equivalent.CalculatedValue = Decimal.Round(annualTons * ch4CO2eMultiplier, GhgDecimalPlaces.CO2e_MetricTons)

                    If Not calculateAnnualTons Then tierFuelDetail.Part75FuelDetails.CH4EmissionsCO2Equivalent.CalculatedValue = Nothing

                End If
            Next
        End If
        ' False if any flagged fuel had an invalid heat input, factor or multiplier, or if no
        ' fuels are defined.
        Return success
    End Function

    ''' <summary>
    ''' Mirrors Calculate_CH4 step for step, using the N2O factor, the N2O multiplier, the
    ''' N2O_MetricTons precision and its own message codes.
    ''' </summary>
    Private Function Calculate_N2O() As Boolean

        Dim success As Boolean = True

        If TierFuelDetails Is Nothing Then
            General.MessageRaising.RaiseMessage(General.SeverityLevel.Error, System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & "-0088", String.Format("Can't calculate N2O emissions for unit '{0}'. No fuels are defined.", UnitIdentification.UnitName))
            success = False
        Else
            For Each tierFuelDetail In TierFuelDetails
                ' Uses the same UICalculateCH4AndN2O_ flag as the CH4 step, so a fuel gets both
                ' gases calculated or neither.
                If Not tierFuelDetail.Part75FuelDetails.UICalculateCH4AndN2O_ Then
                    tierFuelDetail.Part75FuelDetails.N2OEmissionsCO2Equivalent.CalculatedValue = Nothing
                Else
                    Dim success_ As Boolean
                    tierFuelDetail.Part75FuelDetails.N2OEmissionsCO2Equivalent.CalculatedValue = "0"
                    tierFuelDetail.Part75FuelDetails.N2OEmissionsCO2Equivalent.massUOM = massUOM.MetricTons

                    tierFuelDetail.Part75FuelDetails.UIN2OAnnualTons_ = Nothing

                    Dim annualHeatInput As Decimal = 0
                    ' As in the CH4 step, an invalid heat input still yields zero tons rather than
                    ' Nothing.
                    success_ = Decimal.TryParse(tierFuelDetail.Part75FuelDetails.AnnualHeatCombustionInput, annualHeatInput) AndAlso annualHeatInput > 0
                    If Not success_ Then
                        General.MessageRaising.RaiseMessage(General.SeverityLevel.Error, System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & "-0089", String.Format("Can't calculate N2O emissions for unit '{0}'. Part 75 annual heat input '{1}' is not valid for fuel '{2}'.", UnitIdentification.UnitName, tierFuelDetail.Part75FuelDetails.AnnualHeatCombustionInput, tierFuelDetail.Part75FuelDetails.P75FuelCode_))
                        success = False
                    End If
                    Dim n2oEmissionFactor As Decimal = 0
                    Dim calculateAnnualTons As Boolean = True
                    success_ = Decimal.TryParse(tierFuelDetail.Part75FuelDetails.UIN2OEmissionFactor_, n2oEmissionFactor) AndAlso n2oEmissionFactor > 0
                    If Not success_ Then
                        General.MessageRaising.RaiseMessage(General.SeverityLevel.Error, System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & "-0090", String.Format("Can't calculate N2O emissions for unit '{0}'. N2O emission factor '{1}' is not valid for fuel '{2}'.", UnitIdentification.UnitName, tierFuelDetail.Part75FuelDetails.UIN2OEmissionFactor_, tierFuelDetail.Part75FuelDetails.P75FuelCode_))
                        success = False
                        calculateAnnualTons = False
                    End If
                    ' For example, heat input 50000 with factor 0.0001 gives 0.001 × 50000 ×
                    ' 0.0001 = 0.005 tons, rounded away from zero to N2O_MetricTons places.
                    Dim annualTons As Decimal = Convert.ToDecimal(0.001 * Convert.ToDouble(annualHeatInput) * Convert.ToDouble(n2oEmissionFactor))
                    annualTons = Decimal.Round(annualTons, GhgDecimalPlaces.N2O_MetricTons, MidpointRounding.AwayFromZero)
                    tierFuelDetail.Part75FuelDetails.UIN2OAnnualTons_ = annualTons
                    If Not calculateAnnualTons Then tierFuelDetail.Part75FuelDetails.UIN2OAnnualTons_ = Nothing
                    Dim n2oCO2eMultiplier As Decimal = 0
                    success_ = Decimal.TryParse(tierFuelDetail.Part75FuelDetails.UIN2OtoCO2eMultiplier_, n2oCO2eMultiplier) AndAlso n2oCO2eMultiplier > 0
                    If Not success_ Then
                        General.MessageRaising.RaiseMessage(General.SeverityLevel.Error, System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & "-0091", String.Format("Can't calculate N2O emissions for unit '{0}'. N2O to CO2e multiplier '{1}' is not valid for fuel '{2}'.", UnitIdentification.UnitName, tierFuelDetail.Part75FuelDetails.UIN2OtoCO2eMultiplier_, tierFuelDetail.Part75FuelDetails.P75FuelCode_))
                        success = False
                    End If
                    ' Rounding here is half-to-even because no MidpointRounding argument is given.
                    ' A zero multiplier from a failed parse gives a CO2e of 0.
                    tierFuelDetail.Part75FuelDetails.N2OEmissionsCO2Equivalent.CalculatedValue = Decimal.Round(annualTons * n2oCO2eMultiplier, GhgDecimalPlaces.CO2e_MetricTons)

                    ' A bad N2O factor clears the CO2e value as well as the annual tons.
                    If Not calculateAnnualTons Then tierFuelDetail.Part75FuelDetails.N2OEmissionsCO2Equivalent.CalculatedValue = Nothing

                End If
            Next
        End If
        ' Reports failure through the return value only, after all fuels have been processed and
        ' their messages raised.
        Return success
    End Function

End Class
