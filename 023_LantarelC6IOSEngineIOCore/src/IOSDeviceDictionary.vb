''' <summary>
''' Sorted dictionary of device cores keyed by integer, so enumeration runs in ascending key order,
''' with a label fixed by the Friend constructor. The integer-taking Clear and Remove declared here
''' are marked obsolete and only raise a debug assertion, changing nothing.
''' </summary>
Public Class IOSDeviceDictionary
    Inherits SortedDictionary(Of Integer, IOSDeviceCore)

    Protected mDictionaryLabel As String

    <DebuggerStepThrough()> _
    Friend Sub New(ByVal dictionaryLabel As String)
        mDictionaryLabel = dictionaryLabel
    End Sub

    Public ReadOnly Property DictionaryLabel() As String
        <DebuggerStepThrough()> Get
            Return mDictionaryLabel
        End Get
    End Property

    <Obsolete("Do not call. Not supported.")> _
    Public Overloads Sub Clear(ByVal index As Integer)
        Debug.Assert(False, "[C6IOSCORE-0075] Clearing device dictionary is not allowed.")
    End Sub

    <Obsolete("Do not call. Not supported.")> _
    Public Overloads Sub Remove(ByVal index As Integer)
        Debug.Assert(False, "[C6IOSCORE-0076] Removing a device instance is not allowed.")
    End Sub

End Class
