/*
 * Computes hourly CO2, NOx and SO2 mass emissions for units that use the LME method over one
 * quarter, and writes the results into the report hourly data dictionary. PrepareData walks each
 * unit, stack or pipe that has LME defined in the quarter. For each distinct fuel type in the
 * sample heat-input and sample volume config records, it calls PrepareData_OneFuel once per
 * pollutant method present. PrepareData_OneFuel builds a RawKeysAndDPAs for NOx control status and
 * a ReportKeysAndDPAs, whose Setup must run before InitMassEmissionDPAs and SaveNewReportDPAs
 * because it stores the dictionary and resolves keys, existing arrays and monitoring-plan factors.
 * Each operating hour that uses fuel gets rate times unit heat input. The output keys carry no
 * fuel code, so all fuels of a unit share one set of arrays, and a later fuel replaces an hour
 * only when its rate is higher.
 */
using System;
using System.Collections.Generic;

using Lantarel.Breeze.DataImport;
using Lantarel.Breeze.JsonEmissions;
using Lantarel.Breeze.JsonMonPlan;
using Lantarel.Breeze.JsonQA;
using Lantarel.Breeze.DataSubst;
using Lantarel.Breeze.OfficialData;
using Lantarel.Breeze.ConflictCheck;
using Lantarel.Common.General;
using Lantarel.SharedModels.Breeze;
using System.Linq;
using Lantarel.Breeze.General;

namespace Lantarel.Breeze.EmissionsMain.DataPrep
{
	//----------------------------------------------------------------------------
	public static class LMEMassEmissions 
	{
		//----------------------------------------------------------------------------
		// Type Definitions
		//----------------------------------------------------------------------------
		#region LMEMassEmissions.RawKeysAndDPAs group

		private class RawKeysAndDPAs 
		{
			//----------------------------------------------------------------------------
			#region RawKeysAndDPAs Public Fields
			//----------------------------------------------------------------------------

			public string keyNOxControlStatus;
			/// <summary>
			/// Null when the raw hourly data holds no NOx control status for this unit; NOx hours
			/// then get no operating condition code and use only the uncontrolled factor.
			/// </summary>
			public IDPANumeric dpaNOxControlStatus;

			#endregion // End PUBLIC Fields
			//----------------------------------------------------------------------------
			#region RawKeysAndDPAs Public Methods
			//----------------------------------------------------------------------------
			public bool Setup(
				MonitoringPlan mp
				, IUnitStackPipe usp
				, DPADictionary rawHourlyData
			) 
			{
				// Setup never reports failure; a missing control status array is left as null for
				// PrepareData_OneFuel to check.
				bool b_Success = true;

				// The key is built from ORIS code, unit id and parameter with no fuel code, so one
				// control status array serves every fuel of the unit.
				this.keyNOxControlStatus = HourlyParameterFunctions.AssembleItemName(mp.OrisCode, usp.Id_, BreezeHourlyParameterEnum.NOxControlStatus, null);
				this.dpaNOxControlStatus = (IDPANumeric)rawHourlyData.get_ItemOrNothing(this.keyNOxControlStatus);

				return b_Success;
			}

			#endregion // End RawKeysAndDPAs.PUBLIC Methods
			//----------------------------------------------------------------------------
		}// End of RawKeysAndDPAs type definition

		#endregion


		//----------------------------------------------------------------------------
		#region LMEMassEmissions.ReportKeysAndDPAs group

		internal class ReportKeysAndDPAs 
		{
			//----------------------------------------------------------------------------
			#region ReportKeysAndDPAs Public Fields
			//----------------------------------------------------------------------------
			public string keyUnitTime;
			/// <summary>
			/// Key of the unit heat input array; its hourly values are multiplied by the emission
			/// rate to give mass.
			/// </summary>
			public string keyUnitHI;
			/// <summary>
			/// Gas_Time or Oil_Time key for the fuel being processed, or the unit op time key when
			/// no fuel-specific array exists.
			/// </summary>
			public string keyFuelTime;
			/// <summary>
			/// The output keys below are assembled without a fuel code, so every fuel pass for the
			/// same unit and pollutant reads and writes the same arrays.
			/// </summary>
			public string keyMassEmission;
			public string keyEmissionRateFactor;
			public string keyMassEmissionFuelCode;
			/// <summary>
			/// Set only for NOx; it stays null for CO2 and SO2, which also keeps the op condition
			/// array from being created.
			/// </summary>
			public string keyMassEmissionOpConditionCode;

			public IDPANumeric dpaUnitTime;
			public IDPANumeric dpaUnitHI;
			public IDPANumeric dpaFuelTime;

			/// <summary>
			/// Per-hour NOx factors from the plan default with purpose LM and operating condition
			/// C; null for CO2 and SO2, or when the plan has none.
			/// </summary>
			public IDPANumeric dpaControlledEmissionRateFactorFromMP;
			/// <summary>
			/// Per-hour factors from the first plan default found by the fallback search in Setup;
			/// null when that search finds nothing, and Setup then fails.
			/// </summary>
			public IDPANumeric dpaUncontrolledEmissionRateFactorFromMP;

