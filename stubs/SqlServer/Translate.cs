// Stand-in for Microsoft SQL Server / Azure SQL: translates T-SQL queries and expressions to SQLite
// SQL. Variables become bound parameters; T-SQL functions map to SQLite ones or to the t_*
// functions registered in Functions.cs.
using Microsoft.SqlServer.TransactSql.ScriptDom;

namespace SqlServerStandIn;

public class Tr
{
    readonly Engine E; readonly Frame F; readonly bool inline;
    public readonly Dictionary<string, object?> P = new();
    int pn;
    // Tables in FROM clauses being translated (exposed name, SQLite name), innermost last; used to type column references.
    readonly List<(string exposed, string sql)> scope = new();
    public Tr(Engine e, Frame f, bool inlineOnly = false) { E = e; F = f; inline = inlineOnly; }

    static string Q(string n) => "[" + n + "]";
    static string Lit(string s) => "'" + s.Replace("'", "''") + "'";

    string Param(object? v)
    {
        if (inline) return v switch { null => "NULL", long or double => System.Convert.ToString(v, Engine.Inv)!, _ => Lit(System.Convert.ToString(v, Engine.Inv)!) };
        string n = "@p" + pn++; P[n] = v; return n;
    }

    // ---------- queries ----------
    public (string sql, List<ColType>? hints) Query(QueryExpression q)
    {
        switch (q)
        {
            case QueryParenthesisExpression p: return Query(p.QueryExpression);
            case BinaryQueryExpression b:
                {
                    var (a, ha) = Part(b.FirstQueryExpression);
                    var (c, _) = Part(b.SecondQueryExpression);
                    string op = b.BinaryQueryExpressionType switch { BinaryQueryExpressionType.Union => b.All ? " UNION ALL " : " UNION ", BinaryQueryExpressionType.Except => " EXCEPT ", _ => " INTERSECT " };
                    return (a + op + c + OrderBy(b.OrderByClause), ha);
                }
            case QuerySpecification s: return Spec(s);
        }
        throw new SqlError(40000, "Unsupported query " + q.GetType().Name);
    }

    (string, List<ColType>?) Part(QueryExpression q)
    {
        var (sql, h) = Query(q);
        return q is QuerySpecification qs && (qs.TopRowFilter != null || qs.OrderByClause != null) || q is QueryParenthesisExpression ? ("SELECT * FROM (" + sql + ")", h) : (sql, h);
    }

