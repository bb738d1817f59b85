Option Compare Binary
Option Explicit On
Option Strict On
Option Infer Off

''' <summary>
''' Real-time message record. RecordGUID, SiteID and MsgClass are read-only to outside callers.
''' RecordGUID and SiteID can still be changed inside this assembly.
''' </summary>
Public Class RealtimeMsgRecord
   Implements IRealtimeMsgRecord

   ''' <summary>
   ''' Nothing here means the record has no key, and UpdateState, UpdateResponseXValue,
   ''' UpdateStateAndResponseXValue and Delete then all return False without calling the database
   ''' object.
   ''' </summary>
   Private mRecordGUID As Guid?
   ''' <summary>
   ''' Holds the site ID as SetSiteID left it: trimmed when it has text, while Nothing and the empty
   ''' string are stored unchanged.
   ''' </summary>
   Private mSiteID As String
   Private mMsgClass As String
   Private mMsgXValue As String
   Private mSource As String
   Private mDestination As String
   Private mState As String
   Private mResponseXValue As String
   Private mResponseValue As String
   Private mRecordSource As String
   ''' <summary>
   ''' Date is a value type, so a record whose creation time was never assigned reports
   ''' Date.MinValue, not Nothing.
   ''' </summary>
   Private mRecordCreationTime As Date

   <DebuggerStepThrough>
   Public Sub New(siteID As String, recordGUID As Guid?, msgClass As String)
      ' The constructor goes through the same Friend setters that later in-assembly changes use,
      ' so the site ID gets the same trimming whether it arrives here or afterwards.
      SetRecordGUID(recordGUID)
      SetSiteID(siteID)
      ' msgClass is stored as given, without the trimming used for siteID.
      Me.mMsgClass = msgClass
   End Sub
   Public ReadOnly Property RecordGUID As Guid? Implements IRealtimeMsgRecord.RecordGUID
      <DebuggerStepThrough>
      Get
         Return mRecordGUID
      End Get
   End Property
   ''' <summary>
   ''' Friend access means only code in this assembly can change or clear the key; passing Nothing
   ''' turns every update and Delete into a call that returns False without reaching the database.
   ''' </summary>
   <DebuggerStepThrough>
   Friend Sub SetRecordGUID(id As Guid?)
      mRecordGUID = id
   End Sub
   Public ReadOnly Property SiteID As String Implements IRealtimeMsgRecord.SiteID
      <DebuggerStepThrough>
      Get
         Return mSiteID
      End Get
   End Property
   <DebuggerStepThrough>
   Friend Sub SetSiteID(s As String)
      ' The check keeps Trim from being called on Nothing, which would throw; for example "  S01 "
      ' is stored as "S01", while Nothing or "" pass through as they are.
      If Not String.IsNullOrEmpty(s) Then s = s.Trim
      mSiteID = s
   End Sub

   Public ReadOnly Property MsgClass As String Implements IRealtimeMsgRecord.MsgClass
      <DebuggerStepThrough>
      Get
         Return mMsgClass
      End Get
   End Property

   ''' <summary>
   ''' This and the other settable properties below only change this object in memory and do no
   ''' validation, so any of them can hold Nothing.
   ''' </summary>
   Public Property MsgXValue As String Implements IRealtimeMsgRecord.MsgXValue
      <DebuggerStepThrough>
      Get
         Return mMsgXValue
      End Get
      <DebuggerStepThrough>
      Set(ByVal value As String)
         mMsgXValue = value
      End Set
   End Property
   Public Property Source As String Implements IRealtimeMsgRecord.Source
      <DebuggerStepThrough>
      Get
         Return mSource
      End Get
      <DebuggerStepThrough>
      Set(value As String)
         mSource = value
      End Set
   End Property
   Public Property Destination As String Implements IRealtimeMsgRecord.Destination
      <DebuggerStepThrough>
      Get
         Return mDestination
      End Get
      <DebuggerStepThrough>
      Set(value As String)
         mDestination = value
      End Set
   End Property
   Public Property State As String Implements IRealtimeMsgRecord.State
      <DebuggerStepThrough>
      Get
         Return mState
      End Get
      <DebuggerStepThrough>
      Set(value As String)
         mState = value
      End Set
   End Property
   Public Property ResponseXValue As String Implements IRealtimeMsgRecord.ResponseXValue
      <DebuggerStepThrough>
      Get
         Return mResponseXValue
      End Get
      <DebuggerStepThrough>
      Set(value As String)
         mResponseXValue = value
      End Set
   End Property
   Public Property ResponseValue As String Implements IRealtimeMsgRecord.ResponseValue
      <DebuggerStepThrough>
      Get
         Return mResponseValue
      End Get
      <DebuggerStepThrough>
      Set(value As String)
         mResponseValue = value
      End Set
   End Property
   Public Property RecordSource As String Implements IRealtimeMsgRecord.RecordSource
      <DebuggerStepThrough>
      Get
         Return Me.mRecordSource
      End Get
      <DebuggerStepThrough>
      Set(value As String)
         Me.mRecordSource = value
      End Set
   End Property
   ''' <summary>
   ''' Unlike RecordGUID and SiteID, the creation time can be set by any caller, including through
   ''' the interface.
   ''' </summary>
   Public Property RecordCreationTime As Date Implements IRealtimeMsgRecord.RecordCreationTime
      <DebuggerStepThrough>
      Get
         Return mRecordCreationTime
      End Get
      <DebuggerStepThrough>
      Set(value As Date)
         mRecordCreationTime = value
      End Set
   End Property

   Public Function UpdateState(db As CedarDBRealtime) As Boolean Implements IRealtimeMsgRecord.UpdateState
      ' Without a RecordGUID, db is never called and False is returned. Otherwise db must not be
      ' Nothing.
      If Me.RecordGUID Is Nothing Then Return False
      ' All three update methods share UpdateMsgState2, and the enum value picks which fields are
      ' written.
      Return db.UpdateMsgState2(Me, CedarDBRealtime.UpdateMsgStateFields.State)
   End Function

   ''' <summary>
   ''' Same guard as UpdateState; only the enum flag differs, selecting ResponseXValue instead of
   ''' State.
   ''' </summary>
   Public Function UpdateResponseXValue(db As CedarDBRealtime) As Boolean Implements IRealtimeMsgRecord.UpdateResponseXValue
      If Me.RecordGUID Is Nothing Then Return False
      Return db.UpdateMsgState2(Me, CedarDBRealtime.UpdateMsgStateFields.ResponseXValue)
   End Function

   ''' <summary>
   ''' Both covers State and ResponseXValue in a single UpdateMsgState2 call instead of two separate
   ''' ones.
   ''' </summary>
   Public Function UpdateStateAndResponseXValue(db As CedarDBRealtime) As Boolean Implements IRealtimeMsgRecord.UpdateStateAndResponseXValue
      If Me.RecordGUID Is Nothing Then Return False
      Return db.UpdateMsgState2(Me, CedarDBRealtime.UpdateMsgStateFields.Both)
   End Function

   ''' <summary>
   ''' Delete is not part of IRealtimeMsgRecord, so a caller that only holds the interface can't
   ''' delete.
   ''' </summary>
   Public Function Delete(db As CedarDBRealtime) As Boolean
      ' Delete identifies the record by SiteID together with the GUID, and the site ID it passes
      ' is the trimmed value held in mSiteID.
      If Me.RecordGUID Is Nothing Then Return False
      ' The check above means GetValueOrDefault always returns the stored key here.
      Return db.DeleteMsgRecord(Me.SiteID, Me.RecordGUID.GetValueOrDefault)
   End Function

End Class
