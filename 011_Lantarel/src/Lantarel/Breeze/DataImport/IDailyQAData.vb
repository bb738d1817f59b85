Imports Lantarel.Breeze.XmlMonPlan

Namespace Lantarel.Breeze.DataImport

    ''' <summary>
    ''' Interface defining the Daily QA data required to process extension and certification evaluation models.
    ''' Implementing classes will be specific to a technology on a monitoring system
    ''' </summary>
    ''' <remarks>
    ''' Separate companion structures will be used to define the main Daily QA record and the
    ''' injection information that should be available for the various tests
    ''' </remarks>
    Public Interface IDailyQAData

        ReadOnly Property USPID() As String
        Property CID() As String

        ReadOnly Property AffectedPID() As Integer

        ''' <summary>
        ''' Nested in the interface, so callers refer to it as IDailyQAData.AnalyzerScaleEnum; NA is
        ''' 0 and is therefore the value of an unset property.
        ''' </summary>
        Enum AnalyzerScaleEnum
            NA = 0
            LOW = 1
            HIGH = 2
        End Enum
        ReadOnly Property ParamName() As String
        ReadOnly Property ComponentType() As ComponentTypeCodeType?
        ReadOnly Property AnalyzerScale() As AnalyzerScaleEnum
        ReadOnly Property SummaryTime() As DateTime
        ReadOnly Property RecordTime() As DateTime
        ''' <summary>
        ''' This is the only test-state flag that callers may set; IsCalibrationTest and
        ''' IsInterferenceTest are read-only.
        ''' </summary>
        Property IsTestOffline() As Boolean
        ReadOnly Property IsCalibrationTest() As Boolean
        ReadOnly Property IsInterferenceTest() As Boolean

        Enum GasLevelEnum
            NA = 0
            ZERO = 1
            MID = 2
            HIGH = 3
        End Enum
        ''' <summary>
        ''' This is the index for the per-injection properties below. Injection_GasLevel gives the
        ''' technology-specific GasLevelEnum value behind each index.
        ''' </summary>
        Enum InjectionLevelEnum
            'These are used to interact with the various levels of injection in a more general
            'way that is not driven by a specific technology's nomenclature
            NA = 0
            Zero = 1
            Upscale = 2
            InterferenceZero = Zero
            ZeroLevel = Zero
            SpanLevel = Upscale
        End Enum

        ''' <summary>
        ''' These tell whether a zero or upscale record exists behind the per-injection properties
        ''' for that level.
        ''' </summary>
        ReadOnly Property HasZeroInjectionRecord As Boolean
        ReadOnly Property HasUpscaleInjectionRecord As Boolean

        Property InstrumentSpan As Nullable(Of Decimal)

        ''' <summary>
        ''' The per-injection values are Nullable, so an absent value can be told apart from a
        ''' recorded zero.
        ''' </summary>
        Property Injection_EndTStamp(ByVal injLvl As InjectionLevelEnum) As Nullable(Of DateTime)
        Property Injection_ReferenceValue(ByVal injLvl As InjectionLevelEnum) As Nullable(Of Decimal)
        Property Injection_MeasuredValue(ByVal injLvl As InjectionLevelEnum) As Nullable(Of Decimal)

        Property Injection_CID(ByVal injLvl As InjectionLevelEnum) As String
        Property Injection_GasLevel(ByVal injLvl As InjectionLevelEnum) As GasLevelEnum
        Property Injection_AllowableDrift(ByVal injLvl As InjectionLevelEnum) As Nullable(Of Decimal)

        Property Injection_AbsoluteDrift(ByVal injLvl As InjectionLevelEnum) As Boolean

        Property Injection_FailAbove(ByVal injLvl As InjectionLevelEnum) As Boolean
        Property Injection_FailBelow(ByVal injLvl As InjectionLevelEnum) As Boolean
        Property Injection_FailOOC(ByVal injLvl As InjectionLevelEnum) As Boolean
        Property Injection_FailOOC5Day(ByVal injLvl As InjectionLevelEnum) As Boolean
        Property Injection_Manual(ByVal injLvl As InjectionLevelEnum) As Boolean
        Property Injection_FailExpired(ByVal injLvl As InjectionLevelEnum) As Boolean


        'Cylinder info
        Property Cylinder_ID(ByVal injLvl As InjectionLevelEnum) As String
        Property Cylinder_VendorID(ByVal injLvl As InjectionLevelEnum) As String
        Property Cylinder_GasTypeCode(ByVal injLvl As InjectionLevelEnum) As String
        Property Cylinder_Expiration(ByVal injLvl As InjectionLevelEnum) As Nullable(Of DateTime)

    End Interface

End Namespace
