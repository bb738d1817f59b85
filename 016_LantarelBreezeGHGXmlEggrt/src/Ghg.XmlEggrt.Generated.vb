Option Strict Off
Option Explicit On

Imports System
Imports System.Xml.Serialization


''' <summary>
''' These types carry the xsd GeneratedCode marker, so hand edits here are lost if the file is
''' regenerated from the schema.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"),  _
 System.Xml.Serialization.XmlRootAttribute("AffiliationStatusText", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=false)>  _
Public Enum AffiliationStatusTextDataType
	
	'''<remarks/>
	A
	
	'''<remarks/>
	I
	
	'''<remarks/>
	<System.Xml.Serialization.XmlEnumAttribute("")>  _
	Item
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Enum BoilerHeatUOM
	
	'''<remarks/>
	<System.Xml.Serialization.XmlEnumAttribute("")>  _
	blank
	
	'''<remarks/>
	<System.Xml.Serialization.XmlEnumAttribute("mmBtu/pounds steam")>  _
	mmBtupoundssteam
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Enum C13CarbonFFactorUOM
	
	'''<remarks/>
	<System.Xml.Serialization.XmlEnumAttribute("")>  _
	blank
	
	'''<remarks/>
	<System.Xml.Serialization.XmlEnumAttribute("scf CO2/mmBtu")>  _
	scfCO2mmBtu
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Enum C13HighHeatValueUOM
	
	'''<remarks/>
	<System.Xml.Serialization.XmlEnumAttribute("")>  _
	blank
	
	'''<remarks/>
	<System.Xml.Serialization.XmlEnumAttribute("Btu/pound")>  _
	Btupound
	
	'''<remarks/>
	<System.Xml.Serialization.XmlEnumAttribute("Btu/gallon")>  _
	Btugallon
	
	'''<remarks/>
	<System.Xml.Serialization.XmlEnumAttribute("Btu/scf")>  _
	Btuscf
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Enum C13VffUOM
	
	'''<remarks/>
	<System.Xml.Serialization.XmlEnumAttribute("")>  _
	blank
	
	'''<remarks/>
	scf
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Enum CEMSMonitoringUnitType
	
	'''<remarks/>
	<System.Xml.Serialization.XmlEnumAttribute("Single process/process unit exhausts to dedicated stack")>  _
	Singleprocessprocessunitexhauststodedicatedstack
	
	'''<remarks/>
	<System.Xml.Serialization.XmlEnumAttribute("Multiple processes/process units share common stack")>  _
	Multipleprocessesprocessunitssharecommonstack
	
	'''<remarks/>
	<System.Xml.Serialization.XmlEnumAttribute("Process/stationary combustion units share common stack")>  _
	Processstationarycombustionunitssharecommonstack
	
	'''<remarks/>
	<System.Xml.Serialization.XmlEnumAttribute("Industrial process or process unit shares a common stack with a stationary fuel")>  _
	Industrialprocessorprocessunitsharesacommonstackwithastationaryfuel
	
	'''<remarks/>
	<System.Xml.Serialization.XmlEnumAttribute("Single industrial process or process unit that exhausts to a dedicated stack")>  _
	Singleindustrialprocessorprocessunitthatexhauststoadedicatedstack
	
	'''<remarks/>
	<System.Xml.Serialization.XmlEnumAttribute("Multiple industrial processes or process units share a common stack")>  _
	Multipleindustrialprocessesorprocessunitsshareacommonstack
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"),  _
 System.Xml.Serialization.XmlRootAttribute("ComplianceMilestoneStatusText", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=false)>  _
Public Enum ComplianceMilestoneStatusTextDataType
	
	'''<remarks/>
	<System.Xml.Serialization.XmlEnumAttribute("Implemented by Due Date(s)")>  _
	ImplementedbyDueDates
	
	'''<remarks/>
	<System.Xml.Serialization.XmlEnumAttribute("Implemented by Determination Date, but Later than Due Date(s)")>  _
	ImplementedbyDeterminationDatebutLaterthanDueDates
	
	'''<remarks/>
	<System.Xml.Serialization.XmlEnumAttribute("Not Implemented by Due Date(s) or Determination Date")>  _
	NotImplementedbyDueDatesorDeterminationDate
	
	'''<remarks/>
	<System.Xml.Serialization.XmlEnumAttribute("")>  _
	Item
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"),  _
 System.Xml.Serialization.XmlRootAttribute("ComplianceMilestoneViolationResponseIndicator", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=false)>  _
Public Enum ComplianceMilestoneViolationResponseIndicatorDataType
	
	'''<remarks/>
	Y
	
	'''<remarks/>
	N
	
	'''<remarks/>
	<System.Xml.Serialization.XmlEnumAttribute("")>  _
	Item
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"),  _
 System.Xml.Serialization.XmlRootAttribute("ComplianceScheduleIndicator", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=false)>  _
Public Enum ComplianceScheduleIndicatorDataType
	
	'''<remarks/>
	Y
	
	'''<remarks/>
	N
	
	'''<remarks/>
	<System.Xml.Serialization.XmlEnumAttribute("")>  _
	Item
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"),  _
 System.Xml.Serialization.XmlRootAttribute("ElectronicAddressTypeName", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=false)>  _
Public Enum ElectronicAddressTypeNameDataType
	
	'''<remarks/>
	Email
	
	'''<remarks/>
	Internet
	
	'''<remarks/>
	Intranet
	
	'''<remarks/>
	HTTP
	
	'''<remarks/>
	FTP
	
	'''<remarks/>
	Telnet
	
	'''<remarks/>
	<System.Xml.Serialization.XmlEnumAttribute("")>  _
	Item
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"),  _
 System.Xml.Serialization.XmlRootAttribute("FederalFacilityIndicator", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=false)>  _
Public Enum FederalFacilityIndicatorDataType
	
	'''<remarks/>
	Y
	
	'''<remarks/>
	N
	
	'''<remarks/>
	<System.Xml.Serialization.XmlEnumAttribute("")>  _
	Item
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Enum FuelCarbonContentUOM
	
	'''<remarks/>
	<System.Xml.Serialization.XmlEnumAttribute("")>  _
	blank
	
	'''<remarks/>
	<System.Xml.Serialization.XmlEnumAttribute("percent by weight, expressed as a decimal fraction")>  _
	percentbyweightexpressedasadecimalfraction
	
	'''<remarks/>
	<System.Xml.Serialization.XmlEnumAttribute("kg C per gallon")>  _
	kgCpergallon
	
	'''<remarks/>
	<System.Xml.Serialization.XmlEnumAttribute("kg C per kg")>  _
	kgCperkg
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Enum FuelQuantityGasUOM
	
	'''<remarks/>
	<System.Xml.Serialization.XmlEnumAttribute("")>  _
	blank
	
	'''<remarks/>
	<System.Xml.Serialization.XmlEnumAttribute("scf/year")>  _
	scfyear
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Enum FuelQuantityLiquidUOM
	
	'''<remarks/>
	<System.Xml.Serialization.XmlEnumAttribute("")>  _
	blank
	
	'''<remarks/>
	<System.Xml.Serialization.XmlEnumAttribute("gallons/year")>  _
	gallonsyear
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Enum FuelQuantitySolidUOM
	
	'''<remarks/>
	<System.Xml.Serialization.XmlEnumAttribute("")>  _
	blank
	
	'''<remarks/>
	<System.Xml.Serialization.XmlEnumAttribute("short tons/year")>  _
	shorttonsyear
End Enum