			public IDPANumeric dpaMassEmission;
			public IDPANumeric dpaEmissionRateFactor;
			public IDPA dpaMassEmissionFuelCode;
			public IDPA dpaMassEmissionOpConditionCode;

			/// <summary>
			/// Kept by Setup so SaveNewReportDPAs can add newly created arrays back into the same
			/// dictionary.
			/// </summary>
			private DPADictionary mReportHourlyData;
			private DerivedHourlyParameterCodeType mDHVParameterCode;
			/// <summary>
			/// Only Step1_DataPrep triggers the heat-input check, the fuel-time lookup and the
			/// monitoring-plan factor search.
			/// </summary>
			private KDShortStep mStepNumber;

			#endregion // End PUBLIC Fields
			//----------------------------------------------------------------------------
			#region ReportKeysAndDPAs Public Methods
			//----------------------------------------------------------------------------
			public bool get_IsOpHour(int index) 
			{
				// A null op time counts as zero, so an hour with no reported value is treated as
				// non-operating.
				TermiteDecimal opTime = this.dpaUnitTime.GetValue_Decimal(index);
				return opTime.ValueOrZero > 0;
			}

			public bool get_IsFuelUsageHour(int index) 
			{
				// Needs dpaFuelTime, which Setup sets only in Step1_DataPrep; it may be the same
				// array as dpaUnitTime when the fuel has no time array of its own.
				TermiteDecimal fuelTime = this.dpaFuelTime.GetValue_Decimal(index);
				return fuelTime.ValueOrZero > 0;
			}

