// Small replacement for ComponentOne's C1FlexGrid, which is not to be had here. Own code written from
// the viewer's calls (UIMain), with only the members it uses: a grid of rows and named columns that
// paints a header row, each row's cells in its style's colours (text and a cell image), indents the
// rows under a node row, scrolls vertically and sets Row to the row clicked.
//
// ColumnInfo and StyleInfo take a plain format of this replacement's own:
//   ColumnInfo: columns separated by ';', each "Name:Width:Visible:Caption".
//   StyleInfo:  styles separated by ';', each "Name:BackColor:ForeColor" (colour names or #RRGGBB;
//               empty for the grid's own colour). The style "Fixed" paints the header row.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace C1.Win.C1FlexGrid
{
    public enum AllowDraggingEnum { None }
    public enum AllowSortingEnum { None }
    public enum AllowMergingEnum { None, RestrictCols }
    public enum DropModeEnum { None, Manual }
    [Flags] public enum EditFlags { None = 0 }
    public enum FocusRectEnum { None, Heavy }
    public enum HighLightEnum { Never }
    public enum SelectionModeEnum { Default, Row }
    [Flags] public enum TreeStyleFlags { None = 0, Lines = 1, Symbols = 2, ButtonBar = 4, Leaf = 8 }
    public enum ImageAlignEnum { LeftTop }
    [Flags] public enum StyleElementFlags { None = 0, BackColor = 1, ForeColor = 2, All = BackColor | ForeColor }

    public class CellStyle
    {
        public string Name { get; private set; }
        public Color BackColor { get; set; }
        public Color ForeColor { get; set; }

        internal CellStyle(string name) { Name = name; }

        public void Clear() { Clear(StyleElementFlags.All); }

        /// <summary>
        /// A cleared element falls back to the grid's own colour.
        /// </summary>
        public void Clear(StyleElementFlags flags)
        {
            if ((flags & StyleElementFlags.BackColor) != 0) BackColor = Color.Empty;
            if ((flags & StyleElementFlags.ForeColor) != 0) ForeColor = Color.Empty;
        }
    }

    public class CellStyleCollection
    {
        private readonly Dictionary<string, CellStyle> _styles = new Dictionary<string, CellStyle>();

        /// <summary>
        /// Only Focus and Highlight exist from the start, so Fixed, Normal and every other style
        /// stay missing until StyleInfo names them. C1FlexGrid, unlike this stub, always has Normal
        /// and Fixed as built-in styles.
        /// </summary>
        internal CellStyleCollection()
        {
            Add("Focus");
            Add("Highlight");
        }

        /// <summary>
        /// Null for a style that StyleInfo did not define.
        /// </summary>
        public CellStyle this[string name]
        {
            get { CellStyle s; _styles.TryGetValue(name, out s); return s; }
        }

        public CellStyle Focus { get { return this["Focus"]; } }
        public CellStyle Highlight { get { return this["Highlight"]; } }

        internal CellStyle Add(string name)
        {
            CellStyle s = this[name];
            if (s == null) _styles.Add(name, s = new CellStyle(name));
            return s;
        }
    }

    public class Column
    {
        private readonly C1FlexGrid _grid;
        private int _width;

        internal Column(C1FlexGrid grid, string name) { _grid = grid; Name = name; Visible = true; }

        public string Name { get; private set; }
        public string Caption { get; set; }
        public bool Visible { get; set; }
        public int Index { get { return _grid.Cols.IndexOf(this); } }
        public int Width { get { return _width; } set { _width = value; _grid.Changed(); } }
    }

    public class ColumnCollection
    {
        private readonly List<Column> _cols = new List<Column>();

        public int Count { get { return _cols.Count; } }
        public Column this[int index] { get { return _cols[index]; } }
        public Column this[string name] { get { return _cols.Find(c => c.Name == name); } }

        internal int IndexOf(Column col) { return _cols.IndexOf(col); }
        internal void Clear() { _cols.Clear(); }
        internal void Add(Column col) { _cols.Add(col); }
    }

    public class Node
    {
        private readonly Row _row;
        private bool _expanded = true;

        internal Node(Row row) { _row = row; }

        public int Level { get; set; }

        /// <summary>
        /// A collapsed node hides the rows under it.
        /// </summary>
        public bool Expanded { get { return _expanded; } set { _expanded = value; _row.Grid.Changed(); } }
    }

    public class Row
    {
        private readonly Dictionary<int, object> _data = new Dictionary<int, object>();
        private readonly Dictionary<int, object> _userData = new Dictionary<int, object>();
        private readonly Dictionary<int, Image> _images = new Dictionary<int, Image>();
        private CellStyle _style;
        private int _height = -1;

        internal Row(C1FlexGrid grid) { Grid = grid; Node = new Node(this); ImageAndText = true; }

        internal C1FlexGrid Grid { get; private set; }
        public int Index { get { return Grid.Rows.IndexOf(this); } }
        public bool IsNode { get; set; }
        public Node Node { get; private set; }
        public bool AllowMerging { get; set; }
        public bool ImageAndText { get; set; }
        public ImageAlignEnum ImageAlign { get; set; }
        public CellStyle Style { get { return _style; } set { _style = value; Grid.Changed(); } }

        /// <summary>
        /// The rows' default size until a height of its own is set.
        /// </summary>
        public int Height
        {
            get { return _height < 0 ? Grid.Rows.DefaultSize : _height; }
            set { _height = value; Grid.Changed(); }
        }

        /// <summary>
        /// 0 while a collapsed node above hides the row.
        /// </summary>
        public int HeightDisplay { get { return Visible ? Height : 0; } }

        public object this[string colName]
        {
            get { return Get(_data, Grid.Cols[colName].Index); }
            set { _data[Grid.Cols[colName].Index] = value; Grid.Changed(); }
        }

        internal object GetData(int col) { return Get(_data, col); }
        internal object GetUserData(int col) { return Get(_userData, col); }
        internal void SetUserData(int col, object data) { _userData[col] = data; }
        internal Image GetImage(int col) { Image img; _images.TryGetValue(col, out img); return img; }
        internal void SetImage(int col, Image img) { _images[col] = img; Grid.Changed(); }

        private static object Get(Dictionary<int, object> values, int col)
        {
            object value;
            values.TryGetValue(col, out value);
            return value;
        }

        /// <summary>
        /// The node row this row lies under: for a node the nearest node above on a lower level, for
        /// a plain row the nearest node above.
        /// </summary>
        internal Row Parent
        {
            get
            {
                for (int i = Index - 1; i > 0; i--)
                {
                    Row r = Grid.Rows[i];
                    if (r.IsNode && (!IsNode || r.Node.Level < Node.Level)) return r;
                }
                return null;
            }
        }

        internal int Level
        {
            get
            {
                if (IsNode) return Node.Level;
                Row parent = Parent;
                return parent == null ? 0 : parent.Node.Level + 1;
            }
        }

        internal bool Visible
        {
            get
            {
                Row parent = Parent;
                return parent == null || (parent.Node.Expanded && parent.Visible);
            }
        }
    }

    public class RowCollection
    {
        private readonly C1FlexGrid _grid;
        private readonly List<Row> _rows = new List<Row>();
        private int _defaultSize = 20;

        internal RowCollection(C1FlexGrid grid) { _grid = grid; }

        public Row this[int index] { get { return _rows[index]; } }

        public int Count
        {
            get { return _rows.Count; }
            set
            {
                if (value < _rows.Count) RemoveRange(value, _rows.Count - value);
                while (_rows.Count < value) Add();
            }
        }

        public int DefaultSize { get { return _defaultSize; } set { _defaultSize = value; _grid.Changed(); } }

        public Row Add()
        {
            Row row = new Row(_grid);
            _rows.Add(row);
            _grid.Changed();
            return row;
        }

        public void RemoveRange(int index, int count)
        {
            _rows.RemoveRange(index, count);
            if (_grid.Row >= _rows.Count) _grid.Row = _rows.Count - 1;
            _grid.Changed();
        }

        internal int IndexOf(Row row) { return _rows.IndexOf(row); }
    }

    public class GridTree
    {
        public int Column { get; set; }
        /// <summary>
        /// Stored only. This stub indents the tree column by level but draws no tree lines or
        /// expand symbols, unlike C1FlexGrid, which draws them as Style asks.
        /// </summary>
        public TreeStyleFlags Style { get; set; }
    }

    namespace Util.BaseControls
    {
        public enum BorderStyleEnum { None, FixedSingle }
    }

    public class C1FlexGrid : Control, ISupportInitialize
    {
        private const int IndentPerLevel = 12;

        private readonly VScrollBar _scroll = new VScrollBar();
        private string _columnInfo = string.Empty;
        private string _styleInfo = string.Empty;
        private int _row = -1;
        private bool _initializing;

        public C1FlexGrid()
        {
            Rows = new RowCollection(this);
            Cols = new ColumnCollection();
            Styles = new CellStyleCollection();
            Tree = new GridTree();
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.UserPaint | ControlStyles.ResizeRedraw, true);
            _scroll.Dock = DockStyle.Right;
            _scroll.Visible = false;
            _scroll.ValueChanged += delegate { Invalidate(); };
            Controls.Add(_scroll);
        }

        public RowCollection Rows { get; private set; }
        public ColumnCollection Cols { get; private set; }
        public CellStyleCollection Styles { get; private set; }
        public GridTree Tree { get; private set; }

        /// <summary>
        /// This stub only stores this and the settings down to ClipSeparators and never reads them,
        /// except ScrollBars. So, unlike C1FlexGrid, the grid cannot be edited, sorted by a header
        /// click or dragged, whatever these hold.
        /// </summary>
        public AllowDraggingEnum AllowDragging { get; set; }
        public bool AllowEditing { get; set; }
        public AllowSortingEnum AllowSorting { get; set; }
        public bool AutoGenerateColumns { get; set; }
        public DropModeEnum DropMode { get; set; }
        public EditFlags EditOptions { get; set; }
        public FocusRectEnum FocusRect { get; set; }
        public HighLightEnum HighLight { get; set; }
        /// <summary>
        /// Read only to decide whether the vertical bar may show: any value other than None allows
        /// it. This stub has no horizontal scroll bar, unlike C1FlexGrid, which scrolls columns
        /// wider than the control sideways.
        /// </summary>
        public ScrollBars ScrollBars { get; set; }
        public SelectionModeEnum SelectionMode { get; set; }
        public bool ShowCellLabels { get; set; }
        public string ClipSeparators { get; set; }

        private Util.BaseControls.BorderStyleEnum _borderStyle;
        public Util.BaseControls.BorderStyleEnum BorderStyle
        {
            get { return _borderStyle; }
            set { _borderStyle = value; Invalidate(); }
        }

        private AllowMergingEnum _allowMerging;
        /// <summary>
        /// With RestrictCols, neighbouring cells of the same text in a row that allows merging are
        /// painted as one.
        /// </summary>
        public AllowMergingEnum AllowMerging
        {
            get { return _allowMerging; }
            set { _allowMerging = value; Invalidate(); }
        }

        public event DragEventHandler StartDrag;

        /// <summary>
        /// The current row: the one last clicked, or set; -1 for none.
        /// </summary>
        public int Row
        {
            get { return _row; }
            set { _row = value; Invalidate(); }
        }

        public string ColumnInfo
        {
            get { return _columnInfo; }
            set
            {
                _columnInfo = value ?? string.Empty;
                Cols.Clear();
                foreach (string entry in _columnInfo.Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries))
                {
                    string[] parts = entry.Split(new[] { ':' }, 4);
                    Column col = new Column(this, parts[0].Trim());
                    Cols.Add(col);
                    col.Width = parts.Length > 1 ? int.Parse(parts[1]) : 50;
                    col.Visible = parts.Length <= 2 || bool.Parse(parts[2]);
                    col.Caption = parts.Length > 3 ? parts[3] : col.Name;
                }
                Changed();
            }
        }

        public string StyleInfo
        {
            get { return _styleInfo; }
            set
            {
                _styleInfo = value ?? string.Empty;
                foreach (string entry in _styleInfo.Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries))
                {
                    string[] parts = entry.Split(':');
                    CellStyle style = Styles.Add(parts[0].Trim());
                    style.BackColor = parts.Length > 1 ? ToColor(parts[1]) : Color.Empty;
                    style.ForeColor = parts.Length > 2 ? ToColor(parts[2]) : Color.Empty;
                }
                Invalidate();
            }
        }

        private static Color ToColor(string value)
        {
            return string.IsNullOrEmpty(value.Trim()) ? Color.Empty : ColorTranslator.FromHtml(value.Trim());
        }

        public object GetUserData(int row, int col) { return Rows[row].GetUserData(col); }
        public void SetUserData(int row, int col, object data) { Rows[row].SetUserData(col, data); }
        public void SetCellImage(int row, int col, Image newImage) { Rows[row].SetImage(col, newImage); }

        public void BeginInit() { _initializing = true; }
        public void EndInit() { _initializing = false; Changed(); }

        /// <summary>
        /// Called on every change of rows, columns or cells: fits the scroll bar and repaints.
        /// </summary>
        internal void Changed()
        {
            if (_initializing) return;
            int total = 0;
            for (int r = 1; r < Rows.Count; r++) total += Rows[r].HeightDisplay;
            int view = Math.Max(0, ClientSize.Height - HeaderHeight);
            _scroll.Visible = ScrollBars != ScrollBars.None && total > view;
            _scroll.Minimum = 0;
            _scroll.Maximum = Math.Max(0, total - 1);
            _scroll.LargeChange = Math.Max(1, view);
            _scroll.SmallChange = Rows.DefaultSize;
            if (!_scroll.Visible) _scroll.Value = 0;
            else if (_scroll.Value > total - view) _scroll.Value = Math.Max(0, total - view);
            Invalidate();
        }

        /// <summary>
        /// Row 0 is always the one fixed header row here. C1FlexGrid sets the number of fixed rows
        /// with Rows.Fixed, which this stub lacks.
        /// </summary>
        private int HeaderHeight { get { return Rows.Count > 0 ? Rows[0].Height : 0; } }

        /// <summary>
        /// The row at a point of the client area: 0 on the header, -1 below the last row.
        /// </summary>
        private int RowAt(int y)
        {
            if (Rows.Count == 0) return -1;
            if (y < HeaderHeight) return 0;
            y = y - HeaderHeight + _scroll.Value;
            for (int r = 1; r < Rows.Count; r++)
            {
                int h = Rows[r].HeightDisplay;
                if (y < h) return r;
                y -= h;
            }
            return -1;
        }

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            Changed();
        }

        /// <summary>
        /// Only a click changes Row in this stub, and it selects a whole row, not a cell.
        /// C1FlexGrid also moves the selection with the arrow keys.
        /// </summary>
        protected override void OnMouseDown(MouseEventArgs e)
        {
            Focus();
            int row = RowAt(e.Y);
            if (row >= 0) Row = row;
            base.OnMouseDown(e);
        }

        protected override void OnMouseWheel(MouseEventArgs e)
        {
            base.OnMouseWheel(e);
            if (!_scroll.Visible) return;
            int max = _scroll.Maximum - _scroll.LargeChange + 1;
            _scroll.Value = Math.Max(0, Math.Min(max, _scroll.Value - Math.Sign(e.Delta) * 3 * _scroll.SmallChange));
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            Graphics g = e.Graphics;
            g.Clear(BackColor);
            int width = ClientSize.Width - (_scroll.Visible ? _scroll.Width : 0);
            if (Rows.Count > 0)
            {
                g.SetClip(new Rectangle(0, HeaderHeight, width, Math.Max(0, ClientSize.Height - HeaderHeight)));
                int y = HeaderHeight - _scroll.Value;
                for (int r = 1; r < Rows.Count && y < ClientSize.Height; r++)
                {
                    Row row = Rows[r];
                    if (!row.Visible) continue;
                    if (y + row.Height > 0) PaintRow(g, row, y, false);
                    y += row.Height;
                }
                g.ResetClip();
                PaintRow(g, Rows[0], 0, true);
            }
            if (BorderStyle == Util.BaseControls.BorderStyleEnum.FixedSingle)
                ControlPaint.DrawBorder(g, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid);
        }

        private void PaintRow(Graphics g, Row row, int y, bool header)
        {
            CellStyle style = header ? Styles["Fixed"] : row.Style;
            Color back = style != null && !style.BackColor.IsEmpty ? style.BackColor : header ? SystemColors.Control : BackColor;
            Color fore = style != null && !style.ForeColor.IsEmpty ? style.ForeColor : header ? SystemColors.ControlText : ForeColor;
            bool merge = !header && row.AllowMerging && AllowMerging != AllowMergingEnum.None;
            int height = row.Height;
            int x = 0;
            using (Brush brush = new SolidBrush(back))
            using (Pen line = new Pen(ControlPaint.Dark(back.GetBrightness() < 0.5 ? Color.Gray : back)))
            {
                for (int c = 0; c < Cols.Count; c++)
                {
                    Column col = Cols[c];
                    if (!col.Visible) continue;
                    string text = header ? col.Caption : Convert.ToString(row.GetData(c));
                    Image image = header ? null : row.GetImage(c);
                    int cellWidth = col.Width;
                    while (merge && image == null && !string.IsNullOrEmpty(text))
                    {
                        int next = NextVisibleColumn(c);
                        if (next < 0 || row.GetImage(next) != null || Convert.ToString(row.GetData(next)) != text) break;
                        cellWidth += Cols[next].Width;
                        c = next;
                    }
                    Rectangle cell = new Rectangle(x, y, cellWidth, height);
                    g.FillRectangle(brush, cell);
                    Rectangle content = Rectangle.Inflate(cell, -2, 0);
                    if (!header && col.Index == Tree.Column)
                    {
                        int indent = row.Level * IndentPerLevel;
                        content = new Rectangle(content.X + indent, content.Y, Math.Max(0, content.Width - indent), content.Height);
                    }
                    if (image != null)
                    {
                        g.DrawImage(image, content.X, content.Y + 1, image.Width, image.Height);
                        content = new Rectangle(content.X + image.Width + 2, content.Y, Math.Max(0, content.Width - image.Width - 2), content.Height);
                    }
                    if (image == null || row.ImageAndText)
                        TextRenderer.DrawText(g, text, Font, content, fore,
                            TextFormatFlags.Left | TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis | TextFormatFlags.SingleLine);
                    g.DrawLine(line, cell.Left, cell.Bottom - 1, cell.Right - 1, cell.Bottom - 1);
                    g.DrawLine(line, cell.Right - 1, cell.Top, cell.Right - 1, cell.Bottom - 1);
                    x += cellWidth;
                }
            }
        }

        private int NextVisibleColumn(int c)
        {
            for (int n = c + 1; n < Cols.Count; n++)
                if (Cols[n].Visible) return n;
            return -1;
        }
    }
}
