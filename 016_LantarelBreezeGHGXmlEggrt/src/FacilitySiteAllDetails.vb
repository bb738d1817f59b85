' Represents the FacilitySiteDetails root of the ghg XML: facility identity and address, NAICS
' codes, parent companies, facility totals, indicators and per-subpart data. List and object
' fields are created up front, so a new instance serializes without null checks.
' UpdatePlantCodeFromORISCode_ fills empty plant codes on subpart C and D units and pads numeric
' ones to six digits. Calculate_ zeroes the facility totals, lets each present subpart run its own
' calculation through Calculate_AddOneSubpart, and adds that subpart's gas quantities into the
' totals. The totals the serializer reads are therefore only current after Calculate_ has run.
Imports System.Xml.Serialization
Imports Lantarel.Common.General

<System.SerializableAttribute(), _
System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
System.Xml.Serialization.XmlRootAttribute("FacilitySiteDetails", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=False), _
System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class FacilitySiteAllDetails

    Private facilitySiteField As FacilitySiteIdentityDataType = New FacilitySiteIdentityDataType

    Private locationAddressField As LocationAddressDataType = New LocationAddressDataType

    Private cogenerationUnitEmissionsIndicatorField As FacilitySiteAllDetailsCogenerationUnitEmissionsIndicator = New FacilitySiteAllDetailsCogenerationUnitEmissionsIndicator

    Private primaryNAICSCodeField As String

    Private secondPrimaryNAICSCodeField As String

    ''' <summary>
    ''' Lists start empty rather than Nothing, and the matching Specified properties suppress the
    ''' wrapper element while they stay empty.
    ''' </summary>
    Private additionalNAICSCodesField As List(Of AdditionalNAICSCodesDataTypeAdditionalNAICSCode) = New List(Of AdditionalNAICSCodesDataTypeAdditionalNAICSCode)

    Private parentCompanyDetailsField As List(Of ParentCompanyDataType) = New List(Of ParentCompanyDataType)

    Private totalNonBiogenicCO2eFacilitySubpartsCtoJJField As FacilitySiteAllDetailsTotalNonBiogenicCO2eFacilitySubpartsCtoJJ = New FacilitySiteAllDetailsTotalNonBiogenicCO2eFacilitySubpartsCtoJJ

    Private totalBiogenicCO2FacilitySubpartsCtoJJField As FacilitySiteAllDetailsTotalBiogenicCO2FacilitySubpartsCtoJJ = New FacilitySiteAllDetailsTotalBiogenicCO2FacilitySubpartsCtoJJ

    Private totalCO2eSupplierSubpartsKKtoPPField As FacilitySiteAllDetailsTotalCO2eSupplierSubpartsKKtoPP = New FacilitySiteAllDetailsTotalCO2eSupplierSubpartsKKtoPP

    Private part75BiogenicEmissionsIndicatorField As FacilitySiteAllDetailsPart75BiogenicEmissionsIndicator = New FacilitySiteAllDetailsPart75BiogenicEmissionsIndicator

    Private plantCodeIndicatorField As FacilitySiteAllDetailsPlantCodeIndicator = New FacilitySiteAllDetailsPlantCodeIndicator

    Private subPartInformationField As SubPartInfoDataType = New SubPartInfoDataType

    Private oneTimeBackYearReportingField As List(Of BackYearReportingFormDataType) = New List(Of BackYearReportingFormDataType)

    ''' <summary>
    ''' Fills and normalises plant codes for every unit in subparts C and D. An empty code is taken
    ''' from the unit's Part 75 import ORIS value when one exists, else from
    ''' GetOrisFromUnitDescription_. Then any code that parses as a whole number is zero-padded to
    ''' six digits. Codes already present are only padded, and a padded code stays the same when
    ''' padded again.
    ''' </summary>
    Public Sub UpdatePlantCodeFromORISCode_()
        If Me.SubPartInformation.SubPartC IsNot Nothing Then
            Dim iSub_C As SubpartCDetailsDataType = Me.SubPartInformation.SubPartC
            For Each iUnit As UnitsCDetailsDataType In iSub_C.UnitsCDetails
                '' If user has an O/Q value in the UI, it will be shown in the plant code field.
                '' If the user's input is pulled from Part 75, they would supply ORIS which we need to put in the plant code field.
                '' The only reason we have an ORIS field on imports is to support pulling data from Part 75
                '' and use the corresponding P/O combination instead of CEM-style.
                If String.IsNullOrEmpty(iUnit.PlantCode) Then
                    ' For subpart C the ORIS value sits on the nested Part75Details object, which
                    ' may be Nothing, so that object is checked before P75ImportORIS_ is read.
                    If iUnit.Part75Details IsNot Nothing AndAlso (Not String.IsNullOrEmpty(iUnit.Part75Details.P75ImportORIS_)) Then
                        iUnit.PlantCode = iUnit.Part75Details.P75ImportORIS_
                    Else
                        ' If this returns Nothing or empty text, the plant code stays empty and
                        ' the padding step below leaves it as is.
                        iUnit.PlantCode = iUnit.GetOrisFromUnitDescription_
                    End If
                End If
                Dim plantCodeNumber As Int32 = 0
                ' Int32.TryParse accepts surrounding spaces and a sign, so "123" and " 123 " both
                ' become "000123". "1234567" keeps all seven digits, "-5" becomes "-000005", and
                ' text such as "ABC1" is left untouched.
                If Int32.TryParse(iUnit.PlantCode, plantCodeNumber) Then iUnit.PlantCode = String.Format("{0:000000}", plantCodeNumber)
            Next
        End If
        If Me.SubPartInformation.SubPartD IsNot Nothing Then
            Dim iSub_D As SubpartDDetailsDataType = Me.SubPartInformation.SubPartD
            For Each iUnit As UnitDDetailsDataType In iSub_D.UnitDDetails
                If String.IsNullOrEmpty(iUnit.PlantCode) Then
                    ' Subpart D units carry P75ImportORIS_ directly, so there is no nested object
                    ' to test first.
                    If Not String.IsNullOrEmpty(iUnit.P75ImportORIS_) Then
                        iUnit.PlantCode = iUnit.P75ImportORIS_
                    Else
                        iUnit.PlantCode = iUnit.GetOrisFromUnitDescription_
                    End If
                End If
                Dim plantCodeNumber As Int32 = 0
                If Int32.TryParse(iUnit.PlantCode, plantCodeNumber) Then iUnit.PlantCode = String.Format("{0:000000}", plantCodeNumber)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns False when any subpart calculation reports failure or an exception is caught. The
    ''' totals are rebuilt from zero on each call, so repeated calls do not double count.
    ''' </summary>
    Public Function Calculate_() As Boolean
        Dim bSucceeded As Boolean
        Try
            bSucceeded = True
            ' Value_ parses the stored text, so setting 0 here wipes any earlier result and gives
            ' the later additions a defined number to start from.
            Me.TotalNonBiogenicCO2eFacilitySubpartsCtoJJ.Value_ = 0
            Me.TotalNonBiogenicCO2eFacilitySubpartsCtoJJ.massUOM = Lantarel.BreezeGHG.XmlEggrt.massUOM.MetricTons

            Me.TotalBiogenicCO2FacilitySubpartsCtoJJ.Value_ = 0
            Me.TotalBiogenicCO2FacilitySubpartsCtoJJ.massUOM = Lantarel.BreezeGHG.XmlEggrt.massUOM.MetricTons

            ' The supplier total is reset to 0 and tagged in metric tons, but no subpart figures
            ' are added to it anywhere in this class.
            Me.TotalCO2eSupplierSubpartsKKtoPP.Value_ = 0
            Me.TotalCO2eSupplierSubpartsKKtoPP.massUOM = Lantarel.BreezeGHG.XmlEggrt.massUOM.MetricTons

            '' fill in the calculations if we have data
            If Me.SubPartInformation.SubPartC IsNot Nothing Then
                bSucceeded = bSucceeded And Calculate_AddOneSubpart(Me.SubPartInformation.SubPartC)
            End If
            If Me.SubPartInformation.SubPartD IsNot Nothing Then
                ' And, unlike AndAlso, evaluates both sides, so subpart D is still calculated and
                ' added even after subpart C reports failure.
                bSucceeded = bSucceeded And Calculate_AddOneSubpart(Me.SubPartInformation.SubPartD)
            End If

            '' done adding all applicable subparts
            Me.TotalNonBiogenicCO2eFacilitySubpartsCtoJJ.Value_ = Decimal.Round(Me.TotalNonBiogenicCO2eFacilitySubpartsCtoJJ.Value_, GhgDecimalPlaces.CO2e_MetricTons, MidpointRounding.AwayFromZero)
            Me.TotalBiogenicCO2FacilitySubpartsCtoJJ.Value_ = Decimal.Round(Me.TotalBiogenicCO2FacilitySubpartsCtoJJ.Value_, GhgDecimalPlaces.CO2e_MetricTons, MidpointRounding.AwayFromZero)

            Return bSucceeded
        Catch ex As Exception
            ' The totals are updated in place, so after an exception they may hold a partial sum.
            ' The code suffix -0050 tells this failure apart from -0051 in
            ' Calculate_AddOneSubpart.
            MessageRaising.RaiseMessage(SeverityLevel.Exception, System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & "-0050", "An error occurred. " & ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs one subpart's own Calculate_, then folds its results into the facility totals. CO2 goes
    ''' straight into the non-biogenic total and biogenic CO2 into the biogenic total. Methane and
    ''' nitrous oxide are first multiplied by the default global warming potentials and then added
    ''' to the non-biogenic total. For example, CO2 of 100 and methane of 2 add 100 + 2 ×
    ''' DefaultGlobalWarmingPotentials.CH4. A gas the subpart returns as Nothing is skipped.
    ''' </summary>
    Private Function Calculate_AddOneSubpart(ByVal oneSubpart As ISubpartRecognizedByBreeze) As Boolean
        Dim bSucceeded As Boolean
        Try
            bSucceeded = True
            ' The gas quantities below are read even when this subpart's calculation reports
            ' failure, so whatever it produced is still added.
            bSucceeded = bSucceeded And oneSubpart.Calculate_()

            Dim iGas As GHGasInfoDetailsDataType
            iGas = oneSubpart.GetGhgGasDetail_(GHGasNameList.CarbonDioxide)
            If iGas IsNot Nothing Then
                Me.TotalNonBiogenicCO2eFacilitySubpartsCtoJJ.Value_ = Me.TotalNonBiogenicCO2eFacilitySubpartsCtoJJ.Value_ + iGas.GHGasQuantity.CalculatedValue
            End If
            iGas = oneSubpart.GetGhgGasDetail_(GHGasNameList.BiogenicCarbondioxide)
            If iGas IsNot Nothing Then
                Me.TotalBiogenicCO2FacilitySubpartsCtoJJ.Value_ = Me.TotalBiogenicCO2FacilitySubpartsCtoJJ.Value_ + iGas.GHGasQuantity.CalculatedValue
            End If
            iGas = oneSubpart.GetGhgGasDetail_(GHGasNameList.Methane)
            If iGas IsNot Nothing Then
                Me.TotalNonBiogenicCO2eFacilitySubpartsCtoJJ.Value_ = Me.TotalNonBiogenicCO2eFacilitySubpartsCtoJJ.Value_ + (iGas.GHGasQuantity.CalculatedValue * DefaultGlobalWarmingPotentials.CH4)
            End If
            iGas = oneSubpart.GetGhgGasDetail_(GHGasNameList.NitrousOxide)
            If iGas IsNot Nothing Then
                Me.TotalNonBiogenicCO2eFacilitySubpartsCtoJJ.Value_ = Me.TotalNonBiogenicCO2eFacilitySubpartsCtoJJ.Value_ + (iGas.GHGasQuantity.CalculatedValue * DefaultGlobalWarmingPotentials.N2O)
            End If

            Return bSucceeded
        Catch ex As Exception
            ' Returns False without rethrowing, so Calculate_ carries on to the next subpart.
            MessageRaising.RaiseMessage(SeverityLevel.Exception, System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & "-0051", "An error occurred. " & ex.Message, ex)
            Return False
        End Try
    End Function

    Public Property FacilitySite() As FacilitySiteIdentityDataType
        Get
            Return Me.facilitySiteField
        End Get
        Set(ByVal value As FacilitySiteIdentityDataType)
            Me.facilitySiteField = value
        End Set
    End Property

    Public Property LocationAddress() As LocationAddressDataType
        Get
            Return Me.locationAddressField
        End Get
        Set(ByVal value As LocationAddressDataType)
            Me.locationAddressField = value
        End Set
    End Property

    Public Property CogenerationUnitEmissionsIndicator() As FacilitySiteAllDetailsCogenerationUnitEmissionsIndicator
        Get
            Return Me.cogenerationUnitEmissionsIndicatorField
        End Get
        Set(ByVal value As FacilitySiteAllDetailsCogenerationUnitEmissionsIndicator)
            Me.cogenerationUnitEmissionsIndicatorField = value
        End Set
    End Property

    Public Property PrimaryNAICSCode() As String
        Get
            Return Me.primaryNAICSCodeField
        End Get
        Set(ByVal value As String)
            Me.primaryNAICSCodeField = value
        End Set
    End Property

    Public Property SecondPrimaryNAICSCode() As String
        Get
            Return Me.secondPrimaryNAICSCodeField
        End Get
        Set(ByVal value As String)
            Me.secondPrimaryNAICSCodeField = value
        End Set
    End Property

    ''' <summary>
    ''' These Specified getters are computed from the data and ignore assignment, so XML read back
    ''' in cannot switch the elements on or off.
    ''' </summary>
    <XmlIgnore()> _
    Public Property SecondPrimaryNAICSCodeSpecified() As Boolean
        Get
            Return Not String.IsNullOrEmpty(Me.secondPrimaryNAICSCodeField)
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' With IsNullable:=False, a Nothing entry is not written as a nil element.
    ''' </summary>
    <XmlArrayItem("AdditionalNAICSCode", IsNullable:=False)> _
    Public Property AdditionalNAICSCodes() As List(Of AdditionalNAICSCodesDataTypeAdditionalNAICSCode)
        Get
            Return Me.additionalNAICSCodesField
        End Get
        Set(ByVal value As List(Of AdditionalNAICSCodesDataTypeAdditionalNAICSCode))
            Me.additionalNAICSCodesField = value
        End Set
    End Property

    <XmlIgnore()> _
    Public Property AdditionalNAICSCodesSpecified() As Boolean
        Get
            If Me.additionalNAICSCodesField Is Nothing OrElse Me.additionalNAICSCodesField.Count = 0 Then
                Return False
            Else
                Return True
            End If
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' IsNullable:=True lets a Nothing entry in the list be written as a nil ParentCompany element
    ''' instead of being dropped.
    ''' </summary>
    <XmlArrayItem("ParentCompany", IsNullable:=True)> _
    Public Property ParentCompanyDetails() As List(Of ParentCompanyDataType)
        Get
            Return Me.parentCompanyDetailsField
        End Get
        Set(ByVal value As List(Of ParentCompanyDataType))
            Me.parentCompanyDetailsField = value
        End Set
    End Property

    <XmlIgnore()> _
    Public Property ParentCompanyDetailsSpecified() As Boolean
        Get
            If Me.parentCompanyDetailsField Is Nothing OrElse Me.parentCompanyDetailsField.Count = 0 Then
                Return False
            Else
                Return True
            End If
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    Public Property TotalNonBiogenicCO2eFacilitySubpartsCtoJJ() As FacilitySiteAllDetailsTotalNonBiogenicCO2eFacilitySubpartsCtoJJ
        Get
            Return Me.totalNonBiogenicCO2eFacilitySubpartsCtoJJField
        End Get
        Set(ByVal value As FacilitySiteAllDetailsTotalNonBiogenicCO2eFacilitySubpartsCtoJJ)
            Me.totalNonBiogenicCO2eFacilitySubpartsCtoJJField = value
        End Set
    End Property

    Public Property TotalBiogenicCO2FacilitySubpartsCtoJJ() As FacilitySiteAllDetailsTotalBiogenicCO2FacilitySubpartsCtoJJ
        Get
            Return Me.totalBiogenicCO2FacilitySubpartsCtoJJField
        End Get
        Set(ByVal value As FacilitySiteAllDetailsTotalBiogenicCO2FacilitySubpartsCtoJJ)
            Me.totalBiogenicCO2FacilitySubpartsCtoJJField = value
        End Set
    End Property

    Public Property TotalCO2eSupplierSubpartsKKtoPP() As FacilitySiteAllDetailsTotalCO2eSupplierSubpartsKKtoPP
        Get
            Return Me.totalCO2eSupplierSubpartsKKtoPPField
        End Get
        Set(ByVal value As FacilitySiteAllDetailsTotalCO2eSupplierSubpartsKKtoPP)
            Me.totalCO2eSupplierSubpartsKKtoPPField = value
        End Set
    End Property

    <System.ObsoleteAttribute("This element was only allowed for 2010 submittals.")> _
    Public Property Part75BiogenicEmissionsIndicator() As FacilitySiteAllDetailsPart75BiogenicEmissionsIndicator
        Get
            Return Me.part75BiogenicEmissionsIndicatorField
        End Get
        Set(ByVal value As FacilitySiteAllDetailsPart75BiogenicEmissionsIndicator)
            Me.part75BiogenicEmissionsIndicatorField = value
        End Set
    End Property

    <XmlIgnore(), _
    System.ObsoleteAttribute("This element was only allowed for 2010 submittals.")> _
    Public Property Part75BiogenicEmissionsIndicatorSpecified() As Boolean
        Get
            ' Always False, so the element is never written, whatever the indicator field holds.
            Return False
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    Public Property PlantCodeIndicator() As FacilitySiteAllDetailsPlantCodeIndicator
        Get
            Return Me.plantCodeIndicatorField
        End Get
        Set(ByVal value As FacilitySiteAllDetailsPlantCodeIndicator)
            Me.plantCodeIndicatorField = value
        End Set
    End Property

    ''' <summary>
    ''' Both UpdatePlantCodeFromORISCode_ and Calculate_ read this without a Nothing check. If it is
    ''' Nothing, the first throws a NullReferenceException and the second catches it and returns
    ''' False.
    ''' </summary>
    Public Property SubPartInformation() As SubPartInfoDataType
        Get
            Return Me.subPartInformationField
        End Get
        Set(ByVal value As SubPartInfoDataType)
            Me.subPartInformationField = value
        End Set
    End Property

    <XmlArrayItem("BackYearReportingForm", IsNullable:=False)> _
    Public Property OneTimeBackYearReporting() As List(Of BackYearReportingFormDataType)
        Get
            Return Me.oneTimeBackYearReportingField
        End Get
        Set(ByVal value As List(Of BackYearReportingFormDataType))
            Me.oneTimeBackYearReportingField = value
        End Set
    End Property

End Class
