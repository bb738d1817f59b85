''' <summary>
''' The checks of the emissions run's records against the monitoring plan, on the fixture's coal
''' unit (555.6 mmBtu/h heat input and 100 or 150 MW load in every operating hour).
''' </summary>
Partial Public Class EmissionsRunTests

    <Fact>
    Public Sub HeatInputAboveThePlansCapacityIsReported()
        mPlant.EditPlan("<MaximumHourlyHeatInputCapacity>2500<", "<MaximumHourlyHeatInputCapacity>500<")
        RunQuarter()

        Assert.Contains(mPlant.Messages.Where(Function(m) m.SourceLocation = "BEM-0915").Select(Function(m) m.BasicText),
                        Function(t) t.StartsWith("Heat input exceeds the max heat input (500 mmbtu/hr) for 72 hours. (Highest value: 555.6 mmbtu/hr"))
    End Sub
End Class
