Option Strict On
Option Explicit On
Option Infer Off

Imports Lantarel.Breeze.DataSubst.CDSDefs


Namespace SimpleWrappers

    ''' <summary>
    '''     Standard one fuel substitution methodology.
    ''' </summary>
    Public Class OneFuelSubst
        ' A SubstitutionSummary object.
        Private sbsSubSummary As CDSSubtitutionSummary

        ''' <summary>
        '''     Basic class methods.
        ''' </summary>
        Public Sub New()

            ' Only the rule is set here. The certification date and max load keep whatever
            ' defaults CDSSubtitutionSummary gives, and no availability summary is attached.
            sbsSubSummary = New CDSSubtitutionSummary
            sbsSubSummary.SubstitutionRule = CDSSubstitutionRules.StandardFuel

        End Sub
        ''' <summary>
        '''     Enhanced class methods.
        ''' </summary>
        ''' <param name="dtmCertificationDate"></param>
        ''' <param name="intMaxLoad"></param>
        '''
        Public Sub New(ByVal dtmCertificationDate As Date, Optional ByVal intMaxLoad As Integer = 10)

            ' Nothing is passed for the availability summary, so this wrapper produces no
            ' availability results.
            sbsSubSummary = New CDSSubtitutionSummary(CDSSubstitutionRules.StandardFuel, dtmCertificationDate, Nothing, intMaxLoad, True)

        End Sub

        ''' <summary>
        '''     Adding single fuel, mass fuel, and op_bin values.
        ''' </summary>
        ''' <param name="mdaSingleFuelValues"></param>
        ''' <param name="mdaSingleFuelMaxFlowValues"></param>
        ''' <param name="mdaOpBinValues"></param>
        Public Function AddData(ByVal mdaSingleFuelValues As CDSMonitorDataArray, ByVal mdaSingleFuelMaxFlowValues As CDSMonitorDataArray, ByVal mdaOpBinValues As CDSMonitorDataArray, ByVal mdaFuelValues() As CDSMonitorDataArray) As Boolean

            ' AddRawLoadFuelData takes an array of max-flow series, so the single series is
            ' wrapped in a one-element array.
            Dim mdaaMaxFlowValues(0) As CDSMonitorDataArray
            mdaaMaxFlowValues(0) = mdaSingleFuelMaxFlowValues
            Return sbsSubSummary.AddRawLoadFuelData(mdaSingleFuelValues, mdaaMaxFlowValues, mdaOpBinValues, mdaFuelValues)

        End Function

        ''' <summary>
        '''     Get/set property containing certification date.
        ''' </summary>
        Public Property CertificationDate() As Date
            Get
                Return sbsSubSummary.CertDate
            End Get
            Set(ByVal dtmNewCertDate As Date)
                sbsSubSummary.CertDate = dtmNewCertDate
            End Set
        End Property

        ''' <summary>
        '''     Get earliest Data Collected host interval that will be used in the future invocation of the
        '''     Substitution Data Summary Methods (beginning date).
        ''' </summary>
        Public ReadOnly Property EarliestDataCollectedDate() As Date
            Get
                Return sbsSubSummary.EarliestDataDate
            End Get
        End Property

        ''' <summary>
        '''     Retrieve the substituted load and fuel.
        ''' </summary>
        ''' <param name="dtmStartDate"></param>
        ''' <param name="intDataCount"></param>
        Public Function GetSubstitutedValues(ByVal dtmStartDate As Date, ByVal intDataCount As Integer) As CDSSubstitutionDataArray
            ' The display flag is always passed as True here.
            Return sbsSubSummary.GetSubstitutedValues(dtmStartDate, intDataCount, True)
        End Function

        ''' <summary>
        '''     Determine whether there is enough data currently loaded to perform substitution (data is retrived based on hourly values).
        ''' </summary>
        ''' <param name="dtmStartDate"></param>
        Public Function HasEnoughData(ByVal dtmStartDate As Date) As Boolean
            Return sbsSubSummary.HasEnoughData(dtmStartDate, 1)
        End Function

        ''' <summary>
        '''     Determine if last raw data block is incomplete and, if so, whether it is recoverable.
        ''' </summary>
        Public ReadOnly Property LastBlockIsIncomplete() As Boolean
            Get
                Return sbsSubSummary.LastBlockIsIncomplete
            End Get
        End Property

        ''' <summary>
        '''     Get latest Data Collected host interval that will be used in the future invocation of the Substitution Data Summary Methods (ending date).
        ''' </summary>
        Public ReadOnly Property LatestDataCollectedDate() As Date
            Get
                Return sbsSubSummary.LatestDataDate
            End Get
        End Property

        ''' <summary>
        '''     Get/set property containing maximum bin value.
        ''' </summary>
        Public Property MaximumBin() As Integer
            Get
                Return sbsSubSummary.MaxBinLoad
            End Get
            Set(ByVal intNewMax As Integer)
                sbsSubSummary.MaxBinLoad = intNewMax
            End Set
        End Property

        ''' <summary>
        '''     Determine if data has been raised/lowered to last hour of data.
        ''' </summary>
        Public ReadOnly Property NeedsDataAfterLatest() As Boolean
            Get
                Return sbsSubSummary.NeedsDataAfterLatest
            End Get
        End Property

        ''' <summary>
        '''     Get property containing substitution rule used.
        ''' </summary>
        Public ReadOnly Property SubstitutionRule() As CDSDefs.CDSSubstitutionRules
            Get
                Return sbsSubSummary.SubstitutionRule
            End Get
        End Property

    End Class

    ''' <summary>
    '''     Standard NOx and stack flow substitution menthodology.
    ''' </summary>
    Public Class NOxAndStackFlowStandardSubst
        Implements IGetAvailabilities

        ' An AvailabilitySummary object.
        Private avsAvailSummary As CDSAvailabilitySummary
        ' A SubstitutionSummary object.
        Private sbsSubSummary As CDSSubtitutionSummary

        ''' <summary>
        '''     Basic class methods.
        ''' </summary>
        Public Sub New()

            avsAvailSummary = New CDSAvailabilitySummary
            sbsSubSummary = New CDSSubtitutionSummary

            avsAvailSummary.AvailabilityRule = CDSAvailabilityRules.Part75Standard
            ' The availability summary is attached to the substitution summary, so both wrappers'
            ' calls act on one shared object. The enhanced constructor does the same by passing it
            ' in.
            sbsSubSummary.AvailabilitySummary = avsAvailSummary
            sbsSubSummary.SubstitutionRule = CDSSubstitutionRules.StandardNOx

        End Sub
        ''' <summary>
        '''     Enhanced class methods.
        ''' </summary>
        ''' <param name="dtmCertificationDate"></param>
        ''' <param name="intMaxLoad"></param>
        '''
        '''
        Public Sub New(ByVal dtmCertificationDate As Date, Optional ByVal intMaxLoad As Integer = 10)

            avsAvailSummary = New CDSAvailabilitySummary(CDSAvailabilityRules.Part75Standard, dtmCertificationDate, True, "0.0")
            sbsSubSummary = New CDSSubtitutionSummary(CDSSubstitutionRules.StandardNOx, dtmCertificationDate, avsAvailSummary, intMaxLoad, True)

        End Sub

        ''' <summary>
        '''     Adding data Methods.
        ''' </summary>
        ''' <param name="mdaRawValues"></param>
        ''' <param name="mdaRawMPCs"></param>
        ''' <param name="mdaOpBinValues"></param>
        Public Function AddData(ByVal mdaRawValues As CDSMonitorDataArray, ByVal mdaRawMPCs As CDSMonitorDataArray, ByVal mdaOpBinValues As CDSMonitorDataArray) As Boolean
            ' The add-on variant is called with Nothing for both the max-controlled values and the
            ' add-on status.
            Return AddDataWithAddonControlStatus(mdaRawValues, mdaRawMPCs, mdaOpBinValues, Nothing, Nothing)
        End Function

        ''' <summary>
        '''     Adding data Methods.
        ''' </summary>
        ''' <param name="mdaRawValues"></param>
        ''' <param name="mdaRawMPCs"></param>
        ''' <param name="mdaOpBinValues"></param>
        ''' <param name="mdaMaxControlledValues">An MD Array which provides the maximum limit based on add-on controls.</param>
        ''' <param name="mdaAddOnControlsStatus">An MD Array which describes the add-on controls status.  valueTrue states that the add-on control is active.  Values content of True, False, and/or Nothing may be passed as a value.  Nothing is handled as a False value, with the highest or "free" value used to define the constrained value.</param>
        Public Function AddDataWithAddonControlStatus(ByVal mdaRawValues As CDSMonitorDataArray, ByVal mdaRawMPCs As CDSMonitorDataArray, ByVal mdaOpBinValues As CDSMonitorDataArray, ByVal mdaMaxControlledValues As CDSMonitorDataArray, ByVal mdaAddOnControlsStatus As CDSMonitorDataArray) As Boolean
            ' And, not AndAlso, evaluates both sides. The availability summary therefore receives
            ' the raw values even when the substitution summary rejects the data, and the result
            ' is True only if both accept.
            Return sbsSubSummary.AddDataWithAddonControlStatus(mdaRawValues, mdaRawMPCs, mdaOpBinValues, mdaMaxControlledValues, mdaAddOnControlsStatus) And avsAvailSummary.AddData(mdaRawValues)
        End Function

        ''' <summary>
        '''     Use to get or set the certification date.
        ''' </summary>
        Public Property CertificationDate() As Date
            Get
                Return sbsSubSummary.CertDate
            End Get
            Set(ByVal dtmNewCertDate As Date)
                ' Both summaries are kept on the same certification date so substitution and
                ' availability work from one date. The getter reads the substitution summary
                ' alone.
                sbsSubSummary.CertDate = dtmNewCertDate
                avsAvailSummary.CertDate = dtmNewCertDate
            End Set
        End Property

        ''' <summary>
        '''     Get earliest Data Collected host interval that will be used in the future invocation of the
        '''     Substitution Data Summary Methods (beginning date).
        ''' </summary>
        Public ReadOnly Property EarliestDataCollectedDate() As Date
            Get
                Return sbsSubSummary.EarliestDataDate
            End Get
        End Property

        ''' <summary>
        '''     Retrieve the substituted data.
        ''' </summary>
        ''' <param name="dtmStartDate"></param>
        ''' <param name="intDataCount"></param>
        ''' <param name="blnDisplayMODC10MsgToUser">Flag that signals whether we want to display the MODC10 substitution method to the user.</param>
        Public Function GetSubstitutedValues(ByVal dtmStartDate As Date, ByVal intDataCount As Integer, Optional ByVal blnDisplayMODC10MsgToUser As Boolean = True) As CDSSubstitutionDataArray
            ' The display flag is forwarded as given; the other wrappers always pass True.
            Return sbsSubSummary.GetSubstitutedValues(dtmStartDate, intDataCount, blnDisplayMODC10MsgToUser)
        End Function

        ''' <summary>
        '''     Retrieve the availibility.
        ''' </summary>
        ''' <param name="dtmStartDate"></param>
        ''' <param name="intDataCount"></param>
        Public Function GetAvailabilities(ByVal dtmStartDate As Date, ByVal intDataCount As Integer) As CDSMonitorDataArray Implements IGetAvailabilities.GetAvailabilities
            Return avsAvailSummary.GetAvailabilities(dtmStartDate, intDataCount)
        End Function

        ''' <summary>
        '''     Determine whether there is enough data currently loaded to perform substitution (data is retrived based on hourly values).
        ''' </summary>
        ''' <param name="dtmStartDate"></param>
        Public Function HasEnoughData(ByVal dtmStartDate As Date) As Boolean
            ' Both summaries must report enough data, and both are always queried because And does
            ' not short-circuit.
            Return sbsSubSummary.HasEnoughData(dtmStartDate, 1) And avsAvailSummary.HasEnoughData(dtmStartDate)
        End Function

        ''' <summary>
        '''     Determine if last raw data block is incomplete and, if so, whether it is recoverable.
        ''' </summary>
        Public ReadOnly Property LastBlockIsIncomplete() As Boolean
            Get
                Return sbsSubSummary.LastBlockIsIncomplete
            End Get
        End Property

        ''' <summary>
        '''     Get latest Data Collected host interval that will be used in the future invocation of the Substitution Data Summary Methods (ending date).
        ''' </summary>
        Public ReadOnly Property LatestDataCollectedDate() As Date
            Get
                Return sbsSubSummary.LatestDataDate
            End Get
        End Property

        ''' <summary>
        '''     Get/set property containing maximum bin value.
        ''' </summary>
        Public Property MaximumBin() As Integer
            Get
                Return sbsSubSummary.MaxBinLoad
            End Get
            Set(ByVal intNewMax As Integer)
                sbsSubSummary.MaxBinLoad = intNewMax
            End Set
        End Property

        ''' <summary>
        '''     Determine if data has been raised/lowered to last hour of data.
        ''' </summary>
        Public ReadOnly Property NeedsDataAfterLatest() As Boolean
            Get
                Return sbsSubSummary.NeedsDataAfterLatest
            End Get
        End Property

        ''' <summary>
        '''     Get property containing substitution rule used.
        ''' </summary>
        Public ReadOnly Property SubstitutionRule() As CDSDefs.CDSSubstitutionRules
            Get
                Return sbsSubSummary.SubstitutionRule
            End Get
        End Property

        ''' <summary>
        '''     Get property containing availability rule used.
        ''' </summary>
        Public ReadOnly Property AvailabilityRule() As CDSDefs.CDSAvailabilityRules
            Get
                Return avsAvailSummary.AvailabilityRule
            End Get
        End Property

        ''' <summary>
        '''     Get/set optional property containing explicit Availibilities
        ''' </summary>
        Public Property ExplicitAvailabilities() As CDSMonitorDataArray
            Get
                Return sbsSubSummary.ExplicitAvailabilities
            End Get
            Set(ByVal Value As CDSMonitorDataArray)
                ' Only the substitution summary receives explicit availabilities; the availability
                ' summary is left unchanged.
                sbsSubSummary.ExplicitAvailabilities = Value
            End Set
        End Property

    End Class

    ''' <summary>
    '''     Standard NOx substitution menthodology.
    ''' </summary>
    Public Class NOxStandardSubst
        Inherits NOxAndStackFlowStandardSubst

        ''' <summary>
        '''     Basic class methods.
        ''' </summary>
        Public Sub New()
            ' No behaviour of its own: it uses the StandardNOx rule and the Part75Standard
            ' availability rule set up by the base class.
            MyBase.New()
        End Sub
        ''' <summary>
        '''     Enhanced class methods.
        ''' </summary>
        ''' <param name="dtmCertificationDate"></param>
        ''' <param name="intMaxLoad"></param>
        '''
        '''
        Public Sub New(ByVal dtmCertificationDate As Date, Optional ByVal intMaxLoad As Integer = 10)
            MyBase.New(dtmCertificationDate, intMaxLoad)
        End Sub
    End Class

    ''' <summary>
    '''     Standard stack flow substitution menthodology.
    ''' </summary>
    Public Class StackFlowStandardSubst
        Inherits NOxAndStackFlowStandardSubst

        ''' <summary>
        '''     Basic class methods.
        ''' </summary>
        Public Sub New()
            ' Everything comes from the base class, so stack flow also runs under the StandardNOx
            ' substitution rule.
            MyBase.New()
        End Sub
        ''' <summary>
        '''     Enhanced class methods.
        ''' </summary>
        ''' <param name="dtmCertificationDate"></param>
        ''' <param name="intMaxLoad"></param>
        '''
        '''
        Public Sub New(ByVal dtmCertificationDate As Date, Optional ByVal intMaxLoad As Integer = 10)
            MyBase.New(dtmCertificationDate, intMaxLoad)
        End Sub
    End Class

    ''' <summary>
    '''     Standard SO2 substitution menthodology.
    ''' </summary>
    Public Class SO2StandardSubst
        Implements IGetAvailabilities

        ' An AvailabilitySummary object.
        Private avsAvailSummary As CDSAvailabilitySummary
        ' A SubstitutionSummary object.
        Private sbsSubSummary As CDSSubtitutionSummary

        ''' <summary>
        '''     Basic class methods.
        ''' </summary>
        Public Sub New()

            avsAvailSummary = New CDSAvailabilitySummary
            sbsSubSummary = New CDSSubtitutionSummary

            avsAvailSummary.AvailabilityRule = CDSAvailabilityRules.Part75Standard
            ' As in the NOx wrapper, one availability summary is shared with the substitution
            ' summary.
            sbsSubSummary.AvailabilitySummary = avsAvailSummary
            sbsSubSummary.SubstitutionRule = CDSSubstitutionRules.StandardSO2

        End Sub

        ''' <summary>
        '''     Enhanced class methods.
        ''' </summary>
        ''' <param name="dtmCertificationDate"></param>
        Public Sub New(ByVal dtmCertificationDate As Date)

            avsAvailSummary = New CDSAvailabilitySummary(CDSAvailabilityRules.Part75Standard, dtmCertificationDate, True, "0.0")
            ' The max load is fixed at 10, the same as the default in the other wrappers, and no
            ' MaximumBin property is offered to change it.
            sbsSubSummary = New CDSSubtitutionSummary(CDSSubstitutionRules.StandardSO2, dtmCertificationDate, avsAvailSummary, 10, True)

        End Sub

        ''' <summary>
        '''     Adding data Methods.
        ''' </summary>
        ''' <param name="mdaRawValues"></param>
        ''' <param name="mdaRawMPCs"></param>
        Public Function AddData(ByVal mdaRawValues As CDSMonitorDataArray, ByVal mdaRawMPCs As CDSMonitorDataArray) As Boolean
            ' Unlike the NOx wrapper, no op-bin values are passed. Both summaries are always fed,
            ' since And evaluates both sides, and the result is True only if both accept.
            Return sbsSubSummary.AddRawData(mdaRawValues, mdaRawMPCs) And avsAvailSummary.AddData(mdaRawValues)
        End Function

        ''' <summary>
        '''     Use to get or set the certification date.
        ''' </summary>
        Public Property CertificationDate() As Date
            Get
                Return sbsSubSummary.CertDate
            End Get
            Set(ByVal dtmNewCertDate As Date)
                sbsSubSummary.CertDate = dtmNewCertDate
                ' Both summaries are updated together so they use the same certification date.
                avsAvailSummary.CertDate = dtmNewCertDate
            End Set
        End Property

        ''' <summary>
        '''     Get earliest Data Collected host interval that will be used in the future invocation of the
        '''     Substitution Data Summary Methods (beginning date).
        ''' </summary>
        Public ReadOnly Property EarliestDataCollectedDate() As Date
            Get
                Return sbsSubSummary.EarliestDataDate
            End Get
        End Property

        ''' <summary>
        '''     Retrieve the substituted data.
        ''' </summary>
        ''' <param name="dtmStartDate"></param>
        ''' <param name="intDataCount"></param>
        Public Function GetSubstitutedValues(ByVal dtmStartDate As Date, ByVal intDataCount As Integer) As CDSSubstitutionDataArray
            ' The display flag is always passed as True here.
            Return sbsSubSummary.GetSubstitutedValues(dtmStartDate, intDataCount, True)
        End Function

        ''' <summary>
        '''     Retrieve the availibility.
        ''' </summary>
        ''' <param name="dtmStartDate"></param>
        ''' <param name="intDataCount"></param>
        Public Function GetAvailabilities(ByVal dtmStartDate As Date, ByVal intDataCount As Integer) As CDSMonitorDataArray Implements IGetAvailabilities.GetAvailabilities
            Return avsAvailSummary.GetAvailabilities(dtmStartDate, intDataCount)
        End Function

        ''' <summary>
        '''     Determine whether there is enough data currently loaded to perform substitution (data is retrived based on hourly values).
        ''' </summary>
        ''' <param name="dtmStartDate"></param>
        Public Function HasEnoughData(ByVal dtmStartDate As Date) As Boolean
            ' Both summaries must report enough data, and both are always queried.
            Return sbsSubSummary.HasEnoughData(dtmStartDate, 1) And avsAvailSummary.HasEnoughData(dtmStartDate)
        End Function

        ''' <summary>
        '''     Determine if last raw data block is incomplete and, if so, whether it is recoverable.
        ''' </summary>
        Public ReadOnly Property LastBlockIsIncomplete() As Boolean
            Get
                Return sbsSubSummary.LastBlockIsIncomplete
            End Get
        End Property

        ''' <summary>
        '''     Get latest Data Collected host interval that will be used in the future invocation of the Substitution Data Summary Methods (ending date).
        ''' </summary>
        Public ReadOnly Property LatestDataCollectedDate() As Date
            Get
                Return sbsSubSummary.LatestDataDate
            End Get
        End Property

        ''' <summary>
        '''     Determine if data has been raised/lowered to last hour of data.
        ''' </summary>
        Public ReadOnly Property NeedsDataAfterLatest() As Boolean
            Get
                Return sbsSubSummary.NeedsDataAfterLatest
            End Get
        End Property

        ''' <summary>
        '''     Get property containing substitution rule used.
        ''' </summary>
        Public ReadOnly Property SubstitutionRule() As CDSDefs.CDSSubstitutionRules
            Get
                Return sbsSubSummary.SubstitutionRule
            End Get
        End Property

        ''' <summary>
        '''     Get property containing availability rule used.
        ''' </summary>
        Public ReadOnly Property AvailabilityRule() As CDSDefs.CDSAvailabilityRules
            Get
                Return avsAvailSummary.AvailabilityRule
            End Get
        End Property

    End Class

End Namespace
