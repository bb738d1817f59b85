' Runs one periodic audit of a set of IO channels. StartAudit parses the channel-list XML into one
' inner manager per channel group, then inserts a group record into the short-term database
' describing the audit. Each manager then handles its group's ReadComplete events and writes one
' data point holding the current values of its audited channels. Data points are written only
' after StartAudit has stored an AuditGroupID, so StartAudit must run first. StopAudit, which
' Dispose also calls, disposes every manager; that releases each manager's group reference and so
' ends its event handling.
Option Explicit On
Option Strict On
'123456789*123456789*123456789*123456789*123456789*123456789*123456789*123456789*

Imports System.Text
Imports System.Xml
Imports Lantarel.C6.IOS.Engine.IOCore
Imports Lantarel.C6.Messages

''' <summary>
''' This class represents a single active audit. This means
''' reading of a group of channels, periodically.
''' </summary>
Public Class IOSActiveAudit
    Implements IDisposable

#Region "Private mMain As IOSMain"
    ''' <summary>
    ''' Supplies the channel manager, the database layer and the site ID that the parsing, insert
    ''' and data-point steps all use.
    ''' </summary>
    Private WithEvents mMain As IOSMain
#End Region

#Region "Private mAuditDescription As String"
    ''' <summary>
    ''' One-liner describing caller's intent to audit the IO
    ''' </summary>
    ''' <remarks></remarks>
    Private mAuditDescription As String
#End Region

#Region "Private mCallerSourceID As String"
    ''' <summary>
    ''' Indicates the caller of StartAuditXml
    ''' </summary>
    ''' <remarks></remarks>
    Private mCallerSourceID As String
#End Region

#Region "Private mdtmStartTime As DateTime"
    ''' <summary>
    ''' Time when audit started
    ''' </summary>
    ''' <remarks></remarks>
    Private mdtmStartTime As DateTime
#End Region

#Region "Private mAuditGroupGuid As Guid?"
    ''' <summary>
    ''' Guid indicating the IO audit group (XML description)
    ''' in the database
    ''' </summary>
    ''' <remarks></remarks>
    Private mAuditGroupGuid As Guid?
#End Region

#Region "Private mChannelGroupAuditManagers"
    ''' <summary>
    ''' Keyed by channel group ID, with one manager per group that holds only the audited channels
    ''' of that group. ProcessChannelList fills it and StopAudit empties it.
    ''' </summary>
    Private mChannelGroupAuditManagers As Dictionary(Of String, AuditManangerOneChannelGroup)
#End Region

#Region "Private mChannelListXml As String"
    ''' <summary>
    ''' Expected to contain IOChannel elements whose id attribute is a channel number, optionally
    ''' prefixed "C" or "c". It is parsed only when StartAudit runs.
    ''' </summary>
    Private mChannelListXml As String
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Only stores the arguments: no parsing, group lookup or database work happens until
    ''' StartAudit.
    ''' </summary>
    Friend Sub New(ByVal main As IOSMain, _
                   ByVal strAuditDescription As String, _
                   ByVal strCallerSourceID As String, _
                   ByVal channelListXml As String)
        '
        mMain = main
        '
        mAuditDescription = strAuditDescription
        mCallerSourceID = strCallerSourceID
        mChannelListXml = channelListXml
        '
        mChannelGroupAuditManagers = New Dictionary(Of String, AuditManangerOneChannelGroup)
        '
    End Sub
#End Region

#Region "Public ReadOnly Property Description As String"
    Public ReadOnly Property Description() As String
        Get
            Return mAuditDescription
        End Get
    End Property
#End Region

#Region "Friend ReadOnly Property Main As IOSMain"
    Friend ReadOnly Property Main() As IOSMain
        Get
            Return mMain
        End Get
    End Property
#End Region

#Region "Public ReadOnly Property CallerSourceID As String"
    Public ReadOnly Property CallerSourceID() As String
        Get
            Return mCallerSourceID
        End Get
    End Property
#End Region

#Region "Public ReadOnly Property ChannelListXml As String"
    Public ReadOnly Property ChannelListXml() As String
    Get
      Return mChannelListXml
    End Get
    End Property
#End Region

#Region "AuditGroupID"
    ''' <summary>
    ''' AuditGroupID assigned by the database
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property AuditGroupID() As System.Nullable(Of System.Guid)
        Get
            ' Stays null until the insert in StartAudit returns a Guid. The ReadComplete handler
            ' returns early while it is null, so no data points are written before then. StopAudit
            ' does not reset it.
            Return mAuditGroupGuid
        End Get
    End Property
#End Region

#Region "Public StartTime As DateTime"
    Public ReadOnly Property StartTime() As DateTime
        Get
            ' Holds DateTime's default value until StartAudit succeeds.
            Return mdtmStartTime
        End Get
    End Property
#End Region

#Region "Friend Function StartAudit() As Boolean"
    ''' <summary>
    ''' Returns true if success
    ''' </summary>
    Friend Function StartAudit() As Boolean
        '
        Try
            '
            MessageRaising.RaiseMessage(Messages.SeverityLevel.Info, _
                "C6IOS-0320", _
                String.Format("Starting IO Audit... (Desc='{0}'; SourceID='{1}')", _
                              mAuditDescription, mCallerSourceID))
            '
            If (ProcessChannelList(mChannelListXml)) Then
                '
                ' Create a new record in the DB, indicating that we start this audit
                '
                Dim strIOAuditGroupXml As String = GetIOAuditGroupInfoXml()
                '
                mAuditGroupGuid = _
                    mMain.DBIL.CedarDBDataShortTerm.InsertNewIOAuditGroup( _
                        mMain.SiteID, ZZDateMethods.NowLocal, strIOAuditGroupXml)
                '
                If (mAuditGroupGuid.HasValue) Then
                    '
                    ' Success for audit creation in DB
                    '
                    mdtmStartTime = ZZDateMethods.NowLocal() ' Record audit start time
                    '
                    MessageRaising.RaiseMessage(Messages.SeverityLevel.Info, _
                        "C6IOS-0321", _
                        String.Format("Started IO Audit (Desc='{0}'; AuditGroupID={1})", _
                                      mAuditDescription, _
                                      mAuditGroupGuid))
                    '
                    Return True
                    '
                End If
                '
            End If
            '
        Catch ex As Exception
            ' Any exception from parsing, building the group XML or the database insert ends here
            ' with False. StartAudit also returns False when ProcessChannelList fails or the
            ' insert returns no Guid. ProcessChannelList returns True even when every channel was
            ' skipped, so an audit can start with no managers and an info XML that lists no
            ' channels.
            MessageRaising.RaiseMessage(Messages.SeverityLevel.Error, _
                "C6IOS-0322", _
                "Cannot start IO audit", ex)
            Return False
        End Try
        '
        Return False
    End Function
