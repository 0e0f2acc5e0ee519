// Stands in for SQL Server (a stub, not a product): turns one T-SQL statement, parsed by ScriptDom,
// into SQLite SQL, and works out the SQL Server type of every expression and result column.
using System.Globalization;
using Microsoft.SqlServer.TransactSql.ScriptDom;

namespace SqlServerStandIn;

public record Col(string Name, SqlType Type, bool Identity = false, bool RowidAlias = false);

/// <summary>An expression in SQLite text with its SQL Server type (Lit: the text of a string literal).</summary>
public record E(string Sql, SqlType T, string Lit = null);

public class Translator(Session s)
{
    static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
    public readonly Dictionary<string, object> Binds = new();
    readonly Dictionary<string, string> paramNames = new(StringComparer.OrdinalIgnoreCase);
    readonly Dictionary<string, List<Col>> ctes = new(StringComparer.OrdinalIgnoreCase);

    class Source { public string Alias, Table; public List<Col> Cols; }
    class Scope { public List<Source> Sources = []; public Scope Parent; }
    Scope scope;

    public static string Q(string name) => "\"" + name.Replace("\"", "\"\"") + "\"";
    static bool Eq(string a, string b) => string.Equals(a, b, StringComparison.OrdinalIgnoreCase);
    static SqlError NotSupported(TSqlFragment f) => new(40000, $"The SQL Server stand-in does not support {f.GetType().Name.Replace("Statement", "")}: {Text(f)}");
    public static string Text(TSqlFragment f)
    {
        if (f.ScriptTokenStream == null || f.FirstTokenIndex < 0) return f.GetType().Name;
        var sb = new System.Text.StringBuilder();
        for (int i = f.FirstTokenIndex; i <= f.LastTokenIndex; i++) sb.Append(f.ScriptTokenStream[i].Text);
        var t = sb.ToString().Trim();
        return t.Length > 200 ? t[..200] + "..." : t;
    }

    // ---------------- names ----------------

    /// <summary>The SQLite name of a table, view or system view.</summary>
    public static string TableName(SchemaObjectName n)
    {
        string b = n.BaseIdentifier.Value, schema = n.SchemaIdentifier?.Value, db = n.DatabaseIdentifier?.Value;
        if (Eq(schema, "sys") || Eq(schema, "information_schema")) return (schema + "_" + b).ToLowerInvariant();
        if (Eq(b, "sysobjects") || Eq(b, "syscolumns")) return (Eq(db, "tempdb") ? "tempdb_" : "") + b.ToLowerInvariant();
        return b;
    }

    public SqlType TypeOf(DataTypeReference dt, bool castDefaults)
    {
        string name = dt.Name.BaseIdentifier.Value;
        var args = (dt as ParameterizedDataTypeReference)?.Parameters.Select(p => p is MaxLiteral ? -1 : int.Parse(p.Value, Inv)).ToArray() ?? [];
        var t = SqlType.FromName(name, args);
        if (castDefaults && args.Length == 0 && (t.IsString || t.IsBinary) && !Eq(name, "text") && !Eq(name, "ntext") && !Eq(name, "image")) t = t with { Len = 30 };
        return t;
    }

    string Bind(string varName, object value)
    {
        if (!paramNames.TryGetValue(varName, out var p)) { p = "@v" + paramNames.Count; paramNames[varName] = p; }
        Binds[p] = value;
        return p;
    }

    // ---------------- queries ----------------

    public (string Sql, List<Col> Cols) Select(SelectStatement st)
    {
        string with = Ctes(st.WithCtesAndXmlNamespaces);
        var (sql, cols) = Query(st.QueryExpression, null);
        return (with + sql, cols);
    }

    public string Ctes(WithCtesAndXmlNamespaces w)
    {
        if (w == null) return "";
        var parts = new List<string>();
        foreach (var cte in w.CommonTableExpressions)
        {
            var (sql, cols) = Query(cte.QueryExpression, null);
            if (cte.Columns.Count > 0) cols = cols.Select((c, i) => c with { Name = cte.Columns[i].Value }).ToList();
            ctes[cte.ExpressionName.Value] = cols;
            parts.Add(Q(cte.ExpressionName.Value) + (cte.Columns.Count > 0 ? "(" + string.Join(",", cte.Columns.Select(c => Q(c.Value))) + ")" : "") + " AS (" + sql + ")");
        }
        return "WITH " + string.Join(", ", parts) + " ";
    }

    /// <summary>Translates a query; assign collects "SELECT @v = expr" targets instead of result columns.</summary>
    public (string Sql, List<Col> Cols) Query(QueryExpression q, List<(string Var, E Value)> assign)
    {
        switch (q)
        {
            case QuerySpecification qs: return Spec(qs, assign);
            case QueryParenthesisExpression qp:
            {
                var (sql, cols) = Query(qp.QueryExpression, assign);
                return (Tail("SELECT * FROM (" + sql + ")", q, cols), cols);
            }
            case BinaryQueryExpression bq:
            {
                var (l, lc) = Arm(bq.FirstQueryExpression);
                var (r, rc) = Arm(bq.SecondQueryExpression);
                string op = bq.BinaryQueryExpressionType switch
                {
                    BinaryQueryExpressionType.Union => bq.All ? " UNION ALL " : " UNION ", BinaryQueryExpressionType.Except => " EXCEPT ", _ => " INTERSECT ",
                };
                var cols = lc.Select((c, i) => i < rc.Count && rc[i].Type.Precedence > c.Type.Precedence ? c with { Type = rc[i].Type } : c).ToList();
                return (Tail(l + op + r, q, cols, compound: true), cols);
            }
            default: throw NotSupported(q);
        }
    }

    (string, List<Col>) Arm(QueryExpression q)
    {
        var (sql, cols) = Query(q, null);
        bool own = q is QuerySpecification qs && (qs.TopRowFilter != null || qs.OrderByClause != null) || q is QueryParenthesisExpression;
        return (own ? "SELECT * FROM (" + sql + ")" : sql, cols);
    }

    /// <summary>ORDER BY / OFFSET of a compound or parenthesised query.</summary>
    string Tail(string sql, QueryExpression q, List<Col> cols, bool compound = false)
    {
        if (q.OrderByClause != null)
        {
            var sc = new Scope { Parent = scope, Sources = [new Source { Alias = null, Table = null, Cols = cols }] };
            var saved = scope; scope = sc;
            sql += " ORDER BY " + string.Join(", ", q.OrderByClause.OrderByElements.Select(o => OrderItem(o, compound ? cols : null)));
            scope = saved;
        }
        if (q.OffsetClause != null) sql += " LIMIT " + Expr(q.OffsetClause.FetchExpression).Sql + " OFFSET " + Expr(q.OffsetClause.OffsetExpression).Sql;
        return sql;
    }

    string OrderItem(ExpressionWithSortOrder o, List<Col> compoundCols)
    {
        string e;
        if (compoundCols != null && o.Expression is ColumnReferenceExpression cr)
        {
            string name = cr.MultiPartIdentifier.Identifiers.Last().Value;
            int i = compoundCols.FindIndex(c => Eq(c.Name, name));
            e = i >= 0 ? (i + 1).ToString(Inv) : Q(name);
        }
        else e = Expr(o.Expression).Sql;
        return e + (o.SortOrder == SortOrder.Descending ? " DESC" : "");
    }