			/// <summary>
			/// Resolves keys, finds existing arrays and, in step 1, loads plan emission factors. It
			/// returns false on an unknown parameter code, missing op time, missing heat input in
			/// an operating quarter, or no uncontrolled factor. Fields are still filled as far as
			/// possible after a failure, because later checks only clear the flag.
			/// </summary>
			public bool Setup(
				MonitoringPlan mp
				, IUnitStackPipe usp
				, DerivedHourlyParameterCodeType dhvParameterCode
				, string fuelCode
				, DateTime firstDateInQuarter
				, DPADictionary reportHourlyData
				, KDShortStep stepNumber
			) 
			{
				bool b_Success = true;

				this.mReportHourlyData = reportHourlyData;
				this.mDHVParameterCode = dhvParameterCode;
				this.mStepNumber = stepNumber;

				// Only NOx sets an alternate code, which widens the factor search to MD purpose
				// defaults.
				DefaultParameterCodeType defaultParameterCode = DefaultParameterCodeType.Unknown;
				DefaultParameterCodeType alternateParameterCode = DefaultParameterCodeType.Unknown;

				ReportedHourlyDataParameterEnum reportedMassParmCode = ReportedHourlyDataParameterEnum.Unknown;
				ReportedHourlyDataParameterEnum reportedEmissionRateFactorParmCode = ReportedHourlyDataParameterEnum.Unknown;
				ReportedHourlyDataParameterEnum reportedFuelCodeParmCode = ReportedHourlyDataParameterEnum.Unknown;
				// Left Unknown for CO2 and SO2, which have no operating condition code to report.
				ReportedHourlyDataParameterEnum reportedOpConditionCodeParmCode = ReportedHourlyDataParameterEnum.Unknown;

				switch (this.mDHVParameterCode) 
				{
					// Each case picks the plan default code used for the factor search and the
					// report parameters whose keys name the output arrays.
					case DerivedHourlyParameterCodeType.CO2Mass_LME: 
						{
							defaultParameterCode = DefaultParameterCodeType.CO2M;
							reportedMassParmCode = ReportedHourlyDataParameterEnum.CO2Mass_LME_Mass;
							reportedEmissionRateFactorParmCode = ReportedHourlyDataParameterEnum.CO2Mass_LME_EmissionRateFactor;
							reportedFuelCodeParmCode = ReportedHourlyDataParameterEnum.CO2Mass_LME_FuelCode;
							reportedOpConditionCodeParmCode = ReportedHourlyDataParameterEnum.Unknown;

							break;
						}
					case DerivedHourlyParameterCodeType.NOxMass_LME: 
						{
							defaultParameterCode = DefaultParameterCodeType.NOXU;
							alternateParameterCode = DefaultParameterCodeType.NOX;
							reportedMassParmCode = ReportedHourlyDataParameterEnum.NOxMass_LME_Mass;
							reportedEmissionRateFactorParmCode = ReportedHourlyDataParameterEnum.NOxMass_LME_EmissionRateFactor;
							reportedFuelCodeParmCode = ReportedHourlyDataParameterEnum.NOxMass_LME_FuelCode;
							reportedOpConditionCodeParmCode = ReportedHourlyDataParameterEnum.NOxMass_LME_OpConditionCode;

							break;
						}
					case DerivedHourlyParameterCodeType.SO2Mass_LME: 
						{
							defaultParameterCode = DefaultParameterCodeType.SO2;
							reportedMassParmCode = ReportedHourlyDataParameterEnum.SO2Mass_LME_Mass;
							reportedEmissionRateFactorParmCode = ReportedHourlyDataParameterEnum.SO2Mass_LME_EmissionRateFactor;
							reportedFuelCodeParmCode = ReportedHourlyDataParameterEnum.SO2Mass_LME_FuelCode;
							reportedOpConditionCodeParmCode = ReportedHourlyDataParameterEnum.Unknown;

							break;
						}
					default: 
						{
							// After this error the report parameter codes stay Unknown, and keys
							// are still assembled from them below.
							Lantarel.Common.General.MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-1413", (String.Format("Unexpected parameter code {0}. Cannot prepare mass emission data.", this.mDHVParameterCode)));
							b_Success = false;
							break;
						}
				}

				// Assemble Key Names
				keyUnitTime = ReportedHourlyData.AssembleKey(mp.OrisCode, usp.Id_, ReportedHourlyDataParameterEnum.Unit_Time, null);
				this.keyUnitHI = ReportedHourlyData.AssembleKey(mp.OrisCode, usp.Id_, ReportedHourlyDataParameterEnum.Unit_LME_HIT, null);
				this.keyMassEmission = ReportedHourlyData.AssembleKey(mp.OrisCode, usp.Id_, reportedMassParmCode, null);
				this.keyEmissionRateFactor = ReportedHourlyData.AssembleKey(mp.OrisCode, usp.Id_, reportedEmissionRateFactorParmCode, null);
				this.keyMassEmissionFuelCode = ReportedHourlyData.AssembleKey(mp.OrisCode, usp.Id_, reportedFuelCodeParmCode, null);

				if (reportedOpConditionCodeParmCode != ReportedHourlyDataParameterEnum.Unknown) 
				{
					this.keyMassEmissionOpConditionCode = ReportedHourlyData.AssembleKey(mp.OrisCode, usp.Id_, reportedOpConditionCodeParmCode, null);
				}

				// Get Associated DPAs
				this.dpaUnitTime = (IDPANumeric)reportHourlyData.get_ItemOrNothing(this.keyUnitTime);

				// Missing op time fails the call; b_AllZero below treats it as all zero, so the
				// heat-input error does not also fire.
				if (this.dpaUnitTime == null) 
				{
					MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-1414", (String.Format("Unit op time data is missing. Cannot prepare LME {0} mass emission data.", this.mDHVParameterCode)), ("Key=" + this.keyUnitTime));
					b_Success = false;
				}

				bool b_AllZero = (this.dpaUnitTime is null || this.dpaUnitTime.AreAllValuesNullOrZero());
				this.dpaUnitHI = (IDPANumeric)reportHourlyData.get_ItemOrNothing(this.keyUnitHI);

				// Heat input is required only when some hour shows operation; for example, a
				// quarter whose op times are all zero or null passes with no heat input array.
				if (this.dpaUnitHI == null && !b_AllZero && stepNumber == KDShortStep.Step1_DataPrep) 
				{
					MessageRaising.RaiseMessage(SeverityLevel.Error, "BEM-1415", (String.Format("Unit heat input data is missing. Cannot prepare LME {0} mass emission data.", this.mDHVParameterCode)), ("Key=" + this.keyUnitHI));
					b_Success = false;
				}

				// Fuel time falls back to unit op time when no array exists for the fuel, so hours
				// can still be selected for a fuel with no time data of its own.
				if (this.mStepNumber == KDShortStep.Step1_DataPrep) 
				{
					// Gas fuels use Gas_Time and oil fuels use Oil_Time, keyed with the fuel code;
					// a fuel that is neither leaves keyFuelTime unchanged by these branches.
					if (FuelCodes.IsGas(fuelCode)) 
					{
						this.keyFuelTime = ReportedHourlyData.AssembleKey(mp.OrisCode, usp.Id_, ReportedHourlyDataParameterEnum.Gas_Time, fuelCode);
					} 
					else if (FuelCodes.IsOil(fuelCode))
					{
						this.keyFuelTime = ReportedHourlyData.AssembleKey(mp.OrisCode, usp.Id_, ReportedHourlyDataParameterEnum.Oil_Time, fuelCode);
					}

					this.dpaFuelTime = (IDPANumeric)reportHourlyData.get_ItemOrNothing(this.keyFuelTime);

					if (this.dpaFuelTime == null) 
					{
						this.keyFuelTime = this.keyUnitTime;
						this.dpaFuelTime = this.dpaUnitTime;
					}
				}

				// These return null when the arrays are not yet in the report data, and
				// InitMassEmissionDPAs creates them later. On a second or later fuel pass they
				// return the arrays saved by the earlier pass.
				this.dpaMassEmission = (IDPANumeric)reportHourlyData.get_ItemOrNothing(this.keyMassEmission);
				this.dpaEmissionRateFactor = (IDPANumeric)reportHourlyData.get_ItemOrNothing(this.keyEmissionRateFactor);
				this.dpaMassEmissionFuelCode = reportHourlyData.get_ItemOrNothing(this.keyMassEmissionFuelCode);
				this.dpaMassEmissionOpConditionCode = reportHourlyData.get_ItemOrNothing(this.keyMassEmissionOpConditionCode);

				if (this.mStepNumber == KDShortStep.Step1_DataPrep) 
				{
					// if CO2 parameter code or NOx parameter code or SO2 Parameter Code
					switch (defaultParameterCode) 
					{
						case DefaultParameterCodeType.CO2M: 
						case DefaultParameterCodeType.NOXU: 
						case DefaultParameterCodeType.SO2: 
							{
								DPA<MonitoringDefaultData> monDefaultDPA1;

								// Get control efficiency factors from Monitor Plan. Opon failure, use "U" factors.
								if (defaultParameterCode == DefaultParameterCodeType.NOXU) 
								{
									// Controlled NOx factors are optional: if they are absent,
									// only a warning is raised and every hour takes the
									// uncontrolled path.
									monDefaultDPA1 = usp.GetMonitoringDefaultDPAForQuarter_(firstDateInQuarter, defaultParameterCode, fuelCode, DefaultPurposeCodeType.LM, JsonMonPlan.OperatingConditionCodeType.C);

									if ((monDefaultDPA1 is null) || monDefaultDPA1.AreAllValuesNothing()) 
									{
										Lantarel.Common.General.MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-1416", (String.Format("Cannot find default in monitoring plan for unit {0}, parameter {1}, fuel {2}, purpose code LM, operating condition code C. Will use uncontrolled emission factor for all hours.", usp.Id_, defaultParameterCode, fuelCode)));
									} 
									else 
									{
										this.dpaControlledEmissionRateFactorFromMP = new DPANumeric<TermiteDecimal>("[BEM-1417]", firstDateInQuarter, null);

										// Copies the plan default value hour by hour into a new
										// array that starts at the quarter's first date; hours
										// with no record stay unset.
										for (int index1 = 0, loopTo = (monDefaultDPA1.Count - 1); index1 <= loopTo; index1++)
										{
											MonitoringDefaultData rec = monDefaultDPA1.GetValue(index1);
											if (rec is not null) 
											{
												this.dpaControlledEmissionRateFactorFromMP.SetValue(index1, (TermiteDecimal)rec.DefaultValue);
											}
										}
									}
								}

								// Gather Emission Factor(s)
								monDefaultDPA1 = usp.GetMonitoringDefaultDPAForQuarter_(firstDateInQuarter, defaultParameterCode, fuelCode, DefaultPurposeCodeType.LM, JsonMonPlan.OperatingConditionCodeType.U);

								// Fallback order, stopping at the first non-empty result: fuel LM
								// U, fuel LM A, then for NOx the alternate code with fuel MD U and
								// MD A. After that comes the same sequence with fuel code NFS. For
								// CO2 and SO2, whose alternate is Unknown, only the four LM
								// lookups are tried.
								if ((monDefaultDPA1 is null) || monDefaultDPA1.AreAllValuesNothing()) 
								{
									monDefaultDPA1 = usp.GetMonitoringDefaultDPAForQuarter_(firstDateInQuarter, defaultParameterCode, fuelCode, DefaultPurposeCodeType.LM, JsonMonPlan.OperatingConditionCodeType.A);

									if ((monDefaultDPA1 is null) || monDefaultDPA1.AreAllValuesNothing()) 
									{
										if (alternateParameterCode != DefaultParameterCodeType.Unknown) 
										{
											monDefaultDPA1 = usp.GetMonitoringDefaultDPAForQuarter_(firstDateInQuarter, alternateParameterCode, fuelCode, DefaultPurposeCodeType.MD, JsonMonPlan.OperatingConditionCodeType.U);

											if ((monDefaultDPA1 is null) || monDefaultDPA1.AreAllValuesNothing()) 
											{
												monDefaultDPA1 = usp.GetMonitoringDefaultDPAForQuarter_(firstDateInQuarter, alternateParameterCode, fuelCode, DefaultPurposeCodeType.MD, JsonMonPlan.OperatingConditionCodeType.A);
											}
										}
									}

									// Repeats the emptiness check so the NFS lookups run only when
									// every fuel-specific lookup above came back empty.
									if ((monDefaultDPA1 is null) || monDefaultDPA1.AreAllValuesNothing()) 
									{
										monDefaultDPA1 = usp.GetMonitoringDefaultDPAForQuarter_(firstDateInQuarter, defaultParameterCode, "NFS", DefaultPurposeCodeType.LM, JsonMonPlan.OperatingConditionCodeType.U);

										if ((monDefaultDPA1 is null) || monDefaultDPA1.AreAllValuesNothing()) 
										{
											monDefaultDPA1 = usp.GetMonitoringDefaultDPAForQuarter_(firstDateInQuarter, defaultParameterCode, "NFS", DefaultPurposeCodeType.LM, JsonMonPlan.OperatingConditionCodeType.A);

											if ((monDefaultDPA1 is null) || monDefaultDPA1.AreAllValuesNothing()) 
											{
												if (alternateParameterCode != DefaultParameterCodeType.Unknown) 
												{
													monDefaultDPA1 = usp.GetMonitoringDefaultDPAForQuarter_(firstDateInQuarter, alternateParameterCode, "NFS", DefaultPurposeCodeType.MD, JsonMonPlan.OperatingConditionCodeType.U);

													if ((monDefaultDPA1 is null) || monDefaultDPA1.AreAllValuesNothing()) 
													{
														monDefaultDPA1 = usp.GetMonitoringDefaultDPAForQuarter_(firstDateInQuarter, alternateParameterCode, "NFS", DefaultPurposeCodeType.MD, JsonMonPlan.OperatingConditionCodeType.A);
													}
												}
											}
										}
									}
								}

								// An empty result fails Setup with a warning; the NOx message
								// names both codes because both were searched.
								if ((monDefaultDPA1 is null) || monDefaultDPA1.AreAllValuesNothing()) 
								{
									if (alternateParameterCode == DefaultParameterCodeType.Unknown) 
									{
										MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-1418", string.Format("Cannot find default in monitoring plan for unit {0}, parameter {1}, fuel {2} or NFS, purpose code LM, operating condition code U or A. Cannot prepare LME {3} mass emission data.", usp.Id_, defaultParameterCode, fuelCode, this.mDHVParameterCode));
									} 
									else 
									{
										MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-1419", (String.Format("Cannot find default in monitoring plan for unit {0}, parameter {1} or {2}, fuel {3} or NFS, purpose code LM (for {4}) or MD (for {5}), operating condition code U or A. Cannot prepare LME {6} mass emission data.", usp.Id_, defaultParameterCode, alternateParameterCode, fuelCode, defaultParameterCode, alternateParameterCode, this.mDHVParameterCode)));
									}

									b_Success = false;
								} 
								else 
								{
									// Same hour-by-hour copy as the controlled factors; hours
									// without a plan record stay unset and fall back to the table
									// rate in PrepareData_OneFuel.
									this.dpaUncontrolledEmissionRateFactorFromMP = new DPANumeric<TermiteDecimal>("[BEM-1420]", firstDateInQuarter, null);

									for (int index2 = 0, loopTo1 = (monDefaultDPA1.Count - 1); index2 <= loopTo1; index2++)
									{
										MonitoringDefaultData rec = monDefaultDPA1.GetValue(index2);
										if (rec is not null)
										{
											this.dpaUncontrolledEmissionRateFactorFromMP.SetValue(index2, (TermiteDecimal)rec.DefaultValue);
										}
									}
								}

								break;
							}
					}


					// Try Update input data, where necessary
					// Gather time data for specifc fuelCode
					if (FuelCodes.IsGas(fuelCode)) 
					{
						this.keyFuelTime = ReportedHourlyData.AssembleKey(mp.OrisCode, usp.Id_, ReportedHourlyDataParameterEnum.Gas_Time, fuelCode);
					} 
					else if (FuelCodes.IsOil(fuelCode))
					{
						this.keyFuelTime = ReportedHourlyData.AssembleKey(mp.OrisCode, usp.Id_, ReportedHourlyDataParameterEnum.Oil_Time, fuelCode);
					}

					this.dpaFuelTime = (IDPANumeric)reportHourlyData.get_ItemOrNothing(this.keyFuelTime);

					if (this.dpaFuelTime == null) 
					{
						this.keyFuelTime = this.keyUnitTime;
						this.dpaFuelTime = this.dpaUnitTime;
					}
				}

				return b_Success;
			}

