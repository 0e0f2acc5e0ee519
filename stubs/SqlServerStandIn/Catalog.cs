// Stands in for SQL Server (a stub, not a product): the catalog views scripts ask before they change
// a structure (sys.indexes, SYS.SYSINDEXES, INFORMATION_SCHEMA.TABLE_CONSTRAINTS and
// CONSTRAINT_COLUMN_USAGE, sys.foreign_keys, sysconstraints, syscomments, sys.databases,
// SYS.SYSLOGINS ...), answered from SQLite's schema and from the constraints and logins the
// statements created, kept in __standin_* tables of the database; and the ALTER TABLE forms SQLite
// lacks (ALTER COLUMN, ADD/DROP PRIMARY KEY, DROP CONSTRAINT), done by building the table again.
using Microsoft.SqlServer.TransactSql.ScriptDom;

namespace SqlServerStandIn;

public partial class Session
{
    /// <summary>The tables that keep what SQLite has no place for, and the catalog views over them.</summary>
    void CreateCatalog()
    {
        foreach (var t in new[]
        {
            "__standin_constraints (name TEXT PRIMARY KEY COLLATE NOCASE, tbl TEXT COLLATE NOCASE, type TEXT, ref_tbl TEXT COLLATE NOCASE, definition TEXT)",
            "__standin_constraint_columns (name TEXT COLLATE NOCASE, ord INTEGER, col TEXT COLLATE NOCASE, ref_col TEXT COLLATE NOCASE)",
            "__standin_triggers (name TEXT PRIMARY KEY COLLATE NOCASE, tbl TEXT COLLATE NOCASE, events TEXT, disabled INTEGER DEFAULT 0, definition TEXT)",
            "__standin_logins (name TEXT PRIMARY KEY COLLATE NOCASE)",
        })
            Run("CREATE TABLE IF NOT EXISTS " + t);
        string db = "'" + Database.Replace("'", "''") + "'";
        // A PRIMARY KEY constraint always shows as CLUSTERED with index_id 1, and every other
        // index shows as NONCLUSTERED. SQL Server instead follows the CLUSTERED or NONCLUSTERED
        // that the statement gave.
        const string indexes =
            "SELECT ts_objid(tbl_name) AS object_id, substr(name, length(tbl_name) + 2) AS name, rowid + 1 AS index_id, 2 AS type, 'NONCLUSTERED' AS type_desc, " +
            "CASE WHEN sql LIKE 'CREATE UNIQUE%' THEN 1 ELSE 0 END AS is_unique, 0 AS is_primary_key, 0 AS is_unique_constraint " +
            "FROM sqlite_master WHERE type = 'index' AND substr(name, 1, length(tbl_name) + 1) = tbl_name || '.' " +
            "UNION ALL SELECT ts_objid(tbl), name, CASE type WHEN 'PRIMARY KEY' THEN 1 ELSE 2 + rowid END, CASE type WHEN 'PRIMARY KEY' THEN 1 ELSE 2 END, " +
            "CASE type WHEN 'PRIMARY KEY' THEN 'CLUSTERED' ELSE 'NONCLUSTERED' END, 1, type = 'PRIMARY KEY', type = 'UNIQUE' FROM __standin_constraints c " +
            "WHERE type = 'PRIMARY KEY' OR type = 'UNIQUE' AND NOT EXISTS (SELECT 1 FROM sqlite_master WHERE type = 'index' AND name = c.tbl || '.' || c.name)";
        const string keys = "FROM __standin_constraints c JOIN __standin_constraint_columns k ON k.name = c.name";
        const string logins = "SELECT 'sa' AS name UNION SELECT name FROM __standin_logins";
        // Several view columns are fixed values here, unlike SQL Server. Every sysconstraints row
        // has colid and status 0, sys_foreign_keys always gives is_disabled 0, sys_triggers gives
        // is_instead_of_trigger 0 for every trigger, and every schema column reads dbo.
        foreach (var v in new[]
        {
            "__standin_objects AS SELECT name, CASE type WHEN 'PRIMARY KEY' THEN 'PK' WHEN 'FOREIGN KEY' THEN 'F' WHEN 'UNIQUE' THEN 'UQ' WHEN 'CHECK' THEN 'C' ELSE 'D' END AS xtype, " +
            "ts_objid(tbl) AS parent FROM __standin_constraints UNION ALL SELECT name, 'TR', ts_objid(tbl) FROM __standin_triggers",
            "sys_indexes AS " + indexes,
            "sys_sysindexes AS SELECT object_id AS id, name, index_id AS indid, is_unique FROM sys_indexes",
            "sysindexes AS SELECT * FROM sys_sysindexes",
            "information_schema_table_constraints AS SELECT " + db + " AS CONSTRAINT_CATALOG, 'dbo' AS CONSTRAINT_SCHEMA, name AS CONSTRAINT_NAME, " + db +
            " AS TABLE_CATALOG, 'dbo' AS TABLE_SCHEMA, tbl AS TABLE_NAME, type AS CONSTRAINT_TYPE, 'NO' AS IS_DEFERRABLE, 'NO' AS INITIALLY_DEFERRED FROM __standin_constraints WHERE type <> 'DEFAULT'",
            "information_schema_constraint_column_usage AS SELECT " + db + " AS TABLE_CATALOG, 'dbo' AS TABLE_SCHEMA, c.tbl AS TABLE_NAME, k.col AS COLUMN_NAME, " + db +
            " AS CONSTRAINT_CATALOG, 'dbo' AS CONSTRAINT_SCHEMA, c.name AS CONSTRAINT_NAME " + keys + " WHERE c.type <> 'DEFAULT'",
            "information_schema_key_column_usage AS SELECT " + db + " AS CONSTRAINT_CATALOG, 'dbo' AS CONSTRAINT_SCHEMA, c.name AS CONSTRAINT_NAME, " + db +
            " AS TABLE_CATALOG, 'dbo' AS TABLE_SCHEMA, c.tbl AS TABLE_NAME, k.col AS COLUMN_NAME, k.ord AS ORDINAL_POSITION " + keys + " WHERE c.type IN ('PRIMARY KEY', 'UNIQUE', 'FOREIGN KEY')",
            "sys_key_constraints AS SELECT name, ts_objid(name) AS object_id, ts_objid(tbl) AS parent_object_id, CASE type WHEN 'UNIQUE' THEN 'UQ' ELSE 'PK' END AS type " +
            "FROM __standin_constraints WHERE type IN ('PRIMARY KEY', 'UNIQUE')",
            "sys_foreign_keys AS SELECT name, ts_objid(name) AS object_id, ts_objid(tbl) AS parent_object_id, ts_objid(ref_tbl) AS referenced_object_id, 'F' AS type, 0 AS is_disabled " +
            "FROM __standin_constraints WHERE type = 'FOREIGN KEY'",
            "sys_default_constraints AS SELECT c.name, ts_objid(c.name) AS object_id, ts_objid(c.tbl) AS parent_object_id, " +
            "(SELECT cid + 1 FROM pragma_table_info(c.tbl) WHERE name = k.col) AS parent_column_id, c.definition, 'D' AS type " + keys + " WHERE c.type = 'DEFAULT'",
            "sys_check_constraints AS SELECT name, ts_objid(name) AS object_id, ts_objid(tbl) AS parent_object_id, definition, 'C' AS type FROM __standin_constraints WHERE type = 'CHECK'",
            "sysforeignkeys AS SELECT ts_objid(c.name) AS constid, ts_objid(c.tbl) AS fkeyid, ts_objid(c.ref_tbl) AS rkeyid, " +
            "(SELECT cid + 1 FROM pragma_table_info(c.tbl) WHERE name = k.col) AS fkey, (SELECT cid + 1 FROM pragma_table_info(c.ref_tbl) WHERE name = k.ref_col) AS rkey, " +
            "k.ord AS keyno " + keys + " WHERE c.type = 'FOREIGN KEY'",
            "sysconstraints AS SELECT ts_objid(name) AS constid, ts_objid(tbl) AS id, 0 AS colid, 0 AS status FROM __standin_constraints",
            "sys_triggers AS SELECT name, ts_objid(name) AS object_id, ts_objid(tbl) AS parent_id, 'TR' AS type, disabled AS is_disabled, 0 AS is_instead_of_trigger FROM __standin_triggers",
            "syscomments AS SELECT ts_objid(name) AS id, 1 AS colid, definition AS text FROM __standin_procedures UNION ALL SELECT ts_objid(name), 1, definition FROM __standin_triggers " +
            "UNION ALL SELECT ts_objid(name), 1, sql FROM sqlite_master WHERE type = 'view'",
            "sys_sql_modules AS SELECT id AS object_id, text AS definition FROM syscomments",
            "sys_databases AS SELECT name, database_id FROM (SELECT 'master' AS name, 1 AS database_id UNION ALL SELECT 'tempdb', 2 UNION ALL SELECT 'model', 3 " +
            "UNION ALL SELECT 'msdb', 4 UNION ALL SELECT " + db + ", 5) WHERE database_id < 5 OR name NOT IN ('master', 'tempdb', 'model', 'msdb')",
            "sys_syslogins AS SELECT name, name AS loginname FROM (" + logins + ")",
            "syslogins AS SELECT * FROM sys_syslogins",
            "sys_sql_logins AS SELECT name, 'S' AS type FROM (" + logins + ")",
            "sys_server_principals AS SELECT * FROM sys_sql_logins",
            "sys_sysusers AS SELECT 'dbo' AS name UNION SELECT name FROM __standin_logins",
            "sysusers AS SELECT * FROM sys_sysusers",
            "sys_database_principals AS SELECT * FROM sys_sysusers",
        })
            Run("CREATE TEMP VIEW IF NOT EXISTS " + v);
    }

