// Stands in for SQL Server (a stub, not a product): DML triggers. CREATE / ALTER / DROP / ENABLE /
// DISABLE TRIGGER keep the trigger's T-SQL in __standin_triggers; after an INSERT, UPDATE or DELETE
// on its table the body runs with the statement's rows in the tables inserted and deleted, which
// SQLite row triggers of the session (TEMP triggers into TEMP tables) gather while the statement runs.
using Microsoft.SqlServer.TransactSql.ScriptDom;

namespace SqlServerStandIn;

public partial class Session
{
    /// <summary>Tables whose triggers are running: a trigger does not fire itself again (RECURSIVE_TRIGGERS OFF).</summary>
    readonly List<string> firing = [];

    void CreateTrigger(TriggerStatementBody tb)
    {
        if (tb.TriggerObject.TriggerScope != TriggerScope.Normal || tb.TriggerType == TriggerType.InsteadOf) throw Unsupported(tb);
        string name = Translator.TableName(tb.Name), table = Translator.TableName(tb.TriggerObject.Name);
        if (TableColumns(table) == null || table.StartsWith('#'))
            throw new SqlError(8197, $"The object '{table}' does not exist or is invalid for this operation.");
        string events = string.Concat(tb.TriggerActions.Select(a => a.TriggerActionType switch
        {
            TriggerActionType.Insert => "I", TriggerActionType.Update => "U", TriggerActionType.Delete => "D", _ => throw Unsupported(tb),
        }));
        bool exists = Run("SELECT 1 FROM __standin_triggers WHERE name = @n", new() { ["@n"] = name }).Rows.Count > 0;
        if (exists && tb is CreateTriggerStatement) throw new SqlError(2714, $"There is already an object named '{name}' in the database.");
        if (!exists && tb is AlterTriggerStatement) throw new SqlError(8197, $"The object '{name}' does not exist or is invalid for this operation.");
        Run("INSERT OR REPLACE INTO __standin_triggers (name, tbl, events, disabled, definition) VALUES (@n, @t, @e, 0, @d)",
            new() { ["@n"] = name, ["@t"] = table, ["@e"] = events, ["@d"] = Source(tb) });
        SchemaChanged();
    }

    void DropTrigger(DropTriggerStatement dt)
    {
        foreach (var o in dt.Objects)
        {
            string name = Translator.TableName(o);
            var r = Run("DELETE FROM __standin_triggers WHERE name = @n", new() { ["@n"] = name });
            if (r.Changes == 0 && !dt.IsIfExists) throw new SqlError(3701, $"Cannot drop the trigger '{name}', because it does not exist or you do not have permission.");
        }
        SchemaChanged();
    }

    /// <summary>ENABLE / DISABLE TRIGGER names | ALL ON t, and ALTER TABLE t ENABLE / DISABLE TRIGGER names | ALL.</summary>
    void EnableTriggers(string table, bool all, IEnumerable<string> names, bool enable)
    {
        var list = all ? Run("SELECT name FROM __standin_triggers WHERE tbl = @t", new() { ["@t"] = table }).Rows.Select(x => (string)x[0]).ToList() : names.ToList();
        foreach (var n in list)
            if (Run("UPDATE __standin_triggers SET disabled = @d WHERE name = @n" + (table != null ? " AND tbl = @t" : ""),
                    new() { ["@d"] = enable ? 0L : 1L, ["@n"] = n, ["@t"] = table }).Changes == 0)
                throw new SqlError(3701, $"Cannot find the object \"{n}\" because it does not exist or you do not have permissions.");
        SchemaChanged();
    }

    /// <summary>The enabled triggers of a table for an INSERT, UPDATE or DELETE.</summary>
    List<string> TriggersOf(string table, ushort cmd)
    {
        if (table == null || table.StartsWith('#') || table.StartsWith('@')) return [];
        string ev = cmd == TokenWriter.CmdInsert ? "I" : cmd == TokenWriter.CmdUpdate ? "U" : "D";
        return Run("SELECT definition FROM __standin_triggers WHERE tbl = @t AND disabled = 0 AND instr(events, @e) > 0 ORDER BY name",
            new() { ["@t"] = table, ["@e"] = ev }).Rows.Select(x => (string)x[0]).ToList();
    }

    /// <summary>The column list of a table as SQLite declares it, for the tables of the statement's rows.</summary>
    List<(string Name, string Decl)> Declared(string table) =>
        Run("SELECT name, type FROM pragma_table_info(@t)", new() { ["@t"] = table }).Rows.Select(x => ((string)x[0], (string)x[1] ?? "")).ToList();

    static string CreateColumns(List<(string Name, string Decl)> cols) =>
        string.Join(", ", cols.Select(c => Translator.Q(c.Name) + " " + c.Decl + (SqlType.FromDecl(c.Decl).IsString ? " COLLATE CIAI" : "")));

