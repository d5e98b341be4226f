// Stands in for the ADOX COM library (Microsoft ADO Ext. for DDL and Security: Catalog, Tables, Table,
// Columns, Column, Keys, Key, _Collection, DataTypeEnum) beside the part that 004's ADOX/ADOX.cs
// declares (KeyTypeEnum, Property, Properties). The schema changes run as SQL on the SQLite database
// that the stand-in ADODB.Connection opened.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using ADODB;
using Mono.Data.Sqlite;

namespace ADOX;

public enum DataTypeEnum
{
    adSmallInt = 2,
    adInteger = 3,
    adDate = 7,
    adGUID = 72,
    adVarWChar = 202
}

public interface _Collection : IEnumerable
{
}

public class Catalog
{
    public Connection ActiveConnection { get; set; }

    public Tables Tables => new(this);

    internal static string Quote(string name) => "\"" + name.Replace("\"", "\"\"") + "\"";

    internal void Run(string sql)
    {
        using var cmd = new SqliteCommand(sql, ActiveConnection.Db);
        cmd.ExecuteNonQuery();
    }
}

public class Tables
{
    private readonly Catalog _cat;

    internal Tables(Catalog cat) => _cat = cat;

    // SQLite holds no table without columns, so the table is written with its first column.
    public void Append(object Item) => ((Table)Item).Catalog = _cat;

    public Table this[object Item]
    {
        get
        {
            var table = new Table { Name = (string)Item, Catalog = _cat };
            using var cmd = new SqliteCommand("SELECT name FROM pragma_table_info(@table)", _cat.ActiveConnection.Db);
            cmd.Parameters.AddWithValue("@table", table.Name);
            using var reader = cmd.ExecuteReader();
            while (reader.Read())
            {
                table.Columns.Names.Add(reader.GetString(0));
            }

            return table.Columns.Names.Count > 0 ? table : throw new ArgumentException($"Item cannot be found in the collection: {Item}");
        }
    }
}

public class Table
{
    internal Catalog Catalog;

    public Table()
    {
        Columns = new Columns(this);
        Keys = new Keys(this);
    }

    public string Name { get; set; }

    public Columns Columns { get; }

    public Keys Keys { get; }
}

public class Columns
{
    internal readonly List<string> Names = new();

    private readonly Table _table; // null for a key's columns

    internal Columns(Table table) => _table = table;

    public int Count => Names.Count;

    public Column this[object Item] =>
        Names.Exists(n => string.Equals(n, (string)Item, StringComparison.OrdinalIgnoreCase)) ? new Column { Name = (string)Item } : throw new ArgumentException($"Item cannot be found in the collection: {Item}");

    public void Append(object Item, DataTypeEnum Type = DataTypeEnum.adVarWChar)
    {
        var col = Item as Column ?? new Column { Name = (string)Item, Type = Type };
        if (_table?.Catalog != null)
        {
            var name = Catalog.Quote(_table.Name);
            _table.Catalog.Run(Names.Count == 0 ? $"CREATE TABLE {name} ({col.Definition})" : $"ALTER TABLE {name} ADD COLUMN {col.Definition}");
        }

        Names.Add(col.Name);
    }
}

public class Column
{
    public string Name { get; set; }

    public DataTypeEnum Type { get; set; }

    public Catalog ParentCatalog { get; set; }

    public Properties Properties { get; } = new ColumnProperties();

    // A column that Jet fills in itself (AutoGenerate) gets a new random GUID for each row.
    internal string Definition => Catalog.Quote(Name) + " " + Type switch
    {
        DataTypeEnum.adSmallInt => "SMALLINT",
        DataTypeEnum.adInteger => "INTEGER",
        DataTypeEnum.adDate => "DATETIME",
        DataTypeEnum.adGUID => "GUID",
        _ => "VARCHAR"
    } + (Properties["Jet OLEDB:AutoGenerate"].Value is true ? " DEFAULT (randomblob(16))" : "");

    private class ColumnProperties : Properties
    {
        private readonly Dictionary<object, Property> _items = new();

        public Property this[object Item] => _items.TryGetValue(Item, out var p) ? p : _items[Item] = new PropertyValue();

        public IEnumerator GetEnumerator() => _items.Values.GetEnumerator();
    }

    private class PropertyValue : Property
    {
        object Property.Value { get; set; }
    }
}

public class Keys
{
    private readonly Table _table;

    internal Keys(Table table) => _table = table;

    // Jet keeps a key as a unique index of its table; SQLite names indexes per database, so the
    // index name starts with the table name.
    public void Append(object Item, KeyTypeEnum Type)
    {
        var key = (Key)Item;
        _table.Catalog.Run($"CREATE UNIQUE INDEX {Catalog.Quote(_table.Name + "_" + key.Name)} ON {Catalog.Quote(_table.Name)} ({string.Join(", ", key.Columns.Names.Select(Catalog.Quote))})");
    }
}

public class Key
{
    public string Name { get; set; }

    public Columns Columns { get; } = new(null);
}
