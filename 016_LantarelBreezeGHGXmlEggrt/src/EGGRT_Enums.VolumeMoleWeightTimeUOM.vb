' Defines three unit-of-measure enumerations, for volume, molecular weight and time, that
' XmlSerializer uses to read and write unit values in the ghg namespace. A member with an
' XmlEnumAttribute is written as that text, so CubicMeters appears as "Cubic Meters", while
' members without one, such as Gallons or scf, are written under their member name. Each enum
' gives blank the value 0 and the empty string, so an unset field, which defaults to 0, serializes
' as an empty unit. Reading text that matches no member's XML name makes deserialization fail.
Option Explicit On

Imports System
Imports System.Xml.Serialization

''' <summary>
''' XML names are matched exactly, case and spaces included, so "barrels per day" reads as
''' barrelsperday but "Barrels per day" does not; volumes and volume rates share this one type.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Enum volUOM
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("")>  _
    blank = 0
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Cubic Meters")>  _
    CubicMeters = 1
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Standard Cubic Meters")>  _
    StandardCubicMeters = 2
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Cubic Feet")>  _
    CubicFeet = 3
    
    '''<remarks/>
    Gallons = 4
    
    '''<remarks/>
    Liters = 5
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Barrels of Liquid Fuel")>  _
    BarrelsofLiquidFuel = 6
    
    '''<remarks/>
    scf = 7
    
    '''<remarks/>
    Mscf = 8
    
    '''<remarks/>
    MMscf = 9
    
    '''<remarks/>
    bbl = 10
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Million bbl")>  _
    Millionbbl = 11
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("barrels per year")>  _
    barrelsperyear = 12
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("barrels per day")>  _
    barrelsperday = 13
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("thousand barrels")>  _
    thousandbarrels = 14
    
    '''<remarks/>
    barrels = 15
    
    '''<remarks/>
    acf = 16
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("million actual cubic feet per year")>  _
    millionactualcubicfeetperyear = 17
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Enum molewtUOM
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("")>  _
    blank = 0
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("kg/kg-mole")>  _
    kgkgmole = 1
End Enum

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Enum timeUOM
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("")>  _
    blank = 0
    
    '''<remarks/>
    Hours = 1
    
    '''<remarks/>
    Minutes = 2
    
    '''<remarks/>
    Seconds = 3
    
    '''<remarks/>
    Days = 4
End Enum
