/*
 * Adapts a combined daily QA database record, which holds optional zero-level and upscale-level
 * calibration injection sub-records, to the IDailyQAData interface. Most members take an injection
 * level and dispatch to the matching sub-record. Getters fall back to an empty string, null, false
 * or NA when that sub-record is absent, while setters write straight into the wrapped record. The
 * unit/stack/pipe id, parameter name and component type are fixed at construction. A summary time
 * is also computed then: for calibration and interference tests it is the latest of the QA start
 * and the two injection end times. Injection end-time setters can later raise that summary time
 * but never lower it.
 */
using System;
using Lantarel.Breeze.JsonMonPlan;

namespace Lantarel.Breeze.DataImport
{
    using AnalyzerScaleEnum = IDailyQAData.AnalyzerScaleEnum;
    using GasLevelEnum = IDailyQAData.GasLevelEnum;
    using InjectionLevelEnum = IDailyQAData.InjectionLevelEnum;

    public class RawDIWrapperDailyQAData : IDailyQAData
    {
        private string mUnitStackPipeId;
        private ComponentTypeCodeType? mComponentType;
        private string mParamName;
        /// <summary>
        /// The wrapped record. It is internal, so other code in the assembly can reach it. Every
        /// accessor reads and writes through this reference, so setters change the object passed to
        /// the constructor.
        /// </summary>
        internal C7mDBIL.QADailyCombined mRecordData;
        /// <summary>
        /// The latest known activity time. It is set in the constructor and afterwards only ever
        /// raised, by set_Injection_EndTStamp.
        /// </summary>
        private DateTime mSummaryTime;

        /// <summary>
        /// A hidden parameterless constructor, so instances are built through the public
        /// constructor with a non-null record.
        /// </summary>
        private RawDIWrapperDailyQAData()
        {
        }

        public RawDIWrapperDailyQAData(string unitStackPipeId, string desc, ComponentTypeCodeType? compType, C7mDBIL.QADailyCombined qaRecord)
        {
            // The record is required because every member dereferences mRecordData without
            // checking it; the other arguments may be null and are stored as given.
            if( qaRecord == null )
            {
                throw new ArgumentNullException();
            }

            this.mUnitStackPipeId = unitStackPipeId;
            this.mParamName = desc;
            this.mComponentType = compType;
            this.mRecordData = qaRecord;
            // Baseline summary time, before any injection end time is considered.
            this.mSummaryTime = qaRecord.QAStartDateOrMinDate;

            // Only these three test codes extend the summary time, and they are the same codes
            // IsCalibrationTest and IsInterferenceTest recognise; for any other test type the
            // summary time stays at the start date. Example: start 08:00, zero end 08:10 and
            // upscale end 08:25 give 08:25. With no zero sub-record, the zero step leaves 08:00
            // and the upscale step still lifts it to 08:25.
            switch( qaRecord.TestType )
            {
                case "C5CAL":
                case "C5PMCAL":
                case "C5INTFCHK":
                    DateTime zeroTime = qaRecord.ZeroCalRecord?.InjectionEndTStamp ?? DateTime.MinValue;

                    // The lifted comparison is false when the zero sub-record is missing, so a
                    // null sub-record never changes the time.
                    if( qaRecord.ZeroCalRecord?.InjectionEndTStamp > this.mSummaryTime )
                    {
                        this.mSummaryTime = zeroTime;
                    }

                    // A missing upscale sub-record yields MinValue, which can never be greater
                    // than the current summary time, so nothing changes.
                    DateTime upscaleTime = qaRecord.UpscaleCalRecord?.InjectionEndTStamp ?? DateTime.MinValue;

                    if( upscaleTime > this.mSummaryTime )
                    {
                        this.mSummaryTime = upscaleTime;
                    }

                    break;
            }
        }

        #region IDailyQAData Members

        public Int32 AffectedPID
        {
            get
            {
                return this.mRecordData.TagID;
            }
        }

