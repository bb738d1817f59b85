' Reads calibration rows from a Jet database file into Cedar4CalRecord objects, and declares two
' plain data holders for linearity tests and their injections. GetCalRecords asks
' GetCalRecords_BuildSQL for a query built from an optional time window and a comma-separated list
' of analyzer scale codes. It then opens the file, resolves every column ordinal once, and copies
' each row's non-null values into a new record. Six cylinder and injection columns are optional:
' when absent their ordinal is -1 and those fields stay unset. Any exception or failed open ends
' the read with Nothing rather than a partial list.
Imports System.Data
Imports System.Text
Imports Lantarel.Common.General

Public Class LegacyCalData

#Region " Class Data "

  Private Const cstrDataDBTable_Cals As String = "Calibration"
  Private Const cstrDataDBQuery_LatestCals As String = "Calibrations_Latest7"
  Private Const cstrDataDBQueryParam_CalStartDate As String = "StartTime_param"
  Private Const cstrDataDBQueryParam_CalEndDate As String = "EndTime_param"
  Private Const cstrDataDBQueryParam_CalPID As String = "PID_param"

  ''' <summary>
  ''' Column names used to resolve ordinals in GetCalRecords; these and DahsTStamp are required,
  ''' since GetOrdinal throws on a missing name and the outer Catch then turns the whole read into
  ''' Nothing.
  ''' </summary>
  Private Const cstrDataDBField_CalRecordID As String = "CalibrationID"
  Private Const cstrDataDBField_CalParamID As String = "PID"
  Private Const cstrDataDBField_CalCalParamID As String = "CalPID"
  Private Const cstrDataDBField_CalTime As String = "TStamp"
  Private Const cstrDataDBField_CalRegs As String = "Regs"
  Private Const cstrDataDBField_CalScale As String = "AnalyzerScale"
  Private Const cstrDataDBField_CalGasLevel As String = "GasLevel"
  Private Const cstrDataDBField_CalRefValue As String = "RefValue"
  Private Const cstrDataDBField_CalMeasValue As String = "MeasValue"
  Private Const cstrDataDBField_CalAllowableDrift As String = "AllowableDrift"
  Private Const cstrDataDBField_CalAbsoluteDrift As String = "AbsoluteDrift"
  Private Const cstrDataDBField_CalInstSpan As String = "InstrumentSpan"
  Private Const cstrDataDBField_CalFailAbove As String = "FailAbove"
  Private Const cstrDataDBField_CalFailBelow As String = "FailBelow"
  Private Const cstrDataDBField_CalFailOOC As String = "FailOOC"
  Private Const cstrDataDBField_CalFailOOC5Days As String = "FailOOC5Day"
  Private Const cstrDataDBField_CalManual As String = "Manual"
  Private Const cstrDataDBField_CalOnlineStatus As String = "Online"
  Private Const cstrDataDBField_CalCID As String = "CID"
  Private Const cstrDataDBField_CalMID As String = "MID"
  Private Const cstrDataDBField_CalCreationTime As String = "DahsTStamp"
  ''' <summary>
  ''' The six columns from here down are looked up as optional, so files whose table lacks them
  ''' still load, just without those values.
  ''' </summary>
  Private Const cstrDataDBField_CalInjEndTime As String = "InjectionEndTStamp"
  Private Const cstrDataDBField_CalCylinderID As String = "CylinderID"
  Private Const cstrDataDBField_CalCylinderExpDate As String = "CylinderExpDate"
  Private Const cstrDataDBField_CalCylinderVendorID As String = "CylinderVendorID"
  Private Const cstrDataDBField_CalGasTypeCode As String = "GasTypeCode"
  Private Const cstrDataDBField_CalFailExpiredCylinder As String = "FailExpiredCylinder"

#End Region

#Region " Class Methods "

  ''' <summary>
  ''' Private so the class cannot be instantiated; every member is Shared.
  ''' </summary>
  Private Sub New()
    ' no instances of this class
  End Sub

  ''' <summary>
  ''' Returns an empty list when no rows match, and Nothing when the connection or reader cannot be
  ''' obtained or anything throws. analyzerTypes is a comma-separated list of scale codes; Nothing
  ''' or no valid codes means no scale filter.
  ''' </summary>
  Public Shared Function GetCalRecords(ByVal cedarDataDBFilename As String, _
                                       ByVal startTStamp As Date, _
                                       ByVal endTStamp As Date, _
                                       ByVal analyzerTypes As String) _
      As ICollection(Of Cedar4CalRecord)
    Try
      Dim records As New List(Of Cedar4CalRecord)
      Dim strSQL As String = GetCalRecords_BuildSQL(startTStamp, endTStamp, analyzerTypes)
      If (String.IsNullOrEmpty(strSQL)) Then
        Return Nothing
      End If
      ' The nested Using blocks close the reader and connection even on the early Return paths and
      ' when an exception escapes to the Catch below.
      Using cedarDB As IDbConnection = MSJetDB.OpenDB(cedarDataDBFilename)
        If (cedarDB Is Nothing) Then
          Return Nothing
        End If
        Using dr As IDataReader = MSJetDB.GetDataReader(cedarDB, strSQL)
          If (dr Is Nothing) Then
            Return Nothing
          End If
          ' Ordinals are resolved once before the loop so each row is read by index instead of by
          ' name.
          Dim ixRecID As Integer = dr.GetOrdinal(cstrDataDBField_CalRecordID)
          Dim ixParamID As Integer = dr.GetOrdinal(cstrDataDBField_CalParamID)
          Dim ixCalParamID As Integer = dr.GetOrdinal(cstrDataDBField_CalCalParamID)
          Dim ixTStamp As Integer = dr.GetOrdinal(cstrDataDBField_CalTime)
          Dim ixDahsTStamp As Integer = dr.GetOrdinal(cstrDataDBField_CalCreationTime)
          Dim ixRegs As Integer = dr.GetOrdinal(cstrDataDBField_CalRegs)
          Dim ixScale As Integer = dr.GetOrdinal(cstrDataDBField_CalScale)
          Dim ixGasLevel As Integer = dr.GetOrdinal(cstrDataDBField_CalGasLevel)
          Dim ixRefValue As Integer = dr.GetOrdinal(cstrDataDBField_CalRefValue)
          Dim ixMeasValue As Integer = dr.GetOrdinal(cstrDataDBField_CalMeasValue)
          Dim ixAllowableDrift As Integer = dr.GetOrdinal(cstrDataDBField_CalAllowableDrift)
          Dim ixAbsoluteDrift As Integer = dr.GetOrdinal(cstrDataDBField_CalAbsoluteDrift)
          Dim ixInstSpan As Integer = dr.GetOrdinal(cstrDataDBField_CalInstSpan)
          Dim ixFailAbove As Integer = dr.GetOrdinal(cstrDataDBField_CalFailAbove)
          Dim ixFailBelow As Integer = dr.GetOrdinal(cstrDataDBField_CalFailBelow)
          Dim ixFailOOC As Integer = dr.GetOrdinal(cstrDataDBField_CalFailOOC)
          Dim ixFailOOC5Days As Integer = dr.GetOrdinal(cstrDataDBField_CalFailOOC5Days)
          Dim ixManual As Integer = dr.GetOrdinal(cstrDataDBField_CalManual)
          Dim ixOnlineStatus As Integer = dr.GetOrdinal(cstrDataDBField_CalOnlineStatus)
          Dim ixCID As Integer = dr.GetOrdinal(cstrDataDBField_CalCID)
          Dim ixMID As Integer = dr.GetOrdinal(cstrDataDBField_CalMID)
          Dim ixInjEndTime As Integer
          ' GetOrdinal throws for an unknown column, so the Catch records -1 as the marker for an
          ' absent column; the same pattern repeats for the five optional columns that follow.
          Try
            ixInjEndTime = dr.GetOrdinal(cstrDataDBField_CalInjEndTime)
          Catch ex As Exception
            ixInjEndTime = -1
          End Try
          Dim ixCylID As Integer
          Try
            ixCylID = dr.GetOrdinal(cstrDataDBField_CalCylinderID)
          Catch ex As Exception
            ixCylID = -1
          End Try
          Dim ixCylExpDate As Integer
          Try
            ixCylExpDate = dr.GetOrdinal(cstrDataDBField_CalCylinderExpDate)
          Catch ex As Exception
            ixCylExpDate = -1
          End Try
          Dim ixCylVendorID As Integer
          Try
            ixCylVendorID = dr.GetOrdinal(cstrDataDBField_CalCylinderVendorID)
          Catch ex As Exception
            ixCylVendorID = -1
          End Try
          Dim ixGasTypeCode As Integer
          Try
            ixGasTypeCode = dr.GetOrdinal(cstrDataDBField_CalGasTypeCode)
          Catch ex As Exception
            ixGasTypeCode = -1
          End Try
          Dim ixFailExpiredCyl As Integer
          Try
            ixFailExpiredCyl = dr.GetOrdinal(cstrDataDBField_CalFailExpiredCylinder)
          Catch ex As Exception
            ixFailExpiredCyl = -1
          End Try
          ' A row whose CalibrationID is DBNull leaves rec as Nothing and is skipped entirely, so
          ' the result holds only rows with an ID.
          Do While (dr.Read())
            Dim rec As Cedar4CalRecord = Nothing
            Dim nIDValue As Integer = 0
            If (Not IsDBNull(dr.Item(ixRecID))) Then
              nIDValue = CType(dr.Item(ixRecID), Integer)
              rec = New Cedar4CalRecord(nIDValue)
            End If
            If (Not rec Is Nothing) Then
              ' Each value is assigned only when not DBNull, so a null column leaves the record's
              ' field at whatever Cedar4CalRecord gives it by default. Numeric columns such as
              ' Regs, AnalyzerScale, GasLevel and Online are converted to their enum types with
              ' CType.
              If (Not IsDBNull(dr.Item(ixParamID))) Then rec.AffectedPID = CType(dr.Item(ixParamID), Integer)
              If (Not IsDBNull(dr.Item(ixCalParamID))) Then rec.CalPID = CType(dr.Item(ixCalParamID), Integer)
              If (Not IsDBNull(dr.Item(ixTStamp))) Then rec.TStamp = CType(dr.Item(ixTStamp), Date)
              If (Not IsDBNull(dr.Item(ixDahsTStamp))) Then rec.DahsTStamp = CType(dr.Item(ixDahsTStamp), Date)
              If (Not IsDBNull(dr.Item(ixRegs))) Then rec.Regs = CType(dr.Item(ixRegs), CalRegs)
              If (Not IsDBNull(dr.Item(ixScale))) Then rec.AnalyzerScale = CType(dr.Item(ixScale), CalAnalyzerScale)
              If (Not IsDBNull(dr.Item(ixGasLevel))) Then rec.GasLevel = CType(dr.Item(ixGasLevel), CalGasLevel)
              If (Not IsDBNull(dr.Item(ixRefValue))) Then rec.ReferenceValue = CType(dr.Item(ixRefValue), Single)
              If (Not IsDBNull(dr.Item(ixMeasValue))) Then rec.MeasuredValue = CType(dr.Item(ixMeasValue), Single)
              If (Not IsDBNull(dr.Item(ixAllowableDrift))) Then rec.AllowableDrift = CType(dr.Item(ixAllowableDrift), Single)
              If (Not IsDBNull(dr.Item(ixAbsoluteDrift))) Then rec.AbsoluteDrift = CType(dr.Item(ixAbsoluteDrift), Boolean)
              If (Not IsDBNull(dr.Item(ixInstSpan))) Then rec.InstrumentSpan = CType(dr.Item(ixInstSpan), Single)
              If (Not IsDBNull(dr.Item(ixFailAbove))) Then rec.FailAbove = CType(dr.Item(ixFailAbove), Boolean)
              If (Not IsDBNull(dr.Item(ixFailBelow))) Then rec.FailBelow = CType(dr.Item(ixFailBelow), Boolean)
              If (Not IsDBNull(dr.Item(ixFailOOC))) Then rec.FailOOC = CType(dr.Item(ixFailOOC), Boolean)
              If (Not IsDBNull(dr.Item(ixFailOOC5Days))) Then rec.FailOOC5Day = CType(dr.Item(ixFailOOC5Days), Boolean)
              If (Not IsDBNull(dr.Item(ixManual))) Then rec.Manual = CType(dr.Item(ixManual), Boolean)
              If (Not IsDBNull(dr.Item(ixOnlineStatus))) Then rec.OnlineStatus = CType(dr.Item(ixOnlineStatus), CalOnlineStatus)
              If (Not IsDBNull(dr.Item(ixCID))) Then rec.CID = CType(dr.Item(ixCID), String)
              If (Not IsDBNull(dr.Item(ixMID))) Then rec.MID = CType(dr.Item(ixMID), String)
              ' The ordinal test comes first so that AndAlso never calls dr.Item with -1 for a
              ' column the table does not have.
              If (ixInjEndTime > 0 AndAlso Not IsDBNull(dr.Item(ixInjEndTime))) Then rec.InjEndTStamp = CType(dr.Item(ixInjEndTime), Date)
              If (ixCylID > 0 AndAlso Not IsDBNull(dr.Item(ixCylID))) Then rec.CylID = CType(dr.Item(ixCylID), String)
              If (ixCylExpDate > 0 AndAlso Not IsDBNull(dr.Item(ixCylExpDate))) Then rec.CylExpDate = CType(dr.Item(ixCylExpDate), Date)
              If (ixCylVendorID > 0 AndAlso Not IsDBNull(dr.Item(ixCylVendorID))) Then rec.CylVendorID = CType(dr.Item(ixCylVendorID), String)
              If (ixGasTypeCode > 0 AndAlso Not IsDBNull(dr.Item(ixGasTypeCode))) Then rec.CylGasCode = CType(dr.Item(ixGasTypeCode), String)
              If (ixFailExpiredCyl > 0 AndAlso Not IsDBNull(dr.Item(ixFailExpiredCyl))) Then rec.FailExpiredCylinder = CType(dr.Item(ixFailExpiredCyl), Boolean)
              records.Add(rec)
            End If
          Loop
        End Using
      End Using
      ' Reached only after the reader is exhausted; the list keeps the order given by the query's
      ' ORDER BY.
      Return records
    Catch ex As Exception
      ' Debug.Assert shows the message only in debug builds; in release the exception is swallowed
      ' and execution falls through to Return Nothing.
      Debug.Assert(False, ex.Message)
    End Try
    Return Nothing
  End Function

  ''' <summary>
  ''' Builds a Jet SQL SELECT on the Calibration table. Date.MinValue as startTime means no lower
  ''' bound; Date.MinValue or Date.MaxValue as endTime means no upper bound. With both bounds the
  ''' filter is an inclusive Between; with one bound it is &gt;= or &lt;=.
  ''' </summary>
  Private Shared Function GetCalRecords_BuildSQL(ByVal startTime As Date, _
                                                 ByVal endTime As Date, _
                                                 ByVal analyzerTypes As String) _
      As String
    Dim sWhere As New StringBuilder
    If (startTime <> Date.MinValue) Then
      If ((endTime <> Date.MinValue) AndAlso (endTime <> Date.MaxValue)) Then
        ' Jet date literals are enclosed in # and read month-first, so the dates are formatted
        ' with the invariant culture to give the same text on any machine locale.
        sWhere.AppendFormat("([TStamp] Between #{0}# And #{1}#) ", startTime.ToString("MM/dd/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture), endTime.ToString("MM/dd/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture))
      Else
        sWhere.AppendFormat("([TStamp] >= #{0}#) ", startTime.ToString("MM/dd/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture))
      End If
    Else
      If ((endTime <> Date.MinValue) AndAlso (endTime <> Date.MaxValue)) Then
        sWhere.AppendFormat("([TStamp] <= #{0}#) ", endTime.ToString("MM/dd/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture))
      End If
    End If
    ' analyzer scales are numeric codes; only whole numbers go into the query
    Dim safeTypes As New List(Of String)
    ' Each comma-separated piece is trimmed and kept only if it parses as an Integer, then
    ' rewritten from the parsed value. For example " 1, x,2" yields "1" and "2", giving
    ' [AnalyzerScale] IN (1,2); pieces that are not whole numbers are dropped silently.
    If (analyzerTypes IsNot Nothing) Then
      For Each strType As String In analyzerTypes.Split(","c)
        Dim nType As Integer
        If (Integer.TryParse(strType.Trim(), nType)) Then safeTypes.Add(nType.ToString())
      Next
    End If
    Dim sql As New StringBuilder
    ' Selecting * returns whatever columns the table has, which is what lets GetCalRecords probe
    ' for the optional columns.
    sql.Append("SELECT DISTINCTROW * FROM [Calibration] ")
    ' The scale filter is added with or without a time bound. With no bound and no scale, the
    ' query has no WHERE clause and returns every row.
    If (sWhere.Length > 0) Then
      If (safeTypes.Count > 0) Then
        sql.AppendFormat("WHERE ({0} AND ([AnalyzerScale] IN ({1}))) ", sWhere.ToString(), String.Join(",", safeTypes))
      Else
        sql.AppendFormat("WHERE ({0}) ", sWhere.ToString())
      End If
    ElseIf (safeTypes.Count > 0) Then
      sql.AppendFormat("WHERE ([AnalyzerScale] IN ({0})) ", String.Join(",", safeTypes))
    End If
    ' The ordering groups rows by time first, then parameter, scale and gas level, and
    ' GetCalRecords adds records in this order.
    sql.Append("ORDER BY [TStamp], [PID], [AnalyzerScale], [GasLevel];")
    Return sql.ToString()
  End Function

#End Region

End Class

''' <summary>
''' Plain data holder for one linearity test: RecordID is fixed at construction and every other
''' member is a public field set by whoever fills it. The cylinder fields come in three sets with
''' the suffixes L, M and H.
''' </summary>
Public Class Cedar4LinearityRecord

#Region " Class Data "

  Public ReadOnly RecordID As Integer
#End Region

#Region " Class Methods "

  Public Sub New(ByVal recordID As Integer)
    Me.RecordID = recordID
  End Sub

  Public CGALinPID As Integer
  Public ParamPID As Integer
  Public TStamp As Date
  ''' <summary>
  ''' Nullable so a missing span can be told apart from a span of zero.
  ''' </summary>
  Public InstrumentSpan As Single?
  Public AnalyzerScale As CGALinAnalyzerScale
  Public TestType As CGALinTestType
  Public IsAborted As Boolean
  Public Reasons As String
  Public AnalyzerManufacturer As String
  Public AnalyzerModel As String
  Public AnalyzerSerialNumber As String
  Public CID As String
  Public MID As String
  Public CylVendorIDL As String
  Public CylVendorIDM As String
  Public CylVendorIDH As String
  Public CylIDL As String
  Public CylIDM As String
  Public CylIDH As String
  Public CylGasCodeL As String
  Public CylGasCodeM As String
  Public CylGasCodeH As String
  ''' <summary>
  ''' Nullable so a cylinder without an expiry date stays Nothing instead of Date.MinValue.
  ''' </summary>
  Public CylExpDateL As Date?
  Public CylExpDateM As Date?
  Public CylExpDateH As Date?
  ''' <summary>
  ''' Created with each instance, so callers can Add injections without a null check.
  ''' </summary>
  Public Injections As New List(Of Cedar4LinearityInjRecord)

#End Region

End Class

''' <summary>
''' Plain data holder for one injection of a linearity test, keyed by a RecordID that is fixed at
''' construction.
''' </summary>
Public Class Cedar4LinearityInjRecord

#Region " Class Data "

  Public ReadOnly RecordID As Integer

#End Region

#Region " Class Methods "

  Public Sub New(ByVal recordID As Integer)
    Me.RecordID = recordID
  End Sub

  Public RunNumber As Integer
  Public TStamp As Date
  Public GasLevel As CgaLinInjGasLevel
  ''' <summary>
  ''' Both values are nullable so a missing reference or measured reading is not mistaken for zero.
  ''' </summary>
  Public RefValue As Single?
  Public MeasValue As Single?

#End Region

End Class
