' Wraps the substitution and availability summary engines into one class per pollutant rule, so
' callers can feed hourly monitor data and read substituted values without wiring the engines
' themselves. Most classes own a CDSAvailabilitySummary and a CDSSubtitutionSummary, hand the
' first to the second when they are built, and fix each engine's rule enum. OneFuelOzoneOnlySubst
' holds a substitution summary with no availability summary, and CO2StandardSubst adds nothing to
' SO2StandardSubst. The usual order is to construct, call AddData with aligned hourly arrays,
' check HasEnoughData for a start date, then call GetSubstitutedValues and, where offered,
' GetAvailabilities. In the paired classes, AddData feeds the same raw values to both engines and
' the certification date is written to both, which keeps the two engines working over the same
' hours and date.
Namespace SimpleWrappers

  ''' <summary>
  ''' Pairs a Part75Standard availability engine with a StandardO2 substitution engine, and gives
  ''' the substitution engine the availability engine it should use.
  ''' </summary>
  Public Class InverseSubst
    Implements IGetAvailabilities

#Region " Class level declarations "

    ''' <summary>
    ''' Availability engine; AddData gives it the same raw values as the substitution engine, and it
    ''' answers GetAvailabilities and half of HasEnoughData.
    ''' </summary>
    Private avsAvailSummary As CDSAvailabilitySummary
    ''' <summary>
    ''' Substitution engine; it holds the rule, certification date and collected-date range that the
    ''' properties below report.
    ''' </summary>
    Private sbsSubSummary As CDSSubtitutionSummary

#End Region

#Region " Constructors "
    ''' <summary>
    ''' Builds both engines empty, then sets their rules and the link between them through
    ''' properties; the certification date stays at the engines' default until CertificationDate is
    ''' set.
    ''' </summary>
    Public Sub New()
      avsAvailSummary = New CDSAvailabilitySummary()
      sbsSubSummary = New CDSSubtitutionSummary()
      avsAvailSummary.AvailabilityRule = CDSDefs.CDSAvailabilityRules.Part75Standard
      sbsSubSummary.AvailabilitySummary = avsAvailSummary
      sbsSubSummary.SubstitutionRule = CDSDefs.CDSSubstitutionRules.StandardO2
    End Sub
    ''' <summary>
    ''' Passes the rule, certification date and link through the engine constructors. The
    ''' availability engine must be built first because it is an argument to the substitution
    ''' engine. A fixed 10 goes in the slot that the NOx and one-fuel wrappers fill from their
    ''' max-load or max-bin argument.
    ''' </summary>
    Public Sub New(ByVal dtmCertificationDate As Date)
      avsAvailSummary = New CDSAvailabilitySummary(CDSDefs.CDSAvailabilityRules.Part75Standard, _
                                                   dtmCertificationDate, True, "0.0")
      sbsSubSummary = New CDSSubtitutionSummary(CDSDefs.CDSSubstitutionRules.StandardO2, _
                                                dtmCertificationDate, avsAvailSummary, 10, True)
    End Sub
#End Region

#Region " Public methods "

    ''' <summary>
    ''' Raw values go to both engines and MPCs go only to the substitution engine. VB And does not
    ''' short-circuit, so the availability engine still receives the data when the substitution add
    ''' returns False; the result is True only when both adds succeed.
    ''' </summary>
    Public Function AddData(ByVal mdaRawValues As CDSMonitorDataArray, _
                     ByVal mdaRawMPCs As CDSMonitorDataArray) As Boolean
      'add raw data to both substitutions and availabilities
      Return sbsSubSummary.AddRawData(mdaRawValues, mdaRawMPCs) And _
             avsAvailSummary.AddData(mdaRawValues)
    End Function

    ''' <summary>
    ''' Both checks run, since And does not short-circuit, and both must pass; the substitution
    ''' check is always asked with a fixed 1 as its second argument.
    ''' </summary>
    Public Function HasEnoughData(ByVal dtmStartDate As Date) As Boolean
      Return sbsSubSummary.HasEnoughData(dtmStartDate, 1) And _
              avsAvailSummary.HasEnoughData(dtmStartDate)
    End Function

    Public Function GetSubstitutedValues(ByVal dtmStartDate As Date, ByVal intDataCount As Integer) _
                  As CDSSubstitutionDataArray
      ' Delegates with a fixed True third argument; the result depends only on what earlier
      ' AddData calls put into the substitution engine.
      Return sbsSubSummary.GetSubstitutedValues(dtmStartDate, intDataCount, True)
    End Function

    Public Function GetAvailabilities(ByVal dtmStartDate As Date, ByVal intDataCount As Integer) As CDSMonitorDataArray Implements IGetAvailabilities.GetAvailabilities
      Return avsAvailSummary.GetAvailabilities(dtmStartDate, intDataCount)
    End Function

#End Region

