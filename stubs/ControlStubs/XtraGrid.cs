// Stands in for DevExpress.XtraGrid (GridControl, GridView, GridColumn), which is commercial and not
// served: a GridControl shows its DataSource in a WinForms DataGridView; the GridView keeps the
// columns by field name, orders the shown ones by VisibleIndex and reads the rows in shown order
// from the bound DataView.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Grid;

namespace DevExpress.Utils
{
    // Kept only: DevExpress paints EvenRow only when OptionsView.EnableAppearanceEvenRow is on, which
    // the program never sets.
    public class AppearanceObject
    {
        public Color BackColor2 { get; set; }
    }
}

namespace DevExpress.XtraGrid
{
    public class ViewRepositoryCollection : List<BaseView>
    {
        public new void AddRange(IEnumerable<BaseView> views) { foreach (var v in views) if (!Contains(v)) Add(v); }
    }

    public class GridControl : Control, ISupportInitialize
    {
        object dataSource;
        BaseView mainView;
        internal readonly DataGridView Grid = new DataGridView
        {
            Dock = DockStyle.Fill, AutoGenerateColumns = false, AllowUserToAddRows = false,
            AllowUserToDeleteRows = false, SelectionMode = DataGridViewSelectionMode.FullRowSelect, BackgroundColor = SystemColors.Window
        };

        public GridControl()
        {
            Controls.Add(Grid);
            Grid.CellMouseDown += (s, e) =>
            {   // a right click moves the focus to the row under the mouse, as a row menu needs
                if (e.Button == MouseButtons.Right && e.RowIndex >= 0 && e.ColumnIndex >= 0)
                    Grid.CurrentCell = Grid.Rows[e.RowIndex].Cells[e.ColumnIndex];
            };
        }

        public ViewRepositoryCollection ViewCollection { get; } = new ViewRepositoryCollection();

        public BaseView MainView
        {
            get => mainView;
            set { mainView = value; if (value != null) { value.GridControl = this; if (!ViewCollection.Contains(value)) ViewCollection.Add(value); } }
        }

        public object DataSource
        {
            get => dataSource;
            set { dataSource = value; (mainView as GridView)?.Bind(); }
        }

        public void ForceInitialize() => (mainView as GridView)?.Bind();

        protected override void OnContextMenuStripChanged(EventArgs e) { Grid.ContextMenuStrip = ContextMenuStrip; base.OnContextMenuStripChanged(e); }

        public void BeginInit() { }
        public void EndInit() { }
    }
}

namespace DevExpress.XtraGrid.Views.Base
{
    public abstract class BaseView : Component, ISupportInitialize
    {
        GridControl gridControl;
        public string Name { get; set; }
        public GridControl GridControl
        {
            get => gridControl;
            set { gridControl = value; if (value != null && value.MainView == null) value.MainView = this; }
        }
        public void BeginInit() { }
        public void EndInit() { }
    }
}

namespace DevExpress.XtraGrid.Views.Grid
{
    public class GridViewAppearances
    {
        public AppearanceObject EvenRow { get; } = new AppearanceObject();
    }

    public class GridOptionsPrint
    {
        public bool AutoWidth { get; set; } = true;
        public bool UsePrintStyles { get; set; } = true;
    }

    public class GridOptionsView
    {
        readonly GridView view;
        bool columnAutoWidth = true;
        internal GridOptionsView(GridView view) { this.view = view; }
        // true: the columns share the grid's width; false: each keeps its own width and the grid scrolls
        public bool ColumnAutoWidth { get => columnAutoWidth; set { columnAutoWidth = value; view.Sync(); } }
    }

    public class GridView : BaseView
    {
        public GridView() { Columns = new GridColumnCollection(this); OptionsView = new GridOptionsView(this); }

        public GridColumnCollection Columns { get; }
        public GridViewAppearances Appearance { get; } = new GridViewAppearances();
        public GridOptionsPrint OptionsPrint { get; } = new GridOptionsPrint();
        public GridOptionsView OptionsView { get; }

        // The rows as bound: a DataTable's DefaultView (the view the grid shows), or the list itself.
        IList List => GridControl?.DataSource == null ? null : ListBindingHelper.GetList(GridControl.DataSource) as IList;

        public object DataSource => List;
        public int RowCount => List?.Count ?? 0;
        public int DataRowCount => RowCount;

        // Filter in DataView syntax, e.g. "[asiento] = '123'"; empty shows every row.
        public string ActiveFilterString
        {
            get => (List as DataView)?.RowFilter ?? "";
            set { if (List is DataView dv) dv.RowFilter = value ?? ""; }
        }
        public void ClearColumnsFilter() => ActiveFilterString = "";

        public object GetRow(int rowHandle) { var l = List; return l != null && rowHandle >= 0 && rowHandle < l.Count ? l[rowHandle] : null; }
        public DataRow GetDataRow(int rowHandle) => (GetRow(rowHandle) as DataRowView)?.Row;

