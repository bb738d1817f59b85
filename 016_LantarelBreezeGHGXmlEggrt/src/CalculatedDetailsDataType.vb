' Wraps one calculated figure for XML. The element text lives in a single string field. The
' serializer reads and writes that field through CalculatedValue, while callers working with
' numbers use CalculatedValue_, which converts to and from that same string. OverrideIndicator is
' written only when it differs from the blank enum member.
Imports System.Xml.Serialization

<System.SerializableAttribute(), _
System.ComponentModel.DesignerCategoryAttribute("code"), _
System.Diagnostics.DebuggerStepThroughAttribute(), _
System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
System.Xml.Serialization.XmlRootAttribute("CalculatedDetails", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=False)> _
Public Class CalculatedDetailsDataType

    <XmlIgnore()> _
    Public Property CalculatedValue_() As Nullable(Of Decimal)
        Get
            ' IsNumeric and CDec follow Visual Basic's current-culture conversion rules. Text such
            ' as "abc", or Nothing, yields an empty Nullable rather than an exception.
            If IsNumeric(Me.calculatedValueField) Then
                Return CDec(calculatedValueField)
            Else
                Return New Nullable(Of Decimal)
            End If
        End Get
        Set(ByVal value As Nullable(Of Decimal))
            If value.HasValue Then
                ' CStr also formats by the current culture. Clearing with an empty Nullable stores
                ' Nothing, so the element drops out of the XML instead of being written empty.
                calculatedValueField = CStr(value.Value)
            Else
                calculatedValueField = Nothing
            End If
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute()> _
    Public Property CalculatedValue() As String
        Get
            Return Me.calculatedValueField
        End Get
        Set(ByVal value As String)
            Me.calculatedValueField = value
        End Set
    End Property

    Private calculatedValueField As String

    Public Property OverrideIndicator() As IndicatorDataType
        Get
            Return Me.overrideIndicatorField
        End Get
        Set(ByVal value As IndicatorDataType)
            Me.overrideIndicatorField = value
        End Set
    End Property

    Private overrideIndicatorField As IndicatorDataType

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property OverrideIndicatorSpecified() As Boolean
        Get
            ' Computed on each read. The setter discards whatever it is given, so a Specified flag
            ' read back from XML cannot change the outcome.
            Return Not (Me.overrideIndicatorField = IndicatorDataType.blank)
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

End Class
