// Stands in for the DevExpress rich-text document model: paragraphs, runs and fields, read from and written to RTF,
// DOCX (through the Open XML SDK) and HTML, merged with records and laid out on pages for printing.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using DocumentFormat.OpenXml;
using W = DocumentFormat.OpenXml.Wordprocessing;
using DocumentFormat.OpenXml.Packaging;

namespace DevExpress.XtraRichEdit
{
    // A run of text with one formatting; a field run has its code and shows Text as its result.
    internal class RtRun
    {
        public string Text = "", Code;
        public bool B, I, U;
        public int Size; // half-points, 0 = the document's size
        public RtRun With(string text, string code = null) { var r = (RtRun)MemberwiseClone(); r.Text = text ?? ""; r.Code = code; return r; }
    }
    internal class RtPara
    {
        public List<RtRun> Runs = new List<RtRun>();
        public HorizontalAlignment Align;
        public int Break; // 1 = page break before, 2 = starts a new section
        public RtPara Copy(IEnumerable<RtRun> runs = null) => new RtPara { Align = Align, Break = Break, Runs = (runs ?? Runs).Select(r => r.With(r.Text, r.Code)).ToList() };
        public string Shown(Func<RtRun, string> field) => string.Concat(Runs.Select(r => r.Code == null ? r.Text : field(r)));
    }
    internal class RtDoc
    {
        public List<RtPara> Paras = new List<RtPara> { new RtPara() };
        public string Font = "Arial";
        public int Size = 22;
        public RtDoc Copy(IEnumerable<RtPara> paras = null) => new RtDoc { Font = Font, Size = Size, Paras = (paras ?? Paras).Select(p => p.Copy()).ToList() };
        public static RtDoc Plain(string text) => new RtDoc { Paras = (text ?? "").Replace("\r\n", "\n").Split('\n').Select(l => new RtPara { Runs = { new RtRun { Text = l } } }).ToList() };

        // A field as shown in the template: «Name» for a merge field, «code» for any other.
        static readonly string[] Kinds = { "MERGEFIELD", "DOCVARIABLE", "DATE", "CREATEDATE", "TIME", "SAVEDATE", "PRINTDATE" };
        public static string Token(string code)
        {
            var a = Args(code);
            return "«" + (a.Count > 1 && a[0].ToUpperInvariant() == "MERGEFIELD" ? a[1] : code) + "»";
        }
        public static string Untoken(string inner) => Kinds.Contains(inner.Trim().Split(' ')[0].ToUpperInvariant()) ? inner.Trim() : "MERGEFIELD " + inner.Trim();
        public static List<string> Args(string code) => Regex.Matches(code ?? "", "«[^«»]*»|\"[^\"]*\"|\\S+").Cast<Match>().Select(m => m.Value.Length > 1 && m.Value[0] == '"' ? m.Value.Trim('"') : m.Value).ToList();
        // Fields of other kinds (hyperlinks, page numbers) show their result.
        public static string TokenText(RtRun r) => Kinds.Contains(Args(r.Code).FirstOrDefault()?.ToUpperInvariant()) ? Token(r.Code) : r.Text;

        // Splits «...» marks in plain runs into field runs (the template view's way of showing fields).
        public RtDoc Tokenize()
        {
            foreach (var p in Paras)
                p.Runs = p.Runs.SelectMany(r => r.Code != null ? new[] { r } : Split(r)).Where(r => r.Text.Length > 0 || r.Code != null).ToList();
            return this;
        }
        static IEnumerable<RtRun> Split(RtRun r)
        {
            int at = 0, depth = 0, start = -1;
            for (int i = 0; i < r.Text.Length; i++)
            {
                if (r.Text[i] == '«' && depth++ == 0) start = i;
                else if (r.Text[i] == '»' && depth > 0 && --depth == 0)
                {
                    yield return r.With(r.Text.Substring(at, start - at));
                    var code = Untoken(r.Text.Substring(start + 1, i - start - 1));
                    yield return r.With((code.StartsWith("MERGEFIELD") ? null : Eval(code, null, null) as string) ?? Token(code), code);
                    at = i + 1;
                }
            }
            yield return r.With(r.Text.Substring(at));
        }

