// Stand-in for this machine: the report-application-server objects (CrystalDecisions.ReportAppServer.*)
// that the report centre reaches through ReportDocument.ReportClientDocument, with only the members
// it calls. A report here has no layout and no database connections of its own, so the lists are
// empty and changes are only held.
using System.Collections;
using System.Collections.Generic;
using CrystalDecisions.ReportAppServer.Controllers;
using CrystalDecisions.ReportAppServer.DataDefModel;
using CrystalDecisions.ReportAppServer.ReportDefModel;

namespace CrystalDecisions.ReportAppServer.ClientDoc
{
    public partial class ISCDReportClientDocument
    {
        public DatabaseController DatabaseController { get; } = new DatabaseController();
        public ReportDefController ReportDefController { get; } = new ReportDefController();
        public SubreportController SubreportController { get; } = new SubreportController();
    }

    public class SubreportClientDocument
    {
        public ReportDefController ReportDefController { get; } = new ReportDefController();
    }
}

namespace CrystalDecisions.ReportAppServer.Controllers
{
    using CrystalDecisions.ReportAppServer.ClientDoc;

    public class DatabaseController
    {
        private readonly ConnectionInfos _connections = new ConnectionInfos();
        /// <summary>
        /// Ignores kind and always returns the same list, which stays empty because nothing here
        /// adds to it, whereas the real controller lists the report's connections.
        /// </summary>
        public ConnectionInfos GetConnectionInfos(object kind) => _connections;
        /// <summary>
        /// Does nothing here, whereas the real controller replaces the report's connection with the
        /// new one.
        /// </summary>
        public void ReplaceConnection(object oldConnection, object newConnection, Fields parameterFields, int options) { }
    }

    public class ReportDefController
    {
        public ReportObjectController ReportObjectController { get; } = new ReportObjectController();
    }

    public class ReportObjectController
    {
        private readonly ReportObjects _objects = new ReportObjects();
        /// <summary>
        /// Always returns the same empty collection, and Modify does nothing, whereas the real
        /// controller lists and changes the report's objects.
        /// </summary>
        public ReportObjects GetAllReportObjects() => _objects;
        public void Modify(object oldObject, object newObject) { }
    }

    public class SubreportController
    {
        /// <summary>
        /// Ignores the name and builds a new document with no objects on each call, whereas the
        /// real controller returns the named subreport's document.
        /// </summary>
        public SubreportClientDocument GetSubreport(string name) => new SubreportClientDocument();
    }
}

namespace CrystalDecisions.ReportAppServer.DataDefModel
{
    public class PropertyBag
    {
        private readonly Dictionary<string, object> _items = new Dictionary<string, object>();
        public object this[string key] { get => _items.TryGetValue(key, out var v) ? v : null; set => _items[key] = value; }
        public void Add(string key, object value) { _items[key] = value; }
        public void Remove(string key) { _items.Remove(key); }
    }

    public interface ISCRConnectionInfo
    {
        void CopyTo(object target, bool deep);
    }

    public class ConnectionInfo : ISCRConnectionInfo
    {
        public PropertyBag Attributes { get; set; } = new PropertyBag();
        public string UserName { get; set; }
        public string Password { get; set; }
        /// <summary>
        /// Ignores deep and gives the target this object's own Attributes bag, so a later change to
        /// either bag shows in both, whereas a real deep copy copies the attributes.
        /// </summary>
        public void CopyTo(object target, bool deep)
        {
            if (target is ConnectionInfo t) { t.Attributes = Attributes; t.UserName = UserName; t.Password = Password; }
        }
    }

    public class ConnectionInfos : IEnumerable
    {
        private readonly List<ConnectionInfo> _items = new List<ConnectionInfo>();
        public int Count => _items.Count;
        public ConnectionInfo this[int index] { get => _items[index]; set => _items[index] = value; }
        public void Add(ConnectionInfo item) { _items.Add(item); }
        public IEnumerator GetEnumerator() => _items.GetEnumerator();
    }
}

