' Lets the user edit, in one pass, the fields shared by a group of daily QA calibration records.
' PopulateDefaultEntries reads every record, with any unsaved edit for a field taking the place of
' the stored value. A field with one distinct value shows that value. A field with several values
' is left blank, and the values are listed through InfoProvider. The shown text is stored in each
' control's Tag as the baseline. The Validating handlers block badly formed input, and the
' Validated handlers restyle any field whose text no longer matches its Tag. After the dialog
' closes with OK, GetChanges compares each Text with its Tag and returns only the differing fields
' as strings, so PopulateDefaultEntries must run before GetChanges.
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Breeze.DataImport
Imports Lantarel.Breeze.ConflictCheck

Friend Class CalibrationEditor

    ''' <summary>
    ''' These two values mark a field as edited. PopulateDefaultEntries applies them when a single
    ''' shown value came from an unsaved edit, and every Validated handler applies them when the
    ''' text differs from its baseline.
    ''' </summary>
    Private MCONST_EDITFONTSTYLE As FontStyle = Drawing.FontStyle.Bold
    Private MCONST_EDITFORECOLOR As Color = CommonColors.Color_Edited

    ''' <summary>
    ''' Starts the form in a neutral state: no description, no InfoProvider messages, the online box
    ''' indeterminate, and a Cancel result. PopulateDefaultEntries is expected to fill in real
    ''' values afterwards.
    ''' </summary>
    Public Sub New()
        Me.InitializeComponent()

        Me.lblDescription.Text = ""

        ' Setting Nothing clears any message on each control. PopulateDefaultEntries later
        ' attaches the list of differing values to these same controls.
        Me.InfoProvider.SetError(Me.txtCID, Nothing)
        Me.InfoProvider.SetError(Me.chkOnline, Nothing)
        Me.InfoProvider.SetError(Me.txtZeroReference, Nothing)
        Me.InfoProvider.SetError(Me.txtSpanReference, Nothing)
        Me.InfoProvider.SetError(Me.txtSpan, Nothing)
        Me.InfoProvider.SetError(Me.txtVendor, Nothing)
        Me.InfoProvider.SetError(Me.txtID, Nothing)
        Me.InfoProvider.SetError(Me.txtExpiration, Nothing)
        Me.InfoProvider.SetError(Me.cmdGasCode, Nothing)
        ' Indeterminate stands for "no value or mixed values" here, and PopulateDefaultEntries
        ' uses it the same way.
        Me.chkOnline.CheckState = CheckState.Indeterminate
        ' Only cmdOK_Click sets OK, so the caller sees Cancel for any other way the dialog ends.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' For each field, builds a list of distinct, non-empty values across the records, stopping
    ''' once a list holds six. It then shows, blanks or summarises each control and records its
    ''' baseline in Tag. If affectedCals is Nothing, every list stays empty: all texts are blank,
    ''' the online box is Indeterminate and every panel below is disabled.
    ''' </summary>
    Public Sub PopulateDefaultEntries(ByVal affectedCals As List(Of IDailyQAData), ByVal unsavedEdits As CalEditDictionary, ByVal description As String)
        '//Start with the readonly parameter
        Me.lblDescription.Text = description

        '//See if any of the cals have a Zero Calibration record
        Dim bHasZero As Boolean = False

        '//See if any of the cals have a Span Calibration record
        Dim bHasUpscale As Boolean = False


        ' Set when any record is not an interference test. It enables the instrument span label
        ' and box, and once set it is never cleared.
        Dim bHasInstrumentInterferenceRecords As Boolean = False
        ' Set when any record has a component type other than DARS and HGKS. Records with no
        ' component type leave it unchanged, and it enables fraPGVP.
        Dim bHasPGVPInstruments As Boolean = False


        '//Create a generic list of CIDs to populate the default CID value for the form
        Dim lCIDs As New List(Of String)
        ' Each list keeps values in first-seen order without duplicates. The Count < 6 guards cap
        ' a list at six entries, so the display code can tell "more than five" apart from "exactly
        ' five".
        Dim lZeroRefs As New List(Of Decimal)
        Dim lSpanReferences As New List(Of Decimal)
        Dim lInstrumentSpans As New List(Of Decimal)

        Dim lVendors As New List(Of String)
        Dim lIDs As New List(Of String)
        Dim lExpirations As New List(Of Date)
        Dim lGasCodes As New List(Of String)

        ' Holds no value until the first record contributes an online state, and then folds each
        ' record's state into Checked, Unchecked or Indeterminate.
        Dim eOnline As New Nullable(Of CheckState)


        '//Create bool values that represent any unsaved edited values in the set
        Dim bEditedCID As Boolean = False
        Dim bEditedZero As Boolean = False
        Dim bEditedSpan As Boolean = False
        Dim bEditedInstrumentSpan As Boolean = False
        Dim bEditedVendor As Boolean = False
        Dim bEditedID As Boolean = False
        Dim bEditedExpiration As Boolean = False
        Dim bEditedGascode As Boolean = False

        '//Check to see if there are any edits present
        Dim bHasEdits As Boolean = (Not unsavedEdits Is Nothing) AndAlso unsavedEdits.HasEdits

        '//Collect all of the values that have been edited in this group
        If Not affectedCals Is Nothing Then
            ' A record feeds the zero-reference fields only when it has a zero injection record.
            ' It feeds the span-reference and cylinder fields only when it has an upscale
            ' injection record. A record with both passes CID, instrument span and online twice,
            ' and the distinct-value checks absorb the repeats.
            For Each cal As IDailyQAData In affectedCals

                '//If this is not an interference check record, then we should enable the instrument span
                If Not cal.IsInterferenceTest Then
                    bHasInstrumentInterferenceRecords = True
                End If


                ' Records whose ComponentType has no value are skipped for the PGVP test.
                If cal.ComponentType.HasValue Then
                    If Not cal.ComponentType.Value = ComponentTypeCodeType.DARS AndAlso Not cal.ComponentType.Value = ComponentTypeCodeType.HGKS Then
                        bHasPGVPInstruments = True
                    End If
                End If

                If cal.HasZeroInjectionRecord Then
                    bHasZero = True

                    '//Add up to 6 CIDs to the CID list
                    If lCIDs.Count < 6 Then
                        Dim sCID As String = Nothing
                        If bHasEdits AndAlso unsavedEdits.ContainsEdit(cal, CalEditField.CID) Then
                            '//Use the edited value
                            Dim oVal As Object = unsavedEdits.Item(cal, CalEditField.CID).NewValue
                            ' An edited value that is not a String, Nothing included, leaves sCID
                            ' as Nothing. The value is then skipped below, but bEditedCID is still
                            ' set.
                            If TypeOf oVal Is String Then
                                sCID = CType(oVal, String)
                            End If
                            bEditedCID = True
                        Else
                            '//Use the original value
                            sCID = cal.CID
                        End If

                        ' Blank CIDs are ignored, so a record with no CID does not make the field
                        ' look mixed. For example, values "A01", "", "A01" yield a single entry,
                        ' "A01".
                        If Not String.IsNullOrEmpty(sCID) AndAlso Not lCIDs.Contains(sCID) Then lCIDs.Add(sCID)
                    End If

                    If lZeroRefs.Count < 6 Then
                        Dim lZero As New Nullable(Of Decimal)
                        If bHasEdits AndAlso unsavedEdits.ContainsEdit(cal, CalEditField.Zero_ReferenceValue) Then
                            '//Use the edited value
                            Dim oVal As Object = unsavedEdits.Item(cal, CalEditField.Zero_ReferenceValue).NewValue
                            ' The boxed edit value must be a Decimal to be used, and CType then
                            ' wraps it in the Nullable. Any other type leaves lZero without a
                            ' value, so nothing is added.
                            If TypeOf oVal Is Decimal Then
                                lZero = CType(oVal, Nullable(Of Decimal))
                            End If
                            bEditedZero = True

                        Else
                            '//Use the original value
                            lZero = cal.Injection_ReferenceValue(IDailyQAData.InjectionLevelEnum.ZeroLevel)
                        End If

                        ' Decimal equality compares numeric value, so 1.0 and 1.00 count as one
                        ' entry, and the display shows whichever was seen first.
                        If lZero.HasValue AndAlso Not lZeroRefs.Contains(lZero.Value) Then lZeroRefs.Add(lZero.Value)
                    End If

                    ' The zero branch and the upscale branch both fill this list, so a record with
                    ' both injection records still adds at most one distinct span.
                    If lInstrumentSpans.Count < 6 Then
                        Dim lSpan As New Nullable(Of Decimal)
                        If bHasEdits AndAlso unsavedEdits.ContainsEdit(cal, CalEditField.InstrumentSpan) Then
                            '//Use the edited value
                            Dim oVal As Object = unsavedEdits.Item(cal, CalEditField.InstrumentSpan).NewValue
                            If TypeOf oVal Is Decimal Then
                                lSpan = CType(oVal, Nullable(Of Decimal))
                            End If
                            bEditedInstrumentSpan = True

                        Else
                            '//Use the original value
                            lSpan = cal.InstrumentSpan
                        End If

                        ' Interference-test records are kept out of this list, but an edit on them
                        ' still sets bEditedInstrumentSpan.
                        If lSpan.HasValue AndAlso Not lInstrumentSpans.Contains(lSpan.Value) AndAlso Not cal.IsInterferenceTest Then lInstrumentSpans.Add(lSpan.Value)
                    End If

                    '//Online Has a special reversed business rule.
                    '//IsTestOffline=FALSE means ONLINE TRUE
                    Dim eRecordOnline As New Nullable(Of Boolean)
                    ' Only an edit value whose runtime type is exactly Boolean is used. Otherwise
                    ' eRecordOnline stays empty, and GetValueOrDefault below reads that as False,
                    ' meaning offline.
                    If bHasEdits AndAlso unsavedEdits.ContainsEdit(cal, CalEditField.Online) Then
                        Dim oVal As Object = unsavedEdits.Item(cal, CalEditField.Online).NewValue
                        If oVal.GetType Is GetType(Boolean) Then
                            eRecordOnline = CType(oVal, Boolean)
                        End If
                    Else
                        '//Use the original value
                        eRecordOnline = Not cal.IsTestOffline
                    End If

                    '//Add to the Online set
                    If Not eOnline.HasValue Then
                        '//Then just start a new value
                        If eRecordOnline.GetValueOrDefault Then
                            ' The first contributing record seeds the state, and a later record
                            ' that disagrees turns it Indeterminate. Indeterminate then sticks,
                            ' because neither ElseIf tests for it. Example: online, offline,
                            ' online gives Checked, then Indeterminate, then Indeterminate.
                            eOnline = CheckState.Checked
                        Else
                            eOnline = CheckState.Unchecked
                        End If
                    ElseIf eRecordOnline.GetValueOrDefault AndAlso eOnline.Value = CheckState.Unchecked Then
                        eOnline = CheckState.Indeterminate
                    ElseIf Not eRecordOnline.GetValueOrDefault AndAlso eOnline.Value = CheckState.Checked Then
                        eOnline = CheckState.Indeterminate
                    End If

                End If

                ' Everything in this branch reads the span-level injection and cylinder, so the
                ' cylinder fields shown describe the upscale gas only.
                If cal.HasUpscaleInjectionRecord Then
                    bHasUpscale = True

                    '//Add up to 6 CIDs to the CID list
                    If lCIDs.Count < 6 Then
                        Dim sCID As String = Nothing
                        If bHasEdits AndAlso unsavedEdits.ContainsEdit(cal, CalEditField.CID) Then
                            '//Use the edited value
                            Dim oVal As Object = unsavedEdits.Item(cal, CalEditField.CID).NewValue
                            If TypeOf oVal Is String Then
                                sCID = CType(oVal, String)
                            End If
                            bEditedCID = True
                        Else
                            '//Use the original value
                            sCID = cal.CID
                        End If

                        If Not String.IsNullOrEmpty(sCID) AndAlso Not lCIDs.Contains(sCID) Then lCIDs.Add(sCID)
                    End If

                    ' The span reference comes from the SpanLevel injection, unless an
                    ' Upscale_ReferenceValue edit replaces it.
                    If lSpanReferences.Count < 6 Then
                        Dim lSpan As New Nullable(Of Decimal)
                        If bHasEdits AndAlso unsavedEdits.ContainsEdit(cal, CalEditField.Upscale_ReferenceValue) Then
                            '//Use the edited value
                            Dim oVal As Object = unsavedEdits.Item(cal, CalEditField.Upscale_ReferenceValue).NewValue
                            If TypeOf oVal Is Decimal Then
                                lSpan = CType(oVal, Nullable(Of Decimal))
                            End If
                            bEditedSpan = True

                        Else
                            '//Use the original value
                            lSpan = cal.Injection_ReferenceValue(IDailyQAData.InjectionLevelEnum.SpanLevel)
                        End If

                        If lSpan.HasValue AndAlso Not lSpanReferences.Contains(lSpan.Value) Then lSpanReferences.Add(lSpan.Value)
                    End If

                    If lInstrumentSpans.Count < 6 Then
                        Dim lSpan As New Nullable(Of Decimal)
                        If bHasEdits AndAlso unsavedEdits.ContainsEdit(cal, CalEditField.InstrumentSpan) Then
                            '//Use the edited value
                            Dim oVal As Object = unsavedEdits.Item(cal, CalEditField.InstrumentSpan).NewValue
                            If TypeOf oVal Is Decimal Then
                                lSpan = CType(oVal, Nullable(Of Decimal))
                            End If
                            bEditedInstrumentSpan = True

                        Else
                            '//Use the original value
                            lSpan = cal.InstrumentSpan
                        End If

                        If lSpan.HasValue AndAlso Not lInstrumentSpans.Contains(lSpan.Value) AndAlso Not cal.IsInterferenceTest Then lInstrumentSpans.Add(lSpan.Value)
                    End If

                    ' Vendor, cylinder ID, gas code and expiration are each gathered at most once
                    ' per record, because only this branch reads them.
                    If lVendors.Count < 6 Then
                        Dim sVendor As String = Nothing
                        If bHasEdits AndAlso unsavedEdits.ContainsEdit(cal, CalEditField.CylinderVendor) Then
                            '//Use the edited value
                            Dim oVal As Object = unsavedEdits.Item(cal, CalEditField.CylinderVendor).NewValue
                            If TypeOf oVal Is String Then
                                sVendor = CType(oVal, String)
                            End If
                            bEditedVendor = True
                        Else
                            '//Use the original value
                            sVendor = cal.Cylinder_VendorID(IDailyQAData.InjectionLevelEnum.SpanLevel)
                        End If

                        If Not String.IsNullOrEmpty(sVendor) AndAlso Not lVendors.Contains(sVendor) Then lVendors.Add(sVendor)
                    End If

                    If lIDs.Count < 6 Then
                        Dim sID As String = Nothing
                        If bHasEdits AndAlso unsavedEdits.ContainsEdit(cal, CalEditField.CylinderID) Then
                            '//Use the edited value
                            Dim oVal As Object = unsavedEdits.Item(cal, CalEditField.CylinderID).NewValue
                            If TypeOf oVal Is String Then
                                sID = CType(oVal, String)
                            End If
                            bEditedID = True
                        Else
                            '//Use the original value
                            sID = cal.Cylinder_ID(IDailyQAData.InjectionLevelEnum.SpanLevel)
                        End If

                        If Not String.IsNullOrEmpty(sID) AndAlso Not lIDs.Contains(sID) Then lIDs.Add(sID)
                    End If

                    If lGasCodes.Count < 6 Then
                        Dim sGascode As String = Nothing
                        If bHasEdits AndAlso unsavedEdits.ContainsEdit(cal, CalEditField.CylinderGasTypeCode) Then
                            '//Use the edited value
                            Dim oVal As Object = unsavedEdits.Item(cal, CalEditField.CylinderGasTypeCode).NewValue
                            If TypeOf oVal Is String Then
                                sGascode = CType(oVal, String)
                            End If
                            bEditedGascode = True
                        Else
                            '//Use the original value
                            sGascode = cal.Cylinder_GasTypeCode(IDailyQAData.InjectionLevelEnum.SpanLevel)
                        End If

                        If Not String.IsNullOrEmpty(sGascode) AndAlso Not lGasCodes.Contains(sGascode) Then lGasCodes.Add(sGascode)
                    End If

                    ' Dates are compared including their time part, so two expirations on the same
                    ' day with different times count as two values.
                    If lExpirations.Count < 6 Then
                        Dim lDate As New Nullable(Of Date)
                        If bHasEdits AndAlso unsavedEdits.ContainsEdit(cal, CalEditField.CylinderExpiration) Then
                            '//Use the edited value
                            Dim oVal As Object = unsavedEdits.Item(cal, CalEditField.CylinderExpiration).NewValue
                            If TypeOf oVal Is Date Then
                                lDate = CType(oVal, Nullable(Of Date))
                            End If
                            bEditedExpiration = True

                        Else
                            '//Use the original value
                            lDate = cal.Cylinder_Expiration(IDailyQAData.InjectionLevelEnum.SpanLevel)
                        End If

                        If lDate.HasValue AndAlso Not lExpirations.Contains(lDate.Value) Then lExpirations.Add(lDate.Value)
                    End If

                    '//Online Has a special reversed business rule.
                    '//IsTestOffline=FALSE means ONLINE TRUE
                    Dim eRecordOnline As New Nullable(Of Boolean)
                    ' This repeats the online merge of the zero branch. A record with both
                    ' injection records merges the same state twice, which cannot change the
                    ' result.
                    If bHasEdits AndAlso unsavedEdits.ContainsEdit(cal, CalEditField.Online) Then
                        Dim oVal As Object = unsavedEdits.Item(cal, CalEditField.Online).NewValue
                        If oVal.GetType Is GetType(Boolean) Then
                            eRecordOnline = CType(oVal, Boolean)
                        End If
                    Else
                        '//Use the original value
                        eRecordOnline = Not cal.IsTestOffline
                    End If

                    '//Add to the Online set
                    If Not eOnline.HasValue Then
                        '//Then just start a new value
                        If eRecordOnline.GetValueOrDefault Then
                            eOnline = CheckState.Checked
                        Else
                            eOnline = CheckState.Unchecked
                        End If
                    ElseIf eRecordOnline.GetValueOrDefault AndAlso eOnline.Value = CheckState.Unchecked Then
                        eOnline = CheckState.Indeterminate
                    ElseIf Not eRecordOnline.GetValueOrDefault AndAlso eOnline.Value = CheckState.Checked Then
                        eOnline = CheckState.Indeterminate
                    End If
                End If
            Next
        End If


        '//Populate CID text
        If lCIDs.Count = 0 Then
            ' Each field below takes one of three paths: no values gives a blank box, one value
            ' shows that value (bold and coloured if it came from an edit), and several values
            ' give a blank box with the values listed through InfoProvider.
            Me.txtCID.Text = ""

        ElseIf lCIDs.Count = 1 Then
            '//If there is only one CID, then check to see if we've edited it
            Me.txtCID.Text = lCIDs(0).ToString
            ' The styling is applied if any record's CID came from an edit, even when other
            ' records with the same CID were unedited.
            If bEditedCID Then
                ' Builds a new Font from the current one with only the style changed, so family
                ' and size are kept.
                Dim font As New Font(Me.txtCID.Font, MCONST_EDITFONTSTYLE)
                Me.txtCID.Font = font
                Me.txtCID.ForeColor = MCONST_EDITFORECOLOR
            End If

        Else
            '//If there are multiple CIDs, then provide a default text to indicate that.
            Me.txtCID.Text = ""

            ' At most five values are listed. A list of six, the cap, shows its first five
            ' followed by "...". Example: A01 to A06 gives "A01,A02,A03,A04,A05..."; three values
            ' give "A01,A02,A03".
            Dim sMsg As String = ""
            If lCIDs.Count > 5 Then
                For intNum As Integer = 0 To 3
                    sMsg &= lCIDs.Item(intNum).ToString & ","
                Next
                ' Index 4 is the fifth value. The "..." marks that at least one more value exists
                ' and more may not have been collected.
                sMsg &= lCIDs.Item(4) & "..."
            Else
                For intNum As Integer = 0 To lCIDs.Count - 2
                    sMsg &= lCIDs.Item(intNum).ToString & ","
                Next
                sMsg &= lCIDs.Item(lCIDs.Count - 1)
            End If

            ' The text box stays blank and the list of distinct values is attached to it. Leaving
            ' it blank later reports nothing, because the baseline below is also blank.
            Me.InfoProvider.SetError(Me.txtCID, sMsg)
        End If
        ' The Tag baseline is the displayed string, not the underlying value. GetChanges and
        ' txtCID_Validated both compare Text with Tag.ToString.
        Me.txtCID.Tag = Me.txtCID.Text

        '
        'Populate ZERO REFERENCE text
        '
        If lZeroRefs.Count = 0 Then
            Me.txtZeroReference.Text = ""

        ElseIf lZeroRefs.Count = 1 Then
            '//If there is only one, then check to see if we've edited it
            Me.txtZeroReference.Text = lZeroRefs(0).ToString
            If bEditedZero Then
                Dim font As New Font(Me.txtZeroReference.Font, MCONST_EDITFONTSTYLE)
                Me.txtZeroReference.Font = font
                Me.txtZeroReference.ForeColor = MCONST_EDITFORECOLOR
            End If

        Else
            '//If there are multiple zeros, then provide a default text to indicate that.
            Me.txtZeroReference.Text = ""

            Dim sMsg As String = ""
            If lZeroRefs.Count > 5 Then
                For intNum As Integer = 0 To 3
                    sMsg &= lZeroRefs.Item(intNum).ToString & ","
                Next
                sMsg &= lZeroRefs.Item(4) & "..."
            Else
                For intNum As Integer = 0 To lZeroRefs.Count - 2
                    sMsg &= lZeroRefs.Item(intNum).ToString & ","
                Next
                sMsg &= lZeroRefs.Item(lZeroRefs.Count - 1)
            End If

            Me.InfoProvider.SetError(Me.txtZeroReference, sMsg)
        End If
        ' Because the baseline is text, retyping 1.50 as 1.5 counts as a change even though the
        ' number is the same.
        Me.txtZeroReference.Tag = Me.txtZeroReference.Text


        '
        'Populate UPSCALE SPAN FACTOR text
        '
        If lSpanReferences.Count = 0 Then
            Me.txtSpanReference.Text = ""

        ElseIf lSpanReferences.Count = 1 Then
            '//If there is only one span, then check to see if we've edited it
            Me.txtSpanReference.Text = lSpanReferences(0).ToString
            If bEditedSpan Then
                Dim font As New Font(Me.txtSpanReference.Font, MCONST_EDITFONTSTYLE)
                Me.txtSpanReference.Font = font
                Me.txtSpanReference.ForeColor = MCONST_EDITFORECOLOR
            End If

        Else
            '//If there are multiple spans, then provide a default text to indicate that.
            Me.txtSpanReference.Text = ""

            Dim sMsg As String = ""
            If lSpanReferences.Count > 5 Then
                For intNum As Integer = 0 To 3
                    sMsg &= lSpanReferences.Item(intNum).ToString & ","
                Next
                sMsg &= lSpanReferences.Item(4) & "..."
            Else
                For intNum As Integer = 0 To lSpanReferences.Count - 2
                    sMsg &= lSpanReferences.Item(intNum).ToString & ","
                Next
                sMsg &= lSpanReferences.Item(lSpanReferences.Count - 1)
            End If

            Me.InfoProvider.SetError(Me.txtSpanReference, sMsg)
        End If
        Me.txtSpanReference.Tag = Me.txtSpanReference.Text


        '//Populate SPAN text
        If lInstrumentSpans.Count = 0 Then
            Me.txtSpan.Text = ""

        ElseIf lInstrumentSpans.Count = 1 Then
            '//If there is only one span, then check to see if we've edited it
            Me.txtSpan.Text = lInstrumentSpans(0).ToString
            If bEditedInstrumentSpan Then
                Dim font As New Font(Me.txtSpan.Font, MCONST_EDITFONTSTYLE)
                Me.txtSpan.Font = font
                Me.txtSpan.ForeColor = MCONST_EDITFORECOLOR
            End If

        Else
            '//If there are multiple spans, then provide a default text to indicate that.
            Me.txtSpan.Text = ""

            Dim sMsg As String = ""
            If lInstrumentSpans.Count > 5 Then
                For intNum As Integer = 0 To 3
                    sMsg &= lInstrumentSpans.Item(intNum).ToString & ","
                Next
                sMsg &= lInstrumentSpans.Item(4) & "..."
            Else
                For intNum As Integer = 0 To lInstrumentSpans.Count - 2
                    sMsg &= lInstrumentSpans.Item(intNum).ToString & ","
                Next
                sMsg &= lInstrumentSpans.Item(lInstrumentSpans.Count - 1)
            End If

            Me.InfoProvider.SetError(Me.txtSpan, sMsg)
        End If
        ' With several spans, the baseline is blank and the user must type a value for any change
        ' to be reported.
        Me.txtSpan.Tag = Me.txtSpan.Text


        '//Populate VENDOR text
        If lVendors.Count = 0 Then
            Me.txtVendor.Text = ""

        ElseIf lVendors.Count = 1 Then
            '//If there is only one vendor, then check to see if we've edited it
            Me.txtVendor.Text = lVendors(0).ToString
            If bEditedVendor Then
                Dim font As New Font(Me.txtVendor.Font, MCONST_EDITFONTSTYLE)
                Me.txtVendor.Font = font
                Me.txtVendor.ForeColor = MCONST_EDITFORECOLOR
            End If

        Else
            '//If there are multiple vendors, then provide a default text to indicate that.
            Me.txtVendor.Text = ""

            Dim sMsg As String = ""
            If lVendors.Count > 5 Then
                For intNum As Integer = 0 To 3
                    sMsg &= lVendors.Item(intNum).ToString & ","
                Next
                sMsg &= lVendors.Item(4) & "..."
            Else
                For intNum As Integer = 0 To lVendors.Count - 2
                    sMsg &= lVendors.Item(intNum).ToString & ","
                Next
                sMsg &= lVendors.Item(lVendors.Count - 1)
            End If

            Me.InfoProvider.SetError(Me.txtVendor, sMsg)
        End If
        Me.txtVendor.Tag = Me.txtVendor.Text

        '//Populate ID text
        If lIDs.Count = 0 Then
            Me.txtID.Text = ""

        ElseIf lIDs.Count = 1 Then
            '//If there is only one ID, then check to see if we've edited it
            Me.txtID.Text = lIDs(0).ToString
            If bEditedID Then
                Dim font As New Font(Me.txtID.Font, MCONST_EDITFONTSTYLE)
                Me.txtID.Font = font
                Me.txtID.ForeColor = MCONST_EDITFORECOLOR
            End If

        Else
            '//If there are multiple IDs, then provide a default text to indicate that.
            Me.txtID.Text = ""

            Dim sMsg As String = ""
            If lIDs.Count > 5 Then
                For intNum As Integer = 0 To 3
                    sMsg &= lIDs.Item(intNum).ToString & ","
                Next
                sMsg &= lIDs.Item(4) & "..."
            Else
                For intNum As Integer = 0 To lIDs.Count - 2
                    sMsg &= lIDs.Item(intNum).ToString & ","
                Next
                sMsg &= lIDs.Item(lIDs.Count - 1)
            End If

            Me.InfoProvider.SetError(Me.txtID, sMsg)
        End If
        Me.txtID.Tag = Me.txtID.Text

        '//Populate GAS CODE text
        If lGasCodes.Count = 0 Then
            Me.txtGasCode.Text = ""

        ElseIf lGasCodes.Count = 1 Then
            '//If there is only one gas code, then check to see if we've edited it
            Me.txtGasCode.Text = lGasCodes(0)
            If bEditedGascode Then
                Dim font As New Font(Me.txtGasCode.Font, MCONST_EDITFONTSTYLE)
                Me.txtGasCode.Font = font
                Me.txtGasCode.ForeColor = MCONST_EDITFORECOLOR
            End If

        Else
            '//If there are multiple gas codes, then provide a default text to indicate that.
            Me.txtGasCode.Text = ""

            ' Gas codes are joined with "-" rather than ",". Example: codes X, Y and Z give
            ' "X-Y-Z".
            Dim sMsg As String = ""
            If lGasCodes.Count > 5 Then
                For intNum As Integer = 0 To 3
                    sMsg &= lGasCodes.Item(intNum).ToString & "-"
                Next
                sMsg &= lGasCodes.Item(4) & "..."
            Else
                For intNum As Integer = 0 To lGasCodes.Count - 2
                    sMsg &= lGasCodes.Item(intNum).ToString & "-"
                Next
                sMsg &= lGasCodes.Item(lGasCodes.Count - 1)
            End If

            ' The message is attached to the gas code button cmdGasCode rather than to txtGasCode.
            ' This is the same control the constructor cleared.
            Me.InfoProvider.SetError(Me.cmdGasCode, sMsg)
        End If
        Me.txtGasCode.Tag = Me.txtGasCode.Text


        '//Populate EXPIRATION text
        If lExpirations.Count = 0 Then
            Me.txtExpiration.Text = ""

        ElseIf lExpirations.Count = 1 Then
            '//If there is only one expiration, then check to see if we've edited it
            Me.txtExpiration.Text = lExpirations(0).ToString
            If bEditedExpiration Then
                Dim font As New Font(Me.txtExpiration.Font, MCONST_EDITFONTSTYLE)
                Me.txtExpiration.Font = font
                Me.txtExpiration.ForeColor = MCONST_EDITFORECOLOR
            End If

        Else
            '//If there are multiple expirations, then provide a default text to indicate that.
            Me.txtExpiration.Text = ""

            Dim sMsg As String = ""
            If lExpirations.Count > 5 Then
                For intNum As Integer = 0 To 3
                    sMsg &= lExpirations.Item(intNum).ToString & ","
                Next
                sMsg &= lExpirations.Item(4) & "..."
            Else
                For intNum As Integer = 0 To lExpirations.Count - 2
                    sMsg &= lExpirations.Item(intNum).ToString & ","
                Next
                sMsg &= lExpirations.Item(lExpirations.Count - 1)
            End If

            Me.InfoProvider.SetError(Me.txtExpiration, sMsg)
        End If
        Me.txtExpiration.Tag = Me.txtExpiration.Text

        '//Check the online checkbox
        If Not eOnline.HasValue OrElse eOnline.Value = CheckState.Indeterminate Then
            Me.chkOnline.CheckState = CheckState.Indeterminate
        Else
            Me.chkOnline.CheckState = eOnline.Value
        End If
        ' The baseline here is a boxed CheckState, not a string. GetChanges checks its type before
        ' comparing.
        Me.chkOnline.Tag = Me.chkOnline.CheckState

        '//Enable/Disable the relevant panels
        Me.lblSpan.Enabled = bHasInstrumentInterferenceRecords
        Me.txtSpan.Enabled = bHasInstrumentInterferenceRecords

        ' The zero reference box is usable only if some record has a zero injection record, and
        ' the span reference box only if some record has an upscale one.
        Me.lblZeroReference.Enabled = bHasZero
        Me.txtZeroReference.Enabled = bHasZero

        Me.lblSpanReference.Enabled = bHasUpscale
        Me.txtSpanReference.Enabled = bHasUpscale

        ' Enabling or disabling the frame applies to every control inside it.
        Me.fraPGVP.Enabled = bHasPGVPInstruments
    End Sub

    ''' <summary>
    ''' Returns only the fields whose current text or check state differs from the baseline
    ''' PopulateDefaultEntries left in Tag. All values are strings. A blank numeric field is never
    ''' reported, so zero reference, span reference and instrument span cannot be cleared. CID,
    ''' vendor, cylinder ID, expiration and gas code can be cleared, which reports an empty string.
    ''' </summary>
    Public Function GetChanges() As CalibrationFieldEdits
        Dim newEdits As New CalibrationFieldEdits

        ' A CID that differs from its baseline is reported as typed. This includes clearing a
        ' single shown CID, which reports "".
        If (Me.txtCID.Tag Is Nothing AndAlso Not String.IsNullOrEmpty(Me.txtCID.Text)) OrElse Not Me.txtCID.Text = Me.txtCID.Tag.ToString Then
            newEdits.Add(CalibrationFieldEdits.CalEditField.CID, Me.txtCID.Text)
        End If

        ' Empty numeric text is skipped, so a blank "mixed values" box stays unchanged for every
        ' record.
        If Not String.IsNullOrEmpty(Me.txtZeroReference.Text) Then
            If Me.txtZeroReference.Tag Is Nothing OrElse Not Me.txtZeroReference.Text = Me.txtZeroReference.Tag.ToString Then
                newEdits.Add(CalibrationFieldEdits.CalEditField.ZeroReference, Me.txtZeroReference.Text)
            End If
        End If

        If Not String.IsNullOrEmpty(Me.txtSpanReference.Text) Then
            If Me.txtSpanReference.Tag Is Nothing OrElse Not Me.txtSpanReference.Text = Me.txtSpanReference.Tag.ToString Then
                newEdits.Add(CalibrationFieldEdits.CalEditField.UpscaleReference, Me.txtSpanReference.Text)
            End If
        End If

        ' Online is reported only when the check state differs from the stored CheckState. The
        ' value sent is derived from the Checked property as "TRUE" or "FALSE".
        If (Me.chkOnline.Tag Is Nothing AndAlso Not Me.chkOnline.CheckState = CheckState.Indeterminate) _
            OrElse (Me.chkOnline.Tag.GetType Is GetType(CheckState) AndAlso Not Me.chkOnline.CheckState = CType(Me.chkOnline.Tag, CheckState)) Then
            If Me.chkOnline.Checked Then
                newEdits.Add(CalibrationFieldEdits.CalEditField.Online, "TRUE")
            Else
                newEdits.Add(CalibrationFieldEdits.CalEditField.Online, "FALSE")
            End If
        End If

        If Not String.IsNullOrEmpty(Me.txtSpan.Text) Then
            If Me.txtSpan.Tag Is Nothing OrElse Not Me.txtSpan.Text = Me.txtSpan.Tag.ToString Then
                newEdits.Add(CalibrationFieldEdits.CalEditField.InstrumentSpan, Me.txtSpan.Text)
            End If
        End If

        ' Vendor and cylinder ID follow the same rule as CID, so clearing them reports an empty
        ' string.
        If (Me.txtVendor.Tag Is Nothing AndAlso Not String.IsNullOrEmpty(Me.txtVendor.Text)) OrElse Not Me.txtVendor.Text = Me.txtVendor.Tag.ToString Then
            newEdits.Add(CalibrationFieldEdits.CalEditField.CylinderVender, Me.txtVendor.Text)
        End If

        If (Me.txtID.Tag Is Nothing AndAlso Not String.IsNullOrEmpty(Me.txtID.Text)) OrElse Not Me.txtID.Text = Me.txtID.Tag.ToString Then
            newEdits.Add(CalibrationFieldEdits.CalEditField.CylinderID, Me.txtID.Text)
        End If

        ' A parsable date is cut to its date part before being turned into a string, so any time
        ' typed is dropped. Text that does not parse is reported as "".
        If (Me.txtExpiration.Tag Is Nothing AndAlso Not String.IsNullOrEmpty(Me.txtExpiration.Text)) OrElse Not Me.txtExpiration.Text = Me.txtExpiration.Tag.ToString Then
            If IsDate(Me.txtExpiration.Text) Then
                newEdits.Add(CalibrationFieldEdits.CalEditField.CylinderExpiration, CType(Me.txtExpiration.Text, Date).Date.ToString)
            Else
                newEdits.Add(CalibrationFieldEdits.CalEditField.CylinderExpiration, "")
            End If
        End If

        ' The gas code is reported when its text differs from the baseline. The text can also
        ' change through the gas code editor dialog.
        If (Me.txtGasCode.Text Is Nothing AndAlso Not String.IsNullOrEmpty(Me.txtGasCode.Text)) OrElse Not Me.txtGasCode.Text = Me.txtGasCode.Tag.ToString Then
            newEdits.Add(CalibrationFieldEdits.CalEditField.CylinderGasCode, Me.txtGasCode.Text)
        End If

        Return newEdits
    End Function

