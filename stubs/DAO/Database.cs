// Stand-in for Microsoft DAO (Jet/COM), which can't be had here. Called members only; data is
// stored for real in an SQLite file through Mono.Data.Sqlite. Jet SQL is translated where the
// callers' statements need it (JetSql.cs). A Jet password (";pwd=") is accepted and not enforced:
// the SQLite build here has no encryption.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Runtime.InteropServices;
using Mono.Data.Sqlite;

namespace DAO
{
    public enum RecordsetTypeEnum
    {
        dbOpenTable = 1,
        dbOpenDynaset = 2,
        dbOpenSnapshot = 4,
        dbOpenForwardOnly = 8,
        dbOpenDynamic = 16
    }

    /// <summary>Options of OpenRecordset; the rows are read into memory either way.</summary>
    public enum RecordsetOptionEnum
    {
        dbDenyWrite = 1,
        dbDenyRead = 2,
        dbReadOnly = 4,
        dbAppendOnly = 8,
        dbFailOnError = 128,
        dbForwardOnly = 256,
        dbSeeChanges = 512
    }

    /// <summary>Locking of OpenRecordset; SQLite locks the file while it writes either way.</summary>
    /// <summary>How Update finds the row it writes (DAO's UpdateCriteriaEnum); the stand-in writes by row.</summary>
    public enum UpdateCriteriaEnum
    {
        dbCriteriaKey = 1,
        dbCriteriaModValues = 2,
        dbCriteriaAllCols = 4,
        dbCriteriaTimestamp = 8,
        dbCriteriaDeleteInsert = 16,
        dbCriteriaUpdate = 32
    }

    public enum LockTypeEnum
    {
        dbPessimistic = 2
    }

    /// <summary>Jet errors come as COMException, with the number in the HRESULT and at the end of HelpLink, as DAO gives them.</summary>
    internal static class JetError
    {
        public static COMException Make(int nNumber, string sMessage)
        {
            var e = new COMException(sMessage, unchecked((int)0x800A0000) | nNumber);
            e.HelpLink = "jeterr40.chm#500" + nNumber;
            e.Source = "DAO.Database";
            return e;
        }

        public static COMException From(SqliteException e, string sQuery)
        {
            string sMsg = e.Message;
            int nNumber = 3000;    // Reserved error
            if (sMsg.IndexOf("constraint", StringComparison.OrdinalIgnoreCase) >= 0) nNumber = 3022;
            else if (sMsg.IndexOf("no such table", StringComparison.OrdinalIgnoreCase) >= 0) nNumber = 3078;
            else if (sMsg.IndexOf("already exists", StringComparison.OrdinalIgnoreCase) >= 0) nNumber = 3010;
            else if (sMsg.IndexOf("syntax", StringComparison.OrdinalIgnoreCase) >= 0) nNumber = 3075;
            else if (sMsg.IndexOf("locked", StringComparison.OrdinalIgnoreCase) >= 0 || sMsg.IndexOf("busy", StringComparison.OrdinalIgnoreCase) >= 0) nNumber = 3050;
            return Make(nNumber, sMsg + " (" + sQuery + ")");
        }
    }

    public enum IdleEnum
    {
        dbFreeLocks = 1,
        dbRefreshCache = 8
    }

    public class DBEngine
    {
        /// <summary>
        /// Jet writes pending changes and drops its read cache here. Every change of this engine is
        /// written to its file when it is made and every read goes to the file, so there is
        /// nothing left to write or refresh.
        /// </summary>
        public void Idle(IdleEnum Action = IdleEnum.dbFreeLocks)
        {
        }

        public Database OpenDatabase(string Name, object Options = null, object ReadOnly = null, object Connect = null)
        {
            if (!File.Exists(Name))
                throw JetError.Make(3024, "Could not find file '" + Name + "'.");
            return new Database(Name);
        }

        public Database CreateDatabase(string Name, string Locale, object Option = null)
        {
            if (File.Exists(Name))
                throw JetError.Make(3204, "Database already exists.");
            return new Database(Name);
        }
    }