    (string, List<Col>) Spec(QuerySpecification qs, List<(string Var, E Value)> assign)
    {
        var saved = scope;
        scope = new Scope { Parent = saved };
        try
        {
            string from = qs.FromClause == null ? "" : " FROM " + string.Join(", ", qs.FromClause.TableReferences.Select(TableRef));
            var cols = new List<Col>();
            var items = new List<string>();
            foreach (var el in qs.SelectElements)
            {
                switch (el)
                {
                    case SelectScalarExpression se:
                    {
                        var e = Expr(se.Expression);
                        string name = se.ColumnName?.Value ?? (se.Expression is ColumnReferenceExpression c ? c.MultiPartIdentifier.Identifiers.Last().Value : "");
                        items.Add(e.Sql + " AS " + Q(name.Length > 0 ? name : "__c" + items.Count));
                        cols.Add(new Col(name, e.T));
                        break;
                    }
                    case SelectStarExpression star:
                        foreach (var (sql, col) in Star(star.Qualifier)) { items.Add(sql + " AS " + Q(col.Name)); cols.Add(col); }
                        break;
                    case SelectSetVariable sv when assign != null:
                    {
                        var e = Expr(sv.Expression);
                        if (sv.AssignmentKind != AssignmentKind.Equals)
                            e = Arith(BinaryOp(sv.AssignmentKind), VarRef(sv.Variable.Name), e);
                        items.Add(e.Sql + " AS " + Q("__c" + items.Count));
                        assign.Add((sv.Variable.Name, e));
                        break;
                    }
                    default: throw NotSupported(el);
                }
            }
            string sqlText = "SELECT " + (qs.UniqueRowFilter == UniqueRowFilter.Distinct ? "DISTINCT " : "") + string.Join(", ", items) + from;
            if (qs.WhereClause != null) sqlText += " WHERE " + Bool(qs.WhereClause.SearchCondition);
            if (qs.GroupByClause != null)
                sqlText += " GROUP BY " + string.Join(", ", qs.GroupByClause.GroupingSpecifications.Select(g =>
                    g is ExpressionGroupingSpecification eg ? Expr(eg.Expression).Sql : throw NotSupported(g)));
            if (qs.HavingClause != null) sqlText += " HAVING " + Bool(qs.HavingClause.SearchCondition);
            if (qs.OrderByClause != null) sqlText += " ORDER BY " + string.Join(", ", qs.OrderByClause.OrderByElements.Select(o => OrderItem(o, null)));
            if (qs.TopRowFilter != null)
            {
                // A PERCENT row filter raises error 40000 here, whereas SQL Server's TOP (n)
                // PERCENT returns that share of the rows.
                if (qs.TopRowFilter.Percent) throw NotSupported(qs.TopRowFilter);
                sqlText += " LIMIT " + Expr(qs.TopRowFilter.Expression).Sql;
            }
            else if (qs.OffsetClause != null)
                sqlText += " LIMIT " + Expr(qs.OffsetClause.FetchExpression).Sql + " OFFSET " + Expr(qs.OffsetClause.OffsetExpression).Sql;
            return (sqlText, cols);
        }
        finally { scope = saved; }
    }

    IEnumerable<(string, Col)> Star(MultiPartIdentifier qualifier)
    {
        string qual = qualifier?.Identifiers.Last().Value;
        var found = false;
        foreach (var src in scope.Sources)
        {
            if (qual != null && !Eq(src.Alias, qual) && !Eq(src.Table, qual)) continue;
            found = true;
            foreach (var c in src.Cols) yield return (Q(src.Alias ?? src.Table) + "." + Q(c.Name), c);
        }
        if (!found) throw new SqlError(107, $"The column prefix '{qual}' does not match with a table name or alias name used in the query.");
    }

    string TableRef(TableReference t)
    {
        switch (t)
        {
            case NamedTableReference nt:
            {
                string name = TableName(nt.SchemaObject);
                string alias = nt.Alias?.Value;
                List<Col> cols = ctes.TryGetValue(name, out var cc) ? cc : s.TableColumns(name)
                    ?? throw new SqlError(208, $"Invalid object name '{string.Join(".", nt.SchemaObject.Identifiers.Select(i => i.Value))}'.");
                scope.Sources.Add(new Source { Alias = alias ?? name, Table = name, Cols = cols });
                return Q(name) + (alias != null ? " AS " + Q(alias) : "");
            }
            case VariableTableReference vt:
            {
                string alias = vt.Alias?.Value;
                var cols = s.TableColumns(vt.Variable.Name) ?? throw new SqlError(1087, $"Must declare the table variable \"{vt.Variable.Name}\".");
                scope.Sources.Add(new Source { Alias = alias ?? vt.Variable.Name, Table = vt.Variable.Name, Cols = cols });
                return Q(vt.Variable.Name) + (alias != null ? " AS " + Q(alias) : "");
            }
            case QueryDerivedTable dt:
            {
                var saved = scope;
                scope = new Scope { Parent = saved.Parent };
                var (sql, cols) = Query(dt.QueryExpression, null);
                scope = saved;
                if (dt.Columns.Count > 0) cols = cols.Select((c, i) => c with { Name = dt.Columns[i].Value }).ToList();
                scope.Sources.Add(new Source { Alias = dt.Alias.Value, Table = dt.Alias.Value, Cols = cols });
                return "(" + sql + ") AS " + Q(dt.Alias.Value);
            }
            case QualifiedJoin qj:
            {
                string l = TableRef(qj.FirstTableReference), r = TableRef(qj.SecondTableReference);
                string kind = qj.QualifiedJoinType switch
                {
                    QualifiedJoinType.Inner => " INNER JOIN ", QualifiedJoinType.LeftOuter => " LEFT JOIN ",
                    QualifiedJoinType.RightOuter => " RIGHT JOIN ", _ => " FULL JOIN ",
                };
                return l + kind + r + " ON " + Bool(qj.SearchCondition);
            }
            // CROSS JOIN is the only unqualified join accepted; CROSS APPLY and OUTER APPLY, which
            // SQL Server supports, fall through to error 40000.
            case UnqualifiedJoin uj when uj.UnqualifiedJoinType == UnqualifiedJoinType.CrossJoin:
                return TableRef(uj.FirstTableReference) + " CROSS JOIN " + TableRef(uj.SecondTableReference);
            case JoinParenthesisTableReference jp: return "(" + TableRef(jp.Join) + ")";
            default: throw NotSupported(t);
        }
    }

    // ---------------- scalar expressions ----------------

