// A stand-in for the chart library (System.Windows.Forms.DataVisualization), whose Mono build is incomplete:
// the chart control with only the members DatabaseHealth2 calls. It keeps what the program puts in and
// paints it plainly: the titles, the axes, and each series' points as bars or a line.
using System.Collections.ObjectModel;
using System.Drawing;

namespace System.Windows.Forms.DataVisualization.Charting
{
    public class Chart : Control
    {
        private static readonly Color[] palette = { Color.SteelBlue, Color.DarkOrange, Color.SeaGreen, Color.IndianRed };

        public Chart()
        {
            ChartAreas = new ChartAreaCollection();
            Series = new SeriesCollection(this);
            Titles = new TitleCollection(this);
            BackColor = Color.White;
            SetStyle(ControlStyles.ResizeRedraw | ControlStyles.OptimizedDoubleBuffer | ControlStyles.AllPaintingInWmPaint, true);
        }

        public ChartAreaCollection ChartAreas { get; }
        public SeriesCollection Series { get; }
        public TitleCollection Titles { get; }

        public HitTestResult HitTest(int x, int y) => HitTest(x, y, false);

        // Finds the point whose bar (or line marker) is under (x, y), laid out as OnPaint draws it.
        public HitTestResult HitTest(int x, int y, bool ignoreTransparent)
        {
            // Only data points and the strip left of or below the plot are found. The library also
            // reports titles, legends and grid lines, and names the series hit, which this result
            // does not carry.
            Rectangle plot = PlotArea();
            double max = MaxY();
            foreach (Series s in Series)
            {
                for (int i = 0; i < s.Points.Count; i++)
                {
                    Rectangle r = PointBounds(s, i, plot, max);
                    if (s.ChartType == SeriesChartType.Line) r.Inflate(4, 4);
                    if (r.Contains(x, y)) return new HitTestResult(ChartElementType.DataPoint, i);
                }
            }
            bool horizontal = Series.Count > 0 && Series[0].ChartType == SeriesChartType.StackedBar;
            if (horizontal ? x < plot.Left && y >= plot.Top && y <= plot.Bottom : y > plot.Bottom && x >= plot.Left && x <= plot.Right)
                return new HitTestResult(ChartElementType.AxisLabels, -1);
            return new HitTestResult(ChartElementType.Nothing, -1);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Graphics g = e.Graphics;
            int top = 4;
            foreach (Title t in Titles)
            {
                Font font = t.Font ?? Font;
                SizeF size = g.MeasureString(t.Text ?? "", font);
                using (Brush b = new SolidBrush(ForeColor))
                    g.DrawString(t.Text ?? "", font, b, (Width - size.Width) / 2, top);
                top += (int)size.Height + 2;
            }
            Rectangle plot = PlotArea();
            if (plot.Width <= 0 || plot.Height <= 0) return;
            g.DrawLine(Pens.Gray, plot.Left, plot.Top, plot.Left, plot.Bottom);
            g.DrawLine(Pens.Gray, plot.Left, plot.Bottom, plot.Right, plot.Bottom);
            double max = MaxY();
            // Only titles, two axis lines and the points are drawn: no axis labels, grid lines,
            // point labels, tooltips or 3D as in the library. Every series shares one plot
            // whatever its ChartArea, and stacked series overlap in the same slots instead of
            // stacking.
            for (int n = 0; n < Series.Count; n++)
            {
                Series s = Series[n];
                Color seriesColor = palette[n % palette.Length];
                if (s.ChartType == SeriesChartType.Line)
                {
                    if (s.Points.Count == 0) continue;
                    Point[] line = new Point[s.Points.Count];
                    for (int i = 0; i < line.Length; i++)
                    {
                        Rectangle r = PointBounds(s, i, plot, max);
                        line[i] = new Point(r.Left + r.Width / 2, r.Top + r.Height / 2);
                    }
                    using (Pen p = new Pen(seriesColor, Math.Max(1, s.BorderWidth)))
                    {
                        if (line.Length > 1) g.DrawLines(p, line);
                        else g.DrawEllipse(p, line[0].X - 2, line[0].Y - 2, 4, 4);
                    }
                }
                else
                {
                    for (int i = 0; i < s.Points.Count; i++)
                    {
                        Color c = s.Points[i].Color.IsEmpty ? seriesColor : s.Points[i].Color;
                        using (Brush b = new SolidBrush(c))
                            g.FillRectangle(b, PointBounds(s, i, plot, max));
                    }
                }
            }
        }