#Region " Public properties "

    ''' <summary>
    ''' Read from the substitution engine alone but written to both, so the two engines keep equal
    ''' certification dates.
    ''' </summary>
    Public Property CertificationDate() As Date
      Get
        Return sbsSubSummary.CertDate
      End Get
      Set(ByVal value As Date)
        sbsSubSummary.CertDate = value
        avsAvailSummary.CertDate = value
      End Set
    End Property

    ''' <summary>
    ''' The collected-date range comes from the substitution engine only; the availability engine's
    ''' dates are not consulted.
    ''' </summary>
    Public ReadOnly Property EarliestDataCollectedDate() As Date
      Get
        Return sbsSubSummary.EarliestDataDate
      End Get
    End Property

    Public ReadOnly Property LatestDataCollectedDate() As Date
      Get
        Return sbsSubSummary.LatestDataDate
      End Get
    End Property

    'this determines if there are a full set of complete profiles in the summary
    'if they are not the same age, or are the not complete, this will be true
    Public ReadOnly Property NeedsDataAfterLatest() As Boolean
      Get
        Return sbsSubSummary.NeedsDataAfterLatest
      End Get
    End Property

    ''' <summary>
    ''' Pass-through; the wrapper keeps no state of its own for block completeness.
    ''' </summary>
    Public ReadOnly Property LastBlockIsIncomplete() As Boolean
      Get
        Return sbsSubSummary.LastBlockIsIncomplete
      End Get
    End Property

    Public ReadOnly Property SubstitutionRule() As CDSDefs.CDSSubstitutionRules
      Get
        Return sbsSubSummary.SubstitutionRule
      End Get
    End Property

    Public ReadOnly Property AvailabilityRule() As CDSDefs.CDSAvailabilityRules
      Get
        Return avsAvailSummary.AvailabilityRule
      End Get
    End Property

#End Region

  End Class

  '----------------------------------------------------------------------------------------------------
  '  CO2 substitution
  '----------------------------------------------------------------------------------------------------
  Public Class CO2StandardSubst
    Inherits SO2StandardSubst

#Region " Constructors "

    ''' <summary>
    ''' Both constructors forward their arguments unchanged, so CO2 data is handled exactly as the
    ''' base class handles it, including its rules.
    ''' </summary>
    Public Sub New()
      MyBase.New()
    End Sub

    Public Sub New(ByVal dtmCertificationDate As Date)
      MyBase.New(dtmCertificationDate)
    End Sub

#End Region

  End Class

  '----------------------------------------------------------------------------------------------------
  '  Ozone Only substitution (not a wrapper for "all"), one fuel only
  '----------------------------------------------------------------------------------------------------
  Public Class OneFuelOzoneOnlySubst

#Region " Class level declarations "

    ''' <summary>
    ''' The only engine here; with no availability engine, this class does not implement
    ''' IGetAvailabilities and its HasEnoughData checks substitution data alone.
    ''' </summary>
    Private sbsSubSummary As CDSSubtitutionSummary

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Unlike the paired wrappers, this constructor sets no AvailabilitySummary, which matches the
    ''' Nothing passed by the other overload.
    ''' </summary>
    Public Sub New()
      sbsSubSummary = New CDSSubtitutionSummary()
      sbsSubSummary.SubstitutionRule = CDSDefs.CDSSubstitutionRules.OzoneOnlyFuel
    End Sub

    ''' <summary>
    ''' intMaxLoad defaults to 10 and goes into the same constructor slot that InverseSubst fills
    ''' with its fixed 10.
    ''' </summary>
    Public Sub New(ByVal dtmCertificationDate As Date, Optional ByVal intMaxLoad As Integer = 10)
      'Note that the availability is nothing.  No AV is needed for this substitution
      sbsSubSummary = New CDSSubtitutionSummary(CDSDefs.CDSSubstitutionRules.OzoneOnlyFuel, _
                                                dtmCertificationDate, Nothing, intMaxLoad, True)
    End Sub

#End Region

#Region " Public methods "

    ''' <summary>
    ''' AddRawLoadFuelData takes an array of per-fuel MPC arrays, so the single MPC array is wrapped
    ''' into a one-element array; the fuel value arrays and operating-bin values pass through
    ''' unchanged.
    ''' </summary>
    Public Function AddData(ByVal mdaSingleFuelValues As CDSMonitorDataArray, _
                            ByVal mdaSingleFuelMPCs As CDSMonitorDataArray, _
                            ByVal mdaOpBinValues As CDSMonitorDataArray, _
                            ByVal mdaFuelValues() As CDSMonitorDataArray) As Boolean

      ' An upper bound of 0 gives exactly one slot, index 0, for the single fuel.
      Dim mdaFuelMPCs(0) As CDSMonitorDataArray

      mdaFuelMPCs(0) = mdaSingleFuelMPCs

      Return sbsSubSummary.AddRawLoadFuelData(mdaSingleFuelValues, _
                                              mdaFuelMPCs, mdaOpBinValues, mdaFuelValues)

    End Function

    Public Function GetSubstitutedValues(ByVal dtmStartDate As Date, _
                  ByVal intDataCount As Integer) As CDSSubstitutionDataArray
      ' Assigning to the function name returns the value in the same way Return does in the other
      ' wrappers.
      GetSubstitutedValues = sbsSubSummary.GetSubstitutedValues(dtmStartDate, intDataCount, True)
    End Function

    Public Function HasEnoughData(ByVal dtmStartDate As Date) As Boolean
      ' Checks the substitution engine alone, with the same fixed 1 that the paired wrappers use.
      Return sbsSubSummary.HasEnoughData(dtmStartDate, 1)
    End Function