    // ---------------- constraints ----------------

    record Constraint(string Name, string Type, List<string> Cols, bool OfColumn, string RefTable = null, List<string> RefCols = null,
        ScalarExpression Value = null, string Definition = null);

    static string ColName(ColumnReferenceExpression c) => c.MultiPartIdentifier.Identifiers.Last().Value;

    /// <summary>The constraints of a CREATE TABLE or ALTER TABLE ADD, named as SQL Server names those given without a name.</summary>
    static List<Constraint> Constraints(string table, TableDefinition def)
    {
        var list = new List<Constraint>();
        void Add(ConstraintDefinition c, string column)
        {
            var (prefix, cons) = c switch
            {
                UniqueConstraintDefinition u => (u.IsPrimaryKey ? "PK" : "UQ", new Constraint(null, u.IsPrimaryKey ? "PRIMARY KEY" : "UNIQUE",
                    u.Columns.Count > 0 ? u.Columns.Select(x => ColName(x.Column)).ToList() : [column], column != null)),
                ForeignKeyConstraintDefinition f => ("FK", new Constraint(null, "FOREIGN KEY", f.Columns.Count > 0 ? f.Columns.Select(x => x.Value).ToList() : [column],
                    column != null, Translator.TableName(f.ReferenceTableName), f.ReferencedTableColumns.Select(x => x.Value).ToList())),
                DefaultConstraintDefinition d => ("DF", new Constraint(null, "DEFAULT", [d.Column?.Value ?? column], column != null,
                    Value: d.Expression, Definition: "(" + Translator.Text(d.Expression) + ")")),
                CheckConstraintDefinition k => ("CK", new Constraint(null, "CHECK", column == null ? [] : [column], column != null,
                    Definition: "(" + Translator.Text(k.CheckCondition) + ")")),
                _ => (null, null),
            };
            if (cons == null) return;
            string name = c.ConstraintIdentifier?.Value
                ?? $"{prefix}__{(table.Length > 8 ? table[..8] : table)}__{Guid.NewGuid().ToString("N")[..16].ToUpperInvariant()}";
            list.Add(cons with { Name = name });
        }
        foreach (var c in def.ColumnDefinitions)
        {
            foreach (var k in c.Constraints) Add(k, c.ColumnIdentifier.Value);
            if (c.DefaultConstraint != null) Add(c.DefaultConstraint, c.ColumnIdentifier.Value);
        }
        foreach (var k in def.TableConstraints) Add(k, null);
        return list;
    }

