' Collects the details of a new unit in a modal dialog built around the AddNewUnit1 control. OK
' runs Validate first and closes with DialogResult.OK only when it passes; the caller then reads
' the unit type, name, description and plant code through the read-only properties.
Imports Lantarel.BreezeGhgXmlModel
Public Class AddNewUnitDialog

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' On failure Validate has already shown a message, so the dialog stays open for
        ' correction.
        If Not Me.Validate Then
            Return
        End If
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Overloads hides the inherited parameterless Validate, so the call in OK_Button_Click runs
    ''' this check.
    ''' </summary>
    Public Overloads Function Validate() As Boolean
        ' Both branches check UnitName; Part 75 units also need the ORIS number.
        If AddNewUnit1.IsPart75UnitTypeSelected Then
            If String.IsNullOrEmpty(AddNewUnit1.UnitName) OrElse String.IsNullOrEmpty(AddNewUnit1.PlantCode) Then
                MsgBox("Enter Part 75 ORIS and unit ID.", MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
                Return False
            End If
        Else
            If String.IsNullOrEmpty(AddNewUnit1.UnitName) Then
                MsgBox("Enter unit name.", MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
                Return False
            End If
        End If
        Return True
    End Function

    Public ReadOnly Property SelectedUnitType() As BreezeGhgUnitType
        Get
            Return AddNewUnit1.SelectedUnitType
        End Get
    End Property

    Public ReadOnly Property UnitName() As String
        Get
            Return AddNewUnit1.UnitName
        End Get
    End Property

    Public ReadOnly Property UnitDescription() As String
        Get
            Return AddNewUnit1.UnitDescription
        End Get
    End Property

    Public ReadOnly Property PlantCode() As String
        Get
            Dim tmp As Integer
            ' Non-numeric or empty input returns Nothing; a parsed value is zero-padded to six
            ' digits, so "123" becomes "000123".
            If Integer.TryParse(AddNewUnit1.PlantCode, tmp) Then
                Return String.Format("{0:000000}", tmp)
            End If
            Return Nothing
        End Get
    End Property

End Class