#End Region

#Region " Public properties "

    Public Property CertificationDate() As Date
      Get
        ' This getter and the setter below touch only the substitution engine, because there is no
        ' second engine to keep in step.
        Return sbsSubSummary.CertDate
      End Get
      Set(ByVal value As Date)
        sbsSubSummary.CertDate = value
      End Set
    End Property

    Public ReadOnly Property EarliestDataCollectedDate() As Date
      Get
        Return sbsSubSummary.EarliestDataDate
      End Get
    End Property

    Public ReadOnly Property LatestDataCollectedDate() As Date
      Get
        Return sbsSubSummary.LatestDataDate
      End Get
    End Property

    'this determines if there are a full set of complete profiles in the summary
    'if they are not the same age, or are the not complete, this will be true
    Public ReadOnly Property NeedsDataAfterLatest() As Boolean
      Get
        Return sbsSubSummary.NeedsDataAfterLatest
      End Get
    End Property

    Public ReadOnly Property LastBlockIsIncomplete() As Boolean
      Get
        Return sbsSubSummary.LastBlockIsIncomplete
      End Get
    End Property

    ''' <summary>
    ''' A direct pass-through to the engine's MaxBinLoad; the wrapper keeps no copy, so the getter
    ''' always reflects the engine's current value.
    ''' </summary>
    Public Property MaximumBin() As Integer
      Get
        Return sbsSubSummary.MaxBinLoad
      End Get
      Set(ByVal value As Integer)
        sbsSubSummary.MaxBinLoad = value
      End Set
    End Property

    Public ReadOnly Property SubstitutionRule() As CDSDefs.CDSSubstitutionRules
      Get
        Return sbsSubSummary.SubstitutionRule
      End Get
    End Property

#End Region

  End Class
  '----------------------------------------------------------------------------------------------------
  '  NOx Ozone Only substitution
  '----------------------------------------------------------------------------------------------------
  Public Class NOxOzoneOnlySubst
    Implements IGetAvailabilities

#Region " Class level declarations "

    ''' <summary>
    ''' Uses the Part75OzoneOnly availability rule, where the other paired wrappers use
    ''' Part75Standard, together with the OzoneOnlyNOx substitution rule.
    ''' </summary>
    Private avsAvailSummary As CDSAvailabilitySummary
    Private sbsSubSummary As CDSSubtitutionSummary

#End Region

#Region " Constructors "

    ''' <summary>
    ''' The default constructor sets the rules and the engine link through properties; the max bin
    ''' stays at the engine's default until MaximumBin is set.
    ''' </summary>
    Public Sub New()
      avsAvailSummary = New CDSAvailabilitySummary()
      sbsSubSummary = New CDSSubtitutionSummary()
      avsAvailSummary.AvailabilityRule = CDSDefs.CDSAvailabilityRules.Part75OzoneOnly
      sbsSubSummary.AvailabilitySummary = avsAvailSummary
      sbsSubSummary.SubstitutionRule = CDSDefs.CDSSubstitutionRules.OzoneOnlyNOx
    End Sub

    ''' <summary>
    ''' intMaxLoad, default 10, is passed in the slot where InverseSubst passes its fixed 10.
    ''' </summary>
    Public Sub New(ByVal dtmCertificationDate As Date, Optional ByVal intMaxLoad As Integer = 10)
      avsAvailSummary = New CDSAvailabilitySummary(CDSDefs.CDSAvailabilityRules.Part75OzoneOnly, _
                                                   dtmCertificationDate, True, "0.0")
      sbsSubSummary = New CDSSubtitutionSummary(CDSDefs.CDSSubstitutionRules.OzoneOnlyNOx, _
                                                dtmCertificationDate, avsAvailSummary, intMaxLoad, True)
    End Sub

#End Region

#Region " Public methods "

    ''' <summary>
    ''' Operating-bin values go only to the substitution engine through AddRawLoadData, and the
    ''' availability engine gets just the raw values. Both adds run even when the first one returns
    ''' False.
    ''' </summary>
    Public Function AddData(ByVal mdaRawValues As CDSMonitorDataArray, _
                            ByVal mdaRawMPCs As CDSMonitorDataArray, _
                            ByVal mdaOpBinValues As CDSMonitorDataArray) As Boolean
      Return sbsSubSummary.AddRawLoadData(mdaRawValues, mdaRawMPCs, mdaOpBinValues) And _
             avsAvailSummary.AddData(mdaRawValues)
    End Function

    Public Function GetSubstitutedValues(ByVal dtmStartDate As Date, _
                  ByVal intDataCount As Integer) As CDSSubstitutionDataArray
      GetSubstitutedValues = sbsSubSummary.GetSubstitutedValues(dtmStartDate, intDataCount, True)
    End Function

    Public Function GetAvailabilities(ByVal dtmStartDate As Date, ByVal intDataCount As Integer) As CDSMonitorDataArray Implements IGetAvailabilities.GetAvailabilities
      Return avsAvailSummary.GetAvailabilities(dtmStartDate, intDataCount)
    End Function

    Public Function HasEnoughData(ByVal dtmStartDate As Date) As Boolean
      ' Both engines are checked, and And evaluates both sides even after a False.
      Return sbsSubSummary.HasEnoughData(dtmStartDate, 1) And _
             avsAvailSummary.HasEnoughData(dtmStartDate)
    End Function

