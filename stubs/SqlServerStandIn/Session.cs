// Stands in for SQL Server (a stub, not a product): one client connection. Runs T-SQL batches, RPC
// calls and transaction requests statement by statement on its own SQLite connection, and writes
// the result sets, row counts and errors as TDS tokens.
using Microsoft.Data.Sqlite;
using Microsoft.SqlServer.TransactSql.ScriptDom;
using SQLitePCL;

namespace SqlServerStandIn;

public class Var(SqlType type, object value)
{
    public SqlType Type = type;
    public object Value = value;
}

public partial class Session : IDisposable
{
    static int nextSpid = 50;
    static long nextTranId;
    static int ddlVersion;
    public static bool Verbose;

    public readonly int Spid = Interlocked.Increment(ref nextSpid);
    public SqliteConnection Conn;
    sqlite3 db;
    public TokenWriter Out = new();
    public string Database;
    /// <summary>The login of the connection (SYSTEM_USER).</summary>
    public string LoginName = "sa";
    readonly string loginDatabase;

    public int TranCount;
    long tranId;
    readonly List<string> savepoints = [];
    public object LastIdentity;
    public long RowCount;
    public int LastErrorNumber;
    public SqlError CatchError;
    bool noCount, inProc;
    Dictionary<string, Var> vars = new(StringComparer.OrdinalIgnoreCase);
    readonly Dictionary<string, List<Col>> tableCache = new(StringComparer.OrdinalIgnoreCase);
    int cacheVersion = -1;

    class ReturnSignal(int value) : Exception { public int Value = value; }
    class BreakSignal : Exception;
    class ContinueSignal : Exception;

    public Session(string path, string database)
    {
        Database = loginDatabase = string.IsNullOrEmpty(database) ? "master" : database;
        Conn = new SqliteConnection(new SqliteConnectionStringBuilder { DataSource = FileOf(path, Database), Pooling = false }.ToString());
        Conn.Open();
        db = Conn.Handle;
        Functions.Register(Conn);
        // A statement waiting for a lock gives up after 15 seconds here and is reported as error
        // 1222 (see Error). SQL Server waits without limit unless SET LOCK_TIMEOUT is used.
        Run("PRAGMA busy_timeout = 15000");
        Run("CREATE TABLE IF NOT EXISTS __standin_procedures (name TEXT PRIMARY KEY COLLATE NOCASE, definition TEXT)");
        CreateCatalog();
        const string objs = "SELECT name, ts_objid(name) AS id, CASE type WHEN 'view' THEN 'V' ELSE 'U' END AS xtype, CASE type WHEN 'view' THEN 'V' ELSE 'U' END AS type, 0 AS parent_obj " +
                            "FROM sqlite_master WHERE type IN ('table','view') AND name NOT LIKE 'sqlite%' AND name NOT LIKE '\\_\\_standin%' ESCAPE '\\' " +
                            "UNION ALL SELECT name, ts_objid(name), 'P', 'P', 0 FROM __standin_procedures UNION ALL SELECT name, ts_objid(name), xtype, xtype, parent FROM __standin_objects";
        const string cols = "FROM sqlite_master m JOIN pragma_table_info(m.name) p WHERE m.type IN ('table','view') AND m.name NOT LIKE 'sqlite%'";
        foreach (var v in new[]
        {
            "sysobjects AS " + objs,
            "tempdb_sysobjects AS SELECT name, ts_objid(name) AS id, 'U' AS xtype, 'U' AS type FROM sqlite_temp_master WHERE type = 'table'",
            "sys_objects AS SELECT name, id AS object_id, type, 'dbo' AS schema_name, parent_obj AS parent_object_id FROM (" + objs + ")",
            "sys_all_objects AS SELECT * FROM sys_objects",
            "sys_tables AS SELECT name, id AS object_id FROM (" + objs + ") WHERE type = 'U'",
            "sys_columns AS SELECT ts_objid(m.name) AS object_id, p.name AS name, p.cid + 1 AS column_id " + cols,
            "sys_all_columns AS SELECT * FROM sys_columns",
            "syscolumns AS SELECT ts_objid(m.name) AS id, p.name AS name, p.cid + 1 AS colid " + cols,
            "information_schema_tables AS SELECT 'dbo' AS TABLE_SCHEMA, name AS TABLE_NAME, CASE type WHEN 'V' THEN 'VIEW' ELSE 'BASE TABLE' END AS TABLE_TYPE FROM (" + objs + ") WHERE type IN ('U', 'V')",
            "information_schema_columns AS SELECT 'dbo' AS TABLE_SCHEMA, m.name AS TABLE_NAME, p.name AS COLUMN_NAME, p.cid + 1 AS ORDINAL_POSITION, " +
            "ts_typename(p.type) AS DATA_TYPE, CASE p.\"notnull\" WHEN 1 THEN 'NO' ELSE 'YES' END AS IS_NULLABLE " + cols,
        })
            Run("CREATE TEMP VIEW IF NOT EXISTS " + v);
    }

    public void Dispose()
    {
        try { if (raw.sqlite3_get_autocommit(db) == 0) Run("ROLLBACK"); } catch (Exception) { }
        Conn.Dispose();
    }

    // ---------------- SQLite ----------------

    public class Result
    {
        public string[] Names, Decl;
        public List<object[]> Rows = [];
        public int Changes;
    }