    (string, List<ColType>?) Spec(QuerySpecification s)
    {
        var hints = new List<ColType>(); bool star = false;
        var elems = new List<string>(); var names = new List<string>();
        int i = 0, mark = scope.Count;
        string from = s.FromClause != null ? From(s.FromClause) : "";
        foreach (var e in s.SelectElements)
        {
            switch (e)
            {
                case SelectStarExpression st:
                    star = true;
                    elems.Add(st.Qualifier == null ? "*" : Ident(st.Qualifier.Identifiers.Select(x => x.Value).ToList()) + ".*");
                    break;
                case SelectScalarExpression se:
                    {
                        var (sql, t) = Expr(se.Expression);
                        string name = se.ColumnName?.Value ?? (se.Expression is ColumnReferenceExpression c && c.MultiPartIdentifier != null ? c.MultiPartIdentifier.Identifiers[^1].Value : "__c" + i);
                        elems.Add(sql + " AS " + Q(name)); names.Add(name); hints.Add(t);
                        break;
                    }
                case SelectSetVariable sv:
                    {
                        var (sql, t) = Expr(sv.Expression);
                        elems.Add(sql + " AS " + Q("__c" + i)); names.Add("__c" + i); hints.Add(t);
                        break;
                    }
            }
            i++;
        }
        string rest = from;
        if (s.WhereClause?.SearchCondition != null) rest += " WHERE " + Bool(s.WhereClause.SearchCondition);
        // Only plain expression groupings are kept. ROLLUP, CUBE and GROUPING SETS are dropped
        // without an error, whereas SQL Server adds their subtotal rows.
        if (s.GroupByClause != null)
            rest += " GROUP BY " + string.Join(", ", s.GroupByClause.GroupingSpecifications.OfType<ExpressionGroupingSpecification>().Select(g => Expr(g.Expression).sql));
        if (s.HavingClause != null) rest += " HAVING " + Bool(s.HavingClause.SearchCondition);
        string distinct = s.UniqueRowFilter == UniqueRowFilter.Distinct ? "DISTINCT " : "";
        string order = OrderBy(s.OrderByClause);
        var top = s.TopRowFilter;
        string limit = "";
        // TOP ... PERCENT adds no LIMIT here, so every row is returned, whereas SQL Server returns
        // only that percentage of the rows.
        if (top != null && !top.Percent) limit = " LIMIT " + Expr(top.Expression).sql;
        if (s.OffsetClause != null) limit = " LIMIT " + Expr(s.OffsetClause.FetchExpression).sql + " OFFSET " + Expr(s.OffsetClause.OffsetExpression).sql;
        // When the select list contains a star, the ranking below is skipped and only the plain
        // LIMIT applies. Rows tied with the last one are then dropped, whereas SQL Server's WITH
        // TIES returns them.
        if (top != null && top.WithTies && !star && s.OrderByClause != null)
        {
            // TOP n WITH TIES: rank rows on the ORDER BY keys and keep ranks up to n.
            var ob = s.OrderByClause.OrderByElements;
            var keys = ob.Select((o, k) => Expr(o.Expression).sql + " AS " + Q("__o" + k)).ToList();
            string dirs(int _) => string.Join(", ", ob.Select((o, k) => Q("__o" + k) + (o.SortOrder == SortOrder.Descending ? " DESC" : "")));
            string inner = $"SELECT {distinct}{string.Join(", ", elems.Concat(keys))}{rest}";
            string mid = $"SELECT *, rank() OVER (ORDER BY {dirs(0)}) AS [__rk] FROM ({inner})";
            string n = Expr(top.Expression).sql;
            scope.RemoveRange(mark, scope.Count - mark);
            return ($"SELECT {string.Join(", ", names.Select(Q))} FROM ({mid}) WHERE [__rk] <= {n} ORDER BY {dirs(0)}", hints);
        }
        scope.RemoveRange(mark, scope.Count - mark);
        return ($"SELECT {distinct}{string.Join(", ", elems)}{rest}{order}{limit}", star ? null : hints);
    }

    string OrderBy(OrderByClause? o) => o == null ? "" :
        " ORDER BY " + string.Join(", ", o.OrderByElements.Select(e => Expr(e.Expression).sql + (e.SortOrder == SortOrder.Descending ? " DESC" : "")));

    public string From(FromClause f) => " FROM " + string.Join(", ", f.TableReferences.Select(Table));

    string Table(TableReference t)
    {
        switch (t)
        {
            case NamedTableReference n:
                {
                    string sql = E.TableSql(n.SchemaObject);
                    var (sch, name) = Engine.Split(n.SchemaObject);
                    string? alias = n.Alias?.Value ?? (sql != Engine.SqlName(sch, name) && !sql.Equals(name, StringComparison.OrdinalIgnoreCase) ? name : null);
                    scope.Add((alias ?? sql, sql));
                    if (alias == null && sql != name) scope.Add((name, sql));
                    return Q(sql) + (alias != null ? " AS " + Q(alias) : "");
                }
            case QueryDerivedTable d: return "(" + Query(d.QueryExpression).sql + ") AS " + Q(d.Alias.Value);
            case JoinParenthesisTableReference p: return "(" + Table(p.Join) + ")";
            case QualifiedJoin j:
                {
                    string right = Table(j.SecondTableReference);
                    if (j.SecondTableReference is JoinTableReference) right = "(" + right + ")";
                    string kind = j.QualifiedJoinType switch { QualifiedJoinType.LeftOuter => " LEFT JOIN ", QualifiedJoinType.RightOuter => " RIGHT JOIN ", QualifiedJoinType.FullOuter => " FULL JOIN ", _ => " JOIN " };
                    return Table(j.FirstTableReference) + kind + right + " ON " + Bool(j.SearchCondition);
                }
            case UnqualifiedJoin u when u.UnqualifiedJoinType == UnqualifiedJoinType.CrossJoin:
                return Table(u.FirstTableReference) + " CROSS JOIN " + Table(u.SecondTableReference);
        }
        throw new SqlError(40000, "The stand-in does not support " + t.GetType().Name);
    }

    static string Ident(List<string> ids)
    {
        // [schema].[table] becomes the one SQLite name [schema.table]; dbo is dropped.
        if (ids.Count >= 2) return Q(Engine.SqlName(ids[^2], ids[^1]));
        return Q(ids[0]);
    }