        // Finds the place of a character position of the template view: the paragraph, and the run index to insert before.
        public (int p, int r) Locate(int pos)
        {
            for (int pi = 0; pi < Paras.Count; pi++)
            {
                var runs = Paras[pi].Runs;
                for (int ri = 0; ri < runs.Count; ri++)
                {
                    var r = runs[ri];
                    int len = r.Code == null ? r.Text.Length : Token(r.Code).Length;
                    if (pos <= len)
                    {
                        if (r.Code != null || pos == 0 || pos == len) return (pi, pos == 0 ? ri : ri + 1);
                        runs.Insert(ri + 1, r.With(r.Text.Substring(pos)));
                        r.Text = r.Text.Substring(0, pos);
                        return (pi, ri + 1);
                    }
                    pos -= len;
                }
                if (pos == 0 || pi == Paras.Count - 1) return (pi, runs.Count);
                pos--;
            }
            return (0, 0);
        }
        public string Text(Func<RtRun, string> field) => string.Join("\n", Paras.Select(p => p.Shown(field)));

        // ---------- mail merge ----------
        // One copy of the paragraphs per record, merge fields filled from the record, document variables from the handler.
        public RtDoc Merge(IList rows, int first, int last, bool newSection, Func<string, List<string>, object> variable)
        {
            var outp = new List<RtPara>();
            for (int i = Math.Max(0, first); i <= last && i < rows.Count; i++)
            {
                int start = outp.Count;
                foreach (var p in Paras) MergePara(p, rows[i], variable, outp);
                if (outp.Count > start && i > first) outp[start].Break = Math.Max(outp[start].Break, newSection ? 2 : 0);
            }
            var d = Copy(new RtPara[0]);
            d.Paras = outp.Count > 0 ? outp : new List<RtPara> { new RtPara() };
            return d;
        }
        void MergePara(RtPara p, object row, Func<string, List<string>, object> variable, List<RtPara> outp)
        {
            var cur = p.Copy(new RtRun[0]);
            outp.Add(cur);
            foreach (var r in p.Runs)
            {
                if (r.Code == null) { cur.Runs.Add(r.With(r.Text)); continue; }
                var v = Eval(r.Code, row, variable);
                if (v is API.Native.Document sub)
                {
                    var paras = sub.Model.Paras;
                    if (cur.Runs.Count == 0) { cur.Align = paras[0].Align; cur.Break = Math.Max(cur.Break, paras[0].Break); }
                    cur.Runs.AddRange(paras[0].Copy().Runs);
                    foreach (var sp in paras.Skip(1)) outp.Add(cur = sp.Copy());
                }
                else cur.Runs.Add(v == null ? r.With(r.Text, r.Code) : r.With(Convert.ToString(v, CultureInfo.CurrentCulture)));
            }
        }
        // The value of a field for a record: text, a document to put in its place, or null to keep the field.
        public static object Eval(string code, object row, Func<string, List<string>, object> variable)
        {
            var a = Args(code).Select(x => x.StartsWith("«") ? Convert.ToString(Eval(Untoken(x.Substring(1, x.Length - 2)), row, variable)) : x).ToList();
            if (a.Count == 0) return null;
            int sw = a.FindIndex(x => x == "\\@" || x == "\\#");
            string fmt = sw > 0 && sw + 1 < a.Count ? a[sw + 1] : null;
            switch (a[0].ToUpperInvariant())
            {
                case "MERGEFIELD":
                    if (a.Count < 2) return "";
                    var v = MergeValue(row, a[1]);
                    return v is IFormattable f && fmt != null ? f.ToString(fmt, CultureInfo.CurrentCulture) : Convert.ToString(v);
                case "DOCVARIABLE":
                    return a.Count < 2 ? "" : variable?.Invoke(a[1], a.Skip(2).Where(x => !x.StartsWith("\\")).ToList()) ?? "";
                case "DATE": case "CREATEDATE": case "SAVEDATE": case "PRINTDATE": case "TIME":
                    return DateTime.Now.ToString(fmt ?? (a[0].ToUpperInvariant() == "TIME" ? "t" : "d"), fmt != null ? CultureInfo.InvariantCulture : CultureInfo.CurrentCulture);
            }
            return null;
        }
        internal static object MergeValue(object row, string field)
        {
            if (row == null) return "";
            var p = System.ComponentModel.TypeDescriptor.GetProperties(row).Find(field, true);
            var v = p?.GetValue(row);
            return v == null || v is DBNull ? "" : v;
        }

