// Stand-in for BrightIdeasSoftware.ObjectListView (a list view library, not rebuilt): a WinForms ListView that shows
// model objects, one row each; a column shows the value of the object's property or field named by its AspectName.
// Each row's Tag is its object; a row's check box is its object's check state.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

namespace BrightIdeasSoftware
{
    public class ObjectListView : ListView, ISupportInitialize
    {
        /// <summary>Every column, shown or not (the shown ones are in Columns).</summary>
        public List<OLVColumn> AllColumns { get; } = new List<OLVColumn>();

        /// <summary>Cells are edited in their whole width (no cell editing here).</summary>
        public bool CellEditUseWholeCell { get; set; }

        /// <summary>Colours of the selected rows; Color.Empty: the list's own.</summary>
        public Color HighlightBackgroundColor { get; set; }
        public Color HighlightForegroundColor { get; set; }

        /// <summary>The objects shown, in row order; setting them makes one row per object.</summary>
        public IEnumerable Objects
        {
            get => Items.Cast<ListViewItem>().Select(i => i.Tag).ToList();
            set
            {
                BeginUpdate();
                Items.Clear();
                if (value != null)
                    foreach (object o in value)
                        Items.Add(MakeRow(o));
                EndUpdate();
            }
        }

        private ListViewItem MakeRow(object o)
        {
            List<OLVColumn> shown = Columns.OfType<OLVColumn>().ToList();
            var row = new ListViewItem(shown.Count > 0 ? shown[0].GetStringValue(o) : Convert.ToString(o)) { Tag = o };
            foreach (OLVColumn column in shown.Skip(1)) row.SubItems.Add(column.GetStringValue(o));
            return row;
        }

        /// <summary>The objects of the checked rows.</summary>
        public IList CheckedObjects => Items.Cast<ListViewItem>().Where(i => i.Checked).Select(i => i.Tag).ToList();

        private ListViewItem RowOf(object o) => Items.Cast<ListViewItem>().FirstOrDefault(i => Equals(i.Tag, o));

        public void CheckObject(object modelObject) => SetChecked(modelObject, true);
        public void UncheckObject(object modelObject) => SetChecked(modelObject, false);

        public void ToggleCheckObject(object modelObject)
        {
            ListViewItem row = RowOf(modelObject);
            if (row != null) row.Checked = !row.Checked;
        }

        public void CheckAll()
        {
            foreach (ListViewItem row in Items) row.Checked = true;
        }

        public void UncheckAll()
        {
            foreach (ListViewItem row in Items) row.Checked = false;
        }

        private void SetChecked(object modelObject, bool check)
        {
            ListViewItem row = RowOf(modelObject);
            if (row != null) row.Checked = check;
        }

        public void BeginInit() { }
        public void EndInit() { }
    }

    /// <summary>The text a column shows for an aspect's value.</summary>
    public delegate string AspectToStringConverterDelegate(object value);

    /// <summary>A column that shows each object's aspect: the value of its property or field named AspectName (a dotted
    /// name follows the path, e.g. "File.Name"), as text or as AspectToStringConverter makes it.</summary>
    public class OLVColumn : ColumnHeader
    {
        public string AspectName { get; set; }
        public AspectToStringConverterDelegate AspectToStringConverter { get; set; }

        /// <summary>The aspect's value as text, "" when the object has no such property or field.</summary>
        internal string GetStringValue(object rowObject)
        {
            if (rowObject == null || string.IsNullOrEmpty(AspectName)) return "";
            const BindingFlags flags = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance;
            object value = rowObject;
            foreach (string name in AspectName.Split('.'))
            {
                if (value == null) return "";
                Type type = value.GetType();
                PropertyInfo property = type.GetProperty(name, flags);
                value = property != null ? property.GetValue(value, null) : type.GetField(name, flags)?.GetValue(value);
            }
            return AspectToStringConverter != null ? AspectToStringConverter(value) : Convert.ToString(value);
        }
    }
}
