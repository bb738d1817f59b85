// Stand-in for the Xceed grid control: cell editors (namespace Xceed.Grid.Editors). Written for
// this project from its callers. An editor shows its template control over the cell being edited.
using System;
using System.ComponentModel;
using System.Globalization;
using System.Reflection;
using System.Windows.Forms;
using Xceed.Editors;

namespace Xceed.Grid.Editors
{
    /// <summary>
    /// Activate raises ActivatingControl, copies the cell's colors and font onto the template
    /// control, writes the cell's value through the value property (its display text when that
    /// property is a string), selects a text box's text, and returns that same template control.
    /// ReadValue reads the property back through ConvertTo to the column's DataType, or object when
    /// there is no column. Deactivate only raises DeactivatingControl. When a list matches no item
    /// for a non-null value, the value is tried again as invariant text, an enum as its integer.
    /// TextEditor.QueryHeight returns whatever FittedHeight handlers leave, starting from the
    /// height passed in. The inPlace and handleActivationClick arguments are ignored.
    /// </summary>
    public class CellEditorEventArgs : EventArgs
    {
        internal CellEditorEventArgs(Control control, Cell cell)
        {
            Control = control;
            Cell = cell;
        }
        public Control Control { get; }
        public Cell Cell { get; }
    }

    public class QueryEditorFittedHeightEventArgs : EventArgs
    {
        internal QueryEditorFittedHeightEventArgs(Cell cell, int fittedHeight)
        {
            Cell = cell;
            FittedHeight = fittedHeight;
        }
        public Cell Cell { get; }
        public int FittedHeight { get; set; }
    }

    public delegate void CellEditorEventHandler(object sender, CellEditorEventArgs e);
    public delegate void QueryEditorFittedHeightEventHandler(object sender, QueryEditorFittedHeightEventArgs e);

    /// <summary>Edits a cell through a control. The value goes through the named property of the
    /// control; without a name, SelectedValue of a list with a ValueMember, Checked of a check
    /// box, else Text.</summary>
    public class CellEditorManager
    {
        private readonly string mPropertyName;

        public CellEditorManager(Control templateControl, bool inPlace, bool handleActivationClick)
            : this(templateControl, null, inPlace, handleActivationClick) { }

        public CellEditorManager(Control templateControl, string propertyName, bool inPlace, bool handleActivationClick)
        {
            TemplateControl = templateControl;
            mPropertyName = propertyName;
        }

        public Control TemplateControl { get; }

        public event CellEditorEventHandler ActivatingControl;
        public event CellEditorEventHandler DeactivatingControl;

        protected virtual void SetControlAppearanceCore(Control control, Cell cell)
        {
            control.BackColor = cell.BackColor;
            control.ForeColor = cell.ForeColor;
            control.Font = cell.Font;
        }

        protected virtual void SetControlValueCore(Control control, Cell cell)
        {
            PropertyInfo property = ValueProperty(control);
            if (property == null) return;
            object value = cell.Value;
            if (property.PropertyType == typeof(string))
            {
                property.SetValue(control, cell.GetDisplayText(), null);
            }
            else if (control is ListControl list && property.Name == "SelectedValue")
            {
                list.SelectedValue = value;
                if (list.SelectedIndex < 0 && value != null)
                    list.SelectedValue = value is Enum
                        ? Convert.ToInt64(value, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture)
                        : Convert.ToString(value, CultureInfo.InvariantCulture);
            }
            else
            {
                property.SetValue(control, ConvertTo(value, property.PropertyType), null);
            }
        }

        protected virtual object GetControlValueCore(Control control, Cell cell, Type returnDataType)
        {
            PropertyInfo property = ValueProperty(control);
            if (property == null) return cell.Value;
            return ConvertTo(property.GetValue(control, null), returnDataType);
        }

        protected virtual void ActivateControlCore(Control control, Cell cell)
        {
            if (control is WinTextBox winTextBox) winTextBox.TextBoxArea.SelectAll();
            else if (control is TextBoxBase textBox) textBox.SelectAll();
        }

        internal Control Activate(Cell cell)
        {
            Control control = TemplateControl;
            ActivatingControl?.Invoke(this, new CellEditorEventArgs(control, cell));
            SetControlAppearanceCore(control, cell);
            SetControlValueCore(control, cell);
            ActivateControlCore(control, cell);
            return control;
        }

        internal object ReadValue(Control control, Cell cell) =>
            GetControlValueCore(control, cell, cell.ParentColumn?.DataType ?? typeof(object));

        internal void Deactivate(Control control, Cell cell) =>
            DeactivatingControl?.Invoke(this, new CellEditorEventArgs(control, cell));

        private PropertyInfo ValueProperty(Control control)
        {
            string name = mPropertyName;
            if (string.IsNullOrEmpty(name))
            {
                if (control is ListControl list && !string.IsNullOrEmpty(list.ValueMember)) name = "SelectedValue";
                else if (control is CheckBox) name = "Checked";
                else name = "Text";
            }
            return control.GetType().GetProperty(name, BindingFlags.Public | BindingFlags.Instance);
        }

        /// <summary>Converts an edited value to the column's type; blank text gives Nothing.</summary>
        internal static object ConvertTo(object value, Type type)
        {
            if (value == null || type == null || type == typeof(object)) return value;
            Type target = Nullable.GetUnderlyingType(type) ?? type;
            if (target.IsInstanceOfType(value)) return value;
            if (value is string text)
            {
                if (text.Trim().Length == 0) return null;
                TypeConverter fromText = TypeDescriptor.GetConverter(target);
                if (fromText.CanConvertFrom(typeof(string))) return fromText.ConvertFromString(null, CultureInfo.CurrentCulture, text.Trim());
            }
            if (target == typeof(string)) return Convert.ToString(value, CultureInfo.CurrentCulture);
            if (value is IConvertible && typeof(IConvertible).IsAssignableFrom(target) && !target.IsEnum)
                return Convert.ChangeType(value, target, CultureInfo.CurrentCulture);
            if (target.IsEnum) return Enum.ToObject(target, value);
            TypeConverter converter = TypeDescriptor.GetConverter(target);
            return converter.CanConvertFrom(value.GetType()) ? converter.ConvertFrom(value) : value;
        }
    }

    /// <summary>Edits a cell's text in a WinTextBox.</summary>
    public class TextEditor : CellEditorManager
    {
        public TextEditor() : this(new WinTextBox(EnhancedBorderStyle.None)) { }
        public TextEditor(WinTextBox templateControl) : base(templateControl, "Text", true, true) { }

        /// <summary>Asked for the height a row needs to show this editor.</summary>
        public event QueryEditorFittedHeightEventHandler QueryFittedHeight;

        internal int QueryHeight(Cell cell, int height)
        {
            var e = new QueryEditorFittedHeightEventArgs(cell, height);
            QueryFittedHeight?.Invoke(this, e);
            return e.FittedHeight;
        }
    }

    /// <summary>A drop-down list whose items are drawn by its owner (DrawItem).</summary>
    public class GridComboBox : ComboBox
    {
        public GridComboBox()
        {
            DrawMode = DrawMode.OwnerDrawFixed;
            DropDownStyle = ComboBoxStyle.DropDownList;
        }
    }
}
