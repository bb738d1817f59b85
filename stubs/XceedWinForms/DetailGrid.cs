// Stand-in for the Xceed grid control: the content of a grid (columns, rows, detail grids, data
// binding). The grid control holds one as its master grid; a DetailGrid added to
// DetailGridTemplates is a template, and each data row gets its own copy of every template.
// Written for this project from its callers.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Xceed.Grid.Collections;
using SD = System.Data;

namespace Xceed.Grid
{
    public class DetailGrid : GridElement, ISupportInitialize
    {
        private DataRow mDataRowTemplate;
        private readonly DetailGridList mDetailGridTemplates;
        private ColumnList mColumns;
        private object mDataSource;
        private string mDataMember;
        private bool mCollapsed;

        public DetailGrid()
        {
            mColumns = new ColumnList(this);
            DataRows = new DataRowList(this);
            HeaderRows = new RowList(this);
            FooterRows = new RowList(this);
            FixedHeaderRows = new RowList(this);
            mDetailGridTemplates = new DetailGridList(this);
            DataRowTemplate = new DataRow();
        }

        /// <summary>A detail grid copied from a template shares the template's columns.</summary>
        public ColumnList Columns => mColumns;
        public DataRowList DataRows { get; }
        public RowList HeaderRows { get; }
        public RowList FooterRows { get; }
        internal RowList FixedHeaderRows { get; }

        /// <summary>The row new data rows are made from; handlers on it and its cells hear every
        /// data row of the grid.</summary>
        public DataRow DataRowTemplate
        {
            get { return Template != null ? Template.DataRowTemplate : mDataRowTemplate; }
            set
            {
                mDataRowTemplate = value ?? new DataRow();
                mDataRowTemplate.ParentGrid = this;
                Changed();
            }
        }

        public DetailGridList DetailGridTemplates => Template != null ? Template.DetailGridTemplates : mDetailGridTemplates;

        /// <summary>The data row this detail grid belongs to (Nothing for templates and the
        /// master grid).</summary>
        public DataRow ParentDataRow { get; internal set; }

        public bool Collapsed
        {
            get { return mCollapsed; }
            set { mCollapsed = value; Changed(); }
        }

        public void Expand() => Collapsed = false;

        public string Title { get; set; }

        public object DataSource
        {
            get { return mDataSource; }
            set { SetDataBinding(value, mDataMember); }
        }

        /// <summary>A table name, or for a detail grid over a DataSet the path of relations from
        /// the master table, such as "Facility.Facility_Unit".</summary>
        public string DataMember
        {
            get { return mDataMember; }
            set { SetDataBinding(mDataSource, value); }
        }

        internal GridControl Control { get; set; }
        internal DetailGrid Template { get; private set; }
        internal DetailGrid OwnerGrid { get; set; }
        internal GridBinding Binding { get; private set; }
        internal Column SortColumn { get; set; }
        internal bool SortDescending { get; set; }

        internal override GridControl GridControl => Control ?? ParentDataRow?.GridControl ?? OwnerGrid?.GridControl;
        internal override Font InheritedFont => Control?.Font ?? Template?.Font ?? base.InheritedFont;

        public void BeginInit() => GridControl?.SuspendPainting();
        public void EndInit() => GridControl?.ResumePainting();

        /// <summary>Makes one column per field of the data source. The master grid also shows one
        /// row per record; a template's copies show the child records of their data row.</summary>
        public void SetDataBinding(object dataSource, string dataMember)
        {
            mDataSource = dataSource;
            mDataMember = dataMember;
            Unbind();
            ClearDataRowsOnly();
            mColumns.ClearColumns();
            if (dataSource != null)
            {
                foreach (Column column in GridBinding.ColumnsOf(dataSource, dataMember)) mColumns.Add(column);
                if (Control != null) Bind(GridBinding.ListOf(dataSource, dataMember));
            }
            Changed();
        }

        /// <summary>Gives every data row one detail grid per template, down to every level.</summary>
        public void UpdateDetailGrids()
        {
            foreach (DataRow row in DataRows) UpdateDetailGridsOf(row);
            Changed();
        }

