' Stand-in for the GE SRTP part of the AutomatedSolutions ASComm PLC driver library; see Comm.vb.
Imports System.Collections.ObjectModel

Namespace AutomatedSolutions.Win.Comm.GE

    Public Enum Model
        GE_Series90 = 0
        GE_PACSystems = 1

        PACSystem = GE_PACSystems
    End Enum

    Public Enum DataType
        R2_Floating_Point = 0
        R5_Packed_ASCII = 1
        I6_Discrete_Input = 2
        [String] = 3
    End Enum

    ''' <summary>A GE PLC at routePath (address[,slot]).</summary>
    Public Class Device
        Inherits Comm.Device
        Public Property RoutePath As String
        Public Property Model As Model
        ''' <summary>
        ''' The stub stores both timeouts but never applies them, unlike ASComm.
        ''' </summary>
        Public Property TimeoutConnect As Integer
        Public Property TimeoutTransaction As Integer
        Public ReadOnly Property Groups As New GroupCollection(Me)

        Public Sub New(routePath As String, model As Model, Optional timeoutConnect As Integer = 2500, Optional timeoutTransaction As Integer = 2000)
            Me.RoutePath = routePath
            Me.Model = model
            Me.TimeoutConnect = timeoutConnect
            Me.TimeoutTransaction = timeoutTransaction
        End Sub

        Protected Overrides ReadOnly Property Address As String
            Get
                Return RoutePath
            End Get
        End Property
    End Class

    Public Class GroupCollection
        Inherits Collection(Of Group)
        Private ReadOnly mDevice As Device
        Friend Sub New(device As Device)
            mDevice = device
        End Sub
        Protected Overrides Sub InsertItem(index As Integer, g As Group)
            g.Device = mDevice
            MyBase.InsertItem(index, g)
        End Sub
    End Class

    ''' <summary>Items read together. An inactive group is read only on request.</summary>
    Public Class Group
        Friend Property Device As Device
        Public ReadOnly Property Items As New ItemCollection(Me)
        ''' <summary>
        ''' Here active and updateRate are ignored and no group is ever polled; in ASComm an active
        ''' group is read on its own at its update rate.
        ''' </summary>
        Public Sub New(active As Boolean, updateRate As Integer)
        End Sub
    End Class

    Public Class ItemCollection
        Inherits Collection(Of Comm.Item)
        Private ReadOnly mGroup As Group
        Friend Sub New(group As Group)
            mGroup = group
        End Sub
        Protected Overrides Sub InsertItem(index As Integer, i As Comm.Item)
            i.Group = mGroup
            MyBase.InsertItem(index, i)
        End Sub
    End Class

    Public Class Item
        Inherits Comm.Item
        Public Property HWDataType As DataType
        Public Property StringLength As Integer

        Public Sub New()
            MyBase.New(String.Empty, 1)
        End Sub

        Public Sub New(hwTagName As String, elements As Integer)
            MyBase.New(hwTagName, elements)
        End Sub

        Public Sub New(hwTagName As String, elements As Integer, hwDataType As DataType)
            MyBase.New(hwTagName, elements)
            Me.HWDataType = hwDataType
        End Sub
    End Class

End Namespace

Namespace AutomatedSolutions.Win.Comm.GE.SRTP

    ''' <summary>An Ethernet channel for GE SRTP devices.</summary>
    Public Class Channel
        Inherits Comm.Channel
    End Class

End Namespace
