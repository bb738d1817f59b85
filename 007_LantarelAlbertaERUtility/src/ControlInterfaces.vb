''' <summary>
''' Defines a contract for controls that hold editable report data, plus the combo boxes and grid
''' cell editors used to pick AER code values. Each combo box fills its item list from an enum when
''' it is constructed. Each editor manager wraps one of those combo boxes so a grid cell can be
''' edited with it. A host can check HasUnsavedEdits before calling SaveEdits, which reports success
''' as a Boolean.
''' </summary>
Public Module ControlInterfaces
    Public Interface IAEREditableControl
        Event ReloadRequested(ByVal sender As Object, ByVal e As EventArgs)

        ReadOnly Property IntervalType() As AERReportDefs.AERTable3Enum
        ReadOnly Property HasUnsavedEdits() As Boolean
        Function SaveEdits() As Boolean
    End Interface
End Module

Friend Module AERCodeComboBoxes
    ''' <summary>
    ''' Return a combo box populated will all valid AER table 6 event codes
    ''' </summary>
    ''' <remarks></remarks>
    Public Class AERTable6ComboBox_InvalidCodes
        Inherits ComboBox

        Public Sub New()
            ' Items are the enum member names in declared enum order, so a cell's text is a code's
            ' name. Every member except PAR is added.
            For Each t6Code As AERReportDefs.AERTable6Enum In [Enum].GetValues(GetType(AERReportDefs.AERTable6Enum))
                If t6Code <> AERReportDefs.AERTable6Enum.PAR Then
                    Me.Items.Add(t6Code.ToString)
                End If
            Next
        End Sub
    End Class

    ''' <summary>
    ''' Return a combo box populated will all valid AER table 10 reason codes
    ''' </summary>
    ''' <remarks></remarks>
    Public Class AERTable10ComboBox_ValidCodes
        Inherits ComboBox

        Public Sub New()
            For Each t10Code As AERReportDefs.AERTable10Enum In [Enum].GetValues(GetType(AERReportDefs.AERTable10Enum))
                ' Only the ten codes named in this Case list are added; any other table 10 member
                ' is skipped.
                Select Case t10Code
                    Case AERReportDefs.AERTable10Enum.CTP, AERReportDefs.AERTable10Enum.OTP, AERReportDefs.AERTable10Enum.PCP, _
                        AERReportDefs.AERTable10Enum.QAD, AERReportDefs.AERTable10Enum.RCP, AERReportDefs.AERTable10Enum.VBD, _
                       AERReportDefs.AERTable10Enum.RBU, AERReportDefs.AERTable10Enum.LFK, AERReportDefs.AERTable10Enum.NLK, AERReportDefs.AERTable10Enum.TPS
                        Me.Items.Add(t10Code.ToString)
                End Select
            Next
        End Sub
    End Class

    Public Class GridEditor_AERTable6
        Inherits Xceed.Grid.Editors.CellEditorManager
        Public Sub New(ByVal t6 As AERTable6ComboBox_InvalidCodes)
            ' The combo box's Text property carries the cell value, so cell values are the code
            ' names added by the combo box constructors.
            MyBase.New(t6, "Text", True, True)
        End Sub
    End Class

    Public Class GridEditor_AERTable10
        Inherits Xceed.Grid.Editors.CellEditorManager
        Public Sub New(ByVal t10 As AERTable10ComboBox_ValidCodes)
            MyBase.New(t10, "Text", True, True)
        End Sub
    End Class
End Module