#End Region

#Region "GetIOAuditGroupInfoXml"
    ''' <summary>
    ''' Builds the AuditInfo text stored with the group record. It holds the description, the caller
    ''' source ID and one channel element for each entry in each manager's Channels list. For
    ''' example, channel 12 named Pump on unit 3 becomes an IOChannel element with id "C12", the
    ''' escaped name and unitid "3".
    ''' </summary>
    Private Function GetIOAuditGroupInfoXml() As String
        '
        ' Get string value that contains exactly one string value for every
        ' channel of this audit
        '
        ' The string value contains XML that describes the audit, and is stored
        ' in the IOAuditGroup.xml table record field
        '
        Try
            ' The XML is assembled as text rather than through an XML writer, so every free-text
            ' value must pass through EscapeIllegalCharacters.
            Dim sb As New StringBuilder()
            sb.AppendLine(String.Format("<{0}>", _
                                        CedarElementNames.AuditInfo))
            sb.AppendLine(String.Format("<{0}>{1}</{0}>", _
                                        CedarElementNames.Desc, _
                                        EscapeIllegalCharacters(mAuditDescription)))
            sb.AppendLine(String.Format("<{0}>{1}</{0}>", _
                                        CedarElementNames.CallerSourceID, _
                                        EscapeIllegalCharacters(mCallerSourceID)))
            ' Elements follow dictionary enumeration order and then the order in which channels
            ' were added. A channel listed twice in the input was added twice, so it appears twice
            ' here.
            For Each cgam As AuditManangerOneChannelGroup In mChannelGroupAuditManagers.Values
                For Each c As IOSChannelCore In cgam.Channels
                    Dim channelID As Integer = c.ChannelID
                    Dim channelName As String = c.ChannelName
                    Dim unitid As Integer = c.UnitId
                    ' The id is written back with the "C" prefix, the same form ProcessChannelList
                    ' accepts.
                    sb.AppendLine(String.Format("<{0} {1}=""C{2}"" {3}=""{4}"" {5}=""{6}""/>", _
                                                CedarElementNames.IOChannel, _
                                                AttributeNames.id, channelID, _
                                                AttributeNames.name, EscapeIllegalCharacters(channelName), _
                                                AttributeNames.unitid, EscapeIllegalCharacters(unitid.ToString)))
                Next
            Next
            ' The closing tag pairs with the opening tag written before the loop, so the result
            ' has a single root element.
            sb.AppendLine(String.Format("</{0}>", CedarElementNames.AuditInfo))
            '
            ' Return the complete XML string
            '
            Return sb.ToString
            '
        Catch ex As Exception
            MessageRaising.RaiseMessage(Messages.SeverityLevel.Error, _
                "C6IOS-0323", _
                "Cannot GetIOAuditGroupInfoXml", ex)
            ' On failure a message is raised and Nothing is returned; StartAudit passes this
            ' result straight to the insert.
            Return Nothing
        End Try
        '
    End Function