    string Column(MultiPartIdentifier m)
    {
        var ids = m.Identifiers.Select(x => x.Value).ToList();
        if (ids.Count == 1) return Q(ids[0]);
        return Ident(ids.Take(ids.Count - 1).ToList()) + "." + Q(ids[^1]);
    }

    ColType ColumnType(MultiPartIdentifier m)
    {
        var ids = m.Identifiers.Select(x => x.Value).ToList();
        string col = ids[^1];
        string? q = ids.Count >= 3 ? Engine.SqlName(ids[^3], ids[^2]) : ids.Count == 2 ? ids[0] : null;
        for (int k = scope.Count - 1; k >= 0; k--)
        {
            if (q != null && !scope[k].exposed.Equals(q, StringComparison.OrdinalIgnoreCase)) continue;
            if (E.ColTypes(scope[k].sql).TryGetValue(col, out var t)) return t;
            if (q != null) break;
        }
        return ColType.Unknown;
    }

    // ---------- expressions ----------
    public (string sql, ColType t) Expr(ScalarExpression e)
    {
        switch (e)
        {
            case IntegerLiteral i: return (i.Value, long.TryParse(i.Value, out var l) && l <= int.MaxValue ? new(K.Int) : new(K.BigInt));
            case NumericLiteral n: return (n.Value, new(K.Decimal, n.Value.Contains('.') ? n.Value.Length - n.Value.IndexOf('.') - 1 : 0));
            case RealLiteral r: return (r.Value, new(K.Float));
            case MoneyLiteral m: return (m.Value.TrimStart('$'), new(K.Money));
            case StringLiteral s: return (Lit(s.Value), new(K.Str));
            case NullLiteral: return ("NULL", ColType.Unknown);
            case BinaryLiteral b: return ("X'" + b.Value[2..] + "'", new(K.Bin));
            case VariableReference v:
                {
                    if (!F.Vars.TryGetValue(v.Name, out var var)) throw new SqlError(137, $"Must declare the scalar variable \"{v.Name}\".");
                    return (Param(var.V), var.T);
                }
            case GlobalVariableExpression g:
                // Any global variable other than @@ROWCOUNT translates to the constant 0, whereas
                // SQL Server reports real values for ones such as @@IDENTITY, @@ERROR or
                // @@TRANCOUNT.
                return g.Name.ToUpperInvariant() switch
                {
                    "@@ROWCOUNT" => (Param(F.RowCount), new(K.Int)),
                    _ => ("0", new(K.Int))
                };
            case ColumnReferenceExpression c:
                if (c.ColumnType == Microsoft.SqlServer.TransactSql.ScriptDom.ColumnType.Wildcard) return ("*", ColType.Unknown);
                return (Column(c.MultiPartIdentifier), ColumnType(c.MultiPartIdentifier));
            case ParenthesisExpression p: { var (s, t) = Expr(p.Expression); return ("(" + s + ")", t); }
            case UnaryExpression u:
                {
                    var (s, t) = Expr(u.Expression);
                    return (u.UnaryExpressionType switch { UnaryExpressionType.Negative => "(-" + s + ")", UnaryExpressionType.BitwiseNot => "(~" + s + ")", _ => s }, t);
                }
            case BinaryExpression b: return Binary(b);
            case FunctionCall fc: return Function(fc);
            case LeftFunctionCall lf: return ($"substr({Expr(lf.Parameters[0]).sql}, 1, {Expr(lf.Parameters[1]).sql})", new(K.Str));
            case RightFunctionCall rf: return ($"t_right({Expr(rf.Parameters[0]).sql}, {Expr(rf.Parameters[1]).sql})", new(K.Str));
            case ConvertCall cc: return Convert(cc.DataType, cc.Parameter, cc.Style);
            case CastCall ca: return Convert(ca.DataType, ca.Parameter, null);
            case TryConvertCall tc: return Convert(tc.DataType, tc.Parameter, tc.Style);
            case TryCastCall tca: return Convert(tca.DataType, tca.Parameter, null);
            case CoalesceExpression co:
                {
                    var parts = co.Expressions.Select(Expr).ToList();
                    return ("coalesce(" + string.Join(", ", parts.Select(x => x.sql)) + ")", parts.Select(x => x.t).FirstOrDefault(x => !x.IsUnknown) ?? ColType.Unknown);
                }
            case NullIfExpression ni: { var a = Expr(ni.FirstExpression); return ($"nullif({a.sql}, {Expr(ni.SecondExpression).sql})", a.t); }
            case IIfCall ii:
                {
                    var a = Expr(ii.ThenExpression); var b = Expr(ii.ElseExpression);
                    return ($"CASE WHEN {Bool(ii.Predicate)} THEN {a.sql} ELSE {b.sql} END", a.t.IsUnknown ? b.t : a.t);
                }
            case SearchedCaseExpression sc:
                {
                    var whens = sc.WhenClauses.Select(w => (Bool(w.WhenExpression), Expr(w.ThenExpression))).ToList();
                    var el = sc.ElseExpression != null ? Expr(sc.ElseExpression) : ("NULL", ColType.Unknown);
                    return ("CASE" + string.Concat(whens.Select(w => $" WHEN {w.Item1} THEN {w.Item2.sql}")) + $" ELSE {el.Item1} END", CaseType(whens.Select(w => w.Item2.t).Append(el.Item2)));
                }
            case SimpleCaseExpression sc:
                {
                    var input = Expr(sc.InputExpression).sql;
                    var whens = sc.WhenClauses.Select(w => (Expr(w.WhenExpression).sql, Expr(w.ThenExpression))).ToList();
                    var el = sc.ElseExpression != null ? Expr(sc.ElseExpression) : ("NULL", ColType.Unknown);
                    return ($"CASE {input}" + string.Concat(whens.Select(w => $" WHEN {w.Item1} THEN {w.Item2.sql}")) + $" ELSE {el.Item1} END", CaseType(whens.Select(w => w.Item2.t).Append(el.Item2)));
                }
            case ScalarSubquery sq:
                {
                    var (s, h) = Query(sq.QueryExpression);
                    return ("(" + s + ")", h != null && h.Count > 0 ? h[0] : ColType.Unknown);
                }
            case ParameterlessCall pc:
                // CURRENT_TIMESTAMP maps to t_getdate. Every other parameterless call, such as
                // CURRENT_USER, SESSION_USER, SYSTEM_USER or USER, gives the fixed string 'dbo',
                // whereas SQL Server returns the name of the current login or user.
                return pc.ParameterlessCallType == ParameterlessCallType.CurrentTimestamp ? ("t_getdate()", new(K.DateTime)) : ("'dbo'", new(K.Str));
            // DEFAULT always becomes NULL here, whereas SQL Server uses the column's default value
            // when one is defined.
            case DefaultLiteral: return ("NULL", ColType.Unknown);
        }
        throw new SqlError(40000, "The stand-in does not support the expression " + e.GetType().Name);
    }

