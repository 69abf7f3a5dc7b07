// A replacement for SQL Server's wire protocol (TDS), not part of the product: it speaks TDS 7.4 as
// Mono's System.Data.SqlClient uses it and hands every batch and procedure call to PostgreSQL (Npgsql).
// It holds no procedure logic: a stored procedure call runs the PostgreSQL function of the same name.
// It listens on 127.0.0.1:1433 and logs in to PostgreSQL on 127.0.0.1:5432 as the client's user.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Numerics;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using Npgsql;
using NpgsqlTypes;

namespace SqlServerReplacement
{
    static class Program
    {
        static void Main()
        {
            Encoding.RegisterProvider(CodePagesEncodingProvider.Instance);
            var listener = new TcpListener(IPAddress.Loopback, 1433);
            listener.Start();
            Console.WriteLine("SQL Server replacement listening on 127.0.0.1:1433");
            while (true)
            {
                TcpClient client = listener.AcceptTcpClient();
                new Thread(() => new Session(client).Run()) { IsBackground = true }.Start();
            }
        }
    }

    /// <summary>Bytes of a TDS response, written little-endian unless said otherwise.</summary>
    class W
    {
        readonly MemoryStream m = new MemoryStream();
        public void B(int v) => m.WriteByte((byte)v);
        public void U16(int v) { B(v); B(v >> 8); }
        public void I32(int v) => m.Write(BitConverter.GetBytes(v));
        public void I64(long v) => m.Write(BitConverter.GetBytes(v));
        public void Raw(byte[] b) => m.Write(b);
        public void BStr(string s) { s = s.Length > 255 ? s.Substring(0, 255) : s; B(s.Length); Raw(Encoding.Unicode.GetBytes(s)); }
        public void UStr(string s) { s = s.Length > 4000 ? s.Substring(0, 4000) : s; U16(s.Length); Raw(Encoding.Unicode.GetBytes(s)); }
        public byte[] ToArray() => m.ToArray();

        public void Token(int type, Action<W> body)
        {
            var t = new W();
            body(t);
            byte[] b = t.ToArray();
            B(type); U16(b.Length); Raw(b);
        }

        // DONE 0xFD, DONEPROC 0xFE, DONEINPROC 0xFF; status 0x01 more, 0x02 error, 0x10 count, 0x20 attention;
        // command 0xC1 (SELECT) keeps a result set's rows out of ExecuteNonQuery's count
        public void Done(int token, int status, long count, int command = 0) { B(token); U16(status); U16(command); I64(count); }

        public void Error(int number, int cls, string message) => Token(0xAA, t =>
        {
            t.I32(number); t.B(1); t.B(cls); t.UStr(message ?? ""); t.BStr("postgresql"); t.BStr(""); t.I32(1);
        });

        public void EnvChange(int type, string newValue, string oldValue) =>
            Token(0xE3, t => { t.B(type); t.BStr(newValue); t.BStr(oldValue); });
    }

    enum Kind { Int, BigInt, Numeric, Float, Bit, DateTime, Text }

    class Session
    {
        // SQL_Latin1_General_CP1_CI_AS: LCID 0x0409, case/kana/width insensitive, sort id 52 (code page 1252)
        static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };
        static readonly Encoding Ansi = Encoding.GetEncoding(1252);
        static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

        readonly TcpClient client;
        Stream net;
        NpgsqlConnection pg;
        int packetSize = 4096;

        public Session(TcpClient client) { this.client = client; }

