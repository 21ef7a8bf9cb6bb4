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
    }
    public class RichEditControlOptions
    {
        public RichEditMailMergeOptions MailMerge { get; } = new RichEditMailMergeOptions();
        public DocumentSaveOptions DocumentSaveOptions { get; } = new DocumentSaveOptions();
    }

    // Reads the records of a merge data source.
    internal static class MergeData
    {
        internal static IList Rows(object source, string member) => Data.ListHelper.GetList(source, member) ?? new object[0];
    }

    // The rich-text editor: its document is kept in a model of paragraphs, runs and fields (RtDoc) and shown in the
    // RichTextBox with fields as «marks», or with the active record's values while merged data is viewed.
    public class RichEditControl : RichTextBox
    {
        readonly RichEditControlOptions options = new RichEditControlOptions();
        RtDoc shown = new RtDoc();
        bool lockedByMerge;
        public RichEditControl()
        {
            Document = new Document(options, a => CalculateDocumentVariable?.Invoke(this, a), this);
            options.MailMerge.Changed += (s, e) => ShowModel();
        }
        public RichEditControlOptions Options => options;
        public Document Document { get; }
        /// <summary>
        /// This stub only stores ActiveViewType and LayoutUnit, and nothing reads them, so the
        /// displayed text looks the same for every value. In DevExpress, switching ActiveViewType
        /// between Simple, Draft and PrintLayout changes how the document is laid out on screen.
        /// </summary>
        public RichEditViewType ActiveViewType { get; set; }
        public DocumentLayoutUnit LayoutUnit { get; set; }
        /// <summary>
        /// This stub stores MenuManager and never reads it. In DevExpress, the menu manager
        /// supplies the bar or ribbon manager that the editor's own menus are built with.
        /// </summary>
        public object MenuManager { get; set; }
        internal bool ShowsMerged { get; private set; }
        public string RtfText { get => Document.Model.ToRtf(); set => Document.Model = Document.Parse(value); }
        public string HtmlText
        {
            get => Document.Model.ToHtml();
            // Setting HtmlText here keeps only the text. It turns </p> and <br> into line breaks,
            // drops every other tag, decodes entities and trims trailing newlines, so the document
            // becomes plain paragraphs and loses bold, styles and tables. DevExpress imports the
            // HTML with its formatting.
            set => Document.Model = RtDoc.Plain(System.Net.WebUtility.HtmlDecode(Regex.Replace(Regex.Replace(value ?? "", "</p>|<br\\s*/?>", "\n", RegexOptions.IgnoreCase), "<[^>]+>", "")).TrimEnd('\n'));
        }
        public override void ResetText() { if (Document == null) base.ResetText(); else Document.Model = new RtDoc(); }
        public event CalculateDocumentVariableEventHandler CalculateDocumentVariable;
        public event EventHandler DocumentLoaded;
        public event RichEditInvalidFormatExceptionEventHandler InvalidFormatException;
        public event RichEditUnhandledExceptionEventHandler UnhandledException;
        public event EventHandler EmptyDocumentCreated;

        // Mono's RichTextBox drops the formatting when its window is made: show the document again.
        protected override void OnHandleCreated(EventArgs e) { base.OnHandleCreated(e); ShowModel(); }
        internal void ShowModel()
        {
            if (Document == null) return;
            var d = Document.Model;
            var mm = options.MailMerge;
            var rows = mm.ViewMergedData && mm.DataSource != null ? MergeData.Rows(mm.DataSource, mm.DataMember) : null;
            ShowsMerged = rows != null && rows.Count > 0;
            if (ShowsMerged) { int a = Math.Max(0, Math.Min(mm.ActiveRecord, rows.Count - 1)); d = d.Merge(rows, a, a, false, Document.Variable); }
            if (ShowsMerged != lockedByMerge) { ReadOnly = ShowsMerged; lockedByMerge = ShowsMerged; }
            shown = d;
            int sel = SelectionStart;
            Rtf = d.ToRtf(RtDoc.TokenText);
            ClearUndo(); // undo reaches back to the last showing only
            Modified = false;
            Select(Math.Min(sel, TextLength), 0);
        }

        public void CreateNewDocument() => CreateNewDocument(false);
        public bool CreateNewDocument(bool raiseInvalidOperation)
        {
            Document.Model = new RtDoc();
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
        /// <summary>
        /// The format argument is ignored here. Document.Load guesses the format from the content:
        /// a file that starts with "PK" is read as .docx, text starting with {\rtf as RTF, and
        /// anything else as plain text. DevExpress reads the file in the format it is given.
        /// </summary>
        public bool LoadDocument(string path, DocumentFormat format)
        {
            try
            {
                Document.Load(path);
                options.DocumentSaveOptions.CurrentFileName = path;
                DocumentLoaded?.Invoke(this, EventArgs.Empty);
                return true;
            }
            catch (Exception ex) when (!(ex is OutOfMemoryException))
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
            if (string.IsNullOrEmpty(f)) SaveDocumentAs(); else SaveDocument(f, DocumentFormat.Undefined);
        }
        public void SaveDocument(string path, DocumentFormat format)
        {
            Document.Save(path, format);
            options.DocumentSaveOptions.CurrentFileName = path;
        }
        public bool SaveDocumentAs()
        {
            using (var d = new SaveFileDialog { Filter = "Rich Text (*.rtf)|*.rtf|Word (*.docx)|*.docx", FileName = options.DocumentSaveOptions.DefaultFileName })
            {
                if (d.ShowDialog(FindForm()) != DialogResult.OK) return false;
                SaveDocument(d.FileName, d.FilterIndex == 2 ? DocumentFormat.OpenXml : DocumentFormat.Undefined);
                return true;
            }
        }

        // Prints what the editor shows; print to a file through the print dialog's option or PrinterSettings.PrintToFile.
        internal PrintDocument CreatePrintDocument() { var m = Document.Model; return (ShowsMerged ? shown : m).Printer(RtDoc.TokenText); }
        public void Print() => Printing(d => d.Print());
        public void ShowPrintDialog() => Printing(d => { using (var p = new PrintDialog { Document = d, AllowPrintToFile = true, UseEXDialog = true }) if (p.ShowDialog(FindForm()) == DialogResult.OK) d.Print(); });
        public void ShowPrintPreview() => Printing(d => { using (var p = new Utils.PrintPreviewWindow { Document = d, Width = 900, Height = 700 }) p.ShowDialog(FindForm()); });
        void Printing(Action<PrintDocument> run)
        {
            try { using (var d = CreatePrintDocument()) run(d); }
            catch (InvalidPrinterException ex) { MessageBox.Show(FindForm(), ex.Message, "Print"); }
        }

        // Runs the command a rich-text ribbon item stands for.
        internal void Execute(BarItem item)
        {
            switch (item.GetType().Name)
            {
                case "UndoItem": Undo(); Modified = true; break;
                case "RedoItem": Redo(); Modified = true; break;
                case "CutItem": Cut(); Modified = true; break;
                case "CopyItem": Copy(); break;
                case "PasteItem": Paste(); Modified = true; break;
                case "FileNewItem": CreateNewDocument(); break;
                case "FileOpenItem": LoadDocument(); break;
                case "PrintItem": ShowPrintDialog(); break;
                case "QuickPrintItem": Print(); break;
                case "PrintPreviewItem": ShowPrintPreview(); break;
                case "ToggleFontBoldItem": ToggleStyle(FontStyle.Bold); break;
                case "ToggleFontItalicItem": ToggleStyle(FontStyle.Italic); break;
                case "ToggleFontUnderlineItem": ToggleStyle(FontStyle.Underline); break;
                case "ToggleParagraphAlignmentLeftItem": Align(HorizontalAlignment.Left); break;
                case "ToggleParagraphAlignmentCenterItem": Align(HorizontalAlignment.Center); break;
                case "ToggleParagraphAlignmentRightItem": Align(HorizontalAlignment.Right); break;
                case "ZoomInItem": ZoomFactor = Math.Min(5f, ZoomFactor * 1.2f); break;
                case "ZoomOutItem": ZoomFactor = Math.Max(0.2f, ZoomFactor / 1.2f); break;
                case "InsertPageBreakItem": Document.BreakAt(SelectionStart); break;
                case "InsertMergeFieldItem": MergeFieldMenu(item); break;
                case "ToggleViewMergedDataItem": options.MailMerge.ViewMergedData = ((BarCheckItem)item).Checked; break;
            }
        }
        void ToggleStyle(FontStyle s) { if (ReadOnly) return; var f = SelectionFont ?? Font; SelectionFont = new Font(f, f.Style ^ s); Modified = true; }
        void Align(HorizontalAlignment a)
        {
            if (ReadOnly) return;
            var d = Document.Model;
            d.Paras[Math.Min(GetLineFromCharIndex(SelectionStart), d.Paras.Count - 1)].Align = a;
            ShowModel();
        }
        // Lists the data source's columns; the one picked goes in as a merge field at the caret.
        void MergeFieldMenu(BarItem item)
        {
            var m = new ContextMenuStrip();
            foreach (PropertyDescriptor p in Data.ListHelper.GetItemProperties(options.MailMerge.DataSource, options.MailMerge.DataMember))
                m.Items.Add(p.Name, null, (s, e) => Document.Fields.Create(Document.CaretPosition, "MERGEFIELD " + ((ToolStripItem)s).Text));
            if (m.Items.Count > 0) m.Show(this, PointToClient(MousePosition)); else m.Dispose();
        }
    }

    // A rich-text document without a window, for merging sub-reports.
    public class RichEditDocumentServer : IDisposable
    {
        public RichEditDocumentServer() { Document = new Document(Options, a => CalculateDocumentVariable?.Invoke(this, a), null); }
        public Document Document { get; }
        public RichEditControlOptions Options { get; } = new RichEditControlOptions();
        public string RtfText { get => Document.Model.ToRtf(); set => Document.Model = Document.Parse(value); }
        public string Text { get => Document.Text; set => Document.Model = RtDoc.Plain(value); }
        public event CalculateDocumentVariableEventHandler CalculateDocumentVariable;
        public bool LoadDocument(string path) { Document.Load(path); return true; }
        /// <summary>
        /// The format is ignored here as well, and the content is guessed by Document.Load.
        /// DevExpress loads the file in the format it is given.
        /// </summary>
        public bool LoadDocument(string path, DocumentFormat f) => LoadDocument(path);
        public void SaveDocument(string path, DocumentFormat f) => Document.Save(path, f);
        public void CreateNewDocument() => Document.Model = new RtDoc();
        public MailMergeOptions CreateMailMergeOptions() => Document.CreateMailMergeOptions();
        /// <summary>
        /// Dispose does nothing in this stub. The DevExpress document server releases its document
        /// and layout resources when disposed.
        /// </summary>
        public void Dispose() { }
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
        internal Field(string code) { Code = code; }
        public string Code { get; }
    }
    public class FieldCollection
    {
        readonly Document doc;
        internal FieldCollection(Document d) { doc = d; }
        // Puts a field at a position of the shown text (the template view, where fields show as «marks»).
        public Field Create(DocumentPosition pos, string code)
        {
            var d = doc.Model;
            var (p, r) = d.Locate(pos.ToInt);
            var runs = d.Paras[p].Runs;
            runs.Insert(r, (runs.ElementAtOrDefault(r) ?? runs.ElementAtOrDefault(r - 1) ?? new RtRun()).With(Convert.ToString(RtDoc.Eval(code, null, null)), code));
            doc.Model = d;
            doc.Caret(pos.ToInt + RtDoc.Token(code).Length);
            return new Field(code);
        }
        public int Count => doc.Model.Paras.Sum(p => p.Runs.Count(r => r.Code != null));
    }
    public class Paragraph
    {
        readonly Document doc; readonly int index;
        internal Paragraph(Document d, int i) { doc = d; index = i; }
        RtPara Para => doc.Model.Paras[index];
        public bool PageBreakBefore { get => Para.Break > 0; set => Para.Break = value ? Math.Max(Para.Break, 1) : 0; }
        public int Index => index;
    }
    public class ParagraphCollection
    {
        readonly Document doc;
        internal ParagraphCollection(Document d) { doc = d; }
        public int Count => doc.Model.Paras.Count;
        public Paragraph this[int i] => i >= 0 && i < Count ? new Paragraph(doc, i) : throw new ArgumentOutOfRangeException(nameof(i));
    }
    /// <summary>
    /// Section has no members in this stub, and the Section that AppendSection returns is not tied
    /// to the new paragraph. In DevExpress, a section exposes its page setup, margins, headers and
    /// footers.
    /// </summary>
    public class Section { }

    // The document of a rich-text editor or document server.
    public class Document
    {
        readonly RichEditControlOptions options;
        readonly Action<CalculateDocumentVariableEventArgs> raise;
        readonly RichEditControl box;
        RtDoc doc = new RtDoc();
        internal Document(RichEditControlOptions o, Action<CalculateDocumentVariableEventArgs> r, RichEditControl b)
        {
            options = o; raise = r; box = b;
            Fields = new FieldCollection(this); Paragraphs = new ParagraphCollection(this);
        }
        public FieldCollection Fields { get; }
        public ParagraphCollection Paragraphs { get; }
        public int Length => Math.Max(0, Model.Paras.Sum(p => p.Shown(RtDoc.TokenText).Length + 1) - 1);
        public DocumentPosition CaretPosition => new DocumentPosition(box?.SelectionStart ?? Length);
        public string RtfText { get => Model.ToRtf(); set => Model = Parse(value); }
        public string Text => Model.Text(r => r.Text);
        internal void Caret(int pos) => box?.Select(Math.Min(pos, box.TextLength), 0);

        // The model; edits typed in the editor are read back first, keeping the alignment and breaks of the paragraphs
        // the edit left alone (the RichTextBox keeps neither).
        internal RtDoc Model
        {
            get
            {
                if (box != null && box.Modified && !box.ShowsMerged)
                {
                    // Mono's RichTextBox doubles the backslash of a character escape that follows a backslash in the same text.
                    var nd = RtDoc.FromRtf(Regex.Replace(box.Rtf, @"\\\\('[0-9a-fA-F]{2}|u-?\d+)", @"\$1")); nd.Font = doc.Font; nd.Size = doc.Size;
                    List<RtPara> o = doc.Paras, n = nd.Paras;
                    bool Same(int i, int j) => o[i].Shown(RtDoc.TokenText) == n[j].Shown(RtDoc.TokenText);
                    int pre = 0, suf = 0;
                    while (pre < o.Count && pre < n.Count && Same(pre, pre)) pre++;
                    while (suf < o.Count - pre && suf < n.Count - pre && Same(o.Count - 1 - suf, n.Count - 1 - suf)) suf++;
                    for (int i = 0; i < n.Count; i++)
                    {
                        bool kept = i < pre || i >= n.Count - suf;
                        var src = i < pre ? o[i] : i >= n.Count - suf ? o[i - n.Count + o.Count] : i < o.Count ? o[i] : null;
                        if (src != null) { n[i].Align = src.Align; n[i].Break = kept ? src.Break : 0; }
                    }
                    doc = nd; box.Modified = false;
                }
                return doc;
            }
            set { doc = value ?? new RtDoc(); if (box != null) { box.Modified = false; box.ShowModel(); } }
        }
        internal static RtDoc Parse(string text) => (text ?? "").TrimStart().StartsWith("{\\rtf") ? RtDoc.FromRtf(text) : RtDoc.Plain(text);
        internal void Load(string path)
        {
            using (var f = File.OpenRead(path))
                if (f.Length >= 2 && f.ReadByte() == 'P' && f.ReadByte() == 'K') { f.Close(); Model = RtDoc.FromDocx(path); return; }
            Model = Parse(File.ReadAllText(path));
        }
        internal void Save(string path, DocumentFormat format)
        {
            // Only PlainText, Html and OpenXml get their own output here. Doc and OpenDocument
            // fall through to RTF text, and an Undefined format becomes .docx or RTF by the file's
            // extension alone. DevExpress writes binary Word and OpenDocument files for those
            // formats.
            if (format == DocumentFormat.Undefined) format = path.EndsWith(".docx", StringComparison.OrdinalIgnoreCase) ? DocumentFormat.OpenXml : DocumentFormat.Rtf;
            if (format == DocumentFormat.OpenXml) Model.SaveDocx(path);
            else File.WriteAllText(path, format == DocumentFormat.PlainText ? Text : format == DocumentFormat.Html ? Model.ToHtml() : Model.ToRtf());
            if (box != null) box.Modified = false;
        }
        internal void BreakAt(int pos)
        {
            var d = Model;
            var (p, r) = d.Locate(pos);
            var para = d.Paras[p];
            if (r == 0) { para.Break = Math.Max(para.Break, 1); Model = d; return; }
            var next = para.Copy(para.Runs.Skip(r)); next.Break = 1;
            para.Runs.RemoveRange(r, para.Runs.Count - r);
            d.Paras.Insert(p + 1, next);
            Model = d;
        }
        internal object Variable(string name, List<string> args)
        {
            var a = new CalculateDocumentVariableEventArgs(name, args);
            raise(a);
            return a.Handled ? a.Value : null;
        }

        public Section AppendSection() { var d = Model; d.Paras.Add(new RtPara { Break = 2, Align = d.Paras.Last().Align }); Model = d; return new Section(); }
        public MailMergeOptions CreateMailMergeOptions() => new MailMergeOptions();
        public void MailMerge(Document target) => MailMerge(new MailMergeOptions(), target);

        // One copy of this document per record into the target (its section or paragraph), merge fields filled from the
        // record, document variables from the target's CalculateDocumentVariable handler.
        public void MailMerge(MailMergeOptions o, Document target)
        {
            var rows = MergeData.Rows(o.DataSource ?? options.MailMerge.DataSource, o.DataSource != null ? o.DataMember : options.MailMerge.DataMember);
            int last = o.LastRecordIndex < 0 ? rows.Count - 1 : o.LastRecordIndex;
            target.Model = Model.Merge(rows, o.FirstRecordIndex, last, o.MergeMode == MergeMode.NewSection, target.Variable);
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