#Region " Class for handling edits to fields "
    ''' <summary>
    ''' Maps each edited field to one string value. Dictionary.Add throws on a repeated key, and
    ''' GetChanges adds each field at most once.
    ''' </summary>
    Public Class CalibrationFieldEdits
        Inherits Dictionary(Of CalEditField, String)

        ''' <summary>
        ''' Members without values are numbered 0 to 10 in order. The last four reuse existing
        ''' values, so Zero_ReferenceValue equals ZeroReference and CylinderVendor equals
        ''' CylinderVender; either name reaches the same dictionary key. GetChanges never sets
        ''' Zero_InjectionTime or Upscale_InjectionTime.
        ''' </summary>
        Public Enum CalEditField
            CID
            Online
            InstrumentSpan
            ZeroReference
            UpscaleReference
            CylinderVender
            CylinderID
            CylinderExpiration
            CylinderGasCode
            Zero_InjectionTime
            Upscale_InjectionTime
            Zero_ReferenceValue = ZeroReference
            Upscale_ReferenceValue = UpscaleReference
            CylinderVendor = CylinderVender
            CylinderGasTypeCode = CylinderGasCode
        End Enum

        Public Function ContainsEdit(ByVal key As CalEditField) As Boolean
            Return Me.ContainsKey(key)
        End Function

        ''' <summary>
        ''' Uses the dictionary indexer, which throws KeyNotFoundException for a field that was not
        ''' edited, so check ContainsEdit first.
        ''' </summary>
        Public Function EditedValue(ByVal key As CalEditField) As String
            Return Me.Item(key)
        End Function

        ''' <summary>
        ''' Returns the dictionary's live key view, which reflects later additions instead of taking
        ''' a snapshot.
        ''' </summary>
        Public ReadOnly Property EditTypes() As KeyCollection
            Get
                Return Me.Keys
            End Get
        End Property
    End Class