#End Region

#Region " Public properties "

    ''' <summary>
    ''' Written to both engines so their certification dates stay equal; read back from the
    ''' substitution engine.
    ''' </summary>
    Public Property CertificationDate() As Date
      Get
        Return sbsSubSummary.CertDate
      End Get
      Set(ByVal value As Date)
        sbsSubSummary.CertDate = value
        avsAvailSummary.CertDate = value
      End Set
    End Property

    Public ReadOnly Property EarliestDataCollectedDate() As Date
      Get
        Return sbsSubSummary.EarliestDataDate
      End Get
    End Property

    Public ReadOnly Property LatestDataCollectedDate() As Date
      Get
        Return sbsSubSummary.LatestDataDate
      End Get
    End Property

    'this determines if there are a full set of complete profiles in the summary
    'if they are not the same age, or are the not complete, this will be true
    Public ReadOnly Property NeedsDataAfterLatest() As Boolean
      Get
        Return sbsSubSummary.NeedsDataAfterLatest
      End Get
    End Property

    Public ReadOnly Property LastBlockIsIncomplete() As Boolean
      Get
        Return sbsSubSummary.LastBlockIsIncomplete
      End Get
    End Property

    ''' <summary>
    ''' Pass-through to the engine's MaxBinLoad, which is the value the intMaxLoad constructor
    ''' argument was given for.
    ''' </summary>
    Public Property MaximumBin() As Integer
      Get
        Return sbsSubSummary.MaxBinLoad
      End Get
      Set(ByVal value As Integer)
        sbsSubSummary.MaxBinLoad = value
      End Set
    End Property

    Public ReadOnly Property SubstitutionRule() As CDSDefs.CDSSubstitutionRules
      Get
        Return sbsSubSummary.SubstitutionRule
      End Get
    End Property

    Public ReadOnly Property AvailabilityRule() As CDSDefs.CDSAvailabilityRules
      Get
        Return avsAvailSummary.AvailabilityRule
      End Get
    End Property

#End Region

  End Class

  '----------------------------------------------------------------------------------------------------
  '  NOx Non-Cofire substitution
  '----------------------------------------------------------------------------------------------------
  Public Class NOxFuelSpecificNonCofireSubst
    Implements IGetAvailabilities