        public AnalyzerScaleEnum AnalyzerScale
        {
            get
            {
                // LOW maps to LOW, and both HIGH and SINGLE map to HIGH, so a single-range
                // analyzer is reported as high scale. Any other value, null included, falls
                // through to NA.
                switch( this.mRecordData.SpanScale )
                {
                    case "LOW":
                        return AnalyzerScaleEnum.LOW;

                    case "HIGH":
                    case "SINGLE":
                        return AnalyzerScaleEnum.HIGH;
                }

                return AnalyzerScaleEnum.NA;
            }
        }

        public String ComponentId
        {
            get
            {
                return this.mRecordData.CID;
            }
            // Writes the record-level CID, not the CID of either injection sub-record that
            // get_Injection_ComponentId reads.
            set
            {
                this.mRecordData.CID = value;
            }
        }

        public ComponentTypeCodeType? ComponentType
        {
            get
            {
                return this.mComponentType;
            }
        }

        /// <summary>
        /// A missing sub-record or an unknown level leaves MinValue. That value goes through the
        /// same IsZeroDate test as a stored date, and a positive test returns null instead of a
        /// date.
        /// </summary>
        public DateTime? get_Cylinder_Expiration(InjectionLevelEnum injLvl)
        {
            DateTime value = DateTime.MinValue;

            switch( injLvl )
            {
                case InjectionLevelEnum.Zero:
                    value = this.mRecordData.ZeroCalRecord?.CylinderExpDate ?? DateTime.MinValue;
                    break;

                case InjectionLevelEnum.Upscale:
                    value = this.mRecordData.UpscaleCalRecord?.CylinderExpDate ?? DateTime.MinValue;
                    break;
            }

            if( ZaltaDex.UtilityFunctions.IsZeroDate( value ) )
            {
                return null;
            }

            return value;
        }
        /// <summary>
        /// A null value is stored as DateTime.MinValue. Unlike the getter, this dereferences the
        /// sub-record directly and has no try block, so the record for the chosen level must exist
        /// or a NullReferenceException reaches the caller. An unknown level writes nothing.
        /// </summary>
        public void set_Cylinder_Expiration(InjectionLevelEnum injLvl, DateTime? value)
        {
            switch( injLvl )
            {
                case InjectionLevelEnum.Zero:
                    this.mRecordData.ZeroCalRecord.CylinderExpDate = value ?? DateTime.MinValue;
                    break;

                case InjectionLevelEnum.Upscale:
                    this.mRecordData.UpscaleCalRecord.CylinderExpDate = value ?? DateTime.MinValue;
                    break;
            }
        }

        /// <summary>
        /// A missing sub-record or an unknown level yields an empty string, so callers never
        /// receive null from this getter.
        /// </summary>
        public String get_Cylinder_GasTypeCode(InjectionLevelEnum injLvl)
        {
            switch( injLvl )
            {
                case InjectionLevelEnum.Zero:
                    return this.mRecordData.ZeroCalRecord?.CylinderGasTypeCode ?? String.Empty;

                case InjectionLevelEnum.Upscale:
                    return this.mRecordData.UpscaleCalRecord?.CylinderGasTypeCode ?? String.Empty;
            }

            return String.Empty;
        }
        /// <summary>
        /// A null value is stored as an empty string, matching the getter's fallback. There is no
        /// try block, so the sub-record for the chosen level must exist or the write throws.
        /// </summary>
        public void set_Cylinder_GasTypeCode(InjectionLevelEnum injLvl, String value)
        {
            switch( injLvl )
            {
                case InjectionLevelEnum.Zero:
                    this.mRecordData.ZeroCalRecord.CylinderGasTypeCode = value ?? String.Empty;
                    break;

                case InjectionLevelEnum.Upscale:
                    this.mRecordData.UpscaleCalRecord.CylinderGasTypeCode = value ?? String.Empty;
                    break;
            }
        }