        public void ApplyStyleSheet(StyleSheet sheet)
        {
            ApplyStyleSheetToRows(sheet);
            foreach (DetailGrid copy in Copies()) copy.ApplyStyleSheetToRows(sheet);
            Changed();
        }

        private void ApplyStyleSheetToRows(StyleSheet sheet)
        {
            foreach (Row row in FixedHeaderRows) if (row is TextRow) sheet.FixedHeader.ApplyTo(row);
            foreach (Row row in HeaderRows) if (row is TextRow) sheet.GridHeader.ApplyTo(row);
            foreach (RowList list in new[] { FixedHeaderRows, HeaderRows, FooterRows })
                foreach (Row row in list)
                {
                    if (row is ColumnManagerRow) sheet.ColumnManagerRow.ApplyTo(row);
                    else if (row is InsertionRow) sheet.InsertionRow.ApplyTo(row);
                }
        }

        /// <summary>The detail grids made from this template.</summary>
        private IEnumerable<DetailGrid> Copies()
        {
            if (OwnerGrid == null) yield break;
            var owners = new List<DetailGrid> { OwnerGrid };
            owners.AddRange(OwnerGrid.Copies());
            foreach (DetailGrid owner in owners)
                foreach (DataRow row in owner.DataRows)
                    foreach (DetailGrid copy in row.DetailGrids)
                        if (copy.Template == this) yield return copy;
        }

        internal IEnumerable<CellRow> AllCellRows()
        {
            foreach (RowList list in new[] { FixedHeaderRows, HeaderRows, FooterRows })
                foreach (Row row in list)
                    if (row is CellRow cellRow) yield return cellRow;
            foreach (DataRow row in DataRows) yield return row;
        }

        /// <summary>The data rows in display order.</summary>
        internal List<DataRow> SortedRows()
        {
            var rows = new List<DataRow>(DataRows.Items);
            Column column = SortColumn;
            if (column == null || column.ParentGrid != (Template ?? this) && column.ParentGrid != this) return rows;
            int index = column.Index;
            IComparer comparer = column.DataComparer ?? Comparer.Default;
            var order = new List<KeyValuePair<int, DataRow>>();
            for (int i = 0; i < rows.Count; i++) order.Add(new KeyValuePair<int, DataRow>(i, rows[i]));
            order.Sort((a, b) =>
            {
                int result = CompareValues(comparer, a.Value.Cells[index].Value, b.Value.Cells[index].Value);
                if (SortDescending) result = -result;
                return result != 0 ? result : a.Key.CompareTo(b.Key);
            });
            return order.ConvertAll(p => p.Value);
        }

        private static int CompareValues(IComparer comparer, object a, object b)
        {
            if (a == null || b == null) return a == null ? (b == null ? 0 : -1) : 1;
            try { return comparer.Compare(a, b); }
            catch (ArgumentException) { return string.Compare(a.ToString(), b.ToString(), StringComparison.CurrentCulture); }
        }

        // ---- rows ----

        internal DataRow AddNewDataRow()
        {
            var row = new DataRow { ParentGrid = this };
            if (Binding != null) row.DataItem = Binding.AddNew();
            DataRows.Items.Add(row);
            UpdateDetailGridsOf(row);
            row.BeginEdit();
            Changed();
            return row;
        }

        internal void RemoveDataRow(DataRow row)
        {
            int index = DataRows.Items.IndexOf(row);
            if (index < 0) return;
            if (row.IsBound) Binding.Delete(row.DataItem);
            DataRows.Items.Remove(row);
            GridControl grid = GridControl;
            row.ParentGrid = null;
            grid?.RowRemoved(row, this, index);
            Changed();
        }

        internal void ClearDataRows()
        {
            ClearDataRowsOnly();
            Changed();
        }

        private void ClearDataRowsOnly()
        {
            if (DataRows.Items.Count == 0) return;
            List<DataRow> old = DataRows.Items;
            DataRows.Items = new List<DataRow>();
            GridControl grid = GridControl;
            foreach (DataRow row in old) row.ParentGrid = null;
            grid?.RowRemoved(null, this, -1);
        }

