' Holds the current value of one I/O point at a site: a timestamp, a nullable numeric value, a
' text value and an optional record GUID. The site is set by the constructor through SetSiteID.
' SetSiteID trims it but, unlike IOAuditDataPoint, keeps its case.
Option Compare Binary
Option Explicit On
Option Strict On
Option Infer Off

Public Class RealtimeCurrentIO

   ''' <summary>
   ''' No constructor sets it, so it stays Nothing until a caller assigns it.
   ''' </summary>
   Public Property RecordGUID As Guid?
   Protected mSiteID As String
   Private mIOID As String
   Private mTStamp As Date
   Private mNValue As Decimal?
   Private mXValue As String

   Public Sub New(siteID As String)
      SetSiteID(siteID)
   End Sub
   Public ReadOnly Property SiteID As String
      <DebuggerStepThrough>
      Get
         Return mSiteID
      End Get
   End Property
   ''' <summary>
   ''' DebuggerStepThrough makes the debugger step over this routine instead of into it.
   ''' </summary>
   <DebuggerStepThrough>
   Protected Friend Sub SetSiteID(s As String)
      ' An empty string or Nothing is stored unchanged; only a non-empty value is trimmed.
      If Not String.IsNullOrEmpty(s) Then s = s.Trim
      mSiteID = s
   End Sub

   Public Property IOID As String
      Get
         Return mIOID
      End Get
      Set(value As String)
         mIOID = value
      End Set
   End Property
   Public Property TStamp As Date
      Get
         Return mTStamp
      End Get
      Set(value As Date)
         mTStamp = value
      End Set
   End Property
   Public Property NValue As Decimal?
      Get
         Return mNValue
      End Get
      Set(value As Decimal?)
         mNValue = value
      End Set
   End Property
   Public Property XValue As String
      Get
         Return mXValue
      End Get
      Set(value As String)
         mXValue = value
      End Set
   End Property

End Class