        // ---------- RTF ----------
        public string ToRtf(Func<RtRun, string> field = null)
        {
            // Only one font entry and the document's default size are written, with no colour
            // table or style sheet. DevExpress writes full font, colour and style tables, so those
            // parts of formatting do not survive a round trip through this stub.
            var sb = new StringBuilder("{\\rtf1\\ansi\\deff0{\\fonttbl{\\f0 " + Esc(Font) + ";}}\\f0\\fs" + Size + " ");
            for (int i = 0; i < Paras.Count; i++)
            {
                var p = Paras[i];
                if (i > 0) sb.Append(field == null && p.Break == 2 ? "\\sect" : "\\par").Append("\r\n");
                sb.Append("\\pard").Append(p.Align == HorizontalAlignment.Center ? "\\qc" : p.Align == HorizontalAlignment.Right ? "\\qr" : "")
                  .Append(field == null && p.Break == 1 ? "\\pagebb" : "").Append(' ');
                foreach (var r in p.Runs)
                {
                    var f = "{" + (r.B ? "\\b" : "") + (r.I ? "\\i" : "") + (r.U ? "\\ul" : "") + (r.Size > 0 ? "\\fs" + r.Size : "");
                    f += f.Length > 1 ? " " : "";
                    if (r.Code == null || field != null) sb.Append(f).Append(Esc(r.Code == null ? r.Text : field(r))).Append('}');
                    else sb.Append("{\\field{\\*\\fldinst ").Append(f).Append(CodeRtf(r.Code)).Append("}}{\\fldrslt ").Append(f).Append(Esc(r.Text)).Append("}}}");
                }
            }
            return sb.Append("}").ToString();
        }
        static string CodeRtf(string code) => Regex.Replace(code, "«[^«»]*»|[^«]+|«", m => m.Value.Length > 1 && m.Value[0] == '«'
            ? "{\\field{\\*\\fldinst { " + CodeRtf(Untoken(m.Value.Substring(1, m.Value.Length - 2))) + " }}{\\fldrslt {}}}" : Esc(m.Value));
        static string Esc(string s)
        {
            var sb = new StringBuilder();
            foreach (char c in s)
                if (c == '\\' || c == '{' || c == '}') sb.Append('\\').Append(c);
                else if (c == '\t') sb.Append("\\tab ");
                else if (c == '\n') sb.Append("\\line ");
                else if (c == '\r') { }
                else if (c > 127) sb.Append("\\u").Append((short)c).Append('?');
                else sb.Append(c);
            return sb.ToString();
        }

        class St { public bool B, I, U, Skip, Inst, Rslt, FontTbl; public int Size, Uc = 1; public Fld F; public St Copy() => (St)MemberwiseClone(); }
        class Fld { public StringBuilder Code = new StringBuilder(), Res = new StringBuilder(); public St At; }
        /// <summary>
        /// When RTF is read, the groups named here (headers, footers, pictures, embedded objects,
        /// shapes, footnotes, comments and the list and style tables) are dropped along with all
        /// their text, and so is any group marked with an asterisk that is not recognised. The
        /// DevExpress document model keeps headers, footers, images and footnotes when it loads
        /// RTF.
        /// </summary>
        static readonly string[] Skipped = { "fonttbl", "colortbl", "stylesheet", "info", "pict", "header", "footer", "headerl", "headerr", "headerf", "footerl", "footerr", "footerf", "listtable", "listoverridetable", "object", "themedata", "colorschememapping", "latentstyles", "datastore", "xmlnstbl", "rsidtbl", "generator", "footnote", "annotation", "shp", "nonshppict" };
        static readonly Dictionary<string, string> Specials = new Dictionary<string, string> { ["tab"] = "\t", ["lquote"] = "‘", ["rquote"] = "’", ["ldblquote"] = "“", ["rdblquote"] = "”", ["emdash"] = "—", ["endash"] = "–", ["bullet"] = "•", ["cell"] = "\t", ["~"] = "\u00a0", ["_"] = "-" };

