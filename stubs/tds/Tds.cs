// Stand-in for SQL Server for the reader (004_reader): a small TDS 7.4 responder on 127.0.0.1 that runs the reader's SQL on SQLite.
// Build: dotnet build stubs/tds/tds.csproj    Run: mono stubs/tds/bin/Debug/net48/tds.exe [port=14330] [dbfile=reader.db] [schema] (bin/Release/... after -c Release)
// An empty database gets its tables from the schema file (default: use_datatabel.sql beside tds.exe). Any login passes; no TLS, no RPC.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using Mono.Data.Sqlite;

static class Tds
{
    static string db;

    static void Main(string[] args)
    {
        int port = args.Length > 0 ? int.Parse(args[0]) : 14330;
        db = Path.GetFullPath(args.Length > 1 ? args[1] : "reader.db");
        string schema = args.Length > 2 ? args[2] : Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "use_datatabel.sql");
        using (var c = Open())
        using (var cmd = new SqliteCommand("select count(*) from sqlite_master", c))
            if (Convert.ToInt64(cmd.ExecuteScalar()) == 0)
                new SqliteCommand(File.ReadAllText(schema), c).ExecuteNonQuery();
        var listener = new TcpListener(IPAddress.Loopback, port);
        listener.Start();
        Console.WriteLine("tds: listening on 127.0.0.1:" + port + ", database " + db);
        while (true)
        {
            var client = listener.AcceptTcpClient();
            new Thread(() => new Session(client.GetStream()).Run()) { IsBackground = true }.Start();
        }
    }

    internal static SqliteConnection Open()
    {
        var c = new SqliteConnection("Data Source=" + db);
        c.Open();
        return c;
    }
}