        public void Run()
        {
            try
            {
                net = client.GetStream();
                while (true)
                {
                    byte[] data = ReadMessage(out int type, out int status);
                    if (data == null) break;
                    // The reset-connection flag only rolls back the open transaction here. SQL
                    // Server also resets the session's state, such as SET options and temporary
                    // tables.
                    if ((status & 0x08) != 0 && pg != null) Rollback();   // reset-connection flag of a pooled connection
                    switch (type)
                    {
                        case 18: PreLogin(); break;
                        case 16: if (!Login(data)) return; break;
                        case 1: Batch(data); break;
                        case 3: Rpc(data); break;
                        case 6: var w = new W(); w.Done(0xFD, 0x20, 0); Send(w); break;   // attention: acknowledge
                        default:
                            // Any other message type, such as a transaction manager request, is
                            // refused here with error 50000. SQL Server itself handles those
                            // requests.
                            var e = new W(); e.Error(50000, 16, "TDS message type " + type + " is not supported by the replacement");
                            e.Done(0xFD, 0x02, 0); Send(e); break;
                    }
                }
            }
            catch (IOException) { }
            catch (Exception e) { Console.Error.WriteLine(e); }
            finally { pg?.Dispose(); client.Dispose(); }
        }

        byte[] ReadMessage(out int type, out int status)
        {
            type = status = 0;
            var body = new MemoryStream();
            var header = new byte[8];
            bool first = true;
            while (true)
            {
                if (!ReadFully(header, 8)) return null;
                if (first) { type = header[0]; status = header[1]; first = false; }
                var payload = new byte[(header[2] << 8 | header[3]) - 8];
                if (!ReadFully(payload, payload.Length)) return null;
                body.Write(payload);
                if ((header[1] & 0x01) != 0) return body.ToArray();
            }
        }

        bool ReadFully(byte[] buffer, int count)
        {
            for (int done = 0; done < count;)
            {
                int n = net.Read(buffer, done, count - done);
                if (n <= 0) return false;
                done += n;
            }
            return true;
        }

        void Send(W w)
        {
            byte[] data = w.ToArray();
            int offset = 0, id = 1;
            do
            {
                int n = Math.Min(packetSize - 8, data.Length - offset);
                bool last = offset + n >= data.Length;
                var packet = new byte[n + 8];
                packet[0] = 4; packet[1] = (byte)(last ? 1 : 0);
                packet[2] = (byte)((n + 8) >> 8); packet[3] = (byte)(n + 8);
                packet[6] = (byte)id++;
                Buffer.BlockCopy(data, offset, packet, 8, n);
                net.Write(packet, 0, packet.Length);
                offset += n;
            } while (offset < data.Length);
            net.Flush();
        }

        void PreLogin()
        {
            // options: VERSION, ENCRYPTION = ENCRYPT_NOT_SUP (no TLS at all), INSTOPT, THREADID, MARS = off
            var options = new (int id, byte[] value)[] { (0, new byte[] { 16, 0, 0, 0, 0, 0 }), (1, new byte[] { 2 }), (2, new byte[] { 0 }), (3, new byte[0]), (4, new byte[] { 0 }) };
            var w = new W();
            int offset = options.Length * 5 + 1;
            foreach (var (id, value) in options)
            {
                w.B(id); w.B(offset >> 8); w.B(offset); w.B(value.Length >> 8); w.B(value.Length);
                offset += value.Length;
            }
            w.B(0xFF);
            foreach (var (_, value) in options) w.Raw(value);
            Send(w);
        }

        static int U16(byte[] d, int p) => d[p] | d[p + 1] << 8;

