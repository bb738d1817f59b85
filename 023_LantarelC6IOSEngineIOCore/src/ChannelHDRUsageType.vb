Option Strict On
Option Explicit On

''' <summary>
''' A channel can be configured to use neither, either/or, or both the calculated value on the DAS or the value sent by VMC.
''' For channels whose attribute is HDR, this enumeration is based on the TRUENESSFLAG field in the CHANNELS table.
''' </summary>
''' <remarks>This is a bit-enabled enumeration.
''' Both fromCal and fromVMC will be non-zero if both CALHDR and VMCHDR
''' are specified as attributes of the channel.
'''</remarks>
<Flags()> _
Public Enum ChannelHDRUsageType
    ''' <summary>
    ''' Members combine as bits. A channel with both CALHDR and VMCHDR has value 5 (CalHDR 1 Or
    ''' VMCHDR 4).
    ''' </summary>
    None = 0    'Not an HDR channel
    CalHDR = 1  'Avg value from DAS registry
    JulianHDR = 2  'Avg value from DAS JulianHDR registry
    VMCHDR = 4  'Avg value received from VMC
End Enum