    static ColType CaseType(IEnumerable<ColType> ts)
    {
        var known = ts.Where(t => !t.IsUnknown).ToList();
        if (known.Count == 0) return ColType.Unknown;
        if (known.Any(t => t.Kind == K.Str)) return new(K.Str);
        return known.OrderByDescending(t => t.Kind is K.Float ? 10 : t.Kind is K.Money or K.Decimal ? 9 : (int)t.Kind).First();
    }

    (string, ColType) Binary(BinaryExpression b)
    {
        var (a, ta) = Expr(b.FirstExpression);
        var (c, tc) = Expr(b.SecondExpression);
        bool known = !ta.IsUnknown && !tc.IsUnknown;
        switch (b.BinaryExpressionType)
        {
            case BinaryExpressionType.Add:
                if (ta.IsDate || tc.IsDate) return ($"t_dtadd({a}, {c})", new(K.DateTime));
                // With one string operand this concatenates, so '1' + 2 gives '12'. SQL Server
                // instead converts the string to the number's higher-precedence type and gives 3,
                // or fails on a non-numeric string.
                if ((!ta.IsUnknown && ta.Kind == K.Str) || (!tc.IsUnknown && tc.Kind == K.Str)) return ($"({a} || {c})", new(K.Str));
                if (known) return ($"({a} + {c})", Wider(ta, tc));
                return ($"t_add({a}, {c})", ColType.Unknown);
            case BinaryExpressionType.Subtract:
                if (ta.IsDate) return ($"t_dtsub({a}, {c})", new(K.DateTime));
                return ($"({a} - {c})", known ? Wider(ta, tc) : ColType.Unknown);
            case BinaryExpressionType.Multiply: return ($"({a} * {c})", known ? Wider(ta, tc) : ColType.Unknown);
            case BinaryExpressionType.Divide: return ($"({a} / {c})", known ? Wider(ta, tc) : ColType.Unknown);
            case BinaryExpressionType.Modulo: return ($"({a} % {c})", known ? Wider(ta, tc) : ColType.Unknown);
            case BinaryExpressionType.BitwiseAnd: return ($"({a} & {c})", ta);
            case BinaryExpressionType.BitwiseOr: return ($"({a} | {c})", ta);
            default: return ($"(({a} | {c}) - ({a} & {c}))", ta);
        }
    }