#End Region


#Region " Input Validation and event handling "

    '
    'COMPONENT ID VALIDATION
    '
    Private Sub txtCID_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtCID.Validating
        ' An empty CID is allowed, but any other value must be exactly three characters.
        ' Cancelling keeps focus in the box until the text is fixed.
        If Not String.IsNullOrEmpty(Me.txtCID.Text) Then
            If Not Me.txtCID.Text.Length = 3 Then
                MsgBox("Component IDs must be three characters.")
                e.Cancel = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Runs only when Validating did not cancel. It restyles the box whenever the text differs from
    ''' the baseline, but it never restores the normal style if the original text is typed back.
    ''' </summary>
    Private Sub txtCID_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCID.Validated
        If Me.txtCID.Tag Is Nothing OrElse Not Me.txtCID.Text = Me.txtCID.Tag.ToString Then
            Dim font As New Font(Me.txtCID.Font, MCONST_EDITFONTSTYLE)
            Me.txtCID.Font = font
            Me.txtCID.ForeColor = MCONST_EDITFORECOLOR
        End If
    End Sub

    '
    'ZERO REFERENCE VALUE FACTOR VALIDATION
    '   --> Will not let user enter non-numeric values into the factor
    '
    Private Sub txtZeroReference_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtZeroReference.Validating
        ' Empty text passes, which GetChanges treats as "no change" for this field.
        If Not String.IsNullOrEmpty(Me.txtZeroReference.Text) Then
            If Not IsNumeric(Me.txtZeroReference.Text) Then
                MsgBox("Reference values must be numeric.")
                e.Cancel = True
            End If
        End If
    End Sub
    Private Sub txtZeroReference_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtZeroReference.Validated
        If Me.txtZeroReference.Tag Is Nothing OrElse Not Me.txtZeroReference.Text = Me.txtZeroReference.Tag.ToString Then
            Dim font As New Font(Me.txtZeroReference.Font, MCONST_EDITFONTSTYLE)
            Me.txtZeroReference.Font = font
            Me.txtZeroReference.ForeColor = MCONST_EDITFORECOLOR
        End If
    End Sub


    '
    'CALDATA INSTRUMENT SPAN VALIDATION
    '   --> Will not let user enter non-numeric values into the factor
    '
    Private Sub txtInstrumentSpan_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtSpan.Validating
        ' The same numeric rule applies to instrument span, and empty text again passes.
        If Not String.IsNullOrEmpty(Me.txtSpan.Text) Then
            If Not IsNumeric(Me.txtSpan.Text) Then
                MsgBox("Instrument spans must be numeric.")
                e.Cancel = True
            End If
        End If
    End Sub
    Private Sub txtInstrumentSpan_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSpan.Validated
        If Me.txtSpan.Tag Is Nothing OrElse Not Me.txtSpan.Text = Me.txtSpan.Tag.ToString Then
            Dim font As New Font(Me.txtSpan.Font, MCONST_EDITFONTSTYLE)
            Me.txtSpan.Font = font
            Me.txtSpan.ForeColor = MCONST_EDITFORECOLOR
        End If
    End Sub


    '
    'UPSCALE REFERENCE VALUE FACTOR VALIDATION
    '   --> Will not let user enter non-numeric values into the factor
    '
    Private Sub txtSpanReference_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtSpanReference.Validating
        ' Uses IsNumeric, so any text that Visual Basic can read as a number is accepted.
        If Not String.IsNullOrEmpty(Me.txtSpanReference.Text) Then
            If Not IsNumeric(Me.txtSpanReference.Text) Then
                MsgBox("Reference values must be numeric.")
                e.Cancel = True
            End If
        End If
    End Sub
    Private Sub txtSpanReference_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSpanReference.Validated
        If Me.txtSpanReference.Tag Is Nothing OrElse Not Me.txtSpanReference.Text = Me.txtSpanReference.Tag.ToString Then
            Dim font As New Font(Me.txtSpanReference.Font, MCONST_EDITFONTSTYLE)
            Me.txtSpanReference.Font = font
            Me.txtSpanReference.ForeColor = MCONST_EDITFORECOLOR
        End If
    End Sub


    '
    'CYLINDER VENDOR VALIDATION
    '
    Private Sub txtVendor_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtVendor.Validating
        If Not String.IsNullOrEmpty(Me.txtVendor.Text) Then
            ' Vendors of up to eight characters are accepted, and nine or more are rejected.
            If Me.txtVendor.Text.Length > 8 Then
                MsgBox("Vendor IDs must be less than 9 characters.")
                e.Cancel = True
            End If
        End If
    End Sub
    Private Sub txtVendor_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVendor.Validated
        If Me.txtVendor.Tag Is Nothing OrElse Not Me.txtVendor.Text = Me.txtVendor.Tag.ToString Then
            Dim font As New Font(Me.txtVendor.Font, MCONST_EDITFONTSTYLE)
            Me.txtVendor.Font = font
            Me.txtVendor.ForeColor = MCONST_EDITFORECOLOR
        End If
    End Sub

    '
    'CYLINDER ID VALIDATION
    '
    Private Sub txtID_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtID.Validating
        If Not String.IsNullOrEmpty(Me.txtID.Text) Then
            ' Text of up to 25 characters is accepted, and 26 or more are rejected.
            If Me.txtID.Text.Length > 25 Then
                MsgBox("Serial numbers must be less than 25 characters.")
                e.Cancel = True
            End If
        End If
    End Sub
    Private Sub txtID_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtID.Validated
        If Me.txtID.Tag Is Nothing OrElse Not Me.txtID.Text = Me.txtID.Tag.ToString Then
            Dim font As New Font(Me.txtID.Font, MCONST_EDITFONTSTYLE)
            Me.txtID.Font = font
            Me.txtID.ForeColor = MCONST_EDITFORECOLOR
        End If
    End Sub

    '
    'CYLINDER EXPIRATION DATE VALIDATION
    '
    Private Sub txtExpiration_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtExpiration.Validating
        If Not String.IsNullOrEmpty(Me.txtExpiration.Text) Then
            ' Any text that IsDate accepts passes. GetChanges later parses the same text with
            ' CType.
            If Not IsDate(Me.txtExpiration.Text) Then
                MsgBox("Expirations must be a date.")
                e.Cancel = True
            End If
        End If
    End Sub
    Private Sub txtExpiration_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtExpiration.Validated
        If Me.txtExpiration.Tag Is Nothing OrElse Not Me.txtExpiration.Text = Me.txtExpiration.Tag.ToString Then
            Dim font As New Font(Me.txtExpiration.Font, MCONST_EDITFONTSTYLE)
            Me.txtExpiration.Font = font
            Me.txtExpiration.ForeColor = MCONST_EDITFORECOLOR
        End If
    End Sub

    ''' <summary>
    ''' Opens the gas code editor prefilled with the current code and with ShowZeroGas off. On OK,
    ''' the new code is copied in and the Validated handler is called directly so the edited styling
    ''' appears at once. The length check in txtGasCode_Validating is not run on this path.
    ''' </summary>
    Private Sub cmdGasCode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGasCode.Click
        Dim ed As New Lantarel.Breeze.General.frmGasCodeEditor
        ed.ShowZeroGas = False
        ed.GasCode = Me.txtGasCode.Text
        If ed.ShowDialog() = DialogResult.OK Then
            Me.txtGasCode.Text = ed.GasCode
            txtGasCode_Validated(Me.cmdGasCode, New System.EventArgs)
        End If
        ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here
        ' explicitly.
        ed.Dispose()
        ed = Nothing
    End Sub

    '
    'GAS CODE VALIDATION
    '
    Private Sub txtGasCode_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtGasCode.Validating
        ' Gas codes of up to 255 characters are accepted.
        If Not String.IsNullOrEmpty(Me.txtGasCode.Text) Then
            If Me.txtGasCode.Text.Length > 255 Then
                MsgBox("Gas Code must be less than 256 characters.")
                e.Cancel = True
            End If
        End If
    End Sub

    Private Sub txtGasCode_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGasCode.Validated
        ' The baseline was set from the joined or single gas code text during
        ' PopulateDefaultEntries.
        If Me.txtGasCode.Tag Is Nothing OrElse Not Me.txtGasCode.Text = Me.txtGasCode.Tag.ToString Then
            Dim font As New Font(Me.txtGasCode.Font, MCONST_EDITFONTSTYLE)
            Me.txtGasCode.Font = font
            Me.txtGasCode.ForeColor = MCONST_EDITFORECOLOR
        End If
    End Sub

    ''' <summary>
    ''' Sets OK and hides the form rather than disposing it, so the caller can still read GetChanges
    ''' afterwards.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Sets Cancel and hides the form, so the caller can ignore any typed values.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Hide()
    End Sub
#End Region

End Class
