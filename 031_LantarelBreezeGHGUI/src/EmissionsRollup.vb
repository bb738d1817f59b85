Imports Lantarel.BreezeGHG.XmlEggrt

''' <summary>
''' Calculates the facility totals and lists them under the gas quantities of each subpart.
''' </summary>
Public Class EmissionsRollup
    Inherits UserControl

    ''' <summary>
    ''' Fills the control and shows three columns per row: the source (subpart or facility), the
    ''' emission's name and its amount in metric tons.
    ''' </summary>
    Private ReadOnly mList As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True}

    Public Sub New()
        mList.Columns.Add("Source", 120)
        mList.Columns.Add("Emissions", 300)
        mList.Columns.Add("Metric tons", 120, HorizontalAlignment.Right)
        Me.Controls.Add(mList)
    End Sub

    ''' <summary>
    ''' Runs the calculation first, then lists the results. An incomplete calculation only raises a
    ''' warning, and whatever values exist are still listed. False is returned only when an
    ''' exception is caught, after raising it as an error.
    ''' </summary>
    Public Function Setup(ByVal site As FacilitySiteInfoDetails) As Boolean
        Try
            With site.FacilitySiteDetails
                If Not .Calculate_() Then
                    Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Warning, Reflection.Assembly.GetExecutingAssembly.GetName.Name & "-0084", "Not all emissions could be calculated. Make sure all the unit inputs have been filled in.")
                End If
                ' Clearing first means calling Setup again replaces the rows instead of adding a
                ' second copy.
                mList.Items.Clear()
                ' A subpart that is Nothing adds no rows, but the three facility total rows are
                ' added every time.
                If .SubPartInformation.SubPartC IsNot Nothing Then AddGases("Subpart C", .SubPartInformation.SubPartC.GHGasInfoDetails)
                If .SubPartInformation.SubPartD IsNot Nothing Then AddGases("Subpart D", .SubPartInformation.SubPartD.GHGasInfoDetails)
                AddRow("Facility", "Total non-biogenic CO2e, subparts C to JJ", .TotalNonBiogenicCO2eFacilitySubpartsCtoJJ.Value_)
                AddRow("Facility", "Total biogenic CO2, subparts C to JJ", .TotalBiogenicCO2FacilitySubpartsCtoJJ.Value_)
                AddRow("Facility", "Total CO2e, supplier subparts KK to PP", .TotalCO2eSupplierSubpartsKKtoPP.Value_)
            End With
        Catch ex As Exception
            Common.General.MessageRaising.RaiseMessage(Common.General.SeverityLevel.Error, Reflection.Assembly.GetExecutingAssembly.GetName.Name & "-0085", String.Format("An error occurred. {0}", ex.Message), ex)
            Return False
        End Try
        Return True
    End Function

    Private Sub AddGases(ByVal source As String, ByVal gases As List(Of GHGasInfoDetailsDataType))
        For Each gas As GHGasInfoDetailsDataType In gases
            ' The gas column shows the XML enum text of the gas name, not the .NET member name.
            ' The amount is the calculated value of the quantity.
            AddRow(source, Common.General.Conversion.GetXmlEnumValue(gas.GHGasName.Value, True), gas.GHGasQuantity.CalculatedValue_)
        Next
    End Sub

    Private Sub AddRow(ByVal source As String, ByVal name As String, ByVal value As Decimal?)
        ' A value with no result leaves the tons cell blank. ToString uses the current culture.
        mList.Items.Add(New ListViewItem(New String() {source, name, If(value.HasValue, value.Value.ToString(), "")}))
    End Sub

End Class
