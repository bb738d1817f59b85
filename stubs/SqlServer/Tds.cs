// STAND-IN: part of the SQL Server stand-in. One client's TDS conversation, written from the
// public protocol description (MS-TDS): PRELOGIN (answered "encryption not supported"), LOGIN7
// (answered with the database, collation and packet size changes, LOGINACK and DONE), RPC
// requests for stored procedures (answered with result sets, RETURNSTATUS, output parameters and
// DONEPROC) and ATTENTION. Only the data types the programs' parameters and readers use.

using System;
using System.Collections.Generic;
using System.IO;
using System.Numerics;
using System.Text;

namespace SqlServerStandIn
{
    /// <summary>A column type of a result set.</summary>
    enum ColType { Text, Int, Bit, Guid, DateTime, Decimal }

    sealed class ResultSet
    {
        public readonly string[] Names;
        public readonly ColType[] Types;
        public readonly List<object[]> Rows = new List<object[]>();

        public ResultSet(params object[] namesAndTypes)
        {
            Names = new string[namesAndTypes.Length / 2];
            Types = new ColType[Names.Length];
            for (int i = 0; i < Names.Length; i++)
            {
                Names[i] = (string)namesAndTypes[2 * i];
                Types[i] = (ColType)namesAndTypes[2 * i + 1];
            }
        }

        public ResultSet Add(params object[] values)
        {
            Rows.Add(values);
            return this;
        }
    }

    /// <summary>A parameter of an RPC request: its value and, for an output parameter, its type.</summary>
    sealed class Param
    {
        public string Name;
        public bool IsOutput;
        public byte[] TypeInfo;
        public object Value;
    }

    /// <summary>A procedure's error, sent to the client as an ERROR token.</summary>
    sealed class SqlError : Exception
    {
        public readonly int Number;
        public SqlError(int number, string message) : base(message) { Number = number; }
    }

    sealed class TdsConnection
    {
        const byte PreLogin = 0x12, Login7 = 0x10, Rpc = 0x03, Attention = 0x06, Reply = 0x04;
        const int PacketSize = 4096;
        // SQL_Latin1_General_CP1_CI_AS: LCID 0x0409 with its comparison flags, sort ID 52 (code page 1252).
        static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };
        static readonly Encoding Ansi = Encoding.GetEncoding(1252);

        readonly Stream mStream;
        readonly Procedures mProcedures;
        string mDatabase = "master";

        public TdsConnection(Stream stream, Procedures procedures)
        {
            mStream = stream;
            mProcedures = procedures;
        }

        public void Run()
        {
            byte type;
            byte[] data;
            while ((data = ReadMessage(out type)) != null)
            {
                var w = new TokenWriter();
                switch (type)
                {
                    case PreLogin: WritePreLoginReply(w); break;
                    case Login7: WriteLoginReply(w, data); break;
                    case Rpc: WriteRpcReply(w, data); break;
                    case Attention: w.Done(0xFD, 0x20, 0, 0); break;
                    default:
                        // A SQL batch or any request type other than those above gets error 50000
                        // here, while SQL Server runs a batch's statements and answers the other
                        // request types.
                        w.Error(50000, string.Format("The stand-in answers stored procedure calls only (request type {0}).", type), "");
                        w.Done(0xFD, 0x02, 0, 0);
                        break;
                }
                Send(w.ToArray());
            }
        }

        byte[] ReadMessage(out byte type)
        {
            type = 0;
            var message = new MemoryStream();
            var header = new byte[8];
            while (true)
            {
                if (!ReadFully(header, 8)) return null;
                type = header[0];
                int length = (header[2] << 8) | header[3];
                var body = new byte[length - 8];
                if (!ReadFully(body, body.Length)) return null;
                message.Write(body, 0, body.Length);
                if ((header[1] & 0x01) != 0) return message.ToArray();
            }
        }

        bool ReadFully(byte[] buffer, int count)
        {
            int done = 0;
            while (done < count)
            {
                int n = mStream.Read(buffer, done, count - done);
                if (n <= 0) return false;
                done += n;
            }
            return true;
        }

        void Send(byte[] data)
        {
            int offset = 0;
            byte packetId = 1;
            do
            {
                // Replies are always split at 4096 bytes per packet, even though the login reply
                // confirms the packet size the client asked for; SQL Server sends packets of the
                // negotiated size.
                int chunk = Math.Min(PacketSize - 8, data.Length - offset);
                bool last = offset + chunk == data.Length;
                int length = chunk + 8;
                var packet = new byte[length];
                packet[0] = Reply;
                packet[1] = (byte)(last ? 0x01 : 0x00);
                packet[2] = (byte)(length >> 8);
                packet[3] = (byte)length;
                // Header bytes 4 and 5 (SPID) stay zero here, while SQL Server fills them with the
                // session's process ID.
                packet[6] = packetId++;
                Buffer.BlockCopy(data, offset, packet, 8, chunk);
                mStream.Write(packet, 0, length);
                offset += chunk;
            } while (offset < data.Length);
            mStream.Flush();
        }