    public E Expr(ScalarExpression e)
    {
        switch (e)
        {
            case IntegerLiteral il:
                return new E(il.Value, long.TryParse(il.Value, out var lv) && lv is >= int.MinValue and <= int.MaxValue ? SqlType.Int : new SqlType(K.Decimal, 17, (byte)Math.Min(38, il.Value.Length), 0));
            case NumericLiteral nl:
            {
                string v = nl.Value;
                int dot = v.IndexOf('.');
                byte scale = (byte)(dot < 0 ? 0 : v.Length - dot - 1);
                return new E(v.StartsWith('.') ? "0" + v : v.EndsWith('.') ? v + "0" : v, new SqlType(K.Decimal, 17, (byte)Math.Max(scale + 1, v.Replace(".", "").Length), scale));
            }
            case RealLiteral rl: return new E(rl.Value, SqlType.Float);
            case MoneyLiteral ml: return new E(ml.Value.TrimStart('$'), new SqlType(K.Money));
            case StringLiteral sl:
                return new E("'" + sl.Value.Replace("'", "''") + "'", new SqlType(sl.IsNational ? K.NVarChar : K.VarChar, Math.Max(1, sl.Value.Length)), sl.Value);
            case NullLiteral: return new E("NULL", SqlType.Unknown);
            case BinaryLiteral bl: return new E("X'" + bl.Value[2..] + (bl.Value.Length % 2 == 1 ? "0" : "") + "'", new SqlType(K.VarBinary, Math.Max(1, (bl.Value.Length - 2) / 2)));
            case DefaultLiteral: return new E("DEFAULT", SqlType.Unknown);
            case VariableReference vr: return VarRef(vr.Name);
            case GlobalVariableExpression gv: return Global(gv.Name);
            case ColumnReferenceExpression cr: return Column(cr);
            case ParenthesisExpression pe: { var x = Expr(pe.Expression); return x with { Sql = "(" + x.Sql + ")" }; }
            case UnaryExpression ue:
            {
                var x = Expr(ue.Expression);
                return ue.UnaryExpressionType switch
                {
                    UnaryExpressionType.Negative => new E("-" + x.Sql, x.T), UnaryExpressionType.Positive => x,
                    _ => new E("~" + x.Sql, x.T),
                };
            }
            case BinaryExpression be: return Arith(be.BinaryExpressionType, Expr(be.FirstExpression), Expr(be.SecondExpression));
            case CastCall cc: return Cast(TypeOf(cc.DataType, true), Expr(cc.Parameter), null);
            case ConvertCall cv: return Cast(TypeOf(cv.DataType, true), Expr(cv.Parameter), cv.Style == null ? null : Expr(cv.Style));
            case TryCastCall tc: return Cast(TypeOf(tc.DataType, true), Expr(tc.Parameter), null);
            case TryConvertCall tv: return Cast(TypeOf(tv.DataType, true), Expr(tv.Parameter), tv.Style == null ? null : Expr(tv.Style));
            case LeftFunctionCall lf: { var a = Expr(lf.Parameters[0]); return new E($"ts_left({a.Sql}, {Expr(lf.Parameters[1]).Sql})", Str(a.T)); }
            case RightFunctionCall rf: { var a = Expr(rf.Parameters[0]); return new E($"ts_right({a.Sql}, {Expr(rf.Parameters[1]).Sql})", Str(a.T)); }
            case CoalesceExpression ce: { var xs = ce.Expressions.Select(Expr).ToList(); return new E("coalesce(" + string.Join(", ", xs.Select(x => x.Sql)) + ")", Widest(xs)); }
            case NullIfExpression ni: { var a = Expr(ni.FirstExpression); return new E($"nullif({a.Sql}, {Expr(ni.SecondExpression).Sql})", a.T); }
            case IIfCall ii:
            {
                var a = Expr(ii.ThenExpression); var b = Expr(ii.ElseExpression);
                return new E($"(CASE WHEN {Bool(ii.Predicate)} THEN {a.Sql} ELSE {b.Sql} END)", Widest([a, b]));
            }
            case SearchedCaseExpression sc:
            {
                var parts = new List<E>();
                string sql = "(CASE";
                foreach (var w in sc.WhenClauses) { var t = Expr(w.ThenExpression); parts.Add(t); sql += " WHEN " + Bool(w.WhenExpression) + " THEN " + t.Sql; }
                if (sc.ElseExpression != null) { var el = Expr(sc.ElseExpression); parts.Add(el); sql += " ELSE " + el.Sql; }
                return new E(sql + " END)", Widest(parts));
            }
            case SimpleCaseExpression sc:
            {
                var input = Expr(sc.InputExpression);
                var parts = new List<E>();
                string sql = "(CASE";
                foreach (var w in sc.WhenClauses)
                {
                    var t = Expr(w.ThenExpression); parts.Add(t);
                    var (a, b) = Harmonize(input, Expr(w.WhenExpression));
                    sql += " WHEN " + a + " = " + b + " THEN " + t.Sql;
                }
                if (sc.ElseExpression != null) { var el = Expr(sc.ElseExpression); parts.Add(el); sql += " ELSE " + el.Sql; }
                return new E(sql + " END)", Widest(parts));
            }
            case ScalarSubquery sq:
            {
                var (sql, cols) = Query(sq.QueryExpression, null);
                return new E("(" + sql + ")", cols.Count > 0 ? cols[0].Type : SqlType.Unknown);
            }
            case ParameterlessCall pc:
                return pc.ParameterlessCallType switch
                {
                    ParameterlessCallType.CurrentTimestamp => new E("ts_getdate()", SqlType.DateTime),
                    ParameterlessCallType.SystemUser => new E(Bind("SYSTEM_USER", s.LoginName), new SqlType(K.NVarChar, 128)),
                    _ => new E("'sa'", new SqlType(K.NVarChar, 128)),
                };
            case FunctionCall fc: return Function(fc);
            default: throw NotSupported(e);
        }
    }

    E VarRef(string name)
    {
        var v = s.GetVar(name);
        return new E(Bind(name, v.Value), v.Type);
    }

    E Global(string name) => name.ToUpperInvariant() switch
    {
        "@@IDENTITY" => new E(Bind(name, s.LastIdentity), SqlType.Identity),
        "@@ROWCOUNT" => new E(s.RowCount.ToString(Inv), SqlType.Int),
        "@@TRANCOUNT" => new E(s.TranCount.ToString(Inv), SqlType.Int),
        "@@ERROR" => new E(s.LastErrorNumber.ToString(Inv), SqlType.Int),
        "@@SPID" => new E(s.Spid.ToString(Inv), new SqlType(K.SmallInt)),
        "@@FETCH_STATUS" => new E(s.FetchStatus.ToString(Inv), SqlType.Int),
        "@@VERSION" => new E("'Microsoft SQL Server 2016 (SQL Server stand-in on SQLite)'", new SqlType(K.NVarChar, 300)),
        "@@SERVERNAME" => new E("'SqlServerStandIn'", new SqlType(K.NVarChar, 128)),
        _ => throw new SqlError(137, $"Must declare the scalar variable \"{name}\"."),
    };

    E Column(ColumnReferenceExpression c)
    {
        if (c.ColumnType == ColumnType.Wildcard) return new E("*", SqlType.Unknown);
        var ids = c.MultiPartIdentifier.Identifiers;
        string name = ids.Last().Value, qual = ids.Count >= 2 ? ids[^2].Value : null;
        // sys.foreign_keys.parent_object_id: the view's name is the table's name in the FROM clause
        if (ids.Count >= 3 && (Eq(ids[^3].Value, "sys") || Eq(ids[^3].Value, "information_schema"))) qual = (ids[^3].Value + "_" + qual).ToLowerInvariant();
        for (var sc = scope; sc != null; sc = sc.Parent)
            foreach (var src in sc.Sources)
            {
                if (qual != null && !Eq(src.Alias, qual) && !Eq(src.Table, qual)) continue;
                var col = src.Cols.Find(x => Eq(x.Name, name));
                if (col != null) return new E((qual != null || src.Alias != null ? Q(qual ?? src.Alias) + "." : "") + Q(col.Name), col.Type);
            }
        return new E((qual != null ? Q(qual) + "." : "") + Q(name), SqlType.Unknown);
    }

    static SqlType Str(SqlType t) => t.IsUnicode ? new SqlType(K.NVarChar, t.Len == 0 ? 4000 : t.Len) : new SqlType(K.VarChar, t.IsString && t.Len != 0 ? t.Len : 8000);

    static SqlType Widest(IEnumerable<E> xs)
    {
        var ts = xs.Select(x => x.T).Where(t => t.Kind != K.Unknown).ToList();
        if (ts.Count == 0) return SqlType.Unknown;
        var top = ts.OrderByDescending(t => t.Precedence).First();
        if (top.IsString) return new SqlType(top.Kind, ts.Where(t => t.IsString).Max(t => t.Len < 0 ? int.MaxValue : t.Len) is var m && m == int.MaxValue ? -1 : m);
        if (top.Kind == K.Decimal)
        {
            var ds = ts.Where(t => t.Kind == K.Decimal).ToList();
            byte sc = ds.Max(t => t.Scale);
            return new SqlType(K.Decimal, 17, (byte)Math.Min(38, ds.Max(t => t.Prec - t.Scale) + sc), sc);
        }
        return top;
    }