        public static RtDoc FromRtf(string s)
        {
            var d = new RtDoc { Font = null };
            var para = d.Paras[0];
            var st = new St(); var stack = new Stack<St>();
            int skip = 0; bool starred = false; var font = new StringBuilder();
            void Text(string t)
            {
                foreach (var ch in t)
                {
                    if (skip > 0) { skip--; continue; }
                    if (st.Skip) continue;
                    if (st.FontTbl) { if (d.Font == null) { if (ch == ';') d.Font = font.ToString().Trim(); else font.Append(ch); } continue; }
                    if (st.F != null && st.Inst) st.F.Code.Append(ch);
                    else if (st.F != null && st.Rslt) { if (st.F.Res.Length == 0) st.F.At = st.Copy(); st.F.Res.Append(ch); }
                    else if (st.F == null)
                    {
                        var last = para.Runs.LastOrDefault();
                        if (last == null || last.Code != null || last.B != st.B || last.I != st.I || last.U != st.U || last.Size != st.Size)
                            para.Runs.Add(last = new RtRun { B = st.B, I = st.I, U = st.U, Size = st.Size });
                        last.Text += ch;
                    }
                }
            }
            void NewPara(int brk)
            {
                if (st.Skip || st.FontTbl) return;
                if (st.F != null) { if (st.Rslt) st.F.Res.Append(' '); return; }
                d.Paras.Add(para = new RtPara { Align = para.Align, Break = brk });
            }
            for (int i = 0; i < s.Length; i++)
            {
                char c = s[i];
                if (c == '{') { stack.Push(st); st = st.Copy(); starred = false; }
                else if (c == '}')
                {
                    if (stack.Count == 0) break;
                    var inner = st; st = stack.Pop();
                    if (inner.F != null && inner.F != st.F)
                    {
                        var f = inner.F; string code = f.Code.ToString().Trim();
                        if (st.F != null && st.Inst) st.F.Code.Append(Token(code));
                        else if (st.F != null) st.F.Res.Append(f.Res);
                        else if (!st.Skip) para.Runs.Add(new RtRun { Code = code, Text = f.Res.ToString(), B = f.At.B, I = f.At.I, U = f.At.U, Size = f.At.Size });
                    }
                }
                else if (c == '\\' && i + 1 < s.Length)
                {
                    char n = s[++i];
                    if (n == '\\' || n == '{' || n == '}') Text(n.ToString());
                    else if (n == '\'' && i + 2 < s.Length) { Text(((char)Convert.ToByte(s.Substring(i + 1, 2), 16)).ToString()); i += 2; }
                    else if (n == '*') starred = true;
                    else if (n == '\r' || n == '\n') NewPara(0);
                    else if (!char.IsLetter(n)) { if (Specials.TryGetValue(n.ToString(), out var sp)) Text(sp); }
                    else
                    {
                        int b = i; while (i < s.Length && char.IsLetter(s[i])) i++;
                        string w = s.Substring(b, i - b);
                        int pb = i; if (i < s.Length && (s[i] == '-' || char.IsDigit(s[i]))) { i++; while (i < s.Length && char.IsDigit(s[i])) i++; }
                        int? arg = i > pb ? int.Parse(s.Substring(pb, i - pb)) : (int?)null;
                        if (i < s.Length && s[i] != ' ') i--;
                        bool on = arg != 0;
                        switch (w)
                        {
                            case "b": st.B = on; break;
                            case "i": st.I = on; break;
                            case "ul": st.U = on; break;
                            case "ulnone": st.U = false; break;
                            case "plain": st.B = st.I = st.U = false; st.Size = 0; break;
                            case "fs": st.Size = arg ?? 0; if (d.Paras.Count == 1 && para.Runs.Count == 0 && stack.Count == 1) d.Size = st.Size; break;
                            case "uc": st.Uc = arg ?? 1; break;
                            case "u": skip = 0; Text(((char)(arg < 0 ? arg + 65536 : arg ?? 63)).ToString()); skip = st.Uc; break;
                            // Table rows become plain paragraphs here, and cells become tab
                            // characters through the Specials map, so table structure is lost.
                            // DevExpress builds real tables from RTF rows and cells.
                            case "par": case "line": case "row": NewPara(0); break;
                            case "page": NewPara(1); break;
                            case "sect": NewPara(2); break;
                            case "pard": if (!st.Skip && st.F == null) { para.Align = HorizontalAlignment.Left; if (para.Break == 1) para.Break = 0; } break;
                            case "qc": case "qr": case "ql": case "qj": if (!st.Skip && st.F == null) para.Align = w == "qc" ? HorizontalAlignment.Center : w == "qr" ? HorizontalAlignment.Right : HorizontalAlignment.Left; break;
                            case "pagebb": if (!st.Skip && st.F == null) para.Break = Math.Max(para.Break, 1); break;
                            case "field": st.F = new Fld { At = st.Copy() }; st.Inst = st.Rslt = false; break;
                            case "fldinst": st.Inst = true; break;
                            case "fldrslt": st.Rslt = true; st.Inst = false; break;
                            case "fonttbl": st.FontTbl = true; break;
                            default:
                                if (Specials.TryGetValue(w, out var t)) Text(t);
                                else if (starred || Skipped.Contains(w)) st.Skip = true;
                                break;
                        }
                        starred = false;
                    }
                }
                else if (c != '\r' && c != '\n') Text(c.ToString());
            }
            if (d.Paras.Count > 1 && d.Paras.Last().Runs.Count == 0 && d.Paras.Last().Break == 0) d.Paras.RemoveAt(d.Paras.Count - 1);
            d.Font = string.IsNullOrEmpty(d.Font) ? "Arial" : d.Font;
            return d.Tokenize();
        }

