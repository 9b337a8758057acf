// Stand-in for this machine: the web chart control's parts (areas, axes, series, points, enums),
// holding only the members 001 sets or reads. Chart.cs draws them.
using System.Collections;
using System.Collections.ObjectModel;
using System.Data;
using System.Drawing;
using System.Globalization;
using System.Linq;

namespace System.Web.UI.DataVisualization.Charting
{
    public enum SeriesChartType { Column, StackedColumn, Line }
    public enum GradientStyle { None, TopBottom }
    public enum ChartColorPalette { None, BrightPastel }
    public enum ChartDashStyle { NotSet, Dash, Solid }

    public class Grid
    {
        public bool Enabled { get; set; } = true;
        public Color LineColor { get; set; } = Color.Black;
        public ChartDashStyle LineDashStyle { get; set; } = ChartDashStyle.Solid;
    }

    public class Axis
    {
        public string Title { get; set; } = "";
        public double Maximum { get; set; } = double.NaN;
        public Color LineColor { get; set; } = Color.Black;
        public Grid MajorGrid { get; } = new Grid();
    }

    public class ChartArea3DStyle
    {
        /// <summary>
        /// Every property here starts at zero or false, while the library's 3D style starts
        /// Rotation and Inclination at 30 and WallWidth at 7.
        /// </summary>
        public int Rotation { get; set; }
        public int Perspective { get; set; }
        public int Inclination { get; set; }
        public bool IsRightAngleAxes { get; set; }
        public int WallWidth { get; set; }
        public bool IsClustered { get; set; }
        public bool Enable3D { get; set; }
    }

    public class ChartArea
    {
        public string Name { get; set; } = "";
        public Color BackColor { get; set; }
        public Color BorderColor { get; set; }
        public ChartDashStyle BorderDashStyle { get; set; }
        public Color BackSecondaryColor { get; set; }
        public Color ShadowColor { get; set; }
        public GradientStyle BackGradientStyle { get; set; }
        public ChartArea3DStyle Area3DStyle { get; } = new ChartArea3DStyle();
        public Axis AxisX { get; } = new Axis();
        public Axis AxisY { get; } = new Axis();
    }

    public class ChartAreaCollection : Collection<ChartArea>
    {
        /// <summary>
        /// A name that no area has throws InvalidOperationException here, while the library throws
        /// ArgumentException.
        /// </summary>
        public ChartArea this[string name] => this.First(a => a.Name == name);
    }

    public class DataPoint
    {
        internal string AxisLabel = "";
        public double[] YValues { get; private set; } = { 0 };
        public string ToolTip { get; set; } = "";

        public void SetValueY(params object[] yValue)
        {
            // an array handed as the one value stands for the values themselves
            if (yValue.Length == 1 && yValue[0] is Array a) yValue = a.Cast<object>().ToArray();
            YValues = yValue.Select(v => v is DBNull ? 0 : Convert.ToDouble(v, CultureInfo.InvariantCulture)).ToArray();
        }
    }

    public class DataPointCollection : Collection<DataPoint>
    {
        public int AddXY(object xValue, params object[] yValue)
        {
            var p = new DataPoint { AxisLabel = Convert.ToString(xValue) };
            p.SetValueY(yValue);
            Add(p);
            return Count - 1;
        }

        public void DataBindXY(IEnumerable xValue, string xField, IEnumerable yValues, string yFields)
        {
            var fields = yFields.Split(',').Select(f => f.Trim()).ToArray();
            var ys = ReferenceEquals(xValue, yValues) ? null : yValues.GetEnumerator();
            foreach (var x in xValue)
            {
                var y = ys == null ? x : (ys.MoveNext() ? ys.Current : null);
                AddXY(Field(x, xField), fields.Select(f => Field(y, f)).ToArray());
            }
        }

        /// <summary>
        /// An item that is not an IDataRecord is taken whole, whatever field is named. The library
        /// also reads rows of a DataView or DataTable and named properties of other objects.
        /// </summary>
        static object Field(object item, string field) => item is IDataRecord r ? r[field] : item;
    }

    public class Series
    {
        public string LegendText { get; set; } = "";
        public SeriesChartType ChartType { get; set; } = SeriesChartType.Column;
        public Color Color { get; set; }
        public Color BackSecondaryColor { get; set; }
        public GradientStyle BackGradientStyle { get; set; }
        public int BorderWidth { get; set; } = 1;
        public string ToolTip { get; set; } = "";
        public string LegendToolTip { get; set; } = "";
        public string LabelToolTip { get; set; } = "";
        public DataPointCollection Points { get; } = new DataPointCollection();
    }

    public class SeriesCollection : Collection<Series> { }

    public class ChartGraphics
    {
        public Graphics Graphics { get; internal set; }
    }

    public class ChartPaintEventArgs : EventArgs
    {
        public object ChartElement { get; internal set; }
        public ChartGraphics ChartGraphics { get; internal set; }
        public Chart Chart { get; internal set; }
    }
}