namespace CrystalDecisions.ReportAppServer.ReportDefModel
{
    public enum CrReportObjectKindEnum { crReportObjectKindField, crReportObjectKindText, crReportObjectKindSubreport }
    public enum CrFieldValueTypeEnum { crFieldValueTypeCurrencyField, crFieldValueTypeDateField, crFieldValueTypeDateTimeField }
    public enum CrParagraphElementKindEnum { crParagraphElementKindField }
    public enum CrCurrencyPositionFormatEnum { crCurrencyPositionFormatTrailingCurrencyInsideNegative }
    public enum CrCurrencySymbolTypeEnum { crCurrencySymbolTypeFloatingSymbol }
    public enum CrDayFormatEnum { crDayFormatLeadingZeroNumericDay }
    public enum CrYearFormatEnum { crYearFormatLongYear }
    public enum CrMonthFormatEnum { crMonthFormatLeadingZeroNumericMonth }
    public enum CrDateOrderEnum { crDateOrderDayMonthYear }
    public enum CrDateSystemDefaultTypeEnum { crDateSystemDefaultTypeNotUsingDefaults }
    public enum CrDateTimeOrderEnum { crDateTimeOrderDateOnly }

    public class NumericFormat
    {
        public CrCurrencyPositionFormatEnum CurrencyPosition { get; set; }
        public CrCurrencySymbolTypeEnum CurrencySymbolFormat { get; set; }
    }

    public class DateFormat
    {
        public string DateFirstSeparator { get; set; }
        public string DateSecondSeparator { get; set; }
        public CrDayFormatEnum DayFormat { get; set; }
        public CrYearFormatEnum YearFormat { get; set; }
        public CrMonthFormatEnum MonthFormat { get; set; }
        public CrDateOrderEnum DateOrder { get; set; }
        public CrDateSystemDefaultTypeEnum SystemDefaultType { get; set; }
    }

    public class DateTimeFormat
    {
        public CrDateTimeOrderEnum DateTimeOrder { get; set; }
    }

    public class FieldFormat
    {
        public NumericFormat NumericFormat { get; } = new NumericFormat();
        public DateFormat DateFormat { get; } = new DateFormat();
        public DateTimeFormat DateTimeFormat { get; } = new DateTimeFormat();
    }

    public class ReportObject
    {
        public CrReportObjectKindEnum Kind { get; protected set; }
    }

    public class FieldObject : ReportObject
    {
        public FieldObject() { Kind = CrReportObjectKindEnum.crReportObjectKindField; }
        public CrFieldValueTypeEnum FieldValueType { get; set; }
        public FieldFormat FieldFormat { get; } = new FieldFormat();
    }

    public class TextObject : ReportObject
    {
        public TextObject() { Kind = CrReportObjectKindEnum.crReportObjectKindText; }
        public Paragraphs Paragraphs { get; } = new Paragraphs();
    }

    public class SubreportObject : ReportObject
    {
        public SubreportObject() { Kind = CrReportObjectKindEnum.crReportObjectKindSubreport; }
        public string SubreportName { get; set; } = "";
    }

    public class ReportObjects : IEnumerable
    {
        private readonly List<ReportObject> _items = new List<ReportObject>();
        public IEnumerator GetEnumerator() => _items.GetEnumerator();
    }

    public class Paragraph
    {
        public ParagraphElements ParagraphElements { get; } = new ParagraphElements();
    }

    public class Paragraphs : IEnumerable
    {
        private readonly List<Paragraph> _items = new List<Paragraph>();
        public IEnumerator GetEnumerator() => _items.GetEnumerator();
    }

    public class ParagraphElement
    {
        public CrParagraphElementKindEnum Kind { get; protected set; }
    }

    public class ParagraphFieldElement : ParagraphElement
    {
        public ParagraphFieldElement() { Kind = CrParagraphElementKindEnum.crParagraphElementKindField; }
        public FieldFormat FieldFormat { get; } = new FieldFormat();
    }

    public class ParagraphElements : IEnumerable
    {
        private readonly List<ParagraphElement> _items = new List<ParagraphElement>();
        public IEnumerator GetEnumerator() => _items.GetEnumerator();
    }
}