        /// <summary>
        /// Same fallbacks as the gas type getter: an empty string for a missing sub-record or an
        /// unknown level.
        /// </summary>
        public String get_Cylinder_ID(InjectionLevelEnum injLvl)
        {
            switch( injLvl )
            {
                case InjectionLevelEnum.Zero:
                    return this.mRecordData.ZeroCalRecord?.CylinderID ?? String.Empty;

                case InjectionLevelEnum.Upscale:
                    return this.mRecordData.UpscaleCalRecord?.CylinderID ?? String.Empty;
            }

            return String.Empty;
        }
        /// <summary>
        /// Same rules as the gas type setter: null becomes an empty string, and the chosen
        /// sub-record must exist.
        /// </summary>
        public void set_Cylinder_ID(InjectionLevelEnum injLvl, String value)
        {
            switch( injLvl )
            {
                case InjectionLevelEnum.Zero:
                    this.mRecordData.ZeroCalRecord.CylinderID = value ?? String.Empty;
                    break;

                case InjectionLevelEnum.Upscale:
                    this.mRecordData.UpscaleCalRecord.CylinderID = value ?? String.Empty;
                    break;
            }
        }

        /// <summary>
        /// Same empty-string fallbacks as the other cylinder getters.
        /// </summary>
        public String get_Cylinder_VendorID(InjectionLevelEnum injLvl)
        {
            switch( injLvl )
            {
                case InjectionLevelEnum.Zero:
                    return this.mRecordData.ZeroCalRecord?.CylinderVendorID ?? String.Empty;

                case InjectionLevelEnum.Upscale:
                    return this.mRecordData.UpscaleCalRecord?.CylinderVendorID ?? String.Empty;
            }

            return String.Empty;
        }
        /// <summary>
        /// Same rules as the other cylinder setters: null becomes an empty string, and the chosen
        /// sub-record must exist.
        /// </summary>
        public void set_Cylinder_VendorID(InjectionLevelEnum injLvl, String value)
        {
            switch( injLvl )
            {
                case InjectionLevelEnum.Zero:
                    this.mRecordData.ZeroCalRecord.CylinderVendorID = value ?? String.Empty;
                    break;

                case InjectionLevelEnum.Upscale:
                    this.mRecordData.UpscaleCalRecord.CylinderVendorID = value ?? String.Empty;
                    break;
            }
        }

        /// <summary>
        /// Both the sub-record and its GUID must be present. A sub-record without a GUID counts as
        /// absent here, which also makes InstrumentSpan, IsTestOffline and RecordTime skip it.
        /// </summary>
        public Boolean HasUpscaleInjectionRecord
        {
            get
            {
                Boolean recordPresent = this.mRecordData.UpscaleCalRecord != null;
                Boolean hasReferenceDataId = this.mRecordData.UpscaleRecordGUID != null;

                return recordPresent && hasReferenceDataId;
            }
        }

        /// <summary>
        /// Returns an empty string rather than null when no GUID is stored.
        /// </summary>
        public String UpscaleInjectionRecordId
        {
            get
            {
                return this.mRecordData.UpscaleRecordGUID ?? String.Empty;
            }
        }

        /// <summary>
        /// The raw sub-record for code in this assembly. It may be null, and unlike
        /// HasUpscaleInjectionRecord it ignores the GUID.
        /// </summary>
        internal C7mDBIL.QACalRecord UpscaleInjectionRecord
        {
            get
            {
                return this.mRecordData.UpscaleCalRecord;
            }
        }

        /// <summary>
        /// Same two-part test as HasUpscaleInjectionRecord, applied to the zero side.
        /// </summary>
        public Boolean HasZeroInjectionRecord
        {
            get
            {
                Boolean recordPresent = this.mRecordData.ZeroCalRecord != null;
                Boolean hasReferenceDataId = this.mRecordData.ZeroRecordGUID != null;

                return recordPresent && hasReferenceDataId;
            }
        }

        public String ZeroInjectionRecordId
        {
            get
            {
                return this.mRecordData.ZeroRecordGUID ?? String.Empty;
            }
        }

        internal C7mDBIL.QACalRecord ZeroInjectionRecord
        {
            get
            {
                return this.mRecordData.ZeroCalRecord;
            }
        }

