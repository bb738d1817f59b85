' Writes selected parts of an in-memory UserQFU back to the facility configuration file.
' SaveConfigChanges reloads the file named in settings, finds the QFU's facility and unit in it,
' copies across the data chosen by ConfigSaveOptions and writes the whole file back. Failures are
' reported through MessageRaising and a False result rather than raised as exceptions.
Option Strict On
Option Explicit On
Option Infer Off

Imports Lantarel.Common.General
Imports Lantarel.Breeze.General

Namespace Lantarel.Breeze.UI
Public Class ConfigUpdateMethods


    ''' <summary>
    ''' Add new enum items to this if new data can be persisted.
    ''' </summary>
    Public Enum ConfigSaveOptions
        None
        SubpartTTTTUnits
    End Enum

    Private Sub New()
    End Sub


    ''' <summary>
    ''' The file is reloaded and written back even with ConfigSaveOptions.None. Unlike
    ''' AutoGenEM.Run, the unit search stops at the first case-insensitive match.
    ''' </summary>
    Public Shared Function SaveConfigChanges(ByVal qfu As UserQFU, ByVal saveOptions As ConfigSaveOptions) As Boolean
        Try
            Dim wrapper As New BreezeConfigWrapper
            wrapper.ReadFromFile(My.Settings.FacilityFile, False)
            Dim facility As BreezeConfigFacility = wrapper.FindFacility(qfu.ORIS)
            If facility Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Error1, "BUI-0070", String.Format("Cannot save config changes. Cannot find ORIS '{0}' in config file '{1}'.", qfu.ORIS, My.Settings.FacilityFile))
                Return False
            End If

            Dim unit As BreezeConfigFacilityUnit = Nothing
            For Each aUnit As BreezeConfigFacilityUnit In (facility.Units)
                If String.Compare(aUnit.UnitID, qfu.UnitID, True) = 0 Then
                    unit = aUnit
                    Exit For
                End If
            Next

            If unit Is Nothing Then
                MessageRaising.RaiseMessage(SeverityLevel.Error1, "BUI-0071", String.Format("Cannot save config changes. Cannot find ORIS '{0}' unit '{1}' in config file '{2}'.", qfu.ORIS, qfu.UnitID, My.Settings.FacilityFile))
                Return False
            End If

            If saveOptions = ConfigSaveOptions.SubpartTTTTUnits Then
                CopyDataFromQFU_SubpartTTTTUnit(qfu, unit)
            End If

            wrapper.WriteToFile(My.Settings.FacilityFile)

            Return True
        Catch ex As Exception
            MessageRaising.RaiseMessage(SeverityLevel.Error1, "BUI-0072", "Cannot save config changes.", ex.Message)
            Return False
        End Try
    End Function

#Region "Subpart TTTT Units"
    Private Shared Sub CopyDataFromQFU_SubpartTTTTUnit(ByVal qfu As UserQFU, ByVal persistedUnit As BreezeConfigFacilityUnit)
        ' The persisted list is cleared first, so units removed from the QFU are dropped from the
        ' file too. Each remaining unit is then added as its Clone2 result.
        persistedUnit.SubpartTTTTUnits.Clear()
        For Each u As BreezeConfigSubpartTTTTUnit In qfu.SubpartTTTTUnits
            persistedUnit.SubpartTTTTUnits.Add(u.Clone2)
        Next
    End Sub
#End Region

End Class
End Namespace
