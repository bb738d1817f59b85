' Converts monitor codes (MCFunctions.MCEnum) and process codes (PCFunctions.PCEnum) into nullable
' AERReportDefs values for tables 6, 1 and 8. Each function is a standalone mapping with no shared
' state and no required call order. A Nothing result means the code has no entry in that table.
Imports Lantarel.Common.General

Module PCMCConversions

    Public Function MCToAERTable6Enum(mc As MCFunctions.MCEnum) As AERReportDefs.AERTable6Enum?

        ' The down check runs before the good check and the Select, so a code that counts as down
        ' returns UOL even if a case below lists it.
        If MCFunctions.IsMonitorCodeDown(mc) Then
            Return AERReportDefs.AERTable6Enum.UOL
        End If

        ' Good codes return Nothing, so the Select below only sees codes that are neither down nor
        ' good.
        If MCFunctions.IsMonitorCodeGood(mc) Then
            Return Nothing
        End If

        Select Case mc
            Case MCFunctions.MCEnum.CalFailure, MCFunctions.MCEnum.CalZeroCO2Failure, MCFunctions.MCEnum.BypassFailure
                Return AERReportDefs.AERTable6Enum.OOC
            Case MCFunctions.MCEnum.Calibration, MCFunctions.MCEnum.BiasCheck
                Return AERReportDefs.AERTable6Enum.CAL
            Case MCFunctions.MCEnum.MEqPurge
                Return AERReportDefs.AERTable6Enum.PRM
            Case MCFunctions.MCEnum.AutoCalOutsDL, MCFunctions.MCEnum.AutoCalIntBias
                Return AERReportDefs.AERTable6Enum.ANM
            Case MCFunctions.MCEnum.OnRunMeter
                Return AERReportDefs.AERTable6Enum.ORD
            ' Every remaining code falls back to OTH, so this function returns Nothing only for
            ' good codes.
            Case Else
                Return AERReportDefs.AERTable6Enum.OTH

        End Select

    End Function

    Public Function PCToAERTable1Enum(pc As PCFunctions.PCEnum) As AERReportDefs.AERTable1Enum?

        Select Case pc
            ' Table 1 groups states more coarsely than Table 8. For example, Startup maps to NOP
            ' here but to STU in Table 8.
            Case PCFunctions.PCEnum.Startup, PCFunctions.PCEnum.ShutdownSequence, PCFunctions.PCEnum.NodataError
                Return AERReportDefs.AERTable1Enum.NOP
            Case PCFunctions.PCEnum.OutOfControl, PCFunctions.PCEnum.ScheduledMaintenance
                Return AERReportDefs.AERTable1Enum.UOL
            Case PCFunctions.PCEnum.Shutdown
                Return AERReportDefs.AERTable1Enum.SHD
            Case PCFunctions.PCEnum.ManualTransition, PCFunctions.PCEnum.CalTransition
                Return AERReportDefs.AERTable1Enum.TRN
            Case PCFunctions.PCEnum.AutoCalTransitionToNOx
                Return AERReportDefs.AERTable1Enum.BYP
            ' Any process code not listed above, including Shutdown's neighbours not named here,
            ' has no Table 1 value.
            Case Else
                Return Nothing
        End Select

    End Function

    Public Function PCToAERTable8Enum(pc As PCFunctions.PCEnum) As AERReportDefs.AERTable8Enum?

        'Shutdown Table 8 - 6 = TRN, Manual Transition
        Select Case pc
            ' Unlike Table 1, Startup, ShutdownSequence, OutOfControl and ScheduledMaintenance
            ' each get their own value here. Shutdown is not listed, so it reaches Case Else and
            ' returns Nothing.
            Case PCFunctions.PCEnum.NodataError
                Return AERReportDefs.AERTable8Enum.NOP
            Case PCFunctions.PCEnum.Startup
                Return AERReportDefs.AERTable8Enum.STU
            Case PCFunctions.PCEnum.ShutdownSequence
                Return AERReportDefs.AERTable8Enum.SGD
            Case PCFunctions.PCEnum.ManualTransition, PCFunctions.PCEnum.CalTransition
                Return AERReportDefs.AERTable8Enum.TRN
            Case PCFunctions.PCEnum.OutOfControl
                Return AERReportDefs.AERTable8Enum.UOL
            Case PCFunctions.PCEnum.ScheduledMaintenance
                Return AERReportDefs.AERTable8Enum.SCH
            Case PCFunctions.PCEnum.AutoCalTransitionToNOx
                Return AERReportDefs.AERTable8Enum.BYP
            Case Else
                Return Nothing
        End Select

    End Function

End Module
