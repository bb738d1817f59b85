''' <summary>
''' Members are numbered from zero in declaration order, so inserting one shifts the values of all
''' later members.
''' </summary>
Public Enum CalAffectedEntry
    ''' <summary>
    ''' None is 0, the default of any CalAffectedEntry variable that has not been assigned.
    ''' </summary>
    None

    General

    ZeroFail
    ZeroCID
    ZeroOnline
    ZeroReference
    ZeroMeasured
    ZeroSpan
    ZeroDuplicate
    ZeroInjTime

    UpscaleFail
    UpscaleCID
    UpscaleOnline
    UpscaleReference
    UpscaleMeasured
    UpscaleSpan
    ''' <summary>
    ''' UpscaleGasCode has no Zero counterpart, so Zero and Upscale members are not a fixed distance
    ''' apart: ZeroSpan (7) to UpscaleSpan (16) is 9, but ZeroDuplicate (8) to UpscaleDuplicate (18)
    ''' is 10.
    ''' </summary>
    UpscaleGasCode
    UpscaleDuplicate
    UpscaleInjTime

    UpscaleCylVendor
    UpscaleCylID
    UpscaleCylExpiration
    UpscaleCylGasType
    ''' <summary>
    ''' These aliases add no new values. Analyte equals General (1), so comparisons cannot tell them
    ''' apart, and ToString may return either name.
    ''' </summary>
    Analyte = General
    USP_ID = ZeroCID
    BAD_USP_ID = UpscaleCID
    SpanValue = ZeroSpan
    DefaultHighRange = UpscaleSpan
    Pass_3_1_2 = ZeroFail
    BadPass_3_1_2 = UpscaleFail
    OnlineOffline = ZeroOnline
    BadOnlineOffline = UpscaleOnline
    ZeroMeasurement = ZeroMeasured
    ZeroTime = ZeroInjTime
    SpanMeasurement = UpscaleMeasured
    SpanReference = UpscaleReference
    SpanDuplicate = UpscaleDuplicate
    SpanTime = UpscaleInjTime
    SpanCylinderID = UpscaleCylID
    SpanCylinderVendor = UpscaleCylVendor
    SpanCylinderGasType = UpscaleCylGasType
    GasExpiration = UpscaleCylExpiration
End Enum