        /// <summary>
        /// Reads the CID of the sub-record for the given level, which is a separate field from the
        /// record-level ComponentId.
        /// </summary>
        public String get_Injection_ComponentId(InjectionLevelEnum injLvl)
        {
            switch( injLvl )
            {
                case InjectionLevelEnum.Zero:
                    return this.mRecordData.ZeroCalRecord?.CID ?? String.Empty;

                case InjectionLevelEnum.Upscale:
                    return this.mRecordData.UpscaleCalRecord?.CID ?? String.Empty;
            }

            return String.Empty;
        }
        /// <summary>
        /// Ignores injLvl and writes the record-level CID, the same field the ComponentId setter
        /// changes.
        /// </summary>
        public void set_Injection_ComponentId(InjectionLevelEnum injLvl, String value)
        {
            this.mRecordData.CID = value;
        }

        /// <summary>
        /// Drift is always reported as absolute, and the setter below discards its argument.
        /// </summary>
        public Boolean get_Injection_AbsoluteDrift(InjectionLevelEnum injLvl)
        {
            return true;
        }
        public void set_Injection_AbsoluteDrift(InjectionLevelEnum injLvl, Boolean value)
        {
            // Data not tracked, defaults to absolute (true)
        }

        /// <summary>
        /// Going through dynamic converts, at run time, whatever type the sub-record stores into
        /// decimal?. A missing sub-record gives null directly, and so does an unknown level. A
        /// failed conversion is swallowed by the catch and also gives null.
        /// </summary>
        public decimal? get_Injection_AllowableDrift(InjectionLevelEnum injLvl)
        {
            try
            {
                switch( injLvl )
                {
                    case InjectionLevelEnum.Zero:
                        return (decimal?)(dynamic)this.mRecordData.ZeroCalRecord?.AllowableDrift;

                    case InjectionLevelEnum.Upscale:
                        return (decimal?)(dynamic)this.mRecordData.UpscaleCalRecord?.AllowableDrift;
                }
            }
            catch { }

            return null;
        }
        /// <summary>
        /// The try block turns a missing sub-record into a silent no-op instead of an exception.
        /// </summary>
        public void set_Injection_AllowableDrift(InjectionLevelEnum injLvl, decimal? value)
        {
            try
            {
                switch( injLvl )
                {
                    case InjectionLevelEnum.Zero:
                        this.mRecordData.ZeroCalRecord.AllowableDrift = (Decimal?)value;
                        break;

                    case InjectionLevelEnum.Upscale:
                        this.mRecordData.UpscaleCalRecord.AllowableDrift = (Decimal?)value;
                        break;
                }
            }
            catch { }
        }

        /// <summary>
        /// Returns null when the sub-record is missing or the level is unknown.
        /// </summary>
        public DateTime? get_Injection_EndTStamp(IDailyQAData.InjectionLevelEnum injLvl)
        {
            try
            {
                switch( injLvl )
                {
                    case InjectionLevelEnum.Zero:
                        return this.mRecordData.ZeroCalRecord?.InjectionEndTStamp;

                    case InjectionLevelEnum.Upscale:
                        return this.mRecordData.UpscaleCalRecord?.InjectionEndTStamp;
                }
            }
            catch { }

            return null;
        }
        /// <summary>
        /// A null value is written as default(DateTime), which is DateTime.MinValue.
        /// </summary>
        public void set_Injection_EndTStamp(InjectionLevelEnum injLvl, DateTime? value)
        {
            try
            {
                switch( injLvl )
                {
                    case InjectionLevelEnum.Zero:
                        this.mRecordData.ZeroCalRecord.InjectionEndTStamp = value.GetValueOrDefault();
                        break;

                    case InjectionLevelEnum.Upscale:
                        this.mRecordData.UpscaleCalRecord.InjectionEndTStamp = value.GetValueOrDefault();
                        break;
                }
            }
            catch { }

            //Increase the summary if necessary
            if( value.HasValue && value.GetValueOrDefault() > this.mSummaryTime )
            {
                // This runs after the try block, so the summary time rises even when the write
                // failed because the sub-record is missing. It never falls: setting 07:00 when the
                // summary is 08:25 leaves 08:25.
                this.mSummaryTime = value.GetValueOrDefault();
            }
        }

