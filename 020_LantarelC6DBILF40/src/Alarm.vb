Option Explicit On
Option Strict On

''' <summary>
''' One alarm record of the AlarmsDB, as CedarDBAlarms creates it. An alarm is active until it has an
''' InactiveDate; Inactivate closes it in the database through CedarDBAlarms.InactivateAlarm.
''' </summary>
Public Class Alarm

    Public Property RecordGUID As Guid?
    Public ReadOnly Property SiteID As String
    Public Property Category As String
    Public Property Severity As AlarmSeverityEnum
    Public Property AlarmMsg As String
    Public Property ActiveDate As Date
    Public Property InactiveDate As Date?
    Public Property XValue As String
    Public Property AlarmGroup As String
    Public Property AlarmSource As String
    Public Property AckHandlingMethod As AlarmAckHandlingMethodEnum

    Public Sub New(siteID As String)
        If Not String.IsNullOrEmpty(siteID) Then siteID = siteID.Trim()
        Me.SiteID = siteID
    End Sub

    Public ReadOnly Property IsActive As Boolean
        Get
            Return Not InactiveDate.HasValue
        End Get
    End Property

    ''' <summary>
    ''' Inactivates the record in the database; on success the alarm keeps the local time as its
    ''' InactiveDate, so it is no longer active.
    ''' </summary>
    Public Function Inactivate(db As CedarDBAlarms, dasMsg As String) As Boolean
        If Not db.InactivateAlarm(Me, dasMsg) Then Return False
        InactiveDate = Date.Now
        Return True
    End Function

End Class
