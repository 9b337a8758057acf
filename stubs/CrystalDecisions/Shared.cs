// Stand-in for this machine: the report engine's CrystalDecisions.Shared types that the report class
// uses (log-on info, page settings, export options). They only hold values.
using System.Collections.Generic;

namespace CrystalDecisions.Shared
{
    public class ConnectionInfo
    {
        public string ServerName { get; set; }
        public string DatabaseName { get; set; }
        public string UserID { get; set; }
        public string Password { get; set; }
    }

    public class TableLogOnInfo
    {
        public ConnectionInfo ConnectionInfo { get; set; } = new ConnectionInfo();
    }

    public class TableLogOnInfos : List<TableLogOnInfo> { }

    public enum ReportObjectKind { FieldObject, TextObject, SubreportObject }

    public enum PaperSize { DefaultPaperSize, PaperLetter, PaperA4 }

    public enum PaperOrientation { DefaultPaperOrientation, Portrait, Landscape }

    public struct PageMargins
    {
        public int bottomMargin;
        public int leftMargin;
        public int rightMargin;
        public int topMargin;
    }

    public enum ExportFormatType { NoFormat, PortableDocFormat, RichText, ExcelRecord, CharacterSeparatedValues, Excel, WordForWindows }

    public enum ExportDestinationType { NoDestination, DiskFile, MicrosoftMail }

    public enum CsvExportSectionsOption { Export, ExportIsolated, DoNotExport }

    public class DiskFileDestinationOptions
    {
        public string DiskFileName { get; set; }
    }

    public class MicrosoftMailDestinationOptions
    {
        public string MailToList { get; set; }
        public string MailCCList { get; set; }
        public string MailSubject { get; set; }
        public string MailMessage { get; set; }
    }

    public class ExportOptions
    {
        public ExportFormatType ExportFormatType { get; set; }
        public ExportDestinationType ExportDestinationType { get; set; }
        public object ExportDestinationOptions { get; set; }
        public object DestinationOptions { get => ExportDestinationOptions; set => ExportDestinationOptions = value; }
        public object FormatOptions { get; set; }

        public static DiskFileDestinationOptions CreateDiskFileDestinationOptions() => new DiskFileDestinationOptions();
        /// <summary>
        /// These format-option factories return null here, whereas the report engine returns a new
        /// options object for the named format.
        /// </summary>
        public static object CreatePdfFormatOptions() => null;
        public static object CreateExcelFormatOptions() => null;
        public static object CreatePdfRtfWordFormatOptions() => null;
    }
}