        /// <summary>Empties the grid: binding, columns, rows, templates and sorting.</summary>
        internal void ClearAll()
        {
            Unbind();
            mDataSource = null;
            mDataMember = null;
            ClearDataRowsOnly();
            FixedHeaderRows.Clear();
            HeaderRows.Clear();
            FooterRows.Clear();
            mDetailGridTemplates.Clear();
            mColumns.ClearColumns();
            SortColumn = null;
            DataRowTemplate = new DataRow();
            Title = null;
        }

        private void UpdateDetailGridsOf(DataRow row)
        {
            DetailGridList templates = DetailGridTemplates;
            row.DetailGrids.Items.RemoveAll(d => !templates.Items.Contains(d.Template));
            foreach (DetailGrid template in templates)
            {
                if (row.DetailGrids.Items.Exists(d => d.Template == template)) continue;
                row.DetailGrids.Items.Add(template.CreateCopy(row));
            }
            foreach (DetailGrid detail in row.DetailGrids) detail.UpdateDetailGrids();
        }

        private DetailGrid CreateCopy(DataRow parentRow)
        {
            var copy = new DetailGrid { Template = this, ParentDataRow = parentRow, mColumns = mColumns };
            copy.mCollapsed = mCollapsed;
            copy.Title = Title;
            copy.mDataSource = mDataSource;
            copy.mDataMember = mDataMember;
            if (!OwnBackColor.IsEmpty) copy.BackColor = OwnBackColor;
            if (OwnFont != null) copy.Font = OwnFont;
            CopyRows(HeaderRows, copy.HeaderRows);
            CopyRows(FooterRows, copy.FooterRows);
            if (!string.IsNullOrEmpty(mDataMember) && parentRow.DataItem != null)
            {
                IList children = GridBinding.ChildListOf(parentRow.DataItem, mDataMember);
                if (children != null) copy.Bind(children);
            }
            return copy;
        }

        private static void CopyRows(RowList from, RowList to)
        {
            foreach (Row row in from)
            {
                Row copy = row.CloneForInstance();
                to.Add(copy);
                if (row is CellRow cellRow) cellRow.CopyCellsTo((CellRow)copy);
            }
        }

        // ---- binding ----

        private void Bind(IList list)
        {
            if (list == null) return;
            Binding = new GridBinding(this, list);
            SyncRows();
        }

        private void Unbind()
        {
            Binding?.Detach();
            Binding = null;
        }

        /// <summary>Brings the rows in line with the bound list, keeping the rows of records that
        /// stay.</summary>
        internal void SyncRows()
        {
            var known = new Dictionary<object, DataRow>();
            foreach (DataRow row in DataRows.Items)
                if (row.DataItem != null) known[GridBinding.KeyOf(row.DataItem)] = row;
            var rows = new List<DataRow>();
            foreach (object item in Binding.List)
            {
                object key = GridBinding.KeyOf(item);
                DataRow row;
                if (known.TryGetValue(key, out row)) known.Remove(key);
                else
                {
                    row = new DataRow { ParentGrid = this, DataItem = item };
                    UpdateDetailGridsOf(row);
                }
                row.DataItem = item;
                rows.Add(row);
            }
            foreach (DataRow row in DataRows.Items)
                if (!rows.Contains(row) && row.IsBeingEdited) rows.Add(row);   // a new record not yet ended
            DataRows.Items = rows;
            foreach (DataRow gone in known.Values)
                if (!rows.Contains(gone)) gone.ParentGrid = null;
            if (known.Count > 0) GridControl?.RowRemoved(null, this, -1);
            Changed();
        }
    }

    /// <summary>Reads and writes the records of a bound list (a DataView or any IList) and follows
    /// its changes.</summary>
    internal sealed class GridBinding
    {
        private readonly DetailGrid mGrid;
        private readonly PropertyDescriptorCollection mProperties;
        private int mSuspended;