    public Result Run(string sql, Dictionary<string, object> binds = null)
    {
        if (Verbose) Console.WriteLine($"  [{Spid}] sqlite: {sql}");
        Functions.LastError = null;
        int rc = raw.sqlite3_prepare_v2(db, sql, out sqlite3_stmt st);
        if (rc != raw.SQLITE_OK) throw Error(rc);
        using (st)
        {
            int np = raw.sqlite3_bind_parameter_count(st);
            for (int i = 1; i <= np; i++)
            {
                string name = raw.sqlite3_bind_parameter_name(st, i).utf8_to_string();
                object v = binds != null && binds.TryGetValue(name, out var x) ? x : null;
                switch (v)
                {
                    case null: raw.sqlite3_bind_null(st, i); break;
                    case long l: raw.sqlite3_bind_int64(st, i, l); break;
                    case double d: raw.sqlite3_bind_double(st, i, d); break;
                    case byte[] b: raw.sqlite3_bind_blob(st, i, b); break;
                    default: raw.sqlite3_bind_text(st, i, SqlType.AsText(SqlType.ToStore(v))); break;
                }
            }
            int n = raw.sqlite3_column_count(st);
            var r = new Result { Names = new string[n], Decl = new string[n] };
            for (int i = 0; i < n; i++)
            {
                r.Names[i] = raw.sqlite3_column_name(st, i).utf8_to_string();
                r.Decl[i] = raw.sqlite3_column_decltype(st, i).utf8_to_string();
            }
            while ((rc = raw.sqlite3_step(st)) == raw.SQLITE_ROW)
            {
                var row = new object[n];
                for (int i = 0; i < n; i++)
                    row[i] = raw.sqlite3_column_type(st, i) switch
                    {
                        raw.SQLITE_INTEGER => raw.sqlite3_column_int64(st, i),
                        raw.SQLITE_FLOAT => raw.sqlite3_column_double(st, i),
                        raw.SQLITE_TEXT => raw.sqlite3_column_text(st, i).utf8_to_string(),
                        raw.SQLITE_BLOB => raw.sqlite3_column_blob(st, i).ToArray(),
                        _ => null,
                    };
                r.Rows.Add(row);
            }
            if (rc != raw.SQLITE_DONE) throw Error(rc);
            r.Changes = raw.sqlite3_changes(db);
            return r;
        }
    }

