// Stands in for Microsoft SQL Server: listens on 127.0.0.1 and answers Mono's SqlClient over TDS 7.4, without encryption.
// Start: mono SqlServer.exe [--port 1433] [--data folder] [--user sa] [--password pw]
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace SqlServerStandIn
{
    static class Program
    {
        static string user = "sa", password = "";
        /// <summary>
        /// Every request and every login's database lookup takes this single lock, so requests from
        /// different connections run one after another, whereas SQL Server runs them side by side.
        /// </summary>
        static readonly object Gate = new object();   // one request at a time, over all databases

        static void Main(string[] args)
        {
            int port = 1433; string data = "data";
            for (int k = 0; k + 1 < args.Length; k += 2)
            {
                switch (args[k])
                {
                    case "--port": port = int.Parse(args[k + 1]); break;
                    case "--data": data = args[k + 1]; break;
                    case "--user": user = args[k + 1]; break;
                    case "--password": password = args[k + 1]; break;
                    default: Console.Error.WriteLine("unknown option " + args[k]); Environment.Exit(2); break;
                }
            }
            SQLitePCL.raw.SetProvider(new SQLitePCL.SQLite3Provider_e_sqlite3());
            Database.Folder = Path.GetFullPath(data);
            // Binding only to the loopback address means no other machine can connect, unlike a
            // SQL Server instance set up to accept TCP connections from the network.
            var listener = new TcpListener(IPAddress.Loopback, port);
            listener.Start();
            Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" + port + ", data in " + Database.Folder);
            while (true)
            {
                var client = listener.AcceptTcpClient();
                new Thread(() => Serve(client)) { IsBackground = true }.Start();
            }
        }

        static void Serve(TcpClient client)
        {
            try
            {
                using (client) new Connection(client.GetStream()).Run();
            }
            catch (IOException) { }
            catch (Exception e) { Console.Error.WriteLine(e); }
        }

        class Connection
        {
            readonly Stream s;
            int packetSize = 4096;
            byte packetId;
            Session session;
            string loginDb;

            public Connection(Stream stream) { s = stream; }

            public void Run()
            {
                while (true)
                {
                    byte type, status;
                    var msg = Read(out type, out status);
                    if (msg == null) return;
                    if (type == 0x12) { PreLogin(); continue; }
                    if (type == 0x10) { if (!Login(msg)) return; continue; }
                    if (session == null) return;
                    // A reset here restores only NOCOUNT and the login database, whereas SQL
                    // Server's connection reset also clears other SET options and temporary tables
                    // and rolls back open transactions.
                    if ((status & 0x18) != 0) { session.NoCount = false; session.Db = Database.Get(loginDb); }   // pooled connection reset
                    var o = new TdsOut();
                    session.Out = o;
                    byte final = type == 3 ? TdsOut.DoneProc : TdsOut.DoneTok;
                    lock (Gate)
                    {
                        // Only SQL batches, RPCs and attentions are handled; transaction manager
                        // requests and every other packet type get error 40000, while SQL Server
                        // accepts transaction requests.
                        try
                        {
                            if (type == 1) session.RunBatch(Encoding.Unicode.GetString(msg, BitConverter.ToInt32(msg, 0), msg.Length - BitConverter.ToInt32(msg, 0)));
                            else if (type == 3) { var r = new RpcReader(msg); var name = r.ProcName(); session.Rpc(name, r.Args()); }
                            else if (type == 6) { o.Done(TdsOut.DoneTok, 0x20, 0, 0); Send(o.ToArray()); continue; }
                            else throw new TsqlError(40000, "Transactions and other requests of this type are not supported by this server.");
                            o.Done(final, 0, 0, 0);
                        }
                        catch (TsqlError e) { o.Error(e); o.Done(final, 0x02, 0, 0); }
                        catch (ReturnSignal) { o.Done(final, 0, 0, 0); }
                        catch (Exception e) { o.Error(new TsqlError(50000, e.Message)); o.Done(final, 0x02, 0, 0); }
                    }
                    Send(o.ToArray());
                }
            }

            byte[] Read(out byte type, out byte status)
            {
                type = status = 0;
                var body = new MemoryStream();
                bool first = true;
                while (true)
                {
                    var h = Exact(8);
                    if (h == null) return null;
                    type = h[0];
                    if (first) status = h[1];
                    first = false;
                    var part = Exact(((h[2] << 8) | h[3]) - 8);
                    if (part == null) return null;
                    body.Write(part, 0, part.Length);
                    if ((h[1] & 1) != 0) return body.ToArray();
                }
            }

            byte[] Exact(int n)
            {
                var buf = new byte[n];
                for (int got = 0; got < n;)
                {
                    int r = s.Read(buf, got, n - got);
                    if (r <= 0) return null;
                    got += r;
                }
                return buf;
            }

            void Send(byte[] payload)
            {
                int max = packetSize - 8, off = 0;
                do
                {
                    int len = Math.Min(max, payload.Length - off);
                    bool last = off + len >= payload.Length;
                    var h = new byte[] { 4, (byte)(last ? 1 : 0), (byte)((len + 8) >> 8), (byte)(len + 8), 0, 51, ++packetId, 0 };
                    s.Write(h, 0, 8); s.Write(payload, off, len);
                    off += len;
                } while (off < payload.Length);
                s.Flush();
            }

            // Answers VERSION 11.0.7001 and ENCRYPTION = not supported, so nothing is encrypted.
            void PreLogin()
            {
                var opts = new[] { new byte[] { 11, 0, 0x1B, 0x59, 0, 0 }, new byte[] { 2 }, new byte[] { 0 }, new byte[0], new byte[] { 0 } };
                var ms = new MemoryStream();
                int off = opts.Length * 5 + 1;
                for (int k = 0; k < opts.Length; k++)
                {
                    ms.WriteByte((byte)k); ms.WriteByte((byte)(off >> 8)); ms.WriteByte((byte)off);
                    ms.WriteByte((byte)(opts[k].Length >> 8)); ms.WriteByte((byte)opts[k].Length);
                    off += opts[k].Length;
                }
                ms.WriteByte(0xFF);
                foreach (var o in opts) ms.Write(o, 0, o.Length);
                Send(ms.ToArray());
            }

            bool Login(byte[] m)
            {
                Func<int, string> field = at => Encoding.Unicode.GetString(m, BitConverter.ToUInt16(m, at), BitConverter.ToUInt16(m, at + 2) * 2);
                int requested = BitConverter.ToInt32(m, 8);
                string u = field(40), db = field(68);
                // The password travels with its nibbles swapped and XORed with 0xA5 (TDS LOGIN7).
                var pw = new byte[BitConverter.ToUInt16(m, 46) * 2];
                for (int k = 0; k < pw.Length; k++)
                {
                    int x = m[BitConverter.ToUInt16(m, 44) + k] ^ 0xA5;
                    pw[k] = (byte)(((x << 4) & 0xF0) | (x >> 4));
                }
                var o = new TdsOut();
                if (!u.Equals(user, StringComparison.OrdinalIgnoreCase) || Encoding.Unicode.GetString(pw) != password)
                {
                    o.Error(new TsqlError(18456, "Login failed for user '" + u + "'.", 14));
                    o.Done(TdsOut.DoneTok, 0x02, 0, 0);
                    Send(o.ToArray());
                    return false;
                }
                if (db.Length == 0) db = "master";
                Database d;
                lock (Gate) d = Database.Get(db);
                if (d == null)
                {
                    o.Error(new TsqlError(4060, "Cannot open database \"" + db + "\" requested by the login. The login failed.", 11));
                    o.Done(TdsOut.DoneTok, 0x02, 0, 0);
                    Send(o.ToArray());
                    return false;
                }
                loginDb = db;
                session = new Session { Db = d };
                if (requested >= 512 && requested <= 32767) packetSize = requested;
                o.EnvChange(1, db, "master");
                o.LoginAck();
                o.EnvChange(2, "us_english", "");
                o.EnvChange(4, packetSize.ToString(), "4096");
                o.Done(TdsOut.DoneTok, 0, 0, 0);
                Send(o.ToArray());
                return true;
            }
        }
    }
}
