// Stand-in for SQL Server (which cannot be had here), written from the TDS protocol's
// documentation. It listens on 127.0.0.1 at a port given when it starts and speaks TDS 7.4 as far
// as System.Data.SqlClient needs: pre-login (no encryption), login, SQL batches, RPC calls of
// sp_executesql with parameters, transaction-manager requests (begin, commit, rollback) and
// attention. The statements run on SQLite, one file per database (the login's Initial Catalog) in
// a data folder given when it starts, created on first use. "ALTER DATABASE name SET AUTO_CLOSE
// ON|OFF" is recorded in the table sys.databases (name, is_auto_close_on), kept in sys.db.
// Start: mono SqlServerStandIn.exe <port> <data folder>
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using Microsoft.Data.Sqlite;

namespace SqlServerStandIn
{
    public sealed class TdsServer : IDisposable
    {
        private readonly TcpListener listener;
        private readonly string dataFolder;

        public TdsServer(int port, string dataFolder)
        {
            SQLitePCL.Batteries_V2.Init();
            this.dataFolder = Path.GetFullPath(dataFolder);
            Directory.CreateDirectory(this.dataFolder);
            listener = new TcpListener(IPAddress.Loopback, port);
            listener.Start();
            Port = ((IPEndPoint)listener.LocalEndpoint).Port;
            new Thread(Accept) { IsBackground = true }.Start();
        }

        public int Port { get; }

        private void Accept()
        {
            while (true)
            {
                TcpClient client;
                try { client = listener.AcceptTcpClient(); }
                catch (Exception) { return; }
                new Thread(() => new Session(client, dataFolder).Run()) { IsBackground = true }.Start();
            }
        }

        public void Dispose() { listener.Stop(); }

        static int Main(string[] args)
        {
            int port;
            if (args.Length < 2 || !int.TryParse(args[0], out port))
            {
                Console.Error.WriteLine("usage: SqlServerStandIn <port> <data folder>");
                return 2;
            }
            using (var server = new TdsServer(port, args[1]))
            {
                Console.WriteLine("SQL Server stand-in listening on 127.0.0.1," + server.Port + ", data in " + args[1]);
                Thread.Sleep(Timeout.Infinite);
            }
            return 0;
        }
    }

    /// <summary>Thrown for a request the stand-in refuses; sent back as an ERROR token.</summary>
    internal class ServerError : Exception
    {
        public ServerError(int number, string message) : base(message) { Number = number; }
        public int Number { get; }
    }

    internal sealed class Session
    {
        const byte SqlBatch = 0x01, Rpc = 0x03, Reply = 0x04, Attention = 0x06, TransactionManager = 0x0E, Login7 = 0x10, PreLogin = 0x12;
        const ushort DoneMore = 0x0001, DoneError = 0x0002, DoneCount = 0x0010, DoneAttention = 0x0020;
        // Japanese_CI_AS: LCID 0x0411, ignore case; varchar travels as code page 932.
        internal static readonly byte[] Collation = { 0x11, 0x04, 0xD0, 0x00, 0x00 };
        internal static readonly Encoding Varchar = Encoding.GetEncoding(932);

        private readonly TcpClient client;
        private readonly NetworkStream stream;
        private readonly string dataFolder;
        private int packetSize = 4096;
        private SqliteConnection db;
        private SqliteTransaction transaction;
        private long transactionId;

        public Session(TcpClient client, string dataFolder)
        {
            this.client = client;
            this.dataFolder = dataFolder;
            stream = client.GetStream();
        }

        public void Run()
        {
            try
            {
                byte type, status;
                byte[] message;
                while ((message = ReadMessage(out type, out status)) != null)
                {
                    var reply = new TokenWriter();
                    // Both reset bits of the status byte (0x08 and 0x10) only roll back an open
                    // transaction here and leave everything else unchanged. SQL Server resets the
                    // session's state on these bits and keeps the open transaction under 0x10.
                    if ((status & 0x18) != 0 && transaction != null) EndTransaction(false);
                    try
                    {
                        switch (type)
                        {
                            case PreLogin: SendPreLogin(); continue;
                            case Login7: DoLogin(message, reply); break;
                            case SqlBatch: Batch(message, reply); break;
                            case Rpc: RemoteCall(message, reply); break;
                            case TransactionManager: Transact(message, reply); break;
                            // An attention is only acknowledged with a DONE that carries the
                            // attention bit, and nothing is cancelled. SQL Server stops the
                            // request that is still running.
                            case Attention: reply.Done(DoneAttention, 0); break;
                            default: throw new ServerError(50000, "unsupported packet type " + type);
                        }
                    }
                    catch (Exception ex)
                    {
                        reply = new TokenWriter();
                        reply.Error(ex);
                        reply.Done(DoneError, 0);
                    }
                    Send(reply.ToArray());
                }
            }
            catch (Exception) { }
            finally
            {
                transaction?.Dispose();
                db?.Dispose();
                client.Close();
            }
        }