    static ColType Wider(ColType a, ColType b)
    {
        int R(ColType t) => t.Kind switch { K.Float => 6, K.Decimal => 5, K.Money => 4, K.BigInt => 3, K.Int => 2, _ => 1 };
        return R(a) >= R(b) ? a : b;
    }

    (string, ColType) Convert(DataTypeReference dt, ScalarExpression p, ScalarExpression? style)
    {
        string type = Engine.TypeName(dt);
        var (s, t) = Expr(p);
        string st = style != null ? Expr(style).sql : "NULL";
        return ($"t_convert({Lit(type)}, {s}, {st}, {Lit(t.IsUnknown ? "" : t.Kind.ToString())})", ColType.Parse(type));
    }

    static readonly Dictionary<string, (string fn, K? kind)> Simple = new(StringComparer.OrdinalIgnoreCase)
    {
        ["GETDATE"] = ("t_getdate", K.DateTime), ["NEWID"] = ("t_newid", K.Guid), ["LEN"] = ("t_len", K.Int),
        ["SUBSTRING"] = ("substr", K.Str), ["UPPER"] = ("upper", K.Str), ["LOWER"] = ("lower", K.Str), ["LTRIM"] = ("ltrim", K.Str),
        ["RTRIM"] = ("rtrim", K.Str), ["TRIM"] = ("trim", K.Str), ["REPLACE"] = ("t_replace", K.Str), ["CHAR"] = ("char", K.Str),
        ["ABS"] = ("abs", null), ["ROUND"] = ("round", null), ["FLOOR"] = ("t_floor", null), ["ISNUMERIC"] = ("t_isnumeric", K.Int),
        ["FORMAT"] = ("t_format", K.Str), ["CONCAT"] = ("t_concat", K.Str), ["STR"] = ("t_str", K.Str), ["SPACE"] = ("t_space", K.Str),
        ["ISNULL"] = ("ifnull", null), ["SIGN"] = ("sign", null), ["OBJECT_ID"] = ("t_objid", K.Int), ["OBJECT_DEFINITION"] = ("t_objdef", K.Str),
        ["ASCII"] = ("unicode", K.Int), ["REVERSE"] = ("t_reverse", K.Str),
        ["COUNT"] = ("count", K.Int), ["SUM"] = ("sum", null), ["AVG"] = ("avg", null), ["MIN"] = ("min", null), ["MAX"] = ("max", null),
        ["ROW_NUMBER"] = ("row_number", K.BigInt), ["RANK"] = ("rank", K.BigInt),
        ["YEAR"] = ("t_year", K.Int), ["MONTH"] = ("t_month", K.Int), ["DAY"] = ("t_day", K.Int),
    };