			/// <summary>
			/// Creates empty arrays only for outputs not found in the report data, aligned to the
			/// op time array's begin date; it needs Setup to have set dpaUnitTime.
			/// </summary>
			public void InitMassEmissionDPAs() 
			{
				if (this.dpaMassEmission == null) 
				{
					this.dpaMassEmission = new DPANumeric<TermiteDecimal>("BEM-1422", this.dpaUnitTime.BeginDate, this.keyMassEmission);

					// if CO2 parameter code or NOxParameterCode or SO2ParameterCode
					switch (this.mDHVParameterCode) 
					{
						case DerivedHourlyParameterCodeType.CO2Mass_LME: 
						case DerivedHourlyParameterCodeType.NOxMass_LME: 
						case DerivedHourlyParameterCodeType.SO2Mass_LME: 
							{
								// The same rounding setting applies to all three LME parameters;
								// RoundAllValues after the hour loop relies on it.
								this.dpaMassEmission.RoundingDigits = 1;
								break;
							}
					}
				}

				if (this.dpaEmissionRateFactor == null) 
				{
					this.dpaEmissionRateFactor = new DPANumeric<TermiteDecimal>("BEM-1423", this.dpaUnitTime.BeginDate, this.keyEmissionRateFactor);
				}

				if (this.dpaMassEmissionFuelCode == null) 
				{
					this.dpaMassEmissionFuelCode = new DPA<string>("BEM-1424", this.dpaUnitTime.BeginDate, this.keyMassEmissionFuelCode);
				}

				// The op condition array is created only when its key exists, which is the NOx
				// case.
				if (this.dpaMassEmissionOpConditionCode == null & !String.IsNullOrEmpty(this.keyMassEmissionOpConditionCode)) 
				{
					this.dpaMassEmissionOpConditionCode = new DPA<string>("BEM-1425", this.dpaUnitTime.BeginDate, this.keyMassEmissionOpConditionCode);
				}
			}

