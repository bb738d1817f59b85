Imports System.Xml.Serialization

''' <summary>
''' Restricts a value to a fixed set of six-digit codes for XML in the namespace given by
''' XmlTypeAttribute. XmlSerializer writes and reads each member as the digit string in its
''' XmlEnumAttribute, not as the member name, and rejects any text outside this list when
''' deserializing. Integer values are implicit and follow declaration order from zero, so Item111110
''' is 0 and a field that is never assigned still serializes as "111110". Inserting a member shifts
''' the integer of every later member but leaves their XML text unchanged, which matters only where
''' the numbers themselves are stored or compared.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")>  _
Public Enum PrimaryNAICSCodeList
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("111110")>  _
    Item111110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("111120")>  _
    Item111120
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("111130")>  _
    Item111130
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("111140")>  _
    Item111140
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("111150")>  _
    Item111150
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("111160")>  _
    Item111160
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("111191")>  _
    Item111191
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("111199")>  _
    Item111199
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("111211")>  _
    Item111211
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("111219")>  _
    Item111219
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("111310")>  _
    Item111310
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("111320")>  _
    Item111320
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("111331")>  _
    Item111331
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("111332")>  _
    Item111332
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("111333")>  _
    Item111333
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("111334")>  _
    Item111334
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("111335")>  _
    Item111335
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("111336")>  _
    Item111336
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("111339")>  _
    Item111339
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("111411")>  _
    Item111411
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("111419")>  _
    Item111419
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("111421")>  _
    Item111421
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("111422")>  _
    Item111422
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("111910")>  _
    Item111910
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("111920")>  _
    Item111920
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("111930")>  _
    Item111930
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("111940")>  _
    Item111940
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("111991")>  _
    Item111991
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("111992")>  _
    Item111992
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("111998")>  _
    Item111998
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("112111")>  _
    Item112111
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("112112")>  _
    Item112112
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("112120")>  _
    Item112120
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("112130")>  _
    Item112130
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("112210")>  _
    Item112210
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("112310")>  _
    Item112310
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("112320")>  _
    Item112320
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("112330")>  _
    Item112330
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("112340")>  _
    Item112340
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("112390")>  _
    Item112390
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("112410")>  _
    Item112410
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("112420")>  _
    Item112420
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("112511")>  _
    Item112511
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("112512")>  _
    Item112512
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("112519")>  _
    Item112519
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("112910")>  _
    Item112910
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("112920")>  _
    Item112920
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("112930")>  _
    Item112930
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("112990")>  _
    Item112990
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("113110")>  _
    Item113110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("113210")>  _
    Item113210
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("113310")>  _
    Item113310
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("114111")>  _
    Item114111
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("114112")>  _
    Item114112
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("114119")>  _
    Item114119
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("114210")>  _
    Item114210
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("115111")>  _
    Item115111
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("115112")>  _
    Item115112
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("115113")>  _
    Item115113
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("115114")>  _
    Item115114
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("115115")>  _
    Item115115
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("115116")>  _
    Item115116
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("115210")>  _
    Item115210
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("115310")>  _
    Item115310
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("211111")>  _
    Item211111
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("211112")>  _
    Item211112
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("212111")>  _
    Item212111
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("212112")>  _
    Item212112
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("212113")>  _
    Item212113
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("212210")>  _
    Item212210
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("212221")>  _
    Item212221
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("212222")>  _
    Item212222
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("212231")>  _
    Item212231
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("212234")>  _
    Item212234
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("212291")>  _
    Item212291
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("212299")>  _
    Item212299
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("212311")>  _
    Item212311
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("212312")>  _
    Item212312
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("212313")>  _
    Item212313
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("212319")>  _
    Item212319
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("212321")>  _
    Item212321
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("212322")>  _
    Item212322
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("212324")>  _
    Item212324
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("212325")>  _
    Item212325
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("212391")>  _
    Item212391
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("212392")>  _
    Item212392
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("212393")>  _
    Item212393
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("212399")>  _
    Item212399
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("213111")>  _
    Item213111
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("213112")>  _
    Item213112
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("213113")>  _
    Item213113
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("213114")>  _
    Item213114
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("213115")>  _
    Item213115
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("221111")>  _
    Item221111
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("221112")>  _
    Item221112
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("221113")>  _
    Item221113
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("221119")>  _
    Item221119
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("221121")>  _
    Item221121
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("221122")>  _
    Item221122
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("221210")>  _
    Item221210
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("221310")>  _
    Item221310
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("221320")>  _
    Item221320
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("221330")>  _
    Item221330
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("236115")>  _
    Item236115
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("236116")>  _
    Item236116
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("236117")>  _
    Item236117
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("236118")>  _
    Item236118
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("236210")>  _
    Item236210
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("236220")>  _
    Item236220
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("237110")>  _
    Item237110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("237120")>  _
    Item237120
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("237130")>  _
    Item237130
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("237210")>  _
    Item237210
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("237310")>  _
    Item237310
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("237990")>  _
    Item237990
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("238110")>  _
    Item238110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("238120")>  _
    Item238120
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("238130")>  _
    Item238130
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("238140")>  _
    Item238140
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("238150")>  _
    Item238150
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("238160")>  _
    Item238160
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("238170")>  _
    Item238170
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("238190")>  _
    Item238190
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("238210")>  _
    Item238210
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("238220")>  _
    Item238220
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("238290")>  _
    Item238290
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("238310")>  _
    Item238310
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("238320")>  _
    Item238320
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("238330")>  _
    Item238330
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("238340")>  _
    Item238340
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("238350")>  _
    Item238350
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("238390")>  _
    Item238390
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("238910")>  _
    Item238910
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("238990")>  _
    Item238990
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("311111")>  _
    Item311111
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("311119")>  _
    Item311119
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("311211")>  _
    Item311211
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("311212")>  _
    Item311212
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("311213")>  _
    Item311213
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("311221")>  _
    Item311221
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("311222")>  _
    Item311222
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("311223")>  _
    Item311223
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("311225")>  _
    Item311225
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("311230")>  _
    Item311230
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("311311")>  _
    Item311311
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("311312")>  _
    Item311312
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("311313")>  _
    Item311313
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("311320")>  _
    Item311320
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("311330")>  _
    Item311330
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("311340")>  _
    Item311340
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("311411")>  _
    Item311411
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("311412")>  _
    Item311412
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("311421")>  _
    Item311421
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("311422")>  _
    Item311422
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("311423")>  _
    Item311423
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("311511")>  _
    Item311511
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("311512")>  _
    Item311512
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("311513")>  _
    Item311513
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("311514")>  _
    Item311514
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("311520")>  _
    Item311520
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("311611")>  _
    Item311611
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("311612")>  _
    Item311612
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("311613")>  _
    Item311613
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("311615")>  _
    Item311615
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("311711")>  _
    Item311711
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("311712")>  _
    Item311712
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("311811")>  _
    Item311811
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("311812")>  _
    Item311812
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("311813")>  _
    Item311813
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("311821")>  _
    Item311821
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("311822")>  _
    Item311822
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("311823")>  _
    Item311823
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("311830")>  _
    Item311830
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("311911")>  _
    Item311911
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("311919")>  _
    Item311919
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("311920")>  _
    Item311920
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("311930")>  _
    Item311930
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("311941")>  _
    Item311941
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("311942")>  _
    Item311942
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("311991")>  _
    Item311991
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("311999")>  _
    Item311999
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("312111")>  _
    Item312111
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("312112")>  _
    Item312112
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("312113")>  _
    Item312113
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("312120")>  _
    Item312120
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("312130")>  _
    Item312130
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("312140")>  _
    Item312140
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("312210")>  _
    Item312210
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("312221")>  _
    Item312221
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("312229")>  _
    Item312229
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("313111")>  _
    Item313111
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("313112")>  _
    Item313112
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("313113")>  _
    Item313113
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("313210")>  _
    Item313210
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("313221")>  _
    Item313221
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("313222")>  _
    Item313222
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("313230")>  _
    Item313230
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("313241")>  _
    Item313241
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("313249")>  _
    Item313249
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("313311")>  _
    Item313311
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("313312")>  _
    Item313312
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("313320")>  _
    Item313320
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("314110")>  _
    Item314110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("314121")>  _
    Item314121
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("314129")>  _
    Item314129
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("314911")>  _
    Item314911
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("314912")>  _
    Item314912
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("314991")>  _
    Item314991
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("314992")>  _
    Item314992
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("314999")>  _
    Item314999
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("315111")>  _
    Item315111
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("315119")>  _
    Item315119
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("315191")>  _
    Item315191
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("315192")>  _
    Item315192
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("315211")>  _
    Item315211
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("315212")>  _
    Item315212
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("315221")>  _
    Item315221
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("315222")>  _
    Item315222
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("315223")>  _
    Item315223
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("315224")>  _
    Item315224
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("315225")>  _
    Item315225
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("315228")>  _
    Item315228
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("315231")>  _
    Item315231
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("315232")>  _
    Item315232
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("315233")>  _
    Item315233
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("315234")>  _
    Item315234
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("315239")>  _
    Item315239
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("315291")>  _
    Item315291
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("315292")>  _
    Item315292
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("315299")>  _
    Item315299
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("315991")>  _
    Item315991
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("315992")>  _
    Item315992
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("315993")>  _
    Item315993
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("315999")>  _
    Item315999
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("316110")>  _
    Item316110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("316211")>  _
    Item316211
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("316212")>  _
    Item316212
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("316213")>  _
    Item316213
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("316214")>  _
    Item316214
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("316219")>  _
    Item316219
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("316991")>  _
    Item316991
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("316992")>  _
    Item316992
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("316993")>  _
    Item316993
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("316999")>  _
    Item316999
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("321113")>  _
    Item321113
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("321114")>  _
    Item321114
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("321211")>  _
    Item321211
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("321212")>  _
    Item321212
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("321213")>  _
    Item321213
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("321214")>  _
    Item321214
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("321219")>  _
    Item321219
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("321911")>  _
    Item321911
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("321912")>  _
    Item321912
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("321918")>  _
    Item321918
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("321920")>  _
    Item321920
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("321991")>  _
    Item321991
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("321992")>  _
    Item321992
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("321999")>  _
    Item321999
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("322110")>  _
    Item322110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("322121")>  _
    Item322121
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("322122")>  _
    Item322122
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("322130")>  _
    Item322130
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("322211")>  _
    Item322211
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("322212")>  _
    Item322212
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("322213")>  _
    Item322213
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("322214")>  _
    Item322214
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("322215")>  _
    Item322215
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("322221")>  _
    Item322221
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("322222")>  _
    Item322222
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("322223")>  _
    Item322223
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("322224")>  _
    Item322224
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("322225")>  _
    Item322225
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("322226")>  _
    Item322226
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("322231")>  _
    Item322231
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("322232")>  _
    Item322232
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("322233")>  _
    Item322233
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("322291")>  _
    Item322291
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("322299")>  _
    Item322299
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("323110")>  _
    Item323110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("323111")>  _
    Item323111
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("323112")>  _
    Item323112
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("323113")>  _
    Item323113
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("323114")>  _
    Item323114
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("323115")>  _
    Item323115
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("323116")>  _
    Item323116
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("323117")>  _
    Item323117
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("323118")>  _
    Item323118
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("323119")>  _
    Item323119
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("323121")>  _
    Item323121
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("323122")>  _
    Item323122
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("324110")>  _
    Item324110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("324121")>  _
    Item324121
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("324122")>  _
    Item324122
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("324191")>  _
    Item324191
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("324199")>  _
    Item324199
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("325110")>  _
    Item325110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("325120")>  _
    Item325120
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("325131")>  _
    Item325131
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("325132")>  _
    Item325132
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("325181")>  _
    Item325181
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("325182")>  _
    Item325182
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("325188")>  _
    Item325188
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("325191")>  _
    Item325191
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("325192")>  _
    Item325192
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("325193")>  _
    Item325193
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("325199")>  _
    Item325199
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("325211")>  _
    Item325211
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("325212")>  _
    Item325212
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("325221")>  _
    Item325221
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("325222")>  _
    Item325222
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("325311")>  _
    Item325311
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("325312")>  _
    Item325312
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("325314")>  _
    Item325314
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("325320")>  _
    Item325320
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("325411")>  _
    Item325411
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("325412")>  _
    Item325412
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("325413")>  _
    Item325413
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("325414")>  _
    Item325414
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("325510")>  _
    Item325510
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("325520")>  _
    Item325520
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("325611")>  _
    Item325611
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("325612")>  _
    Item325612
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("325613")>  _
    Item325613
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("325620")>  _
    Item325620
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("325910")>  _
    Item325910
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("325920")>  _
    Item325920
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("325991")>  _
    Item325991
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("325992")>  _
    Item325992
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("325998")>  _
    Item325998
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("326111")>  _
    Item326111
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("326112")>  _
    Item326112
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("326113")>  _
    Item326113
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("326121")>  _
    Item326121
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("326122")>  _
    Item326122
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("326130")>  _
    Item326130
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("326140")>  _
    Item326140
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("326150")>  _
    Item326150
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("326160")>  _
    Item326160
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("326191")>  _
    Item326191
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("326192")>  _
    Item326192
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("326199")>  _
    Item326199
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("326211")>  _
    Item326211
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("326212")>  _
    Item326212
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("326220")>  _
    Item326220
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("326291")>  _
    Item326291
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("326299")>  _
    Item326299
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("327111")>  _
    Item327111
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("327112")>  _
    Item327112
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("327113")>  _
    Item327113
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("327121")>  _
    Item327121
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("327122")>  _
    Item327122
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("327123")>  _
    Item327123
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("327124")>  _
    Item327124
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("327125")>  _
    Item327125
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("327211")>  _
    Item327211
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("327212")>  _
    Item327212
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("327213")>  _
    Item327213
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("327215")>  _
    Item327215
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("327310")>  _
    Item327310
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("327320")>  _
    Item327320
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("327331")>  _
    Item327331
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("327332")>  _
    Item327332
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("327390")>  _
    Item327390
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("327410")>  _
    Item327410
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("327420")>  _
    Item327420
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("327910")>  _
    Item327910
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("327991")>  _
    Item327991
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("327992")>  _
    Item327992
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("327993")>  _
    Item327993
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("327999")>  _
    Item327999
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("331111")>  _
    Item331111
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("331112")>  _
    Item331112
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("331210")>  _
    Item331210
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("331221")>  _
    Item331221
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("331222")>  _
    Item331222
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("331311")>  _
    Item331311
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("331312")>  _
    Item331312
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("331314")>  _
    Item331314
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("331315")>  _
    Item331315
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("331316")>  _
    Item331316
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("331319")>  _
    Item331319
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("331411")>  _
    Item331411
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("331419")>  _
    Item331419
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("331421")>  _
    Item331421
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("331422")>  _
    Item331422
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("331423")>  _
    Item331423
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("331491")>  _
    Item331491
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("331492")>  _
    Item331492
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("331511")>  _
    Item331511
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("331512")>  _
    Item331512
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("331513")>  _
    Item331513
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("331521")>  _
    Item331521
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("331522")>  _
    Item331522
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("331524")>  _
    Item331524
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("331525")>  _
    Item331525
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("331528")>  _
    Item331528
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("332111")>  _
    Item332111
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("332112")>  _
    Item332112
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("332114")>  _
    Item332114
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("332115")>  _
    Item332115
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("332116")>  _
    Item332116
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("332117")>  _
    Item332117
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("332211")>  _
    Item332211
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("332212")>  _
    Item332212
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("332213")>  _
    Item332213
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("332214")>  _
    Item332214
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("332311")>  _
    Item332311
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("332312")>  _
    Item332312
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("332313")>  _
    Item332313
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("332321")>  _
    Item332321
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("332322")>  _
    Item332322
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("332323")>  _
    Item332323
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("332410")>  _
    Item332410
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("332420")>  _
    Item332420
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("332431")>  _
    Item332431
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("332439")>  _
    Item332439
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("332510")>  _
    Item332510
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("332611")>  _
    Item332611
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("332612")>  _
    Item332612
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("332618")>  _
    Item332618
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("332710")>  _
    Item332710
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("332721")>  _
    Item332721
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("332722")>  _
    Item332722
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("332811")>  _
    Item332811
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("332812")>  _
    Item332812
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("332813")>  _
    Item332813
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("332911")>  _
    Item332911
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("332912")>  _
    Item332912
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("332913")>  _
    Item332913
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("332919")>  _
    Item332919
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("332991")>  _
    Item332991
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("332992")>  _
    Item332992
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("332993")>  _
    Item332993
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("332994")>  _
    Item332994
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("332995")>  _
    Item332995
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("332996")>  _
    Item332996
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("332997")>  _
    Item332997
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("332998")>  _
    Item332998
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("332999")>  _
    Item332999
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("333111")>  _
    Item333111
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("333112")>  _
    Item333112
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("333120")>  _
    Item333120
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("333131")>  _
    Item333131
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("333132")>  _
    Item333132
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("333210")>  _
    Item333210
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("333220")>  _
    Item333220
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("333291")>  _
    Item333291
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("333292")>  _
    Item333292
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("333293")>  _
    Item333293
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("333294")>  _
    Item333294
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("333295")>  _
    Item333295
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("333298")>  _
    Item333298
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("333311")>  _
    Item333311
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("333312")>  _
    Item333312
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("333313")>  _
    Item333313
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("333314")>  _
    Item333314
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("333315")>  _
    Item333315
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("333319")>  _
    Item333319
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("333411")>  _
    Item333411
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("333412")>  _
    Item333412
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("333414")>  _
    Item333414
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("333415")>  _
    Item333415
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("333511")>  _
    Item333511
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("333512")>  _
    Item333512
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("333513")>  _
    Item333513
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("333514")>  _
    Item333514
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("333515")>  _
    Item333515
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("333516")>  _
    Item333516
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("333518")>  _
    Item333518
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("333611")>  _
    Item333611
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("333612")>  _
    Item333612
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("333613")>  _
    Item333613
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("333618")>  _
    Item333618
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("333911")>  _
    Item333911
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("333912")>  _
    Item333912
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("333913")>  _
    Item333913
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("333921")>  _
    Item333921
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("333922")>  _
    Item333922
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("333923")>  _
    Item333923
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("333924")>  _
    Item333924
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("333991")>  _
    Item333991
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("333992")>  _
    Item333992
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("333993")>  _
    Item333993
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("333994")>  _
    Item333994
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("333995")>  _
    Item333995
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("333996")>  _
    Item333996
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("333997")>  _
    Item333997
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("333999")>  _
    Item333999
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("334111")>  _
    Item334111
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("334112")>  _
    Item334112
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("334113")>  _
    Item334113
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("334119")>  _
    Item334119
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("334210")>  _
    Item334210
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("334220")>  _
    Item334220
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("334290")>  _
    Item334290
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("334310")>  _
    Item334310
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("334411")>  _
    Item334411
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("334412")>  _
    Item334412
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("334413")>  _
    Item334413
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("334414")>  _
    Item334414
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("334415")>  _
    Item334415
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("334416")>  _
    Item334416
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("334417")>  _
    Item334417
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("334418")>  _
    Item334418
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("334419")>  _
    Item334419
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("334510")>  _
    Item334510
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("334511")>  _
    Item334511
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("334512")>  _
    Item334512
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("334513")>  _
    Item334513
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("334514")>  _
    Item334514
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("334515")>  _
    Item334515
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("334516")>  _
    Item334516
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("334517")>  _
    Item334517
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("334518")>  _
    Item334518
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("334519")>  _
    Item334519
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("334611")>  _
    Item334611
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("334612")>  _
    Item334612
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("334613")>  _
    Item334613
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("335110")>  _
    Item335110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("335121")>  _
    Item335121
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("335122")>  _
    Item335122
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("335129")>  _
    Item335129
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("335211")>  _
    Item335211
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("335212")>  _
    Item335212
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("335221")>  _
    Item335221
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("335222")>  _
    Item335222
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("335224")>  _
    Item335224
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("335228")>  _
    Item335228
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("335311")>  _
    Item335311
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("335312")>  _
    Item335312
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("335313")>  _
    Item335313
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("335314")>  _
    Item335314
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("335911")>  _
    Item335911
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("335912")>  _
    Item335912
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("335921")>  _
    Item335921
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("335929")>  _
    Item335929
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("335931")>  _
    Item335931
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("335932")>  _
    Item335932
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("335991")>  _
    Item335991
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("335999")>  _
    Item335999
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("336111")>  _
    Item336111
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("336112")>  _
    Item336112
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("336120")>  _
    Item336120
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("336211")>  _
    Item336211
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("336212")>  _
    Item336212
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("336213")>  _
    Item336213
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("336214")>  _
    Item336214
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("336311")>  _
    Item336311
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("336312")>  _
    Item336312
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("336321")>  _
    Item336321
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("336322")>  _
    Item336322
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("336330")>  _
    Item336330
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("336340")>  _
    Item336340
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("336350")>  _
    Item336350
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("336360")>  _
    Item336360
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("336370")>  _
    Item336370
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("336391")>  _
    Item336391
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("336399")>  _
    Item336399
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("336411")>  _
    Item336411
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("336412")>  _
    Item336412
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("336413")>  _
    Item336413
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("336414")>  _
    Item336414
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("336415")>  _
    Item336415
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("336419")>  _
    Item336419
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("336510")>  _
    Item336510
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("336611")>  _
    Item336611
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("336612")>  _
    Item336612
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("336991")>  _
    Item336991
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("336992")>  _
    Item336992
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("336999")>  _
    Item336999
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("337110")>  _
    Item337110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("337121")>  _
    Item337121
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("337122")>  _
    Item337122
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("337124")>  _
    Item337124
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("337125")>  _
    Item337125
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("337127")>  _
    Item337127
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("337129")>  _
    Item337129
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("337211")>  _
    Item337211
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("337212")>  _
    Item337212
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("337214")>  _
    Item337214
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("337215")>  _
    Item337215
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("337910")>  _
    Item337910
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("337920")>  _
    Item337920
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("339112")>  _
    Item339112
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("339113")>  _
    Item339113
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("339114")>  _
    Item339114
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("339115")>  _
    Item339115
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("339116")>  _
    Item339116
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("339911")>  _
    Item339911
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("339912")>  _
    Item339912
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("339913")>  _
    Item339913
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("339914")>  _
    Item339914
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("339920")>  _
    Item339920
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("339931")>  _
    Item339931
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("339932")>  _
    Item339932
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("339941")>  _
    Item339941
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("339942")>  _
    Item339942
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("339943")>  _
    Item339943
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("339944")>  _
    Item339944
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("339950")>  _
    Item339950
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("339991")>  _
    Item339991
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("339992")>  _
    Item339992
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("339993")>  _
    Item339993
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("339994")>  _
    Item339994
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("339995")>  _
    Item339995
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("339999")>  _
    Item339999
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("423110")>  _
    Item423110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("423120")>  _
    Item423120
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("423130")>  _
    Item423130
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("423140")>  _
    Item423140
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("423210")>  _
    Item423210
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("423220")>  _
    Item423220
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("423310")>  _
    Item423310
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("423320")>  _
    Item423320
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("423330")>  _
    Item423330
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("423390")>  _
    Item423390
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("423410")>  _
    Item423410
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("423420")>  _
    Item423420
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("423430")>  _
    Item423430
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("423440")>  _
    Item423440
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("423450")>  _
    Item423450
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("423460")>  _
    Item423460
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("423490")>  _
    Item423490
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("423510")>  _
    Item423510
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("423520")>  _
    Item423520
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("423610")>  _
    Item423610
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("423620")>  _
    Item423620
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("423690")>  _
    Item423690
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("423710")>  _
    Item423710
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("423720")>  _
    Item423720
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("423730")>  _
    Item423730
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("423740")>  _
    Item423740
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("423810")>  _
    Item423810
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("423820")>  _
    Item423820
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("423830")>  _
    Item423830
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("423840")>  _
    Item423840
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("423850")>  _
    Item423850
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("423860")>  _
    Item423860
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("423910")>  _
    Item423910
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("423920")>  _
    Item423920
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("423930")>  _
    Item423930
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("423940")>  _
    Item423940
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("423990")>  _
    Item423990
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("424110")>  _
    Item424110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("424120")>  _
    Item424120
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("424130")>  _
    Item424130
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("424210")>  _
    Item424210
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("424310")>  _
    Item424310
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("424320")>  _
    Item424320
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("424330")>  _
    Item424330
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("424340")>  _
    Item424340
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("424410")>  _
    Item424410
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("424420")>  _
    Item424420
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("424430")>  _
    Item424430
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("424440")>  _
    Item424440
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("424450")>  _
    Item424450
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("424460")>  _
    Item424460
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("424470")>  _
    Item424470
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("424480")>  _
    Item424480
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("424490")>  _
    Item424490
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("424510")>  _
    Item424510
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("424520")>  _
    Item424520
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("424590")>  _
    Item424590
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("424610")>  _
    Item424610
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("424690")>  _
    Item424690
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("424710")>  _
    Item424710
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("424720")>  _
    Item424720
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("424810")>  _
    Item424810
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("424820")>  _
    Item424820
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("424910")>  _
    Item424910
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("424920")>  _
    Item424920
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("424930")>  _
    Item424930
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("424940")>  _
    Item424940
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("424950")>  _
    Item424950
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("424990")>  _
    Item424990
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("425110")>  _
    Item425110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("425120")>  _
    Item425120
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("441110")>  _
    Item441110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("441120")>  _
    Item441120
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("441210")>  _
    Item441210
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("441221")>  _
    Item441221
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("441222")>  _
    Item441222
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("441229")>  _
    Item441229
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("441310")>  _
    Item441310
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("441320")>  _
    Item441320
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("442110")>  _
    Item442110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("442210")>  _
    Item442210
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("442291")>  _
    Item442291
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("442299")>  _
    Item442299
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("443111")>  _
    Item443111
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("443112")>  _
    Item443112
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("443120")>  _
    Item443120
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("443130")>  _
    Item443130
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("444110")>  _
    Item444110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("444120")>  _
    Item444120
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("444130")>  _
    Item444130
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("444190")>  _
    Item444190
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("444210")>  _
    Item444210
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("444220")>  _
    Item444220
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("445110")>  _
    Item445110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("445120")>  _
    Item445120
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("445210")>  _
    Item445210
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("445220")>  _
    Item445220
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("445230")>  _
    Item445230
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("445291")>  _
    Item445291
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("445292")>  _
    Item445292
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("445299")>  _
    Item445299
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("445310")>  _
    Item445310
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("446110")>  _
    Item446110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("446120")>  _
    Item446120
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("446130")>  _
    Item446130
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("446191")>  _
    Item446191
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("446199")>  _
    Item446199
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("447110")>  _
    Item447110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("447190")>  _
    Item447190
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("448110")>  _
    Item448110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("448120")>  _
    Item448120
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("448130")>  _
    Item448130
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("448140")>  _
    Item448140
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("448150")>  _
    Item448150
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("448190")>  _
    Item448190
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("448210")>  _
    Item448210
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("448310")>  _
    Item448310
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("448320")>  _
    Item448320
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("451110")>  _
    Item451110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("451120")>  _
    Item451120
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("451130")>  _
    Item451130
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("451140")>  _
    Item451140
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("451211")>  _
    Item451211
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("451212")>  _
    Item451212
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("451220")>  _
    Item451220
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("452111")>  _
    Item452111
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("452112")>  _
    Item452112
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("452910")>  _
    Item452910
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("452990")>  _
    Item452990
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("453110")>  _
    Item453110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("453210")>  _
    Item453210
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("453220")>  _
    Item453220
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("453310")>  _
    Item453310
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("453910")>  _
    Item453910
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("453920")>  _
    Item453920
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("453930")>  _
    Item453930
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("453991")>  _
    Item453991
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("453998")>  _
    Item453998
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("454111")>  _
    Item454111
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("454112")>  _
    Item454112
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("454113")>  _
    Item454113
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("454210")>  _
    Item454210
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("454311")>  _
    Item454311
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("454312")>  _
    Item454312
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("454319")>  _
    Item454319
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("454390")>  _
    Item454390
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("481111")>  _
    Item481111
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("481112")>  _
    Item481112
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("481211")>  _
    Item481211
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("481212")>  _
    Item481212
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("481219")>  _
    Item481219
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("482111")>  _
    Item482111
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("482112")>  _
    Item482112
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("483111")>  _
    Item483111
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("483112")>  _
    Item483112
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("483113")>  _
    Item483113
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("483114")>  _
    Item483114
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("483211")>  _
    Item483211
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("483212")>  _
    Item483212
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("484110")>  _
    Item484110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("484121")>  _
    Item484121
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("484122")>  _
    Item484122
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("484210")>  _
    Item484210
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("484220")>  _
    Item484220
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("484230")>  _
    Item484230
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("485111")>  _
    Item485111
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("485112")>  _
    Item485112
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("485113")>  _
    Item485113
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("485119")>  _
    Item485119
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("485210")>  _
    Item485210
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("485310")>  _
    Item485310
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("485320")>  _
    Item485320
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("485410")>  _
    Item485410
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("485510")>  _
    Item485510
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("485991")>  _
    Item485991
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("485999")>  _
    Item485999
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("486110")>  _
    Item486110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("486210")>  _
    Item486210
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("486910")>  _
    Item486910
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("486990")>  _
    Item486990
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("487110")>  _
    Item487110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("487210")>  _
    Item487210
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("487990")>  _
    Item487990
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("488111")>  _
    Item488111
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("488119")>  _
    Item488119
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("488190")>  _
    Item488190
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("488210")>  _
    Item488210
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("488310")>  _
    Item488310
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("488320")>  _
    Item488320
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("488330")>  _
    Item488330
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("488390")>  _
    Item488390
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("488410")>  _
    Item488410
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("488490")>  _
    Item488490
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("488510")>  _
    Item488510
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("488991")>  _
    Item488991
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("488999")>  _
    Item488999
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("491110")>  _
    Item491110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("492110")>  _
    Item492110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("492210")>  _
    Item492210
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("493110")>  _
    Item493110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("493120")>  _
    Item493120
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("493130")>  _
    Item493130
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("493190")>  _
    Item493190
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("511110")>  _
    Item511110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("511120")>  _
    Item511120
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("511130")>  _
    Item511130
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("511140")>  _
    Item511140
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("511191")>  _
    Item511191
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("511199")>  _
    Item511199
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("511210")>  _
    Item511210
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("512110")>  _
    Item512110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("512120")>  _
    Item512120
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("512131")>  _
    Item512131
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("512132")>  _
    Item512132
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("512191")>  _
    Item512191
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("512199")>  _
    Item512199
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("512210")>  _
    Item512210
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("512220")>  _
    Item512220
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("512230")>  _
    Item512230
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("512240")>  _
    Item512240
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("512290")>  _
    Item512290
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("515111")>  _
    Item515111
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("515112")>  _
    Item515112
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("515120")>  _
    Item515120
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("515210")>  _
    Item515210
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("517110")>  _
    Item517110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("517210")>  _
    Item517210
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("517410")>  _
    Item517410
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("517911")>  _
    Item517911
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("517919")>  _
    Item517919
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("518210")>  _
    Item518210
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("519110")>  _
    Item519110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("519120")>  _
    Item519120
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("519130")>  _
    Item519130
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("519190")>  _
    Item519190
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("521110")>  _
    Item521110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("522110")>  _
    Item522110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("522120")>  _
    Item522120
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("522130")>  _
    Item522130
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("522190")>  _
    Item522190
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("522210")>  _
    Item522210
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("522220")>  _
    Item522220
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("522291")>  _
    Item522291
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("522292")>  _
    Item522292
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("522293")>  _
    Item522293
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("522294")>  _
    Item522294
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("522298")>  _
    Item522298
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("522310")>  _
    Item522310
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("522320")>  _
    Item522320
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("522390")>  _
    Item522390
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("523110")>  _
    Item523110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("523120")>  _
    Item523120
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("523130")>  _
    Item523130
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("523140")>  _
    Item523140
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("523210")>  _
    Item523210
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("523910")>  _
    Item523910
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("523920")>  _
    Item523920
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("523930")>  _
    Item523930
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("523991")>  _
    Item523991
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("523999")>  _
    Item523999
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("524113")>  _
    Item524113
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("524114")>  _
    Item524114
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("524126")>  _
    Item524126
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("524127")>  _
    Item524127
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("524128")>  _
    Item524128
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("524130")>  _
    Item524130
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("524210")>  _
    Item524210
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("524291")>  _
    Item524291
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("524292")>  _
    Item524292
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("524298")>  _
    Item524298
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("525110")>  _
    Item525110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("525120")>  _
    Item525120
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("525190")>  _
    Item525190
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("525910")>  _
    Item525910
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("525920")>  _
    Item525920
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("525990")>  _
    Item525990
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("531110")>  _
    Item531110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("531120")>  _
    Item531120
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("531130")>  _
    Item531130
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("531190")>  _
    Item531190
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("531210")>  _
    Item531210
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("531311")>  _
    Item531311
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("531312")>  _
    Item531312
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("531320")>  _
    Item531320
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("531390")>  _
    Item531390
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("532111")>  _
    Item532111
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("532112")>  _
    Item532112
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("532120")>  _
    Item532120
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("532210")>  _
    Item532210
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("532220")>  _
    Item532220
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("532230")>  _
    Item532230
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("532291")>  _
    Item532291
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("532292")>  _
    Item532292
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("532299")>  _
    Item532299
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("532310")>  _
    Item532310
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("532411")>  _
    Item532411
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("532412")>  _
    Item532412
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("532420")>  _
    Item532420
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("532490")>  _
    Item532490
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("533110")>  _
    Item533110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("541110")>  _
    Item541110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("541120")>  _
    Item541120
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("541191")>  _
    Item541191
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("541199")>  _
    Item541199
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("541211")>  _
    Item541211
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("541213")>  _
    Item541213
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("541214")>  _
    Item541214
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("541219")>  _
    Item541219
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("541310")>  _
    Item541310
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("541320")>  _
    Item541320
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("541330")>  _
    Item541330
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("541340")>  _
    Item541340
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("541350")>  _
    Item541350
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("541360")>  _
    Item541360
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("541370")>  _
    Item541370
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("541380")>  _
    Item541380
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("541410")>  _
    Item541410
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("541420")>  _
    Item541420
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("541430")>  _
    Item541430
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("541490")>  _
    Item541490
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("541511")>  _
    Item541511
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("541512")>  _
    Item541512
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("541513")>  _
    Item541513
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("541519")>  _
    Item541519
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("541611")>  _
    Item541611
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("541612")>  _
    Item541612
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("541613")>  _
    Item541613
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("541614")>  _
    Item541614
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("541618")>  _
    Item541618
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("541620")>  _
    Item541620
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("541690")>  _
    Item541690
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("541711")>  _
    Item541711
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("541712")>  _
    Item541712
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("541720")>  _
    Item541720
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("541810")>  _
    Item541810
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("541820")>  _
    Item541820
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("541830")>  _
    Item541830
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("541840")>  _
    Item541840
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("541850")>  _
    Item541850
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("541860")>  _
    Item541860
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("541870")>  _
    Item541870
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("541890")>  _
    Item541890
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("541910")>  _
    Item541910
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("541921")>  _
    Item541921
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("541922")>  _
    Item541922
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("541930")>  _
    Item541930
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("541940")>  _
    Item541940
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("541990")>  _
    Item541990
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("551111")>  _
    Item551111
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("551112")>  _
    Item551112
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("551114")>  _
    Item551114
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("561110")>  _
    Item561110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("561210")>  _
    Item561210
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("561311")>  _
    Item561311
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("561312")>  _
    Item561312
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("561320")>  _
    Item561320
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("561330")>  _
    Item561330
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("561410")>  _
    Item561410
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("561421")>  _
    Item561421
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("561422")>  _
    Item561422
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("561431")>  _
    Item561431
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("561439")>  _
    Item561439
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("561440")>  _
    Item561440
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("561450")>  _
    Item561450
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("561491")>  _
    Item561491
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("561492")>  _
    Item561492
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("561499")>  _
    Item561499
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("561510")>  _
    Item561510
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("561520")>  _
    Item561520
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("561591")>  _
    Item561591
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("561599")>  _
    Item561599
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("561611")>  _
    Item561611
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("561612")>  _
    Item561612
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("561613")>  _
    Item561613
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("561621")>  _
    Item561621
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("561622")>  _
    Item561622
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("561710")>  _
    Item561710
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("561720")>  _
    Item561720
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("561730")>  _
    Item561730
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("561740")>  _
    Item561740
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("561790")>  _
    Item561790
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("561910")>  _
    Item561910
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("561920")>  _
    Item561920
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("561990")>  _
    Item561990
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("562111")>  _
    Item562111
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("562112")>  _
    Item562112
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("562119")>  _
    Item562119
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("562211")>  _
    Item562211
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("562212")>  _
    Item562212
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("562213")>  _
    Item562213
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("562219")>  _
    Item562219
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("562910")>  _
    Item562910
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("562920")>  _
    Item562920
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("562991")>  _
    Item562991
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("562998")>  _
    Item562998
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("611110")>  _
    Item611110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("611210")>  _
    Item611210
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("611310")>  _
    Item611310
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("611410")>  _
    Item611410
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("611420")>  _
    Item611420
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("611430")>  _
    Item611430
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("611511")>  _
    Item611511
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("611512")>  _
    Item611512
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("611513")>  _
    Item611513
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("611519")>  _
    Item611519
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("611610")>  _
    Item611610
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("611620")>  _
    Item611620
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("611630")>  _
    Item611630
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("611691")>  _
    Item611691
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("611692")>  _
    Item611692
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("611699")>  _
    Item611699
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("611710")>  _
    Item611710
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("621111")>  _
    Item621111
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("621112")>  _
    Item621112
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("621210")>  _
    Item621210
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("621310")>  _
    Item621310
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("621320")>  _
    Item621320
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("621330")>  _
    Item621330
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("621340")>  _
    Item621340
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("621391")>  _
    Item621391
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("621399")>  _
    Item621399
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("621410")>  _
    Item621410
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("621420")>  _
    Item621420
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("621491")>  _
    Item621491
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("621492")>  _
    Item621492
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("621493")>  _
    Item621493
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("621498")>  _
    Item621498
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("621511")>  _
    Item621511
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("621512")>  _
    Item621512
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("621610")>  _
    Item621610
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("621910")>  _
    Item621910
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("621991")>  _
    Item621991
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("621999")>  _
    Item621999
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("622110")>  _
    Item622110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("622210")>  _
    Item622210
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("622310")>  _
    Item622310
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("623110")>  _
    Item623110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("623210")>  _
    Item623210
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("623220")>  _
    Item623220
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("623311")>  _
    Item623311
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("623312")>  _
    Item623312
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("623990")>  _
    Item623990
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("624110")>  _
    Item624110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("624120")>  _
    Item624120
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("624190")>  _
    Item624190
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("624210")>  _
    Item624210
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("624221")>  _
    Item624221
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("624229")>  _
    Item624229
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("624230")>  _
    Item624230
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("624310")>  _
    Item624310
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("624410")>  _
    Item624410
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("711110")>  _
    Item711110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("711120")>  _
    Item711120
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("711130")>  _
    Item711130
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("711190")>  _
    Item711190
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("711211")>  _
    Item711211
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("711212")>  _
    Item711212
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("711219")>  _
    Item711219
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("711310")>  _
    Item711310
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("711320")>  _
    Item711320
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("711410")>  _
    Item711410
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("711510")>  _
    Item711510
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("712110")>  _
    Item712110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("712120")>  _
    Item712120
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("712130")>  _
    Item712130
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("712190")>  _
    Item712190
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("713110")>  _
    Item713110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("713120")>  _
    Item713120
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("713210")>  _
    Item713210
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("713290")>  _
    Item713290
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("713910")>  _
    Item713910
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("713920")>  _
    Item713920
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("713930")>  _
    Item713930
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("713940")>  _
    Item713940
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("713950")>  _
    Item713950
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("713990")>  _
    Item713990
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("721110")>  _
    Item721110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("721120")>  _
    Item721120
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("721191")>  _
    Item721191
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("721199")>  _
    Item721199
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("721211")>  _
    Item721211
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("721214")>  _
    Item721214
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("721310")>  _
    Item721310
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("722110")>  _
    Item722110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("722211")>  _
    Item722211
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("722212")>  _
    Item722212
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("722213")>  _
    Item722213
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("722310")>  _
    Item722310
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("722320")>  _
    Item722320
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("722330")>  _
    Item722330
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("722410")>  _
    Item722410
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("811111")>  _
    Item811111
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("811112")>  _
    Item811112
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("811113")>  _
    Item811113
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("811118")>  _
    Item811118
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("811121")>  _
    Item811121
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("811122")>  _
    Item811122
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("811191")>  _
    Item811191
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("811192")>  _
    Item811192
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("811198")>  _
    Item811198
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("811211")>  _
    Item811211
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("811212")>  _
    Item811212
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("811213")>  _
    Item811213
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("811219")>  _
    Item811219
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("811310")>  _
    Item811310
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("811411")>  _
    Item811411
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("811412")>  _
    Item811412
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("811420")>  _
    Item811420
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("811430")>  _
    Item811430
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("811490")>  _
    Item811490
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("812111")>  _
    Item812111
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("812112")>  _
    Item812112
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("812113")>  _
    Item812113
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("812191")>  _
    Item812191
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("812199")>  _
    Item812199
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("812210")>  _
    Item812210
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("812220")>  _
    Item812220
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("812310")>  _
    Item812310
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("812320")>  _
    Item812320
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("812331")>  _
    Item812331
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("812332")>  _
    Item812332
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("812910")>  _
    Item812910
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("812921")>  _
    Item812921
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("812922")>  _
    Item812922
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("812930")>  _
    Item812930
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("812990")>  _
    Item812990
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("813110")>  _
    Item813110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("813211")>  _
    Item813211
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("813212")>  _
    Item813212
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("813219")>  _
    Item813219
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("813311")>  _
    Item813311
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("813312")>  _
    Item813312
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("813319")>  _
    Item813319
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("813410")>  _
    Item813410
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("813910")>  _
    Item813910
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("813920")>  _
    Item813920
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("813930")>  _
    Item813930
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("813940")>  _
    Item813940
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("813990")>  _
    Item813990
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("814110")>  _
    Item814110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("921110")>  _
    Item921110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("921120")>  _
    Item921120
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("921130")>  _
    Item921130
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("921140")>  _
    Item921140
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("921150")>  _
    Item921150
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("921190")>  _
    Item921190
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("922110")>  _
    Item922110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("922120")>  _
    Item922120
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("922130")>  _
    Item922130
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("922140")>  _
    Item922140
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("922150")>  _
    Item922150
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("922160")>  _
    Item922160
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("922190")>  _
    Item922190
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("923110")>  _
    Item923110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("923120")>  _
    Item923120
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("923130")>  _
    Item923130
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("923140")>  _
    Item923140
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("924110")>  _
    Item924110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("924120")>  _
    Item924120
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("925110")>  _
    Item925110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("925120")>  _
    Item925120
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("926110")>  _
    Item926110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("926120")>  _
    Item926120
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("926130")>  _
    Item926130
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("926140")>  _
    Item926140
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("926150")>  _
    Item926150
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("927110")>  _
    Item927110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("928110")>  _
    Item928110
    
    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("928120")>  _
    Item928120
End Enum
