// Stands in for the DevExpress WinForms rich-text editor, its document API and ribbon items, built on the WinForms RichTextBox.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using DevExpress.XtraBars;
using DevExpress.XtraBars.Ribbon;
using DevExpress.XtraRichEdit.API.Native;

namespace DevExpress.XtraRichEdit
{
    public enum DocumentFormat { Undefined, PlainText, Rtf, Html, OpenXml, Doc, OpenDocument }
    public enum DocumentLayoutUnit { Document, Twip, Pixel, Point }
    public enum RichEditViewType { Simple, Draft, PrintLayout }

    public class Argument { public Argument(string v) { Value = v; } public string Value { get; } public override string ToString() => Value; }
    public class ArgumentCollection : IEnumerable<Argument>
    {
        readonly List<Argument> list;
        internal ArgumentCollection(IEnumerable<string> values) { list = values.Select(v => new Argument(v)).ToList(); }
        public int Count => list.Count;
        public Argument this[int i] => list[i];
        public IEnumerator<Argument> GetEnumerator() => list.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => list.GetEnumerator();
    }
    public class CalculateDocumentVariableEventArgs : EventArgs
    {
        public CalculateDocumentVariableEventArgs(string name, IEnumerable<string> args) { VariableName = name; Arguments = new ArgumentCollection(args); }
        public string VariableName { get; }
        public ArgumentCollection Arguments { get; }
        public object Value { get; set; }
        public bool Handled { get; set; }
        public bool PreserveInsertedContentFormatting { get; set; }
        public bool KeepLastParagraph { get; set; }
        public bool FieldLocked { get; set; }
    }
    public class RichEditInvalidFormatExceptionEventArgs : EventArgs
    {
        public RichEditInvalidFormatExceptionEventArgs(Exception e) { Exception = e; }
        public Exception Exception { get; }
    }
    public class RichEditUnhandledExceptionEventArgs : EventArgs
    {
        public RichEditUnhandledExceptionEventArgs(Exception e) { Exception = e; }
        public Exception Exception { get; }
        public bool Handled { get; set; }
    }
    public delegate void CalculateDocumentVariableEventHandler(object sender, CalculateDocumentVariableEventArgs e);
    public delegate void RichEditInvalidFormatExceptionEventHandler(object sender, RichEditInvalidFormatExceptionEventArgs e);
    public delegate void RichEditUnhandledExceptionEventHandler(object sender, RichEditUnhandledExceptionEventArgs e);

    public class RichEditMailMergeOptions
    {
        object source; int record; bool view;
        internal event EventHandler Changed;
        public object DataSource { get => source; set { source = value; Changed?.Invoke(this, EventArgs.Empty); } }
        public string DataMember { get; set; } = "";
        public int ActiveRecord { get => record; set { record = value; Changed?.Invoke(this, EventArgs.Empty); } }
        public bool ViewMergedData { get => view; set { view = value; Changed?.Invoke(this, EventArgs.Empty); } }
        public int RecordCount => MergeData.Rows(source, DataMember).Count;
    }
    public class DocumentSaveOptions
    {
        public string CurrentFileName { get; set; } = "";
        public string DefaultFileName { get; set; } = "";
        public DocumentFormat CurrentFormat { get; set; } = DocumentFormat.Rtf;
        public DocumentFormat DefaultFormat { get; set; } = DocumentFormat.Rtf;
    }
    public class RichEditControlOptions
    {
        public RichEditMailMergeOptions MailMerge { get; } = new RichEditMailMergeOptions();
        public DocumentSaveOptions DocumentSaveOptions { get; } = new DocumentSaveOptions();
    }

    // Reads the records of a merge data source as name/value lookups.
    internal static class MergeData
    {
        internal static IList Rows(object source, string member) => Data.ListHelper.GetList(source, member) ?? new object[0];
        internal static string Value(object row, string field)
        {
            if (row == null) return "";
            var p = TypeDescriptor.GetProperties(row).Find(field, true);
            var v = p?.GetValue(row);
            return v == null || v is DBNull ? "" : Convert.ToString(v);
        }
    }

