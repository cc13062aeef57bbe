// Stands in for SQL Server: a small TDS server on 127.0.0.1 for System.Data.SqlClient and EF6,
// running what it gets on one SQLite file (Microsoft.Data.Sqlite).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Numerics;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using Microsoft.Data.Sqlite;

namespace SqlServerStandIn
{
    static class Program
    {
        static int Main(string[] args)
        {
            int port = int.TryParse(Environment.GetEnvironmentVariable("FENRODEX_SQL_PORT"), out var ep) ? ep : 14333;
            string data = "data"; var scripts = new List<string>();
            for (int i = 0; i < args.Length; i++)
            {
                if (args[i] == "--port") port = int.Parse(args[++i]);
                else if (args[i] == "--data") data = args[++i];
                else scripts.Add(args[i]);
            }
            Directory.CreateDirectory(data);
            string file = Path.GetFullPath(Path.Combine(data, "fenrodex.db"));
            bool isNew = !File.Exists(file);
            Engine.ConnectionString = new SqliteConnectionStringBuilder { DataSource = file, DefaultTimeout = 60, Pooling = false }.ToString();
            using (var e = new Engine())
            {
                e.Exec("PRAGMA journal_mode=WAL");
                if (isNew)
                    try { Load(e, scripts); }
                    catch (Exception ex)
                    {
                        Console.Error.WriteLine(ex.Message); e.Dispose();
                        File.Delete(file); File.Delete(file + "-wal"); File.Delete(file + "-shm");
                        return 1;
                    }
            }
            var listener = new TcpListener(IPAddress.Loopback, port);
            listener.Start();
            Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" + port + ", data " + file);
            while (true)
            {
                var client = listener.AcceptTcpClient();
                new Thread(() => new Connection(client).Run()) { IsBackground = true }.Start();
            }
        }

        // Applies the schema/data scripts (GO lines separate batches) and stores dates as ISO text.
        static void Load(Engine e, List<string> scripts)
        {
            e.Begin();
            foreach (var f in scripts)
                foreach (var batch in Regex.Split(File.ReadAllText(f), @"^\s*GO\s*;?\s*$", RegexOptions.Multiline | RegexOptions.IgnoreCase))
                    try { e.Run(batch, null, r => { }); }
                    catch (Exception ex) { throw new Exception(f + ": " + ex.Message + "\n" + batch.Trim()); }
            var cols = new List<(string, string, string)>();
            using (var c = e.Db.CreateCommand())
            {
                c.CommandText = "SELECT m.name, p.name, lower(p.type) FROM sqlite_master m, pragma_table_info(m.name) p WHERE m.type = 'table'";
                using (var r = c.ExecuteReader()) while (r.Read()) cols.Add((r.GetString(0), r.GetString(1), r.GetString(2)));
            }
            foreach (var (t, col, ty) in cols.Where(x => x.Item3.StartsWith("date") || x.Item3 == "smalldatetime"))
                e.Exec($"UPDATE \"{t}\" SET \"{col}\" = tconvert('{ty}', \"{col}\") WHERE \"{col}\" IS NOT NULL");
            e.Commit();
        }
    }

    class Connection
    {
        static long txIds;
        readonly TcpClient client; readonly Stream net;
        Engine eng; int packetSize = 4096; byte packetId; long txId;

        public Connection(TcpClient c) { client = c; c.NoDelay = true; net = c.GetStream(); }

        public void Run()
        {
            try
            {
                using (eng = new Engine())
                    while (true)
                    {
                        var msg = Read(out byte type, out byte status);
                        if ((status & 0x08) != 0) eng.Rollback();
                        var w = new BinaryWriter(new MemoryStream(), Encoding.Unicode);
                        switch (type)
                        {
                            case 0x12: PreLogin(w); break;
                            case 0x10: Login(msg, w); break;
                            case 0x01: Batch(msg, w); break;
                            case 0x03: Rpc(msg, w); break;
                            case 0x0E: Tm(msg, w); break;
                            case 0x06: Done(w, 0xFD, 0x20, 0, 0); break; // attention: the request has already run, acknowledge it
                            default: Error(w, "Unsupported TDS message " + type); Done(w, 0xFD, 0x02, 0, 0); break;
                        }
                        Send(((MemoryStream)w.BaseStream).ToArray());
                    }
            }
            catch (EndOfStreamException) { }
            catch (IOException) { }
            catch (Exception ex) { Console.Error.WriteLine("connection: " + ex); }
            finally { client.Close(); }
        }