        static void WritePreLoginReply(TokenWriter w)
        {
            // Option list (token, offset, length), then the data: version 15.0.2000, encryption
            // not supported (2), instance OK (0), no thread ID, no MARS (0).
            byte[][] options = { new byte[] { 15, 0, 0x07, 0xD0, 0, 0 }, new byte[] { 2 }, new byte[] { 0 }, new byte[0], new byte[] { 0 } };
            int offset = options.Length * 5 + 1;
            for (int i = 0; i < options.Length; i++)
            {
                w.U8((byte)i);
                w.U8((byte)(offset >> 8)); w.U8((byte)offset);
                w.U8((byte)(options[i].Length >> 8)); w.U8((byte)options[i].Length);
                offset += options[i].Length;
            }
            w.U8(0xFF);
            foreach (byte[] option in options) w.Bytes(option);
        }

        void WriteLoginReply(TokenWriter w, byte[] login)
        {
            // The database name's offset and length (in characters) stand at bytes 68 and 70; the
            // requested packet size at byte 8.
            int offset = BitConverter.ToUInt16(login, 68), chars = BitConverter.ToUInt16(login, 70);
            // Any database name is taken as it stands; SQL Server fails the login when the
            // database does not exist or cannot be opened by the login.
            if (chars > 0) mDatabase = Encoding.Unicode.GetString(login, offset, chars * 2);
            string packetSize = BitConverter.ToInt32(login, 8).ToString();
            w.EnvChange(1, Utf16BVarchar(mDatabase), Utf16BVarchar("master"));
            w.EnvChange(7, BVarbyte(Collation), BVarbyte(new byte[0]));
            w.EnvChange(4, Utf16BVarchar(packetSize), Utf16BVarchar("4096"));
            var ack = new TokenWriter();
            ack.U8(1);
            ack.Bytes(new byte[] { 0x74, 0x00, 0x00, 0x04 });
            ack.BVarchar("SQL Server stand-in");
            ack.Bytes(new byte[] { 15, 0, 0x07, 0xD0 });
            byte[] body = ack.ToArray();
            w.U8(0xAD);
            w.U16((ushort)body.Length);
            w.Bytes(body);
            w.Done(0xFD, 0, 0, 0);
        }

        static byte[] Utf16BVarchar(string text)
        {
            var w = new TokenWriter();
            w.BVarchar(text);
            return w.ToArray();
        }

        static byte[] BVarbyte(byte[] bytes)
        {
            var result = new byte[bytes.Length + 1];
            result[0] = (byte)bytes.Length;
            Buffer.BlockCopy(bytes, 0, result, 1, bytes.Length);
            return result;
        }

        void WriteRpcReply(TokenWriter w, byte[] data)
        {
            string name = "";
            try
            {
                var r = new TdsReader(data);
                r.Pos = (int)r.U32();                // ALL_HEADERS: its total length comes first
                ushort nameLength = r.U16();
                name = nameLength == 0xFFFF ? "#" + r.U16() : r.Utf16(nameLength * 2);
                r.U16();                             // option flags
                var parameters = new List<Param>();
                while (r.Pos < data.Length && data[r.Pos] != 0xFF && data[r.Pos] != 0x80)
                {
                    var p = new Param { Name = r.Utf16(r.U8() * 2) };
                    p.IsOutput = (r.U8() & 0x01) != 0;
                    int typeStart = r.Pos;
                    r.SkipTypeInfo(r.U8());
                    p.TypeInfo = new byte[r.Pos - typeStart];
                    Buffer.BlockCopy(data, typeStart, p.TypeInfo, 0, p.TypeInfo.Length);
                    p.Value = r.Value(p.TypeInfo);
                    parameters.Add(p);
                }
                var call = new Call(parameters, mDatabase);
                var reply = new TokenWriter();
                foreach (ResultSet set in mProcedures.Run(name, call)) reply.ResultSet(set);
                reply.U8(0x79);
                // RETURNSTATUS is always 0 here, whereas SQL Server sends the value the
                // procedure's RETURN statement gave.
                reply.U32(0);                        // RETURNSTATUS 0
                for (int i = 0; i < parameters.Count; i++)
                {
                    object value;
                    if (parameters[i].IsOutput) reply.ReturnValue(i, parameters[i], call.Outputs.TryGetValue(parameters[i].Name, out value) ? value : parameters[i].Value);
                }
                reply.Done(0xFE, 0, 0xE0, 0);
                w.Bytes(reply.ToArray());
            }
            catch (Exception ex)
            {
                var error = ex as SqlError;
                w.Error(error != null ? error.Number : 50000, ex.Message, name);
                w.Done(0xFE, 0x02, 0xE0, 0);
                if (error == null) Console.Error.WriteLine("{0}: {1}", name, ex);
            }
        }

