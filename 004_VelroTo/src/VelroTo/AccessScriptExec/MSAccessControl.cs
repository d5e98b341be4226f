/*
 * Changes the schema and data of one Access database given by a connection string. The constructor
 * opens an ADODB connection and binds the ADOX catalog to it; MakeTable and AddColumn then add
 * tables, columns and a primary key through that catalog. They first probe for the table or column
 * by catching lookup exceptions, so existing objects are left untouched. The two area-code methods
 * each open their own OleDbConnection with the same string and read or write a version marker row
 * in Locations, where AreaCode is 'VERSION'. Callers check NeedToUpdateAreaCodes first and run the
 * update only when it returns true.
 */
using System;
using System.Collections.Generic;
using System.Data.OleDb;

using ADODB;

using ADOX;

namespace VelroTo.AccessScriptExec;

public class MSAccessControl
{
    /// <summary>
    /// Catalog shared by every schema method; it sees the database only once the constructor binds
    /// it to _cn.
    /// </summary>
    private Catalog _cat = new();

    private Connection _cn = new();

    private string _connectionString;

    /// <summary>
    /// Open throws if the provider or file can't be reached, so a constructed object always has a
    /// bound catalog.
    /// </summary>
    public MSAccessControl(string connStr)
    {
        _cn.Open(connStr);
        _cat.ActiveConnection = _cn;
        // Kept so the OleDb methods can open separate connections to the same database.
        _connectionString = connStr;
    }

    /// <summary>
    /// Does nothing if the table already exists, even when its columns differ from cols. Columns
    /// are added in list order.
    /// </summary>
    public void MakeTable(string tabName, List<ColProps> cols)
    {
        if (!TableExists(_cat, tabName))
        {
            var tbl = new Table
            {
                Name = tabName
            };
            // The table joins the catalog before it has columns, so each later column and key
            // append acts on a table already in the database.
            _cat.Tables.Append(tbl);
            // One key gathers every flagged column. In Program, Recording flags only
            // RecordingGuid, giving a one-column key, while CallRecording flags CallGuid and
            // RecordingGuid, giving one composite key.
            var key = new Key
            {
                Name = "PrimaryKey"
            };
            foreach (var item in cols)
            {
                CreateColumn(_cat, tbl, item.ColName, item.DataType, item.IsAutoNumber);
                if (item.IsPrimaryKey)
                {
                    // The key column is named after the table column; the type argument is the
                    // same for every key column, whatever item.DataType is.
                    key.Columns.Append(item.ColName, DataTypeEnum.adVarWChar);
                }
            }

            // The key is appended after the table is already in the catalog, so it is appended
            // only when at least one column was flagged.
            if (key.Columns.Count > 0)
            {
                tbl.Keys.Append(key, KeyTypeEnum.adKeyPrimary);
            }
        }
    }

    /// <summary>
    /// Only the name and type of colProps are used here; the auto-number and primary-key flags are
    /// ignored.
    /// </summary>
    public void AddColumn(string tabName, ColProps colProps)
    {
        if (!ColumnExists(_cat, tabName, colProps.ColName))
        {
            var col = new Column
            {
                Type = colProps.DataType,
                Name = colProps.ColName,
                ParentCatalog = _cat
            };
            // ColumnExists also returns false for a missing table, so this lookup throws when
            // tabName is absent.
            var table = _cat.Tables[tabName];
            table.Columns.Append(col, col.Type);
        }
    }

    /// <summary>
    /// Returns true unless a readable stored version is at least versionRequired. For example, a
    /// stored "2.0.2" against "2.0.3" gives true, and "2.0.3" gives false.
    /// </summary>
    internal bool NeedToUpdateAreaCodes(string versionRequired)
    {
        try
        {
            using var oleDbConnection = new OleDbConnection(_connectionString);
            oleDbConnection.Open();
            var versionCommand = new OleDbCommand("SELECT Location FROM Locations WHERE AreaCode='VERSION'", oleDbConnection);
            var text = string.Empty;
            try
            {
                // With no marker row ExecuteScalar yields null, ToString throws, and the empty
                // text leads to true.
                text = versionCommand.ExecuteScalar().ToString();
            }
            catch
            {
                text = string.Empty;
            }

            var flag = true;
            if (!string.IsNullOrEmpty(text))
            {
                // Unparsable text makes Version throw; the outer catch then returns true.
                var t = new Version(text);
                flag = t < new Version(versionRequired);
            }

            return flag;
        }
        catch
        {
            return true;
        }
    }

