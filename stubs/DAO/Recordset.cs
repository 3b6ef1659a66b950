// Stand-in for Microsoft DAO's Recordset (Jet), which can't be had here. The rows of the query are
// held in memory in the query's order; AddNew/Edit + Update write through to the one table the
// query reads (by SQLite rowid), and FindFirst takes Jet criteria (evaluated as DataTable
// expressions, which share Jet's syntax for the forms used: 'text', #date#, AND/OR, LIKE '*').
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Text.RegularExpressions;
using Mono.Data.Sqlite;

namespace DAO
{
    public partial class Recordset
    {
        private const string ROWID = "__rowid";
        private const int EDIT_NONE = 0, EDIT_IN_PROGRESS = 1, EDIT_ADD = 2;

        private readonly Database moDB;
        private readonly string msSQL;
        private readonly string msTable;
        private readonly bool mbUpdatable;
        private DataTable moData;
        private int mnPos;
        private int mnEditMode;
        private bool mbDeleted;
        private readonly Dictionary<string, object> moBuffer = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        private readonly Fields moFields;

        private readonly Parameters moParameters;

        internal Recordset(Database oDB, string sName, Parameters oParameters = null)
        {
            moDB = oDB;
            moParameters = oParameters;
            var oAttached = new List<string>();
            if (!Regex.IsMatch(sName, @"^\s*SELECT\b", RegexOptions.IgnoreCase))
            {
                // A table name opens the whole table.
                msTable = sName.Trim().Trim('[', ']');
                msSQL = "SELECT * FROM [" + msTable + "]";
            }
            else
            {
                msSQL = JetSql.Translate(sName, oDB, oAttached);
                msTable = JetSql.SingleTable(msSQL);
            }
            mbUpdatable = msTable != null && oDB.IsTable(msTable);
            if (mbUpdatable)
                msSQL = Regex.Replace(msSQL, @"^\s*SELECT\s+", "SELECT rowid AS " + ROWID + ", ", RegexOptions.IgnoreCase);
            moFields = new Fields(this);
            Load();
        }

        private void Load()
        {
            var oTable = new DataTable();
            oTable.Locale = CultureInfo.InvariantCulture;
            try
            {
                using (var oCmd = moDB.Connection.CreateCommand())
                {
                    oCmd.CommandText = msSQL;
                    // A query's parameters ([parX] in its statement) are bound as values.
                    if (moParameters != null)
                        foreach (Parameter oParam in moParameters)
                        {
                            string sName = "@p" + oCmd.Parameters.Count;
                            oCmd.CommandText = Regex.Replace(oCmd.CommandText, @"\[" + Regex.Escape(oParam.Name) + @"\]", sName, RegexOptions.IgnoreCase);
                            oCmd.Parameters.AddWithValue(sName, ToParameter(oParam.Value));
                        }
                    using (var oReader = oCmd.ExecuteReader())
                    {
                        for (int i = 0; i < oReader.FieldCount; i++)
                        {
                            string sName = oReader.GetName(i);
                            Type oType = JetType(oReader.GetDataTypeName(i)) ?? oReader.GetFieldType(i);
                            if (oTable.Columns.Contains(sName)) sName = sName + "_" + i;
                            oTable.Columns.Add(sName, oType).ExtendedProperties["JetType"] = oReader.GetDataTypeName(i);
                        }
                        while (oReader.Read())
                        {
                            var aValues = new object[oReader.FieldCount];
                            for (int i = 0; i < aValues.Length; i++)
                                aValues[i] = ReadValue(oReader, i, oTable.Columns[i].DataType);
                            oTable.Rows.Add(aValues);
                        }
                    }
                }
            }
            catch (SqliteException e)
            {
                throw JetError.From(e, msSQL);
            }
            // The rows are read once and kept, unlike a DAO dynaset. Changes made by other
            // recordsets or statements to rows already read show only after Requery; this
            // recordset's own Update and Delete do show at once.
            moData = oTable;
            mnPos = 0;
            mnEditMode = EDIT_NONE;
            mbDeleted = false;
        }