    public partial class Database
    {
        private SqliteConnection moConnection;
        private readonly string msName;
        private readonly TableDefs moTableDefs;
        // Linked tables (TableDef.Connect) are temporary views on an attached database: view name -> attached alias.
        internal readonly Dictionary<string, string> Links = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        private int mnAttachCount;

        internal Database(string sPath)
        {
            msName = sPath;
            moConnection = new SqliteConnection("Data Source=" + FilePath(sPath) + ";Version=3;");
            moConnection.Open();
            using (var oCmd = moConnection.CreateCommand())
            {
                oCmd.CommandText = "PRAGMA busy_timeout=30000";
                oCmd.ExecuteNonQuery();
            }
            moTableDefs = new TableDefs(this);
        }

        // Jet takes Windows paths; on other systems their backslashes are the folder separator.
        private static string FilePath(string sPath) => Path.DirectorySeparatorChar == '/' ? sPath.Replace('\\', '/') : sPath;

        public string Name => msName;
        public int RecordsAffected { get; private set; }
        public TableDefs TableDefs => moTableDefs;

        internal SqliteConnection Connection
        {
            get
            {
                if (moConnection == null)
                    throw JetError.Make(3420, "Object invalid or no longer set.");
                return moConnection;
            }
        }

        public void Close()
        {
            if (moConnection != null)
            {
                moConnection.Close();
                moConnection.Dispose();
                moConnection = null;
            }
        }

        public void Execute(string Query, object Options = null)
        {
            var oAttached = new List<string>();
            string sSQL = JetSql.Translate(Query, this, oAttached);
            try
            {
                string sView = JetSql.DroppedLink(sSQL, this);
                if (sView != null)
                {
                    DropLink(sView);
                    RecordsAffected = 0;
                    return;
                }
                using (var oCmd = Connection.CreateCommand())
                {
                    oCmd.CommandText = sSQL;
                    RecordsAffected = oCmd.ExecuteNonQuery();
                }
            }
            catch (SqliteException e)
            {
                throw JetError.From(e, Query);
            }
            finally
            {
                foreach (string sAlias in oAttached)
                    Detach(sAlias);
            }
        }

        public Recordset OpenRecordset(string Name, object Type = null, object Options = null, object LockEdit = null)
        {
            return new Recordset(this, Name);
        }

        // DAO begins and commits a transaction on its Workspace. Each database of the stand-in has
        // a connection of its own, so the transaction here is this database's; Close rolls back one
        // not committed.
        public void BeginTrans() => Transaction("BEGIN");

        public void CommitTrans() => Transaction("COMMIT");

        private void Transaction(string sStatement)
        {
            using (var oCmd = Connection.CreateCommand())
            {
                oCmd.CommandText = sStatement;
                oCmd.ExecuteNonQuery();
            }
        }

        public TableDef CreateTableDef(string Name = null, object Attributes = null, object SourceTableName = null, object Connect = null)
        {
            var oDef = new TableDef(this, Name ?? "");
            if (SourceTableName is string) oDef.SourceTableName = (string)SourceTableName;
            if (Connect is string) oDef.Connect = (string)Connect;
            return oDef;
        }

        internal string Attach(string sPath)
        {
            mnAttachCount += 1;
            string sAlias = "jetlink" + mnAttachCount;
            using (var oCmd = Connection.CreateCommand())
            {
                oCmd.CommandText = "ATTACH DATABASE @path AS " + sAlias;
                oCmd.Parameters.AddWithValue("@path", FilePath(sPath));
                oCmd.ExecuteNonQuery();
            }
            return sAlias;
        }

        internal void Detach(string sAlias)
        {
            using (var oCmd = Connection.CreateCommand())
            {
                oCmd.CommandText = "DETACH DATABASE " + sAlias;
                oCmd.ExecuteNonQuery();
            }
        }

