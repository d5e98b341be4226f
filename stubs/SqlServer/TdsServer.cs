// Stand-in for Microsoft SQL Server's network side: a TDS 7.4 listener (MS-TDS) on 127.0.0.1 for
// System.Data.SqlClient. PRELOGIN (no encryption), LOGIN7 (any SQL login), SQL batches, RPC
// (sp_executesql and stored procedures), ATTENTION and transaction requests; results go back with
// column types and DONE row counts. The statements run on SqlEngine.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace SqlServerStandIn
{
    public sealed class TdsServer
    {
        static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };   // SQL_Latin1_General_CP1_CI_AS, code page 1252
        static readonly Encoding Ansi = Encoding.GetEncoding(1252);
        readonly SqlEngine engine;
        readonly TcpListener listener;
        readonly List<TcpClient> clients = new List<TcpClient>();

        public TdsServer(SqlEngine engine, int port)
        {
            this.engine = engine;
            listener = new TcpListener(IPAddress.Loopback, port);
        }

        public int Port => ((IPEndPoint)listener.LocalEndpoint).Port;

        public void Start()
        {
            listener.Start();
            new Thread(() =>
            {
                try { while (true) { TcpClient c = listener.AcceptTcpClient(); lock (clients) clients.Add(c); new Thread(() => Serve(c)) { IsBackground = true }.Start(); } }
                catch (SocketException) { }   // listener closed
            }) { IsBackground = true }.Start();
        }

        // Goes down as a stopped server does: no new connections, open ones cut.
        public void Stop()
        {
            listener.Stop();
            lock (clients) foreach (TcpClient c in clients) c.Close();
        }

        void Serve(TcpClient client)
        {
            using (client)
            using (NetworkStream s = client.GetStream())
            {
                try
                {
                    byte type;
                    byte[] msg;
                    while ((msg = Receive(s, out type)) != null)
                    {
                        switch (type)
                        {
                            case 0x12: Send(s, PreLogin()); break;
                            case 0x10: Send(s, LoginAck(msg)); break;
                            case 0x01: Send(s, Run(false, () => engine.Execute(Encoding.Unicode.GetString(msg, BitConverter.ToInt32(msg, 0), msg.Length - BitConverter.ToInt32(msg, 0)), null))); break;
                            case 0x03: Send(s, Run(true, () => Rpc(msg))); break;
                            case 0x06: Send(s, Done(0xFD, 0x20, 0, 0)); break;   // ATTENTION: acknowledge
                            case 0x0E: Send(s, Run(false, () => Transaction(msg))); break;
                            default: Send(s, Run(false, () => { throw new NotSupportedException("TDS message type " + type); })); break;
                        }
                    }
                }
                catch (Exception) { }   // connection lost or garbled: drop it
            }
        }

        Result Rpc(byte[] msg)
        {
            var r = new BinaryReader(new MemoryStream(msg));
            r.BaseStream.Position = r.ReadInt32();   // ALL_HEADERS
            int nameLength = r.ReadUInt16();
            string name = nameLength == 0xFFFF ? (r.ReadUInt16() == 10 ? "sp_executesql" : "?") : Encoding.Unicode.GetString(r.ReadBytes(nameLength * 2));
            r.ReadUInt16();   // option flags
            var args = new List<KeyValuePair<string, object>>();
            while (r.BaseStream.Position < r.BaseStream.Length)
            {
                string pname = Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2));
                r.ReadByte();   // status flags
                args.Add(new KeyValuePair<string, object>(pname, ReadValue(r)));
            }
            if (!name.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase)) return engine.ExecuteProcedure(name, args);
            return engine.Execute((string)args[0].Value, args.GetRange(Math.Min(2, args.Count), args.Count - Math.Min(2, args.Count)));
        }

        // Transaction manager request (begin, commit, rollback), run as BEGIN/COMMIT/ROLLBACK TRAN; SqlClient
        // learns the outcome from an ENVCHANGE carrying the transaction descriptor.
        Result Transaction(byte[] msg)
        {
            int request = BitConverter.ToUInt16(msg, BitConverter.ToInt32(msg, 0));
            string sql = request == 5 ? "BEGIN TRAN" : request == 7 ? "COMMIT TRAN" : request == 8 ? "ROLLBACK TRAN" : null;
            if (sql == null) throw new NotSupportedException("Transaction request " + request);
            Result res = engine.Execute(sql, null);   // descriptor 1: begun (type 8, new value), committed (9) or rolled back (10) (old value)
            res.EnvChange = request == 5 ? new byte[] { 0xE3, 11, 0, 8, 8, 1, 0, 0, 0, 0, 0, 0, 0, 0 }
                                         : new byte[] { 0xE3, 11, 0, (byte)(request == 7 ? 9 : 10), 0, 8, 1, 0, 0, 0, 0, 0, 0, 0 };
            return res;
        }

        // A parameter's TYPE_INFO and value.
        static object ReadValue(BinaryReader r)
        {
            byte t = r.ReadByte();
            switch (t)
            {
                case 0x24: case 0x26: case 0x68: case 0x6D: case 0x6F:   // uniqueidentifier, intN, bitN, floatN, datetimeN
                    {
                        r.ReadByte();
                        int n = r.ReadByte();
                        if (n == 0) return null;
                        byte[] b = r.ReadBytes(n);
                        if (t == 0x24) return new Guid(b);
                        if (t == 0x68) return b[0] != 0;
                        if (t == 0x6D) return n == 4 ? BitConverter.ToSingle(b, 0) : BitConverter.ToDouble(b, 0);
                        if (t == 0x6F) return new DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(b, 0)).AddTicks(BitConverter.ToUInt32(b, 4) * 100000L / 3);
                        return n == 1 ? b[0] : n == 2 ? BitConverter.ToInt16(b, 0) : n == 4 ? BitConverter.ToInt32(b, 0) : (object)BitConverter.ToInt64(b, 0);
                    }
                case 0xA7: case 0xAF: case 0xE7: case 0xEF:   // varchar, char, nvarchar, nchar
                    {
                        int max = r.ReadUInt16();
                        r.ReadBytes(5);   // collation
                        byte[] b;
                        if (max == 0xFFFF)   // (max): chunked
                        {
                            if (r.ReadUInt64() == ulong.MaxValue) return null;
                            var ms = new MemoryStream();
                            for (int c = r.ReadInt32(); c != 0; c = r.ReadInt32()) ms.Write(r.ReadBytes(c), 0, c);
                            b = ms.ToArray();
                        }
                        else
                        {
                            int n = r.ReadUInt16();
                            if (n == 0xFFFF) return null;
                            b = r.ReadBytes(n);
                        }
                        return (t >= 0xE7 ? Encoding.Unicode : Ansi).GetString(b);
                    }
                default: throw new NotSupportedException("Parameter type 0x" + t.ToString("X2") + " is not supported.");
            }
        }

        static byte[] PreLogin()
        {
            // VERSION, ENCRYPTION (2 = not supported), INSTOPT (0 = ok), MARS (0 = off); then the data.
            return new byte[] { 0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, 0xFF, 12, 0, 0x07, 0xD0, 0, 0, 2, 0, 0 };
        }

        static byte[] LoginAck(byte[] login)
        {
            string database = Encoding.Unicode.GetString(login, BitConverter.ToUInt16(login, 68), BitConverter.ToUInt16(login, 70) * 2);
            string packetSize = BitConverter.ToInt32(login, 8).ToString();
            var w = new Writer();
            w.EnvChange(1, database, "master");
            w.Byte(0xE3); w.UShort(1 + 1 + 5 + 1); w.Byte(7); w.Byte(5); w.Bytes(Collation); w.Byte(0);
            string prog = "Microsoft SQL Server";
            w.Byte(0xAD); w.UShort(1 + 4 + 1 + prog.Length * 2 + 4);
            w.Byte(1); w.Bytes(new byte[] { 0x74, 0, 0, 4 }); w.BVarChar(prog); w.Bytes(new byte[] { 12, 0, 0x07, 0xD0 });
            w.EnvChange(4, packetSize, packetSize);
            return Done(0xFD, 0, 0, 0, w);
        }

        static byte[] Run(bool rpc, Func<Result> job)
        {
            var w = new Writer();
            byte doneToken = rpc ? (byte)0xFE : (byte)0xFD;
            try
            {
                Result res = job();
                if (res.EnvChange != null) w.Bytes(res.EnvChange);
                if (res.Names.Length > 0) WriteResult(w, res);
                return Done(doneToken, res.Count >= 0 ? 0x10 : 0, res.Names.Length > 0 ? 0xC1 : 0xC3, res.Count, w);
            }
            catch (Exception e)
            {
                string text = e.Message, server = "SqlServer stand-in";
                w.Byte(0xAA); w.UShort(4 + 1 + 1 + 2 + text.Length * 2 + 1 + server.Length * 2 + 1 + 4);
                w.Int(50000); w.Byte(1); w.Byte(16); w.UShort(text.Length); w.Bytes(Encoding.Unicode.GetBytes(text)); w.BVarChar(server); w.Byte(0); w.Int(1);
                return Done(doneToken, 0x02, 0, 0, w);
            }
        }

        static void WriteResult(Writer w, Result res)
        {
            w.Byte(0x81); w.UShort(res.Names.Length);   // COLMETADATA
            for (int i = 0; i < res.Names.Length; i++)
            {
                w.Int(0); w.UShort(1);   // user type, flags: nullable
                string t = res.Types[i];
                if (t == "nvarchar" || t == "varchar") { w.Byte(t == "nvarchar" ? (byte)0xE7 : (byte)0xA7); w.UShort(8000); w.Bytes(Collation); }
                else { w.Byte(TypeByte(t)); w.Byte(Size(t)); }
                w.BVarChar(res.Names[i]);
            }
            foreach (object[] row in res.Rows)
            {
                w.Byte(0xD1);   // ROW
                for (int i = 0; i < row.Length; i++)
                {
                    object v = row[i];
                    string t = res.Types[i];
                    if (t == "nvarchar" || t == "varchar")
                    {
                        if (v == null) { w.UShort(0xFFFF); continue; }
                        byte[] b = (t == "nvarchar" ? Encoding.Unicode : Ansi).GetBytes(Convert.ToString(v, System.Globalization.CultureInfo.InvariantCulture));
                        w.UShort(b.Length); w.Bytes(b);
                        continue;
                    }
                    if (v == null) { w.Byte(0); continue; }
                    w.Byte(Size(t));
                    switch (t)
                    {
                        case "uniqueidentifier": w.Bytes((v is Guid ? (Guid)v : v is byte[] ? new Guid((byte[])v) : new Guid(v.ToString())).ToByteArray()); break;
                        case "datetime":
                            {
                                DateTime d = v is DateTime ? (DateTime)v : DateTime.Parse(v.ToString(), System.Globalization.CultureInfo.InvariantCulture);
                                w.Int((d.Date - new DateTime(1900, 1, 1)).Days);
                                w.Int((int)Math.Min(25919999, Math.Round(d.TimeOfDay.Ticks * 3 / 100000.0)));
                                break;
                            }
                        case "bit": w.Byte(Convert.ToBoolean(v) ? (byte)1 : (byte)0); break;
                        case "float": w.Bytes(BitConverter.GetBytes(Convert.ToDouble(v))); break;
                        default: w.Bytes(BitConverter.GetBytes(Convert.ToInt64(v)), Size(t)); break;   // integers, little-endian
                    }
                }
            }
        }

        static byte TypeByte(string t) => t == "uniqueidentifier" ? (byte)0x24 : t == "datetime" ? (byte)0x6F : t == "bit" ? (byte)0x68 : t == "float" ? (byte)0x6D : (byte)0x26;

        static byte Size(string t)
        {
            switch (t)
            {
                case "uniqueidentifier": return 16;
                case "bit": case "tinyint": return 1;
                case "smallint": return 2;
                case "int": return 4;
                default: return 8;   // datetime, float, bigint
            }
        }

        static byte[] Done(byte token, int status, int curCmd, long count, Writer w = null)
        {
            w = w ?? new Writer();
            w.Byte(token); w.UShort(status); w.UShort(curCmd); w.Bytes(BitConverter.GetBytes(Math.Max(0, count)));
            return w.ToArray();
        }

        // One message: its packets' payloads up to the end-of-message flag.
        static byte[] Receive(Stream s, out byte type)
        {
            var body = new MemoryStream();
            var header = new byte[8];
            type = 0;
            while (true)
            {
                if (!ReadFully(s, header)) return null;
                type = header[0];
                var payload = new byte[((header[2] << 8) | header[3]) - 8];
                if (!ReadFully(s, payload)) return null;
                body.Write(payload, 0, payload.Length);
                if ((header[1] & 1) != 0) return body.ToArray();
            }
        }

        static bool ReadFully(Stream s, byte[] b)
        {
            for (int got = 0, n; got < b.Length; got += n)
                if ((n = s.Read(b, got, b.Length - got)) == 0) return false;
            return true;
        }

        // Sends a reply (tabular result, type 4) in packets of at most 4096 bytes.
        static void Send(Stream s, byte[] data)
        {
            int off = 0;
            byte id = 1;
            do
            {
                int n = Math.Min(4088, data.Length - off);
                s.Write(new byte[] { 4, (byte)(off + n >= data.Length ? 1 : 0), (byte)((n + 8) >> 8), (byte)(n + 8), 0, 0, id++, 0 }, 0, 8);
                s.Write(data, off, n);
                off += n;
            } while (off < data.Length);
            s.Flush();
        }

        sealed class Writer
        {
            readonly MemoryStream ms = new MemoryStream();
            public void Byte(byte b) => ms.WriteByte(b);
            public void Bytes(byte[] b, int n = -1) => ms.Write(b, 0, n < 0 ? b.Length : n);
            public void UShort(int v) => Bytes(BitConverter.GetBytes((ushort)v));
            public void Int(int v) => Bytes(BitConverter.GetBytes(v));
            public void BVarChar(string v) { Byte((byte)v.Length); Bytes(Encoding.Unicode.GetBytes(v)); }
            public void EnvChange(byte type, string now, string old)
            {
                Byte(0xE3); UShort(1 + 1 + now.Length * 2 + 1 + old.Length * 2); Byte(type); BVarChar(now); BVarChar(old);
            }
            public byte[] ToArray() => ms.ToArray();
        }
    }
}
