// Stand-in for Microsoft DAO (Jet/COM), which can't be had here. Called members only; data is
// stored for real in an SQLite file through Mono.Data.Sqlite.
namespace DAO
{
    public class Database
    {
    }
}
