Imports System.Xml.Serialization

''' <summary>
''' Root GHG element of a report. GHGWrapper reads and writes a whole file through this type.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg"), _
 System.Xml.Serialization.XmlRootAttribute("GHG", [Namespace]:="http://www.ccdsupport.com/schema/ghg", IsNullable:=False)> _
Public Class GHGDataType

    Private facilitySiteInformationField As New List(Of FacilitySiteInfoDetails)

    Private submittalCommentField As String

    Private lantarelCommentField As String

    Private xmlnsField As New XmlSerializerNamespaces

    <XmlElement("FacilitySiteInformation")> _
    Public Property FacilitySiteInformation() As List(Of FacilitySiteInfoDetails)
        Get
            Return Me.facilitySiteInformationField
        End Get
        Set(ByVal value As List(Of FacilitySiteInfoDetails))
            Me.facilitySiteInformationField = value
        End Set
    End Property

    Public Property SubmittalComment() As String
        Get
            Return Me.submittalCommentField
        End Get
        Set(ByVal value As String)
            Me.submittalCommentField = value
        End Set
    End Property

    ''' <summary>
    ''' Our own note, outside the schema. It is written without a namespace prefix so that
    ''' GHGWrapper can wrap it in an XML comment on write and unwrap it on read.
    ''' </summary>
    <XmlElement("LantarelComment", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property LantarelComment_() As String
        Get
            Return Me.lantarelCommentField
        End Get
        Set(ByVal value As String)
            Me.lantarelCommentField = value
        End Set
    End Property

    ''' <summary>
    ''' Prefixes declared on the root element; filled from the file on read.
    ''' </summary>
    <XmlNamespaceDeclarations()> _
    Public Property xmlns() As XmlSerializerNamespaces
        Get
            Return Me.xmlnsField
        End Get
        Set(ByVal value As XmlSerializerNamespaces)
            Me.xmlnsField = value
        End Set
    End Property

    ''' <summary>
    ''' Returns False when any serialized enum in the report holds a value its type does not
    ''' define; XmlSerializer can't write such a value.
    ''' </summary>
    Public Function CheckEnumValues_() As Boolean
        Return CheckEnumValues(Me)
    End Function

    Private Shared Function CheckEnumValues(ByVal node As Object) As Boolean
        Dim result As Boolean = True
        If node Is Nothing Then Return True
        If TypeOf node Is IList Then
            For Each item In DirectCast(node, IList)
                result = result And CheckEnumValues(item)
            Next
            Return result
        End If
        If node.GetType.Assembly IsNot GetType(GHGDataType).Assembly Then Return True
        If node.GetType.IsEnum Then Return [Enum].IsDefined(node.GetType, node)

        For Each p In node.GetType.GetProperties(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance)
            If p.GetIndexParameters.Length > 0 OrElse Not p.CanRead OrElse p.IsDefined(GetType(XmlIgnoreAttribute), True) Then Continue For
            result = result And CheckEnumValues(p.GetValue(node, Nothing))
        Next
        Return result
    End Function

End Class

''' <summary>
''' One back-year reporting form of a facility. It has no members because nothing in the program reads or sets its content.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.ccdsupport.com/schema/ghg")> _
Public Class BackYearReportingFormDataType
End Class
