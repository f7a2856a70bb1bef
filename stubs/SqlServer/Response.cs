// Part of the SQL Server stand-in (see Server.cs): the TDS tokens of a tabular result.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace Stubs.SqlServer
{
    internal sealed class Response
    {
        private static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 }; // Latin1 general, case-insensitive
        private readonly MemoryStream _data = new MemoryStream();
        private readonly BinaryWriter _writer;

        internal Response()
        {
            _writer = new BinaryWriter(_data, Encoding.Unicode);
        }

        internal byte[] ToArray() => _data.ToArray();

        /// <summary>VERSION and ENCRYPTION = ENCRYPT_NOT_SUP: no TLS follows.</summary>
        internal void PreLogin()
        {
            _writer.Write(new byte[] { 0x00, 0, 11, 0, 6, 0x01, 0, 17, 0, 1, 0xFF });
            _writer.Write(new byte[] { 16, 0, 0, 0, 0, 0, 0x02 });
        }

        internal void Login(string database)
        {
            _writer.Write((byte)0xE3); // ENVCHANGE database
            _writer.Write((ushort)(3 + database.Length * 2));
            _writer.Write((byte)1);
            WriteBVarChar(database);
            _writer.Write((byte)0);
            _writer.Write((byte)0xE3); // ENVCHANGE collation
            _writer.Write((ushort)8);
            _writer.Write(new byte[] { 7, 5 });
            _writer.Write(Collation);
            _writer.Write((byte)0);
            const string program = "SQL Server stand-in";
            _writer.Write((byte)0xAD); // LOGINACK, TDS 7.4
            _writer.Write((ushort)(10 + program.Length * 2));
            _writer.Write(new byte[] { 1, 0x74, 0x00, 0x00, 0x04 });
            WriteBVarChar(program);
            _writer.Write(new byte[] { 16, 0, 0, 0 });
            Done(0, 0, 0);
        }

        internal void Done(int status, int command, long count)
        {
            _writer.Write((byte)0xFD);
            _writer.Write((ushort)status);
            _writer.Write((ushort)command);
            _writer.Write(count);
        }

        internal void Error(string message)
        {
            const string server = "stand-in";
            _writer.Write((byte)0xAA);
            _writer.Write((ushort)(4 + 1 + 1 + 2 + message.Length * 2 + 1 + server.Length * 2 + 1 + 4));
            _writer.Write(50000);
            _writer.Write((byte)1); // state
            _writer.Write((byte)16); // class: an error the client throws
            _writer.Write((ushort)message.Length);
            _writer.Write(Encoding.Unicode.GetBytes(message));
            WriteBVarChar(server);
            WriteBVarChar("");
            _writer.Write(1);
            Done(0x0002, 0, 0);
        }

        /// <summary>COLMETADATA, the ROWs and their DONE: BIGINT where every value is an integer, FLOAT where
        /// every value is a number, NVARCHAR(MAX) otherwise.</summary>
        internal void Rows(string[] names, List<object[]> rows)
        {
            var types = new byte[names.Length];
            for (int column = 0; column < names.Length; column++)
            {
                types[column] = 0x26;
                foreach (object[] row in rows)
                {
                    object value = row[column];
                    if (value is double && types[column] == 0x26)
                    {
                        types[column] = 0x6D;
                    }
                    else if (!(value is long || value is double || value is DBNull))
                    {
                        types[column] = 0xE7;
                    }
                }
                if (rows.TrueForAll(row => row[column] is DBNull))
                {
                    types[column] = 0xE7;
                }
            }
            _writer.Write((byte)0x81);
            _writer.Write((ushort)names.Length);
            for (int column = 0; column < names.Length; column++)
            {
                _writer.Write(0); // user type
                _writer.Write((ushort)0x0001); // nullable
                _writer.Write(types[column]);
                if (types[column] == 0xE7)
                {
                    _writer.Write((ushort)0xFFFF);
                    _writer.Write(Collation);
                }
                else
                {
                    _writer.Write((byte)8);
                }
                WriteBVarChar(names[column]);
            }
            foreach (object[] row in rows)
            {
                _writer.Write((byte)0xD1);
                for (int column = 0; column < names.Length; column++)
                {
                    WriteValue(types[column], row[column]);
                }
            }
            Done(0x0010 | 0x0001, 0xC1, rows.Count);
        }

        private void WriteValue(byte type, object value)
        {
            if (type == 0xE7)
            {
                if (value is DBNull)
                {
                    _writer.Write(ulong.MaxValue);
                    return;
                }
                byte[] text = Encoding.Unicode.GetBytes(Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture));
                _writer.Write((ulong)text.Length);
                if (text.Length > 0)
                {
                    _writer.Write(text.Length);
                    _writer.Write(text);
                }
                _writer.Write(0);
            }
            else if (value is DBNull)
            {
                _writer.Write((byte)0);
            }
            else
            {
                _writer.Write((byte)8);
                if (type == 0x26)
                {
                    _writer.Write((long)value);
                }
                else
                {
                    _writer.Write(Convert.ToDouble(value));
                }
            }
        }

        private void WriteBVarChar(string text)
        {
            _writer.Write((byte)text.Length);
            _writer.Write(Encoding.Unicode.GetBytes(text));
        }
    }
}
