// Stand-in for Microsoft DAO (Jet), which can't be had here: Jet's "DELETE [t].* FROM [t] JOIN ...
// WHERE ..." deletes the rows of t that the join selects; SQLite deletes from one table only, so
// the statement becomes "DELETE FROM [t] WHERE rowid IN (SELECT [t].rowid FROM [t] JOIN ... WHERE ...)".
using System.Text.RegularExpressions;

namespace DAO
{
    internal static partial class JetSql
    {
        private static string JoinedDelete(string sSQL)
        {
            Match m = Regex.Match(sSQL, @"^\s*DELETE\s+(\[[^\]]+\]|\w+)\.\*\s+FROM\s+(.*)$", RegexOptions.IgnoreCase | RegexOptions.Singleline);
            if (!m.Success) return sSQL;
            string sTable = m.Groups[1].Value;
            return "DELETE FROM " + sTable + " WHERE rowid IN (SELECT " + sTable + ".rowid FROM " + m.Groups[2].Value.TrimEnd().TrimEnd(';') + ")";
        }
    }
}