        internal GridBinding(DetailGrid grid, IList list)
        {
            mGrid = grid;
            List = list;
            mProperties = ListBindingHelper.GetListItemProperties(list);
            if (list is IBindingList bindingList) bindingList.ListChanged += OnListChanged;
        }

        internal IList List { get; }

        internal void Detach()
        {
            if (List is IBindingList bindingList) bindingList.ListChanged -= OnListChanged;
        }

        internal void Suspend() => mSuspended++;
        internal void Resume()
        {
            if (--mSuspended == 0) mGrid.SyncRows();
        }

        private void OnListChanged(object sender, ListChangedEventArgs e)
        {
            if (mSuspended > 0) return;
            if (e.ListChangedType == ListChangedType.ItemChanged) mGrid.Changed();
            else mGrid.SyncRows();
        }

        internal static object KeyOf(object item) => item is SD.DataRowView view ? view.Row : item;

        internal object GetValue(object item, string field)
        {
            object value;
            if (item is SD.DataRowView view)
            {
                if (!view.Row.Table.Columns.Contains(field)) return null;
                value = view[field];
            }
            else value = mProperties.Find(field, true)?.GetValue(item);
            return value == DBNull.Value ? null : value;
        }

        internal void SetValue(object item, string field, object value)
        {
            if (item is SD.DataRowView view) view.Row[field] = value ?? DBNull.Value;
            else mProperties.Find(field, true)?.SetValue(item, value);
        }

        internal object AddNew()
        {
            Suspend();
            try { return ((IBindingList)List).AddNew(); }
            finally { mSuspended--; }
        }

        internal void Delete(object item)
        {
            Suspend();
            try
            {
                if (item is SD.DataRowView view) view.Delete();
                else List.Remove(item);
            }
            finally { mSuspended--; }
        }

        /// <summary>The records a grid bound to this source shows.</summary>
        internal static IList ListOf(object dataSource, string dataMember)
        {
            if (dataSource is SD.DataSet set && string.IsNullOrEmpty(dataMember) && set.Tables.Count > 0)
                return set.Tables[0].DefaultView;
            return ListBindingHelper.GetList(dataSource, dataMember) as IList;
        }

        /// <summary>The child records of a parent record through the last relation of the path.</summary>
        internal static IList ChildListOf(object parentItem, string dataMember)
        {
            string relation = dataMember.Substring(dataMember.LastIndexOf('.') + 1);
            if (parentItem is SD.DataRowView view)
                return view.Row.Table.ChildRelations.Contains(relation) ? view.CreateChildView(relation) : null;
            return TypeDescriptor.GetProperties(parentItem).Find(relation, true)?.GetValue(parentItem) as IList;
        }

        /// <summary>One column per field; for a DataSet the member may be a path of relations.</summary>
        internal static List<Column> ColumnsOf(object dataSource, string dataMember)
        {
            var columns = new List<Column>();
            SD.DataTable table = TableOf(dataSource, dataMember);
            if (table != null)
            {
                foreach (SD.DataColumn c in table.Columns)
                    columns.Add(new Column(c.ColumnName, c.DataType) { ReadOnly = c.ReadOnly });
                return columns;
            }
            foreach (PropertyDescriptor p in ListBindingHelper.GetListItemProperties(dataSource, dataMember, null))
                if (!typeof(IList).IsAssignableFrom(p.PropertyType))
                    columns.Add(new Column(p.Name, p.PropertyType) { ReadOnly = p.IsReadOnly });
            return columns;
        }

        private static SD.DataTable TableOf(object dataSource, string dataMember)
        {
            if (dataSource is SD.DataTable table) return table;
            if (dataSource is SD.DataView view) return view.Table;
            if (!(dataSource is SD.DataSet set)) return null;
            if (string.IsNullOrEmpty(dataMember)) return set.Tables.Count > 0 ? set.Tables[0] : null;
            string[] path = dataMember.Split('.');
            SD.DataTable current = set.Tables[path[0]];
            for (int i = 1; i < path.Length && current != null; i++)
                current = current.ChildRelations.Contains(path[i]) ? current.ChildRelations[path[i]].ChildTable : null;
            return current;
        }
    }
}