    void KeepConstraint(string table, Constraint c)
    {
        // Only names in the constraint table are checked for error 2714. SQL Server raises it for
        // a name already used by any object in the schema, tables and procedures included.
        if (Run("SELECT 1 FROM __standin_constraints WHERE name = @n", new() { ["@n"] = c.Name }).Rows.Count > 0)
            throw new SqlError(2714, $"There is already an object named '{c.Name}' in the database.");
        Run("INSERT INTO __standin_constraints (name, tbl, type, ref_tbl, definition) VALUES (@n, @t, @k, @r, @d)",
            new() { ["@n"] = c.Name, ["@t"] = table, ["@k"] = c.Type, ["@r"] = c.RefTable, ["@d"] = c.Definition });
        for (int i = 0; i < c.Cols.Count; i++)
            Run("INSERT INTO __standin_constraint_columns (name, ord, col, ref_col) VALUES (@n, @o, @c, @r)",
                new() { ["@n"] = c.Name, ["@o"] = (long)(i + 1), ["@c"] = c.Cols[i], ["@r"] = c.RefCols != null && i < c.RefCols.Count ? c.RefCols[i] : null });
        SchemaChanged();
    }

    /// <summary>CREATE TABLE: its constraints go into the catalog (SQLite already enforces the keys).</summary>
    void KeepConstraints(string table, TableDefinition def)
    {
        if (table.StartsWith('#')) return;
        foreach (var c in Constraints(table, def)) KeepConstraint(table, c);
    }