			/// <summary>
			/// Adds only arrays whose key is not yet in the dictionary. Arrays read from it in
			/// Setup are not added twice, while newly created ones become visible to the next fuel
			/// pass.
			/// </summary>
			public void SaveNewReportDPAs() 
			{
				if (!(this.dpaMassEmission is null) && !this.mReportHourlyData.ContainsKey(this.dpaMassEmission.Key)) 
				{
					this.mReportHourlyData.Add(this.dpaMassEmission.Key, this.dpaMassEmission);
				}

				if (!(this.dpaEmissionRateFactor is null) && !this.mReportHourlyData.ContainsKey(this.dpaEmissionRateFactor.Key)) 
				{
					this.mReportHourlyData.Add(this.dpaEmissionRateFactor.Key, this.dpaEmissionRateFactor);
				}

				if (!(this.dpaMassEmissionFuelCode is null) && !this.mReportHourlyData.ContainsKey(this.dpaMassEmissionFuelCode.Key)) 
				{
					this.mReportHourlyData.Add(this.dpaMassEmissionFuelCode.Key, this.dpaMassEmissionFuelCode);
				}

				if (!(this.dpaMassEmissionOpConditionCode is null) && !this.mReportHourlyData.ContainsKey(this.dpaMassEmissionOpConditionCode.Key)) 
				{
					this.mReportHourlyData.Add(this.dpaMassEmissionOpConditionCode.Key, this.dpaMassEmissionOpConditionCode);
				}

				return;
			}