        // ---------- DOCX ----------
        public void SaveDocx(string path)
        {
            // The DOCX written here holds only paragraphs, left, centre or right alignment, page
            // and section breaks, bold, italic, single underline, size, one font for every run,
            // and fields. Styles, tables, images, headers and footers are not written, whereas
            // DevExpress saves all of these.
            using (var w = WordprocessingDocument.Create(path, WordprocessingDocumentType.Document))
            {
                var body = new W.Body();
                for (int i = 0; i < Paras.Count; i++)
                {
                    var p = Paras[i];
                    var pp = new W.ParagraphProperties();
                    if (p.Break == 1) pp.Append(new W.PageBreakBefore());
                    if (p.Align != HorizontalAlignment.Left) pp.Append(new W.Justification { Val = p.Align == HorizontalAlignment.Center ? W.JustificationValues.Center : W.JustificationValues.Right });
                    if (i + 1 < Paras.Count && Paras[i + 1].Break == 2) pp.Append(new W.SectionProperties(new W.SectionType { Val = W.SectionMarkValues.NextPage }));
                    var wp = new W.Paragraph(pp);
                    foreach (var r in p.Runs)
                        if (r.Code == null) wp.Append(TextRun(r, r.Text));
                        else DocxField(wp, r, r.Code, r.Text);
                    body.Append(wp);
                }
                w.AddMainDocumentPart().Document = new W.Document(body);
            }
        }
        W.Run TextRun(RtRun r, string text, OpenXmlElement content = null)
        {
            var rp = new W.RunProperties(new W.RunFonts { Ascii = Font, HighAnsi = Font });
            if (r.B) rp.Append(new W.Bold());
            if (r.I) rp.Append(new W.Italic());
            rp.Append(new W.FontSize { Val = (r.Size > 0 ? r.Size : Size).ToString() });
            if (r.U) rp.Append(new W.Underline { Val = W.UnderlineValues.Single });
            var run = new W.Run(rp);
            if (content != null) run.Append(content);
            else foreach (var (part, k) in (text ?? "").Split('\t').Select((x, k) => (x, k)))
                {
                    if (k > 0) run.Append(new W.TabChar());
                    if (part.Length > 0) run.Append(new W.Text(part) { Space = SpaceProcessingModeValues.Preserve });
                }
            return run;
        }
        void DocxField(W.Paragraph wp, RtRun r, string code, string result)
        {
            wp.Append(TextRun(r, null, new W.FieldChar { FieldCharType = W.FieldCharValues.Begin }));
            foreach (Match m in Regex.Matches(code, "«[^«»]*»|[^«]+|«"))
                if (m.Value.Length > 1 && m.Value[0] == '«') DocxField(wp, r, Untoken(m.Value.Substring(1, m.Value.Length - 2)), "");
                else wp.Append(TextRun(r, null, new W.FieldCode(m.Value) { Space = SpaceProcessingModeValues.Preserve }));
            wp.Append(TextRun(r, null, new W.FieldChar { FieldCharType = W.FieldCharValues.Separate }));
            wp.Append(TextRun(r, result));
            wp.Append(TextRun(r, null, new W.FieldChar { FieldCharType = W.FieldCharValues.End }));
        }

