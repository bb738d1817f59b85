' Holds one unit's or stack/pipe's monthly totals (CO2 kg, energy output MWh, operating hours,
' valid operating hours) for a year and month, shaped for XmlSerializer. The ID is written as a
' StackPipeID or UnitID element, chosen through USPIDElementName, which is computed from the ID,
' and its setter discards what deserialization assigns. Nullable values serialize as nil elements
' when empty. FirstDateOfMonth_ stays out of XML and is derived from Year and Month.
Imports Lantarel.Breeze.General

''' <summary>
''' Lantarel specific monthly data.
''' </summary>
''' <remarks></remarks>
Public Class LantarelNSPS4TMonthlyData

    '' Stack.

    ''' <remarks/>
    <System.Xml.Serialization.XmlElementAttribute("StackPipeID", GetType(String)), _
     System.Xml.Serialization.XmlElementAttribute("UnitID", GetType(String)), _
     System.Xml.Serialization.XmlChoiceIdentifierAttribute("USPIDElementName")> _
    Public Property USPID() As String

    ' Give them what they expect.

    ''' <remarks/>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property USPIDElementName() As USPIDChoiceType
        Get
            ' Because the choice follows from the ID text, an ID read under either element name is
            ' written back under the name IsStackOrPipeID picks.
            Return If(UnitStackPipeIDFunctions.IsStackOrPipeID(USPID), USPIDChoiceType.StackPipeID, USPIDChoiceType.UnitID)
        End Get
        Set(value As USPIDChoiceType)

        End Set
    End Property

    ' Period.

    ''' <remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)> _
    Public Property Year() As Integer?

    ''' <remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)> _
    Public Property Month() As Integer?

    ''' <remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public ReadOnly Property FirstDateOfMonth_() As Date?
        Get
            Try
                ' A null Year or Month, or a Month such as 13, throws here and the property
                ' returns Nothing.
                Return New Date(year:=Year.Value, month:=Month.Value, day:=1)
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property

    '' Data.

    ''' <remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)> _
    Public Property CO2Kg() As Decimal?

    ''' <remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)> _
    Public Property EnergyOutputMWh() As Decimal?

    ''' <remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)> _
    Public Property OpHours() As Integer?

    ''' <remarks/>
    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)> _
    Public Property ValidOpHours() As Integer?

End Class