    /// <summary>
    /// Replaces all Swiss rows in Locations with a fixed list and then stamps the marker with
    /// "2.0.3".
    /// </summary>
    internal void UpdateAreaCodesTo203()
    {
        try
        {
            using var oleDbConnection = new OleDbConnection(_connectionString);
            oleDbConnection.Open();
            // Deleting first means a repeated run doesn't duplicate the rows inserted below.
            var deleteCommand = new OleDbCommand("DELETE FROM Locations WHERE Country = 'Switzerland'", oleDbConnection);
            deleteCommand.ExecuteNonQuery();
            // One command is reused; only its CommandText changes between inserts.
            var oleDbCommand = oleDbConnection.CreateCommand();
            oleDbCommand.CommandText = "INSERT INTO Locations(AreaCode, Location, Country) VALUES('4121', 'Lausanne', 'Switzerland')";
            oleDbCommand.ExecuteNonQuery();
            oleDbCommand.CommandText = "INSERT INTO Locations(AreaCode, Location, Country) VALUES( '4122', 'Geneva', 'Switzerland')";
            oleDbCommand.ExecuteNonQuery();
            oleDbCommand.CommandText = "INSERT INTO Locations(AreaCode, Location, Country) VALUES( '4124', 'Yverdon, Aigle', 'Switzerland')";
            oleDbCommand.ExecuteNonQuery();
            oleDbCommand.CommandText = "INSERT INTO Locations(AreaCode, Location, Country) VALUES( '4126', 'Fribourg', 'Switzerland')";
            oleDbCommand.ExecuteNonQuery();
            oleDbCommand.CommandText = "INSERT INTO Locations(AreaCode, Location, Country) VALUES( '4127', 'Sion', 'Switzerland')";
            oleDbCommand.ExecuteNonQuery();
            oleDbCommand.CommandText = "INSERT INTO Locations(AreaCode, Location, Country) VALUES( '4131', 'Berne', 'Switzerland')";
            oleDbCommand.ExecuteNonQuery();
            oleDbCommand.CommandText = "INSERT INTO Locations(AreaCode, Location, Country) VALUES( '4132', 'Bienne, Neuchâtel, Soleure, Jura', 'Switzerland')";
            oleDbCommand.ExecuteNonQuery();
            oleDbCommand.CommandText = "INSERT INTO Locations(AreaCode, Location, Country) VALUES( '4133', 'Thun', 'Switzerland')";
            oleDbCommand.ExecuteNonQuery();
            oleDbCommand.CommandText = "INSERT INTO Locations(AreaCode, Location, Country) VALUES( '4134', 'Burgdorf, Langnau i.E.', 'Switzerland')";
            oleDbCommand.ExecuteNonQuery();
            oleDbCommand.CommandText = "INSERT INTO Locations(AreaCode, Location, Country) VALUES( '4141', 'Lucerne', 'Switzerland')";
            oleDbCommand.ExecuteNonQuery();
            oleDbCommand.CommandText = "INSERT INTO Locations(AreaCode, Location, Country) VALUES( '4143', 'Zurich', 'Switzerland')";
            oleDbCommand.ExecuteNonQuery();
            oleDbCommand.CommandText = "INSERT INTO Locations(AreaCode, Location, Country) VALUES( '4144', 'Zurich', 'Switzerland')";
            oleDbCommand.ExecuteNonQuery();
            oleDbCommand.CommandText = "INSERT INTO Locations(AreaCode, Location, Country) VALUES( '4151', 'Corporate networks (national railways)', 'Switzerland')";
            oleDbCommand.ExecuteNonQuery();
            oleDbCommand.CommandText = "INSERT INTO Locations(AreaCode, Location, Country) VALUES( '4152', 'Winterthur', 'Switzerland')";
            oleDbCommand.ExecuteNonQuery();
            oleDbCommand.CommandText = "INSERT INTO Locations(AreaCode, Location, Country) VALUES( '4155', 'Rapperswil', 'Switzerland')";
            oleDbCommand.ExecuteNonQuery();
            oleDbCommand.CommandText = "INSERT INTO Locations(AreaCode, Location, Country) VALUES( '4156', 'Baden', 'Switzerland')";
            oleDbCommand.ExecuteNonQuery();
            oleDbCommand.CommandText = "INSERT INTO Locations(AreaCode, Location, Country) VALUES( '4158', 'porate networks', 'Switzerland')";
            oleDbCommand.ExecuteNonQuery();
            oleDbCommand.CommandText = "INSERT INTO Locations(AreaCode, Location, Country) VALUES( '4161', 'Basel', 'Switzerland')";
            oleDbCommand.ExecuteNonQuery();
            oleDbCommand.CommandText = "INSERT INTO Locations(AreaCode, Location, Country) VALUES( '4162', 'Olten', 'Switzerland')";
            oleDbCommand.ExecuteNonQuery();
            oleDbCommand.CommandText = "INSERT INTO Locations(AreaCode, Location, Country) VALUES( '4171', 'St. Gallen', 'Switzerland')";
            oleDbCommand.ExecuteNonQuery();
            oleDbCommand.CommandText = "INSERT INTO Locations(AreaCode, Location, Country) VALUES( '4174', 'Mobile', 'Switzerland')";
            oleDbCommand.ExecuteNonQuery();
            oleDbCommand.CommandText = "INSERT INTO Locations(AreaCode, Location, Country) VALUES( '4175', 'Mobile', 'Switzerland')";
            oleDbCommand.ExecuteNonQuery();
            oleDbCommand.CommandText = "INSERT INTO Locations(AreaCode, Location, Country) VALUES( '4176', 'Mobile', 'Switzerland')";
            oleDbCommand.ExecuteNonQuery();
            oleDbCommand.CommandText = "INSERT INTO Locations(AreaCode, Location, Country) VALUES( '4177', 'Mobile', 'Switzerland')";
            oleDbCommand.ExecuteNonQuery();
            oleDbCommand.CommandText = "INSERT INTO Locations(AreaCode, Location, Country) VALUES( '4178', 'Mobile', 'Switzerland')";
            oleDbCommand.ExecuteNonQuery();
            oleDbCommand.CommandText = "INSERT INTO Locations(AreaCode, Location, Country) VALUES( '4179', 'Mobile', 'Switzerland')";
            oleDbCommand.ExecuteNonQuery();
            oleDbCommand.CommandText = "INSERT INTO Locations(AreaCode, Location, Country) VALUES( '4181', 'Chur', 'Switzerland')";
            oleDbCommand.ExecuteNonQuery();
            oleDbCommand.CommandText = "INSERT INTO Locations(AreaCode, Location, Country) VALUES( '4191', 'Bellinzona', 'Switzerland')";
            oleDbCommand.ExecuteNonQuery();
            // This runs last, so any earlier failure skips it and the next check still asks for
            // the update. If no marker row exists, the UPDATE changes nothing and the check keeps
            // returning true.
            var oleDbCommand2 = new OleDbCommand("UPDATE Locations SET Location = '2.0.3' WHERE AreaCode = 'VERSION'", oleDbConnection);
            oleDbCommand2.ExecuteNonQuery();
        }
        catch
        {
        }
    }

