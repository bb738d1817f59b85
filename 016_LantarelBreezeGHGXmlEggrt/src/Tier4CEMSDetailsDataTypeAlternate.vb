' Extends the Tier 4 CEMS details with a list of process unit names, for reporting where the CEMS
' summary covers units rather than a stack. When serialized on its own, the class uses the
' Tier4CEMSDetails root element. Each name is written as a UnitName element inside a
' ProcessUnitNames wrapper.
Imports System.Xml.Serialization

''' <summary>
''' This class supports the Subpart GHG Reporter which has a Tier 4 CEMS summary (unit inputs, not stack inputs)
''' </summary>
<System.SerializableAttribute(),  _
        System.ComponentModel.DesignerCategory("code"),  _
        System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
        System.Xml.Serialization.XmlRootAttribute("Tier4CEMSDetails", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=False),  _
        System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"),  _
        System.Diagnostics.DebuggerStepThroughAttribute()>  _
Public Class SubpartTier4CEMSDetailsDataType
    Inherits Tier4CEMSDetailsDataType

    ''' <summary>
    ''' Created empty, so callers can add unit names without a null check.
    ''' </summary>
    Private processUnitNamesField As List(Of UnitNamesDataTypeUnitName) = New List(Of UnitNamesDataTypeUnitName)

    <System.Xml.Serialization.XmlArrayItemAttribute("UnitName", IsNullable:=false)>  _
    Public Property ProcessUnitNames() As List(Of UnitNamesDataTypeUnitName)
        Get
            Return Me.processUnitNamesField
        End Get
        Set(ByVal Value As List(Of UnitNamesDataTypeUnitName))
            Me.processUnitNamesField = Value
        End Set
    End Property
End Class

<System.SerializableAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class UnitNamesDataTypeUnitName
    Inherits System.Object

    Private valueField As String

    ''' <summary>
    ''' The unit name becomes the UnitName element's text, with no attributes or child elements.
    ''' </summary>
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