    // The rich-text editor: loads and saves RTF, runs a few ribbon commands and shows merged data.
    public class RichEditControl : RichTextBox
    {
        readonly RichEditControlOptions options = new RichEditControlOptions();
        string templateRtf;
        public RichEditControl()
        {
            Document = new Document(this);
            options.MailMerge.Changed += (s, e) => ShowMerged();
        }
        public RichEditControlOptions Options => options;
        public Document Document { get; }
        public RichEditViewType ActiveViewType { get; set; }
        public DocumentLayoutUnit LayoutUnit { get; set; }
        public object MenuManager { get; set; }
        public string RtfText { get => Rtf; set { try { Rtf = value ?? ""; } catch (ArgumentException) { Text = value ?? ""; } } }
        // The text as HTML: a paragraph per line, bold, italic and underlined runs kept.
        public string HtmlText
        {
            get
            {
                var sb = new System.Text.StringBuilder("<html><body><p>");
                FontStyle cur = FontStyle.Regular;
                int keep = SelectionStart, keepLen = SelectionLength;
                var text = Text;
                for (int i = 0; i < text.Length; i++)
                {
                    Select(i, 1);
                    var st = (SelectionFont?.Style ?? FontStyle.Regular) & (FontStyle.Bold | FontStyle.Italic | FontStyle.Underline);
                    if (st != cur) { sb.Append(Tags(cur, true)).Append(Tags(st, false)); cur = st; }
                    char c = text[i];
                    sb.Append(c == '\n' ? "</p><p>" : c == '\f' ? "" : System.Net.WebUtility.HtmlEncode(c.ToString()));
                }
                Select(keep, keepLen);
                return sb.Append(Tags(cur, true)).Append("</p></body></html>").ToString();
            }
            set => Text = System.Net.WebUtility.HtmlDecode(Regex.Replace(Regex.Replace(value ?? "", "</p>|<br\\s*/?>", "\n", RegexOptions.IgnoreCase), "<[^>]+>", ""));
        }
        static string Tags(FontStyle s, bool close)
        {
            var t = new[] { (FontStyle.Bold, "b"), (FontStyle.Italic, "i"), (FontStyle.Underline, "u") }.Where(x => (s & x.Item1) != 0).Select(x => close ? "</" + x.Item2 + ">" : "<" + x.Item2 + ">");
            return string.Concat(close ? t.Reverse() : t);
        }
        public event CalculateDocumentVariableEventHandler CalculateDocumentVariable;
        public event EventHandler DocumentLoaded;
        public event RichEditInvalidFormatExceptionEventHandler InvalidFormatException;
        public event RichEditUnhandledExceptionEventHandler UnhandledException;
        public event EventHandler EmptyDocumentCreated;

        internal string OnCalculateVariable(string name, IEnumerable<string> args)
        {
            var a = new CalculateDocumentVariableEventArgs(name, args);
            CalculateDocumentVariable?.Invoke(this, a);
            return a.Handled ? Convert.ToString(a.Value) : null;
        }

        void ShowMerged()
        {
            var mm = options.MailMerge;
            if (!mm.ViewMergedData || mm.DataSource == null) { if (templateRtf != null) { var t = templateRtf; templateRtf = null; RtfText = t; } return; }
            var rows = MergeData.Rows(mm.DataSource, mm.DataMember);
            if (rows.Count == 0) return;
            if (templateRtf == null) templateRtf = Rtf;
            var row = rows[Math.Max(0, Math.Min(mm.ActiveRecord, rows.Count - 1))];
            RtfText = Document.MergeRecord(templateRtf, row);
        }

