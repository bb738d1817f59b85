' Each class here takes a non-null late-bound object in its public constructor, keeps it in a
' Friend field, and exposes typed properties that read or write members of that object at run
' time. On failure, accessors report through MessageRaising.RaiseMessage under a code of their
' own. Most fall back to "", 0 or Nothing instead of letting the exception out. AER2RecordWrapper
' reads fields by name through the LateBoundField module, while the other classes call the members
' directly. The late-bound member calls on Object compile only while Option Strict is off, so that
' option cannot be switched on for this file without rewriting them.
Option Explicit On
Imports Lantarel.Common.General


#Region "COM Wrappers"


''' <summary>
''' Each getter returns "" when the call fails. A failed setter leaves the caller with only the
''' raised message, so the value may not have reached the record.
''' </summary>
Public Class PADEPRecordWrapper
    ''' <summary>
    ''' Friend, so other code in the assembly can reach the wrapped object and bypass the error
    ''' handling below.
    ''' </summary>
    Friend mcomPADEPWrapper As Object
    ''' <summary>
    ''' Private, so a wrapper cannot be built without an object to forward to.
    ''' </summary>
    Private Sub New()
    End Sub
    Public Sub New(ByVal obj As Object)
        If obj Is Nothing Then Throw New ArgumentNullException
        mcomPADEPWrapper = obj
    End Sub

    Public Property RecordType() As String
        Get
            Dim res As String = ""
            Try
                ' CStr throws when the member returns DBNull; the catch turns that into the
                ' reported error and the "" default.
                res = CStr(mcomPADEPWrapper.RecordType)
            Catch ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0312", "Failed late bound call.", ex.Message)
            End Try
            Return res
        End Get
        Set(ByVal Value As String)
            Try
                mcomPADEPWrapper.RecordType = Value
            Catch ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0313", "Failed late bound call.", ex.Message)
            End Try
        End Set
    End Property

    Public Property SourceText() As String
        Get
            Dim res As String = ""
            Try
                res = CStr(mcomPADEPWrapper.SourceText)
            Catch ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0314", "Failed late bound call.", ex.Message)
            End Try
            Return res
        End Get
        Set(ByVal Value As String)
            Try
                mcomPADEPWrapper.SourceText = Value
            Catch ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0315", "Failed late bound call.", ex.Message)
            End Try
        End Set
    End Property

    Public Property Description() As String
        Get
            Dim res As String = ""
            Try
                res = CStr(mcomPADEPWrapper.Description)
            Catch ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0316", "Failed late bound call.", ex.Message)
            End Try
            Return res
        End Get
        Set(ByVal Value As String)
            Try
                mcomPADEPWrapper.Description = Value
            Catch ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0317", "Failed late bound call.", ex.Message)
            End Try
        End Set
    End Property

End Class


''' <summary>
''' Property names here do not always match the wrapped members: TestPID reads SourceTagID,
''' AffectedPID reads TagID and TestInfo reads and writes XValue.
''' </summary>
Public Class QARecordWrapper
    Friend mcomQAWrapper As Object
    Private Sub New()
    End Sub
    Public Sub New(ByVal obj As Object)
        If obj Is Nothing Then Throw New ArgumentNullException
        mcomQAWrapper = obj
    End Sub


    Public ReadOnly Property TestType() As String
        Get
            Dim res As String = ""
            Try
                ' If the member returns Nothing, calling ToString on it throws; that is caught, so
                ' a missing value is reported as an error and read as "".
                res = mcomQAWrapper.TestType.ToString
            Catch Ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0238", "Failed late bound call.", Ex.Message)
            End Try
            Return res
        End Get
    End Property

    Public ReadOnly Property TestPID() As Integer
        Get
            Dim res As Integer = 0
            Try
                ' A value that is not numeric gives 0 with no message, so a missing ID looks the
                ' same as an ID of 0. A numeric value outside Integer range makes CInt throw
                ' inside the Try, which is reported and also gives 0.
                Dim lTestPID As Object = mcomQAWrapper.SourceTagID
                If IsNumeric(lTestPID) Then res = CInt(lTestPID)
            Catch Ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0239", "Failed late bound call.", Ex.Message)
            End Try
            Return res
        End Get
    End Property

    Public ReadOnly Property AffectedPID() As Integer
        Get
            Dim res As Integer = 0
            Try
                ' Same rule as TestPID: non-numeric gives 0 silently, conversion failures are
                ' reported and give 0.
                Dim lAPID As Object = mcomQAWrapper.TagID
                If IsNumeric(lAPID) Then res = CInt(lAPID)
            Catch Ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0240", "Failed late bound call.", Ex.Message)
            End Try
            Return res
        End Get
    End Property

    Public ReadOnly Property Parameter() As String
        Get
            Dim res As String = ""
            Try
                res = mcomQAWrapper.Parameter.ToString
            Catch Ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0241", "Failed late bound call.", Ex.Message)
            End Try
            Return res
        End Get
    End Property


    Public ReadOnly Property SpanScale() As String
        Get
            Dim res As String = ""
            Try
                res = mcomQAWrapper.SpanScale.ToString
            Catch Ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0242", "Failed late bound call.", Ex.Message)
            End Try
            Return res
        End Get
    End Property

    ''' <summary>
    ''' Exposes the record's XValue member as a string; the setter passes the string through
    ''' unchanged.
    ''' </summary>
    Public Property TestInfo() As String
        Get
            Dim res As String = ""
            Try
                res = mcomQAWrapper.XValue.ToString
            Catch Ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0243", "Failed late bound call.", Ex.Message)
            End Try
            Return res
        End Get
        Set(ByVal Value As String)
            Try
                mcomQAWrapper.XValue = Value
            Catch Ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0244", "Failed late bound call.", Ex.Message)
            End Try
        End Set
    End Property


    Public Property QAStartTime() As Date?
        Get
            Dim res As Date? = Nothing
            Try
                Dim lStartDate As Object = mcomQAWrapper.QAStartDate
                ' AndAlso keeps the comparison from running on non-date values. A date equal to
                ' the literal, day zero of the OLE Automation date scale, is treated as unset and
                ' gives Nothing, as does any non-date value.
                If IsDate(lStartDate) AndAlso lStartDate <> #12/30/1899# Then
                    res = CDate(lStartDate)
                End If
            Catch Ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0245", "Failed late bound call.", Ex.Message)
            End Try
            Return res
        End Get
        Set(ByVal Value As Date?)
            Try
                ' Nothing is not written as a date; the record's own SetQAStartDateToNull method
                ' clears the field instead.
                If Value.HasValue = True Then
                    mcomQAWrapper.QAStartDate = CDate(Value)
                Else
                    mcomQAWrapper.SetQAStartDateToNull()
                End If
            Catch Ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0246", "Failed late bound call.", Ex.Message)
            End Try
        End Set
    End Property

    Public Property QAEndTime() As Date?
        Get
            Dim res As Date? = Nothing
            Try
                Dim lEndDate As Object = mcomQAWrapper.QAEndDate
                ' Mirrors QAStartTime: non-dates and the day-zero literal read as Nothing.
                If IsDate(lEndDate) AndAlso lEndDate <> #12/30/1899# Then
                    res = CDate(lEndDate)
                End If
            Catch Ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0247", "Failed late bound call.", Ex.Message)
            End Try
            Return res
        End Get
        Set(ByVal Value As Date?)
            Try
                ' Clearing goes through SetQAEndDateToNull rather than by assigning a value.
                If Value.HasValue = True Then
                    mcomQAWrapper.QAEndDate = CDate(Value)
                Else
                    mcomQAWrapper.SetQAEndDateToNull()
                End If
            Catch Ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0248", "Failed late bound call.", Ex.Message)
            End Try
        End Set
    End Property

    Public Property Result() As String
        Get
            Dim res As String = ""
            Try
                ' As with the other ToString reads, a Nothing result throws, is reported and gives
                ' "".
                res = mcomQAWrapper.Result.ToString
            Catch Ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0249", "Failed late bound call.", Ex.Message)
            End Try
            Return res
        End Get
        Set(ByVal Value As String)
            Try
                mcomQAWrapper.Result = Value
            Catch Ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0250", "Failed late bound call.", Ex.Message)
            End Try
        End Set
    End Property


End Class

''' <summary>
''' Reads and writes one field of a late-bound record by name; a failure is reported under the
''' caller's code, and a failed read gives Nothing.
''' </summary>
Friend Module LateBoundField
    ''' <summary>
    ''' CallByName with CallType.Get reads a property by its string name, so a misspelt name fails
    ''' only at run time and shows up as a reported error and a Nothing result.
    ''' </summary>
    Friend Function GetField(ByVal obj As Object, ByVal name As String, ByVal code As String) As Object
        Try
            Return CallByName(obj, name, CallType.Get)
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, code, "Failed late bound call.", ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' CallType.Let assigns value to the named property; any failure is reported under code and
    ''' then ignored.
    ''' </summary>
    Friend Sub SetField(ByVal obj As Object, ByVal name As String, ByVal value As Object, ByVal code As String)
        Try
            CallByName(obj, name, CallType.Let, value)
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error, code, "Failed late bound call.", ex.Message)
        End Try
    End Sub
End Module


''' <summary>
''' Wraps a late-bound AER2 configuration record (one per approval, station and record type).
''' Read failures are reported as messages and give 0, "" or Nothing instead of throwing.
''' </summary>
Public Class AER2RecordWrapper
    ''' <summary>
    ''' Only touched through GetField, which passes it to LateBoundField with the per-property error
    ''' code.
    ''' </summary>
    Friend mcomAER2Wrapper As Object

    Private Sub New()
    End Sub
    Public Sub New(ByVal obj As Object)
        If obj Is Nothing Then Throw New ArgumentNullException
        mcomAER2Wrapper = obj
    End Sub

    ''' <summary>
    ''' Binds LateBoundField.GetField to this record so each property supplies only the field name
    ''' and its code.
    ''' </summary>
    Private Function GetField(ByVal name As String, ByVal code As String) As Object
        Return LateBoundField.GetField(mcomAER2Wrapper, name, code)
    End Function

    ''' <summary>
    ''' Nothing when the record leaves the field empty or holds no number.
    ''' </summary>
    Private Function GetInteger(ByVal name As String, ByVal code As String) As Integer?
        ' A failed read arrives here as Nothing, and IsNumeric(Nothing) is False, so errors and
        ' empty fields both give Nothing.
        Dim obj As Object = GetField(name, code)
        ' A numeric value beyond Integer range makes CInt throw here, outside the catch in
        ' GetField, so that exception reaches the caller. For example "12" gives 12, while ""
        ' gives Nothing.
        If IsNumeric(obj) Then Return CInt(obj)
        Return Nothing
    End Function

    Public ReadOnly Property ApprovalID() As Integer
        Get
            ' GetValueOrDefault turns Nothing into 0, so an empty, non-numeric or unreadable
            ' ApprovalID reads as 0; StationID below follows the same rule.
            Return GetInteger("ApprovalID", "CCAXB-0350").GetValueOrDefault
        End Get
    End Property

    Public ReadOnly Property StationID() As Integer
        Get
            Return GetInteger("StationID", "CCAXB-0351").GetValueOrDefault
        End Get
    End Property

    Public ReadOnly Property RecordType() As String
        Get
            ' CStr runs outside the catch in LateBoundField.GetField, so a DBNull field value
            ' throws to the caller instead of being reported.
            Return CStr(GetField("RecordType", "CCAXB-0352"))
        End Get
    End Property

    Public ReadOnly Property ReportPID() As Integer?
        Get
            ' Unlike ApprovalID and StationID, this and the other optional IDs and codes keep
            ' Nothing, so callers can tell an empty field from 0.
            Return GetInteger("ReportPID", "CCAXB-0353")
        End Get
    End Property

    Public ReadOnly Property AvailPID() As Integer?
        Get
            Return GetInteger("AvailPID", "CCAXB-0354")
        End Get
    End Property

    Public ReadOnly Property ReportVMVCode() As Integer?
        Get
            Return GetInteger("ReportVMVCode", "CCAXB-0355")
        End Get
    End Property

    Public ReadOnly Property AvailVMVCode() As Integer?
        Get
            Return GetInteger("AvailVMVCode", "CCAXB-0356")
        End Get
    End Property

    ''' <summary>
    ''' Codes separated by ";".
    ''' </summary>
    Public ReadOnly Property ReportSamplingCodes() As String
        Get
            ' The string is passed on unsplit; splitting on ";" is left to the caller. The same
            ' holds for AvailSamplingCodes and Extra.
            Return CStr(GetField("ReportSamplingCodes", "CCAXB-0357"))
        End Get
    End Property

    Public ReadOnly Property AvailSamplingCodes() As String
        Get
            Return CStr(GetField("AvailSamplingCodes", "CCAXB-0358"))
        End Get
    End Property

    ''' <summary>
    ''' Further settings separated by ";".
    ''' </summary>
    Public ReadOnly Property Extra() As String
        Get
            Return CStr(GetField("Extra", "CCAXB-0359"))
        End Get
    End Property
