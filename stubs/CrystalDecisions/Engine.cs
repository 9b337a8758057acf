// Stand-in for this machine: the report engine's ReportDocument and the objects reached from it, with
// only the members the report class calls. A loaded report has no layout here: it keeps the data set
// given to SetDataSource, the formula texts and selection formulas set on it, and exports the data as
// plain text (comma-separated for ExcelRecord / CharacterSeparatedValues). A report given no data set
// (an invoice template) reads the tables its template file names, one a line, through the log-on info
// the code applies to them, keeping the rows that its selection formula's {table.field} = 'value'
// terms name, joined by AND or OR as the formula joins them. SaveAs writes what a report keeps (its
// rows with saveDataWithReport) as XML, and Load reads such a file back.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using CrystalDecisions.Shared;

namespace CrystalDecisions.CrystalReports.Engine
{
    public class ReportDocument : IDisposable
    {
        private DataSet _data = new DataSet();

        public string FileName { get; private set; } = "";
        public string FilePath => FileName;
        /// <summary>The report itself: a loaded report is its own source here.</summary>
        public object ReportSource => this;
        public string RecordSelectionFormula { get => DataDefinition.RecordSelectionFormula; set => DataDefinition.RecordSelectionFormula = value; }
        public Database Database { get; } = new Database();
        public DataDefinition DataDefinition { get; } = new DataDefinition();
        public ReportDefinition ReportDefinition { get; } = new ReportDefinition();
        public PrintOptions PrintOptions { get; } = new PrintOptions();
        public ExportOptions ExportOptions { get; } = new ExportOptions();
        public ReportAppServer.ClientDoc.ISCDReportClientDocument ReportClientDocument { get; } = new ReportAppServer.ClientDoc.ISCDReportClientDocument();

        /// <summary>
        /// Remembers the report file (the caller has checked that it exists) and the tables it names; a
        /// report that SaveAs wrote comes back with what it kept.
        /// </summary>
        public void Load(string filename)
        {
            FileName = filename ?? "";
            if (File.ReadAllText(FileName).StartsWith("<"))
            {
                var saved = new DataSet();
                saved.ReadXml(FileName, XmlReadMode.ReadSchema);
                foreach (string key in saved.ExtendedProperties.Keys)
                    if (key.StartsWith("Formula.")) DataDefinition.FormulaFields[key.Substring(8)].Text = (string)saved.ExtendedProperties[key];
                RecordSelectionFormula = (string)saved.ExtendedProperties["RecordSelectionFormula"] ?? "";
                SetDataSource(saved);
                return;
            }
            Database.Tables.Reset(File.ReadAllLines(FileName).Select(l => l.Trim()).Where(l => Regex.IsMatch(l, @"^\w+$")).Select(l => new Table(l)));
        }

        /// <summary>Writes the report's selection formula, formula texts and data set (its rows only with saveDataWithReport) as XML that Load reads back.</summary>
        public void SaveAs(string filename, bool saveDataWithReport)
        {
            var saved = saveDataWithReport ? _data.Copy() : _data.Clone();
            saved.ExtendedProperties["RecordSelectionFormula"] = RecordSelectionFormula;
            foreach (FormulaFieldDefinition f in DataDefinition.FormulaFields) saved.ExtendedProperties["Formula." + f.Name] = f.Text;
            saved.WriteXml(filename, XmlWriteMode.WriteSchema);
        }

        /// <summary>Takes a DataSet, DataTable or DataView; its tables become the report's tables.</summary>
        public void SetDataSource(object dataSet)
        {
            if (dataSet is DataSet ds) _data = ds;
            else if (dataSet is DataTable dt) { _data = new DataSet(); _data.Tables.Add(dt.Copy()); }
            else if (dataSet is DataView dv) { _data = new DataSet(); _data.Tables.Add(dv.ToTable()); }
            else throw new ArgumentException("Unsupported data source type.", nameof(dataSet));
            Database.Tables.Reset(_data.Tables.Cast<DataTable>().Select(t => new Table(t.TableName)));
        }

        public void ExportToDisk(ExportFormatType formatType, string fileName)
        {
            File.WriteAllText(fileName, Render(formatType), Encoding.UTF8);
        }

        /// <summary>Exports with ExportOptions. Mail is not available here and throws.</summary>
        public void Export() => Export(ExportOptions);