    (string, ColType) Function(FunctionCall fc)
    {
        string name = fc.FunctionName.Value;
        if (fc.CallTarget is MultiPartIdentifierCallTarget mt)
        {
            string full = string.Join(".", mt.MultiPartIdentifier.Identifiers.Select(x => x.Value)) + "." + name;
            var args = fc.Parameters.Select(x => Expr(x).sql);
            return ($"t_udf({Lit(full)}{string.Concat(args.Select(a => ", " + a))})", E.FunctionType(full));
        }
        string U = name.ToUpperInvariant();
        if (U is "DATEADD" or "DATEDIFF")
        {
            string part = fc.Parameters[0] switch { ColumnReferenceExpression pc => pc.MultiPartIdentifier.Identifiers[^1].Value, IdentifierLiteral il => il.Value, var x => Expr(x).sql.Trim('\'') };
            var rest = fc.Parameters.Skip(1).Select(x => Expr(x)).ToList();
            var kind = U switch { "DATEADD" => rest[1].t.Kind == K.Date ? K.Date : K.DateTime, _ => K.Int };
            return ($"t_{U.ToLowerInvariant()}({Lit(part)}{string.Concat(rest.Select(r => ", " + r.sql))})", new(kind));
        }
        if (U is "SCOPE_IDENTITY") return (Param(F.Identity), new(K.Decimal, 0));
        // Besides DATEADD, DATEDIFF, SCOPE_IDENTITY and the names in Simple, any built-in function
        // name raises error 195 here, whereas SQL Server accepts its whole set of built-in
        // functions.
        if (!Simple.TryGetValue(U, out var map)) throw new SqlError(195, $"'{name}' is not a recognized built-in function name.", 15);
        var ps = fc.Parameters.Select(x => Expr(x)).ToList();
        string argList = string.Join(", ", ps.Select(x => x.sql));
        if (fc.UniqueRowFilter == UniqueRowFilter.Distinct) argList = "DISTINCT " + argList;
        string sql = $"{map.fn}({argList})";
        if (fc.OverClause != null)
        {
            var o = fc.OverClause;
            var parts = new List<string>();
            if (o.Partitions.Count > 0) parts.Add("PARTITION BY " + string.Join(", ", o.Partitions.Select(x => Expr(x).sql)));
            if (o.OrderByClause != null) parts.Add(OrderBy(o.OrderByClause).Trim());
            sql += " OVER (" + string.Join(" ", parts) + ")";
        }
        ColType t = U == "ISNULL" ? (ps[0].t.IsUnknown ? ps[1].t : ps[0].t) : map.kind is K k ? new(k) : U is "SUM" or "AVG" && ps.Count > 0 && ps[0].t.Kind is K.Int or K.SmallInt or K.TinyInt && !ps[0].t.IsUnknown && U == "SUM" ? new(K.Int)
            : ps.Select(x => x.t).FirstOrDefault(x => !x.IsUnknown) ?? ColType.Unknown;
        if (U == "ROUND" && t.IsUnknown) t = ColType.Unknown;
        return (sql, t);
    }

    // ---------- predicates ----------
    public string Bool(BooleanExpression b)
    {
        switch (b)
        {
            case BooleanComparisonExpression c:
                {
                    string op = c.ComparisonType switch
                    {
                        BooleanComparisonType.Equals => "=", BooleanComparisonType.GreaterThan => ">", BooleanComparisonType.LessThan => "<",
                        BooleanComparisonType.GreaterThanOrEqualTo or BooleanComparisonType.NotLessThan => ">=",
                        BooleanComparisonType.LessThanOrEqualTo or BooleanComparisonType.NotGreaterThan => "<=", _ => "<>"
                    };
                    return $"{Expr(c.FirstExpression).sql} {op} {Expr(c.SecondExpression).sql}";
                }
            case BooleanBinaryExpression bb:
                return $"({Bool(bb.FirstExpression)} {(bb.BinaryExpressionType == BooleanBinaryExpressionType.And ? "AND" : "OR")} {Bool(bb.SecondExpression)})";
            case BooleanNotExpression n: return $"NOT ({Bool(n.Expression)})";
            case BooleanParenthesisExpression p: return "(" + Bool(p.Expression) + ")";
            case BooleanIsNullExpression i: return $"{Expr(i.Expression).sql} IS {(i.IsNot ? "NOT " : "")}NULL";
            case BooleanTernaryExpression t:
                return $"{Expr(t.FirstExpression).sql} {(t.TernaryExpressionType == BooleanTernaryExpressionType.NotBetween ? "NOT " : "")}BETWEEN {Expr(t.SecondExpression).sql} AND {Expr(t.ThirdExpression).sql}";
            case LikePredicate l:
                return $"{Expr(l.FirstExpression).sql} {(l.NotDefined ? "NOT " : "")}LIKE {Expr(l.SecondExpression).sql}" + (l.EscapeExpression != null ? " ESCAPE " + Expr(l.EscapeExpression).sql : "");
            case InPredicate ip:
                return $"{Expr(ip.Expression).sql} {(ip.NotDefined ? "NOT " : "")}IN (" + (ip.Subquery != null ? Query(ip.Subquery.QueryExpression).sql : string.Join(", ", ip.Values.Select(v => Expr(v).sql))) + ")";
            case ExistsPredicate ex: return "EXISTS (" + Query(ex.Subquery.QueryExpression).sql + ")";
        }
        throw new SqlError(40000, "The stand-in does not support the predicate " + b.GetType().Name);
    }
}