#End Region

#Region "EnableFastReadForAssociatedChannelGroups"
    ''' <summary>
    ''' Enable fast reads for channel groups associated with
    ''' this IO audit
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function EnableFastReadForAssociatedChannelGroups() As Boolean
        '
        Try
            '
            For Each cm As AuditManangerOneChannelGroup In mChannelGroupAuditManagers.Values
                ' There is one manager per group, so each group is asked once however many of its
                ' channels are audited. An exception stops the loop and returns False; groups
                ' already enabled stay enabled.
                cm.Group.EnableFastRead()
            Next
            '
            Return True
        Catch ex As Exception
            Messages.MessageRaising.RaiseMessage(Messages.SeverityLevel.Error, _
                "C6IOS-0324", _
                "Cannot EnableFastReadForAssociatedChannelGroups for IO auditing", ex)
            Return False
        End Try
        '
    End Function
#End Region

#Region "StopAudit"
    ''' <summary>
    ''' Returns True at once when there are no managers, so repeated calls are harmless. Disposing a
    ''' manager sets its group to Nothing, which detaches its ReadComplete handler. Clear then sends
    ''' a second call down the early-return path.
    ''' </summary>
    Friend Function StopAudit() As Boolean
        '
        Try
            '
            If ( _
                    (mChannelGroupAuditManagers Is Nothing) OrElse _
                    (mChannelGroupAuditManagers.Count = 0) _
                ) Then
                '
                Return True
                '
            End If
            '
            ' Stop all operations of the group auditors
            '
            For Each cm As AuditManangerOneChannelGroup In mChannelGroupAuditManagers.Values
                '
                cm.Dispose()
                '
            Next
            '
            ' Remove all children
            '
            mChannelGroupAuditManagers.Clear()
            '
            If (mMain IsNot Nothing) Then
                ' The null check on mMain guards only this message; the managers have already been
                ' disposed.
                MessageRaising.RaiseMessage(Messages.SeverityLevel.Info, _
                                            "C6IOS-0325", _
                                            String.Format("Stopped IO audit '{0}' AuditGroupID={1}", _
                                                          mAuditDescription, mAuditGroupGuid.ToString))
            End If
            '
            Return True
        Catch ex As Exception
            ' An exception while disposing leaves any remaining managers in the dictionary, and
            ' the method returns False.
            MessageRaising.RaiseMessage(Messages.SeverityLevel.Error, _
                "C6IOS-0326", _
                String.Format("Cannot stop IO audit '{0}'", mAuditDescription), ex)
            Return False
        End Try
        '
    End Function
#End Region