			#endregion // End ReportKeysAndDPAs.PUBLIC Methods
			//----------------------------------------------------------------------------
		}// End of ReportKeysAndDPAs type definition

		#endregion


		//----------------------------------------------------------------------------
		// Public Functions
		//----------------------------------------------------------------------------
		#region LMEMassEmissions Public Function group

		internal static bool PrepareData(
			MonitoringPlan mp
			, BreezeHourlyConfigDictionary breezeHourlyConfigRecords
			, DateTime firstDateInQuarter			
			, DPADictionary rawHourlyData
			, DPADictionary reportHourlyData
		) 
		{
			bool b_Success = true;
			// The quarter's end date bounds every method check made for each unit.
			DateTime lastDateInQuarter = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter);


			// A unit is skipped when no LME method is defined for the quarter's date range.
			foreach (IUnitStackPipe usp in mp.UnitsStacksPipes_()) 
			{
				if (usp.IsMonMethodDefined_(MonMethodCategory.LME, firstDateInQuarter, lastDateInQuarter)) 
				{
					// Dash-delimited list of fuels already handled for this unit; for example,
					// records PNG, OIL, PNG build "-PNG--OIL-" and the third record is skipped.
					string fuelCodeList = "";

					// Config records with sample heat input or sample volume supply the fuel
					// types; the list starts empty again for each unit.
					foreach (BreezeHourlyConfigRecord record in breezeHourlyConfigRecords.GetListOfRecordsWithParameter(BreezeHourlyParameterEnum.SampleHi, BreezeHourlyParameterEnum.SampleVolume))
					{
						string fuelMatch = "-" + record.FuelType + "-";

						if (fuelCodeList.IndexOf(fuelMatch) < 0) 
						{
							if (usp.IsMonMethodDefined_(MonMethodCategory.CO2M_Only, firstDateInQuarter, lastDateInQuarter)) 
							{
								// The & operator still evaluates the call after an earlier
								// failure, so every fuel and pollutant is processed.
								b_Success = b_Success & PrepareData_OneFuel(mp, usp, firstDateInQuarter, rawHourlyData, reportHourlyData, record.FuelType, DerivedHourlyParameterCodeType.CO2Mass_LME);
							}

							if (usp.IsMonMethodDefined_(MonMethodCategory.NOX_Only, firstDateInQuarter, lastDateInQuarter)) 
							{
								b_Success = b_Success & PrepareData_OneFuel(mp, usp, firstDateInQuarter, rawHourlyData, reportHourlyData, record.FuelType, DerivedHourlyParameterCodeType.NOxMass_LME);
							}

							if (usp.IsMonMethodDefined_(MonMethodCategory.SO2_Only, firstDateInQuarter, lastDateInQuarter)) 
							{
								b_Success = b_Success & PrepareData_OneFuel(mp, usp, firstDateInQuarter, rawHourlyData, reportHourlyData, record.FuelType, DerivedHourlyParameterCodeType.SO2Mass_LME);
							}

							fuelCodeList += fuelMatch;
						}
					}
				}
			}

