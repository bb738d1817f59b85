Imports Lantarel.Breeze.DataImport
Imports Lantarel.Breeze.ConflictCheck
Imports Lantarel.Breeze.XmlMonPlan

''' <summary>
''' One unsaved change: the field and the value it is to get.
''' </summary>
Friend Class CalEdit
    Public ReadOnly EditField As CalEditField
    Public NewValue As Object

    Public Sub New(ByVal field As CalEditField)
        EditField = field
    End Sub
End Class

''' <summary>
''' The unsaved edits, per daily QA test and field. Count is the number of edits, not of tests.
''' </summary>
Friend Class CalEditDictionary
    Private ReadOnly mEdits As New Dictionary(Of IDailyQAData, List(Of CalEdit))

    Public Sub Add(ByVal qaTest As IDailyQAData, ByVal edit As CalEdit)
        If Not mEdits.ContainsKey(qaTest) Then mEdits.Add(qaTest, New List(Of CalEdit))
        mEdits(qaTest).Add(edit)
    End Sub

    Public Function ContainsEdit(ByVal qaTest As IDailyQAData, ByVal field As CalEditField) As Boolean
        Return Item(qaTest, field) IsNot Nothing
    End Function

    ''' <summary>
    ''' The test's edit of the field, or Nothing.
    ''' </summary>
    Public ReadOnly Property Item(ByVal qaTest As IDailyQAData, ByVal field As CalEditField) As CalEdit
        Get
            If qaTest Is Nothing OrElse Not mEdits.ContainsKey(qaTest) Then Return Nothing
            Return mEdits(qaTest).Find(Function(e) e.EditField = field)
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return mEdits.Values.Sum(Function(l) l.Count)
        End Get
    End Property

    Public Function HasEdits() As Boolean
        Return Count > 0
    End Function

    Public ReadOnly Property EditedQATests As ICollection(Of IDailyQAData)
        Get
            Return mEdits.Keys
        End Get
    End Property

    Public Function QATestEdits(ByVal qaTest As IDailyQAData) As List(Of CalEdit)
        If mEdits.ContainsKey(qaTest) Then Return mEdits(qaTest)
        Return New List(Of CalEdit)
    End Function

    Public Sub Remove(ByVal qaTest As IDailyQAData)
        mEdits.Remove(qaTest)
    End Sub

    Public Sub Clear()
        mEdits.Clear()
    End Sub
End Class

''' <summary>
''' Tag of a calibration grid row: its test and the conflicts found for it.
''' </summary>
Friend Class CalibrationRowTag
    Public Calibration As IDailyQAData
    Public Conflicts As CalConflictList

    Public ReadOnly Property HasSeriousConflicts As Boolean
        Get
            Return Conflicts IsNot Nothing AndAlso Conflicts.CountOfSerious > 0
        End Get
    End Property

    Public ReadOnly Property HasWarningConflicts As Boolean
        Get
            Return Conflicts IsNot Nothing AndAlso Conflicts.CountOfWarnings > 0
        End Get
    End Property

    Public ReadOnly Property HasInfoConflicts As Boolean
        Get
            Return Conflicts IsNot Nothing AndAlso Conflicts.CountOfInfo > 0
        End Get
    End Property

    ''' <summary>
    ''' The parameter's colour (CommonColors) for the parameter name cell; Nothing for others.
    ''' </summary>
    Public ReadOnly Property ParameterFieldColor As Color?
        Get
            If Calibration Is Nothing OrElse Not Calibration.ComponentType.HasValue Then Return Nothing
            Select Case Calibration.ComponentType.Value
                Case ComponentTypeCodeType.NOX : Return CommonColors.Color_NOx
                Case ComponentTypeCodeType.SO2 : Return CommonColors.Color_SO2
                Case ComponentTypeCodeType.CO2 : Return CommonColors.Color_CO2
                Case ComponentTypeCodeType.O2 : Return CommonColors.Color_O2
                Case ComponentTypeCodeType.FLOW : Return CommonColors.Color_Flow
                Case ComponentTypeCodeType.H2O : Return CommonColors.Color_Moisture
            End Select
            Return Nothing
        End Get
    End Property
End Class

''' <summary>
''' Tag of a calibration grid cell: the descriptions of the conflicts that hit it, per severity.
''' </summary>
Friend Class CellTag
    Public SeriousToolTip As String
    Public WarningToolTip As String
    Public InfoToolTip As String

    ''' <summary>
    ''' The descriptions of the severities shown, serious first, one per line.
    ''' </summary>
    Public Function GetToolTip(ByVal showSerious As Boolean, ByVal showWarning As Boolean, ByVal showInfo As Boolean) As String
        Dim parts As New List(Of String)
        If showSerious AndAlso Not String.IsNullOrEmpty(SeriousToolTip) Then parts.Add(SeriousToolTip)
        If showWarning AndAlso Not String.IsNullOrEmpty(WarningToolTip) Then parts.Add(WarningToolTip)
        If showInfo AndAlso Not String.IsNullOrEmpty(InfoToolTip) Then parts.Add(InfoToolTip)
        Return String.Join(vbCrLf, parts)
    End Function
End Class

''' <summary>
''' Tag of a conflict grid row.
''' </summary>
Friend Class ConflictRowTag
    Public Conflict As OneCalConflict
End Class
