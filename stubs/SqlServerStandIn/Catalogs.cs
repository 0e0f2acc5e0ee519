// Stands in for SQL Server (a stub, not a product): databases besides the main one. The main data
// file holds every catalog a connection names (master, BriviLio ...); a database made with CREATE
// DATABASE gets a data file of its own beside it (BriviLio.db -> BriviLio.xmlnfe.db), which the
// connections whose Initial Catalog (or USE) names it work on.
using Microsoft.Data.Sqlite;

namespace SqlServerStandIn;

public partial class Session
{
    string mainPath, currentFile;

    /// <summary>The data file of a database made with CREATE DATABASE (it may not exist yet).</summary>
    public static string CatalogPath(string mainPath, string database) =>
        Path.Combine(Path.GetDirectoryName(mainPath)!, Path.GetFileNameWithoutExtension(mainPath) + "." + database.ToLowerInvariant() + Path.GetExtension(mainPath));

    /// <summary>The data files of the databases made beside the main file (--fresh deletes them).</summary>
    public static IEnumerable<string> CatalogFiles(string mainPath) =>
        Directory.Exists(Path.GetDirectoryName(mainPath)) ? Directory.GetFiles(Path.GetDirectoryName(mainPath)!, Path.GetFileNameWithoutExtension(mainPath) + ".*" + Path.GetExtension(mainPath) + "*") : [];

    /// <summary>The file a connection to this database works on: its own file, else the main one.</summary>
    string FileOf(string path, string database)
    {
        mainPath ??= path;
        string own = CatalogPath(mainPath, database);
        return currentFile = File.Exists(own) ? own : mainPath;
    }

    void CreateCatalog(string name)
    {
        string file = CatalogPath(mainPath, name);
        if (File.Exists(file) || name.Equals("master", StringComparison.OrdinalIgnoreCase))
            throw new SqlError(1801, $"Database '{name}' already exists. Choose a different database name.");
        using var c = new SqliteConnection("Data Source=" + file);
        c.Open();
        using var cmd = c.CreateCommand();
        cmd.CommandText = "PRAGMA journal_mode = WAL";
        cmd.ExecuteNonQuery();
    }

    /// <summary>USE (and the connection pool's reset): go on in the named database's file.</summary>
    void UseCatalog(string name)
    {
        if (CatalogPath(mainPath, name) is var own && (File.Exists(own) ? own : mainPath) == currentFile) return;
        var other = new Session(mainPath, name);
        Conn.Dispose();
        Conn = other.Conn;
        db = other.db;
        currentFile = other.currentFile;
        tableCache.Clear();
        cursors.Clear();
    }
}