    /// <summary>DROP TABLE: the table's constraints and triggers go with it.</summary>
    void ForgetTable(string table)
    {
        Run("DELETE FROM __standin_constraint_columns WHERE name IN (SELECT name FROM __standin_constraints WHERE tbl = @t)", new() { ["@t"] = table });
        Run("DELETE FROM __standin_constraints WHERE tbl = @t", new() { ["@t"] = table });
        Run("DELETE FROM __standin_triggers WHERE tbl = @t", new() { ["@t"] = table });
        SchemaChanged();
    }

    /// <summary>
    /// ALTER TABLE ... ADD: the constraints of the columns added are only kept (the columns already carry
    /// them); ADD [CONSTRAINT n] PRIMARY KEY / UNIQUE / DEFAULT ... FOR change the table, FOREIGN KEY and
    /// CHECK are kept in the catalog.
    /// </summary>
    void AddConstraints(string table, TableDefinition def)
    {
        foreach (var c in Constraints(table, def))
        {
            // A FOREIGN KEY or CHECK added here is only recorded, because no case below changes
            // the table. So neither is enforced or checked against existing rows, unlike SQL
            // Server, which by default validates both.
            if (!c.OfColumn && c.Type != "CHECK")
            {
                var cols = TableColumns(table) ?? throw new SqlError(4902, $"Cannot find the object \"{table}\" because it does not exist or you do not have permissions.");
                foreach (var n in c.Cols.Where(n => !cols.Any(x => x.Name.Equals(n, StringComparison.OrdinalIgnoreCase))))
                    throw new SqlError(1911, $"Column name '{n}' does not exist in the target table or view.");
                switch (c.Type)
                {
                    case "PRIMARY KEY":
                        if (Run("SELECT 1 FROM pragma_table_info(@t) WHERE pk > 0", new() { ["@t"] = table }).Rows.Count > 0)
                            throw new SqlError(1779, $"Table '{table}' already has a primary key defined on it.");
                        Rebuild(table, null, c.Cols);
                        break;
                    case "UNIQUE":
                        Run($"CREATE UNIQUE INDEX {Translator.Q(table + "." + c.Name)} ON {Translator.Q(table)} ({string.Join(", ", c.Cols.Select(Translator.Q))})");
                        break;
                    case "DEFAULT":
                        string value = new Translator(this).Expr(c.Value).Sql;
                        Rebuild(table, cols => cols.Find(x => x.Name.Equals(c.Cols[0], StringComparison.OrdinalIgnoreCase)).Default = "(" + value + ")");
                        break;
                }
            }
            KeepConstraint(table, c);
        }
    }