        // ---- packets ----

        private byte[] ReadMessage(out byte type, out byte status)
        {
            var body = new MemoryStream();
            type = 0; status = 0;
            var header = new byte[8];
            do
            {
                if (!ReadExactly(header, 8)) return null;
                type = header[0];
                status |= header[1];
                int length = (header[2] << 8) | header[3];
                var data = new byte[length - 8];
                if (!ReadExactly(data, data.Length)) return null;
                body.Write(data, 0, data.Length);
            } while ((header[1] & 0x01) == 0);
            return body.ToArray();
        }

        private bool ReadExactly(byte[] buffer, int count)
        {
            int read = 0;
            while (read < count)
            {
                int n = stream.Read(buffer, read, count - read);
                if (n == 0) return false;
                read += n;
            }
            return true;
        }

        private void Send(byte[] data)
        {
            int offset = 0, max = packetSize - 8;
            byte id = 1;
            do
            {
                int n = Math.Min(max, data.Length - offset);
                var packet = new byte[n + 8];
                packet[0] = Reply;
                packet[1] = (byte)(offset + n >= data.Length ? 0x01 : 0x00);
                packet[2] = (byte)((n + 8) >> 8);
                packet[3] = (byte)(n + 8);
                packet[6] = id++;
                Buffer.BlockCopy(data, offset, packet, 8, n);
                stream.Write(packet, 0, packet.Length);
                offset += n;
            } while (offset < data.Length);
        }

        // ---- pre-login and login ----

        private void SendPreLogin()
        {
            // Options VERSION, ENCRYPTION (not supported), INSTOPT, MARS (off); each: token, offset, length.
            byte[][] values = { new byte[] { 15, 0, 0x07, 0xD0, 0, 0 }, new byte[] { 0x02 }, new byte[] { 0 }, new byte[] { 0 } };
            byte[] tokens = { 0x00, 0x01, 0x02, 0x04 };
            var o = new MemoryStream();
            int offset = tokens.Length * 5 + 1;
            for (int i = 0; i < tokens.Length; i++)
            {
                o.WriteByte(tokens[i]);
                o.WriteByte((byte)(offset >> 8)); o.WriteByte((byte)offset);
                o.WriteByte(0); o.WriteByte((byte)values[i].Length);
                offset += values[i].Length;
            }
            o.WriteByte(0xFF);
            foreach (var v in values) o.Write(v, 0, v.Length);
            Send(o.ToArray());
        }

        private void DoLogin(byte[] login, TokenWriter reply)
        {
            packetSize = Math.Max(512, Math.Min(32767, BitConverter.ToInt32(login, 8)));
            int dbOffset = BitConverter.ToUInt16(login, 68), dbLength = BitConverter.ToUInt16(login, 70);
            string database = Encoding.Unicode.GetString(login, dbOffset, dbLength * 2);
            if (database == "") database = "master";
            OpenDatabase(database);
            reply.EnvChange(1, database, "master");
            reply.EnvChangeBytes(7, Collation, new byte[0]);
            reply.EnvChange(4, packetSize.ToString(), packetSize.ToString());
            // LOGINACK: interface, TDS version 7.4, program name, program version.
            var ack = new TokenWriter();
            ack.Byte(1); ack.Bytes(new byte[] { 0x74, 0x00, 0x00, 0x04 }); ack.BVarChar("SQL Server stand-in"); ack.Bytes(new byte[] { 15, 0, 0x07, 0xD0 });
            reply.Byte(0xAD); reply.UShort(ack.Length); reply.Bytes(ack.ToArray());
            reply.Done(0, 0);
        }