        public void CreateNewDocument() => CreateNewDocument(false);
        public bool CreateNewDocument(bool raiseInvalidOperation)
        {
            templateRtf = null; Clear();
            options.DocumentSaveOptions.CurrentFileName = "";
            EmptyDocumentCreated?.Invoke(this, EventArgs.Empty);
            return true;
        }
        public bool LoadDocument()
        {
            using (var d = new OpenFileDialog { Filter = "Rich Text (*.rtf)|*.rtf|Word (*.docx)|*.docx|All files|*.*" })
                return d.ShowDialog(FindForm()) == DialogResult.OK && LoadDocument(d.FileName);
        }
        public bool LoadDocument(string path) => LoadDocument(path, DocumentFormat.Undefined);
        public bool LoadDocument(string path, DocumentFormat format)
        {
            try
            {
                templateRtf = null;
                var text = File.ReadAllText(path);
                if (text.TrimStart().StartsWith("{\\rtf")) RtfText = text; else Text = text;
                options.DocumentSaveOptions.CurrentFileName = path;
                Modified = false;
                DocumentLoaded?.Invoke(this, EventArgs.Empty);
                return true;
            }
            catch (Exception ex) when (ex is IOException || ex is UnauthorizedAccessException || ex is ArgumentException)
            {
                if (InvalidFormatException != null) InvalidFormatException(this, new RichEditInvalidFormatExceptionEventArgs(ex));
                else if (UnhandledException != null) UnhandledException(this, new RichEditUnhandledExceptionEventArgs(ex));
                else throw;
                return false;
            }
        }
        public void SaveDocument()
        {
            var f = options.DocumentSaveOptions.CurrentFileName;
            if (string.IsNullOrEmpty(f)) SaveDocumentAs(); else SaveDocument(f, DocumentFormat.Rtf);
        }
        public void SaveDocument(string path, DocumentFormat format)
        {
            File.WriteAllText(path, format == DocumentFormat.PlainText ? Text : Rtf);
            options.DocumentSaveOptions.CurrentFileName = path;
            Modified = false;
        }
        public bool SaveDocumentAs()
        {
            using (var d = new SaveFileDialog { Filter = "Rich Text (*.rtf)|*.rtf|All files|*.*", FileName = options.DocumentSaveOptions.DefaultFileName })
            {
                if (d.ShowDialog(FindForm()) != DialogResult.OK) return false;
                SaveDocument(d.FileName, DocumentFormat.Rtf);
                return true;
            }
        }

        PrintDocument MakePrintDocument()
        {
            var doc = new PrintDocument();
            var lines = Text.Split('\n'); int at = 0;
            doc.BeginPrint += (s, e) => at = 0;
            doc.PrintPage += (s, e) =>
            {
                float y = e.MarginBounds.Top, h = Font.GetHeight(e.Graphics);
                for (; at < lines.Length && y + h <= e.MarginBounds.Bottom; at++, y += h)
                {
                    if (lines[at].Contains('\f')) { at++; break; }
                    e.Graphics.DrawString(lines[at].TrimEnd('\r'), Font, Brushes.Black, e.MarginBounds.Left, y);
                }
                e.HasMorePages = at < lines.Length;
            };
            return doc;
        }
        public void Print() { using (var d = MakePrintDocument()) d.Print(); }
        public void ShowPrintDialog() { using (var d = MakePrintDocument()) using (var p = new PrintDialog { Document = d }) if (p.ShowDialog(FindForm()) == DialogResult.OK) d.Print(); }
        public void ShowPrintPreview() { using (var d = MakePrintDocument()) using (var p = new PrintPreviewDialog { Document = d }) p.ShowDialog(FindForm()); }