    /// <summary>Before a statement on a table with triggers: SQLite row triggers of this session copy NEW and OLD rows into TEMP tables.</summary>
    void Capture(string table)
    {
        var cols = Declared(table);
        string ins = Translator.Q("__ins:" + table), del = Translator.Q("__del:" + table);
        long have = (long)Run("SELECT count(*) FROM pragma_table_info(@c)", new() { ["@c"] = "__ins:" + table }).Rows[0][0];
        bool ready = have == cols.Count && Run("SELECT 1 FROM sqlite_temp_master WHERE type = 'trigger' AND name = @n", new() { ["@n"] = "__cap_i:" + table }).Rows.Count > 0;
        if (!ready)
        {
            foreach (var k in new[] { "i", "u", "d" }) Run("DROP TRIGGER IF EXISTS temp." + Translator.Q($"__cap_{k}:{table}"));
            Run("DROP TABLE IF EXISTS temp." + ins);
            Run("DROP TABLE IF EXISTS temp." + del);
            Run($"CREATE TEMP TABLE {ins} ({CreateColumns(cols)})");
            Run($"CREATE TEMP TABLE {del} ({CreateColumns(cols)})");
            string Row(string r) => string.Join(", ", cols.Select(c => r + "." + Translator.Q(c.Name)));
            string t = Translator.Q(table);
            Run($"CREATE TEMP TRIGGER {Translator.Q("__cap_i:" + table)} AFTER INSERT ON {t} BEGIN INSERT INTO {ins} VALUES ({Row("NEW")}); END");
            Run($"CREATE TEMP TRIGGER {Translator.Q("__cap_u:" + table)} AFTER UPDATE ON {t} BEGIN INSERT INTO {ins} VALUES ({Row("NEW")}); INSERT INTO {del} VALUES ({Row("OLD")}); END");
            Run($"CREATE TEMP TRIGGER {Translator.Q("__cap_d:" + table)} AFTER DELETE ON {t} BEGIN INSERT INTO {del} VALUES ({Row("OLD")}); END");
            SchemaChanged();
        }
        Run("DELETE FROM temp." + ins);
        Run("DELETE FROM temp." + del);
    }

    /// <summary>After the statement: each trigger body runs once, with the rows in inserted and deleted (those of an outer trigger are set aside meanwhile).</summary>
    void Fire(string table, List<string> triggers, long rows)
    {
        string ins = "temp." + Translator.Q("__ins:" + table), del = "temp." + Translator.Q("__del:" + table);
        if (firing.Contains(table, StringComparer.OrdinalIgnoreCase)) { Run("DELETE FROM " + ins); Run("DELETE FROM " + del); return; }
        int depth = firing.Count;
        string cols = CreateColumns(Declared(table));
        foreach (var t in new[] { "inserted", "deleted" })
            if (TableColumns(t) != null) Run($"ALTER TABLE temp.{t} RENAME TO {Translator.Q($"__{t}:{depth}")}");
        Run($"CREATE TEMP TABLE inserted ({cols})");
        Run($"CREATE TEMP TABLE deleted ({cols})");
        Run($"INSERT INTO temp.inserted SELECT * FROM {ins}");
        Run($"INSERT INTO temp.deleted SELECT * FROM {del}");
        Run("DELETE FROM " + ins);
        Run("DELETE FROM " + del);
        SchemaChanged();
        var savedVars = vars;
        bool savedProc = inProc, savedNoCount = noCount;
        var savedIdentity = LastIdentity;
        firing.Add(table);
        try
        {
            foreach (var def in triggers)
            {
                vars = new(StringComparer.OrdinalIgnoreCase);
                inProc = true;
                RowCount = rows;
                var body = Parse(def).OfType<TriggerStatementBody>().First();
                try { ExecList(body.StatementList?.Statements ?? []); }
                catch (ReturnSignal) { }
            }
        }
        finally
        {
            firing.RemoveAt(firing.Count - 1);
            vars = savedVars; inProc = savedProc; noCount = savedNoCount; LastIdentity = savedIdentity; RowCount = rows;
            Run("DROP TABLE IF EXISTS temp.inserted");
            Run("DROP TABLE IF EXISTS temp.deleted");
            foreach (var t in new[] { "inserted", "deleted" })
                if (Run("SELECT 1 FROM sqlite_temp_master WHERE type = 'table' AND name = @n", new() { ["@n"] = $"__{t}:{depth}" }).Rows.Count > 0)
                    Run($"ALTER TABLE temp.{Translator.Q($"__{t}:{depth}")} RENAME TO {t}");
            SchemaChanged();
        }
    }
}