    /// <summary>
    /// Builds one column and appends it to tbl, which is already in the catalog.
    /// </summary>
    private void CreateColumn(Catalog cat, Table tbl, string colName, DataTypeEnum dt, bool autoGen)
    {
        var column = new Column();
        column.Type = dt;
        column.Name = colName;
        // The column needs its parent catalog before the provider-specific properties below can be
        // read or set.
        column.ParentCatalog = cat;
        if (autoGen)
        {
            // These provider properties are set before the append, while the column is still
            // detached. For the GUID key in Program, AutoGenerate asks the provider to generate
            // values.
            column.Properties["AutoIncrement"].Value = false;
            column.Properties["Fixed Length"].Value = true;
            column.Properties["Jet OLEDB:AutoGenerate"].Value = true;
            column.Properties["Jet OLEDB:Allow Zero Length"].Value = true;
        }

        tbl.Columns.Append(column, column.Type);
    }

    /// <summary>
    /// The indexer throws for an unknown name. Any exception counts as absent, so another error
    /// also makes MakeTable try to create the table.
    /// </summary>
    private bool TableExists(Catalog cat, string tableName)
    {
        var result = true;
        try
        {
            cat.Tables[tableName].ToString();
        }
        catch
        {
            result = false;
        }

        return result;
    }

    /// <summary>
    /// False when either the table or the column is missing.
    /// </summary>
    private bool ColumnExists(Catalog cat, string tableName, string colName)
    {
        var result = true;
        try
        {
            cat.Tables[tableName].Columns[colName].ToString();
        }
        catch
        {
            result = false;
        }

        return result;
    }
}
