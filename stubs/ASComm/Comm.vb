' Stand-in for the AutomatedSolutions ASComm PLC driver library, which is not to be had here. It
' holds only the members the callers use. No device answers: a read or write on a device that is
' not in simulation mode raises the device's Error event and throws a DeviceException (a
' communication error). A device in simulation mode keeps the values written to each address in
' memory and reads them back (zeros for an address never written).
Imports System.Collections.ObjectModel
Imports System.Threading.Tasks

Namespace AutomatedSolutions.Win.Comm

    Public Enum Quality
        Bad = 0
        Good = 1
    End Enum

    Public Enum ErrorCategory
        None = 0
        Communication = 1
    End Enum

    ''' <summary>Category, code and text of an error; the base of the event arguments.</summary>
    Public Class CommEventArgs
        Inherits EventArgs
        Public Enum ErrorCodes
            Success = 0
            NoResponse = 1
            NotConnected = 2
        End Enum
        Public ReadOnly Property Category As ErrorCategory
        Public ReadOnly Property ErrorCode As ErrorCodes
        Public ReadOnly Property Message As String
        Public Sub New(category As ErrorCategory, errorCode As ErrorCodes, message As String)
            Me.Category = category
            Me.ErrorCode = errorCode
            Me.Message = message
        End Sub
    End Class

    Public Class ChannelEventArgs
        Inherits CommEventArgs
        Public Sub New(category As ErrorCategory, errorCode As ErrorCodes, message As String)
            MyBase.New(category, errorCode, message)
        End Sub
    End Class

    Public Class DeviceEventArgs
        Inherits CommEventArgs
        Public Sub New(category As ErrorCategory, errorCode As ErrorCodes, message As String)
            MyBase.New(category, errorCode, message)
        End Sub
    End Class

    Public Class ItemEventArgs
        Inherits CommEventArgs
        Public Sub New(category As ErrorCategory, errorCode As ErrorCodes, message As String)
            MyBase.New(category, errorCode, message)
        End Sub
    End Class

    Public Class CommException
        Inherits Exception
        Public ReadOnly Property Category As ErrorCategory
        Public ReadOnly Property ErrorCode As CommEventArgs.ErrorCodes
        Public Sub New(e As CommEventArgs)
            MyBase.New(e.Message)
            Category = e.Category
            ErrorCode = e.ErrorCode
        End Sub
    End Class

    Public Class ChannelException
        Inherits CommException
        Public Sub New(e As CommEventArgs)
            MyBase.New(e)
        End Sub
    End Class

    Public Class DeviceException
        Inherits CommException
        Public Sub New(e As CommEventArgs)
            MyBase.New(e)
        End Sub
    End Class

    ''' <summary>Outcome of one item of a transaction.</summary>
    Public Class Result
        Public ReadOnly Property EvArgs As ItemEventArgs
        Public Sub New(evArgs As ItemEventArgs)
            Me.EvArgs = evArgs
        End Sub
        Public ReadOnly Property IsOK As Boolean
            Get
                Return EvArgs.ErrorCode = CommEventArgs.ErrorCodes.Success
            End Get
        End Property
    End Class

    ''' <summary>The driver component: its channels.</summary>
    Public Class ASComm
        Implements IDisposable
        Public ReadOnly Property Channels As New Collection(Of Channel)
        Public Shared ReadOnly Property Version As String
            Get
                Return GetType(ASComm).Assembly.GetName().Version.ToString() & " (stand-in)"
            End Get
        End Property
        Public Sub Dispose() Implements IDisposable.Dispose
            For Each c As Channel In Channels
                c.Dispose()
            Next
            Channels.Clear()
        End Sub
    End Class

    ''' <summary>A communication port with the devices reached through it.</summary>
    Public MustInherit Class Channel
        Implements IDisposable
        Public Property Label As String
        Public ReadOnly Property Devices As New Collection(Of Device)
        Public Event [Error](sender As Object, e As ChannelEventArgs)
        Public Sub Dispose() Implements IDisposable.Dispose
            Devices.Clear()
        End Sub
    End Class

    ''' <summary>One PLC. Transactions run item by item; see the top of this file.</summary>
    Public MustInherit Class Device
        Public Property Label As String
        Public Property Description As String
        Public Property Tag As Object
        Public Property Simulate As Boolean
        Public Event [Error](sender As Object, e As DeviceEventArgs)

        Private ReadOnly mMemory As New Dictionary(Of String, Object())(StringComparer.OrdinalIgnoreCase)

        Protected MustOverride ReadOnly Property Address As String

        ''' <summary>Raises Error and throws, since no device answers.</summary>
        Private Sub FailNoResponse()
            Dim e As New DeviceEventArgs(ErrorCategory.Communication, CommEventArgs.ErrorCodes.NoResponse,
                                         String.Format("No response from device '{0}' at '{1}'.", Label, Address))
            RaiseEvent [Error](Me, e)
            Throw New DeviceException(e)
        End Sub

        Public Sub Read(items() As Item, results() As Result)
            If Not Simulate Then FailNoResponse()
            For i As Integer = 0 To items.Length - 1
                Dim stored As Object() = Nothing
                SyncLock mMemory
                    If Not mMemory.TryGetValue(items(i).HWTagName, stored) Then stored = Nothing
                End SyncLock
                Dim values(Math.Max(1, items(i).Elements) - 1) As Object
                For j As Integer = 0 To values.Length - 1
                    values(j) = If(stored IsNot Nothing AndAlso j < stored.Length, stored(j), 0)
                Next
                items(i).SetValues(values, Quality.Good)
                If results IsNot Nothing Then results(i) = New Result(New ItemEventArgs(ErrorCategory.None, CommEventArgs.ErrorCodes.Success, String.Empty))
            Next
        End Sub

        ''' <summary>valuesToWrite(i) is one value, or an array with one value per element.</summary>
        Public Sub Write(items() As Item, valuesToWrite() As Object, results() As Result)
            If Not Simulate Then FailNoResponse()
            For i As Integer = 0 To items.Length - 1
                Dim values As Object()
                If TypeOf valuesToWrite(i) Is Array AndAlso Not TypeOf valuesToWrite(i) Is String Then
                    Dim a As Array = DirectCast(valuesToWrite(i), Array)
                    values = New Object(a.Length - 1) {}
                    a.CopyTo(values, 0)
                Else
                    values = New Object() {valuesToWrite(i)}
                End If
                SyncLock mMemory
                    mMemory(items(i).HWTagName) = values
                End SyncLock
                items(i).SetValues(values, Quality.Good)
                If results IsNot Nothing Then results(i) = New Result(New ItemEventArgs(ErrorCategory.None, CommEventArgs.ErrorCodes.Success, String.Empty))
            Next
        End Sub

        Public Function BeginRead(items() As Item, results() As Result, callback As AsyncCallback, state As Object) As IAsyncResult
            Return Transaction.Begin(Function()
                                         Dim r(items.Length - 1) As Result
                                         Read(items, r)
                                         Return r
                                     End Function, callback, state)
        End Function

        Public Sub EndRead(results() As Result, ar As IAsyncResult)
            Transaction.End(ar, results)
        End Sub

        Public Function BeginWrite(items() As Item, valuesToWrite() As Object, results() As Result, callback As AsyncCallback, state As Object) As IAsyncResult
            Return Transaction.Begin(Function()
                                         Dim r(items.Length - 1) As Result
                                         Write(items, valuesToWrite, r)
                                         Return r
                                     End Function, callback, state)
        End Function

        Public Sub EndWrite(results() As Result, ar As IAsyncResult)
            Transaction.End(ar, results)
        End Sub
    End Class

    ''' <summary>Runs a transaction on a pool thread; End rethrows its exception.</summary>
    Friend Class Transaction
        Friend Shared Function Begin(work As Func(Of Result()), callback As AsyncCallback, state As Object) As IAsyncResult
            Dim t As Task(Of Result()) = Task.Factory.StartNew(Function(s) work(), state)
            If callback IsNot Nothing Then t.ContinueWith(Sub(done) callback(done))
            Return t
        End Function

        Friend Shared Sub [End](ar As IAsyncResult, results() As Result)
            Dim r As Result() = DirectCast(ar, Task(Of Result())).GetAwaiter().GetResult()
            If results IsNot Nothing Then Array.Copy(r, results, Math.Min(r.Length, results.Length))
        End Sub
    End Class

    ''' <summary>One address of a device, with Elements values.</summary>
    Public MustInherit Class Item
        Public Property Tag As Object
        Public Property HWTagName As String
        Public Property Elements As Integer = 1
        Public ReadOnly Property Values As Object
        Public ReadOnly Property Quality As Quality = Quality.Bad
        Public Event [Error](sender As Object, e As ItemEventArgs)
        Public Event DataChanged(sender As Object, e As EventArgs)

        ''' <summary>The group holding this item, if any; item transactions go to its device.</summary>
        Friend Property Group As GE.Group

        Protected Sub New(hwTagName As String, elements As Integer)
            Me.HWTagName = hwTagName
            Me.Elements = elements
        End Sub

        Friend Sub SetValues(values As Object(), quality As Quality)
            Dim changed As Boolean = _Values Is Nothing OrElse Not DirectCast(_Values, Object()).SequenceEqual(values)
            _Values = values
            _Quality = quality
            If changed Then RaiseEvent DataChanged(Me, EventArgs.Empty)
        End Sub

        Private Function Run(work As Action(Of Device, Result())) As Result
            Dim results(0) As Result
            Try
                If Group Is Nothing OrElse Group.Device Is Nothing Then
                    Throw New DeviceException(New DeviceEventArgs(ErrorCategory.Communication, CommEventArgs.ErrorCodes.NotConnected, "Item is not in a device's group."))
                End If
                work(Group.Device, results)
            Catch ex As CommException
                _Quality = Quality.Bad
                RaiseEvent [Error](Me, New ItemEventArgs(ex.Category, ex.ErrorCode, ex.Message))
                Throw
            End Try
            Return results(0)
        End Function

        Public Sub Read()
            Run(Sub(d, r) d.Read(New Item() {Me}, r))
        End Sub

        Public Sub Write(values As Object)
            Run(Sub(d, r) d.Write(New Item() {Me}, New Object() {values}, r))
        End Sub

        Public Function BeginRead(callback As AsyncCallback, state As Object) As IAsyncResult
            Return Transaction.Begin(Function() New Result() {Run(Sub(d, r) d.Read(New Item() {Me}, r))}, callback, state)
        End Function

        Public Sub EndRead(ar As IAsyncResult)
            Transaction.End(ar, Nothing)
        End Sub

        Public Function BeginWrite(values As Object, callback As AsyncCallback, state As Object) As IAsyncResult
            Return Transaction.Begin(Function() New Result() {Run(Sub(d, r) d.Write(New Item() {Me}, New Object() {values}, r))}, callback, state)
        End Function

        Public Sub EndWrite(ar As IAsyncResult)
            Transaction.End(ar, Nothing)
        End Sub
    End Class

End Namespace