#Region " Class level declarations "

    ''' <summary>
    ''' Availability engine, built with the Part75Standard rule and fed only the raw emission
    ''' values.
    ''' </summary>
    Private avsAvailSummary As CDSAvailabilitySummary
    Private sbsSubSummary As CDSSubtitutionSummary
    ''' <summary>
    ''' The unit's fuel codes. The position of a code here is the index of the fuel-specific
    ''' emission and MPC arrays that AddData builds for it.
    ''' </summary>
    Private fuelTypeList As List(Of String)

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Starts with an empty fuel list. With no fuels, AddData builds zero-length arrays, and any
    ''' hour that is not tagged down finds no match.
    ''' </summary>
    Public Sub New()
      avsAvailSummary = New CDSAvailabilitySummary()
      sbsSubSummary = New CDSSubtitutionSummary()
      avsAvailSummary.AvailabilityRule = CDSDefs.CDSAvailabilityRules.Part75Standard
      sbsSubSummary.AvailabilitySummary = avsAvailSummary
      sbsSubSummary.SubstitutionRule = CDSDefs.CDSSubstitutionRules.NonCoFireNOx
      fuelTypeList = New List(Of String)
    End Sub

    ''' <summary>
    ''' lstFuelTypes is kept as the same List object, not copied, so later changes that the caller
    ''' makes to it show up in AddData; ByRef changes nothing here because the parameter is never
    ''' reassigned.
    ''' </summary>
    Public Sub New(ByVal dtmCertificationDate As Date, ByRef lstFuelTypes As List(Of String), Optional ByVal intMaxBin As Integer = 10)
      avsAvailSummary = New CDSAvailabilitySummary(CDSDefs.CDSAvailabilityRules.Part75Standard, _
                                                   dtmCertificationDate, True, "0.0")
      sbsSubSummary = New CDSSubtitutionSummary(CDSDefs.CDSSubstitutionRules.NonCoFireNOx, _
                                                dtmCertificationDate, avsAvailSummary, intMaxBin, True)
      fuelTypeList = lstFuelTypes
    End Sub

#End Region

#Region " Public methods "

    ''' <summary>
    ''' Every input array is read with the same hour index, so all four must start at the same hour
    ''' and hold at least mdaFuelType.DataCount items. The split arrays take their start time,
    ''' interval and length from mdaFuelType.
    ''' </summary>
    Public Function AddData(ByVal mdaRawEmissionValues As CDSMonitorDataArray, _
                            ByVal mdaOpBinValues As CDSMonitorDataArray, _
                            ByVal mdaFuelType As CDSMonitorDataArray, _
                            ByVal mdaFuelSpecificMPCorMER As CDSMonitorDataArray) _
                          As Boolean
      'This method expects that you will provide, for each instance that you add data,
      'all raw data, including data where the unit is not combusting that type of fuel. 
      'This is important. Omitting data for times when the unit is not combusting that 
      'fuel would be an error

      'Need to create a series of clean mdas, one for each type of fuel found on the unit.

      Dim intFuelIndex As Integer
      ' Count - 1 is the upper bound, which gives one slot per fuel; with an empty list the bound
      ' is -1 and the arrays are empty.
      Dim mdaFuelSpecificEmissions(fuelTypeList.Count - 1) As CDSMonitorDataArray
      Dim mdaFuelSpecificMPCs(fuelTypeList.Count - 1) As CDSMonitorDataArray

      'create the mdas and tag the emissions down so that times when the unit
      'does not combust that fuel will show missing.
      For i As Integer = 0 To fuelTypeList.Count - 1

        ' Both per-fuel arrays share mdaFuelType's time frame, so an hour index means the same
        ' hour in every array the loop touches.
        mdaFuelSpecificEmissions(i) = New CDSMonitorDataArray( _
               mdaFuelType.StartTime, _
               mdaFuelType.SecondsInterval, _
               mdaFuelType.DataCount, fuelTypeList(i))

        mdaFuelSpecificEmissions(i).ChangeAllTagsToDown()

        ' The MPC arrays are not tagged down; each gets a value only at hours assigned to its
        ' fuel.
        mdaFuelSpecificMPCs(i) = New CDSMonitorDataArray( _
          mdaFuelType.StartTime, _
          mdaFuelType.SecondsInterval, _
          mdaFuelType.DataCount, fuelTypeList(i))

      Next

      'Create a monitor data that is good and equal to 0, a value that
      'will be stored in the IP when we are doing the actual substitution
      Dim mdRealDataItem As New CDSMonitorData(0, CDSDefs.CDSValidityTags.Good)

      For intHourIndex As Integer = 0 To mdaFuelType.DataCount - 1

        'bring in the value of the fueltype data, we'll need to see if it matches one of
        'the fuel types the unit burns
        Dim strFuelType As String
        ' Converted to text so it can be compared with the string codes in fuelTypeList.
        strFuelType = CStr(mdaFuelType.RetrieveByIndex(intHourIndex).Value)

        'Look up data that is not tagged down. (If it's tagged down we don't want it in this op day, for any fuel.)
        If Not mdaRawEmissionValues.RetrieveByIndex(intHourIndex).IsTagDown Then

          ' IndexOf uses exact, case-sensitive string equality, so a code that differs in case or
          ' spacing gives -1. Example: with the list {A, B} and fuel B at hour 3, the index is 1,
          ' so array 1 gets the good zero and the hour-3 MPC, while array 0 keeps hour 3 down.
          intFuelIndex = fuelTypeList.IndexOf(strFuelType)

          'It's possible that null and bad tags will have values for the fuel type.
          ' Throw an error only if the date is beyond the cert date and the value is in error.
          If intFuelIndex < 0 AndAlso mdaFuelType.IndexToDate(intHourIndex) >= CertificationDate Then

            ' The hour in the message is taken from the raw emission array. An unmatched hour
            ' dated before the certification date is passed over without any message.
            Dim strError As String = String.Format( _
              "{0} is not a defined fuel type - hour {1}", _
              strFuelType, mdaRawEmissionValues.IndexToDate(intHourIndex).ToString())

            CDSMessageRaising.RaiseCDSMessage(CDSMessageTypes.Error, _
              "CDSSimpleWrapper.NOxCofireSubst.AddData", _
              "CDS-SWxxx", strError)
          End If

          ' An unmatched hour fails this test and adds nothing to any fuel array, so it stays down
          ' in every fuel-specific emission array.
          If intFuelIndex >= 0 Then
            mdaFuelSpecificEmissions(intFuelIndex).StoreByIndex(intHourIndex, mdRealDataItem)
            ' The MPC or MER value for this hour is copied into the matching fuel's array only, so
            ' each fuel array holds values for its own burning hours.
            mdaFuelSpecificMPCs(intFuelIndex).StoreByIndex(intHourIndex, mdaFuelSpecificMPCorMER.RetrieveByIndex(intHourIndex))
          End If
        End If
      Next

      'do the adding
      Return sbsSubSummary.AddRawLoadFuelData(mdaRawEmissionValues, mdaFuelSpecificMPCs, mdaOpBinValues, _
                  mdaFuelSpecificEmissions) And _
              avsAvailSummary.AddData(mdaRawEmissionValues)

    End Function

    ''' <summary>
    ''' Uses the same fixed True third argument as the other wrappers.
    ''' </summary>
    Public Function GetSubstitutedValues(ByVal dtmStartDate As Date, _
                  ByVal intDataCount As Integer) As CDSSubstitutionDataArray
      'a wrapper for the CDSSubtitutionSummary
      GetSubstitutedValues = sbsSubSummary.GetSubstitutedValues(dtmStartDate, intDataCount, True)
    End Function

    ''' <summary>
    ''' Returns whatever the availability engine built from the raw emission values given to
    ''' AddData.
    ''' </summary>
    Public Function GetAvailabilities(ByVal dtmStartDate As Date, _
                    ByVal intDataCount As Integer) As CDSMonitorDataArray _
                    Implements IGetAvailabilities.GetAvailabilities
      'wraps availabilities
      Return avsAvailSummary.GetAvailabilities(dtmStartDate, intDataCount)
    End Function

    ''' <summary>
    ''' Both sides of And are evaluated even when the first returns False.
    ''' </summary>
    Public Function HasEnoughData(ByVal dtmStartDate As Date) As Boolean
      'Both the substitutions and availabilities must have enough data
      Return sbsSubSummary.HasEnoughData(dtmStartDate, 1) And _
             avsAvailSummary.HasEnoughData(dtmStartDate)
    End Function

