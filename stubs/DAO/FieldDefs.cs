// Stand-in for Microsoft DAO (Jet), which can't be had here: new tables built field by field
// (TableDef.CreateField, Fields.Append, TableDefs.Append) and long binary fields read and written
// in chunks (FieldSize, GetChunk, AppendChunk).
using System;
using System.Collections.Generic;
using System.Globalization;

namespace DAO
{
    public enum DataTypeEnum
    {
        dbBoolean = 1,
        dbInteger = 3,
        dbLong = 4,
        dbSingle = 6,
        dbDouble = 7,
        dbDate = 8,
        dbText = 10,
        dbLongBinary = 11,
        dbMemo = 12
    }

    public partial class TableDef
    {
        private Fields moFieldDefs;

        public Fields Fields => moFieldDefs ?? (moFieldDefs = new Fields(new List<Field>()));

        public Field CreateField(object Name = null, object Type = null, object Size = null)
        {
            return new Field(Convert.ToString(Name), Type == null ? DataTypeEnum.dbText : (DataTypeEnum)Convert.ToInt32(Type), Size == null ? 0 : Convert.ToInt32(Size));
        }

        /// <summary>CREATE TABLE for the fields appended to this definition.</summary>
        internal string CreateSQL()
        {
            var asColumns = new List<string>();
            foreach (Field oField in Fields)
                asColumns.Add(oField.ColumnSQL());
            return "CREATE TABLE [" + Name + "] (" + string.Join(", ", asColumns) + ")";
        }
    }

    public partial class Fields
    {
        private readonly List<Field> moDefs;

        internal Fields(List<Field> oDefs)
        {
            moDefs = oDefs;
        }

        public void Append(object Object)
        {
            if (moDefs == null) throw JetError.Make(3219, "Invalid operation.");
            moDefs.Add((Field)Object);
        }

        private Field DefinedField(object Item)
        {
            if (Item is string)
            {
                foreach (Field oField in moDefs)
                    if (string.Equals(oField.Name, (string)Item, StringComparison.OrdinalIgnoreCase)) return oField;
                throw JetError.Make(3265, "Item not found in this collection.");
            }
            return moDefs[Convert.ToInt32(Item)];
        }
    }

    public partial class Field
    {
        private readonly string msDefName;
        private readonly DataTypeEnum mnDefType;
        private readonly int mnDefSize;

        internal Field(string sName, DataTypeEnum nType, int nSize)
        {
            msDefName = sName;
            mnDefType = nType;
            mnDefSize = nSize;
        }

        public bool Required { get; set; }
        public object DefaultValue { get; set; }

        internal string ColumnSQL()
        {
            string sType;
            switch (mnDefType)
            {
                case DataTypeEnum.dbBoolean: sType = "BIT"; break;
                case DataTypeEnum.dbInteger: sType = "SHORT"; break;
                case DataTypeEnum.dbLong: sType = "LONG"; break;
                case DataTypeEnum.dbSingle: sType = "SINGLE"; break;
                case DataTypeEnum.dbDouble: sType = "DOUBLE"; break;
                case DataTypeEnum.dbDate: sType = "DATETIME"; break;
                case DataTypeEnum.dbLongBinary: sType = "LONGBINARY"; break;
                case DataTypeEnum.dbMemo: sType = "LONGTEXT"; break;
                default: sType = "TEXT(" + (mnDefSize > 0 ? mnDefSize : 255) + ")"; break;
            }
            string sSQL = "[" + msDefName + "] " + sType;
            if (Required) sSQL += " NOT NULL";
            string sDefault = Convert.ToString(DefaultValue, CultureInfo.InvariantCulture);
            if (!string.IsNullOrEmpty(sDefault))
                sSQL += " DEFAULT '" + sDefault.Trim('"').Replace("'", "''") + "'";
            return sSQL;
        }

        /// <summary>Bytes held by a long binary field (characters for text).</summary>
        public int FieldSize
        {
            get
            {
                object v = Value;
                if (v is byte[]) return ((byte[])v).Length;
                if (v == null || v is DBNull) return 0;
                return Convert.ToString(v, CultureInfo.InvariantCulture).Length;
            }
        }

        public object GetChunk(int Offset, int Bytes)
        {
            var aValue = Value as byte[];
            if (aValue == null) return DBNull.Value;
            int nCount = Math.Max(0, Math.Min(Bytes, aValue.Length - Offset));
            var aChunk = new byte[nCount];
            Array.Copy(aValue, Offset, aChunk, 0, nCount);
            return aChunk;
        }

        /// <summary>Adds the bytes to the end of the field's value (during AddNew or Edit).</summary>
        public void AppendChunk(object Val)
        {
            var aOld = Value as byte[] ?? new byte[0];
            var aAdd = (byte[])Val;
            var aNew = new byte[aOld.Length + aAdd.Length];
            Array.Copy(aOld, aNew, aOld.Length);
            Array.Copy(aAdd, 0, aNew, aOld.Length, aAdd.Length);
            Value = aNew;
        }
    }
}
