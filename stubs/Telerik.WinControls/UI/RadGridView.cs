// Stand-in for Telerik WinControls' RadGridView (not served by any registry), built on a Windows Forms
// DataGridView: columns are generated from the DataSource, rows are selected whole, CellFormatting
// sets the images of image columns, ViewRowFormatting colours the header and data rows, and
// ScreenTipNeeded gives the tooltip of the cell under the mouse. Column settings made after binding stay.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace Telerik.WinControls.UI
{
    public enum RadGridViewNewRowEnterKeyMode
    {
        None
    }

    public class RadGridView : DataGridView
    {
        private static readonly Image NoImage = new Bitmap(1, 1);
        private RadGridViewColumnCollection columns;

        public RadGridView()
        {
            SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            MultiSelect = false;
            AllowUserToResizeRows = false;
            EnableHeadersVisualStyles = false;
            RootElement = new RootRadElement(this);
            MasterTemplate = new GridViewTemplate(this);
            TableElement = new GridTableElement(this);
            base.CellFormatting += OnGridCellFormatting;
            CellMouseEnter += OnGridCellMouseEnter;
        }

        public new event CellFormattingEventHandler CellFormatting;

        public event RowFormattingEventHandler ViewRowFormatting;

        public event ScreenTipNeededEventHandler ScreenTipNeeded;

        public RootRadElement RootElement { get; private set; }

        public GridViewTemplate MasterTemplate { get; private set; }

        public GridTableElement TableElement { get; private set; }

        public string ThemeName { get; set; }

        /// <summary>Kept; this grid has no grouping.</summary>
        public bool ShowGroupPanel { get; set; }

        public RadGridViewNewRowEnterKeyMode NewRowEnterKeyMode { get; set; }

        public new RadGridViewColumnCollection Columns
        {
            get { return columns ?? (columns = new RadGridViewColumnCollection(this)); }
        }

        /// <summary>The colour of the grid's background as well.</summary>
        public override Color BackColor
        {
            get { return base.BackColor; }
            set
            {
                base.BackColor = value;
                BackgroundColor = value;
            }
        }

        /// <summary>
        /// The DataGridView binds anew when its window is made, building its columns again: the settings
        /// its caller made on them (shown, header, width) are kept, as RadGridView keeps them.
        /// </summary>
        protected override void OnHandleCreated(EventArgs e)
        {
            var kept = base.Columns.Cast<DataGridViewColumn>().ToDictionary(c => c.Name, c => new { c.Visible, c.HeaderText, c.Width });
            base.OnHandleCreated(e);
            foreach (DataGridViewColumn column in base.Columns)
            {
                if (kept.TryGetValue(column.Name, out var settings))
                {
                    column.Visible = settings.Visible;
                    column.HeaderText = settings.HeaderText;
                    column.Width = settings.Width;
                }
            }
        }

        protected override void OnDataBindingComplete(DataGridViewBindingCompleteEventArgs e)
        {
            base.OnDataBindingComplete(e);
            FormatRows();
        }

        /// <summary>Raises ViewRowFormatting for the header and each data row and paints the colours set.</summary>
        private void FormatRows()
        {
            if (ViewRowFormatting == null)
            {
                return;
            }
            var header = new GridTableHeaderRowElement();
            ViewRowFormatting(this, new RowFormattingEventArgs(header));
            if (header.DrawFill && header.BackColor != Color.Empty)
            {
                ColumnHeadersDefaultCellStyle.BackColor = header.BackColor;
            }
            foreach (DataGridViewRow row in Rows)
            {
                var element = new GridDataRowElement(new GridViewRowInfo(row));
                ViewRowFormatting(this, new RowFormattingEventArgs(element));
                if (element.DrawFill && element.BackColor != Color.Empty)
                {
                    row.DefaultCellStyle.BackColor = element.BackColor;
                }
            }
        }

        private void OnGridCellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
        {
            if (e.RowIndex < 0 || e.ColumnIndex < 0)
            {
                return;
            }
            var cell = new GridDataCellElement(e.ColumnIndex, new GridViewRowInfo(Rows[e.RowIndex]));
            CellFormatting?.Invoke(this, new CellFormattingEventArgs(cell));
            if (base.Columns[e.ColumnIndex] is DataGridViewImageColumn)
            {
                e.Value = cell.Image ?? NoImage;
                e.FormattingApplied = true;
            }
        }

        private void OnGridCellMouseEnter(object sender, DataGridViewCellEventArgs e)
        {
            if (ScreenTipNeeded == null || e.ColumnIndex < 0)
            {
                return;
            }
            GridCellElement cell = e.RowIndex < 0
                ? (GridCellElement)new GridHeaderCellElement(e.ColumnIndex)
                : new GridDataCellElement(e.ColumnIndex, new GridViewRowInfo(Rows[e.RowIndex]));
            ScreenTipNeeded(this, new ScreenTipNeededEventArgs(cell));
            if (cell.ScreenTip != null && e.RowIndex >= 0)
            {
                Rows[e.RowIndex].Cells[e.ColumnIndex].ToolTipText = cell.ScreenTip.ToPlainText();
            }
        }
    }

    /// <summary>Settings of the grid's rows.</summary>
    public class GridViewTemplate : ISupportInitialize
    {
        private readonly DataGridView grid;

        internal GridViewTemplate(DataGridView grid)
        {
            this.grid = grid;
        }

        public bool AllowAddNewRow
        {
            get { return grid.AllowUserToAddRows; }
            set { grid.AllowUserToAddRows = value; }
        }

        public bool AllowEditRow
        {
            get { return !grid.ReadOnly; }
            set { grid.ReadOnly = !value; }
        }

        /// <summary>Kept; this grid has no grouping.</summary>
        public bool EnableGrouping { get; set; }

        public bool ShowRowHeaderColumn
        {
            get { return grid.RowHeadersVisible; }
            set { grid.RowHeadersVisible = value; }
        }

        void ISupportInitialize.BeginInit()
        {
        }

        void ISupportInitialize.EndInit()
        {
        }
    }

    /// <summary>The table area of the grid: lines and alternating row colour.</summary>
    public class GridTableElement : RadElement
    {
        private readonly DataGridView grid;

        internal GridTableElement(DataGridView grid)
        {
            this.grid = grid;
        }

        public Color BorderColor
        {
            get { return grid.GridColor; }
            set { grid.GridColor = value; }
        }

        /// <summary>Kept; the grid's outline has one colour.</summary>
        public Color BorderBottomColor { get; set; }

        public Color AlternatingRowColor
        {
            get { return grid.AlternatingRowsDefaultCellStyle.BackColor; }
            set { grid.AlternatingRowsDefaultCellStyle.BackColor = value; }
        }
    }

    /// <summary>The grid's columns; a name that no column has gives null.</summary>
    public class RadGridViewColumnCollection : IEnumerable<GridViewColumn>
    {
        private static readonly ConditionalWeakTable<DataGridViewColumn, GridViewColumn> wrappers = new ConditionalWeakTable<DataGridViewColumn, GridViewColumn>();
        private readonly DataGridView grid;

        internal RadGridViewColumnCollection(DataGridView grid)
        {
            this.grid = grid;
        }

        /// <summary>The column of that name, in any case, or null.</summary>
        public GridViewColumn this[string name]
        {
            get
            {
                foreach (DataGridViewColumn column in grid.Columns)
                {
                    if (string.Equals(column.Name, name, StringComparison.OrdinalIgnoreCase))
                    {
                        return Wrap(column);
                    }
                }
                return null;
            }
        }

        public void Insert(int index, GridViewColumn column)
        {
            grid.Columns.Insert(index, column.Column);
        }

        public IEnumerator<GridViewColumn> GetEnumerator()
        {
            foreach (DataGridViewColumn column in grid.Columns)
            {
                yield return Wrap(column);
            }
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        private static GridViewColumn Wrap(DataGridViewColumn column)
        {
            return wrappers.GetValue(column, c => new GridViewDataColumn(c));
        }

        internal static void Register(GridViewColumn wrapper)
        {
            wrappers.Add(wrapper.Column, wrapper);
        }
    }

    public abstract class GridViewColumn
    {
        internal GridViewColumn(DataGridViewColumn column)
        {
            Column = column;
        }

        internal DataGridViewColumn Column { get; private set; }

        public string Name
        {
            get { return Column.Name; }
            set { Column.Name = value; }
        }

        public string HeaderText
        {
            get { return Column.HeaderText; }
            set { Column.HeaderText = value; }
        }

        public int Width
        {
            get { return Column.Width; }
            set { Column.Width = value; }
        }

        public bool IsVisible
        {
            get { return Column.Visible; }
            set { Column.Visible = value; }
        }
    }

    /// <summary>A column showing a field of the bound items.</summary>
    public class GridViewDataColumn : GridViewColumn
    {
        internal GridViewDataColumn(DataGridViewColumn column)
            : base(column)
        {
        }

        public string FieldName
        {
            get { return Column.DataPropertyName; }
        }
    }

    /// <summary>A column of images, which CellFormatting gives cell by cell.</summary>
    public class GridViewImageColumn : GridViewDataColumn
    {
        public GridViewImageColumn(string uniqueName)
            : base(new DataGridViewImageColumn { Name = uniqueName, ValuesAreIcons = false })
        {
            Column.DefaultCellStyle.NullValue = null;
            RadGridViewColumnCollection.Register(this);
        }
    }
}
