// Stand-in for Microsoft SQL Server's query engine: runs the T-SQL forms the program sends on SQLite
// (Mono.Data.Sqlite), translating TOP n, '+' on strings, UCASE, DELETE *, TRUNCATE TABLE,
// BEGIN/COMMIT/ROLLBACK TRAN, CREATE PROCEDURE <name> ... AS <statement> and
// CREATE TRIGGER <name> ON <table> AFTER INSERT AS <statement>.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Text.RegularExpressions;
using Mono.Data.Sqlite;

namespace SqlServerStandIn
{
    public sealed class Result
    {
        public string[] Names = new string[0];
        public string[] Types = new string[0];   // uniqueidentifier, datetime, bit, tinyint, smallint, int, bigint, float, nvarchar, varchar
        public List<object[]> Rows = new List<object[]>();
        public int Count = -1;                   // rows affected or returned; -1 = none
        public byte[] EnvChange;                 // an ENVCHANGE token to send first (transactions)
    }

    public sealed class SqlEngine
    {
        const RegexOptions I = RegexOptions.IgnoreCase | RegexOptions.Singleline;
        readonly SqliteConnection db;
        readonly Dictionary<string, string> procs = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);

        // Opens (or creates) the SQLite file and runs the schema's batches (separated by GO lines; -- comment lines dropped).
        public SqlEngine(string schemaPath, string dbPath)
        {
            db = new SqliteConnection("Data Source=" + dbPath);
            db.Open();
            foreach (string batch in Regex.Split(Regex.Replace(File.ReadAllText(schemaPath), @"^\s*--.*$", "", RegexOptions.Multiline), @"^\s*GO\s*$", RegexOptions.Multiline | RegexOptions.IgnoreCase))
                if (batch.Trim().Length > 0) Execute(batch, null);
        }

        public Result ExecuteProcedure(string name, IList<KeyValuePair<string, object>> args)
        {
            string body;
            lock (db)
                if (!procs.TryGetValue(name, out body) && !Catalog.TryGetValue(name, out body)) throw new Exception("Could not find stored procedure '" + name + "'.");
            return Execute(body, args);
        }

