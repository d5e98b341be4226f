using System;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using SqlServerStandIn;
using Xunit;

namespace CSharp.Tests
{
    public class SqlServerStandInTests
    {
        static readonly Lazy<string> Connection = new Lazy<string>(() =>
        {
            string dir = AppDomain.CurrentDomain.BaseDirectory;
            while (!Directory.Exists(Path.Combine(dir, "010_XScreenCore"))) dir = Path.GetDirectoryName(dir.TrimEnd('/'));
            var server = new TdsServer(new SqlEngine(Path.Combine(dir, "010_XScreenCore/src/Data/Schema.sql"), Path.GetTempFileName()), 0);
            server.Start();
            return "server=127.0.0.1," + server.Port + ";database=Solo;User Id=sa;Password=x;Connection Timeout=5";
        });

        static SqlCommand Command(string sql, params (string, SqlDbType, object)[] args)
        {
            var cmd = new SqlCommand(sql, new SqlConnection(Connection.Value)) { CommandTimeout = 1 };
            foreach (var (name, type, value) in args) cmd.Parameters.Add(name, type).Value = value;
            return cmd;
        }

        static int Execute(SqlCommand cmd)
        {
            using (cmd.Connection) { cmd.Connection.Open(); return cmd.ExecuteNonQuery(); }
        }

        static DataTable Table(SqlCommand cmd)
        {
            var dt = new DataTable();
            using (cmd.Connection) new SqlDataAdapter(cmd).Fill(dt);
            return dt;
        }

        static DataRow One(DataTable dt)
        {
            Assert.Equal(1, dt.Rows.Count);
            return dt.Rows[0];
        }

        static Guid AddCall(string number, DateTime start, string name, object category)
        {
            Guid id = Guid.NewGuid();
            var cmd = Command("INSERT INTO Call(CallGuid, StartTime,[Number],Inbound,[name],location,point,category,postalAddress,soloGroup,lineGroup,gender,age, rating) VALUES(@CallGuid,@StartTime,@Number,@Inbound,@name,@location,@point,@category,@postalAddress,@soloGroup,@lineGroup,@gender,@age, @rating);",
                ("@CallGuid", SqlDbType.UniqueIdentifier, id), ("@StartTime", SqlDbType.DateTime, start), ("@Number", SqlDbType.VarChar, number), ("@Inbound", SqlDbType.Bit, true));
            cmd.Parameters.Add(new SqlParameter("@name", name));
            cmd.Parameters.Add(new SqlParameter("@location", "Zürich"));
            cmd.Parameters.Add(new SqlParameter("@point", "line one\r\nline two"));
            cmd.Parameters.Add(new SqlParameter("@category", category));
            cmd.Parameters.Add(new SqlParameter("@postalAddress", DBNull.Value));
            cmd.Parameters.Add("@soloGroup", SqlDbType.VarChar).Value = "Group1";
            cmd.Parameters.Add("@lineGroup", SqlDbType.VarChar).Value = "L1";
            cmd.Parameters.Add("@gender", SqlDbType.Int).Value = 2;
            cmd.Parameters.Add("@age", SqlDbType.Int).Value = 40;
            cmd.Parameters.Add("@rating", SqlDbType.Int).Value = 5;
            Assert.Equal(1, Execute(cmd));
            return id;
        }

