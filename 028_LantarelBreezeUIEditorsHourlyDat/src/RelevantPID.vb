#Region "Option Statements"

Option Explicit On
Option Strict On
Option Infer On

#End Region ' Option Statements

#Region "Imports statements"

Imports Lantarel.Common.CedarAxBridge

#End Region ' Imports statements

Namespace Lantarel.Breeze.UI.Editors.HourlyData

    ''' <summary>
    ''' A host PID whose data the hourly editor shows or lets the user edit: the data source of a
    ''' grid column, or a PID that such a (computed) PID is made from. What the host says of the PID
    ''' is read once, when it is made.
    ''' </summary>
    Friend Class RelevantPID

        Public ReadOnly PID As Integer
        Public ReadOnly Name As String
        ''' <summary>
        ''' The main grid's columns showing the PID's values and monitor codes; Nothing when the
        ''' grid has no such column.
        ''' </summary>
        Public ReadOnly ValueColumn, MCColumn As Xceed.Grid.Column
        ''' <summary>
        ''' The host stores the PID's data, so it can be written.
        ''' </summary>
        Public ReadOnly IsDBDataIOPID As Boolean
        ''' <summary>
        ''' The PID holds process codes (PCD parameters).
        ''' </summary>
        Public ReadOnly IsProcessCodePID As Boolean
        ''' <summary>
        ''' For a computed PID, the stored and the constant PIDs it is computed from; Nothing when
        ''' there are none.
        ''' </summary>
        Public ReadOnly UnderlyingDBDataIOPIDs, UnderlyingConstantPIDs As Integer()

        Public Sub New(ByVal di As DIWrapper, ByVal pid As Integer, ByVal valueColumn As Xceed.Grid.Column, ByVal mcColumn As Xceed.Grid.Column)
            Me.PID = pid
            Me.ValueColumn = valueColumn
            Me.MCColumn = mcColumn
            Name = di.Param_Name(pid)
            IsDBDataIOPID = di.Param_IsDBDataIO(pid)
            Dim pcPIDs As Integer() = di.GetListOfTypeXPIDs(ParameterTypeEnum.PCForDBPeriod)
            IsProcessCodePID = pcPIDs IsNot Nothing AndAlso Array.IndexOf(pcPIDs, pid) >= 0
            If Not IsDBDataIOPID Then
                di.Param_FindPIDsUsedByPID(pid, UnderlyingDBDataIOPIDs, UnderlyingConstantPIDs)
            End If
        End Sub

        Public ReadOnly Property IsVisibleInMainGrid As Boolean
            Get
                Return ValueColumn IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' A PID shown in the main grid without a monitor code column has no monitor code to edit.
        ''' </summary>
        Public ReadOnly Property IgnoreMC As Boolean
            Get
                Return IsVisibleInMainGrid AndAlso MCColumn Is Nothing
            End Get
        End Property

        Public ReadOnly Property CanEditValueInGrid As Boolean
            Get
                Return IsDBDataIOPID
            End Get
        End Property

        Public ReadOnly Property CanEditMCInGrid As Boolean
            Get
                Return IsDBDataIOPID AndAlso MCColumn IsNot Nothing
            End Get
        End Property

    End Class

    ''' <summary>
    ''' The relevant PIDs of the hourly editor, by PID.
    ''' </summary>
    Friend Class RelevantPIDDictionary
        Inherits Dictionary(Of Integer, RelevantPID)

        Public Overloads Sub Add(ByVal rp As RelevantPID)
            MyBase.Add(rp.PID, rp)
        End Sub

        Public Function Contains(ByVal pid As Integer) As Boolean
            Return ContainsKey(pid)
        End Function

        Public ReadOnly Property ItemOrNothing(ByVal pid As Integer) As RelevantPID
            Get
                Dim rp As RelevantPID = Nothing
                TryGetValue(pid, rp)
                Return rp
            End Get
        End Property

        ''' <summary>
        ''' The PIDs shown in the main grid, in the order of their value columns.
        ''' </summary>
        Public Function GetSortedArrayOfVisibleRPs() As RelevantPID()
            Return Values.Where(Function(rp) rp.IsVisibleInMainGrid).OrderBy(Function(rp) rp.ValueColumn.Index).ToArray()
        End Function

    End Class

End Namespace