        /// <summary>The .NET type of a Jet column type (as declared in CREATE TABLE), or null when unknown.</summary>
        internal static Type JetType(string sDeclared)
        {
            string s = Regex.Replace(sDeclared ?? "", @"\(.*$", "").Trim().ToUpperInvariant();
            switch (s)
            {
                case "TEXT": case "CHAR": case "VARCHAR": case "LONGTEXT": case "MEMO": case "STRING": return typeof(string);
                case "BIT": case "YESNO": case "LOGICAL": case "BOOLEAN": return typeof(bool);
                case "DATETIME": case "DATE": case "TIME": return typeof(DateTime);
                case "LONG": case "INT": case "INTEGER": case "COUNTER": return typeof(int);
                case "SHORT": case "SMALLINT": return typeof(short);
                case "BYTE": case "TINYINT": return typeof(byte);
                case "SINGLE": case "REAL": return typeof(float);
                case "DOUBLE": case "FLOAT": return typeof(double);
                case "CURRENCY": case "MONEY": case "DECIMAL": case "NUMERIC": return typeof(decimal);
                case "BLOB": case "LONGBINARY": case "BINARY": case "IMAGE": case "OLEOBJECT": return typeof(byte[]);
            }
            return null;
        }

        private static object ReadValue(SqliteDataReader oReader, int i, Type oType)
        {
            if (oReader.IsDBNull(i)) return DBNull.Value;
            object v;
            try { v = oReader.GetValue(i); }
            catch (FormatException) { v = oReader.GetString(i); }
            return ToType(v, oType);
        }

        internal static object ToType(object v, Type oType)
        {
            if (v == null || v is DBNull) return DBNull.Value;
            if (oType == typeof(object) || oType.IsInstanceOfType(v)) return v;
            if (oType == typeof(DateTime))
                return v is string ? DateTime.Parse((string)v, CultureInfo.InvariantCulture) : Convert.ToDateTime(v, CultureInfo.InvariantCulture);
            if (oType == typeof(bool) && v is string)
                return ((string)v).Trim() != "0" && !string.Equals(((string)v).Trim(), "False", StringComparison.OrdinalIgnoreCase);
            if (oType == typeof(byte[]) && v is string)
                return System.Text.Encoding.Default.GetBytes((string)v);
            if (oType == typeof(string) && v is DateTime)
                return ((DateTime)v).ToString(JetSql.DATE_FORMAT, CultureInfo.InvariantCulture);
            return Convert.ChangeType(v, oType, CultureInfo.InvariantCulture);
        }

        internal static object ToParameter(object v)
        {
            if (v == null) return DBNull.Value;
            if (v is DateTime) return ((DateTime)v).ToString(JetSql.DATE_FORMAT, CultureInfo.InvariantCulture);
            if (v is Enum) return Convert.ToInt32(v);
            return v;
        }

        internal DataTable Data => moData;

        private DataRow Current
        {
            get
            {
                if (moData == null) throw JetError.Make(3420, "Object invalid or no longer set.");
                if (mnPos < 0 || mnPos >= moData.Rows.Count) throw JetError.Make(3021, "No current record.");
                return moData.Rows[mnPos];
            }
        }

        public Fields Fields => moFields;
        public Field this[object Item] => moFields[Item];

        public bool EOF => moData.Rows.Count == 0 || mnPos >= moData.Rows.Count;
        public bool BOF => moData.Rows.Count == 0 || mnPos < 0;
        public bool NoMatch { get; private set; }
        public int RecordCount => moData.Rows.Count;

        public void MoveNext()
        {
            // After Delete the next row already stands at the deleted row's place (past the end
            // when the last row was deleted).
            if (mbDeleted) { mbDeleted = false; return; }
            if (EOF) throw JetError.Make(3021, "No current record.");
            mnPos += 1;
        }