#Region "Private Function ProcessChannelList(ByVal channelListXml As String) As Boolean"
    ''' <summary>
    ''' Wraps the fragment in a "root" element so that lists with several top-level elements still
    ''' parse. It selects IOChannel elements at any depth. Each bad entry is skipped with its own
    ''' message, so one bad id does not stop the rest. The method returns True even when the
    ''' document is null or nothing matched; it returns False only when an exception occurs.
    ''' </summary>
    Private Function ProcessChannelList(ByVal channelListXml As String) As Boolean
        '
        ' Process the channelListXml, and build the audit manager
        ' of every channel group that contains a channel from the list
        '
        Try
            '
            Dim xmld As XmlDocument = _
                GetXmlDocumentFromFragment(channelListXml, "root")
            '
            If (xmld IsNot Nothing) Then
                '
                Dim ndl As XmlNodeList = _
                    xmld.SelectNodes("//" & CedarElementNames.IOChannel)
                '
                For Each nd As XmlNode In ndl
                    '
                    ' Obtain the channel ID for each referenced channel
                    ' and make sure it exists
                    '
                    Dim strChannelId As String = nd.GetAttributeAsString(AttributeNames.id)
                    ' For example, "C12" and "c12" both become "12" and "12" stays unchanged.
                    ' "X12" keeps its letter, fails TryParse below and is skipped.
                    If ( _
                            strChannelId.StartsWith("C") OrElse _
                            strChannelId.StartsWith("c") _
                        ) Then
                        strChannelId = strChannelId.Substring(1)
                    End If
                    '
                    Dim intChannelID As Integer = 0
                    If (Not (Integer.TryParse(strChannelId, intChannelID))) Then
                        MessageRaising.RaiseMessage(Messages.SeverityLevel.Warning, _
                            "C6IOS-0327", _
                            String.Format("Channel '{0}' is not valid. Cannot audit this channel.", _
                                          strChannelId))
                        Continue For
                    End If
                    '
                    If (Not (mMain.ChannelsManager.Channels.ContainsKey(intChannelID))) Then
                        MessageRaising.RaiseMessage(Messages.SeverityLevel.Warning, _
                            "C6IOS-0328", _
                            String.Format("Channel '{0}' does not exist. Cannot audit this channel.", _
                                          strChannelId))
                        Continue For
                    End If
                    '
                    Dim c As IOSChannelCore = mMain.ChannelsManager.Channels(intChannelID)
                    '
                    ' Find or create the audit manager for the channel group of this channel.
                    '
                    ' (First obtain channel group for this channel)
                    '
                    Dim strChannelGroupID As String = c.ChannelGroupID ' Get group ID from channel
                    If (String.IsNullOrEmpty(strChannelGroupID)) Then
                        MessageRaising.RaiseMessage(Messages.SeverityLevel.Warning, _
                            "C6IOS-0329", _
                            String.Format("Channel '{0}' does not have a channel group ID. Cannot audit this channel.", _
                                          strChannelId))
                        Continue For
                    End If
                    '
                    Dim cg As IOSChannelGroup = Nothing
                    ' The channel's group ID must also be registered as a group in the channels
                    ' manager; otherwise no manager can be attached and the channel is skipped.
                    If (Not (mMain.ChannelsManager.Groups.TryGetValue(strChannelGroupID, _
                                                                      cg))) Then
                        MessageRaising.RaiseMessage(Messages.SeverityLevel.Error, _
                            "C6IOS-0330", _
                            String.Format("Channel '{0}' has channel group ID '{1}', but cannot find the group instance. Cannot audit this channel.", _
                                          strChannelId, strChannelGroupID))
                        Continue For
                    End If
                    '
                    Dim cm As AuditManangerOneChannelGroup = Nothing
                    ' The first audited channel of a group creates that group's manager, and later
                    ' channels of the same group reuse it.
                    If (Not (mChannelGroupAuditManagers.TryGetValue(strChannelGroupID, cm))) Then
                        '
                        ' not exists; Create it
                        '
                        cm = New AuditManangerOneChannelGroup(Me, cg)
                        mChannelGroupAuditManagers.Add(strChannelGroupID, cm)
                        '
                    End If
                    '
                    ' Now add the channel to the group's audit manager
                    '
                    cm.Channels.Add(c)
                    '
                Next
                '
            End If
            '
            Return True
            '
        Catch ex As Exception
            ' An exception aborts the whole list. Managers already added stay in the dictionary,
            ' and StopAudit will dispose them.
            MessageRaising.RaiseMessage(Messages.SeverityLevel.Warning, _
                "C6IOSCORE-0331", _
                "Cannot process channel list XML to start I/O audit", ex)
            Return False
        End Try
        '
    End Function
#End Region