        /// <summary>
        /// Casting through dynamic to a non-nullable Boolean throws when the flag, or the whole
        /// sub-record, is null. The catch turns that into false, so a null flag and a false flag
        /// cannot be told apart here. The other fail-flag getters and get_Injection_Manual use the
        /// same pattern.
        /// </summary>
        public Boolean get_Injection_FailAbove(InjectionLevelEnum injLvl)
        {
            try
            {
                switch( injLvl )
                {
                    case InjectionLevelEnum.Zero:
                        return (Boolean)(dynamic)this.mRecordData.ZeroCalRecord?.FailAbove;

                    case InjectionLevelEnum.Upscale:
                        return (Boolean)(dynamic)this.mRecordData.UpscaleCalRecord?.FailAbove;
                }
            }
            catch { }

            return false;
        }
        /// <summary>
        /// Stores the flag as a nullable value. A missing sub-record makes the write a silent
        /// no-op.
        /// </summary>
        public void set_Injection_FailAbove(InjectionLevelEnum injLvl, Boolean value)
        {
            try
            {
                switch( injLvl )
                {
                    case InjectionLevelEnum.Zero:
                        this.mRecordData.ZeroCalRecord.FailAbove = (Boolean?)value;
                        break;

                    case InjectionLevelEnum.Upscale:
                        this.mRecordData.UpscaleCalRecord.FailAbove = (Boolean?)value;
                        break;
                }
            }
            catch { }
        }

        /// <summary>
        /// Same null-to-false behaviour as get_Injection_FailAbove.
        /// </summary>
        public Boolean get_Injection_FailBelow(InjectionLevelEnum injLvl)
        {
            try
            {
                switch( injLvl )
                {
                    case InjectionLevelEnum.Zero:
                        return (Boolean)(dynamic)this.mRecordData.ZeroCalRecord?.FailBelow;

                    case InjectionLevelEnum.Upscale:
                        return (Boolean)(dynamic)this.mRecordData.UpscaleCalRecord?.FailBelow;
                }
            }
            catch { }

            return false;
        }
        public void set_Injection_FailBelow(InjectionLevelEnum injLvl, Boolean value)
        {
            try
            {
                switch( injLvl )
                {
                    case InjectionLevelEnum.Zero:
                        this.mRecordData.ZeroCalRecord.FailBelow = (Boolean?)value;
                        break;

                    case InjectionLevelEnum.Upscale:
                        this.mRecordData.UpscaleCalRecord.FailBelow = (Boolean?)value;
                        break;
                }
            }
            catch { }
        }

        /// <summary>
        /// Same null-to-false behaviour as get_Injection_FailAbove, applied to the expired-cylinder
        /// flag.
        /// </summary>
        public Boolean get_Injection_FailExpired(InjectionLevelEnum injLvl)
        {
            try
            {
                switch( injLvl )
                {
                    case InjectionLevelEnum.Zero:
                        return (Boolean)(dynamic)this.mRecordData.ZeroCalRecord?.FailExpiredCylinder;

                    case InjectionLevelEnum.Upscale:
                        return (Boolean)(dynamic)this.mRecordData.UpscaleCalRecord?.FailExpiredCylinder;
                }
            }
            catch { }

            return false;
        }
        public void set_Injection_FailExpired(InjectionLevelEnum injLvl, Boolean value)
        {
            try
            {
                switch( injLvl )
                {
                    case InjectionLevelEnum.Zero:
                        this.mRecordData.ZeroCalRecord.FailExpiredCylinder = (Boolean?)value;
                        break;

                    case InjectionLevelEnum.Upscale:
                        this.mRecordData.UpscaleCalRecord.FailExpiredCylinder = (Boolean?)value;
                        break;
                }
            }
            catch { }
        }

