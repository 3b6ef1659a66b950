// Stand-in for Microsoft DAO's stored queries (Jet QueryDefs), which can't be had here. A QueryDef
// is kept by name in the database file itself (table MSysQueryDefs, as Jet keeps its own in its
// system tables) and runs its Jet SQL with the values given to its Parameters: the declaration
// "PARAMETERS [parX] Text, ...;" names them, and each [parX] in the statement is bound as a value.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using Mono.Data.Sqlite;

namespace DAO
{
    public partial class Database
    {
        internal const string QUERYDEFS_TABLE = "MSysQueryDefs";

        public QueryDefs QueryDefs => new QueryDefs(this);

        public QueryDef CreateQueryDef(string Name = null, string SQLText = null)
        {
            // A query without a name is temporary (DAO's CreateQueryDef("")): it is not stored.
            if (string.IsNullOrEmpty(Name))
                return new QueryDef(this, "", SQLText ?? "");
            using (var oCmd = Connection.CreateCommand())
            {
                oCmd.CommandText = "CREATE TABLE IF NOT EXISTS [" + QUERYDEFS_TABLE + "] ([Name] TEXT COLLATE NOCASE PRIMARY KEY, [SQL] TEXT)";
                oCmd.ExecuteNonQuery();
                oCmd.CommandText = "INSERT INTO [" + QUERYDEFS_TABLE + "] ([Name], [SQL]) VALUES (@n, @s)";
                oCmd.Parameters.AddWithValue("@n", Name);
                oCmd.Parameters.AddWithValue("@s", SQLText ?? "");
                try
                {
                    oCmd.ExecuteNonQuery();
                }
                catch (SqliteException)
                {
                    throw JetError.Make(3012, "Object '" + Name + "' already exists.");
                }
            }
            return new QueryDef(this, Name, SQLText ?? "");
        }

        /// <summary>The stored queries, name and SQL, in name order.</summary>
        internal List<KeyValuePair<string, string>> StoredQueries()
        {
            var oList = new List<KeyValuePair<string, string>>();
            if (!IsTable(QUERYDEFS_TABLE)) return oList;
            using (var oCmd = Connection.CreateCommand())
            {
                oCmd.CommandText = "SELECT [Name], [SQL] FROM [" + QUERYDEFS_TABLE + "] ORDER BY [Name]";
                using (var oReader = oCmd.ExecuteReader())
                    while (oReader.Read())
                        oList.Add(new KeyValuePair<string, string>(oReader.GetString(0), oReader.GetString(1)));
            }
            return oList;
        }
    }

    public class QueryDefs : IEnumerable
    {
        private readonly Database moDB;

        internal QueryDefs(Database oDB)
        {
            moDB = oDB;
        }

        public int Count => moDB.StoredQueries().Count;

        public QueryDef this[object Item]
        {
            get
            {
                List<KeyValuePair<string, string>> oList = moDB.StoredQueries();
                if (Item is string)
                {
                    foreach (KeyValuePair<string, string> oPair in oList)
                        if (string.Equals(oPair.Key, (string)Item, StringComparison.OrdinalIgnoreCase))
                            return new QueryDef(moDB, oPair.Key, oPair.Value);
                    throw JetError.Make(3265, "Item not found in this collection.");
                }
                int nIndex = Convert.ToInt32(Item);
                if (nIndex < 0 || nIndex >= oList.Count)
                    throw JetError.Make(3265, "Item not found in this collection.");
                return new QueryDef(moDB, oList[nIndex].Key, oList[nIndex].Value);
            }
        }

        public void Delete(string Name)
        {
            int nCount = 0;
            if (moDB.IsTable(Database.QUERYDEFS_TABLE))
            {
                using (var oCmd = moDB.Connection.CreateCommand())
                {
                    oCmd.CommandText = "DELETE FROM [" + Database.QUERYDEFS_TABLE + "] WHERE [Name] = @n";
                    oCmd.Parameters.AddWithValue("@n", Name);
                    nCount = oCmd.ExecuteNonQuery();
                }
            }
            if (nCount == 0) throw JetError.Make(3265, "Item not found in this collection.");
        }

        public IEnumerator GetEnumerator()
        {
            for (int i = 0; i < Count; i++) yield return this[i];
        }
    }

    public class QueryDef
    {
        private readonly Database moDB;
        private readonly string msBody;
        private readonly Parameters moParameters = new Parameters();