#End Region

#Region " Public properties "

    ''' <summary>
    ''' The getter also sets the cutoff that AddData uses to decide whether an unknown fuel code
    ''' raises a message, so changing the date changes which hours are reported.
    ''' </summary>
    Public Property CertificationDate() As Date
      Get
        Return sbsSubSummary.CertDate
      End Get
      Set(ByVal value As Date)
        sbsSubSummary.CertDate = value
        avsAvailSummary.CertDate = value
      End Set
    End Property

    Public ReadOnly Property EarliestDataCollectedDate() As Date
      Get
        Return sbsSubSummary.EarliestDataDate
      End Get
    End Property

    Public ReadOnly Property LatestDataCollectedDate() As Date
      Get
        Return sbsSubSummary.LatestDataDate
      End Get
    End Property

    'this determines if there are a full set of complete profiles in the summary
    'if they are not the same age, or are the not complete, this will be true
    Public ReadOnly Property NeedsDataAfterLatest() As Boolean
      Get
        Return sbsSubSummary.NeedsDataAfterLatest
      End Get
    End Property

    Public ReadOnly Property LastBlockIsIncomplete() As Boolean
      Get
        Return sbsSubSummary.LastBlockIsIncomplete
      End Get
    End Property

    ''' <summary>
    ''' Replacing the list changes the number of fuel arrays and the index mapping at the next
    ''' AddData call. The getter returns the stored list itself, so edits made through it also take
    ''' effect.
    ''' </summary>
    Public Property FuelTypes() As List(Of String)
      Get
        Return fuelTypeList
      End Get
      Set(ByVal lstSet As List(Of String))
        fuelTypeList = lstSet
      End Set
    End Property

    ''' <summary>
    ''' Pass-through to the engine's MaxBinLoad; the intMaxBin constructor argument is the other way
    ''' to set it.
    ''' </summary>
    Public Property MaximumBin() As Integer
      Get
        Return sbsSubSummary.MaxBinLoad
      End Get
      Set(ByVal value As Integer)
        sbsSubSummary.MaxBinLoad = value
      End Set
    End Property

    Public ReadOnly Property SubstitutionRule() As CDSDefs.CDSSubstitutionRules
      Get
        Return sbsSubSummary.SubstitutionRule
      End Get
    End Property

    Public ReadOnly Property AvailabilityRule() As CDSDefs.CDSAvailabilityRules
      Get
        Return avsAvailSummary.AvailabilityRule
      End Get
    End Property

#End Region

  End Class

  '----------------------------------------------------------------------------------------------------
  '  NOx Cofire substitution
  '----------------------------------------------------------------------------------------------------
  Public Class NOxFuelSpecificCofireSubst
    Implements IGetAvailabilities

#Region " Class level declarations "

    ''' <summary>
    ''' Unlike the non-cofire wrapper, this class keeps no fuel list, because callers supply the
    ''' per-fuel value and MPC arrays directly.
    ''' </summary>
    Private avsAvailSummary As CDSAvailabilitySummary
    Private sbsSubSummary As CDSSubtitutionSummary

#End Region

#Region " Constructors "

    Public Sub New()
      avsAvailSummary = New CDSAvailabilitySummary()
      sbsSubSummary = New CDSSubtitutionSummary()
      avsAvailSummary.AvailabilityRule = CDSDefs.CDSAvailabilityRules.Part75Standard
      sbsSubSummary.AvailabilitySummary = avsAvailSummary
      sbsSubSummary.SubstitutionRule = CDSDefs.CDSSubstitutionRules.CoFireNOx
    End Sub
    ''' <summary>
    ''' intMaxBin, default 10, fills the same substitution-engine slot as in the other NOx wrappers.
    ''' </summary>
    Public Sub New(ByVal dtmCertificationDate As Date, Optional ByVal intMaxBin As Integer = 10)
      avsAvailSummary = New CDSAvailabilitySummary(CDSDefs.CDSAvailabilityRules.Part75Standard, _
                                                   dtmCertificationDate, True, "0.0")
      sbsSubSummary = New CDSSubtitutionSummary(CDSDefs.CDSSubstitutionRules.CoFireNOx, _
                                                dtmCertificationDate, avsAvailSummary, intMaxBin, True)
    End Sub

