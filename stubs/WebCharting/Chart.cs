// Stand-in for this machine: the web chart control. Mono has no System.Web.DataVisualization, and its
// System.Windows.Forms.DataVisualization throws NotImplementedException on drawing, so this control
// draws the series plainly (columns, stacked columns, lines, axes, titles, legend) into a PNG with
// System.Drawing and renders it as an <img> with a data: URI.
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Web.UI.WebControls;

namespace System.Web.UI.DataVisualization.Charting
{
    [ParseChildren(true), PersistChildren(false)]
    public class Chart : WebControl
    {
        static readonly Color[] PaletteColors =
        {
            Color.FromArgb(65, 140, 240), Color.FromArgb(252, 180, 65), Color.FromArgb(224, 64, 10),
            Color.FromArgb(5, 100, 146), Color.FromArgb(191, 191, 191), Color.FromArgb(26, 59, 105),
        };

        public Chart()
        {
            Width = Unit.Pixel(300);
            Height = Unit.Pixel(300);
        }

        [PersistenceMode(PersistenceMode.InnerProperty)]
        public SeriesCollection Series { get; } = new SeriesCollection();

        [PersistenceMode(PersistenceMode.InnerProperty)]
        public ChartAreaCollection ChartAreas { get; } = new ChartAreaCollection();

        /// <summary>
        /// Palette is never read: colours always come from PaletteColors by series position,
        /// whatever palette is set, unlike the library chart, whose colours follow the chosen
        /// palette.
        /// </summary>
        public ChartColorPalette Palette { get; set; } = ChartColorPalette.BrightPastel;
        public Color BackSecondaryColor { get; set; }
        public GradientStyle BackGradientStyle { get; set; }
        public int BorderlineWidth { get; set; } = 1;
        public Color BorderlineColor { get; set; }

        public event EventHandler<ChartPaintEventArgs> PostPaint;

        protected override void Render(HtmlTextWriter writer)
        {
            int w = (int)Width.Value, h = (int)Height.Value;
            string png;
            using (var bmp = new Bitmap(w, h))
            {
                using (var g = Graphics.FromImage(bmp))
                {
                    Draw(g, w, h);
                    // PostPaint is raised once, for the chart itself, after everything is drawn;
                    // the library chart raises it for each chart element in turn.
                    PostPaint?.Invoke(this, new ChartPaintEventArgs { ChartElement = this, ChartGraphics = new ChartGraphics { Graphics = g }, Chart = this });
                }
                using (var ms = new MemoryStream())
                {
                    bmp.Save(ms, ImageFormat.Png);
                    png = Convert.ToBase64String(ms.ToArray());
                }
            }
            writer.AddAttribute(HtmlTextWriterAttribute.Id, ClientID);
            // The image is embedded inline as a base64 data URI, unlike the library chart, which
            // points the img tag at a separately served image (an image handler or a saved file).
            writer.AddAttribute(HtmlTextWriterAttribute.Src, "data:image/png;base64," + png, false);
            writer.AddAttribute(HtmlTextWriterAttribute.Width, w.ToString());
            writer.AddAttribute(HtmlTextWriterAttribute.Height, h.ToString());
            writer.AddAttribute(HtmlTextWriterAttribute.Alt, "");
            writer.RenderBeginTag(HtmlTextWriterTag.Img);
            writer.RenderEndTag();
        }

        static void Fill(Graphics g, RectangleF r, Color color, Color second, GradientStyle style)
        {
            if (r.Width <= 0 || r.Height <= 0) return;
            using (Brush b = style == GradientStyle.TopBottom && !second.IsEmpty
                ? new LinearGradientBrush(r, color, second, LinearGradientMode.Vertical)
                : (Brush)new SolidBrush(color))
                g.FillRectangle(b, r);
        }

        static Pen MakePen(Color c, float width, ChartDashStyle dash) =>
            new Pen(c, width) { DashStyle = dash == ChartDashStyle.Dash ? DashStyle.Dash : DashStyle.Solid };

        static double NiceStep(double raw)
        {
            double exp = Math.Pow(10, Math.Floor(Math.Log10(raw))), f = raw / exp;
            return (f <= 1 ? 1 : f <= 2 ? 2 : f <= 5 ? 5 : 10) * exp;
        }