        [Fact]
        public void CallsComeBackTypedWithTheirAlertAndFilters()
        {
            string number = "0441" + new Random().Next(100000, 999999);
            var start = new DateTime(2024, 5, 6, 7, 8, 9, 120);
            AddCall(number, start, "Old", "Music");
            Guid id = AddCall(number, start.AddMinutes(1), "Anna", DBNull.Value);
            Execute(Command("INSERT INTO Alert([Number], AlertLevel) VALUES(@number, @level)", ("@number", SqlDbType.VarChar, number), ("@level", SqlDbType.Int, 2)));
            Assert.Equal(1, Execute(Command("UPDATE Call SET callLength=@callLength WHERE CallGuid=@callguid", ("@callLength", SqlDbType.Float, 12.5), ("@callguid", SqlDbType.UniqueIdentifier, id))));

            DataTable dt = Table(Command("SELECT TOP 1 Call.*, Alert.AlertLevel FROM Call LEFT JOIN Alert ON Call.Number=Alert.Number WHERE Call.number=@Number ORDER BY StartTime DESC", ("@number", SqlDbType.VarChar, number)));
            DataRow row = One(dt);
            Assert.Equal(id, row["CallGuid"]);
            Assert.Equal(start.AddMinutes(1), row["StartTime"]);
            Assert.Equal(true, row["Inbound"]);
            Assert.Equal("Anna", row["name"]);
            Assert.Equal("Zürich", row["Location"]);
            Assert.Equal("line one\r\nline two", row["Point"]);
            Assert.Equal(DBNull.Value, row["Category"]);
            Assert.Equal((short)2, row["Gender"]);
            Assert.Equal(5, row["Rating"]);
            Assert.Equal(12.5, row["CallLength"]);
            Assert.Equal(2, row["AlertLevel"]);
            Assert.Equal(DBNull.Value, row["RecordingGuid"]);

            // Shape 8: the filter joins '%' + @filter + '%'; NOT ... IS NULL drops the call without a length.
            var filtered = Table(Command("SELECT Call.*, Alert.AlertLevel FROM Call LEFT JOIN Alert ON Call.Number=Alert.Number WHERE StartTime>=@startTime AND starttime<@endtime AND soloGroup=@soloGroup AND NOT callLength IS NULL AND Call.Number LIKE '%' + @filter + '%' ORDER BY StartTime",
                ("@StartTime", SqlDbType.DateTime, start.Date), ("@endTime", SqlDbType.DateTime, start.Date.AddDays(1)), ("@soloGroup", SqlDbType.VarChar, "group1"), ("@filter", SqlDbType.VarChar, number.Substring(3))));
            Assert.Equal(id, One(filtered)["CallGuid"]);
        }

        [Fact]
        public void LocationsUcaseProcedureDeleteAndTruncate()
        {
            Execute(Command("TRUNCATE TABLE Locations;"));
            foreach (var (code, location, country) in new[] { ("41", "Switzerland", null), ("4144", "Zurich", "Switzerland"), ("441", "Somewhere", "UK"), ("VERSION", "2.0.3", null) })
                Execute(Command("INSERT INTO Locations(areacode,location,country) VALUES(@areacode,@location,@country)",
                    ("@areacode", SqlDbType.VarChar, code), ("@location", SqlDbType.VarChar, location), ("@country", SqlDbType.NVarChar, (object)country ?? DBNull.Value)));

            var found = Table(Command("SELECT TOP 1 AreaCode, Country, Location FROM Locations WHERE UCASE(Country) IN (@countryName, @countryCode) AND UCASE(Location) LIKE @location",
                ("@countryName", SqlDbType.VarChar, "SWITZERLAND"), ("@countryCode", SqlDbType.VarChar, "CH"), ("@location", SqlDbType.VarChar, "%ZUR%")));
            Assert.Equal("4144", One(found)["AreaCode"]);

            var proc = Command("spLookupLocation", ("@number", SqlDbType.VarChar, "41441234567"));
            proc.CommandType = CommandType.StoredProcedure;
            DataRow best = One(Table(proc));
            Assert.Equal("Zurich", best["location"]);
            Assert.Equal("Switzerland", best["country"]);

            Assert.Equal(2, Execute(Command("DELETE * FROM Locations WHERE AreaCode LIKE @code", ("@code", SqlDbType.VarChar, "41%"))));
            Assert.Equal(-1, Execute(Command("TRUNCATE TABLE Locations;")));   // as SQL Server: no count
            Assert.Empty(Table(Command("SELECT * FROM Locations")).Rows);

            var error = Assert.Throws<SqlException>(() => Execute(Command("SELECT * FROM NoSuchTable")));
            Assert.Contains("NoSuchTable", error.Message);
        }
    }
}
