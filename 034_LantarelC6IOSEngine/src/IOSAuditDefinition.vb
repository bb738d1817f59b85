' Watches a boolean activator channel on a repeating clock interval and starts or stops an audit
' through the main AuditManager when the channel's value changes. The constructor strips an
' optional "C"/"c" prefix from the activator ID, parses it and checks that the channel exists.
' Only if every check passes does it register the interval; otherwise IsSetupOk is False, a
' warning is raised and no checks ever run. On each tick a rise in the value calls StartAudit and
' a fall calls StopAudit. IsActive records whether a start succeeded, so only audits that actually
' started are stopped.
Option Explicit On
Option Strict On
'123456789*123456789*123456789*123456789*123456789*123456789*123456789*123456789*

Imports Lantarel.C6.Clock
Imports Lantarel.C6.IOS.Engine.IOCore

''' <summary>
''' This class defines what channels need to be audited
''' and when to start and stop.
''' </summary>
Public Class IOSAuditDefinition

#Region "Private mMain As IOSMain"
    Private mMain As IOSMain
#End Region

#Region "Private mIsSetupOk As Boolean"
    ''' <summary>
    ''' Starts True and is only ever cleared, by the constructor's checks.
    ''' </summary>
    Private mIsSetupOk As Boolean = True
#End Region

#Region "Private mID As String"
    Private mID As String
#End Region

#Region "Private mName As String"
    Private mName As String
#End Region

#Region "Private mChannelListXml As String"
    Private mChannelListXml As String
#End Region

#Region "Private mActivatorChannelIDString/ID As string/int"
    Private mActivatorChannelIDString As String
    ''' <summary>
    ''' The parsed integer form of the ID. It stays 0 when the string is empty or does not parse.
    ''' </summary>
    Private mActivatorChannelID As Integer
#End Region

#Region "Private mPreviousValueOfActivatorChannel As Boolean"
    ''' <summary>
    ''' Starts False, so an activator that already reads True at the first check counts as a rise
    ''' and starts the audit.
    ''' </summary>
    Private mPreviousValueOfActivatorChannel As Boolean
#End Region

#Region "Private mIsActive As Boolean"
    ''' <summary>
    ''' Set only after AuditManager.StartAudit returns True, and cleared after StopAudit is
    ''' requested.
    ''' </summary>
    Private mIsActive As Boolean
#End Region

#Region "Private WithEvents mobjCheckActivatorChannelInterval As ClockInterval"
    ''' <summary>
    ''' Assigned only when setup succeeds, so the expiry handler can fire only for a valid activator
    ''' channel.
    ''' </summary>
    Private WithEvents mobjCheckActivatorChannelInterval As ClockInterval
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Normal constructor
    ''' </summary>
    ''' <param name="main"></param>
    ''' <param name="strID">ID (unique) of this audit definition</param>
    ''' <param name="strName">Human friendly name of this audit definition</param>
    ''' <param name="strChannelListXml">XML list of the channels to audit</param>
    ''' <remarks></remarks>
    Friend Sub New(ByVal main As IOSMain, _
                   ByVal strID As String, _
                   ByVal strName As String, _
                   ByVal activatorChannelID As String, _
                   ByVal strChannelListXml As String)
        '
        mMain = main
        mID = strID
        mName = strName
        mChannelListXml = strChannelListXml
        ' The raw string is kept for messages, and only the local copy loses its prefix; for
        ' example, "C7" parses to 7.
        mActivatorChannelIDString = activatorChannelID
        '
        ' Verify that activator channel is set up (it must be set up
        ' in the XML file)
        '
        If (String.IsNullOrEmpty(activatorChannelID)) Then
            '
            mIsSetupOk = False
            '
        Else
            '
            If (activatorChannelID.StartsWith("C") OrElse _
                activatorChannelID.StartsWith("c")) Then
                '
                activatorChannelID = activatorChannelID.Substring(1)
                '
            End If
            '
            If (Not (Integer.TryParse(activatorChannelID, _
                                      mActivatorChannelID))) Then
                '
                mIsSetupOk = False
                '
            End If
            '
        End If
        '
        ' Verify that activator channel actually exists in our iocore
        '
        If (mIsSetupOk) Then
            '
            Dim activatorChannel As IOSChannelCore = Nothing
            ' Existence is checked only here, at construction; later ticks read the channel by ID
            ' without re-checking.
            If (Not (mMain.ChannelsManager.Channels _
                        .TryGetValue(mActivatorChannelID, _
                                     activatorChannel))) Then
                '
                mIsSetupOk = False
                '
            End If
            '
        End If
        '
        If (mIsSetupOk) Then
            '
            ' Activate our periodic check of the activation channel
            '
            mobjCheckActivatorChannelInterval = _
                mMain.Intervals.AddRepeatingInterval(10, 0, 1000, _
                    WhenToFireEnum.WhenTheIntervalIsReadyToExpireNow, _
                    0, String.Format("Check I/O Audit activation channel {0}", _
                                     mActivatorChannelIDString), _
                    Nothing, _
                    EnabledEnum.IfParentInstanceIsEnabled)
            '
        End If
        '
        If (Not (mIsSetupOk)) Then
            ' One warning covers all three failures: an empty ID, an unparsable ID and an unknown
            ' channel.
            Messages.MessageRaising.RaiseMessage(Messages.SeverityLevel.Warning, "C6IOS-0332", _
                "Cannot setup audit definition; Can't find activator channel '" & _
                mActivatorChannelIDString & "'")
        End If
        '
    End Sub