        // Runs the command a rich-text ribbon item stands for.
        internal void Execute(BarItem item)
        {
            var n = item.GetType().Name;
            switch (n)
            {
                case "UndoItem": Undo(); break;
                case "RedoItem": Redo(); break;
                case "CutItem": Cut(); break;
                case "CopyItem": Copy(); break;
                case "PasteItem": Paste(); break;
                case "FileNewItem": CreateNewDocument(); break;
                case "FileOpenItem": LoadDocument(); break;
                case "PrintItem": ShowPrintDialog(); break;
                case "QuickPrintItem": Print(); break;
                case "PrintPreviewItem": ShowPrintPreview(); break;
                case "ToggleFontBoldItem": ToggleStyle(FontStyle.Bold); break;
                case "ToggleFontItalicItem": ToggleStyle(FontStyle.Italic); break;
                case "ToggleFontUnderlineItem": ToggleStyle(FontStyle.Underline); break;
                case "ToggleFontStrikeoutItem": ToggleStyle(FontStyle.Strikeout); break;
                case "ToggleParagraphAlignmentLeftItem": SelectionAlignment = HorizontalAlignment.Left; break;
                case "ToggleParagraphAlignmentCenterItem": SelectionAlignment = HorizontalAlignment.Center; break;
                case "ToggleParagraphAlignmentRightItem": SelectionAlignment = HorizontalAlignment.Right; break;
                case "ToggleBulletedListItem": SelectionBullet = !SelectionBullet; break;
                case "IncreaseIndentItem": SelectionIndent += 20; break;
                case "DecreaseIndentItem": SelectionIndent = Math.Max(0, SelectionIndent - 20); break;
                case "ZoomInItem": ZoomFactor = Math.Min(5f, ZoomFactor * 1.2f); break;
                case "ZoomOutItem": ZoomFactor = Math.Max(0.2f, ZoomFactor / 1.2f); break;
                case "InsertPageBreakItem": SelectedText = "\f"; break;
                case "ToggleViewMergedDataItem": options.MailMerge.ViewMergedData = ((BarCheckItem)item).Checked; break;
            }
        }
        void ToggleStyle(FontStyle s) { var f = SelectionFont ?? Font; SelectionFont = new Font(f, f.Style ^ s); }
    }

    // A rich-text document without a window, for merging sub-reports.
    public class RichEditDocumentServer : IDisposable
    {
        readonly RichEditControl box = new RichEditControl();
        public RichEditDocumentServer() { box.CalculateDocumentVariable += (s, e) => CalculateDocumentVariable?.Invoke(this, e); }
        public Document Document => box.Document;
        public string RtfText { get => box.RtfText; set => box.RtfText = value; }
        public string Text { get => box.Text; set => box.Text = value; }
        public RichEditControlOptions Options => box.Options;
        public event CalculateDocumentVariableEventHandler CalculateDocumentVariable;
        public bool LoadDocument(string path) => box.LoadDocument(path);
        public bool LoadDocument(string path, DocumentFormat f) => box.LoadDocument(path, f);
        public void SaveDocument(string path, DocumentFormat f) => box.SaveDocument(path, f);
        public void CreateNewDocument() => box.CreateNewDocument();
        public MailMergeOptions CreateMailMergeOptions() => box.Document.CreateMailMergeOptions();
        public void Dispose() => box.Dispose();
    }
}

namespace DevExpress.XtraRichEdit.API.Native
{
    public enum MergeMode { NewParagraph, NewSection, JoinTables }

    public class MailMergeOptions
    {
        public object DataSource { get; set; }
        public string DataMember { get; set; } = "";
        public int FirstRecordIndex { get; set; }
        public int LastRecordIndex { get; set; } = -1;
        public MergeMode MergeMode { get; set; } = MergeMode.NewSection;
    }
    public class DocumentPosition { public DocumentPosition(int p) { ToInt = p; } public int ToInt { get; } public override string ToString() => ToInt.ToString(); }
    public class Field
    {
        internal Field(string code, int start) { Code = code; Start = start; }
        public string Code { get; }
        public int Start { get; }
        public void Update() { }
    }
    public class FieldCollection : IEnumerable<Field>
    {
        readonly Document doc;
        readonly List<Field> list = new List<Field>();
        internal FieldCollection(Document d) { doc = d; }
        // Inserts the field's result at the position (DATE and CREATEDATE give today's date in the field's format).
        public Field Create(DocumentPosition pos, string code)
        {
            var f = new Field(code, pos.ToInt);
            list.Add(f);
            doc.InsertText(pos.ToInt, Document.FieldResult(code));
            return f;
        }
        public int Count => list.Count;
        public Field this[int i] => list[i];
        public void Update() { }
        public IEnumerator<Field> GetEnumerator() => list.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => list.GetEnumerator();
    }
    public class Paragraph { public bool PageBreakBefore { get; set; } public int Index { get; internal set; } }
    public class ParagraphCollection : IEnumerable<Paragraph>
    {
        readonly RichTextBox box;
        readonly Dictionary<int, Paragraph> made = new Dictionary<int, Paragraph>();
        internal ParagraphCollection(RichTextBox b) { box = b; }
        public int Count => Math.Max(1, box.Lines.Length);
        public Paragraph this[int i] { get { if (!made.TryGetValue(i, out var p)) made[i] = p = new Paragraph { Index = i }; return p; } }
        public IEnumerator<Paragraph> GetEnumerator() { for (int i = 0; i < Count; i++) yield return this[i]; }
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }
    public class Section { }

