// Stands in for Sage 50's Sage Data Objects (SDO) COM engine: the shared core under the
// per-version types of Versions.cs. A company is a folder holding company.json (see
// demo/company.json): setup fields (NAME), users and passwords, nominal codes, tax codes with
// their rates, departments, the next invoice number, customers keyed by ACCOUNT_REF and the
// posted invoices and credits with their items.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace SageDataObject.Core
{
    /// <summary>One company's data file, read fresh for each call and written back whole.</summary>
    internal sealed class Company
    {
        /// <summary>
        /// Each call reads company.json anew through Company. The calls that write hold
        /// Company.Gate, a lock within this process only, from the read through the checks to Save,
        /// which writes a temporary file and copies it over the data file. Connecting records the
        /// process id under sessions, and while that process is alive another Connect as the same
        /// user throws COMException. Checks that fail return false with their message in the
        /// engine's LastError, while a missing connection or an unknown object name throws
        /// COMException.
        /// </summary>
        internal static readonly object Gate = new object();
        const StringComparison NoCase = StringComparison.OrdinalIgnoreCase;
        readonly string file;
        internal readonly JObject Data;

        internal static string Folder(string path) =>
            (path ?? "").Trim().Replace('\\', Path.DirectorySeparatorChar).TrimEnd(Path.DirectorySeparatorChar);
        internal static string FileIn(string path) => Path.Combine(Folder(path), "company.json");
        internal static bool Exists(string path) => !string.IsNullOrWhiteSpace(path) && File.Exists(FileIn(path));

        internal Company(string folder)
        {
            file = FileIn(folder);
            Data = JObject.Parse(File.ReadAllText(file));
        }

        internal JObject Obj(string name) => Data[name] as JObject ?? (JObject)(Data[name] = new JObject());
        internal JArray List(string name) => Data[name] as JArray ?? (JArray)(Data[name] = new JArray());

        /// <summary>The entry of table whose key matches, without regard to case.</summary>
        internal static JProperty Key(JObject table, string key, bool partial = false) =>
            table.Properties().FirstOrDefault(p => partial ? p.Name.StartsWith(key, NoCase) : p.Name.Equals(key, NoCase));

        internal void Save()
        {
            var tmp = file + ".tmp";
            File.WriteAllText(tmp, Data.ToString(Formatting.Indented));
            File.Copy(tmp, file, true);
            File.Delete(tmp);
        }
    }

    public class SdoField
    {
        public string Name { get; internal set; }
        public object Value { get; set; }
    }

    /// <summary>Named fields, made on first use; Item takes a field name or a position.</summary>
    public abstract class SdoFieldsBase : IEnumerable
    {
        readonly List<SdoField> list = new List<SdoField>();
        protected abstract SdoField Make();

        internal SdoField Get(object index)
        {
            if (index is string name)
            {
                var f = list.Find(x => string.Equals(x.Name, name, StringComparison.OrdinalIgnoreCase));
                if (f == null) { f = Make(); f.Name = name.ToUpperInvariant(); list.Add(f); }
                return f;
            }
            return list[Convert.ToInt32(index)];
        }
        internal object Val(string name) => Get(name).Value;
        internal string Str(string name) => Convert.ToString(Val(name), CultureInfo.InvariantCulture)?.Trim() ?? "";
        internal double Num(string name)
        {
            var v = Val(name);
            return v == null || v is string s && s.Trim() == "" ? 0 : Convert.ToDouble(v, CultureInfo.InvariantCulture);
        }
        internal void Clear() => list.Clear();
        internal void Load(JObject o)
        {
            list.Clear();
            foreach (var p in o.Properties())
                Get(p.Name).Value = p.Value is JValue v ? v.Value : p.Value.ToString();
        }
        internal JObject ToJson()
        {
            var o = new JObject();
            foreach (var f in list)
                o[f.Name] = f.Value == null || f.Value is DBNull ? JValue.CreateNull() : JToken.FromObject(f.Value);
            return o;
        }
        public IEnumerator GetEnumerator() => list.GetEnumerator();
    }

    public class SdoFields<TField> : SdoFieldsBase where TField : SdoField, new()
    {
        protected override SdoField Make() => new TField();
        [IndexerName("Item")]
        public TField this[object Index] => (TField)Get(Index);
    }

    public class SdoError
    {
        public string Text { get; set; } = "";
    }

    public abstract class SdoEngineBase
    {
        internal abstract SdoError Error { get; }

        /// <summary>The company folder given, when it holds company data; else "" (no picker here).</summary>
        public string SelectCompany(string Path = "") => Company.Exists(Path) ? Path : "";
    }

    public class SdoEngine<TWorkspaces, TError> : SdoEngineBase
        where TWorkspaces : SdoWorkspacesBase, new() where TError : SdoError, new()
    {
        public SdoEngine()
        {
            Workspaces = new TWorkspaces { Engine = this };
            LastError = new TError();
        }
        public TWorkspaces Workspaces { get; set; }
        public TError LastError { get; set; }
        internal override SdoError Error => LastError;
    }

    public abstract class SdoWorkspacesBase
    {
        internal SdoEngineBase Engine;
    }

    public class SdoWorkspaces<TWorkSpace> : SdoWorkspacesBase where TWorkSpace : SdoWorkSpaceBase, new()
    {
        public TWorkSpace Add(string Name) => new TWorkSpace { Engine = Engine, Name = Name };
    }

    public abstract class SdoWorkSpaceBase
    {
        internal SdoEngineBase Engine;
        internal string Name, Folder, User;

        internal bool Fail(string message)
        {
            Engine.Error.Text = message;
            return false;
        }

        internal Company Open()
        {
            if (Folder == null) throw new COMException("The workspace is not connected to a company");
            return new Company(Folder);
        }

        /// <summary>
        /// Opens the company in folder Path as Usr. A wrong user or password fails with LastError;
        /// a user still connected (from a live process) raises "Username is already in use".
        /// </summary>
        public bool Connect(string Path = "", string Usr = "", string Psw = "", string Unique = "")
        {
            Engine.Error.Text = "";
            if (!Company.Exists(Path)) return Fail($"Unable to open the company data in '{Path}'");
            lock (Company.Gate)
            {
                var co = new Company(Company.Folder(Path));
                var user = Company.Key(co.Obj("users"), Usr ?? "");
                if (user == null || (string)user.Value != (Psw ?? "")) return Fail("Invalid username or password");
                var sessions = co.Obj("sessions");
                if (sessions[user.Name] is JToken pid && Alive((int)pid))
                    throw new COMException("Username is already in use");
                sessions[user.Name] = Process.GetCurrentProcess().Id;
                co.Save();
                Folder = Company.Folder(Path);
                User = user.Name;
            }
            return true;
        }

        static bool Alive(int pid)
        {
            try { return !Process.GetProcessById(pid).HasExited; }
            catch { return false; }
        }

        public object CreateObject(string Name)
        {
            Open();
            SdoObject o;
            switch ((Name ?? "").ToLowerInvariant())
            {
                case "salesrecord": o = NewSalesRecord(); break;
                case "setupdata": o = NewSetupData(); break;
                case "invoicepost": o = NewInvoicePost(); break;
                default: throw new COMException($"Unknown object name '{Name}'");
            }
            o.Ws = this;
            o.Opened();
            return o;
        }

        public void Disconnect()
        {
            if (Folder == null) return;
            lock (Company.Gate)
            {
                if (Company.Exists(Folder))
                {
                    var co = new Company(Folder);
                    var sessions = co.Obj("sessions");
                    if (sessions[User] is JToken pid && (int)pid == Process.GetCurrentProcess().Id)
                    {
                        sessions.Remove(User);
                        co.Save();
                    }
                }
            }
            Folder = User = null;
        }

        protected abstract SdoObject NewSalesRecord();
        protected abstract SdoObject NewSetupData();
        protected abstract SdoObject NewInvoicePost();
    }

    public class SdoWorkSpace<TSales, TSetup, TPost> : SdoWorkSpaceBase
        where TSales : SdoObject, new() where TSetup : SdoObject, new() where TPost : SdoObject, new()
    {
        protected override SdoObject NewSalesRecord() => new TSales();
        protected override SdoObject NewSetupData() => new TSetup();
        protected override SdoObject NewInvoicePost() => new TPost();
    }

    public abstract class SdoObject
    {
        internal SdoWorkSpaceBase Ws;
        internal virtual void Opened() { }
        internal bool Fail(string message) => Ws.Fail(message);
    }

    /// <summary>The company's setup fields (NAME ...), read when the object is made.</summary>
    public class SdoSetupData<TFields> : SdoObject where TFields : SdoFieldsBase, new()
    {
        public TFields Fields { get; set; } = new TFields();
        internal override void Opened() => Fields.Load(Ws.Open().Obj("setup"));
    }

    /// <summary>A customer: Find by ACCOUNT_REF, or AddNew; then Update writes it.</summary>
    public class SdoSalesRecord<TFields> : SdoObject where TFields : SdoFieldsBase, new()
    {
        string found;
        bool adding;
        public TFields Fields { get; set; } = new TFields();

        public bool Find(bool Partial = false)
        {
            var row = Company.Key(Ws.Open().Obj("customers"), Fields.Str("ACCOUNT_REF"), Partial);
            if (row == null) return false;
            Fields.Load((JObject)row.Value);
            found = row.Name;
            adding = false;
            return true;
        }

        public bool AddNew()
        {
            Ws.Open();
            Fields.Clear();
            found = null;
            adding = true;
            return true;
        }

        public bool Update()
        {
            var key = Fields.Str("ACCOUNT_REF");
            if (key == "") return Fail("ACCOUNT_REF must not be blank");
            lock (Company.Gate)
            {
                var co = Ws.Open();
                var customers = co.Obj("customers");
                var same = Company.Key(customers, key);
                if (!adding && found == null) return Fail("No record to update: call Find or AddNew first");
                if (same != null && (adding || !same.Name.Equals(found, StringComparison.OrdinalIgnoreCase)))
                    return Fail($"Account reference {key} already exists");
                if (found != null) customers.Remove(found);
                Fields.Get("ACCOUNT_REF").Value = key;
                customers[key] = Fields.ToJson();
                co.Save();
            }
            found = key;
            adding = false;
            return true;
        }
    }

    public class SdoInvoiceItem<TFields> : SdoInvoiceItemBase where TFields : SdoFieldsBase, new()
    {
        public TFields Fields { get; set; } = new TFields();
        internal override SdoFieldsBase Values => Fields;
    }

    public abstract class SdoInvoiceItemBase
    {
        public string Text { get; set; } = "";
        internal abstract SdoFieldsBase Values { get; }
    }

    public abstract class SdoInvoiceItemsBase : IEnumerable
    {
        internal readonly List<SdoInvoiceItemBase> List = new List<SdoInvoiceItemBase>();
        public int Count => List.Count;
        public IEnumerator GetEnumerator() => List.GetEnumerator();
    }

    public class SdoInvoiceItems<TItem> : SdoInvoiceItemsBase where TItem : SdoInvoiceItemBase, new()
    {
        public TItem Add()
        {
            var i = new TItem();
            List.Add(i);
            return i;
        }
    }

    /// <summary>
    /// A sales invoice (INVOICE_TYPE_CODE 2) or credit (4): Header and Items fields, then Update
    /// checks the account, nominal and tax codes and totals, and writes it under the next number.
    /// </summary>
    public class SdoInvoicePost<TFields, TItems, TType> : SdoObject
        where TFields : SdoFieldsBase, new() where TItems : SdoInvoiceItemsBase, new()
    {
        public TFields Header { get; set; } = new TFields();
        public TItems Items { get; set; } = new TItems();
        public TType Type { get; set; }

        static int Next(Company co) => (int?)co.Data["nextInvoiceNumber"] ?? 1;

        public int GetNextNumber() => Next(Ws.Open());

        public bool Update()
        {
            lock (Company.Gate)
            {
                var co = Ws.Open();
                var account = Company.Key(co.Obj("customers"), Header.Str("ACCOUNT_REF"));
                if (account == null) return Fail($"Account reference '{Header.Str("ACCOUNT_REF")}' not found");
                if (Items.Count == 0) return Fail("The invoice has no items");
                double net = 0, tax = 0;
                var items = new JArray();
                foreach (var item in Items.List)
                {
                    var f = item.Values;
                    if (Company.Key(co.Obj("nominalCodes"), f.Str("NOMINAL_CODE")) == null)
                        return Fail($"Nominal code '{f.Str("NOMINAL_CODE")}' not found");
                    if (Company.Key(co.Obj("taxCodes"), f.Str("TAX_CODE")) == null)
                        return Fail($"Tax code T{f.Str("TAX_CODE")} not found");
                    net += f.Num("NET_AMOUNT");
                    tax += f.Num("TAX_AMOUNT");
                    var row = f.ToJson();
                    row["TEXT"] = item.Text;
                    items.Add(row);
                }
                // Credits carry positive header totals whatever the sign of their lines.
                if (Math.Abs(Math.Abs(net) - Math.Abs(Header.Num("ITEMS_NET"))) > 0.005 ||
                    Math.Abs(Math.Abs(tax) - Math.Abs(Header.Num("ITEMS_TAX"))) > 0.005)
                    return Fail($"The item totals (net {net:0.00}, tax {tax:0.00}) do not match the header totals " +
                                $"(net {Header.Num("ITEMS_NET"):0.00}, tax {Header.Num("ITEMS_TAX"):0.00})");
                var credit = Header.Str("INVOICE_TYPE_CODE") == "4";
                var number = Header.Num("INVOICE_NUMBER") > 0 ? (int)Header.Num("INVOICE_NUMBER") : Next(co);
                if (co.List("invoices").Concat(co.List("credits")).Any(d => (int?)d["INVOICE_NUMBER"] == number))
                    return Fail($"Invoice number {number} is already in use");
                Header.Get("INVOICE_NUMBER").Value = number;
                Header.Get("ACCOUNT_REF").Value = account.Name;
                var doc = Header.ToJson();
                doc["ITEMS"] = items;
                co.List(credit ? "credits" : "invoices").Add(doc);
                co.Data["nextInvoiceNumber"] = Math.Max(Next(co), number + 1);
                co.Save();
            }
            return true;
        }
    }
}
