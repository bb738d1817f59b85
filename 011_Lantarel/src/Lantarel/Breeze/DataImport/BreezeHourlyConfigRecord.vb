Imports Lantarel.Breeze.General
Imports Lantarel.Breeze.XmlMonPlan
Imports Lantarel.Common.CedarAxBridge
Imports Lantarel.Common.General

Namespace Lantarel.Breeze.DataImport

    ''' <summary>
    ''' One Breeze hourly config record: an item name ORIS.USP.PARAM[(FUEL)].SUBPARAM and the
    ''' source of its data. Used in CEDS and ARP data import. Do not add UI code.
    ''' </summary>
    Public Class BreezeHourlyConfigRecord

        ''' <summary>
        ''' Trimmed and upper-cased by the constructor and never Nothing, so the suffix and prefix
        ''' tests below match whatever case the caller used; for example " gen1.gas(png).gcv " is
        ''' stored as "GEN1.GAS(PNG).GCV".
        ''' </summary>
        Private mItemName As String
        ''' <summary>
        ''' This field and the three after it are passed by reference to ParseItemName in the
        ''' constructor, which fills them from the item name.
        ''' </summary>
        Private mORIS As Integer
        Private mUnitStackPipeID As String = ""
        Private mParameter As BreezeHourlyParameterEnum
        Private mFuelType As String = ""
        Private mDataSource As BreezeHourlyDataSource

        ''' <summary>
        ''' Parses the item name (kept in upper case), raising messages for a bad one; a bad name
        ''' leaves the parameter Unknown.
        ''' </summary>
        Public Sub New(ByVal itemName As String, ByVal dataSource As String)
            Dim paramText As String = Nothing, subparamText As String = Nothing
            ' If(itemName, "") turns a Nothing name into an empty string, so the parse sees an
            ' empty name rather than a null.
            mItemName = If(itemName, "").Trim.ToUpper
            ' The data source is built before the name is parsed because its Text is one of the
            ' parse arguments.
            mDataSource = New BreezeHourlyDataSource(dataSource)
            ' On a failed parse only the parameter is reset; ORIS, unit/stack/pipe ID and fuel
            ' type keep whatever the call left in them.
            If Not HourlyParameterFunctions.ParseItemName(mItemName, True, mDataSource.Text, mORIS, mUnitStackPipeID, mParameter, mFuelType, paramText, subparamText) Then
                mParameter = BreezeHourlyParameterEnum.Unknown
            End If
        End Sub

        Public ReadOnly Property ItemName As String
            Get
                Return mItemName
            End Get
        End Property

        ''' <summary>
        ''' The item name without its ORIS part, e.g. "GEN1.GAS(PNG).GCV".
        ''' </summary>
        Public ReadOnly Property UserFriendlyItemName As String
            Get
                ' IndexOf gives -1 when there is no dot, so the whole name is returned. For
                ' example "123.GEN1.GAS(PNG).GCV" gives "GEN1.GAS(PNG).GCV", and an empty name
                ' gives "".
                Return mItemName.Substring(mItemName.IndexOf("."c) + 1)
            End Get
        End Property

        Public ReadOnly Property ORIS As Integer
            Get
                Return mORIS
            End Get
        End Property

        Public ReadOnly Property UnitStackPipeID As String
            Get
                Return mUnitStackPipeID
            End Get
        End Property

        Public ReadOnly Property Parameter As BreezeHourlyParameterEnum
            Get
                Return mParameter
            End Get
        End Property

        Public ReadOnly Property ParameterGroup As BreezeHourlyParameterGroupEnum
            Get
                ' Worked out on every read rather than stored, so it follows a later
                ' SetParameterToUnknown.
                Return HourlyParameterFunctions.GetParamGroupForParam(mParameter)
            End Get
        End Property

        ''' <summary>
        ''' The fuel type code; for the calibration records the PID, as text.
        ''' </summary>
        Public ReadOnly Property FuelType As String
            Get
                Return mFuelType
            End Get
        End Property

        ''' <summary>
        ''' A record that is not needed keeps its item name but is ignored from here on.
        ''' </summary>
        Public Sub SetParameterToUnknown()
            ' Afterwards the Unknown checks make CanLoadDPAForQuarter, IsCID, IsMID and
            ' IsQACalStatusDetailed false, so GetDPAForQuarter returns Nothing for this record.
            mParameter = BreezeHourlyParameterEnum.Unknown
        End Sub

        ''' <summary>
        ''' Created empty with each record; callers add to it. GetDPAForQuarter applies the periods
        ''' in list order, so where two periods share an hour the later one's value wins.
        ''' </summary>
        Public ReadOnly Property DataImportOverridePeriods As New List(Of IDataImportOverridePeriod)