#End Region

#Region "mobjCheckActivatorChannelInterval_IntervalExpired"
    ''' <summary>
    ''' A null value skips the tick and keeps the previous value, so a change is still detected at
    ''' the next readable check. The previous value is updated even when StartAudit fails, so a
    ''' failed start is not retried until the channel falls and rises again.
    ''' </summary>
    Private Sub mobjCheckActivatorChannelInterval_IntervalExpired( _
                    ByVal sender As Object, _
                    ByVal e As System.EventArgs) _
                Handles mobjCheckActivatorChannelInterval.IntervalExpired
        '
        ' Called periodically, to check the activator channel
        ' whether we need to run or stop running the associated
        ' audit.
        '
        Try
            '
            Dim activatorChannelValue As Boolean? = _
                mMain.ChannelsManager.GetChannelValueBoolean(mActivatorChannelID)
            '
            If (activatorChannelValue.HasValue) Then
                '
                Dim b As Boolean = activatorChannelValue.GetValueOrDefault()
                '
                If ( _
                        b Xor mPreviousValueOfActivatorChannel _
                    ) Then
                    '
                    ' Activator channel value has changed
                    '
                    If (b) Then
                        ' Previous False and current True: a rise, which requests a new audit.
                        StartAudit()
                    Else
                        ' Previous True and current False: a fall. StopAudit does nothing unless
                        ' an earlier start succeeded.
                        StopAudit()
                    End If
                    '
                    ' Remember the new value so we don't start/stop again
                    ' when the value has not changed 
                    '
                    mPreviousValueOfActivatorChannel = b
                    '
                End If
                '
            End If
            '
        Catch ex As Exception
            Messages.MessageRaising.RaiseMessage(Messages.SeverityLevel.Warning, _
                "C6IOS-0333", _
                "Cannot check I/O audit activator channel", ex)
        End Try
        '
    End Sub
#End Region

#Region "StartAudit"
    Private Sub StartAudit()
        '
        Try
            ' Passes the name, the ID and the channel list. mIsActive becomes True only when the
            ' call returns True.
            If (mMain.AuditManager.StartAudit(mName, mID, mChannelListXml)) Then
                '
                mIsActive = True
                '
            End If
        Catch ex As Exception
            Messages.MessageRaising.RaiseMessage(Messages.SeverityLevel.Warning, _
                "C6IOS-0334", _
                "Cannot StartAudit", ex)
        End Try
        '
    End Sub
#End Region

#Region "StopAudit"
    Private Sub StopAudit()
        Try
            If (mIsActive) Then
                ' The audit is stopped by this definition's ID. The return value is ignored, so
                ' IsActive is cleared whenever no exception occurs; an exception leaves it True.
                mMain.AuditManager.StopAudit(mID)
                '
                mIsActive = False
            End If
        Catch ex As Exception
            Messages.MessageRaising.RaiseMessage(Messages.SeverityLevel.Warning, _
                "C6IOS-0335", _
                "Cannot StopAudit", ex)
        End Try
    End Sub
#End Region

#Region "Public ReadOnly Property ID As String"
    Public ReadOnly Property ID() As String
        Get
            Return mID
        End Get
    End Property
#End Region

#Region "Public ReadOnly Property IsSetupOk As Boolean"
    ''' <summary>
    ''' Flag is set if this object succesfully initialized
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsSetupOk() As Boolean
        Get
            Return mIsSetupOk
        End Get
    End Property
#End Region

#Region "Public ReadOnly Property Name As String"
    Public ReadOnly Property Name() As String
        Get
            Return mName
        End Get
    End Property
#End Region

#Region "Public ReadOnly Property ActivatorChannelID As Integer"
    ''' <summary>
    ''' Returns 0 when the configured ID was empty or did not parse.
    ''' </summary>
    Public ReadOnly Property ActivatorChannelID() As Integer
        Get
            Return mActivatorChannelID
        End Get
    End Property
#End Region

#Region "Public ReadOnly Property IsActive As Boolean"
    Public ReadOnly Property IsActive() As Boolean
        Get
            Return mIsActive
        End Get
    End Property
#End Region

End Class
