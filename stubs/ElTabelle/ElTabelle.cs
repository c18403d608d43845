// Stand-in for the GrapeCity ElTabelle grid (commercial, not to be had here): a working sheet
// built on Windows Forms' own DataGridView, with only the members the project calls. It shows
// its columns and rows, holds a value per cell, has an active cell, copies a row's format and
// raises CellDoubleClick.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Windows.Forms;

namespace GrapeCity.Win.ElTabelle
{
    public enum KeyAction { EditReset }

    public enum DataTransferMode { Format }

    public class Position
    {
        public Position(int column, int row) { Column = column; Row = row; }
        public int Column { get; }
        public int Row { get; }
    }

    public class Range
    {
        public Range(int column1, int row1, int column2, int row2)
        {
            Column1 = column1; Row1 = row1; Column2 = column2; Row2 = row2;
        }
        public int Column1 { get; }
        public int Row1 { get; }
        public int Column2 { get; }
        public int Row2 { get; }
    }

    public class ClickEventArgs : EventArgs
    {
        public ClickEventArgs(Position position) { Position = position; }
        public Position Position { get; }
    }

    public delegate void ClickEventHandler(object sender, ClickEventArgs e);

    /// <summary>One column of the sheet's layout.</summary>
    [Serializable]
    public class SheetColumn
    {
        public string Header;
        public int Width;
        public int MaxLength;
    }

    /// <summary>
    /// The sheet's layout as the designer stores it. Written as text:
    /// "header,width,maxLength|header,width,maxLength;rows;rowHeight".
    /// </summary>
    [Serializable, TypeConverter(typeof(SheetDataConverter))]
    public class SheetData
    {
        public List<SheetColumn> Columns = new List<SheetColumn>();
        public int Rows;
        public int RowHeight;

        public static SheetData Parse(string text)
        {
            var parts = text.Split(';');
            var data = new SheetData { Rows = int.Parse(parts[1]), RowHeight = int.Parse(parts[2]) };
            foreach (var c in parts[0].Split('|'))
            {
                var f = c.Split(',');
                data.Columns.Add(new SheetColumn { Header = f[0], Width = int.Parse(f[1]), MaxLength = int.Parse(f[2]) });
            }
            return data;
        }
    }

    public class SheetDataConverter : TypeConverter
    {
        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
        {
            return sourceType == typeof(string) || base.CanConvertFrom(context, sourceType);
        }

        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            var text = value as string;
            return text != null ? SheetData.Parse(text) : base.ConvertFrom(context, culture, value);
        }
    }

    /// <summary>How the sheet moves on Enter and Tab.</summary>
    public class SheetController
    {
        private readonly Sheet sheet;
        internal SheetController(Sheet sheet) { this.sheet = sheet; }

        public bool IsFocusMoveOnEnter { get; set; }
        public bool IsCellMoveOnTab { get; set; }
        public bool IsMoveOnTab { get; set; }

        /// <summary>Puts the active cell back on the first cell.</summary>
        public void InitCell()
        {
            if (sheet.MaxRows > 0 && sheet.MaxColumns > 0) sheet.ActivePosition = new Position(0, 0);
        }
    }

    /// <summary>The grid.</summary>
    public class Sheet : Control, ISupportInitialize
    {
        protected readonly DataGridView Grid = new DataGridView();
        private SheetData data = new SheetData();

        public event ClickEventHandler CellDoubleClick;

        public Sheet()
        {
            Controller = new SheetController(this);
            Grid.Dock = DockStyle.Fill;
            Grid.AllowUserToAddRows = false;
            Grid.AllowUserToDeleteRows = false;
            Grid.AllowUserToResizeRows = false;
            Grid.RowHeadersVisible = false;
            Grid.ReadOnly = true;
            Grid.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            Grid.MultiSelect = false;
            Grid.CellDoubleClick += (s, e) =>
            {
                if (e.RowIndex >= 0 && e.ColumnIndex >= 0)
                    CellDoubleClick?.Invoke(this, new ClickEventArgs(new Position(e.ColumnIndex, e.RowIndex)));
            };
            Controls.Add(Grid);
        }

        public SheetController Controller { get; }

        public SheetData Data
        {
            get { return data; }
            set
            {
                data = value ?? new SheetData();
                Grid.Columns.Clear();
                foreach (var c in data.Columns)
                {
                    var column = new DataGridViewTextBoxColumn { HeaderText = c.Header, Width = c.Width, MaxInputLength = c.MaxLength };
                    column.SortMode = DataGridViewColumnSortMode.NotSortable;
                    Grid.Columns.Add(column);
                }
                MaxRows = data.Rows;
                if (data.RowHeight > 0) Grid.RowTemplate.Height = data.RowHeight;
                foreach (DataGridViewRow r in Grid.Rows) if (data.RowHeight > 0) r.Height = data.RowHeight;
            }
        }

        public int MaxRows
        {
            get { return Grid.RowCount; }
            set { Grid.RowCount = value; }
        }

        public int MaxColumns
        {
            get { return Grid.ColumnCount; }
        }

        public DataGridViewRowCollection Rows
        {
            get { return Grid.Rows; }
        }

        public Position ActivePosition
        {
            get
            {
                var cell = Grid.CurrentCell;
                return cell == null ? new Position(0, 0) : new Position(cell.ColumnIndex, cell.RowIndex);
            }
            set { Grid.CurrentCell = Grid.Rows[value.Row].Cells[value.Column]; }
        }

        public bool Redraw
        {
            get { return redraw; }
            set
            {
                redraw = value;
                if (value) { Grid.ResumeLayout(); Grid.Invalidate(); } else Grid.SuspendLayout();
            }
        }
        private bool redraw = true;

        public int ColumnMaxLength(int column) { return ((DataGridViewTextBoxColumn)Grid.Columns[column]).MaxInputLength; }

        public object this[int column, int row]
        {
            get { return Grid.Rows[row].Cells[column].Value; }
            set { Grid.Rows[row].Cells[column].Value = value; }
        }

        public void KeyAction(KeyAction action)
        {
            if (action == ElTabelle.KeyAction.EditReset) Grid.CancelEdit();
        }

        /// <summary>Copies the format of the range's cells to the cells from the destination on.</summary>
        public void Copy(Range source, Position destination, DataTransferMode mode)
        {
            for (int r = source.Row1; r <= source.Row2; r++)
                for (int c = source.Column1; c <= source.Column2; c++)
                {
                    var from = Grid.Rows[r].Cells[c];
                    var to = Grid.Rows[destination.Row + r - source.Row1].Cells[destination.Column + c - source.Column1];
                    to.Style = from.HasStyle ? new DataGridViewCellStyle(from.Style) : new DataGridViewCellStyle();
                }
        }

        public void BeginInit() { }
        public void EndInit() { }
    }
}
