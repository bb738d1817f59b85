' Holds one unit's greenhouse-gas detail record for XML serialization and computes its CO2, CH4
' and N2O figures from per-fuel data. Calculate_ runs the CO2, CH4 and N2O steps in that order
' over the shared ElectricityFuelDetails list. Results go both to the unit's serialized emission
' objects and to UI-only properties on each fuel. Calculation problems are reported through
' RaiseMessage with a code prefixed by the executing assembly's name and turned into a False
' result rather than an exception. Properties marked XmlIgnore are used only while editing or
' calculating and are not written to or read from the XML.
Imports Lantarel.Common.General

'''<remarks/>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 System.Xml.Serialization.XmlRootAttribute("UnitDDetails", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=False)> _
Public Class UnitDDetailsDataType

#Region "UI-Only Data Elements"
    ' Other information about this facility that is not stored with the xml file

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property P75ImportORIS_() As String

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property P75ImportUspID_() As String

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property P75ImportFileFolder_() As String

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property P75ImportQ1File_() As String

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property P75ImportQ2File_() As String

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property P75ImportQ3File_() As String

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property P75ImportQ4File_() As String

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property UITotalAnnualHeatInput_() As String

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property UIAnnualBiogenicCO2ShortTons_() As String


    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property UIShortToMetricTonsDivisor_() As String = "1.1023"

#End Region

    ''' <summary>
    ''' Backing fields for the serialized elements. The constructor fills all of them except
    ''' plantCodeField and itemField, so most getters return a non-null object on a freshly built
    ''' instance.
    ''' </summary>
    Private unitIdentificationField As UnitIdentification

    Private plantCodeField As String

    Private part75MethodologyField As UnitDDetailsDataTypePart75Methodology

    Private tierMethodologyStartDateField As UnitDDetailsDataTypeTierMethodologyStartDate

    Private tierMethodologyEndDateField As UnitDDetailsDataTypeTierMethodologyEndDate

    Private isAcidRainProgramIndicatorField As UnitDDetailsDataTypeIsAcidRainProgramIndicator

    Private annualCO2EmissionsMonitoredLocationShortTonsField As UnitDDetailsDataTypeAnnualCO2EmissionsMonitoredLocationShortTons

    Private annualCO2EmissionsMonitoredLocationMetricTonsField As UnitDDetailsDataTypeAnnualCO2EmissionsMonitoredLocationMetricTons

    Private annualCO2EmissionsAllBiomassFuelsCombinedField As UnitDDetailsDataTypeAnnualCO2EmissionsAllBiomassFuelsCombined

    ''' <summary>
    ''' Shared input for all three calculation steps, which each loop over it. Each step treats
    ''' Nothing as "no fuels" and raises an error message instead of throwing. An empty list passes
    ''' without messages and produces zero totals.
    ''' </summary>
    Private electricityFuelDetailsField As System.Collections.Generic.List(Of ElectricityFuelDetailsDataType)

    ''' <summary>
    ''' Holds whichever one of the three XML choice elements was last read or set. Item and the
    ''' typed views below all read and write this single field.
    ''' </summary>
    Private itemField As Object

    ''' <summary>
    ''' Pre-creates every child object and an empty fuel list so that calculations and UI bindings
    ''' can dereference them without null checks. When XmlSerializer builds the object through this
    ''' parameterless constructor, elements missing from the XML keep these defaults.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.unitIdentificationField = New UnitIdentification()
        Me.part75MethodologyField = New UnitDDetailsDataTypePart75Methodology()
        Me.tierMethodologyStartDateField = New UnitDDetailsDataTypeTierMethodologyStartDate()
        Me.tierMethodologyEndDateField = New UnitDDetailsDataTypeTierMethodologyEndDate()
        Me.isAcidRainProgramIndicatorField = New UnitDDetailsDataTypeIsAcidRainProgramIndicator()
        Me.annualCO2EmissionsMonitoredLocationShortTonsField = New UnitDDetailsDataTypeAnnualCO2EmissionsMonitoredLocationShortTons()
        Me.annualCO2EmissionsMonitoredLocationMetricTonsField = New UnitDDetailsDataTypeAnnualCO2EmissionsMonitoredLocationMetricTons()
        Me.annualCO2EmissionsAllBiomassFuelsCombinedField = New UnitDDetailsDataTypeAnnualCO2EmissionsAllBiomassFuelsCombined()
        Me.electricityFuelDetailsField = New System.Collections.Generic.List(Of ElectricityFuelDetailsDataType)()
    End Sub

#Region "Methods"

    ''' <summary>
    ''' Returns the ORIS code parsed from UnitIdentification.UnitDescription, or Nothing when it
    ''' can't be found. Any exception, including one from a Nothing UnitIdentification, is swallowed
    ''' and also yields Nothing, so callers only ever have to test for Nothing.
    ''' </summary>
    Public Function GetOrisFromUnitDescription_() As String
        Try

            ' I.e., "UNITSTACKCONFIGURATIONID:procd_48062_1_22400_CO2, ORIS:48062, STACK:1, UNITNO:22400"  
            Dim unitDescription As String = UnitIdentification.UnitDescription

            ' Asks ExtractEnclosedString for the text bounded by the "ORIS" marker and a comma,
            ' passing the remaining arguments as shown. The result may be Nothing, which is why
            ' the trim below is guarded.
            Dim orisFromUnitDescription As String = ExtractEnclosedString(unitDescription, "ORIS", ",",
                                                               0, -1, True)
            If (orisFromUnitDescription IsNot Nothing) Then orisFromUnitDescription = orisFromUnitDescription.Trim()

            ' Only text that passes IsNumeric after trimming is returned. A null extraction and
            ' non-numeric text both fall through to the Nothing return.
            If (orisFromUnitDescription IsNot Nothing AndAlso IsNumeric(orisFromUnitDescription)) Then Return orisFromUnitDescription
        Catch ex As Exception
        End Try
        ' Also reached after any caught exception, so Nothing covers "no description", "no ORIS
        ' marker" and "non-numeric ORIS" alike.
        Return Nothing
    End Function