        public void Export(ExportOptions options)
        {
            if (options.ExportDestinationType == ExportDestinationType.DiskFile && options.ExportDestinationOptions is DiskFileDestinationOptions disk)
            {
                ExportToDisk(options.ExportFormatType, disk.DiskFileName);
                return;
            }
            throw new NotSupportedException("This report engine stand-in exports to disk files only.");
        }

        internal string Render(ExportFormatType formatType)
        {
            var sb = new StringBuilder();
            bool csv = formatType == ExportFormatType.ExcelRecord || formatType == ExportFormatType.CharacterSeparatedValues;
            string sep = csv ? "," : "\t";
            if (!csv)
            {
                sb.AppendLine(Path.GetFileNameWithoutExtension(FileName));
                foreach (FormulaFieldDefinition f in DataDefinition.FormulaFields) sb.AppendLine(f.Name + ": " + f.Text);
                if (DataDefinition.RecordSelectionFormula != "") sb.AppendLine("Selection: " + DataDefinition.RecordSelectionFormula);
                sb.AppendLine();
            }
            foreach (DataTable t in (_data.Tables.Count > 0 ? _data : ReadTables()).Tables)
            {
                sb.AppendLine(string.Join(sep, t.Columns.Cast<DataColumn>().Select(c => Cell(c.ColumnName, csv))));
                foreach (DataRow r in t.Rows) sb.AppendLine(string.Join(sep, r.ItemArray.Select(v => Cell(Convert.ToString(v), csv))));
                if (csv) break;
                sb.AppendLine();
            }
            return sb.ToString();
        }

        /// <summary>The template's tables as the log-on info reaches them, with the selection formula's rows.</summary>
        private DataSet ReadTables()
        {
            var ds = new DataSet();
            foreach (Table t in Database.Tables)
            {
                var ci = t.LogOnInfo.ConnectionInfo;
                if (string.IsNullOrEmpty(ci.ServerName)) continue;
                var cmd = new SqlCommand();
                var where = new List<string>();
                // each term joined to the one before as the formula joins it (AND unless OR)
                foreach (Match m in Regex.Matches(DataDefinition.RecordSelectionFormula ?? "", @"(?:\b(AND|OR)\b[\s(]*)?\{(\w+)\.(\w+)\}\s*=\s*(['""])(.*?)\4", RegexOptions.IgnoreCase))
                {
                    if (!string.Equals(m.Groups[2].Value, t.Name, StringComparison.OrdinalIgnoreCase)) continue;
                    cmd.Parameters.AddWithValue("@p" + where.Count, m.Groups[5].Value);
                    where.Add((where.Count == 0 ? "" : m.Groups[1].Value.ToUpper() == "OR" ? " OR " : " AND ") + "[" + m.Groups[3].Value + "] = @p" + where.Count);
                }
                cmd.CommandText = "SELECT * FROM [" + t.Name + "]" + (where.Count > 0 ? " WHERE " + string.Concat(where) : "");
                var cs = new SqlConnectionStringBuilder { DataSource = ci.ServerName, InitialCatalog = ci.DatabaseName ?? "", UserID = ci.UserID ?? "", Password = ci.Password ?? "" };
                using (var cn = new SqlConnection(cs.ConnectionString))
                {
                    cmd.Connection = cn;
                    var dt = new DataTable(t.Name);
                    new SqlDataAdapter(cmd).Fill(dt);
                    ds.Tables.Add(dt);
                }
            }
            return ds;
        }

        private static string Cell(string s, bool csv)
        {
            s = s ?? "";
            if (!csv) return s.Replace("\t", " ").Replace("\r", " ").Replace("\n", " ");
            return s.IndexOfAny(new[] { ',', '"', '\r', '\n' }) >= 0 ? "\"" + s.Replace("\"", "\"\"") + "\"" : s;
        }

        /// <summary>Nothing to check: the data comes from SetDataSource.</summary>
        public void VerifyDatabase() { }

        public void Close() { }
        public void Dispose() { }
    }

    public class Database
    {
        public Tables Tables { get; } = new Tables();
    }

    public class Table
    {
        public Table(string name) { Name = name; }
        public string Name { get; }
        public TableLogOnInfo LogOnInfo { get; private set; } = new TableLogOnInfo();
        public void ApplyLogOnInfo(TableLogOnInfo logonInfo) { LogOnInfo = logonInfo; }
    }