        /// <summary>Reads the parts of a request.</summary>
        sealed class TdsReader
        {
            readonly byte[] mData;
            public int Pos;

            public TdsReader(byte[] data) { mData = data; }

            public byte U8() { return mData[Pos++]; }
            public ushort U16() { Pos += 2; return BitConverter.ToUInt16(mData, Pos - 2); }
            public uint U32() { Pos += 4; return BitConverter.ToUInt32(mData, Pos - 4); }
            public ulong U64() { Pos += 8; return BitConverter.ToUInt64(mData, Pos - 8); }

            public byte[] Take(int count)
            {
                var result = new byte[count];
                Buffer.BlockCopy(mData, Pos, result, 0, count);
                Pos += count;
                return result;
            }

            public string Utf16(int bytes) { return Encoding.Unicode.GetString(Take(bytes)); }

            public void SkipTypeInfo(byte type)
            {
                switch (type)
                {
                    case 0x26: case 0x68: case 0x6F: case 0x24: U8(); break;       // INTN BITN DATETIMN GUID: length
                    case 0x28: break;                                              // DATEN
                    case 0xA7: case 0xE7: Pos += 7; break;                         // VARCHAR NVARCHAR: max length, collation
                    case 0xF1:                                                     // XML: schema present, then its three names
                        if (U8() != 0) { Pos += U8() * 2; Pos += U8() * 2; Pos += U16() * 2; }
                        break;
                    // SQL Server accepts parameters of every TDS data type; this stub fails the
                    // call with error 8016 for any type not listed above.
                    default: throw new SqlError(8016, string.Format("The stand-in does not read parameters of TDS type 0x{0:X2}.", type));
                }
            }

            public object Value(byte[] typeInfo)
            {
                byte type = typeInfo[0];
                if (type == 0xA7 || type == 0xE7 || type == 0xF1)
                {
                    bool isMax = type == 0xF1 || BitConverter.ToUInt16(typeInfo, 1) == 0xFFFF;
                    byte[] bytes = isMax ? Plp() : Short();
                    if (bytes == null) return null;
                    string text = (type == 0xA7 ? Ansi : Encoding.Unicode).GetString(bytes);
                    return text.Length > 0 && text[0] == '\uFEFF' ? text.Substring(1) : text;
                }
                int length = U8();
                if (length == 0) return null;
                switch (type)
                {
                    case 0x26: return (int)U32();
                    case 0x68: return U8() != 0;
                    case 0x24: return new Guid(Take(16));
                    case 0x28:
                        byte[] d = Take(3);
                        return new DateTime(1, 1, 1).AddDays(d[0] | d[1] << 8 | d[2] << 16);
                    default:                                                       // DATETIMN: days since 1900, 1/300 s
                        int days = (int)U32();
                        return new DateTime(1900, 1, 1).AddDays(days).AddMilliseconds(Math.Round(U32() * 10 / 3.0));
                }
            }

            byte[] Short()
            {
                ushort length = U16();
                return length == 0xFFFF ? null : Take(length);
            }

            byte[] Plp()
            {
                if (U64() == ulong.MaxValue) return null;
                var result = new MemoryStream();
                uint chunk;
                while ((chunk = U32()) != 0) result.Write(Take((int)chunk), 0, (int)chunk);
                return result.ToArray();
            }
        }

        /// <summary>Builds a reply's tokens.</summary>
        sealed class TokenWriter
        {
            const int DecimalScale = 7;
            readonly MemoryStream mData = new MemoryStream();

            public byte[] ToArray() { return mData.ToArray(); }
            public void U8(byte value) { mData.WriteByte(value); }
            public void U16(ushort value) { Bytes(BitConverter.GetBytes(value)); }
            public void U32(uint value) { Bytes(BitConverter.GetBytes(value)); }
            public void U64(ulong value) { Bytes(BitConverter.GetBytes(value)); }
            public void Bytes(byte[] bytes) { mData.Write(bytes, 0, bytes.Length); }

            public void BVarchar(string text)
            {
                U8((byte)text.Length);
                Bytes(Encoding.Unicode.GetBytes(text));
            }

            public void EnvChange(byte type, byte[] newValue, byte[] oldValue)
            {
                U8(0xE3);
                U16((ushort)(1 + newValue.Length + oldValue.Length));
                U8(type);
                Bytes(newValue);
                Bytes(oldValue);
            }

