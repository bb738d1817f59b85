' Holds a list of field definitions, each mapping a tag name to a value type, default, format and
' a source with arguments. XDP_Config owns the XDP_ConfigField array, grows it one entry at a
' time, looks entries up by tag name, and exposes it for XML serialization through ConfigFields.
Option Explicit On
Imports System.Xml.Serialization


Public Class XDP_ConfigField
    ' Note: generally following the mapping from CeDAR ExportPublishing's Field class
    Public Description As String = ""
    Public TagName As String = ""
    Public Type As XDP_ConfigField.Field_Type
    Public DefaultValue As String = ""
    Public Format As String = ""
    Public Source As XDP_ConfigField.Source_Code = Source_Code.SCNone
    Public SourceType As XDP_ConfigField.Source_Type = Source_Type.STUnknown
    Public SourceArgs As String = ""

    Public Enum Field_Type
        FTText
        FTDate
        FTNumeric
        FTBoolean
    End Enum

    Public Enum Source_Code
        SCNone
        SCOperatingTime
        SCVariable
        SCPID
        SCDowntime
        SCDowntimeOther
        SCExceedence
        SCExceedenceOther
        SCTagSum
        SCTagMultiply
        SCTagDivide
        SCTagSubtract
    End Enum

    Public Enum Source_Type
        STUnknown
        STPID
        STCalculation
        STVariable
    End Enum

    Public Sub New()

    End Sub

    ''' <summary>
    ''' TagName is trimmed on the way in, so it must not be Nothing; the other values are stored as
    ''' given.
    ''' </summary>
    Public Sub New(ByVal TagName As String, ByVal Type As XDP_ConfigField.Field_Type, ByVal DefaultValue As String, ByVal Format As String, _
                   ByVal Source As XDP_ConfigField.Source_Code, ByVal SourceType As XDP_ConfigField.Source_Type, ByVal SourceArgs As String, Optional ByVal Description As String = "")
        Me.TagName = TagName.Trim
        Me.Type = Type
        Me.DefaultValue = DefaultValue
        Me.Format = Format
        Me.Source = Source
        Me.SourceType = SourceType
        Me.SourceArgs = SourceArgs
        Me.Description = Description
    End Sub

End Class

Public Class XDP_Config
    <XmlIgnore()> Private Fields() As XDP_ConfigField

    Public Sub New()
    End Sub

    ''' <summary>
    ''' The config keeps the caller's array itself, replacing the array the ReDim allocates, so
    ''' later changes through either reference are seen by both.
    ''' </summary>
    Public Sub New(ByVal Fields() As XDP_ConfigField)
        ReDim Me.Fields(Fields.GetUpperBound(0))
        Me.Fields = Fields
    End Sub

    ''' <summary>
    ''' With no array yet, a one-slot array is created; otherwise the array grows by one. For
    ''' example, upper bound 1 becomes 2 and the new field lands at index 2.
    ''' </summary>
    Public Sub Add(ByVal Field As XDP_ConfigField)
        If Not Fields Is Nothing Then
            ReDim Preserve Fields(Fields.GetUpperBound(0) + 1)
        Else
            ReDim Fields(0)
        End If
        Fields(Fields.GetUpperBound(0)) = Field
    End Sub

    ''' <summary>
    ''' Matching trims and upper-cases both sides, so " rate" finds "RATE". The first match wins.
    ''' Nothing is returned when no tag matches. At least one field must have been added first.
    ''' </summary>
    Public Function GetConfigFieldByTagname(ByVal TagName As String) As XDP_ConfigField
        Dim idx As Integer
        For idx = 0 To Fields.GetUpperBound(0)
            If Fields(idx).TagName.Trim.ToUpper = TagName.Trim.ToUpper Then
                Return Fields(idx)
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Serializes as an XDP_ConfigFields element with one XDP_ConfigField child per entry, and null
    ''' entries are allowed.
    ''' </summary>
    <XmlArrayItem("XDP_ConfigField", IsNullable:=True), XmlArray("XDP_ConfigFields")> _
    Public Property ConfigFields() As XDP_ConfigField()
        Get
            Return Fields
        End Get
        Set(ByVal Value() As XDP_ConfigField)
            Fields = Value
        End Set
    End Property
End Class