        public static RtDoc FromDocx(string path)
        {
            var d = new RtDoc { Paras = new List<RtPara>() };
            using (var w = WordprocessingDocument.Open(path, false))
            {
                var body = w.MainDocumentPart.Document.Body;
                var stack = new List<Fld>();
                int pending = 0; RtPara cur = null;
                void Add(RtRun r, string text)
                {
                    if (stack.Count == 0) cur.Runs.Add(r.With(text));
                    else if (stack[stack.Count - 1].At != null) stack[stack.Count - 1].Res.Append(text);
                }
                void Walk(OpenXmlElement e, RtRun fmt)
                {
                    switch (e)
                    {
                        case W.Paragraph _: return; // a paragraph inside a drawing or text box
                        case W.Run run:
                            var rp = run.RunProperties;
                            fmt = new RtRun { B = rp?.Bold != null && (rp.Bold.Val == null || rp.Bold.Val.Value), I = rp?.Italic != null && (rp.Italic.Val == null || rp.Italic.Val.Value), U = rp?.Underline?.Val != null && rp.Underline.Val.Value != W.UnderlineValues.None, Size = int.TryParse(rp?.FontSize?.Val?.Value, out var sz) ? sz : 0 };
                            foreach (var c in run.ChildElements) Walk(c, fmt);
                            return;
                        case W.Text t: Add(fmt, t.Text); return;
                        case W.TabChar _: Add(fmt, "\t"); return;
                        case W.Break br:
                            if (stack.Count == 0) d.Paras.Add(cur = new RtPara { Align = cur.Align, Break = br.Type?.Value == W.BreakValues.Page ? 1 : 0 });
                            return;
                        case W.FieldCode fc: if (stack.Count > 0) stack[stack.Count - 1].Code.Append(fc.Text); return;
                        case W.FieldChar ch:
                            var kind = ch.FieldCharType?.Value;
                            if (kind == W.FieldCharValues.Begin) stack.Add(new Fld { At = null, Res = new StringBuilder() });
                            else if (stack.Count > 0 && kind == W.FieldCharValues.Separate) stack[stack.Count - 1].At = new St();
                            else if (stack.Count > 0 && kind == W.FieldCharValues.End)
                            {
                                var f = stack[stack.Count - 1]; stack.RemoveAt(stack.Count - 1);
                                EndField(f.Code.ToString().Trim(), f.Res.ToString(), fmt);
                            }
                            return;
                        case W.SimpleField sf:
                            EndField(sf.Instruction?.Value?.Trim() ?? "", sf.InnerText, fmt ?? new RtRun());
                            return;
                    }
                    foreach (var c in e.ChildElements) Walk(c, fmt);
                }
                void EndField(string code, string res, RtRun fmt)
                {
                    if (stack.Count == 0) { cur.Runs.Add(fmt.With(res, code)); return; }
                    var parent = stack[stack.Count - 1];
                    if (parent.At == null) parent.Code.Append(Token(code)); else parent.Res.Append(res);
                }
                foreach (var wp in body.Descendants<W.Paragraph>())
                {
                    var pp = wp.ParagraphProperties;
                    var jc = pp?.Justification?.Val;
                    d.Paras.Add(cur = new RtPara
                    {
                        Break = pp?.PageBreakBefore != null ? Math.Max(pending, 1) : pending,
                        Align = jc == null ? HorizontalAlignment.Left : jc.Value == W.JustificationValues.Center ? HorizontalAlignment.Center : jc.Value == W.JustificationValues.Right || jc.Value == W.JustificationValues.End ? HorizontalAlignment.Right : HorizontalAlignment.Left
                    });
                    pending = pp?.SectionProperties != null ? 2 : 0;
                    foreach (var c in wp.ChildElements) Walk(c, null);
                }
                // Every run is given the ASCII font of the first RunFonts element in the body, and
                // all other per-run fonts, styles and theme fonts are ignored. DevExpress keeps
                // each run's own font when it opens DOCX.
                var font = body.Descendants<W.RunFonts>().FirstOrDefault()?.Ascii?.Value;
                if (!string.IsNullOrEmpty(font)) d.Font = font;
            }
            if (d.Paras.Count == 0) d.Paras.Add(new RtPara());
            return d.Tokenize();
        }