            public void Done(byte token, ushort status, ushort command, ulong rowCount)
            {
                U8(token);
                U16(status);
                U16(command);
                U64(rowCount);
            }

            public void Error(int number, string message, string procedure)
            {
                var body = new TokenWriter();
                body.U32((uint)number);
                body.U8(1);                                  // state
                // State, class and line number are fixed here, and the server name is fixed at
                // 372; SQL Server reports the raising statement's own severity, state and line,
                // and its own server name.
                body.U8(16);                                 // class: an error the caller can correct
                body.U16((ushort)message.Length);
                body.Bytes(Encoding.Unicode.GetBytes(message));
                body.BVarchar("SqlServerStandIn");
                body.BVarchar(procedure);
                body.U32(1);                                 // line number
                byte[] bytes = body.ToArray();
                U8(0xAA);
                U16((ushort)bytes.Length);
                Bytes(bytes);
            }

            public void ResultSet(ResultSet set)
            {
                U8(0x81);                                    // COLMETADATA
                U16((ushort)set.Names.Length);
                for (int i = 0; i < set.Names.Length; i++)
                {
                    U32(0);                                  // user type
                    U16(0x0001);                             // nullable
                    switch (set.Types[i])
                    {
                        case ColType.Text: U8(0xE7); U16(0xFFFF); Bytes(Collation); break;   // nvarchar(max)
                        case ColType.Int: U8(0x26); U8(4); break;
                        case ColType.Bit: U8(0x68); U8(1); break;
                        case ColType.Guid: U8(0x24); U8(16); break;
                        case ColType.DateTime: U8(0x6F); U8(8); break;
                        case ColType.Decimal: U8(0x6A); U8(17); U8(38); U8(DecimalScale); break;
                    }
                    BVarchar(set.Names[i]);
                }
                foreach (object[] row in set.Rows)
                {
                    U8(0xD1);                                // ROW
                    for (int i = 0; i < set.Types.Length; i++) Value(set.Types[i], row[i]);
                }
                Done(0xFF, 0x11, 0xC1, (ulong)set.Rows.Count);  // DONEINPROC: more, count; SELECT
            }

            void Value(ColType type, object value)
            {
                if (value == null)
                {
                    if (type == ColType.Text) U64(ulong.MaxValue); else U8(0);
                    return;
                }
                switch (type)
                {
                    case ColType.Text:
                        byte[] text = Encoding.Unicode.GetBytes(Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture));
                        U64((ulong)text.Length);
                        if (text.Length > 0) { U32((uint)text.Length); Bytes(text); }
                        U32(0);
                        break;
                    case ColType.Int: U8(4); U32((uint)Convert.ToInt32(value)); break;
                    case ColType.Bit: U8(1); U8((byte)((bool)value ? 1 : 0)); break;
                    case ColType.Guid: U8(16); Bytes(((Guid)value).ToByteArray()); break;
                    case ColType.DateTime: U8(8); DateTime8((DateTime)value); break;
                    case ColType.Decimal:
                        decimal d = Math.Round((decimal)value, DecimalScale);
                        var magnitude = BigInteger.Abs(new BigInteger(d * 10000000m));
                        var bytes = new byte[16];
                        byte[] m = magnitude.ToByteArray();
                        Buffer.BlockCopy(m, 0, bytes, 0, Math.Min(m.Length, 16));
                        U8(17);
                        U8((byte)(d < 0 ? 0 : 1));
                        Bytes(bytes);
                        break;
                }
            }

            void DateTime8(DateTime value)
            {
                var start = new DateTime(1900, 1, 1);
                int days = (value.Date - start).Days;
                long ticks = (long)Math.Round(value.TimeOfDay.TotalMilliseconds * 0.3);
                if (ticks >= 300L * 86400) { days++; ticks = 0; }
                U32((uint)days);
                U32((uint)ticks);
            }

            /// <summary>RETURNVALUE of an output parameter, in the type the client sent it with.</summary>
            public void ReturnValue(int ordinal, Param p, object value)
            {
                U8(0xAC);
                U16((ushort)ordinal);
                BVarchar(p.Name);
                U8(0x01);                                    // output parameter
                U32(0);
                U16(0x0001);
                Bytes(p.TypeInfo);
                if (p.TypeInfo[0] != 0x6F)
                    throw new SqlError(8016, string.Format("The stand-in returns output parameters of TDS type DATETIMN only, not 0x{0:X2}.", p.TypeInfo[0]));
                if (value == null) U8(0);
                else { U8(8); DateTime8((DateTime)value); }
            }
        }
    }
}