#Region "Calculation Methods"

    ''' <summary>
    ''' Runs the three emission calculations and returns True only when all of them succeed. Values
    ''' written before a failure are left in place rather than rolled back.
    ''' </summary>
    Public Function Calculate_() As Boolean
        Try

            ' Each step below is combined with the non-short-circuiting And, not AndAlso, so every
            ' step still runs after an earlier one fails. This lets a single pass raise all the
            ' validation messages at once.
            Dim success As Boolean = True

            ' Calc CO2 FIRST (it calculates the annual biogenic emissions that CH4 and N20 need)
            success = success And Me.Calculate_CO2()

            ' Calc CH4
            success = success And Me.Calculate_CH4()
            ' Calc N20
            success = success And Me.Calculate_N2O()

            ' False here means at least one step raised an error message. It does not mean the
            ' outputs were left untouched.
            Return success
        Catch ex As Exception
            ' An unexpected exception from any step ends up here, is reported under code -0032
            ' with the exception attached, and becomes a False result.
            RaiseMessage(SeverityLevel.Error, Reflection.Assembly.GetExecutingAssembly.GetName.Name & "-0032",
                         String.Format("An error occurred. {0}", ex.Message), ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sums each fuel's short-ton CO2 into a unit total and a biogenic-only total. It converts the
    ''' fuel values, the unit total and the biogenic total to metric tons with the UI divisor. Fuel
    ''' metric values go on each fuel; the unit figures go on the serialized emission objects.
    ''' </summary>
    Private Function Calculate_CO2() As Boolean
        Dim success As Boolean = True

        ' Both metric outputs are reset to 0 in metric tons first. When the divisor or the input
        ' is bad, they therefore read 0 instead of keeping a value from an earlier run.
        Me.AnnualCO2EmissionsMonitoredLocationMetricTons.CalculatedValue = 0
        Me.AnnualCO2EmissionsMonitoredLocationMetricTons.massUOM = massUOM.MetricTons

        Me.AnnualCO2EmissionsAllBiomassFuelsCombined.CalculatedValue = 0
        Me.AnnualCO2EmissionsAllBiomassFuelsCombined.massUOM = massUOM.MetricTons

        ' Get Short to metric Tons divisor
        ' Make sure it's positive
        Dim co2Divisor As Decimal = Nothing
        ' A failed TryParse leaves co2Divisor at 0. Together with the <= 0 test, any unusable
        ' divisor makes every later "co2Divisor > 0" guard skip the metric conversions, while the
        ' short-ton sums are still built.
        If (Not Decimal.TryParse(Me.UIShortToMetricTonsDivisor_, co2Divisor)) OrElse (co2Divisor <= 0) Then
            RaiseMessage(SeverityLevel.Error, Reflection.Assembly.GetExecutingAssembly.GetName.Name & "-0033",
                         String.Format("Can't calculate CO2 emissions for unit '{0}'. Short to metric tons co2Divisor '{1}' is not valid.",
                                       Me.UnitIdentification.UnitName, Me.UIShortToMetricTonsDivisor_))
            success = False
        End If

        ' Do ElectricityFuelDetails
        If (Me.ElectricityFuelDetails Is Nothing) Then
            ' With no fuel list, neither short-ton total is updated. Only the metric conversions
            ' below still run, against whatever monitored short-ton value is already present.
            RaiseMessage(SeverityLevel.Error, Reflection.Assembly.GetExecutingAssembly.GetName.Name & "-0034",
                         String.Format("Can't calculate CO2 emissions for unit '{0}'. No fuels are defined.",
                                       Me.UnitIdentification.UnitName))
            success = False
        Else
            ' Running sums across all fuels. Fuels with unparseable CO2 text add nothing to either
            ' sum.
            Dim part75AnnualCO2_shortTons_Total_ As Decimal = 0
            Dim part75AnnualCO2_shortTons_Biomass_ As Decimal = 0
            For Each currentElectricityFuelDetails As ElectricityFuelDetailsDataType In Me.ElectricityFuelDetails
                ' Cleared first, so a fuel whose tons or divisor turn out invalid shows no metric
                ' value rather than a stale one.
                currentElectricityFuelDetails.UIAnnualCO2MetricTons_ = Nothing
                ' Copies the unit's divisor onto each fuel so the per-fuel data carries the same
                ' divisor text used for its metric value.
                currentElectricityFuelDetails.UIShortToMetricTonsDivisor_ = Me.UIShortToMetricTonsDivisor_

                ' Check if co2TonsValue is valid
                Dim part75AnnualCO2_shortTons_ As Decimal = Nothing
                ' A parseable value joins the total even when the divisor is bad. An invalid value
                ' is left out and flagged under -0035, and the remaining fuels still add up
                ' normally.
                If (Decimal.TryParse(currentElectricityFuelDetails.P75AnnualCO2Tons_, part75AnnualCO2_shortTons_)) Then
                    ' ========================================
                    ' Can calc FUEL CO2 Total
                    ' ========================================
                    part75AnnualCO2_shortTons_Total_ += part75AnnualCO2_shortTons_

                    ' ========================================
                    ' Calc FUEL CO2 METRIC TONS
                    ' ========================================
                    If (co2Divisor > 0) Then
                        ' For example, 1102.3 short tons with the default divisor of 1.1023 gives
                        ' 1000. The result is rounded to GhgDecimalPlaces.CO2_MetricTons places,
                        ' with midpoints going away from zero.
                        currentElectricityFuelDetails.UIAnnualCO2MetricTons_ = Decimal.Round(part75AnnualCO2_shortTons_ / co2Divisor, GhgDecimalPlaces.CO2_MetricTons, MidpointRounding.AwayFromZero)
                    End If
                Else
                    RaiseMessage(SeverityLevel.Error, Reflection.Assembly.GetExecutingAssembly.GetName.Name & "-0035",
                                 String.Format("Can't calculate CO2 emissions for unit '{0}'. CO2 short tons value '{1}' is not valid for fuel '{2}'.",
                                               Me.UnitIdentification.UnitName, currentElectricityFuelDetails.P75AnnualCO2Tons_, currentElectricityFuelDetails.P75FuelCode_))
                    success = False
                End If

                ' Check if current fuel is biogenic. If it is, add it to the biogenic (if valid)
                '  SO, WE LOOK FOR ALL "BIOMASS" FUELS
                If (currentElectricityFuelDetails.IsBiogenicFuel_) Then
                    ' Check if co2TonsValue is valid
                    Dim biogenicCO2_shortTons_ As Decimal = Nothing
                    ' Re-parses the same P75AnnualCO2Tons_ text as the total check above. A
                    ' biogenic fuel with an invalid value therefore raises both the -0035 message
                    ' and this one.
                    If (Decimal.TryParse(currentElectricityFuelDetails.P75AnnualCO2Tons_, biogenicCO2_shortTons_)) Then
                        ' ========================================
                        ' Calc FUEL CO2 BIOMASS
                        ' ========================================
                        part75AnnualCO2_shortTons_Biomass_ += biogenicCO2_shortTons_
                    Else
                        RaiseMessage(SeverityLevel.Error, Reflection.Assembly.GetExecutingAssembly.GetName.Name & "-0000",
                                     String.Format("Can't calculate biogenic CO2 emissions for unit '{0}'. CO2 short tons value '{1}' is not valid for fuel '{2}'.",
                                                   Me.UnitIdentification.UnitName, currentElectricityFuelDetails.P75AnnualCO2Tons_, currentElectricityFuelDetails.P75FuelCode_))
                        success = False
                    End If
                End If
            Next
            ' ========================================
            ' Calc Monitored CO2 -- If not present in original Part 75
            '  If originally present, we *should* have already gotten this value, so we don't need to adjust it)
            ' ========================================
            If (Me.AnnualCO2EmissionsMonitoredLocationShortTons.CalculatedValue_.GetValueOrDefault() <= 0) Then
                ' Overwrites the monitored short tons only when the current value is Nothing, zero
                ' or negative. If the loaded record already holds, say, 500, a fuel sum of 480 is
                ' ignored and 500 is kept for the metric conversion below.
                Me.AnnualCO2EmissionsMonitoredLocationShortTons.CalculatedValue = part75AnnualCO2_shortTons_Total_
            End If

            ' The Decimal sum is stored in a String property through implicit conversion. The text
            ' form is parsed back with IsNumeric and CDec below.
            Me.UIAnnualBiogenicCO2ShortTons_ = part75AnnualCO2_shortTons_Biomass_
        End If

        ' ========================================
        ' Calc Monitored CO2 Metric Tons
        ' ========================================
        If (co2Divisor > 0) Then
            ' Converts whichever monitored short-ton value is now present, either kept from the
            ' record or taken from the fuel sum. The metric figure can therefore disagree with the
            ' sum of the per-fuel metric values.
            Me.AnnualCO2EmissionsMonitoredLocationMetricTons.CalculatedValue = Decimal.Round(Me.AnnualCO2EmissionsMonitoredLocationShortTons.CalculatedValue / co2Divisor, GhgDecimalPlaces.CO2_MetricTons, MidpointRounding.AwayFromZero)

            Me.AnnualCO2EmissionsMonitoredLocationMetricTons.massUOM = massUOM.MetricTons
        End If

        ' ========================================
        ' Calc BIOMASS CO2 Metric Tons  
        ' ========================================
        If (co2Divisor > 0) Then
            ' Skips the conversion when the biogenic text isn't numeric, for example when no fuel
            ' list was present. The combined biomass value then keeps the 0 set at the start.
            If (IsNumeric(Me.UIAnnualBiogenicCO2ShortTons_)) Then
                Me.AnnualCO2EmissionsAllBiomassFuelsCombined.CalculatedValue = Decimal.Round(CDec(Me.UIAnnualBiogenicCO2ShortTons_) / co2Divisor, GhgDecimalPlaces.CO2_MetricTons, MidpointRounding.AwayFromZero)
            End If
        End If

        ' Reports failure when the divisor is invalid, the list is Nothing, or any fuel's CO2 text
        ' doesn't parse.
        Return success
    End Function


    ''' <summary>
    ''' Computes per-fuel annual CH4 tons from heat input times an emission factor, then a
    ''' CO2-equivalent from a multiplier. Results are written to UICH4AnnualTons_ and
    ''' CH4EmissionsCO2Equivalent on each fuel. The unit-level objects are not touched.
    ''' </summary>
    Private Function Calculate_CH4() As Boolean
        Dim success As Boolean = True


        ' Do ElectricityFuelDetails
        If (Me.ElectricityFuelDetails Is Nothing) Then
            RaiseMessage(SeverityLevel.Error, Reflection.Assembly.GetExecutingAssembly.GetName.Name & "-0037",
                         String.Format("Can't calculate CH4 emissions for unit '{0}'. No fuels are defined.",
                                       Me.UnitIdentification.UnitName))
            success = False
        Else
            For Each currentElectricityFuelDetails As ElectricityFuelDetailsDataType In Me.ElectricityFuelDetails
                ' Fuels not flagged for CH4/N2O get their CO2-equivalent cleared to Nothing and
                ' are skipped without raising any messages.
                If Not currentElectricityFuelDetails.UICalculateCH4AndN2O_ Then
                    currentElectricityFuelDetails.CH4EmissionsCO2Equivalent.CalculatedValue = Nothing
                    Continue For
                End If

                ' Starts the serialized result at 0 in metric tons and clears the annual tons, so
                ' outputs from a previous run don't survive.
                currentElectricityFuelDetails.CH4EmissionsCO2Equivalent.CalculatedValue = 0
                currentElectricityFuelDetails.CH4EmissionsCO2Equivalent.massUOM = massUOM.MetricTons

                ' Calculate the annual CH4
                currentElectricityFuelDetails.UICH4AnnualTons_ = Nothing

                ' ========================================
                ' Methane - Get Total Heat Combustion Input (From UI)
                ' ========================================
                Dim qhrMmBtu_ As Decimal = Nothing
                ' An unparseable heat input leaves qhrMmBtu_ at 0, as TryParse sets it, and marks
                ' the step failed under -0038.
                If (Not Decimal.TryParse(currentElectricityFuelDetails.TotalHeatCombustionInput, qhrMmBtu_)) OrElse (qhrMmBtu_ <= 0) Then
                    RaiseMessage(SeverityLevel.Error, Reflection.Assembly.GetExecutingAssembly.GetName.Name & "-0038",
                                 String.Format("Can't calculate CH4 emissions for unit '{0}'. Part 75 annual heat input '{1}' is not valid for fuel '{2}'.",
                                               Me.UnitIdentification.UnitName, currentElectricityFuelDetails.TotalHeatCombustionInput, currentElectricityFuelDetails.P75FuelCode_))
                    success = False
                End If

                ' ========================================
                ' Methane - Get Total Heat Combustion Emission Factor (From GHG file)
                ' ========================================
                Dim ch4EmissionFactor_lbsPerMMBbtu_ As Decimal = Nothing
                ' Only a failed emission factor clears this flag. When it is cleared, both of the
                ' fuel's CH4 outputs below are set to Nothing. The heat-input and multiplier
                ' checks only change the returned success.
                Dim sufficientForAMeasurement As Boolean = True
                If (Not Decimal.TryParse(currentElectricityFuelDetails.UICH4EmissionFactor_, ch4EmissionFactor_lbsPerMMBbtu_)) OrElse (ch4EmissionFactor_lbsPerMMBbtu_ <= 0) Then
                    RaiseMessage(SeverityLevel.Error, Reflection.Assembly.GetExecutingAssembly.GetName.Name & "-0039",
                                 String.Format("Can't calculate CH4 emissions for unit '{0}'. CH4 emission factor '{1}' is not valid for fuel '{2}'.",
                                               Me.UnitIdentification.UnitName, currentElectricityFuelDetails.UICH4EmissionFactor_, currentElectricityFuelDetails.P75FuelCode_))
                    success = False
                    sufficientForAMeasurement = False
                End If

                ' ========================================
                ' Methane - Calc Annual CH4
                ' ========================================
                ' UNIT CONVERSION REMOVED
                '   - Heat unit for all values = MMBtu
                '   - Emission factor for everything = lb / MMBtu
                '   - ch4EmissionFactor_lbsPerMMBbtu_ ' lbs per MMBtu
                '   - qhrMmBtu_ ' MMBtu
                Dim ch4AnnualTons_ As Decimal = Convert.ToDecimal(0.001 * Convert.ToDouble(qhrMmBtu_) * Convert.ToDouble(ch4EmissionFactor_lbsPerMMBbtu_)) ' *** This is IN tons
                ' Only need to round to ONE decimal. Rounding it to more than one decimal will not show up as a change in the HTML file output
                '   (which shows everything to one decimal). If you're only using the XML file, you could certainly have the setting change
                '   (though I don't think it makes a difference). The major concern was the HTML file. BUT you could make a formatting change
                '   in the HTML file to show more than one decimal.
                ch4AnnualTons_ = Decimal.Round(ch4AnnualTons_, GhgDecimalPlaces.CH4_MetricTons, MidpointRounding.AwayFromZero)
                ' For example, a heat input of 200000 and a factor of 0.01 give 0.001 × 200000 ×
                ' 0.01 = 2. The product is taken in Double and converted back to Decimal, then
                ' rounded to GhgDecimalPlaces.CH4_MetricTons places away from zero.
                currentElectricityFuelDetails.UICH4AnnualTons_ = ch4AnnualTons_
                If (Not sufficientForAMeasurement) Then
                    ' Blanks the value just written when the emission factor was unusable, so the
                    ' fuel shows no CH4 instead of a product built from 0.
                    currentElectricityFuelDetails.UICH4AnnualTons_ = Nothing
                End If


                ' ========================================
                ' Methane - Get Methane
                ' ========================================
                Dim ch4Multiplier_ As Decimal = Nothing
                ' The CO2-equivalent multiplier comes from the fuel's UI text. Failures are
                ' flagged under -0040.
                If (Not Decimal.TryParse(currentElectricityFuelDetails.UICH4toCO2eMultiplier_, ch4Multiplier_)) OrElse (ch4Multiplier_ <= 0) Then
                    RaiseMessage(SeverityLevel.Error, Reflection.Assembly.GetExecutingAssembly.GetName.Name & "-0040",
                                 String.Format("Can't calculate CH4 emissions for unit '{0}'. CH4 to CO2e multiplier '{1}' is not valid for fuel '{2}'.",
                                               Me.UnitIdentification.UnitName, currentElectricityFuelDetails.UICH4toCO2eMultiplier_, currentElectricityFuelDetails.P75FuelCode_))
                    success = False
                End If

                ' ========================================
                ' Methane - Calc Methane
                ' ========================================
                ' UNIT CONVERSION REMOVED
                '   - ch4AnnualTons_   ' in tons
                Dim ch4Emissions_ As Decimal = ch4AnnualTons_ * ch4Multiplier_ ' *** This is IN tons
                ' Continuing the example, 2 × 3 gives 6. This rounding uses Decimal.Round's
                ' default to-even midpoint mode, unlike the away-from-zero rounding of the annual
                ' tons.
                ch4Emissions_ = Decimal.Round(ch4Emissions_, GhgDecimalPlaces.CO2e_MetricTons)
                currentElectricityFuelDetails.CH4EmissionsCO2Equivalent.CalculatedValue = ch4Emissions_
                If (Not sufficientForAMeasurement) Then
                    ' Mirrors the annual-tons blanking, so both CH4 outputs are Nothing together
                    ' whenever the emission factor failed.
                    currentElectricityFuelDetails.CH4EmissionsCO2Equivalent.CalculatedValue = Nothing
                End If
            Next
        End If

        ' False when the list is Nothing or any flagged fuel failed one of the three checks.
        Return success


    End Function

    ''' <summary>
    ''' Mirrors Calculate_CH4 for N2O, using the fuel's N2O factor and multiplier. It writes
    ''' UIN2OAnnualTons_ and N2OEmissionsCO2Equivalent and reports under codes -0042 to -0045.
    ''' </summary>
    Private Function Calculate_N2O() As Boolean

        Dim success As Boolean = True


        ' Do ElectricityFuelDetails
        If (Me.ElectricityFuelDetails Is Nothing) Then
            RaiseMessage(SeverityLevel.Error, Reflection.Assembly.GetExecutingAssembly.GetName.Name & "-0042",
                         String.Format("Can't calculate N2O emissions for unit '{0}'. No fuels are defined.",
                                       Me.UnitIdentification.UnitName))
            success = False
        Else
            For Each currentElectricityFuelDetails As ElectricityFuelDetailsDataType In Me.ElectricityFuelDetails
                ' Unflagged fuels have their N2O CO2-equivalent cleared to Nothing and are skipped
                ' without messages.
                If Not currentElectricityFuelDetails.UICalculateCH4AndN2O_ Then
                    currentElectricityFuelDetails.N2OEmissionsCO2Equivalent.CalculatedValue = Nothing
                    Continue For
                End If

                ' Resets the outputs before the checks, as in the CH4 step.
                currentElectricityFuelDetails.N2OEmissionsCO2Equivalent.CalculatedValue = 0
                currentElectricityFuelDetails.N2OEmissionsCO2Equivalent.massUOM = massUOM.MetricTons

                ' Calculate the annual N2O
                currentElectricityFuelDetails.UIN2OAnnualTons_ = Nothing

                ' ========================================
                ' Nitrous Oxide - Get Total Heat Combustion Input (From UI)
                ' ========================================
                Dim qhrMmBtu_ As Decimal = Nothing
                ' A bad heat input leaves qhrMmBtu_ at 0 and marks failure under -0043.
                If (Not Decimal.TryParse(currentElectricityFuelDetails.TotalHeatCombustionInput, qhrMmBtu_)) OrElse (qhrMmBtu_ <= 0) Then
                    RaiseMessage(SeverityLevel.Error, Reflection.Assembly.GetExecutingAssembly.GetName.Name & "-0043",
                                 String.Format("Can't calculate N2O emissions for unit '{0}'. Part 75 annual heat input '{1}' is not valid for fuel '{2}'.",
                                               Me.UnitIdentification.UnitName, currentElectricityFuelDetails.TotalHeatCombustionInput, currentElectricityFuelDetails.P75FuelCode_))
                    success = False
                End If

                ' ========================================
                ' Nitrous Oxide - Get Total Heat Combustion Emission Factor (From GHG file)
                ' ========================================
                Dim n2oEmissionFactor_lbsPerMMBbtu_ As Decimal = Nothing
                ' As with CH4, only a failed emission factor blanks the N2O outputs below.
                Dim sufficientForAMeasurement As Boolean = True
                If (Not Decimal.TryParse(currentElectricityFuelDetails.UIN2OEmissionFactor_, n2oEmissionFactor_lbsPerMMBbtu_)) OrElse (n2oEmissionFactor_lbsPerMMBbtu_ <= 0) Then
                    RaiseMessage(SeverityLevel.Error, Reflection.Assembly.GetExecutingAssembly.GetName.Name & "-0044",
                                 String.Format("Can't calculate N2O emissions for unit '{0}'. N2O emission factor '{1}' is not valid for fuel '{2}'.",
                                               Me.UnitIdentification.UnitName, currentElectricityFuelDetails.UIN2OEmissionFactor_, currentElectricityFuelDetails.P75FuelCode_))
                    success = False
                    sufficientForAMeasurement = False
                End If

                ' ========================================
                ' Nitrous Oxide - Calc Annual N2O
                ' ========================================
                ' UNIT CONVERSION REMOVED
                '   - Heat unit for all values = MMBtu
                '   - Emission factor for everything = lb / MMBtu
                '   - n2oEmissionFactor_lbsPerMMBbtu_   ' lbs per MMBtu
                '   - qhrMmBtu_   ' MMBtu
                Dim n2oAnnualTons_ As Decimal = Convert.ToDecimal(0.001 * Convert.ToDouble(qhrMmBtu_) * Convert.ToDouble(n2oEmissionFactor_lbsPerMMBbtu_)) ' *** This is IN tons
                ' ' Only need to round to ONE decimal. Rounding it to more than one decimal will not show up as a change in the HTML file output
                ' (which shows everything to one decimal). If you're only using the XML file, you could certainly have the setting change
                ' (though I don't think it makes a difference). The major concern was the HTML file. BUT you could make a formatting change
                ' in the HTML file to show more than one decimal.
                n2oAnnualTons_ = Decimal.Round(n2oAnnualTons_, GhgDecimalPlaces.N2O_MetricTons, MidpointRounding.AwayFromZero)
                ' A heat input of 200000 with a factor of 0.001 gives 0.001 × 200000 × 0.001 =
                ' 0.2, rounded to GhgDecimalPlaces.N2O_MetricTons places away from zero.
                currentElectricityFuelDetails.UIN2OAnnualTons_ = n2oAnnualTons_
                If (Not sufficientForAMeasurement) Then
                    currentElectricityFuelDetails.UIN2OAnnualTons_ = Nothing
                End If

                ' ========================================
                ' Nitrous Oxide - Get Nitrous Oxide Multiplier
                ' ========================================
                Dim n2oMultiplier_ As Decimal = Nothing
                ' The multiplier is read from the fuel's UI text. Failures are flagged under
                ' -0045.
                If (Not Decimal.TryParse(currentElectricityFuelDetails.UIN2OtoCO2eMultiplier_, n2oMultiplier_)) OrElse (n2oMultiplier_ <= 0) Then
                    RaiseMessage(SeverityLevel.Error, Reflection.Assembly.GetExecutingAssembly.GetName.Name & "-0045",
                                 String.Format("Can't calculate N2O emissions for unit '{0}'. N2O to CO2e multiplier '{1}' is not valid for fuel '{2}'.",
                                               Me.UnitIdentification.UnitName, currentElectricityFuelDetails.UIN2OtoCO2eMultiplier_, currentElectricityFuelDetails.P75FuelCode_))
                    success = False
                End If

                ' ========================================
                ' Nitrous Oxide - Calc Nitrous Oxide
                ' ========================================
                ' UNIT CONVERSION REMOVED
                '   - n2oAnnualTons_   ' in tons
                Dim n2oEmissions_ As Decimal = n2oAnnualTons_ * n2oMultiplier_ ' *** This is IN tons
                ' Uses the default to-even midpoint rounding, the same as the CH4 CO2-equivalent.
                n2oEmissions_ = Decimal.Round(n2oEmissions_, GhgDecimalPlaces.CO2e_MetricTons)
                currentElectricityFuelDetails.N2OEmissionsCO2Equivalent.CalculatedValue = n2oEmissions_
                If (Not sufficientForAMeasurement) Then
                    ' Keeps both N2O outputs blank together when the emission factor was unusable.
                    currentElectricityFuelDetails.N2OEmissionsCO2Equivalent.CalculatedValue = Nothing
                End If
            Next

        End If

        ' False when the list is Nothing or any flagged fuel failed a check.
        Return success
    End Function

