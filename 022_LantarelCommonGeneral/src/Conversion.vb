Imports System.Xml.Serialization

Namespace Lantarel.Common.General
    Public Module Conversion

        ''' <summary>
        ''' Converts value to T at run time, by the language's conversions (those a type declares
        ''' included: a TermiteDecimal into a Decimal?, an Integer into a TermiteDecimal).
        ''' </summary>
        Public Function LateCType(Of T)(ByVal value As Object) As T
            If value Is Nothing OrElse TypeOf value Is T Then Return CType(value, T)
            Return CTypeDynamic(Of T)(value)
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

        ''' <summary>
        ''' The first declared name of an enum value: the caller spellings joined to a member
        ''' share its value, and ToString may return one of them.
        ''' </summary>
        Public Function FirstEnumName(ByVal value As [Enum]) As String
            Dim names = mFirstEnumNames.GetOrAdd(value.GetType(), Function(t) t.GetFields(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static) _
                .GroupBy(Function(f) f.GetValue(Nothing)).ToDictionary(Function(g) g.Key, Function(g) g.First().Name))
            Dim name As String = Nothing
            Return If(names.TryGetValue(value, name), name, value.ToString())
        End Function

        ''' <summary>The first declared name of each value, per enum type, read once.</summary>
        Private ReadOnly mFirstEnumNames As New Concurrent.ConcurrentDictionary(Of Type, Dictionary(Of Object, String))

    End Module
End Namespace
