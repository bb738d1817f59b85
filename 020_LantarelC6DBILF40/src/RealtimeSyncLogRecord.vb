''' <summary>
''' This class holds the Log record that FuseLog uses.
''' </summary>
Public Class RealtimeSyncLogRecord

    ''' <summary>This value is the the sequence number for the current Log Events. </summary>
    Public seqID As Int64
    ''' <summary>This value is the Time Stamp of this LogEntry.</summary>
    Public tStamp As String
    ''' <summary>Name of process that is logging.</summary>
    Public process As String
    ''' <summary>Id of job being performed or title of Summary display</summary>
    Public jobID As String
    ''' <summary>Id of Thread/Process Performing this Job</summary>
    Public procID As String
    Public jobTime As String
    Public timeDelta As String
    Public severity As String
    Public logEntry As String
    Public logLine As String ' Holds the current log Entry

    ''' <summary>
    ''' The debugger skips stepping into this constructor, which only copies its arguments.
    ''' </summary>
    <DebuggerStepThrough()>
    Public Sub New(
            inputTStamp As String, inputProcess As String, inputJobID As String, inputProcID As String,
            inputJobTime As String, inputTimeDelta As String, inputSeverity As String, inputlogEntry As String
    )
        ' seqID and logLine are not set here; they stay 0 and Nothing until assigned.
        Me.tStamp = inputTStamp
        Me.process = inputProcess
        Me.jobID = inputJobID
        Me.procID = inputProcID
        Me.jobTime = inputJobTime
        Me.timeDelta = inputTimeDelta
        Me.severity = inputSeverity
        Me.logEntry = inputlogEntry
    End Sub

    Public Overrides Function ToString() As String
        ' Left-aligned fixed-width columns, e.g. process "Sync" pads to 5 characters; longer
        ' values are not cut and push later columns right. severity must not be Nothing.
        Return String.Format("{0, -23}  {1, -5}  {2,-36}  {3,-40} {4,-12}   {5,-7} {6,-7} {7}", Me.tStamp, Me.process, Me.jobID, Me.procID, Me.jobTime, Me.timeDelta, Me.severity.ToUpper(), Me.logEntry)
    End Function
End Class
