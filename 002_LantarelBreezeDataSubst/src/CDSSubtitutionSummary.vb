Option Strict On
Option Explicit On

Partial Public Class CDSSubtitutionSummary
    Inherits Object


    Private Const CoFiredFuel As Integer = -99

    '-----------------------------------------
    '   Substitution Object Properties
    '-----------------------------------------
    Private _intSubRule As CDSDefs.CDSSubstitutionRules '  The chosen substitution rule
    Private _dtmCertDate As Date              '   Date of Certification linked to the analysis

    '-----------------------------------------
    '   Availability Data Property
    '-----------------------------------------
    Private _avsAvailSummary As CDSAvailabilitySummary    '   Property to access the summary availability object 
    Private _mdaAvail As CDSMonitorDataArray            '   Data array used to store the Explicit Availabilities for each date.
    Private _blnUseHourlyAvail As Boolean               '   Whether to hourly values or represent during the average down all hours of the day when unavail occurs.

    '-----------------------------------------
    '   Data Properties
    '-----------------------------------------
    Private _mdaRawData As CDSMonitorDataArray          '   Property to the period of un-substituted data
    Private _mdaLoadData As CDSMonitorDataArray         '   Property to store the load bin data
    Private _intMaxBinLoad As Integer                   '   The number of flow bins to use, if not all vaues are passed.

    '-----------------------------------------
    '   Fuel Data Properties
    '-----------------------------------------
    Private _mdaaFuelData() As CDSMonitorDataArray      '   Property to the period of un-substituted data broken down by fuels
    Private _mdaaFuelMaxes() As CDSMonitorDataArray     '   Property to the fuel max data specified by fuels
    Private _intDefinedFuelCount As Integer
    Private _mdaMaxControlledValues As CDSMonitorDataArray
    Private _mdaAddOnControlsStatus As CDSMonitorDataArray    '  Stores the lookback status for the input AddOn Control data

    '-----------------------------------------
    '   Data Status Block Properties
    '-----------------------------------------
    Private _sbaStatusBlocks() As CDSStatusBlockData    '   Tracks the periods of continuous masked data

    '-----------------------------------------
    '   Data to Average Containers
    '-----------------------------------------
    Private _dblaDataToAverage()()() As Double          '   Object that stores the data from the chosen fuels for each parameter and flow bin during the look back. 
    Private _intaDataToAvgCount()() As Integer          '   Object that stores the number of data points for each fuel and loadbin averaging

    '-----------------------------------------
    '   Hourly Substitution Data Containers
    '-----------------------------------------
    Private _dblaSubstitutedValues()() As Double        '   Object that stores the data from the chosen fuels for each parameter and flow bin during the look back. 
    Private _intaSubstitutedMODs()() As CDSDefs.CDSReplaceTags        '   Object that stores the overal lookback length and number of fuels averaged over the period (Note a maximum of 9 fuels)

    '-----------------------------------------
    '   Temporary variables
    '-----------------------------------------
    Private _mdHourBeforeAfterAvg As CDSMonitorData     '   Temporary holder of the calculated hour before - after average
    Private _dblaInitialSubValues()() As Double '   Object that stores the data from the chosen fuels for each parameter and flow bin during the look back. 
    Private _intaInitialSubMODs()() As CDSDefs.CDSReplaceTags        '   Object that stores the overal lookback length and number of fuels averaged over the period (Note a maximum of 9 fuels)

    ''' <summary>
    ''' The parameterless constructor never assigns the certification date, so CertDate stays at
    ''' the Date default (midnight, 1 January 0001) until Setup or the CertDate property sets
    ''' it. The fuel arrays, status blocks and averaging arrays also stay Nothing here.
    ''' </summary>
    Public Sub New()
        _intSubRule = CDSDefs.CDSSubstitutionRules.StandardNOx
        _avsAvailSummary = Nothing
        _mdaAvail = Nothing
        _blnUseHourlyAvail = True
        _mdaRawData = Nothing
        _mdaLoadData = Nothing
        _mdHourBeforeAfterAvg = New CDSMonitorData
        _intDefinedFuelCount = 0
        _intMaxBinLoad = 10
        _mdaMaxControlledValues = Nothing
        _mdaAddOnControlsStatus = Nothing
    End Sub


    ''' <summary>
    ''' This delegates to Setup so both construction paths reach the same state. The default of
    ''' 10 load bins matches the parameterless constructor.
    ''' </summary>
    Public Sub New(ByVal intSubstitutionrule As CDSDefs.CDSSubstitutionRules, ByVal dtmCertificationDate As Date, ByVal avsAvailabilityObj As CDSAvailabilitySummary, Optional ByVal intMaxLoad As Integer = 10, Optional ByVal blnUseHourlyAvailability As Boolean = True)
        Call Setup(intSubstitutionrule, dtmCertificationDate, avsAvailabilityObj, intMaxLoad, blnUseHourlyAvailability)
    End Sub


    ''' <summary>
    ''' Setup can be called again to reuse the object. It clears the raw, load, availability and
    ''' AddOn control status arrays, but leaves the fuel data, fuel maxes, max controlled
    ''' values, status blocks and the averaging and substitution arrays as they were.
    ''' </summary>
    Public Sub Setup(ByVal intSubstitutionrule As CDSDefs.CDSSubstitutionRules, ByVal dtmCertificationDate As Date, ByVal avsAvailabilityObj As CDSAvailabilitySummary, Optional ByVal intMaxLoad As Integer = 10, Optional ByVal blnUseHourlyAvailabilities As Boolean = True)

        _intSubRule = intSubstitutionrule    'Set the substitution data rule
        _avsAvailSummary = avsAvailabilityObj           'Set the default availability file... if needed
        ' The explicit hourly availabilities start as Nothing and are supplied later through
        ' ExplicitAvailabilities. The summary object above is kept as the fallback source.
        _mdaAvail = Nothing                 'Used to hold the availabilities needed for the hourly substitutions

        _blnUseHourlyAvail = blnUseHourlyAvailabilities

        _mdaRawData = Nothing               'Used to hold the raw data from the monitor
        _mdaLoadData = Nothing              'Holder for the load data if needed

        ' A fresh holder is created rather than kept, so averages from an earlier run do not
        ' carry into the next setup. It is never Nothing after construction.
        _mdHourBeforeAfterAvg = New CDSMonitorData  'Holds the average substituted value per hour 

        _intDefinedFuelCount = 0            'Total Number of fuels used from the multi fuel insert
        _mdaMaxControlledValues = Nothing
        _mdaAddOnControlsStatus = Nothing   'Stores the status of the AddOn Control data

        ' The value is stored without a range check, so zero or negative bin counts are
        ' accepted here.
        _intMaxBinLoad = intMaxLoad         'Hold the max number of load bins to use for this options data

        _dtmCertDate = dtmCertificationDate 'assign the Certification date for later use

    End Sub

    Public Property SubstitutionRule() As CDSDefs.CDSSubstitutionRules
        Get                                 'Stores or assigns the analysis substitution rule
            Return _intSubRule
        End Get
        Set(ByVal Value As CDSDefs.CDSSubstitutionRules)
            _intSubRule = Value
        End Set
    End Property

    Public Property CertDate() As Date
        Get
            Return _dtmCertDate             'Stores or assigns the certification date
        End Get
        Set(ByVal Value As Date)
            _dtmCertDate = Value
        End Set
    End Property

    Public Property MaxBinLoad() As Integer
        Get
            Return _intMaxBinLoad             'Stores the maximum number of load bins to calculate.
        End Get
        Set(ByVal Value As Integer)
            ' As in Setup, the new value is not range checked.
            _intMaxBinLoad = Value
        End Set
    End Property
    Public Property AvailabilitySummary() As CDSAvailabilitySummary
        Get                                 'Stores or assigns the summary availability Object
            Return _avsAvailSummary
        End Get
        Set(ByVal Value As CDSAvailabilitySummary)
            _avsAvailSummary = Value
        End Set
    End Property

    ''' <summary>
    ''' This returns Nothing after construction or Setup until a caller assigns the array.
    ''' </summary>
    Public Property ExplicitAvailabilities() As CDSMonitorDataArray
        Get                                 'Retreives the Explicit Availability Monitor Data array
            Return _mdaAvail
        End Get
        Set(ByVal Value As CDSMonitorDataArray)
            _mdaAvail = Value
        End Set
    End Property

    ''' <summary>
    ''' True keeps the availability of each hour. False spreads an unavailable period over all
    ''' hours of that day.
    ''' </summary>
    Public Property UseHourlyAvailabilities() As Boolean
        Get                                 'Stores the boolean value of whether to use hourly availabilities or average them.
            Return _blnUseHourlyAvail
        End Get
        Set(ByVal Value As Boolean)
            _blnUseHourlyAvail = Value
        End Set
    End Property

    Public ReadOnly Property EarliestDataDate() As Date
        Get
            If UseRawDataSetup() Then
                Return _mdaRawData.StartTime
            Else
                ' When UseRawDataSetup() is False, the first fuel array supplies the date, so
                ' _mdaaFuelData must already hold at least one element. Neither constructor
                ' nor Setup fills it, so reading this before the fuel data is loaded throws.
                Return _mdaaFuelData(0).StartTime
            End If
        End Get
    End Property

    Public ReadOnly Property LatestDataDate() As Date
        Get
            If UseRawDataSetup() Then
                Return _mdaRawData.EndTime
            Else
                ' This carries the same precondition as EarliestDataDate: without raw data in
                ' use, _mdaaFuelData(0) must exist.
                Return _mdaaFuelData(0).EndTime
            End If
        End Get
    End Property


End Class
