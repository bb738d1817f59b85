''' <summary>
''' Three element types for the facility totals, each holding a decimal as the element's text plus a
''' massUOM attribute. Value carries the raw text to and from the XmlSerializer. Value_ gives a
''' Nullable(Of Decimal) view of the same field using invariant-culture parsing and formatting, so
''' the text does not depend on regional settings. massUOMSpecified keeps the unit attribute out of
''' the XML while it is blank. The classes share no state and differ only in name.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
System.SerializableAttribute(), _
System.Diagnostics.DebuggerStepThroughAttribute(), _
System.ComponentModel.DesignerCategoryAttribute("code"), _
System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class FacilitySiteAllDetailsTotalNonBiogenicCO2eFacilitySubpartsCtoJJ

    Private massUOMField As massUOM

    ''' <summary>
    ''' The single store behind both Value and Value_; no parsed copy is cached, so each Value_ read
    ''' parses afresh.
    ''' </summary>
    Private valueField As String

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property Value_() As Nullable(Of Decimal)
        Get
            Dim parsed As Decimal
            ' NumberStyles.Number allows a sign, a decimal point, thousands separators and
            ' surrounding spaces, so "1,234.50" reads as 1234.50. "1.2E3", "abc" or Nothing give
            ' an empty Nullable instead of an error.
            If Decimal.TryParse(Me.valueField, System.Globalization.NumberStyles.Number, System.Globalization.CultureInfo.InvariantCulture, parsed) Then
                Return parsed
            Else
                Return New Nullable(Of Decimal)
            End If
        End Get
        Set(ByVal value As Nullable(Of Decimal))
            If value.HasValue Then
                ' Decimal keeps its scale when formatted, so 12.50D is written as "12.50". An
                ' empty Nullable stores Nothing, which clears the text.
                valueField = value.Value.ToString(System.Globalization.CultureInfo.InvariantCulture)
            Else
                valueField = Nothing
            End If
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property massUOM() As massUOM
        Get
            Return Me.massUOMField
        End Get
        Set(ByVal value As massUOM)
            Me.massUOMField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property massUOMSpecified() As Boolean
        Get
            ' Compares against the blank member, so the attribute appears only after a real unit
            ' such as MetricTons is assigned, as FacilitySiteAllDetails.Calculate_ does.
            Return (Me.massUOMField <> Lantarel.BreezeGHG.XmlEggrt.massUOM.blank)
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    <System.Xml.Serialization.XmlTextAttribute()> _
    Public Property Value() As String
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As String)
            Me.valueField = value
        End Set
    End Property
End Class

''' <summary>
''' Same layout and conversions as the non-biogenic total; this type holds the biogenic CO2 total.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
System.SerializableAttribute(), _
System.Diagnostics.DebuggerStepThroughAttribute(), _
System.ComponentModel.DesignerCategoryAttribute("code"), _
System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class FacilitySiteAllDetailsTotalBiogenicCO2FacilitySubpartsCtoJJ

    Private massUOMField As massUOM

    Private valueField As String
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property Value_() As Nullable(Of Decimal)
        Get
            Dim parsed As Decimal
            ' Same invariant parsing as the non-biogenic total, so both totals round-trip their
            ' text the same way.
            If Decimal.TryParse(Me.valueField, System.Globalization.NumberStyles.Number, System.Globalization.CultureInfo.InvariantCulture, parsed) Then
                Return parsed
            Else
                Return New Nullable(Of Decimal)
            End If
        End Get
        Set(ByVal value As Nullable(Of Decimal))
            If value.HasValue Then
                valueField = value.Value.ToString(System.Globalization.CultureInfo.InvariantCulture)
            Else
                valueField = Nothing
            End If
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property massUOM() As massUOM
        Get
            Return Me.massUOMField
        End Get
        Set(ByVal value As massUOM)
            Me.massUOMField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property massUOMSpecified() As Boolean
        Get
            Return (Me.massUOMField <> Lantarel.BreezeGHG.XmlEggrt.massUOM.blank)
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    <System.Xml.Serialization.XmlTextAttribute()> _
    Public Property Value() As String
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As String)
            Me.valueField = value
        End Set
    End Property
End Class

''' <summary>
''' Same layout again, for the supplier total. FacilitySiteAllDetails.Calculate_ resets this one to
''' 0 in metric tons and adds nothing to it.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
System.SerializableAttribute(), _
System.Diagnostics.DebuggerStepThroughAttribute(), _
System.ComponentModel.DesignerCategoryAttribute("code"), _
System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class FacilitySiteAllDetailsTotalCO2eSupplierSubpartsKKtoPP

    Private massUOMField As massUOM

    Private valueField As String
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property Value_() As Nullable(Of Decimal)
        Get
            Dim parsed As Decimal
            If Decimal.TryParse(Me.valueField, System.Globalization.NumberStyles.Number, System.Globalization.CultureInfo.InvariantCulture, parsed) Then
                Return parsed
            Else
                Return New Nullable(Of Decimal)
            End If
        End Get
        Set(ByVal value As Nullable(Of Decimal))
            If value.HasValue Then
                valueField = value.Value.ToString(System.Globalization.CultureInfo.InvariantCulture)
            Else
                valueField = Nothing
            End If
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property massUOM() As massUOM
        Get
            Return Me.massUOMField
        End Get
        Set(ByVal value As massUOM)
            Me.massUOMField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property massUOMSpecified() As Boolean
        Get
            ' A blank unit leaves the attribute out even when the value text is set.
            Return (Me.massUOMField <> Lantarel.BreezeGHG.XmlEggrt.massUOM.blank)
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    <System.Xml.Serialization.XmlTextAttribute()> _
    Public Property Value() As String
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As String)
            Me.valueField = value
        End Set
    End Property
End Class