    /// <summary>ALTER TABLE ... DROP CONSTRAINT n.</summary>
    void DropConstraint(string table, string name)
    {
        var r = Run("SELECT type, (SELECT col FROM __standin_constraint_columns k WHERE k.name = c.name) FROM __standin_constraints c WHERE name = @n AND tbl = @t",
            new() { ["@n"] = name, ["@t"] = table });
        if (r.Rows.Count == 0) throw new SqlError(3728, $"'{name}' is not a constraint.");
        switch ((string)r.Rows[0][0])
        {
            case "PRIMARY KEY": Rebuild(table, null, []); break;
            case "UNIQUE": Run("DROP INDEX IF EXISTS " + Translator.Q(table + "." + name)); break;
            case "DEFAULT": Rebuild(table, cols => cols.Find(x => x.Name.Equals((string)r.Rows[0][1], StringComparison.OrdinalIgnoreCase)).Default = null); break;
        }
        Run("DELETE FROM __standin_constraint_columns WHERE name = @n", new() { ["@n"] = name });
        Run("DELETE FROM __standin_constraints WHERE name = @n", new() { ["@n"] = name });
        SchemaChanged();
    }

    /// <summary>ALTER TABLE t ALTER COLUMN c type [NULL | NOT NULL]: no NOT NULL makes the column nullable, as SQL Server does.</summary>
    void AlterColumn(AlterTableAlterColumnStatement ac)
    {
        string table = Translator.TableName(ac.SchemaObjectName), column = ac.ColumnIdentifier.Value;
        if (ac.DataType == null) return; // ADD/DROP ROWGUIDCOL, PERSISTED ... change nothing SQLite keeps
        var t = new Translator(this).TypeOf(ac.DataType, false);
        if (TableColumns(table) == null) throw new SqlError(4902, $"Cannot find the object \"{table}\" because it does not exist or you do not have permissions.");
        Rebuild(table, cols =>
        {
            var c = cols.Find(x => x.Name.Equals(column, StringComparison.OrdinalIgnoreCase))
                ?? throw new SqlError(4924, $"ALTER TABLE ALTER COLUMN failed because column '{column}' does not exist in table '{table}'.");
            c.Decl = t.SqliteDecl + (c.Decl.EndsWith(" identity", StringComparison.OrdinalIgnoreCase) ? " identity" : "");
            c.NotNull = ac.AlterTableAlterColumnOption == AlterTableAlterColumnOption.NotNull;
        });
    }

    class ColDef
    {
        public string Name, Decl, Default;
        public bool NotNull;
    }