        internal void AppendLink(TableDef oDef)
        {
            string sPath = JetSql.ConnectDatabase(oDef.Connect);
            if (sPath == null || !File.Exists(sPath))
                throw JetError.Make(3024, "Could not find file '" + sPath + "'.");
            string sAlias = Attach(sPath);
            using (var oCmd = Connection.CreateCommand())
            {
                oCmd.CommandText = "CREATE TEMP VIEW [" + oDef.Name + "] AS SELECT * FROM " + sAlias + ".[" + oDef.SourceTableName + "]";
                oCmd.ExecuteNonQuery();
            }
            Links[oDef.Name] = sAlias;
        }

        internal void DropLink(string sName)
        {
            string sAlias = Links[sName];
            using (var oCmd = Connection.CreateCommand())
            {
                oCmd.CommandText = "DROP VIEW temp.[" + sName + "]";
                oCmd.ExecuteNonQuery();
            }
            Links.Remove(sName);
            Detach(sAlias);
        }

        internal List<string> TableNames()
        {
            var oNames = new List<string>();
            using (var oCmd = Connection.CreateCommand())
            {
                oCmd.CommandText = "SELECT name FROM sqlite_master WHERE type='table' AND name NOT LIKE 'sqlite\\_%' ESCAPE '\\' ORDER BY name";
                using (var oReader = oCmd.ExecuteReader())
                    while (oReader.Read())
                        oNames.Add(oReader.GetString(0));
            }
            oNames.AddRange(Links.Keys);
            return oNames;
        }

        internal bool IsTable(string sName)
        {
            using (var oCmd = Connection.CreateCommand())
            {
                oCmd.CommandText = "SELECT count(*) FROM sqlite_master WHERE type='table' AND name=@n COLLATE NOCASE";
                oCmd.Parameters.AddWithValue("@n", sName);
                return Convert.ToInt64(oCmd.ExecuteScalar()) > 0;
            }
        }
    }

    public partial class TableDef
    {
        private readonly Database moDB;

        internal TableDef(Database oDB, string sName)
        {
            moDB = oDB;
            Name = sName;
        }

        /// <summary>A table to define (name and fields set afterwards) and append to a database's TableDefs.</summary>
        public TableDef()
        {
        }

        public string Name { get; set; }
        public string Connect { get; set; } = "";
        public string SourceTableName { get; set; } = "";
        /// <summary>When the table was last changed. SQLite keeps no time per table, so this is when the database file was last written.</summary>
        public DateTime LastUpdated => File.GetLastWriteTime(moDB.Name);
    }

    public class TableDefs : IEnumerable
    {
        private readonly Database moDB;
        private List<TableDef> moList;

        internal TableDefs(Database oDB)
        {
            moDB = oDB;
        }

        private List<TableDef> List
        {
            get
            {
                if (moList == null) Refresh();
                return moList;
            }
        }

        public int Count => List.Count;

        public TableDef this[object Item]
        {
            get
            {
                if (Item is string)
                {
                    foreach (TableDef oDef in List)
                        if (string.Equals(oDef.Name, (string)Item, StringComparison.OrdinalIgnoreCase))
                            return oDef;
                    throw JetError.Make(3265, "Item not found in this collection.");
                }
                int nIndex = Convert.ToInt32(Item);
                if (nIndex < 0 || nIndex >= List.Count)
                    throw JetError.Make(3265, "Item not found in this collection.");
                return List[nIndex];
            }
        }

        public void Refresh()
        {
            moList = new List<TableDef>();
            foreach (string sName in moDB.TableNames())
                moList.Add(new TableDef(moDB, sName));
        }

        public void Append(object Object)
        {
            var oDef = (TableDef)Object;
            if (!string.IsNullOrEmpty(oDef.Connect))
                moDB.AppendLink(oDef);
            else if (oDef.Fields.Count > 0)
                moDB.Execute(oDef.CreateSQL());
            else
                throw JetError.Make(3264, "No field defined--cannot append TableDef or Index.");
            moList = null;
        }

        public void Delete(string Name)
        {
            if (moDB.Links.ContainsKey(Name))
                moDB.DropLink(Name);
            else
                moDB.Execute("DROP TABLE [" + Name + "]");
            moList = null;
        }

        public IEnumerator GetEnumerator() => List.GetEnumerator();
    }
}
