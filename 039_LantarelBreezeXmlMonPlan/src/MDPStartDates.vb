Option Strict On
Option Explicit On

Imports System.Collections.Generic

''' <summary>
''' The missing-data-period start dates (MDPSTART records) of a unit, stack or pipe, one list per
''' parameter and one per fuel. The data import fills them; they are not part of the plan file.
''' </summary>
Public Class MDPStartDates
    Public ReadOnly Moisture As New MDPStartDateList
    Public ReadOnly Flow As New MDPStartDateList
    Public ReadOnly NOxConc As New MDPStartDateList
    Public ReadOnly NOxRate As New MDPStartDateList
    Public ReadOnly SO2Conc As New MDPStartDateList
    Public ReadOnly CO2Conc As New MDPStartDateList
    Public ReadOnly O2Conc As New MDPStartDateList
    Private ReadOnly mFuel As New Dictionary(Of String, MDPStartDateList)

    ''' <summary>
    ''' The list for a fuel code. With create False an unknown fuel gives an empty list that is not
    ''' kept; with create True the list is kept, so dates added to it stay.
    ''' </summary>
    Public Function Fuel(ByVal fuelCode As String, Optional ByVal create As Boolean = False) As MDPStartDateList
        Dim lst As MDPStartDateList = Nothing
        If fuelCode Is Nothing Then fuelCode = ""
        If Not mFuel.TryGetValue(fuelCode, lst) Then
            lst = New MDPStartDateList
            If create Then mFuel.Add(fuelCode, lst)
        End If
        Return lst
    End Function

    ''' <summary>
    ''' The earliest date over all lists; DateTime.MaxValue when no date is held.
    ''' </summary>
    Public ReadOnly Property EarliestMDPStartDate() As DateTime
        Get
            Dim earliest As DateTime = DateTime.MaxValue
            Dim all As New List(Of MDPStartDateList) From {Moisture, Flow, NOxConc, NOxRate, SO2Conc, CO2Conc, O2Conc}
            all.AddRange(mFuel.Values)
            For Each lst As MDPStartDateList In all
                If lst.EarliestDate < earliest Then earliest = lst.EarliestDate
            Next
            Return earliest
        End Get
    End Property
End Class

''' <summary>
''' The MDP start dates of one parameter or fuel.
''' </summary>
Public Class MDPStartDateList
    Inherits List(Of DateTime)

    ''' <summary>
    ''' DateTime.MaxValue when the list is empty.
    ''' </summary>
    Public ReadOnly Property EarliestDate() As DateTime
        Get
            Dim earliest As DateTime = DateTime.MaxValue
            For Each d As DateTime In Me
                If d < earliest Then earliest = d
            Next
            Return earliest
        End Get
    End Property
End Class
