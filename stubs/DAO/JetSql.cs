// Stand-in for Microsoft DAO (Jet), which can't be had here: turns the Jet SQL that the callers send
// into SQLite SQL. Only the forms the callers use: DELETE *, LIKE with * and ? wildcards, #date#
// literals, double-quoted strings, & concatenation, Jet column types in CREATE TABLE (text compares
// without case, as Jet does), SELECT TOP n, INSERT INTO ... IN 'file', and index names per table.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text;
using System.Text.RegularExpressions;

namespace DAO
{
    internal static partial class JetSql
    {
        internal const string DATE_FORMAT = "yyyy-MM-dd HH:mm:ss.FFF";

        private enum Kind { Code, Str, Ident }

        private struct Token
        {
            public Kind Kind;
            public string Text;
        }

        private static List<Token> Scan(string sSQL)
        {
            var oTokens = new List<Token>();
            var oCode = new StringBuilder();
            int n = 0;
            Action flush = () =>
            {
                if (oCode.Length > 0) oTokens.Add(new Token { Kind = Kind.Code, Text = oCode.ToString() });
                oCode.Clear();
            };
            while (n < sSQL.Length)
            {
                char c = sSQL[n];
                if (c == '\'' || c == '"')
                {
                    // A quote doubled inside the literal stands for itself.
                    var oStr = new StringBuilder();
                    int i = n + 1;
                    while (i < sSQL.Length)
                    {
                        if (sSQL[i] == c)
                        {
                            if (i + 1 < sSQL.Length && sSQL[i + 1] == c) { oStr.Append(c); i += 2; continue; }
                            break;
                        }
                        oStr.Append(sSQL[i]);
                        i++;
                    }
                    flush();
                    oTokens.Add(new Token { Kind = Kind.Str, Text = oStr.ToString() });
                    n = i + 1;
                }
                else if (c == '[')
                {
                    int i = sSQL.IndexOf(']', n);
                    if (i < 0) i = sSQL.Length - 1;
                    flush();
                    oTokens.Add(new Token { Kind = Kind.Ident, Text = sSQL.Substring(n, i - n + 1) });
                    n = i + 1;
                }
                else if (c == '#' && Regex.IsMatch(sSQL.Substring(n), @"^#[^#\r\n]+#"))
                {
                    int i = sSQL.IndexOf('#', n + 1);
                    DateTime d = DateTime.Parse(sSQL.Substring(n + 1, i - n - 1), CultureInfo.InvariantCulture);
                    flush();
                    oTokens.Add(new Token { Kind = Kind.Str, Text = d.ToString(DATE_FORMAT, CultureInfo.InvariantCulture) });
                    n = i + 1;
                }
                else
                {
                    oCode.Append(c);
                    n++;
                }
            }
            flush();
            return oTokens;
        }

        private static string Quote(string s) => "'" + s.Replace("'", "''") + "'";

        /// <summary>Jet's LIKE pattern (* ? wildcards) as an SQLite one with \ as escape.</summary>
        private static string LikePattern(string s)
        {
            var oOut = new StringBuilder();
            foreach (char c in s)
            {
                if (c == '*') oOut.Append('%');
                else if (c == '?') oOut.Append('_');
                else if (c == '%' || c == '_' || c == '\\') oOut.Append('\\').Append(c);
                else oOut.Append(c);
            }
            return oOut.ToString();
        }

        private static string CreateTableTypes(string sCode)
        {
            sCode = Regex.Replace(sCode, @"\bMEMO\b|\bLONGTEXT\b", "LONGTEXT COLLATE NOCASE", RegexOptions.IgnoreCase);
            sCode = Regex.Replace(sCode, @"\b(TEXT|CHAR|VARCHAR)\b(\s*\(\s*\d+\s*\))?", "TEXT$2 COLLATE NOCASE", RegexOptions.IgnoreCase);
            sCode = Regex.Replace(sCode, @"\bLONGBINARY\b", "BLOB", RegexOptions.IgnoreCase);
            sCode = Regex.Replace(sCode, @"\b(COUNTER|AUTOINCREMENT)\b", "INTEGER", RegexOptions.IgnoreCase);
            return sCode;
        }

