' Two public fields hold begin and end timestamps, with no checks.
Namespace Lantarel.Common.General

    Public Class DataPointTimestamps
        Public BeginDate As DateTime
        Public EndDate As DateTime
    End Class

End Namespace