        bool Login(byte[] d)
        {
            string Field(int at) => Encoding.Unicode.GetString(d, U16(d, at), U16(d, at + 2) * 2);
            string user = Field(40), database = Field(68);
            var pwd = new byte[U16(d, 46) * 2];
            for (int i = 0; i < pwd.Length; i++)
            {
                int b = d[U16(d, 44) + i] ^ 0xA5;           // the client swapped the nibbles, then XORed with 0xA5
                pwd[i] = (byte)((b << 4 | b >> 4) & 0xFF);
            }
            int requested = BitConverter.ToInt32(d, 8);
            var w = new W();
            try
            {
                var csb = new NpgsqlConnectionStringBuilder
                {
                    Host = "127.0.0.1",
                    Port = 5432,
                    Username = user,
                    Password = Encoding.Unicode.GetString(pwd),
                    ApplicationName = "sqlserver-replacement",
                };
                if (database.Length > 0) csb.Database = database;
                pg = new NpgsqlConnection(csb.ConnectionString);
                pg.Open();
            }
            catch (Exception e)
            {
                pg?.Dispose(); pg = null;
                w.Error(18456, 14, $"Login failed for user '{user}'. {(e as PostgresException)?.MessageText ?? e.Message}");
                w.Done(0xFD, 0x02, 0);
                Send(w);
                return false;
            }
            if (requested >= 512 && requested <= 32767) packetSize = requested;
            // The old database in this ENVCHANGE is always "master" in this stub. SQL Server
            // reports the database the login actually left.
            w.EnvChange(1, pg.Database, "master");
            w.Token(0xE3, t => { t.B(7); t.B(Collation.Length); t.Raw(Collation); t.B(0); });
            w.Token(0xAD, t =>
            {
                t.B(1); t.Raw(new byte[] { 0x74, 0x00, 0x00, 0x04 });   // TDS 7.4, high byte first
                t.BStr("Microsoft SQL Server"); t.Raw(new byte[] { 16, 0, 0, 0 });
            });
            w.EnvChange(4, packetSize.ToString(Inv), "4096");
            w.Done(0xFD, 0, 0);
            Send(w);
            return true;
        }

        void Batch(byte[] d)
        {
            int headers = BitConverter.ToInt32(d, 0);   // ALL_HEADERS
            string sql = Encoding.Unicode.GetString(d, headers, d.Length - headers);
            var w = new W();
            try
            {
                RunStatements(w, sql, new List<string>(), 0xFD);
                w.Done(0xFD, 0, 0);
            }
            catch (Exception e) { Failed(w, e, 0xFD); }
            Send(w);
        }

        /// <summary>Runs SQL text, writing each result set; statements without one add to the final count.</summary>
        void RunStatements(W w, string sql, List<string> args, int doneToken)
        {
            using var cmd = new NpgsqlCommand(sql, pg) { CommandTimeout = 0 };
            foreach (string v in args)
                cmd.Parameters.Add(new NpgsqlParameter { NpgsqlDbType = NpgsqlDbType.Unknown, Value = (object)v ?? DBNull.Value });
            using var r = cmd.ExecuteReader();
            do
            {
                if (r.FieldCount > 0) WriteResult(w, r, doneToken);
            } while (r.NextResult());
            r.Close();
            if (r.RecordsAffected >= 0) w.Done(doneToken, 0x11, r.RecordsAffected);
        }

        void Failed(W w, Exception e, int doneToken)
        {
            if (!(e is PostgresException)) Console.Error.WriteLine(e);
            Rollback();
            w.Error(50000, 16, (e as PostgresException)?.MessageText ?? e.Message);
            w.Done(doneToken, 0x02, 0);
        }

        void Rollback()
        {
            try { Exec("ROLLBACK"); } catch (Exception e) { Console.Error.WriteLine("rollback: " + e.Message); }
        }

        void Exec(string sql)
        {
            using var cmd = new NpgsqlCommand(sql, pg);
            cmd.ExecuteNonQuery();
        }

        void Rpc(byte[] d)
        {
            int p = BitConverter.ToInt32(d, 0);   // ALL_HEADERS
            var w = new W();
            while (p < d.Length)
            {
                int nameLength = U16(d, p); p += 2;
                string name = null;
                int procId = 0;
                if (nameLength == 0xFFFF) { procId = U16(d, p); p += 2; }
                else { name = Encoding.Unicode.GetString(d, p, nameLength * 2); p += nameLength * 2; }
                p += 2;   // option flags
                var names = new List<string>();
                var values = new List<string>();
                try
                {
                    while (p < d.Length && d[p] != 0xFF && d[p] != 0xFE && d[p] != 0x80)
                    {
                        int n = d[p++];
                        names.Add(Encoding.Unicode.GetString(d, p, n * 2).TrimStart('@').ToLowerInvariant());
                        // Parameter status flags are skipped, so OUTPUT parameters are treated as
                        // plain inputs. SQL Server would send their values back in RETURNVALUE
                        // tokens.
                        p += n * 2 + 1;   // name, status flags
                        values.Add(ReadValue(d, ref p));
                    }
                }
                catch (Exception e) { Failed(w, e, 0xFE); break; }
                p++;   // batch separator, if any
                Call(w, name, procId, names, values);
            }
            Send(w);
        }