        /// <summary>
        /// Same null-to-false behaviour as get_Injection_FailAbove.
        /// </summary>
        public Boolean get_Injection_FailOOC(InjectionLevelEnum injLvl)
        {
            try
            {
                switch( injLvl )
                {
                    case InjectionLevelEnum.Zero:
                        return (Boolean)(dynamic)this.mRecordData.ZeroCalRecord?.FailOOC;

                    case InjectionLevelEnum.Upscale:
                        return (Boolean)(dynamic)this.mRecordData.UpscaleCalRecord?.FailOOC;
                }
            }
            catch { }

            return false;
        }
        public void set_Injection_FailOOC(InjectionLevelEnum injLvl, Boolean value)
        {
            try
            {
                switch( injLvl )
                {
                    case InjectionLevelEnum.Zero:
                        this.mRecordData.ZeroCalRecord.FailOOC = (Boolean?)value;
                        break;

                    case InjectionLevelEnum.Upscale:
                        this.mRecordData.UpscaleCalRecord.FailOOC = (Boolean?)value;
                        break;
                }
            }
            catch { }
        }

        /// <summary>
        /// Same null-to-false behaviour as get_Injection_FailAbove.
        /// </summary>
        public Boolean get_Injection_FailOOC5Day(InjectionLevelEnum injLvl)
        {
            try
            {
                switch( injLvl )
                {
                    case InjectionLevelEnum.Zero:
                        return (Boolean)(dynamic)this.mRecordData.ZeroCalRecord?.FailOOC5Day;

                    case InjectionLevelEnum.Upscale:
                        return (Boolean)(dynamic)this.mRecordData.UpscaleCalRecord?.FailOOC5Day;
                }
            }
            catch { }

            return false;
        }
        public void set_Injection_FailOOC5Day(InjectionLevelEnum injLvl, Boolean value)
        {
            try
            {
                switch( injLvl )
                {
                    case InjectionLevelEnum.Zero:
                        this.mRecordData.ZeroCalRecord.FailOOC5Day = (Boolean?)value;
                        break;

                    case InjectionLevelEnum.Upscale:
                        this.mRecordData.UpscaleCalRecord.FailOOC5Day = (Boolean?)value;
                        break;
                }
            }
            catch { }
        }

        /// <summary>
        /// Converts through the member name string, so the mapping depends on CalGasLevel keeping
        /// the names Invalid, Zero, Mid and High. A missing sub-record, an unknown level or any
        /// other name gives NA.
        /// </summary>
        public GasLevelEnum get_Injection_GasLevel(InjectionLevelEnum injLvl)
        {
            C7mDBIL.CalGasLevel dbLevel = C7mDBIL.CalGasLevel.Invalid;

            switch( injLvl )
            {
                case InjectionLevelEnum.Zero:
                    dbLevel = this.mRecordData.ZeroCalRecord?.GasLevel ?? C7mDBIL.CalGasLevel.Invalid;
                    break;

                case InjectionLevelEnum.Upscale:
                    dbLevel = this.mRecordData.UpscaleCalRecord?.GasLevel ?? C7mDBIL.CalGasLevel.Invalid;
                    break;
            }

            switch( dbLevel.ToString() )
            {
                case "Invalid":
                    return GasLevelEnum.NA;

                case "Zero":
                    return GasLevelEnum.ZERO;

                case "Mid":
                    return GasLevelEnum.MID;

                case "High":
                    return GasLevelEnum.HIGH;
            }

            return GasLevelEnum.NA;
        }
        /// <summary>
        /// Maps the interface enum back to the database enum before touching the record, treating
        /// out-of-range values like NA. The write itself is a no-op if the sub-record is missing.
        /// </summary>
        public void set_Injection_GasLevel(InjectionLevelEnum injLvl, GasLevelEnum value)
        {
            C7mDBIL.CalGasLevel level;

            switch( value )
            {
                case GasLevelEnum.NA:
                    level = C7mDBIL.CalGasLevel.Invalid;
                    break;

                case GasLevelEnum.ZERO:
                    level = C7mDBIL.CalGasLevel.Zero;
                    break;

                case GasLevelEnum.MID:
                    level = C7mDBIL.CalGasLevel.Mid;
                    break;

                case GasLevelEnum.HIGH:
                    level = C7mDBIL.CalGasLevel.High;
                    break;

                default:
                    level = C7mDBIL.CalGasLevel.Invalid;
                    break;
            }

            try
            {
                switch( injLvl )
                {
                    case InjectionLevelEnum.Zero:
                        this.mRecordData.ZeroCalRecord.GasLevel = level;
                        break;

                    case InjectionLevelEnum.Upscale:
                        this.mRecordData.UpscaleCalRecord.GasLevel = level;
                        break;
                }
            }
            catch { }
        }

