// Part of the SQL Server stand-in (see TdsServer.cs): reading request values and writing the
// response token stream of TDS 7.4, and turning SQLite result sets into TDS result sets.
using System;
using System.Collections.Generic;
using System.IO;
using System.Numerics;
using System.Text;
using Microsoft.Data.Sqlite;

namespace SqlServerStandIn
{
    internal sealed class TokenReader
    {
        private readonly byte[] data;
        public int Position;

        public TokenReader(byte[] data, int position) { this.data = data; Position = position; }

        public byte Byte() { return data[Position++]; }
        public ushort UShort() { Position += 2; return BitConverter.ToUInt16(data, Position - 2); }
        public byte[] Bytes(int n) { var b = new byte[n]; Buffer.BlockCopy(data, Position, b, 0, n); Position += n; return b; }
        public string BVarChar() { return Encoding.Unicode.GetString(Bytes(Byte() * 2)); }
        public string UsVarChar() { return Encoding.Unicode.GetString(Bytes(UShort() * 2)); }

        /// <summary>Reads a parameter's TYPE_INFO and value; null stands for SQL NULL.</summary>
        public object TypedValue()
        {
            byte type = Byte();
            switch (type)
            {
                case 0xE7: // NVARCHAR
                case 0xA7: // VARCHAR
                case 0xEF: // NCHAR
                case 0xAF: // CHAR
                {
                    ushort max = UShort();
                    Bytes(5); // collation
                    bool unicode = type == 0xE7 || type == 0xEF;
                    byte[] raw = max == 0xFFFF ? Plp() : ShortLengthBytes();
                    if (raw == null) return null;
                    return unicode ? Encoding.Unicode.GetString(raw) : Session.Varchar.GetString(raw);
                }
                case 0xA5: // VARBINARY
                    UShort();
                    return ShortLengthBytes();
                case 0x26: // INTN
                {
                    Byte();
                    int n = Byte();
                    switch (n)
                    {
                        case 0: return null;
                        case 1: return (int)Byte();
                        case 2: return (int)BitConverter.ToInt16(Bytes(2), 0);
                        case 4: return BitConverter.ToInt32(Bytes(4), 0);
                        default: return BitConverter.ToInt64(Bytes(8), 0);
                    }
                }
                case 0x68: // BITN
                    Byte();
                    return Byte() == 0 ? null : (object)(Byte() != 0);
                case 0x6D: // FLTN
                {
                    Byte();
                    int n = Byte();
                    if (n == 0) return null;
                    return n == 4 ? BitConverter.ToSingle(Bytes(4), 0) : BitConverter.ToDouble(Bytes(8), 0);
                }
                case 0x6F: // DATETIMN
                {
                    Byte();
                    int n = Byte();
                    if (n == 0) return null;
                    if (n == 4)
                        return new DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(Bytes(2), 0)).AddMinutes(BitConverter.ToUInt16(Bytes(2), 0));
                    int days = BitConverter.ToInt32(Bytes(4), 0);
                    uint ticks = BitConverter.ToUInt32(Bytes(4), 0);
                    return new DateTime(1900, 1, 1).AddDays(days).AddTicks((long)Math.Round(ticks * (TimeSpan.TicksPerSecond / 300.0)));
                }
                case 0x6A: // DECIMALN
                case 0x6C: // NUMERICN
                {
                    Byte();
                    Byte(); // precision
                    byte scale = Byte();
                    int n = Byte();
                    if (n == 0) return null;
                    bool positive = Byte() == 1;
                    var magnitude = new BigInteger(Concat(Bytes(n - 1), new byte[] { 0 }));
                    var value = (decimal)magnitude / (decimal)BigInteger.Pow(10, scale);
                    return positive ? value : -value;
                }
                default:
                    throw new ServerError(8016, "The stand-in does not take parameters of TDS type 0x" + type.ToString("X2") + ".");
            }
        }

        private byte[] ShortLengthBytes()
        {
            ushort n = UShort();
            return n == 0xFFFF ? null : Bytes(n);
        }

        private byte[] Plp()
        {
            ulong total = BitConverter.ToUInt64(Bytes(8), 0);
            if (total == ulong.MaxValue) return null;
            var o = new MemoryStream();
            int chunk;
            while ((chunk = BitConverter.ToInt32(Bytes(4), 0)) != 0) o.Write(Bytes(chunk), 0, chunk);
            return o.ToArray();
        }