    static BinaryExpressionType BinaryOp(AssignmentKind k) => k switch
    {
        AssignmentKind.AddEquals => BinaryExpressionType.Add, AssignmentKind.SubtractEquals => BinaryExpressionType.Subtract,
        AssignmentKind.MultiplyEquals => BinaryExpressionType.Multiply, AssignmentKind.DivideEquals => BinaryExpressionType.Divide,
        AssignmentKind.ModEquals => BinaryExpressionType.Modulo, AssignmentKind.BitwiseAndEquals => BinaryExpressionType.BitwiseAnd,
        AssignmentKind.BitwiseOrEquals => BinaryExpressionType.BitwiseOr, _ => BinaryExpressionType.BitwiseXor,
    };

    E Arith(BinaryExpressionType op, E a, E b)
    {
        bool aStr = a.T.IsString, bStr = b.T.IsString;
        if (op == BinaryExpressionType.Add && (aStr || bStr) && !(a.T.IsNumeric || b.T.IsNumeric || a.T.IsDate || b.T.IsDate))
        {
            int len = a.T.Len < 0 || b.T.Len < 0 ? -1 : Math.Min(8000, Math.Max(1, a.T.Len) + Math.Max(1, b.T.Len));
            return new E($"({a.Sql} || {b.Sql})", new SqlType(a.T.IsUnicode || b.T.IsUnicode ? K.NVarChar : K.VarChar, len));
        }
        if ((op == BinaryExpressionType.Add || op == BinaryExpressionType.Subtract) && (a.T.IsDate || b.T.IsDate))
        {
            var (d, n) = a.T.IsDate ? (a, b) : (b, a);
            if (n.T.IsDate) return new E($"ts_dateadd('day', ts_datediff('day', '1900-01-01', {b.Sql}) * {(op == BinaryExpressionType.Add ? 1 : -1)}, {a.Sql})", SqlType.DateTime);
            return new E($"ts_dateadd('ms', round(({(op == BinaryExpressionType.Subtract ? "-" : "")}{n.Sql}) * 86400000), {d.Sql})", d.T.Kind == K.Date ? SqlType.DateTime : d.T);
        }
        string o = op switch
        {
            BinaryExpressionType.Add => "+", BinaryExpressionType.Subtract => "-", BinaryExpressionType.Multiply => "*",
            BinaryExpressionType.Divide => "/", BinaryExpressionType.Modulo => "%", BinaryExpressionType.BitwiseAnd => "&",
            BinaryExpressionType.BitwiseOr => "|", _ => "^",
        };
        if (o == "^") return new E($"(({a.Sql} | {b.Sql}) - ({a.Sql} & {b.Sql}))", Widest([a, b]));
        return new E($"({a.Sql} {o} {b.Sql})", ArithType(op, a.T, b.T));
    }

    static SqlType ArithType(BinaryExpressionType op, SqlType a, SqlType b)
    {
        if (a.IsString && !b.IsString) a = b;
        if (b.IsString && !a.IsString) b = a;
        var top = a.Precedence >= b.Precedence ? a : b;
        if (top.Kind == K.Unknown) return a.Kind == K.Unknown ? b : a;
        if (top.Kind != K.Decimal) return top.Kind == K.Bit ? SqlType.Int : top;
        SqlType Dec(SqlType t) => t.Kind == K.Decimal ? t : t.Kind is K.Money or K.SmallMoney ? new SqlType(K.Decimal, 17, 19, 4)
            : t.Kind == K.BigInt ? new SqlType(K.Decimal, 17, 19, 0) : new SqlType(K.Decimal, 17, 10, 0);
        var (x, y) = (Dec(a), Dec(b));
        int p, sc;
        switch (op)
        {
            case BinaryExpressionType.Multiply: p = x.Prec + y.Prec + 1; sc = x.Scale + y.Scale; break;
            case BinaryExpressionType.Divide: sc = Math.Max(6, x.Scale + y.Prec + 1); p = x.Prec - x.Scale + y.Scale + sc; break;
            default: sc = Math.Max(x.Scale, y.Scale); p = Math.Max(x.Prec - x.Scale, y.Prec - y.Scale) + sc + 1; break;
        }
        if (p > 38) { sc = Math.Max(Math.Min(sc, 6), sc - (p - 38)); p = 38; }
        return new SqlType(K.Decimal, 17, (byte)p, (byte)sc);
    }

    E Cast(SqlType target, E x, E style)
    {
        if (style == null)
        {
            if (target.Kind is K.Int or K.BigInt or K.SmallInt or K.TinyInt && x.T.IsNumeric && !x.T.IsInteger) return new E($"CAST({x.Sql} AS INTEGER)", target);
            if (target.IsInteger && x.T.IsInteger) return x with { T = target };
            if (target.Kind is K.Float or K.Real && x.T.IsNumeric) return new E($"CAST({x.Sql} AS REAL)", target);
        }
        if (target.IsDate && x.Lit != null && style == null && SqlType.TryParseDate(x.Lit, out var d))
            return new E("'" + SqlType.DateText(target.Kind == K.Date ? d.Date : d) + "'", target);
        return new E($"ts_cast({x.Sql}, '{target.TsqlName}', {style?.Sql ?? "NULL"}, '{x.T.TsqlName}')", target);
    }

    static readonly HashSet<string> DateParts = new(StringComparer.OrdinalIgnoreCase)
    {
        "year", "yy", "yyyy", "quarter", "qq", "q", "month", "mm", "m", "dayofyear", "dy", "y", "day", "dd", "d", "week", "wk", "ww",
        "weekday", "dw", "w", "hour", "hh", "minute", "mi", "n", "second", "ss", "s", "millisecond", "ms",
    };

    string DatePartArg(ScalarExpression e)
    {
        string p = e switch
        {
            ColumnReferenceExpression c when c.MultiPartIdentifier.Count == 1 => c.MultiPartIdentifier[0].Value,
            IdentifierLiteral il => il.Value,
            StringLiteral sl => sl.Value,
            _ => null,
        };
        if (p == null || !DateParts.Contains(p)) throw new SqlError(155, $"'{Text(e)}' is not a recognized datepart option.");
        return "'" + p.ToLowerInvariant() + "'";
    }

