// Stand-in for Microsoft SQL Server / Azure SQL: the statement interpreter (control flow, DML,
// DDL for tables, views, procedures, functions, synonyms and schemas).
using Microsoft.SqlServer.TransactSql.ScriptDom;

namespace SqlServerStandIn;

public partial class Engine
{
    static string Q(string n) => "[" + n + "]";
    byte DoneTok(Frame f) => f.InProc ? (byte)0xFF : (byte)0xFD;

    public (object? v, ColType t) Eval(Frame f, ScalarExpression e, string text)
    {
        var tr = new Tr(this, f);
        var (sql, t) = tr.Expr(e);
        var r = Query("SELECT " + sql, tr.P, new() { t })!;
        return (r.Data[0][0], t.IsUnknown ? r.Types[0] : t);
    }

    bool EvalBool(Frame f, BooleanExpression b)
    {
        var tr = new Tr(this, f);
        var r = Query("SELECT CASE WHEN " + tr.Bool(b) + " THEN 1 ELSE 0 END", tr.P, null)!;
        return (long)r.Data[0][0]! == 1;
    }

    void Assign(Frame f, string name, object? v)
    {
        if (!f.Vars.TryGetValue(name, out var var)) throw new SqlError(137, $"Must declare the scalar variable \"{name}\".");
        var.V = Coerce(v, var.T);
    }

    void SendRows(Frame f, Rows r)
    {
        var cols = new List<(string, ColType, bool)>();
        for (int i = 0; i < r.Names.Count; i++)
        {
            var t = r.Types[i];
            bool max = t.Kind == K.Str && r.Data.Any(d => d[i] is string s && s.Length > 4000) || t.Kind == K.Bin && r.Data.Any(d => d[i] is byte[] b && b.Length > 8000);
            cols.Add((r.Names[i].StartsWith("__c") ? "" : r.Names[i], t, max));
        }
        f.W.ColMetadata(cols);
        foreach (var d in r.Data)
        {
            f.W.B(0xD1);
            for (int i = 0; i < cols.Count; i++) f.W.Value(cols[i].Item2, cols[i].Item3, ToClr(d[i], cols[i].Item2));
        }
        f.W.Done(DoneTok(f), TdsWriter.More | TdsWriter.Count, r.Data.Count);
        f.RowCount = r.Data.Count;
    }

    void DmlDone(Frame f, long n)
    {
        f.RowCount = n;
        if (!f.NoCount) f.W.Done(DoneTok(f), TdsWriter.More | TdsWriter.Count, n, 0xC5);
    }

    string StmtText(TSqlFragment st, string text) => text.Substring(st.StartOffset, st.FragmentLength);