        /// <summary>Deletes the current row from its table; MoveNext then goes to the row after it.</summary>
        public void Delete()
        {
            CheckUpdatable();
            DataRow oRow = Current;
            try
            {
                using (var oCmd = moDB.Connection.CreateCommand())
                {
                    oCmd.CommandText = "DELETE FROM [" + msTable + "] WHERE rowid = @id";
                    oCmd.Parameters.AddWithValue("@id", Convert.ToInt64(oRow[ROWID]));
                    oCmd.ExecuteNonQuery();
                }
            }
            catch (SqliteException e)
            {
                throw JetError.From(e, msTable);
            }
            moData.Rows.Remove(oRow);
            // In this stub, reading a field before moving gives the row that now stands at this
            // place, or raises 3021 if none does. DAO raises error 3167 (record is deleted)
            // instead.
            mbDeleted = true;
        }

        /// <summary>
        /// On an empty set no error is raised, and EOF and BOF both stay true. DAO's MoveFirst
        /// raises error 3021 when there is no current record.
        /// </summary>
        public void MoveFirst() { mnPos = 0; mbDeleted = false; }

        /// <summary>To the last row (every row is already read, so RecordCount is complete either way).</summary>
        public void MoveLast(int Options = 0) { mnPos = moData.Rows.Count - 1; mbDeleted = false; }

        public void Close()
        {
            moData = null;
        }

        public void Requery(object NewQueryDef = null)
        {
            Load();
        }

        public void FindFirst(string Criteria)
        {
            // Works on every recordset in this stub, including one opened by table name. In DAO
            // that one is a table-type recordset, whose Find methods raise error 3251, and Seek is
            // used instead.
            var oMatches = new HashSet<DataRow>(moData.Select(Criteria));
            NoMatch = true;
            for (int i = 0; i < moData.Rows.Count; i++)
            {
                if (oMatches.Contains(moData.Rows[i]))
                {
                    mnPos = i;
                    NoMatch = false;
                    break;
                }
            }
        }

        public void AddNew()
        {
            CheckUpdatable();
            moBuffer.Clear();
            mnEditMode = EDIT_ADD;
        }

        public void Edit()
        {
            CheckUpdatable();
            DataRow oRow = Current;
            moBuffer.Clear();
            mnEditMode = EDIT_IN_PROGRESS;
        }

        private void CheckUpdatable()
        {
            if (!mbUpdatable) throw JetError.Make(3027, "Cannot update. Database or object is read-only.");
        }

        internal object GetValue(int nColumn)
        {
            string sName = moData.Columns[nColumn].ColumnName;
            if (mnEditMode != EDIT_NONE && moBuffer.ContainsKey(sName)) return moBuffer[sName];
            if (mnEditMode == EDIT_ADD) return DBNull.Value;
            return Current[nColumn];
        }

        internal void SetValue(int nColumn, object v)
        {
            if (mnEditMode == EDIT_NONE) throw JetError.Make(3020, "Update or CancelUpdate without AddNew or Edit.");
            DataColumn oColumn = moData.Columns[nColumn];
            moBuffer[oColumn.ColumnName] = ToType(v, oColumn.DataType);
        }

