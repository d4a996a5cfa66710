// Stand-in for the ceTe.BelleTor table (not the maker's code): rows laid out in a box, the rows that don't fit handed on by GetOverflowRows.
using System.Collections.Generic;
using PdfSharp.Drawing;

namespace ceTe.BelleTor.PageElements
{
    public class Table2 : PageElement
    {
        private const float Padding = 2;
        private readonly float x, width;
        private readonly Column2List columns;
        private readonly Row2List rows = new Row2List();
        private readonly CellDefault cellDefault;

        public Table2(float x, float y, float width, float height) : this(x, y, width, height, new Column2List(), new CellDefault())
        {
        }

        private Table2(float x, float y, float width, float height, Column2List columns, CellDefault cellDefault)
        {
            this.x = x; Y = y; this.width = width; Height = height;
            this.columns = columns; this.cellDefault = cellDefault;
        }

        public float Y { get; set; }
        public float Height { get; set; }
        public Column2List Columns { get { return columns; } }
        public Row2List Rows { get { return rows; } }
        public CellDefault CellDefault { get { return cellDefault; } }

        /// <summary>A table of the rows that do not fit in Height, at the same place; null when all fit.</summary>
        public Table2 GetOverflowRows()
        {
            int fitting = FittingRowCount();
            if (fitting >= rows.Count) return null;
            var overflow = new Table2(x, Y, width, Height, columns, cellDefault);
            overflow.rows.AddRange(rows.GetRange(fitting, rows.Count - fitting));
            return overflow;
        }

        /// <summary>A row is as tall as it was given, or as its single-row texts need.</summary>
        private float RowHeight(Row2 row)
        {
            float height = row.Height;
            int column = 0;
            foreach (Cell2 cell in row.Cells)
            {
                if (cell.Text != null && cell.RowSpan <= 1 && cellDefault.Font != null)
                {
                    int lines = ceTe.BelleTor.Text.LineBreaker.Default.Break(cell.Text, cellDefault.Font, cellDefault.FontSize, SpanWidth(column, cell.ColumnSpan) - 2 * Padding).Count;
                    height = System.Math.Max(height, lines * cellDefault.Font.GetLineHeight(cellDefault.FontSize) + 2 * Padding);
                }
                column += System.Math.Max(1, cell.ColumnSpan);
            }
            return height;
        }

        private float SpanWidth(int column, int span)
        {
            float w = 0;
            for (int i = column; i < column + System.Math.Max(1, span) && i < columns.Count; i++) w += columns[i];
            return w;
        }

        /// <summary>How many rows fit in Height; at least one, so every table moves on.</summary>
        private int FittingRowCount()
        {
            float used = 0;
            for (int i = 0; i < rows.Count; i++)
            {
                used += RowHeight(rows[i]);
                if (used > Height + 0.01f) return System.Math.Max(1, i);
            }
            return rows.Count;
        }

        internal override void Draw(XGraphics gfx)
        {
            int count = FittingRowCount();
            var heights = new float[count];
            for (int i = 0; i < count; i++) heights[i] = RowHeight(rows[i]);
            var taken = new HashSet<long>();
            float top = Y;
            for (int r = 0; r < count; r++)
            {
                int column = 0;
                foreach (Cell2 cell in rows[r].Cells)
                {
                    while (taken.Contains(((long)r << 32) | (uint)column)) column++;
                    int rowSpan = System.Math.Max(1, cell.RowSpan), columnSpan = System.Math.Max(1, cell.ColumnSpan);
                    float cellHeight = 0;
                    for (int i = r; i < r + rowSpan && i < count; i++)
                    {
                        cellHeight += heights[i];
                        for (int c = column; c < column + columnSpan; c++) taken.Add(((long)i << 32) | (uint)c);
                    }
                    float left = x + (column == 0 ? 0 : SpanWidth(0, column)), cellWidth = SpanWidth(column, columnSpan);
                    DrawCell(gfx, cell, left, top, cellWidth, cellHeight);
                    column += columnSpan;
                }
                top += heights[r];
            }
        }

        private void DrawCell(XGraphics gfx, Cell2 cell, float left, float top, float cellWidth, float cellHeight)
        {
            if (cellDefault.Border.Width > 0)
            {
                gfx.DrawRectangle(new XPen(XColors.Black, cellDefault.Border.Width), left, top, cellWidth, cellHeight);
            }
            if (cell.Text != null)
            {
                Label.DrawLines(gfx, cell.Text, cellDefault.Font, cellDefault.FontSize, left + Padding, top + Padding, cellWidth - 2 * Padding,
                    cellHeight - 2 * Padding, cellDefault.Align, cellDefault.VAlign, RgbColor.Black, false);
            }
            else if (cell.Element != null)
            {
                XGraphicsState state = gfx.Save();
                XPoint origin = cell.Element.Position;
                gfx.TranslateTransform(left + Padding - origin.X, top + Padding - origin.Y);
                cell.Element.Draw(gfx);
                gfx.Restore(state);
            }
        }
    }

    public class Column2List : List<float>
    {
        public new float Add(float width)
        {
            base.Add(width);
            return width;
        }
    }

    public class Row2List : List<Row2>
    {
        public Row2 Add(float height)
        {
            var row = new Row2(height);
            base.Add(row);
            return row;
        }
    }

    public class Row2
    {
        private readonly Cell2List cells = new Cell2List();

        internal Row2(float height)
        {
            Height = height;
        }

        public float Height { get; private set; }
        public Cell2List Cells { get { return cells; } }
    }

    public class Cell2List : List<Cell2>
    {
        public Cell2 Add(string text)
        {
            var cell = new Cell2 { Text = text };
            base.Add(cell);
            return cell;
        }

        public Cell2 Add(PageElement element)
        {
            var cell = new Cell2 { Element = element };
            base.Add(cell);
            return cell;
        }
    }

    public class Cell2
    {
        internal Cell2()
        {
            RowSpan = 1;
            ColumnSpan = 1;
        }

        internal string Text { get; set; }
        internal PageElement Element { get; set; }
        public int RowSpan { get; set; }
        public int ColumnSpan { get; set; }
    }

    public class CellDefault
    {
        private readonly Border border = new Border();

        internal CellDefault()
        {
            FontSize = 12;
        }

        public Font Font { get; set; }
        public float FontSize { get; set; }
        public TextAlign Align { get; set; }
        public VAlign VAlign { get; set; }
        public Border Border { get { return border; } }
    }

    public class Border
    {
        internal Border()
        {
            Width = 1;
        }

        public float Width { get; set; }
    }
}