        internal static string Translate(string sQuery, Database oDB, List<string> oAttached)
        {
            List<Token> oTokens = Scan(sQuery);
            bool bCreate = Regex.IsMatch(sQuery, @"^\s*CREATE\s+TABLE\b", RegexOptions.IgnoreCase);
            var oOut = new StringBuilder();
            for (int i = 0; i < oTokens.Count; i++)
            {
                Token t = oTokens[i];
                switch (t.Kind)
                {
                    case Kind.Str:
                        if (Regex.IsMatch(oOut.ToString(), @"\bLIKE\s*$", RegexOptions.IgnoreCase))
                            oOut.Append(Quote(LikePattern(t.Text))).Append(" ESCAPE '\\'");
                        else
                            oOut.Append(Quote(t.Text));
                        break;
                    case Kind.Ident:
                        oOut.Append(t.Text);
                        break;
                    default:
                        string s = t.Text.Replace("&", "||");
                        s = Regex.Replace(s, @"\bDELETE\s+\*\s+FROM\b", "DELETE FROM", RegexOptions.IgnoreCase);
                        if (bCreate) s = CreateTableTypes(s);
                        oOut.Append(s);
                        break;
                }
            }
            string sSQL = JoinedDelete(oOut.ToString());

            // SELECT TOP n ... -> SELECT ... LIMIT n
            Match m = Regex.Match(sSQL, @"^(\s*SELECT\s+(?:DISTINCT\s+)?)TOP\s+(\d+)\s+", RegexOptions.IgnoreCase);
            if (m.Success)
                sSQL = m.Groups[1].Value + sSQL.Substring(m.Length).TrimEnd().TrimEnd(';') + " LIMIT " + m.Groups[2].Value;

            // CREATE [UNIQUE] INDEX name ON t: a Jet index name belongs to its table, an SQLite one to
            // the whole file, so the index is named after its table too.
            m = Regex.Match(sSQL, @"^(\s*CREATE\s+(?:UNIQUE\s+)?INDEX\s+)(\[[^\]]+\]|\w+)(\s+ON\s+)(\[[^\]]+\]|\w+)", RegexOptions.IgnoreCase);
            if (m.Success)
                sSQL = m.Groups[1].Value + "[" + m.Groups[4].Value.Trim('[', ']') + "." + m.Groups[2].Value.Trim('[', ']') + "]" + m.Groups[3].Value + m.Groups[4].Value + sSQL.Substring(m.Length);

            // INSERT INTO t (cols) IN 'file' SELECT ... -> the file is attached for this statement.
            m = Regex.Match(sSQL, @"^\s*INSERT\s+INTO\s+(\[[^\]]+\]|\w+)\s*(\([^)]*\))?\s*IN\s+'((?:[^']|'')*)'", RegexOptions.IgnoreCase);
            if (m.Success)
            {
                string sAlias = oDB.Attach(m.Groups[3].Value.Replace("''", "'"));
                oAttached.Add(sAlias);
                sSQL = "INSERT INTO " + sAlias + "." + m.Groups[1].Value + " " + m.Groups[2].Value + " " + sSQL.Substring(m.Length);
            }
            return sSQL;
        }

        /// <summary>The name of a linked table that a DROP TABLE statement drops, or null.</summary>
        internal static string DroppedLink(string sSQL, Database oDB)
        {
            Match m = Regex.Match(sSQL, @"^\s*DROP\s+TABLE\s+\[?([^\]\s;]+)\]?\s*;?\s*$", RegexOptions.IgnoreCase);
            if (m.Success && oDB.Links.ContainsKey(m.Groups[1].Value))
                return m.Groups[1].Value;
            return null;
        }

        /// <summary>The file of a Connect string such as ";DATABASE=C:\x.mdb".</summary>
        internal static string ConnectDatabase(string sConnect)
        {
            Match m = Regex.Match(sConnect ?? "", @"DATABASE=([^;]*)", RegexOptions.IgnoreCase);
            return m.Success ? m.Groups[1].Value : null;
        }

        /// <summary>The table a SELECT reads, when it reads one table in a way that can be written back; else null.</summary>
        internal static string SingleTable(string sSQL)
        {
            if (Regex.IsMatch(sSQL, @"\b(JOIN|UNION|GROUP\s+BY|DISTINCT)\b", RegexOptions.IgnoreCase)) return null;
            Match m = Regex.Match(sSQL, @"^\s*SELECT\s+.+?\s+FROM\s+(\[[^\]]+\]|\w+)\s*(?:$|;|\bWHERE\b|\bORDER\b|\bLIMIT\b)", RegexOptions.IgnoreCase | RegexOptions.Singleline);
            if (!m.Success) return null;
            return m.Groups[1].Value.Trim('[', ']');
        }
    }
}