#End Region

#Region " Public methods "

    ''' <summary>
    ''' The per-fuel arrays go straight to AddRawLoadFuelData, whose argument order (MPCs, then
    ''' bins, then fuel values) differs from this method's parameters. The availability engine gets
    ''' only the raw emissions, and both adds run whatever the first result.
    ''' </summary>
    Public Function AddData(ByVal mdaRawEmissionValues As CDSMonitorDataArray, _
                            ByVal mdaOpBinValues As CDSMonitorDataArray, _
                            ByVal mdaFuelValues() As CDSMonitorDataArray, _
                            ByVal mdaFuelSpecificMPCs() As CDSMonitorDataArray) As Boolean

      Return sbsSubSummary.AddRawLoadFuelData(mdaRawEmissionValues, mdaFuelSpecificMPCs, _
                                              mdaOpBinValues, mdaFuelValues) And _
             avsAvailSummary.AddData(mdaRawEmissionValues)
    End Function

    ''' <summary>
    ''' No fuel splitting happens here, so the substituted values reflect the per-fuel arrays
    ''' exactly as the caller built them.
    ''' </summary>
    Public Function GetSubstitutedValues(ByVal dtmStartDate As Date, ByVal intDataCount As Integer) As CDSSubstitutionDataArray
      'a wrapper for the CDSSubtitutionSummary
      Return sbsSubSummary.GetSubstitutedValues(dtmStartDate, intDataCount, True)
    End Function

    Public Function GetAvailabilities(ByVal dtmStartDate As Date, ByVal intDataCount As Integer) As CDSMonitorDataArray _
                    Implements IGetAvailabilities.GetAvailabilities
      'wraps availabilities
      Return avsAvailSummary.GetAvailabilities(dtmStartDate, intDataCount)
    End Function

    ''' <summary>
    ''' And does not short-circuit, so the availability check runs even after the substitution check
    ''' fails.
    ''' </summary>
    Public Function HasEnoughData(ByVal dtmStartDate As Date) As Boolean
      'Both the substitutions and availabilities must have enough data
      Return sbsSubSummary.HasEnoughData(dtmStartDate, 1) And _
             avsAvailSummary.HasEnoughData(dtmStartDate)
    End Function

#End Region

#Region " Public properties "

    ''' <summary>
    ''' Kept equal in both engines by writing both; reads come from the substitution engine.
    ''' </summary>
    Public Property CertificationDate() As Date
      Get
        Return sbsSubSummary.CertDate
      End Get
      Set(ByVal value As Date)
        sbsSubSummary.CertDate = value
        avsAvailSummary.CertDate = value
      End Set
    End Property

    Public ReadOnly Property EarliestDataCollectedDate() As Date
      Get
        Return sbsSubSummary.EarliestDataDate
      End Get
    End Property

    Public ReadOnly Property LatestDataCollectedDate() As Date
      Get
        Return sbsSubSummary.LatestDataDate
      End Get
    End Property

    'this determines if there are a full set of complete profiles in the summary
    'if they are not the same age, or are the not complete, this will be true
    Public ReadOnly Property NeedsDataAfterLatest() As Boolean
      Get
        Return sbsSubSummary.NeedsDataAfterLatest
      End Get
    End Property

    Public ReadOnly Property LastBlockIsIncomplete() As Boolean
      Get
        Return sbsSubSummary.LastBlockIsIncomplete
      End Get
    End Property

    ''' <summary>
    ''' Pass-through to the engine's MaxBinLoad; the wrapper stores nothing itself.
    ''' </summary>
    Public Property MaximumBin() As Integer
      Get
        Return sbsSubSummary.MaxBinLoad
      End Get
      Set(ByVal value As Integer)
        sbsSubSummary.MaxBinLoad = value
      End Set
    End Property

    Public ReadOnly Property SubstitutionRule() As CDSDefs.CDSSubstitutionRules
      Get
        Return sbsSubSummary.SubstitutionRule
      End Get
    End Property

    Public ReadOnly Property AvailabilityRule() As CDSDefs.CDSAvailabilityRules
      Get
        Return avsAvailSummary.AvailabilityRule
      End Get
    End Property

#End Region

  End Class

  ''' <summary>
  ''' Built like InverseSubst, with a Part75Standard availability engine and a fixed 10 in the
  ''' substitution constructor, but with the StandardHg substitution rule.
  ''' </summary>
  Public Class HgStandardSubst
    Implements IGetAvailabilities

#Region " Class level declarations "

    Private avsAvailSummary As CDSAvailabilitySummary
    Private sbsSubSummary As CDSSubtitutionSummary

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Sets the rules and the engine link through properties; the certification date stays at the
    ''' engines' default until it is assigned.
    ''' </summary>
    Public Sub New()
      avsAvailSummary = New CDSAvailabilitySummary()
      sbsSubSummary = New CDSSubtitutionSummary()
      avsAvailSummary.AvailabilityRule = CDSDefs.CDSAvailabilityRules.Part75Standard
      sbsSubSummary.AvailabilitySummary = avsAvailSummary
      sbsSubSummary.SubstitutionRule = CDSDefs.CDSSubstitutionRules.StandardHg
    End Sub

    ''' <summary>
    ''' The availability engine is built first because the substitution engine's constructor takes
    ''' it as an argument.
    ''' </summary>
    Public Sub New(ByVal dtmCertificationDate As Date)
      avsAvailSummary = New CDSAvailabilitySummary(CDSDefs.CDSAvailabilityRules.Part75Standard, _
                                                   dtmCertificationDate, True, "0.0")
      sbsSubSummary = New CDSSubtitutionSummary(CDSDefs.CDSSubstitutionRules.StandardHg, _
                                                dtmCertificationDate, avsAvailSummary, 10, True)
    End Sub

#End Region

#Region " Public methods "

    ''' <summary>
    ''' Raw values go to both engines and MPCs only to the substitution engine; both adds run, and
    ''' the result is True only if both succeed.
    ''' </summary>
    Public Function AddData(ByVal mdaRawValues As CDSMonitorDataArray, _
                            ByVal mdaRawMPCs As CDSMonitorDataArray) As Boolean
      Return sbsSubSummary.AddRawData(mdaRawValues, mdaRawMPCs) And _
              avsAvailSummary.AddData(mdaRawValues)
    End Function

    Public Function GetSubstitutedValues(ByVal dtmStartDate As Date, ByVal intDataCount As Integer) As CDSSubstitutionDataArray
      Return sbsSubSummary.GetSubstitutedValues(dtmStartDate, intDataCount, True)
    End Function

    Public Function GetAvailabilities(ByVal dtmStartDate As Date, ByVal intDataCount As Integer) As CDSMonitorDataArray Implements IGetAvailabilities.GetAvailabilities
      Return avsAvailSummary.GetAvailabilities(dtmStartDate, intDataCount)
    End Function

    ''' <summary>
    ''' Needs both engines to report enough data from dtmStartDate; both are evaluated.
    ''' </summary>
    Public Function HasEnoughData(ByVal dtmStartDate As Date) As Boolean
      Return sbsSubSummary.HasEnoughData(dtmStartDate, 1) And _
             avsAvailSummary.HasEnoughData(dtmStartDate)
    End Function

#End Region

#Region " Public properties "

    ''' <summary>
    ''' Writing both engines keeps their certification dates equal; the getter reads the
    ''' substitution engine.
    ''' </summary>
    Public Property CertificationDate() As Date
      Get
        Return sbsSubSummary.CertDate
      End Get
      Set(ByVal value As Date)
        sbsSubSummary.CertDate = value
        avsAvailSummary.CertDate = value
      End Set
    End Property

    ''' <summary>
    ''' Like the other wrappers, the collected-date range is reported from the substitution engine
    ''' only.
    ''' </summary>
    Public ReadOnly Property EarliestDataCollectedDate() As Date
      Get
        Return sbsSubSummary.EarliestDataDate
      End Get
    End Property

    Public ReadOnly Property LatestDataCollectedDate() As Date
      Get
        Return sbsSubSummary.LatestDataDate
      End Get
    End Property

    'this determines if there are a full set of complete profiles in the summary
    'if they are not the same age, or are the not complete, this will be true
    Public ReadOnly Property NeedsDataAfterLatest() As Boolean
      Get
        Return sbsSubSummary.NeedsDataAfterLatest
      End Get
    End Property

    Public ReadOnly Property LastBlockIsIncomplete() As Boolean
      Get
        Return sbsSubSummary.LastBlockIsIncomplete
      End Get
    End Property

    Public ReadOnly Property SubstitutionRule() As CDSDefs.CDSSubstitutionRules
      Get
        Return sbsSubSummary.SubstitutionRule
      End Get
    End Property

    Public ReadOnly Property AvailabilityRule() As CDSDefs.CDSAvailabilityRules
      Get
        Return avsAvailSummary.AvailabilityRule
      End Get
    End Property

#End Region

  End Class

End Namespace
