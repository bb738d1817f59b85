Imports System.Xml
Imports Lantarel.C6.Messages
Imports Lantarel.C6.Clock
Imports Lantarel.C6.DBIL
Imports Lantarel.C6.IOS.Engine.IOCore
Imports System.IO


''' <summary>
''' -----------------------------------------------------------------------------
''' Project	 : Lantarel.C6.IOS.Engine
''' Class	 : IOSAuditManager
''' 
''' Provides the API for managing I/O Audit Groups and for managing the execution
''' of audits.
''' 
''' To add capabilities to this class, see IOSActiveAudit.vb
''' </summary>
Public Class IOSAuditManager

    ' -------------------------------------------------------------------------
    '               P R I V A T E   P R O P E R T I E S   A N D   M E T H O D S
    ' -------------------------------------------------------------------------

    Private mMain As IOSMain

    ''' <summary>
    ''' <pre>
    ''' Key: Guid
    ''' Val: IOSActiveAudit object
    ''' </pre>
    ''' </summary>
    Private mActiveAudits As IDictionary(Of Guid, IOSActiveAudit)

    ''' <summary>
    ''' <pre>
    ''' Key: Complex code <see cref="IOSAuditDefinition.ID"/> (format/definition could change)
    ''' Val: IOSAuditDefinition object
    ''' </pre>
    ''' </summary>
    ''' <remarks>
    ''' <para>Future version might support looking up audit definition by the CurrentIO record's ElementComplexCode;
    ''' current version does not support this.</para>
    ''' </remarks>
    Private mAuditDefs As IDictionary(Of String, IOSAuditDefinition)

    ''' <summary>
    ''' The exact contents of the XML blob that was used to build mAuditDefs.
    ''' </summary>
    ''' <remarks>
    ''' This is used to determine if we need to re-read the audit definitions.
    ''' </remarks>
    Private mAuditDefinitionsXml As String

    ''' <summary>Interval: read audit definitions (startup)</summary>
    Private WithEvents mReadAuditDefinitionsStartupInterval As ClockInterval
    ''' <summary>Interval: read audit definitions (every X minutes)</summary>
    Private WithEvents mReadAuditDefinitionsHourlyInterval As ClockInterval


    Friend Sub New(ByVal main As IOSMain)
        mMain = main
        mActiveAudits = New Dictionary(Of Guid, IOSActiveAudit)
        mAuditDefs = New Dictionary(Of String, IOSAuditDefinition)

        ' Runs once, 30 seconds after construction; its handler releases it after the first
        ' read.
        mReadAuditDefinitionsStartupInterval = mMain.Intervals.AddRunOnceInterval(ZZDateMethods.NowLocal.AddSeconds(30) _
                                                                , "Read I/O Audit definitions (startup)" _
                                                                , Nothing, 2000 _
                                                                , EnabledEnum.Enabled)

        ' Repeats every 3600 seconds, i.e. once an hour.
        mReadAuditDefinitionsHourlyInterval = mMain.Intervals.AddRepeatingInterval(3600 _
                                                , clngReadAuditDefinitionsOffset _
                                                , 1000 _
                                                , WhenToFireEnum.AsSoonAsPossible _
                                                , 0 _
                                                , "Read I/O Audit definitions" _
                                                , Nothing _
                                                , EnabledEnum.Enabled)
    End Sub

    Friend Sub Teardown()
        ' Audits are stopped while mMain is still set, because stopping them refreshes fast
        ' read through mMain.ChannelsManager.
        StopAllAudits()

        ' The startup interval may already have been released by its own handler after firing.
        If mReadAuditDefinitionsStartupInterval IsNot Nothing Then
            mReadAuditDefinitionsStartupInterval.MarkAsNotNeeded()
            mReadAuditDefinitionsStartupInterval = Nothing
        End If

        If mReadAuditDefinitionsHourlyInterval IsNot Nothing Then
            mReadAuditDefinitionsHourlyInterval.MarkAsNotNeeded()
            mReadAuditDefinitionsHourlyInterval = Nothing
        End If

        mMain = Nothing
    End Sub


    ' -------------------------------------------------------------------------
    '               P U B L I C   A U D I T   M E T H O D S
    ' -------------------------------------------------------------------------

    Public Function StartAudit(ByVal auditDescription As String _
                            , ByVal callerSourceID As String _
                            , ByVal channelListXml As String) As Boolean
        ' A duplicate is detected only when both the caller ID and the channel list XML match
        ' exactly, so one caller may run several audits with different channel lists. This is
        ' why StopAudit removes every audit of a caller.
        Try
            ' Prevent starting 2 (or more) audits with the same "name" whose
            ' channel lists are identical.
            Dim canStart As Boolean = True
            For Each oneAudit As IOSActiveAudit In mActiveAudits.Values
                If oneAudit.CallerSourceID = callerSourceID Then
                    If oneAudit.ChannelListXml = channelListXml Then

                        RaiseMessage(SeverityLevel.Error _
                                     , "C6IOS-0336", String.Format("I/O audit '{0}' is already active; cannot start it again", callerSourceID))
                        canStart = False
                        Exit For
                    End If
                End If
            Next
            If canStart Then
                ' OK to start audit.
                Dim newAudit As New IOSActiveAudit(mMain, auditDescription, callerSourceID, channelListXml)
                canStart = newAudit.StartAudit()
                If canStart Then
                    ' SA looks ok. Add to collection.
                    mActiveAudits.Add(newAudit.AuditGroupID.GetValueOrDefault(), newAudit)
                    EnableFastReadForActiveAudits()
                Else
                    ' Problem starting audit.
                End If
            Else
                ' SA is already running
                canStart = False
            End If
            Return canStart
        Catch ex As Exception
            ' Real error (bug)
            RaiseMessage(SeverityLevel.Error, "C6IOS-0337", "Cannot StartAudit", ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Stops every audit registered under this caller ID, compared ordinally, so case matters.
    ''' Returns False only when none matched.
    ''' </summary>
    Public Function StopAudit(ByVal callerSourceID As String) As Boolean
        Try
            ' Get rid of possible duplicates (there shouldn't be more than
            ' a few copies at most...but maybe we got lucky last time and
            ' now have a bunch.
            Dim stopMeCount As Integer
            Dim keepGoing As Boolean
            ' The scan restarts after each removal because removing from mActiveAudits while
            ' enumerating its Values would invalidate the enumerator. The loop ends on the
            ' first pass that finds no match.
            Do
                keepGoing = False
                Dim stopMe As IOSActiveAudit = Nothing
                ' Find an SA to stop.
                For Each oneAudit As IOSActiveAudit In mActiveAudits.Values
                    If String.CompareOrdinal(callerSourceID, oneAudit.CallerSourceID) = 0 Then
                        stopMe = oneAudit
                        Exit For
                    End If
                Next

                If stopMe IsNot Nothing Then
                    keepGoing = True
                    stopMeCount += 1
                    ' Dispose manager's resources and remove from collection.
                    stopMe.StopAudit()
                    stopMe.Dispose()
                    mActiveAudits.Remove(stopMe.AuditGroupID.GetValueOrDefault())
                End If
            Loop While keepGoing

            ' With no match, fast read is left unchanged.
            If stopMeCount = 0 Then
                ' No SAs match ID. Is this an error?
                RaiseMessage(SeverityLevel.Error, "C6IOS-0338", String.Format("'{0}' is not an active audit. Cannot stop audit.", callerSourceID))
                Return False
            Else
                RaiseMessage(SeverityLevel.Error, "C6IOS-0339", String.Format("Stopped {0} active audit(s) for '{1}'", stopMeCount, callerSourceID))
                EnableFastReadForActiveAudits()
            End If
            Return True
        Catch ex As Exception
            ' Real error (bug)
            RaiseMessage(SeverityLevel.Error, "C6IOS-0340", "Cannot stop audit", ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Stops the single audit whose group ID matches the given GUID text. Fast read is
    ''' refreshed even when nothing was stopped.
    ''' </summary>
    Public Function StopAudit2(ByVal auditGroupGuid As String) As Boolean
        Try
            Dim result As Boolean = True
            Dim stopMe As IOSActiveAudit = Nothing
            ' Find an SA to stop.
            Dim groupIdGuid As Guid
            Try
                ' A Nothing or malformed string throws here; it is caught and then reported
                ' below as "not an active audit".
                groupIdGuid = New Guid(auditGroupGuid)
            Catch ex As Exception
                result = False
                ' parse error will be handled below
            End Try

            If result Then
                ' Can parse Guid
                For Each oneAudit As IOSActiveAudit In mActiveAudits.Values
                    ' AuditGroupID is nullable; for an audit without an ID the comparison
                    ' yields Nothing, which If treats as False, so such an audit never
                    ' matches.
                    If oneAudit.AuditGroupID = groupIdGuid Then
                        stopMe = oneAudit
                        Exit For
                    End If
                Next
            End If

            If stopMe IsNot Nothing Then
                ' Dispose manager's resources and remove from collection.
                stopMe.StopAudit()
                stopMe.Dispose()
                mActiveAudits.Remove(stopMe.AuditGroupID.GetValueOrDefault())
            Else
                ' No SAs match ID. Is this an error?
                RaiseMessage(SeverityLevel.Error, "C6IOS-0341", String.Format("'{0}' is not an active audit. Cannot stop audit.", auditGroupGuid))
                result = False
            End If
            EnableFastReadForActiveAudits()
            Return result
        Catch ex As Exception
            ' Real error (bug)
            RaiseMessage(SeverityLevel.Error, "C6IOS-0342", "Cannot stop audit", ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Items cannot be removed inside the For Each, so the collection is cleared once after the
    ''' loop. An exception from one audit ends the loop there and skips both the Clear and the
    ''' fast read refresh.
    ''' </summary>
    Public Sub StopAllAudits()
        Try
            For Each oneAudit As IOSActiveAudit In mActiveAudits.Values
                oneAudit.StopAudit()
                oneAudit.Dispose()
            Next
            mActiveAudits.Clear()
            EnableFastReadForActiveAudits()
        Catch ex As Exception
            RaiseMessage(SeverityLevel.Critical, "C6IOS-0343", "Cannot StopAllAudits", ex)
        End Try
    End Sub

    ''' <summary>
    ''' All fast read is switched off first, then switched back on for every audit still active.
    ''' Stopping one audit therefore never turns off fast read for a channel group that another
    ''' active audit also uses. This is called after every change to mActiveAudits.
    ''' </summary>
    Private Sub EnableFastReadForActiveAudits()
        Try
            mMain.ChannelsManager.DisableFastReadForAllGroups()

            For Each oneAudit As IOSActiveAudit In mActiveAudits.Values
                oneAudit.EnableFastReadForAssociatedChannelGroups()
            Next
        Catch ex As Exception
            RaiseMessage(SeverityLevel.Critical, "C6IOS-0344", "Cannot EnableFastReadForActiveAudits", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns one ActiveAudit element per active audit, with no enclosing root element. No
    ''' active audits give an empty string, and any exception gives Nothing.
    ''' </summary>
    Friend Function GetXmlForUpdatingActiveAuditStatusCurrentIORecord() As String
        Try
            If mActiveAudits Is Nothing Then
                Return String.Empty
            Else
                ' Return 
                '<ActiveAudit id="3DA4DD3E-F9A0-4f2e-B246-0079F157E398" desc="test" callerID="123" startTime="2009-08-01 12:34:56"/>
                '<ActiveAudit id="3DA4DD3E-F9A0-4f2e-B246-0079F157E398" desc="test" callerID="123" startTime="2009-08-01 12:34:56"/>
                '
                Dim ms As New MemoryStream
                Dim sw As New StreamWriter(ms)
                Dim xmlWriter As New XmlTextWriter(sw)
                For Each activeAudit As IOSActiveAudit In mActiveAudits.Values
                    xmlWriter.WriteStartElement("ActiveAudit")
                    xmlWriter.WriteAttributeString("id", activeAudit.AuditGroupID.ToString)
                    xmlWriter.WriteAttributeString("desc", activeAudit.Description)
                    xmlWriter.WriteAttributeString("callerID", activeAudit.CallerSourceID)
                    ' HH gives a 24-hour clock, so an audit started at 1 PM shows hour 13.
                    xmlWriter.WriteAttributeString("startTime", Format(activeAudit.StartTime, "yyyy-MM-dd HH:mm:ss"))
                    xmlWriter.WriteEndElement()
                Next
                ' The StreamWriter buffers its text; flushing pushes it into the MemoryStream,
                ' and rewinding to 0 lets the reader see it from the start.
                sw.Flush()
                ms.Position = 0
                Return (New StreamReader(ms)).ReadToEnd
            End If
        Catch ex As Exception
            RaiseMessage(SeverityLevel.Error, "C6IOS-0345", "Cannot build active audit status XML", ex)
            Return Nothing
        End Try
    End Function

    ' -------------------------------------------------------------------------
    '               A U D I T   D E F I N I T I O N S 
    ' -------------------------------------------------------------------------

    Friend Sub ReadAuditDefinitions()
        Try
            ' Read 1 and only 1 current IO record "DR.IOAuditDefinitions",
            ' and for each <IOAuditDef> create an instance of IOSAuditDefinition
            ' which we'll keep in a list.
            Dim cioList As IList(Of RealtimeCurrentIO)
            cioList = mMain.DBIL.CedarDBRealtime.GetCurrentIORecords3(mMain.SiteID, Date.MinValue, "DR.IOAuditDefinitions", False)
            ' No record leaves the current definitions untouched; with several records only
            ' the first is used.
            If cioList.Count = 0 Then
                Return
            ElseIf cioList.Count <> 1 Then
                RaiseMessage(SeverityLevel.Error, "C6IOS-0346" _
                             , String.Format("Found {0} '{1}' CurrentIO records, but only 1 was expected; additional records will be ignored" _
                             , cioList.Count, "DR.IOAuditDefinitions"))
            End If

            Dim cioRec As RealtimeCurrentIO = cioList(0)
            Dim newAuditDefinitionXml As String = cioRec.XValue
            cioRec = Nothing
            cioList = Nothing

            If String.IsNullOrEmpty(newAuditDefinitionXml) Then Return
            ' The comparison ignores case, so an edit that only changes letter case counts as
            ' no change.
            If String.Compare(newAuditDefinitionXml, mAuditDefinitionsXml, True) = 0 Then
                ' No change
                Return
            End If
            mAuditDefinitionsXml = newAuditDefinitionXml

            ' The old definitions are dropped before the new XML is parsed. A parse failure,
            ' or a record with no IOAuditDef elements, therefore leaves no definitions loaded
            ' rather than the previous set.
            If mAuditDefs.Count <> 0 Then
                mAuditDefs.Clear()
            End If

            Dim xmlDoc As XmlDocument = ZZXmlMethods.GetXmlDocumentFromFragment(newAuditDefinitionXml, "root")
            If xmlDoc Is Nothing Then
                ' Only the first 50 characters of the XML go into the message.
                RaiseMessage(SeverityLevel.Error, "C6IOS-0347", "Can't parse audit definition XML." _
                             , ZZStringMethods.ExtractFirstFewCharsFromStringAndAddEllipsis(newAuditDefinitionXml, 50))
                Return
            End If
            ' This selects IOAuditDef elements that are direct children of the document
            ' element, whatever that element is named.
            Dim auditDefNodeList As XmlNodeList = xmlDoc.SelectNodes("/*/IOAuditDef")
            If auditDefNodeList Is Nothing OrElse auditDefNodeList.Count = 0 Then
                Return
            End If

            Dim auditDefNode As XmlNode
            Dim anId As String
            Dim aName As String
            Dim anActivatorChannel As String
            Dim channelsXml As String
            For Each auditDefNode In auditDefNodeList
                anId = Nothing
                aName = Nothing
                anActivatorChannel = Nothing
                ' This is reset for each definition because it is appended to below; without
                ' the reset each definition would also carry the channels of all earlier ones.
                channelsXml = String.Empty

                anId = auditDefNode.GetAttributeAsStringOrNothing("id")
                aName = auditDefNode.GetAttributeAsStringOrNothing("name")
                anActivatorChannel = auditDefNode.GetAttributeAsStringOrNothing("activatorChannel")
                ' Build a single XML string that that includes all the <IOChannel.../>
                ' elements.
                Dim channelNodeList As XmlNodeList
                channelNodeList = auditDefNode.SelectNodes("IOChannel")
                For Each channelNode As XmlNode In channelNodeList
                    ' Only direct IOChannel children are taken, concatenated without a
                    ' wrapper; two channels give "<IOChannel .../><IOChannel .../>".
                    channelsXml &= channelNode.OuterXml
                Next

                ' Done reading XML. Construct and configure object; if OK, add to manager's list.
                Dim auditDef As New IOSAuditDefinition(mMain, anId, aName, anActivatorChannel, channelsXml)
                If auditDef.IsSetupOk Then
                    ' Add throws if two definitions share an ID; the outer Catch then logs it,
                    ' and the remaining definitions in the record are not loaded.
                    mAuditDefs.Add(auditDef.ID, auditDef)
                Else
                    RaiseMessage(SeverityLevel.Error, "C6IOS-0348", String.Format("Cannot add I/O Audit definition '{0}'", anId))
                End If
            Next

        Catch ex As Exception
            RaiseMessage(SeverityLevel.Error, "C6IOS-0349", "Cannot ReadAuditDefinitions", ex)
        End Try
    End Sub

    Private Sub mReadAuditDefinitionsHourlyInterval_IntervalExpired(sender As Object, e As EventArgs) Handles mReadAuditDefinitionsHourlyInterval.IntervalExpired
        ReadAuditDefinitions()
    End Sub

    Private Sub mReadAuditDefinitionsStartupInterval_IntervalExpired(ByVal sender As Object, ByVal e As System.EventArgs) Handles mReadAuditDefinitionsStartupInterval.IntervalExpired
        ReadAuditDefinitions()
        ' The run-once interval is released after its single read so it is not kept
        ' registered.
        If mReadAuditDefinitionsStartupInterval IsNot Nothing Then
            mReadAuditDefinitionsStartupInterval.MarkAsNotNeeded()
            mReadAuditDefinitionsStartupInterval = Nothing
        End If
    End Sub

End Class