        // ---------- HTML ----------
        public string ToHtml()
        {
            var sb = new StringBuilder("<html><body style=\"font-family:" + Font + ";font-size:" + Size / 2 + "pt\">");
            foreach (var p in Paras)
            {
                sb.Append("<p style=\"margin:0").Append(p.Align == HorizontalAlignment.Left ? "" : ";text-align:" + p.Align.ToString().ToLowerInvariant()).Append(p.Break > 0 ? ";page-break-before:always" : "").Append("\">");
                foreach (var r in p.Runs)
                {
                    var t = System.Net.WebUtility.HtmlEncode(r.Text).Replace("\t", "&emsp;");
                    if (r.B) t = "<b>" + t + "</b>";
                    if (r.I) t = "<i>" + t + "</i>";
                    if (r.U) t = "<u>" + t + "</u>";
                    if (r.Size > 0) t = "<span style=\"font-size:" + r.Size / 2f + "pt\">" + t + "</span>";
                    sb.Append(t);
                }
                sb.Append(p.Runs.Count == 0 ? "&nbsp;" : "").Append("</p>");
            }
            return sb.Append("</body></html>").ToString();
        }

        // ---------- printing ----------
        // Lays the paragraphs out on pages, wrapping words at the margins; a page or section break starts a new page.
        public PrintDocument Printer(Func<RtRun, string> field)
        {
            // Layout is a simple word wrap: each word is measured with GDI+, a word wider than the
            // margin stays on its own line without being split, and there are no headers, footers,
            // page numbers, tables or images. DevExpress prints through its own layout engine,
            // which handles all of these.
            var doc = new PrintDocument();
            List<List<(string s, Font f, float x, float y)>> pages = null;
            int at = 0;
            var fmt = (StringFormat)StringFormat.GenericTypographic.Clone();
            fmt.FormatFlags |= StringFormatFlags.MeasureTrailingSpaces;
            var fonts = new Dictionary<(int, FontStyle), Font>();
            Font FontOf(RtRun r)
            {
                var st = (r.B ? FontStyle.Bold : 0) | (r.I ? FontStyle.Italic : 0) | (r.U ? FontStyle.Underline : 0);
                var key = (r.Size > 0 ? r.Size : Size, st);
                if (!fonts.TryGetValue(key, out var f)) fonts[key] = f = new Font(Font, key.Item1 / 2f, st, GraphicsUnit.Point);
                return f;
            }
            doc.BeginPrint += (s, e) => { pages = null; at = 0; };
            doc.PrintPage += (s, e) =>
            {
                // Points throughout: Mono's printing surface draws text in points whatever the page unit.
                var g = e.Graphics; g.PageUnit = GraphicsUnit.Point;
                var m = new RectangleF(e.MarginBounds.X * 0.72f, e.MarginBounds.Y * 0.72f, e.MarginBounds.Width * 0.72f, e.MarginBounds.Height * 0.72f);
                if (pages == null)
                {
                    pages = new List<List<(string, Font, float, float)>> { new List<(string, Font, float, float)>() };
                    float y = m.Top;
                    foreach (var p in Paras)
                    {
                        if (p.Break > 0 && pages.Last().Count > 0) { pages.Add(new List<(string, Font, float, float)>()); y = m.Top; }
                        var line = new List<(string s, Font f, float w)>(); float x = 0;
                        void Flush()
                        {
                            float h = line.Count == 0 ? FontOf(new RtRun()).GetHeight(g) : line.Max(l => l.f.GetHeight(g));
                            if (y + h > m.Bottom && pages.Last().Count > 0) { pages.Add(new List<(string, Font, float, float)>()); y = m.Top; }
                            float lx = m.Left + (m.Width - x) * (p.Align == HorizontalAlignment.Center ? 0.5f : p.Align == HorizontalAlignment.Right ? 1f : 0f);
                            foreach (var l in line) { pages.Last().Add((l.s, l.f, lx, y)); lx += l.w; }
                            y += h; line.Clear(); x = 0;
                        }
                        foreach (var r in p.Runs)
                        {
                            var f = FontOf(r);
                            foreach (Match w in Regex.Matches((r.Code == null ? r.Text : field(r)).Replace("\t", "    "), "\\S+\\s*|\\s+"))
                            {
                                float wd = g.MeasureString(w.Value, f, PointF.Empty, fmt).Width;
                                if (x + wd > m.Width && line.Count > 0) Flush();
                                line.Add((w.Value, f, wd)); x += wd;
                                if (w.Value.Contains('\n')) Flush();
                            }
                        }
                        Flush();
                    }
                }
                if (at < pages.Count) foreach (var (str, f, x, y) in pages[at]) g.DrawString(str, f, Brushes.Black, x, y, fmt);
                e.HasMorePages = ++at < pages.Count;
            };
            doc.EndPrint += (s, e) => { foreach (var f in fonts.Values) f.Dispose(); fonts.Clear(); };
            return doc;
        }
    }
}