    E Function(FunctionCall f)
    {
        // A qualified call such as dbo.f(x) always fails here, since user-defined functions are
        // not supported, while SQL Server would run the function.
        if (f.CallTarget != null) throw new SqlError(4121, $"Cannot find either column \"{Text(f.CallTarget)}\" or the user-defined function or aggregate \"{Text(f)}\", or the name is ambiguous.");
        string name = f.FunctionName.Value.ToUpperInvariant();
        var ps = f.Parameters;
        E P(int i) => Expr(ps[i]);
        string Args(int from = 0) => string.Join(", ", ps.Skip(from).Select(p => Expr(p).Sql));
        string distinct = f.UniqueRowFilter == UniqueRowFilter.Distinct ? "DISTINCT " : "";
        if (f.OverClause != null) return Window(f, name);
        switch (name)
        {
            case "ISNULL": { var a = P(0); var b = P(1); return new E($"ifnull({a.Sql}, {b.Sql})", a.T.Kind == K.Unknown ? b.T : a.T); }
            case "GETDATE": case "SYSDATETIME": case "CURRENT_TIMESTAMP": case "GETUTCDATE": case "SYSUTCDATETIME":
                // GETUTCDATE and SYSUTCDATETIME emit the same ts_getdate() call as GETDATE, so
                // they give the same value as the local-time functions, whereas SQL Server returns
                // UTC for them.
                return new E("ts_getdate()", name.StartsWith("SYS") ? new SqlType(K.DateTime2, 0, 0, 7) : SqlType.DateTime);
            case "DATEADD": { var d = P(2); return new E($"ts_dateadd({DatePartArg(ps[0])}, {P(1).Sql}, {d.Sql})", d.T.IsDate ? d.T : SqlType.DateTime); }
            case "DATEDIFF": return new E($"ts_datediff({DatePartArg(ps[0])}, {P(1).Sql}, {P(2).Sql})", SqlType.Int);
            case "DATEPART": return new E($"ts_datepart({DatePartArg(ps[0])}, {P(1).Sql})", SqlType.Int);
            case "DATENAME": return new E($"ts_datename({DatePartArg(ps[0])}, {P(1).Sql})", new SqlType(K.NVarChar, 30));
            case "YEAR": case "MONTH": case "DAY": return new E($"ts_datepart('{name.ToLowerInvariant()}', {P(0).Sql})", SqlType.Int);
            case "EOMONTH": return new E($"ts_dateadd('day', -1, ts_dateadd('month', 1, ts_cast({P(0).Sql}, 'date', NULL, '')) )", SqlType.Date);
            case "LEN": return new E($"ts_len({P(0).Sql})", SqlType.Int);
            case "DATALENGTH": return new E($"ts_datalength({P(0).Sql})", SqlType.Int);
            case "SUBSTRING": { var a = P(0); return new E($"ts_substring({a.Sql}, {P(1).Sql}, {P(2).Sql})", Str(a.T)); }
            case "UPPER": case "LOWER": { var a = P(0); return new E($"{name.ToLowerInvariant()}({a.Sql})", Str(a.T)); }
            case "LTRIM": case "RTRIM": case "TRIM": { var a = P(0); return new E($"{name.ToLowerInvariant()}({a.Sql}, ' ')", Str(a.T)); }
            case "REPLACE": { var a = P(0); return new E($"ts_replace({a.Sql}, {P(1).Sql}, {P(2).Sql})", Str(a.T) with { Len = -1 }); }
            case "REPLICATE": { var a = P(0); return new E($"ts_replicate({a.Sql}, {P(1).Sql})", Str(a.T) with { Len = -1 }); }
            case "SPACE": return new E($"ts_space({P(0).Sql})", new SqlType(K.VarChar, 8000));
            case "CHARINDEX": return new E($"ts_charindex({Args()})", SqlType.Int);
            case "STUFF": { var a = P(0); return new E($"ts_stuff({Args()})", Str(a.T) with { Len = -1 }); }
            case "REVERSE": { var a = P(0); return new E($"ts_reverse({a.Sql})", Str(a.T)); }
            case "CONCAT": return new E($"ts_concat({Args()})", new SqlType(K.NVarChar, -1));
            // SQLite's char() maps a number to the Unicode character with that code point, whereas
            // SQL Server's CHAR uses the database code page and returns NULL outside 0 to 255.
            case "CHAR": return new E($"char({P(0).Sql})", new SqlType(K.Char, 1));
            case "NCHAR": return new E($"char({P(0).Sql})", new SqlType(K.NChar, 1));
            // ASCII is computed with unicode(), so for a non-ASCII character it gives the Unicode
            // code point rather than the code-page byte that SQL Server's ASCII returns.
            case "ASCII": case "UNICODE": return new E($"unicode({P(0).Sql})", SqlType.Int);
            case "ROUND": { var a = P(0); return new E($"ts_round({Args()})", a.T); }
            case "ABS": { var a = P(0); return new E($"abs({a.Sql})", a.T); }
            case "FLOOR": case "CEILING": case "SIGN": { var a = P(0); return new E($"ts_{name.ToLowerInvariant()}({a.Sql})", a.T.Kind == K.Decimal ? a.T with { Scale = 0 } : a.T); }
            case "POWER": { var a = P(0); return new E($"ts_power({Args()})", a.T.IsInteger ? SqlType.Int : a.T); }
            case "SQRT": return new E($"ts_sqrt({P(0).Sql})", SqlType.Float);
            case "COUNT": case "COUNT_BIG":
                return new E(ps.Count == 1 && ps[0] is ColumnReferenceExpression { ColumnType: ColumnType.Wildcard } ? "count(*)" : $"count({distinct}{P(0).Sql})",
                    name == "COUNT" ? SqlType.Int : SqlType.BigInt);
            case "SUM": case "AVG":
            {
                var a = P(0);
                var t = a.T.Kind switch
                {
                    K.Bit or K.TinyInt or K.SmallInt or K.Int => SqlType.Int, K.BigInt => SqlType.BigInt,
                    K.Decimal => new SqlType(K.Decimal, 17, 38, name == "AVG" ? Math.Max(a.T.Scale, (byte)6) : a.T.Scale),
                    K.Money or K.SmallMoney => new SqlType(K.Money), K.Real => SqlType.Float, _ => a.T,
                };
                string sql = $"{name.ToLowerInvariant()}({distinct}{a.Sql})";
                return new E(name == "AVG" && t.IsInteger ? $"CAST({sql} AS INTEGER)" : sql, t);
            }
            case "MIN": case "MAX": { var a = P(0); return new E($"{name.ToLowerInvariant()}({distinct}{a.Sql})", a.T); }
            case "ISNUMERIC": return new E($"ts_isnumeric({P(0).Sql})", SqlType.Int);
            case "ISDATE": return new E($"ts_isdate({P(0).Sql})", SqlType.Int);
            case "SCOPE_IDENTITY": return new E(Bind("SCOPE_IDENTITY()", s.LastIdentity), SqlType.Identity);
            // IDENT_CURRENT, OBJECT_ID, CURSOR_STATUS and COL_LENGTH accept only string literal
            // arguments here; a variable or other expression fails the cast. SQL Server accepts
            // any character expression, and here the lookup happens while the statement is
            // translated, not when it runs.
            case "IDENT_CURRENT": return new E(Bind("IDENT_CURRENT", s.IdentCurrent(((StringLiteral)ps[0]).Value)), SqlType.Identity);
            case "NEWID": return new E("ts_newid()", SqlType.Guid);
            case "OBJECT_ID": return new E(s.ObjectId(((StringLiteral)ps[0]).Value)?.ToString(Inv) ?? "NULL", SqlType.Int);
            case "CURSOR_STATUS": return new E("(" + s.CursorStatus(((StringLiteral)ps[0]).Value, ((StringLiteral)ps[1]).Value).ToString(Inv) + ")", SqlType.Int);
            case "OBJECT_NAME": return new E($"(SELECT name FROM sys_objects WHERE object_id = {P(0).Sql})", new SqlType(K.NVarChar, 128));
            case "COL_LENGTH":
                // Every type without a length gives 8 here, and nvarchar gives its length in
                // characters. SQL Server's COL_LENGTH returns bytes instead: 4 for int, 100 for
                // nvarchar(50).
                return new E(s.TableColumns(((StringLiteral)ps[0]).Value)?.Find(c => Eq(c.Name, ((StringLiteral)ps[1]).Value)) is { } col ? (col.Type.Len != 0 ? col.Type.Len : 8).ToString(Inv) : "NULL", new SqlType(K.SmallInt));
            case "DB_NAME": return new E("'" + s.Database.Replace("'", "''") + "'", new SqlType(K.NVarChar, 128));
            case "SUSER_NAME": case "SUSER_SNAME": case "SYSTEM_USER": return new E(Bind("SYSTEM_USER", s.LoginName), new SqlType(K.NVarChar, 128));
            // USER_NAME, HOST_NAME, APP_NAME and CURRENT_USER all return the fixed text 'sa' here,
            // whereas SQL Server returns the actual user, client host and application names.
            case "USER_NAME": case "HOST_NAME": case "APP_NAME": case "CURRENT_USER":
                return new E("'sa'", new SqlType(K.NVarChar, 128));
            case "ERROR_MESSAGE": return new E(Bind("ERROR_MESSAGE()", s.CatchError?.Message), new SqlType(K.NVarChar, 4000));
            case "ERROR_NUMBER": return new E(Bind("ERROR_NUMBER()", (long?)s.CatchError?.Number), SqlType.Int);
            case "ERROR_SEVERITY": return new E(Bind("ERROR_SEVERITY()", (long?)s.CatchError?.Severity), SqlType.Int);
            case "ERROR_STATE": return new E(Bind("ERROR_STATE()", (long?)s.CatchError?.State), SqlType.Int);
            // Inside a CATCH block ERROR_LINE is always 1 here, whereas SQL Server reports the
            // line where the error occurred.
            case "ERROR_LINE": return new E(s.CatchError == null ? "NULL" : "1", SqlType.Int);
            // ERROR_PROCEDURE is always NULL here, whereas SQL Server returns the name of the
            // procedure or trigger in which the error was raised.
            case "ERROR_PROCEDURE": return new E("NULL", new SqlType(K.NVarChar, 128));
            case "BINARY_CHECKSUM": case "CHECKSUM":
            {
                var args = ps.Count == 1 && ps[0] is ColumnReferenceExpression { ColumnType: ColumnType.Wildcard }
                    ? Star(null).Select(x => x.Item1) : ps.Select(p => Expr(p).Sql);
                return new E($"ts_checksum({string.Join(", ", args)})", SqlType.Int);
            }
            case "CHECKSUM_AGG": return new E($"ts_checksum_agg({distinct}{P(0).Sql})", SqlType.Int);
            case "FORMAT": { var a = P(0); return new E($"ts_format({Args()}{(ps.Count == 2 ? ", NULL" : "")}, '{a.T.TsqlName}')", new SqlType(K.NVarChar, 4000)); }
            case "STR":
            {
                var a = P(0);
                string len = ps.Count > 1 ? P(1).Sql : "10", dec = ps.Count > 2 ? P(2).Sql : "0";
                // The result type stays varchar(10) whatever length is passed. printf widens the
                // text when the number does not fit, whereas SQL Server's STR returns varchar of
                // the requested length and fills it with asterisks in that case.
                return new E($"printf('%*.*f', {len}, {dec}, {a.Sql})", new SqlType(K.VarChar, 10));
            }
            default:
                throw new SqlError(195, $"'{f.FunctionName.Value}' is not a recognized built-in function name.");
        }
    }

