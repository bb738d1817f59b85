' STAND-IN: the record objects the data-acquisition host's COM servers hand out (QA tests,
' occurrences, daily calibrations and their injections, linearity tests, data points and the
' configuration records), holding only the members the project's code reads and sets. They are
' stored as rows of the table files in the DAHS's data folder (see HostComponent).

Imports System.Globalization
Imports System.Reflection

''' <summary>
''' A record stored as one row of a table file: its ID, then each public read/write property of a
''' plain type as Name=Value. Properties left Nothing are not written.
''' </summary>
Public MustInherit Class HostRecord
    Friend RecordID As Integer

    Friend Overridable Function ToRow() As Dictionary(Of String, String)
        Dim row As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        row("ID") = CStr(RecordID)
        WriteFields(Me, "", row)
        Return row
    End Function

    Friend Overridable Sub FromRow(ByVal row As Dictionary(Of String, String))
        RecordID = CInt(row("ID"))
        ReadFields(Me, "", row)
    End Sub

    Private Shared Function StoredProperties(ByVal obj As Object) As IEnumerable(Of PropertyInfo)
        Return obj.GetType().GetProperties(BindingFlags.Public Or BindingFlags.Instance).Where(
            Function(p) p.CanRead AndAlso p.CanWrite AndAlso p.GetIndexParameters().Length = 0 AndAlso
                (If(Nullable.GetUnderlyingType(p.PropertyType), p.PropertyType).IsPrimitive OrElse
                 p.PropertyType Is GetType(String) OrElse
                 If(Nullable.GetUnderlyingType(p.PropertyType), p.PropertyType) Is GetType(Decimal) OrElse
                 If(Nullable.GetUnderlyingType(p.PropertyType), p.PropertyType) Is GetType(Date)))
    End Function

    Friend Shared Sub WriteFields(ByVal obj As Object, ByVal prefix As String, ByVal row As Dictionary(Of String, String))
        For Each p In StoredProperties(obj)
            Dim value As Object = p.GetValue(obj, Nothing)
            If TypeOf value Is Date Then
                row(prefix & p.Name) = CDate(value).ToString("yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture)
            ElseIf value IsNot Nothing Then
                row(prefix & p.Name) = Convert.ToString(value, CultureInfo.InvariantCulture)
            End If
        Next p
    End Sub

    Friend Shared Sub ReadFields(ByVal obj As Object, ByVal prefix As String, ByVal row As Dictionary(Of String, String))
        For Each p In StoredProperties(obj)
            Dim text As String = Nothing
            If Not row.TryGetValue(prefix & p.Name, text) Then Continue For
            Dim t As Type = If(Nullable.GetUnderlyingType(p.PropertyType), p.PropertyType)
            If t Is GetType(Date) Then
                p.SetValue(obj, Date.Parse(text, CultureInfo.InvariantCulture), Nothing)
            Else
                p.SetValue(obj, Convert.ChangeType(text, t, CultureInfo.InvariantCulture), Nothing)
            End If
        Next p
    End Sub
End Class

''' <summary>
''' A QA test: TagID is the affected PID, SourceTagID the test PID, XValue the test details.
''' </summary>
Public Class QATestRecord
    Inherits HostRecord
    Public Property TagID As Integer
    Public Property SourceTagID As Integer
    Public Property Parameter As String = ""
    Public Property SpanScale As String = ""
    Public Property TestType As String = ""
    Public Property XValue As String = ""
    Public Property QAStartDate As Date?
    Public Property QAEndDate As Date?
    Public Property Result As String = ""

    Public Sub SetQAStartDateToNull()
        QAStartDate = Nothing
    End Sub

    Public Sub SetQAEndDateToNull()
        QAEndDate = Nothing
    End Sub
End Class

''' <summary>
''' An occurrence: an excursion, a downtime or both, of the affected PID from StartDate on, lasting
''' Duration minutes.
''' </summary>
Public Class OccurrenceRecord
    Inherits HostRecord
    Public Property AffectedPID As Integer
    Public Property StartDate As Date?
    Public Property Duration As Integer
    Public Property NValue As Decimal?
    Public Property TextValue As String = ""
    Public Property MC As Integer?
    Public Property HasDowntime As Boolean
    Public Property Downtime_PID As Integer
    Public Property Downtime_Reason As String = ""
    Public Property Downtime_Action As String = ""
    Public Property Downtime_Excludable As Boolean
    Public Property Downtime_Category As String = ""
    Public Property HasExcursion As Boolean
    Public Property Excursion_PID As Integer
    Public Property Excursion_Reason As String = ""
    Public Property Excursion_Action As String = ""
    Public Property Excursion_Excludable As Boolean
    Public Property Excursion_Category As String = ""
    Public Property Excursion_Limit As String = ""
    Public Property Excursion_LimitPID As Integer
End Class

''' <summary>
''' One injection of a daily calibration test (a zero or an upscale gas).
''' </summary>
Public Class CalInjectionRecord
    Friend Test As DailyQATestRecord

    Public Property AffectedPID As Integer
    Public Property CalibrationPID As Integer
    Public Property ComponentID As String = ""
    Public Property SystemID As String = ""
    Public Property AnalyzerScale As String = ""
    Public Property GasLevel As String = ""
    Public Property Regulations As String = ""
    Public Property OnlineStatus As String = ""
    Public Property TStamp As Date?
    Public Property InjectionEndTime As Date?
    Public Property DAHSTStamp As Date?
    Public Property InstrumentSpan As Decimal?
    Public Property ReferenceValue As Decimal?
    Public Property MeasuredValue As Decimal?
    Public Property AllowableDrift As Decimal?
    Public Property AbsoluteDrift As Boolean
    Public Property FailAbove As Boolean
    Public Property FailBelow As Boolean
    Public Property FailOOC As Boolean
    Public Property FailOOC5Day As Boolean
    Public Property Manual As Boolean
    Public Property CylinderID As String = ""
    Public Property CylinderVendorID As String = ""
    Public Property GasTypeCode As String = ""
    Public Property CylinderExpirationDate As Date?
    Public Property FailExpiredCylinder As Boolean

    Public Sub SetCylinderExpirationToNull()
        CylinderExpirationDate = Nothing
    End Sub
End Class

''' <summary>
''' A daily calibration test: a zero and an upscale injection, either of which may be missing. The
''' test's own fields are those of its upscale injection, or of the zero one when it has none.
''' </summary>
Public Class DailyQATestRecord
    Inherits HostRecord
    Public ReadOnly Property ZeroInjectionRecord As CalInjectionRecord
    Public ReadOnly Property UpscaleInjectionRecord As CalInjectionRecord

    Private ReadOnly Property Lead As CalInjectionRecord
        Get
            Return If(UpscaleInjectionRecord, ZeroInjectionRecord)
        End Get
    End Property

    Public ReadOnly Property AffectedPID As Integer
        Get
            Return If(Lead Is Nothing, 0, Lead.AffectedPID)
        End Get
    End Property

    Public ReadOnly Property TestType As String
        Get
            Return If(Lead Is Nothing, "", Lead.AnalyzerScale)
        End Get
    End Property

    Public ReadOnly Property ComponentID As String
        Get
            Return If(Lead Is Nothing, "", Lead.ComponentID)
        End Get
    End Property

    Public ReadOnly Property InstrumentSpan As Decimal?
        Get
            Return If(Lead Is Nothing, Nothing, Lead.InstrumentSpan)
        End Get
    End Property

    Public ReadOnly Property TestTime As Date?
        Get
            Return If(Lead Is Nothing, Nothing, Lead.TStamp)
        End Get
    End Property

    Public ReadOnly Property IsTestOffline As Boolean
        Get
            Return (ZeroInjectionRecord IsNot Nothing AndAlso ZeroInjectionRecord.OnlineStatus = "OFFLINE") OrElse
                   (UpscaleInjectionRecord IsNot Nothing AndAlso UpscaleInjectionRecord.OnlineStatus = "OFFLINE")
        End Get
    End Property

    ''' <summary>
    ''' Takes an injection out of the test; False when it is not one of the test's.
    ''' </summary>
    Friend Function RemoveInjection(ByVal injection As CalInjectionRecord) As Boolean
        If injection Is Nothing Then Return False
        If injection Is _ZeroInjectionRecord Then
            _ZeroInjectionRecord = Nothing
        ElseIf injection Is _UpscaleInjectionRecord Then
            _UpscaleInjectionRecord = Nothing
        Else
            Return False
        End If
        Return True
    End Function

    Friend Overrides Function ToRow() As Dictionary(Of String, String)
        Dim row As Dictionary(Of String, String) = MyBase.ToRow()
        If ZeroInjectionRecord IsNot Nothing Then row("Zero") = "1" : WriteFields(ZeroInjectionRecord, "Zero.", row)
        If UpscaleInjectionRecord IsNot Nothing Then row("Upscale") = "1" : WriteFields(UpscaleInjectionRecord, "Upscale.", row)
        Return row
    End Function

    Friend Overrides Sub FromRow(ByVal row As Dictionary(Of String, String))
        MyBase.FromRow(row)
        If row.ContainsKey("Zero") Then _ZeroInjectionRecord = ReadInjection(row, "Zero.")
        If row.ContainsKey("Upscale") Then _UpscaleInjectionRecord = ReadInjection(row, "Upscale.")
    End Sub

    Private Function ReadInjection(ByVal row As Dictionary(Of String, String), ByVal prefix As String) As CalInjectionRecord
        Dim injection As New CalInjectionRecord With {.Test = Me}
        ReadFields(injection, prefix, row)
        Return injection
    End Function
End Class

Public Class CGALinInjectionRecord
    Public Property GasLevel As String = ""
    Public Property InjectionTime As Date?
    Public Property ReferenceValue As Decimal?
    Public Property CEMSResponse As Decimal?
End Class

''' <summary>
''' A protocol gas cylinder used by a linearity test.
''' </summary>
Public Class CGALinBottleRecord
    Public Property GasLevel As String = ""
    Public Property CylinderID As String = ""
    Public Property VendorID As String = ""
    Public Property GasCode As String = ""
    Public Property Expiration As Date?

    Public Sub SetCylinderExpirationToNull()
        Expiration = Nothing
    End Sub
End Class

''' <summary>
''' A linearity (CGA/Lin) test with its injections and cylinders, in the order they were made.
''' </summary>
Public Class CGALinTestRecord
    Inherits HostRecord
    Public Property CGALinPID As Integer
    Public Property TStamp As Date?
    Public Property ComponentID As String = ""
    Public Property SystemID As String = ""
    Public Property AnalyzerScale As String = ""
    Public Property Reasons As String = ""
    Public Property IsAborted As Boolean
    Public Property IsGracePeriod As Boolean
    Public ReadOnly Property Injections As CGALinInjectionRecord() = {}
    Public ReadOnly Property Bottles As CGALinBottleRecord() = {}

    Friend Overrides Function ToRow() As Dictionary(Of String, String)
        Dim row As Dictionary(Of String, String) = MyBase.ToRow()
        For idx As Integer = 0 To Injections.Length - 1
            row("Inj" & idx) = "1"
            WriteFields(Injections(idx), "Inj" & idx & ".", row)
        Next idx
        For idx As Integer = 0 To Bottles.Length - 1
            row("Bottle" & idx) = "1"
            WriteFields(Bottles(idx), "Bottle" & idx & ".", row)
        Next idx
        Return row
    End Function

    Friend Overrides Sub FromRow(ByVal row As Dictionary(Of String, String))
        MyBase.FromRow(row)
        Dim injections As New List(Of CGALinInjectionRecord)
        Do While row.ContainsKey("Inj" & injections.Count)
            Dim injection As New CGALinInjectionRecord
            ReadFields(injection, "Inj" & injections.Count & ".", row)
            injections.Add(injection)
        Loop
        _Injections = injections.ToArray()
        Dim bottles As New List(Of CGALinBottleRecord)
        Do While row.ContainsKey("Bottle" & bottles.Count)
            Dim bottle As New CGALinBottleRecord
            ReadFields(bottle, "Bottle" & bottles.Count & ".", row)
            bottles.Add(bottle)
        Loop
        _Bottles = bottles.ToArray()
    End Sub
End Class

''' <summary>
''' An AER2 (Alberta) reporting configuration record; the codes are ";"-separated lists.
''' </summary>
Public Class AER2Record
    Inherits HostRecord
    Public Property ApprovalID As Integer
    Public Property StationID As Integer
    Public Property RecordType As String = ""
    Public Property ReportPID As Integer?
    Public Property AvailPID As Integer?
    Public Property ReportVMVCode As Integer?
    Public Property AvailVMVCode As Integer?
    Public Property ReportSamplingCodes As String = ""
    Public Property AvailSamplingCodes As String = ""
    Public Property Extra As String = ""
End Class

Public Class PADEPRecord
    Inherits HostRecord
    Public Property RecordType As String = ""
    Public Property SourceText As String = ""
    Public Property Description As String = ""
End Class

Public Class BreezeECMPSRecord
    Inherits HostRecord
    Public Property ItemName As String = ""
    Public Property DataSource As String = ""
End Class

''' <summary>
''' One stored value of a PID: a number or a text, or null, with its monitor code and extra XML.
''' Stored as a row T, V (the value as text; absent when null), MC, X and O.
''' </summary>
Public Class DataPointRecord
    Friend Text As String

    Public ReadOnly Property TStamp As Date
    Public Property MC As Integer?
    Public Property XValueXML As String = ""
    Public Property OccDataXML As String = ""

    Friend Sub New(ByVal tstamp As Date)
        _TStamp = tstamp
    End Sub

    Public Property NValue As Decimal?
        Get
            Dim number As Decimal
            If Text IsNot Nothing AndAlso Decimal.TryParse(Text, NumberStyles.Float, CultureInfo.InvariantCulture, number) Then Return number
            Return Nothing
        End Get
        Set(ByVal value As Decimal?)
            Text = If(value.HasValue, value.Value.ToString(CultureInfo.InvariantCulture), Nothing)
        End Set
    End Property

    Public ReadOnly Property IsNValueNull As Boolean
        Get
            Return Not NValue.HasValue
        End Get
    End Property

    Public Sub SetNValueToNull()
        Text = Nothing
    End Sub

    Public ReadOnly Property IsMCNull As Boolean
        Get
            Return Not MC.HasValue
        End Get
    End Property

    Public Sub SetMCToNull()
        MC = Nothing
    End Sub

    Friend Function ToRow() As Dictionary(Of String, String)
        Dim row As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        row("T") = TStamp.ToString("yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture)
        If Text IsNot Nothing Then row("V") = Text
        If MC.HasValue Then row("MC") = CStr(MC.Value)
        If XValueXML <> "" Then row("X") = XValueXML
        If OccDataXML <> "" Then row("O") = OccDataXML
        Return row
    End Function

    Friend Shared Function FromRow(ByVal row As Dictionary(Of String, String)) As DataPointRecord
        Dim point As New DataPointRecord(Date.Parse(row("T"), CultureInfo.InvariantCulture))
        Dim text As String = Nothing
        If row.TryGetValue("V", text) Then point.Text = text
        If row.TryGetValue("MC", text) Then point.MC = CInt(text)
        If row.TryGetValue("X", text) Then point.XValueXML = text
        If row.TryGetValue("O", text) Then point.OccDataXML = text
        Return point
    End Function
End Class
