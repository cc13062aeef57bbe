// Stands in for DgvFilterPopup.DgvFilterManager, which is not served: the plainest column filter on
// a dataGridView. A right click on a column header lists that column's values; the one chosen
// filters the bound DataView (together with the other columns' choices), "(Todos)" clears it.
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace DgvFilterPopup
{
    public class DgvFilterManager
    {
        static readonly ConditionalWeakTable<DataGridView, DgvFilterManager> current = new ConditionalWeakTable<DataGridView, DgvFilterManager>();
        readonly Dictionary<string, string> filters = new Dictionary<string, string>();

        public DgvFilterManager(DataGridView dataGridView)
        {
            this.dataGridView = dataGridView;
            // a grid has one manager: a new one replaces the one made for the grid's earlier data
            if (current.TryGetValue(dataGridView, out var old)) { dataGridView.ColumnHeaderMouseClick -= old.HeaderClick; current.Remove(dataGridView); }
            current.Add(dataGridView, this);
            dataGridView.ColumnHeaderMouseClick += HeaderClick;
        }

        readonly DataGridView dataGridView;

        DataView View => ListBindingHelper.GetList(dataGridView.DataSource, dataGridView.DataMember) as DataView;

        void HeaderClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            var column = dataGridView.Columns[e.ColumnIndex];
            var view = View;
            if (e.Button != MouseButtons.Right || view == null || !view.Table.Columns.Contains(column.DataPropertyName)) return;
            string field = column.DataPropertyName;
            var menu = new ContextMenuStrip();
            menu.Items.Add("(Todos)", null, (s, a) => SetFilter(field, null));
            foreach (var value in view.Table.Rows.Cast<DataRow>().Select(r => r[field]).Distinct().OrderBy(v => v as IComparable).Take(500))
            {
                var item = (ToolStripMenuItem)menu.Items.Add(value == DBNull.Value ? "(Vacías)" : Convert.ToString(value), null, (s, a) => SetFilter(field, value));
                item.Checked = filters.TryGetValue(field, out var f) && f == Condition(field, value);
            }
            var cell = dataGridView.GetCellDisplayRectangle(e.ColumnIndex, -1, false);
            menu.Show(dataGridView, cell.Left + e.X, cell.Top + e.Y);
        }

        // CONVERT turns the column into text as the table's Locale writes it, so the value is written alike
        string Condition(string field, object value)
        {
            string col = "[" + field.Replace("\\", "\\\\").Replace("]", "\\]") + "]";
            return value == DBNull.Value ? col + " IS NULL"
                : "CONVERT(" + col + ", 'System.String') = '" + Convert.ToString(value, View?.Table.Locale).Replace("'", "''") + "'";
        }

        // value Nothing clears the column's filter
        void SetFilter(string field, object value)
        {
            if (value == null) filters.Remove(field); else filters[field] = Condition(field, value);
            var view = View;
            if (view != null) view.RowFilter = string.Join(" AND ", filters.Values);
        }
    }
}
