// Stands in for the ADODB COM library (Microsoft ActiveX Data Objects: Connection) that 004
// AccessScriptExec opens its Access file with. There is no COM or Access engine here: the file named
// by the connection string's Data Source is opened as a SQLite database (Mono.Data.Sqlite).
using System.Data.Common;
using System.IO;
using Mono.Data.Sqlite;

namespace ADODB;

public class Connection
{
    internal SqliteConnection Db;

    public void Open(string ConnectionString)
    {
        var source = (string)new DbConnectionStringBuilder { ConnectionString = ConnectionString }["Data Source"];
        // Like the Access engine, a missing file is an error, and backslashes separate folders.
        var file = new SqliteConnectionStringBuilder { DataSource = source.Replace('\\', Path.DirectorySeparatorChar), FailIfMissing = true };
        Db = new SqliteConnection(file.ToString());
        Db.Open();
    }
}
