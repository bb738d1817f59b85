''' <summary>
''' Holds one health reading for a site: a site ID fixed at construction, plus a settable item name,
''' item value, OK flag, expired flag and a flag for whether it affects site health. Equals compares
''' the site ID, item name and item value ordinally and without case, and compares the OK and
''' expired flags exactly.
''' </summary>
Public Class RealtimeCurrentHealthBasic
    Implements IEquatable(Of RealtimeCurrentHealthBasic)

#Region " Constructors "

    Public Sub New(ByVal siteID As String)

        ' Goes through SetSiteID so the constructor value gets the same trimming as any later
        ' assignment.
        SetSiteID(siteID)

    End Sub

#End Region

#Region " Public Properties "

    Protected mSiteID As String
    ''' <remarks>SiteID must be set in constructor and cannot be changed after creation.</remarks>
    Public ReadOnly Property SiteID As String
        <Diagnostics.DebuggerStepThrough()>
        Get
            Return mSiteID
        End Get
    End Property
    ''' <summary>
    ''' Protected Friend, so derived types and code in the same assembly can call this after
    ''' construction to reassign SiteID.
    ''' </summary>
    <Diagnostics.DebuggerStepThrough()>
    Protected Friend Sub SetSiteID(ByVal s As String)
        ' A null or empty value is stored as given; any other value loses its leading and trailing
        ' whitespace, so " Site1 " is stored as "Site1".
        If Not String.IsNullOrEmpty(s) Then
            s = s.Trim
        End If
        mSiteID = s
    End Sub

#End Region

#Region "IEquatable(Of RealtimeCurrentHealthBasic) Members"

    Public Overloads Function Equals(ByVal other As RealtimeCurrentHealthBasic) As Boolean Implements IEquatable(Of RealtimeCurrentHealthBasic).Equals

        ' The comparison is ordinal and ignores case, so "SITE1" and "site1" match.
        ' AffectsSiteHealth is never compared, so two readings that differ only in that flag are
        ' equal.
        If Not String.Equals(mSiteID, other.mSiteID, StringComparison.OrdinalIgnoreCase) Then
            Return False
        End If
        If Not String.Equals(mItemName, other.mItemName, StringComparison.OrdinalIgnoreCase) Then
            Return False
        End If
        ' Xor is True only when exactly one side is set, which means the flags differ.
        If mIsOk Xor other.mIsOk Then
            Return False
        End If
        If Not String.Equals(mItemValue, other.mItemValue, StringComparison.OrdinalIgnoreCase) Then
            Return False
        End If
        If mIsExpired Xor other.mIsExpired Then
            Return False
        End If
        Return True

    End Function

#End Region

#Region " Sliced Settings "

    Private mItemName As String
    Public Property ItemName As String
        Get
            Return mItemName
        End Get
        Set(ByVal value As String)
            mItemName = value
        End Set
    End Property

    Private mIsOk As Boolean
    Public Property IsOk As Boolean
        Get
            Return mIsOk
        End Get
        Set(ByVal value As Boolean)
            mIsOk = value
        End Set
    End Property

    Private mItemValue As String
    Public Property ItemValue As String
        Get
            Return mItemValue
        End Get
        Set(ByVal value As String)
            mItemValue = value
        End Set
    End Property

    Private mIsExpired As Boolean
    Public Property IsExpired As Boolean
        Get
            Return mIsExpired
        End Get
        Set(ByVal value As Boolean)
            mIsExpired = value
        End Set
    End Property


    Private mAffectsSiteHealth As Boolean
    Public Property AffectsSiteHealth As Boolean
        Get
            Return mAffectsSiteHealth
        End Get
        Set(ByVal value As Boolean)
            mAffectsSiteHealth = value
        End Set
    End Property

#End Region

End Class
