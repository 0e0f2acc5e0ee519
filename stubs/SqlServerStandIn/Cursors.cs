// Stands in for SQL Server (a stub, not a product): what the procedures' bodies use beyond single
// statements — cursors (DECLARE ... CURSOR FOR, OPEN, FETCH, CLOSE, DEALLOCATE, @@FETCH_STATUS, CURSOR_STATUS),
// GOTO with labels, and the temporary tables a procedure creates, dropped when it ends.
using Microsoft.SqlServer.TransactSql.ScriptDom;

namespace SqlServerStandIn;

public partial class Session
{
    /// <summary>A cursor of this connection: its query, and once opened the rows read at OPEN.</summary>
    class Cursor(SelectStatement select)
    {
        public readonly SelectStatement Select = select;
        public List<object[]> Rows;
        public List<Col> Cols;
        public int Pos = -1;
        public bool Local;
    }

    readonly Dictionary<string, Cursor> cursors = new(StringComparer.OrdinalIgnoreCase);
    public int FetchStatus = -1;

    class GotoSignal(string label) : Exception { public string Label = label; }

    static string CursorName(CursorId id) => id.Name.Identifier?.Value ?? SqlType.AsText((id.Name.ValueExpression as StringLiteral)?.Value);

    Cursor FindCursor(CursorId id) => cursors.TryGetValue(CursorName(id), out var c) ? c
        : throw new SqlError(16916, $"A cursor with the name '{CursorName(id)}' does not exist.");

    /// <summary>CURSOR_STATUS('local' or 'global', name): 1 open with rows, 0 open and empty, -1 closed, -3 no such cursor in that scope.</summary>
    public int CursorStatus(string scope, string name) =>
        !cursors.TryGetValue(name, out var c) || !scope.Equals(c.Local ? "local" : "global", StringComparison.OrdinalIgnoreCase) ? -3
        : c.Rows == null ? -1 : c.Rows.Count > 0 ? 1 : 0;

    /// <summary>The cursor and GOTO statements; false for any other statement.</summary>
    bool ExecCursorOrGoto(TSqlStatement st)
    {
        switch (st)
        {
            case DeclareCursorStatement dc:
                cursors[dc.Name.Value] = new Cursor(dc.CursorDefinition.Select) { Local = dc.CursorDefinition.Options.Any(o => o.OptionKind == CursorOptionKind.Local) };
                return true;
            case OpenCursorStatement oc:
            {
                var c = FindCursor(oc.Cursor);
                if (c.Rows != null) throw new SqlError(16905, $"The cursor is already open.");
                var tr = new Translator(this);
                var (sql, cols) = tr.Select(c.Select);
                c.Rows = Run(sql, tr.Binds).Rows;
                c.Cols = cols;
                c.Pos = -1;
                return true;
            }
            case FetchCursorStatement fc:
            {
                var c = FindCursor(fc.Cursor);
                if (c.Rows == null) throw new SqlError(16917, "Cursor is not open.");
                c.Pos = (fc.FetchType?.Orientation ?? FetchOrientation.Next) switch
                {
                    FetchOrientation.First => 0, FetchOrientation.Last => c.Rows.Count - 1,
                    FetchOrientation.Prior => c.Pos - 1, _ => c.Pos + 1,
                };
                bool found = c.Pos >= 0 && c.Pos < c.Rows.Count;
                FetchStatus = found ? 0 : -1;
                if (c.Pos >= c.Rows.Count) c.Pos = c.Rows.Count;
                if (found)
                    for (int i = 0; i < fc.IntoVariables.Count; i++)
                    {
                        var v = GetVar(fc.IntoVariables[i].Name);
                        v.Value = v.Type.Coerce(c.Cols[i].Type.Kind == K.Unknown ? c.Rows[c.Pos][i] : c.Cols[i].Type.Coerce(c.Rows[c.Pos][i]));
                    }
                return true;
            }
            case CloseCursorStatement cc:
            {
                var c = FindCursor(cc.Cursor);
                if (c.Rows == null) throw new SqlError(16917, "Cursor is not open.");
                c.Rows = null;
                return true;
            }
            case DeallocateCursorStatement dc:
                FindCursor(dc.Cursor);
                cursors.Remove(CursorName(dc.Cursor));
                return true;
            case GoToStatement gt: throw new GotoSignal(gt.LabelName.Value);
            case LabelStatement: return true;
            default: return false;
        }
    }

    /// <summary>Runs a statement list; a GOTO to a label of this list goes on after the label, one to a
    /// label elsewhere goes up to the enclosing list.</summary>
    void ExecListWithLabels(IList<TSqlStatement> list)
    {
        int i = 0;
        while (i < list.Count)
        {
            try
            {
                for (; i < list.Count; i++) Exec(list[i]);
            }
            catch (GotoSignal g)
            {
                int at = -1;
                for (int j = 0; j < list.Count && at < 0; j++)
                    if (list[j] is LabelStatement l && string.Equals(l.Value.TrimEnd(':'), g.Label, StringComparison.OrdinalIgnoreCase)) at = j;
                if (at < 0) throw;
                i = at + 1;
            }
        }
    }

    List<string> TempTables() => Run("SELECT name FROM sqlite_temp_master WHERE type = 'table'").Rows.Select(r => (string)r[0]).ToList();

    /// <summary>Drops the temporary tables a procedure, sp_executesql or EXEC('...') created and left (SQL Server drops them when it ends); the trigger capture tables (__*) stay for the session.</summary>
    void DropTempTablesSince(List<string> before)
    {
        var added = TempTables().Except(before, StringComparer.OrdinalIgnoreCase).Where(t => !t.StartsWith("__")).ToList();
        foreach (var t in added) Run("DROP TABLE IF EXISTS temp." + Translator.Q(t));
        if (added.Count > 0) SchemaChanged();
    }
}
