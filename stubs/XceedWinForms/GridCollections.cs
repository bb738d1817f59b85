// Stand-in for the Xceed grid control: the row, column, cell and detail grid collections. Written
// for this project from its callers.
using System;
using System.Collections;
using System.Collections.Generic;

namespace Xceed.Grid.Collections
{
    /// <summary>Header, footer and selected rows.</summary>
    public class RowList : IEnumerable<Row>
    {
        internal readonly List<Row> Items = new List<Row>();
        internal readonly DetailGrid Owner;

        internal RowList(DetailGrid owner) { Owner = owner; }

        public int Count => Items.Count;
        public Row this[int index] => Items[index];

        public int Add(Row row)
        {
            if (row != null && !Items.Contains(row))
            {
                Attach(row);
                Items.Add(row);
                OnChanged();
            }
            return Items.Count - 1;
        }

        public bool Contains(Row row) => Items.Contains(row);

        public void Remove(Row row)
        {
            if (!Items.Remove(row)) return;
            Detach(row);
            OnChanged();
        }

        public void RemoveAt(int index) => Remove(Items[index]);

        public void Clear()
        {
            if (Items.Count == 0) return;
            foreach (Row row in Items) Detach(row);
            Items.Clear();
            OnChanged();
        }

        internal virtual void Attach(Row row)
        {
            row.OwnerList?.Remove(row);
            row.ParentGrid = Owner;
            row.OwnerList = this;
        }

        internal virtual void Detach(Row row)
        {
            if (row.OwnerList != this) return;
            row.OwnerList = null;
            row.ParentGrid = null;
            Owner?.GridControl?.RowRemoved(row, null, -1);
        }

        internal virtual void OnChanged() => Owner?.Changed();

        public IEnumerator<Row> GetEnumerator() => Items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    /// <summary>The grid control's selected rows; changes raise SelectedRowsChanged.</summary>
    internal sealed class SelectedRowList : RowList
    {
        private readonly GridControl mGrid;
        internal SelectedRowList(GridControl grid) : base(null) { mGrid = grid; }

        internal override void Attach(Row row) { }
        internal override void Detach(Row row) { }
        internal override void OnChanged() => mGrid.SelectionChanged();

        /// <summary>Replaces the selection with one change notice.</summary>
        internal void Set(IEnumerable<Row> rows)
        {
            var wanted = new List<Row>();
            foreach (Row row in rows) if (row != null && row.CanBeSelected && !wanted.Contains(row)) wanted.Add(row);
            if (wanted.Count == Items.Count && wanted.TrueForAll(Items.Contains)) return;
            Items.Clear();
            Items.AddRange(wanted);
            OnChanged();
        }
    }

    public class DataRowList : IEnumerable<DataRow>
    {
        internal List<DataRow> Items = new List<DataRow>();
        private readonly DetailGrid mOwner;

        internal DataRowList(DetailGrid owner) { mOwner = owner; }

        public int Count => Items.Count;
        public DataRow this[int index] => Items[index];
        public int IndexOf(DataRow row) => Items.IndexOf(row);

        /// <summary>Adds a row made from the DataRowTemplate (a new record when the grid is bound);
        /// the row stays in edit until EndEdit.</summary>
        public DataRow AddNew() => mOwner.AddNewDataRow();

        /// <summary>Removes the row; a bound row's record is deleted.</summary>
        public void Remove(DataRow row) => mOwner.RemoveDataRow(row);

        /// <summary>Empties the grid (records of a bound grid stay).</summary>
        public void Clear() => mOwner.ClearDataRows();

        public IEnumerator<DataRow> GetEnumerator() => Items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class ReadOnlyDataRowList : IEnumerable<DataRow>
    {
        private readonly List<DataRow> mItems;
        internal ReadOnlyDataRowList(List<DataRow> items) { mItems = items; }

        public int Count => mItems.Count;
        public DataRow this[int index] => mItems[index];

        public IEnumerator<DataRow> GetEnumerator() => mItems.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    /// <summary>A grid's detail grid templates, or a data row's detail grids.</summary>
    public class DetailGridList : IEnumerable<DetailGrid>
    {
        internal readonly List<DetailGrid> Items = new List<DetailGrid>();
        private readonly DetailGrid mOwner;

        internal DetailGridList(DetailGrid owner) { mOwner = owner; }

        public int Count => Items.Count;
        public DetailGrid this[int index] => Items[index];

        public int Add(DetailGrid grid)
        {
            if (mOwner != null) grid.OwnerGrid = mOwner;
            Items.Add(grid);
            mOwner?.Changed();
            return Items.Count - 1;
        }

        public void Clear()
        {
            Items.Clear();
            mOwner?.Changed();
        }

        public IEnumerator<DetailGrid> GetEnumerator() => Items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class ColumnList : IEnumerable<Column>
    {
        internal readonly List<Column> Items = new List<Column>();
        private readonly DetailGrid mOwner;

        internal ColumnList(DetailGrid owner) { mOwner = owner; }

        public int Count => Items.Count;
        public Column this[int index] => Items[index];

        /// <summary>The column whose FieldName matches (case ignored), or Nothing.</summary>
        public Column this[string fieldName] =>
            Items.Find(c => string.Equals(c.FieldName, fieldName, StringComparison.OrdinalIgnoreCase));

        public int IndexOf(Column column) => Items.IndexOf(column);

        /// <summary>Adds the column; every row of the grid gets a cell for it. Returns its index.</summary>
        public int Add(Column column)
        {
            column.ParentGrid = mOwner;
            Items.Add(column);
            mOwner.Changed();
            return Items.Count - 1;
        }

        internal void ClearColumns()
        {
            foreach (Column c in Items) c.ParentGrid = null;
            Items.Clear();
        }

        public IEnumerator<Column> GetEnumerator() => Items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    /// <summary>A row's cells, one per column of its grid, in column order.</summary>
    public class CellList : IEnumerable<Cell>
    {
        private readonly List<Cell> mItems = new List<Cell>();
        private readonly CellRow mRow;

        internal CellList(CellRow row) { mRow = row; }

        /// <summary>Makes the cells follow the columns of the grid the row is in.</summary>
        private List<Cell> Synced
        {
            get
            {
                ColumnList columns = mRow.ParentGrid?.Columns;
                if (columns == null) return mItems;
                int i = 0;
                while (i < mItems.Count && i < columns.Count && mItems[i].ParentColumn == columns[i]) i++;
                if (i < mItems.Count) mItems.RemoveRange(i, mItems.Count - i);
                for (; i < columns.Count; i++) mItems.Add(mRow.CreateCell(columns[i]));
                return mItems;
            }
        }

        public int Count => Synced.Count;
        public Cell this[int index] => Synced[index];

        /// <summary>The cell of the column with this field name, or Nothing.</summary>
        public Cell this[string fieldName] =>
            Synced.Find(c => string.Equals(c.FieldName, fieldName, StringComparison.OrdinalIgnoreCase));

        /// <summary>The index of the cell of the column with this field name, or -1.</summary>
        public int IndexOf(string fieldName) =>
            Synced.FindIndex(c => string.Equals(c.FieldName, fieldName, StringComparison.OrdinalIgnoreCase));

        public IEnumerator<Cell> GetEnumerator() => Synced.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }
}