        /// <summary>
        /// Same null-to-false conversion as the fail-flag getters.
        /// </summary>
        public Boolean get_Injection_Manual(InjectionLevelEnum injLvl)
        {
            try
            {
                switch( injLvl )
                {
                    case InjectionLevelEnum.Zero:
                        return (Boolean)(dynamic)this.mRecordData.ZeroCalRecord?.Manual;

                    case InjectionLevelEnum.Upscale:
                        return (Boolean)(dynamic)this.mRecordData.UpscaleCalRecord?.Manual;
                }
            }
            catch { }

            return false;
        }
        public void set_Injection_Manual(InjectionLevelEnum injLvl, Boolean value)
        {
            try
            {
                switch( injLvl )
                {
                    case InjectionLevelEnum.Zero:
                        this.mRecordData.ZeroCalRecord.Manual = (Boolean?)value;
                        break;

                    case InjectionLevelEnum.Upscale:
                        this.mRecordData.UpscaleCalRecord.Manual = (Boolean?)value;
                        break;
                }
            }
            catch { }
        }

        /// <summary>
        /// Same dynamic conversion and null fallbacks as get_Injection_AllowableDrift.
        /// </summary>
        public decimal? get_Injection_MeasuredValue(InjectionLevelEnum injLvl)
        {
            try
            {
                switch( injLvl )
                {
                    case InjectionLevelEnum.Zero:
                        return (Decimal?)(dynamic)this.mRecordData.ZeroCalRecord?.MeasValue;

                    case InjectionLevelEnum.Upscale:
                        return (Decimal?)(dynamic)this.mRecordData.UpscaleCalRecord?.MeasValue;
                }
            }
            catch { }

            return null;
        }
        /// <summary>
        /// Stores the value unchanged, null included. A missing sub-record makes this a silent
        /// no-op.
        /// </summary>
        public void set_Injection_MeasuredValue(InjectionLevelEnum injLvl, decimal? value)
        {
            try
            {
                switch( injLvl )
                {
                    case InjectionLevelEnum.Zero:
                        this.mRecordData.ZeroCalRecord.MeasValue = value;
                        break;

                    case InjectionLevelEnum.Upscale:
                        this.mRecordData.UpscaleCalRecord.MeasValue = value;
                        break;
                }
            }
            catch { }
        }

        /// <summary>
        /// Same dynamic conversion and null fallbacks as get_Injection_AllowableDrift.
        /// </summary>
        public decimal? get_Injection_ReferenceValue(InjectionLevelEnum injLvl)
        {
            try
            {
                switch( injLvl )
                {
                    case InjectionLevelEnum.Zero:
                        return (Decimal?)(dynamic)this.mRecordData.ZeroCalRecord?.RefValue;

                    case InjectionLevelEnum.Upscale:
                        return (Decimal?)(dynamic)this.mRecordData.UpscaleCalRecord?.RefValue;
                }
            }
            catch { }

            return null;
        }
        public void set_Injection_ReferenceValue(InjectionLevelEnum injLvl, decimal? value)
        {
            try
            {
                switch( injLvl )
                {
                    case InjectionLevelEnum.Zero:
                        this.mRecordData.ZeroCalRecord.RefValue = value;
                        break;

                    case InjectionLevelEnum.Upscale:
                        this.mRecordData.UpscaleCalRecord.RefValue = (Decimal?)value;
                        break;
                }
            }
            catch { }
        }