        byte[] ReadExact(int n)
        {
            var b = new byte[n]; int got = 0;
            while (got < n) { int k = net.Read(b, got, n - got); if (k <= 0) throw new EndOfStreamException(); got += k; }
            return b;
        }

        byte[] Read(out byte type, out byte status)
        {
            var ms = new MemoryStream(); type = 0; status = 0; bool first = true;
            while (true)
            {
                var h = ReadExact(8);
                if (first) { type = h[0]; status = h[1]; first = false; }
                ms.Write(ReadExact(((h[2] << 8) | h[3]) - 8));
                if ((h[1] & 1) != 0) return ms.ToArray();
            }
        }

        void Send(byte[] data)
        {
            int max = packetSize - 8, off = 0;
            do
            {
                int n = Math.Min(max, data.Length - off); bool last = off + n >= data.Length;
                // The header's process id is 51 for every connection here, while SQL Server gives
                // each session its own.
                var h = new byte[] { 0x04, (byte)(last ? 1 : 0), (byte)((n + 8) >> 8), (byte)(n + 8), 0, 51, packetId++, 0 };
                net.Write(h, 0, 8); net.Write(data, off, n); off += n;
            } while (off < data.Length);
            net.Flush();
        }

        static void BVarchar(BinaryWriter w, string s) { w.Write((byte)s.Length); w.Write(Encoding.Unicode.GetBytes(s)); }
        static void UsVarchar(BinaryWriter w, string s) { w.Write((ushort)s.Length); w.Write(Encoding.Unicode.GetBytes(s)); }

        static void Token(BinaryWriter w, byte token, Action<BinaryWriter> body)
        {
            var t = new BinaryWriter(new MemoryStream(), Encoding.Unicode); body(t); t.Flush();
            var b = ((MemoryStream)t.BaseStream).ToArray();
            w.Write(token); w.Write((ushort)b.Length); w.Write(b);
        }

        static void Env(BinaryWriter w, byte type, byte[] nv, byte[] ov) =>
            Token(w, 0xE3, t => { t.Write(type); t.Write((byte)nv.Length); t.Write(nv); t.Write((byte)ov.Length); t.Write(ov); });
        static void Env(BinaryWriter w, byte type, string nv, string ov) =>
            Token(w, 0xE3, t => { t.Write(type); BVarchar(t, nv); BVarchar(t, ov); });

        static void Done(BinaryWriter w, byte token, ushort status, ushort cmd, long count)
        { w.Write(token); w.Write(status); w.Write(cmd); w.Write((ulong)Math.Max(0, count)); }

        /// <summary>
        /// Every error is sent here as number 50000 with state 1 and severity 16, whatever its
        /// cause. SQL Server sends each error's own number, state and severity.
        /// </summary>
        static void Error(BinaryWriter w, string msg) => Token(w, 0xAA, t =>
        { t.Write(50000); t.Write((byte)1); t.Write((byte)16); UsVarchar(t, msg); BVarchar(t, "FENRODEX"); BVarchar(t, ""); t.Write(1); });

        void PreLogin(BinaryWriter w)
        {
            // VERSION, ENCRYPTION (not supported), INSTOPT, THREADID, MARS
            byte[][] opts = { new byte[] { 11, 0, 0x0C, 0x38, 0, 0 }, new byte[] { 2 }, new byte[] { 0 }, new byte[0], new byte[] { 0 } };
            int off = opts.Length * 5 + 1;
            for (int i = 0; i < opts.Length; i++)
            { w.Write((byte)i); w.Write((byte)(off >> 8)); w.Write((byte)off); w.Write((byte)0); w.Write((byte)opts[i].Length); off += opts[i].Length; }
            w.Write((byte)0xFF);
            foreach (var o in opts) w.Write(o);
        }