    public class Tables : IEnumerable
    {
        private readonly List<Table> _items = new List<Table>();
        internal void Reset(IEnumerable<Table> items) { _items.Clear(); _items.AddRange(items); }
        public int Count => _items.Count;
        public Table this[int index] => _items[index];
        public IEnumerator GetEnumerator() => _items.GetEnumerator();
    }

    public class DataDefinition
    {
        public string RecordSelectionFormula { get; set; } = "";
        public string GroupSelectionFormula { get; set; } = "";
        public FormulaFieldDefinitions FormulaFields { get; } = new FormulaFieldDefinitions();
    }

    public class FieldDefinition
    {
        public string Name { get; internal set; } = "";
    }

    public class FormulaFieldDefinition : FieldDefinition
    {
        public string Text { get; set; } = "";
    }

    public class FieldDefinitions : IEnumerable
    {
        protected readonly List<FieldDefinition> Items = new List<FieldDefinition>();
        public int Count => Items.Count;
        public IEnumerator GetEnumerator() => Items.GetEnumerator();
    }

    /// <summary>
    /// Without a report layout no formula is known in advance: a formula named here is created the
    /// first time it is asked for.
    /// </summary>
    public class FormulaFieldDefinitions : FieldDefinitions
    {
        public FormulaFieldDefinition this[int index] => (FormulaFieldDefinition)Items[index];

        public FormulaFieldDefinition this[string fieldName]
        {
            get
            {
                var f = Items.Cast<FormulaFieldDefinition>().FirstOrDefault(x => string.Equals(x.Name, fieldName, StringComparison.OrdinalIgnoreCase));
                if (f == null) { f = new FormulaFieldDefinition { Name = fieldName }; Items.Add(f); }
                return f;
            }
        }
    }

    public class ReportDefinition
    {
        public Sections Sections { get; } = new Sections();
    }

    public class Sections : IEnumerable
    {
        private readonly List<Section> _items = new List<Section>();
        public int Count => _items.Count;
        public Section this[int index] => _items[index];
        public IEnumerator GetEnumerator() => _items.GetEnumerator();
    }

    public class Section
    {
        public ReportObjects ReportObjects { get; } = new ReportObjects();
    }

    public class ReportObjects : IEnumerable
    {
        private readonly List<ReportObject> _items = new List<ReportObject>();
        public int Count => _items.Count;
        public ReportObject this[int index] => _items[index];
        public IEnumerator GetEnumerator() => _items.GetEnumerator();
    }

    public class ReportObject
    {
        public ReportObjectKind Kind { get; protected set; }
        public string Name { get; set; } = "";
    }

    public class SubreportObject : ReportObject
    {
        public SubreportObject() { Kind = ReportObjectKind.SubreportObject; }
        public string SubreportName { get; set; } = "";
        public ReportDocument OpenSubreport(string subreportName) => new ReportDocument();
    }

    public class PrintOptions
    {
        public PaperSize PaperSize { get; set; } = PaperSize.PaperLetter;
        public PaperOrientation PaperOrientation { get; set; } = PaperOrientation.Portrait;
        public PageMargins PageMargins { get; private set; } = new PageMargins { bottomMargin = 360, leftMargin = 360, rightMargin = 360, topMargin = 360 };
        public void ApplyPageMargins(PageMargins margins) { PageMargins = margins; }
    }
}

namespace CrystalDecisions.ReportAppServer.ClientDoc
{
    using CrystalDecisions.ReportAppServer.DataDefModel;

    /// <summary>The report's client document: here a report declares no parameter fields.</summary>
    public partial class ISCDReportClientDocument
    {
        public DataDefController DataDefController { get; } = new DataDefController();
    }

    public class DataDefController
    {
        public DataDefModel.DataDefinition DataDefinition { get; } = new DataDefModel.DataDefinition();
    }
}

namespace CrystalDecisions.ReportAppServer.DataDefModel
{
    public class DataDefinition
    {
        public Fields ParameterFields { get; } = new Fields();
        public Fields ResultFields { get; } = new Fields();
    }

    public class Field
    {
        public string Name { get; set; } = "";
        public string Description { get; set; } = "";
        public int Usage { get; set; }
    }

    public class Fields : System.Collections.IEnumerable
    {
        private readonly System.Collections.Generic.List<Field> _items = new System.Collections.Generic.List<Field>();
        public int Count => _items.Count;
        public Field this[int index] => _items[index];
        public int FindIndexOf(object field) => _items.IndexOf(field as Field);
        public System.Collections.IEnumerator GetEnumerator() => _items.GetEnumerator();
    }
}