class Session
{
    static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };   // Latin1_General_CI_AS
    readonly Stream net;
    readonly SqliteConnection sql = Tds.Open();
    readonly MemoryStream buf = new MemoryStream();
    readonly BinaryWriter w;
    long tranId;                                                            // the open transaction's descriptor

    public Session(Stream s) { net = s; w = new BinaryWriter(buf); }

    public void Run()
    {
        using (net)
        using (sql)
            try
            {
                while (true)
                {
                    int type;
                    byte[] m = Read(out type);
                    if (type == 0x12) Prelogin();
                    else if (type == 0x10) Login(m);
                    else if (type == 0x01) Batch(m);
                    else if (type == 0x0E) TransactionManager(m);
                    else if (type == 0x06) Done(0x20, 0);                       // attention
                    else { Error("TDS request type " + type + " is not supported"); Done(0x02, 0); }
                    Send();
                }
            }
            catch (Exception e) { if (!(e is IOException)) Console.Error.WriteLine("tds: " + e); }
    }

    byte[] Read(out int type)
    {
        var m = new MemoryStream();
        var h = new byte[8];
        do
        {
            Fill(h);
            type = h[0];
            var b = new byte[(h[2] << 8 | h[3]) - 8];
            Fill(b);
            m.Write(b, 0, b.Length);
        } while ((h[1] & 0x01) == 0);
        return m.ToArray();
    }

    void Fill(byte[] b)
    {
        for (int n = 0, r; n < b.Length; n += r)
            if ((r = net.Read(b, n, b.Length - n)) == 0) throw new EndOfStreamException();
    }

    void Send()
    {
        byte[] b = buf.ToArray();
        buf.SetLength(0);
        for (int off = 0, id = 1; ; off += 4088, id++)
        {
            int n = Math.Min(4088, b.Length - off);
            bool last = off + n == b.Length;
            net.Write(new byte[] { 4, (byte)(last ? 1 : 0), (byte)((n + 8) >> 8), (byte)(n + 8), 0, 0, (byte)id, 0 }, 0, 8);
            net.Write(b, off, n);
            if (last) break;
        }
    }

    void Prelogin()
    {
        // VERSION, ENCRYPTION = NOT_SUP, INSTOPT, THREADID, MARS = off
        byte[][] opts = { new byte[] { 11, 0, 0x08, 0x34, 0, 0 }, new byte[] { 2 }, new byte[] { 0 }, new byte[4], new byte[] { 0 } };
        int off = 5 * opts.Length + 1;
        for (int i = 0; i < opts.Length; off += opts[i].Length, i++)
            w.Write(new byte[] { (byte)i, (byte)(off >> 8), (byte)off, 0, (byte)opts[i].Length });
        w.Write((byte)0xFF);
        foreach (var o in opts) w.Write(o);
    }

    void Login(byte[] m)
    {
        // Only the database name is read from the login record. It is echoed back as the current
        // database without any check that it exists, whereas SQL Server refuses a login to a
        // missing database.
        string dbName = Encoding.Unicode.GetString(m, BitConverter.ToUInt16(m, 68), BitConverter.ToUInt16(m, 70) * 2);
        EnvChange(1, dbName, "master");
        Token(0xE3, () => { w.Write((byte)7); w.Write((byte)5); w.Write(Collation); w.Write((byte)0); });
        // The packet size is always 4096, whatever the client asked for, whereas SQL Server grants
        // the requested size.
        EnvChange(4, "4096", "4096");
        Token(0xAD, () => { w.Write((byte)1); w.Write(new byte[] { 0x74, 0, 0, 4 }); BVarChar("tds"); w.Write(new byte[] { 1, 0, 0, 0 }); });
        Done(0, 0);
    }

    void Batch(byte[] m)
    {
        int headers = BitConverter.ToInt32(m, 0);
        string text = Encoding.Unicode.GetString(m, headers, m.Length - headers);
        try
        {
            using (var cmd = new SqliteCommand(text, sql))
            using (var r = cmd.ExecuteReader())
            {
                do if (r.FieldCount > 0) Rows(r); while (r.NextResult());
                Done(r.RecordsAffected >= 0 ? 0x10 : 0, Math.Max(r.RecordsAffected, 0));
            }
        }
        catch (Exception e) { buf.SetLength(0); Error(e.Message); Done(0x02, 0); }
    }

    // A result set: COLMETADATA, ROWs and DONE. Integers go out as bigint (INTN 8), reals as float, the rest as nvarchar.
    void Rows(SqliteDataReader r)
    {
        int n = r.FieldCount;
        var rows = new List<object[]>();
        while (r.Read()) { var v = new object[n]; r.GetValues(v); rows.Add(v); }
        var kind = new char[n];
        for (int i = 0; i < n; i++)
        {
            Type t = r.GetFieldType(i);
            // The wire type comes from the first non-null value, not from the column's declaration
            // as in SQL Server. An all-null or empty result falls back to the type SQLite reports.
            object first = rows.Find(v => !(v[i] is DBNull))?[i];
            if (first != null) t = first.GetType();
            kind[i] = t == typeof(long) || t == typeof(int) || t == typeof(short) || t == typeof(byte) || t == typeof(bool) ? 'i'
                : t == typeof(double) || t == typeof(float) || t == typeof(decimal) ? 'f' : 's';
        }
        w.Write((byte)0x81);
        w.Write((ushort)n);
        for (int i = 0; i < n; i++)
        {
            w.Write(0);                                                         // user type
            w.Write((ushort)1);                                                 // nullable
            if (kind[i] == 's') { w.Write((byte)0xE7); w.Write((ushort)8000); w.Write(Collation); }
            else w.Write(new byte[] { (byte)(kind[i] == 'i' ? 0x26 : 0x6D), 8 });
            BVarChar(r.GetName(i));
        }
        foreach (var v in rows)
        {
            w.Write((byte)0xD1);
            for (int i = 0; i < n; i++)
                if (v[i] is DBNull) { if (kind[i] == 's') w.Write((ushort)0xFFFF); else w.Write((byte)0); }
                else if (kind[i] == 'i') { w.Write((byte)8); w.Write(Convert.ToInt64(v[i])); }
                else if (kind[i] == 'f') { w.Write((byte)8); w.Write(Convert.ToDouble(v[i])); }
                else
                {
                    byte[] s = Encoding.Unicode.GetBytes(Convert.ToString(v[i], CultureInfo.InvariantCulture));
                    w.Write((ushort)s.Length);
                    w.Write(s);
                }
        }
        Done(0x11, rows.Count, 0xC1);
    }

    // TM_BEGIN_XACT 5, TM_COMMIT_XACT 7, TM_ROLLBACK_XACT 8; answered with ENVCHANGE 8, 9 or 10.
    void TransactionManager(byte[] m)
    {
        int req = BitConverter.ToUInt16(m, BitConverter.ToInt32(m, 0));
        try
        {
            if (req == 5)
            {
                new SqliteCommand("BEGIN", sql).ExecuteNonQuery();
                tranId++;
                Token(0xE3, () => { w.Write((byte)8); w.Write((byte)8); w.Write(tranId); w.Write((byte)0); });
            }
            else if (req == 7 || req == 8)
            {
                new SqliteCommand(req == 7 ? "COMMIT" : "ROLLBACK", sql).ExecuteNonQuery();
                Token(0xE3, () => { w.Write((byte)(req + 2)); w.Write((byte)0); w.Write((byte)8); w.Write(tranId); });
            }
            else throw new NotSupportedException("transaction request " + req + " is not supported");
            Done(0, 0);
        }
        catch (Exception e) { Error(e.Message); Done(0x02, 0); }
    }

    void Token(byte type, Action body)
    {
        w.Write(type);
        long at = buf.Position;
        w.Write((ushort)0);
        body();
        long end = buf.Position;
        buf.Position = at;
        w.Write((ushort)(end - at - 2));
        buf.Position = end;
    }

    void EnvChange(byte type, string now, string old) => Token(0xE3, () => { w.Write(type); BVarChar(now); BVarChar(old); });

    void Error(string msg) => Token(0xAA, () =>
    {
        // Every error carries number 50000, state 1 and class 16, whereas SQL Server reports each
        // error's own number.
        w.Write(50000); w.Write((byte)1); w.Write((byte)16);                     // number, state, class
        w.Write((ushort)msg.Length); w.Write(Encoding.Unicode.GetBytes(msg));
        BVarChar("tds"); BVarChar(""); w.Write(1);                              // server, procedure, line
    });

    void Done(int status, long count, int command = 0)
    {
        w.Write((byte)0xFD); w.Write((ushort)status); w.Write((ushort)command); w.Write(count);
    }

    void BVarChar(string s)
    {
        w.Write((byte)s.Length);
        w.Write(Encoding.Unicode.GetBytes(s));
    }
}
