// Stand-in for Microsoft DAO (Jet), which can't be had here: a table's indexes, and Seek on a
// table-type recordset through one of them. An index made by "CREATE INDEX name ON table" is kept
// by SQLite as "table.name" (see JetSql.Translate); its columns give the order of Seek's keys.
// Seek reads the table afresh, so it finds rows added since the recordset was opened, as Jet does.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;

namespace DAO
{
    public partial class Recordset
    {
        private string msIndex;

        /// <summary>The index that Seek looks through (a table-type recordset only).</summary>
        public string Index
        {
            get { return msIndex; }
            set
            {
                if (IndexColumns(value).Count == 0) throw JetError.Make(3800, "'" + value + "' is not an index in this table.");
                msIndex = value;
            }
        }

        private List<string> IndexColumns(string sIndex)
        {
            var oColumns = new List<string>();
            if (msTable == null) return oColumns;
            using (var oCmd = moDB.Connection.CreateCommand())
            {
                oCmd.CommandText = "SELECT name FROM pragma_index_info(@i)";
                oCmd.Parameters.AddWithValue("@i", msTable + "." + sIndex);
                using (var oReader = oCmd.ExecuteReader())
                    while (oReader.Read())
                        oColumns.Add(oReader.GetString(0));
            }
            return oColumns;
        }

        /// <summary>Makes current the first row whose index columns equal the keys (Comparison "=").</summary>
        public void Seek(string Comparison, params object[] Keys)
        {
            if (msIndex == null) throw JetError.Make(3019, "Operation invalid without a current index.");
            List<string> oColumns = IndexColumns(msIndex);
            var asWhere = new List<string>();
            long nRowId = -1;
            using (var oCmd = moDB.Connection.CreateCommand())
            {
                for (int i = 0; i < Keys.Length && i < oColumns.Count; i++)
                {
                    asWhere.Add("[" + oColumns[i] + "] = @k" + i);
                    oCmd.Parameters.AddWithValue("@k" + i, ToParameter(Keys[i]));
                }
                oCmd.CommandText = "SELECT rowid FROM [" + msTable + "] WHERE " + string.Join(" AND ", asWhere) + " ORDER BY rowid LIMIT 1";
                object v = oCmd.ExecuteScalar();
                if (v != null && !(v is DBNull)) nRowId = Convert.ToInt64(v);
            }
            Load();
            NoMatch = true;
            for (int i = 0; i < moData.Rows.Count && nRowId >= 0; i++)
            {
                if (Convert.ToInt64(moData.Rows[i][ROWID]) == nRowId)
                {
                    mnPos = i;
                    NoMatch = false;
                    break;
                }
            }
        }

        public void MoveLast()
        {
            mnPos = moData.Rows.Count - 1;
        }
    }

    public partial class TableDef
    {
        public Indexes Indexes => new Indexes(moDB, Name);
    }

    public class Indexes : IEnumerable
    {
        private readonly List<Index> moList = new List<Index>();

        internal Indexes(Database oDB, string sTable)
        {
            using (var oCmd = oDB.Connection.CreateCommand())
            {
                oCmd.CommandText = "SELECT name FROM pragma_index_list(@t)";
                oCmd.Parameters.AddWithValue("@t", sTable);
                using (var oReader = oCmd.ExecuteReader())
                {
                    while (oReader.Read())
                    {
                        string sName = oReader.GetString(0);
                        if (sName.StartsWith("sqlite_autoindex_", StringComparison.OrdinalIgnoreCase)) sName = "PrimaryKey";
                        else if (sName.StartsWith(sTable + ".", StringComparison.OrdinalIgnoreCase)) sName = sName.Substring(sTable.Length + 1);
                        moList.Add(new Index(sName));
                    }
                }
            }
        }

        public int Count => moList.Count;
        public Index this[object Item] => moList[Convert.ToInt32(Item)];
        public IEnumerator GetEnumerator() => moList.GetEnumerator();
    }

    public class Index
    {
        internal Index(string sName)
        {
            Name = sName;
        }

        public string Name { get; }
    }
}
