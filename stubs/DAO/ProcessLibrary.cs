// Stand-in for Microsoft DAO (Jet), which can't be had here: the field type and edit mode that the
// process library (020) reads of a recordset.
using System;
using System.Data;
using System.Text.RegularExpressions;

namespace DAO
{
    public enum EditModeEnum
    {
        dbEditNone = 0,
        dbEditInProgress = 1,
        dbEditAdd = 2
    }

    public partial class Recordset
    {
        /// <summary>Whether a row is being edited (Edit) or added (AddNew) and not yet written.</summary>
        public EditModeEnum EditMode => (EditModeEnum)mnEditMode;
        /// <summary>The table the recordset reads, or its query (DAO's Recordset.Name).</summary>
        public string Name => msTable ?? msSQL;
    }

    public partial class Field
    {
        /// <summary>The Jet type of the field: as declared in its table, else that of its values.</summary>
        public DataTypeEnum Type
        {
            get
            {
                if (moRecordset == null) return mnDefType;
                DataColumn oColumn = moRecordset.Data.Columns[mnColumn];
                return TypeOf(oColumn.DataType, oColumn.ExtendedProperties["JetType"] as string);
            }
        }

        internal static DataTypeEnum TypeOf(Type oType, string sDeclared)
        {
            switch (Regex.Replace(sDeclared ?? "", @"\(.*$", "").Trim().ToUpperInvariant())
            {
                case "LONGTEXT": case "MEMO": return DataTypeEnum.dbMemo;
                case "CHAR": return DataTypeEnum.dbChar;
                case "BINARY": return DataTypeEnum.dbBinary;
            }
            if (oType == typeof(bool)) return DataTypeEnum.dbBoolean;
            if (oType == typeof(byte)) return DataTypeEnum.dbByte;
            if (oType == typeof(short)) return DataTypeEnum.dbInteger;
            if (oType == typeof(int)) return DataTypeEnum.dbLong;
            if (oType == typeof(long)) return DataTypeEnum.dbBigInt;
            if (oType == typeof(decimal)) return DataTypeEnum.dbCurrency;
            if (oType == typeof(float)) return DataTypeEnum.dbSingle;
            if (oType == typeof(double)) return DataTypeEnum.dbDouble;
            if (oType == typeof(DateTime)) return DataTypeEnum.dbDate;
            if (oType == typeof(byte[])) return DataTypeEnum.dbLongBinary;
            return DataTypeEnum.dbText;
        }
    }
}
