// A stand-in for the chart library (System.Windows.Forms.DataVisualization), whose Mono build is incomplete:
// a series and its points, with only the members DatabaseHealth2 calls.
using System.Collections.ObjectModel;
using System.Drawing;
using System.Globalization;

namespace System.Windows.Forms.DataVisualization.Charting
{
    public class Series
    {
        public Series()
        {
            Points = new DataPointCollection(this);
        }

        internal Chart Chart { get; set; }

        public string Name { get; set; }
        // The name of the chart area the series is drawn in.
        public string ChartArea { get; set; }
        public SeriesChartType ChartType { get; set; }
        // Data source column names, used only when a chart is bound to data.
        public string XValueMember { get; set; }
        public string YValueMembers { get; set; }
        public int BorderWidth { get; set; } = 1;
        public DataPointCollection Points { get; }
    }

    public class DataPointCollection : Collection<DataPoint>
    {
        private readonly Series series;

        internal DataPointCollection(Series series) { this.series = series; }

        public int AddY(params object[] yValue) => AddXY(null, yValue);

        public int AddXY(object xValue, params object[] yValue)
        {
            Add(new DataPoint { X = xValue, Y = Convert.ToDouble(yValue[0], CultureInfo.CurrentCulture) });
            return Count - 1;
        }

        protected override void InsertItem(int index, DataPoint item)
        {
            base.InsertItem(index, item);
            series.Chart?.Invalidate();
        }

        protected override void ClearItems()
        {
            base.ClearItems();
            series.Chart?.Invalidate();
        }
    }

    public class DataPoint
    {
        internal object X { get; set; }
        internal double Y { get; set; }

        public string ToolTip { get; set; } = "";
        public string Label { get; set; } = "";
        public string AxisLabel { get; set; } = "";
        public Color Color { get; set; } = Color.Empty;
    }
}