    // The document of a rich-text editor.
    public class Document
    {
        readonly RichEditControl box;
        internal Document(RichEditControl b) { box = b; Fields = new FieldCollection(this); Paragraphs = new ParagraphCollection(b); }
        public FieldCollection Fields { get; }
        public ParagraphCollection Paragraphs { get; }
        public int Length => box.TextLength;
        public DocumentPosition CaretPosition => new DocumentPosition(box.SelectionStart);
        public string RtfText { get => box.RtfText; set => box.RtfText = value; }
        public string Text { get => box.Text; set => box.Text = value; }
        public Section AppendSection() { box.AppendText("\f"); return new Section(); }
        public void AppendText(string text) => box.AppendText(text);
        public void AppendRtfText(string rtf) { box.Select(box.TextLength, 0); box.SelectedRtf = rtf; }
        public void InsertText(int pos, string text) { box.Select(Math.Min(pos, box.TextLength), 0); box.SelectedText = text; }
        public MailMergeOptions CreateMailMergeOptions() => new MailMergeOptions();
        public void MailMerge(Document target) => MailMerge(new MailMergeOptions { DataSource = box.Options.MailMerge.DataSource, DataMember = box.Options.MailMerge.DataMember }, target);

        // One copy of this document per record into the target, merge fields and document variables filled in.
        public void MailMerge(MailMergeOptions o, Document target)
        {
            var rows = XtraRichEdit.MergeData.Rows(o.DataSource ?? box.Options.MailMerge.DataSource, o.DataMember);
            int last = o.LastRecordIndex < 0 ? rows.Count - 1 : Math.Min(o.LastRecordIndex, rows.Count - 1);
            var template = box.Rtf;
            target.box.Clear();
            for (int i = Math.Max(0, o.FirstRecordIndex); i <= last; i++)
            {
                if (target.box.TextLength > 0) target.box.AppendText(o.MergeMode == MergeMode.NewSection ? "\f" : "\n");
                target.AppendRtfText(MergeRecord(template, rows[i], target.box));
            }
        }

        static readonly Regex FieldRx = new Regex(@"\{\\field\{\\\*\\fldinst\s*\{?([^{}]*)\}?\}\s*\{\\fldrslt\s*\{?([^{}]*)\}?\}\}|«([^»]+)»|\\'ab([^\\{}]+)\\'bb", RegexOptions.Compiled);
        internal string MergeRecord(string rtf, object row, RichEditControl raiser = null)
        {
            return FieldRx.Replace(rtf, m =>
            {
                string code = m.Groups[1].Success ? m.Groups[1].Value.Trim() : "MERGEFIELD " + (m.Groups[3].Success ? m.Groups[3].Value : m.Groups[4].Value);
                var parts = Regex.Matches(code, "\"[^\"]*\"|\\S+").Cast<Match>().Select(x => x.Value.Trim('"')).ToList();
                string kind = parts.Count > 0 ? parts[0].ToUpperInvariant() : "", value;
                if (kind == "MERGEFIELD" && parts.Count > 1) value = XtraRichEdit.MergeData.Value(row, parts[1]);
                else if (kind == "DOCVARIABLE" && parts.Count > 1) value = (raiser ?? box).OnCalculateVariable(parts[1], parts.Skip(2)) ?? box.OnCalculateVariable(parts[1], parts.Skip(2)) ?? "";
                else if (kind == "DATE" || kind == "CREATEDATE") value = FieldResult(code);
                else return m.Value;
                return Escape(value);
            });
        }
        static string Escape(string s) => s.Replace("\\", "\\\\").Replace("{", "\\{").Replace("}", "\\}").Replace("\r\n", "\\par ").Replace("\n", "\\par ");
        internal static string FieldResult(string code)
        {
            var m = Regex.Match(code, "\\\\@\\s*\"([^\"]*)\"");
            var kind = code.Trim().Split(' ')[0].ToUpperInvariant();
            return kind == "DATE" || kind == "CREATEDATE" ? DateTime.Now.ToString(m.Success ? m.Groups[1].Value : "d") : "";
        }
    }
}

