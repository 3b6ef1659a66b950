// Stand-in for the OmniData data service (which can't be had here): its message format, as the
// data library (025 CBinaryData) writes and reads it. A message is its byte count (Int32, itself
// included), its type (Byte), its field count (UInt16), then per field its number (Byte), its
// kind (Byte) and its value; texts are UTF-8 with an Int32 byte count, arrays an Int32 count then
// the elements, dates their Int64 ticks.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace OmniDataServer
{
    public sealed class Message
    {
        private enum Kind : byte { Byte = 1, Short, Int, Single, Date, String, ByteArray, StringArray, DateArray, SingleArray, ShortArray }

        public byte Type;
        public readonly SortedDictionary<byte, object> Fields = new SortedDictionary<byte, object>();

        public Message(byte nType) { Type = nType; }

        public Message Set(byte nField, object oValue) { Fields[nField] = oValue; return this; }

        public object Get(byte nField) => Fields.TryGetValue(nField, out object o) ? o : null;
        public string GetString(byte nField) => Get(nField) as string ?? "";
        public DateTime GetDate(byte nField) => Get(nField) is DateTime d ? d : DateTime.MinValue;
        public int GetInt(byte nField) => Get(nField) is int n ? n : 0;
        public byte GetByte(byte nField) => Get(nField) is byte b ? b : (byte)0;

        public byte[] ToBytes()
        {
            var oStream = new MemoryStream();
            var w = new BinaryWriter(oStream);
            w.Write(0);
            w.Write(Type);
            w.Write((ushort)Fields.Count);
            foreach (var f in Fields)
            {
                w.Write(f.Key);
                switch (f.Value)
                {
                    case byte b: w.Write((byte)Kind.Byte); w.Write(b); break;
                    case short s: w.Write((byte)Kind.Short); w.Write(s); break;
                    case int i: w.Write((byte)Kind.Int); w.Write(i); break;
                    case float x: w.Write((byte)Kind.Single); w.Write(x); break;
                    case DateTime d: w.Write((byte)Kind.Date); w.Write(d.Ticks); break;
                    case string t: w.Write((byte)Kind.String); WriteText(w, t); break;
                    case byte[] ab: w.Write((byte)Kind.ByteArray); w.Write(ab.Length); w.Write(ab); break;
                    case string[] at: w.Write((byte)Kind.StringArray); w.Write(at.Length); foreach (var t in at) WriteText(w, t); break;
                    case DateTime[] ad: w.Write((byte)Kind.DateArray); w.Write(ad.Length); foreach (var d in ad) w.Write(d.Ticks); break;
                    case float[] af: w.Write((byte)Kind.SingleArray); w.Write(af.Length); foreach (var x in af) w.Write(x); break;
                    case short[] an: w.Write((byte)Kind.ShortArray); w.Write(an.Length); foreach (var s in an) w.Write(s); break;
                    default: throw new ArgumentException("Unsupported field value " + f.Value);
                }
            }
            w.Flush();
            byte[] abData = oStream.ToArray();
            BitConverter.GetBytes(abData.Length).CopyTo(abData, 0);
            return abData;
        }

        private static void WriteText(BinaryWriter w, string s)
        {
            byte[] ab = Encoding.UTF8.GetBytes(s ?? "");
            w.Write(ab.Length);
            w.Write(ab);
        }

        /// <summary>The next message of the stream; null when the client closed it.</summary>
        public static Message Read(Stream oStream)
        {
            byte[] abLength = ReadExactly(oStream, 4);
            if (abLength == null) return null;
            int nLength = BitConverter.ToInt32(abLength, 0);
            byte[] abBody = ReadExactly(oStream, nLength - 4);
            if (abBody == null) return null;
            var r = new BinaryReader(new MemoryStream(abBody));
            var m = new Message(r.ReadByte());
            int nFields = r.ReadUInt16();
            for (int i = 0; i < nFields; i++)
            {
                byte nField = r.ReadByte();
                switch ((Kind)r.ReadByte())
                {
                    case Kind.Byte: m.Fields[nField] = r.ReadByte(); break;
                    case Kind.Short: m.Fields[nField] = r.ReadInt16(); break;
                    case Kind.Int: m.Fields[nField] = r.ReadInt32(); break;
                    case Kind.Single: m.Fields[nField] = r.ReadSingle(); break;
                    case Kind.Date: m.Fields[nField] = new DateTime(r.ReadInt64()); break;
                    case Kind.String: m.Fields[nField] = ReadText(r); break;
                    case Kind.ByteArray: m.Fields[nField] = r.ReadBytes(r.ReadInt32()); break;
                    case Kind.StringArray: { var a = new string[r.ReadInt32()]; for (int j = 0; j < a.Length; j++) a[j] = ReadText(r); m.Fields[nField] = a; break; }
                    case Kind.DateArray: { var a = new DateTime[r.ReadInt32()]; for (int j = 0; j < a.Length; j++) a[j] = new DateTime(r.ReadInt64()); m.Fields[nField] = a; break; }
                    case Kind.SingleArray: { var a = new float[r.ReadInt32()]; for (int j = 0; j < a.Length; j++) a[j] = r.ReadSingle(); m.Fields[nField] = a; break; }
                    case Kind.ShortArray: { var a = new short[r.ReadInt32()]; for (int j = 0; j < a.Length; j++) a[j] = r.ReadInt16(); m.Fields[nField] = a; break; }
                    default: throw new InvalidDataException("Unknown field kind");
                }
            }
            return m;
        }

        private static string ReadText(BinaryReader r) => Encoding.UTF8.GetString(r.ReadBytes(r.ReadInt32()));

        private static byte[] ReadExactly(Stream s, int n)
        {
            var ab = new byte[n];
            int nRead = 0;
            while (nRead < n)
            {
                int k = s.Read(ab, nRead, n - nRead);
                if (k == 0) return null;
                nRead += k;
            }
            return ab;
        }
    }
}