    E Window(FunctionCall f, string name)
    {
        var o = f.OverClause;
        string over = "";
        if (o.Partitions.Count > 0) over += "PARTITION BY " + string.Join(", ", o.Partitions.Select(p => Expr(p).Sql));
        if (o.OrderByClause != null) over += (over.Length > 0 ? " " : "") + "ORDER BY " + string.Join(", ", o.OrderByClause.OrderByElements.Select(x => OrderItem(x, null)));
        var args = f.Parameters.Select(p => p is ColumnReferenceExpression { ColumnType: ColumnType.Wildcard } ? new E("*", SqlType.Unknown) : Expr(p)).ToList();
        var t = name switch
        {
            "ROW_NUMBER" or "RANK" or "DENSE_RANK" or "NTILE" or "COUNT_BIG" => SqlType.BigInt, "COUNT" => SqlType.Int,
            _ => args.Count > 0 ? args[0].T : SqlType.Unknown,
        };
        return new E($"{name.ToLowerInvariant()}({string.Join(", ", args.Select(a => a.Sql))}) OVER ({over})", t);
    }

    // ---------------- predicates ----------------

    /// <summary>Makes a string compared with a date comparable (dates are kept as 'yyyy-MM-dd HH:mm:ss.fff').</summary>
    (string, string) Harmonize(E a, E b)
    {
        string Fix(E x, SqlType other)
        {
            if (!other.IsDate || !x.T.IsString) return x.Sql;
            if (x.Lit != null && SqlType.TryParseDate(x.Lit, out var d)) return "'" + SqlType.DateText(d) + "'";
            return $"ts_cast({x.Sql}, 'datetime', NULL, '')";
        }
        return (Fix(a, b.T), Fix(b, a.T));
    }

    public string Bool(BooleanExpression b)
    {
        switch (b)
        {
            case BooleanComparisonExpression c:
            {
                var (ex, ey) = (Expr(c.FirstExpression), Expr(c.SecondExpression));
                var (x, y) = Harmonize(ex, ey);
                string op = c.ComparisonType switch
                {
                    BooleanComparisonType.Equals => "=", BooleanComparisonType.GreaterThan => ">", BooleanComparisonType.LessThan => "<",
                    BooleanComparisonType.GreaterThanOrEqualTo or BooleanComparisonType.NotLessThan => ">=",
                    BooleanComparisonType.LessThanOrEqualTo or BooleanComparisonType.NotGreaterThan => "<=", _ => "<>",
                };
                // Text compares as the database's case- and accent-insensitive collation says, also where neither side is a
                // column that carries it (a literal, SYSTEM_USER, a catalog view).
                return $"{x} {op} {y}" + (ex.T.IsString || ey.T.IsString ? " COLLATE CIAI" : "");
            }
            case BooleanBinaryExpression bb:
                return Bool(bb.FirstExpression) + (bb.BinaryExpressionType == BooleanBinaryExpressionType.And ? " AND " : " OR ") + Bool(bb.SecondExpression);
            case BooleanNotExpression n: return "NOT (" + Bool(n.Expression) + ")";
            case BooleanParenthesisExpression p: return "(" + Bool(p.Expression) + ")";
            case BooleanIsNullExpression isn: return Expr(isn.Expression).Sql + (isn.IsNot ? " IS NOT NULL" : " IS NULL");
            case BooleanTernaryExpression t:
            {
                var a = Expr(t.FirstExpression);
                var (x, lo) = Harmonize(a, Expr(t.SecondExpression));
                var (_, hi) = Harmonize(a, Expr(t.ThirdExpression));
                return $"{x}{(t.TernaryExpressionType == BooleanTernaryExpressionType.NotBetween ? " NOT" : "")} BETWEEN {lo} AND {hi}";
            }
            case InPredicate ip:
            {
                var a = Expr(ip.Expression);
                var values = ip.Subquery != null ? null : ip.Values.Select(Expr).ToList();
                string list = ip.Subquery != null ? Query(ip.Subquery.QueryExpression, null).Sql
                    : string.Join(", ", values.Select(v => Harmonize(a, v).Item2));
                bool text = a.T.IsString || values != null && values.Any(v => v.T.IsString);
                return $"{a.Sql}{(text ? " COLLATE CIAI" : "")}{(ip.NotDefined ? " NOT" : "")} IN ({list})";
            }
            case LikePredicate lp:
                return $"{Expr(lp.FirstExpression).Sql}{(lp.NotDefined ? " NOT" : "")} LIKE {Expr(lp.SecondExpression).Sql}" +
                       (lp.EscapeExpression != null ? " ESCAPE " + Expr(lp.EscapeExpression).Sql : "");
            case ExistsPredicate ep: return "EXISTS (" + Query(ep.Subquery.QueryExpression, null).Sql + ")";
            // Only = ANY and = SOME are translated, as IN. Other comparison operators and = ALL
            // raise error 40000 here, whereas SQL Server evaluates them all.
            case SubqueryComparisonPredicate sp when sp.ComparisonType == BooleanComparisonType.Equals && sp.SubqueryComparisonPredicateType != SubqueryComparisonPredicateType.All:
                return $"{Expr(sp.Expression).Sql} IN ({Query(sp.Subquery.QueryExpression, null).Sql})";
            default: throw NotSupported(b);
        }
    }

