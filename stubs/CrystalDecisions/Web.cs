// Stand-in for this machine: the report engine's web viewer (CrystalDecisions.Web), with only the
// members the report centre calls. It shows its report source as the plain text document the
// ReportDocument stand-in exports; the toolbar settings are only held.
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using CrystalDecisions.CrystalReports.Engine;
using CrystalDecisions.Shared;

namespace CrystalDecisions.Web
{
    public enum ToolPanelViewType { None, GroupTree, ParameterPanel }

    public class ViewerEventArgs : EventArgs { }

    public class NavigateEventArgs : ViewerEventArgs { }

    public delegate void NavigateEventHandler(object source, NavigateEventArgs e);

    public delegate void RefreshEventHandler(object source, ViewerEventArgs e);

    public class CrystalReportViewer : WebControl
    {
        public object ReportSource { get; set; }
        public bool DisplayToolbar { get; set; }
        public bool DisplayStatusbar { get; set; }
        public bool HasPrintButton { get; set; }
        public bool HasExportButton { get; set; }
        public bool HasDrillUpButton { get; set; }
        public bool HasDrilldownTabs { get; set; }
        public bool HasRefreshButton { get; set; }
        public bool HasSearchButton { get; set; }
        public bool HasGotoPageButton { get; set; }
        public bool HasPageNavigationButtons { get; set; }
        public bool HasZoomFactorList { get; set; }
        public bool EnableDrillDown { get; set; }
        public ToolPanelViewType ToolPanelView { get; set; }

        public event NavigateEventHandler Navigate;
        public event RefreshEventHandler ReportRefresh;

        public void Zoom(int zoomFactor) { }

        protected override void RenderContents(HtmlTextWriter writer)
        {
            if (ReportSource is ReportDocument doc)
                writer.Write("<pre>" + HttpUtility.HtmlEncode(doc.Render(ExportFormatType.PortableDocFormat)) + "</pre>");
        }
    }
}