        // The area left for the points: below the titles, with room for axis labels left and below.
        private Rectangle PlotArea()
        {
            int top = 4;
            using (Graphics g = CreateGraphics())
                foreach (Title t in Titles)
                    top += (int)g.MeasureString(t.Text ?? "", t.Font ?? Font).Height + 2;
            return Rectangle.FromLTRB(40, top + 6, ClientSize.Width - 10, ClientSize.Height - 20);
        }

        private double MaxY()
        {
            double max = 0;
            foreach (Series s in Series)
                foreach (DataPoint p in s.Points)
                    max = Math.Max(max, p.Y);
            return max > 0 ? max : 1;
        }

        // Point i of n takes the i-th of n equal slots: columns and line points left to right,
        // horizontal bars bottom to top. A line point is a 1x1 rectangle at its place.
        private static Rectangle PointBounds(Series s, int i, Rectangle plot, double max)
        {
            int n = s.Points.Count;
            // Negative values are drawn as zero and the scale ends exactly at the largest value.
            // The library's axis goes below zero and rounds its maximum.
            double y = Math.Max(0, s.Points[i].Y) / max;
            if (s.ChartType == SeriesChartType.StackedBar)
            {
                double slot = (double)plot.Height / n;
                int bottom = plot.Bottom - (int)(i * slot + slot / 8);
                int height = Math.Max(1, (int)(slot * 3 / 4));
                return new Rectangle(plot.Left + 1, bottom - height, (int)(y * plot.Width), height);
            }
            double w = (double)plot.Width / n;
            if (s.ChartType == SeriesChartType.Line)
                return new Rectangle(plot.Left + (int)(i * w + w / 2), plot.Bottom - (int)(y * plot.Height), 1, 1);
            int barHeight = (int)(y * plot.Height);
            return new Rectangle(plot.Left + (int)(i * w + w / 8), plot.Bottom - barHeight, Math.Max(1, (int)(w * 3 / 4)), barHeight);
        }
    }

    public class HitTestResult
    {
        internal HitTestResult(ChartElementType type, int pointIndex)
        {
            ChartElementType = type;
            PointIndex = pointIndex;
        }

        public ChartElementType ChartElementType { get; }
        public int PointIndex { get; }
    }

    public class ChartAreaCollection : Collection<ChartArea>
    {
    }

    public class SeriesCollection : Collection<Series>
    {
        private readonly Chart chart;

        internal SeriesCollection(Chart chart) { this.chart = chart; }

        public Series this[string name]
        {
            get
            {
                foreach (Series s in this)
                    if (s.Name == name) return s;
                throw new ArgumentException("No series named " + name + ".");
            }
        }

        protected override void InsertItem(int index, Series item)
        {
            item.Chart = chart;
            base.InsertItem(index, item);
            chart.Invalidate();
        }
    }

    public class TitleCollection : Collection<Title>
    {
        private readonly Chart chart;

        internal TitleCollection(Chart chart) { this.chart = chart; }

        // The program reads its titles by index, so the name is not kept.
        public Title Add(string name)
        {
            Title t = new Title();
            Add(t);
            return t;
        }

        protected override void InsertItem(int index, Title item)
        {
            base.InsertItem(index, item);
            chart.Invalidate();
        }
    }

    public class Title
    {
        public string Text { get; set; }
        public Font Font { get; set; }
    }
}