        public void Update(int UpdateType = 1, bool Force = false)
        {
            if (mnEditMode == EDIT_NONE) throw JetError.Make(3020, "Update or CancelUpdate without AddNew or Edit.");
            long nRowId;
            try
            {
                using (var oCmd = moDB.Connection.CreateCommand())
                {
                    var asNames = new List<string>();
                    int n = 0;
                    foreach (KeyValuePair<string, object> oPair in moBuffer)
                    {
                        asNames.Add(oPair.Key);
                        oCmd.Parameters.AddWithValue("@p" + n, ToParameter(oPair.Value));
                        n++;
                    }
                    if (mnEditMode == EDIT_ADD)
                    {
                        var asParams = new List<string>();
                        for (int i = 0; i < asNames.Count; i++) asParams.Add("@p" + i);
                        oCmd.CommandText = asNames.Count == 0
                            ? "INSERT INTO [" + msTable + "] DEFAULT VALUES"
                            : "INSERT INTO [" + msTable + "] ([" + string.Join("], [", asNames) + "]) VALUES (" + string.Join(", ", asParams) + ")";
                        oCmd.ExecuteNonQuery();
                        oCmd.CommandText = "SELECT last_insert_rowid()";
                        oCmd.Parameters.Clear();
                        nRowId = Convert.ToInt64(oCmd.ExecuteScalar());
                    }
                    else
                    {
                        nRowId = Convert.ToInt64(Current[ROWID]);
                        if (asNames.Count > 0)
                        {
                            var asSets = new List<string>();
                            for (int i = 0; i < asNames.Count; i++) asSets.Add("[" + asNames[i] + "] = @p" + i);
                            oCmd.CommandText = "UPDATE [" + msTable + "] SET " + string.Join(", ", asSets) + " WHERE rowid = @id";
                            oCmd.Parameters.AddWithValue("@id", nRowId);
                            oCmd.ExecuteNonQuery();
                        }
                    }
                }
            }
            catch (SqliteException e)
            {
                throw JetError.From(e, msTable);
            }
            // The row as now stored; an added row joins the end of the set (as in a Jet dynaset).
            DataRow oRow = mnEditMode == EDIT_ADD ? moData.NewRow() : Current;
            ReadRow(nRowId, oRow);
            if (mnEditMode == EDIT_ADD) moData.Rows.Add(oRow);
            moBuffer.Clear();
            mnEditMode = EDIT_NONE;
        }

        private void ReadRow(long nRowId, DataRow oRow)
        {
            using (var oCmd = moDB.Connection.CreateCommand())
            {
                oCmd.CommandText = "SELECT rowid AS " + ROWID + ", * FROM [" + msTable + "] WHERE rowid = @id";
                oCmd.Parameters.AddWithValue("@id", nRowId);
                using (var oReader = oCmd.ExecuteReader())
                {
                    if (!oReader.Read()) return;
                    for (int i = 0; i < oReader.FieldCount; i++)
                    {
                        string sName = oReader.GetName(i);
                        if (moData.Columns.Contains(sName))
                            oRow[sName] = ReadValue(oReader, i, moData.Columns[sName].DataType);
                    }
                }
            }
        }

        internal int ColumnIndex(string sName)
        {
            int n = moData.Columns.IndexOf(sName);
            if (n < 0 || sName == ROWID) throw JetError.Make(3265, "Item not found in this collection.");
            return n;
        }

        internal int VisibleOffset => mbUpdatable ? 1 : 0;
    }

    public partial class Fields : IEnumerable
    {
        private readonly Recordset moRecordset;

        internal Fields(Recordset oRecordset)
        {
            moRecordset = oRecordset;
        }

        public int Count => moDefs != null ? moDefs.Count : moRecordset.Data.Columns.Count - moRecordset.VisibleOffset;

        public Field this[object Item]
        {
            get
            {
                if (moDefs != null) return DefinedField(Item);
                if (Item is string) return new Field(moRecordset, moRecordset.ColumnIndex((string)Item));
                int n = Convert.ToInt32(Item);
                if (n < 0 || n >= Count) throw JetError.Make(3265, "Item not found in this collection.");
                return new Field(moRecordset, n + moRecordset.VisibleOffset);
            }
        }

        public IEnumerator GetEnumerator()
        {
            for (int i = 0; i < Count; i++) yield return this[i];
        }
    }

    public partial class Field
    {
        private readonly Recordset moRecordset;
        private readonly int mnColumn;

        internal Field(Recordset oRecordset, int nColumn)
        {
            moRecordset = oRecordset;
            mnColumn = nColumn;
        }

        public string Name => moRecordset == null ? msDefName : moRecordset.Data.Columns[mnColumn].ColumnName;

        public object Value
        {
            get { return moRecordset.GetValue(mnColumn); }
            set { moRecordset.SetValue(mnColumn, value); }
        }
    }
}