        void Call(W w, string name, int procId, List<string> names, List<string> values)
        {
            try
            {
                string fn = name == null ? null : name.Split('.').Last().Trim('[', ']').ToLowerInvariant();
                if (procId == 10 || fn == "sp_executesql")
                {
                    // sp_executesql @stmt, @params, @name1 = v1, ...: @name becomes $n
                    var index = new Dictionary<string, int>();
                    for (int i = 2; i < names.Count; i++) index[names[i]] = i - 1;
                    string sql = Regex.Replace(values[0], @"(?<!@)@(\w+)",
                        m => index.TryGetValue(m.Groups[1].Value.ToLowerInvariant(), out int n) ? "$" + n : m.Value);
                    RunStatements(w, sql, values.Skip(2).ToList(), 0xFF);
                }
                else if (fn == null) throw new NotSupportedException("RPC procedure id " + procId + " is not supported by the replacement");
                else
                {
                    string returns = null;
                    using (var look = new NpgsqlCommand("SELECT prorettype::regtype::text FROM pg_proc WHERE proname = $1 AND pg_function_is_visible(oid) LIMIT 1", pg))
                    {
                        look.Parameters.Add(new NpgsqlParameter { Value = fn });
                        returns = look.ExecuteScalar() as string;
                    }
                    string call = Quote(fn) + "(" + string.Join(", ", names.Select((n, i) => Quote(n) + " => $" + (i + 1))) + ")";
                    using var cmd = new NpgsqlCommand { Connection = pg, CommandTimeout = 0 };
                    foreach (string v in values)
                        cmd.Parameters.Add(new NpgsqlParameter { NpgsqlDbType = NpgsqlDbType.Text, Value = (object)v ?? DBNull.Value });
                    if (returns == "refcursor")
                    {
                        Exec("BEGIN");   // the cursors live until COMMIT (an error rolls back in Failed)
                        cmd.CommandText = "SELECT * FROM " + call;
                        var cursors = new List<string>();
                        using (var r = cmd.ExecuteReader())
                            while (r.Read()) if (!r.IsDBNull(0)) cursors.Add(r.GetString(0));
                        foreach (string cursor in cursors)
                        {
                            using var fetch = new NpgsqlCommand("FETCH ALL FROM " + Quote(cursor), pg) { CommandTimeout = 0 };
                            using var r = fetch.ExecuteReader();
                            WriteResult(w, r, 0xFF);
                        }
                        Exec("COMMIT");
                    }
                    else
                    {
                        cmd.CommandText = "SELECT * FROM " + call;
                        using var r = cmd.ExecuteReader();
                        WriteResult(w, r, 0xFF);
                    }
                }
                // The return status is always 0 in this stub. SQL Server returns the procedure's
                // RETURN value.
                w.B(0x79); w.I32(0);   // RETURNSTATUS
                w.Done(0xFE, 0, 0);
            }
            catch (Exception e) { Failed(w, e, 0xFE); }
        }

        static string Quote(string identifier) => "\"" + identifier.Replace("\"", "\"\"") + "\"";

