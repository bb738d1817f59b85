' Binds this form's controls to a subpart A report. Setup stores the report data objects and fills
' the controls from them, and Save, the ISave member, writes the control values back into those
' same objects. Setup must run before Save, because Save returns False while mFSID is still
' Nothing. Both methods report any exception through MessageRaising under the same "-0016" code
' and return False instead of throwing.
Imports Lantarel.BreezeGHG.XmlEggrt
Imports System.Reflection
Imports Lantarel.Common.General

Public Class SubpartAReportInfo
    Implements ISave

    Private mGHG As GHGDataType
    Private mFSID As FacilitySiteInfoDetails

    ''' <summary>
    ''' The result comes from LoadDataIntoControls, so False can leave some controls already filled
    ''' and others unchanged.
    ''' </summary>
    Public Function Setup(ByVal ghg As GHGDataType, ByVal fsid As FacilitySiteInfoDetails) As Boolean
        mGHG = ghg
        mFSID = fsid

        Return LoadDataIntoControls()
    End Function

    Private Function LoadDataIntoControls() As Boolean
        Try

            ' CStr formats the dates with the current culture, and Save parses them back with
            ' CDate under the same culture.
            ReportStartDateTextbox.Text = CStr(mFSID.StartDate)
            ReportEndDateTextbox.Text = CStr(mFSID.EndDate)

            'Cogenration Yes/No/NA
            Select Case mFSID.FacilitySiteDetails.CogenerationUnitEmissionsIndicator.Value
                Case YesNoNATypeList.Yes
                    CogenYesRadioButton.Checked = True
                Case YesNoNATypeList.No
                    CogenNoRadioButton.Checked = True
                Case YesNoNATypeList.NotApplicable
                    CogenNARadioButton.Checked = True
                Case Else
                    'Hmmm... Federal XML xml does not have NA if user did not select Subpart C.
                    'We will default to No to match federal requirement.
                    CogenNoRadioButton.Checked = True
            End Select

            SubmittalCommentTextbox.Text = mGHG.SubmittalComment

            MethodologyChangesTextbox.Text = mFSID.CalculationMethodologyChangesDescription
            LantarelCommentTextBox.Text = mGHG.LantarelComment_
        Catch ex As Exception
            MessageRaising.RaiseMessage( _
                SeverityLevel.err, _
                Assembly.GetExecutingAssembly().GetName().Name & "-0016", _
                String.Format("An error occurred. {0}", ex.Message), ex)

            Return False
        End Try

        Return True
    End Function

    Public Function Save() As Boolean Implements ISave.Save
        If mFSID Is Nothing Then
            Return False
        End If

        Try
            ' CDate throws on text that is not a date, such as an empty box. If only the end date
            ' fails, StartDate has already been overwritten before the catch returns False.
            mFSID.StartDate = CDate(ReportStartDateTextbox.Text)
            mFSID.EndDate = CDate(ReportEndDateTextbox.Text)
            ' The reporting year is taken from the start date, so a period spanning two years is
            ' filed under its first year.
            mFSID.ReportingYear = CStr(mFSID.StartDate.Year)

            If CogenYesRadioButton.Checked Then
                mFSID.FacilitySiteDetails.CogenerationUnitEmissionsIndicator.Value = YesNoNATypeList.Yes
            ElseIf CogenNoRadioButton.Checked Then
                mFSID.FacilitySiteDetails.CogenerationUnitEmissionsIndicator.Value = YesNoNATypeList.No
            ElseIf CogenNARadioButton.Checked Then
                mFSID.FacilitySiteDetails.CogenerationUnitEmissionsIndicator.Value = YesNoNATypeList.NotApplicable
            Else
                mFSID.FacilitySiteDetails.CogenerationUnitEmissionsIndicator.Value = YesNoNATypeList.No
            End If

            mGHG.SubmittalComment = SubmittalCommentTextbox.Text

            mFSID.CalculationMethodologyChangesDescription = MethodologyChangesTextbox.Text

            mGHG.LantarelComment_ = LantarelCommentTextBox.Text
        Catch ex As Exception
            MessageRaising.RaiseMessage( _
                SeverityLevel.err, _
                Assembly.GetExecutingAssembly().GetName().Name & "-0016", _
                String.Format("An error occurred. {0}", ex.Message), ex)

            Return False
        End Try

        Return True
    End Function
End Class
