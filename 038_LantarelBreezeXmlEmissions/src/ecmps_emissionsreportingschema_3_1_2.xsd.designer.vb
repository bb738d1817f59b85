'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"),  _
 System.SerializableAttribute()>  _
Public Enum SulfurSampleTypeCodeType As Integer
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("")>  _
    novalue = -1
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("0")>  _
    code0 = 0
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("1")>  _
    code1 = 1
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("2")>  _
    code2 = 2
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("3")>  _
    code3 = 3
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("4")>  _
    code4 = 4
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("5")>  _
    code5 = 5
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("6")>  _
    code6 = 6
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("7")>  _
    code7 = 7
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("8")>  _
    code8 = 8
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("9")>  _
    code9 = 9
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("10")>  _
    code10 = 10

    ' Caller spelling: a missing-data substitute sample.
    Invalid = code7
End Enum