    // ---------------- data modification ----------------

    public string InsertTarget(TableReference t, out List<Col> cols)
    {
        string name = t switch
        {
            NamedTableReference nt => TableName(nt.SchemaObject),
            VariableTableReference vt => vt.Variable.Name,
            _ => throw NotSupported(t),
        };
        cols = s.TableColumns(name) ?? throw new SqlError(208, $"Invalid object name '{name}'.");
        return name;
    }

    /// <summary>A value going into a column: a string for a date column becomes a date.</summary>
    /// <summary>A value going into a column, converted as SQL Server would store it: a string into a date,
    /// a number rounded to the column's scale or cut to an integer.</summary>
    static string ForColumn(E v, SqlType col)
    {
        if (col.IsDate && v.T.IsString)
            return v.Lit != null && SqlType.TryParseDate(v.Lit, out var d) ? "'" + SqlType.DateText(col.Kind == K.Date ? d.Date : d) + "'" : $"ts_cast({v.Sql}, '{col.TsqlName}', NULL, '')";
        if (col.Kind == K.Date && v.T.IsDate && v.T.Kind != K.Date) return $"ts_cast({v.Sql}, 'date', NULL, '')";
        if (v.Sql == "NULL" || v.T.IsInteger) return v.Sql;
        if (col.Kind is K.Decimal or K.Money or K.SmallMoney && !(v.T.Kind == K.Decimal && v.T.Scale <= col.Scale))
            return $"ts_round({v.Sql}, {(col.Kind == K.Decimal ? col.Scale : 4)})";
        if (col.IsInteger && col.Kind != K.Bit && (v.T.IsNumeric || v.T.Kind == K.Unknown)) return $"CAST({v.Sql} AS INTEGER)";
        return v.Sql;
    }

    public string Insert(InsertSpecification ins, out string table)
    {
        // OUTPUT and OUTPUT INTO raise error 40000 here in INSERT, UPDATE and DELETE, whereas SQL
        // Server returns or stores the affected rows.
        if (ins.OutputClause != null || ins.OutputIntoClause != null) throw NotSupported(ins.OutputClause ?? (TSqlFragment)ins.OutputIntoClause);
        table = InsertTarget(ins.Target, out var all);
        var cols = ins.Columns.Count > 0
            ? ins.Columns.Select(c => { var n = c.MultiPartIdentifier.Identifiers.Last().Value; return all.Find(x => Eq(x.Name, n)) ?? throw new SqlError(207, $"Invalid column name '{n}'."); }).ToList()
            : all.Where(c => !c.Identity).ToList();
        string head = "INSERT INTO " + Q(table);
        switch (ins.InsertSource)
        {
            case ValuesInsertSource vs:
            {
                if (vs.IsDefaultValues) return head + " DEFAULT VALUES";
                var rows = new List<string>();
                foreach (var row in vs.RowValues)
                {
                    if (row.ColumnValues.Count != cols.Count)
                        throw new SqlError(110, "There are fewer columns in the INSERT statement than values specified in the VALUES clause. The number of values in the VALUES clause must match the number of columns specified in the INSERT statement.");
                    // A DEFAULT keyword in a VALUES row is sent as NULL, so the column's default
                    // value is not applied, whereas SQL Server inserts the column's declared
                    // default.
                    rows.Add("(" + string.Join(", ", row.ColumnValues.Select((v, i) => v is DefaultLiteral ? "NULL" : ForColumn(Expr(v), cols[i].Type))) + ")");
                }
                return head + " (" + string.Join(", ", cols.Select(c => Q(c.Name))) + ") VALUES " + string.Join(", ", rows);
            }
            case SelectInsertSource ss:
            {
                var (sql, qcols) = Query(ss.Select, null);
                if (qcols.Count != cols.Count) throw new SqlError(120, "The select list for the INSERT statement contains fewer items than the insert list. The number of SELECT values must match the number of INSERT columns.");
                if (qcols.Select((c, i) => ForColumn(new E("x", c.Type), cols[i].Type) != "x").Any(x => x))
                    sql = "WITH \"__q\"(" + string.Join(", ", qcols.Select((_, i) => Q("__i" + i))) + ") AS (" + sql + ") SELECT " +
                          string.Join(", ", qcols.Select((c, i) => ForColumn(new E(Q("__i" + i), c.Type), cols[i].Type))) + " FROM \"__q\"";
                return head + " (" + string.Join(", ", cols.Select(c => Q(c.Name))) + ") " + sql;
            }
            default: throw NotSupported(ins.InsertSource);
        }
    }

    /// <summary>Finds the table of the FROM clause that an UPDATE/DELETE target names (by alias or table name).</summary>
    string TargetAlias(TableReference target)
    {
        string n = target switch { NamedTableReference nt => TableName(nt.SchemaObject), VariableTableReference vt => vt.Variable.Name, _ => throw NotSupported(target) };
        var src = scope.Sources.Find(x => Eq(x.Alias, n)) ?? scope.Sources.Find(x => Eq(x.Table, n))
            ?? throw new SqlError(208, $"Invalid object name '{n}'.");
        return src.Alias;
    }

    public string Update(UpdateSpecification up, out string table)
    {
        if (up.OutputClause != null || up.OutputIntoClause != null) throw NotSupported(up.OutputClause ?? (TSqlFragment)up.OutputIntoClause);
        var saved = scope;
        scope = new Scope { Parent = saved };
        try
        {
            string from = null, alias = null;
            List<Col> cols;
            if (up.FromClause != null)
            {
                from = string.Join(", ", up.FromClause.TableReferences.Select(TableRef));
                alias = TargetAlias(up.Target);
                var src = scope.Sources.Find(x => x.Alias == alias);
                table = src.Table; cols = src.Cols;
            }
            else
            {
                table = InsertTarget(up.Target, out cols);
                scope.Sources.Add(new Source { Alias = table, Table = table, Cols = cols });
            }
            var sets = new List<(string Col, string Val)>();
            foreach (var sc in up.SetClauses)
            {
                // UPDATE ... SET @var = expression and SET @var = column = expression raise error
                // 40000 here, while SQL Server allows them.
                if (sc is not AssignmentSetClause a || a.Column == null || a.Variable != null) throw NotSupported(sc);
                string cn = a.Column.MultiPartIdentifier.Identifiers.Last().Value;
                var col = cols.Find(c => Eq(c.Name, cn)) ?? throw new SqlError(207, $"Invalid column name '{cn}'.");
                var v = Expr(a.NewValue);
                if (a.AssignmentKind != AssignmentKind.Equals) v = Arith(BinaryOp(a.AssignmentKind), Column(a.Column), v);
                sets.Add((Q(col.Name), ForColumn(v, col.Type)));
            }
            string where = up.WhereClause == null ? null : Bool(up.WhereClause.SearchCondition);
            string limit = up.TopRowFilter == null ? "" : " LIMIT " + Expr(up.TopRowFilter.Expression).Sql;
            if (from == null)
            {
                string sql = "UPDATE " + Q(table) + " SET " + string.Join(", ", sets.Select(x => x.Col + " = " + x.Val));
                if (limit.Length > 0) return sql + " WHERE rowid IN (SELECT rowid FROM " + Q(table) + (where != null ? " WHERE " + where : "") + limit + ")";
                return sql + (where != null ? " WHERE " + where : "");
            }
            string inner = "SELECT " + Q(alias) + ".rowid AS \"__rid\"" + string.Concat(sets.Select((x, i) => ", " + x.Val + " AS \"__v" + i + "\"")) +
                           " FROM " + from + (where != null ? " WHERE " + where : "") + limit;
            return "UPDATE " + Q(table) + " SET " + string.Join(", ", sets.Select((x, i) => x.Col + " = \"__u\".\"__v" + i + "\"")) +
                   " FROM (" + inner + ") AS \"__u\" WHERE " + Q(table) + ".rowid = \"__u\".\"__rid\"";
        }
        finally { scope = saved; }
    }