        void Login(byte[] m, BinaryWriter w)
        {
            // No credentials are checked here, so any user name and password are accepted, while
            // SQL Server authenticates them.
            uint ver = Math.Min(BitConverter.ToUInt32(m, 4), 0x74000004u);
            int size = BitConverter.ToInt32(m, 8);
            string db = Encoding.Unicode.GetString(m, BitConverter.ToUInt16(m, 68), BitConverter.ToUInt16(m, 70) * 2);
            // The requested database name is only echoed back, and every database is the same
            // SQLite file.
            Env(w, 1, db == "" ? "master" : db, "master");
            Env(w, 7, Tds.Collation, new byte[0]);
            Token(w, 0xAD, t =>
            {
                t.Write((byte)1); t.Write(new[] { (byte)(ver >> 24), (byte)(ver >> 16), (byte)(ver >> 8), (byte)ver });
                BVarchar(t, "Microsoft SQL Server"); t.Write(new byte[] { 11, 0, 0x0C, 0x38 });
            });
            if (size < 512 || size > 32767) size = 4096;
            Env(w, 4, size.ToString(), packetSize.ToString());
            Done(w, 0xFD, 0, 0, 0);
            packetSize = size;
        }

        static int Headers(byte[] m) => m.Length >= 4 ? BitConverter.ToInt32(m, 0) : 0;

        void Batch(byte[] m, BinaryWriter w)
        {
            int h = Headers(m);
            Exec(w, Encoding.Unicode.GetString(m, h, m.Length - h), null, false);
        }

        // Runs T-SQL; a batch ends with DONE, a procedure with DONEPROC; an error stops it with an ERROR token.
        void Exec(BinaryWriter w, string sql, Dictionary<string, object> prms, bool proc)
        {
            byte done = proc ? (byte)0xFF : (byte)0xFD;
            try
            {
                eng.Run(sql, prms, r =>
                {
                    var t = new BinaryWriter(new MemoryStream(), Encoding.Unicode);
                    if (r.Cols != null) Tds.Result(t, r.Cols, r.Rows);
                    Done(t, done, (ushort)(0x01 | (r.Count >= 0 ? 0x10 : 0)), r.CurCmd, r.Count);
                    t.Flush(); w.Write(((MemoryStream)t.BaseStream).ToArray());
                });
                if (proc) { w.Write((byte)0x79); w.Write(0); Done(w, 0xFE, 0, 0xE0, 0); }
                else Done(w, 0xFD, 0, 0, 0);
            }
            catch (Exception ex)
            {
                // Messages are SQLite's own text, so their wording differs from what SQL Server
                // says for the same fault.
                Error(w, ex is SqliteException se ? se.Message.Replace("SQLite Error " + se.SqliteErrorCode + ": ", "") : ex.Message);
                Done(w, proc ? (byte)0xFE : (byte)0xFD, 0x02, 0, 0);
            }
        }

        void Rpc(byte[] m, BinaryWriter w)
        {
            var r = new Tds.Reader(m, Headers(m));
            while (r.Pos < m.Length)
            {
                // Only procedure id 10 counts as sp_executesql. Every other numbered procedure,
                // and every named one except sp_executesql, gets a not-found error here, where SQL
                // Server would run it.
                int len = r.UShort(); string proc = len == 0xFFFF ? (r.UShort() == 10 ? "sp_executesql" : "?") : r.Str(len);
                r.UShort();
                var ps = new List<(string name, object value)>();
                while (r.Pos < m.Length && m[r.Pos] != 0x80 && m[r.Pos] != 0xFF)
                {
                    string name = r.Str(r.Byte()); r.Byte();
                    ps.Add((name, r.Value()));
                }
                r.Pos++;
                if (proc.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) && ps.Count > 0)
                {
                    var prms = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
                    // The second parameter, the declaration string, is skipped, so declared types
                    // are neither checked nor applied. SQL Server converts each value to its
                    // declared type.
                    foreach (var p in ps.Skip(2)) prms[p.name] = p.value;
                    Exec(w, ps[0].value as string, prms, true);
                }
                else { Error(w, "Could not find stored procedure '" + proc + "'."); Done(w, 0xFE, 0x02, 0, 0); }
            }
        }

