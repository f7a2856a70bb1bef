// Stand-in for SQL Server. There is no SQL Server here: this is a small TDS listener on 127.0.0.1 that
// hands each database a login names (Initial Catalog) to the SQLite file <folder>/<name>.db through
// Microsoft.Data.Sqlite. It answers what System.Data.SqlClient sends: pre-login (encryption not
// supported, so clients connect with Encrypt=False), LOGIN7, SQL batches and sp_executesql calls with
// their parameters, with rows, row counts and errors. User and password are not checked.
// Start: dotnet run --project stubs/SqlServer -- <port> <folder> [script.sql ...]
// Each script runs at start against the database named by its file name up to the first dot
// (CONCEPT.sql -> CONCEPT); a database that a script names starts empty.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using Microsoft.Data.Sqlite;

namespace Stubs.SqlServer
{
    public sealed class Server : IDisposable
    {
        private const byte Tabular = 0x04, SqlBatch = 0x01, Rpc = 0x03, Attention = 0x06, Login7 = 0x10, PreLogin = 0x12;
        private const int PacketSize = 4096;
        private readonly TcpListener _listener;
        private readonly string _folder;
        private readonly List<TcpClient> _clients = new List<TcpClient>();

        public static void Main(string[] args)
        {
            using (var server = new Server(int.Parse(args[0]), args[1], args[2..]))
            {
                Console.WriteLine($"SQL Server stand-in listening on 127.0.0.1,{server.Port}, databases in {args[1]}");
                Thread.Sleep(Timeout.Infinite);
            }
        }

        /// <summary>Runs the scripts, then listens on 127.0.0.1:<paramref name="port"/> (0: any free port).</summary>
        public Server(int port, string folder, params string[] scripts)
        {
            _folder = Directory.CreateDirectory(folder).FullName;
            var emptied = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
            foreach (string script in scripts)
            {
                string database = Path.GetFileName(script).Split('.')[0];
                if (emptied.Add(database))
                {
                    File.Delete(DatabasePath(database));
                }
                using (SqliteConnection connection = Open(database))
                using (SqliteCommand command = connection.CreateCommand())
                {
                    command.CommandText = File.ReadAllText(script);
                    command.ExecuteNonQuery();
                }
            }
            _listener = new TcpListener(IPAddress.Loopback, port);
            _listener.Start();
            new Thread(Accept) { IsBackground = true }.Start();
        }

        public int Port => ((IPEndPoint)_listener.LocalEndpoint).Port;

        public void Dispose()
        {
            _listener.Stop();
            lock (_clients)
            {
                _clients.ForEach(client => client.Close());
            }
        }

        private string DatabasePath(string database) => Path.Combine(_folder, database + ".db");

        private SqliteConnection Open(string database)
        {
            var connection = new SqliteConnection($"Data Source={DatabasePath(database)};Pooling=False");
            connection.Open();
            return connection;
        }

        private void Accept()
        {
            try
            {
                while (true)
                {
                    TcpClient client = _listener.AcceptTcpClient();
                    client.NoDelay = true;
                    lock (_clients)
                    {
                        _clients.Add(client);
                    }
                    new Thread(() => Serve(client)) { IsBackground = true }.Start();
                }
            }
            catch (Exception e) when (e is SocketException || e is InvalidOperationException)
            {
                // the listener was stopped
            }
        }

