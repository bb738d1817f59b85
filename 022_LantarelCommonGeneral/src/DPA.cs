/*
 * Stores a time series of non-numeric values of type T on the base class's grid of begin date,
 * count and interval. Clone builds a new series with the same grid under a new key, and CopyFrom
 * writes another series into this one by position or by timestamp.
 */
using System;
using System.Dynamic;
using Microsoft.VisualBasic;

namespace Lantarel.Common.General
{
	/// <summary>
	/// DPA of non-numeric data points
	/// </summary>
	public class DPA<T> : DPACyclicBase<T>, ICloneable
	{

		/// <summary>
		/// Uses one slot per hour across the quarter that begins at the given date.
		/// </summary>
		public DPA(string description, DateTime firstDateInQuarter, string key) : this(description, firstDateInQuarter, CalendarRoutines.GetHoursInQuarter(firstDateInQuarter), new TimeInterval(1, DateInterval.Hour), key)
		{
		}
		public DPA(string description, DateTime beginDate, int count, TimeInterval interval, string key) : base(description, beginDate, count, interval, key)
		{
		}

		public override bool IsDPANumeric => false;

		public override IDPA CloneO(string newKey)
		{
			return Clone(newKey);
		}

		public object Clone()
		{
			return Clone(mKey);
		}

		public DPA<T> Clone(string newKey)
		{

			var ret = new DPA<T>(mDescription, mBeginDate, mCount, mInterval, newKey);
			if (mDataPoints != null)
			{
				// Only element 0 decides between cloning each element and copying the array; null
				// elements are skipped and keep their default in the copy.
				if (mDataPoints[0] is ICloneable)
				{
					for (int i = 0, loopTo = mCount - 1; i <= loopTo; i++)
					{
						if (mDataPoints[i] != null)
							ret.mDataPoints[i] = (T)((ICloneable)mDataPoints[i]).Clone();
					}
				}
				else
				{
					Array.Copy(mDataPoints, ret.mDataPoints, mCount);
				}
			}

			return ret;
		}

		public void CopyFrom(DPA<T> sourceDPA)
		{
			// The source must lie inside this series' begin and end dates, or nothing is copied.
			if (sourceDPA.BeginDate < BeginDate || sourceDPA.EndDate > EndDate)
			{
				throw new ArgumentException("Can't copy data from source DPA that is outside the date/time range of the destination DPA. [CGL-0060]");
			}
			int destIndex;

			if (Interval == sourceDPA.Interval)
			{
				destIndex = IndexForTimestamp(sourceDPA.BeginDate);
				Array.Copy(sourceDPA.mDataPoints, 0, mDataPoints, destIndex, sourceDPA.Count);
			}
			else
			{
				// With different intervals, each source point is placed by its own timestamp; when
				// two points map to one index, the later one overwrites the earlier.
				for (int i = 0, loopTo = sourceDPA.Count - 1; i <= loopTo; i++)
				{
					destIndex = IndexForTimestamp(sourceDPA.TimestampForIndex(i));
					mDataPoints[destIndex] = sourceDPA.mDataPoints[i];
				}
			}
		}

	}

}
