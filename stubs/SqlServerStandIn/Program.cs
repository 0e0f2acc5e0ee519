// Stands in for SQL Server (a stub, not a product): a TDS server on 127.0.0.1 that SqlClient can
// connect to; the statements run on a SQLite file. Options (or environment variables):
//   --port N        (SQLSTANDIN_PORT, default 1433)
//   --db FILE       (SQLSTANDIN_DB, default data/standin.db beside the program)
//   --fresh         delete the database file first
//   --load FILE.sql run a T-SQL script (GO separators allowed) before serving; may repeat
//   --no-serve      stop after --load
//   --verbose       (SQLSTANDIN_VERBOSE=1) print every batch and the SQLite statements
using System.Net;
using System.Net.Sockets;
using System.Text;
using Microsoft.Data.Sqlite;
using SqlServerStandIn;

int port = int.TryParse(Environment.GetEnvironmentVariable("SQLSTANDIN_PORT"), out var ep) ? ep : 1433;
string dbPath = Environment.GetEnvironmentVariable("SQLSTANDIN_DB") ?? Path.Combine(AppContext.BaseDirectory, "data", "standin.db");
bool fresh = false, serve = true;
Session.Verbose = Environment.GetEnvironmentVariable("SQLSTANDIN_VERBOSE") == "1";
var loads = new List<string>();
for (int i = 0; i < args.Length; i++)
{
    switch (args[i])
    {
        case "--port": port = int.Parse(args[++i]); break;
        case "--db": dbPath = args[++i]; break;
        case "--fresh": fresh = true; break;
        case "--load": loads.Add(args[++i]); break;
        case "--no-serve": serve = false; break;
        case "--verbose": Session.Verbose = true; break;
        default: Console.Error.WriteLine($"unknown option {args[i]}"); return 2;
    }
}

dbPath = Path.GetFullPath(dbPath);
Directory.CreateDirectory(Path.GetDirectoryName(dbPath)!);
if (fresh)
    foreach (var f in new[] { dbPath, dbPath + "-wal", dbPath + "-shm" })
        if (File.Exists(f)) File.Delete(f);
using (var c = new SqliteConnection("Data Source=" + dbPath))
{
    c.Open();
    using var cmd = c.CreateCommand();
    cmd.CommandText = "PRAGMA journal_mode = WAL";
    cmd.ExecuteNonQuery();
}

int loadErrors = 0;
foreach (var file in loads)
{
    using var s = new Session(dbPath, "master");
    int failed = s.Load(File.ReadAllText(file));
    if (failed > 0) { loadErrors += failed; Console.Error.WriteLine($"{failed} batch(es) of {file} failed"); }
    Console.WriteLine($"loaded {file}");
}
if (!serve) return loadErrors == 0 ? 0 : 1;

var listener = new TcpListener(IPAddress.Loopback, port);
listener.Start();
try
{
    // "localhost" may resolve to ::1 first: answer there too when the machine has IPv6 loopback.
    var v6 = new TcpListener(IPAddress.IPv6Loopback, port);
    v6.Start();
    new Thread(() => Accept(v6)) { IsBackground = true }.Start();
}
catch (SocketException) { }
Console.WriteLine($"SQL Server stand-in listening on 127.0.0.1:{port}, database file {dbPath}");
Accept(listener);
return 0;

void Accept(TcpListener l)
{
    while (true)
    {
        var client = l.AcceptTcpClient();
        new Thread(() => Serve(client)) { IsBackground = true }.Start();
    }
}

void Serve(TcpClient client)
{
    Session session = null;
    try
    {
        client.NoDelay = true;
        var tds = new TdsStream(client.GetStream());
        while (true)
        {
            var (type, data) = tds.ReadMessage();
            switch (type)
            {
                case PacketType.PreLogin:
                    tds.WriteMessage(PacketType.Reply, PreLoginReply());
                    break;
                case PacketType.Login7:
                {
                    var (version, packetSize, database, user) = ReadLogin(data);
                    tds.PacketSize = Math.Clamp(packetSize, 512, 32767);
                    session = new Session(dbPath, database) { LoginName = string.IsNullOrEmpty(user) ? "sa" : user };
                    var w = session.Out;
                    w.EnvChange(1, session.Database, "master");
                    w.EnvChangeBytes(7, TokenWriter.Collation, []);
                    w.EnvChange(2, "us_english", "");
                    w.LoginAck(version >= 0x74000004 ? 0x74000004 : version);
                    w.EnvChange(4, tds.PacketSize.ToString(), "4096");
                    w.Done(0xFD, 0, 0, 0);
                    tds.WriteMessage(PacketType.Reply, w.Take());
                    if (Session.Verbose) Console.WriteLine($"[{session.Spid}] login, database {session.Database}");
                    break;
                }
                case PacketType.SqlBatch:
                case PacketType.Rpc:
                case PacketType.TransactionManager:
                {
                    if (session == null) return;
                    if ((tds.LastStatus & 0x18) != 0) session.Reset(keepTransaction: (tds.LastStatus & 0x10) != 0);
                    if (type == PacketType.SqlBatch)
                    {
                        var r = new PayloadReader(data);
                        r.AllHeaders();
                        session.Batch(Encoding.Unicode.GetString(data, r.Pos, data.Length - r.Pos));
                    }
                    else if (type == PacketType.Rpc) session.Rpc(data);
                    else session.TransactionManager(data);
                    tds.WriteMessage(PacketType.Reply, session.Out.Take());
                    break;
                }
                case PacketType.Attention:
                    var a = new TokenWriter();
                    a.Done(0xFD, TokenWriter.DoneAttn, 0, 0);
                    tds.WriteMessage(PacketType.Reply, a.Take());
                    break;
                default:
                    Console.Error.WriteLine($"unsupported TDS message type {type}");
                    return;
            }
        }
    }
    catch (EndOfStreamException) { }
    catch (IOException) { }
    catch (Exception e) { Console.Error.WriteLine($"connection failed: {e}"); }
    finally
    {
        session?.Dispose();
        client.Dispose();
    }
}

static byte[] PreLoginReply()
{
    // VERSION, ENCRYPTION (NOT_SUP), INSTOPT, THREADID, MARS (off)
    var opts = new (byte Token, byte[] Data)[]
    {
        (0, [13, 0, 0x0F, 0xA0, 0, 0]), (1, [2]), (2, [0]), (3, []), (4, [0]),
    };
    var ms = new MemoryStream();
    int offset = opts.Length * 5 + 1;
    foreach (var (token, d) in opts)
    {
        ms.WriteByte(token);
        ms.WriteByte((byte)(offset >> 8)); ms.WriteByte((byte)offset);
        ms.WriteByte((byte)(d.Length >> 8)); ms.WriteByte((byte)d.Length);
        offset += d.Length;
    }
    ms.WriteByte(0xFF);
    foreach (var (_, d) in opts) ms.Write(d);
    return ms.ToArray();
}

static (uint Version, int PacketSize, string Database, string User) ReadLogin(byte[] d)
{
    var r = new PayloadReader(d);
    r.Int();
    uint version = (uint)r.Int();
    int packetSize = r.Int();
    string Field(int pos)
    {
        r.Pos = pos;
        int off = r.UShort(), len = r.UShort();
        r.Pos = off;
        return r.Unicode(len);
    }
    // LOGIN7 sends the version little-endian (0x74000004 arrives as 04 00 00 74).
    return (version, packetSize, Field(68), Field(40));
}
