''' <summary>
''' Lists the more current IOS Tag value that I need to write to the channel
''' </summary>
''' <remarks>This is used in the event that multiple accounts are modifying
''' the same object that will eventually be written to the IOS channel.</remarks>
''' <summary>
''' Holds one IOID with its latest numeric or text value; NValue may be Nothing.
''' </summary>
Public Class CurrentIOToWrite
    Public Property IOID() As String
    Public Property NValue() As Decimal?
    Public Property XValue() As String
End Class