        // The system procedures SqlTableSync asks (sp_tables, sp_helpindex), answered from SQLite's catalog.
        static readonly Dictionary<string, string> Catalog = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase)
        {
            { "sp_tables", "SELECT name AS TABLE_NAME FROM sqlite_master WHERE type='table' AND name=@table_name COLLATE NOCASE" },
            { "sp_helpindex", "SELECT name AS index_name FROM sqlite_master WHERE type='index' AND tbl_name=@objname COLLATE NOCASE" },
        };

        public Result Execute(string sql, IList<KeyValuePair<string, object>> args)
        {
            lock (db)
            {
                Match proc = Regex.Match(sql, @"^\s*CREATE\s+PROC(?:EDURE)?\s+\[?(\w+)\]?.*?\bAS\b(.*)$", I);
                if (proc.Success) { procs[proc.Groups[1].Value] = proc.Groups[2].Value; return new Result(); }
                bool truncate = Regex.IsMatch(sql, @"^\s*TRUNCATE\s+TABLE\s", I);
                using (var cmd = new SqliteCommand(Translate(sql), db))
                {
                    if (args != null)
                        foreach (var a in args) cmd.Parameters.Add(new SqliteParameter(a.Key.ToLowerInvariant(), ToSqlite(a.Value)));
                    using (SqliteDataReader r = cmd.ExecuteReader())
                    {
                        var res = new Result();
                        if (r.FieldCount == 0) { res.Count = truncate ? -1 : r.RecordsAffected; return res; }
                        res.Names = new string[r.FieldCount];
                        res.Types = new string[r.FieldCount];
                        for (int i = 0; i < r.FieldCount; i++) { res.Names[i] = r.GetName(i); res.Types[i] = TypeOf(r.GetDataTypeName(i)); }
                        while (r.Read())
                        {
                            var row = new object[r.FieldCount];
                            for (int i = 0; i < row.Length; i++) row[i] = r.IsDBNull(i) ? null : r.GetValue(i);
                            res.Rows.Add(row);
                        }
                        for (int i = 0; i < res.Types.Length; i++)   // no declared type (an expression): take it from the values
                            if (res.Types[i] == null)
                            {
                                object v = res.Rows.Find(row => row[i] != null)?[i];
                                res.Types[i] = v is long || v is int ? "int" : v is double ? "float" : "nvarchar";
                            }
                        res.Count = res.Rows.Count;
                        return res;
                    }
                }
            }
        }

        // The T-SQL (and Access) forms the program sends, rewritten for SQLite. [brackets] SQLite reads as is.
        public static string Translate(string sql)
        {
            sql = sql.Trim().TrimEnd(';').Trim();
            sql = Regex.Replace(sql, @"^DELETE\s+\*\s+FROM\s", "DELETE FROM ", I);
            sql = Regex.Replace(sql, @"^TRUNCATE\s+TABLE\s", "DELETE FROM ", I);
            sql = Regex.Replace(sql, @"^(BEGIN|COMMIT|ROLLBACK)\s+TRAN(SACTION)?\b.*$", "$1", I);
            sql = Regex.Replace(sql, @"\bUCASE\s*\(", "UPPER(", I);
            sql = Regex.Replace(sql, @"'\s*\+|\+\s*'", m => m.Value.Replace("+", "||"));  // '+' next to a string literal joins strings
            sql = Regex.Replace(sql, @"@\w+", m => m.Value.ToLowerInvariant());          // variables are case-insensitive
            Match top = Regex.Match(sql, @"^SELECT\s+TOP\s+(\d+)\s", I);
            if (top.Success) sql = "SELECT " + sql.Substring(top.Length) + " LIMIT " + top.Groups[1].Value;
            if (Regex.IsMatch(sql, @"^CREATE\s+TABLE\s", I))   // schema: keep existing tables; text compares case-insensitively as in SQL Server
            {
                sql = Regex.Replace(sql, @"^CREATE\s+TABLE\s", "CREATE TABLE IF NOT EXISTS ", I);
                sql = Regex.Replace(sql, @"\b(n?varchar\s*\(\s*\d+\s*\))", "$1 COLLATE NOCASE", I);
            }
            Match trigger = Regex.Match(sql, @"^CREATE\s+TRIGGER\s+(\w+)\s+ON\s+\[?(\w+)\]?\s+AFTER\s+INSERT\s+AS\s+(.*)$", I);
            if (trigger.Success)   // a row trigger; the inserted rows are the row just written
                sql = string.Format("CREATE TRIGGER IF NOT EXISTS {0} AFTER INSERT ON {1} BEGIN {2}; END", trigger.Groups[1].Value, trigger.Groups[2].Value,
                    Regex.Replace(trigger.Groups[3].Value, @"\binserted\b", "(SELECT * FROM " + trigger.Groups[2].Value + " WHERE rowid = NEW.rowid)", I));
            return sql;
        }

        static string TypeOf(string decl)
        {
            string d = Regex.Match(decl ?? "", @"^\w*").Value.ToLowerInvariant();
            switch (d)
            {
                case "uniqueidentifier": case "datetime": case "bit": case "tinyint": case "smallint": case "int": case "bigint": case "float": case "nvarchar": case "varchar": return d;
                case "integer": return "int";
                case "real": case "double": return "float";
                case "nchar": case "ntext": return "nvarchar";
                case "char": case "text": return "varchar";
                default: return null;
            }
        }

        // Storage: guids as upper-case text, datetimes as sortable text, bits as 0/1.
        static object ToSqlite(object v)
        {
            if (v == null) return DBNull.Value;
            if (v is Guid) return ((Guid)v).ToString("D").ToUpperInvariant();
            if (v is DateTime) return ((DateTime)v).ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture);
            if (v is bool) return (bool)v ? 1L : 0L;
            return v;
        }
    }
}
