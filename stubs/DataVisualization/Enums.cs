// A stand-in for the chart library (System.Windows.Forms.DataVisualization), whose Mono build is incomplete:
// the enumerations DatabaseHealth2 names, with the values it uses (and the defaults the stand-in needs).
namespace System.Windows.Forms.DataVisualization.Charting
{
    public enum SeriesChartType { Line, StackedBar, StackedColumn }

    public enum AxisEnabled { Auto, True, False }

    public enum IntervalAutoMode { FixedCount, VariableCount }

    public enum ChartDashStyle { NotSet, Solid }

    public enum ChartElementType { Nothing, DataPoint, DataPointLabel, AxisLabels }
}
