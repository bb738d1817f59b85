Option Explicit On
Option Strict On
Option Infer Off


Namespace Lantarel.Common.General

    ''' <summary>
    ''' Ranks process codes. A lower priority number wins when two codes are combined.
    ''' </summary>
    Public Module PCFunctions
        ' Clone of similar code in GenMaint.cls.
        Public Enum PCEnum
            PC_Normal = 8  'Everything is normal.
            PC_ChangingFuels = 1            '      FuelChg
            PC_ControlEquipMalf = 2         '      EquipMalf
            PC_Startup = 3                  '      Start-up
            PC_Shutdown = 4                 '      Shutdown
            PC_ChangingLevel = 5
            PC_CleanProcessEquip = 6
            PC_CleanControlEquip = 7
            PC_Other = 9                 'This is 09 = Other also
            PC_ProcessDown = 13                 ' For dashboard.
            PC_Other90 = 90
            PC_Other91 = 91
            PC_Other92 = 92
            PC_Other93 = 93
            PC_Other94 = 94
            PC_Other95 = 95
            PC_Other96 = 96
            PC_Other97 = 97
            PC_Other98 = 98
            PC_Other99 = 99
            ''' <summary>
            ''' PC_Smallest and PC_Largest alias PC_ChangingFuels (1) and PC_Other99 (99).
            ''' Enum.ToString on those values may return either name.
            ''' </summary>
            PC_Smallest = 1                 ' Smallest non-zero value.
            PC_Largest = 99                 ' Largest possible value.
            ''' <summary>
            ''' Example: PC_Startup, 3, becomes 103.
            ''' </summary>
            PC_HDROffset = 100              ' Adding this to the 2 digit PC value will get you the 3 digit value used by the CEM DB.
            standard_stack_flow = PC_Normal
            derived_stack_flow = PC_Normal
            startup = PC_Startup
            shutdown = PC_Shutdown
            fuel_change = PC_ChangingFuels
            controlequip_malf = PC_ControlEquipMalf
            level_control_change = PC_ChangingLevel
            cleaning_procequip = PC_CleanProcessEquip
            cleaning_controlequip = PC_CleanControlEquip
            other = PC_Other
            OutOfControl = PC_ControlEquipMalf
            ScheduledMaintenance = PC_CleanProcessEquip
            ManualTransition = PC_ChangingLevel
            CalTransition = PC_ChangingLevel
            NodataError = PC_Other
            ShutdownSequence = PC_Other90
            AutoCalTransitionToNOx = PC_Other91
            None = PC_ProcessDown
            NormalOperation = PC_Normal
            OutOfService = PC_Startup
            Inside_OOS_Operation = PC_Shutdown
        End Enum

        Private Const cPriorityForNonexistentPC As Integer = 299

        ''' <summary>
        ''' Indexed directly by code 0–99, so the range check in IsProcessCode must come before any
        ''' lookup.
        ''' </summary>
        Private mPCPriority(0 To 99) As Integer

        Sub New()
            ' For all non-existent Process codes, set them to a very low priority.
            For i0 As Integer = mPCPriority.GetLowerBound(0) To mPCPriority.GetUpperBound(0)
                mPCPriority(i0) = cPriorityForNonexistentPC
            Next

            ' Priority is 100 + code for codes 1–7 and 90–99. It is 200 + code for Normal (8),
            ' Other (9) and ProcessDown (13), so every specific condition outranks normal
            ' operation.
            mPCPriority(CInt(PCEnum.PC_ChangingFuels)) = 101
            mPCPriority(CInt(PCEnum.PC_ControlEquipMalf)) = 102
            mPCPriority(CInt(PCEnum.PC_Startup)) = 103
            mPCPriority(CInt(PCEnum.PC_Shutdown)) = 104
            mPCPriority(CInt(PCEnum.PC_ChangingLevel)) = 105
            mPCPriority(CInt(PCEnum.PC_CleanProcessEquip)) = 106
            mPCPriority(CInt(PCEnum.PC_CleanControlEquip)) = 107
            mPCPriority(CInt(PCEnum.PC_Other90)) = 190
            mPCPriority(CInt(PCEnum.PC_Other91)) = 191
            mPCPriority(CInt(PCEnum.PC_Other92)) = 192
            mPCPriority(CInt(PCEnum.PC_Other93)) = 193
            mPCPriority(CInt(PCEnum.PC_Other94)) = 194
            mPCPriority(CInt(PCEnum.PC_Other95)) = 195
            mPCPriority(CInt(PCEnum.PC_Other96)) = 196
            mPCPriority(CInt(PCEnum.PC_Other97)) = 197
            mPCPriority(CInt(PCEnum.PC_Other98)) = 198
            mPCPriority(CInt(PCEnum.PC_Other99)) = 199
            mPCPriority(CInt(PCEnum.PC_Normal)) = 208
            mPCPriority(CInt(PCEnum.PC_Other)) = 209
            mPCPriority(CInt(PCEnum.PC_ProcessDown)) = 213 ' lowest priority
        End Sub ' New()

        ' If/when this is implemented on the config files, we'll change it so the config file
        ' knows what the process code is "Most Severe".
        Public Function IsProcessCode(ByVal pc As PCEnum) As Boolean
            ' Zero and unlisted codes, such as 10–12, are not process codes.
            If (pc >= PCEnum.PC_Smallest) AndAlso (pc <= PCEnum.PC_Largest) Then
                Return (mPCPriority(CInt(pc)) <> cPriorityForNonexistentPC)
            Else
                Return False
            End If
        End Function

        Public Function CombineProcessCodes(ByVal pc1 As PCEnum, ByVal pc2 As PCEnum) As PCEnum
            ' If only one argument is a process code, it wins. If neither is, the smaller number
            ' is returned without touching the array, so any integer is accepted.
            If Not IsProcessCode(pc1) Or Not IsProcessCode(pc2) Then
                'One of the two are NOT process codes (or both are not). 
                'If One is than that one wins.
                If (IsProcessCode(pc1)) Then
                    Return pc1
                ElseIf (IsProcessCode(pc2)) Then
                    Return pc2
                ElseIf (pc1 < pc2) Then
                    Return pc1
                Else
                    Return pc2
                End If
            ElseIf (mPCPriority(CInt(pc1)) <= mPCPriority(CInt(pc2))) Then
                Return pc1
            Else
                Return pc2
            End If
        End Function
    End Module
End Namespace