        private void OpenDatabase(string database)
        {
            // A database that does not exist is created as a new SQLite file rather than refused,
            // whereas SQL Server fails the login for an unknown Initial Catalog. Here, error 911
            // is given only for a name that holds a character not allowed in a file name.
            if (database.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0) throw new ServerError(911, "Database '" + database + "' does not exist.");
            string file = Path.Combine(dataFolder, database + ".db");
            bool created = !File.Exists(file);
            db = new SqliteConnection("Data Source=" + file + ";Default Timeout=30;Pooling=False");
            db.Open();
            Execute("ATTACH DATABASE @file AS sys", "@file", Path.Combine(dataFolder, "sys.db"));
            Execute("CREATE TABLE IF NOT EXISTS sys.databases (name NVARCHAR(128) PRIMARY KEY, is_auto_close_on BIT NOT NULL)");
            if (created) Execute("INSERT OR IGNORE INTO sys.databases (name, is_auto_close_on) VALUES (@name, 1)", "@name", database);
        }

        private int Execute(string sql, params object[] nameValues)
        {
            using (var command = new SqliteCommand(sql, db, transaction))
            {
                for (int i = 0; i < nameValues.Length; i += 2) command.Parameters.AddWithValue((string)nameValues[i], nameValues[i + 1]);
                return command.ExecuteNonQuery();
            }
        }

        // ---- requests ----

        private static int SkipAllHeaders(byte[] message) { return BitConverter.ToInt32(message, 0); }

        private void Batch(byte[] message, TokenWriter reply)
        {
            int start = SkipAllHeaders(message);
            RunStatements(Encoding.Unicode.GetString(message, start, message.Length - start), new Dictionary<string, object>(), reply, false);
        }

        private void RemoteCall(byte[] message, TokenWriter reply)
        {
            var r = new TokenReader(message, SkipAllHeaders(message));
            string procedure;
            // Only sp_executesql is run, recognised by procedure ID 10 or by its name. Any other
            // procedure gives error 2812, even where SQL Server would run it.
            if (r.UShort() == 0xFFFF) procedure = r.UShort() == 10 ? "sp_executesql" : "?";
            else { r.Position -= 2; procedure = r.UsVarChar(); }
            r.UShort(); // option flags
            var values = new List<KeyValuePair<string, object>>();
            while (r.Position < message.Length && message[r.Position] != 0xFF && message[r.Position] != 0x80)
            {
                string name = r.BVarChar();
                r.Byte(); // status flags
                values.Add(new KeyValuePair<string, object>(name, r.TypedValue()));
            }
            if (!procedure.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) || values.Count == 0)
            {
                reply.Error(new ServerError(2812, "Could not find stored procedure '" + procedure + "'."));
                reply.Done(DoneError, 0, 0xFE);
                return;
            }
            var parameters = new Dictionary<string, object>();
            // Values from the third onward are bound by name. The parameter-definition string (the
            // second value) is never read, so declared types and OUTPUT markers are ignored and no
            // output values come back, unlike in SQL Server.
            for (int i = 2; i < values.Count; i++) parameters[values[i].Key] = values[i].Value;
            bool failed = !RunStatements(Convert.ToString(values[0].Value), parameters, reply, true);
            reply.Byte(0x79); reply.Int(failed ? -6 : 0); // RETURNSTATUS
            reply.Done((ushort)(failed ? DoneError : 0), 0, 0xFE);
        }

        private void Transact(byte[] message, TokenWriter reply)
        {
            var r = new TokenReader(message, SkipAllHeaders(message));
            ushort request = r.UShort();
            try
            {
                switch (request)
                {
                    case 5: // begin
                        if (transaction != null) throw new ServerError(50000, "a transaction is already open");
                        transaction = db.BeginTransaction();
                        transactionId++;
                        reply.EnvChangeBytes(8, BitConverter.GetBytes(transactionId), new byte[0]);
                        break;
                    case 7: // commit
                    case 8: // rollback
                        if (transaction == null) throw new ServerError(3902, "The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.");
                        EndTransaction(request == 7);
                        reply.EnvChangeBytes((byte)(request == 7 ? 9 : 10), new byte[0], BitConverter.GetBytes(transactionId));
                        break;
                    default: throw new ServerError(50000, "unsupported transaction request " + request);
                }
                reply.Done(0, 0);
            }
            catch (Exception ex)
            {
                reply.Error(ex);
                reply.Done(DoneError, 0);
            }
        }