namespace DevExpress.XtraRichEdit.UI
{
    static class RichEditNames
    {
        internal static string Caption(Type t)
        {
            var n = t.Name.EndsWith("Item") ? t.Name.Substring(0, t.Name.Length - 4) : t.Name;
            foreach (var p in new[] { "RibbonPageGroup", "RibbonPageCategory", "RibbonPage" }) if (n.EndsWith(p)) n = n.Substring(0, n.Length - p.Length);
            return Regex.Replace(n, "(?<=[a-z])(?=[A-Z])", " ");
        }
    }
    public interface IRichEditItem { RichEditControl RichEditControl { get; set; } }
    public class RichEditButtonItem : BarButtonItem, IRichEditItem
    {
        public RichEditButtonItem() { Caption = RichEditNames.Caption(GetType()); }
        public RichEditControl RichEditControl { get; set; }
        protected internal override void OnClick(BarItemLink link) { base.OnClick(link); if (Enabled) RichEditControl?.Execute(this); }
    }
    public class RichEditCheckItem : BarCheckItem, IRichEditItem
    {
        public RichEditCheckItem() { Caption = RichEditNames.Caption(GetType()); }
        public RichEditControl RichEditControl { get; set; }
        protected internal override void OnClick(BarItemLink link) { base.OnClick(link); if (Enabled) RichEditControl?.Execute(this); }
    }
    public class RichEditSubItem : BarSubItem, IRichEditItem
    {
        public RichEditSubItem() { Caption = RichEditNames.Caption(GetType()); }
        public RichEditControl RichEditControl { get; set; }
    }
    public class RichEditEditItem : BarEditItem, IRichEditItem
    {
        public RichEditEditItem() { Caption = RichEditNames.Caption(GetType()); }
        public RichEditControl RichEditControl { get; set; }
    }
    public class RichEditRibbonPage : RibbonPage { public RichEditRibbonPage() { Text = RichEditNames.Caption(GetType()); } }
    public class RichEditRibbonPageGroup : RibbonPageGroup { public RichEditRibbonPageGroup() { Text = RichEditNames.Caption(GetType()); } }
    public class RichEditRibbonPageCategory : RibbonPageCategory
    {
        public RichEditRibbonPageCategory() { Text = RichEditNames.Caption(GetType()); }
        public RichEditControl Control { get; set; }
    }

    // Ties the rich-text items to the editor they command.
    public class RichEditBarController : Component, ISupportInitialize
    {
        RichEditControl control;
        public RichEditBarController() { }
        public RichEditBarController(IContainer c) { c?.Add(this); }
        public List<BarItem> BarItems { get; } = new List<BarItem>();
        public RichEditControl Control { get => control; set { control = value; Bind(); } }
        void Bind() { foreach (var i in BarItems.OfType<IRichEditItem>()) i.RichEditControl = control; }
        public void BeginInit() { }
        public void EndInit() => Bind();
    }
}

namespace DevExpress.XtraRichEdit.Design
{
    public class RepositoryItemRichEditStyleEdit : XtraEditors.Repository.RepositoryItemComboBox { public RichEditControl Control { get; set; } }
    public class RepositoryItemRichEditFontSizeEdit : XtraEditors.Repository.RepositoryItemComboBox { public RichEditControl Control { get; set; } }
}

namespace DevExpress.XtraRichEdit.Forms.Design
{
    public class RepositoryItemBorderLineStyle : XtraEditors.Repository.RepositoryItemComboBox { public RichEditControl Control { get; set; } }
    public class RepositoryItemBorderLineWeight : XtraEditors.Repository.RepositoryItemComboBox { public RichEditControl Control { get; set; } }
}