    public string Delete(DeleteSpecification del, out string table)
    {
        if (del.OutputClause != null || del.OutputIntoClause != null) throw NotSupported(del.OutputClause ?? (TSqlFragment)del.OutputIntoClause);
        var saved = scope;
        scope = new Scope { Parent = saved };
        try
        {
            if (del.FromClause == null)
            {
                table = InsertTarget(del.Target, out var cols);
                scope.Sources.Add(new Source { Alias = table, Table = table, Cols = cols });
                string where = del.WhereClause == null ? "" : " WHERE " + Bool(del.WhereClause.SearchCondition);
                if (del.TopRowFilter != null)
                    return $"DELETE FROM {Q(table)} WHERE rowid IN (SELECT rowid FROM {Q(table)}{where} LIMIT {Expr(del.TopRowFilter.Expression).Sql})";
                return "DELETE FROM " + Q(table) + where;
            }
            string from = string.Join(", ", del.FromClause.TableReferences.Select(TableRef));
            string alias = TargetAlias(del.Target);
            table = scope.Sources.Find(x => x.Alias == alias).Table;
            string w = del.WhereClause == null ? "" : " WHERE " + Bool(del.WhereClause.SearchCondition);
            string top = del.TopRowFilter == null ? "" : " LIMIT " + Expr(del.TopRowFilter.Expression).Sql;
            return $"DELETE FROM {Q(table)} WHERE rowid IN (SELECT {Q(alias)}.rowid FROM {from}{w}{top})";
        }
        finally { scope = saved; }
    }

    // ---------------- DDL ----------------

    /// <summary>CREATE TABLE (also DECLARE @t TABLE): returns the SQLite statements to run.</summary>
    public List<string> CreateTable(string name, TableDefinition def, bool temp)
    {
        var pk = def.TableConstraints.OfType<UniqueConstraintDefinition>().FirstOrDefault(u => u.IsPrimaryKey);
        var pkCols = pk?.Columns.Select(c => c.Column.MultiPartIdentifier.Identifiers.Last().Value).ToList() ?? [];
        var inlinePk = def.ColumnDefinitions.FirstOrDefault(c => c.Constraints.OfType<UniqueConstraintDefinition>().Any(u => u.IsPrimaryKey));
        if (inlinePk != null) pkCols = [inlinePk.ColumnIdentifier.Value];
        var parts = new List<string>();
        var after = new List<string>();
        bool rowidPk = false;
        foreach (var c in def.ColumnDefinitions)
        {
            // Computed columns raise error 40000 here, whereas SQL Server creates them.
            if (c.ComputedColumnExpression != null) throw NotSupported(c);
            string cn = c.ColumnIdentifier.Value;
            var t = TypeOf(c.DataType, false);
            if (c.IdentityOptions != null && pkCols.Count == 1 && Eq(pkCols[0], cn))
            {
                // The identity increment is never read, so values always rise by one here, whereas
                // SQL Server steps by the declared increment.
                parts.Add(Q(cn) + " INTEGER PRIMARY KEY AUTOINCREMENT");
                rowidPk = true;
                long seed = c.IdentityOptions.IdentitySeed is Literal sl ? long.Parse(sl.Value, Inv) : 1;
                if (seed != 1 && !temp) after.Add($"INSERT INTO sqlite_sequence(name, seq) VALUES ('{name.Replace("'", "''")}', {seed - 1})");
                continue;
            }
            string decl = Q(cn) + " " + t.SqliteDecl;
            if (c.IdentityOptions != null)
            {
                long seed = c.IdentityOptions.IdentitySeed is Literal sl ? long.Parse(sl.Value, Inv) : 1;
                parts.Add(decl + " identity");
                // The trigger assigns the current maximum plus one, so a deleted top value is
                // handed out again, and the increment is ignored. SQL Server instead continues
                // from the last generated value in steps of the declared increment.
                after.Add($"CREATE {(temp ? "TEMP " : "")}TRIGGER {Q(name + "__identity")} AFTER INSERT ON {Q(name)} FOR EACH ROW WHEN NEW.{Q(cn)} IS NULL BEGIN " +
                          $"UPDATE {Q(name)} SET {Q(cn)} = (SELECT ifnull(max({Q(cn)}), {seed - 1}) + 1 FROM {Q(name)}) WHERE rowid = NEW.rowid; END");
                continue;
            }
            parts.Add(decl + ColumnRest(c, t, forAdd: false));
        }
        if (pkCols.Count > 0 && !rowidPk) parts.Add("PRIMARY KEY (" + string.Join(", ", pkCols.Select(Q)) + ")");
        foreach (var u in def.TableConstraints.OfType<UniqueConstraintDefinition>().Where(u => !u.IsPrimaryKey))
            parts.Add("UNIQUE (" + string.Join(", ", u.Columns.Select(x => Q(x.Column.MultiPartIdentifier.Identifiers.Last().Value))) + ")");
        foreach (var c in def.ColumnDefinitions)
            foreach (var u in c.Constraints.OfType<UniqueConstraintDefinition>().Where(u => !u.IsPrimaryKey))
                parts.Add("UNIQUE (" + Q(c.ColumnIdentifier.Value) + ")");
        var list = new List<string> { $"CREATE {(temp ? "TEMP " : "")}TABLE {Q(name)} ({string.Join(", ", parts)})" };
        list.AddRange(after);
        return list;
    }

    /// <summary>COLLATE, NOT NULL and DEFAULT of a column (foreign keys and checks are not kept).</summary>
    public string ColumnRest(ColumnDefinition c, SqlType t, bool forAdd)
    {
        string r = t.IsString ? " COLLATE CIAI" : "";
        var def = c.DefaultConstraint?.Expression ?? c.Constraints.OfType<DefaultConstraintDefinition>().FirstOrDefault()?.Expression;
        string defSql = null;
        if (def != null)
        {
            var e = Expr(def);
            // When translating an added column (forAdd), any default whose SQL contains a
            // parenthesis, such as GETDATE(), is dropped. A default is also dropped whenever the
            // translation has bound a variable. SQL Server keeps such defaults. Because of the NOT
            // NULL rule that follows, dropping the default also drops NOT NULL for an added
            // column.
            if (Binds.Count == 0 && !(forAdd && e.Sql.Contains('('))) defSql = e.Lit != null && t.IsDate && SqlType.TryParseDate(e.Lit, out var d) ? "'" + SqlType.DateText(d) + "'" : e.Sql;
        }
        bool notNull = c.Constraints.OfType<NullableConstraintDefinition>().Any(n => !n.Nullable);
        if (notNull && (!forAdd || defSql != null)) r += " NOT NULL";
        if (defSql != null) r += " DEFAULT (" + defSql + ")";
        return r;
    }
}
