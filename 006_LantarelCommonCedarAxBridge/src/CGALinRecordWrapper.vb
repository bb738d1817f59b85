Option Explicit On
Imports Lantarel.Common.General

''' <summary>
''' Typed wrapper over a late-bound linearity (CGA/Lin) test: the test's own fields, its gas
''' injections and its protocol gas bottles. Failures are reported under per-accessor CCAXB codes
''' and never thrown. DIWrapper.SaveCGALin writes the wrapped object back.
''' </summary>
Public Class CGALinRecordWrapper

    Friend mcomCGALinWrapper As Object

    Private Sub New()
    End Sub

    Public Sub New(ByVal obj As Object)
        If obj Is Nothing Then Throw New ArgumentNullException
        mcomCGALinWrapper = obj
    End Sub

    Private Function GetField(ByVal name As String, ByVal code As String) As Object
        Return LateBoundField.GetField(mcomCGALinWrapper, name, code)
    End Function

    Private Sub SetField(ByVal name As String, ByVal value As Object, ByVal code As String)
        LateBoundField.SetField(mcomCGALinWrapper, name, value, code)
    End Sub

    ''' <summary>
    ''' The PID of the linearity test; 0 when it is not a number.
    ''' </summary>
    Public ReadOnly Property TestPID() As Integer
        Get
            Dim obj As Object = GetField("CGALinPID", "CCAXB-0362")
            If IsNumeric(obj) Then Return CInt(obj)
            Return 0
        End Get
    End Property

    Public ReadOnly Property CID() As String
        Get
            Return CStr(GetField("ComponentID", "CCAXB-0363"))
        End Get
    End Property

    Public ReadOnly Property MID() As String
        Get
            Return CStr(GetField("SystemID", "CCAXB-0364"))
        End Get
    End Property

    ''' <summary>
    ''' Stored by name, like the gas levels; a name not in the enum reads as UNKNOWN.
    ''' </summary>
    Public Property AnalyzerSpanScaleCode() As CGALinAnalyzerScaleEnum
        Get
            Dim scale As String = CStr(GetField("AnalyzerScale", "CCAXB-0365"))
            If scale IsNot Nothing AndAlso [Enum].IsDefined(GetType(CGALinAnalyzerScaleEnum), scale) Then
                Return CType([Enum].Parse(GetType(CGALinAnalyzerScaleEnum), scale), CGALinAnalyzerScaleEnum)
            End If
            Return CGALinAnalyzerScaleEnum.UNKNOWN
        End Get
        Set(ByVal value As CGALinAnalyzerScaleEnum)
            SetField("AnalyzerScale", If(value <> CGALinAnalyzerScaleEnum.UNKNOWN, value.ToString, ""), "CCAXB-0366")
        End Set
    End Property

    Public Property IsAborted() As Boolean
        Get
            Return CBool(If(GetField("IsAborted", "CCAXB-0367"), False))
        End Get
        Set(ByVal value As Boolean)
            SetField("IsAborted", value, "CCAXB-0368")
        End Set
    End Property

    Public Property IsGracePeriod() As Boolean
        Get
            Return CBool(If(GetField("IsGracePeriod", "CCAXB-0369"), False))
        End Get
        Set(ByVal value As Boolean)
            SetField("IsGracePeriod", value, "CCAXB-0370")
        End Set
    End Property

    ''' <summary>
    ''' Stored by name in the record's Reasons field; a name not in the enum reads as UNKNOWN.
    ''' </summary>
    Public Property ReasonCode() As CGALinTestReasonEnum
        Get
            Dim reason As String = CStr(GetField("Reasons", "CCAXB-0371"))
            If reason IsNot Nothing AndAlso [Enum].IsDefined(GetType(CGALinTestReasonEnum), reason) Then
                Return CType([Enum].Parse(GetType(CGALinTestReasonEnum), reason), CGALinTestReasonEnum)
            End If
            Return CGALinTestReasonEnum.UNKNOWN
        End Get
        Set(ByVal value As CGALinTestReasonEnum)
            SetField("Reasons", If(value <> CGALinTestReasonEnum.UNKNOWN, value.ToString, ""), "CCAXB-0372")
        End Set
    End Property

    ''' <summary>
    ''' The record's injections or bottles as an array; an empty array when it has none.
    ''' </summary>
    Private Function GetArray(ByVal name As String, ByVal code As String) As Object()
        Dim obj As Object = GetField(name, code)
        If obj IsNot Nothing AndAlso IsArray(obj) Then Return CType(obj, Object())
        Return New Object() {}
    End Function

    Public ReadOnly Property Injections_Count() As Integer
        Get
            Return GetArray("Injections", "CCAXB-0373").Length
        End Get
    End Property

    Public ReadOnly Property Injections_Item(ByVal index As Integer) As CGALinInjectionWrapper
        Get
            Return New CGALinInjectionWrapper(GetArray("Injections", "CCAXB-0374")(index))
        End Get
    End Property

    Public ReadOnly Property Bottles_Count() As Integer
        Get
            Return GetArray("Bottles", "CCAXB-0375").Length
        End Get
    End Property

    Public ReadOnly Property Bottles_Item(ByVal index As Integer) As CGALinProtocolGasWrapper
        Get
            Return New CGALinProtocolGasWrapper(GetArray("Bottles", "CCAXB-0376")(index))
        End Get
    End Property

    ''' <summary>
    ''' Indices, in record order, of the injections at this gas level; Nothing when there are none.
    ''' </summary>
    Public Function IndicesForInjections(ByVal gasLevel As CGALinGasLevelEnum) As Integer()
        Return IndicesAtLevel(Injections_Count, Function(idx) Injections_Item(idx).GasLevelCode, gasLevel)
    End Function

    ''' <summary>
    ''' Indices, in record order, of the bottles at this gas level; Nothing when there are none.
    ''' </summary>
    Public Function IndicesForBottles(ByVal gasLevel As CGALinGasLevelEnum) As Integer()
        Return IndicesAtLevel(Bottles_Count, Function(idx) Bottles_Item(idx).GasLevelCode, gasLevel)
    End Function

    Private Shared Function IndicesAtLevel(ByVal count As Integer, ByVal levelAt As Func(Of Integer, CGALinGasLevelEnum), ByVal gasLevel As CGALinGasLevelEnum) As Integer()
        Dim indices As Integer() = Enumerable.Range(0, count).Where(Function(idx) levelAt(idx) = gasLevel).ToArray()
        Return If(indices.Length = 0, Nothing, indices)
    End Function

End Class