        /// <summary>One RPC parameter, all text as the callers send it: TYPE_INFO, then the value (null for NULL).</summary>
        static string ReadValue(byte[] d, ref int p)
        {
            int type = d[p++];
            switch (type)
            {
                case 0xA7: case 0xAF: case 0xE7: case 0xEF:   // VARCHAR, CHAR, NVARCHAR, NCHAR
                {
                    int max = U16(d, p);
                    p += 2 + 5;   // max length, collation
                    byte[] bytes;
                    if (max == 0xFFFF) bytes = ReadPlp(d, ref p);
                    else
                    {
                        int n = U16(d, p); p += 2;
                        if (n == 0xFFFF) return null;
                        bytes = d.AsSpan(p, n).ToArray(); p += n;
                    }
                    return bytes == null ? null : (type >= 0xE7 ? Encoding.Unicode : Ansi).GetString(bytes);
                }
                case 0x23: case 0x63:   // TEXT, NTEXT
                {
                    p += 4 + 5;   // max length, collation
                    int n = BitConverter.ToInt32(d, p); p += 4;
                    if (n == -1) return null;
                    string s = (type == 0x63 ? Encoding.Unicode : Ansi).GetString(d, p, n);
                    p += n;
                    return s;
                }
                default:
                    // Only character and text parameter types are accepted here. SQL Server also
                    // takes integer, decimal, date and binary parameters.
                    throw new NotSupportedException($"parameter type 0x{type:X2} is not supported by the replacement");
            }
        }

        static byte[] ReadPlp(byte[] d, ref int p)
        {
            ulong total = BitConverter.ToUInt64(d, p); p += 8;
            if (total == ulong.MaxValue) return null;
            var m = new MemoryStream();
            for (int n; (n = BitConverter.ToInt32(d, p)) != 0; p += n) { p += 4; m.Write(d, p, n); }
            p += 4;
            return m.ToArray();
        }

        static Kind KindOf(uint oid) => oid switch
        {
            21 or 23 => Kind.Int,
            20 => Kind.BigInt,
            1700 => Kind.Numeric,
            700 or 701 => Kind.Float,
            16 => Kind.Bit,
            1114 or 1184 or 1082 or 1083 => Kind.DateTime,
            _ => Kind.Text,
        };

        static object Value(NpgsqlDataReader r, int i, Kind kind)
        {
            object v = r.GetValue(i);
            switch (kind)
            {
                case Kind.Int: return Convert.ToInt32(v);
                case Kind.BigInt: return (long)v;
                case Kind.Numeric: return (decimal)v;
                case Kind.Float: return v is float f ? double.Parse(f.ToString("R", Inv), Inv) : (double)v;
                case Kind.Bit: return (bool)v;
                case Kind.DateTime:
                    return v switch
                    {
                        DateTime t => t.Kind == DateTimeKind.Utc ? t.ToLocalTime() : t,
                        DateOnly t => t.ToDateTime(TimeOnly.MinValue),
                        TimeSpan t => new DateTime(1900, 1, 1) + t,
                        TimeOnly t => new DateTime(1900, 1, 1) + t.ToTimeSpan(),
                        DateTimeOffset t => t.LocalDateTime,
                        _ => throw new InvalidCastException("unexpected date value " + v.GetType()),
                    };
                default:
                    return v as string ?? (v is byte[] b ? "0x" + Convert.ToHexString(b) : Convert.ToString(v, Inv));
            }
        }

        static int Scale(decimal v) => (decimal.GetBits(v)[3] >> 16) & 0xFF;