    /// <summary>Turns a SQLite failure into the SQL Server error a caller would see.</summary>
    SqlError Error(int rc)
    {
        string msg = raw.sqlite3_errmsg(db).utf8_to_string();
        int ext = raw.sqlite3_extended_errcode(db);
        if (Functions.LastError != null && msg.Contains(Functions.LastError.Message)) return Functions.LastError;
        string After(string prefix) => msg.StartsWith(prefix) ? msg[prefix.Length..].Trim() : msg;
        string Table(string cols) => cols.Split(',')[0].Trim().Split('.')[0];
        // The constraint named in error 2627 is made up as PK_ plus the table name, while SQL
        // Server names the constraint as declared. SQLite failures not matched below come back as
        // error 50000 carrying the SQLite message.
        return ext switch
        {
            1555 => new SqlError(2627, $"Violation of PRIMARY KEY constraint 'PK_{Table(After("UNIQUE constraint failed:"))}'. Cannot insert duplicate key in object 'dbo.{Table(After("UNIQUE constraint failed:"))}'."),
            2067 => new SqlError(2601, $"Cannot insert duplicate key row in object 'dbo.{Table(After("UNIQUE constraint failed:"))}' with unique index. ({msg})"),
            1299 => new SqlError(515, $"Cannot insert the value NULL into column '{After("NOT NULL constraint failed:").Split('.').Last()}', table '{Database}.dbo.{Table(After("NOT NULL constraint failed:"))}'; column does not allow nulls. INSERT fails."),
            _ when msg.StartsWith("no such table:") => new SqlError(208, $"Invalid object name '{After("no such table:").Replace("main.", "")}'."),
            _ when msg.StartsWith("no such column:") => new SqlError(207, $"Invalid column name '{After("no such column:").Split(" - ")[0].Split('.').Last().Trim('"')}'."),
            _ when msg.StartsWith("no such function:") => new SqlError(195, $"'{After("no such function:")}' is not a recognized built-in function name."),
            _ when msg.Contains("already exists") => new SqlError(2714, $"There is already an object named '{msg.Split(' ').Skip(1).FirstOrDefault()?.Trim('"')}' in the database."),
            _ when rc is raw.SQLITE_BUSY or raw.SQLITE_LOCKED => new SqlError(1222, "Lock request time out period exceeded."),
            _ => new SqlError(50000, "SQLite: " + msg),
        };
    }

    // ---------------- catalog ----------------

    public List<Col> TableColumns(string name)
    {
        if (cacheVersion != ddlVersion) { tableCache.Clear(); cacheVersion = ddlVersion; }
        if (tableCache.TryGetValue(name, out var cached)) return cached;
        var r = Run("SELECT name, type, pk FROM pragma_table_info(@n)", new() { ["@n"] = name });
        if (r.Rows.Count == 0) return null;
        bool onePk = r.Rows.Count(x => (long)x[2] > 0) == 1;
        var cols = r.Rows.Select(x =>
        {
            string decl = (string)x[1] ?? "";
            bool alias = decl.Equals("INTEGER", StringComparison.OrdinalIgnoreCase) && (long)x[2] == 1 && onePk;
            return new Col((string)x[0], SqlType.FromDecl(decl), alias || decl.EndsWith(" identity", StringComparison.OrdinalIgnoreCase), alias);
        }).ToList();
        return tableCache[name] = cols;
    }

    static void SchemaChanged() => Interlocked.Increment(ref ddlVersion);

    public long? ObjectId(string text)
    {
        var n = new TSql160Parser(false).ParseSchemaObjectName(new StringReader(text), out var errs);
        if (errs.Count > 0 || n == null) return null;
        string b = n.BaseIdentifier.Value;
        string master = b.StartsWith('#') ? "sqlite_temp_master" : "sqlite_master";
        bool exists = Run($"SELECT 1 FROM {master} WHERE type IN ('table','view') AND name = @n COLLATE NOCASE UNION ALL SELECT 1 FROM __standin_procedures WHERE name = @n UNION ALL SELECT 1 FROM __standin_objects WHERE name = @n",
            new() { ["@n"] = b }).Rows.Count > 0;
        return exists ? Functions.ObjectId(b) : null;
    }

    public object IdentCurrent(string table)
    {
        var cols = TableColumns(table);
        var id = cols?.Find(c => c.Identity);
        // IDENT_CURRENT here is the largest value now in the identity column, so it falls after
        // the top rows are deleted and is null for an empty table. SQL Server returns the last
        // value generated, or the seed if none was generated.
        return id == null ? null : Run($"SELECT max({Translator.Q(id.Name)}) FROM {Translator.Q(table)}").Rows[0][0];
    }

    public Var GetVar(string name) =>
        vars.TryGetValue(name, out var v) ? v : throw new SqlError(137, $"Must declare the scalar variable \"{name}\".");

    // ---------------- entry points ----------------

    /// <summary>A SQL batch (also a file loaded at start).</summary>
    public void Batch(string text)
    {
        vars = new(StringComparer.OrdinalIgnoreCase);
        inProc = false;
        bool failed = RunText(text);
        Out.Done(0xFD, failed ? TokenWriter.DoneError : (ushort)0, 0, 0);
    }

    /// <summary>A script file (--load): each GO batch runs on its own; errors are printed and the rest goes on.
    /// Returns the number of batches that failed.</summary>
    public int Load(string text)
    {
        var script = (TSqlScript)new TSql160Parser(true).Parse(new StringReader(text), out var errs);
        foreach (var e in errs) Console.Error.WriteLine($"  line {e.Line}: {e.Message}");
        if (errs.Count > 0) return 1;
        int failed = 0;
        foreach (var batch in script.Batches)
        {
            vars = new(StringComparer.OrdinalIgnoreCase);
            try { ExecList(batch.Statements); }
            catch (ReturnSignal) { }
            catch (SqlError e) { failed++; Console.Error.WriteLine($"  line {batch.StartLine}: {e.Message}"); }
        }
        Out.Take();
        return failed;
    }

    /// <summary>Parses and runs T-SQL text; an error is written as an ERROR token. Returns true on error.</summary>
    bool RunText(string text)
    {
        try
        {
            if (Verbose) Console.WriteLine($"[{Spid}] batch: {text.Trim()}");
            ExecList(Parse(text));
            return false;
        }
        catch (ReturnSignal) { return false; }
        catch (SqlError e) { WriteError(e); return true; }
    }

    static List<TSqlStatement> Parse(string text)
    {
        var script = (TSqlScript)new TSql160Parser(true).Parse(new StringReader(text), out var errs);
        // Every parse error becomes error 102, with the parser's message and line in its text. SQL
        // Server uses several numbers, such as 156 for a syntax error near a keyword.
        if (errs.Count > 0) throw new SqlError(102, errs[0].Message.Replace("Incorrect syntax near", "Incorrect syntax near") + $" (line {errs[0].Line})", 15);
        return script.Batches.SelectMany(b => b.Statements).ToList();
    }

    void WriteError(SqlError e)
    {
        LastErrorNumber = e.Number;
        if (Verbose) Console.WriteLine($"  [{Spid}] error {e.Number}: {e.Message}");
        Out.Message(true, e.Number, e.State, e.Severity, e.Message);
    }

    public record RpcArg(string Name, SqlType Type, object Value, bool Output);

    public void Rpc(byte[] data)
    {
        var r = new PayloadReader(data);
        r.AllHeaders();
        while (!r.AtEnd)
        {
            string name = null;
            int procId = -1;
            ushort nl = r.UShort();
            if (nl == 0xFFFF) procId = r.UShort(); else name = r.Unicode(nl);
            r.UShort();
            var args = new List<RpcArg>();
            SqlError bad = null;
            try
            {
                while (!r.AtEnd && r.Peek() != 0x80 && r.Peek() != 0xFF)
                {
                    string pn = r.BVarChar();
                    byte status = r.Byte();
                    var (t, v) = r.TypedValue();
                    args.Add(new RpcArg(pn, t, SqlType.ToStore(v), (status & 1) != 0));
                }
            }
            catch (SqlError e) { bad = e; r.Pos = data.Length; }
            bool last = r.AtEnd;
            if (!last) r.Byte();
            inProc = true;
            int status2 = 0;
            bool failed = false;
            var saved = vars;
            try
            {
                if (bad != null) throw bad;
                if (Verbose) Console.WriteLine($"[{Spid}] rpc {name ?? procId.ToString()} ({string.Join(", ", args.Select(a => a.Name + "=" + a.Value))})");
                string proc = name == null ? null : Translator.TableName(new TSql160Parser(true).ParseSchemaObjectName(new StringReader(name), out _) ?? throw new SqlError(2812, $"Could not find stored procedure '{name}'."));
                // Of the system procedures called by id, only 10 (sp_executesql) runs. Others,
                // such as sp_prepare, sp_execute and sp_prepexec, are rejected here, though SQL
                // Server accepts them.
                if (procId == 10 || string.Equals(proc, "sp_executesql", StringComparison.OrdinalIgnoreCase))
                {
                    vars = new(StringComparer.OrdinalIgnoreCase);
                    foreach (var a in args.Skip(2)) vars[a.Name] = new Var(a.Type, a.Value);
                    var tempTables = TempTables();
                    try { failed = RunText((string)args[0].Value); }
                    finally { DropTempTablesSince(tempTables); }
                    foreach (var (a, i) in args.Select((a, i) => (a, i)).Where(x => x.a.Output && x.i >= 2))
                        Out.ReturnValue(i, a.Name, a.Type, a.Type.ToClr(vars[a.Name].Value));
                }
                else if (procId >= 0) throw new SqlError(2812, $"The SQL Server stand-in does not support system procedure {procId} (only sp_executesql).");
                else
                {
                    status2 = CallProc(proc, args, out var outs);
                    Out.ReturnStatus(status2);
                    foreach (var (i, a, value) in outs) Out.ReturnValue(i, a.Name, a.Type, a.Type.ToClr(value));
                }
            }
            catch (SqlError e) { WriteError(e); failed = true; }
            finally { vars = saved; inProc = false; }
            Out.Done(0xFE, (ushort)((failed ? TokenWriter.DoneError : 0) | (last ? 0 : TokenWriter.DoneMore)), 0, 0);
        }
    }

    /// <summary>Transaction-manager request (SqlTransaction, TransactionScope).</summary>
    public void TransactionManager(byte[] data)
    {
        var r = new PayloadReader(data);
        r.AllHeaders();
        ushort type = r.UShort();
        bool failed = false;
        try
        {
            switch (type)
            {
                case 5: r.Byte(); Begin(); break; // TM_BEGIN_XACT
                case 7: case 8: // TM_COMMIT_XACT, TM_ROLLBACK_XACT
                {
                    string name = r.AtEnd ? "" : r.Unicode(r.Byte() / 2); // the length is in bytes here
                    byte flags = r.AtEnd ? (byte)0 : r.Byte();
                    if (type == 7) Commit(all: true); else Rollback(name);
                    if ((flags & 1) != 0) Begin();
                    break;
                }
                case 9: Save(r.Unicode(r.Byte() / 2)); break; // TM_SAVE_XACT
                // Every other transaction-manager request fails with error 8525, including
                // promotion to a distributed transaction, which SQL Server supports.
                default: throw new SqlError(8525, "Distributed transactions are not supported by the SQL Server stand-in.");
            }
        }
        catch (SqlError e) { WriteError(e); failed = true; }
        Out.Done(0xFD, failed ? TokenWriter.DoneError : (ushort)0, 0, 0);
    }

    /// <summary>sp_reset_connection: what the connection pool asks before reuse.</summary>
    public void Reset(bool keepTransaction)
    {
        if (TranCount > 0 && !keepTransaction) { try { Rollback(""); } catch (SqlError) { } }
        foreach (var t in Run("SELECT name FROM sqlite_temp_master WHERE type = 'table'").Rows) Run("DROP TABLE temp." + Translator.Q((string)t[0]));
        SchemaChanged();
        vars = new(StringComparer.OrdinalIgnoreCase);
        noCount = false;
        UseCatalog(Database = loginDatabase);
    }

    // ---------------- transactions ----------------

    void Begin()
    {
        if (TranCount == 0)
        {
            Run("BEGIN");
            tranId = Interlocked.Increment(ref nextTranId);
            Out.EnvChangeBytes(8, BitConverter.GetBytes(tranId), []);
        }
        TranCount++;
    }

    void Commit(bool all = false)
    {
        if (TranCount == 0) throw new SqlError(3902, "The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.");
        TranCount = all ? 0 : TranCount - 1;
        if (TranCount > 0) return;
        if (raw.sqlite3_get_autocommit(db) == 0) Run("COMMIT");
        savepoints.Clear();
        Out.EnvChangeBytes(9, [], BitConverter.GetBytes(tranId));
    }

    void Rollback(string name)
    {
        if (TranCount == 0) throw new SqlError(3903, "The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.");
        if (!string.IsNullOrEmpty(name) && savepoints.Contains(name, StringComparer.OrdinalIgnoreCase))
        {
            Run("ROLLBACK TO " + Translator.Q(name));
            return;
        }
        // A name that is not a savepoint rolls back the whole transaction here. SQL Server accepts
        // only the outermost transaction's name and otherwise raises error 6401.
        if (raw.sqlite3_get_autocommit(db) == 0) Run("ROLLBACK");
        TranCount = 0;
        savepoints.Clear();
        Out.EnvChangeBytes(10, [], BitConverter.GetBytes(tranId));
    }

    void Save(string name)
    {
        if (TranCount == 0) throw new SqlError(628, "Cannot issue SAVE TRANSACTION when there is no active transaction.");
        Run("SAVEPOINT " + Translator.Q(name));
        savepoints.Add(name);
    }

    // ---------------- statements ----------------

    void Done(ushort cmd, long rows) =>
        Out.Done(inProc ? (byte)0xFF : (byte)0xFD, (ushort)(TokenWriter.DoneMore | (noCount ? 0 : TokenWriter.DoneCount)), cmd, rows);

    void ExecList(IEnumerable<TSqlStatement> list) => ExecListWithLabels(list as IList<TSqlStatement> ?? list.ToList());

    void Exec(TSqlStatement st)
    {
        switch (st)
        {
            case SelectStatement sel: ExecSelect(sel); break;
            case InsertStatement ins: Dml(ins.WithCtesAndXmlNamespaces, tr => tr.Insert(ins.InsertSpecification, out var t) is var sql ? (sql, t) : default, TokenWriter.CmdInsert); break;
            case UpdateStatement up: Dml(up.WithCtesAndXmlNamespaces, tr => tr.Update(up.UpdateSpecification, out var t) is var sql ? (sql, t) : default, TokenWriter.CmdUpdate); break;
            case DeleteStatement del: Dml(del.WithCtesAndXmlNamespaces, tr => tr.Delete(del.DeleteSpecification, out var t) is var sql ? (sql, t) : default, TokenWriter.CmdDelete); break;
            case TruncateTableStatement tt:
                Run("DELETE FROM " + Translator.Q(Translator.TableName(tt.TableName)));
                try { Run("DELETE FROM sqlite_sequence WHERE name = @n", new() { ["@n"] = Translator.TableName(tt.TableName) }); } catch (SqlError) { }
                break;
            case DeclareVariableStatement dv:
                foreach (var d in dv.Declarations)
                {
                    var t = new Translator(this).TypeOf(d.DataType, false);
                    vars[d.VariableName.Value] = new Var(t, d.Value == null ? null : Eval(d.Value, t));
                }
                break;
            case DeclareTableVariableStatement dtv:
            {
                string name = dtv.Body.VariableName.Value;
                Run("DROP TABLE IF EXISTS temp." + Translator.Q(name));
                foreach (var sql in new Translator(this).CreateTable(name, dtv.Body.Definition, true)) Run(sql);
                SchemaChanged();
                break;
            }
            case SetVariableStatement sv:
            {
                var v = GetVar(sv.Variable.Name);
                if (sv.Expression == null) throw Unsupported(st);
                var tr = new Translator(this);
                var e = tr.Expr(sv.Expression);
                if (sv.AssignmentKind != AssignmentKind.Equals)
                    e = tr.Expr(new BinaryExpression { FirstExpression = sv.Variable, SecondExpression = sv.Expression, BinaryExpressionType = AssignOp(sv.AssignmentKind) });
                v.Value = v.Type.Coerce(Run("SELECT " + e.Sql, tr.Binds).Rows[0][0]);
                break;
            }
            case IfStatement ifs:
                if (Cond(ifs.Predicate)) Exec(ifs.ThenStatement);
                else if (ifs.ElseStatement != null) Exec(ifs.ElseStatement);
                break;
            case WhileStatement ws:
                for (int guard = 0; Cond(ws.Predicate); guard++)
                {
                    // After a million passes the loop is stopped with error 50000, a limit SQL
                    // Server does not have.
                    if (guard > 1_000_000) throw new SqlError(50000, "WHILE loop ran more than 1000000 times in the SQL Server stand-in.");
                    try { Exec(ws.Statement); }
                    catch (BreakSignal) { break; }
                    catch (ContinueSignal) { }
                }
                break;
            case BreakStatement: throw new BreakSignal();
            case ContinueStatement: throw new ContinueSignal();
            case DeclareCursorStatement or CursorStatement or GoToStatement or LabelStatement: ExecCursorOrGoto(st); break;
            case CreateDatabaseStatement cd: CreateCatalog(cd.DatabaseName.Value); break;
            case BeginEndBlockStatement be: ExecList(be.StatementList.Statements); break;
            case TryCatchStatement tc:
                try { ExecList(tc.TryStatements.Statements); }
                catch (SqlError e)
                {
                    var saved = CatchError;
                    CatchError = e;
                    try { ExecList(tc.CatchStatements.Statements); } finally { CatchError = saved; }
                }
                break;
            case BeginTransactionStatement: Begin(); break;
            case CommitTransactionStatement: Commit(); break;
            case RollbackTransactionStatement rb: Rollback(rb.Name?.Value ?? ""); break;
            case SaveTransactionStatement sp: Save(sp.Name.Value); break;
            case ReturnStatement rs: throw new ReturnSignal(rs.Expression == null ? 0 : Convert.ToInt32(Eval(rs.Expression, SqlType.Int) ?? 0L));
            case PrintStatement ps: { var v = Eval(ps.Expression, SqlType.NVarMax); Out.Message(false, 0, 1, 0, SqlType.AsText(v) ?? ""); break; }
            case RaiseErrorStatement re:
            {
                string msg = SqlType.AsText(Eval(re.FirstParameter, SqlType.NVarMax)) ?? "";
                foreach (var p in re.OptionalParameters)
                {
                    int at = msg.IndexOf('%');
                    if (at < 0) break;
                    int end = at + 1;
                    while (end < msg.Length && !char.IsLetter(msg[end])) end++;
                    // Each %-specification, from the % up to the next letter, is replaced by the
                    // argument's plain text. Widths, precision and flags therefore have no effect,
                    // unlike SQL Server's printf-style formatting.
                    msg = msg[..at] + SqlType.AsText(Eval(p, SqlType.Unknown)) + (end + 1 <= msg.Length ? msg[(end + 1)..] : "");
                }
                // The state argument and any WITH options are not read, and severities above 16
                // are lowered to 16. SQL Server keeps the state and severity as given.
                int sev = Convert.ToInt32(Eval(re.SecondParameter, SqlType.Int) ?? 16L);
                if (sev < 11) Out.Message(false, 50000, 1, (byte)sev, msg);
                else throw new SqlError(50000, msg, (byte)Math.Min(sev, 16));
                break;
            }
            case ThrowStatement th:
                if (th.ErrorNumber == null) throw CatchError ?? new SqlError(10704, "To rethrow an error, a THROW statement must be used inside a CATCH block.");
                // THROW's state argument is not used here, while SQL Server returns it with the
                // error.
                throw new SqlError(Convert.ToInt32(Eval(th.ErrorNumber, SqlType.Int)), SqlType.AsText(Eval(th.Message, SqlType.NVarMax)), 16);
            case PredicateSetStatement ps:
                // Of the options this statement can set, only NOCOUNT changes anything.
                // XACT_ABORT, ANSI_NULLS, QUOTED_IDENTIFIER and the rest are accepted and ignored,
                // though SQL Server acts on them.
                if (ps.Options.HasFlag(SetOptions.NoCount)) noCount = ps.IsOn;
                break;
            // These statements do nothing here: SET ROWCOUNT limits no rows, SET IDENTITY_INSERT
            // and the isolation level have no effect, and WAITFOR returns at once instead of
            // waiting.
            case SetIdentityInsertStatement or SetTransactionIsolationLevelStatement or SetCommandStatement
                or SetRowCountStatement or SetStatisticsStatement or SetOffsetsStatement or WaitForStatement:
                break;
            case UseStatement use:
                UseCatalog(use.DatabaseName.Value);
                Out.EnvChange(1, use.DatabaseName.Value, Database);
                Database = use.DatabaseName.Value;
                break;
            case CreateTableStatement ct:
            {
                string name = Translator.TableName(ct.SchemaObjectName);
                foreach (var sql in new Translator(this).CreateTable(name, ct.Definition, name.StartsWith('#'))) Run(sql);
                KeepConstraints(name, ct.Definition);
                SchemaChanged();
                break;
            }
            case DropTableStatement dt:
                foreach (var o in dt.Objects)
                {
                    string name = Translator.TableName(o);
                    if (!dt.IsIfExists && TableColumns(name) == null) throw new SqlError(3701, $"Cannot drop the table '{name}', because it does not exist or you do not have permission.");
                    Run("DROP TABLE IF EXISTS " + (name.StartsWith('#') ? "temp." : "") + Translator.Q(name));
                    ForgetTable(name);
                }
                SchemaChanged();
                break;
            case CreateIndexStatement ci:
            {
                string table = Translator.TableName(ci.OnName);
                Run($"CREATE {(ci.Unique ? "UNIQUE " : "")}INDEX {(table.StartsWith('#') ? "temp." : "")}{Translator.Q(table + "." + ci.Name.Value)} ON {Translator.Q(table)} (" +
                    string.Join(", ", ci.Columns.Select(c => Translator.Q(c.Column.MultiPartIdentifier.Identifiers.Last().Value) + (c.SortOrder == SortOrder.Descending ? " DESC" : ""))) + ")");
                SchemaChanged();
                break;
            }
            case DropIndexStatement di:
                // An index that does not exist is skipped silently, without the error SQL Server
                // raises.
                foreach (var c in di.DropIndexClauses.OfType<DropIndexClause>())
                    Run("DROP INDEX IF EXISTS " + Translator.Q(Translator.TableName(c.Object) + "." + c.Index.Value));
                SchemaChanged();
                break;
            case AlterTableAddTableElementStatement at: AlterAdd(at); break;
            case AlterTableDropTableElementStatement ad:
            {
                // An element without its kind is of the kind before it ("DROP COLUMN a, b"); the first one is a constraint.
                var kind = TableElementType.Constraint;
                foreach (var el in ad.AlterTableDropTableElements)
                {
                    if (el.TableElementType != TableElementType.NotSpecified) kind = el.TableElementType;
                    if (kind == TableElementType.Column)
                        Run($"ALTER TABLE {Translator.Q(Translator.TableName(ad.SchemaObjectName))} DROP COLUMN {Translator.Q(el.Name.Value)}");
                    else if (kind == TableElementType.Constraint)
                        DropConstraint(Translator.TableName(ad.SchemaObjectName), el.Name.Value);
                }
                SchemaChanged();
                break;
            }
            case AlterTableAlterColumnStatement ac: AlterColumn(ac); break;
            case AlterTableTriggerModificationStatement tm:
                EnableTriggers(Translator.TableName(tm.SchemaObjectName), tm.All, tm.TriggerNames.Select(n => n.Value), tm.TriggerEnforcement == TriggerEnforcement.Enable);
                break;
            case EnableDisableTriggerStatement ed:
                EnableTriggers(ed.TriggerObject == null ? null : Translator.TableName(ed.TriggerObject.Name), ed.All, ed.TriggerNames.Select(Translator.TableName),
                    ed.TriggerEnforcement == TriggerEnforcement.Enable);
                break;
            case TriggerStatementBody tb: CreateTrigger(tb); break;
            case DropTriggerStatement dtr: DropTrigger(dtr); break;
            case CreateLoginStatement cl: CreateLogin(cl); break;
            // Every login is let in with every right: users, roles and permissions change nothing here.
            case SecurityStatement or SecurityStatementBody80 or UserStatement or DropUserStatement: break;
            // ALTER TABLE with CHECK or NOCHECK CONSTRAINT is accepted and has no effect, whereas
            // SQL Server turns checking of those constraints on or off.
            case AlterTableConstraintModificationStatement: break;
            case ViewStatementBody vs:
            {
                string name = Translator.TableName(vs.SchemaObjectName);
                var tr = new Translator(this);
                var (sql, _) = tr.Select(vs.SelectStatement);
                if (tr.Binds.Count > 0) throw Unsupported(st);
                if (vs is not CreateViewStatement) Run("DROP VIEW IF EXISTS " + Translator.Q(name));
                Run($"CREATE VIEW {Translator.Q(name)}" + (vs.Columns.Count > 0 ? "(" + string.Join(", ", vs.Columns.Select(c => Translator.Q(c.Value))) + ")" : "") + " AS " + sql);
                SchemaChanged();
                break;
            }
            case DropViewStatement dv:
                // A view that does not exist is skipped silently, without the error 3701 that SQL
                // Server raises when IF EXISTS is absent.
                foreach (var o in dv.Objects) Run("DROP VIEW IF EXISTS " + Translator.Q(Translator.TableName(o)));
                SchemaChanged();
                break;
            case ProcedureStatementBody pb:
                // A procedure with an existing name is replaced without error. SQL Server raises
                // error 2714 for CREATE PROCEDURE unless CREATE OR ALTER is used.
                Run("INSERT OR REPLACE INTO __standin_procedures (name, definition) VALUES (@n, @d)",
                    new() { ["@n"] = Translator.TableName(pb.ProcedureReference.Name), ["@d"] = Source(pb) });
                break;
            case DropProcedureStatement dp:
                // Dropping a procedure that does not exist succeeds quietly here. SQL Server
                // raises error 3701 unless IF EXISTS is given.
                foreach (var o in dp.Objects) Run("DELETE FROM __standin_procedures WHERE name = @n", new() { ["@n"] = Translator.TableName(o) });
                break;
            case ExecuteStatement ex: ExecStatement(ex.ExecuteSpecification); break;
            default: throw Unsupported(st);
        }
    }

    static SqlError Unsupported(TSqlFragment f) => new(40000, $"The SQL Server stand-in does not support this statement: {Translator.Text(f)}");

    static string Source(TSqlFragment f)
    {
        var sb = new System.Text.StringBuilder();
        for (int i = f.FirstTokenIndex; i <= f.LastTokenIndex; i++) sb.Append(f.ScriptTokenStream[i].Text);
        return sb.ToString();
    }

    static BinaryExpressionType AssignOp(AssignmentKind k) => k switch
    {
        AssignmentKind.AddEquals => BinaryExpressionType.Add, AssignmentKind.SubtractEquals => BinaryExpressionType.Subtract,
        AssignmentKind.MultiplyEquals => BinaryExpressionType.Multiply, AssignmentKind.DivideEquals => BinaryExpressionType.Divide,
        AssignmentKind.ModEquals => BinaryExpressionType.Modulo, _ => BinaryExpressionType.BitwiseOr,
    };

    object Eval(ScalarExpression e, SqlType t)
    {
        var tr = new Translator(this);
        var x = tr.Expr(e);
        return t.Coerce(Run("SELECT " + x.Sql, tr.Binds).Rows[0][0]);
    }

    bool Cond(BooleanExpression b)
    {
        var tr = new Translator(this);
        string sql = tr.Bool(b);
        return Run($"SELECT CASE WHEN {sql} THEN 1 ELSE 0 END", tr.Binds).Rows[0][0] is long l && l == 1;
    }

    void ExecSelect(SelectStatement sel)
    {
        var tr = new Translator(this);
        var assign = sel.QueryExpression is QuerySpecification qs && qs.SelectElements.Any(x => x is SelectSetVariable) ? new List<(string Var, E Value)>() : null;
        var (sql, cols) = assign != null ? tr.Query(sel.QueryExpression, assign) : tr.Select(sel);
        if (assign != null)
        {
            var r = Run(sql, tr.Binds);
            if (r.Rows.Count > 0)
                for (int i = 0; i < assign.Count; i++) { var v = GetVar(assign[i].Var); v.Value = v.Type.Coerce(r.Rows[^1][i]); }
            RowCount = r.Rows.Count;
            return;
        }
        if (sel.Into != null)
        {
            string name = Translator.TableName(sel.Into);
            bool temp = name.StartsWith('#');
            if (cols.Any(c => c.Name.Length == 0)) throw new SqlError(1038, "An object or column name is missing or empty. For SELECT INTO statements, verify each column has a name.");
            Run($"CREATE {(temp ? "TEMP " : "")}TABLE {Translator.Q(name)} (" +
                string.Join(", ", cols.Select(c => Translator.Q(c.Name) + (c.Type.Kind == K.Unknown ? "" : " " + c.Type.SqliteDecl + (c.Type.IsString ? " COLLATE CIAI" : "")))) + ")");
            SchemaChanged();
            var r = Run($"INSERT INTO {Translator.Q(name)} {sql}", tr.Binds);
            RowCount = r.Changes;
            Done(TokenWriter.CmdInsert, r.Changes);
            return;
        }
        var res = Run(sql, tr.Binds);
        RowCount = res.Rows.Count;
        SendRows(cols, res);
        Done(TokenWriter.CmdSelect, res.Rows.Count);
    }

    void SendRows(List<Col> cols, Result r)
    {
        var meta = new List<(string, SqlType)>();
        for (int i = 0; i < r.Names.Length; i++)
        {
            var t = i < cols.Count ? cols[i].Type : SqlType.Unknown;
            if (t.Kind == K.Unknown) t = SqlType.FromDecl(r.Decl[i]);
            if (t.Kind == K.Unknown) t = FromValues(r.Rows.Select(x => x[i]));
            meta.Add((i < cols.Count ? cols[i].Name : r.Names[i], t));
        }
        Out.ColMetadata(meta);
        foreach (var row in r.Rows) Out.Row(meta, meta.Select((m, i) => m.Item2.ToClr(row[i])).ToArray());
    }

    static SqlType FromValues(IEnumerable<object> values)
    {
        var vs = values.Where(v => v != null).ToList();
        if (vs.Count == 0) return SqlType.Int;
        if (vs.Any(v => v is string)) return new SqlType(K.NVarChar, Math.Clamp(vs.Max(v => SqlType.AsText(v).Length), 1, 4001) is var n && n > 4000 ? -1 : n);
        if (vs.Any(v => v is byte[])) return SqlType.VarBinMax;
        if (vs.Any(v => v is double)) return SqlType.Float;
        return vs.All(v => v is long l && l is >= int.MinValue and <= int.MaxValue) ? SqlType.Int : SqlType.BigInt;
    }

    void Dml(WithCtesAndXmlNamespaces with, Func<Translator, (string Sql, string Table)> build, ushort cmd)
    {
        var tr = new Translator(this);
        string prefix = tr.Ctes(with);
        var (sql, table) = build(tr);
        var triggers = TriggersOf(table, cmd);
        if (triggers.Count > 0) { Capture(table); Run("SAVEPOINT __standin_trigger"); }
        try
        {
            var r = Run(prefix + sql, tr.Binds);
            RowCount = r.Changes;
            if (cmd == TokenWriter.CmdInsert && r.Changes > 0)
            {
                var id = TableColumns(table)?.Find(c => c.Identity);
                if (id != null)
                {
                    long rowid = raw.sqlite3_last_insert_rowid(db);
                    LastIdentity = id.RowidAlias ? rowid : Run($"SELECT {Translator.Q(id.Name)} FROM {Translator.Q(table)} WHERE rowid = {rowid}").Rows.FirstOrDefault()?[0];
                }
            }
            if (triggers.Count > 0) { Fire(table, triggers, r.Changes); Run("RELEASE __standin_trigger"); }
            Done(cmd, r.Changes);
        }
        catch (SqlError) when (triggers.Count > 0)
        {
            Run("ROLLBACK TO __standin_trigger");
            Run("RELEASE __standin_trigger");
            throw;
        }
    }

    void AlterAdd(AlterTableAddTableElementStatement at)
    {
        string table = Translator.TableName(at.SchemaObjectName);
        var tr = new Translator(this);
        foreach (var c in at.Definition.ColumnDefinitions)
        {
            var t = tr.TypeOf(c.DataType, false);
            Run($"ALTER TABLE {Translator.Q(table)} ADD COLUMN {Translator.Q(c.ColumnIdentifier.Value)} {t.SqliteDecl}{tr.ColumnRest(c, t, forAdd: true)}");
        }
        AddConstraints(table, at.Definition);
        SchemaChanged();
    }

    // ---------------- procedures ----------------

    void ExecStatement(ExecuteSpecification spec)
    {
        switch (spec.ExecutableEntity)
        {
            case ExecutableStringList sl:
            {
                string text = string.Concat(sl.Strings.Select(x => SqlType.AsText(Eval(x, SqlType.NVarMax))));
                var saved = vars;
                vars = new(StringComparer.OrdinalIgnoreCase);
                var tempTables = TempTables();
                try { foreach (var st in Parse(text)) Exec(st); }
                catch (ReturnSignal) { }
                finally { vars = saved; DropTempTablesSince(tempTables); }
                break;
            }
            case ExecutableProcedureReference pr:
            {
                var name = pr.ProcedureReference?.ProcedureReference?.Name ?? throw Unsupported(spec);
                string proc = Translator.TableName(name);
                var ps = pr.Parameters;
                var args = ps.Select(p => new RpcArg(p.Variable?.Name, p.IsOutput && p.ParameterValue is VariableReference vr ? GetVar(vr.Name).Type : SqlType.Unknown,
                    Eval(p.ParameterValue, SqlType.Unknown), p.IsOutput)).ToList();
                if (proc.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase))
                {
                    var saved = vars;
                    var frame = new Dictionary<string, Var>(StringComparer.OrdinalIgnoreCase);
                    if (args.Count > 1)
                    {
                        var decls = Parse("DECLARE " + SqlType.AsText(args[1].Value)).OfType<DeclareVariableStatement>().SelectMany(d => d.Declarations).ToList();
                        for (int i = 0; i < decls.Count; i++)
                        {
                            var t = new Translator(this).TypeOf(decls[i].DataType, false);
                            var arg = args.Skip(2).FirstOrDefault(a => string.Equals(a.Name, decls[i].VariableName.Value, StringComparison.OrdinalIgnoreCase)) ?? (i + 2 < args.Count && args[i + 2].Name == null ? args[i + 2] : null);
                            frame[decls[i].VariableName.Value] = new Var(t, t.Coerce(arg?.Value));
                        }
                    }
                    vars = frame;
                    var tempTables = TempTables();
                    try { foreach (var st in Parse(SqlType.AsText(args[0].Value))) Exec(st); }
                    catch (ReturnSignal) { }
                    finally { vars = saved; DropTempTablesSince(tempTables); }
                    break;
                }
                if (ServerRoleProcedures.Contains(proc)) break;
                int status = CallProc(proc, args, out var outs);
                foreach (var (i, _, value) in outs)
                    if (ps[i].ParameterValue is VariableReference target) { var v = GetVar(target.Name); v.Value = v.Type.Coerce(value); }
                if (spec.Variable != null) GetVar(spec.Variable.Name).Value = (long)status;
                break;
            }
            default: throw Unsupported(spec);
        }
    }

    /// <summary>Runs a procedure created with CREATE PROCEDURE; returns its RETURN value and the output parameters (index in args, arg, value).</summary>
    int CallProc(string name, List<RpcArg> args, out List<(int, RpcArg, object)> outputs)
    {
        var r = Run("SELECT definition FROM __standin_procedures WHERE name = @n", new() { ["@n"] = name });
        if (r.Rows.Count == 0) throw new SqlError(2812, $"Could not find stored procedure '{name}'.");
        var body = Parse((string)r.Rows[0][0]).OfType<ProcedureStatementBody>().First();
        var frame = new Dictionary<string, Var>(StringComparer.OrdinalIgnoreCase);
        var bound = new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase);
        var tr = new Translator(this);
        for (int i = 0; i < body.Parameters.Count; i++)
        {
            var p = body.Parameters[i];
            string pn = p.VariableName.Value;
            int ai = args.FindIndex(a => string.Equals(a.Name, pn, StringComparison.OrdinalIgnoreCase));
            if (ai < 0 && i < args.Count && string.IsNullOrEmpty(args[i].Name)) ai = i;
            var t = tr.TypeOf(p.DataType, false);
            object v;
            if (ai >= 0) { v = args[ai].Value; bound[pn] = ai; }
            else if (p.Value != null) v = Eval(p.Value, t);
            else if (p.Modifier == ParameterModifier.Output) v = null;
            else throw new SqlError(201, $"Procedure or function '{name}' expects parameter '{pn}', which was not supplied.");
            frame[pn] = new Var(t, t.Coerce(v));
        }
        var savedVars = vars;
        bool savedProc = inProc, savedNoCount = noCount;
        vars = frame;
        inProc = true;
        int status = 0;
        var tempTables = TempTables();
        try { ExecList(body.StatementList?.Statements ?? []); }
        catch (ReturnSignal ret) { status = ret.Value; }
        catch (GotoSignal g) { throw new SqlError(133, $"A GOTO statement references the label '{g.Label}' but the label has not been declared."); }
        finally { vars = savedVars; inProc = savedProc; noCount = savedNoCount; DropTempTablesSince(tempTables); }
        outputs = body.Parameters.Where(p => p.Modifier == ParameterModifier.Output && bound.ContainsKey(p.VariableName.Value) && args[bound[p.VariableName.Value]].Output)
            .Select(p => (bound[p.VariableName.Value], args[bound[p.VariableName.Value]] with { Type = frame[p.VariableName.Value].Type }, frame[p.VariableName.Value].Value)).ToList();
        return status;
    }
}
