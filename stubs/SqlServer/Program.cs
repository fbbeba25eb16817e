// Stand-in for SQL Server, which can't be had here: speaks the TDS that the samples' SqlClient (Mono)
// uses and runs their SQL on an in-memory SQLite database loaded from a T-SQL script.
// Usage: dotnet run --project stubs/SqlServer -- db/Northwind.sql
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Security.Cryptography;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using System.Threading.Tasks;
using Microsoft.Data.Sqlite;

static class Program
{
    static readonly SqliteConnection Db = new SqliteConnection("Data Source=:memory:");
    static readonly Dictionary<string, string> Procs = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
    static readonly Encoding U = Encoding.Unicode;
    static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };
    static readonly string Host = Environment.MachineName.ToUpperInvariant();
    // PRELOGIN reply: VERSION 15.0.2000, ENCRYPTION 02 (not supported).
    static readonly byte[] Prelogin = { 0, 0, 0x0B, 0, 6, 1, 0, 0x11, 0, 1, 0xFF, 0x0F, 0, 0x07, 0xD0, 0, 0, 2 };

    static void Main(string[] args)
    {
        Db.Open();
        var go = new Regex(@"^[ \t]*GO[ \t]*\r?$", RegexOptions.Multiline | RegexOptions.IgnoreCase);
        // Batches are split on lines holding only GO and run directly on SQLite, so the script
        // loads only where its T-SQL is also valid SQLite; a CREATE PROCEDURE batch is not run at
        // all, and only its text after AS is kept, with its parameter declarations ignored, unlike
        // SQL Server, which compiles the procedure.
        foreach (var batch in go.Split(File.ReadAllText(args[0])))
        {
            var m = Regex.Match(batch, @"^\s*CREATE\s+PROC(?:EDURE)?\s+(\S+).*?\bAS\b(.*)$", RegexOptions.Singleline | RegexOptions.IgnoreCase);
            if (m.Success) Procs[m.Groups[1].Value] = m.Groups[2].Value;
            else if (batch.Trim().Length > 0)
            {
                using var cmd = Db.CreateCommand();
                cmd.CommandText = batch;
                cmd.ExecuteNonQuery();
            }
        }
        foreach (var ip in new[] { IPAddress.Loopback, IPAddress.IPv6Loopback })
        {
            var listener = new TcpListener(ip, 1433);
            listener.Start();
            Task.Run(async () => { while (true) { var c = await listener.AcceptTcpClientAsync(); _ = Task.Run(() => Serve(c)); } });
        }
        Console.WriteLine("listening on 1433");
        Thread.Sleep(Timeout.Infinite);
    }

    static void Serve(TcpClient client)
    {
        using var _ = client;
        var s = client.GetStream();
        string login = "";
        try
        {
            while (true)
            {
                var (type, msg) = Receive(s);
                var w = Writer();
                try
                {
                    switch (type)
                    {
                        case 0x12: w.Write(Prelogin); break;
                        case 0x10: login = Login(s, msg); LoginAck(w); break;
                        case 0x01:
                            int h = BitConverter.ToInt32(msg, 0);
                            Execute(w, U.GetString(msg, h, msg.Length - h), new List<(string, object)>(), login, false);
                            break;
                        case 0x03: Rpc(w, msg, login); break;
                        // An attention message gets a DONE with only the attention-acknowledged
                        // bit set and cancels nothing, where SQL Server would cancel the running
                        // request; here each request has already finished before the next message
                        // is read.
                        case 0x06: Done(w, 0xFD, 0x20, 0, 0); break;
                        default: Done(w, 0xFD, 0, 0, 0); break;
                    }
                }
                catch (Exception e) when (e is not IOException)
                {
                    w = Writer();
                    Tok(w, 0xAA, t =>
                    {
                        // Every failure is sent as error number 50000, state 1, class 16, with the
                        // exception text as message, whereas SQL Server reports the number and
                        // severity proper to each error.
                        t.Write(50000); t.Write((byte)1); t.Write((byte)16);
                        t.Write((ushort)e.Message.Length); t.Write(U.GetBytes(e.Message));
                        BVar(t, Host); BVar(t, ""); t.Write(1);
                    });
                    Done(w, type == 0x03 ? (byte)0xFE : (byte)0xFD, 0x02, 0, 0);
                }
                Send(s, w);
            }
        }
        catch (IOException) { }
    }

    // Reads one message (its packets up to the one with end-of-message bit 0x01).
    static (byte, byte[]) Receive(Stream s)
    {
        var msg = new MemoryStream();
        var head = new byte[8];
        do
        {
            s.ReadExactly(head);
            var body = new byte[(head[2] << 8 | head[3]) - 8];
            s.ReadExactly(body);
            msg.Write(body);
        } while ((head[1] & 1) == 0);
        return (head[0], msg.ToArray());
    }

    // Sends a reply (type 0x04) in packets of at most 4096 bytes.
    static void Send(Stream s, BinaryWriter w)
    {
        var data = Bytes(w);
        byte id = 1;
        int off = 0;
        do
        {
            int n = Math.Min(4088, data.Length - off);
            bool last = off + n == data.Length;
            s.Write(new byte[] { 0x04, (byte)(last ? 1 : 0), (byte)((n + 8) >> 8), (byte)(n + 8), 0, 0, id++, 0 });
            s.Write(data, off, n);
            off += n;
        } while (off < data.Length);
    }

    // LOGIN7: any SQL login is accepted; integrated security plays NTLM in SPNEGO to learn DOMAIN\user.
    static string Login(Stream s, byte[] m)
    {
        int sspi = U16(m, 80);
        if (sspi == 0) return U.GetString(m, U16(m, 40), U16(m, 42) * 2);
        var negotiate = m.AsSpan(U16(m, 78), sspi).ToArray();
        var w = Writer();
        Tok(w, 0xED, t => t.Write(Spnego(Challenge(BitConverter.ToInt32(negotiate, Ntlm(negotiate) + 12)))));
        Send(s, w);
        var (_, auth) = Receive(s);
        // The NTLM authenticate message is read only for its domain and user name fields; its
        // response is never verified, so any client that completes the exchange logs in, unlike
        // SQL Server.
        int a = Ntlm(auth);
        string Field(int at) => U.GetString(auth, a + BitConverter.ToInt32(auth, a + at + 4), U16(auth, a + at));
        return Field(28) + "\\" + Field(36);
    }

    static int Ntlm(byte[] b) => b.AsSpan().IndexOf("NTLMSSP\0"u8);

    static byte[] Challenge(int clientFlags)
    {
        var info = Writer();
        void Av(ushort id, byte[] v) { info.Write(id); info.Write((ushort)v.Length); info.Write(v); }
        string dns = Host.ToLowerInvariant();
        Av(2, U.GetBytes(Host)); Av(1, U.GetBytes(Host)); Av(4, U.GetBytes(dns)); Av(3, U.GetBytes(dns));
        Av(7, BitConverter.GetBytes(DateTime.UtcNow.ToFileTimeUtc())); Av(0, Array.Empty<byte>());
        byte[] target = U.GetBytes(Host), targetInfo = Bytes(info);
        var w = Writer();
        w.Write("NTLMSSP\0"u8); w.Write(2);
        w.Write((ushort)target.Length); w.Write((ushort)target.Length); w.Write(56);
        w.Write(clientFlags & ~0x2 | 0x00810000); // less OEM, plus TARGET_INFO and TARGET_TYPE_DOMAIN
        w.Write(RandomNumberGenerator.GetBytes(8)); w.Write(0L);
        w.Write((ushort)targetInfo.Length); w.Write((ushort)targetInfo.Length); w.Write(56 + target.Length);
        w.Write(new byte[] { 10, 0, 0x61, 0x4A, 0, 0, 0, 15 });
        w.Write(target); w.Write(targetInfo);
        return Bytes(w);
    }

    // NegTokenResp: accept-incomplete, mechanism NTLMSSP, response token.
    static byte[] Spnego(byte[] ntlm) => Der(0xA1, Der(0x30, [
        .. Der(0xA0, [0x0A, 1, 1]),
        .. Der(0xA1, Der(0x06, [0x2B, 6, 1, 4, 1, 0x82, 0x37, 2, 2, 0x0A])),
        .. Der(0xA2, Der(0x04, ntlm))]));

    static byte[] Der(byte tag, byte[] body)
    {
        int n = body.Length;
        byte[] len = n < 0x80 ? [(byte)n] : n < 0x100 ? [0x81, (byte)n] : [0x82, (byte)(n >> 8), (byte)n];
        return [tag, .. len, .. body];
    }

    static void LoginAck(BinaryWriter w)
    {
        Tok(w, 0xE3, t => { t.Write((byte)7); t.Write((byte)5); t.Write(Collation); t.Write((byte)0); });
        Tok(w, 0xAD, t => { t.Write((byte)1); t.Write(new byte[] { 0x74, 0, 0, 4 }); BVar(t, "Microsoft SQL Server"); t.Write(new byte[] { 10, 0, 6, 0x40 }); });
        Done(w, 0xFD, 0, 0, 0);
    }

    static void Rpc(BinaryWriter w, byte[] m, string login)
    {
        int p = BitConverter.ToInt32(m, 0), n = U16(m, p);
        string name = n != 0xFFFF ? U.GetString(m, p + 2, n * 2) : U16(m, p + 2) == 10 ? "sp_executesql" : "#" + U16(m, p + 2);
        p += (n == 0xFFFF ? 4 : 2 + n * 2) + 2; // name, option flags
        var args = new List<(string, object)>();
        while (p < m.Length)
        {
            string param = U.GetString(m, p + 1, m[p] * 2);
            p += 2 + m[p] * 2; // name, status
            args.Add((param, Value(m, ref p)));
        }
        string sql;
        // For sp_executesql the first argument is the statement and the second, the parameter
        // declaration list, is dropped; all remaining arguments bind by the names the client
        // sends, so declared types are never applied.
        if (name.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase)) { sql = (string)args[0].Item2; args = args.Skip(2).ToList(); }
        else if (!Procs.TryGetValue(name, out sql)) throw new Exception($"Could not find stored procedure '{name}'.");
        Execute(w, sql, args, login, true);
    }

    // A parameter value: TYPE_INFO then the value (INTN, FLTN, NVARCHAR, VARCHAR incl. PLP).
    static object Value(byte[] m, ref int p)
    {
        byte type = m[p++];
        if (type == 0x26 || type == 0x6D)
        {
            int len = m[p + 1];
            var v = m.AsSpan(p + 2, len);
            p += 2 + len;
            return len switch
            {
                0 => null,
                1 => (long)v[0],
                2 => (long)BitConverter.ToInt16(v),
                4 => type == 0x26 ? BitConverter.ToInt32(v) : (object)(double)BitConverter.ToSingle(v),
                _ => type == 0x26 ? BitConverter.ToInt64(v) : (object)BitConverter.ToDouble(v),
            };
        }
        if (type != 0xE7 && type != 0xA7) throw new NotSupportedException($"Parameter type 0x{type:X2} is not supported.");
        var enc = type == 0xE7 ? U : Encoding.Latin1;
        int max = U16(m, p);
        p += 7; // max length, collation
        if (max != 0xFFFF)
        {
            int len = U16(m, p);
            p += 2 + (len == 0xFFFF ? 0 : len);
            return len == 0xFFFF ? null : enc.GetString(m, p - len, len);
        }
        long total = BitConverter.ToInt64(m, p);
        p += 8;
        if (total == -1) return null;
        var data = new MemoryStream();
        for (int len; (len = BitConverter.ToInt32(m, p)) > 0; p += 4 + len) data.Write(m, p + 4, len);
        p += 4;
        return enc.GetString(data.ToArray());
    }

    static void Execute(BinaryWriter w, string sql, List<(string, object)> args, string login, bool rpc)
    {
        var sets = new List<(string[] Names, List<object[]> Rows)>();
        int affected;
        lock (Db)
        {
            using var cmd = Db.CreateCommand();
            cmd.CommandText = Regex.Replace(sql, @"\bsystem_user\b", "@system_user", RegexOptions.IgnoreCase);
            cmd.Parameters.AddWithValue("@system_user", login);
            foreach (var (name, value) in args) cmd.Parameters.AddWithValue(name, value ?? DBNull.Value);
            using var r = cmd.ExecuteReader();
            do
            {
                if (r.FieldCount == 0) continue;
                var rows = new List<object[]>();
                while (r.Read())
                {
                    var row = new object[r.FieldCount];
                    r.GetValues(row);
                    rows.Add(row);
                }
                sets.Add((Enumerable.Range(0, r.FieldCount).Select(r.GetName).ToArray(), rows));
            } while (r.NextResult());
            affected = r.RecordsAffected;
        }
        byte inner = rpc ? (byte)0xFF : (byte)0xFD, last = rpc ? (byte)0xFE : (byte)0xFD;
        for (int i = 0; i < sets.Count; i++)
        {
            var (names, rows) = sets[i];
            var types = names.Select((_, c) => TypeOf(rows.Select(row => row[c]))).ToArray();
            w.Write((byte)0x81); w.Write((ushort)names.Length);
            for (int c = 0; c < names.Length; c++)
            {
                w.Write(0); w.Write((ushort)0x0009); w.Write(types[c]);
                if (types[c] == 0xE7) { w.Write((ushort)8000); w.Write(Collation); }
                else w.Write(types[c] == 0x26 ? (byte)4 : (byte)8);
                BVar(w, names[c]);
            }
            foreach (var row in rows)
            {
                w.Write((byte)0xD1);
                for (int c = 0; c < row.Length; c++) Write(w, types[c], row[c]);
            }
            bool more = rpc || affected >= 0 || i < sets.Count - 1;
            Done(w, more ? inner : last, more ? 0x11 : 0x10, 0xC1, rows.Count);
        }
        if (affected >= 0) Done(w, last, 0x10, 0, affected);
        else if (rpc || sets.Count == 0) Done(w, last, 0, 0, 0);
    }

    // Column type from its values: any string -> nvarchar, else any double -> float, else int; all null -> nvarchar.
    static byte TypeOf(IEnumerable<object> values)
    {
        // Column types come from the values read back rather than from the table definition, so a
        // column SQL Server would describe as, say, money or char arrives as int, float or
        // nvarchar.
        var v = values.Where(x => x is not DBNull).ToList();
        if (v.Count == 0 || v.Any(x => x is not long && x is not double)) return 0xE7;
        return v.Any(x => x is double) ? (byte)0x6D : (byte)0x26;
    }

    static void Write(BinaryWriter w, byte type, object v)
    {
        if (v is DBNull && type == 0xE7) w.Write((ushort)0xFFFF);
        else if (v is DBNull) w.Write((byte)0);
        else if (type == 0x26) { w.Write((byte)4); w.Write(Convert.ToInt32(v)); }
        else if (type == 0x6D) { w.Write((byte)8); w.Write(Convert.ToDouble(v)); }
        else
        {
            var b = U.GetBytes(Convert.ToString(v, CultureInfo.InvariantCulture));
            w.Write((ushort)b.Length); w.Write(b);
        }
    }

    static void Tok(BinaryWriter w, byte token, Action<BinaryWriter> body)
    {
        var t = Writer();
        body(t);
        var b = Bytes(t);
        w.Write(token); w.Write((ushort)b.Length); w.Write(b);
    }

    static void Done(BinaryWriter w, byte token, int status, int command, long rows)
    {
        w.Write(token); w.Write((ushort)status); w.Write((ushort)command); w.Write(rows);
    }

    static void BVar(BinaryWriter w, string s) { w.Write((byte)s.Length); w.Write(U.GetBytes(s)); }
    static int U16(byte[] b, int i) => b[i] | b[i + 1] << 8;
    static BinaryWriter Writer() => new BinaryWriter(new MemoryStream());
    static byte[] Bytes(BinaryWriter w) => ((MemoryStream)w.BaseStream).ToArray();
}
