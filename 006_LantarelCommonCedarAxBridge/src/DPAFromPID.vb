Imports Lantarel.Common.General

''' <summary>
''' A DPA holding the values of one PID; the PID in its display form is the description.
''' </summary>
Public Class DPAFromPID(Of T)
    Inherits DPA(Of T)

    ''' <summary>
    ''' Hourly data for the quarter holding firstDateInQuarter.
    ''' </summary>
    Public Sub New(ByVal pid As Integer, ByVal firstDateInQuarter As Date, ByVal key As String)
        MyBase.New(PIDToStr(pid), firstDateInQuarter, key)
    End Sub

    Public Sub New(ByVal pid As Integer, ByVal beginDate As Date, ByVal count As Integer, ByVal interval As TimeInterval, ByVal key As String)
        MyBase.New(PIDToStr(pid), beginDate, count, interval, key)
    End Sub
End Class

''' <summary>
''' A numeric DPA holding the values of one PID; the PID in its display form is the description.
''' </summary>
Public Class DPANumericFromPID(Of T)
    Inherits DPANumeric(Of T)

    Public Sub New(ByVal pid As Integer, ByVal firstDateInQuarter As Date, ByVal key As String)
        MyBase.New(PIDToStr(pid), firstDateInQuarter, key)
    End Sub

    Public Sub New(ByVal pid As Integer, ByVal beginDate As Date, ByVal count As Integer, ByVal interval As TimeInterval, ByVal key As String)
        MyBase.New(PIDToStr(pid), beginDate, count, interval, key)
    End Sub
End Class
