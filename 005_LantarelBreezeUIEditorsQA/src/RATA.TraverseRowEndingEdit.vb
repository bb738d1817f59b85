' Validates a RATA traverse row when a grid row edit is ending, and vetoes the edit when any cell
' is out of range. The handler runs only while the run-data panel is shown, test data is loaded,
' and the sender is a grid data row tagged with RATATraverseData. Each cell check ORs its result
' into e.Cancel, so one failure keeps the edit cancelled whatever the later checks find. Empty
' cells are skipped, and numeric range checks apply only to values that IsNumeric accepts.
Imports Lantarel.Breeze.XmlQACert
Imports Lantarel.Breeze.QACertMain
Imports Lantarel.Common.General
Imports System.ComponentModel

Namespace Lantarel.Breeze.UI.Editors.QA
Partial Public Class RATA
    Inherits System.Windows.Forms.UserControl
    Implements IQATestDataView

#Region "Traverse Grid Constants"

#End Region

    ''' <summary>
    ''' Handler for a cancelable event. Setting e.Cancel keeps the row in edit, and a Cancel already
    ''' set by the caller is never cleared here, because every check combines with Or.
    ''' </summary>
    Private Sub TraverseRowEndingEdit(ByVal sender As Object, _
                                      ByVal e As System.ComponentModel.CancelEventArgs)
        ' While the run-data panel is hidden, no checks run and e.Cancel is left as it came in.
        If pnlRunData.Visible = True Then

            If mtsdTestData Is Nothing = False Then
                ' TryCast yields Nothing rather than throwing when the sender is not a DataRow,
                ' and the Nothing checks that follow skip validation.
                Dim objTrav As Xceed.Grid.DataRow = _
                    TryCast(sender, Xceed.Grid.DataRow)
                Dim datTraverse As RATATraverseData = Nothing
                If objTrav Is Nothing = False Then
                    datTraverse = _
                        TryCast(objTrav.Tag, RATATraverseData)
                End If
                ' Only rows whose Tag holds RATATraverseData are validated, so any other row ends
                ' its edit unchecked.
                If datTraverse Is Nothing = False Then
                    Try
                        If objTrav.Cells(MCONST_TRAVRUNCOL_PROBEID).Value Is Nothing = False Then
                            Dim strValue As String = _
                                objTrav.Cells(MCONST_TRAVRUNCOL_PROBEID).Value.ToString()
                            ' A probe ID of 11 characters passes and one of 12 cancels. An empty
                            ' ID passes.
                            e.Cancel = e.Cancel Or (strValue.Length > 11)
                        End If

                        If objTrav.Cells(MCONST_TRAVRUNCOL_PROBETYPE).Value Is Nothing = False Then
                            Dim strValue As String = _
                                objTrav.Cells(MCONST_TRAVRUNCOL_PROBETYPE).Value.ToString()
                            ' The friendly text is mapped to ProbeTypeCodeType, and a result of
                            ' NotApplicable rejects the row.
                            e.Cancel = e.Cancel Or (QACertMainCommon.ProbeTypeEnumFromFriendlyText(strValue) = _
                                ProbeTypeCodeType.NotApplicable)
                        End If

                        If objTrav.Cells(MCONST_TRAVRUNCOL_PRESSCODE).Value Is Nothing = False Then
                            Dim strValue As String = _
                                objTrav.Cells(MCONST_TRAVRUNCOL_PRESSCODE).Value.ToString()
                            ' An empty pressure code is allowed. Otherwise the text must match the
                            ' name of a PressureMeasureCodeType member, and Enum.IsDefined
                            ' compares names case-sensitively.
                            e.Cancel = e.Cancel Or ((strValue.Length > 0) AndAlso _
                                (Not [Enum].IsDefined(GetType(PressureMeasureCodeType), strValue)))
                        End If

                        If objTrav.Cells(MCONST_TRAVRUNCOL_TRAVMETHID).Value Is Nothing = False Then
                            Dim strValue As String = _
                                objTrav.Cells(MCONST_TRAVRUNCOL_TRAVMETHID).Value.ToString()
                            ' The traverse method ID must be empty or exactly 3 characters, so
                            ' "AB" or "ABCD" cancels.
                            e.Cancel = e.Cancel Or ((strValue.Length > 0) AndAlso _
                                (strValue.Length <> 3))
                        End If

                        If objTrav.Cells(MCONST_TRAVRUNCOL_VELCOEF).Value Is Nothing = False Then
                            ' Non-numeric text skips this range check entirely, so it does not
                            ' cancel the edit.
                            If IsNumeric(objTrav.Cells(MCONST_TRAVRUNCOL_VELCOEF).Value) = True Then
                                Dim decValue As Decimal = _
                                    CType(objTrav.Cells(MCONST_TRAVRUNCOL_VELCOEF).Value, Decimal)
                                ' Both bounds are inclusive: 99.999 passes, while 100 or -100
                                ' cancels. The two following velocity differential cells use the
                                ' same range.
                                e.Cancel = e.Cancel Or (decValue < -99.999 OrElse decValue > 99.999)
                            End If
                        End If

                        If objTrav.Cells(MCONST_TRAVRUNCOL_VELDIFF).Value Is Nothing = False Then
                            If IsNumeric(objTrav.Cells(MCONST_TRAVRUNCOL_VELDIFF).Value) = True Then
                                Dim decValue As Decimal = _
                                    CType(objTrav.Cells(MCONST_TRAVRUNCOL_VELDIFF).Value, Decimal)
                                e.Cancel = e.Cancel Or (decValue < -99.999 OrElse decValue > 99.999)
                            End If
                        End If

                        If objTrav.Cells(MCONST_TRAVRUNCOL_VELDIFFPRESS2).Value Is Nothing = False Then
                            If IsNumeric(objTrav.Cells(MCONST_TRAVRUNCOL_VELDIFFPRESS2).Value) = True Then
                                Dim decValue As Decimal = _
                                    CType(objTrav.Cells(MCONST_TRAVRUNCOL_VELDIFFPRESS2).Value, Decimal)
                                e.Cancel = e.Cancel Or (decValue < -99.999 OrElse decValue > 99.999)
                            End If
                        End If

                        If objTrav.Cells(MCONST_TRAVRUNCOL_TTEMP).Value Is Nothing = False Then
                            If IsNumeric(objTrav.Cells(MCONST_TRAVRUNCOL_TTEMP).Value) = True Then
                                Dim decValue As Decimal = _
                                    CType(objTrav.Cells(MCONST_TRAVRUNCOL_TTEMP).Value, Decimal)
                                ' The temperature range is -9999.9 to 9999.9 inclusive, so 10000
                                ' cancels.
                                e.Cancel = e.Cancel Or (decValue < -9999.9 OrElse decValue > 9999.9)
                            End If
                        End If

                        If objTrav.Cells(MCONST_TRAVRUNCOL_WAFCOUNT).Value Is Nothing = False Then
                            If IsNumeric(objTrav.Cells(MCONST_TRAVRUNCOL_WAFCOUNT).Value) = True Then
                                Dim intValue As Integer = _
                                    CType(objTrav.Cells(MCONST_TRAVRUNCOL_WAFCOUNT).Value, Integer)
                                ' CType to Integer rounds half to even before the 1 to 99 check.
                                ' "99.5" becomes 100 and cancels, and "0.5" becomes 0 and cancels.
                                ' A numeric value too large for Integer throws, and the Catch
                                ' below cancels the edit.
                                e.Cancel = e.Cancel Or (intValue < 1 OrElse intValue > 99)
                            End If
                        End If

                        If objTrav.Cells(MCONST_TRAVRUNCOL_YAW).Value Is Nothing = False Then
                            If IsNumeric(objTrav.Cells(MCONST_TRAVRUNCOL_YAW).Value) = True Then
                                Dim decValue As Decimal = _
                                    CType(objTrav.Cells(MCONST_TRAVRUNCOL_YAW).Value, Decimal)
                                ' Yaw, and pitch below, accept -99999.9 to 99999.9 inclusive.
                                e.Cancel = e.Cancel Or (decValue < -99999.9 OrElse decValue > 99999.9)
                            End If
                        End If

                        If objTrav.Cells(MCONST_TRAVRUNCOL_PITCH).Value Is Nothing = False Then
                            If IsNumeric(objTrav.Cells(MCONST_TRAVRUNCOL_PITCH).Value) = True Then
                                Dim decValue As Decimal = _
                                    CType(objTrav.Cells(MCONST_TRAVRUNCOL_PITCH).Value, Decimal)
                                e.Cancel = e.Cancel Or (decValue < -99999.9 OrElse decValue > 99999.9)
                            End If
                        End If

                        If objTrav.Cells(MCONST_TRAVRUNCOL_CALCVEL).Value Is Nothing = False Then
                            If IsNumeric(objTrav.Cells(MCONST_TRAVRUNCOL_CALCVEL).Value) = True Then
                                Dim decValue As Decimal = _
                                    CType(objTrav.Cells(MCONST_TRAVRUNCOL_CALCVEL).Value, Decimal)
                                ' The calculated velocity, and the replacement velocity below,
                                ' accept -9999.99 to 9999.99 inclusive. For example, 10000.00
                                ' cancels.
                                e.Cancel = e.Cancel Or (decValue < -9999.99 OrElse decValue > 9999.99)
                            End If
                        End If

                        If objTrav.Cells(MCONST_TRAVRUNCOL_REPLACEVEL).Value Is Nothing = False Then
                            If IsNumeric(objTrav.Cells(MCONST_TRAVRUNCOL_REPLACEVEL).Value) = True Then
                                Dim decValue As Decimal = _
                                    CType(objTrav.Cells(MCONST_TRAVRUNCOL_REPLACEVEL).Value, Decimal)
                                e.Cancel = e.Cancel Or (decValue < -9999.99 OrElse decValue > 9999.99)
                            End If
                        End If

                        ' One generic message covers every failed check and does not say which
                        ' cell was rejected.
                        If e.Cancel = True Then
                            MsgBox("Invalid RATA Traverse entry found.", _
                                   MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                        End If
                    Catch eExp As Exception
                        ' Any exception during validation, such as a conversion overflow, forces
                        ' the edit to stay cancelled.
                        e.Cancel = True
                        MsgBox("Error in validating traverse row:  " & _
                                eExp.Message, MsgBoxStyle.Critical)
                        ' Besides the dialog, the error is raised through MessageRaising at Error
                        ' severity with code BUIQA-0189.
                        MessageRaising.RaiseMessage(SeverityLevel.Error, "BUIQA-0189", eExp.Message)
                    End Try
                End If
            End If
        End If
    End Sub

End Class
End Namespace
