' Carries one audited reading of an I/O point: the audit group it belongs to, the site, the I/O
' ID, a timestamp, a nullable numeric value and a text value. Every property is a plain get/set
' over its own field. Only SiteID changes its input on the way in.
Option Compare Binary
Option Explicit On
Option Strict On
Option Infer Off

Public Class IOAuditDataPoint
   Private mAuditGroupGUID As Guid?
   Private mSiteID As String
   Private mIOID As String
   Private mTStamp As Date
   ''' <summary>
   ''' A nullable Decimal lets a missing numeric reading be told apart from 0.
   ''' </summary>
   Private mNValue As Decimal?
   Private mXValue As String

   Public Property AuditGroupGUID As Guid?
      Get
         Return mAuditGroupGUID
      End Get
      Set(value As Guid?)
         mAuditGroupGUID = value
      End Set
   End Property
   Public Property SiteID As String
      Get
         Return mSiteID
      End Get
      Set(value As String)
         ' Upper-cases and then trims, so " ab1 " is stored as "AB1"; Trim turns Nothing into an
         ' empty string.
         mSiteID = Trim(UCase(value))
      End Set
   End Property
   Public Property IOID As String
      Get
         Return mIOID
      End Get
      Set(value As String)
         ' Stored exactly as given, with no trimming or case change, unlike SiteID.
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
