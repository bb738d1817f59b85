''' <summary>
''' Declares two property-only contracts for periods from FirstDateHour to LastDateHour; one adds a
''' configuration item name and override text, the other two CIDs and a unit-stack ID.
''' </summary>
Public Interface IDataImportOverridePeriod
    Property BreezeHourlyConfigItemName() As String
    Property FirstDateHour As DateTime
    Property LastDateHour As DateTime
    Property OverrideValue As String

End Interface
Public Interface ILKAnalyzerUsagePeriod
    Property FirstDateHour As DateTime
    Property LastDateHour As DateTime
    Property OriginalCID As String
    Property LikeKindCID As String
    Property UnitStackID As String

End Interface