#End Region

#End Region

    '''<remarks/>
    Public Property UnitIdentification() As UnitIdentification
        Get
            Return Me.unitIdentificationField
        End Get
        Set(value As UnitIdentification)
            Me.unitIdentificationField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="integer")> _
    Public Property PlantCode() As String
        Get
            ' Serialized with XML DataType "integer" but kept here as the raw string, and not
            ' initialized by the constructor.
            Return Me.plantCodeField
        End Get
        Set(value As String)
            Me.plantCodeField = value
        End Set
    End Property

    '''<remarks/>
    Public Property Part75Methodology() As UnitDDetailsDataTypePart75Methodology
        Get
            Return Me.part75MethodologyField
        End Get
        Set(value As UnitDDetailsDataTypePart75Methodology)
            Me.part75MethodologyField = value
        End Set
    End Property

    '''<remarks/>
    Public Property TierMethodologyStartDate() As UnitDDetailsDataTypeTierMethodologyStartDate
        Get
            Return Me.tierMethodologyStartDateField
        End Get
        Set(value As UnitDDetailsDataTypeTierMethodologyStartDate)
            Me.tierMethodologyStartDateField = value
        End Set
    End Property

    '''<remarks/>
    Public Property TierMethodologyEndDate() As UnitDDetailsDataTypeTierMethodologyEndDate
        Get
            Return Me.tierMethodologyEndDateField
        End Get
        Set(value As UnitDDetailsDataTypeTierMethodologyEndDate)
            Me.tierMethodologyEndDateField = value
        End Set
    End Property

    '''<remarks/>
    Public Property isAcidRainProgramIndicator() As UnitDDetailsDataTypeIsAcidRainProgramIndicator
        Get
            Return Me.isAcidRainProgramIndicatorField
        End Get
        Set(value As UnitDDetailsDataTypeIsAcidRainProgramIndicator)
            Me.isAcidRainProgramIndicatorField = value
        End Set
    End Property

    '''<remarks/>
    Public Property AnnualCO2EmissionsMonitoredLocationShortTons() As UnitDDetailsDataTypeAnnualCO2EmissionsMonitoredLocationShortTons
        Get
            ' The value held here decides whether Calculate_CO2 replaces it with the fuel sum:
            ' only a missing or non-positive value is overwritten.
            Return Me.annualCO2EmissionsMonitoredLocationShortTonsField
        End Get
        Set(value As UnitDDetailsDataTypeAnnualCO2EmissionsMonitoredLocationShortTons)
            Me.annualCO2EmissionsMonitoredLocationShortTonsField = value
        End Set
    End Property

    '''<remarks/>
    Public Property AnnualCO2EmissionsMonitoredLocationMetricTons() As UnitDDetailsDataTypeAnnualCO2EmissionsMonitoredLocationMetricTons
        Get
            Return Me.annualCO2EmissionsMonitoredLocationMetricTonsField
        End Get
        Set(value As UnitDDetailsDataTypeAnnualCO2EmissionsMonitoredLocationMetricTons)
            Me.annualCO2EmissionsMonitoredLocationMetricTonsField = value
        End Set
    End Property

    '''<remarks/>
    Public Property AnnualCO2EmissionsAllBiomassFuelsCombined() As UnitDDetailsDataTypeAnnualCO2EmissionsAllBiomassFuelsCombined
        Get
            Return Me.annualCO2EmissionsAllBiomassFuelsCombinedField
        End Get
        Set(value As UnitDDetailsDataTypeAnnualCO2EmissionsAllBiomassFuelsCombined)
            Me.annualCO2EmissionsAllBiomassFuelsCombinedField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("ElectricityFuelDetails")> _
    Public Property ElectricityFuelDetails() As System.Collections.Generic.List(Of ElectricityFuelDetailsDataType)
        Get
            ' The setter accepts Nothing. The calculation steps then report "no fuels" for this
            ' unit.
            Return Me.electricityFuelDetailsField
        End Get
        Set(value As System.Collections.Generic.List(Of ElectricityFuelDetailsDataType))
            Me.electricityFuelDetailsField = value
        End Set
    End Property

    '''<remarks/>
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never), _
     System.Xml.Serialization.XmlElementAttribute("AppendixGEquationG1", GetType(AppendixGEquationG1DataType)), _
     System.Xml.Serialization.XmlElementAttribute("CEMSDetails", GetType(OperatingHoursDetailsDataType)), _
     System.Xml.Serialization.XmlElementAttribute("AppendixGEquationG4", GetType(AppendixGEquationG4DataType))> _
    Public Property Item() As Object
        Get
            ' An XML choice element: the serializer picks the element name from the runtime type
            ' of the stored object, one of AppendixGEquationG1, CEMSDetails or
            ' AppendixGEquationG4. Only one can be present at a time.
            Return Me.itemField
        End Get
        Set(value As Object)
            Me.itemField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property AppendixGEquationG1() As AppendixGEquationG1DataType
        Get
            ' A typed view over the shared item. It returns Nothing when the item holds one of the
            ' other two types or nothing at all.
            If TypeOf Me.itemField Is AppendixGEquationG1DataType Then
                Return DirectCast(Me.itemField, AppendixGEquationG1DataType)
            End If
            Return Nothing
        End Get
        Set(value As AppendixGEquationG1DataType)
            ' Assigning here replaces whichever choice was stored before. Assigning Nothing clears
            ' the item for all three views.
            Me.itemField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property AppendixGEquationG4() As AppendixGEquationG4DataType
        Get
            ' Returns the item only when it is an AppendixGEquationG4DataType, otherwise Nothing.
            If TypeOf Me.itemField Is AppendixGEquationG4DataType Then
                Return DirectCast(Me.itemField, AppendixGEquationG4DataType)
            End If
            Return Nothing
        End Get
        Set(value As AppendixGEquationG4DataType)
            ' Overwrites any G1 or CEMS object stored in the shared item.
            Me.itemField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property CEMSDetails() As OperatingHoursDetailsDataType
        Get
            ' The CEMSDetails view maps to OperatingHoursDetailsDataType, matching the XmlElement
            ' mapping on Item.
            If TypeOf Me.itemField Is OperatingHoursDetailsDataType Then
                Return DirectCast(Me.itemField, OperatingHoursDetailsDataType)
            End If
            Return Nothing
        End Get
        Set(value As OperatingHoursDetailsDataType)
            ' Overwrites either appendix equation object stored in the shared item.
            Me.itemField = value
        End Set
    End Property

End Class