        // the grid's current row; the value set is kept while the grid has no rows (not yet shown)
        int focusedRow = -1;
        public int FocusedRowHandle
        {
            get => GridControl?.Grid.CurrentCell?.RowIndex ?? focusedRow;
            set
            {
                focusedRow = value;
                var g = GridControl?.Grid;
                if (g != null && value >= 0 && value < g.Rows.Count) g.CurrentCell = g.Rows[value].Cells.Cast<DataGridViewCell>().FirstOrDefault(c => c.Visible);
            }
        }
        public DataRow GetFocusedDataRow() => GetDataRow(FocusedRowHandle);

        public void BestFitColumns() { if (!OptionsView.ColumnAutoWidth) GridControl?.Grid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells); }

        // Called when the grid's data source is set: makes the columns of the data's fields if the
        // view has none yet, then shows the data.
        internal void Bind()
        {
            var g = GridControl?.Grid;
            if (g == null) return;
            if (Columns.Count == 0 && List is ITypedList typed)
                foreach (PropertyDescriptor p in typed.GetItemProperties(null))
                    Columns.Add(new GridColumn(p.Name));
            g.DataSource = GridControl.DataSource;
            Sync();
        }

        // Shows the columns in the grid as the view holds them: headers, visibility, shown order.
        internal void Sync()
        {
            var g = GridControl?.Grid;
            if (g == null) return;
            foreach (var c in Columns)
            {
                if (c.GridColumnOf == null)
                {
                    var type = (List as ITypedList)?.GetItemProperties(null).Find(c.FieldName, true)?.PropertyType;
                    c.GridColumnOf = type == typeof(bool) ? new DataGridViewCheckBoxColumn() : (DataGridViewColumn)new DataGridViewTextBoxColumn();
                    c.GridColumnOf.SortMode = DataGridViewColumnSortMode.Automatic;
                }
                c.GridColumnOf.Name = c.Name;
                c.GridColumnOf.DataPropertyName = c.FieldName;
                c.GridColumnOf.HeaderText = c.FieldName;
                c.GridColumnOf.Visible = c.Visible;
            }
            // The shown order is set by adding the columns in that order (Mono's DisplayIndex setter
            // does not move a column reliably once it is in the grid).
            var order = Columns.Where(x => x.Visible).OrderBy(x => x.VisibleIndex).Concat(Columns.Where(x => !x.Visible)).Select(x => x.GridColumnOf).ToArray();
            if (g.Columns.Count != order.Length || order.Where((c, i) => c.Index != i || c.DisplayIndex != i).Any())
            {
                g.Columns.Clear();
                for (int i = 0; i < order.Length; i++) order[i].DisplayIndex = i;
                g.Columns.AddRange(order);
            }
            g.AutoSizeColumnsMode = OptionsView.ColumnAutoWidth ? DataGridViewAutoSizeColumnsMode.Fill : DataGridViewAutoSizeColumnsMode.None;
        }

        // Moves a column to a shown position (or hides it with -1); the others close up behind it.
        internal void SetVisibleIndex(GridColumn col, int index)
        {
            var shown = Columns.Where(x => x.visibleIndex >= 0 && x != col).OrderBy(x => x.visibleIndex).ToList();
            if (index >= 0) shown.Insert(Math.Min(index, shown.Count), col);
            col.visibleIndex = -1;
            for (int i = 0; i < shown.Count; i++) shown[i].visibleIndex = i;
            Sync();
        }
    }
}

namespace DevExpress.XtraGrid.Columns
{
    public class GridColumn
    {
        internal int visibleIndex = -1;
        internal GridView View;
        internal DataGridViewColumn GridColumnOf;
        internal GridColumn(string fieldName) { FieldName = fieldName; }

        public string FieldName { get; }
        public string Name => "col" + FieldName;
        public int VisibleIndex { get => visibleIndex; set => View.SetVisibleIndex(this, value); }
        public bool Visible
        {
            get => visibleIndex >= 0;
            set { if (value != Visible) VisibleIndex = value ? int.MaxValue : -1; }
        }
    }

    // The view's columns; the string indexer finds a column by its field name.
    public class GridColumnCollection : IEnumerable<GridColumn>
    {
        readonly GridView view;
        readonly List<GridColumn> items = new List<GridColumn>();
        internal GridColumnCollection(GridView view) { this.view = view; }

        public int Count => items.Count;
        public GridColumn this[string fieldName] => items.FirstOrDefault(c => c.FieldName == fieldName);

        // a new column is shown after the others
        internal void Add(GridColumn column)
        {
            column.View = view;
            column.visibleIndex = items.Count(c => c.Visible);
            items.Add(column);
        }
        public IEnumerator<GridColumn> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => items.GetEnumerator();
    }
}