    public void Exec(Frame f, TSqlStatement st, string text)
    {
        switch (st)
        {
            case SelectStatement s:
                {
                    // A SELECT with INTO raises error 40000 in this stub, unlike SQL Server, which
                    // creates a new table from the query result.
                    if (s.Into != null) throw new SqlError(40000, "SELECT INTO is not supported by the stand-in.");
                    var tr = new Tr(this, f);
                    var (sql, hints) = tr.Query(s.QueryExpression);
                    var r = Query(sql, tr.P, hints)!;
                    if (s.QueryExpression is QuerySpecification qs && qs.SelectElements.Any(e => e is SelectSetVariable))
                    {
                        var sets = qs.SelectElements.OfType<SelectSetVariable>().ToList();
                        if (r.Data.Count > 0)
                            for (int i = 0; i < sets.Count; i++) Assign(f, sets[i].Variable.Name, r.Data[^1][i]);
                        f.RowCount = r.Data.Count;
                    }
                    else SendRows(f, r);
                    break;
                }
            case InsertStatement s: Insert(f, s.InsertSpecification); break;
            case UpdateStatement s: Update(f, s.UpdateSpecification); break;
            case DeleteStatement s: Delete(f, s.DeleteSpecification); break;
            case IfStatement s:
                if (EvalBool(f, s.Predicate)) Exec(f, s.ThenStatement, text);
                else if (s.ElseStatement != null) Exec(f, s.ElseStatement, text);
                break;
            case WhileStatement s:
                // This stub stops a WHILE loop after 100000 iterations, even if the predicate is
                // still true, unlike SQL Server, which keeps looping until the predicate is false
                // or control leaves the loop.
                for (int guard = 0; guard < 100000 && !f.Returned && EvalBool(f, s.Predicate); guard++) Exec(f, s.Statement, text);
                break;
            case BeginEndBlockStatement s:
                foreach (var x in s.StatementList.Statements) { Exec(f, x, text); if (f.Returned) break; }
                break;
            case TryCatchStatement s:
                try { foreach (var x in s.TryStatements.Statements) { Exec(f, x, text); if (f.Returned) break; } }
                catch (SqlError) { foreach (var x in s.CatchStatements.Statements) { Exec(f, x, text); if (f.Returned) break; } }
                break;
            case DeclareVariableStatement s:
                foreach (var d in s.Declarations)
                {
                    var t = ColType.Parse(TypeName(d.DataType));
                    f.Vars[d.VariableName.Value] = new Var { T = t, V = d.Value == null ? null : Coerce(Eval(f, d.Value, text).v, t) };
                }
                break;
            case SetVariableStatement s:
                {
                    var (v, _) = Eval(f, s.Expression, text);
                    if (s.AssignmentKind == AssignmentKind.AddEquals)
                    {
                        var cur = f.Vars.TryGetValue(s.Variable.Name, out var cv) ? cv.V : null;
                        v = Query("SELECT t_add(@a, @b)", new() { ["@a"] = cur, ["@b"] = v }, null)!.Data[0][0];
                    }
                    Assign(f, s.Variable.Name, v);
                    break;
                }
            case PredicateSetStatement s:
                if ((s.Options & SetOptions.NoCount) != 0) f.NoCount = s.IsOn;
                break;
            // These statements are accepted and ignored in this stub, unlike SQL Server, which
            // applies the isolation level or session option, switches database or builds the
            // index.
            case SetTransactionIsolationLevelStatement or SetOnOffStatement or UseStatement or CreateIndexStatement or SetCommandStatement: break;
            case ReturnStatement s:
                if (s.Expression != null)
                {
                    var (v, _) = Eval(f, s.Expression, text);
                    if (f.Vars.TryGetValue("@@fnret", out var fv)) fv.V = Coerce(v, fv.T);
                    else f.ReturnValue = v == null ? 0 : Convert.ToInt64(v);
                }
                f.Returned = true;
                break;
            case PrintStatement s: f.W.Message(false, 0, 0, Convert.ToString(Eval(f, s.Expression, text).v) ?? ""); break;
            case ThrowStatement s:
                // A THROW with no arguments raises error 50000 with an empty message in this stub,
                // unlike SQL Server, where it rethrows the error caught by the enclosing CATCH
                // block.
                throw new SqlError(s.ErrorNumber == null ? 50000 : Convert.ToInt32(Eval(f, s.ErrorNumber, text).v), s.Message == null ? "" : Convert.ToString(Eval(f, s.Message, text).v) ?? "");
            case RaiseErrorStatement s:
                {
                    // Only the message and severity are read in this stub: the state and any
                    // substitution arguments are ignored. SQL Server fills the message's
                    // printf-style placeholders from those arguments and also accepts a message
                    // number as the first parameter.
                    var sev = Convert.ToInt32(Eval(f, s.SecondParameter, text).v);
                    var msg = Convert.ToString(Eval(f, s.FirstParameter, text).v) ?? "";
                    if (sev > 10) throw new SqlError(50000, msg, (byte)sev);
                    f.W.Message(false, 50000, (byte)sev, msg);
                    break;
                }
            case BeginTransactionStatement: BeginTran(f.S, f.W); break;
            case CommitTransactionStatement: CommitTran(f.S, f.W); break;
            case RollbackTransactionStatement: RollbackTran(f.S, f.W); break;
            case ExecuteStatement s: ExecStmt(f, s, text); break;
            case CreateTableStatement s: CreateTable(s); break;
            case AlterTableAddTableElementStatement s:
                foreach (var c in s.Definition.ColumnDefinitions)
                    Run($"ALTER TABLE {Q(TableSql(s.SchemaObjectName))} ADD COLUMN {ColumnDef(c, false)}");
                typeCache.Clear();
                break;
            case ViewStatementBody s:
                {
                    var (sch, name) = Split(s.SchemaObjectName);
                    var old = Find(sch, name);
                    if (s is CreateViewStatement && old != null) throw new SqlError(2714, $"There is already an object named '{name}' in the database.");
                    var (sql, _) = new Tr(this, new Frame(), true).Query(s.SelectStatement.QueryExpression);
                    if (old != null) { Run($"DROP VIEW IF EXISTS {Q(old.SqlName)}"); DelObj(old.Id); }
                    Run($"CREATE VIEW {Q(SqlName(sch, name))} AS {sql}");
                    AddObj(sch, name, "V", StmtText(s, text));
                    typeCache.Clear();
                    break;
                }
            case ProcedureStatementBody s: DefineRoutine(s.ProcedureReference.Name, "P", s, text, s is CreateProcedureStatement); break;
            case FunctionStatementBody s: DefineRoutine(s.Name, "FN", s, text, s is CreateFunctionStatement); break;
            case DropObjectsStatement s:
                {
                    string kind = s switch { DropProcedureStatement => "P", DropFunctionStatement => "FN", DropViewStatement => "V", DropTableStatement => "U", DropSynonymStatement => "SN", _ => "?" };
                    foreach (var o in s.Objects)
                    {
                        var (sch, name) = Split(o);
                        var ob = Find(sch, name);
                        if (ob == null || (ob.XType != kind && !(kind == "FN" && ob.XType.StartsWith("F"))))
                        {
                            if (s.IsIfExists) continue;
                            string what = kind switch { "P" => "procedure", "FN" => "function", "V" => "view", "SN" => "synonym", _ => "table" };
                            throw new SqlError(3701, $"Cannot drop the {what} '{o.BaseIdentifier.Value}', because it does not exist or you do not have permission.", 11);
                        }
                        if (kind == "V") Run($"DROP VIEW {Q(ob.SqlName)}");
                        if (kind == "U") Run($"DROP TABLE {Q(ob.SqlName)}");
                        DelObj(ob.Id);
                    }
                    typeCache.Clear();
                    break;
                }
            case CreateSchemaStatement s:
                // CREATE SCHEMA for a name that already exists does nothing in this stub, unlike
                // SQL Server, which raises error 2714.
                if (Find(s.Name.Value, s.Name.Value, "SCH") == null) AddObj(s.Name.Value, s.Name.Value, "SCH", "");
                break;
            case CreateSynonymStatement s:
                {
                    var (sch, name) = Split(s.Name);
                    var (ts, tn) = Split(s.ForName);
                    AddObj(sch, name, "SN", ts + "." + tn);
                    break;
                }
            // TRUNCATE TABLE is run as a plain DELETE in this stub, so the identity counter is not
            // reset, unlike SQL Server, which restarts identity values at the seed.
            case TruncateTableStatement s: Run($"DELETE FROM {Q(TableSql(s.TableName))}"); break;
            default: throw new SqlError(40000, $"The stand-in does not support {st.GetType().Name}.");
        }
    }

