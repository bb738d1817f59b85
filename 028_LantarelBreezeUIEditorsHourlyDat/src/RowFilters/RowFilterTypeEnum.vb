' Names five row filter choices as enum values, numbered 0 through 4 in declaration order.
#Region "Option Statements"

Option Explicit On
Option Strict On
Option Infer On

#End Region ' Option Statements

Namespace Lantarel.Breeze.UI.Editors.HourlyData.RowFilters

    Public Enum RowFilterTypeEnum
        AllHours
        ConflictHoursOnly
        ConflictsPlus4Hours
        ConflictsPlus12Hours
        OnlineHoursOnly
    End Enum

End Namespace
