/*
 * Represents a time span from StartTime to EndTime with a sorted set of tag ids, and the rules for
 * merging two spans. Spans with equal tag sets merge by time when they overlap or lie within an
 * hour of each other. Spans with identical start and end merge by taking the union of their tags.
 * Each Combine method trusts its matching CanCombine check and does not repeat it.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Lantarel.Breeze.UI.Editors.HourlyData
{
    class DateTimeBlockWithTagList : IComparable<DateTimeBlockWithTagList>
    {
        public DateTime StartTime { get; set; }
        public DateTime EndTime { get; set; }
        public SortedSet<int> TagIds { get; set; } = new SortedSet<int>();

        public int CompareTo(DateTimeBlockWithTagList otherBlock)
        {
            // A null block sorts before any block.
            if (otherBlock == null)
            {
                return 1;
            }

            int compareResult = StartTime.CompareTo(otherBlock.StartTime);
            if (compareResult != 0)
            {
                return compareResult;
            }

            // Blocks with equal start times order by tag count, fewest first. The result is 0 even
            // when end times or tag values differ.
            return TagIds.Count.CompareTo(otherBlock.TagIds.Count);
        }

        public bool CanCombineByDateTime(DateTimeBlockWithTagList otherBLock)
        {
            // Allows a gap of up to one hour. For example, 10:00–12:00 and 12:30–14:00 qualify,
            // since 12:30 is not after 13:00 and 14:00 is not before 09:00.
            if (otherBLock.EndTime >= StartTime.AddHours(-1) && otherBLock.StartTime <= EndTime.AddHours(1))
            {
                if (TagIds.SetEquals(otherBLock.TagIds))
                {
                    return true;
                }
            }

            return false;
        }

        public static DateTimeBlockWithTagList CombineByDateTime(DateTimeBlockWithTagList block1, DateTimeBlockWithTagList block2)
        {
            var combinedBlock = new DateTimeBlockWithTagList();
            combinedBlock.StartTime = block1.StartTime < block2.StartTime ? block1.StartTime : block2.StartTime;
            combinedBlock.EndTime = block1.EndTime > block2.EndTime ? block1.EndTime : block2.EndTime;
            // Copies only block1's tags, which matches block2's when CanCombineByDateTime passed.
            // A new set keeps the result from sharing block1's set.
            combinedBlock.TagIds = new SortedSet<int>(block1.TagIds);

            return combinedBlock;
        }

        public bool CanCombineByTagList(DateTimeBlockWithTagList otherBLock)
        {
            if (otherBLock.StartTime == StartTime && otherBLock.EndTime == EndTime)
            {
                return true;
            }

            return false;
        }

        public static DateTimeBlockWithTagList CombineByTagList(DateTimeBlockWithTagList block1, DateTimeBlockWithTagList block2)
        {
            var combinedBlock = new DateTimeBlockWithTagList();
            // Block1's times stand for both blocks, since CanCombineByTagList requires them to be
            // equal.
            combinedBlock.StartTime = block1.StartTime;
            combinedBlock.EndTime = block1.EndTime;
            combinedBlock.TagIds.UnionWith(block1.TagIds);
            combinedBlock.TagIds.UnionWith(block2.TagIds);

            return combinedBlock;
        }
    }
}