    void DefineRoutine(SchemaObjectName n, string xtype, TSqlFragment s, string text, bool create)
    {
        var (sch, name) = Split(n);
        var old = Find(sch, name);
        if (create && old != null) throw new SqlError(2714, $"There is already an object named '{name}' in the database.");
        string def = StmtText(s, text);
        if (old != null) DelObj(old.Id);
        if (!create && def.TrimStart().StartsWith("ALTER", StringComparison.OrdinalIgnoreCase))
            def = "CREATE" + def.TrimStart()[5..];
        else if (def.TrimStart().StartsWith("CREATE OR ALTER", StringComparison.OrdinalIgnoreCase))
            def = "CREATE" + def.TrimStart()[15..];
        AddObj(sch, name, xtype, def);
    }

    void ExecStmt(Frame f, ExecuteStatement s, string text)
    {
        var spec = s.ExecuteSpecification;
        if (spec.ExecutableEntity is ExecutableStringList sl)
        {
            string sql = string.Concat(sl.Strings.Select(x => Convert.ToString(Eval(f, x, text).v)));
            var fr = new Frame { S = f.S, W = f.W, InProc = true };
            foreach (var b in ((TSqlScript)Parse(sql)).Batches)
                foreach (var x in b.Statements) Exec(fr, x, sql);
            return;
        }
        var pr = (ExecutableProcedureReference)spec.ExecutableEntity;
        var pn = pr.ProcedureReference.ProcedureReference.Name;
        string full = (pn.SchemaIdentifier?.Value ?? "dbo") + "." + pn.BaseIdentifier.Value;
        var args = pr.Parameters.Select(p => (p.Variable?.Name ?? "", Eval(f, p.ParameterValue, text).v, p.IsOutput)).ToList();
        var res = CallProc(f, full, args);
        for (int i = 0; i < pr.Parameters.Count; i++)
            if (pr.Parameters[i].IsOutput && pr.Parameters[i].ParameterValue is VariableReference vr) Assign(f, vr.Name, res[i].Item2.V);
        if (spec.Variable != null) Assign(f, spec.Variable.Name, f.ReturnValue);
        f.ReturnValue = 0;
    }