        internal QueryDef(Database oDB, string sName, string sSQL)
        {
            moDB = oDB;
            Name = sName;
            SQL = sSQL;
            msBody = sSQL;
            // PARAMETERS [a] Text, [b] Int; statement
            Match m = Regex.Match(sSQL, @"^\s*PARAMETERS\s+(.*?);\s*(.*)$", RegexOptions.IgnoreCase | RegexOptions.Singleline);
            if (m.Success)
            {
                msBody = m.Groups[2].Value;
                foreach (string sDecl in m.Groups[1].Value.Split(','))
                {
                    Match d = Regex.Match(sDecl, @"^\s*(\[[^\]]+\]|\w+)");
                    if (d.Success) moParameters.Add(d.Groups[1].Value.Trim('[', ']'));
                }
            }
        }

        public string Name { get; }
        /// <summary>
        /// Read-only in this stub; in DAO, assigning SQL to a stored QueryDef changes the saved
        /// query.
        /// </summary>
        public string SQL { get; }
        public Parameters Parameters => moParameters;
        public int RecordsAffected { get; private set; }

        /// <summary>
        /// Type, Options and LockEdit are ignored. The recordset can be edited whenever it reads a
        /// single table, even where DAO would give a read-only snapshot for dbOpenSnapshot.
        /// </summary>
        public Recordset OpenRecordset(object Type = null, object Options = null, object LockEdit = null)
        {
            return new Recordset(moDB, msBody, moParameters);
        }

        /// <summary>
        /// Options is ignored, so dbFailOnError changes nothing. A row that breaks a key or rule
        /// makes the whole statement fail with an error here, and SQLite undoes that statement's
        /// changes. DAO without dbFailOnError skips such rows silently instead.
        /// </summary>
        public void Execute(object Options = null)
        {
            var oAttached = new List<string>();
            string sSQL = JetSql.Translate(msBody, moDB, oAttached);
            try
            {
                using (var oCmd = moDB.Connection.CreateCommand())
                {
                    foreach (Parameter oParam in moParameters)
                    {
                        // SQLite's names are plain words; a DAO name may hold spaces (a strategy's name).
                        string sName = "@p" + oCmd.Parameters.Count;
                        sSQL = Regex.Replace(sSQL, @"\[" + Regex.Escape(oParam.Name) + @"\]", sName, RegexOptions.IgnoreCase);
                        oCmd.Parameters.AddWithValue(sName, Recordset.ToParameter(oParam.Value));
                    }
                    oCmd.CommandText = sSQL;
                    RecordsAffected = oCmd.ExecuteNonQuery();
                }
            }
            catch (SqliteException e)
            {
                throw JetError.From(e, msBody);
            }
            finally
            {
                foreach (string sAlias in oAttached)
                    moDB.Detach(sAlias);
            }
        }
    }

    public class Parameters : IEnumerable
    {
        private readonly List<Parameter> moList = new List<Parameter>();

        internal void Add(string sName)
        {
            moList.Add(new Parameter(sName));
        }

        public int Count => moList.Count;

        public Parameter this[object Item]
        {
            get
            {
                if (Item is string)
                {
                    foreach (Parameter oParam in moList)
                        if (string.Equals(oParam.Name, (string)Item, StringComparison.OrdinalIgnoreCase))
                            return oParam;
                    throw JetError.Make(3265, "Item not found in this collection.");
                }
                return moList[Convert.ToInt32(Item)];
            }
        }

        public IEnumerator GetEnumerator() => moList.GetEnumerator();
    }

    public class Parameter
    {
        internal Parameter(string sName)
        {
            Name = sName;
        }

        public string Name { get; }
        public object Value { get; set; }
        /// <summary>The data type of the value given (DAO's Parameter.Type).</summary>
        public DataTypeEnum Type => Field.TypeOf(Value == null || Value is DBNull ? typeof(string) : Value.GetType(), null);
        /// <summary>Every parameter of a stored query is an input (DAO's Parameter.Direction).</summary>
        public ParameterDirectionEnum Direction => ParameterDirectionEnum.dbParamInput;
    }

    public enum ParameterDirectionEnum
    {
        dbParamInput = 1,
        dbParamOutput = 2,
        dbParamInputOutput = 3,
        dbParamReturnValue = 4
    }
}
