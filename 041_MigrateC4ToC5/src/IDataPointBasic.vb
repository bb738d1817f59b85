''' <summary>
''' A minimal data point contract with a read-only start date, a nullable value and code, free text,
''' and a lock flag.
''' </summary>
Public Interface IDataPointBasic

    ReadOnly Property StartDate As Date
    Property NValue As Decimal?
    Property MC As MCEnum?
    Property XValue As String
    Property OccData As String
    Property IsLocked As Boolean

End Interface