        /// <summary>COLMETADATA, ROWs and the DONE of one result set (rows are read first: numeric needs its scale).</summary>
        static void WriteResult(W w, NpgsqlDataReader r, int doneToken)
        {
            int count = r.FieldCount;
            var kinds = Enumerable.Range(0, count).Select(i => KindOf(r.GetDataTypeOID(i))).ToArray();
            var rows = new List<object[]>();
            while (r.Read())
            {
                var row = new object[count];
                for (int i = 0; i < count; i++) row[i] = r.IsDBNull(i) ? null : Value(r, i, kinds[i]);
                rows.Add(row);
            }
            var precision = new int[count];
            var scale = new int[count];
            for (int i = 0; i < count; i++)
            {
                if (kinds[i] != Kind.Numeric) continue;
                var values = rows.Select(row => row[i]).OfType<decimal>().ToList();
                scale[i] = values.Count == 0 ? 0 : values.Max(Scale);
                int digits = values.Count == 0 ? 1 : values.Max(v => Math.Truncate(Math.Abs(v)).ToString(Inv).Length);
                precision[i] = Math.Min(38, digits + scale[i]);
            }

            w.B(0x81); w.U16(count);
            for (int i = 0; i < count; i++)
            {
                // Every column is marked nullable here. SQL Server sends each column's declared
                // nullability.
                w.I32(0); w.U16(0x0001);   // user type, flags: nullable
                switch (kinds[i])
                {
                    case Kind.Int: w.B(0x26); w.B(4); break;
                    case Kind.BigInt: w.B(0x26); w.B(8); break;
                    // Precision and scale come from the largest values in the rows returned, not
                    // from a declared column type as in SQL Server. For example, rows 12.5 and
                    // 3.125 give scale 3 and precision 5.
                    case Kind.Numeric: w.B(0x6C); w.B(17); w.B(precision[i]); w.B(scale[i]); break;
                    case Kind.Float: w.B(0x6D); w.B(8); break;
                    case Kind.Bit: w.B(0x68); w.B(1); break;
                    // Every PostgreSQL date, time or timestamp column goes out as DATETIME. SQL
                    // Server sends date, time and datetime2 columns under their own types to TDS
                    // 7.4 clients.
                    case Kind.DateTime: w.B(0x6F); w.B(8); break;
                    // Any type not listed above, including binary data as hex text, is sent as
                    // NVARCHAR(MAX).
                    default: w.B(0xE7); w.U16(0xFFFF); w.Raw(Collation); break;   // NVARCHAR(MAX), values as PLP
                }
                w.BStr(r.GetName(i));
            }
            foreach (object[] row in rows)
            {
                w.B(0xD1);
                for (int i = 0; i < count; i++)
                {
                    object v = row[i];
                    if (v == null)
                    {
                        if (kinds[i] == Kind.Text) w.I64(-1); else w.B(0);
                        continue;
                    }
                    switch (kinds[i])
                    {
                        case Kind.Int: w.B(4); w.I32((int)v); break;
                        case Kind.BigInt: w.B(8); w.I64((long)v); break;
                        case Kind.Float: w.B(8); w.Raw(BitConverter.GetBytes((double)v)); break;
                        case Kind.Bit: w.B(1); w.B((bool)v ? 1 : 0); break;
                        case Kind.Numeric:
                        {
                            decimal dv = (decimal)v;
                            int[] bits = decimal.GetBits(dv);
                            var mantissa = new BigInteger((uint)bits[0]) | new BigInteger((uint)bits[1]) << 32 | new BigInteger((uint)bits[2]) << 64;
                            mantissa *= BigInteger.Pow(10, scale[i] - Scale(dv));
                            var bytes = new byte[16];
                            byte[] le = mantissa.ToByteArray(isUnsigned: true);
                            Buffer.BlockCopy(le, 0, bytes, 0, Math.Min(16, le.Length));
                            w.B(17); w.B(dv < 0 ? 0 : 1); w.Raw(bytes);
                            break;
                        }
                        case Kind.DateTime:
                        {
                            DateTime t = (DateTime)v;
                            int days = (t.Date - new DateTime(1900, 1, 1)).Days;
                            long ticks = (long)Math.Round(t.TimeOfDay.Ticks * 300.0 / TimeSpan.TicksPerSecond);
                            if (ticks >= 300L * 86400) { days++; ticks = 0; }
                            w.B(8); w.I32(days); w.I32((int)ticks);
                            break;
                        }
                        default:
                        {
                            byte[] bytes = Encoding.Unicode.GetBytes((string)v);
                            w.I64(bytes.Length);
                            if (bytes.Length > 0) { w.I32(bytes.Length); w.Raw(bytes); }
                            w.I32(0);
                            break;
                        }
                    }
                }
            }
            w.Done(doneToken, 0x11, rows.Count, 0xC1);
        }
    }
}