End Class


''' <summary>
''' Wraps a late-bound BreezeECMPS configuration record: which DAHS item feeds which Breeze item.
''' </summary>
Public Class BreezeECMPSRecordWrapper
    ''' <summary>
    ''' Both properties of this class are read-only, so nothing here writes to the wrapped record.
    ''' </summary>
    Friend mcomBreezeWrapper As Object

    Private Sub New()
    End Sub
    Public Sub New(ByVal obj As Object)
        If obj Is Nothing Then Throw New ArgumentNullException
        mcomBreezeWrapper = obj
    End Sub

    Public ReadOnly Property ItemName() As String
        Get
            Dim res As String = ""
            Try
                ' A DBNull or failed call is reported under this property's code and read as "";
                ' DataSource follows the same pattern.
                res = CStr(mcomBreezeWrapper.ItemName)
            Catch ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0360", "Failed late bound call.", ex.Message)
            End Try
            Return res
        End Get
    End Property

    Public ReadOnly Property DataSource() As String
        Get
            Dim res As String = ""
            Try
                res = CStr(mcomBreezeWrapper.DataSource)
            Catch ex As Exception
                MessageRaising.RaiseMessage(SeverityLevel.Error, "CCAXB-0361", "Failed late bound call.", ex.Message)
            End Try
            Return res
        End Get
    End Property
End Class

#End Region