        private static byte[] Concat(byte[] a, byte[] b)
        {
            var r = new byte[a.Length + b.Length];
            Buffer.BlockCopy(a, 0, r, 0, a.Length);
            Buffer.BlockCopy(b, 0, r, a.Length, b.Length);
            return r;
        }
    }

    internal sealed class TokenWriter
    {
        private readonly MemoryStream o = new MemoryStream();

        public int Length { get { return (int)o.Length; } }
        public byte[] ToArray() { return o.ToArray(); }

        public void Byte(byte b) { o.WriteByte(b); }
        public void Bytes(byte[] b) { o.Write(b, 0, b.Length); }
        public void UShort(int v) { Bytes(BitConverter.GetBytes((ushort)v)); }
        public void Int(int v) { Bytes(BitConverter.GetBytes(v)); }
        public void Long(long v) { Bytes(BitConverter.GetBytes(v)); }
        public void BVarChar(string s) { Byte((byte)s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }
        public void UsVarChar(string s) { UShort(s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }

        public void Done(ushort status, long rows, byte token = 0xFD)
        {
            Byte(token); UShort(status); UShort(0); Long(rows);
        }

        public void EnvChange(byte type, string newValue, string oldValue)
        {
            var e = new TokenWriter();
            e.Byte(type); e.BVarChar(newValue); e.BVarChar(oldValue);
            Byte(0xE3); UShort(e.Length); Bytes(e.ToArray());
        }

        public void EnvChangeBytes(byte type, byte[] newValue, byte[] oldValue)
        {
            Byte(0xE3); UShort(3 + newValue.Length + oldValue.Length);
            Byte(type); Byte((byte)newValue.Length); Bytes(newValue); Byte((byte)oldValue.Length); Bytes(oldValue);
        }

        /// <summary>An ERROR token (class 16) for the exception.</summary>
        public void Error(Exception ex)
        {
            int number = 50000;
            var serverError = ex as ServerError;
            var sqlite = ex as SqliteException;
            if (serverError != null) number = serverError.Number;
            else if (sqlite != null && sqlite.SqliteErrorCode == 19) number = 2627; // constraint
            else if (sqlite != null && ex.Message.Contains("no such table")) number = 208;
            var e = new TokenWriter();
            e.Int(number); e.Byte(1); e.Byte(16); e.UsVarChar(ex.Message); e.BVarChar("stand-in"); e.BVarChar(""); e.Int(1);
            Byte(0xAA); UShort(e.Length); Bytes(e.ToArray());
        }
    }

    /// <summary>Writes a SQLite result set as COLMETADATA and ROW tokens; the column types come from the declared types.</summary>
    internal static class ResultSet
    {
        enum Kind { Bit, Int, BigInt, DateTime, Decimal, Float, NVarChar }

        public static long Write(SqliteDataReader reader, TokenWriter reply)
        {
            int count = reader.FieldCount;
            var rows = new List<object[]>();
            var declared = new string[count];
            while (reader.Read())
            {
                var row = new object[count];
                for (int i = 0; i < count; i++)
                {
                    if (declared[i] == null) declared[i] = TypeName(reader, i);
                    row[i] = reader.IsDBNull(i) ? null : Read(reader, i, KindOf(declared[i]));
                }
                rows.Add(row);
            }
            var kinds = new Kind[count];
            int[] scales = new int[count];
            bool[] plp = new bool[count];
            for (int i = 0; i < count; i++)
            {
                kinds[i] = KindOf(declared[i] ?? TypeName(reader, i));
                foreach (var row in rows)
                {
                    if (row[i] == null) continue;
                    if (kinds[i] == Kind.Int && (long)row[i] != (int)(long)row[i]) kinds[i] = Kind.BigInt;
                    if (kinds[i] == Kind.Decimal) scales[i] = Math.Max(scales[i], (decimal.GetBits((decimal)row[i])[3] >> 16) & 0xFF);
                    if (kinds[i] == Kind.NVarChar && ((string)row[i]).Length > 4000) plp[i] = true;
                }
            }

            reply.Byte(0x81); reply.UShort(count);
            for (int i = 0; i < count; i++)
            {
                reply.Int(0); reply.UShort(0x0001 | 0x0008); // user type; nullable, updatable
                switch (kinds[i])
                {
                    case Kind.Bit: reply.Byte(0x68); reply.Byte(1); break;
                    case Kind.Int: reply.Byte(0x26); reply.Byte(4); break;
                    case Kind.BigInt: reply.Byte(0x26); reply.Byte(8); break;
                    case Kind.DateTime: reply.Byte(0x6F); reply.Byte(8); break;
                    case Kind.Decimal: reply.Byte(0x6A); reply.Byte(17); reply.Byte(38); reply.Byte((byte)scales[i]); break;
                    case Kind.Float: reply.Byte(0x6D); reply.Byte(8); break;
                    default: reply.Byte(0xE7); reply.UShort(plp[i] ? 0xFFFF : 8000); reply.Bytes(Session.Collation); break;
                }
                reply.BVarChar(reader.GetName(i));
            }
            foreach (var row in rows)
            {
                reply.Byte(0xD1);
                for (int i = 0; i < count; i++) WriteValue(reply, kinds[i], scales[i], plp[i], row[i]);
            }
            return rows.Count;
        }

        private static string TypeName(SqliteDataReader reader, int i)
        {
            try { return reader.GetDataTypeName(i).ToUpperInvariant(); }
            catch (Exception) { return "TEXT"; }
        }

        private static Kind KindOf(string name)
        {
            switch (name)
            {
                case "BIT": return Kind.Bit;
                case "INT": case "INTEGER": case "SMALLINT": case "TINYINT": return Kind.Int;
                case "BIGINT": return Kind.BigInt;
                case "DATETIME": case "DATE": case "SMALLDATETIME": case "DATETIME2": return Kind.DateTime;
                case "DECIMAL": case "NUMERIC": case "MONEY": return Kind.Decimal;
                case "REAL": case "FLOAT": case "DOUBLE": return Kind.Float;
                default: return Kind.NVarChar;
            }
        }

        private static object Read(SqliteDataReader reader, int i, Kind kind)
        {
            switch (kind)
            {
                case Kind.Bit: return reader.GetValue(i) is string ? bool.Parse(reader.GetString(i)) : reader.GetInt64(i) != 0;
                case Kind.Int: case Kind.BigInt: return reader.GetInt64(i);
                case Kind.DateTime: return reader.GetDateTime(i);
                case Kind.Decimal: return reader.GetDecimal(i);
                case Kind.Float: return reader.GetDouble(i);
                default: return reader.GetString(i);
            }
        }

        private static void WriteValue(TokenWriter w, Kind kind, int scale, bool plp, object value)
        {
            if (value == null)
            {
                if (kind != Kind.NVarChar) w.Byte(0);
                else if (plp) w.Long(-1);
                else w.UShort(0xFFFF);
                return;
            }
            switch (kind)
            {
                case Kind.Bit: w.Byte(1); w.Byte((byte)((bool)value ? 1 : 0)); break;
                case Kind.Int: w.Byte(4); w.Int((int)(long)value); break;
                case Kind.BigInt: w.Byte(8); w.Long((long)value); break;
                case Kind.DateTime:
                {
                    var d = (DateTime)value;
                    var since = d - new DateTime(1900, 1, 1);
                    w.Byte(8); w.Int(since.Days);
                    w.Bytes(BitConverter.GetBytes((uint)Math.Round((since.Ticks % TimeSpan.TicksPerDay) * 300.0 / TimeSpan.TicksPerSecond)));
                    break;
                }
                case Kind.Decimal:
                {
                    var d = (decimal)value;
                    var magnitude = new BigInteger(Math.Abs(d) * (decimal)Math.Pow(10, scale));
                    var bytes = new byte[16];
                    var m = magnitude.ToByteArray();
                    Buffer.BlockCopy(m, 0, bytes, 0, Math.Min(16, m.Length));
                    w.Byte(17); w.Byte((byte)(d < 0 ? 0 : 1)); w.Bytes(bytes);
                    break;
                }
                case Kind.Float: w.Byte(8); w.Bytes(BitConverter.GetBytes((double)value)); break;
                default:
                {
                    var bytes = Encoding.Unicode.GetBytes((string)value);
                    if (plp)
                    {
                        w.Long(bytes.Length);
                        if (bytes.Length > 0) { w.Int(bytes.Length); w.Bytes(bytes); }
                        w.Int(0);
                    }
                    else { w.UShort(bytes.Length); w.Bytes(bytes); }
                    break;
                }
            }
        }
    }
}
