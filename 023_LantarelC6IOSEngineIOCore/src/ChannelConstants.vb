' Defines two integer enumerations for channel configuration: how a channel's value is simulated
' and which alarm category and severity a channel carries. Values are grouped by hundreds or in
' blocks of four, and several names are aliases that share one value.
Imports Lantarel.C6.IOS.DataObjects

Public Enum IOSChannelSimulationType
    [Default] = 0 'Default value depends on the channel label
    StaticValue = 1 'The fixed value is determined by the value in the SIMULATEDVALUES field in the database
    ''' <summary>
    ''' Simulation kinds are banded by hundreds: 100 for waveforms, the 200s for parts of the
    ''' current date and time, and the 300s for per-measurement defaults.
    ''' </summary>
    SineWave = 100
    CurrentYYYY = 200
    CurrentMonth = 201
    CurrentDay = 202
    CurrentHour = 203
    CurrentMinute = 204
    CurrentSecond = 205
    CurrentMMSS = 206

    'These are grouped in the 300s for convenience
    Default_Watchdog = 300
    Default_VMC_PC = 301
    Default_VMC_MC = 302
    Default_VMC_NOx = 303
    Default_VMC_SO2 = 304
    Default_VMC_CO = 305
    Default_VMC_CO2 = 306
    Default_VMC_O2 = 307
    Default_VMC_Opacity = 308
    Default_VMC_MW = 309
End Enum

''' <summary>
''' Values 1-12 form three blocks of four (Cems, Status, Comm), each ordered Serious, Warning, Info,
''' LogOnly; values 13-24 repeat that layout under the Alarm0 names.
''' </summary>
Public Enum IOSChannelAlarmAttribute
    None = 0
    AlarmCemsSerious = 1
    AlarmCemsWarning = 2
    AlarmCemsInfo = 3
    AlarmCemsLogOnly = 4
    AlarmStatusSerious = 5
    AlarmStatusWarning = 6
    AlarmStatusInfo = 7
    AlarmStatusLogOnly = 8
    AlarmCommSerious = 9
    AlarmCommWarning = 10
    AlarmCommInfo = 11
    AlarmCommLogOnly = 12

    Alarm0CemsSerious = 13
    Alarm0CemsWarning = 14
    Alarm0CemsInfo = 15
    Alarm0CemsLogOnly = 16
    Alarm0StatusSerious = 17
    Alarm0StatusWarning = 18
    Alarm0StatusInfo = 19
    Alarm0StatusLogOnly = 20
    Alarm0CommSerious = 21
    Alarm0CommWarning = 22
    Alarm0CommInfo = 23
    Alarm0CommLogOnly = 24

    ''' <summary>
    ''' Numbered aliases reuse those values, e.g. Alarm6 = 6 = AlarmStatusWarning and ALARM14 = 14 =
    ''' Alarm0CemsWarning.
    ''' </summary>
    Alarm1 = AlarmCemsSerious
    Alarm2 = AlarmCemsWarning
    Alarm3 = AlarmCemsInfo
    Alarm4 = AlarmCemsLogOnly
    Alarm5 = AlarmStatusSerious
    Alarm6 = AlarmStatusWarning
    Alarm7 = AlarmStatusInfo
    Alarm8 = AlarmStatusLogOnly
    Alarm9 = AlarmCommSerious
    Alarm10 = AlarmCommWarning
    Alarm11 = AlarmCommInfo
    Alarm12 = AlarmCommLogOnly
    ALARM13 = Alarm0CemsSerious
    ALARM14 = Alarm0CemsWarning
    ALARM15 = Alarm0CemsInfo
    ALARM16 = Alarm0CemsLogOnly
    ALARM17 = Alarm0StatusSerious
    ALARM18 = Alarm0StatusWarning
    ALARM19 = Alarm0StatusInfo
    ALARM20 = Alarm0StatusLogOnly
    ALARM21 = Alarm0CommSerious
    ALARM22 = Alarm0CommWarning
    ALARM23 = Alarm0CommInfo
    ALARM24 = Alarm0CommLogOnly
    ''' <summary>
    ''' Unknown shares 0 with None, so the two cannot be told apart once stored.
    ''' </summary>
    Unknown = None
End Enum
