Imports System.Xml.Serialization

Namespace Lantarel.Common.General
    Public Module Conversion

        ''' <summary>
        ''' Converts value to T at run time.
        ''' </summary>
        Public Function LateCType(Of T)(ByVal value As Object) As T
            Return CType(value, T)
        End Function

        ''' <summary>
        ''' The name that XML serialization writes for an enum value (its XmlEnum attribute); with
        ''' useNameIfNoAttribute, the member name where it has no such attribute.
        ''' </summary>
        Public Function GetXmlEnumValue(ByVal value As Object, ByVal useNameIfNoAttribute As Boolean) As String
            Dim Field As Reflection.FieldInfo = value.GetType().GetField(value.ToString())
            If Field IsNot Nothing Then
                For Each Attribute As XmlEnumAttribute In Field.GetCustomAttributes(GetType(XmlEnumAttribute), False)
                    Return Attribute.Name
                Next
            End If
            Return If(useNameIfNoAttribute, value.ToString(), Nothing)
        End Function

    End Module
End Namespace