    // ---------- DML ----------
    readonly Dictionary<string, Dictionary<string, ColType>> typeCache = new(StringComparer.OrdinalIgnoreCase);
    public Dictionary<string, ColType> ColTypes(string sqlName)
    {
        if (typeCache.TryGetValue(sqlName, out var d)) return d;
        d = new(StringComparer.OrdinalIgnoreCase);
        var r = Query("SELECT name, type FROM pragma_table_info(@t)", new() { ["@t"] = sqlName }, null)!;
        foreach (var row in r.Data) d[(string)row[0]!] = ColType.Parse((string?)row[1]);
        // Identity columns are SQLite rowid aliases (declared INTEGER); their T-SQL types are kept in __obj.def.
        var o = Query("SELECT def FROM __obj WHERE sqlname = @t AND xtype = 'U'", new() { ["@t"] = sqlName }, null)!;
        foreach (var row in o.Data)
            foreach (var kv in ((string?)row[0] ?? "").Split(';', StringSplitOptions.RemoveEmptyEntries))
                d[kv.Split('=')[0]] = ColType.Parse(kv.Split('=')[1]);
        return typeCache[sqlName] = d;
    }

    // Wraps a value so that dates and times are stored in one text form.
    static string Store(string sql, ColType? t) =>
        t != null && (t.IsDate || t.Kind == K.Guid) ? $"t_convert('{t.Kind}', {sql}, NULL, '')" : sql;

    void Insert(Frame f, InsertSpecification s)
    {
        var tr = new Tr(this, f);
        var target = TableSql(((NamedTableReference)s.Target).SchemaObject);
        var types = ColTypes(target);
        var cols = s.Columns.Select(c => c.MultiPartIdentifier.Identifiers[^1].Value).ToList();
        string sql = $"INSERT INTO {Q(target)}" + (cols.Count > 0 ? " (" + string.Join(", ", cols.Select(Q)) + ")" : "");
        switch (s.InsertSource)
        {
            case ValuesInsertSource v when v.IsDefaultValues: sql += " DEFAULT VALUES"; break;
            case ValuesInsertSource v:
                var names = cols.Count > 0 ? cols : types.Keys.ToList();
                sql += " VALUES " + string.Join(", ", v.RowValues.Select(r => "(" + string.Join(", ", r.ColumnValues.Select((c, i) =>
                    Store(tr.Expr(c).sql, i < names.Count && types.TryGetValue(names[i], out var ct) ? ct : null))) + ")"));
                break;
            case SelectInsertSource si: sql += " " + tr.Query(si.Select).sql; break;
            default: throw new SqlError(40000, "INSERT ... EXEC is not supported by the stand-in.");
        }
        Query(sql, tr.P, null);
        long n = Changes;
        if (n > 0) f.Identity = LastRowId;
        DmlDone(f, n);
    }

    // Finds the table a DML target names: an alias in FROM or the table itself.
    (string sqlName, string exposed) Target(TableReference t, FromClause? from)
    {
        var so = ((NamedTableReference)t).SchemaObject;
        if (from != null && so.SchemaIdentifier == null)
        {
            NamedTableReference? hit = null;
            void Walk(TableReference r)
            {
                if (r is NamedTableReference n && n.Alias?.Value.Equals(so.BaseIdentifier.Value, StringComparison.OrdinalIgnoreCase) == true) hit = n;
                else if (r is JoinTableReference j) { Walk(j.FirstTableReference); Walk(j.SecondTableReference); }
                else if (r is JoinParenthesisTableReference p) Walk(p.Join);
            }
            foreach (var r in from.TableReferences) Walk(r);
            if (hit != null) return (TableSql(hit.SchemaObject), hit.Alias.Value);
        }
        var sql = TableSql(so);
        var (_, baseName) = Split(so);
        return (sql, sql != SqlName(Split(so).Item1, baseName) ? baseName : sql);
    }

