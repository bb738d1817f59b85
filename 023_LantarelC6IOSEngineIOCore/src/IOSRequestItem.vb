' Request item whose fields are set through public auto-properties, while IRequestItem is
' implemented by private members, so callers holding the interface can read every field but write
' only CommVendorTag. A single flag records completion: OnRequestComplete sets it on the first
' call and ignores later calls until ResetOnRequestCompleteCalledFlag clears it, so an item is
' marked complete at most once per cycle.
Imports Lantarel.C6.IOS.DataObjects

Public Class IOSRequestItem
    Implements IRequestItem

    Public Property ChannelID() As System.Nullable(Of Integer)
    Public Property HWAddress() As String
    Public Property HWQty() As Integer
    Public Property HWDataType() As HardwareDataTypeID
    Public Property DASDataType() As HardwareDataTypeID
    Public Property Value() As IOSDataClass
    Private mCommVendorTag As Object

    ''' <summary>
    ''' True from the first OnRequestComplete call until the reset method clears it.
    ''' </summary>
    Private mOnRequestCompleteHasBeenCalled As Boolean

    Private ReadOnly Property IOnRequestCompleteHasBeenCalled() As Boolean Implements IRequestItem.OnRequestCompleteHasBeenCalled
        <DebuggerStepThrough()> Get
            Return mOnRequestCompleteHasBeenCalled
        End Get
    End Property

    <DebuggerStepThrough()> _
    Private Sub IResetOnRequestCompleteCalledFlag() Implements IRequestItem.ResetOnRequestCompleteCalledFlag
        mOnRequestCompleteHasBeenCalled = False
    End Sub

    Private Sub IOnRequestComplete(ByVal tstamp As Date, ByVal succeeded As Boolean) Implements IRequestItem.OnRequestComplete
        ' Later calls return here, and the timestamp and success arguments are never stored, so
        ' they have no effect on the item.
        If mOnRequestCompleteHasBeenCalled Then Exit Sub
        mOnRequestCompleteHasBeenCalled = True
    End Sub

    ''' <summary>
    ''' Read-only interface view of the public ChannelID, so a Nothing value passes through
    ''' unchanged.
    ''' </summary>
    Private ReadOnly Property ILogicalChannelID() As System.Nullable(Of Integer) Implements IRequestItem.ChannelID
        <DebuggerStepThrough()> Get
            Return ChannelID
        End Get
    End Property

    Private ReadOnly Property IDASDataType() As HardwareDataTypeID Implements IRequestItem.DASDataType
        <DebuggerStepThrough()> Get
            Return DASDataType
        End Get
    End Property

    Private ReadOnly Property IHWAddress() As String Implements IRequestItem.HWAddress
        <DebuggerStepThrough()> Get
            Return HWAddress
        End Get
    End Property

    Private ReadOnly Property IHWQty() As Integer Implements IRequestItem.HWQty
        <DebuggerStepThrough()> Get
            Return HWQty
        End Get
    End Property

    Private ReadOnly Property IHWDataType() As HardwareDataTypeID Implements IRequestItem.HWDataType
        <DebuggerStepThrough()> Get
            Return HWDataType
        End Get
    End Property

    Private ReadOnly Property IValue() As IOSDataClass Implements IRequestItem.Value
        <DebuggerStepThrough()> Get
            Return Value
        End Get
    End Property

    ''' <summary>
    ''' The only interface member with a setter; the tag is an opaque Object stored and returned
    ''' exactly as given.
    ''' </summary>
    Private Property ICommVendorTag() As Object Implements IRequestItem.CommVendorTag
        <DebuggerStepThrough()> Get
            Return mCommVendorTag
        End Get
        <DebuggerStepThrough()> Set(ByVal value As Object)
            mCommVendorTag = value
        End Set
    End Property

End Class