        /// <summary>
        /// Reads from the zero sub-record when it passes HasZeroInjectionRecord, otherwise from the
        /// upscale one. Returns null when neither qualifies or the conversion fails.
        /// </summary>
        public decimal? InstrumentSpan
        {
            get
            {
                //Get from whatever record we have
                try
                {
                    if( this.HasZeroInjectionRecord )
                    {
                        return (Decimal?)(dynamic)this.mRecordData.ZeroCalRecord.InstrumentSpan;
                    }
                    else if( this.HasUpscaleInjectionRecord )
                    {
                        return (Decimal?)(dynamic)this.mRecordData.UpscaleCalRecord.InstrumentSpan;
                    }
                }
                catch { }

                return null;
            }
            // Writes both sub-records, so either one the getter picks agrees. Both writes share
            // one try block, so with no zero sub-record the exception skips the upscale write as
            // well.
            set
            {
                //Set them both
                try
                {
                    this.mRecordData.ZeroCalRecord.InstrumentSpan = (Decimal?)value;
                    this.mRecordData.UpscaleCalRecord.InstrumentSpan = (Decimal?)value;
                }
                catch { }
            }
        }

        /// <summary>
        /// Only C5CAL and C5PMCAL count here. C5INTFCHK is reported by IsInterferenceTest instead,
        /// and any other code, null included, is neither.
        /// </summary>
        public Boolean IsCalibrationTest
        {
            get
            {
                switch( this.mRecordData.TestType )
                {
                    case "C5CAL":
                    case "C5PMCAL":
                        return true;
                }

                return false;
            }
        }

        public Boolean IsInterferenceTest
        {
            get
            {
                switch( this.mRecordData.TestType )
                {
                    case "C5INTFCHK":
                        return true;
                }

                return false;
            }
        }

        /// <summary>
        /// The status comes from the same sub-record the InstrumentSpan getter would pick. Only an
        /// explicit Offline gives true. Online, Unknown, any other status, and the case with no
        /// qualifying sub-record all give false.
        /// </summary>
        public Boolean IsTestOffline
        {
            get
            {
                C7mDBIL.CalOnlineStatus status = C7mDBIL.CalOnlineStatus.Unknown;

                try
                {
                    if( this.HasZeroInjectionRecord )
                    {
                        status = this.mRecordData.ZeroCalRecord.OnlineStatus;
                    }
                    else if( this.HasUpscaleInjectionRecord )
                    {
                        status = this.mRecordData.UpscaleCalRecord.OnlineStatus;
                    }
                }
                catch { }

                switch( status )
                {
                    case C7mDBIL.CalOnlineStatus.Online:
                        return false;

                    case C7mDBIL.CalOnlineStatus.Offline:
                        return true;
                }

                return false;
            }
            // Writes both sub-records, zero first, in one try block, so a missing zero sub-record
            // leaves the upscale status unchanged.
            set
            {
                try
                {
                    if( value )
                    {
                        this.mRecordData.ZeroCalRecord.OnlineStatus = C7mDBIL.CalOnlineStatus.Offline;
                        this.mRecordData.UpscaleCalRecord.OnlineStatus = C7mDBIL.CalOnlineStatus.Offline;
                    }
                    else
                    {
                        this.mRecordData.ZeroCalRecord.OnlineStatus = C7mDBIL.CalOnlineStatus.Online;
                        this.mRecordData.UpscaleCalRecord.OnlineStatus = C7mDBIL.CalOnlineStatus.Online;
                    }
                }
                catch { }
            }
        }

        public String ParamName
        {
            get
            {
                return this.mParamName;
            }
        }

        /// <summary>
        /// Uses the start date of the preferred sub-record, not the record-level
        /// QAStartDateOrMinDate that the constructor uses for SummaryTime. Returns MinValue when
        /// neither sub-record qualifies.
        /// </summary>
        public DateTime RecordTime
        {
            get
            {
                if( this.HasZeroInjectionRecord )
                {
                    return this.mRecordData.ZeroCalRecord.QAStartDate;
                }
                else if( this.HasUpscaleInjectionRecord )
                {
                    return this.mRecordData.UpscaleCalRecord.QAStartDate;
                }

                return DateTime.MinValue;
            }
        }

        /// <summary>
        /// Fixed by the constructor and raised only by set_Injection_EndTStamp; see those two for
        /// how it is derived.
        /// </summary>
        public DateTime SummaryTime
        {
            get
            {
                return this.mSummaryTime;
            }
        }

        public String UnitStackPipeId
        {
            get
            {
                return this.mUnitStackPipeId;
            }
        }

        #endregion
    }
}