        void Draw(Graphics g, int w, int h)
        {
            g.SmoothingMode = SmoothingMode.AntiAlias;
            Fill(g, new RectangleF(0, 0, w, h), BackColor.IsEmpty ? Color.White : BackColor, BackSecondaryColor, BackGradientStyle);
            if (!BorderlineColor.IsEmpty)
                using (var pen = new Pen(BorderlineColor, BorderlineWidth)) g.DrawRectangle(pen, 0, 0, w - 1, h - 1);
            if (ChartAreas.Count == 0) return;
            // Only the first chart area is drawn, and every series goes into it; the library chart
            // draws every area and places each series in its own area.
            var area = ChartAreas[0];
            var all = Series.ToList();
            Color ColorOf(Series s) => s.Color.IsEmpty ? PaletteColors[all.IndexOf(s) % PaletteColors.Length] : s.Color;

            using (var font = new Font(FontFamily.GenericSansSerif, 8f))
            using (var titleFont = new Font(FontFamily.GenericSansSerif, 8f, FontStyle.Bold))
            {
                float lineH = font.GetHeight(g);
                var legend = all.Where(s => s.LegendText != "").ToList();
                float legendW = legend.Count == 0 ? 0 : legend.Max(s => g.MeasureString(s.LegendText, font).Width) + 26;

                // categories: the i-th point of every series; its label is the first series' x value
                int n = all.Count == 0 ? 0 : all.Max(s => s.Points.Count);
                var labels = Enumerable.Range(0, n).Select(i => all.Where(s => i < s.Points.Count).Select(s => s.Points[i].AxisLabel).First()).ToList();
                double Y(Series s, int i) => i < s.Points.Count ? s.Points[i].YValues[0] : 0;

                // value range (stacked columns add up)
                var stacked = all.Where(s => s.ChartType == SeriesChartType.StackedColumn).ToList();
                double min = 0, max = 0;
                for (int i = 0; i < n; i++)
                {
                    foreach (var s in all.Except(stacked)) { min = Math.Min(min, Y(s, i)); max = Math.Max(max, Y(s, i)); }
                    min = Math.Min(min, stacked.Sum(s => Math.Min(0, Y(s, i))));
                    max = Math.Max(max, stacked.Sum(s => Math.Max(0, Y(s, i))));
                }
                bool fixedMax = !double.IsNaN(area.AxisY.Maximum);
                if (fixedMax) max = area.AxisY.Maximum;
                if (max <= min) max = min + 1;
                double step = NiceStep((max - min) / 5);
                min = Math.Floor(min / step) * step;
                if (!fixedMax) max = Math.Ceiling(max / step) * step;
                var ticks = Enumerable.Range(0, (int)Math.Floor((max - min) / step + 1e-9) + 1).Select(k => min + k * step).ToList();
                var tickText = ticks.Select(v => v.ToString("0.##")).ToList();

                // layout
                float left = 6 + (area.AxisY.Title != "" ? lineH + 4 : 0) + tickText.Max(t => g.MeasureString(t, font).Width) + 4;
                float right = w - 8 - legendW, top = lineH / 2 + 6;
                float catW = n == 0 ? 0 : (right - left) / n;
                float labelW = labels.Count == 0 ? 0 : labels.Max(l => g.MeasureString(l, font).Width);
                bool rotate = labelW > catW - 2;
                float labelH = rotate ? labelW : lineH;
                float bottom = h - 6 - (area.AxisX.Title != "" ? lineH + 4 : 0) - labelH - 4;
                var plot = RectangleF.FromLTRB(left, top, right, bottom);
                float PY(double v) => plot.Bottom - (float)((v - min) / (max - min) * plot.Height);

                if (!area.BackColor.IsEmpty) Fill(g, plot, area.BackColor, area.BackSecondaryColor, area.BackGradientStyle);
                var right1 = new StringFormat { Alignment = StringAlignment.Far, LineAlignment = StringAlignment.Center };
                var center = new StringFormat { Alignment = StringAlignment.Center };
                using (var gridPen = MakePen(area.AxisY.MajorGrid.LineColor, 1, area.AxisY.MajorGrid.LineDashStyle))
                    for (int k = 0; k < ticks.Count; k++)
                    {
                        float y = PY(ticks[k]);
                        if (area.AxisY.MajorGrid.Enabled) g.DrawLine(gridPen, plot.Left, y, plot.Right, y);
                        g.DrawString(tickText[k], font, Brushes.Black, new RectangleF(0, y - lineH, plot.Left - 4, 2 * lineH), right1);
                    }
                if (area.AxisX.MajorGrid.Enabled)
                    using (var gridPen = MakePen(area.AxisX.MajorGrid.LineColor, 1, area.AxisX.MajorGrid.LineDashStyle))
                        for (int i = 0; i < n; i++) g.DrawLine(gridPen, plot.Left + (i + 0.5f) * catW, plot.Top, plot.Left + (i + 0.5f) * catW, plot.Bottom);

                // series
                g.SetClip(plot);
                // Only Column, StackedColumn and Line series are drawn; series of any other type
                // still widen the value range above but draw nothing, unlike the library, which
                // renders each chart type in its own style.
                var columns = all.Where(s => s.ChartType == SeriesChartType.Column).ToList();
                int slots = columns.Count + (stacked.Count > 0 ? 1 : 0);
                float barW = slots == 0 ? 0 : catW * 0.8f / slots;
                void Bar(Series s, float x, double from, double to) =>
                    Fill(g, RectangleF.FromLTRB(x, PY(Math.Max(from, to)), x + barW, PY(Math.Min(from, to))), ColorOf(s), s.BackSecondaryColor, s.BackGradientStyle);
                for (int i = 0; i < n; i++)
                {
                    float x = plot.Left + i * catW + catW * 0.1f;
                    foreach (var s in columns) { Bar(s, x, 0, Y(s, i)); x += barW; }
                    double pos = 0, neg = 0;
                    foreach (var s in stacked)
                    {
                        double v = Y(s, i), from = v >= 0 ? pos : neg;
                        Bar(s, x, from, from + v);
                        if (v >= 0) pos += v; else neg += v;
                    }
                }
                foreach (var s in all.Where(s => s.ChartType == SeriesChartType.Line && s.Points.Count > 1))
                    using (var pen = new Pen(ColorOf(s), s.BorderWidth))
                        g.DrawLines(pen, s.Points.Select((p, i) => new PointF(plot.Left + (i + 0.5f) * catW, PY(p.YValues[0]))).ToArray());
                g.ResetClip();

                // axes, labels, titles
                using (var pen = new Pen(area.AxisY.LineColor)) g.DrawLine(pen, plot.Left, plot.Top, plot.Left, plot.Bottom);
                using (var pen = new Pen(area.AxisX.LineColor)) g.DrawLine(pen, plot.Left, plot.Bottom, plot.Right, plot.Bottom);
                for (int i = 0; i < n; i++)
                {
                    float cx = plot.Left + (i + 0.5f) * catW;
                    if (!rotate) g.DrawString(labels[i], font, Brushes.Black, new RectangleF(cx - catW / 2, plot.Bottom + 4, catW, lineH), center);
                    else
                    {
                        var st = g.Save();
                        g.TranslateTransform(cx - lineH / 2, plot.Bottom + 4);
                        g.RotateTransform(90);
                        g.DrawString(labels[i], font, Brushes.Black, 0, -lineH);
                        g.Restore(st);
                    }
                }
                if (area.AxisX.Title != "")
                    g.DrawString(area.AxisX.Title, titleFont, Brushes.Black, new RectangleF(plot.Left, h - 6 - lineH, plot.Width, lineH + 2), center);
                if (area.AxisY.Title != "")
                {
                    var st = g.Save();
                    g.TranslateTransform(6, plot.Bottom);
                    g.RotateTransform(-90);
                    g.DrawString(area.AxisY.Title, titleFont, Brushes.Black, new RectangleF(0, 0, plot.Height, lineH + 2), center);
                    g.Restore(st);
                }

                float ly = top;
                foreach (var s in legend)
                {
                    using (var b = new SolidBrush(ColorOf(s))) g.FillRectangle(b, w - legendW, ly + 2, 14, lineH - 4);
                    g.DrawString(s.LegendText, font, Brushes.Black, w - legendW + 18, ly);
                    ly += lineH + 2;
                }
            }
        }
    }
}