    /// <summary>
    /// Builds a table again (SQLite's way to change a column or the key): a new table with the changed
    /// columns and key, the rows copied, the old one dropped and the new one renamed, then its indexes
    /// and triggers made again. pk null keeps the key.
    /// </summary>
    void Rebuild(string table, Action<List<ColDef>> change, List<string> pk = null)
    {
        var m = Run("SELECT name, sql FROM sqlite_master WHERE type = 'table' AND name = @t COLLATE NOCASE", new() { ["@t"] = table });
        if (m.Rows.Count == 0) throw new SqlError(4902, $"Cannot find the object \"{table}\" because it does not exist or you do not have permissions.");
        string name = (string)m.Rows[0][0], sql = (string)m.Rows[0][1];
        var info = Run("SELECT name, type, \"notnull\", dflt_value, pk FROM pragma_table_info(@t)", new() { ["@t"] = name }).Rows;
        var cols = info.Select(x => new ColDef { Name = (string)x[0], Decl = (string)x[1] ?? "", NotNull = (long)x[2] == 1, Default = (string)x[3] }).ToList();
        var oldPk = info.Where(x => (long)x[4] > 0).OrderBy(x => (long)x[4]).Select(x => (string)x[0]).ToList();
        var before = cols.Select(c => c.Name).ToList();
        change?.Invoke(cols);
        pk ??= oldPk;
        bool rowid = pk.Count == 1 && oldPk.SequenceEqual(pk) && sql.Contains("AUTOINCREMENT", StringComparison.OrdinalIgnoreCase);
        var parts = cols.Select(c => rowid && c.Name == pk[0] ? Translator.Q(c.Name) + " INTEGER PRIMARY KEY AUTOINCREMENT"
            : Translator.Q(c.Name) + " " + c.Decl + (SqlType.FromDecl(c.Decl).IsString ? " COLLATE CIAI" : "") + (c.NotNull ? " NOT NULL" : "") + (c.Default != null ? " DEFAULT " + c.Default : "")).ToList();
        if (pk.Count > 0 && !rowid) parts.Add("PRIMARY KEY (" + string.Join(", ", pk.Select(Translator.Q)) + ")");
        foreach (var u in Run("SELECT name FROM pragma_index_list(@t) WHERE origin = 'u'", new() { ["@t"] = name }).Rows)
            parts.Add("UNIQUE (" + string.Join(", ", Run("SELECT name FROM pragma_index_info(@i) ORDER BY seqno", new() { ["@i"] = u[0] }).Rows.Select(x => Translator.Q((string)x[0]))) + ")");
        var keep = Run("SELECT sql FROM sqlite_master WHERE tbl_name = @t AND type IN ('index', 'trigger') AND sql IS NOT NULL", new() { ["@t"] = name }).Rows.Select(x => (string)x[0]).ToList();
        var seq = rowid ? Run("SELECT seq FROM sqlite_sequence WHERE name = @t", new() { ["@t"] = name }).Rows.FirstOrDefault()?[0] : null;
        const string work = "__standin_rebuild";
        string list = string.Join(", ", before.Where(b => cols.Any(c => c.Name == b)).Select(Translator.Q));
        Run("PRAGMA legacy_alter_table = ON");
        try
        {
            Run("DROP TABLE IF EXISTS " + work);
            Run($"CREATE TABLE {work} ({string.Join(", ", parts)})");
            Run($"INSERT INTO {work} ({list}) SELECT {list} FROM {Translator.Q(name)}");
            Run("DROP TABLE " + Translator.Q(name));
            Run($"ALTER TABLE {work} RENAME TO {Translator.Q(name)}");
            foreach (var s in keep) Run(s);
            if (seq != null) Run("UPDATE sqlite_sequence SET seq = @s WHERE name = @t", new() { ["@s"] = seq, ["@t"] = name });
        }
        finally { Run("PRAGMA legacy_alter_table = OFF"); }
        SchemaChanged();
    }

    /// <summary>The system procedures that put logins and users in roles: every login already has every right here.</summary>
    static readonly HashSet<string> ServerRoleProcedures = new(StringComparer.OrdinalIgnoreCase)
    {
        "sp_addsrvrolemember", "sys_sp_addsrvrolemember", "sp_addrolemember", "sys_sp_addrolemember", "sp_droprolemember", "sp_dropsrvrolemember",
    };

    /// <summary>CREATE LOGIN: the stand-in lets every login in; the name goes into SYS.SYSLOGINS.</summary>
    void CreateLogin(CreateLoginStatement cl)
    {
        // Only the login name is kept, and the password, default database and other options of the
        // statement are ignored. SQL Server stores them and checks the password when the login
        // connects.
        if (Run("SELECT 1 FROM sys_syslogins WHERE name = @n", new() { ["@n"] = cl.Name.Value }).Rows.Count > 0)
            throw new SqlError(15025, $"The server principal '{cl.Name.Value}' already exists.");
        Run("INSERT INTO __standin_logins (name) VALUES (@n)", new() { ["@n"] = cl.Name.Value });
    }
}
