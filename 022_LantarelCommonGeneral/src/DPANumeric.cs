/*
 * Stores a numeric time series whose element type must be double, int, TermiteDecimal or
 * TermiteDecimalMC, and converts between that type and the decimal wrapper types on every read and
 * write. The constructor sets exactly one type flag or throws, so every later method branches on
 * those flags and casts the array through object to its concrete element type. Cloning and
 * CopyFrom follow the non-numeric series, rounding uses a digit count taken from a format string,
 * and the zero checks treat null wrapper values as zero.
 */
using System;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace Lantarel.Common.General
{
	/// <summary>
	/// DPANumeric numeric of type T; where T is of type: Double, Int, TermiteDecimal, or TermiteDecimalMC
	/// </summary>
	public class DPANumeric<T> : DPACyclicBase<T>, ICloneable, IDPANumeric, IDPA
	{

		/// <summary>
		/// Null means no rounding digits are set, so RoundAllValues() without an argument does
		/// nothing.
		/// </summary>
		protected int? mRoundingDigits;
		/// <summary>
		/// Only one of these four flags is true; it is fixed for the instance's lifetime.
		/// </summary>
		protected readonly bool mIsDataPointTypeDouble;
		protected readonly bool mIsDataPointTypeInteger;
		protected readonly bool mIsDataPointTypeTermiteDecimal;
		protected readonly bool mIsDataPointTypeTermiteDecimalMC;

		public DPANumeric(string description, DateTime firstDateInQuarter, string key) : this(description, firstDateInQuarter, CalendarRoutines.GetHoursInQuarter(firstDateInQuarter), new TimeInterval(1, DateInterval.Hour), key)
		{
		}

		/// <summary>
		/// Any other T throws InvalidOperationException here, before an instance exists.
		/// </summary>
		public DPANumeric(string description, DateTime beginDate, int count, TimeInterval interval, string key) : base(description, beginDate, count, interval, key)
		{
			if (typeof(T) == typeof(double))
			{
				mIsDataPointTypeDouble = true;
			}
			else if (typeof(T) == typeof(int))
			{
				mIsDataPointTypeInteger = true;
			}
			else if (typeof(T) == typeof(TermiteDecimal))
			{
				mIsDataPointTypeTermiteDecimal = true;
			}
			else if (typeof(T) == typeof(TermiteDecimalMC))
			{
				mIsDataPointTypeTermiteDecimalMC = true;
			}
			else
			{
				throw new InvalidOperationException($"Type '{typeof(T).FullName}' is not supported by '{GetType().FullName}'. [CGL-0049]");
			}
		}

		public override bool IsDPANumeric => true;

		public override IDPA CloneO(string newKey)
		{
			return Clone(newKey);
		}

		public object Clone()
		{
			return Clone(mKey);
		}
		/// <param name="newKey">The key for the destination DPA. Data points will be cloned from DPA with mKey to DPA with the specified key.</param>
		public DPANumeric<T> Clone(string newKey)
		{
			var ret = new DPANumeric<T>(mDescription, mBeginDate, mCount, mInterval, newKey);
			if (mDataPoints != null)
			{
				// Only element 0 decides the path, and every element is cloned without a null
				// check.
				if (mDataPoints[0] is ICloneable)
				{
					for (int i = 0, loopTo = mCount - 1; i <= loopTo; i++)
						ret.mDataPoints[i] = (T)((ICloneable)mDataPoints[i]).Clone();
				}
				else
				{
					Array.Copy(mDataPoints, ret.mDataPoints, mCount);
				}
			}

			return ret;
		}

		public void CopyFrom(DPANumeric<T> sourceDPA)
		{
			if (sourceDPA.BeginDate < BeginDate || sourceDPA.EndDate > EndDate)
			{
				throw new ArgumentException("Can't copy data from source DPA that is outside the date/time range of the destination DPA. [BOD-0061]");
			}
			int destIndex;

			// With matching intervals the whole source goes in as one block starting at the slot
			// of the source's begin date.
			if (Interval == sourceDPA.Interval)
			{
				destIndex = IndexForTimestamp(sourceDPA.BeginDate);
				Array.Copy(sourceDPA.mDataPoints, 0, mDataPoints, destIndex, sourceDPA.Count);
			}
			else
			{
				// Points are placed one by one in ascending order, so a later source point
				// overwrites an earlier one that maps to the same slot.
				for (int i = 0, loopTo = sourceDPA.Count - 1; i <= loopTo; i++)
				{
					destIndex = IndexForTimestamp(sourceDPA.TimestampForIndex(i));
					mDataPoints[destIndex] = sourceDPA.mDataPoints[i];
				}
			}
		}

		/// <summary>
		/// Returns true when the count is zero, and stops at the first nonzero value. An int series
		/// holding 0, 0 and 3 returns false at the third slot.
		/// </summary>
		public bool AreAllValuesNullOrZero()
		{
			if (mIsDataPointTypeDouble)
			{
				var DPointsD = (double[])(object)mDataPoints;
				for (int i = 0, loopTo = mCount - 1; i <= loopTo; i++)
				{
					if (DPointsD[i] != 0.0)
						return false;
				}
			}
			else if (mIsDataPointTypeInteger)
			{
				var DPointsI = (int[])(object)mDataPoints;
				for (int i = 0, loopTo1 = mCount - 1; i <= loopTo1; i++)
				{
					if (DPointsI[i] != 0)
						return false;
				}
			}
			else if (mIsDataPointTypeTermiteDecimal)
			{
				var DPointsTD = (TermiteDecimal[])(object)mDataPoints;
				for (int i = 0, loopTo2 = mCount - 1; i <= loopTo2; i++)
				{
					// ValueOrZero makes a null wrapper count as zero here.
					if (DPointsTD[i].ValueOrZero != 0M)
						return false;
				}
			}
			else if (mIsDataPointTypeTermiteDecimalMC)
			{
				var DPointsVMC = (TermiteDecimalMC[])(object)mDataPoints;
				for (int i = 0, loopTo3 = mCount - 1; i <= loopTo3; i++)
				{
					if (DPointsVMC[i].ValueOrZero != 0M)
						return false;
				}
			}

			return true;
		}

		public bool IsAnyValueNonZero()
		{
			return !AreAllValuesNullOrZero();
		}

		public TermiteDecimal GetValue_Decimal(DateTime tstamp)
		{
			return GetValue_Decimal(IndexForTimestamp(tstamp));
		}

		public TermiteDecimal GetValue_Decimal(int index)
		{
			if (mIsDataPointTypeDouble)
			{
				// The conversion from double to decimal throws OverflowException for NaN, infinity
				// or values outside the decimal range.
				return (TermiteDecimal)(decimal)(double)(object)mDataPoints[index];
			}
			else if (mIsDataPointTypeInteger)
			{
				return (TermiteDecimal)(decimal)(int)(object)mDataPoints[index];
			}
			else if (mIsDataPointTypeTermiteDecimal)
			{
				return (TermiteDecimal)(object)mDataPoints[index];
			}
			else if (mIsDataPointTypeTermiteDecimalMC)
			{
				return (TermiteDecimal)(TermiteDecimalMC)(object)mDataPoints[index];
			}
			else
			{
				return default;
			}
		}
		public TermiteDecimalMC GetVMC_DecimalMC(DateTime tstamp)
		{
			return GetVMC_DecimalMC(IndexForTimestamp(tstamp));
		}

		public TermiteDecimalMC GetVMC_DecimalMC(int index)
		{
			if (mIsDataPointTypeDouble)
				return (TermiteDecimalMC)(decimal)(double)(object)mDataPoints[index];
			else if (mIsDataPointTypeInteger)
				return (TermiteDecimalMC)(decimal)(int)(object)mDataPoints[index];
			else if (mIsDataPointTypeTermiteDecimal)
				return (TermiteDecimalMC)(TermiteDecimal)(object)mDataPoints[index];
			else if (mIsDataPointTypeTermiteDecimalMC)
				return (TermiteDecimalMC)(object)mDataPoints[index];
			else
				return default;
		}

		/// <summary>
		/// Does nothing until RoundingDigits or SetRoundingDigits has supplied a digit count.
		/// </summary>
		public void RoundAllValues()
		{
			if (mRoundingDigits.HasValue)
			{
				RoundAllValues(mRoundingDigits.Value);
			}
		}

		public void RoundAllValues(int digits)
		{

			// An int series has no branch, so its values stay unchanged.
			if (mIsDataPointTypeDouble)
			{
				var dPointsD = (double[])(object)mDataPoints;
				for (int i = 0, loopTo = mCount - 1; i <= loopTo; i++)
				{
					// Rounds midpoints away from zero: 2.345 with 2 digits becomes 2.35, not the
					// banker's 2.34.
					dPointsD[i] = Math.Round(dPointsD[i], digits, MidpointRounding.AwayFromZero);
				}
			}
			else if (mIsDataPointTypeTermiteDecimal)
			{
				var dPointsTD = (TermiteDecimal[])(object)mDataPoints;
				for (int i = 0, loopTo1 = mCount - 1; i <= loopTo1; i++)
				{
					// Null and zero entries are left unchanged, so a null value stays null.
					if (!dPointsTD[i].IsNullOrZero)
						dPointsTD[i].Value = Math.Round(dPointsTD[i].Value, digits, MidpointRounding.AwayFromZero);
				}
			}
			else if (mIsDataPointTypeTermiteDecimalMC)
			{
				var dPointsVMC = (TermiteDecimalMC[])(object)mDataPoints;
				for (int i = 0, loopTo2 = mCount - 1; i <= loopTo2; i++)
				{
					if (!dPointsVMC[i].IsNullOrZero)
						dPointsVMC[i].Value = Math.Round(dPointsVMC[i].Value, digits, MidpointRounding.AwayFromZero);
				}
			}
		}

		public int? RoundingDigits
		{
			get
			{
				return mRoundingDigits;
			}
			set
			{
				mRoundingDigits = value;
			}
		}

		/// <summary>
		/// Counts the zeros that follow the decimal point in a numeric format string. For "0.00"
		/// the dot is at index 1, and indexes 2 and 3 are both '0', so the result is 2.
		/// </summary>
		public void SetRoundingDigits(string formatString)
		{
			if (string.IsNullOrEmpty(formatString))
			{
				// An empty or null string clears the setting.
				mRoundingDigits = null;
				return;
			}
			// A non-numeric string such as "#,##0.00" leaves the previous value unchanged.
			if (Information.IsNumeric(formatString))
			{
				mRoundingDigits = 0;
				int i = formatString.IndexOf('.');
				if (i >= 0)
				{
					// Counting stops at the first character that is not '0': "0.05" gives 1, and
					// "12" with no dot gives 0.
					for (int j = i + 1, loopTo = formatString.Length - 1; j <= loopTo; j++)
					{
						if (formatString[j] != '0')
							break;
						mRoundingDigits = mRoundingDigits + 1;
					}
				}
			}
		}

		public void SetValueN(DateTime tstamp, TermiteDecimal value)
		{
			SetValueN(IndexForTimestamp(tstamp), value);
		}

		void IDPANumeric.SetValue(DateTime tstamp, TermiteDecimal value)
		{
			SetValueN(tstamp, value);
		}

		public void SetValueN(int index, TermiteDecimal value)
		{
			// In an int series the decimal is truncated toward zero, so 2.7 is stored as 2 and
			// -2.7 as -2.
			if (mIsDataPointTypeDouble)
				mDataPoints[index] = (T)(object)Conversions.ToDouble((object)value);
			else if (mIsDataPointTypeInteger)
				mDataPoints[index] = (T)(object)(int)(decimal)value;
			else if (mIsDataPointTypeTermiteDecimal)
				mDataPoints[index] = (T)(object)value;
			else if (mIsDataPointTypeTermiteDecimalMC)
				mDataPoints[index] = (T)(object)(TermiteDecimalMC)value;
		}

		void IDPANumeric.SetValue(int index, TermiteDecimal value)
		{
			SetValueN(index, value);
		}

		public void SetVMC(DateTime tstamp, TermiteDecimalMC value)
		{
			SetVMC(IndexForTimestamp(tstamp), value);
		}

		public void SetVMC(int index, TermiteDecimalMC value)
		{
			// Converts the same way as SetValueN; the only difference is which wrapper type comes
			// in and needs no conversion.
			if (mIsDataPointTypeDouble)
				mDataPoints[index] = (T)(object)Conversions.ToDouble((object)value);
			else if (mIsDataPointTypeInteger)
				mDataPoints[index] = (T)(object)(int)(decimal)value;
			else if (mIsDataPointTypeTermiteDecimal)
				mDataPoints[index] = (T)(object)(TermiteDecimal)value;
			else if (mIsDataPointTypeTermiteDecimalMC)
				mDataPoints[index] = (T)(object)value;
		}
	}

}
