' Stand-in for the Allen-Bradley part of the AutomatedSolutions ASComm PLC driver library; see Comm.vb.
Namespace AutomatedSolutions.Win.Comm.AB.Logix

    Public Enum TagType
        DInt = 0
        Real = 1
        Int = 2
        BoolArray = 3
        Other = 4
    End Enum

    Public Class Item
        Inherits Comm.Item
        Public Property TagType As TagType
        Public Sub New(hwTagName As String, elements As Integer, tagType As TagType)
            MyBase.New(hwTagName, elements)
            Me.TagType = tagType
        End Sub
    End Class

End Namespace

Namespace AutomatedSolutions.Win.Comm.AB.Legacy

    Public Class Item
        Inherits Comm.Item
        Public Sub New(hwTagName As String, elements As Integer)
            MyBase.New(hwTagName, elements)
        End Sub
    End Class

End Namespace