			return b_Success;
		}

		/// <summary>
		/// Computes one pollutant's hourly mass emissions for one fuel of one unit; it returns true
		/// without touching the report data when the unit never operated in the quarter.
		/// </summary>
		private static bool PrepareData_OneFuel(
			MonitoringPlan mp
			, IUnitStackPipe usp
			, DateTime firstDateInQuarter
			, DPADictionary rawHourlyData
			, DPADictionary reportHourlyData
			, string fuelCode
			, DerivedHourlyParameterCodeType dhvParameterCode
		) 
		{
			bool b_Success = true;
			DateTime lastDateInQuarter = CalendarRoutines.GetLastDateTimeInQuarter(firstDateInQuarter);
			RawKeysAndDPAs rawParms = new RawKeysAndDPAs();
			ReportKeysAndDPAs reportParms = new ReportKeysAndDPAs();

			b_Success = b_Success & rawParms.Setup(mp, usp, rawHourlyData);
			// Both Setup calls run even if the first fails, because & does not short-circuit; any
			// failure skips the whole calculation.
			b_Success = b_Success & reportParms.Setup(mp, usp, dhvParameterCode, fuelCode, firstDateInQuarter, reportHourlyData, KDShortStep.Step1_DataPrep);

			if (b_Success) 
			{
				// Count hours that fell back from controlled to uncontrolled, hours that fell back
				// from plan to table default, and hours left with no rate; the warnings after the
				// loop report them.
				int missingMPCO2DefaultHours = 0;
				int missingUncontrolledDefaultHours = 0;
				int missingAllDefaultHours = 0;

				// A quarter whose op times are all zero or null ends here, before any output
				// arrays are created.
				if (!reportParms.dpaUnitTime.IsAnyValueNonZero())
				{
					return b_Success;
				}

				reportParms.InitMassEmissionDPAs();

				// Fallback rate per fuel code, used only for hours with no plan uncontrolled
				// factor; it stays null for fuel codes not listed, so those hours get no mass.
				decimal? defaultEmissionRate = null;

				// CO2 and NOx table rates apply to PNG, NNG and any oil fuel; SO2 lists PNG, NNG,
				// OIL and DSL separately.
				switch (dhvParameterCode)
				{
					case DerivedHourlyParameterCodeType.CO2Mass_LME:
						{
							if (fuelCode == "PNG" | fuelCode == "NNG")
							{
								defaultEmissionRate = 0.059m;
							}
							else if (FuelCodes.IsOil(fuelCode))
							{
								defaultEmissionRate = 0.081m;
							}

							break;
						}
					case DerivedHourlyParameterCodeType.NOxMass_LME:
						{
							if (fuelCode == "PNG" | fuelCode == "NNG")
							{
								defaultEmissionRate = 0.7m;
							}
							else if (FuelCodes.IsOil(fuelCode))
							{
								defaultEmissionRate = 1.2m;
							}

							break;
						}
					case DerivedHourlyParameterCodeType.SO2Mass_LME:
						{
							if (fuelCode == "PNG")
							{
								defaultEmissionRate = 0.0006m;
							}
							else if (fuelCode == "NNG")
							{
								defaultEmissionRate = 0.06m;
							}
							else if (fuelCode == "OIL")
							{
								defaultEmissionRate = 2.1m;
							}
							else if (fuelCode == "DSL")
							{
								defaultEmissionRate = 0.5m;
							}

							break;
						}
				}

				// Start Calc Emission Rates/Factors, Mass Emissions & Save
				for (int i = 0, loopTo0 = (reportParms.dpaUnitTime.Count - 1); i <= loopTo0; i++)
				{
					// Only hours with both positive unit op time and positive fuel time are
					// computed; other hours keep whatever the arrays already hold.
					if (reportParms.get_IsOpHour(i) && reportParms.get_IsFuelUsageHour(i))
					{
						decimal? emissionRateToUse = null;
						JsonEmissions.OperatingConditionCodeType opConditionCode = JsonEmissions.OperatingConditionCodeType.Unknown;

						// Calc mass emission for NOX hour - Controlled Rate
						if (dhvParameterCode == DerivedHourlyParameterCodeType.NOxMass_LME && rawParms.dpaNOxControlStatus is not null)
						{
							opConditionCode = JsonEmissions.OperatingConditionCodeType.A;

							TermiteDecimal control1 = rawParms.dpaNOxControlStatus.GetValue_Decimal(i);

							if (control1.GetValueOrDefault() != 0 && reportParms.dpaControlledEmissionRateFactorFromMP is not null)
							{
								Common.General.TermiteDecimal controlledEmissionRate = reportParms.dpaControlledEmissionRateFactorFromMP.GetValue_Decimal(i);

								if (controlledEmissionRate.HasValue)
								{
									emissionRateToUse = controlledEmissionRate.Value;
									opConditionCode = JsonEmissions.OperatingConditionCodeType.C;
								}
								else
								{
									missingMPCO2DefaultHours += 1;
								}
							}
						}

						// Uncontrolled rate priority: the plan factor for the hour, then the
						// fuel's table default. If neither exists, the hour is counted as having
						// no rate and is left unwritten.
						if (!emissionRateToUse.HasValue)
						{
							TermiteDecimal v = reportParms.dpaUncontrolledEmissionRateFactorFromMP.GetValue_Decimal(i);

							if (v.HasValue)
							{
								emissionRateToUse = v.Value;
							}
							else if (defaultEmissionRate.HasValue)
							{
								emissionRateToUse = defaultEmissionRate.Value;
								missingUncontrolledDefaultHours += 1;
							}
							else
							{
								missingAllDefaultHours += 1;
							}
						}

						// Holds the factor already written for this hour by an earlier fuel pass
						// or by reported data.
						TermiteDecimal oldEmissionRateFactor = (TermiteDecimal)reportParms.dpaEmissionRateFactor.GetValue_Decimal(i).GetValueOrDefault();

						// A new value replaces the hour only when its rate is higher, so across
						// fuels the largest rate wins. For example, PNG writes 0.059, then an oil
						// pass with 0.081 overwrites it, and a heat input of 100 gives a mass of
						// 0.081 × 100 = 8.1.
						if (emissionRateToUse.HasValue && (!oldEmissionRateFactor.HasValue || emissionRateToUse.Value > oldEmissionRateFactor.GetValueOrDefault()))
						{
							// A null heat input counts as zero, giving zero mass while still
							// recording the rate and fuel code.
							TermiteDecimal unitHeatInput = reportParms.dpaUnitHI.GetValue_Decimal(i);
							decimal massEmission = (emissionRateToUse.Value * unitHeatInput.ValueOrZero);

							reportParms.dpaMassEmission.SetValue(i, (TermiteDecimal)massEmission);
							reportParms.dpaEmissionRateFactor.SetValue(i, (TermiteDecimal)emissionRateToUse);
							reportParms.dpaMassEmissionFuelCode.SetValue(i, fuelCode);

							// Only NOx hours with a control status array carry a code, and the op
							// condition array exists for NOx because its key was set.
							if (opConditionCode != JsonEmissions.OperatingConditionCodeType.Unknown)
							{
								string opConditionCodeString = opConditionCode.ToString();
								reportParms.dpaMassEmissionOpConditionCode.SetValue(i, opConditionCodeString);
							}
						}

					}
				}// End of Processing Loop

				// Rounds every hour, including hours written by earlier fuel passes, using the
				// rounding digits set in InitMassEmissionDPAs.
				reportParms.dpaMassEmission.RoundAllValues();

				// Warnings only; these hours still received a mass from the fallback rate.
				if (missingMPCO2DefaultHours != 0) 
				{
					MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-1427", (String.Format("Controlled(C) NOX emission rate monitoring default is missing in monitor plan for {0} hours; will calculate {1} mass emissions using uncontrolled emission rate", missingMPCO2DefaultHours, dhvParameterCode)), ("Key=" + reportParms.dpaMassEmission.Key), ("Fuel=" + fuelCode));
				}

				if (missingUncontrolledDefaultHours != 0) 
				{
					MessageRaising.RaiseMessage(SeverityLevel.Warning, "BEM-1428", (String.Format("Emission rate monitoring default is not defined in monitor plan for {0} hours; will calculate {1} mass emissions using the default rate from 75.19 Table LM-1, LM-2, or LM-3", missingUncontrolledDefaultHours, dhvParameterCode)), ("Key=" + reportParms.dpaMassEmission.Key), ("Fuel=" + fuelCode));
				}

				// Hours with no rate at all make the call fail, but the arrays are still saved
				// below.
				if (missingAllDefaultHours != 0) 
				{
					MessageRaising.RaiseMessage(SeverityLevel.Serious, "BEM-1429", (String.Format("Emission rate monitoring default is not defined in monitor plan for {0} hours; cannot calculate {1} mass emissions", missingAllDefaultHours, dhvParameterCode)), ("Key=" + reportParms.dpaMassEmission.Key), ("Fuel=" + fuelCode));
					b_Success = false;
				}


				// Save/Updates New Reported Hourly Data DPAs
				reportParms.SaveNewReportDPAs();
			}

			return b_Success;
		}

		#endregion // End Public Functions group
		//----------------------------------------------------------------------------

	}// End of LMEMassEmissions shared class
}// End of Namespace