#Region "IDisposable Support"
    ''' <summary>
    ''' Set after the first Dispose call, so StopAudit runs at most once through Dispose.
    ''' </summary>
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' There is no finalizer, so the only path here is Dispose(), which passes True.
        If Not Me.disposedValue Then
            If disposing Then
                '
                StopAudit()
                '
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        ' The class has no finalizer, so this call only matters for subclasses that might add one.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region "Private class AuditManangerOneChannelGroup : Implements IDisposable"
    ''' <summary>
    ''' Represents one channel group in an audit definition
    ''' </summary>
    ''' <remarks></remarks>
    Private Class AuditManangerOneChannelGroup
        Implements IDisposable
        '
        ' Manages an Active audit for one channel group
        '
        Private mParent As IOSActiveAudit
        '
#Region "Private WithEvents mGroup As IOSChannelGroup"
        ''' <summary>
        ''' Because of WithEvents, assigning this field attaches mGroup_ReadComplete and setting it
        ''' to Nothing detaches it; that is how Dispose stops data-point writes.
        ''' </summary>
        Private WithEvents mGroup As IOSChannelGroup
#End Region
        '
        Friend Channels As List(Of IOSChannelCore) = _
            New List(Of IOSChannelCore)
        '
        Friend Sub New(ByVal parent As IOSActiveAudit, _
                       ByVal group As IOSChannelGroup)
            '
            mParent = parent
            ' From this assignment on, every ReadComplete raised by the group triggers a
            ' data-point write for this audit.
            mGroup = group
        End Sub
        '
        Friend ReadOnly Property Group() As IOSChannelGroup
            Get
                Return mGroup
            End Get
        End Property
        '
        Private Sub mGroup_ReadComplete(ByVal sender As Object, ByVal e As Lantarel.C6.IOS.Engine.IOCore.IOSChannelGroup.ChannelGroupRequestCompleteEventArgs) _
                    Handles mGroup.ReadComplete
            '
            ' Here we prepare an XML table with channel values
            ' and write a data point to database
            '
            Try
                '
                ' Make sure the reading succeeded
                '
                If (Not (e.Succeeded)) Then Return
                '
                If (mGroup Is Nothing) Then Return
                ' Reads that complete before StartAudit's insert has returned a Guid are dropped.
                If (Not (mParent.AuditGroupID.HasValue)) Then Return
                If (Channels Is Nothing) Then Return
                If (Channels.Count = 0) Then Return
                '
                Dim sb As New StringBuilder()
                ' Writes one element per channel, joined with no wrapper element. For example,
                ' value "3.5" on channel 12 gives an IO element with id "C12" and nvalue "3.5". A
                ' value "open" gives an IOX element whose xvalue is a TextValue element holding
                ' the escaped text, escaped a second time so it fits inside the attribute.
                For Each c As IOSChannelCore In Channels
                    '
                    Dim channelID As Integer = c.ChannelID
                    Dim strChannelValue As String = Nothing
                    ' A failed or empty read produces an IO element with only the id, so the
                    ' channel is recorded without a value rather than left out.
                    If (c.MostRecentReadSucceeded) Then
                        '
                        strChannelValue = c.GetStringValue()
                        '
                    End If
                    '
                    If (String.IsNullOrEmpty(strChannelValue)) Then
                        '
                        sb.AppendFormat("<{0} id=""C{1}""/>", _
                                        CedarElementNames.IO, channelID)
                        '
                    Else
                        '
                        If (IsNumeric(strChannelValue)) Then
                            '
                            sb.AppendFormat("<{0} id=""C{1}"" nvalue=""{2}""/>", _
                                            CedarElementNames.IO, channelID, strChannelValue)
                            '
                        Else
                            '
                            ' We treat all non-numbers as text
                            '
                            sb.AppendFormat("<{0} id=""C{1}"" xvalue=""{2}""/>", _
                                            CedarElementNames.IOX, _
                                            channelID, _
                                            EscapeIllegalCharacters(String.Format("<{0}>{1}</{0}>", CedarElementNames.TextValue, EscapeIllegalCharacters(strChannelValue))))
                            '
                        End If
                        '
                    End If
                    '
                Next
                '
                Dim strIOAuditDataPointValue As String = _
                    sb.ToString
                '
                ' Now write a data point to database
                '
                If (Not (String.IsNullOrEmpty(strIOAuditDataPointValue))) Then
                    '
                    If (Not (mParent.Main.DBIL.CedarDBDataShortTerm _
                        .InsertIOAuditDataPointMultiple(mParent.AuditGroupID.GetValueOrDefault(), _
                                                        mParent.Main.SiteID, _
                                                        strIOAuditDataPointValue, _
                                                        System.DateTime.MinValue))) Then
                        '
                        MessageRaising.RaiseMessage(Messages.SeverityLevel.Warning, _
                            "C6IOS-0318", _
                            String.Format("Cannot write IO audit data; ChannelGroup='{0}'", mGroup.GroupID))
                        '
                    End If
                    '
                End If
                '
            Catch ex As Exception
                ' Exceptions are reported here and do not propagate to the code that raised
                ' ReadComplete.
                MessageRaising.RaiseMessage(Messages.SeverityLevel.Warning, _
                    "C6IOS-0319", _
                    "Cannot write new IO audit data points", ex)
            End Try
            '
        End Sub

#Region "IDisposable Support"
        ''' <summary>
        ''' Set on the first Dispose call so the cleanup below runs only once.
        ''' </summary>
        Private disposedValue As Boolean ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    ' Detaches the ReadComplete handler; the Channels list itself is kept.
                    mGroup = Nothing
                    '
                End If
                '
            End If
            '
            Me.disposedValue = True
            '
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            ' No finalizer is declared, so this has effect only if a subclass adds one.
            GC.SuppressFinalize(Me)
        End Sub
#End Region

    End Class
#End Region

End Class