#Region "Data source"
        Public ReadOnly Property DataSourceType As DataSourceTypeEnum
            Get
                ' These data source properties read what BreezeHourlyDataSource parsed from the
                ' constructor's text.
                Return mDataSource.Type
            End Get
        End Property

        Public ReadOnly Property DataSourceConstant As DataSourceConstantEnum
            Get
                Return mDataSource.Constant
            End Get
        End Property

        Public ReadOnly Property DataSourcePID As Integer
            Get
                Return mDataSource.PID
            End Get
        End Property

        Public ReadOnly Property DataSourceNumber As Decimal
            Get
                Return mDataSource.Number
            End Get
        End Property

        Public ReadOnly Property DataSourceDate As Date
            Get
                Return mDataSource.Date
            End Get
        End Property

        Public ReadOnly Property DataSourceString As String
            Get
                Return mDataSource.Text
            End Get
        End Property
#End Region

#Region "Kinds of record"
        Public ReadOnly Property IsUSPOpTime As Boolean
            Get
                ' Along with IsFuelOpTime, this selects the records whose values GetDPAForQuarter
                ' may round to quarter hours.
                Return mParameter = BreezeHourlyParameterEnum.Unit_Time
            End Get
        End Property

        Public ReadOnly Property IsFuelOpTime As Boolean
            Get
                Return mParameter = BreezeHourlyParameterEnum.Gas_Time OrElse mParameter = BreezeHourlyParameterEnum.Oil_Time
            End Get
        End Property

        Public ReadOnly Property IsFuelRecord As Boolean
            Get
                ' Each comparison calls GetParamGroupForParam again through ParameterGroup.
                Return ParameterGroup = BreezeHourlyParameterGroupEnum.Gas OrElse ParameterGroup = BreezeHourlyParameterGroupEnum.Oil
            End Get
        End Property

        ''' <summary>
        ''' The hourly cal (and flow interference check) status records that CalData fills.
        ''' </summary>
        Public ReadOnly Property IsQACalStatus As Boolean
            Get
                ' Any parameter not listed here, Unknown included, gives False.
                Select Case mParameter
                    Case BreezeHourlyParameterEnum.NOxppm_QACalStatusHighRange, BreezeHourlyParameterEnum.NOxppm_QACalStatusLowRange,
                         BreezeHourlyParameterEnum.SO2ppm_QACalStatusHighRange, BreezeHourlyParameterEnum.SO2ppm_QACalStatusLowRange,
                         BreezeHourlyParameterEnum.CO2_QACalStatus, BreezeHourlyParameterEnum.CO2_QACalStatusLowRange,
                         BreezeHourlyParameterEnum.O2Dry_QACalStatus, BreezeHourlyParameterEnum.O2Dry_QACalStatusLowRange,
                         BreezeHourlyParameterEnum.O2Wet_QACalStatus, BreezeHourlyParameterEnum.O2Wet_QACalStatusLowRange,
                         BreezeHourlyParameterEnum.Flow_QACalStatus, BreezeHourlyParameterEnum.Flow_QAIntfCheckStatus
                        Return True
                End Select
                Return False
            End Get
        End Property

        ''' <summary>
        ''' The hourly cal status records and their counters (hours since cal and the like).
        ''' </summary>
        Public ReadOnly Property IsQACalStatusDetailed As Boolean
            Get
                ' Tests the text after the last dot. For example a name ending ".QAHOURS" gives
                ' "QAHOURS", which starts with "QA". A name with no dot is tested whole, since
                ' LastIndexOf gives -1.
                Return mParameter <> BreezeHourlyParameterEnum.Unknown AndAlso mItemName.Substring(mItemName.LastIndexOf("."c) + 1).StartsWith("QA")
            End Get
        End Property

        Public ReadOnly Property IsCID As Boolean
            Get
                ' The ordinal EndsWith relies on the name being upper case, so ".cid" given to the
                ' constructor still matches.
                Return mParameter <> BreezeHourlyParameterEnum.Unknown AndAlso mItemName.EndsWith(".CID")
            End Get
        End Property

        Public ReadOnly Property IsMID As Boolean
            Get
                Return mParameter <> BreezeHourlyParameterEnum.Unknown AndAlso mItemName.EndsWith(".MID")
            End Get
        End Property
#End Region

