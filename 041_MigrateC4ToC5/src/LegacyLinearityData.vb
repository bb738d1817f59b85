' Reads linearity test records and their gas injections from a Jet data database opened through
' MSJetDB, optionally limited to a time window on the parent test's timestamp. GetLinearityRecords
' asks GetLinearityRecords_BuildSQL for a left-joined query ordered by parent RecordID. It then
' walks the reader once, starting a new Cedar4LinearityRecord whenever the parent ID changes and
' appending each joined injection row to that record's Injections. The grouping depends on that
' ordering, because all rows for one parent must arrive next to each other. A failure to open,
' query or convert gives Nothing rather than a partial list, while a query that finds no rows
' gives an empty collection.
Imports System.Text
Imports System.Data


''' <summary>
''' Holds only shared members, and the private constructor keeps it from being instantiated.
''' </summary>
Public Class LegacyLinearityData
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns one record per CGALin row in the window, and each record carries its injection rows
    ''' in reader order, by gas level and then by injection time. A startTStamp of Date.MinValue
    ''' leaves the lower side unbounded, and an endTStamp of MinValue or MaxValue leaves the upper
    ''' side unbounded. Returns Nothing when the connection or reader can't be obtained or when any
    ''' exception occurs, so callers must tell Nothing apart from an empty collection.
    ''' </summary>
    Public Shared Function GetLinearityRecords(ByVal cedarDataDBFilename As String, ByVal startTStamp As Date, ByVal endTStamp As Date) As ICollection(Of Cedar4LinearityRecord)
        Try
            'Return-object is a collection of Cedar4LinearityRecord-objects
            Dim colRecords As New List(Of Cedar4LinearityRecord)()

            Dim sSQL As String = GetLinearityRecords_BuildSQL(startTStamp, endTStamp)
            If String.IsNullOrEmpty(sSQL) Then
                'kludge-check, this could happen if the SQL WHERE clause cannot be built
                Return Nothing
            End If

            ' The Using blocks dispose the reader and the connection on every exit, including the
            ' early Return Nothing paths below.
            Using dbConn As IDbConnection = MSJetDB.OpenDB(cedarDataDBFilename)
                ' A null connection or reader ends the call with Nothing, not an empty list.
                If dbConn Is Nothing Then
                    Return Nothing
                End If

                Using dtReader As IDataReader = MSJetDB.GetDataReader(dbConn, sSQL)
                    If dtReader Is Nothing Then
                        Return Nothing
                    End If

                    ' RecordID and TStamp exist in both joined tables, so they are looked up by
                    ' table-qualified name, while the other columns are unique and unqualified.
                    ' GetOrdinal throws for a missing column and the outer handler turns that into
                    ' Nothing, so every column looked up outside the Try blocks below is required.
                    Dim iOrdinal_CGALin_RecordID As Integer = dtReader.GetOrdinal("CGALin.RecordID")
                    Dim iOrdinal_CGALinPID As Integer = dtReader.GetOrdinal("CGALinPID")
                    Dim iOrdinal_ParamPID As Integer = dtReader.GetOrdinal("ParamPID")
                    Dim iOrdinal_CGALin_TStamp As Integer = dtReader.GetOrdinal("CGALin.TStamp")
                    Dim iOrdinal_InstrSpan As Integer = dtReader.GetOrdinal("InstrSpan")
                    Dim iOrdinal_AnalyzerScale As Integer = dtReader.GetOrdinal("AnalyzerScale")
                    Dim iOrdinal_TestType As Integer = dtReader.GetOrdinal("TestType")
                    Dim iOrdinal_IsAborted As Integer = dtReader.GetOrdinal("IsAborted")
                    Dim iOrdinal_Reasons As Integer = dtReader.GetOrdinal("Reasons")
                    Dim iOrdinal_CGALinAnalyzer_Type As Integer = dtReader.GetOrdinal("Type")
                    Dim iOrdinal_CGALinAnalyzer_Model As Integer = dtReader.GetOrdinal("Model")
                    Dim iOrdinal_CGALinAnalyzer_SerialNum As Integer = dtReader.GetOrdinal("SerialNum")
                    Dim iOrdinal_CompID As Integer = dtReader.GetOrdinal("CompID")
                    Dim iOrdinal_SysID As Integer = dtReader.GetOrdinal("SysID")
                    ' Cylinder columns are optional: -1 marks a column the database doesn't have,
                    ' and the copy steps below test the ordinal before reading it.
                    Dim iOrdinal_CylVendIDL As Integer = -1
                    Dim iOrdinal_CylVendIDM As Integer = -1
                    Dim iOrdinal_CylVendIDH As Integer = -1
                    Dim iOrdinal_CylIDL As Integer = -1
                    Dim iOrdinal_CylIDM As Integer = -1
                    Dim iOrdinal_CylIDH As Integer = -1
                    Dim iOrdinal_CylGasCodeL As Integer = -1
                    Dim iOrdinal_CylGasCodeM As Integer = -1
                    Dim iOrdinal_CylGasCodeH As Integer = -1
                    Dim iOrdinal_CylExpDateL As Integer = -1
                    Dim iOrdinal_CylExpDateM As Integer = -1
                    Dim iOrdinal_CylExpDateH As Integer = -1
                    ' Each group of three is resolved together. If any of its low, mid or high
                    ' columns is absent, GetOrdinal throws and the whole group falls back to -1,
                    ' so a partial group is never read.
                    Try
                        iOrdinal_CylVendIDL = dtReader.GetOrdinal("CylVendIDL")
                        iOrdinal_CylVendIDM = dtReader.GetOrdinal("CylVendIDM")
                        iOrdinal_CylVendIDH = dtReader.GetOrdinal("CylVendIDH")
                    Catch ex As Exception
                        iOrdinal_CylVendIDL = -1
                        iOrdinal_CylVendIDM = -1
                        iOrdinal_CylVendIDH = -1
                    End Try
                    Try
                        iOrdinal_CylIDL = dtReader.GetOrdinal("CylIDL")
                        iOrdinal_CylIDM = dtReader.GetOrdinal("CylIDM")
                        iOrdinal_CylIDH = dtReader.GetOrdinal("CylIDH")
                    Catch ex As Exception
                        iOrdinal_CylIDL = -1
                        iOrdinal_CylIDM = -1
                        iOrdinal_CylIDH = -1
                    End Try
                    Try
                        iOrdinal_CylGasCodeL = dtReader.GetOrdinal("CylGasCodeL")
                        iOrdinal_CylGasCodeM = dtReader.GetOrdinal("CylGasCodeM")
                        iOrdinal_CylGasCodeH = dtReader.GetOrdinal("CylGasCodeH")
                    Catch ex As Exception
                        iOrdinal_CylGasCodeL = -1
                        iOrdinal_CylGasCodeM = -1
                        iOrdinal_CylGasCodeH = -1
                    End Try
                    Try
                        iOrdinal_CylExpDateL = dtReader.GetOrdinal("CylLowExpDate")
                        iOrdinal_CylExpDateM = dtReader.GetOrdinal("CylMidExpDate")
                        iOrdinal_CylExpDateH = dtReader.GetOrdinal("CylHighExpDate")
                    Catch ex As Exception
                        iOrdinal_CylExpDateL = -1
                        iOrdinal_CylExpDateM = -1
                        iOrdinal_CylExpDateH = -1
                    End Try

                    ' The injection columns are required as well, and on a parent without
                    ' injections they are present but null.
                    Dim iOrdinal_CGALinGasInj_RecordID As Integer = dtReader.GetOrdinal("CGALinGasInj.RecordID")
                    Dim iOrdinal_RunNum As Integer = dtReader.GetOrdinal("RunNum")
                    Dim iOrdinal_CGALinGasInj_TStamp As Integer = dtReader.GetOrdinal("CGALinGasInj.TStamp")
                    Dim iOrdinal_GasLevel As Integer = dtReader.GetOrdinal("GasLevel")
                    Dim iOrdinal_RefVal As Integer = dtReader.GetOrdinal("RefVal")
                    Dim iOrdinal_CEMSResponse As Integer = dtReader.GetOrdinal("CEMSResponse")

                    ' iLinearityID holds the parent RecordID being assembled and objLinearity
                    ' holds the matching record. Both persist across loop iterations so that later
                    ' rows for the same parent append to the same record.
                    Dim iLinearityID As Integer = 0
                    Dim objLinearity As Cedar4LinearityRecord = Nothing

                    'NOTE: there can be multiple records in CGALinGasInj for each single record in CGALin, 
                    'so we track the ID of the CGALin record that we are currently processing
                    Do While dtReader.Read()
                        ' A row whose parent RecordID is null is skipped entirely, so neither a
                        ' parent nor an injection is taken from it.
                        Dim iRecID As Integer = 0
                        If Not IsDBNull(dtReader.Item(iOrdinal_CGALin_RecordID)) Then
                            iRecID = CInt(dtReader.Item(iOrdinal_CGALin_RecordID))

                            ' Because the query sorts by CGALin.RecordID, a change of ID marks the
                            ' first row of a new parent. For rows with parent IDs 7, 7, 9, the
                            ' first two build one record with two injections and the third starts
                            ' a second record.
                            If iRecID <> iLinearityID Then
                                'this row is for a change in the group level currently being processed
                                objLinearity = New Cedar4LinearityRecord(iRecID)
                                iLinearityID = iRecID

                                'get info from the output dataset
                                colRecords.Add(objLinearity)
                                ' Parent fields are copied only from the group's first row, and
                                ' the repeated parent values on later joined rows are ignored. A
                                ' null column leaves that field at whatever value the new record
                                ' already holds.
                                If Not IsDBNull(dtReader.Item(iOrdinal_CGALinPID)) Then
                                    objLinearity.CGALinPID = CInt(dtReader.Item(iOrdinal_CGALinPID))
                                End If
                                If Not IsDBNull(dtReader.Item(iOrdinal_ParamPID)) Then
                                    objLinearity.ParamPID = CInt(dtReader.Item(iOrdinal_ParamPID))
                                End If
                                If Not IsDBNull(dtReader.Item(iOrdinal_CGALin_TStamp)) Then
                                    objLinearity.TStamp = CDate(dtReader.Item(iOrdinal_CGALin_TStamp))
                                End If
                                If Not IsDBNull(dtReader.Item(iOrdinal_InstrSpan)) Then
                                    objLinearity.InstrumentSpan = CSng(dtReader.Item(iOrdinal_InstrSpan))
                                End If
                                If Not IsDBNull(dtReader.Item(iOrdinal_AnalyzerScale)) Then
                                    ' The value is read as Short and cast to the enum without
                                    ' checking that it names a member. A value outside the Short
                                    ' range throws, and through the outer handler the whole call
                                    ' then returns Nothing.
                                    objLinearity.AnalyzerScale = CType(CShort(dtReader.Item(iOrdinal_AnalyzerScale)), CGALinAnalyzerScale)
                                End If
                                If Not IsDBNull(dtReader.Item(iOrdinal_TestType)) Then
                                    objLinearity.TestType = CType(CShort(dtReader.Item(iOrdinal_TestType)), CGALinTestType)
                                End If
                                If Not IsDBNull(dtReader.Item(iOrdinal_IsAborted)) Then
                                    objLinearity.IsAborted = CBool(dtReader.Item(iOrdinal_IsAborted))
                                End If
                                If Not IsDBNull(dtReader.Item(iOrdinal_Reasons)) Then
                                    objLinearity.Reasons = CStr(dtReader.Item(iOrdinal_Reasons))
                                End If
                                If Not IsDBNull(dtReader.Item(iOrdinal_CGALinAnalyzer_Type)) Then
                                    objLinearity.AnalyzerManufacturer = CStr(dtReader.Item(iOrdinal_CGALinAnalyzer_Type))
                                End If
                                If Not IsDBNull(dtReader.Item(iOrdinal_CGALinAnalyzer_Model)) Then
                                    objLinearity.AnalyzerModel = CStr(dtReader.Item(iOrdinal_CGALinAnalyzer_Model))
                                End If
                                If Not IsDBNull(dtReader.Item(iOrdinal_CGALinAnalyzer_SerialNum)) Then
                                    objLinearity.AnalyzerSerialNumber = CStr(dtReader.Item(iOrdinal_CGALinAnalyzer_SerialNum))
                                End If
                                If Not IsDBNull(dtReader.Item(iOrdinal_CompID)) Then
                                    objLinearity.CID = CStr(dtReader.Item(iOrdinal_CompID))
                                End If
                                If Not IsDBNull(dtReader.Item(iOrdinal_SysID)) Then
                                    objLinearity.MID = CStr(dtReader.Item(iOrdinal_SysID))
                                End If
                                ' An optional column is read only when its ordinal is above zero,
                                ' which excludes the -1 set for a missing column group. Otherwise
                                ' the field is left unset.
                                If (iOrdinal_CylVendIDL > 0) AndAlso Not IsDBNull(dtReader.Item(iOrdinal_CylVendIDL)) Then
                                    objLinearity.CylVendorIDL = CStr(dtReader.Item(iOrdinal_CylVendIDL))
                                End If
                                If (iOrdinal_CylVendIDM > 0) AndAlso Not IsDBNull(dtReader.Item(iOrdinal_CylVendIDM)) Then
                                    objLinearity.CylVendorIDM = CStr(dtReader.Item(iOrdinal_CylVendIDM))
                                End If
                                If (iOrdinal_CylVendIDH > 0) AndAlso Not IsDBNull(dtReader.Item(iOrdinal_CylVendIDH)) Then
                                    objLinearity.CylVendorIDH = CStr(dtReader.Item(iOrdinal_CylVendIDH))
                                End If
                                If (iOrdinal_CylIDL > 0) AndAlso Not IsDBNull(dtReader.Item(iOrdinal_CylIDL)) Then
                                    objLinearity.CylIDL = CStr(dtReader.Item(iOrdinal_CylIDL))
                                End If
                                If (iOrdinal_CylIDM > 0) AndAlso Not IsDBNull(dtReader.Item(iOrdinal_CylIDM)) Then
                                    objLinearity.CylIDM = CStr(dtReader.Item(iOrdinal_CylIDM))
                                End If
                                If (iOrdinal_CylIDH > 0) AndAlso Not IsDBNull(dtReader.Item(iOrdinal_CylIDH)) Then
                                    objLinearity.CylIDH = CStr(dtReader.Item(iOrdinal_CylIDH))
                                End If
                                If (iOrdinal_CylGasCodeL > 0) AndAlso Not IsDBNull(dtReader.Item(iOrdinal_CylGasCodeL)) Then
                                    objLinearity.CylGasCodeL = CStr(dtReader.Item(iOrdinal_CylGasCodeL))
                                End If
                                If (iOrdinal_CylGasCodeM > 0) AndAlso Not IsDBNull(dtReader.Item(iOrdinal_CylGasCodeM)) Then
                                    objLinearity.CylGasCodeM = CStr(dtReader.Item(iOrdinal_CylGasCodeM))
                                End If
                                If (iOrdinal_CylGasCodeH > 0) AndAlso Not IsDBNull(dtReader.Item(iOrdinal_CylGasCodeH)) Then
                                    objLinearity.CylGasCodeH = CStr(dtReader.Item(iOrdinal_CylGasCodeH))
                                End If
                                If (iOrdinal_CylExpDateL > 0) AndAlso Not IsDBNull(dtReader.Item(iOrdinal_CylExpDateL)) Then
                                    objLinearity.CylExpDateL = CDate(dtReader.Item(iOrdinal_CylExpDateL))
                                End If
                                If (iOrdinal_CylExpDateM > 0) AndAlso Not IsDBNull(dtReader.Item(iOrdinal_CylExpDateM)) Then
                                    objLinearity.CylExpDateM = CDate(dtReader.Item(iOrdinal_CylExpDateM))
                                End If
                                If (iOrdinal_CylExpDateH > 0) AndAlso Not IsDBNull(dtReader.Item(iOrdinal_CylExpDateH)) Then
                                    objLinearity.CylExpDateH = CDate(dtReader.Item(iOrdinal_CylExpDateH))
                                End If

                            End If

                            ' Through the left join, a parent with no injections arrives as a
                            ' single row whose CGALinGasInj columns are null. The null check on
                            ' the injection RecordID keeps that row from adding an injection,
                            ' while the parent itself is still kept.
                            If (Not objLinearity Is Nothing) AndAlso (Not IsDBNull(dtReader.Item(iOrdinal_CGALinGasInj_RecordID))) Then
                                Dim iRecID_Sub As Integer = CInt(dtReader.Item(iOrdinal_CGALinGasInj_RecordID))
                                Dim objLinearityInj As New Cedar4LinearityInjRecord(iRecID_Sub)

                                If Not IsDBNull(dtReader.Item(iOrdinal_RunNum)) Then
                                    objLinearityInj.RunNumber = CInt(dtReader.Item(iOrdinal_RunNum))
                                End If
                                If Not IsDBNull(dtReader.Item(iOrdinal_CGALinGasInj_TStamp)) Then
                                    objLinearityInj.TStamp = CDate(dtReader.Item(iOrdinal_CGALinGasInj_TStamp))
                                End If
                                If Not IsDBNull(dtReader.Item(iOrdinal_GasLevel)) Then
                                    ' GasLevel is read as Integer and cast to the enum with no
                                    ' range check.
                                    objLinearityInj.GasLevel = CType(CInt(dtReader.Item(iOrdinal_GasLevel)), CgaLinInjGasLevel)
                                End If
                                If Not IsDBNull(dtReader.Item(iOrdinal_RefVal)) Then
                                    objLinearityInj.RefValue = CSng(dtReader.Item(iOrdinal_RefVal))
                                End If
                                If Not IsDBNull(dtReader.Item(iOrdinal_CEMSResponse)) Then
                                    ' RefVal and CEMSResponse are both narrowed to Single, and
                                    ' they become RefValue and MeasValue respectively.
                                    objLinearityInj.MeasValue = CSng(dtReader.Item(iOrdinal_CEMSResponse))
                                End If

                                ' Given the sort order, the current parent is the one whose
                                ' RecordID this row carries.
                                objLinearity.Injections.Add(objLinearityInj)
                            End If

                        End If

                    Loop

                End Using

            End Using

            ' Reached after the reader is exhausted, so an empty window gives an empty collection
            ' rather than Nothing.
            Return colRecords
        Catch exUnhandled As Exception
            ' In debug builds the assert shows the message. In release builds the failure is
            ' silent, and only the Nothing result signals it.
            Debug.Assert(False, exUnhandled.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds the Jet SQL text, where the WHERE clause depends on which bounds are set. Both bounds
    ''' give Between, which includes both ends; start only gives &gt;=; end only gives &lt;=;
    ''' neither gives no WHERE at all. An end of MaxValue counts as unset, the same as MinValue.
    ''' </summary>
    Private Shared Function GetLinearityRecords_BuildSQL(ByVal startTime As Date, ByVal endTime As Date) As String
        Dim sWhere As New StringBuilder()
        If startTime <> Date.MinValue Then
            If (endTime <> Date.MinValue) AndAlso (endTime <> Date.MaxValue) Then
                ' The bounds carry seconds and are written month-first, the order Jet reads date
                ' literals between # delimiters in, whatever the machine culture.
                sWhere.AppendFormat("([CGALin.TStamp] Between #{0}# And #{1}#) ", startTime.ToString("MM/dd/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture), endTime.ToString("MM/dd/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture))
            Else
                ' Reached when the start is set but the end is MinValue or MaxValue.
                sWhere.AppendFormat("([CGALin.TStamp] >= #{0}#) ", startTime.ToString("MM/dd/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture))
            End If
        Else
            If (endTime <> Date.MinValue) AndAlso (endTime <> Date.MaxValue) Then
                sWhere.AppendFormat("([CGALin.TStamp] <= #{0}#) ", endTime.ToString("MM/dd/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture))
            End If
        End If

        Dim sSQL As New StringBuilder()
        sSQL.AppendLine("SELECT * ")
        ' The LEFT JOIN keeps tests that have no injection rows, which the loop then returns
        ' without injections.
        sSQL.AppendLine("FROM CGALin LEFT JOIN CGALinGasInj ON CGALin.RecordID = CGALinGasInj.CGALinRecID")
        If sWhere.Length > 0 Then
            sSQL.AppendFormat("WHERE ({0}) ", sWhere.ToString())
            sSQL.AppendLine()
        End If
        ' Sorting by CGALin.RecordID first keeps every row of one test together, which the
        ' grouping loop in GetLinearityRecords requires. Within a test, injections come out by gas
        ' level and then by injection time.
        sSQL.AppendLine("ORDER BY CGALin.RecordID, CGALinGasInj.GasLevel, CGALin.TStamp, CGALinGasInj.TStamp;")
        Return sSQL.ToString()
    End Function

End Class