        private void EndTransaction(bool commit)
        {
            if (commit) transaction.Commit(); else transaction.Rollback();
            transaction.Dispose();
            transaction = null;
        }

        static readonly Regex AlterAutoClose = new Regex(@"^\s*ALTER\s+DATABASE\s+\[?([^\]\s]+)\]?\s+SET\s+AUTO_CLOSE\s+(ON|OFF)\s*$", RegexOptions.IgnoreCase);
        static readonly Regex Counted = new Regex(@"^\s*(INSERT|UPDATE|DELETE)\b", RegexOptions.IgnoreCase);

        /// <summary>Runs each statement of the text; false when one failed (the rest are skipped).</summary>
        private bool RunStatements(string text, Dictionary<string, object> parameters, TokenWriter reply, bool inProcedure)
        {
            byte doneToken = (byte)(inProcedure ? 0xFF : 0xFD);
            var statements = Split(text);
            for (int s = 0; s < statements.Count; s++)
            {
                ushort more = (ushort)(inProcedure || s < statements.Count - 1 ? DoneMore : 0);
                try
                {
                    var alter = AlterAutoClose.Match(statements[s]);
                    if (alter.Success)
                    {
                        if (!File.Exists(Path.Combine(dataFolder, alter.Groups[1].Value + ".db")))
                            throw new ServerError(5011, "Database '" + alter.Groups[1].Value + "' does not exist.");
                        Execute("UPDATE sys.databases SET is_auto_close_on = @on WHERE name = @name",
                                "@on", alter.Groups[2].Value.ToUpperInvariant() == "ON", "@name", alter.Groups[1].Value);
                        reply.Done(more, 0, doneToken);
                        continue;
                    }
                    // Every statement other than that one ALTER DATABASE form goes to SQLite as
                    // written, so it must be valid SQLite SQL. T-SQL that SQLite does not know
                    // fails here, though SQL Server would run it.
                    using (var command = new SqliteCommand(statements[s], db, transaction))
                    {
                        foreach (var p in parameters)
                            if (statements[s].IndexOf(p.Key, StringComparison.OrdinalIgnoreCase) >= 0)
                                command.Parameters.AddWithValue(p.Key, p.Value ?? DBNull.Value);
                        using (var reader = command.ExecuteReader())
                        {
                            if (reader.FieldCount > 0)
                            {
                                long rows = ResultSet.Write(reader, reply);
                                reply.Done((ushort)(more | DoneCount), rows, doneToken);
                            }
                            else if (Counted.IsMatch(statements[s]))
                                reply.Done((ushort)(more | DoneCount), reader.RecordsAffected, doneToken);
                            else
                                reply.Done(more, 0, doneToken);
                        }
                    }
                }
                catch (Exception ex)
                {
                    reply.Error(ex);
                    reply.Done((ushort)(DoneError | (inProcedure ? DoneMore : 0)), 0, doneToken);
                    return false;
                }
            }
            if (statements.Count == 0 && !inProcedure) reply.Done(0, 0);
            return true;
        }

        /// <summary>Splits at semicolons outside quotes, brackets and -- comments; drops empty statements.</summary>
        private static List<string> Split(string text)
        {
            var list = new List<string>();
            var current = new StringBuilder();
            char quote = '\0';
            for (int i = 0; i < text.Length; i++)
            {
                char c = text[i];
                if (quote == '\n') { if (c == '\n') quote = '\0'; }
                else if (quote != '\0') { if (c == quote) quote = '\0'; }
                else if (c == '-' && i + 1 < text.Length && text[i + 1] == '-') quote = '\n';
                else if (c == '\'' || c == '"') quote = c;
                else if (c == '[') quote = ']';
                else if (c == ';') { Add(list, current); continue; }
                current.Append(c);
            }
            Add(list, current);
            return list;
        }

        private static void Add(List<string> list, StringBuilder current)
        {
            if (current.ToString().Trim().Length > 0) list.Add(current.ToString().Trim());
            current.Clear();
        }

    }
}
