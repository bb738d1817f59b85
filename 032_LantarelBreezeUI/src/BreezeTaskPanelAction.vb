' Enumerates the actions a task panel can raise, grouped by name prefix, and wraps one chosen
' action plus a text string in an EventArgs subclass for event handlers.
Namespace Lantarel.Breeze.UI

Public Enum BreezeTaskPanelAction
    ''' <summary>
    ''' None is the enum's first member, value zero, so an unset BreezeTaskPanelAction field or
    ''' variable defaults to it.
    ''' </summary>
    None

    QFU_QuarterChanged
    QFU_UnitChanged
    QFU_AddNewFacility
    QFU_SelectFacility
    QFU_SelectQFU
    QFU_ManageList

    MP_View
    MP_Save
    MP_EvaluateSpans
    MP_EvaluateUnitLoad
    MP_UpdateQualificationPercentages

    QA_Import
    QA_Summary
    QA_Save
    QA_ShowAllItems_Enabled
    QA_ShowAllItems_Disabled

    QA_7DayCals
    QA_CycleTime
    QA_Linearity
    QA_RATA
    QA_SFTLCheck
    QA_SFTLReference
    QA_OfflineCalDemo
    QA_MonthlyHgCheck
    QA_PMACA
    QA_AECorrelationTest
    QA_FuelFlowAccTest
    QA_TransmitterTest
    QA_FFTLCheck
    QA_FFTLBaseline
    QA_UnitDefaultTest
    QA_Events
    QA_ExtensionsExemptions
    QA_MiscTests

    Em_HourlyData
    Em_Cals
    Em_IntfChecks
    Em_LKAnalyzers
    Em_AdditionalInvalidPeriods
    Em_Generate
    Em_Comments

    MATSCompliance_Generate

    TTTT_AnnualOutput
End Enum

Public Class BreezeTaskPanelActionEventArgs

    Inherits EventArgs

#Region " vars "

    Public Action As BreezeTaskPanelAction
    Public Text As String

#End Region

#Region " constructors "

    ''' <summary>
    ''' Copies both arguments into the public fields, which stay writable, so a handler can change
    ''' them after construction.
    ''' </summary>
    Sub New(ByVal action As BreezeTaskPanelAction, ByVal text As String)
        Me.Action = action
        Me.Text = text
    End Sub

#End Region

End Class
End Namespace
