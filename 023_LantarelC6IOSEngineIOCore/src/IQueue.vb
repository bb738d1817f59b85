Public Interface IQueue
    ReadOnly Property QueueName() As String
    ReadOnly Property DriverName() As String
    ReadOnly Property TargetPath() As String

    ReadOnly Property DeviceIDs() As IEnumerable(Of Integer)
    ReadOnly Property UsesASComm() As Boolean

    ReadOnly Property SupportedActionTypes() As IList(Of RequestActionType)

    Property MinimumDelayBetweenRequests() As Int32


#Region "Queue size counters"
    'Note that the general class always collects these counters, but different interface implementations can choose specific counters.
    'For example, the ASComm version of the queue can use them to optimize write queue handling.
    ReadOnly Property PendingCount() As Int32
    ''' <summary>
    ''' Completion totals are Int64 and grow until ResetCounters. PendingCount is a current level
    ''' held in Int32.
    ''' </summary>
    ReadOnly Property CompleteCountIOFailure() As Int64
#End Region

#Region "Queue size counters"
    ''' <summary>
    ''' The highest PendingCount recorded.
    ''' </summary>
    ReadOnly Property PendingCountPeak() As Int32

    ReadOnly Property CompleteCountIOSuccessCount() As Int64
    ReadOnly Property CompleteCountSimulatedCount() As Int64
    ReadOnly Property CompleteCountOtherCount() As Int64
    Sub ResetCounters()
#End Region


End Interface
