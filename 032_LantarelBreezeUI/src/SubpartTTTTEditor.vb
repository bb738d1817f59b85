' Merges the monitoring plan's units into the QFU's SubpartTTTT unit list, then binds that list to
' the grid through a new BindingSource. The grid edits those unit objects directly. The save
' button only raises SaveConfigChanges, and storing the changes is up to the handler of that
' event.
Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.XmlMonPlan

Namespace Lantarel.Breeze.UI
Public Class SubpartTTTTEditor

    Private mUnitsBindingSource As BindingSource
    Public Event SaveConfigChanges(sender As Object, e As EventArgs)

    Public Function LoadData(qfu As UserQFU, mp As MonitoringPlan) As Boolean
        Dim DataOK As Boolean = True

        'make sure any previous data is cleared
        ResetDisplayedData()

        'check for SubpartTTTT units in monitoring plan and add them to the QFU's list if not already present
        For Each loc As MonitoringLocationData In mp.MonitoringLocationData
            ' Locations that have no unit ID are skipped.
            If Not String.IsNullOrEmpty(loc.UnitID_) Then
                Dim found As Boolean = False
                For Each u As BreezeConfigSubpartTTTTUnit In qfu.SubpartTTTTUnits
                    ' The compare ignores case, so "cs001" matches "CS001" and no duplicate unit
                    ' is added.
                    If String.Compare(u.UnitID, loc.UnitID_, True) = 0 Then
                        found = True
                        Exit For
                    End If
                Next
                If Not found Then
                    Dim unit As New BreezeConfigSubpartTTTTUnit
                    ' A new unit gets, as text, the year of the quarter's first date as its
                    ' FirstYear.
                    unit.FirstYear = qfu.FirstDateInQuarter.Year.ToString
                    unit.UnitID = loc.UnitID_
                    qfu.SubpartTTTTUnits.Add(unit)
                End If
            End If
        Next

        'now we can load the data
        mUnitsBindingSource = New BindingSource
        ' The QFU's own list is bound, so the units added above stay in qfu even if nothing is
        ' saved.
        mUnitsBindingSource.DataSource = qfu.SubpartTTTTUnits
        TTTTAnnualDataDGV.DataSource = mUnitsBindingSource

        Return DataOK
    End Function

    Public Sub ResetDisplayedData()
        TTTTAnnualDataDGV.DataSource = Nothing
        mUnitsBindingSource = Nothing
    End Sub

    'save changes
    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        SaveChanges()
    End Sub

    Private Sub SaveChanges()
        RaiseEvent SaveConfigChanges(Me, New EventArgs())
    End Sub


End Class
End Namespace
