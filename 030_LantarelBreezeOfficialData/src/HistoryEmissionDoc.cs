/*
 * Wraps one official emissions document, held either as XML or as JSON, and answers history
 * queries about it. Construction parses the text once. A leading '<' selects the XML reader and
 * anything else the JSON reader, and the parsed object is kept in one of two fields that every
 * later query reads. Parsing also records the ORIS code, the first date of the quarter, the
 * distinct unit stack pipe IDs, whether any operating time was reported, and a sort key.
 * GetHourlyData, GetSummaryData and GetTTTTQ4Data then pick the JSON or XML loaders by the
 * detected format, and both loader families apply the same selection rules to their own schema
 * types.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Lantarel.Breeze.JsonEmissions;
using Lantarel.Common.General;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace Lantarel.Breeze.OfficialData
{
	/// <summary>
	/// Instances order themselves by Key. A document can be compared with another document or
	/// directly with a key string, which lets a key be matched without building a second instance.
	/// </summary>
	public class HistoryEmissionDoc : IComparable
	{
		private Guid _RecordId;
		private string _DocName;
		/// <summary>
		/// Stays Unknown when parsing fails or when an XML document carries a schema version that
		/// the switch in Parse does not list. IsFileFormatJson and every public query branch on
		/// this value, so it decides which parsed field is read later.
		/// </summary>
		private HistoryDocFormatVersion _FileFormat;
		private int _ORIS;
		/// <summary>
		/// Holds the distinct IDs in first-seen order, taken from the summary value records. It is
		/// assigned only after a successful parse, so it remains null for a document that failed.
		/// </summary>
		private string[] _UnitStackPipeIDs;
		private DateTime _FirstDateInQuarter;
		/// <summary>
		/// Becomes true as soon as one OPTIME summary record has a current period total above zero.
		/// Nothing ever resets it to false.
		/// </summary>
		private bool _IsOpQuarter;
		/// <summary>
		/// Built only after a successful parse, from the ORIS code, the joined IDs and the quarter
		/// start date. It stays null when parsing fails.
		/// </summary>
		private string _Key;

		/// <summary>
		/// Parses docContent immediately, so every property is ready once construction returns. The
		/// error flag defaults to false, which keeps this first attempt silent unless the caller
		/// asks for messages. On failure the format is forced back to Unknown, because Parse may
		/// already have set a version before rejecting a document that has no unit stack pipe IDs.
		/// </summary>
		internal HistoryEmissionDoc(Guid recordId, string docName, string docContent, bool raiseErrorMsgsForInitialParseAttempt = false)
		{
			_RecordId = recordId;
			_DocName = docName;
			if (Parse(docContent, raiseErrorMsgsForInitialParseAttempt))
			{
				// The IDs are joined with a vertical bar before being handed to the collection's
				// key builder. For example, IDs "1" and "CS01" become "1|CS01" and are passed
				// together with the ORIS code and the quarter start date.
				_Key = HistoryEmissionDocCollection.AssembleKey(_ORIS, string.Join("|", _UnitStackPipeIDs), _FirstDateInQuarter);
			}
			else
				_FileFormat = HistoryDocFormatVersion.Unknown;
		}

		public Guid RecordId
		{
			get
			{
				return _RecordId;
			}
		}

		public string DocName
		{
			get
			{
				return _DocName;
			}
		}

		public HistoryDocFormatVersion FileFormat
		{
			get
			{
				return _FileFormat;
			}
		}

		/// <summary>
		/// Four members count as JSON: the two emissions formats and the two QA formats. Parse
		/// itself only ever produces the two emissions values. An Unknown format returns false, so
		/// such a document is routed to the XML loaders by the query methods.
		/// </summary>
		public bool IsFileFormatJson
		{
			get
			{
				switch (_FileFormat)
				{
					case HistoryDocFormatVersion.ECMPS_Json_Emissions_vUnknown:
					case HistoryDocFormatVersion.ECMPS_Json_Emissions_v1_0_0:
					case HistoryDocFormatVersion.ECMPS_Json_QA_vUnknown:
					case HistoryDocFormatVersion.ECMPS_Json_QA_v1_0_0:
						{
							return true;
						}

					default:
						{
							return false;
						}
				}
			}
		}

		internal string Key
		{
			get
			{
				return _Key;
			}
		}

		public int ORIS
		{
			get
			{
				return _ORIS;
			}
		}

		public string[] UnitStackPipeIDs
		{
			get
			{
				return _UnitStackPipeIDs;
			}
		}

		public DateTime FirstDateInQuarter
		{
			get
			{
				return _FirstDateInQuarter;
			}
		}

		public bool IsOpQuarter
		{
			get
			{
				return _IsOpQuarter;
			}
		}

		/// <summary>
		/// Uses an exact, case-sensitive match through Array.IndexOf. It needs a successfully
		/// parsed document, because the ID array is only assigned when parsing succeeds.
		/// </summary>
		public bool ContainsUSPID(string uspID)
		{
			return Array.IndexOf(_UnitStackPipeIDs, uspID) != -1;
		}

		/// <summary>
		/// Follows the IComparable convention that a null argument sorts before this instance, so
		/// it returns 1. Another document or a plain string is compared with this Key by StrComp in
		/// binary mode, which gives -1, 0 or 1 by ordinal character codes. Any other argument type
		/// throws ArgumentException.
		/// </summary>
		public int CompareTo(object obj)
		{
			if (obj is null)
			{
				return 1;
			}

			if (obj is HistoryEmissionDoc)
			{
				return Strings.StrComp(Key, ((HistoryEmissionDoc)obj).Key, CompareMethod.Binary);
			}

			if (obj is string)
			{
				return Strings.StrComp(Key, Conversions.ToString(obj), CompareMethod.Binary);
			}

			throw new ArgumentException("Object is not a HistoryXMLEmissionsFile or string [BOD-0040]");
		}

		/// <summary>
		/// Resets the format, loads the document with the reader chosen by its first character, and
		/// copies the header facts into fields. It then gathers IDs and the operating flag from the
		/// summary records, and finally requires at least one ID. The return value tells the
		/// constructor whether to build the key.
		/// </summary>
		private bool Parse(string docContent, bool raiseErrorMsgs)
		{
			bool parseSuccessful = false;
			_FileFormat = HistoryDocFormatVersion.Unknown;
			// IDs are collected in a local list and copied into the field only at the end. A
			// document rejected for having no IDs therefore leaves the field untouched.
			var unitStackPipeIDs = new System.Collections.Generic.List<string>();

			// The test looks only at the very first character. A document with leading whitespace
			// or a byte order mark before '<' goes to the JSON reader instead.
			if (docContent.StartsWith("<"))
			{
				// The loaded object is stored even when loading fails. In that case the out value
				// is null, so the field becomes null as well.
				parseSuccessful = LoadDataFromXmlDoc(_DocName, docContent, out var tempXmlEmissions, raiseErrorMsgs);
				_XmlEmissions = tempXmlEmissions;
				if (parseSuccessful)
				{
					// Each listed schema version maps to one format value. A version that is not
					// listed keeps Unknown while the parse still counts as successful, so ORIS,
					// date and IDs are filled and a key is still built.
					switch (tempXmlEmissions.Version_)
					{
						case Lantarel.Breeze.XmlEmissions.Emissions.EmissionsSchemaVersionType_.Item1_0:
							{
								_FileFormat = HistoryDocFormatVersion.ECMPS_Emissions_10;
								break;
							}

						case Lantarel.Breeze.XmlEmissions.Emissions.EmissionsSchemaVersionType_.Item1_1:
							{
								_FileFormat = HistoryDocFormatVersion.ECMPS_Emissions_11;
								break;
							}

						case Lantarel.Breeze.XmlEmissions.Emissions.EmissionsSchemaVersionType_.Item1_2:
							{
								_FileFormat = HistoryDocFormatVersion.ECMPS_Emissions_12;
								break;
							}

						case Lantarel.Breeze.XmlEmissions.Emissions.EmissionsSchemaVersionType_.Item1_3:
							{
								_FileFormat = HistoryDocFormatVersion.ECMPS_Emissions_13;
								break;
							}

						case Lantarel.Breeze.XmlEmissions.Emissions.EmissionsSchemaVersionType_.Item1_4:
							{
								_FileFormat = HistoryDocFormatVersion.ECMPS_Emissions_14;
								break;
							}

						case Lantarel.Breeze.XmlEmissions.Emissions.EmissionsSchemaVersionType_.Item1_5:
							{
								_FileFormat = HistoryDocFormatVersion.ECMPS_Emissions_15;
								break;
							}

						case Lantarel.Breeze.XmlEmissions.Emissions.EmissionsSchemaVersionType_.Item1_6:
							{
								_FileFormat = HistoryDocFormatVersion.ECMPS_Emissions_16;
								break;
							}

						case Lantarel.Breeze.XmlEmissions.Emissions.EmissionsSchemaVersionType_.Item1_7:
							{
								_FileFormat = HistoryDocFormatVersion.ECMPS_Emissions_17;
								break;
							}

						case Lantarel.Breeze.XmlEmissions.Emissions.EmissionsSchemaVersionType_.Item1_8:
							{
								_FileFormat = HistoryDocFormatVersion.ECMPS_Emissions_18;
								break;
							}
					}

					// Converts the ORIS code with Visual Basic conversion rules. A value it cannot
					// convert throws, rather than making Parse return false.
					_ORIS = Conversions.ToInteger(tempXmlEmissions.ORISCode);
					_FirstDateInQuarter = tempXmlEmissions.FirstDateInQuarter_();
					// Each summary record contributes its ID once, in first-seen order. For
					// example, records for "1", "2" and "1" give ["1","2"]. The same pass checks
					// OPTIME records for the operating flag.
					foreach (var svdRecord in tempXmlEmissions.SummaryValueData)
					{
						if (!unitStackPipeIDs.Contains(svdRecord.UnitStackPipeID_))
						{
							unitStackPipeIDs.Add(svdRecord.UnitStackPipeID_);
						}

						if (svdRecord.ParameterCode == Lantarel.Breeze.XmlEmissions.SummaryValueParameterCodeType.OPTIME)
						{
							decimal? opTime = svdRecord.CurrentReportingPeriodTotal_;
							// A null total compares as false against zero, so only a present,
							// positive total marks the quarter as operating.
							if (opTime > 0M)
							{
								_IsOpQuarter = true;
							}
						}
					}
				}
			}
			else
				{
				// Not XML.
				// Try JSON format.
				parseSuccessful = LoadDataFromJsonDoc(_DocName, docContent, out var tempJsonEmissions, raiseErrorMsgs);
				// As on the XML side, the field is assigned whether or not deserialisation
				// succeeded. A failed load therefore stores null here.
				_JsonEmissions = tempJsonEmissions;
				if (parseSuccessful)
				{
					// Any JSON version other than 1.0.0 still parses, but is marked as an unknown
					// JSON version. IsFileFormatJson stays true for it, so the JSON loaders are
					// still used.
					if (tempJsonEmissions.Version_ == Emissions.EmissionsSchemaVersionType_.Item1_0_0)
					{
						_FileFormat = HistoryDocFormatVersion.ECMPS_Json_Emissions_v1_0_0;
					}
					else
					{
						_FileFormat = HistoryDocFormatVersion.ECMPS_Json_Emissions_vUnknown;
					}

					// The JSON model already holds the ORIS code as a number, so it is copied
					// without conversion.
					_ORIS = tempJsonEmissions.OrisCode;
					_FirstDateInQuarter = tempJsonEmissions.FirstDateInQuarter_();
					foreach (var svdRecord in tempJsonEmissions.SummaryValueData)
					{
						if (!unitStackPipeIDs.Contains(svdRecord.UnitStackPipeId_))
						{
							unitStackPipeIDs.Add(svdRecord.UnitStackPipeId_);
						}

						if (svdRecord.ParameterCode == SummaryValueParameterCodeType.OPTIME)
						{
							decimal? opTime = svdRecord.CurrentReportingPeriodTotal;
							if (opTime > 0M)
							{
								_IsOpQuarter = true;
							}
						}
					}
				}
			}

			if (parseSuccessful)
			{
				// A document must name at least one ID. With none it is reported as failed, and
				// the constructor then resets the format and leaves Key null.
				if (unitStackPipeIDs.Count == 0)
				{
					// This won't work. Need at least one USPID.
					parseSuccessful = false;
				}
				else
					{
					_UnitStackPipeIDs = unitStackPipeIDs.ToArray();
				}
			}

			return parseSuccessful;
		}

		/// <summary>
		/// Returns a series that starts at beginDate and runs in one-hour steps through endDate,
		/// filled from this document for one ID and one parameter. It returns null when the loader
		/// for the detected format has no parsed data. Otherwise a series always comes back, even
		/// if it holds only default values. For example, a JSON document rejected for lacking IDs
		/// has format Unknown, is sent to the XML path, and gets null there.
		/// </summary>
		public IDPA GetHourlyData(int oris, string uspID, DateTime beginDate, DateTime endDate, string keyForDPA, bool useMCs, HistoryLoadableHourlyParameter historyParam, string gasoilFuelCode = null)
		{
			// If neither parsed field is set, no loader could supply data, so null is returned
			// before any format test.
			if ((_JsonEmissions is null) && (_XmlEmissions is null))
			{
				return null;
			}

			if (this.IsFileFormatJson)
			{
				return GetHourlyData_Json(oris, uspID, beginDate, endDate, keyForDPA, useMCs, historyParam, gasoilFuelCode);
			}

			return GetHourlyData_XML(oris, uspID, beginDate, endDate, keyForDPA, useMCs, historyParam, gasoilFuelCode);
		}

		/// <summary>
		/// Returns summary totals for one ID keyed by HistorySummaryData.AssembleKey. Each branch
		/// returns null when its own parsed field is empty, so a document whose load failed yields
		/// null rather than an empty dictionary.
		/// </summary>
		public System.Collections.Generic.IDictionary<string, HistorySummaryData> GetSummaryData(int oris, string uspID)
		{
			if (this.IsFileFormatJson)
			{
				return GetSummaryData_Json(oris, uspID);
			}

			return GetSummaryData_Xml(oris, uspID);
		}

		/// <summary>
		/// Returns the fourth-quarter record for one ID, or null. The JSON branch stops at the
		/// first matching ID, while the XML branch keeps the last one it builds.
		/// </summary>
		public Nsps4TFourthQuarter GetTTTTQ4Data(int oris, string uspID)
		{
			if (IsFileFormatJson)
			{
				return GetTTTTQ4Data_Json(oris, uspID);
			}

			return GetTTTTQ4Data_Xml(oris, uspID);
		}

		/// <summary>
		/// Set only by Parse for documents not starting with '&lt;'. The JSON loaders read it
		/// through JsonEmissionsData and assume it is non-null, since GetHourlyData_Json checks it
		/// first.
		/// </summary>
		private Emissions _JsonEmissions;

		private Emissions JsonEmissionsData
		{
			get
			{
				return _JsonEmissions;
			}

			set
			{
				_JsonEmissions = value;
			}
		}

		/// <summary>
		/// Delegates deserialisation to EmissionsWrapper and exposes its RawEmissions only on
		/// success, with null otherwise. The method is static and touches no instance state, which
		/// is why Parse assigns the field itself.
		/// </summary>
		private static bool LoadDataFromJsonDoc(string docName, string docContent, out Emissions theData, bool raiseErrorMsgs = true)
		{
			var emWrapper = new EmissionsWrapper();
			bool loadSuccessful = emWrapper.DeserializeFromString(docName, docContent, raiseErrorMsgs);
			if (loadSuccessful)
			{
				theData = emWrapper.RawEmissions;
			}
			else
				{
				theData = null;
			}

			return loadSuccessful;
		}

		/// <summary>
		/// Every group below follows the same three steps. It fills each hourly slot with a
		/// default, runs the loader that matches the parameter, and refills with the default if the
		/// loader returns false. This means a failed load never leaves a half-written series.
		/// </summary>
		private IDPA GetHourlyData_Json(int oris, string uspID, DateTime beginDate, DateTime endDate, string keyForDPA, bool useMCs, HistoryLoadableHourlyParameter historyParam, string gasoilFuelCode = null)
		{
			var loadSuccessful = true;
			if (_JsonEmissions is null)
			{
				// No data to load.
				return null;
			}

			// Counts whole elapsed hours between the two dates and adds one, so both ends are
			// included. For example, a begin at hour 0 and an end at hour 23 of the same day give
			// 23 + 1 = 24 slots. The week arguments only matter for week intervals and have no
			// effect here.
			int numQuarterHours = (int)DateAndTime.DateDiff(DateInterval.Hour, beginDate, endDate, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, Microsoft.VisualBasic.FirstWeekOfYear.Jan1) + 1;
			switch (historyParam)
			{
				case HistoryLoadableHourlyParameter.SO2ppm_ValueAdjWithMC:
				case HistoryLoadableHourlyParameter.SO2ppm_ValueRawWithMC:
				case HistoryLoadableHourlyParameter.NOxppm_ValueAdjWithMC:
				case HistoryLoadableHourlyParameter.NOxppm_ValueRawWithMC:
				case HistoryLoadableHourlyParameter.O2Dry_ValueWithMC:
				case HistoryLoadableHourlyParameter.O2Wet_ValueWithMC:
				case HistoryLoadableHourlyParameter.Flow_ValueAdjWithMC:
				case HistoryLoadableHourlyParameter.Flow_ValueRawWithMC:
					{
						// These monitor parameters start every slot as a Null value with the
						// NoData code. The loader writes only hours with positive operating time,
						// so non-operating hours keep this default.
						var theDPA = new DPANumeric<TermiteDecimalMC>("[BOD-0047]", beginDate, numQuarterHours, TimeInterval.OneHour, keyForDPA);
						theDPA.SetAllValues(new TermiteDecimalMC(Lantarel.Common.General.TermiteDecimal.Null, Lantarel.Common.General.MCFunctions.MCEnum.NoData), false);
						loadSuccessful = loadSuccessful && this.LoadMHVIntoDPA_Json(oris, uspID, historyParam, theDPA);
						if (!loadSuccessful)
						{
							theDPA.SetAllValues(new TermiteDecimalMC(Lantarel.Common.General.TermiteDecimal.Null, Lantarel.Common.General.MCFunctions.MCEnum.NoData), false);
						}

						return theDPA;
					}

				case HistoryLoadableHourlyParameter.SO2ppm_MODC:
				case HistoryLoadableHourlyParameter.NOxppm_MODC:
				case HistoryLoadableHourlyParameter.CO2_MODC:
				case HistoryLoadableHourlyParameter.O2Dry_MODC:
				case HistoryLoadableHourlyParameter.O2Wet_MODC:
					{
						// MODC series hold nullable enum values, so the default is null. Operating
						// hours with no acceptable record are also written as null by the loader.
						var theDPA = new DPA<Lantarel.Breeze.General.MODCFunctions.MODCEnum?>("[BOD-0120]", beginDate, numQuarterHours, TimeInterval.OneHour, keyForDPA);
						theDPA.SetAllValues(default(Lantarel.Breeze.General.MODCFunctions.MODCEnum?), false);
						loadSuccessful = loadSuccessful && this.LoadMHVMODCIntoDPA_Json(oris, uspID, historyParam, theDPA);
						if (!loadSuccessful)
						{
							theDPA.SetAllValues(default(Lantarel.Breeze.General.MODCFunctions.MODCEnum?), false);
						}

						return theDPA;
					}

				case HistoryLoadableHourlyParameter.SO2lbhr_FormulaID:
				case HistoryLoadableHourlyParameter.Unit_FuelCode:
				case HistoryLoadableHourlyParameter.Unit_MATSOpCode:
					{
						// The formula ID, fuel code and MATS flag series start as null strings.
						// Hours with no matching record, or no SO2 derived record for the formula
						// case, remain null.
						var theDPA = new DPA<string>("[BOD-0043]", beginDate, numQuarterHours, TimeInterval.OneHour, keyForDPA);
						theDPA.SetAllValues(null, false);
						loadSuccessful = loadSuccessful && this.LoadHODIntoDPA_Json(oris, uspID, historyParam, theDPA);
						if (!loadSuccessful)
						{
							theDPA.SetAllValues(null, false);
						}

						return theDPA;
					}

				case HistoryLoadableHourlyParameter.SO2MATSlbmmBtu_ValueRawWithMC:
				case HistoryLoadableHourlyParameter.SO2MATSlbMW_ValueRawWithMC:
					{
						// MATS derived values are written for every hourly record of the ID, not
						// only operating hours. Hours absent from the document keep Null with
						// NoData.
						var theDPA = new DPANumeric<TermiteDecimalMC>("[BOD-0137]", beginDate, numQuarterHours, TimeInterval.OneHour, keyForDPA);
						theDPA.SetAllValues(new TermiteDecimalMC(Lantarel.Common.General.TermiteDecimal.Null, Lantarel.Common.General.MCFunctions.MCEnum.NoData), false);
						loadSuccessful = loadSuccessful && this.LoadMATSDHVIntoDPA_Json(oris, uspID, historyParam, theDPA);
						if (!loadSuccessful)
						{
							theDPA.SetAllValues(new TermiteDecimalMC(Lantarel.Common.General.TermiteDecimal.Null, Lantarel.Common.General.MCFunctions.MCEnum.NoData), false);
						}

						return theDPA;
					}

				case HistoryLoadableHourlyParameter.NOxRate_ValueAdjWithMC:
				case HistoryLoadableHourlyParameter.TTTT_CO2MassRate_ValueWithMC:
					{
						// NOx rate and the CO2 mass rate come from derived hourly records. The CO2
						// mass rate case turns on special handling of an Item MODC code inside
						// LoadDHVIntoDPA_Json.
						var theDPA = new DPANumeric<TermiteDecimalMC>("[BOD-0048]", beginDate, numQuarterHours, TimeInterval.OneHour, keyForDPA);
						theDPA.SetAllValues(new TermiteDecimalMC(Lantarel.Common.General.TermiteDecimal.Null, Lantarel.Common.General.MCFunctions.MCEnum.NoData), false);
						loadSuccessful = loadSuccessful && this.LoadDHVIntoDPA_Json(oris, uspID, historyParam, (IDPANumeric)theDPA);
						if (!loadSuccessful)
						{
							theDPA.SetAllValues(new TermiteDecimalMC(Lantarel.Common.General.TermiteDecimal.Null, Lantarel.Common.General.MCFunctions.MCEnum.NoData), false);
						}

						return theDPA;
					}

				case HistoryLoadableHourlyParameter.NOxRate_MID:
					{
						// This string series defaults to an empty string, unlike the other string
						// group, which uses null. Hours without an NOXR derived record therefore
						// read as empty.
						var theDPA = new DPA<string>("[BOD-0143]", beginDate, numQuarterHours, TimeInterval.OneHour, keyForDPA);
						theDPA.SetAllValues(string.Empty, false);
						loadSuccessful = loadSuccessful && this.LoadDHVIntoDPA_Json(oris, uspID, historyParam, theDPA);
						if (!loadSuccessful)
						{
							theDPA.SetAllValues(string.Empty, false);
						}

						return theDPA;
					}

				case HistoryLoadableHourlyParameter.CO2_ValueWithMC:
				case HistoryLoadableHourlyParameter.Moisture_ValueWithMC:
					{
						// Two passes write into the same series. Monitor values fill operating
						// hours first, then derived values overwrite any hour that has a matching
						// derived record, so the derived value wins where both exist. If the first
						// pass fails, the second is skipped and the defaults are restored.
						var theDPA = new DPANumeric<TermiteDecimalMC>("[BOD-0049]", beginDate, numQuarterHours, TimeInterval.OneHour, keyForDPA);
						theDPA.SetAllValues(new TermiteDecimalMC(Lantarel.Common.General.TermiteDecimal.Null, Lantarel.Common.General.MCFunctions.MCEnum.NoData), false);
						loadSuccessful = loadSuccessful && this.LoadMHVIntoDPA_Json(oris, uspID, historyParam, theDPA);
						if (!loadSuccessful)
						{
							theDPA.SetAllValues(new TermiteDecimalMC(Lantarel.Common.General.TermiteDecimal.Null, Lantarel.Common.General.MCFunctions.MCEnum.NoData), false);
							return theDPA;
						}

						loadSuccessful = loadSuccessful && this.LoadDHVIntoDPA_Json(oris, uspID, historyParam, (IDPANumeric)theDPA);
						if (!loadSuccessful)
						{
							theDPA.SetAllValues(new TermiteDecimalMC(Lantarel.Common.General.TermiteDecimal.Null, Lantarel.Common.General.MCFunctions.MCEnum.NoData), false);
						}

						return theDPA;
					}

				case HistoryLoadableHourlyParameter.Unit_OpTime:
				case HistoryLoadableHourlyParameter.Unit_HourLoad:
				case HistoryLoadableHourlyParameter.Unit_LoadRange:
				case HistoryLoadableHourlyParameter.Unit_CommonStackLoadRange:
					{
						// The default here is zero, so hours missing from the document read as
						// zero operating time, load or range. On failure the whole series becomes
						// Null instead, which lets a caller tell "no load" apart from "not
						// operating".
						var theDPA = new DPANumeric<TermiteDecimal>("[BOD-0044]", beginDate, numQuarterHours, TimeInterval.OneHour, keyForDPA);
						theDPA.SetAllValues((TermiteDecimal)decimal.Zero, false);
						loadSuccessful = loadSuccessful && this.LoadHODIntoDPA_Json(oris, uspID, historyParam, (IDPANumeric)theDPA);

						if (!loadSuccessful)
						{
							theDPA.SetAllValues(Lantarel.Common.General.TermiteDecimal.Null, false);
						}

						return theDPA;
					}

				case HistoryLoadableHourlyParameter.Unit_HIRate:
					{
						// Heat input rate comes from derived records and defaults to Null, not
						// zero. Hours without an HI derived record stay Null.
						var theDPA = new DPANumeric<TermiteDecimal>("[BOD-0114]", beginDate, numQuarterHours, TimeInterval.OneHour, keyForDPA);
						theDPA.SetAllValues(Lantarel.Common.General.TermiteDecimal.Null, false);
						loadSuccessful = loadSuccessful && this.LoadDHVIntoDPA_Json(oris, uspID, historyParam, (IDPANumeric)theDPA);

						if (!loadSuccessful)
						{
							theDPA.SetAllValues(Lantarel.Common.General.TermiteDecimal.Null, false);
						}

						return theDPA;
					}

				case HistoryLoadableHourlyParameter.Oil_MassRate:
				case HistoryLoadableHourlyParameter.Oil_MassRate_SOD:
				case HistoryLoadableHourlyParameter.Oil_MassRate_ValueWithMC:
				case HistoryLoadableHourlyParameter.Oil_VolumeRate:
				case HistoryLoadableHourlyParameter.Oil_VolumeRate_SOD:
				case HistoryLoadableHourlyParameter.Oil_VolumeRate_ValueWithMC:
				case HistoryLoadableHourlyParameter.Oil_UsageTime:
				case HistoryLoadableHourlyParameter.Gas_VolumeRate:
				case HistoryLoadableHourlyParameter.Gas_VolumeRate_SOD:
				case HistoryLoadableHourlyParameter.Gas_VolumeRate_ValueWithMC:
				case HistoryLoadableHourlyParameter.Gas_UsageTime:
					{
						// All fuel flow parameters read only the fuel flow records whose fuel code
						// matches gasoilFuelCode. For example, an oil code picks oil records and a
						// gas code picks gas records.
						var theDPA = new DPANumeric<TermiteDecimalMC>("[BOD-0051]", beginDate, numQuarterHours, TimeInterval.OneHour, keyForDPA);
						theDPA.SetAllValues(new TermiteDecimalMC(Lantarel.Common.General.TermiteDecimal.Null, Lantarel.Common.General.MCFunctions.MCEnum.NoData), false);
						loadSuccessful = loadSuccessful && this.LoadHFFDIntoDPA_Json(oris, uspID, historyParam, gasoilFuelCode, theDPA);
						if (!loadSuccessful)
						{
							theDPA.SetAllValues(new TermiteDecimalMC(Lantarel.Common.General.TermiteDecimal.Null, Lantarel.Common.General.MCFunctions.MCEnum.NoData), false);
						}

						return theDPA;
					}

				case HistoryLoadableHourlyParameter.Oil_HIRate:
				case HistoryLoadableHourlyParameter.Gas_HIRate:
					{
						var theDPA = new DPANumeric<TermiteDecimalMC>("[BOD-0053]", beginDate, numQuarterHours, TimeInterval.OneHour, keyForDPA);
						theDPA.SetAllValues(new TermiteDecimalMC(Lantarel.Common.General.TermiteDecimal.Null, Lantarel.Common.General.MCFunctions.MCEnum.NoData), false);
						// Heat input per fuel comes from parameter records nested under the
						// matching fuel flow record, one level deeper than the other fuel values.
						loadSuccessful = loadSuccessful && this.LoadHPFFDIntoDPA_Json(oris, uspID, historyParam, gasoilFuelCode, theDPA);
						if (!loadSuccessful)
						{
							theDPA.SetAllValues(new TermiteDecimalMC(Lantarel.Common.General.TermiteDecimal.Null, Lantarel.Common.General.MCFunctions.MCEnum.NoData), false);
						}

						return theDPA;
					}

				case HistoryLoadableHourlyParameter.NOx_Applicability:
				case HistoryLoadableHourlyParameter.SO2_Applicability:
					{
						// These two parameters are not read from the document. The code raises a
						// verbose info message and returns an all-null series covering the range.
						MessageRaising.RaiseMessage(SeverityLevel.Info, UserDisplayLevel.Verbose, "BOD-0045", "System will assume the unit did not operate in prior quarters. This will affect PMA (% availability) and any substituted data. A future version will include this capability.",
								$"Key={keyForDPA}", $"FirstDate={Conversions.ToString(beginDate)}", $"LastDate={Conversions.ToString(endDate)}");
						var theDPA = new DPA<string>("[BOD-0046]", beginDate, numQuarterHours, TimeInterval.OneHour, keyForDPA);
						theDPA.SetAllValues(null, false);
						return theDPA;
					}

				default:
					{
						break;
					}
			}

			// Parameters not handled above reach this point. The code raises a message and returns
			// an all-Null numeric series rather than null, so callers still receive a series of
			// the expected length.
			MessageRaising.RaiseMessage(SeverityLevel.Info, "BOD-0054", "Can't load historical data. PMA and substitute data may be incorrect.", $"Key={keyForDPA}", $"FirstDate={Conversions.ToString(beginDate)}", $"LastDate={Conversions.ToString(endDate)}");
			var theDPAA = new DPANumeric<TermiteDecimal>("[BOD-0055]", beginDate, numQuarterHours, TimeInterval.OneHour, keyForDPA);
			theDPAA.SetAllValues(Lantarel.Common.General.TermiteDecimal.Null, false);
			return theDPAA;
		}

		/// <summary>
		/// Writes one hourly operating field per record of the requested ID, at that record's date
		/// and hour. If several records share an hour, the later one overwrites the earlier.
		/// </summary>
		private bool LoadHODIntoDPA_Json(int oris, string uspID, HistoryLoadableHourlyParameter historyParam, IDPANumeric dpa)
		{
			foreach (var hod in this.JsonEmissionsData.HourlyOperatingData)
			{
				// Both sides are coalesced to an empty string, so a null uspID matches records
				// that carry no ID and vice versa.
				if ((hod.UnitStackPipeId_ ?? "") == (uspID ?? ""))
				{
					switch (historyParam)
					{
						case HistoryLoadableHourlyParameter.Unit_OpTime:
							{
								dpa.SetValue(hod.DateHour_, (TermiteDecimal)hod.OperatingTime);
								break;
							}

						case HistoryLoadableHourlyParameter.Unit_HourLoad:
							{
								// Nullable fields go through decimal? before the TermiteDecimal
								// conversion, while OperatingTime is converted directly.
								dpa.SetValue(hod.DateHour_, (TermiteDecimal)(decimal?)hod.HourLoad);
								break;
							}

						case HistoryLoadableHourlyParameter.Unit_LoadRange:
							{
								dpa.SetValue(hod.DateHour_, (TermiteDecimal)(decimal?)hod.LoadRange);
								break;
							}

						case HistoryLoadableHourlyParameter.Unit_CommonStackLoadRange:
							{
								dpa.SetValue(hod.DateHour_, (TermiteDecimal)(decimal?)hod.CommonStackLoadRange);
								break;
							}

						default:
							{
								// An unsupported parameter is detected only when a matching record
								// is reached. It fails on the first such record. If the document
								// has no record for the ID, the method returns true without any
								// message.
								MessageRaising.RaiseMessage(SeverityLevel.Info, UserDisplayLevel.Verbose, "BOD-0057", string.Format("Can't load HourlyOperating from official data document.", Array.Empty<object>()),
									$"Param={historyParam.ToString()}", $"Key={dpa.Key}", $"BeginDate={Conversions.ToString(dpa.BeginDate)}", $"EndDate={Conversions.ToString(dpa.EndDate)}");
								return false;
							}
					}
				}
			}

			return true;
		}

		/// <summary>
		/// Handles the string-valued hourly operating parameters. It uses the same ID matching and
		/// the same rule that a record is needed before an unsupported parameter is reported.
		/// </summary>
		private bool LoadHODIntoDPA_Json(int oris, string uspID, HistoryLoadableHourlyParameter historyParam, DPA<string> dpa)
		{
			foreach (var hod in this.JsonEmissionsData.HourlyOperatingData)
			{
				if ((hod.UnitStackPipeId_ ?? "") == (uspID ?? ""))
				{
					switch (historyParam)
					{
						case HistoryLoadableHourlyParameter.SO2lbhr_FormulaID:
							{
								foreach (var dhv in hod.DerivedHourlyValueData)
								{
									if (dhv.ParameterCode == DerivedHourlyParameterCodeType.SO2)
									{
										dpa.SetValue(hod.DateHour_, dhv.FormulaId_);
										// This break leaves only the inner loop over derived
										// records, so the first SO2 record's formula ID is kept.
										// The outer break then leaves the switch.
										break;
									}
								}

								break;
							}

						case HistoryLoadableHourlyParameter.Unit_FuelCode:
							{
								dpa.SetValue(hod.DateHour_, hod.FuelCode_);
								break;
							}

						case HistoryLoadableHourlyParameter.Unit_MATSOpCode:
							{
								// The Item value is written as an empty string. Any other flag is
								// written as its enum member name via ToString.
								if (hod.MatsStartupShutdownFlag == MATSStartupShutdownFlagType.Item)
								{
									dpa.SetValue(hod.DateHour_, "");
								}
								else
								{
									dpa.SetValue(hod.DateHour_, hod.MatsStartupShutdownFlag.ToString());
								}

								break;
							}

						default:
							{
								MessageRaising.RaiseMessage(SeverityLevel.Info, UserDisplayLevel.Verbose, "BOD-0100", string.Format("Can't load HourlyOperating from official data document.", Array.Empty<object>()),
									"Param=" + historyParam.ToString(), "Key=" + dpa.Key, "BeginDate=" + Conversions.ToString(dpa.BeginDate), "EndDate=" + Conversions.ToString(dpa.EndDate));
								return false;
							}
					}
				}
			}

			return true;
		}

		/// <summary>
		/// Converts the fuel code string once, then visits every fuel flow record of the requested
		/// ID with that code. When one hour has several such records, the last one's value stays in
		/// the series.
		/// </summary>
		private bool LoadHFFDIntoDPA_Json(int oris, string uspID, HistoryLoadableHourlyParameter historyParam, string fuelCode, IDPANumeric dpa)
		{
			var theFuelCode = FuelCodes.StringToHourlyFuelFlowFuelCodeType(fuelCode);
			foreach (var hod in this.JsonEmissionsData.HourlyOperatingData)
			{
				if ((hod.UnitStackPipeId_ ?? "") == (uspID ?? ""))
				{
					foreach (var hffd in hod.HourlyFuelFlowData)
					{
						if (hffd.FuelCode == theFuelCode)
						{
							switch (historyParam)
							{
								case HistoryLoadableHourlyParameter.Oil_MassRate:
									{
										dpa.SetValue(hod.DateHour_, (TermiteDecimal)hffd.MassFlowRate);
										break;
									}

								case HistoryLoadableHourlyParameter.Oil_MassRate_SOD:
									{
										// The source-of-data enum is stored as its underlying
										// integer, not its name. For example, a member whose value
										// is 2 is stored as 2.
										dpa.SetValue(hod.DateHour_, (TermiteDecimal)(decimal)(int)hffd.SourceOfDataMassCode);
										break;
									}

								case HistoryLoadableHourlyParameter.Oil_MassRate_ValueWithMC:
									{
										// The value is paired with a code derived from the mass
										// source code, then stored through IDPA, not the
										// IDPANumeric overload used for plain numbers. S gives
										// Good, M and C give Substituted, B defers to the
										// volumetric source code, and any other value gives Good.
										var tdmc = new TermiteDecimalMC(hffd.MassFlowRate);
										switch (hffd.SourceOfDataMassCode)
										{
											case SODMassCodeType.S:
												{
													tdmc.MC = Lantarel.Common.General.MCFunctions.MCEnum.Good;
													break;
												}

											case SODMassCodeType.M:
											case SODMassCodeType.C:
												{
													tdmc.MC = Lantarel.Common.General.MCFunctions.MCEnum.Substituted;
													break;
												}

											case SODMassCodeType.B:
												{
													// With mass code B, the volumetric code decides. For
													// example, B with volumetric M yields Substituted,
													// while B with volumetric S or B yields Good.
													switch (hffd.SourceOfDataVolumetricCode)
													{
														case SODVolumetricCodeType.S:
															{
																tdmc.MC = Lantarel.Common.General.MCFunctions.MCEnum.Good;
																break;
															}

														case SODVolumetricCodeType.M:
														case SODVolumetricCodeType.C:
															{
																tdmc.MC = Lantarel.Common.General.MCFunctions.MCEnum.Substituted;
																break;
															}

														case SODVolumetricCodeType.B:
															{
																tdmc.MC = Lantarel.Common.General.MCFunctions.MCEnum.Good;
																break;
															}

														default:
															{
																tdmc.MC = Lantarel.Common.General.MCFunctions.MCEnum.Good;
																break;
															}
													}

													break;
												}

											default:
												{
													tdmc.MC = Lantarel.Common.General.MCFunctions.MCEnum.Good;
													break;
												}
										}

										((IDPA)dpa).SetValue(hod.DateHour_, tdmc);
										break;
									}

								case HistoryLoadableHourlyParameter.Oil_VolumeRate:
								case HistoryLoadableHourlyParameter.Gas_VolumeRate:
									{
										// Oil and gas volume rates share this case because fuel
										// selection already happened through the fuel code filter
										// above.
										dpa.SetValue(hod.DateHour_, (TermiteDecimal)hffd.VolumetricFlowRate);
										break;
									}

								case HistoryLoadableHourlyParameter.Oil_VolumeRate_SOD:
								case HistoryLoadableHourlyParameter.Gas_VolumeRate_SOD:
									{
										dpa.SetValue(hod.DateHour_, (TermiteDecimal)(decimal)(int)hffd.SourceOfDataVolumetricCode);
										break;
									}

								case HistoryLoadableHourlyParameter.Oil_VolumeRate_ValueWithMC:
									{
										// Only the volumetric source code is consulted. S, B and
										// any unlisted value give Good, while M and C give
										// Substituted.
										var tdmc = new TermiteDecimalMC(hffd.VolumetricFlowRate);
										switch (hffd.SourceOfDataVolumetricCode)
										{
											case SODVolumetricCodeType.S:
												{
													tdmc.MC = Lantarel.Common.General.MCFunctions.MCEnum.Good;
													break;
												}

											case SODVolumetricCodeType.M:
											case SODVolumetricCodeType.C:
												{
													tdmc.MC = Lantarel.Common.General.MCFunctions.MCEnum.Substituted;
													break;
												}

											case SODVolumetricCodeType.B:
												{
													tdmc.MC = Lantarel.Common.General.MCFunctions.MCEnum.Good;
													break;
												}

											default:
												{
													tdmc.MC = Lantarel.Common.General.MCFunctions.MCEnum.Good;
													break;
												}
										}

										((IDPA)dpa).SetValue(hod.DateHour_, tdmc);
										break;
									}

								case HistoryLoadableHourlyParameter.Oil_UsageTime:
								case HistoryLoadableHourlyParameter.Gas_UsageTime:
									{
										// Usage time for either fuel is read from the same field
										// of the matching fuel flow record.
										dpa.SetValue(hod.DateHour_, (TermiteDecimal)hffd.FuelUsageTime);
										break;
									}

								case HistoryLoadableHourlyParameter.Gas_VolumeRate_ValueWithMC:
									{
										// The gas mapping is identical to the oil volumetric
										// mapping: M and C are substituted and every other code is
										// good.
										var tdmc = new TermiteDecimalMC(hffd.VolumetricFlowRate);
										switch (hffd.SourceOfDataVolumetricCode)
										{
											case SODVolumetricCodeType.S:
												{
													tdmc.MC = Lantarel.Common.General.MCFunctions.MCEnum.Good;
													break;
												}

											case SODVolumetricCodeType.M:
											case SODVolumetricCodeType.C:
												{
													tdmc.MC = Lantarel.Common.General.MCFunctions.MCEnum.Substituted;
													break;
												}

											case SODVolumetricCodeType.B:
												{
													tdmc.MC = Lantarel.Common.General.MCFunctions.MCEnum.Good;
													break;
												}

											default:
												{
													tdmc.MC = Lantarel.Common.General.MCFunctions.MCEnum.Good;
													break;
												}
										}

										((IDPA)dpa).SetValue(hod.DateHour_, tdmc);
										break;
									}

								default:
									{
										// Reached for any parameter in the fuel flow group without
										// its own case, but only once a matching fuel record
										// exists in a matching hour.
										MessageRaising.RaiseMessage(SeverityLevel.Info, UserDisplayLevel.Verbose, "BOD-0059", string.Format("Can't load HourlyFuelFlowData from official data file.", Array.Empty<object>()),
											$"Param={historyParam.ToString()}", $"Key={dpa.Key}", $"BeginDate={Conversions.ToString(dpa.BeginDate)}", $"EndDate={Conversions.ToString(dpa.EndDate)}");
										return false;
									}
							}
						}
					}
				}
			}

			return true;
		}

		/// <summary>
		/// Walks ID, then fuel code, then the nested parameter records, and writes the HI parameter
		/// value for the hour. If several HI records are present, the last one written remains.
		/// </summary>
		private bool LoadHPFFDIntoDPA_Json(int oris, string uspID, HistoryLoadableHourlyParameter historyParam, string fuelCode, IDPANumeric dpa)
		{
			var theFuelCode = FuelCodes.StringToHourlyFuelFlowFuelCodeType(fuelCode);
			foreach (var hod in this.JsonEmissionsData.HourlyOperatingData)
			{
				if ((hod.UnitStackPipeId_ ?? "") == (uspID ?? ""))
				{
					foreach (var hffd in hod.HourlyFuelFlowData)
					{
						if (hffd.FuelCode == theFuelCode)
						{
							foreach (HourlyParameterFuelFlow hpffd in hffd.HourlyParameterFuelFlowData)
							{
								// The parameter check sits inside the innermost loop. An
								// unsupported parameter therefore returns false only when at least
								// one nested parameter record is reached; otherwise the method
								// returns true.
								if (historyParam == HistoryLoadableHourlyParameter.Oil_HIRate || historyParam == HistoryLoadableHourlyParameter.Gas_HIRate)
								{
									if (hpffd.ParameterCode == HourlyParameterFuelFlowParameterCodeType.HI)
									{
										dpa.SetValue(hod.DateHour_, (TermiteDecimal)hpffd.ParameterValueForFuel);
									}
								}
								else
								{
									MessageRaising.RaiseMessage(SeverityLevel.Info, UserDisplayLevel.Verbose, "BOD-0060", string.Format("Can't load HourlyFuelFlowData from official data file.", Array.Empty<object>()),
										$"Param={historyParam.ToString()}", $"Key={dpa.Key}", $"BeginDate={Conversions.ToString(dpa.BeginDate)}", $"EndDate={Conversions.ToString(dpa.EndDate)}");
									return false;
								}
							}
						}
					}
				}
			}

			return true;
		}

		/// <summary>
		/// Maps the requested parameter to a monitor parameter code, and for oxygen also to a
		/// moisture basis. It then writes one value and code per operating hour of the ID.
		/// </summary>
		private bool LoadMHVIntoDPA_Json(int oris, string uspID, HistoryLoadableHourlyParameter historyParam, IDPANumeric dpa)
		{
			MonitorHourlyParameterCodeType theParamCode;
			// Item serves as the neutral basis. Only the two oxygen cases set a real basis and
			// turn the basis check on.
			MoistureBasisType wetOrDryBasis = MoistureBasisType.Item;
			bool moistureBasisMatters = false;
			switch (historyParam)
			{
				case HistoryLoadableHourlyParameter.CO2_ValueWithMC:
					{
						theParamCode = MonitorHourlyParameterCodeType.CO2C;
						break;
					}

				case HistoryLoadableHourlyParameter.Flow_ValueAdjWithMC:
				case HistoryLoadableHourlyParameter.Flow_ValueRawWithMC:
					{
						theParamCode = MonitorHourlyParameterCodeType.FLOW;
						break;
					}

				case HistoryLoadableHourlyParameter.Moisture_ValueWithMC:
					{
						theParamCode = MonitorHourlyParameterCodeType.H2O;
						break;
					}

				case HistoryLoadableHourlyParameter.NOxppm_ValueAdjWithMC:
				case HistoryLoadableHourlyParameter.NOxppm_ValueRawWithMC:
					{
						theParamCode = MonitorHourlyParameterCodeType.NOXC;
						break;
					}

				case HistoryLoadableHourlyParameter.O2Dry_ValueWithMC:
					{
						theParamCode = MonitorHourlyParameterCodeType.O2C;
						moistureBasisMatters = true;
						wetOrDryBasis = MoistureBasisType.Dry;
						break;
					}

				case HistoryLoadableHourlyParameter.O2Wet_ValueWithMC:
					{
						theParamCode = MonitorHourlyParameterCodeType.O2C;
						moistureBasisMatters = true;
						wetOrDryBasis = MoistureBasisType.Wet;
						break;
					}

				case HistoryLoadableHourlyParameter.SO2ppm_ValueAdjWithMC:
				case HistoryLoadableHourlyParameter.SO2ppm_ValueRawWithMC:
					{
						theParamCode = MonitorHourlyParameterCodeType.SO2C;
						break;
					}

				default:
					{
						MessageRaising.RaiseMessage(SeverityLevel.Info, UserDisplayLevel.Verbose, "BOD-0062", string.Format("Can't load MonitorHourlyValueData from official data file.", Array.Empty<object>()),
							$"Param={historyParam.ToString()}", $"Key={dpa.Key}", $"BeginDate={Conversions.ToString(dpa.BeginDate)}", $"EndDate={Conversions.ToString(dpa.EndDate)}");
						return false;
					}
			}

			foreach (var hod in this.JsonEmissionsData.HourlyOperatingData)
			{
				if ((hod.UnitStackPipeId_ ?? "") == (uspID ?? ""))
				{
					// Only hours with positive operating time are written. A null operating time
					// compares false and is skipped, so those slots keep the caller's default.
					if (hod.OperatingTime > 0M)
					{
						// The value and code are reset for each hour, so an operating hour with no
						// qualifying record is written as a null value with NullMCValue.
						var theHourlyValue = default(Nullable<decimal>);
						var theMCCode = Lantarel.Common.General.MCFunctions.MCEnum.NullMCValue;
						// The loop does not stop at a match, so when several records qualify, the
						// last one supplies both value and code.
						foreach (var mhv in hod.MonitorHourlyValueData)
						{
							if (mhv.ParameterCode == theParamCode)
							{
								// A record qualifies if the basis is irrelevant, matches, or is
								// Item. For example, for O2Dry a dry or Item record counts but a
								// wet one does not.
								if ((!moistureBasisMatters) || mhv.MoistureBasis == wetOrDryBasis || mhv.MoistureBasis == MoistureBasisType.Item)
								{
									theMCCode = Lantarel.Breeze.General.MODCFunctions.ConvertMODCToMC(mhv.ModcCode);

									// Determine which property of mhv we need.
									switch (historyParam)
									{
										case HistoryLoadableHourlyParameter.CO2_ValueWithMC:
										case HistoryLoadableHourlyParameter.O2Dry_ValueWithMC:
										case HistoryLoadableHourlyParameter.O2Wet_ValueWithMC:
										case HistoryLoadableHourlyParameter.Moisture_ValueWithMC:
											{
												theHourlyValue = mhv.UnadjustedHourlyValue;
												break;
											}

										case HistoryLoadableHourlyParameter.SO2ppm_ValueAdjWithMC:
										case HistoryLoadableHourlyParameter.NOxppm_ValueAdjWithMC:
										case HistoryLoadableHourlyParameter.Flow_ValueAdjWithMC:
											{
												theHourlyValue = mhv.AdjustedHourlyValue;
												break;
											}

										case HistoryLoadableHourlyParameter.SO2ppm_ValueRawWithMC:
										case HistoryLoadableHourlyParameter.NOxppm_ValueRawWithMC:
										case HistoryLoadableHourlyParameter.Flow_ValueRawWithMC:
											{
												// Raw parameters keep the unadjusted value but drop
												// any substituted code to NullMCValue, so a
												// substituted hour is marked as lacking a code while
												// its number is retained.
												theHourlyValue = mhv.UnadjustedHourlyValue;

												if (Lantarel.Common.General.MCFunctions.IsMonitorCodeSubstitutedData(theMCCode))
												{
													theMCCode = Lantarel.Common.General.MCFunctions.MCEnum.NullMCValue;
												}

												break;
											}

										default:
											{
												MessageRaising.RaiseMessage(SeverityLevel.Info, UserDisplayLevel.Verbose, "BOD-0063", string.Format("Can't load MonitorHourlyData from official data file.", Array.Empty<object>()),
													$"Param={historyParam.ToString()}", $"Key={dpa.Key}", $"BeginDate={Conversions.ToString(dpa.BeginDate)}", $"EndDate={Conversions.ToString(dpa.EndDate)}");
												return false;
											}
									}
								}
							}
						}

						// For SO2 only, an hour still without a code gets DAFUSE when it carries
						// an SO2R derived record. This also applies after a raw substituted code
						// was dropped above.
						if (theMCCode == Lantarel.Common.General.MCFunctions.MCEnum.NullMCValue)
						{
							if (historyParam == HistoryLoadableHourlyParameter.SO2ppm_ValueAdjWithMC || historyParam == HistoryLoadableHourlyParameter.SO2ppm_ValueRawWithMC)
							{
								foreach (var dhv in hod.DerivedHourlyValueData)
								{
									if (dhv.ParameterCode == DerivedHourlyParameterCodeType.SO2R)
									{
										theMCCode = Lantarel.Common.General.MCFunctions.MCEnum.DAFUSE;
									}
								}
							}
						}

						dpa.SetVMC(hod.DateHour_, new TermiteDecimalMC(theHourlyValue, theMCCode));
					}
				}
			}

			return true;
		}

		/// <summary>
		/// Collects the MODC code of the chosen monitor parameter for each operating hour of the
		/// ID. It uses the same basis rule as LoadMHVIntoDPA_Json.
		/// </summary>
		private bool LoadMHVMODCIntoDPA_Json(int oris, string uspID, HistoryLoadableHourlyParameter historyParam, IDPA dpa)
		{
			MonitorHourlyParameterCodeType theParamCode;
			MoistureBasisType wetOrDryBasis = MoistureBasisType.Item;
			bool moistureBasisMatters = false;
			switch (historyParam)
			{
				case HistoryLoadableHourlyParameter.SO2ppm_MODC:
					{
						theParamCode = MonitorHourlyParameterCodeType.SO2C;
						break;
					}

				case HistoryLoadableHourlyParameter.NOxppm_MODC:
					{
						theParamCode = MonitorHourlyParameterCodeType.NOXC;
						break;
					}

				case HistoryLoadableHourlyParameter.CO2_MODC:
					{
						theParamCode = MonitorHourlyParameterCodeType.CO2C;
						break;
					}

				case HistoryLoadableHourlyParameter.O2Dry_MODC:
					{
						theParamCode = MonitorHourlyParameterCodeType.O2C;
						moistureBasisMatters = true;
						wetOrDryBasis = MoistureBasisType.Dry;
						break;
					}

				case HistoryLoadableHourlyParameter.O2Wet_MODC:
					{
						theParamCode = MonitorHourlyParameterCodeType.O2C;
						moistureBasisMatters = true;
						wetOrDryBasis = MoistureBasisType.Wet;
						break;
					}

				default:
					{
						MessageRaising.RaiseMessage(SeverityLevel.Info, UserDisplayLevel.Verbose, "BOD-0122", string.Format("Can't load MonitorHourlyValueData from official data file.", Array.Empty<object>()),
							$"Param={historyParam.ToString()}", $"Key={dpa.Key}", $"BeginDate={Conversions.ToString(dpa.BeginDate)}", $"EndDate={Conversions.ToString(dpa.EndDate)}");
						return false;
					}
			}

			foreach (HourlyOperating hod in this.JsonEmissionsData.HourlyOperatingData)
			{
				if ((hod.UnitStackPipeId_ ?? "") == (uspID ?? ""))
				{
					if (hod.OperatingTime > 0M)
					{
						var theModcCode = default(Lantarel.Breeze.General.MODCFunctions.MODCEnum?);
						foreach (var mhv in hod.MonitorHourlyValueData)
						{
							if (mhv.ParameterCode == theParamCode)
							{
								if ((!moistureBasisMatters) || mhv.MoistureBasis == wetOrDryBasis || mhv.MoistureBasis == MoistureBasisType.Item)
								{
									// DAF and MISSUB records are skipped and leave the current
									// value unchanged. For example, an hour whose only matching
									// record is DAF is written as null. Among other codes, the
									// last matching record wins.
									switch (mhv.ModcCode)
									{
										case Lantarel.Breeze.General.MODCFunctions.MODCEnum.DAF:
										case Lantarel.Breeze.General.MODCFunctions.MODCEnum.MISSUB:
											{
												break;
											}

										default:
											{
												theModcCode = mhv.ModcCode;
												break;
											}
									}
								}
							}
						}

						dpa.SetValue(hod.DateHour_, theModcCode);
					}
				}
			}

			return true;
		}

		/// <summary>
		/// Maps the parameter to a derived parameter code and writes the adjusted value with its
		/// converted code. Every matching record of the ID is written, with no operating time
		/// filter, and a later record in the same hour overwrites an earlier one.
		/// </summary>
		private bool LoadDHVIntoDPA_Json(int oris, string uspID, HistoryLoadableHourlyParameter historyParam, IDPANumeric dpa)
		{
			DerivedHourlyParameterCodeType theParamCode;
			bool ignoreMOD = false;
			switch (historyParam)
			{
				case HistoryLoadableHourlyParameter.CO2_ValueWithMC:
					{
						theParamCode = DerivedHourlyParameterCodeType.CO2C;
						break;
					}

				case HistoryLoadableHourlyParameter.NOxRate_ValueAdjWithMC:
					{
						theParamCode = DerivedHourlyParameterCodeType.NOXR;
						break;
					}

				case HistoryLoadableHourlyParameter.TTTT_CO2MassRate_ValueWithMC:
					{
						theParamCode = DerivedHourlyParameterCodeType.CO2;
						ignoreMOD = true;
						break;
					}

				case HistoryLoadableHourlyParameter.Moisture_ValueWithMC:
					{
						theParamCode = DerivedHourlyParameterCodeType.H2O;
						break;
					}

				case HistoryLoadableHourlyParameter.Unit_HIRate:
					{
						theParamCode = DerivedHourlyParameterCodeType.HI;
						break;
					}

				default:
					{
						MessageRaising.RaiseMessage(SeverityLevel.Info, UserDisplayLevel.Verbose, "BOD-0065", string.Format("Can't load DerivedHourlyValueData from official data file.", Array.Empty<object>()),
							$"Param={historyParam.ToString()}", $"Key={dpa.Key}", $"BeginDate={Conversions.ToString(dpa.BeginDate)}", $"EndDate={Conversions.ToString(dpa.EndDate)}");
						return false;
					}
			}

			foreach (var hod in this.JsonEmissionsData.HourlyOperatingData)
			{
				if ((hod.UnitStackPipeId_ ?? "") == (uspID ?? ""))
				{
					foreach (var dhv in hod.DerivedHourlyValueData)
					{
						if (dhv.ParameterCode == theParamCode)
						{
							var theHourlyValue = dhv.AdjustedHourlyValue;
							var theMCCode = Lantarel.Breeze.General.MODCFunctions.ConvertMODCToMC(dhv.ModcCode);
							// For the CO2 mass rate only, an Item MODC is treated as Good. For
							// example, Item with value 12.5 becomes Good 12.5, while Item with no
							// value becomes Good and then NullMCValue below.
							if (ignoreMOD && dhv.ModcCode == MODCCodeType.Item)
							{
								theMCCode = Lantarel.Common.General.MCFunctions.MCEnum.Good;
							}

							// A good code without a value is treated as missing.
							if (Lantarel.Common.General.MCFunctions.IsMonitorCodeGood(theMCCode) && (!theHourlyValue.HasValue))
							{
								theMCCode = Lantarel.Common.General.MCFunctions.MCEnum.NullMCValue;
							}

							dpa.SetVMC(hod.DateHour_, new TermiteDecimalMC(theHourlyValue, theMCCode));
						}

					}
				}
			}

			return true;
		}

		/// <summary>
		/// Writes the monitoring system ID of each NOXR derived record into its hour. A null ID is
		/// written as null, replacing the empty-string default for that hour.
		/// </summary>
		private bool LoadDHVIntoDPA_Json(int oris, string uspID, HistoryLoadableHourlyParameter historyParam, DPA<string> dpa)
		{
			DerivedHourlyParameterCodeType theParamCode;
			switch (historyParam)
			{
				case HistoryLoadableHourlyParameter.NOxRate_MID:
					{
						theParamCode = DerivedHourlyParameterCodeType.NOXR;
						break;
					}

				default:
					{
						MessageRaising.RaiseMessage(SeverityLevel.Info, UserDisplayLevel.Verbose, "BOD-0145", string.Format("Can't load DerivedHourlyValueData from official data file.", Array.Empty<object>()),
							"Param=" + historyParam.ToString(), "Key=" + dpa.Key, "BeginDate=" + Conversions.ToString(dpa.BeginDate), "EndDate=" + Conversions.ToString(dpa.EndDate));
						return false;
					}
			}

			foreach (var hod in this.JsonEmissionsData.HourlyOperatingData)
			{
				if ((hod.UnitStackPipeId_ ?? "") == (uspID ?? ""))
				{
					foreach (var dhv in hod.DerivedHourlyValueData)
					{
						if (dhv.ParameterCode == theParamCode)
						{
							string theMsId = dhv.MonitoringSystemId;
							dpa.SetValue(hod.DateHour_, theMsId);
						}
					}
				}
			}

			return true;
		}

		/// <summary>
		/// Writes one value per hourly record of the ID, whether or not the unit operated. A record
		/// without the requested MATS parameter is written as a null value with NullMCValue, which
		/// replaces the NoData default.
		/// </summary>
		private bool LoadMATSDHVIntoDPA_Json(int oris, string uspID, HistoryLoadableHourlyParameter historyParam, IDPANumeric dpa)
		{
			MATSDerivedHourlyParameterCodeType theParamCode;
			switch (historyParam)
			{
				case HistoryLoadableHourlyParameter.SO2MATSlbMW_ValueRawWithMC:
					{
						theParamCode = MATSDerivedHourlyParameterCodeType.SO2RE;
						break;
					}

				case HistoryLoadableHourlyParameter.SO2MATSlbmmBtu_ValueRawWithMC:
					{
						theParamCode = MATSDerivedHourlyParameterCodeType.SO2RH;
						break;
					}

				default:
					{
						MessageRaising.RaiseMessage(SeverityLevel.Info, "BOD-0138", string.Format("Can't load MATSDerivedHourlyValue data from official data file.", Array.Empty<object>()),
							$"Param={historyParam.ToString()}", $"Key={dpa.Key}", $"BeginDate={Conversions.ToString(dpa.BeginDate)}", $"EndDate={Conversions.ToString(dpa.EndDate)}");
						return false;
					}
			}

			foreach (HourlyOperating hod in this.JsonEmissionsData.HourlyOperatingData)
			{
				if ((hod.UnitStackPipeId_ ?? "") == (uspID ?? ""))
				{
					// Both value and code are reset per hour, so an hour never inherits a previous
					// hour's MATS result.
					var theHourlyValue = default(Nullable<decimal>);
					var theMCCode = Lantarel.Common.General.MCFunctions.MCEnum.NullMCValue;
					foreach (var mdhv in hod.MatsDerivedHourlyValueData)
					{
						if (mdhv.ParameterCode == theParamCode)
						{
							decimal theValue;
							// The JSON value is text and is parsed with the current culture's
							// number format. A null or unparsable string leaves the value null
							// while the code below is still taken.
							if (decimal.TryParse(mdhv.UnadjustedHourlyValue, out theValue))
							{
								theHourlyValue = theValue;
							}

							theMCCode = Lantarel.Breeze.General.MODCFunctions.ConvertMODCToMC(mdhv.ModcCode);
							// Only the first record with the requested code is used.
							break;
						}
					}

					dpa.SetVMC(hod.DateHour_, new TermiteDecimalMC(theHourlyValue, theMCCode));
				}
			}

			return true;
		}

		/// <summary>
		/// Builds a new dictionary of summary objects, one per summary record of the ID, holding
		/// the year-to-date and ozone season totals.
		/// </summary>
		private IDictionary<string, HistorySummaryData> GetSummaryData_Json(int oris, string uspID)
		{
			if (_JsonEmissions is null)
			{
				return null;
			}

			var returnDict = new Dictionary<string, HistorySummaryData>();
			foreach (var svdRecord in this.JsonEmissionsData.SummaryValueData)
			{
				if ((svdRecord.UnitStackPipeId_ ?? "") == (uspID ?? ""))
				{
					// The key combines the given ORIS and ID, the document's quarter start date
					// and the parameter code. If two records produce the same key, Dictionary.Add
					// throws ArgumentException.
					var key = HistorySummaryData.AssembleKey(oris, uspID, this.JsonEmissionsData.FirstDateInQuarter_(), svdRecord.ParameterCode);
					var sumObj = new HistorySummaryData(key, svdRecord.ParameterCode);
					sumObj.AnnualTotal = svdRecord.YearToDateTotal;
					sumObj.OzoneSeasonTotal = svdRecord.OzoneSeasonToDateTotal;
					returnDict.Add(key, sumObj);
				}
			}

			return returnDict;
		}

		/// <summary>
		/// Returns the first fourth-quarter entry of the first summary record whose ID matches, or
		/// null if there is no JSON data or no match.
		/// </summary>
		private Nsps4TFourthQuarter GetTTTTQ4Data_Json(int oris, string uspID)
		{
			if (_JsonEmissions is null)
			{
				// No data to load.
				return null;
			}
			foreach (var ts in this.JsonEmissionsData.Nsps4TSummaryData)
			{
				if ((ts.UnitStackPipeId_ ?? "") == (uspID ?? ""))
				{
					// The first matching summary record wins, and only its first fourth-quarter
					// entry is returned. An empty entry list gives null.
					return ts.Nsps4TFourthQuarterData.FirstOrDefault();
				}
			}

			return null;
		}

		/// <summary>
		/// Set only by Parse for documents starting with '&lt;'. It is null for JSON documents or a
		/// failed XML read, and the XML loaders read it through XmlEmissionsData.
		/// </summary>
		private Lantarel.Breeze.XmlEmissions.Emissions _XmlEmissions;

		private Lantarel.Breeze.XmlEmissions.Emissions XmlEmissionsData
		{
			get
			{
				return _XmlEmissions;
			}

			set
			{
				_XmlEmissions = value;
			}
		}
		/// <summary>
		/// Delegates reading to the XML EmissionsWrapper. It exposes RawEmissions on success and
		/// null on failure, and like the JSON loader it is static.
		/// </summary>
		private static bool LoadDataFromXmlDoc(string docName, string docContent, out Lantarel.Breeze.XmlEmissions.Emissions theData, bool raiseErrorMsgs = true)
		{
			var emWrapper = new Lantarel.Breeze.XmlEmissions.EmissionsWrapper();
			bool loadSuccessful = emWrapper.ReadFromDoc(docName, docContent, raiseErrorMsgs);
			if (loadSuccessful)
			{
				theData = emWrapper.RawEmissions;
			}
			else
				{
				theData = null;
			}

			return loadSuccessful;
		}

		/// <summary>
		/// Mirrors GetHourlyData_Json group for group, with the same labels, defaults and
		/// restore-on-failure steps. Only the loaders differ, reading the XML schema types.
		/// </summary>
		private IDPA GetHourlyData_XML(int oris, string uspID, DateTime beginDate, DateTime endDate, string keyForDPA, bool useMCs, HistoryLoadableHourlyParameter historyParam, string gasoilFuelCode = null)
		{
			bool loadSuccessful = true;
			if (this.XmlEmissionsData is null)
			{
				// No data to load.
				return null;
			}

			// The same whole-hour count plus one as the JSON path, so both paths return series of
			// equal length for the same range.
			int numQuarterHours = (int)DateAndTime.DateDiff(DateInterval.Hour, beginDate, endDate, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, Microsoft.VisualBasic.FirstWeekOfYear.Jan1) + 1;
			switch (historyParam)
			{
				case HistoryLoadableHourlyParameter.SO2ppm_ValueAdjWithMC:
				case HistoryLoadableHourlyParameter.SO2ppm_ValueRawWithMC:
				case HistoryLoadableHourlyParameter.NOxppm_ValueAdjWithMC:
				case HistoryLoadableHourlyParameter.NOxppm_ValueRawWithMC:
				case HistoryLoadableHourlyParameter.O2Dry_ValueWithMC:
				case HistoryLoadableHourlyParameter.O2Wet_ValueWithMC:
				case HistoryLoadableHourlyParameter.Flow_ValueAdjWithMC:
				case HistoryLoadableHourlyParameter.Flow_ValueRawWithMC:
					{
						var theDPA = new DPANumeric<TermiteDecimalMC>("[BOD-0047]", beginDate, numQuarterHours, TimeInterval.OneHour, keyForDPA);
						theDPA.SetAllValues(new TermiteDecimalMC(Lantarel.Common.General.TermiteDecimal.Null, Lantarel.Common.General.MCFunctions.MCEnum.NoData), false);
						loadSuccessful = loadSuccessful && this.LoadMHVIntoDPA_Xml(oris, uspID, historyParam, theDPA);
						if (!loadSuccessful)
						{
							theDPA.SetAllValues(new TermiteDecimalMC(Lantarel.Common.General.TermiteDecimal.Null, Lantarel.Common.General.MCFunctions.MCEnum.NoData), false);
						}

						return theDPA;
					}

				case HistoryLoadableHourlyParameter.SO2ppm_MODC:
				case HistoryLoadableHourlyParameter.NOxppm_MODC:
				case HistoryLoadableHourlyParameter.CO2_MODC:
				case HistoryLoadableHourlyParameter.O2Dry_MODC:
				case HistoryLoadableHourlyParameter.O2Wet_MODC:
					{
						var theDPA = new DPA<Lantarel.Breeze.General.MODCFunctions.MODCEnum?>("[BOD-0120]", beginDate, numQuarterHours, TimeInterval.OneHour, keyForDPA);
						theDPA.SetAllValues(default(Lantarel.Breeze.General.MODCFunctions.MODCEnum?), false);
						loadSuccessful = loadSuccessful && this.LoadMHVMODCIntoDPA_Xml(oris, uspID, historyParam, theDPA);
						if (!loadSuccessful)
						{
							theDPA.SetAllValues(default(Lantarel.Breeze.General.MODCFunctions.MODCEnum?), false);
						}

						return theDPA;
					}

				case HistoryLoadableHourlyParameter.SO2lbhr_FormulaID:
				case HistoryLoadableHourlyParameter.Unit_FuelCode:
				case HistoryLoadableHourlyParameter.Unit_MATSOpCode:
					{
						var theDPA = new DPA<string>("[BOD-0043]", beginDate, numQuarterHours, TimeInterval.OneHour, keyForDPA);
						theDPA.SetAllValues(null, false);
						loadSuccessful = loadSuccessful && this.LoadHODIntoDPA_Xml(oris, uspID, historyParam, theDPA);
						if (!loadSuccessful)
						{
							theDPA.SetAllValues(null, false);
						}

						return theDPA;
					}

				case HistoryLoadableHourlyParameter.SO2MATSlbmmBtu_ValueRawWithMC:
				case HistoryLoadableHourlyParameter.SO2MATSlbMW_ValueRawWithMC:
					{
						var theDPA = new DPANumeric<TermiteDecimalMC>("[BOD-0137]", beginDate, numQuarterHours, TimeInterval.OneHour, keyForDPA);
						theDPA.SetAllValues(new TermiteDecimalMC(Lantarel.Common.General.TermiteDecimal.Null, Lantarel.Common.General.MCFunctions.MCEnum.NoData), false);
						loadSuccessful = loadSuccessful && this.LoadMATSDHVIntoDPA_Xml(oris, uspID, historyParam, theDPA);
						if (!loadSuccessful)
						{
							theDPA.SetAllValues(new TermiteDecimalMC(Lantarel.Common.General.TermiteDecimal.Null, Lantarel.Common.General.MCFunctions.MCEnum.NoData), false);
						}

						return theDPA;
					}

				case HistoryLoadableHourlyParameter.NOxRate_ValueAdjWithMC:
				case HistoryLoadableHourlyParameter.TTTT_CO2MassRate_ValueWithMC:
					{
						var theDPA = new DPANumeric<TermiteDecimalMC>("[BOD-0048]", beginDate, numQuarterHours, TimeInterval.OneHour, keyForDPA);
						theDPA.SetAllValues(new TermiteDecimalMC(Lantarel.Common.General.TermiteDecimal.Null, Lantarel.Common.General.MCFunctions.MCEnum.NoData), false);
						loadSuccessful = loadSuccessful && this.LoadDHVIntoDPA_Xml(oris, uspID, historyParam, (IDPANumeric)theDPA);
						if (!loadSuccessful)
						{
							theDPA.SetAllValues(new TermiteDecimalMC(Lantarel.Common.General.TermiteDecimal.Null, Lantarel.Common.General.MCFunctions.MCEnum.NoData), false);
						}

						return theDPA;
					}

				case HistoryLoadableHourlyParameter.NOxRate_MID:
					{
						var theDPA = new DPA<string>("[BOD-0143]", beginDate, numQuarterHours, TimeInterval.OneHour, keyForDPA);
						theDPA.SetAllValues(string.Empty, false);
						loadSuccessful = loadSuccessful && this.LoadDHVIntoDPA_Xml(oris, uspID, historyParam, theDPA);
						if (!loadSuccessful)
						{
							theDPA.SetAllValues(string.Empty, false);
						}

						return theDPA;
					}

				case HistoryLoadableHourlyParameter.CO2_ValueWithMC:
				case HistoryLoadableHourlyParameter.Moisture_ValueWithMC:
					{
						var theDPA = new DPANumeric<TermiteDecimalMC>("[BOD-0049]", beginDate, numQuarterHours, TimeInterval.OneHour, keyForDPA);
						theDPA.SetAllValues(new TermiteDecimalMC(Lantarel.Common.General.TermiteDecimal.Null, Lantarel.Common.General.MCFunctions.MCEnum.NoData), false);
						loadSuccessful = loadSuccessful && this.LoadMHVIntoDPA_Xml(oris, uspID, historyParam, theDPA);
						if (!loadSuccessful)
						{
							theDPA.SetAllValues(new TermiteDecimalMC(Lantarel.Common.General.TermiteDecimal.Null, Lantarel.Common.General.MCFunctions.MCEnum.NoData), false);
							return theDPA;
						}

						// As in the JSON path, derived values overwrite monitor values for the
						// same hour, and the second pass runs only after the first succeeded.
						loadSuccessful = loadSuccessful && this.LoadDHVIntoDPA_Xml(oris, uspID, historyParam, (IDPANumeric)theDPA);
						if (!loadSuccessful)
						{
							theDPA.SetAllValues(new TermiteDecimalMC(Lantarel.Common.General.TermiteDecimal.Null, Lantarel.Common.General.MCFunctions.MCEnum.NoData), false);
						}

						return theDPA;
					}

				case HistoryLoadableHourlyParameter.Unit_OpTime:
				case HistoryLoadableHourlyParameter.Unit_HourLoad:
				case HistoryLoadableHourlyParameter.Unit_LoadRange:
				case HistoryLoadableHourlyParameter.Unit_CommonStackLoadRange:
					{
						var theDPA = new DPANumeric<TermiteDecimal>("[BOD-0044]", beginDate, numQuarterHours, TimeInterval.OneHour, keyForDPA);
						theDPA.SetAllValues((TermiteDecimal)decimal.Zero, false);
						loadSuccessful = loadSuccessful && this.LoadHODIntoDPA_Xml(oris, uspID, historyParam, (IDPANumeric)theDPA);
						if (!loadSuccessful)
						{
							theDPA.SetAllValues(Lantarel.Common.General.TermiteDecimal.Null, false);
						}

						return theDPA;
					}

				case HistoryLoadableHourlyParameter.Unit_HIRate:
					{
						var theDPA = new DPANumeric<TermiteDecimal>("[BOD-0114]", beginDate, numQuarterHours, TimeInterval.OneHour, keyForDPA);
						theDPA.SetAllValues(Lantarel.Common.General.TermiteDecimal.Null, false);
						loadSuccessful = loadSuccessful && this.LoadDHVIntoDPA_Xml(oris, uspID, historyParam, (IDPANumeric)theDPA);
						if (!loadSuccessful)
						{
							theDPA.SetAllValues(Lantarel.Common.General.TermiteDecimal.Null, false);
						}

						return theDPA;
					}

				case HistoryLoadableHourlyParameter.Oil_MassRate:
				case HistoryLoadableHourlyParameter.Oil_MassRate_SOD:
				case HistoryLoadableHourlyParameter.Oil_MassRate_ValueWithMC:
				case HistoryLoadableHourlyParameter.Oil_VolumeRate:
				case HistoryLoadableHourlyParameter.Oil_VolumeRate_SOD:
				case HistoryLoadableHourlyParameter.Oil_VolumeRate_ValueWithMC:
				case HistoryLoadableHourlyParameter.Oil_UsageTime:
				case HistoryLoadableHourlyParameter.Gas_VolumeRate:
				case HistoryLoadableHourlyParameter.Gas_VolumeRate_SOD:
				case HistoryLoadableHourlyParameter.Gas_VolumeRate_ValueWithMC:
				case HistoryLoadableHourlyParameter.Gas_UsageTime:
					{
						var theDPA = new DPANumeric<TermiteDecimalMC>("[BOD-0051]", beginDate, numQuarterHours, TimeInterval.OneHour, keyForDPA);
						theDPA.SetAllValues(new TermiteDecimalMC(Lantarel.Common.General.TermiteDecimal.Null, Lantarel.Common.General.MCFunctions.MCEnum.NoData), false);
						loadSuccessful = loadSuccessful && this.LoadHFFDIntoDPA_Xml(oris, uspID, historyParam, gasoilFuelCode, theDPA);
						if (!loadSuccessful)
						{
							theDPA.SetAllValues(new TermiteDecimalMC(Lantarel.Common.General.TermiteDecimal.Null, Lantarel.Common.General.MCFunctions.MCEnum.NoData), false);
						}

						return theDPA;
					}

				case HistoryLoadableHourlyParameter.Oil_HIRate:
				case HistoryLoadableHourlyParameter.Gas_HIRate:
					{
						var theDPA = new DPANumeric<TermiteDecimalMC>("[BOD-0053]", beginDate, numQuarterHours, TimeInterval.OneHour, keyForDPA);
						theDPA.SetAllValues(new TermiteDecimalMC(Lantarel.Common.General.TermiteDecimal.Null, Lantarel.Common.General.MCFunctions.MCEnum.NoData), false);
						loadSuccessful = loadSuccessful && this.LoadHPFFDIntoDPA_Xml(oris, uspID, historyParam, gasoilFuelCode, theDPA);
						if (!loadSuccessful)
						{
							theDPA.SetAllValues(new TermiteDecimalMC(Lantarel.Common.General.TermiteDecimal.Null, Lantarel.Common.General.MCFunctions.MCEnum.NoData), false);
						}

						return theDPA;
					}

				case HistoryLoadableHourlyParameter.NOx_Applicability:
				case HistoryLoadableHourlyParameter.SO2_Applicability:
					{
						MessageRaising.RaiseMessage(SeverityLevel.Info, UserDisplayLevel.Verbose, "BOD-0045", "System will assume the unit did not operate in prior quarters. This will affect PMA (% availability) and any substituted data. A future version will include this capability.",
								$"Key={keyForDPA}", $"FirstDate={Conversions.ToString(beginDate)}", $"LastDate={Conversions.ToString(endDate)}");
						var theDPA = new DPA<string>("[BOD-0046]", beginDate, numQuarterHours, TimeInterval.OneHour, keyForDPA);
						theDPA.SetAllValues(null, false);
						return theDPA;
					}

				default:
					{
						break;
					}
			}

			MessageRaising.RaiseMessage(SeverityLevel.Info, "BOD-0054", "Can't load historical data. PMA and substitute data may be incorrect.", $"Key={keyForDPA}", $"FirstDate={Conversions.ToString(beginDate)}", $"LastDate={Conversions.ToString(endDate)}");
			var theDPAA = new DPANumeric<TermiteDecimal>("[BOD-0055]", beginDate, numQuarterHours, TimeInterval.OneHour, keyForDPA);
			theDPAA.SetAllValues(Lantarel.Common.General.TermiteDecimal.Null, false);
			return theDPAA;
		}

		/// <summary>
		/// Reads the underscore-suffixed XML properties, which go straight to TermiteDecimal
		/// without an intermediate decimal? cast.
		/// </summary>
		private bool LoadHODIntoDPA_Xml(int oris, string uspID, HistoryLoadableHourlyParameter historyParam, IDPANumeric dpa)
		{
			foreach (var hod in this.XmlEmissionsData.HourlyOperatingData)
			{
				if ((hod.UnitStackPipeID_ ?? "") == (uspID ?? ""))
				{
					switch (historyParam)
					{
						case HistoryLoadableHourlyParameter.Unit_OpTime:
							{
								dpa.SetValue(hod.DateHour_, (TermiteDecimal)hod.OperatingTime_);
								break;
							}

						case HistoryLoadableHourlyParameter.Unit_HourLoad:
							{
								dpa.SetValue(hod.DateHour_, (TermiteDecimal)hod.HourLoad_);
								break;
							}

						case HistoryLoadableHourlyParameter.Unit_LoadRange:
							{
								dpa.SetValue(hod.DateHour_, (TermiteDecimal)hod.LoadRange_);
								break;
							}

						case HistoryLoadableHourlyParameter.Unit_CommonStackLoadRange:
							{
								dpa.SetValue(hod.DateHour_, (TermiteDecimal)hod.CommonStackLoadRange_);
								break;
							}

						default:
							{
								MessageRaising.RaiseMessage(SeverityLevel.Info, UserDisplayLevel.Verbose, "BOD-0057", string.Format("Can't load HourlyOperatingData from official data document.", Array.Empty<object>()),
									$"Param={historyParam.ToString()}", $"Key={dpa.Key}", $"BeginDate={Conversions.ToString(dpa.BeginDate)}", $"EndDate={Conversions.ToString(dpa.EndDate)}");
								return false;
							}
					}
				}
			}

			return true;
		}

		/// <summary>
		/// The XML counterpart for formula ID, fuel code and MATS flag. The inner break again keeps
		/// only the first SO2 derived record's formula ID.
		/// </summary>
		private bool LoadHODIntoDPA_Xml(int oris, string uspID, HistoryLoadableHourlyParameter historyParam, DPA<string> dpa)
		{
			foreach (var hod in this.XmlEmissionsData.HourlyOperatingData)
			{
				if ((hod.UnitStackPipeID_ ?? "") == (uspID ?? ""))
				{
					switch (historyParam)
					{
						case HistoryLoadableHourlyParameter.SO2lbhr_FormulaID:
							{
								foreach (var dhv in hod.DerivedHourlyValueData)
								{
									if (dhv.ParameterCode == Lantarel.Breeze.XmlEmissions.DerivedHourlyParameterCodeType.SO2)
									{
										dpa.SetValue(hod.DateHour_, dhv.FormulaID_);
										break;
									}
								}

								break;
							}

						case HistoryLoadableHourlyParameter.Unit_FuelCode:
							{
								dpa.SetValue(hod.DateHour_, hod.FuelCode_);
								break;
							}

						case HistoryLoadableHourlyParameter.Unit_MATSOpCode:
							{
								if (hod.MATSStartupShutdownFlag == Lantarel.Breeze.XmlEmissions.MATSStartupShutdownFlagType.Item)
								{
									dpa.SetValue(hod.DateHour_, "");
								}
								else
								{
									dpa.SetValue(hod.DateHour_, hod.MATSStartupShutdownFlag.ToString());
								}

								break;
							}

						default:
							{
								MessageRaising.RaiseMessage(SeverityLevel.Info, UserDisplayLevel.Verbose, "BOD-0100", string.Format("Can't load HourlyOperatingData from official data document.", Array.Empty<object>()),
									"Param=" + historyParam.ToString(), "Key=" + dpa.Key, "BeginDate=" + Conversions.ToString(dpa.BeginDate), "EndDate=" + Conversions.ToString(dpa.EndDate));
								return false;
							}
					}
				}
			}

			return true;
		}

		private bool LoadHFFDIntoDPA_Xml(int oris, string uspID, HistoryLoadableHourlyParameter historyParam, string fuelCode, IDPANumeric dpa)
		{
			// Uses the XML namespace's FuelCodes helper, because the XML fuel code enum is a
			// different type from the JSON one.
			var theFuelCode = Lantarel.Breeze.XmlEmissions.FuelCodes.StringToHourlyFuelFlowFuelCodeType(fuelCode);
			foreach (var hod in this.XmlEmissionsData.HourlyOperatingData)
			{
				if ((hod.UnitStackPipeID_ ?? "") == (uspID ?? ""))
				{
					foreach (var hffd in hod.HourlyFuelFlowData)
					{
						if (hffd.FuelCode == theFuelCode)
						{
							switch (historyParam)
							{
								case HistoryLoadableHourlyParameter.Oil_MassRate:
									{
										dpa.SetValue(hod.DateHour_, (TermiteDecimal)hffd.MassFlowRate_);
										break;
									}

								case HistoryLoadableHourlyParameter.Oil_MassRate_SOD:
									{
										dpa.SetValue(hod.DateHour_, (TermiteDecimal)(decimal)(int)hffd.SourceOfDataMassCode);
										break;
									}

								case HistoryLoadableHourlyParameter.Oil_MassRate_ValueWithMC:
									{
										// Uses the same source-code mapping as the JSON mass case:
										// S is Good, M and C are Substituted, and B defers to the
										// volumetric code.
										var tdmc = new TermiteDecimalMC(hffd.MassFlowRate_);
										switch (hffd.SourceOfDataMassCode)
										{
											case Lantarel.Breeze.XmlEmissions.SODMassCodeType.S:
												{
													tdmc.MC = Lantarel.Common.General.MCFunctions.MCEnum.Good;
													break;
												}

											case Lantarel.Breeze.XmlEmissions.SODMassCodeType.M:
											case Lantarel.Breeze.XmlEmissions.SODMassCodeType.C:
												{
													tdmc.MC = Lantarel.Common.General.MCFunctions.MCEnum.Substituted;
													break;
												}

											case Lantarel.Breeze.XmlEmissions.SODMassCodeType.B:
												{
													switch (hffd.SourceOfDataVolumetricCode)
													{
														case Lantarel.Breeze.XmlEmissions.SODVolumetricCodeType.S:
															{
																tdmc.MC = Lantarel.Common.General.MCFunctions.MCEnum.Good;
																break;
															}

														case Lantarel.Breeze.XmlEmissions.SODVolumetricCodeType.M:
														case Lantarel.Breeze.XmlEmissions.SODVolumetricCodeType.C:
															{
																tdmc.MC = Lantarel.Common.General.MCFunctions.MCEnum.Substituted;
																break;
															}

														case Lantarel.Breeze.XmlEmissions.SODVolumetricCodeType.B:
															{
																tdmc.MC = Lantarel.Common.General.MCFunctions.MCEnum.Good;
																break;
															}

														default:
															{
																tdmc.MC = Lantarel.Common.General.MCFunctions.MCEnum.Good;
																break;
															}
													}

													break;
												}

											default:
												{
													tdmc.MC = Lantarel.Common.General.MCFunctions.MCEnum.Good;
													break;
												}
										}

										((IDPA)dpa).SetValue(hod.DateHour_, tdmc);
										break;
									}

								case HistoryLoadableHourlyParameter.Oil_VolumeRate:
								case HistoryLoadableHourlyParameter.Gas_VolumeRate:
									{
										dpa.SetValue(hod.DateHour_, (TermiteDecimal)hffd.VolumetricFlowRate_);
										break;
									}

								case HistoryLoadableHourlyParameter.Oil_VolumeRate_SOD:
								case HistoryLoadableHourlyParameter.Gas_VolumeRate_SOD:
									{
										dpa.SetValue(hod.DateHour_, (TermiteDecimal)(decimal)(int)hffd.SourceOfDataVolumetricCode);
										break;
									}

								case HistoryLoadableHourlyParameter.Oil_VolumeRate_ValueWithMC:
									{
										var tdmc = new TermiteDecimalMC(hffd.VolumetricFlowRate_);
										switch (hffd.SourceOfDataVolumetricCode)
										{
											case Lantarel.Breeze.XmlEmissions.SODVolumetricCodeType.S:
												{
													tdmc.MC = Lantarel.Common.General.MCFunctions.MCEnum.Good;
													break;
												}

											case Lantarel.Breeze.XmlEmissions.SODVolumetricCodeType.M:
											case Lantarel.Breeze.XmlEmissions.SODVolumetricCodeType.C:
												{
													tdmc.MC = Lantarel.Common.General.MCFunctions.MCEnum.Substituted;
													break;
												}

											case Lantarel.Breeze.XmlEmissions.SODVolumetricCodeType.B:
												{
													tdmc.MC = Lantarel.Common.General.MCFunctions.MCEnum.Good;
													break;
												}

											default:
												{
													tdmc.MC = Lantarel.Common.General.MCFunctions.MCEnum.Good;
													break;
												}
										}

										((IDPA)dpa).SetValue(hod.DateHour_, tdmc);
										break;
									}

								case HistoryLoadableHourlyParameter.Oil_UsageTime:
								case HistoryLoadableHourlyParameter.Gas_UsageTime:
									{
										dpa.SetValue(hod.DateHour_, (TermiteDecimal)hffd.FuelUsageTime_);
										break;
									}

								case HistoryLoadableHourlyParameter.Gas_VolumeRate_ValueWithMC:
									{
										var tdmc = new TermiteDecimalMC(hffd.VolumetricFlowRate_);
										switch (hffd.SourceOfDataVolumetricCode)
										{
											case Lantarel.Breeze.XmlEmissions.SODVolumetricCodeType.S:
												{
													tdmc.MC = Lantarel.Common.General.MCFunctions.MCEnum.Good;
													break;
												}

											case Lantarel.Breeze.XmlEmissions.SODVolumetricCodeType.M:
											case Lantarel.Breeze.XmlEmissions.SODVolumetricCodeType.C:
												{
													tdmc.MC = Lantarel.Common.General.MCFunctions.MCEnum.Substituted;
													break;
												}

											case Lantarel.Breeze.XmlEmissions.SODVolumetricCodeType.B:
												{
													tdmc.MC = Lantarel.Common.General.MCFunctions.MCEnum.Good;
													break;
												}

											default:
												{
													tdmc.MC = Lantarel.Common.General.MCFunctions.MCEnum.Good;
													break;
												}
										}

										((IDPA)dpa).SetValue(hod.DateHour_, tdmc);
										break;
									}

								default:
									{
										MessageRaising.RaiseMessage(SeverityLevel.Info, UserDisplayLevel.Verbose, "BOD-0059", string.Format("Can't load HourlyFuelFlowData from official data file.", Array.Empty<object>()),
											$"Param={historyParam.ToString()}", $"Key={dpa.Key}", $"BeginDate={Conversions.ToString(dpa.BeginDate)}", $"EndDate={Conversions.ToString(dpa.EndDate)}");
										return false;
									}
							}
						}
					}
				}
			}

			return true;
		}

		/// <summary>
		/// The XML counterpart of the nested heat input search, with the same unsupported-parameter
		/// check inside the innermost loop.
		/// </summary>
		private bool LoadHPFFDIntoDPA_Xml(int oris, string uspID, HistoryLoadableHourlyParameter historyParam, string fuelCode, IDPANumeric dpa)
		{
			var theFuelCode = Lantarel.Breeze.XmlEmissions.FuelCodes.StringToHourlyFuelFlowFuelCodeType(fuelCode);
			foreach (var hod in this.XmlEmissionsData.HourlyOperatingData)
			{
				if ((hod.UnitStackPipeID_ ?? "") == (uspID ?? ""))
				{
					foreach (var hffd in hod.HourlyFuelFlowData)
					{
						if (hffd.FuelCode == theFuelCode)
						{
							foreach (Lantarel.Breeze.XmlEmissions.HourlyParameterFuelFlowData hpffd in hffd.HourlyParameterFuelFlowData)
							{
								if (historyParam == HistoryLoadableHourlyParameter.Oil_HIRate || historyParam == HistoryLoadableHourlyParameter.Gas_HIRate)
								{
									if (hpffd.ParameterCode == Lantarel.Breeze.XmlEmissions.HourlyParameterFuelFlowParameterCodeType.HI)
									{
										dpa.SetValue(hod.DateHour_, (TermiteDecimal)hpffd.ParameterValueForFuel);
									}
								}
								else
								{
									MessageRaising.RaiseMessage(SeverityLevel.Info, UserDisplayLevel.Verbose, "BOD-0060", string.Format("Can't load HourlyFuelFlowData from official data file.", Array.Empty<object>()),
										$"Param={historyParam.ToString()}", $"Key={dpa.Key}", $"BeginDate={Conversions.ToString(dpa.BeginDate)}", $"EndDate={Conversions.ToString(dpa.EndDate)}");
									return false;
								}
							}
						}
					}
				}
			}

			return true;
		}

		/// <summary>
		/// The XML counterpart of the monitor value loader. It applies the same basis rule,
		/// operating filter, last-match-wins loop, raw substituted handling and SO2R fallback.
		/// </summary>
		private bool LoadMHVIntoDPA_Xml(int oris, string uspID, HistoryLoadableHourlyParameter historyParam, IDPANumeric dpa)
		{
			Lantarel.Breeze.XmlEmissions.MonitorHourlyParameterCodeType theParamCode;
			Lantarel.Breeze.XmlEmissions.MoistureBasisType wetOrDryBasis = Lantarel.Breeze.XmlEmissions.MoistureBasisType.Item;
			bool moistureBasisMatters = false;
			switch (historyParam)
			{
				case HistoryLoadableHourlyParameter.CO2_ValueWithMC:
					{
						theParamCode = Lantarel.Breeze.XmlEmissions.MonitorHourlyParameterCodeType.CO2C;
						break;
					}

				case HistoryLoadableHourlyParameter.Flow_ValueAdjWithMC:
				case HistoryLoadableHourlyParameter.Flow_ValueRawWithMC:
					{
						theParamCode = Lantarel.Breeze.XmlEmissions.MonitorHourlyParameterCodeType.FLOW;
						break;
					}

				case HistoryLoadableHourlyParameter.Moisture_ValueWithMC:
					{
						theParamCode = Lantarel.Breeze.XmlEmissions.MonitorHourlyParameterCodeType.H2O;
						break;
					}

				case HistoryLoadableHourlyParameter.NOxppm_ValueAdjWithMC:
				case HistoryLoadableHourlyParameter.NOxppm_ValueRawWithMC:
					{
						theParamCode = Lantarel.Breeze.XmlEmissions.MonitorHourlyParameterCodeType.NOXC;
						break;
					}

				case HistoryLoadableHourlyParameter.O2Dry_ValueWithMC:
					{
						theParamCode = Lantarel.Breeze.XmlEmissions.MonitorHourlyParameterCodeType.O2C;
						moistureBasisMatters = true;
						wetOrDryBasis = Lantarel.Breeze.XmlEmissions.MoistureBasisType.Dry;
						break;
					}

				case HistoryLoadableHourlyParameter.O2Wet_ValueWithMC:
					{
						theParamCode = Lantarel.Breeze.XmlEmissions.MonitorHourlyParameterCodeType.O2C;
						moistureBasisMatters = true;
						wetOrDryBasis = Lantarel.Breeze.XmlEmissions.MoistureBasisType.Wet;
						break;
					}

				case HistoryLoadableHourlyParameter.SO2ppm_ValueAdjWithMC:
				case HistoryLoadableHourlyParameter.SO2ppm_ValueRawWithMC:
					{
						theParamCode = Lantarel.Breeze.XmlEmissions.MonitorHourlyParameterCodeType.SO2C;
						break;
					}

				default:
					{
						MessageRaising.RaiseMessage(SeverityLevel.Info, UserDisplayLevel.Verbose, "BOD-0062", string.Format("Can't load MonitorHourlyValueData from official data file.", Array.Empty<object>()),
							$"Param={historyParam.ToString()}", $"Key={dpa.Key}", $"BeginDate={Conversions.ToString(dpa.BeginDate)}", $"EndDate={Conversions.ToString(dpa.EndDate)}");
						return false;
					}
			}

			foreach (var hod in this.XmlEmissionsData.HourlyOperatingData)
			{
				if ((hod.UnitStackPipeID_ ?? "") == (uspID ?? ""))
				{
					if (hod.OperatingTime_ > 0M)
					{
						var theHourlyValue = default(Nullable<decimal>);
						var theMCCode = Lantarel.Common.General.MCFunctions.MCEnum.NullMCValue;
						foreach (var mhv in hod.MonitorHourlyValueData)
						{
							if (mhv.ParameterCode == theParamCode)
							{
								if ((!moistureBasisMatters) || mhv.MoistureBasis == wetOrDryBasis || mhv.MoistureBasis == Lantarel.Breeze.XmlEmissions.MoistureBasisType.Item)
								{
									theMCCode = Lantarel.Breeze.General.MODCFunctions.ConvertMODCToMC(mhv.MODCCode);

									// Determine which property of mhv we need.
									switch (historyParam)
									{
										case HistoryLoadableHourlyParameter.CO2_ValueWithMC:
										case HistoryLoadableHourlyParameter.O2Dry_ValueWithMC:
										case HistoryLoadableHourlyParameter.O2Wet_ValueWithMC:
										case HistoryLoadableHourlyParameter.Moisture_ValueWithMC:
											{
												theHourlyValue = mhv.UnadjustedHourlyValue_;
												break;
											}

										case HistoryLoadableHourlyParameter.SO2ppm_ValueAdjWithMC:
										case HistoryLoadableHourlyParameter.NOxppm_ValueAdjWithMC:
										case HistoryLoadableHourlyParameter.Flow_ValueAdjWithMC:
											{
												theHourlyValue = mhv.AdjustedHourlyValue_;
												break;
											}

										case HistoryLoadableHourlyParameter.SO2ppm_ValueRawWithMC:
										case HistoryLoadableHourlyParameter.NOxppm_ValueRawWithMC:
										case HistoryLoadableHourlyParameter.Flow_ValueRawWithMC:
											{
												theHourlyValue = mhv.UnadjustedHourlyValue_;

												if (Lantarel.Common.General.MCFunctions.IsMonitorCodeSubstitutedData(theMCCode))
												{
													theMCCode = Lantarel.Common.General.MCFunctions.MCEnum.NullMCValue;
												}

												break;
											}

										default:
											{
												MessageRaising.RaiseMessage(SeverityLevel.Info, UserDisplayLevel.Verbose, "BOD-0063", string.Format("Can't load MonitorHourlyData from official data file.", Array.Empty<object>()),
													$"Param={historyParam.ToString()}", $"Key={dpa.Key}", $"BeginDate={Conversions.ToString(dpa.BeginDate)}", $"EndDate={Conversions.ToString(dpa.EndDate)}");
												return false;
											}
									}
								}
							}
						}

						if (theMCCode == Lantarel.Common.General.MCFunctions.MCEnum.NullMCValue)
						{
							if (historyParam == HistoryLoadableHourlyParameter.SO2ppm_ValueAdjWithMC || historyParam == HistoryLoadableHourlyParameter.SO2ppm_ValueRawWithMC)
							{
								foreach (var dhv in hod.DerivedHourlyValueData)
								{
									if (dhv.ParameterCode == Lantarel.Breeze.XmlEmissions.DerivedHourlyParameterCodeType.SO2R)
									{
										theMCCode = Lantarel.Common.General.MCFunctions.MCEnum.DAFUSE;
									}
								}
							}
						}

						dpa.SetVMC(hod.DateHour_, new TermiteDecimalMC(theHourlyValue, theMCCode));
					}
				}
			}

			return true;
		}

		/// <summary>
		/// The XML counterpart of the MODC loader, which skips DAF and MISSUB records in the same
		/// way.
		/// </summary>
		private bool LoadMHVMODCIntoDPA_Xml(int oris, string uspID, HistoryLoadableHourlyParameter historyParam, IDPA dpa)
		{
			Lantarel.Breeze.XmlEmissions.MonitorHourlyParameterCodeType theParamCode;
			Lantarel.Breeze.XmlEmissions.MoistureBasisType wetOrDryBasis = Lantarel.Breeze.XmlEmissions.MoistureBasisType.Item;
			bool moistureBasisMatters = false;
			switch (historyParam)
			{
				case HistoryLoadableHourlyParameter.SO2ppm_MODC:
					{
						theParamCode = Lantarel.Breeze.XmlEmissions.MonitorHourlyParameterCodeType.SO2C;
						break;
					}

				case HistoryLoadableHourlyParameter.NOxppm_MODC:
					{
						theParamCode = Lantarel.Breeze.XmlEmissions.MonitorHourlyParameterCodeType.NOXC;
						break;
					}

				case HistoryLoadableHourlyParameter.CO2_MODC:
					{
						theParamCode = Lantarel.Breeze.XmlEmissions.MonitorHourlyParameterCodeType.CO2C;
						break;
					}

				case HistoryLoadableHourlyParameter.O2Dry_MODC:
					{
						theParamCode = Lantarel.Breeze.XmlEmissions.MonitorHourlyParameterCodeType.O2C;
						moistureBasisMatters = true;
						wetOrDryBasis = Lantarel.Breeze.XmlEmissions.MoistureBasisType.Dry;
						break;
					}

				case HistoryLoadableHourlyParameter.O2Wet_MODC:
					{
						theParamCode = Lantarel.Breeze.XmlEmissions.MonitorHourlyParameterCodeType.O2C;
						moistureBasisMatters = true;
						wetOrDryBasis = Lantarel.Breeze.XmlEmissions.MoistureBasisType.Wet;
						break;
					}

				default:
					{
						MessageRaising.RaiseMessage(SeverityLevel.Info, UserDisplayLevel.Verbose, "BOD-0122", string.Format("Can't load MonitorHourlyValueData from official data file.", Array.Empty<object>()),
							$"Param={historyParam.ToString()}", $"Key={dpa.Key}", $"BeginDate={Conversions.ToString(dpa.BeginDate)}", $"EndDate={Conversions.ToString(dpa.EndDate)}");
						return false;
					}
			}

			foreach (var hod in this.XmlEmissionsData.HourlyOperatingData)
			{
				if ((hod.UnitStackPipeID_ ?? "") == (uspID ?? ""))
				{
					if (hod.OperatingTime_ > 0M)
					{
						var theModcCode = default( Lantarel.Breeze.General.MODCFunctions.MODCEnum? );
						foreach (var mhv in hod.MonitorHourlyValueData)
						{
							if (mhv.ParameterCode == theParamCode)
							{
								if ((!moistureBasisMatters) || mhv.MoistureBasis == wetOrDryBasis || mhv.MoistureBasis == Lantarel.Breeze.XmlEmissions.MoistureBasisType.Item)
								{
									switch (mhv.MODCCode)
									{
										case Lantarel.Breeze.General.MODCFunctions.MODCEnum.DAF:
										case Lantarel.Breeze.General.MODCFunctions.MODCEnum.MISSUB:
											{
												break;
											}

										default:
											{
												theModcCode = mhv.MODCCode;
												break;
											}
									}
								}
							}
						}

						dpa.SetValue(hod.DateHour_, theModcCode);
					}
				}
			}

			return true;
		}

		/// <summary>
		/// The XML counterpart of the derived value loader, including the Item-to-Good rule for the
		/// CO2 mass rate.
		/// </summary>
		private bool LoadDHVIntoDPA_Xml(int oris, string uspID, HistoryLoadableHourlyParameter historyParam, IDPANumeric dpa)
		{
			Lantarel.Breeze.XmlEmissions.DerivedHourlyParameterCodeType theParamCode;
			bool ignoreMOD = false;
			switch (historyParam)
			{
				case HistoryLoadableHourlyParameter.CO2_ValueWithMC:
					{
						theParamCode = Lantarel.Breeze.XmlEmissions.DerivedHourlyParameterCodeType.CO2C;
						break;
					}

				case HistoryLoadableHourlyParameter.NOxRate_ValueAdjWithMC:
					{
						theParamCode = Lantarel.Breeze.XmlEmissions.DerivedHourlyParameterCodeType.NOXR;
						break;
					}

				case HistoryLoadableHourlyParameter.TTTT_CO2MassRate_ValueWithMC:
					{
						theParamCode = Lantarel.Breeze.XmlEmissions.DerivedHourlyParameterCodeType.CO2;
						ignoreMOD = true;
						break;
					}

				case HistoryLoadableHourlyParameter.Moisture_ValueWithMC:
					{
						theParamCode = Lantarel.Breeze.XmlEmissions.DerivedHourlyParameterCodeType.H2O;
						break;
					}

				case HistoryLoadableHourlyParameter.Unit_HIRate:
					{
						theParamCode = Lantarel.Breeze.XmlEmissions.DerivedHourlyParameterCodeType.HI;
						break;
					}

				default:
					{
						MessageRaising.RaiseMessage(SeverityLevel.Info, UserDisplayLevel.Verbose, "BOD-0065", string.Format("Can't load DerivedHourlyValueData from official data file.", Array.Empty<object>()),
							$"Param={historyParam.ToString()}", $"Key={dpa.Key}", $"BeginDate={Conversions.ToString(dpa.BeginDate)}", $"EndDate={Conversions.ToString(dpa.EndDate)}");
						return false;
					}
			}

			foreach (var hod in this.XmlEmissionsData.HourlyOperatingData)
			{
				if ((hod.UnitStackPipeID_ ?? "") == (uspID ?? ""))
				{
					foreach (var dhv in hod.DerivedHourlyValueData)
					{
						if (dhv.ParameterCode == theParamCode)
						{
							var theHourlyValue = dhv.AdjustedHourlyValue_;
							var theMCCode = Lantarel.Breeze.General.MODCFunctions.ConvertMODCToMC(dhv.MODCCode);
							if (ignoreMOD && dhv.MODCCode == Lantarel.Breeze.XmlEmissions.MODCCodeType.Item)
							{
								theMCCode = Lantarel.Common.General.MCFunctions.MCEnum.Good;
							}

							// A good code without a value is treated as missing.
							if (Lantarel.Common.General.MCFunctions.IsMonitorCodeGood(theMCCode) && (!theHourlyValue.HasValue))
							{
								theMCCode = Lantarel.Common.General.MCFunctions.MCEnum.NullMCValue;
							}

							dpa.SetVMC(hod.DateHour_, new TermiteDecimalMC(theHourlyValue, theMCCode));
						}
					}
				}
			}

			return true;
		}

		/// <summary>
		/// The XML counterpart that writes the NOXR monitoring system ID into each hour.
		/// </summary>
		private bool LoadDHVIntoDPA_Xml(int oris, string uspID, HistoryLoadableHourlyParameter historyParam, DPA<string> dpa)
		{
			Lantarel.Breeze.XmlEmissions.DerivedHourlyParameterCodeType theParamCode;
			switch (historyParam)
			{
				case HistoryLoadableHourlyParameter.NOxRate_MID:
					{
						theParamCode = Lantarel.Breeze.XmlEmissions.DerivedHourlyParameterCodeType.NOXR;
						break;
					}

				default:
					{
						MessageRaising.RaiseMessage(SeverityLevel.Info, UserDisplayLevel.Verbose, "BOD-0145", string.Format("Can't load DerivedHourlyValueData from official data file.", Array.Empty<object>()),
							"Param=" + historyParam.ToString(), "Key=" + dpa.Key, "BeginDate=" + Conversions.ToString(dpa.BeginDate), "EndDate=" + Conversions.ToString(dpa.EndDate));
						return false;
					}
			}

			foreach (var hod in this.XmlEmissionsData.HourlyOperatingData)
			{
				if ((hod.UnitStackPipeID_ ?? "") == (uspID ?? ""))
				{
					foreach (var dhv in hod.DerivedHourlyValueData)
					{
						if (dhv.ParameterCode == theParamCode)
						{
							string theMsId = dhv.MonitoringSystemID;
							dpa.SetValue(hod.DateHour_, theMsId);
						}

					}
				}
			}

			return true;
		}

		/// <summary>
		/// Unlike the JSON path, the XML unadjusted value is already a nullable decimal, so no text
		/// parsing happens here. The first matching record still decides.
		/// </summary>
		private bool LoadMATSDHVIntoDPA_Xml(int oris, string uspID, HistoryLoadableHourlyParameter historyParam, IDPANumeric dpa)
		{
			Lantarel.Breeze.XmlEmissions.MATSDerivedHourlyParameterCodeType theParamCode;
			switch (historyParam)
			{
				case HistoryLoadableHourlyParameter.SO2MATSlbMW_ValueRawWithMC:
					{
						theParamCode = Lantarel.Breeze.XmlEmissions.MATSDerivedHourlyParameterCodeType.SO2RE;
						break;
					}

				case HistoryLoadableHourlyParameter.SO2MATSlbmmBtu_ValueRawWithMC:
					{
						theParamCode = Lantarel.Breeze.XmlEmissions.MATSDerivedHourlyParameterCodeType.SO2RH;
						break;
					}

				default:
					{
						MessageRaising.RaiseMessage(SeverityLevel.Info, "BOD-0138", string.Format("Can't load MATSDerivedHourlyValue data from official data file.", Array.Empty<object>()),
							$"Param={historyParam.ToString()}", $"Key={dpa.Key}", $"BeginDate={Conversions.ToString(dpa.BeginDate)}", $"EndDate={Conversions.ToString(dpa.EndDate)}");
						return false;
					}
			}

			foreach (var hod in this.XmlEmissionsData.HourlyOperatingData)
			{
				if ((hod.UnitStackPipeID_ ?? "") == (uspID ?? ""))
				{
					Nullable<decimal> theHourlyValue = default(decimal?);
					var theMCCode = Lantarel.Common.General.MCFunctions.MCEnum.NullMCValue;
					foreach (var mdhv in hod.MATSDerivedHourlyValueData)
					{
						if (mdhv.ParameterCode == theParamCode)
						{
							theHourlyValue = mdhv.UnadjustedHourlyValue_;
							theMCCode = Lantarel.Breeze.General.MODCFunctions.ConvertMODCToMC(mdhv.MODCCode);
							break;
						}
					}

					dpa.SetVMC(hod.DateHour_, new TermiteDecimalMC(theHourlyValue, theMCCode));
				}

			}

			return true;
		}

		/// <summary>
		/// Builds the same dictionary as the JSON path, but each XML parameter code must first map
		/// to the JSON enum.
		/// </summary>
		private IDictionary<string, HistorySummaryData> GetSummaryData_Xml(int oris, string uspID)
		{
			if (this.XmlEmissionsData is null)
			{
				return null;
			}

			var returnDict = new Dictionary<string, HistorySummaryData>();
			foreach (var svdRecord in this.XmlEmissionsData.SummaryValueData)
			{
				if ((svdRecord.UnitStackPipeID_ ?? "") == (uspID ?? ""))
				{
					// The mapping goes by member name through Enum.TryParse. A name with no JSON
					// counterpart raises a message and that record is left out instead of failing
					// the call.
					if (Enum.TryParse(svdRecord.ParameterCode.ToString(), out SummaryValueParameterCodeType theParamType))
					{
						string key = HistorySummaryData.AssembleKey(oris, uspID, this.XmlEmissionsData.FirstDateInQuarter_(), theParamType);
						HistorySummaryData sumObj = new HistorySummaryData(key, theParamType);
						sumObj.AnnualTotal = svdRecord.YearToDateTotal_;
						sumObj.OzoneSeasonTotal = svdRecord.OzoneSeasonToDateTotal_;
						returnDict.Add(key, sumObj);
					}
					else
					{
						MessageRaising.RaiseMessage(SeverityLevel.Info, "BOD-0159", $"'{svdRecord.ParameterCode}' is not a recognized json SummaryValueParameterCode value. Cannot load SummaryValueData from xml document.");
					}
				}
			}

			return returnDict;
		}

		/// <summary>
		/// Unlike the JSON path, the XML data holds text fields, so a fresh object is built here
		/// for each matching summary record. The loop does not stop, so the last match is returned.
		/// </summary>
		private Nsps4TFourthQuarter GetTTTTQ4Data_Xml(int oris, string uspID)
		{
			if (this.XmlEmissionsData is null)
			{
				// No data to load.
				return null;
			}

			Nsps4TFourthQuarter returnData = null;
			foreach (var ts in this.XmlEmissionsData.NSPS4TSummaryData)
			{
				if ((ts.USPID ?? "") == (uspID ?? ""))
				{
					returnData = new Nsps4TFourthQuarter();
					decimal theDec;
					// Each energy figure is parsed with the current culture's format. Text that
					// does not parse is replaced by the fixed value 99999999.
					if (decimal.TryParse(ts.NSPS4TFourthQuarterData.AnnualEnergySold, out theDec))
					{
						returnData.AnnualEnergySold = theDec;
					}
					else
					{
						returnData.AnnualEnergySold = new decimal(99999999);
					}

					if (decimal.TryParse(ts.NSPS4TFourthQuarterData.AnnualPotentialElectricOutput, out theDec))
					{
						returnData.AnnualPotentialElectricOutput = theDec;
					}
					else
					{
						returnData.AnnualPotentialElectricOutput = new decimal(99999999);
					}

					// The load code is mapped to the JSON enum by name. An unknown name raises a
					// message and leaves the property at its default while the object is still
					// returned.
					if (Enum.TryParse(ts.NSPS4TFourthQuarterData.AnnualEnergySoldTypeCode.ToString(), out NSPS4TElectricalLoadCodeType theLoadCode))
					{
						returnData.AnnualEnergySoldTypeCode = theLoadCode;
					}
					else
					{
						MessageRaising.RaiseMessage(SeverityLevel.Info, "BOD-0160", $"'{ts.NSPS4TFourthQuarterData.AnnualEnergySoldTypeCode}' is not a recognized json NSPS4TElectricalLoadCode value. Cannot load NSPS4TSummaryData from xml document.");
					}
				}
			}

			return returnData;
		}
	}
}