        // Transaction manager requests: begin, commit, rollback (what SqlConnection.BeginTransaction sends).
        void Tm(byte[] m, BinaryWriter w)
        {
            int h = Headers(m); ushort req = BitConverter.ToUInt16(m, h);
            try
            {
                var id = BitConverter.GetBytes(txId);
                // Requests other than begin, commit and rollback, such as a save point, get only a
                // DONE here, and the isolation level in a begin request is not read.
                switch (req)
                {
                    case 5: eng.Begin(); txId = Interlocked.Increment(ref txIds); Env(w, 8, BitConverter.GetBytes(txId), new byte[0]); break;
                    case 7: eng.Commit(); Env(w, 9, new byte[0], id); break;
                    case 8: eng.Rollback(); Env(w, 10, new byte[0], id); break;
                }
                Done(w, 0xFD, 0, 0, 0);
            }
            catch (Exception ex) { Error(w, ex.Message); Done(w, 0xFD, 0x02, 0, 0); }
        }
    }

    // TDS encodings of parameter values (read) and result sets (written).
    static class Tds
    {
        public static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };
        static readonly DateTime Base1900 = new DateTime(1900, 1, 1);

        public class Reader
        {
            readonly byte[] b; public int Pos;
            public Reader(byte[] b, int pos) { this.b = b; Pos = pos; }
            public byte Byte() => b[Pos++];
            public ushort UShort() { Pos += 2; return BitConverter.ToUInt16(b, Pos - 2); }
            public int Int() { Pos += 4; return BitConverter.ToInt32(b, Pos - 4); }
            public long Long() { Pos += 8; return BitConverter.ToInt64(b, Pos - 8); }
            public byte[] Bytes(int n) { var r = new byte[n]; Array.Copy(b, Pos, r, 0, n); Pos += n; return r; }
            public string Str(int chars) => Encoding.Unicode.GetString(Bytes(chars * 2));

            static long Le(byte[] x) { long v = 0; for (int i = x.Length - 1; i >= 0; i--) v = (v << 8) | x[i]; return v; }
            static string Iso(DateTime d, bool withTime = true) => withTime ? Conv.Fmt(d) : d.ToString("yyyy-MM-dd");

            byte[] Plp()
            {
                if ((ulong)Long() == ulong.MaxValue) return null;
                var ms = new MemoryStream();
                for (int n; (n = Int()) != 0;) ms.Write(Bytes(n));
                return ms.ToArray();
            }

            // One parameter (the nullable types SqlClient sends): TYPE_INFO then value, as SQLite values.
            public object Value()
            {
                byte t = Byte(); int len;
                switch (t)
                {
                    case 0x1F: return null;
                    case 0x26: Byte(); len = Byte(); return len == 0 ? null : (object)Signed(Le(Bytes(len)), len);
                    case 0x68: Byte(); len = Byte(); return len == 0 ? null : (object)(Byte() != 0 ? 1L : 0L);
                    case 0x6D: Byte(); len = Byte(); return len == 0 ? null : len == 4 ? (object)(double)BitConverter.ToSingle(Bytes(4)) : BitConverter.ToDouble(Bytes(8));
                    case 0x6A: case 0x6C:
                        {
                            Byte(); Byte(); byte scale = Byte(); len = Byte(); if (len == 0) return null;
                            bool pos = Byte() == 1; var mag = Bytes(len - 1);
                            // Decimal and numeric parameters end up as double and lose digits
                            // beyond about 15 significant ones, which SQL Server keeps exactly.
                            decimal d = (decimal)new BigInteger(mag.Concat(new byte[] { 0 }).ToArray()) / (decimal)Math.Pow(10, scale);
                            return (double)(pos ? d : -d);
                        }
                    case 0x6E: Byte(); len = Byte(); return len == 0 ? null : len == 4 ? (object)(Int() / 10000.0) : Money(Bytes(8));
                    case 0x6F: Byte(); len = Byte(); return len == 0 ? null : len == 4 ? Iso(Base1900.AddDays(UShort()).AddMinutes(UShort())) : DateTime8(Bytes(8));
                    case 0x28: len = Byte(); return len == 0 ? null : Iso(new DateTime(Le(Bytes(3)) * TimeSpan.TicksPerDay), false);
                    case 0x29: case 0x2A: case 0x2B:
                        {
                            byte scale = Byte(); len = Byte(); if (len == 0) return null;
                            int tl = len - (t == 0x29 ? 0 : 3) - (t == 0x2B ? 2 : 0);
                            long ticks = Le(Bytes(tl)) * (long)Math.Pow(10, 7 - scale);
                            if (t == 0x29) return new TimeSpan(ticks).ToString(@"hh\:mm\:ss\.fffffff");
                            var d = new DateTime(Le(Bytes(3)) * TimeSpan.TicksPerDay + ticks);
                            // The offset is added and then dropped, so a datetimeoffset parameter
                            // becomes local time without its offset. SQL Server keeps both.
                            if (t == 0x2B) d = d.AddMinutes(BitConverter.ToInt16(Bytes(2)));
                            return Iso(d);
                        }
                    case 0x24: Byte(); len = Byte(); return len == 0 ? null : new Guid(Bytes(16)).ToString().ToUpperInvariant();
                    case 0xE7: case 0xEF: case 0xA7: case 0xAF: case 0xA5: case 0xAD:
                        {
                            int max = UShort(); bool text = t != 0xA5 && t != 0xAD; if (text) Bytes(5);
                            byte[] data;
                            if (max == 0xFFFF) data = Plp();
                            else { int n = UShort(); data = n == 0xFFFF ? null : Bytes(n); }
                            // varchar and char parameters are decoded as Latin-1 whatever
                            // collation they carry, while SQL Server uses the collation's code
                            // page.
                            return data == null ? null : !text ? data : t == 0xE7 || t == 0xEF ? Encoding.Unicode.GetString(data) : (object)Encoding.Latin1.GetString(data);
                        }
                    case 0x63: case 0x23: case 0x22:
                        {
                            Int(); if (t != 0x22) Bytes(5);
                            int n = Int(); if (n < 0) return null; var data = Bytes(n);
                            return t == 0x63 ? Encoding.Unicode.GetString(data) : t == 0x23 ? Encoding.Latin1.GetString(data) : (object)data;
                        }
                }
                throw new NotSupportedException("Parameter type 0x" + t.ToString("X2") + " is not supported.");
            }

            static long Signed(long v, int len) => len == 2 ? (short)v : len == 4 ? (int)v : v;
            static string DateTime8(byte[] x) =>
                Iso(Base1900.AddDays(BitConverter.ToInt32(x, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(x, 4) / 0.3)));
            static double Money(byte[] x) => (double)(((long)BitConverter.ToInt32(x, 0) << 32 | BitConverter.ToUInt32(x, 4)) / 10000m);
        }

        static int DecLen(int p) => p <= 9 ? 5 : p <= 19 ? 9 : p <= 28 ? 13 : 17;

        public static void Result(BinaryWriter w, List<Column> cols, List<object[]> rows)
        {
            w.Write((byte)0x81); w.Write((ushort)cols.Count);
            foreach (var c in cols)
            {
                var t = c.Type; w.Write(0u); w.Write((ushort)9); // nullable, updatability unknown
                switch (t.K)
                {
                    case 'i': w.Write((byte)0x26); w.Write((byte)t.Size); break;
                    case 'b': w.Write((byte)0x68); w.Write((byte)1); break;
                    case 'f': w.Write((byte)0x6D); w.Write((byte)t.Size); break;
                    case 'd': w.Write((byte)0x6A); w.Write((byte)DecLen(t.P)); w.Write(t.P); w.Write(t.S); break;
                    case 't': w.Write((byte)0x6F); w.Write((byte)8); break;
                    case 'D': w.Write((byte)0x28); break;
                    case 'g': w.Write((byte)0x24); w.Write((byte)16); break;
                    case 'x': w.Write((byte)0xA5); w.Write((ushort)(t.Size < 0 ? 0xFFFF : t.Size)); break;
                    default: w.Write((byte)0xE7); w.Write((ushort)(t.Size < 0 ? 0xFFFF : t.Size * 2)); w.Write(Collation); break;
                }
                w.Write((byte)c.Name.Length); w.Write(Encoding.Unicode.GetBytes(c.Name));
            }
            foreach (var row in rows)
            {
                w.Write((byte)0xD1);
                for (int i = 0; i < cols.Count; i++) Value(w, cols[i].Type, row[i]);
            }
        }

        static void Value(BinaryWriter w, SqlType t, object v)
        {
            bool plp = (t.K == 's' || t.K == 'x') && t.Size < 0;
            if (v == null)
            {
                if (plp) w.Write(ulong.MaxValue); else if (t.K == 's' || t.K == 'x') w.Write((ushort)0xFFFF); else w.Write((byte)0);
                return;
            }
            switch (t.K)
            {
                case 'i':
                    long l = v is string s ? long.Parse(s) : Convert.ToInt64(v); w.Write((byte)t.Size);
                    if (t.Size == 1) w.Write((byte)l); else if (t.Size == 2) w.Write((short)l); else if (t.Size == 4) w.Write(checked((int)l)); else w.Write(l);
                    return;
                case 'b': w.Write((byte)1); w.Write((byte)(Convert.ToInt64(Conv.To("bit", v, null)) != 0 ? 1 : 0)); return;
                case 'f':
                    double f = v is string fs ? double.Parse(fs, System.Globalization.CultureInfo.InvariantCulture) : Convert.ToDouble(v);
                    w.Write((byte)t.Size); if (t.Size == 4) w.Write((float)f); else w.Write(f); return;
                case 'd':
                    {
                        decimal d = v is string ds ? decimal.Parse(ds, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture) : Convert.ToDecimal(v);
                        d = Math.Round(d, t.S, MidpointRounding.AwayFromZero);
                        var mag = BigInteger.Abs(new BigInteger(d * (decimal)Math.Pow(10, t.S))).ToByteArray();
                        int len = DecLen(t.P); var buf = new byte[len - 1];
                        if (mag.Length > buf.Length && mag.Skip(buf.Length).Any(x => x != 0)) throw new OverflowException("Arithmetic overflow converting to decimal(" + t.P + "," + t.S + ").");
                        Array.Copy(mag, buf, Math.Min(mag.Length, buf.Length));
                        w.Write((byte)len); w.Write((byte)(d < 0 ? 0 : 1)); w.Write(buf); return;
                    }
                case 't':
                    {
                        var d = Conv.Date(v, null); w.Write((byte)8); w.Write((d.Date - Base1900).Days);
                        w.Write((uint)Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3)); return;
                    }
                case 'D':
                    {
                        long days = Conv.Date(v, null).Date.Ticks / TimeSpan.TicksPerDay;
                        w.Write((byte)3); w.Write((byte)days); w.Write((byte)(days >> 8)); w.Write((byte)(days >> 16)); return;
                    }
                case 'g': w.Write((byte)16); w.Write(Guid.Parse(v.ToString()).ToByteArray()); return;
            }
            byte[] b = t.K == 'x' ? (v as byte[] ?? Encoding.Unicode.GetBytes(Conv.Str(v))) : Encoding.Unicode.GetBytes(Conv.Str(v));
            if (plp) { w.Write((ulong)b.Length); if (b.Length > 0) { w.Write(b.Length); w.Write(b); } w.Write(0); }
            else { w.Write((ushort)b.Length); w.Write(b); }
        }
    }
}