#Region "Hourly data"
        ''' <summary>
        ''' A host PID, a number or a text gives hourly data; dates, constants and lists are
        ''' settings only.
        ''' </summary>
        Public ReadOnly Property CanLoadDPAForQuarter As Boolean
            Get
                ' For any other source type, and for Unknown records, GetDPAForQuarter returns
                ' Nothing at once.
                Return mParameter <> BreezeHourlyParameterEnum.Unknown AndAlso
                    (DataSourceType = DataSourceTypeEnum.PID OrElse DataSourceType = DataSourceTypeEnum.Number OrElse DataSourceType = DataSourceTypeEnum.String)
            End Get
        End Property

        ''' <summary>
        ''' Reads the record's hourly data for the quarter, keyed by the item name: a PID through
        ''' the DI wrapper, a number or a text for every hour. Then the override periods set their
        ''' value in their hours, and op times may be rounded to the quarter hour.
        ''' </summary>
        Public Function GetDPAForQuarter(ByVal mp As MonitoringPlan, ByVal firstDateInQuarter As Date, ByVal di As DIWrapper,
                                         ByVal ignoreOverridePeriods As Boolean, ByVal roundOpTimesToQuarterHour As Boolean) As IDPA
            ' Callers must expect Nothing here, when a PID source has no wrapper, or when the
            ' wrapper returns no array.
            If Not CanLoadDPAForQuarter Then Return Nothing
            Dim dataType As Type = HourlyParameterFunctions.ExpectedDataTypeForBreezeHourlyParam(mParameter)
            ' Every expected type other than String counts as numeric, TermiteDecimalMC included.
            Dim isNumeric As Boolean = dataType IsNot GetType(String)
            Dim dpa As IDPA
            If DataSourceType = DataSourceTypeEnum.PID Then
                If di Is Nothing Then Return Nothing
                ' The MC type is tested before the general numeric case because it is numeric too
                ' and needs its own wrapper call.
                If dataType Is GetType(TermiteDecimalMC) Then
                    dpa = di.Param_GetDPA_TermiteDecimalMC(DataSourcePID, firstDateInQuarter, mItemName)
                ElseIf isNumeric Then
                    dpa = di.Param_GetDPA_TermiteDecimal(DataSourcePID, firstDateInQuarter, mItemName)
                Else
                    dpa = di.Param_GetDPA_String(DataSourcePID, firstDateInQuarter, mItemName)
                End If
                ' Returning here skips the override periods and rounding, which need an array to
                ' work on.
                If dpa Is Nothing Then Return Nothing
            ElseIf isNumeric AndAlso DataSourceType = DataSourceTypeEnum.Number Then
                Dim numDPA As New DPANumeric(Of TermiteDecimal)(mItemName, firstDateInQuarter, mItemName)
                ' The same constant goes into every hour of the quarter's array.
                numDPA.SetAllValues(New TermiteDecimal(DataSourceNumber))
                dpa = numDPA
            Else
                Dim textDPA As New DPA(Of String)(mItemName, firstDateInQuarter, mItemName)
                textDPA.SetAllValues(DataSourceString)
                dpa = textDPA
            End If

            If Not ignoreOverridePeriods Then
                For Each period As IDataImportOverridePeriod In DataImportOverridePeriods
                    ' The start is clamped to the array's first hour, and the loop stops at
                    ' whichever ends first, the period or the array. For example, a period from 1
                    ' Dec to 10 Jan on a quarter beginning 1 Jan writes from 1 Jan up to 10 Jan. A
                    ' period lying wholly outside the quarter writes nothing.
                    Dim dt As Date = If(period.FirstDateHour < dpa.BeginDate, dpa.BeginDate, period.FirstDateHour)
                    Do While dt <= period.LastDateHour AndAlso dt <= dpa.EndDate
                        If dpa.IsDPANumeric Then
                            ' Numeric arrays keep each hour's existing MC and replace only the
                            ' value. OverrideValue is converted to TermiteDecimal, so it has to
                            ' hold a value that CType can convert.
                            DirectCast(dpa, IDPANumeric).SetVMC(dt, New TermiteDecimalMC(CType(period.OverrideValue, TermiteDecimal), dpa.GetMC(dt)))
                        Else
                            dpa.SetValue(dt, period.OverrideValue)
                        End If
                        dt = dt.AddHours(1)
                    Loop
                Next
            End If

            ' Rounding runs after the overrides, so override values on op time records are rounded
            ' as well.
            If roundOpTimesToQuarterHour AndAlso (IsUSPOpTime OrElse IsFuelOpTime) AndAlso dpa.IsDPANumeric Then
                Dim opTimes As IDPANumeric = DirectCast(dpa, IDPANumeric)
                For i As Integer = 0 To dpa.Count - 1
                    Dim value As TermiteDecimal = opTimes.GetValue_Decimal(i)
                    ' Multiplying by 4, rounding and dividing by 4 snaps to 0.25 steps. For
                    ' example 0.37 gives 1.48, then 1, then 0.25; 0.875 gives 3.5, which rounds
                    ' away from zero to 4, giving 1.0. Empty hours are skipped, and each hour's MC
                    ' is kept.
                    If value.HasValue Then opTimes.SetVMC(i, New TermiteDecimalMC(Math.Round(value.Value * 4, MidpointRounding.AwayFromZero) / 4, dpa.GetMC(i)))
                Next
            End If
            Return dpa
        End Function
#End Region

        ''' <summary>
        ''' Orders records by their user-friendly item names.
        ''' </summary>
        Public Class ComparerUserFriendly
            Implements IComparer(Of BreezeHourlyConfigRecord)

            Public Function Compare(ByVal x As BreezeHourlyConfigRecord, ByVal y As BreezeHourlyConfigRecord) As Integer Implements IComparer(Of BreezeHourlyConfigRecord).Compare
                ' The ordinal comparison orders by character code, which is consistent here
                ' because item names are stored upper case.
                Return String.Compare(x.UserFriendlyItemName, y.UserFriendlyItemName, StringComparison.Ordinal)
            End Function
        End Class

    End Class

End Namespace