        private void Serve(TcpClient client)
        {
            SqliteConnection database = null;
            try
            {
                using (NetworkStream stream = client.GetStream())
                {
                    while (true)
                    {
                        byte[] message = ReadMessage(stream, out byte type);
                        var response = new Response();
                        switch (type)
                        {
                            case PreLogin:
                                response.PreLogin();
                                break;
                            case Login7:
                                string name = Login7Database(message);
                                database = Open(name);
                                response.Login(name);
                                break;
                            case SqlBatch:
                                Execute(database, Encoding.Unicode.GetString(message, AllHeadersLength(message), message.Length - AllHeadersLength(message)), new List<KeyValuePair<string, object>>(), response);
                                break;
                            case Rpc:
                                ExecuteSql(database, message, response);
                                break;
                            case Attention:
                                response.Done(0x0020, 0, 0);
                                break;
                            default:
                                throw new IOException($"TDS packet type {type} is not supported");
                        }
                        Send(stream, response.ToArray());
                    }
                }
            }
            catch (Exception e) when (e is IOException || e is ObjectDisposedException || e is SocketException)
            {
                // the client or the server closed the connection
            }
            finally
            {
                database?.Dispose();
                lock (_clients)
                {
                    _clients.Remove(client);
                }
                client.Close();
            }
        }

        private static byte[] ReadMessage(Stream stream, out byte type)
        {
            var message = new MemoryStream();
            var header = new byte[8];
            do
            {
                stream.ReadExactly(header);
                type = header[0];
                var body = new byte[(header[2] << 8 | header[3]) - header.Length];
                stream.ReadExactly(body);
                message.Write(body);
            }
            while ((header[1] & 0x01) == 0);
            return message.ToArray();
        }

        private static void Send(Stream stream, byte[] data)
        {
            int offset = 0;
            do
            {
                int length = Math.Min(PacketSize - 8, data.Length - offset);
                bool last = offset + length == data.Length;
                int total = length + 8;
                stream.Write(new byte[] { Tabular, (byte)(last ? 0x01 : 0x00), (byte)(total >> 8), (byte)total, 0, 0, 0, 0 });
                stream.Write(data, offset, length);
                offset += length;
            }
            while (offset < data.Length);
        }

        private static int AllHeadersLength(byte[] message) => BitConverter.ToInt32(message, 0);

        private static string Login7Database(byte[] login)
        {
            int offset = BitConverter.ToUInt16(login, 68), length = BitConverter.ToUInt16(login, 70);
            return length == 0 ? "master" : Encoding.Unicode.GetString(login, offset, length * 2);
        }

        /// <summary>An RPC call of sp_executesql: @stmt, @params, then each parameter.</summary>
        private static void ExecuteSql(SqliteConnection database, byte[] message, Response response)
        {
            var reader = new BinaryReader(new MemoryStream(message), Encoding.Unicode);
            reader.BaseStream.Position = AllHeadersLength(message);
            ushort nameLength = reader.ReadUInt16();
            string procedure = nameLength == 0xFFFF ? (reader.ReadUInt16() == 10 ? "sp_executesql" : "?") : new string(reader.ReadChars(nameLength));
            reader.ReadUInt16(); // option flags
            var parameters = new List<KeyValuePair<string, object>>();
            try
            {
                while (reader.BaseStream.Position < message.Length)
                {
                    string name = new string(reader.ReadChars(reader.ReadByte()));
                    reader.ReadByte(); // status flags
                    parameters.Add(new KeyValuePair<string, object>(name, ReadValue(reader)));
                }
                if (procedure != "sp_executesql" || parameters.Count < 1)
                {
                    throw new NotSupportedException($"Only sp_executesql is supported, not {procedure}");
                }
            }
            catch (NotSupportedException e)
            {
                response.Error(e.Message);
                return;
            }
            Execute(database, (string)parameters[0].Value, parameters.GetRange(Math.Min(2, parameters.Count), Math.Max(0, parameters.Count - 2)), response);
        }

