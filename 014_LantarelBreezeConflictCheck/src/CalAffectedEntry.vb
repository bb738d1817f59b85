''' <summary>
''' Members are numbered from zero in declaration order, so inserting one shifts the values of all
''' later members.
''' </summary>
Public Enum CalAffectedEntry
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
    UpscaleGasCode
    UpscaleDuplicate
    UpscaleInjTime

    UpscaleCylVendor
    UpscaleCylID
    UpscaleCylExpiration
    UpscaleCylGasType
End Enum