    void Update(Frame f, UpdateSpecification s)
    {
        var tr = new Tr(this, f);
        var (table, exposed) = Target(s.Target, s.FromClause);
        var types = ColTypes(table);
        var sets = s.SetClauses.Cast<AssignmentSetClause>().ToList();
        var vals = sets.Select(c => Store(tr.Expr(c.NewValue).sql, types.TryGetValue(c.Column.MultiPartIdentifier.Identifiers[^1].Value, out var ct) ? ct : null)).ToList();
        var names = sets.Select(c => Q(c.Column.MultiPartIdentifier.Identifiers[^1].Value)).ToList();
        string where = s.WhereClause?.SearchCondition != null ? " WHERE " + tr.Bool(s.WhereClause.SearchCondition) : "";
        if (s.FromClause == null)
        {
            Query($"UPDATE {Q(table)} SET " + string.Join(", ", names.Zip(vals, (n, v) => n + " = " + v)) + where, tr.P, null);
            DmlDone(f, Changes);
            return;
        }
        string from = tr.From(s.FromClause);
        var r = Query($"SELECT {Q(exposed)}.rowid" + string.Concat(vals.Select(v => ", " + v)) + from + where, tr.P, null)!;
        var done = new HashSet<long>();
        foreach (var row in r.Data)
        {
            if (!done.Add((long)row[0]!)) continue;
            var p = new Dictionary<string, object?> { ["@rid"] = row[0] };
            for (int i = 0; i < names.Count; i++) p["@u" + i] = row[i + 1];
            Query($"UPDATE {Q(table)} SET " + string.Join(", ", names.Select((n, i) => n + " = @u" + i)) + " WHERE rowid = @rid", p, null);
        }
        DmlDone(f, done.Count);
    }

    void Delete(Frame f, DeleteSpecification s)
    {
        var tr = new Tr(this, f);
        var (table, exposed) = Target(s.Target, s.FromClause);
        string where = s.WhereClause?.SearchCondition != null ? " WHERE " + tr.Bool(s.WhereClause.SearchCondition) : "";
        if (s.FromClause == null) Query($"DELETE FROM {Q(table)}" + where, tr.P, null);
        else Query($"DELETE FROM {Q(table)} WHERE rowid IN (SELECT {Q(exposed)}.rowid{tr.From(s.FromClause)}{where})", tr.P, null);
        DmlDone(f, Changes);
    }

    // ---------- DDL ----------
    string ColumnDef(ColumnDefinition c, bool allowPk)
    {
        string type = TypeName(c.DataType);
        var t = ColType.Parse(type);
        string sql = Q(c.ColumnIdentifier.Value) + " ";
        bool pk = c.Constraints.OfType<UniqueConstraintDefinition>().Any(u => u.IsPrimaryKey);
        // The IDENTITY seed and increment are ignored in this stub, and the column always becomes
        // the primary key. In SQL Server the seed and increment set the generated values, and an
        // identity column need not be a key.
        if (c.IdentityOptions != null && allowPk)
            return sql + "INTEGER PRIMARY KEY AUTOINCREMENT";
        // Money and decimal columns get SQLite REAL affinity here, so values are stored as
        // floating point, unlike SQL Server, which stores these types as exact numbers.
        sql += type + (t.Kind is K.Money or K.Decimal ? " REAL" : "");
        if (pk && allowPk) sql += " PRIMARY KEY";
        if (t.Kind == K.Str) sql += " COLLATE NOCASE";
        if (c.Constraints.OfType<NullableConstraintDefinition>().Any(n => !n.Nullable)) sql += " NOT NULL";
        if (c.DefaultConstraint != null) sql += " DEFAULT (" + new Tr(this, new Frame(), true).Expr(c.DefaultConstraint.Expression).sql + ")";
        return sql;
    }

    void CreateTable(CreateTableStatement s)
    {
        var (sch, name) = Split(s.SchemaObjectName);
        if (Find(sch, name) != null) throw new SqlError(2714, $"There is already an object named '{name}' in the database.");
        var cols = s.Definition.ColumnDefinitions;
        bool hasIdentity = cols.Any(c => c.IdentityOptions != null);
        var parts = cols.Select(c => ColumnDef(c, true)).ToList();
        foreach (var u in s.Definition.TableConstraints.OfType<UniqueConstraintDefinition>())
        {
            var names = u.Columns.Select(c => c.Column.MultiPartIdentifier.Identifiers[^1].Value).ToList();
            bool onIdentity = names.Count == 1 && cols.Any(c => c.IdentityOptions != null && c.ColumnIdentifier.Value.Equals(names[0], StringComparison.OrdinalIgnoreCase));
            if (onIdentity) continue;
            parts.Add((u.IsPrimaryKey && !hasIdentity ? "PRIMARY KEY (" : "UNIQUE (") + string.Join(", ", names.Select(Q)) + ")");
        }
        Run($"CREATE TABLE {Q(SqlName(sch, name))} ({string.Join(", ", parts)})");
        AddObj(sch, name, "U", string.Join(";", cols.Where(c => c.IdentityOptions != null).Select(c => c.ColumnIdentifier.Value + "=" + TypeName(c.DataType))));
        typeCache.Clear();
    }
}