        /// <summary>Reads a parameter's TYPE_INFO and value; dates become the text that the .sql files store.</summary>
        private static object ReadValue(BinaryReader reader)
        {
            byte type = reader.ReadByte();
            switch (type)
            {
                case 0xE7: // NVARCHAR
                case 0xEF: // NCHAR
                    ushort maxLength = reader.ReadUInt16();
                    reader.ReadBytes(5); // collation
                    if (maxLength != 0xFFFF)
                    {
                        ushort length = reader.ReadUInt16();
                        return length == 0xFFFF ? null : Encoding.Unicode.GetString(reader.ReadBytes(length));
                    }
                    if (reader.ReadUInt64() == ulong.MaxValue)
                    {
                        return null;
                    }
                    var text = new MemoryStream();
                    for (uint chunk = reader.ReadUInt32(); chunk > 0; chunk = reader.ReadUInt32())
                    {
                        text.Write(reader.ReadBytes((int)chunk));
                    }
                    return Encoding.Unicode.GetString(text.ToArray());
                case 0x26: // INTN
                case 0x68: // BITN
                case 0x6D: // FLTN
                case 0x6F: // DATETIMN
                    reader.ReadByte();
                    break;
                case 0x6A: // DECIMALN
                case 0x6C: // NUMERICN
                    reader.ReadBytes(2); // maximum length, precision
                    byte scale = reader.ReadByte();
                    byte size = reader.ReadByte();
                    if (size == 0)
                    {
                        return null;
                    }
                    bool positive = reader.ReadByte() == 1;
                    var magnitude = new byte[16];
                    reader.ReadBytes(size - 1).CopyTo(magnitude, 0);
                    var value = new decimal(BitConverter.ToInt32(magnitude, 0), BitConverter.ToInt32(magnitude, 4), BitConverter.ToInt32(magnitude, 8), !positive, scale);
                    return (double)value;
                default:
                    throw new NotSupportedException($"parameter type 0x{type:X2} is not supported");
            }
            byte valueLength = reader.ReadByte();
            if (valueLength == 0)
            {
                return null;
            }
            switch (type)
            {
                case 0x6D:
                    return valueLength == 4 ? reader.ReadSingle() : reader.ReadDouble();
                case 0x6F:
                    DateTime date = valueLength == 4
                        ? new DateTime(1900, 1, 1).AddDays(reader.ReadUInt16()).AddMinutes(reader.ReadUInt16())
                        : new DateTime(1900, 1, 1).AddDays(reader.ReadInt32()).AddMilliseconds(reader.ReadUInt32() * 10 / 3.0);
                    return date.ToString("yyyy-MM-dd HH:mm:ss");
                default:
                    return valueLength == 1 ? reader.ReadByte() : valueLength == 2 ? reader.ReadInt16() : valueLength == 4 ? reader.ReadInt32() : (object)reader.ReadInt64();
            }
        }

        /// <summary>Runs the SQL on SQLite: each result set, then the rows that the other statements changed.</summary>
        private static void Execute(SqliteConnection database, string sql, List<KeyValuePair<string, object>> parameters, Response response)
        {
            var results = new List<(string[] Names, List<object[]> Rows)>();
            int changed;
            try
            {
                using (SqliteCommand command = database.CreateCommand())
                {
                    command.CommandText = sql;
                    parameters.ForEach(parameter => command.Parameters.AddWithValue(parameter.Key, parameter.Value ?? DBNull.Value));
                    using (SqliteDataReader reader = command.ExecuteReader())
                    {
                        do
                        {
                            if (reader.FieldCount == 0)
                            {
                                continue;
                            }
                            var names = new string[reader.FieldCount];
                            for (int i = 0; i < names.Length; i++)
                            {
                                names[i] = reader.GetName(i);
                            }
                            var rows = new List<object[]>();
                            while (reader.Read())
                            {
                                var row = new object[names.Length];
                                reader.GetValues(row);
                                rows.Add(row);
                            }
                            results.Add((names, rows));
                        }
                        while (reader.NextResult());
                        changed = reader.RecordsAffected;
                    }
                }
            }
            catch (Exception e) when (e is SqliteException || e is InvalidOperationException)
            {
                response.Error(e.Message);
                return;
            }
            foreach (var result in results)
            {
                response.Rows(result.Names, result.Rows);
            }
            response.Done(changed >= 0 ? 0x0010 : 0x0000, 0, Math.Max(changed, 0));
        }
    }
}
