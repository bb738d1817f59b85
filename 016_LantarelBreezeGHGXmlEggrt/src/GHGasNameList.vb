Option Explicit On
Option Strict On

Imports System.Xml.Serialization

''' <summary>
''' Maps each gas name used as XML text in the ghg namespace to an enum member, for use by
''' XmlSerializer. A member with XmlEnumAttribute reads and writes exactly that text, so HFC134a
''' appears as "HFC-134a". The seven members without one, such as Methane and Other, use their own
''' identifier. Matching is exact and case-sensitive, so any other spelling fails deserialization;
''' "HG'-02" and "HG-02" are separate members, HG02 and HG021. No member sets a value, so numbers
''' run from 0 in declaration order. Inserting or reordering members shifts every later number,
''' though the XML text stays the same.
''' </summary>
<System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.ccdsupport.com/schema/ghg"), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")> _
Public Enum GHGasNameList

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("(E)-HFC-1225ye")> _
    EHFC1225ye

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("(Octafluorotetramethy-lene)hydroxymethyl group")> _
    Octafluorotetramethylenehydroxymethylgroup

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("(Z)-HFC-1225ye")> _
    ZHFC1225ye

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("(Z)-HFC-1336")> _
    ZHFC1336

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("1,1,1,2,2,3,3-Heptafluoro-3-(1,2,2,2-tetrafluoroethoxy)-propane")> _
    Item1112233Heptafluoro31222tetrafluoroethoxypropane

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("1,1,1,3,3,3-Hexafluoropropan-2-yl formate")> _
    Item111333Hexafluoropropan2ylformate

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("1,1,2,2-Tetrafluoro-1-(fluoromethoxy)ethane")> _
    Item1122Tetrafluoro1fluoromethoxyethane

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("1,1,2,2-Tetrafluoro-3-methoxy-propane; Methyl 2,2,3,3-tetrafluoropropyl ether")> _
    Item1122Tetrafluoro3methoxypropaneMethyl2233tetrafluoropropylether

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("1,1,2-Trifluoro-2-(trifluoromethoxy)-ethane")> _
    Item112Trifluoro2trifluoromethoxyethane

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("1,1,3,3,4,4,6,6,7,7,9,9,10,10,12,12,13,13,15,15-eicosafluoro-2,5,8,11,14-Pentaoxapentadecane")> _
    Item1133446677991010121213131515eicosafluoro2581114Pentaoxapentadecane

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("1,1-Difluoroethyl 2,2,2-trifluoroacetate")> _
    Item11Difluoroethyl222trifluoroacetate

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("1,1-Difluoroethyl carbonofluoridate")> _
    Item11Difluoroethylcarbonofluoridate

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("1,2,2,2-Tetrafluoroethyl formate")> _
    Item1222Tetrafluoroethylformate

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("1-Ethoxy-1,1,2,2,3,3,3-heptafluoropropane")> _
    Item1Ethoxy1122333heptafluoropropane

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("1-Ethoxy-1,1,2,3,3,3-hexafluoropropane")> _
    Item1Ethoxy112333hexafluoropropane

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("2,2,2-Trifluoroethanol")> _
    Item222Trifluoroethanol

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("2,2,2-Trifluoroethyl 2,2,2-trifluoroacetate")> _
    Item222Trifluoroethyl222trifluoroacetate

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("2,2,2-Trifluoroethyl formate")> _
    Item222Trifluoroethylformate

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("2,2,3,3,3-pentafluoropropanol")> _
    Item22333pentafluoropropanol

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("2,2,3,3,4,4,4-Heptafluorobutan-1-ol")> _
    Item2233444Heptafluorobutan1ol

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("2,2,3,3-Tetrafluoro-1-propanol")> _
    Item2233Tetrafluoro1propanol

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("2,2,3,4,4,4-Hexafluoro-1-butanol")> _
    Item223444Hexafluoro1butanol

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("2,2-Difluoroethanol")> _
    Item22Difluoroethanol

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("2-Bromo-2-chloro-1,1,1-trifluoroethane (Halon-2311 / Halothane)")> _
    Item2Bromo2chloro111trifluoroethaneHalon2311Halothane

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("2-Chloro-1,1,2-trifluoro-1-methoxyethane")> _
    Item2Chloro112trifluoro1methoxyethane

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("2-Ethoxy-3,3,4,4,5-pentafluorotetrahydro-2,5-bis[1,2,2,2-tetrafluoro-1-(trifluoromethyl)ethyl]-furan")> _
    Item2Ethoxy33445pentafluorotetrahydro25bis1222tetrafluoro1trifluoromethylethylfuran

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("2-Fluoroethanol")> _
    Item2Fluoroethanol

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("3,3,3-Trifluoropropan-1-ol")> _
    Item333Trifluoropropan1ol

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("3,3,3-Trifluoro-propanal")> _
    Item333Trifluoropropanal

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("3,3,3-Trifluoropropyl formate")> _
    Item333Trifluoropropylformate

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("3,3,4,4,5,5,6,6,7,7,7-Undecafluoroheptan-1-ol")> _
    Item33445566777Undecafluoroheptan1ol

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("3,3,4,4,5,5,6,6,7,7,8,8,9,9,10,10,11,11,11-Nonadecafluoroundecan-1-ol")> _
    Item334455667788991010111111Nonadecafluoroundecan1ol

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("3,3,4,4,5,5,6,6,7,7,8,8,9,9,9-Pentadecafluorononan-1-ol")> _
    Item334455667788999Pentadecafluorononan1ol

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("4,4,4-Trifluorobutan-1-ol")> _
    Item444Trifluorobutan1ol

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Biogenic Carbon dioxide")> _
    BiogenicCarbondioxide

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Bis(trifluoromethyl)-methanol")> _
    Bistrifluoromethylmethanol

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Capstone 42-U")> _
    Capstone42U

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Capstone 62-U")> _
    Capstone62U

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Capstone 82-U")> _
    Capstone82U

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Carbon Dioxide")> _
    CarbonDioxide

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Desflurane (HFE-236ea2)")> _
    DesfluraneHFE236ea2

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Dibromodifluoromethane (Halon 1202)")> _
    DibromodifluoromethaneHalon1202

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Difluoro(fluoromethoxy)methane")> _
    Difluorofluoromethoxymethane

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Difluoro(methoxy)methane")> _
    Difluoromethoxymethane

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Difluoromethyl 2,2,2-trifluoroacetate")> _
    Difluoromethyl222trifluoroacetate

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Ethyl 2,2,2-trifluoroacetate")> _
    Ethyl222trifluoroacetate

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("FC-77 (Blend - Perfluoro-2-butyltetrahydrofuran + C8F18)")> _
    FC77BlendPerfluoro2butyltetrahydrofuranC8F18

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Fluoro(fluoromethoxy)methane")> _
    Fluorofluoromethoxymethane

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Fluoro(methoxy)methane")> _
    Fluoromethoxymethane

    '''<remarks/>
    Fluoroxene

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HCFE-235ca2 (Enflurane)")> _
    HCFE235ca2Enflurane

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFC-1132a; VF2")> _
    HFC1132aVF2

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFC-1141; VF")> _
    HFC1141VF

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFC-1234yf; HFO-1234yf")> _
    HFC1234yfHFO1234yf

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFC-1234ze(E)")> _
    HFC1234zeE

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFC-1234ze(Z)")> _
    HFC1234zeZ

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFC-1243zf; TFP")> _
    HFC1243zfTFP

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFC-125")> _
    HFC125

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFC-134")> _
    HFC134

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFC-1345zfc")> _
    HFC1345zfc

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFC-134a")> _
    HFC134a

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFC-143")> _
    HFC143

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFC-143a")> _
    HFC143a

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFC-152")> _
    HFC152

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFC-152a")> _
    HFC152a

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFC-161")> _
    HFC161

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFC-227ca")> _
    HFC227ca

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFC-227ea")> _
    HFC227ea

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFC-23")> _
    HFC23

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFC-236cb")> _
    HFC236cb

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFC-236ea")> _
    HFC236ea

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFC-236fa")> _
    HFC236fa

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFC-245ca")> _
    HFC245ca

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFC-245cb")> _
    HFC245cb

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFC-245ea")> _
    HFC245ea

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFC-245eb")> _
    HFC245eb

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFC-245fa")> _
    HFC245fa

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFC-263fb")> _
    HFC263fb

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFC-272ca")> _
    HFC272ca

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFC-32")> _
    HFC32

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFC-329p")> _
    HFC329p

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFC-365mfc")> _
    HFC365mfc

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFC-41")> _
    HFC41

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFC-43-10mee")> _
    HFC4310mee

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFE-125")> _
    HFE125

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFE-134")> _
    HFE134

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFE-143a")> _
    HFE143a

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFE-227ea")> _
    HFE227ea

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFE-236ca")> _
    HFE236ca

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFE-236ca12 (HG-10)")> _
    HFE236ca12HG10

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFE-236fa")> _
    HFE236fa

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFE-245cb2")> _
    HFE245cb2

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFE-245fa1")> _
    HFE245fa1

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFE-245fa2")> _
    HFE245fa2

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFE-254cb2")> _
    HFE254cb2

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFE-263fb2")> _
    HFE263fb2

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFE-263m1; R-E-143a")> _
    HFE263m1RE143a

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFE-329mcc2")> _
    HFE329mcc2

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFE-329me3")> _
    HFE329me3

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFE-338mcf2")> _
    HFE338mcf2

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFE-338mmz1")> _
    HFE338mmz1

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFE-338pcc13 (HG-01)")> _
    HFE338pcc13HG01

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFE-347mcc3")> _
    HFE347mcc3

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFE-347mcf2")> _
    HFE347mcf2

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFE-347mmy1")> _
    HFE347mmy1

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFE-347pcf2")> _
    HFE347pcf2

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFE-356mec3")> _
    HFE356mec3

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFE-356mff2")> _
    HFE356mff2

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFE-356mm1")> _
    HFE356mm1

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFE-356pcc3")> _
    HFE356pcc3

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFE-356pcf2")> _
    HFE356pcf2

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFE-356pcf3")> _
    HFE356pcf3

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFE-365mcf2")> _
    HFE365mcf2

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFE-365mcf3")> _
    HFE365mcf3

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFE-374pc2")> _
    HFE374pc2

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFE-43-10pccc (H-Galden 1040x)")> _
    HFE4310pcccHGalden1040x

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFE-449sl, (HFE-7100) Isomer blend")> _
    HFE449slHFE7100Isomerblend

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFE-569sf2, (HFE-7200) Isomer blend")> _
    HFE569sf2HFE7200Isomerblend

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HFE-72DA (1,2-Trans-dichloroethylene + Ethyl nonafluorobutyl ether + Ethyl nonafluoroisobutyl ether + Methyl nonafluorobutyl ether + Methyl nonafluoroisobutyl ether + Isopropyl alcohol)")> _
    HFE72DA12TransdichloroethyleneEthylnonafluorobutyletherEthylnonafluoroisobutyletherMethylnonafluorobutyletherMethylnonafluoroisobutyletherIsopropylalcohol

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HG'-01")> _
    HG01

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HG'-02")> _
    HG02

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HG-02")> _
    HG021

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HG'-03")> _
    HG03

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HG-03")> _
    HG031

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HG-20")> _
    HG20

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HG-21")> _
    HG21

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("HG-30")> _
    HG30

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Isoflurane (HCFE-235da2)")> _
    IsofluraneHCFE235da2

    '''<remarks/>
    Methane

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Methyl 2,2,2-trifluoroacetate")> _
    Methyl222trifluoroacetate

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Methyl 2,2-difluoroacetate")> _
    Methyl22difluoroacetate

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Methyl carbonofluoridate")> _
    Methylcarbonofluoridate

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Nitrogen trifluoride")> _
    Nitrogentrifluoride

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Nitrous Oxide")> _
    NitrousOxide

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Novec 649/1230, FK 5-1-12, perfluoro(2-methyl-3-pentanone)")> _
    Novec6491230FK5112perfluoro2methyl3pentanone

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Novec 71DA")> _
    Novec71DA

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Novec 71DE")> _
    Novec71DE

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Novec 71IPA")> _
    Novec71IPA

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Novec 72DA")> _
    Novec72DA

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Novec 72DE")> _
    Novec72DE

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Novec 72FL")> _
    Novec72FL

    '''<remarks/>
    Other

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Other GHG Cover Gas")> _
    OtherGHGCoverGas

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Perfluorobut-1-ene")> _
    Perfluorobut1ene

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Perfluorobut-2-ene")> _
    Perfluorobut2ene

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Perfluorobuta-1,3-diene")> _
    Perfluorobuta13diene

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Perfluorobutyl acetate")> _
    Perfluorobutylacetate

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Perfluorobutyl formate")> _
    Perfluorobutylformate

    '''<remarks/>
    Perfluorocyclobutane

    '''<remarks/>
    Perfluorocyclopropane

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Perfluorodecalin (cis)")> _
    Perfluorodecalincis

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Perfluorodecalin (trans)")> _
    Perfluorodecalintrans

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Perfluoroethyl acetate")> _
    Perfluoroethylacetate

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Perfluoroethyl formate")> _
    Perfluoroethylformate

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Perfluoropropyl acetate")> _
    Perfluoropropylacetate

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Perfluoropropyl formate")> _
    Perfluoropropylformate

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("PFC C-1418")> _
    PFCC1418

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("PFC-1114; TFE")> _
    PFC1114TFE

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("PFC-116 (Perfluoroethane)")> _
    PFC116Perfluoroethane

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("PFC-1216; Dyneon HFP")> _
    PFC1216DyneonHFP

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("PFC-14 (Perfluoromethane)")> _
    PFC14Perfluoromethane

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("PFC-218 (Perfluoropropane)")> _
    PFC218Perfluoropropane

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("PFC-3-1-10 (Perfluorobutane)")> _
    PFC3110Perfluorobutane

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("PFC-4-1-12 (Perfluoropentane)")> _
    PFC4112Perfluoropentane

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("PFC-5-1-14 (Perfluorohexane)")> _
    PFC5114Perfluorohexane

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("PFC-6-1-12")> _
    PFC6112

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("PFC-7-1-18")> _
    PFC7118

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("PFC-9-1-18")> _
    PFC9118

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("PFPMIE (HT-70)")> _
    PFPMIEHT70

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("PMVE; HFE-216")> _
    PMVEHFE216

    '''<remarks/>
    Sevoflurane

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Solstice 1233zd(E)")> _
    Solstice1233zdE

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Sulfur hexafluoride")> _
    Sulfurhexafluoride

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Trifluoro(fluoromethoxy)methane")> _
    Trifluorofluoromethoxymethane

    '''<remarks/>
    Trifluoroiodomethane

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Trifluoromethyl acetate")> _
    Trifluoromethylacetate

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Trifluoromethyl formate")> _
    Trifluoromethylformate

    '''<remarks/>
    <System.Xml.Serialization.XmlEnumAttribute("Trifluoromethyl sulphur pentafluoride")> _
    Trifluoromethylsulphurpentafluoride
End Enum
